Imports System.Windows
Imports System.ComponentModel
Imports InstromKernel
Imports Schutz

''' <summary>
''' Modal dialog bound to itself as DataContext. Init must run before ShowDialog, because the lists
''' and Schutzorgan are Nothing until then.
''' </summary>
Public Class SicherungDialog
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Die Schutzeinrichtung, die im Dialog geändert wird.
    ''' </summary>
    Private Schutzorgan As clsSicherung

    ''' <summary>
    ''' Gibt an, ob es sich um einen NH oder LS handelt.
    ''' </summary>
    Private SchaltgeraeteID As String

    ''' <summary>
    ''' Liste der Sicherungen für die Combobox
    ''' </summary>
    Private _Sicherungen As List(Of Sicherung)

    ''' <summary>
    ''' Liste der verfügbaren Charakteristiken für das Schutzorgan
    ''' </summary>
    Private _Charakteristiken As List(Of String)

    ''' <summary>
    ''' Die ausgewählte Sicherung, die im CMB selectiert ist
    ''' </summary>
    Private _Sicherung As Sicherung

    ''' <summary>
    ''' Abhängigkeitseigenschaft: Die ausgewählten Charakeristik. 
    ''' </summary>
    Public Shared CharakteristikProperty As DependencyProperty =
        DependencyProperty.Register("Charakteristik", GetType(String), GetType(SicherungDialog),
        New PropertyMetadata(""))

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
    ''' Die Liste der Sicherungen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sicherungen As List(Of Sicherung)
        Get
            Return _Sicherungen
        End Get
        Set(ByVal value As List(Of Sicherung))
            _Sicherungen = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Sicherungen"))
        End Set
    End Property

    ''' <summary>
    ''' Eigenschaft: Die Liste der verfügbaren Charakteristiken
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Charakteristiken As List(Of String)
        Get
            Return _Charakteristiken
        End Get
        Set(ByVal value As List(Of String))
            _Charakteristiken = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Charakteristiken"))
        End Set
    End Property

    ''' <summary>
    ''' Eigenschaften: Die eigentliche Sicherung 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sicherung As Sicherung
        Get
            Return _Sicherung
        End Get
        Set(ByVal value As Sicherung)
            _Sicherung = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Sicherung"))
        End Set
    End Property

    ''' <summary>
    ''' Das char.string unterstützt die o.s. Eigenschaft 'Seletedcharaktristik' (damit in xaml anzusteuern) und wird durch das codebehind seleted.che<>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Charakteristik As String
        Get
            Return CStr(GetValue(CharakteristikProperty))
        End Get
        Set(ByVal value As String)
            SetValue(CharakteristikProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Charakteristik"))
        End Set
    End Property

    ''' <summary>
    ''' Initialisieerung, mit der der Dialog aufgerufen wird.
    ''' </summary>
    ''' <param name="Resourcen"></param>
    ''' <param name="SchaltgeraeteID"></param>
    ''' <param name="Schutzorgan"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal Resourcen As clsResourcen, ByVal SchaltgeraeteID As String, ByVal Schutzorgan As clsSicherung)
        Me.Schutzorgan = Schutzorgan
        Me.SchaltgeraeteID = SchaltgeraeteID

        ' The fields must be set first, because InitResourcen reads SchaltgeraeteID for the title
        ' and Initdata reads Schutzorgan.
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

        ' Any ID other than "LS" gets the NH title.
        If SchaltgeraeteID = "LS" Then
            Me.Title = "Leitungsschutzschalter"
        Else
            Me.Title = "NH-Sicherung"
        End If

        'Werte
        Me.lblCharakteristik.K1 = "Char"
    End Sub


    ''' <summary>
    ''' Initialiseirung der Datenfelder
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initdata()
        Dim Service As clsSchutzService = clsSchutzService.GetInstanz
        Me.Charakteristiken = Service.Charakteristiken_zu_SchaltgeraeteID(SchaltgeraeteID)
        Me.Sicherungen = Service.Sicherungen_zu_SchaltgeraeteID(SchaltgeraeteID, Me.Schutzorgan.Charakteristik)
        ' This must follow the two lists. The binding selects this value in cmbCharakteristik, and
        ' its SelectionChanged handler reloads Sicherungen, clears cmbSicherungen and disables OK.
        Me.Charakteristik = Me.Schutzorgan.Charakteristik
        ' Set last so that the handler fired by the line above cannot clear it. It is only shown
        ' as selected if it matches an entry of Sicherungen, and selecting it enables OK.
        Me.Sicherung = Service.Sicherung(Me.Schutzorgan.SicherungID)
    End Sub

    ''' <summary>
    ''' EventHandler: OK-Button in Dialogform angeklick. Identische Rückweisung an Anrufer.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Only the fuse is written back to Schutzorgan, not the chosen characteristic. Cancel
        ' leaves Schutzorgan untouched.
        Me.Schutzorgan.Sicherung = Me.Sicherung
        ' Setting DialogResult closes a window shown with ShowDialog. On a window not shown
        ' modally it throws InvalidOperationException.
        Me.DialogResult = True
    End Sub


    ''' <summary>
    ''' EventHandler. Cancel in Dialogform angeklick. Abweisung an Anrufer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Eventhandler: Nach Selektion einer neuen Charaktristik muss die ComboSicherung neu gefült werden.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbCharakteristik_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbCharakteristik.SelectionChanged
        Dim Service As clsSchutzService = clsSchutzService.GetInstanz
        ' Requires a selected characteristic: if SelectedItem is Nothing, ToString throws a
        ' NullReferenceException.
        Me.Sicherungen = Service.Sicherungen_zu_SchaltgeraeteID(SchaltgeraeteID, cmbCharakteristik.SelectedItem.ToString)
        Me.cmbSicherungen.SelectedIndex = -1
        ' Must come after the line above. Clearing the index raises cmbSicherungen's
        ' SelectionChanged, which enables OK, so OK stays disabled until the user picks a fuse.
        Me.OkButton.IsEnabled = False
    End Sub

    Private Sub cmbSicherungen_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbSicherungen.SelectionChanged
        Me.OkButton.IsEnabled = True
    End Sub
End Class
