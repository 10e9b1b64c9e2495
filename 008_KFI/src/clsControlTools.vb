' Shared helpers for WPF visuals. One loads a protection-measure image from the application's
' picture folder and returns Nothing on any failure. The others search the visual tree depth-first
' by element name. FindValueControl starts the search at the parent of a given element, so it
' covers that element, its siblings and all their descendants, but matches only elements that
' implement IValue.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class clsControlTools

#Region " Funktionen "

    ''' <summary>
    ''' Doubles every backslash, for example C:\Bilder becomes C:\\Bilder. Only the folder part
    ''' passes through here; ImageName is appended afterwards unchanged.
    ''' </summary>
    Private Shared Function UriPath(ByVal Path As String) As String
        Return Replace(Path, "\", "\\")
    End Function

    Public Shared Function GetImageSchutzmassnahmen(ByVal ImageName As String) As ImageSource
        Try
            ' Any exception, such as a malformed path, is caught and turned into Nothing, so
            ' callers must handle a missing image.
            Return New BitmapImage(New Uri(UriPath(InstromKernel.Anwendung.Bilderpfad & "\Schutzmassnahmen\") & ImageName, UriKind.Absolute))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches pre-order and returns the first descendant whose Name matches. Parent itself is
    ''' never compared, and Nothing means no match anywhere below it.
    ''' </summary>
    Private Shared Function FindControlRecursiv(ByVal Parent As FrameworkElement, _
                                                 ByVal Name As String) As FrameworkElement
        Dim CurControl As FrameworkElement

        For iChild As Integer = 0 To VisualTreeHelper.GetChildrenCount(Parent) - 1
            ' DirectCast throws if a visual child is not a FrameworkElement, and that ends the
            ' whole search with an exception.
            CurControl = DirectCast(VisualTreeHelper.GetChild(Parent, iChild), FrameworkElement)
            If CurControl.Name = Name Then Return CurControl
            Dim Found As FrameworkElement = FindControlRecursiv(CurControl, Name)
            If Found IsNot Nothing Then Return Found
        Next

        Return Nothing
    End Function

    Private Shared Function FindValueControlRecursiv(ByVal Parent As FrameworkElement, _
                                                 ByVal Name As String) As FrameworkElement
        Dim CurControl As FrameworkElement

        For iChild As Integer = 0 To VisualTreeHelper.GetChildrenCount(Parent) - 1
            CurControl = DirectCast(VisualTreeHelper.GetChild(Parent, iChild), FrameworkElement)
            ' A node must match both the name and the IValue type. A same-named node of another
            ' type is skipped, but its descendants are still searched.
            If CurControl.Name = Name AndAlso TypeOf CurControl Is WPFControls.Messwert.IValue Then Return CurControl
            Dim Found As FrameworkElement = FindValueControlRecursiv(CurControl, Name)
            If Found IsNot Nothing Then Return Found
        Next

        Return Nothing
    End Function

    Public Shared Function FindValueControl(ByVal SourceObject As FrameworkElement, ByVal Name As String) As FrameworkElement
        ' Searching from Parent means the source element and its siblings are candidates, not just
        ' the source's own children.
        Return FindValueControlRecursiv(SourceObject.Parent, Name)
    End Function

#End Region

End Class
