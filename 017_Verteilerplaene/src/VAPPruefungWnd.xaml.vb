Imports System.Collections.Generic
Imports System.Windows.Controls
Imports System.Windows.Data
Imports InstromKernel

''' <summary>
''' Interaktionslogik für VAPPruefungWnd.xaml
''' </summary>
Partial Public Class VAPPruefungWnd
    'referenz auf den Plan
    Private _VAP As VerteilerAufbauplan = Nothing

    'die Liste der geprüften Fehler
    Private _lstFehler As List(Of VAP_Fehlereintrag)

    Public Property VAP As VerteilerAufbauplan
        Get
            Return _VAP
        End Get
        Set(value As VerteilerAufbauplan)
            ' Assigning the same plan again does not re-check it. NeuPruefen runs only for a
            ' new instance or from the refresh button.
            If Not Object.ReferenceEquals(_VAP, value) Then
                _VAP = value
                NeuPruefen()
            End If
        End Set
    End Property

    'gibt einen Überblick über die Fehlerliste als Array (ReadOnly)
    Public ReadOnly Property Fehlerliste() As System.Collections.Generic.IList(Of VAP_Fehlereintrag)
        Get
            Return _lstFehler.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="v">Verteiler-AUfbauplan</param>
    Sub New(ByVal v As VerteilerAufbauplan)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' This is set after InitializeComponent because the setter checks at once and fills
        ' FehlerGrid.
        Me.VAP = v
    End Sub

    ''' <summary>
    ''' prüft neu
    ''' </summary>
    Private Sub NeuPruefen()
        ' The grid is cleared first so it stays empty when no plan is set, because the block
        ' below is then skipped.
        FehlerGrid.ItemsSource = Nothing 'Binding lösen

        'VAP und Verteilerplan prüfen
        If Not VAP Is Nothing Then
            _lstFehler = VAP.Verteilerplan.PruefeVAP()

            'Binding neu setzen
            FehlerGrid.ItemsSource = _lstFehler

            ' An empty result shows the no-errors note. Otherwise the note is collapsed so its
            ' row takes no space.
            If FehlerGrid.Items.Count = 0 Then tbNoErrors.Visibility = Windows.Visibility.Visible _
            Else tbNoErrors.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub VAPPruefungWnd_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Übersetzung
        Me.Title = Anwendung.Translate("Verteiler-Aufbauplan prüfen") 'Anwendung
        Me.gbox.Header = Anwendung.Translate("Fehler") 'GroupBox Fehlerliste

        Me.ButtonNeuPruefen.Content = Anwendung.Translate("Aktualisieren") 'NeuPrüfen-Button
        Me.ButtonClose.Content = Anwendung.Translate("Schließen") 'Close-Button 
    End Sub

    ''' <summary>
    ''' wenn der Grid geladen wird, werden die Spaltennamen übersetzt
    ''' </summary>
    Private Sub FehlerGrid_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' The indices follow the column order in the XAML, so reordering the columns there
        ' means changing these.
        Me.FehlerGrid.Columns(0).Header = Anwendung.Translate("Prüfung")
        Me.FehlerGrid.Columns(1).Header = Anwendung.Translate("Typ")
        Me.FehlerGrid.Columns(2).Header = Anwendung.Translate("Bezeichnung")
        Me.FehlerGrid.Columns(3).Header = Anwendung.Translate("Fehler/Warnung")
    End Sub

    ''' <summary>
    ''' Aktualisiert die Liste
    ''' </summary>
    Private Sub ButtonNeuPruefen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonNeuPruefen.Click
        NeuPruefen()
    End Sub

    ''' <summary>
    ''' Schließt das Fenster
    ''' </summary>
    Private Sub ButtonClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' This runs after the window is gone. If the last check found at least one positioning
    ''' error, misplaced parts are moved on the plate, and the owner window is passed on.
    ''' Changes made after the last check are not checked again here.
    ''' </summary>
    Private Sub VAPPruefungWnd_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        'nach dem Schließen: überprüfen, ob 
        If _lstFehler IsNot Nothing AndAlso _lstFehler.Where(Function(x) x.Pruefung = VAP_Pruefungsart.Positionierung).Select(Function(x) x).Count > 0 Then VAP.AutoVerschiebenAufPlatte(Me.Owner)
    End Sub
End Class
