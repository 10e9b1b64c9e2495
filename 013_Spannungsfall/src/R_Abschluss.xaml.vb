Partial Public Class R_Abschluss


End Class
