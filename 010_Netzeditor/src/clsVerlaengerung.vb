' Draws the extension's single-line symbol as one vertical line, 100 units tall, for each
' conductor of the branch's wiring, leaving out the protective conductor.
Imports WPFControls

Partial Public Class clsVerlaengerung
  Inherits clsObjekt

  Public Sub New(ByVal Netz As Netzeditor.clsNetz)
    MyBase.New(Netz, clsDef.enmClassID.Verlaengerung)
  End Sub

  Public Overrides ReadOnly Property SLPHasVisual As Boolean
      Get
          Return True
      End Get
  End Property

  Protected Overrides Sub UpdateVisualSLP(dc As System.Windows.Media.DrawingContext, info As SLPUpdateInfo)
      ' Leiter
      For Each leiterInfo As clsVerschaltung.LeiterInfo In Zweig.Verschaltung.GetLeiterInfo()
          If (Not leiterInfo.IsPE) Then
              ' Lines are spaced 20 units apart by conductor index, so L1..L3 land at 20, 40 and
              ' 60, and N or PEN at 80.
              Dim X As Double = leiterInfo.Index * 20
              dc.DrawLine(X, 0, X, 100, clsDef.SLPTheme.Pen)
          End If
      Next
  End Sub

End Class
