Public Class Element_R_h
    Inherits Schaltelement

    Public Overrides Property StrokeBrush As System.Windows.Media.Brush
        Get
            Return MyBase.StrokeBrush
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            MyBase.StrokeBrush = value

            ' Direct assignment replaces the XAML bindings, so after the first set the colour
            ' comes only from here.
            Rect1.Stroke = value
            Line1.Stroke = value
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

End Class
