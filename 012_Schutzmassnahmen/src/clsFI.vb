''' <summary>
''' Fault-current device that forwards updates to clsMain.UpdateSystem and reports no trip time in
''' IT systems, returning -1 with Abschaltzeit Keine. All other systems use the base calculation.
''' </summary>
Public Class clsFI
    Inherits KFI.clsFIBase

    Public Sub New(ByVal Strom_IdN As Double, ByVal Vorhanden As Boolean)
        MyBase.New(Strom_IdN, Vorhanden)
    End Sub
    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub

    Public Overrides Function Ausschaltzeit(ByVal I_F As Double, ByRef Abschaltzeit As KFI.clsFIBase.enmFIAbschaltzeit) As Double
        With clsMain.Eingabedaten
            If .Netzsystem.Typ = clsNetzsystem.enumTyp.IT Then
                Ausschaltzeit = -1
                Abschaltzeit = KFI.clsFIBase.enmFIAbschaltzeit.Keine
            Else
                Ausschaltzeit = MyBase.Ausschaltzeit(I_F, Abschaltzeit)
            End If
        End With
    End Function
End Class
