' Shows the protective-measures network diagram as a WPF page. It binds each drawn circuit element
' to its object in the shared input data `clsMain.Eingabedaten`, links elements to their
' measured-value displays, and drives current-flow animation from named values in `clsMain.ESB`.
' The expected order is: constructor, then `InitResource` (needs `Messintrumente` from the
' constructor), then `ElementeInitialisieren` (binds data and subscribes to animation changes).
' After that, `RefreshData` and `SetTitle` are called repeatedly. Click handlers either change the
' shared input data or open modal dialogs on it and then clear mouse highlights. Most members
' report exceptions through `AppError.Message` instead of letting them propagate.
Imports System.Windows.Controls
Imports System.Windows
Imports SyviNor

Partial Public Class NetzBildPage
    Inherits Page

    ''' <summary>
    ''' Helper for the three meter controls, created in the constructor. `InitResource` and
    ''' `RefreshData` call it, so if the constructor fails before this assignment both calls throw
    ''' and only log through their catch blocks.
    ''' </summary>
    Private Messintrumente As clsMessinstrumente

#Region "Constructors"
    Public Sub New()
        ' Construction errors are reported and swallowed, so the page object still exists even if
        ' initialisation stopped partway.
        Try
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Messintrumente = new clsMessinstrumente(UB_Messgeraet, IK_Messgeraet, UF_Messgeraet)
            ' The save-texts button starts hidden; its click handler below writes the resource
            ' texts.
            TexteSpeichernButton.Visibility = Visibility.Collapsed
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Loads localised texts into labels and tooltips. It must run after the constructor, because
    ''' it uses `Messintrumente`.
    ''' </summary>
    Public Sub InitResource(ByVal Resourcen As InstromKernel.clsResourcen)
        Try


            Messintrumente.Init(Resourcen)
            ' `K1` is the title prefix; `SetTitle` appends the network type to it, for example
            ' "System" followed by " TN".
            Netzsystem.Bezeichnung.K1 = Resourcen.Text("System")
            ToolTipService.SetToolTip(TN_Button, Resourcen.Text("System") & " TN")
            ToolTipService.SetToolTip(TT_Button, Resourcen.Text("System") & " TT")
            ToolTipService.SetToolTip(IT_Button, Resourcen.Text("System") & " IT")

            ' The same resource key is formatted with "A" or "B", so both fault buttons share one
            ' parameterised text.
            ToolTipService.SetToolTip(FehlerAButton, Resourcen.Text("Tooltip_Kurzschluss_am_Verbraucher", "A"))
            ToolTipService.SetToolTip(FehlerBButton, Resourcen.Text("Tooltip_Kurzschluss_am_Verbraucher", "B"))

            ' Start and Stopp share one tooltip, since only one of them is visible at a time.
            ToolTipService.SetToolTip(AnimationButton_Start, Resourcen.Text("Tooltip_Animation"))
            ToolTipService.SetToolTip(AnimationButton_Stopp, Resourcen.Text("Tooltip_Animation"))

            ToolTipService.SetToolTip(ErsatzschaltbildButton, Resourcen.Text("Tooltip_Ersatzschaltbild"))
            ToolTipService.SetToolTip(WirkungsbereichButton, Resourcen.Text("Tooltip_Wirkungsbereich"))

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Connects every element on the page to its data in `clsMain.Eingabedaten`. Each call adds
    ''' another `PropertyChanged` subscription at the `AddHandler` below, so calling it again makes
    ''' `onEingabedatenChanged` run once per subscription.
    ''' </summary>
    Public Sub ElementeInitialisieren()
        Try

            With clsMain.Eingabedaten
                ' The animation settings object is stored globally on `KFI.StromAnimation`, not
                ' per element.
                KFI.StromAnimation.Animation = .Animation
                R_EI.Init(.R_EI)
                R_ET.Init(.R_ET)
                R_ST.Init(.R_ST)

                ' The fault elements also get the animation settings, their consumer and the
                ' button that toggles their `Vorhanden` flag.
                R_fa.Init(.Animation, .VerbraucherA, .R_Fa, FehlerAButton)
                R_fb.Init(.Animation, .VerbraucherB, .R_Fb, FehlerBButton)

                RL1.Init(.R_1)
                RL4.Init(.R_4)
                RL7a.Init(.VerbraucherA, .R_7a)
                RL7b.Init(.VerbraucherB, .R_7b)
                ' Both R16 drawings are bound to the same `R_16` data; the click handler for
                ' either one unmarks all four related controls.
                RL16_TN.Init(.R_16)
                RL16_TT_IT.Init(.R_16)
                R_ZPA.Init(.VerbraucherA, .R_ZPA)
                FI_Schalter.Init(.FI)
                IN8.Init(.IN8)
                IN13a.Init(.IN13a, .VerbraucherA)
                IN13b.Init(.IN13b, .VerbraucherB)
                ' The body-contact element receives the resources plus the current contact and the
                ' list of available contacts.
                Koerperkontakt.Init(InstromKernel.Anwendung.resources,.Animation, .Koerperkontakt, .KoerperkontaktListe)

                PE_EI.Init(.U_R_16)
                PE_L1.Init(.U_PE_1)
                PE_L7a.Init(.U_PE_7a)
                PE_L7b.Init(.U_PE_7b)
                ' `PE_ZPA` is given the `R_ZPA` element, which was already initialised further up.
                PE_ZPA.Init(.VerbraucherA, .U_PE_ZPA, R_ZPA)

                ' Each consumer receives its cable, protection device and fault elements, all
                ' initialised above. Consumer B gets `Nothing` for the PE and ZPA slots, so only A
                ' has those branches.
                VerbraucherA.Init(.VerbraucherA, RL7a, IN13a, PE_ZPA, R_ZPA, R_fa)
                VerbraucherB.Init(.VerbraucherB, RL7b, IN13b, Nothing, Nothing, R_fb)

                ' The network element gets the three type buttons; their click handlers below set
                ' `Netzsystem.Typ` on the input data.
                Netzsystem.Init(.Netzsystem, TN_Button, TT_Button, IT_Button)

                ' Makes the Start/Stopp visibility match the animation mode already stored in the
                ' input data.
                SetButtonStateAnimation()

                ' Only the "Animationsmodus" property name is acted on; see
                ' `onEingabedatenChanged`.
                AddHandler clsMain.Eingabedaten.Animation.PropertyChanged, AddressOf onEingabedatenChanged

                'Anzeigen setzen
                With R_ZPA
                    .MesswertAnzeige = Anzeige_R_ZPA
                End With
                With R_ET
                    .MesswertAnzeige = Anzeige_R_ET
                End With
                With R_EI
                    .MesswertAnzeige = Anzeige_R_EI
                End With
                With R_ST
                    .MesswertAnzeige = Anzeige_R_ST
                End With
                With RL1
                    .MesswertAnzeige = Anzeige_RL1
                End With
                With RL4
                    .MesswertAnzeige = Anzeige_RL4
                End With
                With FI_Schalter
                    .MesswertAnzeige = Anzeige_IdN
                End With
                With R_fa
                    .MesswertAnzeige = Anzeige_R_fa
                End With
                With RL7a
                    .MesswertAnzeige = Anzeige_RL7a
                End With
                With IN13a
                    .MesswertAnzeige = Anzeige_IN13a
                End With
                With r_fb
                    .MesswertAnzeige = Anzeige_R_fb
                End With
                With RL7b
                    .MesswertAnzeige = Anzeige_RL7b
                End With
                With IN13b
                    .MesswertAnzeige = Anzeige_IN13b
                End With
                With Koerperkontakt
                    .MesswertAnzeige = Anzeige_RK
                End With
                With RL16_TT_IT
                    .MesswertAnzeige = Anzeige_RL16_TT_IT
                End With
                With RL16_TN
                    .MesswertAnzeige = Anzeige_RL16_TN
                End With
                With IN8
                    .MesswertAnzeige = Anzeige_IN8
                End With
            End With
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the window title from the prefix set in `InitResource` and the current network type.
    ''' For example, K1 "System" and type TT give Wert " TT" and title "System TT". It then asks the
    ''' main window to show this page.
    ''' </summary>
    Public Sub SetTitle()
        Try
            With Netzsystem
                .Bezeichnung.Wert = " " & .NetzsystemTyp.ToString()
                Title = .Bezeichnung.K1 & .Bezeichnung.Wert
                MainWindow.GetInstance.ChangePage(Me)
            End With
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pulls the latest results: the `Berechnen` flag from `clsMain.ESB` controls the body-contact
    ''' arrows, the meters adapt to ESB and `Auswertung`, and then the animation currents are
    ''' recomputed.
    ''' </summary>
    Public Sub RefreshData()
        Try

            With clsMain.ESB
                Koerperkontakt.ShowPFeile = .Berechnen
                Messintrumente.AnzeigeAnpassen(clsMain.ESB, clsMain.Auswertung)
            End With
            StromAnimationSetzen()

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only when the active faults match the network type. IT needs both faults A and B; TN
    ''' and TT need exactly one of them. For example, TN with fault A only gives True, TN with both
    ''' gives False, IT with A only gives False, and no fault gives False.
    ''' </summary>
    Private ReadOnly Property WerteVorhanden() As Boolean
        Get
        Try
            With clsMain.Eingabedaten
                ' The outer test filters out the no-fault case, which falls through to the final
                ' `Return False`.
                If ESB_Base.FehlerA OrElse ESB_Base.FehlerB Then
                    If ESB_Base.FehlerA AndAlso ESB_Base.FehlerB Then
                        Return .Netzsystem.Typ = clsNetzsystem.enumTyp.IT
                    Else
                        Return Not .Netzsystem.Typ = clsNetzsystem.enumTyp.IT
                    End If
                End If

            End With
            Return False
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
        End Get
    End Property

    ''' <summary>
    ''' Sets the current of every animated segment. When animation mode is on and `WerteVorhanden`
    ''' holds, currents are read by name from `clsMain.ESB`; otherwise every segment is set to zero.
    ''' Each branch assigns every segment, so no value from an earlier state is left behind.
    ''' </summary>
    Private Sub StromAnimationSetzen()
        Try
            With clsMain.Eingabedaten
                If .Animation.Modus AndAlso WerteVorhanden Then
                '---------------------------------XB-L1/a-----------------------------------------------------------------------
                'XB-L1/a1  Durchgang Neutralleiter-Phase L1 => a 
                'XB – L1/a3 Durchgang Phase L1 => Neutralleiter a 
                'XB – L3/b1 Durchgang Phase L3 => Neutralleiter b  
                'XB – L3/b3 Durchgang Neutralleiter – Phase L3 => b 
                    With clsMain.ESB
                        ' In TN and TT, `WerteVorhanden` guarantees exactly one fault, so the
                        ' `FehlerA` test picks A, and the `Else` part means fault B only. `Case
                        ' Else` covers IT, where both faults are active.
                        Select Case clsMain.Eingabedaten.Netzsystem.Typ
                            Case clsNetzsystem.enumTyp.TN
                                If ESB_Base.FehlerA Then
                                    ' The consumer type of A decides whether `I_Fa` goes to
                                    ' segment a1 or a3; the other segment is set to zero.
                                    If clsMain.Eingabedaten.VerbraucherA.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                                        Stromanimation_XT_L1_a1.Strom = .Wert("I_Fa")
                                        Stromanimation_XT_L1_a3.Strom = 0
                                    Else
                                        Stromanimation_XT_L1_a1.Strom = 0
                                        Stromanimation_XT_L1_a3.Strom = .Wert("I_Fa")
                                    End If

                                    Stromanimation_XT_L3_b1.Strom = 0
                                    Stromanimation_XT_L3_b3.Strom = 0

                                    ' With fault A in TN, PEa carries `I_4PE` and the PE
                                    ' conductors R1 and R4 later get the negated `I_1PE` and
                                    ' `I_4PE`.
                                    Stromanimation_PEa.Strom = .Wert("I_4PE")
                                    Stromanimation_PEb.Strom = 0

                                    Stromanimation_Va.Strom = .Wert("I_Fa")
                                    Stromanimation_Vb.Strom = 0
                                Else
                                    Stromanimation_XT_L1_a1.Strom = 0
                                    Stromanimation_XT_L1_a3.Strom = 0

                                    If clsMain.Eingabedaten.VerbraucherB.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                                        Stromanimation_XT_L3_b1.Strom = .Wert("I_Fb")
                                        Stromanimation_XT_L3_b3.Strom = 0
                                    Else
                                        Stromanimation_XT_L3_b1.Strom = 0
                                        Stromanimation_XT_L3_b3.Strom = .Wert("I_Fb")
                                    End If

                                    ' With fault B in TN, PEa and Va carry the `I_KST` value, with
                                    ' PEa negated, while PEb and Vb carry `I_Fb`.
                                    Stromanimation_PEa.Strom = - .Wert("I_KST")
                                    Stromanimation_PEb.Strom = .Wert("I_Fb")

                                    Stromanimation_Va.Strom = .Wert("I_KST")
                                    Stromanimation_Vb.Strom = .Wert("I_Fb")
                                End If

                                ' These assignments apply to TN whichever fault is active. The TN
                                ' earth segment `EI_TN` gets `I_EI` and the TT/IT variant is
                                ' zeroed.
                                Stromanimation_ST.Strom = .Wert("I_KST")

                                Stromanimation_ET.Strom = .Wert("I_ET")

                                Stromanimation_EI_TN.Strom = .Wert("I_EI")
                                Stromanimation_EI_TT_IT.Strom = 0

                                Stromanimation_N.Strom = .Wert("I_F")

                                Stromanimation_PE_R1.Strom = - .Wert("I_1PE")
                                Stromanimation_PE_R4.Strom = - .Wert("I_4PE")

                            ' TT mirrors TN, except that PEa uses `Is_PE` for fault A. The
                            ' earthing segment `ET` carries `I_F`, the TT/IT earth segment carries
                            ' the negated `Is_PE`, and the PE conductors R1 and R4 stay at zero.
                            Case clsNetzsystem.enumTyp.TT
                                If ESB_Base.FehlerA Then
                                    If clsMain.Eingabedaten.VerbraucherA.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                                        Stromanimation_XT_L1_a1.Strom = .Wert("I_Fa")
                                        Stromanimation_XT_L1_a3.Strom = 0
                                    Else
                                        Stromanimation_XT_L1_a1.Strom = 0
                                        Stromanimation_XT_L1_a3.Strom = .Wert("I_Fa")
                                    End If

                                    Stromanimation_XT_L3_b1.Strom = 0
                                    Stromanimation_XT_L3_b3.Strom = 0

                                    Stromanimation_PEa.Strom = .Wert("Is_PE")
                                    Stromanimation_PEb.Strom = 0

                                    Stromanimation_Va.Strom = .Wert("I_Fa")
                                    Stromanimation_Vb.Strom = 0
                                Else
                                    Stromanimation_XT_L1_a1.Strom = 0
                                    Stromanimation_XT_L1_a3.Strom = 0

                                    If clsMain.Eingabedaten.VerbraucherB.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                                        Stromanimation_XT_L3_b1.Strom = .Wert("I_Fb")
                                        Stromanimation_XT_L3_b3.Strom = 0
                                    Else
                                        Stromanimation_XT_L3_b1.Strom = 0
                                        Stromanimation_XT_L3_b3.Strom = .Wert("I_Fb")
                                    End If

                                    Stromanimation_PEa.Strom = -.Wert("I_KST")
                                    Stromanimation_PEb.Strom = .Wert("I_Fb")

                                    Stromanimation_Va.Strom =  .Wert("I_KST")
                                    Stromanimation_Vb.Strom = .Wert("I_Fb")
                                End If

                                Stromanimation_ST.Strom = .Wert("I_KST")

                                Stromanimation_ET.Strom = .Wert("I_F")

                                Stromanimation_EI_TN.Strom = 0
                                Stromanimation_EI_TT_IT.Strom = -.Wert("Is_PE")

                                Stromanimation_N.Strom = .Wert("I_F")

                                Stromanimation_PE_R1.Strom = 0
                                Stromanimation_PE_R4.Strom = 0

                            ' IT with both faults: paths a and b are set together. Vb gets the
                            ' negated `I_Fb`, `ST` and the TT/IT earth segment both carry `I_EI`,
                            ' and `ET`, `N` and the R1/R4 PE conductors are zero.
                            Case Else
                                If clsMain.Eingabedaten.VerbraucherA.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                                    Stromanimation_XT_L1_a1.Strom = .Wert("I_Fa")
                                    Stromanimation_XT_L1_a3.Strom = 0
                                Else
                                    Stromanimation_XT_L1_a1.Strom = 0
                                    Stromanimation_XT_L1_a3.Strom = .Wert("I_Fa")
                                End If

                                If clsMain.Eingabedaten.VerbraucherB.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                                    Stromanimation_XT_L3_b1.Strom = .Wert("I_Fb")
                                    Stromanimation_XT_L3_b3.Strom = 0

                                Else
                                    Stromanimation_XT_L3_b1.Strom = 0
                                    Stromanimation_XT_L3_b3.Strom = .Wert("I_Fb")

                                End If

                                Stromanimation_PEa.Strom = .Wert("I_7aPE")
                                Stromanimation_PEb.Strom = .Wert("I_Fb")

                                Stromanimation_Va.Strom = .Wert("I_Fa")
                                Stromanimation_Vb.Strom = - .Wert("I_Fb")
                                Stromanimation_ST.Strom = .Wert("I_EI")

                                Stromanimation_ET.Strom = 0

                                Stromanimation_EI_TN.Strom = 0
                                Stromanimation_EI_TT_IT.Strom = .Wert("I_EI")

                                Stromanimation_N.Strom = 0

                                Stromanimation_PE_R1.Strom = 0
                                Stromanimation_PE_R4.Strom = 0

                        End Select

                        ' The body-contact and ZPA currents are set for every network type after
                        ' the type-specific part.
                        Stromanimation_K.Strom = .Wert("I_K")

                        ' This test reads the page element's `Verbrauchertyp`, while the branches
                        ' above read `Typ` from the input data. `I_ZPA` goes to ZPA1 for a
                        ' consumer and to ZPA3 otherwise.
                        If VerbraucherA.Verbrauchertyp = KFI.clsVerbraucherBase.enumVerbraucherTyp.Verbraucher Then
                            Stromanimation_ZPA1.Strom = .Wert("I_ZPA")
                            Stromanimation_ZPA3.Strom = 0
                        Else
                            Stromanimation_ZPA1.Strom = 0
                            Stromanimation_ZPA3.Strom = .Wert("I_ZPA")
                        End If
                    End With
                Else
                    ' Animation off, or no matching fault combination: every segment set in the
                    ' branches above is reset to zero.
                    Stromanimation_XT_L1_a1.Strom = 0
                    Stromanimation_XT_L1_a3.Strom = 0
                    Stromanimation_XT_L3_b1.Strom = 0
                    Stromanimation_XT_L3_b3.Strom = 0

                    Stromanimation_PEa.Strom = 0
                    Stromanimation_PEb.Strom = 0
                    Stromanimation_ZPA1.Strom = 0
                    Stromanimation_ZPA3.Strom = 0
                    Stromanimation_K.Strom = 0
                    Stromanimation_ST.Strom = 0
                    Stromanimation_ET.Strom = 0
                    Stromanimation_EI_TN.Strom = 0
                    Stromanimation_EI_TT_IT.Strom = 0
                    Stromanimation_N.Strom = 0
                    Stromanimation_PE_R1.Strom = 0
                    Stromanimation_PE_R4.Strom = 0
                    Stromanimation_Va.Strom = 0
                    Stromanimation_Vb.Strom = 0
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Persists the resource texts through the application's shared resources object.
    ''' </summary>
    Private Sub TexteSpeichernButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TexteSpeichernButton.Click
        InstromKernel.Anwendung.resources.SaveResourcen
    End Sub

#Region "Actions"
    ''' <summary>
    ''' Handler subscribed in `ElementeInitialisieren`. Only the "Animationsmodus" property triggers
    ''' a recalculation, and it has no exception handling of its own beyond what
    ''' `StromAnimationSetzen` does.
    ''' </summary>
    Public Sub onEingabedatenChanged(ByVal sender As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        Select Case args.PropertyName
            Case "Animationsmodus"
                StromAnimationSetzen()
        End Select
    End Sub
    ''' <summary>
    ''' Switches the main window to the shared Wirkungsbereich page held by `clsMain`.
    ''' </summary>
    Private Sub WirkungsbereichButton_Click(sender As Object, e As RoutedEventArgs) Handles WirkungsbereichButton.Click
        MainWindow.GetInstance.ChangePage(clsMain.WirkungsbereichPage)
    End Sub

    ''' <summary>
    ''' The dialog is modal and owned by the main window, so this handler returns only after it
    ''' closes.
    ''' </summary>
    Private Sub ErsatzschaltbildButton_Click(sender As Object, e As RoutedEventArgs) Handles ErsatzschaltbildButton.Click
        Try
            Dim ErsatzschaltbilderDialog As New ErsatzschaltbilderDialog
            ErsatzschaltbilderDialog.Owner = MainWindow.GetInstance
            ErsatzschaltbilderDialog.ShowDialog()
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles only the fault flag in the input data; this handler does not recompute the page
    ''' itself.
    ''' </summary>
    Private Sub FehlerAButton_Click(sender As Object, e As RoutedEventArgs) Handles FehlerAButton.Click
        clsMain.Eingabedaten.R_Fa.Vorhanden = Not clsMain.Eingabedaten.R_Fa.Vorhanden
    End Sub

    Private Sub FehlerBButton_Click(sender As Object, e As RoutedEventArgs) Handles FehlerBButton.Click
        clsMain.Eingabedaten.R_Fb.Vorhanden = Not clsMain.Eingabedaten.R_Fb.Vorhanden
    End Sub

    ''' <summary>
    ''' After setting the mode, the visibility swap leaves only the Stopp button showing.
    ''' </summary>
    Private Sub AnimationButton_Start_Click(sender As Object, e As RoutedEventArgs) Handles AnimationButton_Start.Click
        clsMain.Eingabedaten.Animation.Modus = True
        SetButtonStateAnimation()
    End Sub

    Private Sub AnimationButton_Stopp_Click(sender As Object, e As RoutedEventArgs) Handles AnimationButton_Stopp.Click
        clsMain.Eingabedaten.Animation.Modus = False
        SetButtonStateAnimation()
    End Sub

    ''' <summary>
    ''' The type buttons only change the input data; the title is updated separately by `SetTitle`.
    ''' </summary>
    Private Sub TN_Button_Click(sender As Object, e As RoutedEventArgs) Handles TN_Button.Click
        clsMain.Eingabedaten.Netzsystem.Typ = clsNetzsystem.enumTyp.TN
    End Sub

    Private Sub TT_Button_Click(sender As Object, e As RoutedEventArgs) Handles TT_Button.Click
        clsMain.Eingabedaten.Netzsystem.Typ = clsNetzsystem.enumTyp.TT
    End Sub

    Private Sub IT_Button_Click(sender As Object, e As RoutedEventArgs) Handles IT_Button.Click
        clsMain.Eingabedaten.Netzsystem.Typ = clsNetzsystem.enumTyp.IT
    End Sub

    ''' <summary>
    ''' Keeps exactly one of Start and Stopp visible, according to the stored mode.
    ''' </summary>
    Private Sub SetButtonStateAnimation()
        If clsMain.Eingabedaten.Animation.Modus Then
            AnimationButton_Start.Visibility = Visibility.Collapsed
            AnimationButton_Stopp.Visibility = Visibility.Visible
        Else
            AnimationButton_Start.Visibility = Visibility.Visible
            AnimationButton_Stopp.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Opens a modal resistor editor for the given data object. Because `ShowDialog` blocks, the
    ''' callers' `Unmark` calls run after the dialog closes.
    ''' </summary>
    Private Sub ShowWiderstandDialog(ByVal R As clsWiderstand)
        Dim myWiderstandDialog As New KFI.WiderstandDialog()
        myWiderstandDialog.Owner = MainWindow.GetInstance
        myWiderstandDialog.Init(InstromKernel.Anwendung.resources, R)
        myWiderstandDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' The element and its display share this handler; after the dialog, the highlight is cleared
    ''' on both.
    ''' </summary>
    Private Sub R_EI_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_R_EI.MouseLeftButtonDown, R_EI.MouseLeftButtonDown
        ShowWiderstandDialog(clsMain.Eingabedaten.R_EI)
        R_EI.MouseFrame.Unmark
        Anzeige_R_EI.MouseFrame.Unmark
    End Sub

    Private Sub R_ET_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_R_ET.MouseLeftButtonDown, R_ET.MouseLeftButtonDown
        ShowWiderstandDialog(clsMain.Eingabedaten.R_ET)
        R_ET.MouseFrame.Unmark
        Anzeige_R_ET.MouseFrame.Unmark
    End Sub

    Private Sub R_ST_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_R_ST.MouseLeftButtonDown, R_ST.MouseLeftButtonDown
        ShowWiderstandDialog(clsMain.Eingabedaten.R_ST)
        R_ST.MouseFrame.Unmark
        Anzeige_R_ST.MouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' Only the display is wired here; the fault element itself is unmarked through its own
    ''' `Unmark` rather than through a `MouseFrame`.
    ''' </summary>
    Private Sub R_fa_Anzeige_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_R_fa.MouseLeftButtonDown
        ShowWiderstandDialog(clsMain.Eingabedaten.R_Fa)
        Anzeige_R_fa.MouseFrame.Unmark
        R_fa.Unmark
    End Sub

    Private Sub R_fb_Anzeige_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_R_fb.MouseLeftButtonDown
        ShowWiderstandDialog(clsMain.Eingabedaten.R_Fb)
        Anzeige_R_fb.MouseFrame.Unmark
        R_fb.Unmark
    End Sub


    ''' <summary>
    ''' Opens a modal cable-impedance editor for the given data object, owned by the main window.
    ''' </summary>
    Private Sub ShowKabelDialog(ByVal Impedanz As clsImpedanz)
        Dim myKabelDialog As New KFI.KabelDialog()
        myKabelDialog.Owner = MainWindow.GetInstance
        myKabelDialog.Init(InstromKernel.Anwendung.resources, Impedanz)
        myKabelDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Cable elements expose their highlight as `myMouseFrame`, while displays use `MouseFrame`.
    ''' </summary>
    Private Sub RL1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RL1.MouseLeftButtonDown, Anzeige_RL1.MouseLeftButtonDown
        ShowKabelDialog(clsMain.Eingabedaten.R_1)
        RL1.myMouseFrame.Unmark
        Anzeige_RL1.MouseFrame.Unmark
    End Sub

    Private Sub RL4_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RL4.MouseLeftButtonDown, Anzeige_RL4.MouseLeftButtonDown
        ShowKabelDialog(clsMain.Eingabedaten.R_4)
        RL4.myMouseFrame.Unmark
        Anzeige_RL4.MouseFrame.Unmark
    End Sub

    Private Sub RL7a_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RL7a.MouseLeftButtonDown, Anzeige_RL7a.MouseLeftButtonDown
        ShowKabelDialog(clsMain.Eingabedaten.R_7a)
        RL7a.myMouseFrame.Unmark
        Anzeige_RL7a.MouseFrame.Unmark
    End Sub

    Private Sub RL7b_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RL7b.MouseLeftButtonDown, Anzeige_RL7b.MouseLeftButtonDown
        ShowKabelDialog(clsMain.Eingabedaten.R_7b)
        RL7b.myMouseFrame.Unmark
        Anzeige_RL7b.MouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' One handler serves both R16 drawings and both of their displays, because all four show the
    ''' same `R_16` data.
    ''' </summary>
    Private Sub RL16_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RL16_TT_IT.MouseLeftButtonDown, Anzeige_RL16_TT_IT.MouseLeftButtonDown, RL16_TN.MouseLeftButtonDown, Anzeige_RL16_TN.MouseLeftButtonDown
        ShowKabelDialog(clsMain.Eingabedaten.R_16)
        RL16_TN.myMouseFrame.Unmark
        RL16_TT_IT.myMouseFrame.Unmark
        Anzeige_RL16_TN.MouseFrame.Unmark
        Anzeige_RL16_TT_IT.MouseFrame.Unmark
    End Sub

    Private Sub R_ZPA_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles R_ZPA.MouseLeftButtonDown, Anzeige_R_ZPA.MouseLeftButtonDown
        ShowKabelDialog(clsMain.Eingabedaten.R_ZPA)
        R_ZPA.Unmark
        Anzeige_R_ZPA.MouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' The dialog receives the current contact and the full contact list, and the body-contact
    ''' element is unmarked inside this helper.
    ''' </summary>
    Private Sub ShowKoerperkontaktDialog(ByVal K As clsKoerperkontakt)
        Dim myKoerperkontaktDialog As New KFI.KoerperkontaktDialog()
        myKoerperkontaktDialog.Owner = MainWindow.GetInstance
        myKoerperkontaktDialog.Init(InstromKernel.Anwendung.resources, K, clsMain.Eingabedaten.KoerperkontaktListe.Liste)
        myKoerperkontaktDialog.ShowDialog()
        Koerperkontakt.MouseFrame.Unmark
    End Sub

    Private Sub RK_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_RK.MouseLeftButtonDown
        ShowKoerperkontaktDialog(clsMain.Eingabedaten.Koerperkontakt)
        Anzeige_RK.MouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' Opens the residual-current device editor for the given data, modal and owned by the main
    ''' window.
    ''' </summary>
    Private Sub ShowFISchalterDialog(ByVal FI_Schalter As clsFI)
        Dim myFISchalterDialog As New KFI.FISchalterDialog()
        myFISchalterDialog.Owner = MainWindow.GetInstance
        myFISchalterDialog.Init(InstromKernel.Anwendung.resources, FI_Schalter)
        myFISchalterDialog.ShowDialog()
    End Sub

    Private Sub FISchalter_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_IdN.MouseLeftButtonDown
        ShowFISchalterDialog(clsMain.Eingabedaten.FI)
        Anzeige_IdN.MouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' This helper and the next one use the same `SicherungDialog`; they differ only in the string
    ''' passed to `Init`.
    ''' </summary>
    Private Sub ShowNHSicherungDialog(ByVal NHSicherung As clsSicherung)
        Dim mySicherungDialog As New SicherungDialog()
        mySicherungDialog.Owner = MainWindow.GetInstance
        mySicherungDialog.Init(InstromKernel.Anwendung.resources, "F", NHSicherung)
        mySicherungDialog.ShowDialog()
    End Sub

    Private Sub ShowLeitungsschutzschalterDialog(ByVal Leitungsschutzschalter As clsSicherung)
        Dim mySicherungDialog As New SicherungDialog()
        mySicherungDialog.Owner = MainWindow.GetInstance
        mySicherungDialog.Init(InstromKernel.Anwendung.resources, "LS", Leitungsschutzschalter)
        mySicherungDialog.ShowDialog()
    End Sub
    ''' <summary>
    ''' Circuit breakers use their own dialog type instead of `SicherungDialog`.
    ''' </summary>
    Private Sub ShowLeistungsschalterDialog(ByVal Leistungsschalter As clsLeistungsschalter)
        Dim myLeistungsschalterDialog As New LeistungsschalterDialog()
        myLeistungsschalterDialog.Owner = MainWindow.GetInstance
        myLeistungsschalterDialog.Init(InstromKernel.Anwendung.resources, Leistungsschalter)
        myLeistungsschalterDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' The fuse element and its display share this handler and open the editor for `IN8`.
    ''' </summary>
    Private Sub NHSicherung_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IN8.MouseLeftButtonDown, Anzeige_IN8.MouseLeftButtonDown
        ShowNHSicherungDialog(clsMain.eingabedaten.IN8)
        IN8.myMouseFrame.Unmark
        Anzeige_IN8.MouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' The dialog depends on the protection-device type currently set on the `IN13a` element. A
    ''' type not listed opens nothing, but the highlights are still cleared.
    ''' </summary>
    Private Sub IN13a_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_IN13a.MouseLeftButtonDown
        Select Case IN13a.Schutzorgantyp
            Case clsSchutzorgan.enumSchutzorganTyp.NHSicherung
                ShowNHSicherungDialog(clsMain.eingabedaten.IN13a.NHSicherung)
            Case clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter
                ShowLeitungsschutzschalterDialog(clsMain.eingabedaten.IN13a.Leitungsschutzschalter)
            Case clsSchutzorgan.enumSchutzorganTyp.Leistungsschalter
                ShowLeistungsschalterDialog(clsMain.eingabedaten.IN13a.Leistungsschalter)
        End Select
        Anzeige_IN13a.MouseFrame.Unmark
        IN13a.myMouseFrame.Unmark
    End Sub

    ''' <summary>
    ''' Same selection as for A, applied to consumer B's protection device `IN13b`.
    ''' </summary>
    Private Sub IN13b_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Anzeige_IN13b.MouseLeftButtonDown
        Select Case IN13b.Schutzorgantyp
            Case clsSchutzorgan.enumSchutzorganTyp.NHSicherung
                ShowNHSicherungDialog(clsMain.eingabedaten.IN13b.NHSicherung)
            Case clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter
                ShowLeitungsschutzschalterDialog(clsMain.eingabedaten.IN13b.Leitungsschutzschalter)
            Case clsSchutzorgan.enumSchutzorganTyp.Leistungsschalter
                ShowLeistungsschalterDialog(clsMain.eingabedaten.IN13b.Leistungsschalter)
        End Select
        Anzeige_IN13b.MouseFrame.Unmark
        IN13b.myMouseFrame.Unmark
    End Sub

#End Region

End Class
