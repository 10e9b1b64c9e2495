' Shows and edits a project's company data and cover-sheet data held by a clsProjektverwaltung in
' a WPF dialog. Window_Loaded sets the translated captions and then calls Update, which copies
' Projekt.Benutzerdaten, Deckblatt, the file name and the file's dates into the text boxes.
' ButtonAccept_Click writes the edited boxes back to the same manager and closes with DialogResult
' True, while ButtonCancel_Click closes with False and writes nothing. Assigning the
' ProjektVerwaltung property refills the boxes at once.
Imports InstromKernel.Anwendung
Imports Netzeditor
Imports System.IO

Public Class ProjektdatenWindow

    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used, so Update shows nothing and Accept
    ''' stores nothing.
    ''' </summary>
    Private _projektVerwaltung As clsProjektverwaltung
    ''' <summary>
    ''' Only used for the displayed file name; the dates are read from the manager's own
    ''' ProjektDateiname.
    ''' </summary>
    Private _Dateiname As String

    ' ----------- Konstruktoren ----------------------
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Public Sub New(projektVerwaltung As clsProjektverwaltung)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        _projektVerwaltung = projektVerwaltung
        _Dateiname = _projektVerwaltung.ProjektDateiname

    End Sub
    ''' <summary>
    ''' Lets the caller show a file name that differs from the manager's ProjektDateiname.
    ''' </summary>
    Public Sub New(projektVerwaltung As clsProjektverwaltung, DateiName As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        _projektVerwaltung = projektVerwaltung
        _Dateiname = DateiName

    End Sub
    ' ------------------------------------------------

    Public Property ProjektVerwaltung As clsProjektverwaltung
        Get
            Return _projektVerwaltung
        End Get
        Set(value As clsProjektverwaltung)
            _projektVerwaltung = value
            ' Refills the form at once, so a manager assigned after loading is still shown.
            Update()
        End Set
    End Property

    Private Sub Update()

        If _projektVerwaltung Is Nothing Then Exit Sub
        ' The shared clsProjekt.IsOpen flag gates the fill, so with no open project the boxes keep
        ' their designer defaults.
        If clsProjekt.IsOpen = False Then Exit Sub

        With _projektVerwaltung

            ' Firmendaten
            Me.TextBoxFirma.Text = .Projekt.Benutzerdaten.Firma
            Me.TextBoxStrasse.Text = .Projekt.Benutzerdaten.Strasse
            Me.TextBoxHausnummer.Text = .Projekt.Benutzerdaten.Hausnummer
            Me.TextBoxPLZ.Text = .Projekt.Benutzerdaten.PLZ
            Me.TextBoxOrt.Text = .Projekt.Benutzerdaten.Ort
            Me.TextBoxTelefon.Text = .Projekt.Benutzerdaten.Telefon
            Me.TextBoxFax.Text = .Projekt.Benutzerdaten.Fax
            Me.TextBoxEmail.Text = .Projekt.Benutzerdaten.eMail
            Me.TextBoxBew.Text = .Projekt.Benutzerdaten.Bewilligung

            ' Allgemeine Projektdaten
            Me.TextBoxAuftraggeber.Text = .Deckblatt.Auftraggeber1
            Me.TextBoxAuftraggeber2.Text = .Deckblatt.Auftraggeber2

            Me.TextBoxHersteller1.Text = .Deckblatt.Hersteller1
            Me.TextBoxHersteller2.Text = .Deckblatt.Hersteller2

            Me.TextBoxProjektname.Text = .Deckblatt.Projektname
            Me.TextBoxProjektnummer.Text = .Deckblatt.Projektnummer

            Me.TextBoxInstallationsort.Text = .Deckblatt.Installationsort
            Me.TextBoxProjektverantwortlicher.Text = .Deckblatt.Verantwortlich

            ' Only the name part is shown, so a path ending in a folder and "a.prj" shows just
            ' "a.prj".
            Me.TextBoxProjektdatei.Text = Path.GetFileName(_Dateiname)

            ' The dates come from ProjektDateiname, not _Dateiname, so with the three-argument
            ' constructor the name and the dates can describe different files.
            Dim Datei As New FileInfo(_projektVerwaltung.ProjektDateiname)
            ' The format gives a two-digit day, a two-digit month and a four-digit year joined by
            ' dots, in local time.
            Me.TextBoxErstellt.Text = Datei.CreationTime.ToString("dd.MM.yyyy")
            Me.TextBoxGeaendert.Text = Datei.LastWriteTime.ToString("dd.MM.yyyy")
        End With

        ' Forces a layout pass so the newly filled boxes are measured before the window is shown.
        Me.UpdateLayout()

    End Sub


    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.Title = Translate("Projektdaten")
        Me.GroupBoxFirmendaten.Header = Translate("Firmendaten")
        Me.LabelFirma.Content = Translate("Firma")
        Me.LabelStrasse.Content = Translate("Strasse")
        Me.LabelHausnummer.Content = Translate("Hausnummer")
        Me.LabelPLZ.Content = Translate("PLZ")
        Me.LabelOrt.Content = Translate("Ort")
        Me.LabelTelefon.Content = Translate("Telefon")
        Me.LabelFax.Content = Translate("Fax")
        Me.LabelEmail.Content = Translate("Email")
        Me.LabelBew.Content = Translate("Bewilligung")

        Me.GroupBoxAllgProjektdaten.Header = Translate("Allgemeine Projektdaten")
        Me.LabelAuftraggeber.Content = Translate("Auftraggeber")
        Me.LabelHersteller.Content = Translate("Hersteller (Firma)")
        Me.LabelProjektname.Content = Translate("Projektname")
        Me.LabelProjektnummer.Content = Translate("Projektnummer")
        Me.LabelInstallationsort.Content = Translate("Installationsort")
        Me.LabelProjektverantwortlicher.Content = Translate("Projektverantwortlicher")
        Me.LabelProjektdatei.Content = Translate("Projektdatei")
        Me.LabelErstellt.Content = Translate("erstellt am")
        Me.LabelGeaendert.Content = Translate("zuletzt bearbeitet am")

        Me.ButtonAccept.Content = Translate("Übernehmen")
        Me.ButtonCancel.Content = Translate("Abbrechen")

        ' One translated hint is shared by the three multi-line panels.
        Me.PanelAuftraggeber2.ToolTip = Translate("Neue Zeile mit <Shift>+<Enter>")
        Me.PanelHertseller2.ToolTip = Me.PanelAuftraggeber2.ToolTip
        Me.PanelInstallationsort.ToolTip = Me.PanelAuftraggeber2.ToolTip

        ' Runs after the captions are set; if the property was also assigned earlier, the boxes
        ' are simply filled a second time.
        Call Update()

    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        If _projektVerwaltung IsNot Nothing Then

            With _projektVerwaltung

                ' Firmendaten
                Dim Benutzer As stcBenutzerdaten = .Projekt.Benutzerdaten
                With Benutzer
                    ' TextBoxFirma is shown in Update but is not among the fields written back
                    ' here.
                    .Strasse = Me.TextBoxStrasse.Text
                    .Hausnummer = Me.TextBoxHausnummer.Text
                    .PLZ = Me.TextBoxPLZ.Text
                    .Ort = Me.TextBoxOrt.Text
                    .Telefon = Me.TextBoxTelefon.Text
                    .Fax = Me.TextBoxFax.Text
                    .eMail = Me.TextBoxEmail.Text
                    .Bewilligung = Me.TextBoxBew.Text
                End With
                .Projekt.Benutzerdaten = Benutzer

                ' Allgemeine Projektdaten
                With .Deckblatt
                    .Auftraggeber1 = Me.TextBoxAuftraggeber.Text
                    .Auftraggeber2 = Me.TextBoxAuftraggeber2.Text
                    .Hersteller1 = Me.TextBoxHersteller1.Text
                    .Hersteller2 = Me.TextBoxHersteller2.Text
                    .Projektname = Me.TextBoxProjektname.Text
                    .Projektnummer = Me.TextBoxProjektnummer.Text
                    .Installationsort = Me.TextBoxInstallationsort.Text
                    .Verantwortlich = Me.TextBoxProjektverantwortlicher.Text
                End With

            End With

        End If

        ' Is set even when no manager exists and nothing was stored. Setting DialogResult requires
        ' that the window was opened with ShowDialog.
        Me.DialogResult = True
        Me.Close()

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Nothing is written back, so edits made in the boxes are discarded.
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
