' Builds the full set of inputs for the protection-measure model and holds them in public fields
' for other code to read. Init creates the network, transformer, residual-current device,
' resistances, impedances, consumers, switches and protective devices in a fixed order. Objects
' that others take in their constructors are built first: R_K before the body contact, the
' switches before the impedances, and each fuse and breaker before the protective device that
' groups them. Every impedance gets the same clsMain.QuerschnittService, and QuerschnitteListe
' reads its list through that same service.
Imports InstromKernel
Imports Schutz

Public Class clsEingabedaten

    ''' <summary>
    ''' Created together with the instance itself; every other field stays Nothing until Init has
    ''' run.
    ''' </summary>
    Public Animation As New KFI.clsAnimation

    Public Netzsystem As Schutzmassnahmen.clsNetzsystem
    Public Trafo As clsTrafo
    Public Koerperkontakt As clsKoerperkontakt
    Public KoerperkontaktListe As KFI.clsKoerperkontakte

    Public R_ET As clsWiderstand
    Public R_EI As clsWiderstand
    Public R_ST As clsWiderstand
    Public R_Fa As clsWiderstand
    Public R_Fb As clsWiderstand
    Public R_K As clsWiderstand

    Public R_1 As clsImpedanz
    Public R_4 As clsImpedanz
    Public R_7a As clsImpedanz
    Public R_7b As clsImpedanz
    Public R_16 As clsImpedanz
    Public R_ZPA As clsImpedanz

    Public VerbraucherA As clsVerbraucher
    Public VerbraucherB As clsVerbraucher

    Public U_PE_1 As clsUnterbrecher
    Public U_PE_7a As clsUnterbrecher
    Public U_PE_7b As clsUnterbrecher
    Public U_R_16 As clsUnterbrecher
    Public U_PE_ZPA As clsUnterbrecher

    Public FI As clsFI

    Public IN8 As Schutzmassnahmen.clsSicherung
    Public IN13a As clsSchutzorgan
    Public IN13a_LS As clsLeistungsschalter
    Public IN13a_NH As clsSicherung
    Public IN13a_LSS As clsSicherung
    Public IN13b As clsSchutzorgan
    Public IN13b_LS As clsLeistungsschalter
    Public IN13b_NH As clsSicherung
    Public IN13b_LSS As clsSicherung

    Sub Init(Resourcen As clsResourcen)

        ' Cleared before any object is built. Init never sets it back, so turning updates on again
        ' is up to the caller.
        clsMain.UpdateEnabled = False

        Netzsystem = New clsNetzsystem(clsNetzsystem.enumTyp.TN)

        ' 400 / √3 ≈ 230.94 is the line-to-neutral value for a 400 V three-phase supply; the
        ' second argument works out to 0.015.
        Trafo = New clsTrafo(400 / Math.Sqrt(3), 15 / 1000)

        ' 3 / 100 passes 0.03.
        FI = New clsFI(3 / 100, True)

        R_ET = New clsWiderstand("R_ET", Resourcen.Text("Erdungswiderstand Transformator"), Resourcen.Text("Var_Subscript_ErdungTrafo"), 1.2, 0.1, 10000, 1, "", 3, True)
        R_EI = New clsWiderstand("R_EI", Resourcen.Text("Erdungswiderstand Installation"), Resourcen.Text("Var_Subscript_Erdung"), 2.5, 0.1, 10000, 1, "", 3, True)
        R_ST = New clsWiderstand("R_ST", Resourcen.Text("Standort Widerstand"), Resourcen.Text("Var_Subscript_Standort"), 1000.0, 0, 1000000, 1, "", 3, True)
        ' R_Fa and R_Fb take identical arguments except for their key and the "a" or "b" added to
        ' the localized subscript. Their value is written as 2.0 / 1000 = 0.002, next to a factor
        ' of 1 / 1000 and the prefix "m".
        R_Fa = New clsWiderstand("R_Fa", Resourcen.Text("Fehlerwiderstand"), String.Concat(Resourcen.Text("Var_Subscript_Fehlerstrom"), "a"), 2.0 / 1000, 0, 10000, 1 / 1000, "m", 3, False)
        R_Fb = New clsWiderstand("R_Fb", Resourcen.Text("Fehlerwiderstand"), String.Concat(Resourcen.Text("Var_Subscript_Fehlerstrom"), "b"), 2.0 / 1000, 0, 10000, 1 / 1000, "m", 3, False)
        ' Must exist before Koerperkontakt, which receives this object.
        R_K = New clsWiderstand("R_K", Resourcen.Text("Körperwiderstand"), Resourcen.Text("Var_Subscript_Koerper"), 0, 10, 1000000, 1, "", 0, True)

        KoerperkontaktListe = New KFI.clsKoerperkontakte

        Koerperkontakt = New clsKoerperkontakt(0, R_K)

        ' The switches are built before the impedances that take them. U_PE_ZPA is the only one of
        ' the five constructed with True.
        U_PE_1 = New clsUnterbrecher("PE_1", False)
        U_PE_7a = New clsUnterbrecher("PE_7a", False)
        U_PE_7b = New clsUnterbrecher("PE_7b", False)
        U_R_16 = New clsUnterbrecher("R_16", False)
        U_PE_ZPA = New clsUnterbrecher("PE_ZPA", True)

        ' R_16 gets its switch in the second-to-last argument; R_1, R_7a, R_7b and R_ZPA get
        ' theirs in the last one; R_4 gets none.
        R_1 = New clsImpedanz("R_1", 25, 100, True, False, "1", clsMain.QuerschnittService, Nothing, U_PE_1)
        R_4 = New clsImpedanz("R_4", 10, 10, True, False, "4", clsMain.QuerschnittService, Nothing, Nothing)
        R_7a = New clsImpedanz("R_7a", 1.5, 10, True, False, "7a", clsMain.QuerschnittService, Nothing, U_PE_7a)
        R_7b = New clsImpedanz("R_7b", 1.5, 10, True, False, "7b", clsMain.QuerschnittService, Nothing, U_PE_7b)
        R_16 = New clsImpedanz("R_16", 16, 10, False, False, "16", clsMain.QuerschnittService, U_R_16, Nothing)
        R_ZPA = New clsImpedanz("R_ZPA", 16, 10, False, False, Resourcen.Text("Var_Subscript_Zusatzpotenzialausgleich"), clsMain.QuerschnittService, Nothing, U_PE_ZPA)

        VerbraucherA = New clsVerbraucher("a", KFI.clsVerbraucherBase.enumVerbraucherTyp.Standort)
        VerbraucherB = New clsVerbraucher("b", KFI.clsVerbraucherBase.enumVerbraucherTyp.TN_System)

        IN8 = New clsSicherung("IN8", 12)

        ' Each side has separate fuse, miniature-fuse and breaker instances, each stored under its
        ' own key, so changing IN13a does not change IN13b.
        IN13a_NH = New clsSicherung("IN13a_NH", 12)
        IN13a_LSS = New clsSicherung("IN13a_LSS", 35)
        IN13a_LS = New clsLeistungsschalter("IN13a", 100, 3, 8)
        ' Groups the three objects built just above; it shares the key "IN13a" with the breaker.
        IN13a = New clsSchutzorgan("IN13a", clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter, IN13a_NH, IN13a_LS, IN13a_LSS)

        IN13b_NH = New clsSicherung("IN13b_NH", 12)
        IN13b_LSS = New clsSicherung("IN13b_LSS", 35)
        IN13b_LS = New clsLeistungsschalter("IN13b", 100, 3, 8)
        IN13b = New clsSchutzorgan("IN13b", clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter, IN13b_NH, IN13b_LS, IN13b_LSS)

    End Sub

    ''' <summary>
    ''' Shared and not cached: each read goes through clsMain.QuerschnittService. It needs no
    ''' instance and no prior call to Init, and it always returns the list the service holds at that
    ''' moment.
    ''' </summary>
    Public Shared ReadOnly Property QuerschnitteListe As List(Of Querschnitte.clsQuerschnitt)
        Get
            Return clsMain.QuerschnittService.QuerschnitteListe
        End Get
    End Property

End Class
