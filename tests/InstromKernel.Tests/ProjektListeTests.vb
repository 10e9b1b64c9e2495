Imports System.IO

''' <summary>
''' The recent-projects list lives in the user settings; each test starts from an empty list.
''' </summary>
Public Class ProjektListeTests

    Public Sub New()
        ' Files is shared state, so each test clears it first; the guard skips the clear when
        ' Files is Nothing.
        If ProjektListe.Files IsNot Nothing Then ProjektListe.Files.Clear()
    End Sub

    <Fact>
    Public Sub Zuletzt_geoeffnetes_Projekt_steht_am_Ende_und_nur_einmal()
        ProjektListe.Add("C:\Daten\A.ip5")
        ProjektListe.Add("C:\Daten\B.ip5")
        ' This is A again in other letter case: the old A is removed and this spelling goes to the
        ' end, so matching ignores case and the newest spelling wins.
        ProjektListe.Add("c:\daten\a.IP5")
        ' The expected list has no A.bak, so this add leaves the list unchanged.
        ProjektListe.Add("C:\Daten\A.bak")
        Assert.Equal({"C:\Daten\B.ip5", "c:\daten\a.IP5"}, ProjektListe.Files.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub Volle_Liste_verliert_den_aeltesten_und_Loeschen_ignoriert_Grossschreibung()
        For i As Integer = 1 To 11
            ProjektListe.Add("C:\Daten\P" & i & ".ip5")
        Next
        ' Eleven adds against a limit of ten push out the oldest entry, P1, so P2 comes first.
        Assert.Equal(10, ProjektListe.Files.Count)
        Assert.Equal("C:\Daten\P2.ip5", ProjektListe.Files(0))
        ' The lower-case path still removes P11, which leaves P10 last at index 8.
        ProjektListe.DeleteEntry("c:\daten\p11.IP5")
        Assert.Equal("C:\Daten\P10.ip5", ProjektListe.Files(8))
        Assert.Equal(9, ProjektListe.Files.Count)
    End Sub

    <Fact>
    Public Sub Lange_Pfade_werden_vorne_gekuerzt()
        Dim Pfad As String = "C:\Projekte\Kunde\Anlage\Teil\Datei.prj"
        Assert.Equal(Pfad, ProjektListe.GetShortFileName(Pfad))
        ' Grenze is 3 + 18 - 1 = 20, one character short of "C:\...\Teil\Datei.prj", so the whole
        ' of Teil is dropped as well.
        Dim Grenze As Integer = (Path.GetPathRoot(Pfad) & "...\Teil\Datei.prj").Length - 1
        Assert.Equal(Path.GetPathRoot(Pfad) & "...\Datei.prj", ProjektListe.GetShortFileName(Pfad, Grenze))
    End Sub

End Class
