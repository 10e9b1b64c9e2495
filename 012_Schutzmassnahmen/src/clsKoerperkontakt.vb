''' <summary>
''' Body-contact element that passes its arguments to the base class and forwards update requests to
''' clsMain.UpdateSystem.
''' </summary>
Public Class clsKoerperkontakt
    Inherits KFI.clsKoerperkontaktBase
    Public Sub New(ByVal SelectedIndex As Integer, ByVal Widerstand As clsWiderstand)
        MyBase.New(SelectedIndex, Widerstand)
    End Sub
    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub
End Class
