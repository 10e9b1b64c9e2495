' Edits a clsBaustromverteiler in a WPF window: its consumer's active and reactive power, its
' conductor connection, and up to four protective devices (RCD, NH, LS, Leistungsschalter). Update
' copies the model into the controls and into dialog-local device properties, with InitMode set so
' the checkbox and radio handlers stay idle while it sets them. Checking a box or pressing a
' device button runs the matching Check_ method, which creates the device in the network only if
' it is missing, and then opens the network's edit command for that device through
' BearbeitenSchutzorgan. The *_Bezeichnung and Brush_* properties feed bindings through
' PropertyChanged: each device setter raises its name change, and each name getter raises the
' matching brush change. ButtonAccept_Click writes connection, power and devices back to the
' model, but if the model rejects the connection it restores the old one and leaves the window
' open.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Netzeditor
Imports InstromKernel
Imports System.ComponentModel

''' <summary>
''' Interaction logic for dlgBaustromverteiler.xaml
''' </summary>
Partial Public Class dlgBaustromverteiler

    Inherits Window
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Model being edited; the dialog reads from it in Update and writes to it only in
    ''' ButtonAccept_Click.
    ''' </summary>
    Private _Baustromverteiler As clsBaustromverteiler
    ''' <summary>
    ''' Setting this calls Update, which does nothing until the window is loaded, so a value
    ''' assigned before ShowDialog takes effect through the Loaded handler.
    ''' </summary>
    Public Property Baustromverteiler As clsBaustromverteiler
        Get
            Return _Baustromverteiler
        End Get
        Set(value As clsBaustromverteiler)
            _Baustromverteiler = value
            Update()
        End Set
    End Property

    ''' <summary>
    ''' Dialog-local working copy of the RCD, kept apart from the model until Accept; the setter
    ''' refreshes RCD_Bezeichnung, and that getter in turn refreshes Brush_RCD.
    ''' </summary>
    Protected Property RCD As clsSicherung
        Get
            Return _RCD
        End Get
        Set(value As clsSicherung)
            _RCD = value
            NotifyPropertyChanged("RCD_Bezeichnung")
        End Set
    End Property
    Private _RCD As clsSicherung

    Private Property Leistungsschalter As clsLeistungsschalter
        Get
            Return _Leistungsschalter
        End Get
        Set(value As clsLeistungsschalter)
            _Leistungsschalter = value
            NotifyPropertyChanged("Leistungsschalter_Bezeichnung")
        End Set
    End Property
    Private _Leistungsschalter As clsLeistungsschalter

    Public Property NH As clsSicherung
        Get
            Return _NH
        End Get
        Set(value As clsSicherung)
            _NH = value
            NotifyPropertyChanged("NH_Bezeichnung")
        End Set
    End Property
    Private _NH As clsSicherung
    Private Property LS As clsSicherung
        Get
            Return _LS
        End Get
        Set(value As clsSicherung)
            _LS = value
            NotifyPropertyChanged("LS_Bezeichnung")
        End Set
    End Property
    Private _LS As clsSicherung
    ''' <summary>
    ''' True while Update writes checkbox and radio states, so the Checked/Unchecked handlers return
    ''' at once instead of creating or dropping devices.
    ''' </summary>
    Private InitMode As Boolean
    Public ReadOnly Property RCD_Bezeichnung As String
        Get
            ' Raising the brush change here keeps the background colour in step whenever the
            ' binding re-reads the name.
            NotifyPropertyChanged("Brush_RCD")
            ' An empty name means the box is unchecked or no device exists yet; a device that
            ' exists but is not defined shows the translated "undefiniert" text.
            If Not CheckBoxFehlerstromschutzschalter.IsChecked Or RCD Is Nothing Then
                Return ""
            ElseIf RCD.IstDefiniert Then
                Return RCD.TypBezeichnungImAnlagenplan
            Else
                Return Anwendung.Translate("undefiniert")
            End If
        End Get
    End Property
    Public ReadOnly Property Brush_RCD As Brush
        Get
            ' White only for an existing, defined device; a missing device is also red, even when
            ' its name shows empty.
            If RCD IsNot Nothing AndAlso RCD.IstDefiniert Then
                Return New SolidColorBrush(Colors.White)
            Else
                Return New SolidColorBrush(Colors.Red)
            End If
        End Get
    End Property
    Public ReadOnly Property Leistungsschalter_Bezeichnung As String
        Get
            NotifyPropertyChanged("Brush_Leistungsschalter")
            If Not CheckBoxLeistungsschalter.IsChecked Or Leistungsschalter Is Nothing Then
                Return ""
            ElseIf Leistungsschalter.IstDefiniert Then
                Return Leistungsschalter.TypBezeichnungImAnlagenplan
            Else
                Return Anwendung.Translate("undefiniert")
            End If
        End Get
    End Property
    Public ReadOnly Property Brush_Leistungsschalter As Brush
        Get
            If Leistungsschalter IsNot Nothing AndAlso Leistungsschalter.IstDefiniert Then
                Return New SolidColorBrush(Colors.White)
            Else
                Return New SolidColorBrush(Colors.Red)
            End If
        End Get
    End Property
    Public ReadOnly Property NH_Bezeichnung As String
        Get
            NotifyPropertyChanged("Brush_NH")
            ' NH and LS share CheckBoxSicherung, so unchecking that one box blanks both names.
            If NH Is Nothing Then
                Return ""
            ElseIf Not CheckBoxSicherung.IsChecked Then
                Return ""
            ElseIf NH.IstDefiniert Then
                Return NH.TypBezeichnungImAnlagenplan
            Else
                Return Anwendung.Translate("undefiniert")
            End If
        End Get
    End Property
    Public ReadOnly Property Brush_NH As Brush
        Get
            If NH IsNot Nothing AndAlso NH.IstDefiniert Then
                Return New SolidColorBrush(Colors.White)
            Else
                Return New SolidColorBrush(Colors.Red)
            End If
        End Get
    End Property
    Public ReadOnly Property LS_Bezeichnung As String
        Get
            NotifyPropertyChanged("Brush_LS")
            If LS Is Nothing Then
                Return ""
            ElseIf Not CheckBoxSicherung.IsChecked Then
                Return ""
            ElseIf LS.IstDefiniert Then
                Return LS.TypBezeichnungImAnlagenplan
            Else
                Return Anwendung.Translate("undefiniert")
            End If
        End Get
    End Property
    Public ReadOnly Property Brush_LS As Brush
        Get
            If LS IsNot Nothing AndAlso LS.IstDefiniert Then
                Return New SolidColorBrush(Colors.White)
            Else
                Return New SolidColorBrush(Colors.Red)
            End If
        End Get
    End Property
    Private Sub Update()

        ' Runs twice in the normal flow: once from the Baustromverteiler setter, where it exits if
        ' the window is not yet loaded, and once from the Loaded handler.
        If (_Baustromverteiler Is Nothing) Or Not Me.IsLoaded Then Exit Sub
        bbc.Objekt = _Baustromverteiler


        With _Baustromverteiler

            ' A distributor without a consumer gets a new one here. Its Verschaltung is copied
            ' from the branch, and its PNenn starts at 1000, so NumUpDownLeistung shows 1000 on
            ' first open.
            If .Verbraucher Is Nothing Then
                .Verbraucher = .Netz.CreateObjekt(clsDef.enmClassID.Verbraucher, "", -1)
                .Verbraucher.Param_Baustromverteilerelement = True
                .Verbraucher.Param_Name = Anwendung.Translate("Verteiler")
                .Verbraucher.Verschaltung.CopyParam(.Zweig.Verschaltung)
                .Verbraucher.Param_PNenn = 1000
                .VerbraucherAnVerschaltungAnpassen(.Verbraucher.Verschaltung)
            End If
            NumUpDownLeistung.Value = .Verbraucher.Param_PNenn
            NumUpDownBlindleistung.Value = .Verbraucher.Param_QNenn
            ' Everything up to InitMode = False changes checkbox and radio states whose handlers
            ' would otherwise create or clear devices.
            InitMode = True
            CheckBoxFehlerstromschutzschalter.IsChecked = Not .RCD Is Nothing
            CheckBoxSicherung.IsChecked = Not .NH Is Nothing
            If .LS Is Nothing Then
                RadioButton_NH_Type.IsChecked = True
                ButtonLS.Visibility = Visibility.Collapsed
                ButtonNH.Visibility = Visibility.Visible
            Else
                RadioButton_LS_Type.IsChecked = True
                ButtonLS.Visibility = Visibility.Visible
                ButtonNH.Visibility = Visibility.Collapsed
            End If
            ' Overrides the value set two lines above: the Sicherung box is checked when either an
            ' NH or an LS exists.
            CheckBoxSicherung.IsChecked = Not .LS Is Nothing OrElse Not .NH Is Nothing
            CheckBoxLeistungsschalter.IsChecked = Not .Leistungsschalter Is Nothing
            InitMode = False
            ' The device properties are set after InitMode is cleared; their setters only raise
            ' name notifications, so no Check_ method runs here.
            RCD = .RCD
            NH = .NH
            LS = .LS
            Leistungsschalter = .Leistungsschalter

        End With

    End Sub

    Private Sub dlgBaustromverteiler_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Resources are set before Update so that title and labels are in place when the controls
        ' are filled.
        InitResourcen()
        Me.Update()

        'In UI initialisieren
        With _Baustromverteiler.Verbraucher.Verschaltung

            ' Param_Leiter is a bit set; for example, with L1 and L3 set, CheckBoxL1 and
            ' CheckBoxL3 are checked and CheckBoxL2 is not.
            CheckBoxL1.IsChecked = (.Param_Leiter And clsVerschaltung.LeiterFlags.L1) > 0
            CheckBoxL2.IsChecked = (.Param_Leiter And clsVerschaltung.LeiterFlags.L2) > 0
            CheckBoxL3.IsChecked = (.Param_Leiter And clsVerschaltung.LeiterFlags.L3) > 0
            RadioButtonNPE.IsChecked = (.Param_PEN = clsVerschaltung.enmPEN.N_PE)
            RadioButtonPE.IsChecked = (.Param_PEN = clsVerschaltung.enmPEN.PE)
            RadioButtonPEN.IsChecked = (.Param_PEN = clsVerschaltung.enmPEN.PEN)

        End With
        AnschlussGaendert = True

    End Sub
    ''' <summary>
    ''' Sets the window title, headers, labels and tooltips from translated text and class-ID names.
    ''' </summary>
    Private Sub InitResourcen()

        Me.Title = clsETNetz.ClassIDName(clsDef.enmClassID.Baustromverteiler)

        GroupBoxAnschluss.Header = Anwendung.Translate("Anschluss")
        GroupBoxAbgang.Header = Anwendung.Translate("Abgang")



        LabelLeistung.Content = Anwendung.Translate("Leistung")
        LabelBlindleistung.Content = Anwendung.Translate("Blindleistung")
        GroupBoxSchutzorgane.Header = Anwendung.Translate("Schutzorgane")

        ' The RCD is created as Sicherung_FI, so its tooltips use that class name.
        ButtonFehlerstromschutzschalter.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Sicherung_FI)
        ButtonNH.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Sicherung_F)
        ButtonLS.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Sicherung_LS)
        ButtoLeistungsschalter.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Leistungsschalter)
        CheckBoxFehlerstromschutzschalter.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Sicherung_FI)
        CheckBoxSicherung.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Sicherung_F)
        CheckBoxLeistungsschalter.ToolTip = clsETNetz.ClassIDName(clsDef.enmClassID.Leistungsschalter)

        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")


    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click
        ' Both conditions are checked (Or/And do not short-circuit), but both are cheap; when
        ' either fails, nothing is written and the dialog still closes with DialogResult True.
        If (_Baustromverteiler IsNot Nothing) And Me.IsLoaded Then

            ' bbc receives its pending edits first, before any connection or device data is
            ' written to the model.
            bbc.AcceptChanges()
            With _Baustromverteiler

                ' The old values are kept so a rejected connection can be written back to the
                ' consumer and the branch.
                Dim PENOld As Integer = .Verbraucher.Verschaltung.Param_PEN
                Dim LeiterOld As Integer = .Verbraucher.Verschaltung.Param_Leiter
                Dim ZweigPENOld As Integer = .Zweig.Verschaltung.Param_PEN
                Dim ZweigLeiterOld As Integer = .Zweig.Verschaltung.Param_Leiter

                ' Consumer and branch get the same conductors and PEN setting, so the two stay
                ' matched.
                .Verbraucher.Verschaltung.SetLeiter(CheckBoxL1.IsChecked, CheckBoxL2.IsChecked, CheckBoxL3.IsChecked)
                ' PEN wins if its radio is checked, then PE; if neither is checked, the result is
                ' N_PE.
                .Verbraucher.Verschaltung.Param_PEN = If(RadioButtonPEN.IsChecked, clsVerschaltung.enmPEN.PEN, If(RadioButtonPE.IsChecked, clsVerschaltung.enmPEN.PE, clsVerschaltung.enmPEN.N_PE))
                .Zweig.Verschaltung.SetLeiter(CheckBoxL1.IsChecked, CheckBoxL2.IsChecked, CheckBoxL3.IsChecked)
                .Zweig.Verschaltung.Param_PEN = If(RadioButtonPEN.IsChecked, clsVerschaltung.enmPEN.PEN, If(RadioButtonPE.IsChecked, clsVerschaltung.enmPEN.PE, clsVerschaltung.enmPEN.N_PE))

                ' The model validates the new connection; on False all four saved values are
                ' written back and the method exits before the power or any device is changed,
                ' leaving the window open for a correction.
                If Not .VerbraucherAnVerschaltungAnpassen(.Verbraucher.Verschaltung) Then
                    .Verbraucher.Verschaltung.Param_PEN = PENOld
                    .Verbraucher.Verschaltung.Param_Leiter = LeiterOld
                    .Zweig.Verschaltung.Param_PEN = ZweigPENOld
                    .Zweig.Verschaltung.Param_Leiter = ZweigLeiterOld
                    Anwendung.Hinweis(Anwendung.Translate("Der Anschluss ist nicht zulässig!"), "", MessageBoxButton.OK, Nothing)
                    Exit Sub
                End If


                .Verbraucher.Param_PNenn = NumUpDownLeistung.Value
                .Verbraucher.Param_QNenn = NumUpDownBlindleistung.Value

                'Schutzorgane erzeugen
                Check_RCD()
                Check_NH()
                Check_Leistungsschalter()
                Check_LS()

                ' IIf evaluates both branches and returns Object; the result is converted to the
                ' property's type on assignment.
                .RCD = IIf(CheckBoxFehlerstromschutzschalter.IsChecked, RCD, Nothing)
                ' Only one fuse kind is kept: with the LS radio the NH is cleared, otherwise the
                ' LS is cleared, whatever the other field holds.
                If RadioButton_LS_Type.IsChecked Then
                    'Niederspannungs-Leitungsschutz zuweisen
                    .NH = Nothing
                    .LS = IIf(CheckBoxSicherung.IsChecked, LS, Nothing)
                Else
                    .NH = IIf(CheckBoxSicherung.IsChecked, NH, Nothing)
                    .LS = Nothing
                End If

                .Leistungsschalter = IIf(CheckBoxLeistungsschalter.IsChecked, Leistungsschalter, Nothing)

                'ID für die Schutzorgane aktualisieren
                .Param_ID_Verbraucher = .Verbraucher.ID
                If .RCD Is Nothing Then .Param_ID_RCD = -1 Else .Param_ID_RCD = RCD.ID
                If .NH Is Nothing Then .Param_ID_NH = -1 Else .Param_ID_NH = NH.ID
                If .Leistungsschalter Is Nothing Then .Param_ID_Leistungsschalter = -1 Else .Param_ID_Leistungsschalter = Leistungsschalter.ID
                If .LS Is Nothing Then .Param_ID_LS = -1 Else .Param_ID_LS = LS.ID

                ' Called last, after all devices and IDs are in place.
                .RefreshStatus()

            End With
        End If
        Me.DialogResult = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Pressing a device button ensures the device exists (when its box is checked) and then opens
    ''' its editor.
    ''' </summary>
    Private Sub ButtonFehlerstromschutzschalter_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFehlerstromschutzschalter.Click
        Check_RCD()
        BearbeitenSchutzorgan(RCD, "RCD_Bezeichnung")
    End Sub

    Private Sub ButtoLeistungsschalter_Click(sender As Object, e As RoutedEventArgs) Handles ButtoLeistungsschalter.Click
        Check_Leistungsschalter()
        BearbeitenSchutzorgan(Leistungsschalter, "Leistungsschalter_Bezeichnung")
    End Sub

    Private Sub ButtonNH_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNH.Click
        Check_NH()
        BearbeitenSchutzorgan(NH, "NH_Bezeichnung")
    End Sub

    Private Sub ButtonLS_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLS.Click
        Check_LS()
        BearbeitenSchutzorgan(LS, "LS_Bezeichnung")
    End Sub

    Private Sub CheckBoxFehlerstromschutzschalter_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxFehlerstromschutzschalter.Checked
        If InitMode Then Exit Sub
        Check_RCD()
        BearbeitenSchutzorgan(RCD, "RCD_Bezeichnung")
    End Sub

    ''' <summary>
    ''' Which fuse is created depends on the type radio; the other fuse kind is left untouched here.
    ''' </summary>
    Private Sub CheckBoxSicherung_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxSicherung.Checked
        If InitMode Then Exit Sub

        If RadioButton_NH_Type.IsChecked Then
            Check_NH()
            BearbeitenSchutzorgan(NH, "NH_Bezeichnung")
        Else
            Check_LS()
            BearbeitenSchutzorgan(LS, "LS_Bezeichnung")
        End If
    End Sub

    Private Sub CheckBoxLeistungsschalter_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxLeistungsschalter.Checked
        If InitMode Then Exit Sub

        Check_Leistungsschalter()
        BearbeitenSchutzorgan(Leistungsschalter, "Leistungsschalter_Bezeichnung")

    End Sub
    ''' <summary>
    ''' Clearing drops only the dialog's reference; the model keeps its device until Accept assigns
    ''' Nothing.
    ''' </summary>
    Private Sub CheckBoxFehlerstromschutzschalter_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxFehlerstromschutzschalter.Unchecked
        If InitMode Then Exit Sub
        RCD = Nothing
        NotifyPropertyChanged("RCD_Bezeichnung")
    End Sub

    ''' <summary>
    ''' Both fuse kinds are cleared regardless of the type radio, but only the visible name is
    ''' refreshed.
    ''' </summary>
    Private Sub CheckBoxSicherung_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxSicherung.Unchecked
        If InitMode Then Exit Sub
        NH = Nothing
        LS = Nothing
        If RadioButton_NH_Type.IsChecked Then
            NotifyPropertyChanged("NH_Bezeichnung")
        Else
            NotifyPropertyChanged("LS_Bezeichnung")
        End If

    End Sub

    Private Sub CheckBoxLeistungsschalter_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxLeistungsschalter.Unchecked
        If InitMode Then Exit Sub
        Leistungsschalter = Nothing
        NotifyPropertyChanged("Leistungsschalter_Bezeichnung")
    End Sub

    ''' <summary>
    ''' Raises the event for a single property name, used by the bindings of the name and brush
    ''' properties.
    ''' </summary>
    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub


    ''' <summary>
    ''' Switching to NH discards the working LS and creates an NH if the Sicherung box is checked,
    ''' then swaps which edit button is visible.
    ''' </summary>
    Private Sub RadioButton_NH_Type_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_NH_Type.Checked
        If (InitMode) Then Exit Sub
        LS = Nothing
        Check_NH()
        ButtonLS.Visibility = Windows.Visibility.Collapsed
        ButtonNH.Visibility = Windows.Visibility.Visible
        NotifyPropertyChanged("NH_Bezeichnung")
    End Sub

    ''' <summary>
    ''' Mirror of the NH case: discards the working NH, creates an LS if needed, and shows ButtonLS.
    ''' </summary>
    Private Sub RadioButton_LS_Type_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_LS_Type.Checked
        If (InitMode) Then Exit Sub
        NH = Nothing
        Check_LS()
        ButtonLS.Visibility = Windows.Visibility.Visible
        ButtonNH.Visibility = Windows.Visibility.Collapsed
        NotifyPropertyChanged("LS_Bezeichnung")
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Creates the device only when its box is checked and none exists yet, so repeated calls reuse
    ''' one object; each new object is marked as a Baustromverteiler element.
    ''' </summary>
    Private Sub Check_RCD()
        'FI-Schalter erzeugen
        If CheckBoxFehlerstromschutzschalter.IsChecked AndAlso Me.RCD Is Nothing Then
            RCD = Baustromverteiler.Netz.CreateObjekt(clsDef.enmClassID.Sicherung_FI, "", -1)
            RCD.Param_Baustromverteilerelement = True
        End If
    End Sub
    Private Sub Check_NH()
        'Sicherung (NH) erzeugen
        If CheckBoxSicherung.IsChecked AndAlso RadioButton_NH_Type.IsChecked AndAlso NH Is Nothing Then
            NH = Baustromverteiler.Netz.CreateObjekt(clsDef.enmClassID.Sicherung_F, "", -1)
            NH.Param_Baustromverteilerelement = True
        End If
    End Sub
    Private Sub Check_Leistungsschalter()
        If CheckBoxLeistungsschalter.IsChecked AndAlso Leistungsschalter Is Nothing Then
            Leistungsschalter = Baustromverteiler.Netz.CreateObjekt(clsDef.enmClassID.Leistungsschalter, "", -1)
            Leistungsschalter.Param_Baustromverteilerelement = True
        End If
    End Sub
    Private Sub Check_LS()
        'Sicherung (LS) erzeugen
        If CheckBoxSicherung.IsChecked AndAlso RadioButton_LS_Type.IsChecked AndAlso LS Is Nothing Then
            LS = Baustromverteiler.Netz.CreateObjekt(clsDef.enmClassID.Sicherung_LS, "", -1)
            LS.Param_Baustromverteilerelement = True
        End If
    End Sub
    ''' <summary>
    ''' Schutzorgan must be non-null, since its Netz is used directly; callers run the matching
    ''' Check_ first. DirectCast throws InvalidCastException if NetzBefehle is not a
    ''' clsNetzBearbeiten.
    ''' </summary>
    Private Sub BearbeitenSchutzorgan(Schutzorgan As clsObjekt, BezeichnungProperty As String)

        ' The edit command acts on BezugsObjekt, so it has to be set before Execute.
        DirectCast(Schutzorgan.Netz.NetzBefehle, clsNetzBearbeiten).BezugsObjekt = Schutzorgan
        Schutzorgan.Netz.NetzBefehle.Bearbeiten.Execute(Nothing)
        ' Refreshes the device name after the editor returns, since editing may change its
        ' definition state and type name.
        NotifyPropertyChanged(BezeichnungProperty)
    End Sub

    Private AnschlussGaendert As Boolean

    ''' <summary>
    ''' Sets AnschlussGaendert whenever a connection option is checked.
    ''' </summary>
    Private Sub AnschlussOption_Checked(sender As Object, e As RoutedEventArgs)

        AnschlussGaendert = True

    End Sub
End Class
