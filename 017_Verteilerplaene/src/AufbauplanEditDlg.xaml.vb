' Lets the user edit the width and height of a VerteilerAufbauplan in a dialog. The plan arrives
' through the constructor or the VAP property. UpdateData copies its values into the number
' fields, both when the dialog loads and when another plan is assigned. Only Accept writes the
' fields back to the plan and closes with DialogResult True. Cancel closes with False and leaves
' the plan unchanged.
Imports InstromKernel
Imports Netzeditor
Imports WPFControls
Imports System.Windows.Controls

Partial Public Class AufbauplanEditDlg

    Private _VAP As VerteilerAufbauplan = Nothing
    Public Property VAP As VerteilerAufbauplan
        Get
            Return _VAP
        End Get
        Set(value As VerteilerAufbauplan)
            ' This is a reference comparison, so assigning the same plan again does not reload the
            ' fields and keeps the user's pending edits.
            If _VAP IsNot value Then
                _VAP = value
                UpdateData()
            End If
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Public Sub New(vap As VerteilerAufbauplan)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' This sets the field directly, without UpdateData, because the Loaded handler fills the
        ' controls later.
        _VAP = vap

    End Sub

    Private Sub UpdateData()
        ' With no plan, the number fields keep their current values.
        If _VAP Is Nothing Then Exit Sub
        BreiteNumUpDown.Value = _VAP.Breite
        HoeheNumUpDown.Value = _VAP.Hoehe
    End Sub

    Private Sub VerteilerplanEditDlg_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Title = Anwendung.Translate("Verteiler-Aufbauplan")

        gbox.Header = Anwendung.Translate("Einstellungen")
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        UpdateData()

    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        ' Without a plan, Accept still closes with True but writes nothing.
        If _VAP IsNot Nothing Then
            _VAP.Breite = BreiteNumUpDown.Value
            _VAP.Hoehe = HoeheNumUpDown.Value
        End If
        DialogResult = True
        Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' The plan stays untouched because values are only copied back on Accept.
        DialogResult = False
        Close()
    End Sub

End Class
