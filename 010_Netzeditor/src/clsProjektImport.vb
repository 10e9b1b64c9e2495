' Imports a plant's electrical distribution from an XML file into the editor's network model.
' ReadAnlagenListe scans the file for importable plants, or for distributors if it finds no
' plants, and DeckblattSetzen fills the project cover sheet from the chosen entry. AddAnlage then
' builds the network: it opens the cable and consumer databases and walks the chosen element tree
' with XML_Rekursion, which hands circuits, RCDs, distributors, meters and consumers to the
' Einfuegen_ and Konvertiere helpers. After the walk it runs passes over the finished network.
' Element names and attribute readers come from the shared Def object, device and consumer
' matching goes through Associations and the consumer list, and every problem found is logged as a
' warning or hint on the new plant.
Imports System.Windows
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports InstromKernel
Imports InstromKernel.Anwendung

Public Class clsProjektImport
    ''' <summary>
    ''' Set by AddAnlage from its argument; XML_Rekursion reads its CancellationPending after every
    ''' child element, so it must be assigned before any recursion starts.
    ''' </summary>
    Private Worker As BackgroundWorker

    ''' <summary>
    ''' The plant entry currently being imported, assigned at the start of AddAnlage.
    ''' </summary>
    Private ImportAnlage As clsProjektImportAnlage
    ''' <summary>
    ''' Opened by InitVerbraucher for each import and closed in AddAnlage's Finally block;
    ''' MusterVerbraucher reads the default parameters for a matched consumer id from it.
    ''' </summary>
    Private VerbraucherDB As Verbraucher.clsVerbraucherDB
    ''' <summary>
    ''' Consumer catalogue for the network system, passed to VerbraucherListe2 in InitVerbraucher
    ''' and searched by GetVerbraucherId by name, conductor count and protective conductor.
    ''' </summary>
    Private VerbraucherListe As List(Of Verbraucher.clsVerbraucherDB.stcVerbraucher2)
    ''' <summary>
    ''' Identifier and characteristic mappings created by LoadAssociations; GetClassIdAndBauform and
    ''' GetVerbraucherId consult it.
    ''' </summary>
    Private Associations As clsExportImportAssociation

    ''' <summary>
    ''' Target project: AddAnlage replaces its Anlage, DeckblattSetzen writes its cover sheet and
    ''' protocol entries are added to its plant, so it must be set before those calls.
    ''' </summary>
    Public Property Projekt As clsProjekt

    ''' <summary>
    ''' Shared, not per instance: the constructor overwrites it, so creating a second importer
    ''' changes the element names and readers used by every other instance.
    ''' </summary>
    Public Shared Property Def As clsXDoc

    Public Property DateinameQuelle As String
    Public Property NeuesProjekt As Boolean

    ''' <summary>
    ''' Only stores the definition and the path; the file is not read until ReadAnlagenListe.
    ''' </summary>
    Public Sub New(Def As clsXDoc, DateinameQuelle As String)
        clsProjektImport.Def = Def
        Me.DateinameQuelle = DateinameQuelle
    End Sub
    ''' <summary>
    ''' Fallback cable length used by KonvertiereLeitung when an element gives none. The value -1
    ''' means no fallback, which leaves the length at 0 with a warning. The value 0 also triggers
    ''' the placeholder cable when the element has no type or cross-section.
    ''' </summary>
    Public Property DefaultLeitungLaenge As Double
    ''' <summary>
    ''' Forwards to the shared clsNetzBearbeiten.Netz, so every object created through this property
    ''' goes into whichever network is currently set there.
    ''' </summary>
    Public Property Netz As clsNetz
        Get
            Return clsNetzBearbeiten.Netz
        End Get
        Set(value As clsNetz)
            clsNetzBearbeiten.Netz = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a fresh association table from Def and returns its Load result; the conversion
    ''' helpers look up protective devices and consumers in it, so this belongs before AddAnlage.
    ''' </summary>
    Public Function LoadAssociations() As Boolean
        Me.Associations = New clsExportImportAssociation(Def)
        Return Me.Associations.Load
    End Function
    ''' <summary>
    ''' Overload that discards the first customer element and the loaded document.
    ''' </summary>
    Public Function ReadAnlagenListe(ByRef ProjektAnlagenListe As ObjectModel.ObservableCollection(Of clsProjektImportAnlage)) As Boolean
        Dim xFirstCustomer As XElement = Nothing
        Dim xd As XDocument = Nothing

        Return ReadAnlagenListe(ProjektAnlagenListe, xFirstCustomer, xd)
    End Function
    ''' <summary>
    ''' Builds the list of selectable plants. With customer elements, each child of a customer is
    ''' either a plant (no project) or a project whose direct plant children are taken; without
    ''' customers, the same test is applied to the document's root element. If nothing matched,
    ''' every distributor element at any depth becomes an entry. Any exception, including a missing
    ''' or malformed file, is reported through SyviNor.AppError.Message and yields False.
    ''' </summary>
    Public Function ReadAnlagenListe(ByRef ProjektAnlagenListe As ObjectModel.ObservableCollection(Of clsProjektImportAnlage), ByRef xFirstCustomer As XElement, ByRef xd As XDocument) As Boolean
        Try
            xd = XDocument.Load(Me.DateinameQuelle)

            ProjektAnlagenListe = New ObjectModel.ObservableCollection(Of clsProjektImportAnlage)
            Dim eKunden = From x In xd.Descendants(Def.Element_Kunde)
            If eKunden.Count > 0 Then
                xFirstCustomer = eKunden.ElementAtOrDefault(0)

                For Each Kunde As XElement In eKunden
                    For Each Projekt As XElement In Kunde.Elements
                        ' Customer children that are not plants are treated as projects and only
                        ' their direct plant children count, so plants nested deeper are not
                        ' listed.
                        If Projekt.Name.ToString = Def.Element_Anlage Then
                            ProjektAnlagenListe.Add(New clsProjektImportAnlage With {.xk = Kunde, .xp = Nothing, .xa = Projekt})
                        Else
                            For Each Anlage As XElement In Projekt.Elements
                                If Anlage.Name.ToString = Def.Element_Anlage Then
                                    ProjektAnlagenListe.Add(New clsProjektImportAnlage With {.xk = Kunde, .xp = Projekt, .xa = Anlage})
                                End If
                            Next
                        End If
                    Next
                Next
            Else
                xFirstCustomer = Nothing

                ' XDocument.Elements yields only the root element, so this loop runs once: the
                ' root is either the plant itself or a container whose direct plant children are
                ' listed.
                For Each Projekt As XElement In xd.Elements
                    If Projekt.Name.ToString = Def.Element_Anlage Then
                        ProjektAnlagenListe.Add(New clsProjektImportAnlage With {.xk = Nothing, .xp = Nothing, .xa = Projekt})
                    Else
                        For Each Anlage As XElement In Projekt.Elements
                            If Anlage.Name.ToString = Def.Element_Anlage Then
                                ProjektAnlagenListe.Add(New clsProjektImportAnlage With {.xk = Nothing, .xp = Projekt, .xa = Anlage})
                            End If
                        Next
                    End If
                Next
            End If

            ' Fallback for files without plant elements: distributors at any depth are offered, so
            ' a nested distributor appears as its own entry and also inside its parent's tree.
            If ProjektAnlagenListe.Count = 0 Then
                Dim VerteilerListe = From x In xd.Descendants(Def.Element_Verteiler)
                If VerteilerListe.Count > 0 Then
                    For Each Verteiler As XElement In VerteilerListe
                        ProjektAnlagenListe.Add(New clsProjektImportAnlage With {.xk = Nothing, .xp = Nothing, .xa = Verteiler})
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the project's cover sheet from the chosen entry. The customer line joins Kunden_id and
    ''' Kunde, e.g. id 12 and customer "Nord" give "id=12 Nord"; without a customer both lines are
    ''' cleared. Without a project element, the project name falls back to the source file name
    ''' without extension. The responsible person and location are written only for types other than
    ''' GMC_Profitest, so for that type any earlier values remain.
    ''' </summary>
    Public Sub DeckblattSetzen(ProjektImportAnlage As clsProjektImportAnlage)
        Dim Deckblatt As clsDeckblatt = Projekt.Deckblatt
        With ProjektImportAnlage
            If .xk IsNot Nothing Then
                Deckblatt.Auftraggeber1 = "id=" & .Kunden_id & " " & .Kunde
                Deckblatt.Auftraggeber2 = Def.GetAdresse(.xk)
            Else
                Deckblatt.Auftraggeber1 = ""
                Deckblatt.Auftraggeber2 = ""
            End If
            If .xp IsNot Nothing Then
                Deckblatt.Projektname = clsXDoc.GetAttributeString(.xp, Def.Property_Name1, Nothing)
                Deckblatt.Projektnummer = .Projekt_id
            Else
                Deckblatt.Projektname = IO.Path.GetFileNameWithoutExtension(Me.DateinameQuelle)
                Deckblatt.Projektnummer = ""
            End If
            If Def.Typ <> enmXML_Typ.GMC_Profitest Then
                If .xp IsNot Nothing Then
                    Deckblatt.Verantwortlich = clsXDoc.GetAttributeString(.xp, "Nominated_Person", Nothing)
                    Deckblatt.Installationsort = Def.GetAdresse(.xp)
                Else
                    Deckblatt.Verantwortlich = ""
                    Deckblatt.Installationsort = ""
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Imports one plant into the network and returns the first error instead of throwing; Nothing
    ''' means success. The new clsAnlage must exist before any warning is logged, the cable database
    ''' and consumer list must be ready before the tree walk, and the RCBO merge and the position
    ''' pass run only on the finished tree. Objects are created and connected through the Netz
    ''' property, while the root distribution and the Gewerbe flag are set on the argument, so the
    ''' argument is expected to be that same network.
    ''' </summary>
    Public Function AddAnlage(Worker As BackgroundWorker, ImportAnlage As clsProjektImportAnlage, Netz As clsNetz) As Exception
        Try
            Dim err As Exception = Nothing

            ImportAnlage.Status = Translate("in Bearbeitung")

            Me.Worker = Worker
            Me.ImportAnlage = ImportAnlage

            With Me.Projekt
                Dim anlage As New clsAnlage With {.AnlagenID = 0, .ProjektID = 0}
                anlage.Bezeichnung = ImportAnlage.AnlageZiel
                anlage.Erstellt = Now
                anlage.Gespeichert = DateTime.Now
                anlage.ImportQuelleProjekt = ImportAnlage.ProjektGebaeude
                anlage.ImportQuelleVerteiler = ImportAnlage.VerteilerEbene1
                ' Left cuts the assembled comment to at most 255 characters, so long file, project
                ' or plant names can truncate its last lines.
                anlage.Kommentar = Left(Translate("Importiert von ") &
                                         Def.MeineBezeichnung & vbNewLine &
                                         Translate("Quelle") & ": " & IO.Path.GetFileName(Me.DateinameQuelle) & vbNewLine &
                                         Def.Bezeichnung_Projekt & ": " & ImportAnlage.ProjektGebaeude & vbNewLine &
                                         Def.Bezeichnung_Anlage & ": " & ImportAnlage.VerteilerEbene1, 255)
                .Anlage = anlage
            End With
            If Anwendung.KannGewerbebau Then
                'Wenn die Kommanline den Gerwerbe-Parameter hat, wird die Anlage als Gewerbeanlage deklariert und die Ausgansverteilung wird als Verteilung für Installationsleitungen definiert
                Netz.Anlage.Gewerbe = True
            End If

            ' If the cable database cannot be opened, no consumer list is loaded and the returned
            ' exception carries the translated message.
            If clsProjektDB.OpenKabelDB() Then
                err = InitVerbraucher(Netz.Param_NetzSystem)
                If err Is Nothing Then
                    ' Protocol numbering restarts for each imported plant.
                    Me.ProtokollEintragNr = 0
                    ' The root distribution takes the plant id as both its import id and its name.
                    Netz.VerteilungOut.Param_ImportExportId = ImportAnlage.Anlagen_id
                    Netz.VerteilungOut.Param_Name = Netz.VerteilungOut.Param_ImportExportId
                    Netz.VerteilungOut.Param_Kommentar = Def.GetKommentar(ImportAnlage.xa)
                    ' Recursion starts at the plant element itself, so the plant's children are
                    ' attached to the root distribution.
                    err = XML_Rekursion(ImportAnlage.xa, Netz.VerteilungOut)
                End If
            Else
                err = New Exception(Translate("Die Kabeldatenbank kann nicht geöffnet werden."))
            End If
            ' Only GMC_Profitest files get the RCBO pass, which folds a separate miniature breaker
            ' into the combined device of the same branch.
            If err Is Nothing AndAlso Def.Typ = enmXML_Typ.GMC_Profitest Then
                err = RCBO_Pruefen()
            End If
            If err Is Nothing Then
                ' Runs last so the target positions recorded during conversion are applied to the
                ' final object order of each branch.
                err = ZweigpositionenSetzen()
            End If
            Return err

        Catch ex As Exception
            Return ex
        Finally
            ' Both databases are closed on every exit, including errors and cancellation.
            If VerbraucherDB IsNot Nothing Then VerbraucherDB.Close()
            clsProjektDB.CloseKabelDB()
        End Try
    End Function
    ''' <summary>
    ''' Opens the consumer database from the application settings with language "DE" and loads the
    ''' consumer list for the network system. The result of VerbraucherListe2 is returned as the
    ''' error, and a constructor failure is returned rather than thrown.
    ''' </summary>
    Private Function InitVerbraucher(Netzsystem As String) As Exception
        Try
            Me.VerbraucherDB = New Verbraucher.clsVerbraucherDB(Anwendung.VerbraucherDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, "DE", True)
            Return VerbraucherDB.VerbraucherListe2(Netzsystem, VerbraucherListe)
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Walks the direct children of xv and hands each one to a handler by element name, adding the
    ''' results below Verteilung_in. A circuit that IstDummyCircuit flags and whose children are all
    ''' consumers gets no branch: its children are processed in the current distribution, so such a
    ''' placeholder with two lamps connects both lamps directly. An RCD gets Einziger True when it
    ''' is the only child of a circuit. The loop stops at the first error or when cancellation is
    ''' pending, and cancellation returns Nothing, not an error.
    ''' </summary>
    Private Function XML_Rekursion(xv As XElement, Verteilung_in As clsVerteilung) As Exception
        Try
            Dim err As Exception = Nothing

            ' Set to False for every circuit; only a dummy circuit with nothing but consumer
            ' children leaves it True.
            Dim leer As Boolean = True
            For Each x As XElement In xv.Elements
                If x.Name.ToString = Def.Element_Stromkreis Then
                    leer = False
                    If IstDummyCircuit(x) Then
                        leer = True
                        For Each v As XElement In x.Elements
                            If v.Name.ToString <> Def.Element_Verbraucher Then
                                leer = False
                                Exit For
                            End If
                        Next
                    End If
                    If leer Then
                        err = XML_Rekursion(x, Verteilung_in)
                    Else
                        err = Einfuegen_Stromkreis(x, Verteilung_in, Translate("Stromkreis"))
                    End If
                ElseIf x.Name.ToString = Def.Element_RCD Then
                    err = Einfuegen_RCD(x, Verteilung_in, xv.Elements.Count = 1 AndAlso xv.Name.ToString = Def.Element_Stromkreis)
                ElseIf x.Name.ToString = Def.Element_Verteiler Then
                    err = Einfuegen_Verteiler(x, Verteilung_in)
                ElseIf x.Name.ToString = Def.Element_Verbraucher Then
                    ' A fresh Nothing is passed for every consumer element, so
                    ' KonvertiereVerbraucher creates a new consumer each time from here.
                    Dim v As clsVerbraucher = Nothing
                    KonvertiereVerbraucher(xv, x, Verteilung_in, v)
                ElseIf x.Name.ToString = Def.Element_Zaehler Then
                    err = Einfuegen_Zaehler(x, Verteilung_in)
                ElseIf x.Name.ToString = "MACHINE" Then
                    err = Einfuegen_Stromkreis(x, Verteilung_in, Translate("Maschine"))
                End If
                If err IsNot Nothing OrElse Worker.CancellationPending Then Exit For
            Next

            Return err

        Catch ex As Exception
            Return ex
        End Try
    End Function

#Region "Einfügen von Objekten in die Datenstruktur"
    ''' <summary>
    ''' Adds one circuit element, either by merging its protective device into the branch that
    ''' already feeds Verteilung_in or by attaching a new branch. It then recurses into the
    ''' circuit's children below that branch's output. A merge needs an incoming branch, the circuit
    ''' must be the only non-meter child of its parent, it must have no cable length, and every
    ''' converted object must be allowed in that branch.
    ''' </summary>
    Private Function Einfuegen_Stromkreis(x As XElement, Verteilung_in As clsVerteilung, Herkunft As String) As Exception
        Try
            Dim neueZweig As clsZweig = Nothing
            Dim vorhandeneZweig As clsZweig = Nothing

            Dim ocp As clsObjekt = Nothing
            Dim sonstig As clsObjekt = Nothing
            Dim unknownOCP As Boolean
            KonvertiereSchutzorgan(x, ocp, sonstig, unknownOCP, False)

            Dim anhaengen As Boolean =
                    Verteilung_in.In_Objekt IsNot Nothing AndAlso
                    TypeOf Verteilung_in.In_Objekt Is clsZweig AndAlso
                    AnzahlUnterelemente(x.Parent) = 1

            If anhaengen Then
                ' A missing length (NaN) counts as zero; any real length means a separate cable
                ' and therefore a new branch.
                Dim length As Double = Def.GetLeitungsLaenge(x)
                anhaengen = (Double.IsNaN(length) OrElse length = 0)
            End If
            If anhaengen Then
                vorhandeneZweig = Verteilung_in.In_Objekt
                ' Both converted objects must be allowed in the existing branch; if either is not,
                ' the whole circuit gets a new branch.
                If sonstig IsNot Nothing AndAlso Not vorhandeneZweig.ObjektZulaessig(sonstig.ClassID) Then anhaengen = False
                If ocp IsNot Nothing AndAlso Not vorhandeneZweig.ObjektZulaessig(ocp.ClassID) Then anhaengen = False
            End If

            If anhaengen Then
                neueZweig = vorhandeneZweig

                If ocp IsNot Nothing AndAlso vorhandeneZweig.ObjektZulaessig(ocp.ClassID) Then
                    EinfuegenSonstig(vorhandeneZweig, ocp)
                    ' The merged object's XML position is replaced by AnzahlObjekte - 1, the count
                    ' after insertion minus one, e.g. 2 when it becomes the third object, and
                    ' ZweigpositionenSetzen later applies that position.
                    ocp.SollPositionImZweig = CShort(vorhandeneZweig.AnzahlObjekte - 1)
                End If
                If sonstig IsNot Nothing AndAlso vorhandeneZweig.ObjektZulaessig(sonstig.ClassID) Then
                    EinfuegenSonstig(vorhandeneZweig, sonstig)
                    sonstig.SollPositionImZweig = CShort(vorhandeneZweig.AnzahlObjekte - 1)
                End If
            Else
                neueZweig = ZweigAnschliessen(Verteilung_in, clsDef.enmClassID.Zweig)

                ' A trailing conductor suffix is stripped from the name, so "F3,PE" becomes "F3".
                neueZweig.Param_Name = RemoveVerschaltung(Def.GetName(x, False))
                neueZweig.Param_ImportExportId = Def.GetID(x)
                neueZweig.Param_CadObjectId = Def.GetCadObjectId(x)
                neueZweig.Param_ArticleId = Def.GetArticleId(x)

                ' The warning is attached to the new branch because no device object exists for
                ' the unresolved characteristic.
                If unknownOCP Then
                    WarnungHinzufuegen(neueZweig, x, False, String.Format("Schutzorgan kann nicht eingefügt werden (unbekannte Charakteristik)"))
                End If

                If ocp IsNot Nothing Then
                    EinfuegenSchutzorgang(x, neueZweig, ocp)
                    SetAnzahlPole(x, ocp)
                End If
                If sonstig IsNot Nothing Then
                    EinfuegenSonstig(neueZweig, sonstig)
                End If

                ' The connection is set before KonvertiereLeitung, which chooses the cable type by
                ' the branch's operating mode and conductor count.
                SetZweigVerschaltung(x, neueZweig)
                KonvertiereLeitung(x, neueZweig)

                ' The output distribution takes the branch's import id as its name and id, and the
                ' circuit's CAD and article ids.
                neueZweig.Out_Verteilung.Param_Name = neueZweig.Param_ImportExportId
                neueZweig.Out_Verteilung.Param_ImportExportId = neueZweig.Param_ImportExportId
                neueZweig.Out_Verteilung.Param_CadObjectId = Def.GetCadObjectId(x)
                neueZweig.Out_Verteilung.Param_ArticleId = Def.GetArticleId(x)
                neueZweig.Out_Verteilung.Param_Kommentar = Herkunft
            End If

            ' Runs in both cases; after a merge, the children go below the existing branch's
            ' output distribution.
            Return XML_Rekursion(x, neueZweig.Out_Verteilung)

        Catch ex As Exception
            Return ex
        End Try
    End Function
    ''' <summary>
    ''' Für Stromkreise, Die einen doppelten Namen mit einem Zusatz wie ",N,PE" haben: Hier wird der Zusatz entfernt 
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    Private Function RemoveVerschaltung(Name As String) As String
        'Format: Zweiger,N,PE , L2/L3  usw Entfernen
        If Right(Name, 5) = ",N,PE" Then
            ' Only names ending in ",N,PE", ",PEN" or ",PE" are changed; after that, ",L3", ",L2"
            ' and a bare L1, L2 or L3 are stripped in that order. Example: "X1 L1,L2,L3,N,PE"
            ' loses ",N,PE", ",L3", ",L2" and "L1" and ends as "X1 " with the space kept.
            Name = Mid(Name, 1, Len(Name) - 5)
        ElseIf Right(Name, 4) = ",PEN" Then
            Name = Mid(Name, 1, Len(Name) - 4)
        ElseIf Right(Name, 3) = ",PE" Then
            Name = Mid(Name, 1, Len(Name) - 3)
        Else
            Return Name
        End If
        If Right(Name, 3) = ",L3" Then Name = Mid(Name, 1, Len(Name) - 3)
        If Right(Name, 3) = ",L2" Then Name = Mid(Name, 1, Len(Name) - 3)

        ' The bare checks run one after another, so "AL2L1,PE" becomes "AL2L1", then "AL2", then
        ' "A".
        If Right(Name, 2) = "L1" Then Name = Mid(Name, 1, Len(Name) - 2)
        If Right(Name, 2) = "L2" Then Name = Mid(Name, 1, Len(Name) - 2)
        If Right(Name, 2) = "L3" Then Name = Mid(Name, 1, Len(Name) - 2)

        Return Name
    End Function
    ''' <summary>
    ''' Anzahl der Unterelemente, die keine Max-Zähler sind
    ''' </summary>
    ''' <param name="xv"></param>
    ''' <returns></returns>
    Private Function AnzahlUnterelemente(xv As XElement) As Integer
        ' Meter elements are not counted, so a circuit next to a meter still counts as the only
        ' child for the merge test in Einfuegen_Stromkreis.
        Dim anz As Integer = 0

        For Each x As XElement In xv.Elements
            If x.Name.ToString <> Def.Element_Zaehler Then anz += 1
        Next

        Return anz
    End Function
    ''' <summary>
    ''' A meter opens no new level: it is attached to the incoming branch, and its children stay in
    ''' the same distribution.
    ''' </summary>
    Private Function Einfuegen_Zaehler(x As XElement, Verteilung_in As clsVerteilung) As Exception
        Try
            KonvertiereZaehler(x, Verteilung_in)
            Return XML_Rekursion(x, Verteilung_in)

        Catch ex As Exception
            Return ex
        End Try
    End Function
    ''' <summary>
    ''' Builds the branch for an RCD element. When the element carries no overcurrent device, is the
    ''' only child of a circuit, and that circuit's branch has zero cable length, the RCD joins that
    ''' existing branch by jumping to RCD_Prüfen. A single circuit child is folded into the same
    ''' branch: its device, other object, connection and cable are taken over, and recursion
    ''' continues with the circuit's children. If the circuit's device is not allowed in the branch,
    ''' the circuit goes through normal recursion and becomes its own branch.
    ''' </summary>
    Private Function Einfuegen_RCD(x As XElement, Verteilung_in As clsVerteilung, Einziger As Boolean) As Exception
        Try
            Dim err As Exception
            Dim gefunden As Boolean
            Dim Zweig As clsZweig = Nothing

            '-----------------------------------------------------------
            'RCD herausholen (ggf. mit PEN-Sicherung)

            Dim newFI As clsObjekt = Nothing
            Dim newOCP As clsObjekt = Nothing
            Dim newSonstigOCP As clsObjekt = Nothing
            Dim newSonstig As clsObjekt = Nothing
            Dim unknownOCP As Boolean
            ' True as the last argument: this first pass collects any overcurrent device carried
            ' by the RCD element; KonvertiereRCD then reads the same element with False for the
            ' residual-current part.
            KonvertiereSchutzorgan(x, newOCP, newSonstigOCP, unknownOCP, True)

            If newOCP Is Nothing AndAlso newSonstigOCP Is Nothing Then
                If Einziger Then
                    ' Get_ConnectionIN supplies the branch feeding Verteilung_in; it is reused
                    ' only if it exists and its cable length is 0.
                    gefunden = Verteilung_in.Get_ConnectionIN(Zweig)
                    If gefunden AndAlso Zweig.Leitung.Param_Laenge = 0 Then
                        GoTo RCD_Prüfen
                    End If
                End If
            End If

            Zweig = ZweigAnschliessen(Verteilung_in, clsDef.enmClassID.Zweig)
            Zweig.Param_Name = RemoveVerschaltung(Def.GetName(x, False))
            Zweig.Param_ImportExportId = Def.GetID(x)
            Zweig.Param_CadObjectId = Def.GetCadObjectId(x)
            Zweig.Param_ArticleId = Def.GetArticleId(x)
RCD_Prüfen:
            If unknownOCP Then
                WarnungHinzufuegen(Zweig, x, True, String.Format("Schutzorgan kann nicht eingefügt werden (unbekannte Charakteristik)"))
            End If

            KonvertiereRCD(x, Zweig, newFI, newSonstig)

            If newFI IsNot Nothing Then
                EinfuegenSchutzorgang(x, Zweig, newFI)
                SetAnzahlPole(x, newFI)
            End If
            If newOCP IsNot Nothing Then
                EinfuegenSchutzorgang(x, Zweig, newOCP)
                SetAnzahlPole(x, newOCP)
            End If

            If newSonstigOCP IsNot Nothing Then
                EinfuegenSonstig(Zweig, newSonstigOCP)
            End If
            If newSonstig IsNot Nothing Then
                ' Avoids a second object of the same class when both conversions produced an
                ' additional object of one type.
                If newSonstigOCP Is Nothing OrElse newSonstigOCP.ClassID <> newSonstig.ClassID Then
                    EinfuegenSonstig(Zweig, newSonstig)
                End If
            End If

            '-----------------------------------------------------------
            'wenn das letzte Element unter dem RCD ein Stromkreis ist, gleich mit einfügen (ggf. PEN in N-PE auflösen?????)
            'Achtung!!!!!! In der Verschaltung was ändern

            Dim xs As XElement = Nothing

            ' Only an RCD whose only child is a circuit qualifies; meters count as children here,
            ' unlike in AnzahlUnterelemente.
            If x.Elements.Count = 1 AndAlso x.Elements.ElementAt(0).Name = Def.Element_Stromkreis Then
                xs = x.Elements.ElementAt(0)

                'OCP herausholen 
                Dim OCP As clsObjekt = Nothing
                Dim sonstig As clsObjekt = Nothing
                KonvertiereSchutzorgan(xs, OCP, sonstig, unknownOCP, False)

                If unknownOCP Then
                    WarnungHinzufuegen(Zweig, xs, False, String.Format("Schutzorgan kann nicht eingefügt werden (unbekannte Charakteristik)"))
                End If

                If OCP IsNot Nothing Then
                    If Zweig.ObjektZulaessig(OCP.ClassID) Then
                        ' The RCD element x is passed, so protocol entries name the RCD and the
                        ' hasNShutdown attribute is read from the RCD, not from the circuit.
                        EinfuegenSchutzorgang(x, Zweig, OCP)
                        SetAnzahlPole(x, OCP)
                    Else
                        ' Clearing xs sends the circuit back through normal recursion below the
                        ' RCD, where it gets its own branch.
                        xs = Nothing
                    End If
                End If
                If xs IsNot Nothing Then
                    If sonstig IsNot Nothing Then
                        EinfuegenSonstig(Zweig, sonstig)
                    End If
                    SetZweigVerschaltung(xs, Zweig)
                    KonvertiereLeitung(xs, Zweig)
                End If
            End If

            ' Without a folded circuit no cable was read, so the branch cable type is set to the
            ' placeholder "NYM-J 5x".
            If xs Is Nothing Then Zweig.Leitung.Param_BauartID = "NYM-J 5x"

            Zweig.Out_Verteilung.Param_Name = Zweig.Param_ImportExportId
            Zweig.Out_Verteilung.Param_ImportExportId = Zweig.Param_ImportExportId
            Zweig.Out_Verteilung.Param_CadObjectId = Zweig.Param_CadObjectId
            Zweig.Out_Verteilung.Param_ArticleId = Zweig.Param_ArticleId

            If xs Is Nothing Then
                err = XML_Rekursion(x, Zweig.Out_Verteilung)
            Else
                err = XML_Rekursion(xs, Zweig.Out_Verteilung)
            End If

            ' When the connection did not come from the XML, it is taken from the outlets built
            ' downstream, so this must follow the recursion that creates them.
            If err Is Nothing AndAlso Not Zweig.VerschaltungDefiniert Then
                VerschaltungUebernehmen_dahinter(Zweig)
            End If
            Return err

        Catch ex As Exception
            Return ex
        End Try
    End Function
    ''' <summary>
    ''' Distributor elements create no new node; their children are added to the same distribution.
    ''' Name and id are written before and again after the recursion because nested distributor
    ''' elements write into this same object; on success, the outer element's id ends up on it.
    ''' </summary>
    Private Function Einfuegen_Verteiler(x As XElement, Verteilung As clsVerteilung) As Exception
        Try
            Me.SetVerteilerAttributte(x, Verteilung)

            Dim ex As Exception = XML_Rekursion(x, Verteilung)
            If ex Is Nothing Then
                Verteilung.Param_Name = Def.GetID(x)
                Verteilung.Param_ImportExportId = Verteilung.Param_Name
            End If

            Return ex

        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Creates a branch of the given class and connects it at terminal Anzahl_Out of Verteilung_in,
    ''' inserting an outlet first when IstKlemmeFrei reports that terminal as taken. It then
    ''' connects a new distribution at the branch's terminal 1. Any failure throws, and the calling
    ''' Einfuegen_ functions turn it into a returned exception.
    ''' </summary>
    Private Function ZweigAnschliessen(Verteilung_in As clsVerteilung, Parameter As Object) As clsZweig
        Dim newVerteilung As clsVerteilung = Nothing
        Dim Zweig As clsZweig = clsNetzBearbeiten.CreateZweig(Parameter)

        If Not Verteilung_in.IstKlemmeFrei(Verteilung_in.Anzahl_Out) Then
            Verteilung_in.InsertAbgang(-1)
        End If
        Dim Klemme As Short = Verteilung_in.Anzahl_Out
        If Not Netz.Connect(Verteilung_in, Zweig, Klemme) Then
            Throw New Exception(clsETNetz.ConnectErrorText(Zweig.ClassID))
        End If

        newVerteilung = Netz.CreateObjekt(clsDef.enmClassID.Verteilung, "", -1)
        If newVerteilung Is Nothing Then
            Throw New Exception(clsETNetz.CreateObjectErrorText(clsDef.enmClassID.Verteilung))
        Else
            If Not Netz.Connect(Zweig, newVerteilung, 1) Then
                Throw New Exception(clsETNetz.ConnectErrorText(newVerteilung.ClassID))
            End If
        End If

        Return Zweig
    End Function
    ''' <summary>
    ''' A rejected device is not inserted but logged as a warning under its import id.
    ''' </summary>
    Private Sub EinfuegenSchutzorgang(x As XElement, Zweig As clsZweig, Schutzorgan As clsObjekt)
        If Zweig.ObjektZulaessig(Schutzorgan.ClassID) Then
            Zweig.SetObjekt(Schutzorgan, -1)
        Else
            WarnungHinzufuegen(Schutzorgan, x, False, String.Format(Translate("Schutzorgang mit id={0} kann hier nicht eingefügt werden!"), Schutzorgan.Param_ImportExportId))
        End If
    End Sub
    ''' <summary>
    ''' Unlike EinfuegenSchutzorgang there is no permission check here; the caller decides.
    ''' </summary>
    Private Sub EinfuegenSonstig(Zweig As clsZweig, Sonstig As clsObjekt)
        Zweig.SetObjekt(Sonstig, -1)
    End Sub
    ''' <summary>
    ''' Derives a branch's connection from its output distribution: phase flags are combined with Or
    ''' over all outlets, and PEN is copied from the outlet needing the most conductors. Exactly two
    ''' phases are widened to three, e.g. outlets on L1 and on L2 give L1|L2|L3. If there are no
    ''' outlets or none needs a conductor, i_anz1 stays -1 and nothing changes.
    ''' </summary>
    Private Sub VerschaltungUebernehmen_dahinter(Zweig As clsZweig)
        Dim anz1 As Integer = 0
        Dim anz2 As Integer
        Dim i_anz1 As Integer = -1
        Dim newLeiter As clsVerschaltung.LeiterFlags = 0

        For i As Integer = 0 To Zweig.Out_Verteilung.Anzahl_Out - 1
            anz2 = Zweig.Out_Verteilung.GetVerschaltungAbgang(i).AnzahlNotwendigerLeiter
            newLeiter = newLeiter Or Zweig.Out_Verteilung.GetVerschaltungAbgang(i).Param_Leiter
            If anz2 > anz1 Then
                anz1 = anz2
                i_anz1 = i
            End If
        Next
        If i_anz1 >= 0 Then
            With Zweig.Out_Verteilung.GetVerschaltungAbgang(i_anz1)
                If clsVerschaltung.AnzahlLeiter(newLeiter) = 2 Then newLeiter = clsVerschaltung.LeiterFlags.L1 Or clsVerschaltung.LeiterFlags.L2 Or clsVerschaltung.LeiterFlags.L3

                Zweig.Verschaltung.Param_Leiter = newLeiter
                Zweig.Verschaltung.Param_PEN = .Param_PEN
            End With
        End If
    End Sub

    ''' <summary>
    ''' Name and import id both come from the element's id.
    ''' </summary>
    Private Sub SetVerteilerAttributte(xv As XElement, Verteilung As clsVerteilung)
        Verteilung.Param_ImportExportId = Def.GetID(xv)
        Verteilung.Param_Name = Verteilung.Param_ImportExportId
    End Sub
#End Region

    ''' <summary>
    ''' Converts the protective data of xc into a device (Schutzorgan) and possibly an additional
    ''' non-protective object (Sonstig); the ocp flag is passed to every Def reader. With neither
    ''' identifier nor characteristic nothing is created, and WarnungSchutzorgan flags a rated
    ''' current above 0 that has no device. When the resolved class is not a protective class, that
    ''' class becomes the Sonstig object, and the characteristic alone, without identifier, is
    ''' resolved again for the device.
    ''' </summary>
    Private Sub KonvertiereSchutzorgan(xc As XElement, ByRef Schutzorgan As clsObjekt, ByRef Sonstig As clsObjekt, ByRef WarnungSchutzorgan As Boolean, ocp As Boolean)
        Dim Identifier As String = Def.GetIdentifier(xc, ocp)
        Dim Charakteristik As String = Def.GetCharakteristik(xc, ocp)
        Dim Charakteristik2 As String
        Dim Nennstrom As Double = Def.GetNennstrom(xc, ocp)

        Dim NeueInstallation As Boolean = False
        Sonstig = Nothing
        Schutzorgan = Nothing
        WarnungSchutzorgan = False

        If String.IsNullOrEmpty(Identifier) AndAlso String.IsNullOrEmpty(Charakteristik) Then
            '---------------------------------------------------------------------
            'kein Schutzorgan definiert
            If Nennstrom > 0 Then
                WarnungSchutzorgan = True
            End If
        Else
            '---------------------------------------------------------------------
            'Schutzorgan

            Dim Sonst As clsDef.enmClassID = clsDef.enmClassID.unbekannt

            Dim Bauform As String
            Dim Typ As String
            Dim Name As String
            If Def.Typ = enmXML_Typ.GMC_Profitest Then
                Name = Def.GetName(xc, ocp)
            Else
                Name = Def.GetText(xc, ocp)
            End If

            Dim ClassID As clsDef.enmClassID
            ' GetClassIdAndBauform splits and normalizes Charakteristik in place and fills
            ' Charakteristik2; an unrecognized pair still yields the default class Sicherung_F.
            NeueInstallation = GetClassIdAndBauform(Identifier, Charakteristik, Charakteristik2, ClassID, Bauform, Typ, clsDef.enmClassID.Sicherung_F)
            If ClassID Then
                If clsETNetz.IstSchutzorgan(ClassID) Then
                    NeueInstallation = True
                Else
                    Sonst = ClassID
                    ClassID = clsDef.enmClassID.unbekannt
                    Dim Identifier_ As String = ""
                    ' This second lookup's result decides whether a device is created: only a
                    ' recognized characteristic produces one, so an unknown characteristic leaves
                    ' only the Sonstig object.
                    NeueInstallation = GetClassIdAndBauform(Identifier_, Charakteristik, Charakteristik2, ClassID, Bauform, Typ, clsDef.enmClassID.Sicherung_F)
                End If

                If NeueInstallation Then
                    'OCP
                    Schutzorgan = clsNetzBearbeiten.Netz.CreateObjekt(ClassID, Name, -1)
                    ' The XML position is stored as target position and applied later by
                    ' ZweigpositionenSetzen.
                    Schutzorgan.SollPositionImZweig = CShort(Def.GetPosition(xc, ocp))
                    Schutzorgan.Param_Kommentar = Def.GetObjektKommentar(xc, Name)
                    Schutzorgan.Param_ImportExportId = Def.GetID(xc)
                    Schutzorgan.Param_CadObjectId = Def.GetCadObjectId(xc)
                    Schutzorgan.Param_ArticleId = Def.GetArticleId(xc)
                    If Def.Typ <> enmXML_Typ.GMC_Profitest Then
                        ' Types other than GMC_Profitest also get the element name as BMK on the
                        ' device.
                        CType(Schutzorgan, VerteilerObjekt).BMK = Def.GetName(xc, False)
                    End If

                    ' Type-specific setup; other device classes get no further settings here.
                    If TypeOf Schutzorgan Is clsSicherung Then
                        EinfuegenSicherung(Schutzorgan, xc, ocp, Nennstrom, Identifier, Bauform, Typ, Charakteristik)
                    ElseIf TypeOf Schutzorgan Is clsLeistungsschalter Then
                        EinfuegenLeistungsschalter(Schutzorgan, xc, ocp, Nennstrom, Charakteristik)
                    ElseIf TypeOf Schutzorgan Is clsMotorschutz Then
                        EinfuegenMotorschutz(Schutzorgan, xc, ocp, Nennstrom, Charakteristik2)
                    End If
                End If

                If Sonst Then
                    Sonstig = clsNetzBearbeiten.Netz.CreateObjekt(Sonst, Name, -1)
                    Sonstig.SollPositionImZweig = CShort(Def.GetPosition(xc, ocp))
                    Sonstig.Param_Kommentar = Def.GetObjektKommentar(xc, Name)
                    ' The ids go to the Sonstig object only when no device was created, so they
                    ' are never given to both.
                    If Not NeueInstallation Then
                        Sonstig.Param_ImportExportId = Def.GetID(xc)
                        Sonstig.Param_CadObjectId = Def.GetCadObjectId(xc)
                        Sonstig.Param_ArticleId = Def.GetArticleId(xc)
                    End If
                    If Def.Typ <> enmXML_Typ.GMC_Profitest AndAlso TypeOf Sonstig Is VerteilerObjekt Then CType(Sonstig, VerteilerObjekt).BMK = Def.GetName(xc, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the parameters of a fuse-type device. For RCD classes the two currents depend on the
    ''' class: Sicherung_LSFI keeps Nennstrom as the main value and the residual current as the
    ''' second value, and Sicherung_FI stores them the other way round. For example, Nennstrom 40
    ''' and residual 0.03 on an FI give Param_Nennstrom 0.03 and Param_Nennstrom2 40. For other
    ''' classes a fuse id is looked up in the protection service. Missing values only produce
    ''' warnings.
    ''' </summary>
    Private Sub EinfuegenSicherung(Sicherung As clsSicherung, xc As XElement, ocp As Boolean, Nennstrom As Double, Identifier As String, Bauform As String, Typ As String, Charakteristik As String)
        With Sicherung
            ' Defaults come first, so the lines below override only what the XML provides.
            .SetDefaultParameter()

            If .ClassID = clsDef.enmClassID.Sicherung_LSFI OrElse .ClassID = clsDef.enmClassID.Sicherung_FI Then
                If .ClassID = clsDef.enmClassID.Sicherung_LSFI AndAlso Not String.IsNullOrEmpty(Charakteristik) Then
                    .Param_Charakteristik = Charakteristik
                End If
                If String.IsNullOrEmpty(Typ) Then
                    .Param_Typ = Def.GetTyp(xc)
                Else
                    .Param_Typ = Typ
                End If
                Dim Fehlerstrom As Double = Def.GetFehlerstrom(xc, ocp)
                If .ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                    .Param_Nennstrom = Nennstrom
                    .Param_Nennstrom2 = Fehlerstrom
                Else
                    .Param_Nennstrom = Fehlerstrom
                    .Param_Nennstrom2 = Nennstrom
                End If
                If Fehlerstrom <= 0 Then
                    WarnungHinzufuegen(Sicherung, xc, ocp, String.Format("Fehlerstrom ist nicht definiert"))
                End If
                If Nennstrom <= 0 Then
                    WarnungHinzufuegen(Sicherung, xc, ocp, String.Format("Nennstrom ist nicht definiert"))
                End If

            Else
                Dim GeraeteKennung As String = clsETNetz.GetGeraeteKennung(CInt(.ClassID))
                Dim SchutzService As Schutz.clsSchutzService = Schutz.clsSchutzService.GetInstanz
                Dim SicherungID As Integer
                Dim Gefunden As Boolean

                'Bestimmen der Charakteristik:
                If String.IsNullOrEmpty(Identifier) Then
                    ' Without identifier the fuse id is found by characteristic; with one, by
                    ' design and characteristic, and by design alone when that fails.
                    SchutzService.SicherungID_zu_Charakteristik(GeraeteKennung, Charakteristik, Nennstrom, SicherungID, Bauform, Gefunden)
                Else
                    'DDS-CAD
                    If Not SchutzService.SicherungID_zu_BauformCharakteristik(GeraeteKennung, Bauform, Charakteristik, Nennstrom, SicherungID, Gefunden) Then
                        'Wenn die Charakteristik nicht gefunden wurde, wird die Bauform verwendet:
                        SchutzService.SicherungID_zu_Bauform(GeraeteKennung, Bauform, Nennstrom, SicherungID, Charakteristik, Gefunden)
                    End If
                End If

                If Not Gefunden Then WarnungHinzufuegen(Sicherung, xc, ocp, String.Format("Die Bauform kann nicht eindeutig bestimmt werden"))

                .Param_SicherungID = SicherungID
                .Param_Nennstrom = Nennstrom
                .Param_Bauform = Bauform
                If Nennstrom <= 0 Then
                    WarnungHinzufuegen(Sicherung, xc, ocp, String.Format("Nennstrom ist nicht definiert"))
                End If
                ' An empty characteristic leaves the device's existing value untouched.
                If Not String.IsNullOrEmpty(Charakteristik) Then .Param_Charakteristik = Charakteristik
            End If

        End With
    End Sub
    ''' <summary>
    ''' A positive rated current is copied into both the rated and the reference current; 0 or less
    ''' leaves both as they were. The protection type comes from a case-sensitive search for "UMZ"
    ''' and "AMZ", e.g. "UMZ AMZ" gives the combined type, while "umz" matches nothing and triggers
    ''' a warning. A hint that the other settings are defaults is always logged.
    ''' </summary>
    Private Sub EinfuegenLeistungsschalter(Leistungsschalter As clsLeistungsschalter, xc As XElement, ocp As Boolean, Nennstrom As Double, Charakteristik As String)
        With Leistungsschalter
            If Nennstrom > 0 Then
                .Param_I_Bemessung = Nennstrom
                .Param_I_Bezug = Nennstrom
            End If
            If InStr(Charakteristik, "UMZ", CompareMethod.Binary) > 0 AndAlso InStr(Charakteristik, "AMZ", CompareMethod.Binary) > 0 Then
                .Param_SchutzTyp = clsLeistungsschalter.enmSchutzTyp.schutzUMZ_AMZ
            ElseIf InStr(Charakteristik, "UMZ", CompareMethod.Binary) > 0 Then
                .Param_SchutzTyp = clsLeistungsschalter.enmSchutzTyp.schutzUMZ
            ElseIf InStr(Charakteristik, "AMZ", CompareMethod.Binary) > 0 Then
                .Param_SchutzTyp = clsLeistungsschalter.enmSchutzTyp.schutzAMZ
            Else
                WarnungHinzufuegen(Leistungsschalter, xc, ocp, String.Format("Schutztyp ist nicht definiert"))
            End If

            'Die Einstellwerte des Leistungsschalters werden auf Standardwerte gesetzt!
            HinweisHinzufuegen(Leistungsschalter, xc, ocp, "Die Einstellwerte des Leistungsschalters (außer Nennstrom) wurden auf Standardwerte gesetzt.")
        End With
    End Sub
    ''' <summary>
    ''' A positive rated current sets the setting value and a maximum of 1.6 times it, e.g. 10 gives
    ''' 16. The class is the part after "/" in the characteristic and is accepted only as 10, 10A,
    ''' 20, 30 or 40. An empty class is cleared with a warning; any other value leaves Param_Klasse
    ''' as it was.
    ''' </summary>
    Private Sub EinfuegenMotorschutz(Motorschutz As clsMotorschutz, xc As XElement, ocp As Boolean, Nennstrom As Double, Charakteristik2 As String)
        With Motorschutz
            If Nennstrom > 0 Then
                .Param_Wert = Nennstrom
                .Param_Max = Nennstrom * 1.6
            End If

            If String.IsNullOrEmpty(Charakteristik2) Then
                .Param_Klasse = ""
                WarnungHinzufuegen(Motorschutz, xc, ocp, String.Format("Die Klasse des Motorschutzes ist nicht definiert"))
            ElseIf Charakteristik2 = "10" OrElse _
                    Charakteristik2 = "10A" OrElse _
                    Charakteristik2 = "20" OrElse _
                    Charakteristik2 = "30" OrElse _
                    Charakteristik2 = "40" Then
                .Param_Klasse = Charakteristik2
            End If
            HinweisHinzufuegen(Motorschutz, xc, ocp, "Die Einstellwerte des Motorschutzes (außer Nennstrom) wurden auf Standardwerte gesetzt.")
        End With
    End Sub

    ''' <summary>
    ''' Creates the residual-current device of an RCD element, reading it with ocp False; unresolved
    ''' data fall back to class Sicherung_FI. Sicherung_FI and Sicherung_LSFI are built directly.
    ''' For LSFI, a characteristic "RCBO" is replaced by the part after "/", so "RCBO/B" yields
    ''' characteristic B. Class unbekannt logs a warning on the branch; any other class goes through
    ''' KonvertiereSchutzorgan, which may also return a Sonstig object.
    ''' </summary>
    Private Sub KonvertiereRCD(xr As XElement, Zweig As clsZweig, ByRef FI As clsObjekt, ByRef Sonstig As clsObjekt)
        Dim Identifier As String = Def.GetIdentifier(xr, False)
        Dim Charakteristik As String = Def.GetCharakteristik(xr, False)
        Dim Charakteristik2 As String
        Dim Nennstrom As Double = Def.GetNennstrom(xr, False)

        Dim ClassID As clsDef.enmClassID
        Dim Bauform As String
        Dim Name As String
        Dim Typ As String
        GetClassIdAndBauform(Identifier, Charakteristik, Charakteristik2, ClassID, Bauform, Typ, clsDef.enmClassID.Sicherung_FI)

        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_FI
                If Def.Typ = enmXML_Typ.GMC_Profitest Then
                    Name = Def.GetName(xr, False)
                Else
                    Name = Def.GetText(xr, False)
                End If
                FI = clsNetzBearbeiten.Netz.CreateObjekt(ClassID, Name, -1)
                FI.SollPositionImZweig = CShort(Def.GetPosition(xr, False))
                FI.Param_ImportExportId = Def.GetID(xr)
                FI.Param_CadObjectId = Def.GetCadObjectId(xr)
                FI.Param_ArticleId = Def.GetArticleId(xr)
                FI.Param_Kommentar = Def.GetObjektKommentar(xr, Name)
                If Def.Typ <> enmXML_Typ.GMC_Profitest Then CType(FI, VerteilerObjekt).BMK = Def.GetName(xr, False)

                EinfuegenSicherung(FI, xr, False, Nennstrom, Identifier, Bauform, Typ, Charakteristik)
            Case clsDef.enmClassID.Sicherung_LSFI
                If Def.Typ = enmXML_Typ.GMC_Profitest Then
                    Name = Def.GetName(xr, False)
                Else
                    Name = Def.GetText(xr, False)
                End If

                FI = clsNetzBearbeiten.Netz.CreateObjekt(ClassID, Name, -1)
                FI.SollPositionImZweig = CShort(Def.GetPosition(xr, False))
                FI.Param_ImportExportId = Def.GetID(xr)
                FI.Param_CadObjectId = Def.GetCadObjectId(xr)
                FI.Param_ArticleId = Def.GetArticleId(xr)
                FI.Param_Kommentar = Def.GetObjektKommentar(xr, Name)
                If Def.Typ <> enmXML_Typ.GMC_Profitest Then CType(FI, VerteilerObjekt).BMK = Def.GetName(xr, False)

                If Charakteristik = "RCBO" AndAlso Not String.IsNullOrEmpty(Charakteristik2) Then Charakteristik = Charakteristik2
                EinfuegenSicherung(FI, xr, False, Nennstrom, Identifier, Bauform, Typ, Charakteristik)
            Case clsDef.enmClassID.unbekannt
                FI = Nothing
                WarnungHinzufuegen(Zweig, xr, False, String.Format("Fehlerstromschutzschalter (RCD) kann nicht erstellt werden (keine gültigen Angaben)."))

            Case Else
                Dim ocpDummy As Boolean
                KonvertiereSchutzorgan(xr, FI, Sonstig, ocpDummy, False)
                If ocpDummy Then
                    WarnungHinzufuegen(Zweig, xr, False, String.Format("Schutzorgan kann nicht eingefügt werden (unbekannte Charakteristik)"))
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Creates the branch's cable from xc. Cross-section and cable type are both needed for a
    ''' catalogue match; without them, only a length that is zero, given or by default, produces the
    ''' placeholder "NYM-J 5x" with 2.5 and length 0. With a match, method "B2" and fixed factors
    ''' are used. The cross-section is the exact value or the next larger one, and resistance and
    ''' reactance scale with the length.
    ''' </summary>
    Private Sub KonvertiereLeitung(xc As XElement, Zweig As clsZweig)
        Dim Bauart As String = Def.GetLeitungsBauart(xc)
        Dim Querschnitt As Double = Def.GetLeitungsQuerschnitt(xc)
        Dim length As Double = Def.GetLeitungsLaenge(xc)
        Dim Name As String = Def.GetName(xc, False)

        'max Spannungsabfall
        Dim MaxU As String
        ' With the commercial option, a VOLTAGEDROP in (0, 100] becomes the network-wide permitted
        ' drop; each element carrying one overwrites the value, so the last one read wins.
        If Anwendung.KannGewerbebau Then
            MaxU = clsXDoc.GetAttributeString(xc, "VOLTAGEDROP", Nothing)
            If Not String.IsNullOrEmpty(MaxU) AndAlso SyviNor.clsTools.GetDouble(MaxU, Double.NaN) > 0 AndAlso SyviNor.clsTools.GetDouble(MaxU, Double.NaN) <= 100 Then
                Netz.Param_U_zul = SyviNor.clsTools.GetDouble(MaxU, Double.NaN)
            End If
        End If

        Zweig.Leitung = clsNetzBearbeiten.Netz.CreateObjekt(clsDef.enmClassID.Leitung, Name, -1)
        Zweig.Leitung.Param_ImportExportId = Def.GetID(xc)
        Zweig.Leitung.Param_CadObjectId = Def.GetCadObjectId(xc)
        Zweig.Leitung.Param_ArticleId = Def.GetArticleId(xc)

        Dim Leitungen As IList(Of Kabel.LeitungsBauart)
        Dim Warnung As Boolean

        If Querschnitt > 0 AndAlso Not String.IsNullOrEmpty(Bauart) Then
            If LeitungsZuordnung(Bauart, Zweig.Verschaltung, Leitungen, Warnung) Then

                'Standartwerte der Leitung schreiben.....
                If Warnung Then
                    WarnungHinzufuegen(Zweig.Leitung, xc, False, Translate("Die Betriebsart der Leitung (Dreh- bzw. Wechselstrom) passt nicht."))
                End If
                ' Several matches still go on with the first one, after a warning.
                If Leitungen.Count > 1 Then
                    WarnungHinzufuegen(Zweig.Leitung, xc, False, Translate("Der Typ der Leitung kann nicht eindeutig zugeordnet werden."))
                End If

                Dim BauartId As String = Leitungen(0).ID
                Dim RefVAID As String = "B2" 'Leitungsverlegeart

                Dim Querschnitte As IList(Of Kabel.clsKabelDB.stcQuerschnitt) = clsProjektDB.KabelDB.GetQuerschnittParameter(BauartId)
                ' The exact cross-section is tried first. An empty match yields an entry whose
                ' Querschnitt is 0, which starts the search for the next larger size: 2.0 with
                ' sizes 1.5, 2.5 and 4 picks 2.5 and warns.
                Dim q As Kabel.clsKabelDB.stcQuerschnitt = (From o In Querschnitte Where o.Querschnitt = Querschnitt Select o).OrderBy(Function(o) o.Querschnitt).FirstOrDefault
                If q.Querschnitt = 0 Then
                    q = (From o In Querschnitte Where o.Querschnitt >= Querschnitt Select o).OrderBy(Function(o) o.Querschnitt).FirstOrDefault
                    If q.Querschnitt > 0 Then
                        WarnungHinzufuegen(Zweig.Leitung, xc, False, String.Format(Translate("Der Querschnitt {0} ist für diese Leitung nicht definiert. Es wird ein größerer verwendet."), CType(Querschnitt, String)))
                    Else
                        WarnungHinzufuegen(Zweig.Leitung, xc, False, String.Format(Translate("Der Querschnitt {0} ist für diese Leitung nicht definiert."), CType(Querschnitt, String)))
                    End If
                End If
                With Zweig.Leitung
                    .Param_BauartID = BauartId
                    .Param_RefVAID = RefVAID
                    .Param_Anzahl = 1
                    .Param_AnzahlStromkreise = 1
                    .Param_AnordnungID = 1
                    .Param_TempUmgID = 30

                    ' Missing length: DefaultLeitungLaenge -1 gives 0 with a warning, and any
                    ' other default is used as it is.
                    If Double.IsNaN(length) Then
                        If Me.DefaultLeitungLaenge = -1 Then
                            .Param_Laenge = 0
                            WarnungHinzufuegen(Zweig.Leitung, xc, False, String.Format(Translate("Länge der Leitung ist nicht definiert"), Bauart))
                        Else
                            .Param_Laenge = Me.DefaultLeitungLaenge
                        End If
                    Else
                        .Param_Laenge = length
                    End If

                    ' Current rating, resistance and reactance are written only for a usable
                    ' cross-section, e.g. Rstrich 7.41 and length 20 give 7.41 / 1000 * 20 =
                    ' 0.1482.
                    If q.Querschnitt > 0 Then
                        .Param_Strom_zul = clsProjektDB.KabelDB.GetStrombelastbarkeit(RefVAID, Leitungen(0).Isomaterial.ID, _
                                                                        Leitungen(0).Leitungsart.ID, Leitungen(0).Leitermaterial.ID, Zweig.Verschaltung.BetriebsartID, q.Querschnitt)
                        .Param_Querschnitt = q.Querschnitt
                        .Param_R_eine_Leitung = q.Rstrich / 1000.0 * .Param_Laenge
                        .Param_X_eine_Leitung = q.Xstrich / 1000.0 * .Param_Laenge
                    End If

                    HinweisHinzufuegen(Zweig.Leitung, xc, False, "Die Einstellwerte der Leitung wurden auf Standardwerte gesetzt!")
                End With

            Else
                WarnungHinzufuegen(Zweig.Leitung, xc, False, String.Format(Translate("Passende Leitung mit der Bauart '{0}' nicht gefunden"), Bauart))
            End If
        Else
            ' Without cable type or cross-section, the cable is left as created unless its length
            ' is explicitly 0 or the default length is 0; those cases get the placeholder.
            If (Not Double.IsNaN(length) AndAlso length = 0) OrElse (Me.DefaultLeitungLaenge <> -1 AndAlso Me.DefaultLeitungLaenge = 0) Then
                With Zweig.Leitung
                    .Param_BauartID = "NYM-J 5x"
                    .Param_RefVAID = "B2"
                    .Param_Anzahl = 1
                    .Param_AnzahlStromkreise = 1
                    .Param_AnordnungID = 1
                    .Param_TempUmgID = 30
                    .Param_Laenge = 0
                    .Param_Querschnitt = 2.5
                End With
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs three searches: with the connection's operating mode and conductor count, then with 0
    ''' for the count, then with 0 for both. Only a hit in the third sets Warnung, which
    ''' KonvertiereLeitung reports as an operating-mode mismatch; False when even that finds
    ''' nothing.
    ''' </summary>
    Private Function LeitungsZuordnung(Bauart As String, Verschaltung As clsVerschaltung, ByRef Leitungen As IList(Of Kabel.LeitungsBauart), ByRef Warnung As Boolean) As Boolean
        Warnung = False
        If LeitungsSuche(Bauart, Verschaltung.BetriebsartID, Verschaltung.AnzahlNotwendigerLeiter, Leitungen) OrElse LeitungsSuche(Bauart, Verschaltung.BetriebsartID, 0, Leitungen) Then

        ElseIf LeitungsSuche(Bauart, 0, 0, Leitungen) Then
            Warnung = True
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Each step widens the name pattern, e.g. for "NYM": "NYM *", then "NYM*", then "*NYM*". The
    ''' first non-empty result stays in Leitungen.
    ''' </summary>
    Private Function LeitungsSuche(Bauart As String, notwBetriebsartID As Integer, LeiterAnzahl As Integer, ByRef Leitungen As IList(Of Kabel.LeitungsBauart)) As Boolean
        'sehr genau:
        Leitungen = Kabel.KabelReferenz.Leitungsbauarten(Bauart & " *", notwBetriebsartID, LeiterAnzahl)
        If Leitungen Is Nothing OrElse Leitungen.Count = 0 Then
            'etwas genau:
            Leitungen = Kabel.KabelReferenz.Leitungsbauarten(Bauart & "*", notwBetriebsartID, LeiterAnzahl)
        End If
        If Leitungen Is Nothing OrElse Leitungen.Count = 0 Then
            'ungenau:
            Leitungen = Kabel.KabelReferenz.Leitungsbauarten("*" & Bauart & "*", notwBetriebsartID, LeiterAnzahl)
        End If

        Return (Leitungen IsNot Nothing AndAlso Leitungen.Count > 0)
    End Function
    ''' <summary>
    ''' Converts one consumer element and connects it to a new terminal of Verteilung. Power is read
    ''' from the type text, where a kW figure is multiplied by 1000, e.g. 2 kW becomes 2000, and it
    ''' overrides the catalogue value. The count comes from an "x" figure such as "16 x".
    ''' GetVerbraucherId matches the id using the connection read from the element or inherited from
    ''' upstream. Without an id, the consumer becomes a placeholder with id -1 and a warning on its
    ''' terminal.
    ''' </summary>
    Private Sub KonvertiereVerbraucher(xv As XElement, xc As XElement, Verteilung As clsVerteilung, Verbraucher As clsVerbraucher)
        Dim Identifier As String = Def.GetIdentifier(xc, False)
        Dim Bezeichnung As String = Def.GetVerbraucherTyp(xc)

        Dim VerbraucherId As Integer
        Dim Pnenn As Double = Double.NaN
        Dim Anzahl As Integer = 1

        Dim Name As String
        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            Name = Def.GetName(xc, False)
        Else
            Name = Def.GetText(xc, False)
            If String.IsNullOrEmpty(Name) Then Name = Def.GetName(xc, False)
        End If
        ' As a last resort, the display name is the consumer type text.
        If String.IsNullOrEmpty(Name) Then Name = Bezeichnung

        If Not SyviNor.clsTools.FindNumber(Bezeichnung, Pnenn, "W", True) Then
            If SyviNor.clsTools.FindNumber(Bezeichnung, Pnenn, "kW", True) Then
                Pnenn *= 1000
            End If
        End If

        Dim PNennMuster As Double
        Dim QNenn As Double
        Dim Steckdose As Boolean
        Dim Cos As Double
        Dim AnlaufStrom As Integer
        Dim AnlaufCos As Double
        Dim Anlauf As Boolean
        Dim An As Boolean
        Dim Anforderung As String
        Dim Schutzpegel As Double
        Dim SymbolID As Integer
        Dim KonstLeistung As Boolean
        Dim Sternpunkt As Boolean
        Dim Last As Boolean
        Dim Uess As Boolean

        Dim Leiter As clsVerschaltung.LeiterFlags
        Dim PEN As clsVerschaltung.enmPEN
        Dim verbraucherInVerteilung As Boolean
        Dim Objekt_davor As clsObjekt.IVerschaltung = Nothing

        'Anzahl der Verbraucher
        Dim Einheit As String = "x"
        'Sonderfall 16 Stck. od. 5 x  = '16 x'
        If Not SyviNor.clsTools.FindNumber(Bezeichnung, Anzahl, Einheit, True) Then
            SyviNor.clsTools.FindNumber(Bezeichnung, Anzahl, " " & Einheit, True)
        End If

        ' Get_ConnectionIN supplies the object feeding this distribution, from which phases and
        ' PEN are inherited when the element gives none.
        Verteilung.Get_ConnectionIN(Objekt_davor)
        GetVerschaltung(xc, Objekt_davor, Leiter, PEN)

        VerbraucherId = GetVerbraucherId(Identifier, Bezeichnung, Leiter, PEN, verbraucherInVerteilung)

        If VerbraucherId > 0 Then
            If Verbraucher IsNot Nothing AndAlso Verbraucher.Param_VerbraucherID = VerbraucherId Then
                PNennMuster = Verbraucher.Param_PNenn
                QNenn = Verbraucher.Param_QNenn
                Steckdose = Verbraucher.Param_Steckdose
                Cos = Verbraucher.Param_Cos
                AnlaufStrom = CInt(Verbraucher.Param_AnlaufStrom)
                AnlaufCos = Verbraucher.Param_AnlaufCos
                Anlauf = Verbraucher.Param_Anlauf
                An = Verbraucher.Param_An
                Anforderung = Verbraucher.Param_Anforderung
                Schutzpegel = Verbraucher.Param_Schutzpegel
                SymbolID = Verbraucher.Param_SymbolID
                KonstLeistung = Verbraucher.Param_KonstLeistung
                Sternpunkt = Verbraucher.Param_Sternpunkt
                Last = Verbraucher.Param_Last
                Uess = Verbraucher.Param_Uess
            Else
                ' MusterVerbraucher fills all default parameters for the id from the consumer
                ' database.
                VerbraucherDB.MusterVerbraucher(CStr(VerbraucherId), PNennMuster, QNenn, Steckdose, Cos, AnlaufStrom, AnlaufCos, Anlauf, An, Anforderung, Schutzpegel, SymbolID, KonstLeistung, Sternpunkt, Last, Uess)
            End If
        End If
        'Wenn aus DDS-CAD: Pnenn durch den Wert aus dde CAD-Datei ersetzen
        If Not Double.IsNaN(Pnenn) Then
            PNennMuster = Pnenn
        End If

        If Verbraucher IsNot Nothing AndAlso Verbraucher.Param_Name = Name AndAlso VerbraucherId > 0 AndAlso Verbraucher.Param_VerbraucherID = VerbraucherId AndAlso Verbraucher.Param_PNenn = Pnenn Then
            '...wenn Verbraucherdefinition gleich ist, werden die Verbraucher hintereinander definiert
            Verbraucher.Param_AnzahlGeraete += Anzahl
        Else
            Verbraucher = Netz.CreateObjekt(clsDef.enmClassID.Verbraucher, Name, -1)
            Verbraucher.Param_Kommentar = Def.GetVerbraucherKommentar(xc)
            Verbraucher.Param_PNenn = PNennMuster
            Verbraucher.Param_AnzahlGeraete = Anzahl
            Verbraucher.Param_ImportExportId = Def.GetID(xc)
            Verbraucher.Param_CadObjectId = Def.GetCadObjectId(xc)
            Verbraucher.Param_ArticleId = Def.GetArticleId(xc)
            If Def.Typ <> enmXML_Typ.GMC_Profitest Then
                Verbraucher.BMK = Def.GetName(xc, False)
            End If

            If VerbraucherId > 0 Then
                '--------------------------------------
                Verbraucher.Param_VerbraucherID = VerbraucherId
                Verbraucher.Param_QNenn = QNenn
                Verbraucher.Param_Steckdose = Steckdose
                Verbraucher.Param_Cos = Cos
                Verbraucher.Param_AnlaufStrom = AnlaufStrom
                Verbraucher.Param_AnlaufCos = AnlaufCos
                Verbraucher.Param_Anlauf = Anlauf
                Verbraucher.Param_An = An
                Verbraucher.Param_Anforderung = Anforderung
                Verbraucher.Param_Schutzpegel = Schutzpegel
                Verbraucher.Param_SymbolID = CShort(SymbolID)
                Verbraucher.Param_KonstLeistung = KonstLeistung
                Verbraucher.Param_Sternpunkt = Sternpunkt
                Verbraucher.Param_Last = Last
                Verbraucher.Param_Uess = Uess

                Verbraucher.Verschaltung.Param_Leiter = Leiter
                Verbraucher.Verschaltung.Param_PEN = PEN

                'Die Einstellwerte des Verbrauchers werden auf Standardwerte gesetzt!
                Me.HinweisHinzufuegen(Verbraucher, xc, False, "Die Einstellwerte des Verbrauchers wurden auf Standardwerte gesetzt!")
                '--------------------------------------

            End If

            ' Same terminal logic as ZweigAnschliessen; the terminal number used is also attached
            ' to the warning below.
            If Not Verteilung.IstKlemmeFrei(Verteilung.Anzahl_Out) Then
                Verteilung.InsertAbgang(-1)
            End If
            Dim Klemme As Short = Verteilung.Anzahl_Out
            If Not Netz.Connect(Verteilung, Verbraucher, Klemme) Then
                Throw New Exception(clsETNetz.ConnectErrorText(Verbraucher.ClassID))
            End If

            If VerbraucherId <= 0 Then
                Verbraucher.Param_SymbolID = clsDef.enmVerbraucherSymbol.Dummy
                Verbraucher.Param_VerbraucherID = -1
                Me.WarnungHinzufuegen(Verbraucher, xc, False, String.Format("Keinen passenden Verbraucher für die Bezeichnung {0} gefunden!", Bezeichnung), Klemme)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Meters get no branch of their own: the meter is inserted into the branch feeding the
    ''' distribution, and without such a branch the element is ignored. For DDS_CAD the type
    ''' attribute becomes the comment. For other types, a type equal to clsZaehler.Bezeichnung(1) or
    ''' (0) sets Param_Typ, and any other type text is put in front of the comment, e.g. "X" and "Y"
    ''' give "X Y", or just "X" when the comment is empty.
    ''' </summary>
    Private Sub KonvertiereZaehler(xc As XElement, Verteilung As clsVerteilung)
        With Verteilung
            Dim Zweig_davor As clsZweig = Nothing
            If .Get_ConnectionIN(Zweig_davor) Then
                Dim Name As String
                If Def.Typ = enmXML_Typ.GMC_Profitest Then
                    Name = Def.GetName(xc, False)
                Else
                    Name = Def.GetText(xc, False)
                End If
                Dim Zaehler As clsZaehler = Netz.CreateObjekt(clsDef.enmClassID.Zaehler, Name, -1)
                Zaehler.SollPositionImZweig = CShort(Def.GetPosition(xc, False))
                Zweig_davor.SetObjekt(Zaehler, -1)
                Zaehler.Param_ImportExportId = Def.GetID(xc)
                Dim EigenschaftZaehler As String = clsXDoc.GetAttributeString(xc, "type", Nothing)
                If Def.Typ <> enmXML_Typ.GMC_Profitest Then
                    Zaehler.BMK = Def.GetName(xc, False)
                End If

                If Def.Typ = enmXML_Typ.DDS_CAD Then
                    Zaehler.Param_Kommentar = EigenschaftZaehler
                    Zaehler.Param_ArticleId = clsXDoc.GetAttributeString(xc, "ArticleID", Nothing)
                Else
                    Zaehler.Param_Kommentar = Def.GetKommentar(xc)
                    If EigenschaftZaehler = clsZaehler.Bezeichnung(1) Then
                        Zaehler.Param_Typ = 1
                    ElseIf EigenschaftZaehler = clsZaehler.Bezeichnung(0) Then
                        Zaehler.Param_Typ = 0
                    Else
                        Zaehler.Param_Kommentar = Trim(EigenschaftZaehler & " " & Zaehler.Param_Kommentar)
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Treats a circuit as a placeholder when it has neither cable nor protective data:
    ''' crosssection empty or "0", no typeofconduction, Length empty or exactly "0m", no identifier,
    ''' no characteristic, and rated current 0 or less. A Length of "0 m" differs from "0m" and
    ''' therefore counts as a real length.
    ''' </summary>
    Private Function IstDummyCircuit(xc As XElement) As Boolean
        'Annahme: Dummy-Schutzorgane sind nur bei GMC-XML vorhanden
        'Alle Stromkreise, für die keine Leitung definiert ist und die ansonsten keine Schutzorgange gefunden wurden, werden als Dummy behandelt
        Dim Querschnitt As String = clsXDoc.GetAttributeString(xc, "crosssection", Nothing)
        If Not String.IsNullOrEmpty(Querschnitt) AndAlso Querschnitt <> "0" Then Return False

        If Not String.IsNullOrEmpty(clsXDoc.GetAttributeString(xc, "typeofconduction", Nothing)) Then Return False

        Dim Length As String = clsXDoc.GetAttributeString(xc, "Length", Nothing)
        If Not String.IsNullOrEmpty(Length) AndAlso Length <> "0m" Then Return False

        Dim Identifier As String = Def.GetIdentifier(xc, False)
        Dim Charakteristik As String = Def.GetCharakteristik(xc, False)
        Dim Nennstrom As Double = Def.GetNennstrom(xc, False)

        If String.IsNullOrEmpty(Identifier) AndAlso String.IsNullOrEmpty(Charakteristik) AndAlso Nennstrom <= 0 Then Return True

        Return False
    End Function
    ''' <summary>
    ''' Fills phases and PEN for element xe. Phases come from leads or the name; otherwise they are
    ''' inherited from Objekt_davor and corrected by conductor count. PEN comes from leads or type;
    ''' otherwise it is inherited, or N_PE when nothing feeds the element, and corrected. Returns
    ''' True only when PEN came from the element itself; SetZweigVerschaltung stores this as
    ''' VerschaltungDefiniert.
    ''' </summary>
    Private Function GetVerschaltung(xe As XElement, Objekt_davor As clsObjekt.IVerschaltung, ByRef Leiter As clsVerschaltung.LeiterFlags, ByRef PEN As clsVerschaltung.enmPEN) As Boolean
        Leiter = 0
        If Not GetLeiter(xe, Leiter) Then
            'Übernehmen der Leiter aus dem knoten davor
            If Objekt_davor IsNot Nothing Then Leiter = Objekt_davor.Verschaltung.Param_Leiter
            LeiterKorrektur(xe, Leiter)
        End If

        PEN = clsVerschaltung.enmPEN.N_PE
        Dim result As Boolean = True
        If Not GetPEN(xe, PEN) Then
            'Übernehmen des PEN aus dem Knoten davor
            If Objekt_davor IsNot Nothing Then PEN = Objekt_davor.Verschaltung.Param_PEN
            PEN_Korrektur(xe, PEN)

            'XML-Import
            result = False
        End If
        Return result
    End Function
    ''' <summary>
    ''' Phases are found by a case-sensitive search for L1, L2 and L3 in the leads attribute, or in
    ''' the name's tail when leads is empty. The flag set is converted to Short and then to Boolean,
    ''' so the result is True when at least one phase was found.
    ''' </summary>
    Private Function GetLeiter(xe As XElement, ByRef Leiter As clsVerschaltung.LeiterFlags) As Boolean
        Dim Leads As String = clsXDoc.GetAttributeString(xe, "leads", Nothing)
        If String.IsNullOrEmpty(Leads) Then GetLeadsFromName(xe, Leads)

        Leiter = 0
        If InStr(Leads, "L1", CompareMethod.Binary) > 0 Then Leiter = Leiter Or clsVerschaltung.LeiterFlags.L1
        If InStr(Leads, "L2", CompareMethod.Binary) > 0 Then Leiter = Leiter Or clsVerschaltung.LeiterFlags.L2
        If InStr(Leads, "L3", CompareMethod.Binary) > 0 Then Leiter = Leiter Or clsVerschaltung.LeiterFlags.L3

        Return CShort(Leiter)
    End Function
    ''' <summary>
    ''' Leiteranzahl aus dem Namen ermitteln
    ''' </summary>
    ''' <param name="xc"></param>
    ''' <param name="leads"></param>
    ''' <remarks></remarks>
    Private Sub GetLeadsFromName(xc As XElement, ByRef leads As String)
        ' Takes everything after the first " L1,", " L2," or " L3," found in that order, e.g. "F1
        ' L1,N,PE" gives "L1,N,PE"; a name without such a marker leaves leads unchanged.
        Dim Name As String = Def.GetName(xc, False)
        Dim posComma As Integer = 0
        posComma = InStr(Name, " L1,", CompareMethod.Binary)
        If posComma <= 0 Then posComma = InStr(Name, " L2,", CompareMethod.Binary)
        If posComma <= 0 Then posComma = InStr(Name, " L3,", CompareMethod.Binary)

        If posComma > 0 Then leads = Mid(Name, posComma + 1)
    End Sub
    ''' <summary>
    ''' Reads leads, or the type attribute when leads is empty. PEN is tested first, and N,PE or
    ''' N-PE before plain PE, because the shorter markers are contained in the longer ones:
    ''' "L1,N,PE" gives N_PE and "L1,PE" gives PE. When nothing matches, it returns False and leaves
    ''' PEN as it was.
    ''' </summary>
    Private Function GetPEN(xe As XElement, ByRef PEN As clsVerschaltung.enmPEN) As Boolean
        Dim Leads As String = clsXDoc.GetAttributeString(xe, "leads", Nothing)
        If String.IsNullOrEmpty(Leads) Then
            Leads = clsXDoc.GetAttributeString(xe, "type", Nothing)
        End If

        If InStr(Leads, "PEN", CompareMethod.Binary) > 0 Then
            PEN = clsVerschaltung.enmPEN.PEN
        ElseIf InStr(Leads, "N,PE", CompareMethod.Binary) > 0 OrElse
                InStr(Leads, "N-PE", CompareMethod.Binary) > 0 Then
            PEN = clsVerschaltung.enmPEN.N_PE
        ElseIf InStr(Leads, "PE", CompareMethod.Binary) > 0 Then
            PEN = clsVerschaltung.enmPEN.PE
        Else
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Uses the element's conductor count. A count of 2 or 3 turns anything but exactly one phase
    ''' into L1, e.g. an inherited L1|L2|L3 becomes L1; 4 or 5 turn anything but three phases into
    ''' L1|L2|L3. Other counts leave the flags and return False.
    ''' </summary>
    Private Function LeiterKorrektur(xe As XElement, ByRef Leiter As clsVerschaltung.LeiterFlags) As Boolean
        Dim AnzLeiter As String = CType(Def.GetAnzahlLeiter(xe), String)

        If AnzLeiter = "2" OrElse AnzLeiter = "3" Then
            If clsVerschaltung.AnzahlLeiter(Leiter) <> 1 Then Leiter = clsVerschaltung.LeiterFlags.L1

        ElseIf AnzLeiter = "4" OrElse AnzLeiter = "5" Then
            If clsVerschaltung.AnzahlLeiter(Leiter) <> 3 Then Leiter = clsVerschaltung.LeiterFlags.L1 Or clsVerschaltung.LeiterFlags.L2 Or clsVerschaltung.LeiterFlags.L3

        Else
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' With 2 or 4 conductors, an unset PEN (the enum's default) becomes PE; with 3 or 5, PEN is
    ''' split into N_PE. Other counts change nothing and return False.
    ''' </summary>
    Private Function PEN_Korrektur(xe As XElement, ByRef PEN As clsVerschaltung.enmPEN) As Boolean
        Dim AnzLeiter As String = CType(Def.GetAnzahlLeiter(xe), String)

        If AnzLeiter = "2" OrElse AnzLeiter = "4" Then
            If PEN = Nothing Then PEN = clsVerschaltung.enmPEN.PE

        ElseIf AnzLeiter = "3" OrElse AnzLeiter = "5" Then
            If PEN = clsVerschaltung.enmPEN.PEN Then PEN = clsVerschaltung.enmPEN.N_PE

        Else
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Objekt_davor is the object feeding the distribution that feeds this branch, so the branch
    ''' inherits its connection from there when the element gives none.
    ''' </summary>
    Private Sub SetZweigVerschaltung(xe As XElement, Zweig As clsZweig)
        Dim Leiter As clsVerschaltung.LeiterFlags, PEN As clsVerschaltung.enmPEN
        Dim Objekt_davor As clsObjekt.IVerschaltung = Nothing
        Dim Verteilung As clsVerteilung = Nothing
        If Zweig.Get_ConnectionIN(Verteilung) Then
            Verteilung.Get_ConnectionIN(Objekt_davor)
        End If

        Zweig.VerschaltungDefiniert = GetVerschaltung(xe, Objekt_davor, Leiter, PEN)

        Zweig.Verschaltung.Param_Leiter = Leiter
        Zweig.Verschaltung.Param_PEN = PEN
    End Sub
    ''' <summary>
    ''' Only VerteilerObjekt devices get a pole count. FI and LSFI take 4 on three-phase and 2
    ''' otherwise. Other devices take one pole per phase, 3 or 1, plus one when hasNShutdown is
    ''' "true" in any letter case, so single phase with neutral switching gives 2. The count follows
    ''' the connection of the device's branch at call time.
    ''' </summary>
    Private Sub SetAnzahlPole(xc As XElement, Schutzorgan As clsObjekt)
        If TypeOf Schutzorgan Is VerteilerObjekt Then
            Dim Pole As Integer
            If Schutzorgan.ClassID = clsDef.enmClassID.Sicherung_FI OrElse Schutzorgan.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                'FI oder FI-LS
                If Schutzorgan.Zweig.Verschaltung.Drehstrom Then
                    Pole = 4
                Else
                    Pole = 2
                End If
            Else
                'Sicherungen nur 1x je Strom führenden Leiter
                If Schutzorgan.Zweig.Verschaltung.Drehstrom Then
                    Pole = 3
                Else
                    Pole = 1
                End If
                'falls ein Neutralleiter enthalten ist, wird die Pole-Anzahl erhöht
                If LCase(clsXDoc.GetAttributeString(xc, "hasNShutdown", Nothing)) = "true" Then
                    Pole += 1
                End If
            End If
            CType(Schutzorgan, VerteilerObjekt).Param_AnzahlPole = Pole
        End If
    End Sub

#Region "Hilfsroutinen"
    ''' <summary>
    ''' Resolves a protective device class and design. Unless the characteristic starts with "gl/gg"
    ''' in any case, it is split at the first "/", e.g. "RCBO/B" becomes "RCBO" with Charakteristik2
    ''' "B". The identifier is tried in Associations first, then a gl/gg prefix maps to Sicherung_F,
    ''' then the characteristic is looked up. Unrecognized input gets Default_ClassID and its device
    ''' code as design. Returns whether anything was recognized; Charakteristik and Charakteristik2
    ''' are rewritten in the caller's variables.
    ''' </summary>
    Private Function GetClassIdAndBauform(ByRef Identifier As String, ByRef Charakteristik As String, ByRef Charakteristik2 As String, _
                                          ByRef ClassID As clsDef.enmClassID, ByRef Bauform As String, ByRef Typ As String, Default_ClassID As clsDef.enmClassID) As Boolean
        Dim Erkannt As Boolean = False
        Charakteristik2 = ""
        Typ = ""
        Dim i As Integer
        If Left(LCase(Charakteristik), 5) <> "gl/gg" Then
            'Sonderfall GL oder GL/GG in Charakteristik2
            i = InStr(Charakteristik, "/", CompareMethod.Binary)
            If i > 0 Then
                Charakteristik2 = Mid(Charakteristik, i + 1)
                Charakteristik = Mid(Charakteristik, 1, i - 1)
            End If
        End If

        If Not String.IsNullOrEmpty(Identifier) Then
            If Associations IsNot Nothing AndAlso Associations.FindSchutzorganIdentifier(Identifier, ClassID, Bauform, Typ) Then
                Erkannt = True
            End If
        End If
        If Not Erkannt Then
            If Left(LCase(Charakteristik), 5) = "gl/gg" Then
                ClassID = clsDef.enmClassID.Sicherung_F
                Bauform = clsETNetz.GetGeraeteKennung(CInt(ClassID))
                Erkannt = True
            ElseIf Associations.FindSchutzorganCharakteristik(Charakteristik, ClassID, Bauform) Then
                Erkannt = True
            Else
                ClassID = Default_ClassID
                Bauform = clsETNetz.GetGeraeteKennung(CInt(ClassID))
            End If
        End If

        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_F, clsDef.enmClassID.Sicherung_FLT
                Charakteristik = "gL"
            Case clsDef.enmClassID.Sicherung_SHLS
                ' E wins when both letters occur and is also the fallback: "K" stays K, while "EK"
                ' and "" become E.
                If InStr(Charakteristik, "E", CompareMethod.Binary) > 0 Then
                    Charakteristik = "E"
                ElseIf InStr(Charakteristik, "K", CompareMethod.Binary) > 0 Then
                    Charakteristik = "K"
                Else
                    Charakteristik = "E"
                End If
        End Select

        Return Erkannt
    End Function
#End Region
    ''' <summary>
    ''' Finds a catalogue consumer id for the type text Kennung. It tries, in order: association by
    ''' identifier; an exact name match; a word of at least three characters equal to a name; such a
    ''' word inside a name; a name inside the whole text. The word and substring steps also require
    ''' the same protective conductor and conductor count. Finally, any entry with matching
    ''' conductors is taken and gefunden is set to False. A result of 0 means nothing matched. For
    ''' "Herd 10 kW" only "HERD" is tried as a word, because "10" and "KW" are too short.
    ''' </summary>
    Private Function GetVerbraucherId(Identifier As String, Kennung As String, Leiter As clsVerschaltung.LeiterFlags, PEN As clsVerschaltung.enmPEN, ByRef gefunden As Boolean) As Integer
        Dim LeiterAnzahl As Integer = clsVerschaltung.AnzahlLeiter(Leiter)
        Dim schutzleiter As String = clsVerschaltung.Schutzleiter(PEN)

        Dim l() As String = Split(Kennung, " ")
        Dim Wort As String

        gefunden = True
        Dim VerbraucherId As Integer

        If Not String.IsNullOrEmpty(Identifier) AndAlso Associations.FindVerbraucher(Identifier, Kennung, LeiterAnzahl, VerbraucherListe, VerbraucherId) Then
            Return VerbraucherId
        End If

        '+++++++++++++++++++++++++++++++
        '... Verbraucherbezeichnung kann einem Parameter zugeordnet werden
        VerbraucherId = (From x In VerbraucherListe Where x.Name = Kennung Select Id = x.VerbraucherID).FirstOrDefault
        If VerbraucherId > 0 Then
            Return VerbraucherId
        End If

        For i As Integer = 0 To UBound(l)
            Wort = UCase(l(i))
            If Len(Wort) < 3 Then Continue For

            VerbraucherId = (From x In VerbraucherListe Where x.SchutzLeiter = schutzleiter And
                             x.LeiterAnz = LeiterAnzahl And UCase(x.Name) = Wort Select Id = x.VerbraucherID).FirstOrDefault
            If VerbraucherId > 0 Then
                Return VerbraucherId
            End If
        Next

        For i As Integer = 0 To UBound(l)
            Wort = UCase(l(i))
            If Len(Wort) < 3 Then Continue For

            VerbraucherId = (From x In VerbraucherListe Where x.SchutzLeiter = schutzleiter And
                             x.LeiterAnz = LeiterAnzahl And UCase(x.Name) Like "*" & Wort & "*" Select Id = x.VerbraucherID).FirstOrDefault
            If VerbraucherId > 0 Then
                Return VerbraucherId
            End If
        Next

        VerbraucherId = (From x In VerbraucherListe Where x.SchutzLeiter = schutzleiter And
                         x.LeiterAnz = LeiterAnzahl And UCase(Kennung) Like "*" & UCase(x.Name) & "*" Select Id = x.VerbraucherID).FirstOrDefault
        If VerbraucherId > 0 Then
            Return VerbraucherId
        End If

        'Version 3.7.29: Wenn Bezeichnung aber nich passt, aber Leiter und LeiterAnzahl 
        gefunden = False
        VerbraucherId = (From x In VerbraucherListe Where x.SchutzLeiter = schutzleiter And x.LeiterAnz = LeiterAnzahl Select Id = x.VerbraucherID).FirstOrDefault
        Return VerbraucherId
    End Function
    ''' <summary>
    ''' Running number for protocol entries; AddAnlage resets it for each plant and
    ''' EintragHinzufuegen increments it before each entry, so the first entry gets 1.
    ''' </summary>
    Private ProtokollEintragNr As Integer = 0
    ''' <summary>
    ''' Warnings and hints share one numbering; Klemme defaults to 1, and only consumer warnings
    ''' pass their real terminal.
    ''' </summary>
    Private Sub WarnungHinzufuegen(Objekt As clsObjekt, x As XElement, ocp As Boolean, Meldung As String, Optional Klemme As Integer = 1)
        EintragHinzufuegen(Objekt, x, ocp, Meldung, True, Klemme)
    End Sub
    Private Sub HinweisHinzufuegen(Objekt As clsObjekt, x As XElement, ocp As Boolean, Meldung As String, Optional Klemme As Integer = 1)
        EintragHinzufuegen(Objekt, x, ocp, Meldung, False, Klemme)
    End Sub
    ''' <summary>
    ''' Names the entry after the element's name, or after its type attribute when the name is
    ''' empty, and files it in the plant's warning or hint collection, creating that collection on
    ''' first use. Needs Projekt.Anlage, which AddAnlage sets before any conversion.
    ''' </summary>
    Private Sub EintragHinzufuegen(Objekt As clsObjekt, x As XElement, ocp As Boolean, Meldung As String, Warnung As Boolean, Optional Klemme As Integer = 1)
        ProtokollEintragNr += 1
        Dim Name As String = Def.GetName(x, ocp)
        If String.IsNullOrEmpty(Name) Then Name = clsXDoc.GetAttributeString(x, "type", Nothing)
        Dim Bezeichnung As String = Def.GetObjektKommentar(x, Name)
        Dim Warn As New clsProtokollEintrag(Netz, Me.ProtokollEintragNr, Objekt.ID, Objekt.Param_ImportExportId, Name, Bezeichnung, Meldung, Klemme)

        If Warnung Then
            If Projekt.Anlage.ImportWarnungen Is Nothing Then Projekt.Anlage.ImportWarnungen = New Collections.ObjectModel.ObservableCollection(Of clsProtokollEintrag)
            Projekt.Anlage.ImportWarnungen.Add(Warn)
        Else
            If Projekt.Anlage.ImportHinweise Is Nothing Then Projekt.Anlage.ImportHinweise = New Collections.ObjectModel.ObservableCollection(Of clsProtokollEintrag)
            Projekt.Anlage.ImportHinweise.Add(Warn)
        End If
    End Sub

    ''' <summary>
    ''' Callback for Netz.StartRecursion. In each branch, an object whose target position is
    ''' positive and differs from its 1-based place among the non-cable objects is removed and
    ''' reinserted at that position. Objects with a target position of 0 or less stay where
    ''' insertion put them.
    ''' </summary>
    Private Function Zweigpositionen(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        If TypeOf Objekt Is clsZweig Then
            Dim Zweig As clsZweig = CType(Objekt, clsZweig)

            Dim o As clsObjekt
            For i As Integer = 1 To Zweig.Objekte_ohne_Leitung.Count
                o = Zweig.Objekte_ohne_Leitung(i - 1)
                If o.SollPositionImZweig > 0 AndAlso o.SollPositionImZweig <> i Then
                    Zweig.RemoveObjekt(o)
                    Zweig.InsertObjekt(o, o.SollPositionImZweig)
                End If
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Errors from the walk are returned, not thrown, like the rest of AddAnlage's steps.
    ''' </summary>
    Private Function ZweigpositionenSetzen() As Exception
        Try
            Netz.StartRecursion(Netz.ObjectRoot, AddressOf Zweigpositionen, 0, Nothing)
            Return Nothing
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Callback for the GMC_Profitest pass: the first Sicherung_LSFI in a branch takes the
    ''' characteristic and rated current of the branch's first Sicherung_LS, which is then removed.
    ''' A branch without such a breaker is left unchanged, and only one LSFI per branch is handled.
    ''' </summary>
    Private Function RCBO_PruefenExecute(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        If TypeOf Objekt Is clsZweig Then
            Dim Zweig As clsZweig = CType(Objekt, clsZweig)
            Dim neues_Objekt As clsObjekt

            Dim LS As clsSicherung
            For i As Integer = 1 To Zweig.Objekte_ohne_Leitung.Count
                neues_Objekt = Zweig.Objekte_ohne_Leitung(i - 1)
                If neues_Objekt.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                    If Not SucheLS(Zweig, LS) Then Exit For
                    CType(neues_Objekt, clsSicherung).Param_Charakteristik = LS.Param_Charakteristik
                    CType(neues_Objekt, clsSicherung).Param_Nennstrom = LS.Param_Nennstrom
                    Zweig.RemoveObjekt(LS)
                    Exit For
                End If
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns the first Sicherung_LS among the branch's non-cable objects; LS stays untouched when
    ''' there is none.
    ''' </summary>
    Private Function SucheLS(Zweig As clsZweig, ByRef LS As clsSicherung) As Boolean
        Dim neues_Objekt As clsObjekt
        For i As Integer = 1 To Zweig.Objekte_ohne_Leitung.Count
            neues_Objekt = Zweig.Objekte_ohne_Leitung(i - 1)
            If neues_Objekt.ClassID = clsDef.enmClassID.Sicherung_LS Then
                LS = CType(neues_Objekt, clsSicherung)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Runs RCBO_PruefenExecute over the whole network, starting at the root object.
    ''' </summary>
    Private Function RCBO_Pruefen() As Exception
        Try
            Netz.StartRecursion(Netz.ObjectRoot, AddressOf RCBO_PruefenExecute, 0, Nothing)
            Return Nothing
        Catch ex As Exception
            Return ex
        End Try
    End Function
End Class
