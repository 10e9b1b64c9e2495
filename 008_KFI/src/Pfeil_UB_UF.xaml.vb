''' <summary>
''' Declares the class with no members, so it adds no behaviour in code.
''' </summary>
Public Class Pfeil_UB_UF

End Class
