Imports KFI
Imports Schutz
Imports System.Windows
Imports WPFControls
Imports System.Windows.Controls

Partial Public Class ESB_5_IT
    Inherits ESB_Base

    ''' <summary>
    ''' Creates the XAML canvases and BildText fields; skipping it leaves them Nothing.
    ''' </summary>
    Public Sub New()
        ' Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()
    End Sub


End Class
