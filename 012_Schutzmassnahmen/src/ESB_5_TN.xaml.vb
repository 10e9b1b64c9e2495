Partial Public Class ESB_5_TN

End Class
