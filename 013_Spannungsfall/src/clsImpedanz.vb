' A concrete cable impedance that sends each change on to clsMain.UpdateSystem. That call
' recalculates only while clsMain.UpdateEnabled is True.
Imports Querschnitte

Public Class clsImpedanz
    Inherits clsImpedanzBase

    Private Shared UnterbrecherWiderstand As Double = 10 ^ 7

    Public Sub New(ByVal ID As String, Querschnitt As Double, Laenge As Double, PE_PEN_Reduziert_VisInit As Boolean, PE_PEN_Reduziert_ValueInit As Boolean, Titel2 As String, QuerschnitteService As clsQuerschnitteService, Material As String)
        MyBase.New(ID, Querschnitt, Laenge, PE_PEN_Reduziert_VisInit, PE_PEN_Reduziert_ValueInit, Titel2, QuerschnitteService, Material)
    End Sub

    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub
End Class
