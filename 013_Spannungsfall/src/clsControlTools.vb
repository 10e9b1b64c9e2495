' Loads images for this part of the program from the application's working folder and finds named
' elements in the WPF visual tree. Both search helpers walk the tree depth-first in child order
' and return the first match, or Nothing if none is found. FindControl starts at the main window
' instance. FindValueControl starts at the parent of a given element and only accepts elements
' that implement IValue. Image loading turns any failure into Nothing instead of throwing.
Imports System.Windows
Imports System.Windows.Media
Imports WPFControls.Messwert

Public Class clsControlTools

    Private Shared Function UriPath(ByVal Path As String) As String
        ' Every backslash in the text is doubled, e.g. "C:\App" becomes "C:\\App".
        Return Replace(Path, "\", "\\")
    End Function

    Public Shared Function GetImageSpannungsfall(ByVal ImageName As String) As ImageSource
        Try
            ' Only the folder part goes through UriPath; ImageName is appended unchanged. A bad
            ' path or URI lands in the Catch and yields Nothing.
            Return New System.Windows.Media.Imaging.BitmapImage(New System.Uri(UriPath(InstromKernel.Anwendung.Arbeitspfad & "\Bilder\Spannungsfall\") & ImageName, UriKind.Absolute))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function FindControlRecursiv(ByVal Parent As FrameworkElement, ByVal Name As String) As FrameworkElement
        Dim elm As FrameworkElement
        For i = 0 To Media.VisualTreeHelper.GetChildrenCount(Parent) - 1
            elm = CType(Media.VisualTreeHelper.GetChild(Parent, i), FrameworkElement)
            ' A child is checked before its own subtree, so a match nearer the start of the tree
            ' wins over a deeper one further on.
            If elm.Name = Name Then
                Return elm
            Else
                Dim gefunden As FrameworkElement = FindControlRecursiv(elm, Name)
                If gefunden IsNot Nothing Then Return gefunden
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function FindControl(ByVal Name As String) As FrameworkElement
        Return FindControlRecursiv(MainWindow.GetInstance, Name)
    End Function

    Private Shared Function FindValueControlRecursiv(ByVal Parent As FrameworkElement, ByVal Name As String) As FrameworkElement
        Dim elm As FrameworkElement
        For i = 0 To Media.VisualTreeHelper.GetChildrenCount(Parent) - 1
            elm = CType(Media.VisualTreeHelper.GetChild(Parent, i), FrameworkElement)
            ' An element with the right name that is not an IValue is skipped, but its subtree is
            ' still searched.
            If elm.Name = Name AndAlso TypeOf elm Is IValue Then
                Return elm
            Else
                Dim gefunden As FrameworkElement = FindValueControlRecursiv(elm, Name)
                If gefunden IsNot Nothing Then Return gefunden
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function FindValueControl(ByVal SourceObject As FrameworkElement, ByVal Name As String) As FrameworkElement
        ' The search starts at SourceObject's parent, so SourceObject itself, its siblings and
        ' their subtrees are all covered.
        Return FindValueControlRecursiv(CType(SourceObject.Parent, FrameworkElement), Name)
    End Function


End Class
