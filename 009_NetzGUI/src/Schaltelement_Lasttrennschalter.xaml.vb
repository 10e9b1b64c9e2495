Partial Public Class Lasttrennschalter
End Class
