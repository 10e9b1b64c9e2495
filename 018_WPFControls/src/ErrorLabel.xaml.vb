' Shows an error text in lblError: setting Fehler to Nothing collapses the label, and any other
' string makes it visible with that text.
Partial Public Class ErrorLabel
  Public WriteOnly Property Fehler() As String
    Set(ByVal value As String)
      If value Is Nothing Then
        Visibility = Windows.Visibility.Collapsed
        Exit Property
      End If
      Visibility = Windows.Visibility.Visible
      lblError.Text = value
    End Set
  End Property
  Public Sub New()
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()
  End Sub
  Public Sub New(ByVal err As String)
    InitializeComponent()
    lblError.Text = err
  End Sub
End Class
