' Holds the circuit's input objects: three line impedances, three fuses and two consumers. Init
' builds them with fixed defaults and turns clsMain.UpdateEnabled off first. Their setters call
' clsMain.UpdateSystem, which then skips recalculating while the objects are being built. Init
' does not switch it back on. It reads clsMain.QuerschnittService, so clsMain.Init must run first.
Imports Querschnitte
Imports InstromKernel
Imports Spannungsfall.clsVerbraucherBase
Imports Schutz

Public Class clsEingabedaten

    Public R_1 As Spannungsfall.clsImpedanz
    Public R_2_2 As Spannungsfall.clsImpedanz
    Public R_2_3 As Spannungsfall.clsImpedanz
    Public Verbraucher2 As Spannungsfall.clsVerbraucher
    Public Verbraucher3 As Spannungsfall.clsVerbraucher
    Public IN_1 As Spannungsfall.clsSicherung
    Public IN_2_2 As clsSicherung
    Public IN_2_3 As Spannungsfall.clsSicherung

    Public Sub Init(ByVal Resourcen As clsResourcen)
        clsMain.UpdateEnabled = False
        'Impedanzen aufbauen
        R_1 = New Spannungsfall.clsImpedanz("R1", 16, 10, True, False, "L1", clsMain.QuerschnittService, "Kupfer")
        R_2_2 = New Spannungsfall.clsImpedanz("R2_2", 1.5, 10, True, False, "L2", clsMain.QuerschnittService, "Kupfer")
        R_2_3 = New Spannungsfall.clsImpedanz("R2_3", 6, 10, True, False, "L2", clsMain.QuerschnittService, "Kupfer")

        'Module
        IN_1 = New clsSicherung("IN1", 12)
        ' These IDs become part of the settings keys, e.g. "SicherungNH_2_SicherungID".
        IN_2_2 = New clsSicherung("NH_2", 5)
        IN_2_3 = New clsSicherung("NH_3", 8)

        ' Power goes straight into a field in the consumer's constructor, so it is not written to
        ' the settings here.
        Verbraucher2 = New clsVerbraucher("a", enumVerbraucherTyp.einphasig, 3600, "V")
        Verbraucher3 = New Spannungsfall.clsVerbraucher("b", enumVerbraucherTyp.dreiphasig, 22100, "V")
    End Sub

    Public Shared ReadOnly Property QuerschnitteListe() As System.Collections.Generic.List(Of Querschnitte.clsQuerschnitt)
        Get
            Return clsMain.QuerschnittService.QuerschnitteListe
        End Get
    End Property

End Class
