' Canvas that hosts raw Visual objects: AddVisual and Clear edit a private VisualCollection, which
' the two overrides report to WPF for rendering.
Imports System.Windows
Imports System.Windows.Media

Public Class VisualCanvas
    Inherits System.Windows.Controls.Canvas

    Private _visuals As New VisualCollection(Me)
    ''' <summary>
    ''' Count and lookup both read _visuals, so Children elements are not reported.
    ''' </summary>
    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return _visuals.Count
        End Get
    End Property

    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return _visuals(index)
    End Function

    Public Sub AddVisual(ByVal v As Visual)
        _visuals.Add(v)
    End Sub

    Public Sub Clear()
        _visuals.Clear()
    End Sub
End Class
