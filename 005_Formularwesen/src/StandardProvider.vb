' Builds the printable page sets for a form group: each shared Provider function takes a
' FormularGruppe and returns the IFormular pages for one kind of printout. Most list providers
' first overwrite gruppe.EingangsListe with GroupableEntry rows, built by clsListen or by the
' private Stueckliste and component-list builders. They then pass those rows to
' CreateListenFormulare, which splits them over as many pages as fit. The plan-based providers
' instead create one or more forms per distribution plan from VerteilerplanManager, or hand off to
' the plan form factories. Because CreateListenFormulare reads gruppe.EingangsListe, the input
' list must be assigned before it is called. It may also clear group captions on rows repeated
' after a page break.
Imports Netzeditor
Imports Verteilerplaene
Public Class StandardProvider

#Region "Deckblatt"

    ''' <summary>
    ''' Always returns exactly one cover sheet. The group's Parameter is passed as the print area,
    ''' so a non-Nothing parameter adds the area name to the title.
    ''' </summary>
    Public Shared Function ProviderDeckblatt(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Deckblatt"), gruppe.Parameter)
        Localformularliste.Add(New DeckblattFormular() With {.FormularGruppe = gruppe, .FormularName = Formularname})

        Return Localformularliste
    End Function

#End Region

#Region "Stücklisten"

    ''' <summary>
    ''' Whole-net parts list. The rows are stored in gruppe.EingangsListe first because
    ''' CreateListenFormulare paginates from that property, not from an argument.
    ''' </summary>
    Public Shared Function ProviderStuecklisteGesamt(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = Stueckliste(gruppe.Anlagenplan, gruppe.Projekt, gruppe.Parameter, StuecklisteFormular.ListenArten.Gesamt)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Stückliste (Gesamt)"), gruppe.Parameter)
        CreateListenFormulare(Of StuecklisteFormular)(gruppe, Formularname, Localformularliste)
        ' The typed loop works because CreateListenFormulare only adds StuecklisteFormular pages
        ' to this fresh list. The menu flag is set on every resulting page, not just the first.
        For Each formular As StuecklisteFormular In Localformularliste
            formular.ShowMenu = True
        Next
        Return Localformularliste
    End Function

    ''' <summary>
    ''' Same flow as the whole-net parts list, but the rows are grouped per installation with their
    ''' level and location.
    ''' </summary>
    Public Shared Function ProviderStuecklisteAnlagen(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = Stueckliste(gruppe.Anlagenplan, gruppe.Projekt, gruppe.Parameter, StuecklisteFormular.ListenArten.NachAnlagen)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Stückliste (nach Anlagen)"), gruppe.Parameter)
        CreateListenFormulare(Of StuecklisteFormular)(gruppe, Formularname, Localformularliste)
        For Each formular As StuecklisteFormular In Localformularliste
            formular.ShowMenu = True
        Next
        Return Localformularliste
    End Function

    ''' <summary>
    ''' Same flow again, with one group of rows per distribution plan.
    ''' </summary>
    Public Shared Function ProviderStuecklisteNachVerteilern(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = Stueckliste(gruppe.Anlagenplan, gruppe.Projekt, gruppe.Parameter, StuecklisteFormular.ListenArten.NachVerteilern)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Stückliste (nach Verteilern)"), gruppe.Parameter)
        CreateListenFormulare(Of StuecklisteFormular)(gruppe, Formularname, Localformularliste)
        For Each formular As StuecklisteFormular In Localformularliste
            formular.ShowMenu = True
        Next
        Return Localformularliste
    End Function

#End Region

#Region "Listen"

    ''' <summary>
    ''' Selectivity list. clsListen fills the list it is given, so a new empty list replaces any
    ''' rows left in the group from an earlier provider call.
    ''' </summary>
    Public Shared Function ProviderSelektivitaet(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = New List(Of Netzeditor.GroupableEntry)
        clsListen.SelektivitaetListe(gruppe.Anlagenplan, gruppe.Parameter, gruppe.EingangsListe)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Selektivitätsformular"), gruppe.Parameter)
        CreateListenFormulare(Of SelektivitaetFormular)(gruppe, Formularname, Localformularliste)
        Return Localformularliste
    End Function


    ''' <summary>
    ''' Branch list, built the same way as the selectivity list but from the cable list of
    ''' clsListen.
    ''' </summary>
    Public Shared Function ProviderZweige(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = New List(Of Netzeditor.GroupableEntry)
        clsListen.Leitungenliste(gruppe.Anlagenplan, gruppe.Parameter, gruppe.EingangsListe)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Zweige"), gruppe.Parameter)
        CreateListenFormulare(Of LeitungslisteFormular)(gruppe, Formularname, Localformularliste)
        Return Localformularliste
    End Function

    ''' <summary>
    ''' Consumer list; the rows come from the consumer list of clsListen.
    ''' </summary>
    Public Shared Function ProviderVerbraucher(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = New List(Of Netzeditor.GroupableEntry)
        clsListen.VerbraucherListe(gruppe.Anlagenplan, gruppe.Parameter, gruppe.EingangsListe)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Verbraucher"), gruppe.Parameter)
        CreateListenFormulare(Of VerbraucherlisteFormular)(gruppe, Formularname, Localformularliste)
        Return Localformularliste
    End Function

#End Region

#Region "Berechnungen"
    ''' <summary>
    ''' Calculation results; the rows come from the calculation list of clsListen.
    ''' </summary>
    Public Shared Function ProviderErgebnisseBerechnung(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = New List(Of Netzeditor.GroupableEntry)
        clsListen.ListeBerechnungen(gruppe.Anlagenplan, gruppe.Parameter, gruppe.EingangsListe)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Ergebnisse Berechnung"), gruppe.Parameter)
        CreateListenFormulare(Of BerechnungenFormular)(gruppe, Formularname, Localformularliste)
        Return Localformularliste
    End Function

    ''' <summary>
    ''' Check results, paginated with the check form type.
    ''' </summary>
    Public Shared Function ProviderErgebnissePruefung(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = New List(Of Netzeditor.GroupableEntry)
        clsListen.ListePruefung(gruppe.Anlagenplan, gruppe.Parameter, gruppe.EingangsListe)
        Dim Localformularliste As New List(Of IFormular)
        Dim Formularname As String = getListenTitel(InstromKernel.Anwendung.Translate("Ergebnisse Prüfung"), gruppe.Parameter)
        CreateListenFormulare(Of PruefungenFormular)(gruppe, Formularname, Localformularliste)
        Return Localformularliste
    End Function

#End Region

#Region "Anlagenplan"

    ''' <summary>
    ''' The installation-plan pages come from the form's own factory rather than from
    ''' CreateListenFormulare, so no input list is built here.
    ''' </summary>
    Public Shared Function ProviderAnlagenplan(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        Dim formularliste As New List(Of IFormular)
        Dim DB As Druckbereich = gruppe.Parameter
        ' The raster size comes from the print area when one is given, otherwise from the whole
        ' plan. The returned forms are then copied into a new list of IFormular.
        Dim f = AnlagenplanFormular.CreateAnlagenplanFormulare(getListenTitel(InstromKernel.Anwendung.Translate("Anlagenplan"), DB), If(DB Is Nothing, gruppe.Anlagenplan.getRasterSize, DB.getRasterSize), gruppe)
        For Each formular As IFormular In f
            formularliste.Add(formular)
        Next

        Return formularliste
    End Function

#End Region

#Region "Aufbaupläne"

    ''' <summary>
    ''' Produces one build-plan form for every plan known to the manager, ignoring gruppe.Parameter.
    ''' An empty manager gives an empty list. Each title reads "&lt;translated caption&gt; -
    ''' &lt;plan name&gt;".
    ''' </summary>
    Public Shared Function ProviderAufbauplaene(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        Dim Localformularliste As New List(Of IFormular)

        For Each vp As Verteilerplan In Verteilerplaene.VerteilerplanManager.Instance.Plaene
            Dim vap = vp.VAP
            Localformularliste.Add(New AufbauplanFormular(vap, gruppe, InstromKernel.Anwendung.Translate("Verteiler-Aufbauplan") & " - " & vp.Bezeichnung))
        Next

        Return Localformularliste
    End Function

    Public Shared Function ProviderAufbauplan(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        ' Guards the downcast below: a missing Parameter, or one of another type, raises
        ' ArgumentException instead of producing a form.
        If gruppe.Parameter Is Nothing OrElse Not TypeOf gruppe.Parameter Is Verteilerplaene.Verteilerplan Then
            Throw New ArgumentException("Parameter muss Verteilerplan sein")
        End If

        Dim vp As Verteilerplan = gruppe.Parameter

        ' Single-plan variant: exactly one form, titled the same way as in ProviderAufbauplaene.
        Return New List(Of Formularwesen.IFormular) From {New AufbauplanFormular(vp.VAP, gruppe, InstromKernel.Anwendung.Translate("Verteiler-Aufbauplan") & " - " & vp.Bezeichnung)}
    End Function

    ''' <summary>
    ''' Concatenates the component rows of all plans in manager order. Each plan's rows carry that
    ''' plan's name and ID as group, so CreateListenFormulare starts a new group header at every
    ''' plan boundary.
    ''' </summary>
    Public Shared Function ProviderAufbauplanKomponentenlisten(gruppe As FormularGruppe) As List(Of IFormular)
        gruppe.EingangsListe = New List(Of Netzeditor.GroupableEntry)

        For Each vp As Verteilerplan In Verteilerplaene.VerteilerplanManager.Instance.Plaene
            gruppe.EingangsListe.AddRange(createAufbauplanKomponentenlisten(vp))
        Next

        Dim Localformularliste As New List(Of IFormular)

        ' es wird hier der gruppe.Titel verwendet, da dieser den Namen des Providers beinhaltet. Dieser soll hier auch benutzt
        ' werden, da nur dann der Name des Providers in den Formularen verwendet wird.
        CreateListenFormulare(Of AufbauplanStuecklisteFormular)(gruppe, gruppe.Titel, Localformularliste)

        Return Localformularliste
    End Function
    ''' <summary>
    ''' Single-plan component list. The title is the group title with the plan name appended, for
    ''' example "&lt;Titel&gt; - &lt;plan name&gt;".
    ''' </summary>
    Public Shared Function ProviderAufbauplanKomponentenliste(gruppe As FormularGruppe) As List(Of IFormular)
        If gruppe.Parameter Is Nothing OrElse Not TypeOf gruppe.Parameter Is Verteilerplaene.Verteilerplan Then
            Throw New ArgumentException("Parameter muss Verteilerplan sein")
        End If

        Dim vp As Verteilerplan = gruppe.Parameter

        gruppe.EingangsListe = createAufbauplanKomponentenlisten(vp)

        Dim Localformularliste As New List(Of IFormular)
        CreateListenFormulare(Of AufbauplanStuecklisteFormular)(gruppe, gruppe.Titel & " - " & vp.Bezeichnung, Localformularliste)
        Return Localformularliste
    End Function

#End Region

#Region "Stromlaufpläne"

    ''' <summary>
    ''' Only plans whose circuit diagram reports IsZusammenhaengend contribute pages; all other
    ''' plans are skipped. The factory may return several pages per plan, and all of them are
    ''' appended.
    ''' </summary>
    Public Shared Function ProviderStromlaufplaene(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        Dim formularliste As New List(Of IFormular)

        For Each vp In Verteilerplaene.VerteilerplanManager.Instance.Plaene
            If vp.SLP.IsZusammenhaengend Then
                For Each f In StromlaufplanFormular.CreateStromlaufplanFormulare(vp, gruppe)
                    formularliste.Add(f)
                Next
            End If
        Next

        Return formularliste
    End Function

    ''' <summary>
    ''' Circuit diagram for one plan, with the same Parameter type check as the build-plan
    ''' providers.
    ''' </summary>
    Public Shared Function ProviderStromlaufplan(ByVal gruppe As FormularGruppe) As List(Of IFormular)
        If gruppe.Parameter Is Nothing OrElse Not TypeOf gruppe.Parameter Is Verteilerplaene.Verteilerplan Then
            Throw New ArgumentException("Parameter muss Verteilerplan sein")
        End If

        ' Parameter is handed straight to the factory; the check above ensures it is a
        ' Verteilerplan.
        Return StromlaufplanFormular.CreateStromlaufplanFormulare(gruppe.Parameter, gruppe)
    End Function

#End Region

    ''' <summary>
    ''' Builds the parts-list rows for the three list kinds. Without a project, with a closed
    ''' project, or without a net, it returns an empty list, so the providers still produce one
    ''' empty page.
    ''' </summary>
    Private Shared Function Stueckliste(ByVal Netz As Netzeditor.clsNetz, ByVal Projekt As Netzeditor.clsProjekt, ByVal Druckbereich As Netzeditor.Druckbereich, ByVal typ As StuecklisteFormular.ListenArten) As List(Of Netzeditor.GroupableEntry)
        Dim Eingangsliste As New List(Of Netzeditor.GroupableEntry)

        If Projekt Is Nothing OrElse Not Netzeditor.clsProjekt.IsOpen OrElse Netz Is Nothing Then Return Eingangsliste

        Dim MoreListe As New List(Of Netzeditor.clsListen.clsAnlage)
        ' Manual entries are read for every list kind, but only the Gesamt and NachAnlagen
        ' branches append them; NachVerteilern ignores them.
        clsListen.ListeSonstiges(Projekt, MoreListe)

        Select Case typ
            Case StuecklisteFormular.ListenArten.Gesamt
                Dim liste As New List(Of Netzeditor.clsListen.clsStueckListeEintrag)
                clsListen.Gesamtliste(Netz, Druckbereich, liste)
                ' Netz
                For Each eintrag As Netzeditor.clsListen.clsStueckListeEintrag In liste
                    ' Net entries get level -1 and the same translated location and group caption.
                    ' As a result the whole net forms a single group in the paginated output.
                    Eingangsliste.Add(New StuecklisteFormular.StuecklistenFormularEintragEx(eintrag.ClassID, eintrag.Bezeichnung, eintrag.Daten, eintrag.AnzahlMenge) With {.Ebene = -1,
                                                                                                                            .Ort = InstromKernel.Anwendung.Translate("Gesamtstückliste"),
                                                                                                                            .GruppenBezeichnung = InstromKernel.Anwendung.Translate("Gesamtstückliste")})
                Next
                ' Manual entries follow the net entries as their own group. They are flagged as
                ' SonstigesElement and built with the constructor that takes no ClassID, using
                ' Menge as the quantity.
                If MoreListe.Count > 0 Then
                    ' Sonstiges
                    For Each AnlageEx In MoreListe
                        For Each eintrag In AnlageEx.StueckListe
                            Eingangsliste.Add(New StuecklisteFormular.StuecklistenFormularEintragEx(eintrag.Bezeichnung, eintrag.Daten, eintrag.Menge) With {.Ort = InstromKernel.Anwendung.Translate("Manuelle Stücklisteneinträge"),
                                                                                          .SonstigesElement = True,
                                                                                          .GruppenBezeichnung = InstromKernel.Anwendung.Translate("Manuelle Stücklisteneinträge")})
                        Next
                    Next
                End If
            Case StuecklisteFormular.ListenArten.NachAnlagen
                Dim liste As New List(Of Netzeditor.clsListen.clsAnlage)
                ' The per-installation list is filtered by the same print area that is passed to
                ' the whole-net list.
                clsListen.Anlagenliste(Netz, Druckbereich, liste)
                ' Netz
                For Each AnlageEx In liste
                    For Each eintrag In AnlageEx.StueckListe
                        ' Every part row inherits its installation's level, location and group ID,
                        ' so the rows of one installation stay together under one header.
                        Eingangsliste.Add(New StuecklisteFormular.StuecklistenFormularEintragEx(eintrag.ClassID, eintrag.Bezeichnung, eintrag.Daten, eintrag.AnzahlMenge) With {.Ebene = AnlageEx.Ebene,
                                                                                                                                .Ort = AnlageEx.Ort_Anlage,
                                                                                                                                .GruppenID = AnlageEx.GruppenID,
                                                                                                                                .GruppenBezeichnung = AnlageEx.GruppenBezeichnung})
                    Next
                Next
                If MoreListe.Count > 0 Then
                    ' Sonstiges
                    For Each AnlageEx In MoreListe
                        For Each eintrag In AnlageEx.StueckListe
                            ' In this view manual entries get level 0 and use the combined
                            ' location/installation label as their group caption, unlike the
                            ' single shared caption in the Gesamt branch.
                            Eingangsliste.Add(New StuecklisteFormular.StuecklistenFormularEintragEx(eintrag.Bezeichnung, eintrag.Daten, eintrag.Menge) With {.Ebene = 0,
                                                                                          .Ort = AnlageEx.Ort,
                                                                                          .Anlage = AnlageEx.Anlage,
                                                                                          .SonstigesElement = True,
                                                                                          .GruppenBezeichnung = AnlageEx.Ort_Anlage})
                        Next
                    Next
                End If
            ' Per-plan rows do not use the net or the print area; each plan contributes its own
            ' block of rows in manager order.
            Case StuecklisteFormular.ListenArten.NachVerteilern
                ' Mit allen Plänen
                For Each vp In VerteilerplanManager.Instance.Plaene
                    Eingangsliste.AddRange(createVerteilerStueckliste(vp))
                Next
        End Select

        Return Eingangsliste
    End Function

    ''' <summary>
    ''' Builds one plan's parts list in two separate aggregation passes, first the plan's
    ''' distribution objects and then its build-plan elements. In each pass, entries with equal
    ''' Daten, Bezeichnung and ClassID are merged by adding their quantities. For example, two
    ''' identical objects with quantities 2 and 3 become one entry with AnzahlMenge 5. The merge
    ''' uses a linear search over the entries collected so far.
    ''' </summary>
    Private Shared Function createVerteilerStueckliste(verteilerplan As Verteilerplan) As List(Of Netzeditor.GroupableEntry)
        Dim formularDaten As New List(Of Netzeditor.GroupableEntry)
        ' Erst über die Objekte im Verteilerplan iterieren und prüfen, ob Einträge doppelt und anzahlMengen zusammenzählen
        Dim stueckListe As New List(Of Netzeditor.clsListen.clsStueckListeEintrag)
        For Each obj As Netzeditor.clsObjekt In verteilerplan.Elemente
            ' Prüfen ob es sich um ein Verteilerobjekt handelt
            If TypeOf obj Is Netzeditor.VerteilerObjekt AndAlso obj.IstZweigObjekt Then
                Dim vkObj = CType(obj, Netzeditor.VerteilerObjekt)
                Dim bez As String = Nothing
                Dim sdaten As String = Nothing
                Dim anzahl As Double
                ' Objects whose parts data call returns False add nothing, not even a
                ' zero-quantity row.
                If vkObj.StuecklisteDaten_mit_Menge(bez, sdaten, anzahl) Then
                    ' Dann die liste nach diesen Daten abklopfen
                    Dim gefunden = False
                    For Each element In stueckListe
                        If element.Daten = sdaten AndAlso element.Bezeichnung = bez AndAlso element.ClassID = vkObj.ClassID Then
                            element.AnzahlMenge += anzahl
                            gefunden = True
                            Exit For
                        End If
                    Next
                    ' The first occurrence of a key creates the entry, and later matches only
                    ' raise its quantity. So row order follows the first appearance in Elemente.
                    If Not gefunden Then stueckListe.Add(New Netzeditor.clsListen.clsStueckListeEintrag(vkObj.ClassID, bez, sdaten, anzahl))
                End If
            End If
        Next

        For Each eintrag In stueckListe
            ' Every merged entry becomes a form row grouped by this plan's name and ID.
            formularDaten.Add(New StuecklisteFormular.StuecklistenFormularEintragEx(eintrag.Bezeichnung, eintrag.Daten, eintrag.Menge) With {.GruppenBezeichnung = verteilerplan.Bezeichnung,
                                                                                                                   .GruppenID = verteilerplan.ID})
        Next

        ' Jetzt die Einträge aus der Aufbauliste hinzufügen
        ' Doppelte Einträge werden aggregiert
        stueckListe.Clear()
        ' The list was cleared before this loop, so build-plan elements are merged only among
        ' themselves. A key found in both passes yields two separate rows.
        For Each item In verteilerplan.VAP.Elemente
            If TypeOf item Is AbstractVAPObject Then
                Dim it = CType(item, AbstractVAPObject)
                Dim bez = it.StuecklisteTyp
                Dim daten = it.StuecklisteDaten
                ' Each build-plan element counts as one piece, so three identical elements give a
                ' quantity of 3.
                Dim anz = 1.0

                Dim gefunden = False

                For Each element In stueckListe
                    If element.Daten = daten AndAlso element.Bezeichnung = bez AndAlso element.ClassID = it.ClassID Then
                        element.AnzahlMenge += anz
                        gefunden = True
                        Exit For
                    End If
                Next
                If Not gefunden Then stueckListe.Add(New Netzeditor.clsListen.clsStueckListeEintrag(it.ClassID, bez, daten, anz))
            End If
        Next

        For Each eintrag In stueckListe
            ' Build-plan rows join the same group as the distribution-object rows because they use
            ' the same plan name and ID.
            formularDaten.Add(New StuecklisteFormular.StuecklistenFormularEintragEx(eintrag.Bezeichnung, eintrag.Daten, eintrag.Menge) With {.GruppenBezeichnung = verteilerplan.Bezeichnung, .GruppenID = verteilerplan.ID})
        Next

        Return formularDaten
    End Function


    ''' <summary>
    ''' Builds the component rows for one plan without any merging: every distribution object and
    ''' every build-plan element gets its own row. All rows are grouped by the plan's name and ID.
    ''' </summary>
    Private Shared Function createAufbauplanKomponentenlisten(verteilerplan As Verteilerplan) As List(Of Netzeditor.GroupableEntry)
        Dim formularDaten As New List(Of Netzeditor.GroupableEntry)

        ' Erst die Stückliste seitens der Verteilerobjekte erzeugen
        For Each obj In verteilerplan.Elemente
            If TypeOf obj Is Netzeditor.VerteilerObjekt Then
                Dim vkObj = CType(obj, Netzeditor.VerteilerObjekt)
                Dim Anschlussort = ""
                ' Circuit breakers show "-" as the connection point. All other objects read their
                ' branch, so every other distribution object must have a Zweig.
                If vkObj.ClassID = Netzeditor.clsDef.enmClassID.LEISTUNGSSCHALTER Then
                    Anschlussort = "-"
                Else
                    Dim zw As Netzeditor.clsZweig = vkObj.Zweig
                    Dim leit = zw.Leitung
                    Dim vonKnoten = StromlaufplanCtrl.GetKnotenBezeichnung(zw, False)
                    Dim nachKnoten = StromlaufplanCtrl.GetLeitungBezeichnung(leit)
                    ' Joins the node and the line designation with ", " only when both are
                    ' non-blank. For example, " K1 " and "L2" give "K1, L2", while "" and "L2"
                    ' give just "L2".
                    Anschlussort = Trim(vonKnoten) & IIf(Trim(vonKnoten) <> "" AndAlso Trim(nachKnoten) <> "", ", ", "") & Trim(nachKnoten)
                End If
                Dim article As String
                Dim technicNumber As String
                ' article and technicNumber are declared without values and receive their contents
                ' from this call.
                vkObj.VerteilerKomponentenlisteDaten(article, technicNumber)
                ' Line breaks are removed from the second name so that it prints on a single row.
                formularDaten.Add(New AufbauplanStuecklisteFormular.Stuecklisteneintrag(vkObj.BMK, Replace(vkObj.Param_Name2, vbCrLf, ""), article, vkObj.GroesseText, technicNumber, Anschlussort) With {
                                                                                            .GruppenBezeichnung = verteilerplan.Bezeichnung,
                                                                                            .GruppenID = verteilerplan.ID})
            End If
        Next

        For Each item In verteilerplan.VAP.Elemente
            If TypeOf item Is AbstractVAPObject Then
                Dim it = CType(item, AbstractVAPObject)

                ' Build-plan elements have no equipment tag or connection point, so both columns
                ' show "-". The class name fills the article column.
                formularDaten.Add(New AufbauplanStuecklisteFormular.Stuecklisteneintrag("-", it.Bezeichnung, it.ClassName, it.GroesseText, it.DatenText, "-") With {
                                  .GruppenBezeichnung = verteilerplan.Bezeichnung,
                                  .GruppenID = verteilerplan.ID})

            End If
        Next
        Return formularDaten
    End Function


    ''' <summary>
    ''' Paginates gruppe.EingangsListe into pages of type T, appending them to FormularListe. A
    ''' running height lastY is compared with the grid space available on the page. At least one
    ''' page is always created, so an empty input list still yields one empty page. Afterwards only
    ''' the pages added by this call are given Formularname, and pages already in the list keep
    ''' their names. Any exception is reported, and False is returned; pages created before the
    ''' failure stay in FormularListe.
    ''' </summary>
    Public Shared Function CreateListenFormulare(Of T As {New, Formularwesen.IListenFormular, Formularwesen.IFormular})(ByVal Gruppe As FormularGruppe, ByVal Formularname As String, ByVal FormularListe As List(Of IFormular)) As Boolean
        Try
            Dim lastY = 0.0R
            Dim groupBegin = False
            Dim pageBeginning = False
            Dim newPage As T = Nothing
            Dim groupBeginIndex As Integer
            ' Marks where this call's pages begin, so that the title loop at the end leaves
            ' earlier pages alone.
            Dim formularAnzahlBisher As Integer = FormularListe.Count
            Dim rowCountOnPage As Integer = 0
            Dim groupCountOnPage As Integer = 0

            ' Erste Seite
            newPage = Activator.CreateInstance(Of T)
            newPage.FormularGruppe = Gruppe
            FormularListe.Add(newPage)

            ' Berechne den verfügbaren Platz für die Datagrids
            Dim availableSpace = Formulare.AvailableDataGridHeight(Gruppe.Format, Gruppe.Ausrichtung, newPage.HasEinspeiseinfo)
            ' pageBeginning holds the decision made while handling the previous row, so the page
            ' break happens before row i is placed.
            For i As Integer = 0 To Gruppe.EingangsListe.Count - 1
                ' Handelt es sich um eine neue Seite? (Index > 0, da sonst ganz am Anfang)
                If pageBeginning Then
                    ' A break can only be decided after a row has been placed, so i is always at
                    ' least 1 here and groupBegin becomes True.
                    groupBegin = i > 0
                    ' Erzeuge eine neue Seite
                    newPage = Activator.CreateInstance(Of T)
                    newPage.FormularGruppe = Gruppe
                    FormularListe.Add(newPage)

                    lastY = 0.0R
                    rowCountOnPage = 0
                    groupCountOnPage = 0
                End If
                ' Sofern nach dem Seitenumbruch eine neue Gruppe begonnen wird, Leerzeichen in der Gruppen-Überschrift entfernen
                If groupBegin Then
                    ' Rows after the break that still belong to the group that was open before it
                    ' get their GruppenBezeichnung cleared. This keeps the caption from repeating
                    ' on the new page. The first row of a different group ends this state.
                    If Netzeditor.GroupableEntry.GruppenGleich(Gruppe.EingangsListe(i), Gruppe.EingangsListe(groupBeginIndex)) Then
                        ' Handelt es sich um die gleiche Gruppe, wie vor dem Seitenumbruch?
                        ' Dann die Gruppe nicht erneut anzeigen
                        Gruppe.EingangsListe(i).GruppenBezeichnung = Nothing
                    Else
                        groupBegin = False
                        ' groupBeginIndex tracks the first row of the current group; it is the
                        ' reference for the comparison after a page break.
                        groupBeginIndex = i
                    End If
                Else
                    groupBeginIndex = i
                End If

                ' Ist es die erste Zeile einer Gruppe? Dann Gruppenüberschrift dazuzählen
                If Not groupBegin AndAlso Not String.IsNullOrEmpty(Gruppe.EingangsListe(i).Gruppe) AndAlso (i = 0 OrElse Not Netzeditor.GroupableEntry.GruppenGleich(Gruppe.EingangsListe(i), Gruppe.EingangsListe(i - 1))) Then
                    ' Erste Zeile
                    lastY += Formulare.GroupHeaderHeight * Gruppe.EingangsListe(i).AnzahlGruppenZeilen
                    ' Header height is counted once per group start, and only for rows with a
                    ' non-empty Gruppe. Continuations after a page break are excluded by the
                    ' groupBegin test.
                    groupCountOnPage += 1
                End If

                ' Dem (alten) Formular die Zeile hinzufügen
                newPage.Ausgabeliste.Add(Gruppe.EingangsListe(i))
                lastY += Formulare.DataGridRowHeight * Gruppe.EingangsListe(i).AnzahlZeilen
                rowCountOnPage += 1

                ' Wenn entweder schon Platz verbraucht wurde, prüfen, ob die nächste Zeile noch auf die Seite passt,
                ' sonst nur prüfen, ob es überhaupt Probleme gibt
                pageBeginning = False
                ' Looks ahead to the next row. Say the space is 100, lastY is 85, headers are 20
                ' and rows are 10: a next row in a new group needs 85+20+10=115>100 and forces a
                ' new page, while a next row in the same group needs 95 and fits.
                If i < Gruppe.EingangsListe.Count - 1 Then
                    ' Wenn der letzte Eintrag und dessen Gruppe der gleiche wie der nächste ist,
                    ' dann ist dort noch keine Gruppen-Header-Zeile dabei
                    If i > 0 AndAlso Not Netzeditor.GroupableEntry.GruppenGleich(Gruppe.EingangsListe(i), Gruppe.EingangsListe(i + 1)) Then
                        pageBeginning = lastY + Formulare.GroupHeaderHeight + Formulare.DataGridRowHeight * Gruppe.EingangsListe(i + 1).AnzahlZeilen > availableSpace
                    Else
                        pageBeginning = lastY + Formulare.DataGridRowHeight * Gruppe.EingangsListe(i + 1).AnzahlZeilen > availableSpace
                    End If
                End If
            Next

            ' Auf allen Seiten den richtigen Titel einstellen
            For index As Integer = formularAnzahlBisher To FormularListe.Count - 1
                ' Every page of this list gets the same title; numbering or splitting is left to
                ' the form types.
                FormularListe(index).FormularName = Formularname
            Next

            Return True
        Catch ex As Exception
            ' Errors are reported through AppError without rethrowing, so callers that ignore the
            ' Boolean receive whatever pages were built so far.
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function


#Region "Hilfsmethoden"

    Private Shared Function getKunde(ByVal Projekt As Netzeditor.clsProjekt) As String
        ' Joins the two client lines with a space; Trim removes that space when one line is empty,
        ' so "A" and "" give "A". Projekt must not be Nothing.
        Return (Projekt.Deckblatt.Auftraggeber1 & " " & Projekt.Deckblatt.Auftraggeber2).Trim
    End Function

    Private Shared Function getAnlageBezeichnung(ByVal Projekt As Netzeditor.clsProjekt) As String
        ' Returns an empty string when no project is open or the project has no installation,
        ' instead of failing.
        If Projekt IsNot Nothing AndAlso Netzeditor.clsProjekt.IsOpen AndAlso Projekt.Anlage IsNot Nothing Then
            Return Projekt.Anlage.Bezeichnung
        Else
            Return ""
        End If
    End Function

    Private Shared Function getListenTitel(ByVal kategorie As String, ByVal Druckbereich As Netzeditor.Druckbereich) As String
        ' Without a print area the category is returned as is. With an area named "EG", "Zweige"
        ' becomes "Zweige (<translated Bereich> EG)".
        If Druckbereich Is Nothing Then Return kategorie
        Return kategorie & " (" & InstromKernel.Anwendung.Translate("Bereich") & " " & Druckbereich.Name & ")"
    End Function

#End Region


End Class
