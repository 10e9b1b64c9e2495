' Shows or hides the TN/TT part of a transformer PE diagram according to the grid type in
' clsMain.Eingabedaten. The grid type is read on Loaded and again on every layout pass.
Imports System.ComponentModel
Imports System.Windows
Public Class PE_Trafo

    Public Shared NetzsystemTypProperty As DependencyProperty = DependencyProperty.Register("NetzsystemTyp", GetType(clsNetzsystem.enumTyp), GetType(PE_Trafo), New PropertyMetadata(clsNetzsystem.enumTyp.TN))
    Public Property NetzsystemTyp As clsNetzsystem.enumTyp
        Get
            Return CInt(GetValue(NetzsystemTypProperty))
        End Get
        Set(value As clsNetzsystem.enumTyp)
            SetValue(NetzsystemTypProperty, value)
            Display()
        End Set
    End Property

    Sub RunTimeDisplay()
        If clsMain.Eingabedaten IsNot Nothing Then NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ
        Display()
    End Sub

    Private Sub Display()
        Try
            ' IT hides System_TN_TT, while TN and TT show it; any other value leaves the opacity
            ' unchanged.
            Select Case NetzsystemTyp
                Case clsNetzsystem.enumTyp.IT
                    System_TN_TT.Opacity = 0
                Case clsNetzsystem.enumTyp.TN, clsNetzsystem.enumTyp.TT
                    System_TN_TT.Opacity = 1

            End Select

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Me_LayoutUpdated(sender As Object, e As System.EventArgs) Handles MyBase.LayoutUpdated
        Try
            ' Unlike RunTimeDisplay, this has no Nothing check, so the Try absorbs the exception
            ' while no input data is loaded.
            NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ
            Display()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' In the designer the control keeps its XAML look, because no input data is read there.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        RunTimeDisplay()
    End Sub

End Class
