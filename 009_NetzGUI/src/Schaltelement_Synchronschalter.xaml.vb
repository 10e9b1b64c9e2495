Partial Public Class Synchronschalter
End Class
