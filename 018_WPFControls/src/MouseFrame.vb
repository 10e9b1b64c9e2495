' A content control that highlights itself on mouse hover by recoloring a border from its
' template, and can pull up to three linked frames into the same highlight. OnApplyTemplate looks
' up the MouseOverGrid and MouseOverBorder parts, paints the unselected state, and hooks the
' grid's enter and leave events to Mark and Unmark. Until a template is applied, Border is
' Nothing, so Mark, Unmark and BorderThickness do nothing. Setting IsActive or an unselected color
' repaints at once through Unmark, while the selected colors only show on the next Mark.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class MouseFrame
Inherits ContentControl
  ''' <summary>
  ''' Defaults to True; a value set through bindings or styles goes straight to SetValue and skips
  ''' the wrapper below, so hit testing and repainting do not follow it.
  ''' </summary>
  Public Shared IsActiveProperty As DependencyProperty = DependencyProperty.Register("IsActive", GetType(Boolean), GetType(MouseFrame), _
      New PropertyMetadata(True))

  Public Property IsActive() As Boolean
    Get
      Return GetValue(IsActiveProperty)
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsActiveProperty, value)
      ' An inactive frame gets no mouse input, so its own hover handlers stop firing; Unmark then
      ' paints it transparent.
      If value Then
        IsHitTestVisible = True
      Else
        IsHitTestVisible = False
      End If
      Unmark()
    End Set
  End Property

  ''' <summary>
  ''' Linked frames are marked and unmarked right after this one; the link is one-way, so a linked
  ''' frame only marks this one back if it links here too.
  ''' </summary>
  Private _LinkedMouseFrame As MouseFrame
  ''' <summary>
  ''' Dieser Mouseover wird immer zusammen mit dem verknüpften markiert und demarkiert.
  ''' </summary>
  Public Property LinkedMouseFrame() As MouseFrame
    Get
      Return _LinkedMouseFrame
    End Get
    Set(ByVal value As MouseFrame)
      _LinkedMouseFrame = value
    End Set
  End Property

  Private _LinkedMouseFrame2 As MouseFrame
  ''' <summary>
  ''' Dieser Mouseover wird immer zusammen mit dem verknüpften markiert und demarkiert.
  ''' </summary>
  Public Property LinkedMouseFrame2() As MouseFrame
    Get
      Return _LinkedMouseFrame2
    End Get
    Set(ByVal value As MouseFrame)
      _LinkedMouseFrame2 = value
    End Set
  End Property

  Private _LinkedMouseFrame3 As MouseFrame
  ''' <summary>
  ''' Dieser Mouseover wird immer zusammen mit dem verknüpften markiert und demarkiert.
  ''' </summary>
  Public Property LinkedMouseFrame3() As MouseFrame
    Get
      Return _LinkedMouseFrame3
    End Get
    Set(ByVal value As MouseFrame)
      _LinkedMouseFrame3 = value
    End Set
  End Property

  Public Sub New()
    ' Makes WPF look up the theme style keyed by the runtime type, which must supply the template
    ' with the two named parts; subclasses get their own key too.
    DefaultStyleKey = Me.GetType()
  End Sub

  Private Grid As Grid
  Private Border As Border

  ''' <summary>
  ''' Hides the inherited BorderThickness and forwards to the template border; before the template
  ''' is applied a read gives a zero thickness, a write is dropped, and the value is not kept for
  ''' later.
  ''' </summary>
  Public Shadows Property BorderThickness() As Thickness
    Get
      If Border Is Nothing Then Return New Thickness()
      Return Border.BorderThickness
    End Get
    Set(ByVal value As Thickness)
      If Border IsNot Nothing Then Border.BorderThickness = value
    End Set
  End Property

  Public Shared UnselectedBackgroundProperty As DependencyProperty = DependencyProperty.Register("UnselectedBackground", GetType(Color), GetType(MouseFrame), _
      New PropertyMetadata(System.Windows.Media.Colors.Transparent))

  Public Property UnselectedBackground() As Color
    Get
      Dim _Dummy = GetValue(UnselectedBackgroundProperty)
      If _Dummy Is Nothing Then Return Nothing Else Return CType(_Dummy, Color)
    End Get
    Set(ByVal value As Color)
      SetValue(UnselectedBackgroundProperty, value)
      ' Repaints at once, so while the pointer is over the frame the unselected colors replace the
      ' highlight until the next mouse enter.
      Unmark()
    End Set
  End Property

  Public Shared UnselectedBorderColorProperty As DependencyProperty = DependencyProperty.Register("UnselectedBorderColor", GetType(Color), GetType(MouseFrame), _
      New PropertyMetadata(System.Windows.Media.Colors.Transparent))

  Public Property UnselectedBorderColor() As Color
    Get
      Dim _Dummy = GetValue(UnselectedBorderColorProperty)
      If _Dummy Is Nothing Then Return Nothing Else Return CType(_Dummy, Color)
    End Get
    Set(ByVal value As Color)
      SetValue(UnselectedBorderColorProperty, value)
      Unmark()
    End Set
  End Property

  Public Shared SelectedBackgroundProperty As DependencyProperty = DependencyProperty.Register("SelectedBackground", GetType(Color), GetType(MouseFrame), _
      New PropertyMetadata(System.Windows.Media.Color.FromArgb(255, 180, 220, 255)))

  Public Property SelectedBackground() As Color
    Get
      Dim _Dummy = GetValue(SelectedBackgroundProperty)
      If _Dummy Is Nothing Then Return Nothing Else Return CType(_Dummy, Color)
    End Get
    Set(ByVal value As Color)
      SetValue(SelectedBackgroundProperty, value)
    End Set
  End Property

  Public Shared SelectedBorderColorProperty As DependencyProperty = DependencyProperty.Register("SelectedBorderColor", GetType(Color), GetType(MouseFrame), _
      New PropertyMetadata(System.Windows.Media.Colors.Transparent))

  Public Property SelectedBorderColor() As Color
    Get
      Dim _Dummy = GetValue(SelectedBorderColorProperty)
      If _Dummy Is Nothing Then Return Nothing Else Return CType(_Dummy, Color)
    End Get
    Set(ByVal value As Color)
      SetValue(SelectedBorderColorProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Does not check IsActive, so a linked frame can paint an inactive frame in its selected colors;
  ''' new brushes are made on each call.
  ''' </summary>
  Public Overridable Sub Mark()
    If Border IsNot Nothing Then
      Border.BorderBrush = New SolidColorBrush(SelectedBorderColor)
      Border.Background = New SolidColorBrush(SelectedBackground)
    End If
  End Sub

  Public Overridable Sub Unmark()
    If Border IsNot Nothing Then
      ' An inactive frame shows neither border nor background, whatever unselected colors are set.
      If IsActive Then
        Border.BorderBrush = New SolidColorBrush(UnselectedBorderColor)
        Border.Background = New SolidColorBrush(UnselectedBackground)
      Else
        Border.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
        Border.Background = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
      End If
    End If
  End Sub

  Public Overrides Sub OnApplyTemplate()
    MyBase.OnApplyTemplate()
    ' Parts are found by name and converted implicitly to Grid and Border, so a part of another
    ' type fails here.
    Grid = GetTemplateChild("MouseOverGrid")
    Border = GetTemplateChild("MouseOverBorder")
    ' Paints the current unselected or inactive state as soon as the border exists, before any
    ' hover has happened.
    Unmark()
    ' Hover is tracked on the template grid, not on the control; each new template application
    ' adds handlers to its own grid.
    AddHandler Grid.MouseEnter, AddressOf Rectangle_MouseEnter
    AddHandler Grid.MouseLeave, AddressOf Rectangle_MouseLeave
  End Sub

  Private Sub Rectangle_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
    ' This frame first, then links one to three in order; each linked frame paints with its own
    ' selected colors.
    Mark()
    If LinkedMouseFrame IsNot Nothing Then LinkedMouseFrame.Mark()
    If LinkedMouseFrame2 IsNot Nothing Then LinkedMouseFrame2.Mark()
    If LinkedMouseFrame3 IsNot Nothing Then LinkedMouseFrame3.Mark()
  End Sub

  Private Sub Rectangle_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
    Unmark()
    If LinkedMouseFrame IsNot Nothing Then LinkedMouseFrame.Unmark()
    If LinkedMouseFrame2 IsNot Nothing Then LinkedMouseFrame2.Unmark()
    If LinkedMouseFrame3 IsNot Nothing Then LinkedMouseFrame3.Unmark()
  End Sub

End Class
