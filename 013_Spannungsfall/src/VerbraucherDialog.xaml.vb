Imports System.Windows
Imports System.ComponentModel
Imports InstromKernel


''' <summary>
''' The phase radio buttons set the chosen phase; OK writes it to clsMain.vPhase, Cancel drops it.
''' </summary>
Public Class VerbraucherDialog
    Implements INotifyPropertyChanged

    Private GewaehltePhase As String

    ''' <summary>
    ''' Der bearbeitete Verbraucher
    ''' </summary>
    Private Verbraucher As clsVerbraucherBase

    ''' <summary>
    ''' Abhängigkeitseigenschaft
    ''' </summary>
    Public Shared LeistungProperty As DependencyProperty = _
        DependencyProperty.Register("Leistung", GetType(String), _
        GetType(VerbraucherDialog), New PropertyMetadata(""))

    ''' <summary>
    ''' Das Implements bzgl. der Haupt-Eigenschaften
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Eigenschaft: aufweitende Eigenschaft 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Leistung As String
        Get
            Return CStr(GetValue(LeistungProperty))
        End Get
        Set(ByVal value As String)
            ' Holds the raw text, which the binding updates on every keystroke. It is parsed only
            ' when OK is clicked.
            SetValue(LeistungProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Leistung"))
        End Set
    End Property


    ''' <summary>
    ''' Initialisieerung, mit der der Dialog aufgerufen wird.
    ''' </summary>
    ''' <param name="Resourcen"></param>
    ''' <param name="Verbraucher"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal Resourcen As clsResourcen, ByVal Verbraucher As clsVerbraucherBase)
        Me.Verbraucher = Verbraucher
        InitResourcen(Resourcen)
        Initdata()
    End Sub


    ''' <summary>
    ''' Initialisierung der Resourcen
    ''' </summary>
    ''' <param name="Resourcen"></param>
    ''' <remarks></remarks>
    Private Sub InitResourcen(ByVal Resourcen As clsResourcen)
        'Labels mit Resourcen ausfüllen
        'Buttons
        Me.OkButton.Content = "Ok"
        Me.CancelButton.Content = "Abbrechen"

        Me.Title = "Verbraucher"

        'Werte
        Me.lblLeistung.K1 = "Leistung"

    End Sub

    ''' <summary>
    ''' Initialiseirung der Datenfelder
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initdata()
        With Me.Verbraucher
            Me.Leistung = CStr(.Leistung)
        End With

        ' Any value other than "1-phasig" selects three-phase. Checking a button fires its Checked
        ' handler, which sets GewaehltePhase.
        If clsMain.vPhase = "1-phasig" Then
            cbWechsel.IsChecked = True
            cbDreh.IsChecked = False
        Else
            cbWechsel.IsChecked = False
            cbDreh.IsChecked = True
        End If
    End Sub


    ''' <summary>
    ''' EventHandler: OK-Button in Dialogform angeklick. Identische Rückweisung an Anrufer.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        With Me.Verbraucher
            Dim neueLeistung As Double
            Dim strErr As String = Nothing
            ' Verbraucher.Leistung changes only when the text passes TextPruefen. Otherwise the
            ' message is shown and the dialog stays open.
            If clsEingaben.TextPruefen(Me.Leistung, neueLeistung, strErr, 0R, Double.NaN) Then
                .Leistung = neueLeistung
            Else
                Me.ErrorLabel.Fehler = strErr
                Return
            End If
        End With
        clsMain.vPhase = GewaehltePhase
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' EventHandler. Cancel in Dialogform angeklick. Abweisung an Anrufer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub cbWechsel_Checked(sender As Object, e As RoutedEventArgs) Handles cbWechsel.Checked
        GewaehltePhase = "1-phasig"
    End Sub

    Private Sub cbDreh_Checked(sender As Object, e As RoutedEventArgs) Handles cbDreh.Checked
        GewaehltePhase = "3-phasig"
    End Sub
End Class
