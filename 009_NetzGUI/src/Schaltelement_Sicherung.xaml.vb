Partial Public Class Sicherung
End Class
