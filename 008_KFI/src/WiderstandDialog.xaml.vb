' Modal dialog for editing one resistance value. Init keeps the resistance object, fills the texts
' and shows Widerstand divided by Faktor, with the object's unit prefix in front of the label's
' unit. OK checks the text, scales it back by Faktor, stores it and closes with DialogResult True;
' bad input shows the error text and keeps the dialog open.
Imports System.Windows
Imports System.Windows.Controls

Public Class WiderstandDialog
    Implements System.ComponentModel.INotifyPropertyChanged

    Private WiderstandBase As clsWiderstandBase

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#Region "Widerstandswert"

    ''' <summary>
    ''' String dependency property holding the edited text, empty by default.
    ''' </summary>
    Public Shared WiderstandswertProperty As DependencyProperty = _
       DependencyProperty.Register( _
         "Widerstandswert", _
         GetType(String), _
         GetType(WiderstandDialog), _
         New PropertyMetadata("") _
   )

    Public Property Widerstandswert() As String
        Get
            Return GetValue(WiderstandswertProperty)
        End Get
        Set(ByVal value As String)
            SetValue(WiderstandswertProperty, value)
            ' PropertyChanged is raised only through this setter, not when the dependency property
            ' is set directly.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Widerstandswert"))
        End Set
    End Property

#End Region

#Region "Initialisierung"

    Public Sub Init(ByVal Resourcen As InstromKernel.clsResourcen, ByVal Widerstand As clsWiderstandBase)
        WiderstandBase = Widerstand
        InitResourcen(Resourcen)
        Initdata()
    End Sub

    Private Sub InitResourcen(ByVal Resourcen As InstromKernel.clsResourcen)
        Me.OkButton.Content = Resourcen.Text("Ok")
        Me.CancelButton.Content = Resourcen.Text("Abbrechen")
        Me.Title = Resourcen.Text("Einstellen des Widerstandes")

        tbHeader.Text = WiderstandBase.Titel1
        lblR_EI.K2 = WiderstandBase.Titel2

    End Sub

    Private Sub Initdata()
        ' Shown in prefixed units, e.g. Widerstand 2000 with Faktor 1000 shows 2.
        Widerstandswert = (WiderstandBase.Widerstand / WiderstandBase.Faktor)
        lblR_EI.MasterUnit = WiderstandBase.EinheitPraefix & lblR_EI.MasterUnit
    End Sub

#End Region

#Region "Buttons"

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click

        Dim Wert As Double
        Dim error_Text As String = Nothing


        ' TextPruefen checks the text against the limits 0 and Double.NaN, returning the number in
        ' Wert or a message in error_Text; input 2 with Faktor 1000 stores 2000.
        If clsEingaben.TextPruefen(Widerstandswert, Wert, error_Text, 0, Double.NaN) Then
            WiderstandBase.Widerstand = Wert * WiderstandBase.Faktor
        Else
            'ErrorLibel einblenden - Dialog nicht schließen
            ErrorLabel.Fehler = error_Text
            Exit Sub
        End If

        ' Setting DialogResult closes the dialog and hands True back to ShowDialog.
        Me.DialogResult = True
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
    End Sub

#End Region


End Class
