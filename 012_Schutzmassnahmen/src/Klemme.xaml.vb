' Keeps the stroke colour of the frame element Rahmen in step with the Rahmenfarbe dependency
' property. Every change to the property, from code, XAML or a binding, reaches Display through
' the registered callback. In the designer the control redraws on each layout pass. At runtime it
' draws once more when loaded.
Imports System.Windows
Imports System.Windows.Media

Public Class Klemme


    ''' <summary>
    ''' Registers the property with a default of black and a callback. WPF runs the callback only
    ''' when a new value differs from the old one.
    ''' </summary>
    Public Shared RahmenfarbeProperty As DependencyProperty = DependencyProperty.Register("Rahmenfarbe", _
                                                                            GetType(Color), GetType(Klemme), _
                                                                            New PropertyMetadata(Colors.Black, New PropertyChangedCallback(AddressOf OnRahmenfarbeChanged)))
    Public Property Rahmenfarbe() As Color
        Get
            Dim Wert = GetValue(RahmenfarbeProperty)
            ' Color is a structure, so returning Nothing here yields the default Color value.
            If Wert Is Nothing Then Return Nothing
            Return CType(Wert, Color)
        End Get
        Set(ByVal value As Color)
            ' A change redraws through OnRahmenfarbeChanged, also when XAML or a binding writes the
            ' value. The default black raises no change, so Display is also called on Loaded and,
            ' in the designer, on LayoutUpdated.
            SetValue(RahmenfarbeProperty, value)
        End Set
    End Property

    Private Shared Sub OnRahmenfarbeChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' TryCast ignores any object that is not a Klemme instead of throwing.
        Dim k = TryCast(d, Klemme)
        If k IsNot Nothing Then k.Display()
    End Sub

    Private Sub Display()
        ' Any exception while building or setting the brush is caught and ignored, and the
        ' previous stroke remains.
        Try
            Rahmen.Stroke = New SolidColorBrush(Rahmenfarbe)
        Catch ex As Exception

        End Try
    End Sub


#Region "Designer LayoutUpdated und Loaded"

    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LayoutUpdated
        ' LayoutUpdated fires on every layout pass, so the designer preview follows property edits
        ' without a Loaded event.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

#End Region

End Class
