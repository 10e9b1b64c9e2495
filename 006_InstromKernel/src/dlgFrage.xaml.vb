' Asks a Yes/No/Cancel question, with an optional description and an optional checkbox. The
' constructor only stores the texts, and the Loaded handler copies them into the controls. Each
' button records a MessageBoxResult and sets DialogResult, which is True only for Yes, so callers
' use DialogButtonResult to tell No from Cancel.
Imports System.Windows

Public Class dlgFrage
    Private _Meldung, _Beschreibung As String
    Private _Fenstertitel As String
    Private _CheckBoxMeldung As String
    Private _IsChecked As Boolean
    Public ReadOnly Property DialogButtonResult() As MessageBoxResult
        Get
            Return _DialogButtonResult
        End Get
    End Property
    ''' <summary>
    ''' Stays None when the window is closed without using one of the three buttons.
    ''' </summary>
    Private _DialogButtonResult As MessageBoxResult = MessageBoxResult.None

    Public Sub New(Fenstertitel As String, Meldung As String, CheckBoxMeldung As String, IsChecked As Boolean, Optional Beschreibung As String = Nothing)
        InitializeComponent()
        Me.imgMeldung.Style = FindResource("imgFrage")
        _Fenstertitel = Fenstertitel
        _Meldung = Meldung
        _Beschreibung = Beschreibung
        _CheckBoxMeldung = CheckBoxMeldung
        _IsChecked = IsChecked
    End Sub

    ''' <summary>
    ''' Reads the checkbox's current state directly from the control, so after closing it reflects
    ''' the user's last choice.
    ''' </summary>
    Public ReadOnly Property IsChecked() As Boolean
        Get
            Return Me.CheckBoxZurFrage.IsChecked
        End Get
    End Property

    Private Sub Button_Cancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Cancel.Click
        _DialogButtonResult = MessageBoxResult.Cancel
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub Button_Yes_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Yes.Click
        _DialogButtonResult = MessageBoxResult.Yes
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button_No_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_No.Click
        _DialogButtonResult = MessageBoxResult.No
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub Meldung_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Me.txtMeldung.Text = _Meldung
        Me.Title = _Fenstertitel

        ' A description or checkbox text that is Nothing or empty collapses its whole bordered
        ' area instead of showing an empty box.
        If _Beschreibung Is Nothing OrElse _Beschreibung.Length = 0 Then
            Me.BeschreibungBorder.Visibility = Visibility.Collapsed
        Else
            Me.txtBeschreibung.Text = _Beschreibung
        End If

        If _CheckBoxMeldung Is Nothing OrElse _CheckBoxMeldung.Length = 0 Then
            Me.CheckBoxBorder.Visibility = Visibility.Collapsed
        Else
            Me.CheckBoxZurFrage.Content = _CheckBoxMeldung
            Me.CheckBoxZurFrage.IsChecked = _IsChecked
        End If
        ' The button captions are fixed German texts set on every load and override whatever the
        ' markup defines.
        Me.Button_Cancel.Content = "Abbrechen"
        Me.Button_Yes.Content = "Ja"
        Me.Button_No.Content = "Nein"


    End Sub
End Class
