''' <summary>
''' Class with an empty body that adds no members or logic.
''' </summary>
Public Class Pfeil_U
End Class
