' Lets the user pick a fuse for a clsSicherung by first choosing a characteristic. Init stores the
' object and the switching-device ID, and sets the texts; the title depends on whether the ID is
' "LS". Initdata then loads from the clsSchutzService instance the characteristics and fuses for
' that ID and preselects the object's current characteristic and fuse. A new characteristic
' reloads the fuse list, clears the fuse choice and disables OK until a fuse is chosen again. OK
' assigns the chosen Sicherung to the object and closes with True, and Cancel closes with False.
' Each list and selection property raises PropertyChanged when it is set.
Imports System.Windows
Imports InstromKernel
Imports Schutz

''' <summary>
''' Interaktionslogik für SicherungDialog.xaml
''' </summary>
Public Class SicherungDialog
    Inherits Window
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' OK writes the chosen fuse onto this object.
    ''' </summary>
    Private Schutzorgan As clsSicherung
    ''' <summary>
    ''' Filters the characteristics and fuses asked from the service and chooses the window title.
    ''' </summary>
    Private SchaltgeraeteID As String
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    '#################################################################### Intialisierung ##########################################################################
    Sub Init(Resourcen As clsResourcen, _
             SchaltgeraeteID As String, _
             Schutzorgan As clsSicherung)
        Me.Schutzorgan = Schutzorgan
        ' Both fields must be set before InitResourcen and Initdata, which read them.
        Me.SchaltgeraeteID = SchaltgeraeteID
        InitResourcen(Resourcen)
        Initdata()
    End Sub

    Private Sub InitResourcen(Resourcen As clsResourcen) 'Texte in die Oberfläche einträgt
        OkButton.Content = Resourcen.Text("Ok")
        CancelButton.Content = Resourcen.Text("Abbrechen")

        ' Only the exact ID "LS" gets the Leitungsschutzschalter title, and every other ID gets
        ' the NH-Sicherung title.
        If SchaltgeraeteID = "LS" Then
            Me.Title = Resourcen.Text("Leitungsschutzschalter")
        Else
            Me.Title = Resourcen.Text("NH-Sicherung")
        End If

        lblCharakteristik.K1 = Resourcen.Text("Char")
    End Sub

    '#################################################################### Eigenschaften ##########################################################################
    Private _Sicherungen As List(Of Sicherung)
    ''' <summary>
    ''' The fuses for the current characteristic. The whole list is replaced on each reload, and the
    ''' setter announces the change.
    ''' </summary>
    Public Property Sicherungen As List(Of Sicherung)
        Get
            Return _Sicherungen
        End Get
        Set(ByVal value As List(Of Sicherung))
            _Sicherungen = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Sicherungen"))
        End Set
    End Property

    Private _Charakteristiken As List(Of String)
    ''' <summary>
    ''' Loaded once in Initdata for the stored ID and not changed afterwards.
    ''' </summary>
    Public Property Charakteristiken As List(Of String)
        Get
            Return _Charakteristiken
        End Get
        Set(ByVal value As List(Of String))
            _Charakteristiken = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Charakteristiken"))
        End Set
    End Property

    Private _Sicherung As Sicherung
    ''' <summary>
    ''' The fuse that OK hands to Schutzorgan, first looked up from Schutzorgan.SicherungID.
    ''' </summary>
    Public Property Sicherung As Sicherung
        Get
            Return _Sicherung
        End Get
        Set(ByVal value As Sicherung)
            _Sicherung = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Sicherung"))
        End Set
    End Property

    '#################################################################### Initialisierung ##########################################################################
    Private Sub Initdata()
        ' Both lists are filled before Charakteristik and Sicherung are set, so the preselection
        ' refers to entries that are already loaded.
        With clsSchutzService.GetInstanz
            Charakteristiken = .Charakteristiken_zu_SchaltgeraeteID(SchaltgeraeteID)
            Sicherungen = .Sicherungen_zu_SchaltgeraeteID(SchaltgeraeteID, Schutzorgan.Charakteristik)
            Charakteristik = Schutzorgan.Charakteristik
            Sicherung = .Sicherung(Schutzorgan.SicherungID)
        End With
    End Sub


    '#################################################################### Buttons ##########################################################################

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click
        ' Assigns whatever Sicherung holds at this moment.
        Schutzorgan.Sicherung = Sicherung

        ' Läßt den Dialog schliesen und liefert True zurück
        Me.DialogResult = True
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click

        ' Läßt den Dialog schliesen und liefert False zurück
        Me.DialogResult = False
    End Sub

    Private Sub cmbCharakteristik_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbCharakteristik.SelectionChanged
        With clsSchutzService.GetInstanz
            ' Asks the service for the fuses of the newly selected characteristic.
            Sicherungen = .Sicherungen_zu_SchaltgeraeteID(SchaltgeraeteID, cmbCharakteristik.SelectedItem.ToString)
            cmbSicherungen.SelectedIndex = -1
            ' This comes after the selection is cleared. Clearing can raise
            ' cmbSicherungen_SelectionChanged, which enables OK, and this line then leaves OK
            ' disabled.
            OkButton.IsEnabled = False
        End With
    End Sub

    Private Sub cmbSicherungen_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbSicherungen.SelectionChanged
        ' Any change of the fuse selection enables OK again.
        OkButton.IsEnabled = True
    End Sub



    '#################################################################### Abhängigkeitseigenschaften ##########################################################################
    Public Shared CharakteristikProperty As DependencyProperty = DependencyProperty.Register("Charakteristik", GetType(String), GetType(SicherungDialog), New PropertyMetadata(""))

    ''' <summary>
    ''' Kept in a dependency property and also announced through PropertyChanged. Initdata sets it
    ''' from Schutzorgan.Charakteristik.
    ''' </summary>
    Public Property Charakteristik As String
        Get
            Return GetValue(CharakteristikProperty)
        End Get
        Set(ByVal value As String)
            SetValue(CharakteristikProperty, value)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Charakteristik"))
        End Set
    End Property

    '#################################################################### NotifyPropertyChanged ##########################################################################
    ' Deklaration des PropertyChanged-Events
    Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

End Class
