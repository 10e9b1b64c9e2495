''' <summary>
''' Its code adds no members of its own to what it inherits from ESB_Base.
''' </summary>
Class ESB_7_IT
    Inherits ESB_Base

End Class
