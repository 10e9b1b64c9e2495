''' <summary>
''' Connects a KFI.clsWiderstandBase to the application. The constructor registers its current
''' Widerstand with clsMain.ESB under its own ID, with symbol R, Titel2 as index and unit Ω. Update
''' requests go to clsMain.UpdateSystem.
''' </summary>
Public Class clsWiderstand
    Inherits KFI.clsWiderstandBase

    Public Sub New(ID As String, Titel1 As String, Titel2 As String, Widerstand As Double, MinValue As Double, MaxValue As Double, Faktor As Double, EinheitPraefix As String, SignificantDigits As Integer, Vorhanden As Boolean)
        MyBase.new(ID, Titel1, Titel2, Widerstand, MinValue, MaxValue, Faktor, EinheitPraefix, SignificantDigits, Vorhanden)
        clsMain.ESB.Add(ID, "R", Titel2, "Ω", AddressOf ESB_Widerstand)
    End Sub

    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub

    Private Function ESB_Widerstand() As Double
        Return Widerstand
    End Function

 End Class
