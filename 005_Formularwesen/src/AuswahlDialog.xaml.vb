Imports System.Windows
Imports System.Collections.Generic
Imports System.Windows.Media
Imports System.Collections.ObjectModel

''' <summary>
''' Offers each distinct configuration group of the given form groups once, and closes with
''' DialogResult True only if at least one of them is selected (FormularDialog shows only those).
''' </summary>
Public Class AuswahlDialog

#Region "Attribute"
    Private _KonfigListe As ObservableCollection(Of KonfigurationsGruppe)
#End Region

    Public Sub New(ByVal Gruppen As List(Of FormularGruppe), ByVal DialogTitel As String)
        ' Without a colour argument the header panel behind the title text is white.
        Me.New(Gruppen, DialogTitel, Colors.White)
    End Sub

    Public Sub New(ByVal Gruppen As List(Of FormularGruppe), ByVal DialogTitel As String, ByVal DialogTitelHintergrundfarbe As Color)
        ' The Me.InitializeComponent call is required for designer support.
        Me.InitializeComponent()
        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.BestimmeKonfigListe(Gruppen)
        Me.TextBlockHinweis.Text = DialogTitel
        Me.PanelHinweis.Background = New SolidColorBrush(DialogTitelHintergrundfarbe)

    End Sub

#Region "Eigenschaften"
    Property KonfigListe() As ObservableCollection(Of KonfigurationsGruppe)
        Get
            Return Me._KonfigListe
        End Get
        Set(ByVal value As ObservableCollection(Of KonfigurationsGruppe))
            Me._KonfigListe = value
        End Set
    End Property
#End Region

#Region "Eventhandling"
    ''' <summary>
    ''' The translated texts replace the German defaults from the XAML. Errors go to the application
    ''' error handler instead of escaping the Loaded event.
    ''' </summary>
    Private Sub dlgAuswahl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Me.Title = Global.InstromKernel.Anwendung.Translate("Formularauswahl")
            Me.ButtonAccept.Content = Global.InstromKernel.Anwendung.Translate("Anzeigen")
            Me.ButtonCancel.Content = Global.InstromKernel.Anwendung.Translate("Abbrechen")

            'datagrid füllen:
            Me.FormularGruppen.ItemsSource = Me._KonfigListe

        Catch ex As Exception
            Global.SyviNor.AppError.Message(ex, False)
        End Try

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click

        Dim Counter As Integer = 0

        ' IsSelected is read from the same KonfigurationsGruppe entries the grid is bound to, so
        ' checking a row in the grid counts here.
        For Each _KonfigurationsGruppe As KonfigurationsGruppe In Me._KonfigListe
            If _KonfigurationsGruppe.IsSelected Then
                Counter = Counter + 1
            End If
        Next

        ' With nothing selected, the notice is shown and the dialog stays open with no
        ' DialogResult set.
        If Counter = 0 Then
            Global.InstromKernel.Anwendung.Hinweis(Global.InstromKernel.Anwendung.Translate("Sie haben keine Dokumente für die Anzeige ausgewählt!"), "", MessageBoxButton.OK, Nothing)
        Else
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

#End Region

#Region "Hilfsfunktionen"
    Private Sub BestimmeKonfigListe(ByVal Gruppen As List(Of FormularGruppe))
        Me._KonfigListe = New ObservableCollection(Of KonfigurationsGruppe)

        For Each _FormularGruppe As FormularGruppe In Gruppen
            ' Contains uses Equals, so form groups sharing one Konfig add it only once. Groups
            ' already disabled at construction are never offered.
            If Not Me._KonfigListe.Contains(_FormularGruppe.Konfig) AndAlso _FormularGruppe.Konfig.IsEnabled Then
                Me._KonfigListe.Add(_FormularGruppe.Konfig)
            End If
        Next
    End Sub
#End Region

End Class
