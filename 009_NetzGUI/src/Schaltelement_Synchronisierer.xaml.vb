Partial Public Class Synchronisierer
End Class
