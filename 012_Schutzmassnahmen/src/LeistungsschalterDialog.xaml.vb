' Lets the user edit a clsLeistungsschalter. Init stores the object, takes the button and title
' texts from clsResourcen, and then loads I1 as text and the current t1 and I3k into two combo
' boxes with fixed choices. OK checks the I1 text with KFI.clsEingaben.TextPruefen. It writes I1,
' t1 and I3k back to the same object and closes with DialogResult True. A failed check shows the
' error and leaves the dialog open. Cancel closes with False and changes nothing. Init must run
' before the dialog is used, because Initdata reads the stored object.
Imports System.Windows
Imports InstromKernel
Imports WPFControls

Public Class LeistungsschalterDialog
    Inherits Window
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Set by Init and read again by OK, which writes the edited values onto it.
    ''' </summary>
    Private Leistungsschalter As clsLeistungsschalter

    '#################################################################### Intialisierung ##########################################################################
    Sub Init(Resourcen As clsResourcen, _
             Leistungsschalter As clsLeistungsschalter)

        ' This must be stored before Initdata, which reads all start values from it.
        Me.Leistungsschalter = Leistungsschalter

        InitResourcen(Resourcen)
        Initdata()

    End Sub

    Private Sub InitResourcen(Resourcen As clsResourcen) 'Texte in die Oberfläche einträgt
        OkButton.Content = Resourcen.Text("Ok")
        CancelButton.Content = Resourcen.Text("Abbrechen")
        Me.Title = Resourcen.Text("Leistungsschalter")

    End Sub

    ''' <summary>
    ''' Initdata selects the entry equal to CStr(.t1), so a t1 that is not in this list, such as 5,
    ''' leaves no entry selected.
    ''' </summary>
    Public t1_Liste As New Collections.ObjectModel.ReadOnlyCollection(Of String)(New List(Of String)({"3", "6", "12", "18"}))
    ''' <summary>
    ''' "OFF" stands for I3k = 0, and the 1.5 entry is converted from Double to String when the list
    ''' is built.
    ''' </summary>
    Public I3_Liste As New Collections.ObjectModel.ReadOnlyCollection(Of String)(New List(Of String)({"OFF", 1.5, "2", "4", "6", "8", "10", "12"}))

    ''' <summary>
    ''' Turns a stored I3k into list text: 0 becomes "OFF" and 4 becomes "4" by implicit conversion.
    ''' </summary>
    Private Function I3_Text(I3k As Double) As String
        If I3k = 0 Then
            Return "OFF"
        Else
            Return I3k
        End If
    End Function

    ''' <summary>
    ''' ItemsSource is set before SelectedItem so that the selection can be matched against the
    ''' loaded entries.
    ''' </summary>
    Private Sub Initdata()
        cmbt1.ItemsSource = t1_Liste
        cmbI3.ItemsSource = I3_Liste

        With Leistungsschalter
            ' I1 stays text while it is edited and is parsed only when OK is clicked.
            Me.I1 = .I1
            cmbt1.SelectedItem = CStr(.t1)
            cmbI3.SelectedItem = I3_Text(.I3k)
        End With
    End Sub

    '#################################################################### Buttons ##########################################################################
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click
        Dim Wert As Double
        Dim Fehler As String = Nothing

        With Leistungsschalter
            ' On success Wert holds the parsed number. On failure Fehler carries the message and
            ' the sub exits before t1 or I3k are written.
            If KFI.clsEingaben.TextPruefen(I1, Wert, Fehler, 10) Then
                .I1 = Wert
            Else
                ErrorLabel.Fehler = Fehler
                Exit Sub
            End If

            ' The selected string is converted implicitly to the type of t1.
            .t1 = cmbt1.SelectedItem

            ' Reverses I3_Text: "OFF" is stored as 0, and any other entry is converted from its
            ' text.
            If cmbI3.SelectedItem = "OFF" Then
                .I3k = 0
            Else
                .I3k = cmbI3.SelectedItem
            End If

        End With

        ' Läßt den Dialog schliesen und liefert True zurück
        Me.DialogResult = True

    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click

        ' Läßt den Dialog schliesen und liefert False zurück
        Me.DialogResult = False
    End Sub

    '#################################################################### Abhängigkeitseigenschaften ##########################################################################
    Public Shared I1Property As DependencyProperty = DependencyProperty.Register("I1", GetType(String), GetType(LeistungsschalterDialog), New PropertyMetadata(""))

    ''' <summary>
    ''' Stored in the dependency property and also announced through PropertyChanged.
    ''' </summary>
    Public Property I1 As String
        Get
            Return GetValue(I1Property)
        End Get
        Set(ByVal value As String)
            SetValue(I1Property, value)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("I1"))
        End Set
    End Property

    '#################################################################### NotifyPropertyChanged ##########################################################################
    ' Deklaration des PropertyChanged-Events
    Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

End Class
