' Stand-in for the Windows shell library (Shell32 COM), which can't be had here. Only the members
' that SyviNor.OnlineUpdater calls: a zip file opened with NameSpace lists its top-level items,
' and CopyHere unpacks such an item into a folder with System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Public Class Shell

    ''' <summary>Opens a folder or a zip file as a shell folder.</summary>
    Public Function [NameSpace](ByVal Path As Object) As Folder
        Return New Folder(CStr(Path))
    End Function

End Class

Public Class Folder

    Private ReadOnly _Path As String

    Friend Sub New(ByVal Path As String)
        _Path = Path
    End Sub

    ''' <summary>The top-level files and folders of a zip file.</summary>
    Public Function Items() As List(Of FolderItem)
        Dim Liste As New List(Of FolderItem)
        Using Archiv As ZipArchive = ZipFile.OpenRead(_Path)
            For Each Eintrag As ZipArchiveEntry In Archiv.Entries
                Dim Name As String = Eintrag.FullName.Replace("\"c, "/"c).Split("/"c)(0)
                If Not Liste.Exists(Function(i) i.Name = Name) Then Liste.Add(New FolderItem(_Path, Name))
            Next
        End Using
        Return Liste
    End Function

    ''' <summary>
    ''' Unpacks the item with everything below it into this folder, replacing existing files. The
    ''' options (progress dialog, confirmations) have no meaning here.
    ''' </summary>
    Public Sub CopyHere(ByVal Item As Object, Optional ByVal Options As Object = Nothing)
        Dim Quelle As FolderItem = CType(Item, FolderItem)
        Using Archiv As ZipArchive = ZipFile.OpenRead(Quelle.ZipPath)
            For Each Eintrag As ZipArchiveEntry In Archiv.Entries
                Dim Name As String = Eintrag.FullName.Replace("\"c, "/"c)
                If Name = Quelle.Name OrElse Name.StartsWith(Quelle.Name & "/") Then
                    Dim Ziel As String = System.IO.Path.Combine(_Path, Name.Replace("/"c, System.IO.Path.DirectorySeparatorChar))
                    If Name.EndsWith("/") Then
                        Directory.CreateDirectory(Ziel)
                    Else
                        Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Ziel))
                        Eintrag.ExtractToFile(Ziel, True)
                    End If
                End If
            Next
        End Using
    End Sub

End Class

Public Class FolderItem

    Friend ReadOnly ZipPath As String

    Friend Sub New(ByVal ZipPath As String, ByVal Name As String)
        Me.ZipPath = ZipPath
        Me.Name = Name
    End Sub

    Public ReadOnly Property Name As String

End Class
