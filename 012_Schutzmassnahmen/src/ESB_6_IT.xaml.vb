' Only loads its XAML layout and adds nothing to the inherited ESB_Base behaviour.
Imports KFI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class ESB_6_IT
  Inherits ESB_Base

  Public Sub New()
    Me.InitializeComponent()
  End Sub
End Class
