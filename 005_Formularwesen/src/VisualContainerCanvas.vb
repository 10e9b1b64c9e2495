' Canvas that shows DrawingVisuals from an observable collection as its visual and logical
' children. Callers add or remove visuals in DrawingVisuals, and the CollectionChanged handler
' attaches or detaches them. VisualChildrenCount and GetVisualChild report that collection instead
' of the base panel's children. _angehaengteVisuals records what is attached, so a Reset, which
' carries no old items, can still detach everything.
Option Strict Off
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel


Public Class VisualContainerCanvas : Inherits Canvas

    Private _drawingVisuals As ObservableCollection(Of DrawingVisual)
    Private _angehaengteVisuals As New List(Of Visual) ' die als Kinder angehängten Visuals (für Reset)
    Public ReadOnly Property DrawingVisuals As ObservableCollection(Of DrawingVisual)
        Get
            Return _drawingVisuals
        End Get
    End Property

    ''' <summary>
    ''' Only the DrawingVisuals are reported, so elements in the base Panel's Children are not
    ''' enumerated as visual children.
    ''' </summary>
    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return _drawingVisuals.Count
        End Get
    End Property

    ''' <summary>
    ''' Index order follows DrawingVisuals, so a Move, which the handler ignores, still changes the
    ''' drawing order.
    ''' </summary>
    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return _drawingVisuals.Item(index)
    End Function

    Public Sub New()
        _drawingVisuals = New ObservableCollection(Of DrawingVisual)
        AddHandler _drawingVisuals.CollectionChanged, AddressOf OnDrawingVisuals_CollectionChanged
    End Sub


    Private Sub OnDrawingVisuals_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                ' A new item was added to the collection, so we must add 
                ' a matching visual to our VisualCollection.
                For Each drawingVisual As DrawingVisual In e.NewItems
                    AddVisual(drawingVisual)
                Next drawingVisual
            Case Specialized.NotifyCollectionChangedAction.Remove
                ' A DrawingVisual was removed from the collection, so 
                ' find remove it from our VisualCollection.
                For Each drawingVisual As DrawingVisual In e.OldItems
                    RemoveVisual(drawingVisual)
                Next drawingVisual
            Case Specialized.NotifyCollectionChangedAction.Reset
                ' Reset (Clear) brings no OldItems, so every visual still attached is removed.
                For Each visual As Visual In _angehaengteVisuals.ToArray()
                    RemoveVisual(visual)
                Next visual
            Case Specialized.NotifyCollectionChangedAction.Replace
                ' Replace the visuals in our VisualCollection.
                For Each drawingVisual As DrawingVisual In e.OldItems
                    RemoveVisual(drawingVisual)
                Next drawingVisual
                For Each drawingVisual As DrawingVisual In e.NewItems
                    AddVisual(drawingVisual)
                Next drawingVisual
            ' Move needs no attach or detach, since the same visuals stay in the collection.
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Divides by Zoom so that a later scale by the same factor restores S; a width of 800 at Zoom
    ''' 0.5 gives 1600.
    ''' </summary>
    Public Sub SetSize(ByVal S As Size, ByVal Zoom As Double)
        Width = S.Width / Zoom
        Height = S.Height / Zoom
    End Sub

    ''' <summary>
    ''' Links the visual into both the logical and the visual tree, and records it so Reset can find
    ''' it again.
    ''' </summary>
    Private Sub AddVisual(ByRef visual As Visual)
        AddLogicalChild(visual)
        AddVisualChild(visual)
        _angehaengteVisuals.Add(visual)

    End Sub

    ''' <summary>
    ''' Undoes both links and drops the record, keeping _angehaengteVisuals equal to what is
    ''' attached.
    ''' </summary>
    Private Sub RemoveVisual(ByRef visual As Visual)
        RemoveLogicalChild(visual)
        RemoveVisualChild(visual)
        _angehaengteVisuals.Remove(visual)
    End Sub
End Class
