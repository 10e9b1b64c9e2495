' A WPF message dialog that shows an icon, a title, a message and an optional description, with a
' chosen set of buttons, and reports which button closed it. The constructor picks the icon style
' from the message kind and stores the texts and the button set. Window_Loaded then writes them
' into the controls, translates the button captions and shows only the buttons that belong to the
' set. Each click handler records its MessageBoxResult, sets DialogResult and closes the window,
' so callers read DialogButtonResult after ShowDialog returns.
Imports System.Windows

Public Class dlgMeldung

    ''' <summary>
    ''' Stays None until a button is clicked; closing the window any other way, such as with the
    ''' title bar, leaves it None.
    ''' </summary>
    Public Overloads ReadOnly Property DialogButtonResult As System.Windows.MessageBoxResult
        Get
            Return _DialogButtonResult
        End Get
    End Property

    Public Sub New(ByVal Art As enmMeldungsdialog, _
                   ByVal Fenstertitel As String, _
                   ByVal Meldung As String, _
                   Optional ByVal Beschreibung As String = Nothing, _
                   Optional ByVal Buttons As System.Windows.MessageBoxButton = MessageBoxButton.OK)

        InitializeComponent()

        ' An Art value outside the four enum members leaves the image style unchanged;
        ' FindResource throws if the named style cannot be found.
        Select Case Art
            Case enmMeldungsdialog.Info
                Me.imgMeldung.Style = FindResource("imgInfo")
            Case enmMeldungsdialog.Frage
                Me.imgMeldung.Style = FindResource("imgFrage")
            Case enmMeldungsdialog.Fehler
                Me.imgMeldung.Style = FindResource("imgFehler")
            Case enmMeldungsdialog.Warnung
                Me.imgMeldung.Style = FindResource("imgWarnung")
        End Select

        ' These values are only stored here and are applied later in Window_Loaded.
        _Fenstertitel = Fenstertitel
        _Meldung = Meldung
        _Beschreibung = Beschreibung
        _Buttons = Buttons
    End Sub

    Private _Meldung As String
    Private _Beschreibung As String
    Private _Fenstertitel As String
    Private _DialogButtonResult As System.Windows.MessageBoxResult = MessageBoxResult.None
    Private _Buttons As System.Windows.MessageBoxButton = MessageBoxButton.OK

    Public Enum enmMeldungsdialog
        Info = 0
        Frage = 1
        Fehler = 2
        Warnung = 3
    End Enum

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        _DialogButtonResult = MessageBoxResult.OK
        ' Setting DialogResult needs a window opened with ShowDialog; OK and Yes map to True,
        ' Cancel and No to False.
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles Button_Cancel.Click
        _DialogButtonResult = MessageBoxResult.Cancel
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub Button_Yes_Click(sender As Object, e As RoutedEventArgs) Handles Button_Yes.Click
        _DialogButtonResult = MessageBoxResult.Yes
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button_No_Click(sender As Object, e As RoutedEventArgs) Handles Button_No.Click
        _DialogButtonResult = MessageBoxResult.No
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MeldungWindow.Loaded
        txtMeldung.Text = _Meldung
        Me.Title = _Fenstertitel

        ' A null or empty description collapses the whole border, so no blank box is shown.
        If _Beschreibung Is Nothing OrElse _Beschreibung.Length = 0 Then
            Me.BeschreibungBorder.Visibility = Windows.Visibility.Collapsed
        Else
            Me.txtBeschreibung.Text = _Beschreibung
        End If
        Me.Button_OK.Content = Anwendung.Translate("Ok")
        Me.Button_Cancel.Content = Anwendung.Translate("Abbrechen")
        Me.Button_Yes.Content = Anwendung.Translate("Ja")
        Me.Button_No.Content = Anwendung.Translate("Nein")

        ' All four buttons start collapsed so that only the set chosen below appears; for example
        ' OKCancel shows OK and Cancel, and a value not listed below leaves no button visible.
        Me.Button_OK.Visibility = Windows.Visibility.Collapsed
        Me.Button_Cancel.Visibility = Windows.Visibility.Collapsed
        Me.Button_Yes.Visibility = Windows.Visibility.Collapsed
        Me.Button_No.Visibility = Windows.Visibility.Collapsed

        Select Case _Buttons
            Case MessageBoxButton.OK
                Me.Button_OK.Visibility = Windows.Visibility.Visible

            Case MessageBoxButton.OKCancel
                Me.Button_OK.Visibility = Windows.Visibility.Visible
                Me.Button_Cancel.Visibility = Windows.Visibility.Visible

            Case MessageBoxButton.YesNo
                Me.Button_Yes.Visibility = Windows.Visibility.Visible
                Me.Button_No.Visibility = Windows.Visibility.Visible

            Case MessageBoxButton.YesNoCancel
                Me.Button_Yes.Visibility = Windows.Visibility.Visible
                Me.Button_No.Visibility = Windows.Visibility.Visible
                Me.Button_Cancel.Visibility = Windows.Visibility.Visible

        End Select

    End Sub
End Class
