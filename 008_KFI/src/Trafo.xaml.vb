Partial Public Class Trafo

    ''' <summary>
    ''' Builds the drawing from Trafo.xaml. The class carries no other logic.
    ''' </summary>
    Public Sub New()
        ' Required to initialize variables
        InitializeComponent()

    End Sub

End Class
