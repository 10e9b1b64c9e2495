' Keeps a persisted list of recently used project files in the application settings and shortens
' long paths for display. Add and DeleteEntry both work on My.Settings.ProjektListe: Add first
' removes any existing entry for the file, then drops the oldest entry when the limit is reached,
' and appends the new one. The list therefore runs from oldest at index 0 to newest at the end,
' with no duplicates. Errors in either method are reported through AppError and not rethrown.
Imports System.IO

Public Class ProjektListe

    ''' <summary>
    ''' Returns the stored collection itself, which can be Nothing before the first Add; Add checks
    ''' for that case.
    ''' </summary>
    Public Shared ReadOnly Property Files() As Specialized.StringCollection
        Get
            Return My.Settings.ProjektListe
        End Get
    End Property

    Public Shared Sub Add(FullFileName As String)
        Try
            ' The extension is compared in lower case, so ".BAK" files are skipped as well.
            If LCase(Path.GetExtension(FullFileName)) = ".bak" Then Return

            Dim neueListe As Specialized.StringCollection = My.Settings.ProjektListe

            If neueListe Is Nothing Then neueListe = New Specialized.StringCollection

            ' Removing the old entry first means reopening a listed file moves it to the end
            ' instead of adding a second copy.
            DeleteEntry(FullFileName)
            ' With a limit of 10 and 10 entries stored, the entry at index 0, which is the oldest,
            ' is removed before the new file is appended.
            If neueListe.Count >= My.Settings.ProjektListe_maxEntrys Then neueListe.RemoveAt(0)
            neueListe.Add(FullFileName)

            My.Settings.ProjektListe = neueListe
            My.Settings.Save()

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public Shared Sub DeleteEntry(FullFileName As String)
        Try
            Dim Liste As Specialized.StringCollection = My.Settings.ProjektListe

            If Not Liste Is Nothing Then
                For Each Filename As String In Liste
                    ' The match ignores case, so "C:\A.prj" and "c:\a.prj" count as the same file.
                    If UCase(FullFileName) = UCase(Filename) Then
                        Liste.Remove(Filename)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Example with maxLength 20: "C:\Projekte\Kunde\Anlage\Teil\Datei.prj" becomes
    ''' "C:\...\Datei.prj". Segments are added from the end while "\" + name + collected part +
    ''' "C:\..." stay within 20.
    ''' </summary>
    Public Shared Function GetShortFileName(FullFileName As String, Optional maxLength As Integer = 50) As String
        Dim txtRoot As String
        Dim Dateinamen As String
        Dim Names() As String
        Dim Dateinamen_temp As String

        If FullFileName.Length <= maxLength Then
            Return FullFileName
        End If

        txtRoot = Path.GetPathRoot(FullFileName) & "..."
        Names = Split(FullFileName, "\")
        Dateinamen = ""

        ' The loop stops at index 1, so the root segment is never added to the collected part.
        For i = Names.GetUpperBound(0) To 1 Step -1
            Dateinamen_temp = "\" & Names(i) & Dateinamen
            If Dateinamen_temp.Length + txtRoot.Length > maxLength Then
                Exit For
            Else
                Dateinamen = Dateinamen_temp
            End If
        Next

        ' Suppose no single segment fits, for example maxLength 20 and a 32-character "\name". The
        ' root, "..." and the file name are then returned anyway, and the result can be longer
        ' than maxLength.
        If String.IsNullOrEmpty(Dateinamen) Then
            Return txtRoot & "\" & Path.GetFileName(FullFileName)
        End If

        Return txtRoot & Dateinamen
    End Function

End Class
