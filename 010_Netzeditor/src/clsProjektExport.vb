' Builds an XML export of an electrical network into a target file. Element names come from the
' shared clsXDoc definition Def, and the attribute layout branches on Def.Typ (GMC_Profitest,
' DDS_CAD and the rest). Callers set Projekt, DateinameZiel and NeueDatei and then call
' Vorbereiten, which can copy a template, reads the target through clsProjektImport into xd and
' attaches a project element to each active clsProjektExportAnlage. WriteAnlage then walks one
' network from its output distribution. RekursionVerteilung and the RekursionZweig variants call
' each other to nest distributions, branches, protective devices and consumers, and
' AnlageEinfuegen places the result under the project element. Speichern writes xd back, and
' KommunikationGMC can pass the saved file to an external transfer program.
Imports System.Collections.ObjectModel
Imports SyviNor
Imports InstromKernel.Anwendung

''' <summary>
''' The dbno counter is never reset in this class, and LIST64_last is only reset in
''' ReadTemplateInfo. Running several exports on one instance therefore keeps numbering upward from
''' earlier calls.
''' </summary>
Public Class clsProjektExport

    Dim Worker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Set by WriteAnlage. For formats other than DDS_CAD, Create_Zaehler_Element appends meter
    ''' elements to this entry's xp, so meters can only be exported while WriteAnlage has set it.
    ''' </summary>
    Private ExportAnlage As clsProjektExportAnlage
    ''' <summary>
    ''' The network being written, stored by WriteAnlage. It also creates the temporary branch and
    ''' LS objects used only to fill circuit attributes, and it supplies Param_U_zul for DDS_CAD
    ''' circuits.
    ''' </summary>
    Private Property Netz As clsNetz
    ''' <summary>
    ''' Filled only by LoadAssociations. While it is Nothing, the IDENTIFIER attributes of
    ''' protective devices and consumers are written empty, and the GMC_Profitest LSFI check in
    ''' Create_RCD_Element never matches.
    ''' </summary>
    Private Associations As clsExportImportAssociation
    Property Projekt As clsProjekt
    ''' <summary>
    ''' Shared by all instances. Constructing another clsProjektExport replaces the definition for
    ''' every existing instance, including the element names, the format type and the template
    ''' extension.
    ''' </summary>
    Shared Property Def As clsXDoc
    Property DateinameZiel As String
    Property NeueDatei As Boolean
    ''' <summary>
    ''' Filled by ReadAnlagenListe in VorbereitenDatei and written out by Speichern. Speichern
    ''' therefore needs a successful Vorbereiten first, or it has no document to save.
    ''' </summary>
    Private Property xd As System.Xml.Linq.XDocument
    ''' <summary>
    ''' Looks for Interface\Template plus the format's extension under the working path first and
    ''' falls back to the application path. With an Extension of ".xml" the name is
    ''' Interface\Template.xml. The fallback is returned without checking that it exists.
    ''' </summary>
    Private ReadOnly Property TemplaetFileName As String
        Get
            Dim RV As String = System.IO.Path.Combine(InstromKernel.Anwendung.Arbeitspfad, "Interface\Template" & Def.Extension)
            If Not IO.File.Exists(RV) Then
                RV = System.IO.Path.Combine(InstromKernel.Anwendung.Anwendungspfad, "Interface\Template" & Def.Extension)
            End If
            Return RV
        End Get
    End Property

    ''' <summary>
    ''' Only stores the definition in the shared Def. Projekt, DateinameZiel and NeueDatei must be
    ''' set separately before Vorbereiten, and Projekt must be set before any project or customer
    ''' element is built.
    ''' </summary>
    Sub New(Def As clsXDoc)
        clsProjektExport.Def = Def
    End Sub

    ''' <summary>
    ''' Optional step. It must run before WriteAnlage for IDENTIFIER values to be looked up; the
    ''' return value is whatever the association load reports.
    ''' </summary>
    Function LoadAssociations() As Boolean
        Associations = New clsExportImportAssociation(Def)
        Return Associations.Load
    End Function

    ''' <summary>
    ''' With NeueDatei set, the template overwrites any existing target file (overwrite flag True),
    ''' so the export starts from a fresh template. Otherwise the existing target is extended. Any
    ''' exception is reported through AppError and turns into False.
    ''' </summary>
    Function Vorbereiten(ProjektAnlagenListe As ObservableCollection(Of clsProjektExportAnlage)) As Boolean
        Dim RV As Boolean
        Try
            If NeueDatei Then
                System.IO.File.Copy(TemplaetFileName, DateinameZiel, True)
            End If
            RV = VorbereitenDatei(ProjektAnlagenListe)
        Catch ex As Exception
            AppError.Message(ex, False)
            RV = False
        End Try
        Return RV
    End Function

    ''' <summary>
    ''' Filled by ReadAnlagenListe with the boards already present in the target file. Each entry
    ''' carries the building name and the project element it sits in.
    ''' </summary>
    Private VorhandeneAnlagen As ObservableCollection(Of clsProjektImportAnlage) = Nothing

    ''' <summary>
    ''' Maps each building name to one project element, so all active exports for the same building
    ''' share that element. xp is the parent that holds project elements. When the import finds
    ''' none, a new customer element is created and used as that parent.
    ''' </summary>
    Private Function VorbereitenDatei(ProjektAnlagenListe As ObservableCollection(Of clsProjektExportAnlage)) As Boolean
        Try
            Dim Import As clsProjektImport = New clsProjektImport(Def, DateinameZiel)
            Dim xp As Xml.Linq.XElement
            ' The code below relies on this call to fill xd and, when the file already has a
            ' parent element, xp and VorhandeneAnlagen.
            If Import.ReadAnlagenListe(VorhandeneAnlagen, xp, xd) Then
                ' Runs before any consumer element is built, so LIST64_last points into this
                ' document and not into an earlier one.
                ReadTemplateInfo(xd)
                Dim dict As New Dictionary(Of String, Xml.Linq.XElement)
                Dim xPane As Xml.Linq.XElement
                If xp Is Nothing Then
                    xp = Create_Customer_Element()
                    ' The new customer element goes under the first database element of the
                    ' document. The template is expected to contain one.
                    xd.Descendants(Def.Element_Database)(0).Add(xp)
                Else
                    For Each VorhandeneAnlage In VorhandeneAnlagen
                        ' The first existing board of a building decides that building's project
                        ' element. Later boards of the same building do not change the mapping.
                        If Not dict.TryGetValue(VorhandeneAnlage.ProjektGebaeude, xPane) Then
                            dict(VorhandeneAnlage.ProjektGebaeude) = VorhandeneAnlage.xp
                        End If
                    Next
                End If
                ' Inactive entries are skipped and keep whatever xp they had. Example: one
                ' existing board in building "A" plus two active exports for "A" leave both
                ' exports pointing at the existing project element, and no new one is created.
                For Each ExportAnlage As clsProjektExportAnlage In ProjektAnlagenListe
                    If ExportAnlage.Aktiv Then
                        ' Projekt
                        If Not dict.TryGetValue(ExportAnlage.ProjektGebaeude, xPane) Then
                            xPane = Create_Projekt_Element(ExportAnlage.ProjektGebaeude)
                            dict(ExportAnlage.ProjektGebaeude) = xPane
                            xp.Add(xPane)
                        End If
                        ExportAnlage.xp = xPane
                    End If
                Next
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the first board of the project whose Name equals VerteilerEbene1 is replaced; otherwise xa
    ''' is appended. Errors are returned rather than thrown.
    ''' </summary>
    Private Function AnlageEinfuegen(xp As Xml.Linq.XElement, VerteilerEbene1 As String, xa As Xml.Linq.XElement) As System.Exception
        Try
            Dim xaOld As Xml.Linq.XElement = (From el In xp.Elements(Def.Element_Anlage)
                                              Where clsXDoc.GetAttributeString(el, Def.Property_Name, Nothing) = VerteilerEbene1
                                              Select el).FirstOrDefault
            ' Replacing an existing board with the same name lets a repeated export overwrite it
            ' instead of duplicating it. Other boards under xp stay as they are.
            If xaOld Is Nothing Then
                xp.Add(xa)
            Else
                xaOld.ReplaceWith(xa)
            End If
            Return Nothing
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Exports one board. It stores Worker, ExportAnlage and Netz as instance state because the
    ''' helpers read them, then builds the root distribution element named VerteilerEbene1 from
    ''' Netz.VerteilungOut and fills it recursively. Only when that succeeds is the element inserted
    ''' under the project element chosen in Vorbereiten. Nothing as result means success.
    ''' </summary>
    Public Function WriteAnlage(Worker As System.ComponentModel.BackgroundWorker, ExportAnlage As clsProjektExportAnlage, Netz As clsNetz) As System.Exception
        Try
            ' The status is set before any work starts, so it keeps this text even when an error
            ' is returned.
            ExportAnlage.Status = Translate("Speichern")

            Me.Worker = Worker
            Me.ExportAnlage = ExportAnlage
            Me.Netz = Netz

            Dim ex As System.Exception = Nothing
            Dim VerteilungOut As clsVerteilung = Netz.VerteilungOut

            Dim xr As Xml.Linq.XElement = Create_Verteiler_Element(VerteilungOut, ExportAnlage.VerteilerEbene1)
            ' Passing Nothing as the previous branch marks the top level. RekursionVerteilung then
            ' adds branches and consumers straight into xr instead of creating another
            ' distribution element.
            ex = RekursionVerteilung(Nothing, VerteilungOut, xr)
            If ex Is Nothing Then
                ex = AnlageEinfuegen(ExportAnlage.xp, ExportAnlage.VerteilerEbene1, xr)
            End If
            Return ex
        Catch ex As System.Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Used only for GMC_Profitest. It holds the last entry of selection list 64 in the template.
    ''' Each new consumer location is inserted after it and then becomes the new last entry, so
    ''' added locations keep their order.
    ''' </summary>
    Private LIST64_last As Xml.Linq.XElement = Nothing

    ''' <summary>
    ''' Running number for the dbno attributes of GMC_Profitest elements, handed out by Getdbno.
    ''' </summary>
    Private dbno As Integer = 0

    ''' <summary>
    ''' Writes the outputs of one distribution into xrc. When at least one output is a branch, or at
    ''' the top level, branches and consumers are written in output order. When there are only
    ''' consumers, their elements go directly into xrc, which is then the innermost circuit of the
    ''' feeding branch. xrc itself is never reassigned here.
    ''' </summary>
    Public Function RekursionVerteilung(Zweig_davor As clsZweig, Verteilung As clsVerteilung, ByRef xrc As Xml.Linq.XElement) As System.Exception
        Try
            Dim hasZweige As Boolean = False
            Dim bTopLevel As Boolean = (Zweig_davor Is Nothing)

            ' This first pass only checks whether any output is a branch. The answer decides which
            ' of the two layouts below is used.
            For Each VerteilerInfo In Verteilung.Out_Objekte
                If TypeOf VerteilerInfo.Objekt Is clsZweig Then
                    hasZweige = True
                End If
            Next

            Dim xe As Xml.Linq.XElement
            ' DDS_CAD gives the distribution no element of its own, so its children go into xrc.
            ' Other formats add a new distribution element under xrc, except at the top level,
            ' where xrc already is the board element built by WriteAnlage.
            If (hasZweige) OrElse bTopLevel Then
                If Def.Typ = enmXML_Typ.DDS_CAD Then
                    xe = xrc
                Else
                    If Not bTopLevel Then
                        xe = Create_Verteiler_Element(Verteilung)
                        xrc.Add(xe)
                    End If
                End If
                For Each VerteilerInfo In Verteilung.Out_Objekte
                    If TypeOf VerteilerInfo.Objekt Is clsZweig Then
                        Dim xaf As Xml.Linq.XElement = Nothing
                        ' RekursionZweig returns the finished branch element through xaf. The
                        ' first error stops the loop and is passed up unchanged, leaving the
                        ' elements added so far in place.
                        Dim ex As System.Exception = RekursionZweig(VerteilerInfo.Objekt, xaf)
                        If ex IsNot Nothing Then
                            Return ex
                        End If
                        If bTopLevel Then
                            xrc.Add(xaf)
                        Else
                            xe.Add(xaf)
                        End If
                    ElseIf TypeOf VerteilerInfo.Objekt Is clsVerbraucher Then
                        Dim ex As System.Exception
                        ' A consumer placed beside branches goes through VerbraucherAnschliessen,
                        ' which wraps it in a circuit unless the target already is a circuit
                        ' element.
                        If bTopLevel Then
                            ex = VerbraucherAnschliessen(Zweig_davor, VerteilerInfo.Objekt, xrc)
                        Else
                            ex = VerbraucherAnschliessen(Zweig_davor, VerteilerInfo.Objekt, xe)
                        End If
                        If ex IsNot Nothing Then
                            Return ex
                        End If
                    End If
                Next
            Else
                ' Nur Verbraucher angeschlossen
                Dim xeVerbraucher As Xml.Linq.XElement
                ' Here xrc is the circuit of the feeding branch, so the consumers sit directly in
                ' it. Outputs that are neither branches nor consumers are skipped in both layouts.
                For Each VerteilerInfo In Verteilung.Out_Objekte
                    If TypeOf VerteilerInfo.Objekt Is clsVerbraucher Then
                        xeVerbraucher = Create_Verbraucher_Element(VerteilerInfo.Objekt)
                        xrc.Add(xeVerbraucher)
                    End If
                Next
            End If
            Return Nothing
        Catch ex As System.Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Chooses the branch layout by format. Both variants hand the outermost element of the branch
    ''' back through xrc.
    ''' </summary>
    Private Function RekursionZweig(Zweig As clsZweig, ByRef xrc As Xml.Linq.XElement) As System.Exception
        If Def.Typ = enmXML_Typ.DDS_CAD Then
            Return RekursionZweigDDS(Zweig, xrc)
        Else
            Return RekursionZweigSonst(Zweig, xrc)
        End If
    End Function

    ''' <summary>
    ''' Turns each non-line object of the branch into its own element and nests them: the first
    ''' object is outermost, each later one sits inside its predecessor, and the downstream
    ''' distribution is written into the innermost one. Example: objects fuse, RCD, meter give fuse
    ''' &gt; RCD &gt; meter &gt; downstream elements.
    ''' </summary>
    Private Function RekursionZweigDDS(Zweig As clsZweig, ByRef xrc As Xml.Linq.XElement) As System.Exception
        Try
            ' Anzahl Circuits auf dem Stromkreis
            Dim iC As Integer = 0
            Dim xc As Xml.Linq.XElement()
            Dim RCD As clsSicherung
            For Each Objekt In Zweig.Objekte_ohne_Leitung
                If Objekt IsNot Nothing Then
                    Dim xcx As Xml.Linq.XElement
                    ' FI and LSFI devices become RCD elements and meters become meter elements.
                    ' Any other object becomes a circuit that uses it as its protective device.
                    If Objekt.ClassID = clsDef.enmClassID.Sicherung_FI OrElse Objekt.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                        xcx = Create_RCD_Element(Zweig, Objekt, Nothing, RCD)
                    ElseIf Objekt.ClassID = clsDef.enmClassID.Zaehler Then
                        xcx = Create_Zaehler_Element(Objekt)
                    Else
                        xcx = Create_Circuit_Element(Zweig, Objekt)
                    End If
                    If xcx IsNot Nothing Then
                        iC += 1
                        ' The array grows by one slot per element, which keeps the objects in
                        ' their branch order.
                        ReDim Preserve xc(iC - 1)
                        xc(iC - 1) = xcx
                    End If
                End If
            Next
            ' A branch without any objects still gets one circuit built from the branch alone, so
            ' there is always an innermost element to receive the downstream distribution.
            If iC = 0 Then
                ReDim xc(0)
                xc(0) = Create_Circuit_Element(Zweig, Nothing)
                iC = 1
            End If
            ' The downstream distribution is written before the chain is nested. Any error from it
            ' is returned only after nesting, with xrc already set.
            Dim ex As System.Exception = RekursionVerteilung(Zweig, Zweig.Out_Verteilung, xc(iC - 1))
            ' Walking backwards puts each element inside the one before it. With three elements,
            ' xc(2) goes into xc(1) first, then xc(1) into xc(0).
            For i = iC - 1 To 1 Step -1
                xc(i - 1).Add(xc(i))
            Next
            xrc = xc(0)
            Return ex
        Catch ex As System.Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Sorts the branch objects into one RCD, one meter (the last of each kind wins) and the
    ''' remaining protective devices, which become a chain of circuits. With an RCD, xrc becomes the
    ''' RCD element holding the chain; without one, xrc becomes the first circuit. The downstream
    ''' distribution goes into the innermost circuit, or into the RCD element when no circuit is
    ''' made.
    ''' </summary>
    Private Function RekursionZweigSonst(Zweig As clsZweig, ByRef xrc As Xml.Linq.XElement) As System.Exception
        Try
            Dim ex As System.Exception = Nothing
            Dim RCD As clsObjekt = Nothing
            Dim Zaehler As clsObjekt = Nothing
            Dim ObjektListe As New List(Of clsObjekt)
            For Each Objekt In Zweig.Objekte_ohne_Leitung
                If Objekt IsNot Nothing Then
                    If Objekt.ClassID = clsDef.enmClassID.Sicherung_FI OrElse Objekt.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                        RCD = Objekt
                    ElseIf Objekt.ClassID = clsDef.enmClassID.Zaehler Then
                        Zaehler = Objekt
                    Else
                        ObjektListe.Add(Objekt)
                    End If
                End If
            Next
            ' Anzahl Circuits auf dem Stromkreis
            Dim iC As Integer = 0
            ' xc starts with one slot so that xc(0) can be read and filled even when
            ' Create_Circuit_Elemente does not resize the array.
            Dim xc(0) As Xml.Linq.XElement
            ' Setting xrc to Nothing marks that there is no RCD wrapper. Further down, this makes
            ' xc(0) the result.
            If RCD Is Nothing Then
                ' Create_Circuit_Elemente returns at least 1 in every case, so xc(iC - 1) exists
                ' here.
                iC = Create_Circuit_Elemente(Zweig, ObjektListe, xc)
                ex = RekursionVerteilung(Zweig, Zweig.Out_Verteilung, xc(iC - 1))
                xrc = Nothing
            Else
                ' Anzahl Circuits auf dem Stromkreis
                iC = 0
                ' For GMC_Profitest, fi_ls is only set when Create_RCD_Element builds an extra LS
                ' for an LSFI device. It is inserted at the front so it becomes the outermost
                ' circuit.
                If Def.Typ = enmXML_Typ.GMC_Profitest Then
                    ' Profitest kann keine RCDs an Circuits anschliessen.
                    Dim fi_ls As clsSicherung
                    xrc = Create_RCD_Element(Zweig, RCD, Nothing, fi_ls)
                    If fi_ls IsNot Nothing Then
                        ObjektListe.Insert(0, fi_ls)
                    End If
                    ' Circuits are made only when the line has a length or devices remain.
                    ' Otherwise the RCD element alone stands for the branch.
                    If Zweig.Leitung.Param_Laenge > 0.0 OrElse ObjektListe.Count > 0 Then
                        iC = Create_Circuit_Elemente(Zweig, ObjektListe, xc)
                    End If
                Else
                    ' Other formats give the RCD element the first remaining device as its
                    ' overcurrent protection (the ocp_ attributes), and only the devices after it
                    ' become circuits. Example: RCD, LS1 and LS2 give an RCD element describing
                    ' LS1 and one circuit for LS2; RCD and LS1 alone give no circuit.
                    If ObjektListe.Count = 0 Then
                        Dim LS As clsSicherung
                        xrc = Create_RCD_Element(Zweig, RCD, Nothing, LS)
                    Else
                        Dim LS As clsSicherung
                        xrc = Create_RCD_Element(Zweig, RCD, ObjektListe(0), LS)
                        If ObjektListe.Count > 1 Then
                            ObjektListe.RemoveAt(0)
                            iC = Create_Circuit_Elemente(Zweig, ObjektListe, xc)
                        End If
                    End If
                End If
                If iC = 0 Then
                    ' When no circuit was made, one plain circuit for the branch is still added if
                    ' the line has a length, or for enmXML_Typ.Unknown and enmXML_Typ.Sonel.
                    If Zweig.Leitung.Param_Laenge > 0.0 OrElse Me.Def.Typ = enmXML_Typ.Unknown OrElse Me.Def.Typ = enmXML_Typ.Sonel Then
                        ' In der XML-Datei wird immer ein Circuit erwartet!
                        iC = 1
                        xc(0) = Create_Circuit_Element(Zweig, Nothing)
                    End If
                End If
                ' Without any circuit, the downstream distribution is written straight into the
                ' RCD element.
                If iC > 0 Then
                    ex = RekursionVerteilung(Zweig, Zweig.Out_Verteilung, xc(iC - 1))
                Else
                    ex = RekursionVerteilung(Zweig, Zweig.Out_Verteilung, xrc)
                End If
            End If
            If ex IsNot Nothing Then
                Return ex
            End If
            ' Create_Zaehler_Element puts the meter on the project element for these formats and
            ' returns Nothing, so it is not added under the RCD element or the first circuit too.
            If Zaehler IsNot Nothing AndAlso Def.Typ <> enmXML_Typ.GMC_Profitest Then ' bei Profitest kein Export der Zähler
                Dim xeZaehler As Xml.Linq.XElement
                If xrc Is Nothing Then
                    xeZaehler = Create_Zaehler_Element(Zaehler)
                    If xeZaehler IsNot Nothing Then
                        xc(0).Add(xeZaehler)
                    End If
                Else
                    xeZaehler = Create_Zaehler_Element(Zaehler)
                    If xeZaehler IsNot Nothing Then
                        xrc.Add(xeZaehler)
                    End If
                End If
            End If
            ' Nests the circuits the same way as the DDS_CAD path, so xc(0) is outermost. With iC
            ' of 0 or 1 the loop does not run.
            For i = iC - 2 To 0 Step -1
                xc(i).Add(xc(i + 1))
            Next
            ' Without an RCD, the first circuit is the branch element. With one, the circuit chain
            ' goes into the RCD element; when no circuit was made, xc(0) is still Nothing, which
            ' XElement.Add ignores.
            If (xrc Is Nothing) Then
                xrc = xc(0)
            Else
                xrc.Add(xc(0))
            End If
            Return Nothing
        Catch ex As System.Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Makes one circuit per object and returns how many it made. Only the first circuit uses the
    ''' real branch and so carries the line data. Later circuits use a temporary branch without a
    ''' line that copies the conductor flags and PEN setting. An empty list gives one circuit for
    ''' the branch alone, and 1 is returned. ReDim replaces the caller's array.
    ''' </summary>
    Private Function Create_Circuit_Elemente(Zweig As clsZweig, CircuitObjektListe As List(Of clsObjekt), ByRef xc As Xml.Linq.XElement()) As Integer
        Dim iC As Integer = 1
        If CircuitObjektListe.Count > 0 Then
            ReDim xc(CircuitObjektListe.Count - 1)
            iC = CircuitObjektListe.Count
            '  Nur das erste Objekt ist Pflicht, dann noch weitere als Steckdosen oder Lampen
            xc(0) = Create_Circuit_Element(Zweig, CircuitObjektListe(0))
            If CircuitObjektListe.Count > 1 Then
                ' zF exists only to feed Create_Circuit_Element. With Leitung Nothing,
                ' GetLeitungsParameter returns empty line data and numberofconduction "0", so
                ' these circuits carry only the device data and the copied conductor flags.
                Dim zF As clsZweig = Netz.CreateObjekt(clsDef.enmClassID.Zweig, "", -1)
                zF.Leitung = Nothing
                zF.Verschaltung.Param_Leiter = Zweig.Verschaltung.Param_Leiter
                zF.Verschaltung.Param_PEN = Zweig.Verschaltung.Param_PEN
                For zc = 1 To CircuitObjektListe.Count - 1
                    xc(zc) = Create_Circuit_Element(zF, CircuitObjektListe(zc))
                Next
            End If
        Else
            xc(0) = Create_Circuit_Element(Zweig, Nothing)
        End If
        Return iC
    End Function

    ''' <summary>
    ''' Saves the whole document, including boards this export did not touch, to DateinameZiel. A
    ''' failure comes back as the return value instead of being thrown.
    ''' </summary>
    Public Function Speichern() As System.Exception
        Try
            xd.Save(DateinameZiel)
            Return Nothing
        Catch ex As System.Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Passes the export file to an external program located through a registry key in the current
    ''' user's hive. It returns silently when the key is missing or the user answers No. It waits up
    ''' to two minutes while the UI keeps processing messages, then shows a message for the
    ''' program's exit code. Exceptions go to AppError.
    ''' </summary>
    Public Sub KommunikationGMC(datei As String)
        ' ETC.exe --file=C:\file.xml --language=German --todo=SendFile --device=Profitest_M

        Dim startup_exe As String = ""
        Dim option_language As String = " --language=German"
        Dim option_file As String = ""
        Dim option_todo As String = ""
        Dim todo As String = "SendFile"
        Dim option_device As String = " --device=Profitest_M"

        Try
            Dim regInstKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Gossen-Metrawatt\GMC-I ETC")
            If (regInstKey Is Nothing) Then
                Exit Sub
            End If
            If Rueckfrage("Exportdaten an 'Profitest M'-Gerät übertragen?", "", System.Windows.MessageBoxButton.YesNo, Nothing) <> System.Windows.MessageBoxResult.Yes Then
                Exit Sub
            End If

            ' The program path is the InstallationPath registry value with the executable name
            ' appended.
            startup_exe = regInstKey.GetValue("InstallationPath") & "\ETC.exe"
            regInstKey.Close()

            ' The path is wrapped in quotes so a path with spaces reaches the program as one
            ' argument. An empty datei sends no file option at all.
            If datei <> "" Then
                option_file = " --file=""" & datei & """"
            End If
            option_todo = " --todo=" & todo

            Dim p As Process = New Process()
            p.StartInfo = New System.Diagnostics.ProcessStartInfo(startup_exe, option_language & option_file & option_todo & option_device)
            p.Start()
            ' TickCount differences are in milliseconds, so 120000 is two minutes. Each
            ' WaitForExit waits 100 ms, and DoEvents keeps the window responsive between waits.
            Dim myTick = System.Environment.TickCount
            Dim Timeout = 120000
            While (p.WaitForExit(100) = False And System.Environment.TickCount - myTick < Timeout)
                System.Windows.Forms.Application.DoEvents()
            End While
            ' Exit codes 0, 203, 204 and 205 have their own messages. Any other code is shown with
            ' its number.
            Select Case p.ExitCode
                Case 0 'Datei erfolgreich übertagen
                    Hinweis(Translate("Exportdaten wurden erfolgreich übertragen"), "", System.Windows.MessageBoxButton.OK, Nothing)
                Case 203 'Kein Device gefunden
                    Hinweis(Translate("Kein 'Profitest M'-Gerät gefunden!"), "", System.Windows.MessageBoxButton.OK, Nothing)
                Case 204
                    Hinweis(Translate("Exportdatei nicht gefunden!"), "", System.Windows.MessageBoxButton.OK, Nothing)
                Case 205 'Datentransfer fehlgeschlagen
                    Hinweis(Translate("Fehler bei der Datenübertragung!"), "", System.Windows.MessageBoxButton.OK, Nothing)
                Case Else
                    Hinweis(Translate(String.Format("Fehler {0} bei der Datenübertragung!", CStr(p.ExitCode))), "", System.Windows.MessageBoxButton.OK, Nothing)
            End Select
        Catch ex As System.Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' A consumer must sit inside a circuit. If the target already is a circuit element
    ''' (Def.Element_Stromkreis), the consumer goes straight in. Otherwise a circuit without
    ''' protective device and without line is built from the consumer's conductor flags to wrap it.
    ''' </summary>
    Private Function VerbraucherAnschliessen(Zweig_davor As clsZweig, Verbraucher As clsVerbraucher, ByRef xrcv As Xml.Linq.XElement) As System.Exception
        Try
            Dim xrc As Xml.Linq.XElement = Create_Verbraucher_Element(Verbraucher)
            If xrcv.Name = Def.Element_Stromkreis Then
                xrcv.Add(xrc)
            Else
                Dim zF As clsZweig = Netz.CreateObjekt(clsDef.enmClassID.Zweig, "", -1)
                zF.Leitung = Nothing
                zF.Verschaltung.Param_Leiter = Verbraucher.Verschaltung.Param_Leiter
                Dim xe As Xml.Linq.XElement = Create_Circuit_Element(zF, Nothing)
                xe.Add(xrc)
                xrcv.Add(xe)
            End If
            Return Nothing
        Catch ex As System.Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Builds one circuit element from the branch's line data and an optional protective device.
    ''' With Schutzorgan Nothing, the id, CAD id, article id, name and comment come from the branch;
    ''' otherwise they come from the device. GMC_Profitest gets a short attribute set with a dbno,
    ''' and the other formats get the full set.
    ''' </summary>
    Private Function Create_Circuit_Element(Zweig As clsZweig, Schutzorgan As clsObjekt) As Xml.Linq.XElement
        ' Parameter Circuit
        Dim Circuit_Name As String, Circuit_IDENTIFIER As String, Circuit_characteristic As String
        Dim Circuit_nominalcurrent As String, Circuit_nominalfaultcurrent As String, Circuit_position As String
        Dim Circuit_typeofconduction As String, Circuit_numberofconduction As String, Circuit_crosssection As String, Circuit_crosssectionEarthShield As String, Circuit_Length As String, Circuit_leads As String

        ' Init Circuit Element
        Dim xc As Xml.Linq.XElement = New Xml.Linq.XElement(Def.Element_Stromkreis)

        ' Schutzorganparameter ermitteln
        GetSchutzorganParameter(Schutzorgan, Circuit_Name, Circuit_IDENTIFIER, Circuit_characteristic, Circuit_nominalcurrent, Circuit_nominalfaultcurrent, Circuit_position)

        GetLeitungsParameter(Zweig.Leitung, Zweig.Verschaltung, Circuit_typeofconduction, Circuit_numberofconduction, Circuit_crosssection, Circuit_crosssectionEarthShield, Circuit_Length, Circuit_leads)

        ' Text berechnen
        If String.IsNullOrEmpty(Circuit_Name) Then
            ' An empty device name falls back to the branch name.
            Circuit_Name = Zweig.Param_Name
        End If
        ' Except for DDS_CAD, the conductor list is appended unless the name already contains it.
        ' Example: name "F1" and leads "L1,N,PE" give "F1 L1,N,PE", and an empty name becomes just
        ' "L1,N,PE".
        If Def.Typ <> enmXML_Typ.DDS_CAD Then
            If String.IsNullOrEmpty(Circuit_Name) Then
                Circuit_Name = Circuit_leads
            ElseIf InStr(Circuit_Name, Circuit_leads) <= 0 Then
                Circuit_Name = Circuit_Name & " " & Circuit_leads
            End If
        End If

        ' Attribute setzen
        Dim ID As String, CadObjectId As String, ArticleID As String, Name As String
        Dim pole As Integer = 0, hasNShutdown As Boolean = False
        Dim Comment As String

        If Schutzorgan Is Nothing Then
            ID = getID(Zweig)
            CadObjectId = Zweig.Param_CadObjectId
            ArticleID = Zweig.Param_ArticleId
            Name = Zweig.BMK
            Comment = Zweig.Param_Kommentar
        Else
            ID = getID(Schutzorgan)
            CadObjectId = Schutzorgan.Param_CadObjectId
            ArticleID = Schutzorgan.Param_ArticleId
            Comment = Schutzorgan.Param_Kommentar
            ' hasNShutdown marks a device that also switches neutral: 4 poles on a three-phase
            ' connection, or 2 poles on a single-phase one. Only VerteilerObjekt devices are
            ' checked; all others keep False.
            If TypeOf Schutzorgan Is VerteilerObjekt Then
                Name = CType(Schutzorgan, VerteilerObjekt).BMK
                pole = CType(Schutzorgan, VerteilerObjekt).Param_AnzahlPole
                If Zweig.Verschaltung.Drehstrom Then
                    If pole = 4 Then hasNShutdown = True
                Else
                    If pole = 2 Then hasNShutdown = True
                End If
            End If
        End If
        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            DefAttribute(xc, "dbno", Getdbno())
            DefAttribute(xc, "id", ID)
            DefAttribute(xc, "txt", Circuit_Name)
            DefAttribute(xc, "Comment", Comment)
            DefAttribute(xc, "nominalcurrent", Circuit_nominalcurrent)
            DefAttribute(xc, "characteristic", Circuit_characteristic)
            DefAttribute(xc, "typeofconduction", Circuit_typeofconduction)
            DefAttribute(xc, "numberofconduction", Circuit_numberofconduction)
            DefAttribute(xc, "crosssection", Circuit_crosssection)
        Else
            DefAttribute(xc, "id", ID)
            DefAttribute(xc, "Name", Name)
            DefAttribute(xc, "Text", Circuit_Name)
            DefAttribute(xc, "Comment", Comment)
            DefAttribute(xc, "characteristic", Circuit_characteristic)
            DefAttribute(xc, "IDENTIFIER", Circuit_IDENTIFIER)
            DefAttribute(xc, "nominalcurrent", Circuit_nominalcurrent)
            DefAttribute(xc, "nominalfaultcurrent", Circuit_nominalfaultcurrent)
            DefAttribute(xc, "typeofconduction", Circuit_typeofconduction)
            DefAttribute(xc, "numberofconduction", Circuit_numberofconduction)
            ' Counts only the phase flags of the branch, so a three-phase branch gives 3 whatever
            ' its N and PE conductors are.
            DefAttribute(xc, "numberofpoles", NumberOfPoles(Zweig.Verschaltung))
            DefAttribute(xc, "crosssection", Circuit_crosssection)
            DefAttribute(xc, "crosssectionEarthShield", Circuit_crosssectionEarthShield)
            DefAttribute(xc, "Length", Circuit_Length)
            DefAttribute(xc, "leads", Circuit_leads)
            DefAttribute(xc, "LoadWattage", "")
            DefAttribute(xc, "LoadAmpere", "")
            DefAttribute(xc, "CadObjectId", CadObjectId)
            DefAttribute(xc, "ArticleID", ArticleID)
            ' LCase turns the Boolean into "true" or "false".
            DefAttribute(xc, "hasNShutdown", LCase(hasNShutdown))
            If Not String.IsNullOrEmpty(Circuit_position) Then
                DefAttribute(xc, "position", Circuit_position)
            End If
            ' Only DDS_CAD receives the network's permitted voltage drop, with a decimal comma
            ' turned into a point. The other formats get an empty attribute.
            If Def.Typ = enmXML_Typ.DDS_CAD Then
                DefAttribute(xc, "VOLTAGEDROP", Replace(Netz.Param_U_zul, ",", "."))
            Else
                DefAttribute(xc, "VOLTAGEDROP", "")
            End If
        End If
        Return xc
    End Function

    ''' <summary>
    ''' Builds the RCD element. For GMC_Profitest, an LSFI device is written with characteristic
    ''' RCBO, and LS returns a new LS device carrying the RCD's characteristic and rated current so
    ''' the caller can add it as a circuit. In every other case LS is not assigned. The other
    ''' formats describe the overcurrent device Schutzorgan in the ocp_ attributes.
    ''' </summary>
    Private Function Create_RCD_Element(Zweig As clsZweig, RCD As clsSicherung, Schutzorgan As clsObjekt, ByRef LS As clsSicherung) As Xml.Linq.XElement
        Dim RCD_Name As String, RCD_IDENTIFIER As String, RCD_characteristic As String, RCD_nominalcurrent As String, RCD_nominalfaultcurrent As String, RCD_position As String = ""
        Dim ocp_Name As String, ocp_IDENTIFIER As String, ocp_characteristic As String, ocp_nominalcurrent As String, ocp_nominalfaultcurrent As String, ocp_position As String
        Dim hasNShutdown As Boolean = False

        ' Init RCD Element
        Dim xe As Xml.Linq.XElement = New Xml.Linq.XElement(Def.Element_RCD)

        ' Schutzorganparameter ermitteln
        GetSchutzorganParameter(RCD, RCD_Name, RCD_IDENTIFIER, RCD_characteristic, RCD_nominalcurrent, RCD_nominalfaultcurrent, RCD_position)

        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            DefAttribute(xe, "dbno", Getdbno())
            DefAttribute(xe, "id", getID(RCD))
            DefAttribute(xe, "txt", RCD_Name)
            DefAttribute(xe, "Comment", RCD.Param_Kommentar)
            DefAttribute(xe, "nominalcurrent", RCD_nominalcurrent)
            DefAttribute(xe, "nominalfaultcurrent", RCD_nominalfaultcurrent)
            DefAttribute(xe, "type", RCD.Param_Typ)
            ' The check uses the association identifier, not the ClassID. Without loaded
            ' associations IDENTIFIER is empty, so no LS is created.
            If RCD_IDENTIFIER = "LSFI" Then
                DefAttribute(xe, "characteristic", "RCBO")
                LS = Netz.CreateObjekt(clsDef.enmClassID.Sicherung_LS, RCD_Name, -1)
                LS.Param_Charakteristik = RCD.Param_Charakteristik
                LS.Param_Nennstrom = RCD.Nennstrom
            Else
                DefAttribute(xe, "characteristic", RCD_characteristic)
            End If
        Else
            ' zur geschützten Verteilung gehörende Sicherung ermitteln
            If Schutzorgan IsNot Nothing Then
                GetSchutzorganParameter(Schutzorgan, ocp_Name, ocp_IDENTIFIER, ocp_characteristic, ocp_nominalcurrent, ocp_nominalfaultcurrent, ocp_position)
            End If
            If TypeOf RCD Is VerteilerObjekt Then
                Dim pole As Integer = RCD.Param_AnzahlPole
                If Zweig.Verschaltung.Drehstrom Then
                    If pole = 4 Then hasNShutdown = True
                Else
                    If pole = 2 Then hasNShutdown = True
                End If
            End If
            DefAttribute(xe, "id", getID(RCD))
            DefAttribute(xe, "Text", RCD_Name)
            DefAttribute(xe, "Name", RCD.BMK)
            DefAttribute(xe, "Comment", RCD.Param_Kommentar)
            DefAttribute(xe, "Characteristic", RCD_characteristic)
            DefAttribute(xe, "IDENTIFIER", RCD_IDENTIFIER)
            DefAttribute(xe, "type", RCD.Param_Typ)
            DefAttribute(xe, "nominalcurrent", RCD_nominalcurrent)
            DefAttribute(xe, "nominalfaultcurrent", RCD_nominalfaultcurrent)
            DefAttribute(xe, "numberofpoles", NumberOfPoles(Zweig.Verschaltung))
            DefAttribute(xe, "Manufacturer", "")
            DefAttribute(xe, "ArticleID", RCD.Param_ArticleId)
            DefAttribute(xe, "CadObjectId", RCD.Param_CadObjectId)
            DefAttribute(xe, "hasNShutdown", LCase(hasNShutdown))
            If Not String.IsNullOrEmpty(RCD_position) Then
                DefAttribute(xe, "position", RCD_position)
            End If
            ' When no Schutzorgan is given, the ocp_ strings stay Nothing, and DefAttribute writes
            ' them as empty attributes.
            DefAttribute(xe, "ocp_nominalcurrent", ocp_nominalcurrent)
            DefAttribute(xe, "ocp_nominalfaultcurrent", ocp_nominalfaultcurrent)
            DefAttribute(xe, "ocp_Name", ocp_Name)
            DefAttribute(xe, "ocp_Characteristic", ocp_characteristic)
            DefAttribute(xe, "ocp_IDENTIFIER", ocp_IDENTIFIER)
            DefAttribute(xe, "ocp_Text", "")
            DefAttribute(xe, "ocp_Manufacturer", "")
            DefAttribute(xe, "ocp_ArticleID", "")
            If Not String.IsNullOrEmpty(ocp_position) Then
                DefAttribute(xe, "ocp_position", ocp_position)
            End If
        End If
        Return xe
    End Function

    ''' <summary>
    ''' For formats other than DDS_CAD, the meter is appended directly to the project element
    ''' (ExportAnlage.xp) and Nothing is returned, so the caller adds it nowhere else. This needs
    ''' WriteAnlage to have set ExportAnlage first.
    ''' </summary>
    Private Function Create_Zaehler_Element(Zaehler As clsZaehler) As Xml.Linq.XElement
        Dim position As String

        ' Init Zaehler Element
        Dim xe As Xml.Linq.XElement = New Xml.Linq.XElement(Def.Element_Zaehler)

        DefAttribute(xe, "id", getID(Zaehler))
        DefAttribute(xe, "Text", Zaehler.Param_Name)
        DefAttribute(xe, "Name", Zaehler.BMK)
        If Def.Typ = enmXML_Typ.DDS_CAD Then
            DefAttribute(xe, "type", Zaehler.Param_Kommentar)
            DefAttribute(xe, "ArticleID", Zaehler.Param_ArticleId)
        Else
            DefAttribute(xe, "type", clsZaehler.Bezeichnung(Zaehler.Param_Typ))
        End If
        Dim Verteilung As clsObjekt = Nothing
        ' circuit_id names the distribution at output 1 of the meter's branch, and is written only
        ' when that output is a distribution.
        If Zaehler.Zweig.Get_ConnectionOUT(Verteilung, 1) Then
            If TypeOf Verteilung Is clsVerteilung Then
                DefAttribute(xe, "circuit_id", getID(Verteilung))
            End If
        End If
        DefAttribute(xe, "ratio", GetRatio(Zaehler))
        ' position is the meter's 1-based place among its branch's non-line objects. The attribute
        ' is left out when the meter is not found there.
        If GetObjektZweigPosition(Zaehler, position) Then
            DefAttribute(xe, "position", position)
        End If
        If Def.Typ <> enmXML_Typ.DDS_CAD Then
            ' der Zähler wird in XML-Datei nicht dem Circuit angehängt
            ' Der Zähler wird direkt an die Anlage angeschlossen und nicht an den ersten Stromkreis.
            ExportAnlage.xp.Add(xe)
            Return Nothing
        End If
        Return xe
    End Function

    ''' <summary>
    ''' The line data comes from the branch feeding the consumer's input distribution. When there is
    ''' no such branch, GetLeitungsParameter returns empty values and "0" conductors.
    ''' </summary>
    Private Function Create_Verbraucher_Element(Verbraucher As clsVerbraucher) As Xml.Linq.XElement
        ' Init Verbraucher Element
        Dim xe As New Xml.Linq.XElement(Def.Element_Verbraucher)

        Dim Location As String
        Dim Name As String
        Dim type As String
        Dim IDENTIFIER As String

        GetVerbraucherparameter(Verbraucher, Name, type, Location, IDENTIFIER)

        Dim Verteilung As clsVerteilung
        Dim o As clsObjekt
        Dim Leitung As clsLeitung = Nothing
        If Verbraucher.Get_ConnectionIN(Verteilung) Then
            If Verteilung.Get_ConnectionIN(o) AndAlso TypeOf o Is clsZweig Then
                Leitung = CType(o, clsZweig).Leitung
            End If
        End If

        Dim typeofconduction As String
        Dim numberofconduction As String
        Dim crosssection As String
        Dim crosssectionEarthShield As String
        Dim Length As String
        Dim leads As String
        GetLeitungsParameter(Leitung, Verbraucher.Verschaltung, typeofconduction, numberofconduction, crosssection, crosssectionEarthShield, Length, leads)

        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            DefAttribute(xe, "dbno", Getdbno())
            DefAttribute(xe, "id", getID(Verbraucher))
            DefAttribute(xe, "txt", Name)
            DefAttribute(xe, "type", type)
            DefAttribute(xe, "typeofconduction", typeofconduction)
            DefAttribute(xe, "numberofconduction", numberofconduction)
            DefAttribute(xe, "crosssection", crosssection)
            ' For GMC_Profitest every consumer location must appear in the template's selection
            ' list. An empty location gets a fixed placeholder text. A location not yet among the
            ' LISTITEM siblings of LIST64_last is added after it with the last id plus one, padded
            ' by PadL to three characters with "0": last id 12 gives 13. Without LIST64_last, the
            ' location is only written on the consumer.
            If String.IsNullOrEmpty(Location) Then
                Location = "nicht definiert"
            End If
            If LIST64_last IsNot Nothing Then
                Dim xcx As Xml.Linq.XElement = (From el In LIST64_last.Parent.Elements("LISTITEM")
                                                Where clsXDoc.GetAttributeString(el, "txt", Nothing) = Location
                                                Select el).FirstOrDefault
                If xcx Is Nothing Then
                    Dim id As String = SyviNor.clsTools.PadL(CInt(clsXDoc.GetAttributeString(LIST64_last, "id", Nothing)) + 1, 3, "0"c)
                    xcx = New Xml.Linq.XElement("LISTITEM")
                    DefAttribute(xcx, "id", id)
                    DefAttribute(xcx, "txt", Location)
                    LIST64_last.AddAfterSelf(xcx)
                    LIST64_last = xcx
                End If
            End If
            DefAttribute(xe, "location", Location)
        Else
            DefAttribute(xe, "id", getID(Verbraucher))
            DefAttribute(xe, "Text", Name)
            DefAttribute(xe, "Name", Verbraucher.BMK)
            DefAttribute(xe, "IDENTIFIER", IDENTIFIER)
            DefAttribute(xe, "type", type)
            DefAttribute(xe, "leads", leads)
            DefAttribute(xe, "typeofconduction", typeofconduction)
            DefAttribute(xe, "numberofconduction", numberofconduction)
            DefAttribute(xe, "numberofpoles", NumberOfPoles(Verbraucher.Verschaltung))
            DefAttribute(xe, "crosssection", crosssection)
            DefAttribute(xe, "Location", Location)
            DefAttribute(xe, "Location_Storey", "")
            DefAttribute(xe, "CadObjectId", Verbraucher.Param_CadObjectId)
        End If
        Return xe
    End Function

    ''' <summary>
    ''' Name is the caller's label: the board name VerteilerEbene1 at the top level, and Param_Name2
    ''' for inner distributions through the overload below.
    ''' </summary>
    Private Function Create_Verteiler_Element(Verteilung As clsVerteilung, Name As String) As Xml.Linq.XElement
        Dim vb As New Xml.Linq.XElement(Def.Element_Verteiler)
        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            DefAttribute(vb, "dbno", Getdbno())
            DefAttribute(vb, "id", getID(Verteilung))
            DefAttribute(vb, "txt", Name)
        Else
            DefAttribute(vb, "id", getID(Verteilung))
            DefAttribute(vb, "Name", Name)
            DefAttribute(vb, "Text", "")
            DefAttribute(vb, "Comment", Verteilung.Param_Kommentar)
            DefAttribute(vb, "Location_Storey", "")
            DefAttribute(vb, "Location", "")
        End If
        Return vb
    End Function
    Private Function Create_Verteiler_Element(Verteilung As clsVerteilung) As Xml.Linq.XElement
        Return Create_Verteiler_Element(Verteilung, Verteilung.Param_Name2)
    End Function

    Private Function Create_PROFITEST_M_Element() As Xml.Linq.XElement
        Dim ProfitestM As Xml.Linq.XElement = New Xml.Linq.XElement("PROFITEST_M")
        DefAttribute(ProfitestM, "date", Format(Now, "dd.MM.yyyy hh:mm:ss"))
        DefAttribute(ProfitestM, "language", "German")
        DefAttribute(ProfitestM, "country", "Germany")
        DefAttribute(ProfitestM, "version", GetGMC_Version)
        Return ProfitestM
    End Function

    ''' <summary>
    ''' The id is the cover sheet's project number, or Projekt.ProjektID when that is empty, and
    ''' ProjektName is the building name. Formats other than GMC_Profitest also get the installation
    ''' address parsed from the cover sheet and the responsible person.
    ''' </summary>
    Private Function Create_Projekt_Element(ProjektName As String) As Xml.Linq.XElement
        Dim Projekt_id As String
        ' Init Projekt Element
        Dim xp As Xml.Linq.XElement = New Xml.Linq.XElement(Def.Element_Projekt)

        Projekt_id = Me.Projekt.Deckblatt.Projektnummer

        If String.IsNullOrEmpty(Projekt_id) Then
            Projekt_id = Projekt.ProjektID
        End If

        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            DefAttribute(xp, "dbno", Getdbno())
            DefAttribute(xp, "id", Projekt_id)        ' Projektbezeichnung
            DefAttribute(xp, "txt", ProjektName)      ' Projektgebäude bzw. Anlagenschild
        Else
            DefAttribute(xp, "id", Projekt_id)     ' Projektnummer 
            DefAttribute(xp, "Name1", ProjektName)      ' Projektbezeichnung - Projektgebäude

            Dim Address_Line1 As String
            Dim ZIP As String
            Dim City As String
            Dim Phone_No As String
            Dim Fax_No As String
            Dim Email As String
            ParseAdresse(Projekt.Deckblatt.Installationsort, Address_Line1, ZIP, City, Email, Phone_No, Fax_No)
            DefAttribute(xp, "Address_Line1", Address_Line1)
            DefAttribute(xp, "Zip", ZIP)
            DefAttribute(xp, "City", City)
            DefAttribute(xp, "Phone_No", Phone_No)
            DefAttribute(xp, "Fax_No", Fax_No)
            DefAttribute(xp, "E-Mail", Email)
            DefAttribute(xp, "Nominated_Person", Projekt.Deckblatt.Verantwortlich)
            If Def.Typ = enmXML_Typ.DDS_CAD Then
                DefAttribute(xp, "Comment", ProjektName)
            Else
                DefAttribute(xp, "Comment", "aus epINSTROM übernommen")
            End If
        End If
        Return xp
    End Function

    ''' <summary>
    ''' Fills the customer from the cover sheet's client fields through
    ''' ParseCustomer_from_Deckblatt. GMC_Profitest keeps only the dbno, id and name.
    ''' </summary>
    Private Function Create_Customer_Element() As Xml.Linq.XElement
        ' Init Customer Element
        Dim xp As Xml.Linq.XElement = New Xml.Linq.XElement("CUSTOMER")

        Dim Customer_id As String
        Dim Customer_Name1 As String
        Dim Customer_Address_Line1 As String
        Dim Customer_ZIP As String
        Dim Customer_City As String
        Dim Customer_Email As String
        Dim Customer_Phone_No As String
        Dim Customer_Fax_No As String

        ParseCustomer_from_Deckblatt(Customer_id, Customer_Name1, Customer_Address_Line1, Customer_ZIP, Customer_City, Customer_Email, Customer_Phone_No, Customer_Fax_No)

        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            DefAttribute(xp, "dbno", Getdbno())
            DefAttribute(xp, "id", Customer_id)
            DefAttribute(xp, "txt", Customer_Name1)
        Else
            DefAttribute(xp, "id", Customer_id)
            DefAttribute(xp, "Name1", Customer_Name1)
            DefAttribute(xp, "Address_Line1", Customer_Address_Line1)
            DefAttribute(xp, "Zip", Customer_ZIP)
            DefAttribute(xp, "City", Customer_City)
            DefAttribute(xp, "Phone_No", Customer_Phone_No)
            DefAttribute(xp, "Fax_No", Customer_Fax_No)
            DefAttribute(xp, "E-Mail", Customer_Email)
        End If
        Return xp
    End Function

    ''' <summary>
    ''' Fills all six outputs for one protective device; with Nothing, every output is empty. The
    ''' characteristic depends on device type and format: circuit breakers map their protection type
    ''' to UMZ, AMZ or UMZ+AMZ, motor protection gives MSS or MSS/ plus its class, and fuses give
    ''' their own characteristic. For GMC_Profitest, a gL characteristic is then replaced by a
    ''' time-rated text.
    ''' </summary>
    Private Sub GetSchutzorganParameter(Schutzorgan As clsObjekt, ByRef Name As String, ByRef IDENTIFIER As String, ByRef characteristic As String, ByRef nominalcurrent As String, ByRef nominalfaultcurrent As String, ByRef position As String)
        IDENTIFIER = ""
        position = ""
        If Schutzorgan Is Nothing Then
            Name = ""
            characteristic = ""
            nominalcurrent = ""
            nominalfaultcurrent = ""
            Exit Sub
        End If
        Name = Schutzorgan.Param_Name2
        nominalcurrent = GetNominalCurrent(Schutzorgan)
        nominalfaultcurrent = GetNominalFaultcurrent(Schutzorgan)
        If TypeOf Schutzorgan Is clsLeistungsschalter Then
            With CType(Schutzorgan, clsLeistungsschalter)
                Select Case .Param_SchutzTyp
                    Case clsLeistungsschalter.enmSchutzTyp.schutzUndefiniert
                        characteristic = ""
                    Case clsLeistungsschalter.enmSchutzTyp.schutzUMZ
                        characteristic = "UMZ"
                    Case clsLeistungsschalter.enmSchutzTyp.schutzAMZ
                        characteristic = "AMZ"
                    Case clsLeistungsschalter.enmSchutzTyp.schutzUMZ_AMZ
                        characteristic = "UMZ+AMZ"
                    Case Else
                        characteristic = ""
                End Select
            End With
        ElseIf TypeOf Schutzorgan Is clsMotorschutz Then
            With CType(Schutzorgan, clsMotorschutz)
                If String.IsNullOrEmpty(.Param_Klasse) Then
                    characteristic = "MSS"
                Else
                    characteristic = "MSS/" & .Param_Klasse
                End If
            End With
        ElseIf TypeOf Schutzorgan Is clsSicherung Then
            ' For DDS_CAD, FI and LSFI devices report their fault current text, such as "30mA" for
            ' 0.03. The other formats use RCD for FI and RCBO/ plus the characteristic for LSFI,
            ' while GMC_Profitest uses the plain characteristic for LSFI.
            Select Case CType(Schutzorgan, clsSicherung).ClassID
                Case clsDef.enmClassID.Sicherung_FI
                    If Def.Typ = enmXML_Typ.DDS_CAD Then
                        characteristic = nominalfaultcurrent
                    Else
                        characteristic = "RCD"
                    End If
                Case clsDef.enmClassID.Sicherung_LSFI
                    If Def.Typ = enmXML_Typ.GMC_Profitest Then
                        characteristic = GetCharakteristik(Schutzorgan)
                    ElseIf Def.Typ = enmXML_Typ.DDS_CAD Then
                        characteristic = nominalfaultcurrent
                    Else
                        characteristic = "RCBO/" & GetCharakteristik(Schutzorgan)
                    End If
                Case Else
                    If Def.Typ = enmXML_Typ.DDS_CAD Then
                        ' For DDS_CAD, devices of class Sicherung_F, Sicherung_FLT and
                        ' Sicherung_HAK report their design, Param_Bauform, instead of a
                        ' characteristic.
                        If Schutzorgan.ClassID = clsDef.enmClassID.Sicherung_F OrElse Schutzorgan.ClassID = clsDef.enmClassID.Sicherung_FLT OrElse Schutzorgan.ClassID = clsDef.enmClassID.Sicherung_HAK Then
                            characteristic = CType(Schutzorgan, clsSicherung).Param_Bauform
                        Else
                            characteristic = GetCharakteristik(Schutzorgan)
                        End If
                    Else
                        characteristic = GetCharakteristik(Schutzorgan)
                    End If
            End Select
        Else
            characteristic = ""
        End If
        ' Profitest
        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            ' The comparison ignores case, so gL, GL and gl all qualify.
            If UCase(characteristic) = "GL" Then
                characteristic = gL_Charakteristik(Schutzorgan)
            End If
        End If
        If Associations IsNot Nothing Then
            IDENTIFIER = Associations.GetSchutzorganIdentifier(Schutzorgan)
        End If
        ' position receives the device's 1-based place in its branch, or stays empty when the
        ' device has no branch or is not found there.
        GetObjektZweigPosition(Schutzorgan, position)
    End Sub

    ''' <summary>
    ''' Picks the text from T_zul, the permitted disconnection time of the distribution at output 1
    ''' of the device's branch. The values 5, 1 and 0.4 have their own texts. Any other value, and a
    ''' missing branch or distribution, give the &lt;0.2s text.
    ''' </summary>
    Private Function gL_Charakteristik(Schutzorgan As clsObjekt) As String
        Dim Zweig As clsZweig = Schutzorgan.Zweig
        If Zweig IsNot Nothing Then
            Dim Verteilung As clsVerteilung
            If Zweig.Get_ConnectionOUT(Verteilung, 1) Then
                Select Case Verteilung.T_zul
                    Case 5
                        Return "gL/gG <5s"
                    Case 1
                        Return "gL/gG <1s"
                    Case 0.4
                        Return "gL/gG <0.4s"
                    Case Else
                        Return "gL/gG <0.2s"
                End Select
            End If
        End If
        Return "gL/gG <0.2s"
    End Function

    ''' <summary>
    ''' Casts to clsSicherung, and the only caller here reaches it with clsSicherung objects.
    ''' GMC_Profitest maps B to B/L and C to C/G; every other value passes through unchanged.
    ''' </summary>
    Private Function GetCharakteristik(Schutzorgan As clsObjekt) As String
        If Def.Typ = enmXML_Typ.GMC_Profitest Then
            Select Case CType(Schutzorgan, clsSicherung).Param_Charakteristik
                Case "B"
                    Return "B/L"
                Case "C"
                    Return "C/G"
                Case Else
                    Return CType(Schutzorgan, clsSicherung).Param_Charakteristik
            End Select
        Else
            Return CType(Schutzorgan, clsSicherung).Param_Charakteristik
        End If
    End Function

    ''' <summary>
    ''' Searches by reference identity among the branch's non-line objects. On a match it returns
    ''' True and the 1-based index as text, so the third object gives "3". An object without a
    ''' branch, or one not in the list, gives "" and False.
    ''' </summary>
    Private Function GetObjektZweigPosition(Objekt As clsObjekt, ByRef Position As String) As Boolean
        Position = ""
        If Not (Objekt.Zweig Is Nothing) Then
            For i As Integer = 1 To Objekt.Zweig.Objekte_ohne_Leitung.Count
                If (Objekt.Zweig.Objekte_ohne_Leitung(i - 1) Is Objekt) Then
                    Position = i
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts the set phase flags L1 to L3. N and PE are not counted, so three-phase gives 3 and
    ''' single-phase gives 1.
    ''' </summary>
    Private Function NumberOfPoles(Verschaltung As clsVerschaltung) As String
        Dim i As Integer = 0
        With Verschaltung
            If (.Param_Leiter And clsVerschaltung.LeiterFlags.L1) Then i += 1
            If (.Param_Leiter And clsVerschaltung.LeiterFlags.L2) Then i += 1
            If (.Param_Leiter And clsVerschaltung.LeiterFlags.L3) Then i += 1
        End With
        Return i
    End Function

    ''' <summary>
    ''' Line data is produced only for a line with a type id and, except for DDS_CAD, a positive
    ''' length; otherwise every output is empty and numberofconduction is "0". leads lists the phase
    ''' flags, then the PEN setting, and numberofconduction counts them: L1, L2, L3 with N_PE give
    ''' "L1,L2,L3,N,PE" and 5.
    ''' </summary>
    Private Sub GetLeitungsParameter(Leitung As clsLeitung, Verschaltung As clsVerschaltung, ByRef typeofconduction As String, ByRef numberofconduction As String, ByRef crosssection As String, ByRef crosssectionEarthShield As String, ByRef Length As String, ByRef leads As String)
        If Leitung IsNot Nothing AndAlso Not String.IsNullOrEmpty(Leitung.Param_BauartID) AndAlso
                ((Def.Typ = enmXML_Typ.DDS_CAD) Or (Leitung.Param_Laenge > 0.0)) Then
            Dim c As Integer = 0
            leads = ""
            With Verschaltung
                If (.Param_Leiter And clsVerschaltung.LeiterFlags.L1) Then
                    leads &= "L1,"
                    c += 1
                End If
                If (.Param_Leiter And clsVerschaltung.LeiterFlags.L2) Then
                    leads &= "L2,"
                    c += 1
                End If
                If (.Param_Leiter And clsVerschaltung.LeiterFlags.L3) Then
                    leads &= "L3,"
                    c += 1
                End If
                Select Case .Param_PEN
                    Case clsVerschaltung.enmPEN.N_PE
                        leads &= "N,PE"
                        c += 2
                    Case clsVerschaltung.enmPEN.PE
                        leads &= "PE"
                        c += 1
                    Case clsVerschaltung.enmPEN.PEN
                        leads &= "PEN"
                        c += 1
                End Select
                numberofconduction = c
                typeofconduction = Leitung.Param_BauartID
                ' The type id is cut at its first space, so "ABC 3x1.5" becomes "ABC".
                If InStr(typeofconduction, " ") Then
                    typeofconduction = Mid(typeofconduction, 1, InStr(typeofconduction, " ") - 1)
                End If
                ' The cross-section is written with a decimal point, so 1,5 under a comma culture
                ' becomes "1.5". Zero or negative values give an empty attribute.
                If Leitung.Param_Querschnitt > 0.0 Then
                    crosssection = Replace(Leitung.Param_Querschnitt, ",", ".")
                Else
                    crosssection = ""
                End If

                ' A defined line gets a length even when it is 0, written as "0m". The length
                ' keeps the culture's decimal separator.
                If Leitung.Param_Laenge > 0.0 OrElse Leitung.IstDefiniert Then
                    Length = Leitung.Param_Laenge & "m"
                Else
                    Length = ""
                End If
            End With
        Else
            leads = ""
            numberofconduction = "0"
            typeofconduction = ""
            crosssection = ""
            Length = ""
        End If
        crosssectionEarthShield = ""
    End Sub

    ''' <summary>
    ''' type combines title, device count and rated power. Title "Pump", 2 devices and 1500 W give
    ''' "Pump 2x1.5kW" (decimal separator per culture), while one device at 500 W gives "Pump 500W".
    ''' The comment field is used as the location.
    ''' </summary>
    Private Sub GetVerbraucherparameter(Verbraucher As clsVerbraucher, ByRef Name As String, ByRef type As String, ByRef Location As String, ByRef IDENTIFIER As String)
        Name = Verbraucher.Param_Name2
        type = Verbraucher.Titel & " "
        If Verbraucher.Param_AnzahlGeraete > 1 Then
            type &= Verbraucher.Param_AnzahlGeraete & "x"
        End If
        If Verbraucher.Param_PNenn >= 1000 Then
            type &= Verbraucher.Param_PNenn / 1000 & "kW"
        Else
            type &= Verbraucher.Param_PNenn & "W"
        End If
        Location = Verbraucher.Param_Kommentar
        If Associations IsNot Nothing Then
            IDENTIFIER = Associations.GetVerbraucherIdentifier(Verbraucher)
        Else
            IDENTIFIER = ""
        End If
    End Sub

    ''' <summary>
    ''' Rated current with unit A, taken by device type, with a decimal comma turned into a point.
    ''' Values of 0 or below, and other types, give "". For example, 16 gives "16A" and 0.5 gives
    ''' "0.5A".
    ''' </summary>
    Private Function GetNominalCurrent(Schutzorgan As clsObjekt) As String
        Dim RV = ""
        If TypeOf Schutzorgan Is clsSicherung Then
            If TryCast(Schutzorgan, clsSicherung).Nennstrom > 0 Then
                RV = CType(Schutzorgan, clsSicherung).Nennstrom & "A"
            End If
        ElseIf TypeOf Schutzorgan Is clsLeistungsschalter Then
            If TryCast(Schutzorgan, clsLeistungsschalter).Param_I_Bemessung > 0 Then
                RV = CType(Schutzorgan, clsLeistungsschalter).Param_I_Bemessung & "A"
            End If
        ElseIf TypeOf Schutzorgan Is clsMotorschutz Then
            If TryCast(Schutzorgan, clsMotorschutz).Param_Wert > 0 Then
                RV = CType(Schutzorgan, clsMotorschutz).Param_Wert & "A"
            End If
        End If
        Return Replace(RV, ",", ".")
    End Function

    ''' <summary>
    ''' The fault current is multiplied by 1000 and suffixed mA, so 0.03 gives "30mA". Devices other
    ''' than clsSicherung, and values of 0 or below, give "".
    ''' </summary>
    Private Function GetNominalFaultcurrent(Schutzorgan As clsObjekt) As String
        Dim RV As String = ""
        If TypeOf Schutzorgan Is clsSicherung Then
            If TryCast(Schutzorgan, clsSicherung).Fehlerstrom > 0 Then
                RV = (CType(Schutzorgan, clsSicherung).Fehlerstrom * 1000) & "mA"
            End If
        End If
        Return Replace(RV, ",", ".")
    End Function

    ''' <summary>
    ''' Returns the number FindNumber extracts from the transformer ratio text, or "" when it finds
    ''' none.
    ''' </summary>
    Private Function GetRatio(Zaehler As clsZaehler) As String
        Dim ratio As Double
        If clsTools.FindNumber(Zaehler.Param_Uebersetzung, ratio, "", True) Then
            clsTools.FindNumber(Zaehler.Param_Uebersetzung, ratio, "", True)
            Return ratio
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads the Version value from the same registry key KommunikationGMC uses. A missing key or
    ''' any exception gives the fixed fallback string. Finally closes the key on every path where it
    ''' was opened.
    ''' </summary>
    Private Function GetGMC_Version() As String
        Dim regInstKey As Microsoft.Win32.RegistryKey
        Try
            regInstKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Gossen-Metrawatt\GMC-I ETC")
            If (regInstKey Is Nothing) Then
                Return "01.38.00"
            End If
            Return regInstKey.GetValue("Version")
        Catch ex As Exception
            Return "01.38.00"
        Finally
            If regInstKey IsNot Nothing Then
                regInstKey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' An explicit import/export id wins. Otherwise the numeric class id and the object id are
    ''' joined by a dash, so class 5 and object 42 give "5-42".
    ''' </summary>
    Private Function getID(Objekt As clsObjekt) As String
        If String.IsNullOrEmpty(Objekt.Param_ImportExportId) Then
            Return CInt(Objekt.ClassID) & "-" & Objekt.ID
        Else
            Return Objekt.Param_ImportExportId
        End If
    End Function

    ''' <summary>
    ''' Increments before returning, so the first dbno handed out by an instance is 1.
    ''' </summary>
    Private Function Getdbno() As String
        dbno += 1
        Return dbno
    End Function

    ''' <summary>
    ''' The attribute is added in every case, as "" for Nothing or empty text, so each expected
    ''' attribute exists. Line breaks are removed, and a hyphen right before a break goes with it:
    ''' "Verteil-" plus line break plus "ung" becomes "Verteilung".
    ''' </summary>
    Private Sub DefAttribute(x As Xml.Linq.XElement, Name As String, Value As String)
        If String.IsNullOrEmpty(Value) Then
            x.Add(New Xml.Linq.XAttribute(Name, ""))
        Else
            Value = Replace(Value, "-" & vbNewLine, "")
            Value = Replace(Value, vbNewLine, "")
            x.Add(New Xml.Linq.XAttribute(Name, Value))
        End If
    End Sub

    Private Sub ParseCustomer_from_Deckblatt(ByRef id As String, ByRef Name As String, ByRef Address_Line1 As String, ByRef ZIP As String, ByRef City As String, ByRef Email As String, ByRef Phone_No As String, ByRef Fax_No As String)
        Dim Auftraggeber = Projekt.Deckblatt.Auftraggeber1
        If String.IsNullOrEmpty(Auftraggeber) Then
            Name = "epINSTROM"
            id = "1"
        Else
            Dim D() As String = Split(Auftraggeber, " ")
            If UBound(D) > 0 Then
                ' Wenn D(0) mit "ID=" anfängt, dann ist das erste Element die Auftraggeber_id und muss abgeschnitten werden.
                ' ansonsten haben wir keine Id und gehen von 1 aus.
                If UCase(Left(D(0), 3)) = "ID=" Then
                    id = Mid(D(0), 4)
                    Name = Trim(Mid(Auftraggeber, Len(D(0)) + 1))
                Else
                    id = "1"
                    Name = Auftraggeber
                End If
            Else
                Name = Auftraggeber
                id = "1"
            End If
        End If

        ' Adresszeile 2: Adresse\r\nPLZ Ort\tel: 123\r\nfax:123 
        ParseAdresse(Projekt.Deckblatt.Auftraggeber2, Address_Line1, ZIP, City, Email, Phone_No, Fax_No)
    End Sub

    ''' <summary>
    ''' Splits the text on line breaks. The first line is the street line, and lines starting with
    ''' tel:, fax:, e-mail: or email: fill the contact fields. Only the second line, when it is none
    ''' of those, is read as ZIP and city. Example: "Street 1", "12345 Town", "Tel: 0123" give ZIP
    ''' 12345, city Town and phone 0123. Single-line text becomes the street line.
    ''' </summary>
    Private Sub ParseAdresse(Adresse As String, ByRef Address_Line1 As String, ByRef ZIP As String, ByRef City As String, ByRef Email As String, ByRef Phone_No As String, ByRef Fax_No As String)
        Address_Line1 = ""
        ZIP = ""
        City = ""
        Email = ""
        Phone_No = ""
        Fax_No = ""
        If Not String.IsNullOrEmpty(Adresse) Then
            Dim A() As String = Split(Adresse, vbNewLine)
            If UBound(A) > 0 Then
                Address_Line1 = A(0)
                For i As Integer = 1 To UBound(A)
                    If UCase(Left(A(i), 4)) = "TEL:" OrElse UCase(Left(A(i), 4)) = "FAX:" Then
                        ParsePhoneFax(A(i), Phone_No, Fax_No)
                    ElseIf UCase(Left(A(i), 7)) = "E-MAIL:" OrElse Left(UCase(A(i)), 6) = "EMAIL:" Then
                        ParseEmail(A(i), Email)
                    Else
                        If i = 1 Then
                            ParseZipCity(A(i), ZIP, City)
                        End If
                    End If
                Next
            Else
                Address_Line1 = Adresse
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first word is the ZIP and the rest, trimmed, is the city. A single word is taken as the
    ''' city with an empty ZIP.
    ''' </summary>
    Private Sub ParseZipCity(ZipCity As String, ByRef Zip As String, ByRef City As String)
        Dim A() As String = Split(ZipCity, " ")
        If UBound(A) > 0 Then
            Zip = A(0)
            City = Trim(Mid(ZipCity, Len(A(0)) + 1))
        Else
            Zip = ""
            City = Trim(ZipCity)
        End If
    End Sub

    ''' <summary>
    ''' A line starting with fax: sets only the fax number and clears the phone. Otherwise the text
    ''' before an inner fax: becomes the phone and the text after it the fax; without fax:,
    ''' everything after the first four characters is the phone.
    ''' </summary>
    Private Sub ParsePhoneFax(TelFax As String, ByRef Tel As String, ByRef Fax As String)
        If UCase(Left(TelFax, 4)) = "FAX:" Then
            Tel = ""
            Fax = Trim(Mid(TelFax, 5))
        Else
            Dim Start As Integer = InStr(UCase(TelFax), "FAX:")
            If Start > 1 Then
                Tel = Trim(Left(TelFax, Start - 1))
                Fax = Trim(Mid(TelFax, Start + 4))
            Else
                Tel = Trim(Mid(TelFax, 5))
                Fax = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Strips an e-mail: or email: prefix, ignoring case. A line without a prefix is kept whole
    ''' only when it contains an @ after its first character.
    ''' </summary>
    Private Sub ParseEmail(E As String, ByRef Email As String)
        If Left(UCase(E), 7) = "E-MAIL:" Then
            Email = Trim(Mid(E, 8))
        ElseIf Left(UCase(E), 6) = "EMAIL:" Then
            Email = Trim(Mid(E, 7))
        ElseIf InStr(E, "@") > 1 Then
            Email = E
        Else
            Email = ""
        End If
    End Sub

    ''' <summary>
    ''' Runs only for GMC_Profitest. It finds the SELECTIONLIST with id 64 under SELECTIONLISTS and
    ''' stores its last descendant in LIST64_last, the insertion point for new consumer locations.
    ''' When the list is absent, LIST64_last stays Nothing and locations are not added to it.
    ''' Exceptions are reported through AppError.
    ''' </summary>
    Private Sub ReadTemplateInfo(xd As Xml.Linq.XDocument)
        Try
            If Def.Typ = enmXML_Typ.GMC_Profitest Then
                LIST64_last = Nothing
                Dim xcx As IEnumerable(Of Xml.Linq.XElement) = xd.Descendants("SELECTIONLISTS")
                If xcx.Count > 0 Then
                    Dim xcx2 As Xml.Linq.XElement = (From el In xcx.Elements("SELECTIONLIST")
                                                     Where clsXDoc.GetAttributeString(el, "id", Nothing) = "64"
                                                     Select el).FirstOrDefault
                    If xcx2 IsNot Nothing Then
                        Dim xx As IEnumerable(Of Xml.Linq.XElement) = xcx2.Descendants
                        LIST64_last = xx(xx.Count - 1)
                    End If
                End If
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

End Class
