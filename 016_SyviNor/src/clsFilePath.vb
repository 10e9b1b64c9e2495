''' <summary>
''' Funktionen zur Bearbeitung von Ordnernamen
''' </summary>
Public Class clsFilePath
#Region "Functions"
    ''' <summary>Gibt den Ordnername bis zum letzten Backslash des übergebenen Pfadnamens zurück
    ''' </summary>
    Public Shared Function Stammpfad(ByVal Path As String) As String
        ' LastIndexOf is 0-based, so Mid takes everything before the last backslash:
        ' "C:\Daten\a.ini" gives "C:\Daten". With no backslash, or only one at the start, Path
        ' comes back unchanged.
        Dim i As Integer = Path.LastIndexOf("\")
        If i > 0 Then
            Stammpfad = Mid(Path, 1, i)
        Else
            Stammpfad = Path
        End If
    End Function

    ''' <summary>Erstellt einen neue Ordner, falls der übergebene Pfadname im Dateisystem noch nicht vorhanden ist</summary>
    Public Shared Function CreateDirectory(ByVal Path As String) As Boolean
        ' True only when the folder was created here, False if it already existed.
        If Not My.Computer.FileSystem.DirectoryExists(Path) Then
            System.IO.Directory.CreateDirectory(Path)
            Return True
        End If
        Return False
    End Function

    ''' <summary>Gibt den Pfadnamen bis zum ersten Backslash des übergebenen Pfadnamens zurück
    ''' </summary>
    Public Shared Function PreviousPath(ByVal Path As String) As String
        ' InStr is 1-based. "C:\Daten\x" gives "C:"; a leading backslash or none gives "".
        Dim i = InStr(Path, "\")
        If i > 0 Then
            Return Left(Path, i - 1)
        Else
            Return ""
        End If
    End Function

#End Region
End Class
