Partial Public Class Trafo


End Class
