''' <summary>
''' Line impedance that registers two delegate-backed entries in clsMain.ESB: one under its ID and
''' one under ID &amp; "PE". Each calculation therefore reads the current resistance, or 1e7 Ω when
''' the matching interrupter is open. clsMain.ESB must exist before construction, and re-creating
''' with an existing ID rebinds that ID's delegates.
''' </summary>
Public Class clsImpedanz
    Inherits KFI.clsImpedanzBase
    ''' <summary>
    ''' The value 1 * 10 ^ 7 evaluates to 1e7 Ω and is returned in place of the section's resistance
    ''' while it is interrupted.
    ''' </summary>
    Private Shared UnterbrecherWiderstand As Double = 1 * 10 ^ 7

    Public Sub New(ByVal ID As String, _
                      ByVal Querschnitt As Double, _
                      ByVal Laenge As Double, _
                      ByVal PE_PEN_Reduziert_VisInit As Boolean, _
                      ByVal PE_PEN_Reduziert_ValueInit As Boolean, _
                      ByVal Titel2 As String, _
                      ByVal QuerschnitteService As Querschnitte.clsQuerschnitteService, _
                      ByVal Unterbrecher As KFI.clsUnterbrecherBase, _
                      ByVal Unterbrecher_PE As KFI.clsUnterbrecherBase)
        MyBase.New(ID, Querschnitt, Laenge, PE_PEN_Reduziert_VisInit, PE_PEN_Reduziert_ValueInit, Titel2, QuerschnitteService, Unterbrecher, Unterbrecher_PE)

        ' Because Add overwrites by ID, the last instance constructed with a given ID provides the
        ' values.
        clsMain.ESB.Add(ID, "R", Titel2, "Ω", AddressOf ESB_Widerstand)
        clsMain.ESB.Add(ID & "PE", "R", Titel2 & "PE", "Ω", AddressOf ESB_Widerstand_PE)
    End Sub

    Protected Overrides Sub UpdateSystem()
        clsMain.UpdateSystem()
    End Sub
    Private Function ESB_Widerstand() As Double
        ' A missing interrupter counts as closed.
        If Me.Unterbrecher IsNot Nothing AndAlso Unterbrecher.unterbrochen Then
            Return UnterbrecherWiderstand
        Else
            Return Widerstand
        End If
    End Function
    Private Function ESB_Widerstand_PE() As Double
        If Me.Unterbrecher_PE IsNot Nothing AndAlso Unterbrecher_PE.unterbrochen Then
            Return UnterbrecherWiderstand
        Else
            Return Widerstand_PE
        End If
    End Function
End Class
