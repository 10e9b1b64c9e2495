''' <summary>
''' Declares no members of its own, so all its behavior comes from ESB_Base.
''' </summary>
Public Class ESB_4_IT
    Inherits ESB_Base

End Class
