' Runs a meter selection dialog in one of two modes chosen at construction: picking a single
' meter, or marking several entries for an installation schema. The caller sets Netz before the
' window loads, because the Loaded handler reads the meter list from it and wraps each meter in a
' ZahlerListenEintrag row. In single mode, selecting or double-clicking a row stores its meter in
' Zaehler. In schema mode, the caller reads the rows in ZaehlerListe, their Selected flags and
' UseVerticalOrientation after the dialog closes.
Imports InstromKernel

''' <summary>
''' Interaction logic for dlgEVUZaehler.xaml
''' </summary>
Partial Public Class dlgEVUZaehler
    Inherits System.Windows.Window

    Private _Netz As Netzeditor.clsNetz
    Private _zaehler As Netzeditor.clsListen.stcEVUZaehler
    ''' <summary>
    ''' Set once in the constructor; it decides the visible grid, the extra rows, the title and the
    ''' meaning of UseVerticalOrientation.
    ''' </summary>
    Private _isInstallationsschemaDialog As Boolean
    ''' <summary>
    ''' Loaded appends to whatever collection this holds, so a list assigned from outside is
    ''' extended, not replaced.
    ''' </summary>
    Private _zaehlerliste As New System.Collections.ObjectModel.ObservableCollection(Of ZahlerListenEintrag)

    Public Sub New(Optional ByVal IsInstallationsschemaDialog As Boolean = False)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _isInstallationsschemaDialog = IsInstallationsschemaDialog
        If (_isInstallationsschemaDialog) Then
            OrientationStackPanel.Visibility = Visibility.Visible
        End If
    End Sub

    Public Property Netz() As Netzeditor.clsNetz
        Get
            Return (_Netz)
        End Get
        Set(ByVal Value As Netzeditor.clsNetz)
            _Netz = Value
        End Set
    End Property
    Public Property ZaehlerListe() As System.Collections.ObjectModel.ObservableCollection(Of ZahlerListenEintrag)
        Get
            Return (_zaehlerliste)
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.ObservableCollection(Of ZahlerListenEintrag))
            _zaehlerliste = Value
        End Set
    End Property
    Public Property Zaehler() As Netzeditor.clsListen.stcEVUZaehler
        Get
            Return (_zaehler)
        End Get
        Set(ByVal Value As Netzeditor.clsListen.stcEVUZaehler)
            _zaehler = Value
        End Set
    End Property

    ''' <summary>
    ''' Outside schema mode this is always True; in schema mode it follows the orientation checkbox
    ''' the constructor made visible.
    ''' </summary>
    Public ReadOnly Property UseVerticalOrientation As Boolean
        Get
            UseVerticalOrientation = True
            If _isInstallationsschemaDialog Then
                UseVerticalOrientation = VerticalOrientationCheckBox.IsChecked
            End If
        End Get
    End Property

    ''' <summary>
    ''' Depends on Netz having been assigned before the window is shown, since it is passed straight
    ''' to EVUZaehlerliste.
    ''' </summary>
    Private Sub dlgEVUZaehler_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If _isInstallationsschemaDialog Then
            Me.Title = Anwendung.Translate("Installationsschema")
            ZahelerGroupBox.BorderThickness = New Thickness(0)
        Else
            Me.Title = Anwendung.Translate("Zähler-Auswahl")
            ZahelerGroupBox.Header = Anwendung.Translate("Zähler")
        End If
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        'Liste mit EVUZaehlern holen und im DataGrid anzeigen
        Dim evuZaehlerListe As New System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsListen.stcEVUZaehler)
        Netzeditor.clsListen.EVUZaehlerliste(Me.Netz, evuZaehlerListe)

        'Jeden Zähler in einen ZählerListenEintrag mit zusätzlichen Informationen (für das Formular) übertragen und an ZählerListe anhängen
        If (Not evuZaehlerListe Is Nothing) Then
            For Each evuZaehler As Netzeditor.clsListen.stcEVUZaehler In evuZaehlerListe
                ' The branch name becomes the displayed name, and every row starts unselected.
                Dim ZaehlerAuswahlEintrag As New ZahlerListenEintrag() With {.Zaehlername = evuZaehler.Zaehlerzweig, .Zaehleruebersetzung = evuZaehler.Uebersetzung, .Zaehler = evuZaehler, .Selected = False}
                ZaehlerListe.Add(ZaehlerAuswahlEintrag)
            Next
        End If

        If _isInstallationsschemaDialog Then
            ' Accept is usable at once here because no single row has to be picked first.
            ButtonAccept.IsEnabled = True
            ZaehlerGridView.Visibility = Visibility.Hidden

            MultiZaehlerGridView.Visibility = Visibility.Visible
            ' These two synthetic rows carry no meter. With three meters, the list becomes
            ' Übersicht, the three meters, then Gesamter Anlagenplan: five rows.
            Dim UebersichtsEintrag As New ZahlerListenEintrag() With {.Zaehlername = Anwendung.Translate("Übersicht"), .Selected = False}
            Dim GesamtplanEintrag As New ZahlerListenEintrag() With {.Zaehlername = Anwendung.Translate("Gesamter Anlagenplan"), .Selected = False}
            ZaehlerListe.Insert(0, UebersichtsEintrag)
            ZaehlerListe.Add(GesamtplanEintrag)
            MultiZaehlernummerColumn.Header = Anwendung.Translate("Zählernummer")
            MultiZaehlerzweigColumn.Header = Anwendung.Translate("Bezeichnung")
        Else
            ZaehlernummerColumn.Header = Anwendung.Translate("Zählernummer")
            ZaehlerzweigColumn.Header = Anwendung.Translate("Bezeichnung")
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub ButtonAccept_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        Me.DialogResult = True
        Me.Close()
    End Sub
    Private Sub ZaehlerGridView_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' An empty selection leaves the previously stored Zaehler untouched.
        If ZaehlerGridView.SelectedItem Is Nothing Then Return
        Me.Zaehler = DirectCast(ZaehlerGridView.SelectedItem, ZahlerListenEintrag).Zaehler
        ' Reuses the accept path, so a double-click ends the dialog with DialogResult True.
        ButtonAccept_Click(Nothing, Nothing)
    End Sub
    Private Sub ZaehlerGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If ZaehlerGridView.SelectedItem Is Nothing Then Return
        Me.Zaehler = DirectCast(ZaehlerGridView.SelectedItem, ZahlerListenEintrag).Zaehler
        ' In single mode this is the only shown code that enables Accept, so a meter must be
        ' chosen first.
        ButtonAccept.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Row model shared by both grids. Zaehler stays at its default for the two schema-only rows.
    ''' </summary>
    Public Class ZahlerListenEintrag
        Public Property Zaehlername As String
        Public Property Zaehleruebersetzung As String
        Public Property Zaehler As Netzeditor.clsListen.stcEVUZaehler
        Public Property Selected As Boolean
    End Class
End Class
