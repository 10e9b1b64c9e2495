' Edits the protection-device parameters of one clsSicherung in a WPF dialog and plots the
' selected device's minimum and maximum tripping curves. Assigning the Sicherung property loads
' defaults if needed and fills cascading combo boxes from the clsSchutzService catalog: Bauform,
' then Charakteristik, then rated current, and for FI and LSFI devices also fault current and
' type. The selection lives in shared fields: BauformAuswahlID, CharakteristikAuswahl,
' IndexNennstrom, IndexFehlerstrom and SicherungDatenListe, whose order matches its combo so a
' combo index doubles as a list index. HauptIndex and KennlinienIndex map onto one of the two
' index fields depending on GeraeteKennung. Selection handlers refill the dependent combos and
' redraw through ZeichneKennlinie, while InitValue blocks the Bauform and Charakteristik handlers
' during loading. Accept validates the selection, writes it back through AcceptChanges and then
' lets the embedded vcc and bbc controls commit.
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class dlgSicherung

#Region "Member"

    Private _Sicherung As Netzeditor.clsSicherung
    ''' <summary>
    ''' ID of the chosen Bauform; an empty string means none is chosen, and InitDaten then skips
    ''' filling the dependent combos.
    ''' </summary>
    Private BauformAuswahlID As String
    Private CharakteristikAuswahl As String
    ''' <summary>
    ''' Count of characteristics found by Fill_ComboCharakteristik for the current Bauform.
    ''' cmbBauform_SelectionChanged reads it to decide whether the rated-current list must be
    ''' emptied.
    ''' </summary>
    Private AnzahlCharakteristiken As Integer

    ''' <summary>Index der ausgewählten Charakteristik und des ausgewählten Nennstromes (Hauptindex unabhängig vom Gerätetyp)</summary>
    Private IndexNennstrom As Integer
    ''' <summary>
    ''' For FI devices this indexes SicherungDatenListe, because it is their HauptIndex. For LSFI
    ''' devices it indexes the pair list returned by SicherungenLSFI for the selected device.
    ''' </summary>
    Private IndexFehlerstrom As Integer

    ''' <summary>
    ''' Parallel to cmbBauform.Items, so cmbBauform.SelectedIndex maps straight back to a Bauform
    ''' ID.
    ''' </summary>
    Private BauformIDListe As New List(Of String)
    ''' <summary>
    ''' Rebuilt by Fill_ComboNennstrom in the same order as the items it adds, so HauptIndex can
    ''' index it directly.
    ''' </summary>
    Private SicherungDatenListe As New List(Of stcSicherungDaten)

    ''' <summary>
    ''' The four curve arrays are filled by ZeichneKennlinie and read point by point by
    ''' Abschaltkurve_min and Abschaltkurve_max.
    ''' </summary>
    Private Phys_x_min() As Double      'Koordinate x der Kennlinie
    Private Phys_x_max() As Double      'Koordinate x der Kennlinie
    Private Phys_y_min() As Double      'Koordinate y der Kennlinie
    Private Phys_y_max() As Double      'Koordinate y der Kennlinie
    ''' <summary>
    ''' While True, cmbBauform_SelectionChanged and cmbCharakteristik_SelectionChanged return at
    ''' once, so programmatic selections made during loading do not cascade.
    ''' </summary>
    Private InitValue As Boolean        'Es werden Initialisierungen durchgeführt

