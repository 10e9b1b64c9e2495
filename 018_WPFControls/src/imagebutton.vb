' A Button subclass that carries an image, its display size and a selection flag as dependency
' properties, so a theme style can bind its template to them. The class itself draws nothing and
' reacts to none of these values; Image defaults to Nothing, ImageWidth and ImageHeight to 40, and
' IsSelected to False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ImageButton
  Inherits Button
  Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(ImageSource), GetType(ImageButton), _
   New FrameworkPropertyMetadata(Nothing))
  Public Property Image() As ImageSource
    Get
      Return GetValue(ImageProperty)
    End Get
    Set(ByVal value As ImageSource)
      SetValue(ImageProperty, value)
    End Set
  End Property

  Public Shared ReadOnly ImageWidthProperty As DependencyProperty = DependencyProperty.Register("ImageWidth", GetType(Double), GetType(ImageButton), _
  New FrameworkPropertyMetadata(40.0))
  Public Property ImageWidth() As Double
    Get
      Return GetValue(ImageWidthProperty)
    End Get
    Set(ByVal value As Double)
      SetValue(ImageWidthProperty, value)
    End Set
  End Property

  Public Shared ReadOnly ImageHeightProperty As DependencyProperty = DependencyProperty.Register("ImageHeight", GetType(Double), GetType(ImageButton), _
    New FrameworkPropertyMetadata(40.0))
  Public Property ImageHeight() As Double
    Get
      Return GetValue(ImageHeightProperty)
    End Get
    Set(ByVal value As Double)
      SetValue(ImageHeightProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Any visual effect of IsSelected comes only from the template or triggers that read it.
  ''' </summary>
  Public Shared ReadOnly IsSelectedProperty As DependencyProperty = DependencyProperty.Register("IsSelected", GetType(Boolean), GetType(ImageButton), _
     New FrameworkPropertyMetadata(False))
  Public Property IsSelected() As Boolean
    Get
      Return GetValue(IsSelectedProperty)
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsSelectedProperty, value)
    End Set
  End Property

  Public Sub New()
    ' Makes WPF apply the theme style keyed by the runtime type instead of the inherited Button
    ' style.
    DefaultStyleKey = Me.GetType()
  End Sub
End Class
