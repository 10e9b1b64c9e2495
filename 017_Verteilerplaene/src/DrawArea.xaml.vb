Partial Public Class DrawArea
End Class
