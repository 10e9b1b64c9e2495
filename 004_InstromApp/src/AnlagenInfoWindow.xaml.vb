' Edits the descriptive data of one Anlage object in a dialog window. The constructor only stores
' the project management object, the Anlage and an import-protocol flag. The Loaded handler
' translates all captions and copies the Anlage's fields into the controls. Nothing reaches the
' Anlage until Accept: it rejects a name already used by another Anlage, then writes every
' editable field back into the same object and closes with DialogResult True. Cancel closes with
' False, and the import-protocol button closes this window and opens a modeless protocol dialog
' instead.
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports InstromKernel
Imports SyviNor

Class AnlagenInfoWindow

#Region "Member"
    ' Member
    Private Property _Anlage As Netzeditor.clsAnlage
    ''' <summary>
    ''' Supplies the list of all Anlagen for the duplicate-name check and holds the import protocol
    ''' dialog once it is opened.
    ''' </summary>
    Private Property _ProjektVerwaltung As clsProjektverwaltung
    ''' <summary>
    ''' Set once in the constructor; it only decides whether the import protocol panel may appear.
    ''' </summary>
    Private _MitImportProtokoll As Boolean
#End Region

#Region "Properties"
    ' Properties
    Public ReadOnly Property Anlage As Netzeditor.clsAnlage
        Get
            Return _Anlage
        End Get
    End Property
    Public ReadOnly Property ProjektVerwaltung As clsProjektverwaltung
        Get
            Return _ProjektVerwaltung
        End Get
    End Property
    Private ReadOnly Property MitImportProtokoll As Boolean
        Get
            Return _MitImportProtokoll
        End Get
    End Property
#End Region


#Region "Initialisierungen"
    ' New
    Public Sub New(ProjektVerwaltung As clsProjektverwaltung, Anlage As Netzeditor.clsAnlage, MitImportProtokoll As Boolean)
        ' Must run first so the named controls exist; they are filled later in Window_Loaded, not
        ' here.
        Me.InitializeComponent()

        _ProjektVerwaltung = ProjektVerwaltung
        ' Accept writes straight into this object, while Cancel and the import-protocol button
        ' leave it untouched.
        _Anlage = Anlage
        _MitImportProtokoll = MitImportProtokoll

    End Sub

#End Region

#Region "Window"

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Every caption is passed through Anwendung.Translate with the German text as input.
        Me.Title = Anwendung.Translate("Anlagenplan - Info")

        Me.GroupBoxAnlagenbezeichnung.Header = Anwendung.Translate("Anlagenbezeichnung")
        Me.GroupBoxKommentar.Header = Anwendung.Translate("Kommentar")
        Me.GroupBoxBearbeiter.Header = Anwendung.Translate("Bearbeitet von")

        Me.GroupBoxAnlagentyp.Header = Anwendung.Translate("Anlagentyp")
        Me.RadioButtonWohn.Content = Anwendung.Translate("Wohnungsbau")
        Me.RadioButtonGewerbe.Content = Anwendung.Translate("Gewerbebau")

        Me.GroupBoxGeprueft.Header = Anwendung.Translate("Prüfung gemäß")
        Me.GroupBoxStrombelastbarkeit.Header = Anwendung.Translate("Strombelastbarkeit gemäß")
        Me.GroupBoxDaten.Header = Anwendung.Translate("Sonstiges")

        Me.lblGeprueft.Content = Anwendung.Translate("Geprüft:")
        Me.lblUrsprung.Content = Anwendung.Translate("Ursprung:")
        Me.lblNorm.Content = Anwendung.Translate("Norm:")
        Me.lblErsatz.Content = Anwendung.Translate("Ersatz für:")

        Me.GroupBoxProtokoll.Header = Anwendung.Translate("Protokoll")
        Me.lblZustand.Content = Anwendung.Translate("Zustand")
        Me.lblAenderung.Content = Anwendung.Translate("Änderung")
        Me.lblDatum.Content = Anwendung.Translate("Datum")
        Me.lblName.Content = Anwendung.Translate("Name")

        Me.ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        Me.ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        Me.ButtonImportProtokoll.Content = Anwendung.Translate("Import-Protokoll")


        ' Werte zuweisen
        Me.TextBoxAnlagenbezeichnung.Text = _Anlage.Bezeichnung
        Me.TextBoxKommentar.Text = _Anlage.Kommentar
        Me.TextBoxBearbeiter.Text = _Anlage.Anwender
        ' Only the Gewerbe flag is stored, and Wohnungsbau is shown as its complement. If the flag
        ' is True, checking the button here raises RadioButtonGewerbe_Checked, so in the basic
        ' version the notice already appears on opening and the choice falls back to Wohnungsbau.
        Me.RadioButtonGewerbe.IsChecked = _Anlage.Gewerbe
        Me.RadioButtonWohn.IsChecked = Not Me.RadioButtonGewerbe.IsChecked
        ' Only VDE_1997_01 selects the old standard. Any other value shows as DIN VDE 0100 and is
        ' saved as VDE_2007_06 on Accept.
        Me.RadioButtonVDE1.IsChecked = (_Anlage.VDE_100 = Netzeditor.clsAnlage.enmVDE_100.VDE_1997_01)
        Me.RadioButtonVDE2.IsChecked = Not Me.RadioButtonVDE1.IsChecked
        ' Cable current capacity follows the same pattern: only Veraltet selects VDE3, and any
        ' other value shows as VDE4 and is saved as Aktuell on Accept.
        Me.RadioButtonVDE3.IsChecked = (_Anlage.VDE_298 = Kabel.enmVDE_298.Veraltet)
        Me.RadioButtonVDE4.IsChecked = Not Me.RadioButtonVDE3.IsChecked

        Me.TextBoxGeprueft.Text = _Anlage.geprueft
        Me.TextBoxUrsprung.Text = _Anlage.Ursprung
        Me.TextBoxNorm.Text = _Anlage.Norm
        Me.TextBoxErsatz.Text = _Anlage.Ersatz

        Me.TextBoxZustand1.Text = _Anlage.Zustand1
        Me.TextBoxAenderung1.Text = _Anlage.Aenderung1
        Me.TextBoxDatum1.Text = _Anlage.Datum1
        Me.TextBoxName1.Text = _Anlage.Name1

        Me.TextBoxZustand2.Text = _Anlage.Zustand2
        Me.TextBoxAenderung2.Text = _Anlage.Aenderung2
        Me.TextBoxDatum2.Text = _Anlage.Datum2
        Me.TextBoxName2.Text = _Anlage.Name2

        Me.TextBoxZustand3.Text = _Anlage.Zustand3
        Me.TextBoxAenderung3.Text = _Anlage.Aenderung3
        Me.TextBoxDatum3.Text = _Anlage.Datum3
        Me.TextBoxName3.Text = _Anlage.Name3

        ' Creation and save dates are shown as short dates in the current culture; Accept never
        ' writes them back.
        Me.TextBoxErstellt.Text = Anlage.Erstellt.ToShortDateString
        Me.TextBoxGeaendert.Text = Anlage.Gespeichert.ToShortDateString

        ' The panel appears only if the caller asked for it and at least one import source is set.
        ' For example, flag True with ImportQuelleProjekt empty and ImportQuelleVerteiler filled
        ' shows it, while flag False hides it whatever the sources hold.
        If MitImportProtokoll = True AndAlso (Not String.IsNullOrEmpty(_Anlage.ImportQuelleProjekt) OrElse Not String.IsNullOrEmpty(_Anlage.ImportQuelleVerteiler)) Then
            Me.StackPanelImportProtokoll.Visibility = Windows.Visibility.Visible
        Else
            Me.StackPanelImportProtokoll.Visibility = Windows.Visibility.Collapsed
        End If

        ' SetControls copies the same fields again, so the controls end up holding the values the
        ' Anlage has at this moment.
        SetControls()

    End Sub

#End Region

    ''' <summary>
    ''' Fills every editable control and both date boxes from _Anlage; captions and the import panel
    ''' are left alone, and it is only called from Window_Loaded.
    ''' </summary>
    Private Sub SetControls()

        ' Werte zuweisen
        Me.TextBoxAnlagenbezeichnung.Text = _Anlage.Bezeichnung
        Me.TextBoxKommentar.Text = _Anlage.Kommentar
        Me.TextBoxBearbeiter.Text = _Anlage.Anwender
        Me.RadioButtonGewerbe.IsChecked = _Anlage.Gewerbe
        Me.RadioButtonWohn.IsChecked = Not Me.RadioButtonGewerbe.IsChecked
        Me.RadioButtonVDE1.IsChecked = (_Anlage.VDE_100 = Netzeditor.clsAnlage.enmVDE_100.VDE_1997_01)
        Me.RadioButtonVDE2.IsChecked = Not Me.RadioButtonVDE1.IsChecked
        Me.RadioButtonVDE3.IsChecked = (_Anlage.VDE_298 = Kabel.enmVDE_298.Veraltet)
        Me.RadioButtonVDE4.IsChecked = Not Me.RadioButtonVDE3.IsChecked

        Me.TextBoxGeprueft.Text = _Anlage.geprueft
        Me.TextBoxUrsprung.Text = _Anlage.Ursprung
        Me.TextBoxNorm.Text = _Anlage.Norm
        Me.TextBoxErsatz.Text = _Anlage.Ersatz

        Me.TextBoxZustand1.Text = _Anlage.Zustand1
        Me.TextBoxAenderung1.Text = _Anlage.Aenderung1
        Me.TextBoxDatum1.Text = _Anlage.Datum1
        Me.TextBoxName1.Text = _Anlage.Name1

        Me.TextBoxZustand2.Text = _Anlage.Zustand2
        Me.TextBoxAenderung2.Text = _Anlage.Aenderung2
        Me.TextBoxDatum2.Text = _Anlage.Datum2
        Me.TextBoxName2.Text = _Anlage.Name2

        Me.TextBoxZustand3.Text = _Anlage.Zustand3
        Me.TextBoxAenderung3.Text = _Anlage.Aenderung3
        Me.TextBoxDatum3.Text = _Anlage.Datum3
        Me.TextBoxName3.Text = _Anlage.Name3

        Me.TextBoxErstellt.Text = Anlage.Erstellt.ToShortDateString
        Me.TextBoxGeaendert.Text = Anlage.Gespeichert.ToShortDateString

    End Sub


#Region "Buttons"

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click

        ' The name must be unique among the project's Anlagen, compared as exact strings without
        ' trimming. The Anlage being edited is skipped by its AnlagenID, so keeping its own name
        ' passes. If the list is Nothing, the check is skipped.
        Dim liste As List(Of Netzeditor.clsAnlage) = ProjektVerwaltung.AnlagenNachBezeichnung
        If Not liste Is Nothing Then
            For Each A As Netzeditor.clsAnlage In liste
                If A.AnlagenID <> Anlage.AnlagenID AndAlso A.Bezeichnung = Me.TextBoxAnlagenbezeichnung.Text Then
                    ' On a clash nothing has been written yet, and the window stays open for
                    ' another name.
                    Anwendung.Hinweis(Anwendung.Translate("Anlage mit dieser Bezeichnung existiert bereits!"), "", MessageBoxButton.OK, Nothing)
                    Exit Sub
                End If
            Next
        End If

        _Anlage.Bezeichnung = Me.TextBoxAnlagenbezeichnung.Text
        _Anlage.Kommentar = Me.TextBoxKommentar.Text
        _Anlage.Anwender = Me.TextBoxBearbeiter.Text
        _Anlage.Gewerbe = CBool(Me.RadioButtonGewerbe.IsChecked)
        ' Only an IsChecked of exactly True selects the old standard; False or no value falls
        ' through to VDE_2007_06.
        If Me.RadioButtonVDE1.IsChecked = True Then
            _Anlage.VDE_100 = Netzeditor.clsAnlage.enmVDE_100.VDE_1997_01
        Else
            _Anlage.VDE_100 = Netzeditor.clsAnlage.enmVDE_100.VDE_2007_06
        End If
        If Me.RadioButtonVDE3.IsChecked = True Then
            _Anlage.VDE_298 = Kabel.enmVDE_298.Veraltet
        Else
            _Anlage.VDE_298 = Kabel.enmVDE_298.Aktuell
        End If

        _Anlage.geprueft = Me.TextBoxGeprueft.Text
        _Anlage.Ursprung = Me.TextBoxUrsprung.Text
        _Anlage.Norm = Me.TextBoxNorm.Text
        _Anlage.Ersatz = Me.TextBoxErsatz.Text

        _Anlage.Zustand1 = Me.TextBoxZustand1.Text
        _Anlage.Aenderung1 = Me.TextBoxAenderung1.Text
        _Anlage.Datum1 = Me.TextBoxDatum1.Text
        _Anlage.Name1 = Me.TextBoxName1.Text

        _Anlage.Zustand2 = Me.TextBoxZustand2.Text
        _Anlage.Aenderung2 = Me.TextBoxAenderung2.Text
        _Anlage.Datum2 = Me.TextBoxDatum2.Text
        _Anlage.Name2 = Me.TextBoxName2.Text

        _Anlage.Zustand3 = Me.TextBoxZustand3.Text
        _Anlage.Aenderung3 = Me.TextBoxAenderung3.Text
        _Anlage.Datum3 = Me.TextBoxDatum3.Text
        _Anlage.Name3 = Me.TextBoxName3.Text

        ' The caller of the dialog reads this True to know the edits were taken over.
        Me.DialogResult = True
        Me.Close()

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click

        ' No field has been touched before this point, so cancelling leaves _Anlage as it was.
        Me.DialogResult = False
        Me.Close()

    End Sub

    Private Sub ButtonImportProtokoll_Click(sender As Object, e As RoutedEventArgs) Handles ButtonImportProtokoll.Click
        Try
            ' With no hints and no warnings there is nothing to show, so only a notice appears and
            ' this window stays open.
            If Anlage.AnzahlImportHinweise = 0 AndAlso Anlage.AnzahlImportWarnungen = 0 Then
                Anwendung.Hinweis(Anwendung.Translate("keine Meldungen vorhanden"), "", MessageBoxButton.OK, Nothing)
            Else
                ' This window closes without setting a DialogResult before the protocol opens, so
                ' edits still on screen are not written to _Anlage.
                Me.Close()
                ProjektVerwaltung.DialogImportprotokoll = New dlgImportProtokoll(ProjektVerwaltung, _Anlage)
                ' The protocol dialog is owned by the main window rather than by this closing one
                ' and is shown modelessly; its reference is kept on ProjektVerwaltung.
                ProjektVerwaltung.DialogImportprotokoll.Owner = Anwendung.Hauptfenster
                ProjektVerwaltung.DialogImportprotokoll.Show()
            End If
        Catch ex As Exception
            ' Any failure while opening the protocol is reported through AppError instead of
            ' propagating.
            AppError.Message(ex, False)
        End Try

    End Sub

    Private Sub TextBoxAnlagenbezeichnung_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Whitespace counts as empty: "   " trims to length 0, so Accept is disabled with a beep
        ' until a visible character is typed.
        If Me.TextBoxAnlagenbezeichnung.Text.Trim.Length = 0 Then
            Beep()
            Me.ButtonAccept.IsEnabled = False
        Else
            Me.ButtonAccept.IsEnabled = True
        End If
    End Sub

    Private Sub RadioButtonGewerbe_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonGewerbe.Checked
        ' Version als Basis darf keine Gewerbeprojekte anlegen.
        If Anwendung.IstBasisversion Then
            Anwendung.HinweisBasisversion()
            ' Right after the notice, the choice is pushed back to Wohnungsbau.
            Me.RadioButtonWohn.IsChecked = True
        End If
    End Sub

#End Region

End Class
