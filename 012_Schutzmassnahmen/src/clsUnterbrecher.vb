''' <summary>
''' Sends every update request from KFI.clsUnterbrecherBase on to clsMain.UpdateSystem.
''' </summary>
Public Class clsUnterbrecher
    Inherits KFI.clsUnterbrecherBase
    Public Sub New(ID As String, unterbrochen As Boolean)
        MyBase.New(ID, unterbrochen)
    End Sub

    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub
End Class
