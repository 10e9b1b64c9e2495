''' <summary>
''' An empty code-behind class; the KWh control adds no behaviour here.
''' </summary>
Public Class KWh
   
End Class
