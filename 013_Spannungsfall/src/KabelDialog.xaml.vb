' Lets the user edit the cable data (length, cross-section, conductor material) of an impedance
' object. Init stores the object, loads its cross-section list, sets the material radio buttons
' and the captions, and then copies the current values into the dialog's dependency properties.
' The OK handler checks the length text, writes length, the selected cross-section and the
' material back to the object, and closes with DialogResult True. Cancel closes without writing
' anything. Init must run before the dialog is shown, because both Initdata and the OK handler use
' the stored object.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class KabelDialog
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Set in Init. Initdata reads its values into the dialog, and only the OK handler writes to
    ''' it.
    ''' </summary>
    Private Impedanz As clsImpedanzBase

#Region "Items"

    Private _Querschnitte As List(Of Querschnitte.clsQuerschnitt)

    ''' <summary>
    ''' The OK handler uses cmbQuerschnitt.SelectedIndex as an index into this list, so the list's
    ''' order must match the combo box items.
    ''' </summary>
    Public Property Querschnitte() As List(Of Querschnitte.clsQuerschnitt)
        Get
            Return _Querschnitte
        End Get
        Set(value As List(Of Querschnitte.clsQuerschnitt))
            _Querschnitte = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Querschnitte"))
        End Set
    End Property

#End Region

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' The length is kept as raw text and is only turned into a number when OK is clicked.
    ''' </summary>
    Public Shared LaengeProperty As DependencyProperty = DependencyProperty.Register("Laenge", GetType(String), GetType(KabelDialog), New PropertyMetadata(""))

    Public Property Laenge As String
        Get
            Return GetValue(LaengeProperty)
        End Get
        Set(value As String)
            SetValue(LaengeProperty, value)
            ' WPF bindings write through SetValue directly, so this event fires only when code
            ' uses the property setter.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Laenge"))
        End Set
    End Property

    Public Shared ReduziertProperty As DependencyProperty = DependencyProperty.Register("Reduziert", GetType(Boolean), GetType(KabelDialog), New PropertyMetadata(False))

    Public Property Reduziert As Boolean
        Get
            Return GetValue(ReduziertProperty)
        End Get
        Set(value As Boolean)
            SetValue(ReduziertProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Reduziert"))
        End Set
    End Property

    Public Shared QuerschnittProperty As DependencyProperty = DependencyProperty.Register("Querschnitt", GetType(Double), GetType(KabelDialog), New PropertyMetadata(0.0))

    Public Property Querschnitt As Double
        Get
            Return GetValue(QuerschnittProperty)
        End Get
        Set(value As Double)
            SetValue(QuerschnittProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Querschnitt"))
        End Set
    End Property

    Public Shared MaterialProperty As DependencyProperty = DependencyProperty.Register("Material", GetType(String), GetType(KabelDialog), New PropertyMetadata(""))

    Public Property Material As String
        Get
            Return GetValue(MaterialProperty)
        End Get
        Set(value As String)
            SetValue(MaterialProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Material"))
        End Set
    End Property

    Public Sub Init(Resourcen As InstromKernel.clsResourcen, Impedanz As clsImpedanzBase)

        Me.Impedanz = Impedanz

        ' The list is raised through the property so that anything bound to Querschnitte gets the
        ' new list.
        Me.Querschnitte = Impedanz.QuerschnitteService.QuerschnitteListe

        ' Any material other than "Kupfer", including an empty value, checks the aluminium button.
        If Impedanz.Material = "Kupfer" Then
            Me.rbKupfer.IsChecked = True
            Me.rbAluminium.IsChecked = False
        Else
            Me.rbKupfer.IsChecked = False
            Me.rbAluminium.IsChecked = True
        End If

        InitResourcen(Resourcen)
        Initdata()

    End Sub

    Private Sub InitResourcen(Resourcen As InstromKernel.clsResourcen)

        Me.OkButton.Content = "Ok"
        Me.CancelButton.Content = "Abbrechen"

        Me.Title = "Kabelauswahl"

        Me.lblLaenge.K1 = "Länge"
        Me.lblQuerschnitt.K1 = "Querschnitt"

    End Sub

    Private Sub Initdata()

        With Me.Impedanz

            Me.Querschnitt = .Querschnitt
            Me.Reduziert = .PE_PEN_Reduziert
            Me.Laenge = .Laenge
            Me.Material = .Material

        End With

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click

        With Me.Impedanz

            'Test der Länge-Zelle
            Dim d As Double
            Dim s As String = Nothing
            ' If the check fails, the message goes to the error label and the method returns
            ' before anything is written, so the impedance stays unchanged and the dialog stays
            ' open.
            If clsEingaben.TextPruefen(Me.Laenge, d, s, 0, Double.NaN) Then
                .Laenge = d
            Else
                ErrorLabel.Fehler = s
                Return
            End If

            Dim i As Integer = Me.cmbQuerschnitt.SelectedIndex

            ' A SelectedIndex of -1 (no selection) keeps the object's existing cross-section.
            If i >= 0 Then
                .Querschnitt = Me.Querschnitte(i).Querschnitt
            End If

            ' IsChecked is a nullable Boolean, so both Nothing and False store "Aluminium".
            If Me.rbKupfer.IsChecked Then
                .Material = "Kupfer"
            Else
                .Material = "Aluminium"
            End If

        End With

        ' True tells the ShowDialog caller that the impedance object was updated.
        Me.DialogResult = True

        Me.Close()

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click

        ' Cancel never touches the impedance object.
        Me.DialogResult = False
        Me.Close()

    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private Sub cmbQuerschnitt_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbQuerschnitt.SelectionChanged
    End Sub

    Private Sub cmbMaterial_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    End Sub
End Class
