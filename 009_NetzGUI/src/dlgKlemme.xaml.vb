' Edits the properties of a terminal object in a dialog: shared controls show and apply its common
' data, and two checkboxes map its conductor separation flags. The object can be assigned before
' or after loading, because Update does nothing until the window is loaded and Loaded calls it
' again. Accepting writes back through the shared controls and the two flags, then removes the
' object's import entries.
Imports Netzeditor
Imports InstromKernel

''' <summary>
''' Interaction logic for dlgKlemme.xaml
''' </summary>
Partial Public Class dlgKlemme
    Inherits System.Windows.Window

    Private _Klemme As Netzeditor.clsKlemme

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
    Public Property Klemme() As Netzeditor.clsKlemme
        Get
            Return (_Klemme)
        End Get
        Set(ByVal Value As Netzeditor.clsKlemme)
            _Klemme = Value
            Update()
        End Set
    End Property

    ''' <summary>
    ''' Wraps the checkbox state so Update and ButtonAccept_Click can treat it as a plain flag.
    ''' </summary>
    Private Property Neutralleitertrennung As Boolean
        Get
            Return (Me.CheckBoxNeutralleitertrennung.IsChecked)
        End Get
        Set(ByVal value As Boolean)
            Me.CheckBoxNeutralleitertrennung.IsChecked = value
        End Set
    End Property

    Private Property Aussenleitertrennung As Boolean
        Get
            Return (Me.CheckBoxAussenleitertrennung.IsChecked)
        End Get
        Set(ByVal value As Boolean)
            Me.CheckBoxAussenleitertrennung.IsChecked = value
        End Set
    End Property

    Private Sub Update()
        If Not _Klemme Is Nothing And Me.IsLoaded Then
            Me.bbc.Objekt = _Klemme
            Me.vcc.VerteilerObjekt = _Klemme
            Neutralleitertrennung = _Klemme.Param_Neutralleitertrennung
            Aussenleitertrennung = _Klemme.Param_Aussenleitertrennung
        End If
    End Sub

    Private Sub dlgKlemme_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Me.Title = Netzeditor.clsETNetz.ClassIDName(Netzeditor.clsDef.enmClassID.Klemme)
        Me.GroupBoxEigenschaften.Header = Anwendung.Translate("Eigenschaften")
        Me.ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        Me.ButtonCancel.Content = Anwendung.Translate("Abbrechen")
        Me.CheckBoxNeutralleitertrennung.Content = Anwendung.Translate("Neutralleitertrennung")
        Me.CheckBoxAussenleitertrennung.Content = Anwendung.Translate("Aussenleitertrennung")

        Update()

        ' Neutral separation can only be edited when the branch's wiring has an ungeerdet PEN
        ' setting; otherwise, including with no object, the box is locked.
        If Not _Klemme Is Nothing AndAlso _Klemme.Zweig.Verschaltung.Param_PEN = Netzeditor.clsVerschaltung.enmPEN.ungeerdet Then
            CheckBoxNeutralleitertrennung.IsEnabled = True
        Else
            CheckBoxNeutralleitertrennung.IsEnabled = False
        End If

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        ' With no object, the dialog still reports True but writes nothing.
        If Not _Klemme Is Nothing And Me.IsLoaded Then
            bbc.AcceptChanges()
            _Klemme.Param_Neutralleitertrennung = Neutralleitertrennung
            _Klemme.Param_Aussenleitertrennung = Aussenleitertrennung
            vcc.AcceptChanges()
            ' Runs only after all edited values have been written back to the object.
            Me.Klemme.Netz.Anlage.DeleteImportEintraege(Me.Klemme)
        End If
        Me.DialogResult = True
        Me.Close()
    End Sub
End Class
