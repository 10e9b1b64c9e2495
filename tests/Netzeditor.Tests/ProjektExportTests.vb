Public Class ProjektExportTests

    ''' <summary>
    ''' Two exports into one file, as the export dialog runs them: Vorbereiten, then per board
    ''' AnlageEinfuegen (WriteAnlage's last step; WriteAnlage itself needs a drawn net and the
    ''' kernel's texts, which do not load here), then Speichern.
    ''' </summary>
    Private Shared Sub Exportieren(datei As String, projekt As clsProjekt, ParamArray verteiler() As String)
        Dim export As New clsProjektExport(New clsXDoc(enmXML_Typ.ELEKTROmanager)) With {.Projekt = projekt, .DateinameZiel = datei}
        Dim liste As New System.Collections.ObjectModel.ObservableCollection(Of clsProjektExportAnlage)
        For Each name In verteiler
            liste.Add(New clsProjektExportAnlage With {.Aktiv = True, .ProjektGebaeude = "Haus", .VerteilerEbene1 = name})
        Next
        Assert.True(export.Vorbereiten(liste))
        Dim einfuegen = GetType(clsProjektExport).GetMethod("AnlageEinfuegen", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each anlage In liste
            Dim xa As New XElement("DISTRIBUTIONCABINET", New XAttribute("Name", anlage.VerteilerEbene1), New XAttribute("Text", verteiler.Length))
            Assert.Null(einfuegen.Invoke(export, New Object() {anlage.xp, anlage.VerteilerEbene1, xa}))
        Next
        Assert.Null(export.Speichern())
    End Sub

    <Fact>
    Public Sub Erneuter_Export_ersetzt_den_Verteiler_und_der_Kunde_behaelt_seinen_Namen()
        Dim datei = IO.Path.GetTempFileName()
        IO.File.WriteAllText(datei, "<DATABASE />")
        ' clsProjekt's database field is not created: no OleDb object in a test.
        Dim projekt = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(clsProjekt)), clsProjekt)
        projekt.Deckblatt.Auftraggeber1 = "ID=7 Müller GmbH"
        projekt.Deckblatt.Projektnummer = "P1"

        Exportieren(datei, projekt, "UV1", "UV2")
        Exportieren(datei, projekt, "UV1")

        Dim xd = XDocument.Load(datei)
        Dim kunde = xd.Descendants("CUSTOMER").Single()
        Assert.Equal("7", kunde.Attribute("id").Value)
        Assert.Equal("Müller GmbH", kunde.Attribute("Name1").Value)
        Dim verteiler = xd.Descendants("DISTRIBUTIONCABINET").Select(Function(x) x.Attribute("Name").Value & "/" & x.Attribute("Text").Value)
        Assert.Equal("UV1/1, UV2/2", String.Join(", ", verteiler))
        IO.File.Delete(datei)
    End Sub

End Class
