' Edits the body resistance of a body-contact object and keeps the entered value in the chosen
' item of a list of body-contact items. Init stores the object and the list, fills in localized
' captions and the unit label, and loads the current resistance text and the index ID. Changing
' the combo selection reloads the text from the DefaultValue of the item at ID. OK validates the
' text, writes the value to both that item and the object, and stores ID as the object's
' SelectedIndex. Cancel only sets DialogResult to False.
Imports InstromKernel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class KoerperkontaktDialog
    Implements INotifyPropertyChanged
#Region "Felder"

    ''' <summary>
    ''' Object being edited; set by Init, which must run before any handler.
    ''' </summary>
    Private Koerperkontakt As clsKoerperkontaktBase

    ''' <summary>
    ''' Items indexed by ID; OK stores the edited value in the item at ID, so each item keeps its
    ''' own last value.
    ''' </summary>
    Private _Koerperkontakte As List(Of clsKoerperkontaktItem)
    Property Koerperkontakte As List(Of clsKoerperkontaktItem)
        Get
            Return _Koerperkontakte
        End Get
        Set(value As List(Of clsKoerperkontaktItem))
            _Koerperkontakte = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Koerperkontakte"))
        End Set
    End Property
#End Region

#Region "Dependency Properties"
    ''' <summary>
    ''' Held as text so it can be validated before conversion.
    ''' </summary>
    Public Shared WiderstandswertProperty As DependencyProperty = _
       DependencyProperty.Register("Widerstandswert", GetType(String), GetType(KoerperkontaktDialog), New PropertyMetadata(""))

    ''' <summary>
    ''' Position in Koerperkontakte, read by the selection handler and by OK, so it must be a valid
    ''' index into that list.
    ''' </summary>
    Public Shared IDProperty As DependencyProperty = _
       DependencyProperty.Register("ID", GetType(Integer), GetType(KoerperkontaktDialog), New PropertyMetadata(0))

#End Region

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#Region "Binding"
    Public Property Widerstandswert As String
        Get
            Return GetValue(WiderstandswertProperty)
        End Get
        Set(ByVal value As String)
            SetValue(WiderstandswertProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Widerstandswert"))
        End Set
    End Property

    Public Property ID As Integer
        Get
            Return GetValue(IDProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(IDProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ID"))
        End Set
    End Property

#End Region

#Region "Init"

    Public Sub Init(ByVal Resourcen As clsResourcen, Koerperkontakt As clsKoerperkontaktBase, Koerperkontakte As List(Of clsKoerperkontaktItem))
        ' Koerperkontakt is stored before InitResourcen, which reads its WiderstandBase.Titel2.
        Me.Koerperkontakt = Koerperkontakt
        Me.Koerperkontakte = Koerperkontakte
        InitResourcen(Resourcen)
        Initdata()
    End Sub

    Private Sub InitResourcen(ByVal Resourcen As clsResourcen)
        OkButton.Content = Resourcen.Text("Ok")
        CancelButton.Content = Resourcen.Text("Abbrechen")
        Title = Resourcen.Text("Einstellen des Widerstandes")
        tbHeader1.Text = Resourcen.Text("Körperkontakt")
        tbHeader2.Text = Resourcen.Text("Körperwiderstand")
        lblR_K.K2 = Koerperkontakt.WiderstandBase.Titel2
    End Sub

    Private Sub Initdata()
        With Koerperkontakt
            Widerstandswert = .Koerperwiderstand
            ' The prefix is placed in front of the unit the label already has, so the label shows
            ' the prefixed unit.
            lblR_K.MasterUnit = .WiderstandBase.EinheitPraefix + lblR_K.MasterUnit
        End With
        ID = Koerperkontakt.SelectedIndex
    End Sub

#End Region

#Region "Click"

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click
        Dim Result As Double
        Dim [Error] As String = Nothing
        ' All three writes happen only when validation succeeds; otherwise the error is shown and
        ' nothing changes.
        If clsEingaben.TextPruefen(Widerstandswert, Result, [Error], 0, Double.NaN) Then
            ' Updating DefaultValue means choosing this entry again later shows the newly entered
            ' value.
            Koerperkontakte(ID).DefaultValue = Result
            Koerperkontakt.Koerperwiderstand = Result
            Koerperkontakt.SelectedIndex = ID
        Else
            ErrorLabel.Fehler = [Error]
            Exit Sub
        End If
        ' Setting DialogResult closes a window shown with ShowDialog, so no Close call is needed.
        Me.DialogResult = True
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
    End Sub

#End Region

#Region "PropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub cmbKoerperkontakt_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cmbKoerperkontakt.SelectionChanged
        ' Replaces the text with the item's stored value, discarding anything typed but not
        ' confirmed.
        Widerstandswert = Koerperkontakte(ID).DefaultValue
    End Sub

#End Region

End Class