#End Region

    ''' <summary>
    ''' One catalog entry behind a combo item: the device ID, its rated current in amperes and,
    ''' where used, a characteristic.
    ''' </summary>
    Private Structure stcSicherungDaten
        Public SicherungID As Integer
        Public Nennstrom As Double
        Public Charakteristik As String
    End Structure

    ''' <summary>
    ''' The setter is the dialog's entry point and must be called before the dialog is shown,
    ''' because every other member reads Sicherung.
    ''' </summary>
    Public Property Sicherung As Netzeditor.clsSicherung
        Get
            Return _Sicherung
        End Get
        Set(value As Netzeditor.clsSicherung)
            _Sicherung = value
            ' InitValue brackets Update so that the combo selections Update makes do not run the
            ' user-change handlers.
            InitValue = True
            ' An object without a Bauform gets default parameters first, so InitDaten always has
            ' values to preselect.
            If String.IsNullOrEmpty(_Sicherung.Param_Bauform) Then _Sicherung.SetDefaultParameter()
            Update()
            InitValue = False
        End Set
    End Property

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub Update()
        Try
            ' The embedded vcc and bbc controls are bound to the same object here and commit their
            ' own parts in ButtonAccept_Click.
            vcc.VerteilerObjekt = Sicherung
            bbc.Objekt = Sicherung
            InitSteuerelemente()
            InitTexte()

            ' Distribution-board elements hide both embedded controls; the protection-device
            ' fields stay visible.
            If IstBaustromverteilerElement Then
                vcc.Visibility = Windows.Visibility.Collapsed
                bbc.Visibility = Windows.Visibility.Collapsed
            End If

            ' FI devices swap the two current parameters on purpose: Param_Nennstrom2 preselects
            ' the fixed rated-current list in cmbNennstrom, and Param_Nennstrom preselects the
            ' catalog entry in cmbFehlerstrom. AcceptChanges writes them back the same way round.
            Select Case _Sicherung.GeraeteKennung
                Case "FI"
                    InitDaten(_Sicherung.Param_Bauform, _Sicherung.Param_Charakteristik, _Sicherung.Param_SicherungID, _Sicherung.Param_Nennstrom2, _Sicherung.Param_Nennstrom, _Sicherung.Param_Typ)
                Case "LSFI"
                    InitDaten(_Sicherung.Param_Bauform, _Sicherung.Param_Charakteristik, _Sicherung.Param_SicherungID, _Sicherung.Param_Nennstrom, _Sicherung.Param_Nennstrom2, _Sicherung.Param_Typ)
                Case Else
                    InitDaten(_Sicherung.Param_Bauform, _Sicherung.Param_Charakteristik, _Sicherung.Param_SicherungID, _Sicherung.Param_Nennstrom)
            End Select

        Catch ex As Exception
            SyviNor.AppError.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the window title from the class ID and shows the curve choice only for LSFI devices. It
    ''' shows the fault-current and type controls only for FI and LSFI devices.
    ''' </summary>
    Private Sub InitSteuerelemente()
        Try
            Title = Netzeditor.clsETNetz.ClassIDName(Sicherung.ClassID)
            If (Sicherung.GeraeteKennung = "LSFI") Then
                PanelKennlinieOptionen.Visibility = Windows.Visibility.Visible
            Else
                PanelKennlinieOptionen.Visibility = Windows.Visibility.Collapsed
            End If

            If ((Sicherung.GeraeteKennung = "LSFI") Or (Sicherung.GeraeteKennung = "FI")) Then
                lblFehlerstrom.Visibility = Windows.Visibility.Visible
                cmbFehlerstrom.Visibility = Windows.Visibility.Visible
                lblTyp.Visibility = Windows.Visibility.Visible
                cmbTyp.Visibility = Windows.Visibility.Visible
            Else
                lblFehlerstrom.Visibility = Windows.Visibility.Collapsed
                cmbFehlerstrom.Visibility = Windows.Visibility.Collapsed
                lblTyp.Visibility = Windows.Visibility.Collapsed
                cmbTyp.Visibility = Windows.Visibility.Collapsed
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every combo from the given initial values in cascade order and then registers the
    ''' two curve callbacks and draws. Each step runs only if the one before left a selection; for
    ''' example, an unknown Bauform among several leaves BauformAuswahlID empty, and everything
    ''' below stays empty. Returns False after reporting an exception.
    ''' </summary>
    Private Function InitDaten(ByVal InitBauform As String, ByVal InitCharakteristik As String, ByVal InitSicherungID As Integer, ByVal InitNennstrom As Double, Optional ByVal InitFehlerstrom As Double = 0, Optional ByVal Typ As String = "") As Boolean
        Try
            cmbCharakteristik.Items.Clear()
            cmbNennstrom.Items.Clear()
            BauformAuswahlID = InitBauform

            Fill_ComboBauform()
            ' Both indices start unset. The fill calls below set them only when an initial value
            ' matches a catalog value.
            HauptIndex = -1
            IndexFehlerstrom = -1

            If BauformAuswahlID <> "" Then
                If Fill_ComboCharakteristik(InitCharakteristik) Then
                    ' CharakteristikAuswahl can be Nothing when the Bauform has no
                    ' characteristics; in Visual Basic, Nothing compares equal to an empty string,
                    ' so this check also skips that case.
                    If CharakteristikAuswahl <> "" Then
                        ' Non-FI devices fill cmbNennstrom from the catalog here; FI devices get
                        ' the fixed FI_Nennstroeme table instead, chosen in FillNennstrom.
                        FillNennstrom(InitNennstrom)
                        Select Case Sicherung.GeraeteKennung
                            Case "FI"
                                ' For FI devices the catalog devices go into cmbFehlerstrom, which
                                ' fills SicherungDatenListe and sets IndexFehlerstrom, their
                                ' HauptIndex.
                                Fill_ComboNennstrom(InitFehlerstrom, cmbFehlerstrom)
                                Fill_ComboTyp(Typ)
                            Case "LSFI"
                                ' LSFI needs the rated current already selected, because its
                                ' fault-current choices depend on the selected device ID.
                                Fill_ComboNennstrom_des_LSFI(InitFehlerstrom, cmbFehlerstrom)
                                Fill_ComboTyp(Typ)
                        End Select
                    End If
                End If
            End If
            ' Blue is the minimum tripping curve and green the maximum. Both are read through the
            ' callbacks below, which serve whatever the arrays hold when Zeichnen runs.
            With Abschaltkurven
                .AddKurve(AddressOf Abschaltkurve_min, New SolidColorBrush(Colors.Blue), 3, Nothing)
                .AddKurve(AddressOf Abschaltkurve_max, New SolidColorBrush(Colors.Green), 3, Nothing)
            End With
            ZeichneKennlinie()
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every visible caption goes through Translate, so the dialog follows the application
    ''' language.
    ''' </summary>
    Private Sub InitTexte()
        GroupBoxKennlinie.Header = Instromkernel.Anwendung.Translate("Kennlinie")
        GroupBoxEigenschaften.Header = Instromkernel.Anwendung.Translate("Eigenschaften")
        Abschaltkurven.TitelX = Instromkernel.Anwendung.Translate("Strom")
        Abschaltkurven.TitelY = Instromkernel.Anwendung.Translate("Abschaltzeit")
        ButtonAccept.Content = Instromkernel.Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Instromkernel.Anwendung.Translate("Abbrechen")
        lblBauform.Content = Instromkernel.Anwendung.Translate("Bauform")
        lblCharakteristik.Content = Instromkernel.Anwendung.Translate("Charakteristik")
        lblTyp.Content = Instromkernel.Anwendung.Translate("Typ")
        lblNennstrom.Content = Instromkernel.Anwendung.Translate("Nennstrom")
        lblFehlerstrom.Content = Instromkernel.Anwendung.Translate("Fehlerstrom FI")
        FehlerstromschutzKennlinie.Content = Instromkernel.Anwendung.Translate("Fehlerstromschutz")
        LeistungsschutzKennlinie.Content = Instromkernel.Anwendung.Translate("Leitungsschutz")
    End Sub

    ''' <summary>
    ''' FI devices take their rated current from the fixed FI_Nennstroeme table; all other devices
    ''' take catalog entries for the current Bauform and characteristic.
    ''' </summary>
    Private Sub FillNennstrom(ByVal InitNennstrom As Double)
        Select Case Sicherung.GeraeteKennung
            Case "FI"
                Fill_ComboNennstrom_des_FI(InitNennstrom, cmbNennstrom)
            Case Else
                Fill_ComboNennstrom(InitNennstrom, cmbNennstrom)
        End Select
    End Sub

    ''' <summary>
    ''' gibt den Fehlerstrom des ausgewählten Stromes zurück
    ''' </summary>
    ''' <returns>Fehlerstrom in Ampere</returns>
    ''' <remarks>gibt bei Misserfolg -1 zurück</remarks>
    Private ReadOnly Property FehlerStrom() As Double
        Get
            ' For FI devices the catalog entry chosen in cmbFehlerstrom holds the fault current,
            ' so its Nennstrom field is returned.
            If Sicherung.GeraeteKennung = "FI" Then
                If HauptIndex >= 0 Then
                    Return SicherungDatenListe(HauptIndex).Nennstrom
                Else
                    Return -1
                End If
            ElseIf Sicherung.GeraeteKennung = "LSFI" Then
                If IndexFehlerstrom >= 0 Then
                    ' For LSFI devices the fault current comes from the pair list of the selected
                    ' device, at the position chosen in cmbFehlerstrom.
                    Dim Liste As List(Of Schutz.clsSchutzService.stcSicherungenLSFI) = Schutz.clsSchutzService.GetInstanz.SicherungenLSFI(SicherungDatenListe(HauptIndex).SicherungID)
                    If IndexFehlerstrom < (Liste.Count) Then
                        Return Liste(IndexFehlerstrom).IBEMESSUNG2
                    Else
                        Return -1
                    End If
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' fieser Versuch, um zu differenzieren ob es sich um Nennstrom oder Fehlerstrom handelt.
    ''' Diese Eigenschaft sollte man anders  und transparenter lösen, denn HauptIndex vereinigt
    ''' den IndexNennstrom sowie den IndexFehlerstrom.
    ''' </summary>
    ''' <returns>IndexFehlerstrom bzw. IndexNennstrom, je nach Gerätetyp</returns>
    ''' <remarks>Hauptindex ist immer der Index in den bleibenden Sicherungsdaten!!!</remarks>
    Private Property HauptIndex() As Integer
        Get
            ' Example: an FI device with the third entry of cmbFehlerstrom chosen has HauptIndex
            ' 2, which selects SicherungDatenListe(2); an LS device with the third rated current
            ' chosen gets the same through IndexNennstrom.
            Select Case Sicherung.GeraeteKennung
                Case "FI"
                    Return IndexFehlerstrom
                Case Else
                    Return IndexNennstrom
            End Select
        End Get
        Set(ByVal value As Integer)
            Select Case Sicherung.GeraeteKennung
                Case "FI"
                    IndexFehlerstrom = value
                Case Else
                    IndexNennstrom = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Anlagenobjekt, welches als Baustromverteiler bzw. als Baustromverteilerelement verwendet wird
    ''' </summary>
    Private ReadOnly Property IstBaustromverteilerElement() As Boolean
        Get
            Return Sicherung.Param_Baustromverteilerelement
        End Get
    End Property

    ''' <summary>
    ''' Like HauptIndex, but for LSFI devices the radio button decides: the fault-protection curve
    ''' uses IndexFehlerstrom, and the line-protection curve uses IndexNennstrom.
    ''' </summary>
    Private Property KennlinienIndex() As Integer
        Get
            Select Case Sicherung.GeraeteKennung
                Case "FI"
                    Return IndexFehlerstrom
                Case "LSFI"
                    If FehlerstromschutzKennlinie.IsChecked Then
                        'Fehlerstromschutz
                        Return IndexFehlerstrom
                    Else
                        'Leistungsschutz
                        Return IndexNennstrom
                    End If
                Case Else
                    Return IndexNennstrom
            End Select
        End Get
        Set(value As Integer)
            Select Case Sicherung.GeraeteKennung
                Case "FI"
                    IndexFehlerstrom = value
                Case "LSFI"
                    If FehlerstromschutzKennlinie.IsChecked Then
                        'Fehlerstromschutz
                        IndexFehlerstrom = value
                    Else
                        'Leistungsschutz
                        IndexNennstrom = value
                    End If
                Case Else
                    IndexNennstrom = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' die richtige SicherungID für die Kennlinienberechnung. 
    ''' Zur Abschaltzeit mit und ohne Fehlerstrom
    ''' </summary>
    ''' <remarks>gibt bei Misserfolg -1 zurück</remarks>
    Private ReadOnly Property KennlinienSicherungID() As Integer
        Get
            'nur bei LSFI wird umgeschaltet
            'Bei LSFI hat der Index IndexNennstrom und IndexFehlerstrom unterschiedliche Bedeutung
            If FehlerstromschutzKennlinie.IsChecked And Sicherung.GeraeteKennung = "LSFI" Then
                Dim Liste As List(Of Schutz.clsSchutzService.stcSicherungenLSFI) = Schutz.clsSchutzService.GetInstanz.SicherungenLSFI(SicherungDatenListe(HauptIndex).SicherungID)
                If IndexFehlerstrom >= 0 And IndexFehlerstrom < Liste.Count Then
                    Return Liste(IndexFehlerstrom).ID2
                Else
                    Return -1
                End If
            Else
                'Alle andern Schutzgeräte benutzen mit dem Index den HauptIndex
                Return SicherungDatenListe(HauptIndex).SicherungID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Curve callback: writes the point at Index into Phys_x and Phys_y and returns True while a
    ''' point exists. It returns False when nothing is computed, when the array holds only one
    ''' element, when Index is past the end, or on any exception such as a negative Index.
    ''' </summary>
    Public Function Abschaltkurve_min(ByVal Index As Integer, ByRef Phys_x As Double, ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean
        Try
            If Phys_x_min Is Nothing Then Return False
            Dim I_max As Integer = UBound(Phys_x_min)
            ' After the ReDim to index 0 in ZeichneKennlinie, I_max is 0, so no point is returned
            ' and an empty plot replaces the previous curve.
            If (I_max > 0) And (Index <= I_max) Then
                Phys_x = Phys_x_min(Index)
                Phys_y = Phys_y_min(Index)
                Verbinden = True
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same protocol as Abschaltkurve_min, but over the maximum-time arrays.
    ''' </summary>
    Public Function Abschaltkurve_max(ByVal Index As Integer, ByRef Phys_x As Double, ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean
        Try
            If Phys_x_max Is Nothing Then Return False
            Dim I_max As Integer = UBound(Phys_x_max)
            If (I_max > 0) And (Index <= I_max) Then
                Phys_x = Phys_x_max(Index)
                Phys_y = Phys_y_max(Index)
                Verbinden = True
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Resets the four arrays to one element first, so that without a valid selection the callbacks
    ''' return no points and Zeichnen clears the old curve. It then computes both curves for the
    ''' device chosen by KennlinienSicherungID and redraws.
    ''' </summary>
    Private Function ZeichneKennlinie() As Boolean
        Try
            ReDim Phys_x_min(0)
            ReDim Phys_x_max(0)
            ReDim Phys_y_min(0)
            ReDim Phys_y_max(0)
            ' AndAlso keeps the order: KennlinienSicherungID indexes SicherungDatenListe with
            ' HauptIndex, so it may only be evaluated once HauptIndex is non-negative. Its result
            ' -1, or any ID not above 0, skips the computation.
            If ((HauptIndex >= 0) AndAlso (KennlinienSicherungID > 0)) Then
                Dim Kennlinie As Schutz.clsSchutzkennlinie = Sicherung.GetKennlinie(KennlinienSicherungID)
                Kennlinie.Kurve_min(Phys_x_min, Phys_y_min, 20)
                Kennlinie.Kurve_max(Phys_x_max, Phys_y_max, 20)
            End If
            Abschaltkurven.Zeichnen()
            Return True
        Catch Exception As Exception
            SyviNor.AppError.Message(Exception)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the selection back to the device object. Bauform, characteristic and type are
    ''' assigned before the HauptIndex check, so they stay on the object even when the method
    ''' returns False.
    ''' </summary>
    Private Function AcceptChanges() As Boolean
        Try

            With _Sicherung
                .Param_Bauform = BauformAuswahlID
                .Param_Charakteristik = CharakteristikAuswahl
                If Sicherung.GeraeteKennung = "LSFI" Or Sicherung.GeraeteKennung = "FI" Then .Param_Typ = CStr(cmbTyp.SelectedValue)

                If HauptIndex < 0 Then Return False

                'Fehlerstrom
                .Param_Charakteristik2 = ""
                .Param_SicherungID2 = 0
                .Param_Nennstrom2 = 0
                Select Case Sicherung.GeraeteKennung
                    Case "FI"
                        ' For example, with IndexNennstrom 4, Param_Nennstrom2 becomes
                        ' FI_Nennstroeme(4) = 16.
                        If Not (IndexNennstrom < 0) Then .Param_Nennstrom2 = FI_Nennstroeme(IndexNennstrom) 'HINWEIS - Nennstromwert ist gleichzeitig fehlerstrom, trotzdem bleiben die Parameternamen unverändert (kompatibel)
                    Case "LSFI"
                        ' For LSFI devices the paired characteristic, current and ID come from the
                        ' pair list at IndexFehlerstrom, in the same order that cmbFehlerstrom was
                        ' filled.
                        Dim Liste As List(Of Schutz.clsSchutzService.stcSicherungenLSFI) = Schutz.clsSchutzService.GetInstanz.SicherungenLSFI(SicherungDatenListe(HauptIndex).SicherungID)
                        .Param_Charakteristik2 = Liste(IndexFehlerstrom).CHARAKTERISTIK2
                        .Param_Nennstrom2 = Liste(IndexFehlerstrom).IBEMESSUNG2
                        .Param_SicherungID2 = Liste(IndexFehlerstrom).ID2
                End Select

                'immer für Kennlinie
                .Param_SicherungID = SicherungDatenListe(HauptIndex).SicherungID
                .Param_Nennstrom = SicherungDatenListe(HauptIndex).Nennstrom

            End With
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills all Bauformen, available with current Sicherungformtype
    ''' </summary>
    ''' <returns>True if success</returns>
    ''' <remarks>This includes setting indexer for current Geberatetpe in case of an exist bauform
    ''' if no bauform exist sets/unsets a indexer for untype </remarks>
    Private Function Fill_ComboBauform() As Boolean
        ' With exactly one Bauform it is selected automatically, and both the label and the combo
        ' are hidden; with none they are hidden too, and BauformAuswahlID keeps its value. With
        ' several, the stored ID is preselected, or BauformAuswahlID is cleared if it is not
        ' offered.
        Try
            Dim myUS As Schutz.clsSchutzService = Schutz.clsSchutzService.GetInstanz
            Dim iZaehler As Integer
            Dim BauformIndex As Integer = -1
            cmbBauform.Items.Clear()
            iZaehler = 0
            BauformIDListe.Clear()
            For Each BauformID As String In myUS.Bauformen(Sicherung.GeraeteKennung)
                cmbBauform.Items.Add(myUS.Bauform(BauformID))
                BauformIDListe.Add(BauformID)
                If BauformAuswahlID = BauformID Then BauformIndex = iZaehler
                iZaehler += 1
            Next
            If iZaehler <= 1 Then
                If iZaehler = 1 Then
                    cmbBauform.SelectedIndex = 0
                    BauformAuswahlID = myUS.Bauformen(Sicherung.GeraeteKennung)(0)
                End If
                lblBauform.Visibility = Windows.Visibility.Collapsed
                cmbBauform.Visibility = Windows.Visibility.Collapsed
            Else
                lblBauform.Visibility = Windows.Visibility.Visible
                cmbBauform.Visibility = Windows.Visibility.Visible
                If BauformIndex >= 0 Then
                    cmbBauform.SelectedIndex = BauformIndex
                Else
                    BauformAuswahlID = ""
                End If
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Füllt die verfügbaren Caracteristics (Auslöseverhalten)
    ''' Das kann entweder nach dem Ändern der Bauform sein oder auch beim Initialisieren des Dialogs
    ''' </summary>
    ''' <param name="Charakteristik_Alt">ist die zu vorein eingestellte Chrakteristik was beim ersten Initialisieren aus der
    ''' Datenbank geholt wird, beim neuen Bauform setzen wird "" und deshalb bekomt der Index 0</param>
    ''' <returns>True or False</returns>
    Private Function Fill_ComboCharakteristik(ByVal Charakteristik_Alt As String) As Boolean
        ' Clears HauptIndex first, because a new characteristic invalidates any rated-current
        ' selection made under the old one.
        Try
            Dim myUS As Schutz.clsSchutzService = Schutz.clsSchutzService.GetInstanz

            cmbCharakteristik.Items.Clear()

            Dim Index As Integer = 0
            Dim iIndexAlt As Integer
            Dim Charakteristik As String

            HauptIndex = -1
            For Each Charakteristik In myUS.Charakteristiken_zu_BauformID(BauformAuswahlID)
                cmbCharakteristik.Items.Add(Charakteristik)
                ' If several characteristics have the same text, the last match wins.
                If Charakteristik_Alt = Charakteristik Then iIndexAlt = Index
                Index += 1
            Next

            AnzahlCharakteristiken = Index
            ' With zero or one characteristic the combo is disabled; with exactly one, that one is
            ' selected and becomes CharakteristikAuswahl. With none, CharakteristikAuswahl becomes
            ' Nothing.
            If AnzahlCharakteristiken <= 1 Then
                If AnzahlCharakteristiken = 1 Then
                    cmbCharakteristik.SelectedIndex = 0
                End If
                cmbCharakteristik.IsEnabled = False
                CharakteristikAuswahl = CType(cmbCharakteristik.SelectedItem, String)
            Else
                cmbCharakteristik.IsEnabled = True
                If iIndexAlt >= 0 Then
                    cmbCharakteristik.SelectedIndex = iIndexAlt
                    CharakteristikAuswahl = CType(cmbCharakteristik.SelectedItem, String)
                Else
                    CharakteristikAuswahl = ""
                End If
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Offers the six residual-current types only for FI and LSFI devices and selects the stored
    ''' type. An empty or unknown type falls back to index 1, which is "A".
    ''' </summary>
    Private Function Fill_ComboTyp(ByVal Typ As String) As Boolean
        Try
            cmbTyp.Items.Clear()
            If Sicherung.GeraeteKennung = "LSFI" Or Sicherung.GeraeteKennung = "FI" Then
                cmbTyp.Items.Add("AC")
                cmbTyp.Items.Add("A")
                cmbTyp.Items.Add("F")
                cmbTyp.Items.Add("B")
                cmbTyp.Items.Add("B+")
                cmbTyp.Items.Add("EV")
                cmbTyp.SelectedItem = Typ
                If cmbTyp.SelectedIndex < 0 Then cmbTyp.SelectedIndex = 1 ' Default: A
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills with Nennstrom according selected sicherungtype and BauformAuswahlID / IdValueCharakteristik
    ''' </summary>
    ''' <param name="Nennstrom_alt">Nennstrom (init / default = 0)</param>
    ''' <returns>True if success</returns>
    Private Function Fill_ComboNennstrom(ByVal Nennstrom_alt As Double, ByVal cmb As ComboBox) As Boolean
        ' cmb is cmbNennstrom for most devices but cmbFehlerstrom for FI devices. In both cases
        ' SicherungDatenListe is rebuilt in item order, and HauptIndex points at the entry whose
        ' rated current exactly equals Nennstrom_alt, the last one if several match.
        Try

            Dim myUS As Schutz.clsSchutzService = Schutz.clsSchutzService.GetInstanz
            cmb.Items.Clear()
            SicherungDatenListe.Clear()

            Dim stcSicherungDaten As stcSicherungDaten
            Dim iZaehler As Integer = 0

            HauptIndex = -1
            ' The loop variable is named Sicherung and hides the property of that name inside the
            ' loop, so the dialog's own object is reached through _Sicherung here.
            For Each Sicherung As Schutz.Sicherung In myUS.Sicherungen_zu_BauformID(_Sicherung.GeraeteKennung, BauformAuswahlID, CharakteristikAuswahl)
                stcSicherungDaten.SicherungID = Sicherung.SicherungID
                stcSicherungDaten.Nennstrom = Sicherung.IBemessung
                If Nennstrom_alt = stcSicherungDaten.Nennstrom Then HauptIndex = iZaehler
                cmb.Items.Add(NennstromString(stcSicherungDaten.Nennstrom))
                stcSicherungDaten.Charakteristik = ""
                ' stcSicherungDaten is a structure, so Add stores a copy, and reusing the one
                ' variable for every iteration is harmless.
                SicherungDatenListe.Add(stcSicherungDaten)
                iZaehler += 1
            Next

            ' Setting SelectedIndex raises the combo's SelectionChanged handler, which redraws the
            ' curve.
            If HauptIndex >= 0 Then cmb.SelectedIndex = HauptIndex

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The fixed rated-current choices for FI devices, in amperes. The leading 0 is shown as
    ''' "[keine Angabe]"; AcceptChanges reads this table by IndexNennstrom.
    ''' </summary>
    Private FI_Nennstroeme() As Integer = {0, 6, 10, 13, 16, 20, 25, 32, 40, 63, 80, 100, 125, 160, 200}

    ''' <summary>
    ''' Lists every FI_Nennstroeme value and selects the one equal to Nennstrom_alt. For example, a
    ''' value of 0, as passed by cmbCharakteristik_SelectionChanged, selects index 0.
    ''' </summary>
    Private Function Fill_ComboNennstrom_des_FI(ByVal Nennstrom_alt As Double, ByVal cmb As ComboBox) As Boolean
        Try
            cmb.Items.Clear()
            For I As Integer = 0 To UBound(FI_Nennstroeme)
                cmb.Items.Add(NennstromString(FI_Nennstroeme(I)))
                Debug.Print("Nennstrom_alt (" & I & ") : [" & Nennstrom_alt & "]")
                If Nennstrom_alt = FI_Nennstroeme(I) Then
                    Debug.Print("Nennstrom_alt (" & I & ") gefunden:" & FI_Nennstroeme(I))
                    IndexNennstrom = I
                End If
            Next

            If IndexNennstrom >= 0 Then
                cmb.SelectedIndex = IndexNennstrom
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Lists the fault currents paired with the selected LSFI device, in the order of the
    ''' SicherungenLSFI list, so IndexFehlerstrom indexes that list directly. It returns False
    ''' without a selected device.
    ''' </summary>
    Private Function Fill_ComboNennstrom_des_LSFI(ByVal FehlerStrom As Double, ByVal cmb As ComboBox) As Boolean
        Try
            cmb.Items.Clear()

            If HauptIndex < 0 Then
                Return False
            End If
            Dim Liste As List(Of Schutz.clsSchutzService.stcSicherungenLSFI) = Schutz.clsSchutzService.GetInstanz.SicherungenLSFI(SicherungDatenListe(HauptIndex).SicherungID)


            '12.05.09: FI-nennstrom oder FI-Fehlerstrom
            Dim I As Integer = 0
            Dim stcSicherungDaten As stcSicherungDaten
            IndexFehlerstrom = -1
            For Each sg As Schutz.clsSchutzService.stcSicherungenLSFI In Liste
                stcSicherungDaten.SicherungID = sg.ID2
                stcSicherungDaten.Nennstrom = sg.IBEMESSUNG2
                If stcSicherungDaten.Nennstrom = FehlerStrom Then IndexFehlerstrom = I
                stcSicherungDaten.Charakteristik = sg.CHARAKTERISTIK2
                cmb.Items.Add(NennstromString(stcSicherungDaten.Nennstrom))
                I += 1
            Next
            If IndexFehlerstrom < cmb.Items.Count Then
                ' If no pair matches the previous fault current, the first pair is selected.
                If IndexFehlerstrom = -1 Then IndexFehlerstrom = 0
                cmb.SelectedIndex = IndexFehlerstrom
            Else
                ' Nur vorsorglich Fehler -> leere Liste!
                IndexFehlerstrom = -1
            End If

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats a current for display. For example, 0 gives "[keine Angabe]", 0.03 gives "30 mA"
    ''' after rounding through CLng, and 16 gives "16 A".
    ''' </summary>
    Private Function NennstromString(ByVal Nennstrom As Double) As String
        If Nennstrom = 0 Then Return "[keine Angabe]"
        If Nennstrom < 1 Then
            Return CLng(1000 * Nennstrom) & " mA"
        Else
            Return Nennstrom & " A"
        End If
    End Function

    Private Sub ButtonCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        Try
            ' Wenn Kennlinienelement, dann muss eine Kennlinie gewählt sein:
            If HauptIndex < 0 OrElse ((Sicherung.GeraeteKennung = "LSFI" Or Sicherung.GeraeteKennung = "FI") AndAlso cmbNennstrom.SelectedIndex < 0) OrElse (Sicherung.GeraeteKennung = "LSFI" AndAlso cmbFehlerstrom.SelectedIndex < 0) Then
                Instromkernel.Anwendung.Hinweis(Instromkernel.Anwendung.Translate("Die Angaben sind nicht vollständig!"), "", System.Windows.MessageBoxButton.OK, Nothing)
            Else
                ' The dialog only writes its changes once the check has passed. Afterwards it
                ' closes with DialogResult True, provided the own parameters were accepted.
                If Not AcceptChanges() Then Return
                bbc.AcceptChanges()
                vcc.AcceptChanges()
                ' After a successful write, the import entries kept for this device are deleted
                ' before the dialog closes.
                _Sicherung.Netz.Anlage.DeleteImportEintraege(_Sicherung)
                Me.DialogResult = True
                Me.Close()
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Bauform ändern, dann auch neue Charakteristiken wählen und ggf. interne diesbezügliche Daten reseten
    ''' </summary>
    ''' <remarks>Resetet intern HauptIndex (IndexNennstrom oder IndexFehlerstrom)
    ''' filling depends from Charakteristiken
    ''' </remarks>
    Private Sub cmbBauform_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbBauform.SelectionChanged
        Try
            If InitValue = True Then Return
            If cmbBauform.SelectedIndex >= 0 Then
                BauformAuswahlID = BauformIDListe(cmbBauform.SelectedIndex)
                If Fill_ComboCharakteristik("") Then
                    ' With several characteristics the rated-current items are removed here; with
                    ' only one they are left as they are.
                    If AnzahlCharakteristiken > 1 Then
                        cmbNennstrom.Items.Clear()
                    End If
                    If InitValue = False Then
                        ZeichneKennlinie()

                    End If
                End If
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A new characteristic makes the old fault-current selection meaningless for FI and LSFI
    ''' devices, so it is cleared. The rated currents are then refilled with 0 as the previous
    ''' value, which preselects nothing from the catalog but selects "[keine Angabe]" for FI
    ''' devices.
    ''' </summary>
    Private Sub cmbCharakteristik_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbCharakteristik.SelectionChanged
        Try
            If InitValue = True Then Return
            CharakteristikAuswahl = CType(cmbCharakteristik.SelectedItem, String)
            If Sicherung.GeraeteKennung = "FI" OrElse Sicherung.GeraeteKennung = "LSFI" Then
                IndexFehlerstrom = -1
                cmbFehlerstrom.Items.Clear()
            End If
            FillNennstrom(0)
            ZeichneKennlinie()
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also runs when the items are cleared or selected in code, so IndexNennstrom always mirrors
    ''' the combo, with -1 when it is empty.
    ''' </summary>
    Private Sub cmbNennstrom_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbNennstrom.SelectionChanged
        Try
            '' None werden die Fehlerströme gefüllt und sicherungid angepasst
            IndexNennstrom = cmbNennstrom.SelectedIndex
            ' For LSFI devices the fault current shown at the old position, read from the pair
            ' list of the newly selected device, is passed on, and the refilled fault-current list
            ' preselects the entry with that value.
            If Sicherung.GeraeteKennung = "LSFI" AndAlso Not (IndexNennstrom < 0) Then Fill_ComboNennstrom_des_LSFI(FehlerStrom, cmbFehlerstrom)
            If InitValue = False Then ZeichneKennlinie()
            ZeichneKennlinie()
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
        End Try

    End Sub

    ''' <summary>
    ''' For FI devices this index is HauptIndex, so changing it also changes the catalog entry that
    ''' AcceptChanges writes.
    ''' </summary>
    Private Sub cmbFehlerstrom_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbFehlerstrom.SelectionChanged
        IndexFehlerstrom = cmbFehlerstrom.SelectedIndex
        ZeichneKennlinie()
    End Sub

    ''' <summary>
    ''' The radio buttons change only KennlinienSicherungID, so a redraw is enough.
    ''' </summary>
    Private Sub FehlerstromschutzKennlinie_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles FehlerstromschutzKennlinie.Click
        ZeichneKennlinie()
    End Sub

    ''' <summary>
    ''' Redraws for the line-protection curve, which uses IndexNennstrom for LSFI devices.
    ''' </summary>
    Private Sub LeistungsschutzKennlinie_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles LeistungsschutzKennlinie.Click
        ZeichneKennlinie()
    End Sub
End Class
