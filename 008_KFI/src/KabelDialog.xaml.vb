' Lets the user edit the length, cross-section and reduced PE/PEN flag of an impedance object in a
' modal dialog. Init must run first: it stores the impedance, takes the cross-section list from
' its service, fills in the localized captions and copies the current values into the bound
' dependency properties. OK validates the length text and writes it back, then writes the selected
' cross-section and, if the checkbox is visible, the reduced flag. Cancel leaves the object
' untouched. Picking a cross-section enables or disables and clears the checkbox.
Imports InstromKernel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Querschnitte

Public Class KabelDialog
    Implements INotifyPropertyChanged

#Region "Felder"

    ''' <summary>
    ''' Object being edited, set by Init and changed only in OKButton_Click; every handler reads it,
    ''' so Init must be called before the dialog is shown.
    ''' </summary>
    Private Impedanz As clsImpedanzBase

    ''' <summary>
    ''' Cross-section entries from the impedance's service; OK takes the entry at the combo's
    ''' SelectedIndex, so the combo must list them in this order.
    ''' </summary>
    Private _Querschnitte As List(Of clsQuerschnitt)
    Property Querschnitte As List(Of clsQuerschnitt)
        Get
            Return _Querschnitte
        End Get
        Set(value As List(Of clsQuerschnitt))
            _Querschnitte = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Querschnitte"))
        End Set
    End Property

#End Region

#Region "Dependency Properties"
    ''' <summary>
    ''' Length is kept as text so the raw input can be checked by clsEingaben.TextPruefen before it
    ''' becomes a Double.
    ''' </summary>
    Public Shared LaengeProperty As DependencyProperty = _
        DependencyProperty.Register("Laenge", GetType(String), GetType(KabelDialog), New PropertyMetadata(""))

    Public Shared ReduziertProperty As DependencyProperty = _
        DependencyProperty.Register("Reduziert", GetType(Boolean), GetType(KabelDialog), New PropertyMetadata(False))

    Public Shared QuerschnittProperty As DependencyProperty = _
        DependencyProperty.Register("Querschnitt", GetType(Double), GetType(KabelDialog), New PropertyMetadata(0.0))
#End Region

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#Region "Binding"
    ''' <summary>
    ''' Each wrapper sets the dependency property and also raises PropertyChanged; a direct SetValue
    ''' elsewhere would skip the PropertyChanged event.
    ''' </summary>
    Public Property Laenge As String
        Get
            Return GetValue(LaengeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(LaengeProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Laenge"))
        End Set
    End Property

    Public Property Reduziert As Boolean
        Get
            Return GetValue(ReduziertProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ReduziertProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Reduziert"))
        End Set
    End Property

    Public Property Querschnitt As Double
        Get
            Return GetValue(QuerschnittProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(QuerschnittProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Querschnitt"))
        End Set
    End Property

#End Region

#Region "Init"

    Public Sub Init(ByVal Resourcen As clsResourcen, ByVal Impedanz As clsImpedanzBase)
        ' Must be stored first, because the next three steps all read from it.
        Me.Impedanz = Impedanz
        Querschnitte = Impedanz.QuerschnitteService.QuerschnitteListe
        InitResourcen(Resourcen)
        Initdata()
    End Sub

    Private Sub InitResourcen(ByVal Resourcen As clsResourcen)
        OkButton.Content = Resourcen.Text("Ok")
        CancelButton.Content = Resourcen.Text("Abbrechen")
        Title = Resourcen.Text("Kabelauswahl")
        lblLaenge.K1 = Resourcen.Text("Länge")
        lblQuerschnitt.K1 = Resourcen.Text("Querschnitt")
        chkReduziert.Content = Resourcen.Text("Reduziert PE / PEN-Querschnitt")
    End Sub

    Private Sub Initdata()
        With Impedanz
            Querschnitt = .Querschnitt
            Reduziert = .PE_PEN_Reduziert
            Laenge = .Laenge
            ' Visibility here also decides later whether OK writes the reduced flag back.
            If .PE_PEN_Reduziert_Visible Then
                chkReduziert.Visibility = Windows.Visibility.Visible
            Else
                chkReduziert.Visibility = Windows.Visibility.Collapsed
            End If

        End With
    End Sub

#End Region

#Region "Click"

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click
        With Impedanz
            Dim Result As Double
            Dim [Error] As String = Nothing
            ' On failure the message goes to ErrorLabel and the method returns before anything is
            ' written, so the dialog stays open and the object is unchanged.
            If clsEingaben.TextPruefen(Laenge, Result, [Error], 0, Double.NaN) Then
                .Laenge = Result
            Else
                ErrorLabel.Fehler = [Error]
                Exit Sub
            End If
            ' SelectedIndex is -1 when nothing is selected; then only the length is saved and
            ' cross-section and flag keep their old values.
            Dim Index As Integer = cmbQuerschnitt.SelectedIndex
            If Index >= 0 Then
                .Querschnitt = Querschnitte(Index).Querschnitt
                ' A collapsed checkbox leaves the stored PE_PEN_Reduziert value as it was.
                If chkReduziert.Visibility = Windows.Visibility.Visible Then
                    .PE_PEN_Reduziert = Reduziert
                End If
            End If
        End With
        ' Setting DialogResult on a window opened with ShowDialog makes ShowDialog return True.
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

#End Region

#Region "PropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub cmbQuerschnitt_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cmbQuerschnitt.SelectionChanged
        ' Example: Querschnitt 25 gives an unchecked, disabled box; 35 or 50 enables it and keeps
        ' whatever check state it has.
        If Querschnitt < 35 Then
            chkReduziert.IsChecked = False
            chkReduziert.IsEnabled = False
        Else
            chkReduziert.IsEnabled = True
        End If

    End Sub

#End Region

End Class
