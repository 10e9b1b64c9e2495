''' <summary>
''' A concrete consumer that sends changes to clsMain.UpdateSystem, which recalculates only while
''' UpdateEnabled is True.
''' </summary>
Public Class clsVerbraucher
    Inherits clsVerbraucherBase

    Public Sub New(ByVal ID As String, ByVal Typ As enumVerbraucherTyp, Leistung As Double, Titel2 As String)
        MyBase.New(ID, Typ, Leistung, Titel2)
    End Sub

    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub
End Class
