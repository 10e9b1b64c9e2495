Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives


Partial Public Class dlgMotorschutzAuswahl

End Class
