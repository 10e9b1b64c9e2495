' Reads and writes the electrical network of one supply case (SpgFall) between a clsNetz model and
' an OLE DB project database, and also checks and upgrades that database's schema. Loading starts
' with RootIDEinlesen and NetzdatenEinlesen for the case row. Next, ObjekteEinlesen fills the
' ID-to-object dictionary that VerbindungenDefinieren, VerschaltungenEinlesen and
' ZweigobjekteEinlesen look objects up in, so it has to run before them. Saving replaces rows
' wholesale: InsertObjekte and InsertVerbVerschZweigobj delete and re-insert the structural
' tables, and DeleteAllObjects clears the per-type tables that the insert-only Save overloads
' write to. Pruefen copies a project file and, when its version calls for it, runs the upgrade
' steps on that copy in a fixed order, passing state between them through the shared
' MotorschutzNeu flag.
Imports SyviNor
Imports InstromKernel
Imports Kabel
Imports Verbraucher
Imports System.Data.OleDb
Imports System.IO

Public Class clsProjektDB
    ''' <summary>
    ''' Shared cable database handle, created by OpenKabelDB and released by CloseKabelDB; it is
    ''' Nothing before the first open and again after a close.
    ''' </summary>
    Public Shared KabelDB As clsKabelDB

    ''' <summary>
    ''' Stamps the project row with the current time in ZuletztGespeichert and stores the Gewerbe
    ''' flag as Gewerbebau. Returns True when at least one Projekt row with Anlage.ProjektID was
    ''' changed, and False when none matched or the update threw, in which case the error is
    ''' reported first.
    ''' </summary>
    Public Shared Function UpdateProjekt(Anlage As Netzeditor.clsAnlage, DB As clsDatabase) As Boolean
        Try
            Dim ParamList As New clsDatabase.clsParameterListe
            ParamList.Add("ZuletztGespeichert", OleDbType.Date, Now())
            ParamList.Add("Gewerbebau", OleDbType.Boolean, Anlage.Gewerbe)

            Return DB.Update("Projekt", "ProjektID = " & Anlage.ProjektID, ParamList) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the root object ID and the owning project of the supply case whose SpgFallID equals
    ''' Anlage.AnlagenID, writing them to RootID and Anlage.ProjektID. Returns False without a
    ''' message when no such case exists. When the case exists but its project row does not, a
    ''' translated exception is raised, reported together with the SQL, and False is returned.
    ''' </summary>
    Public Shared Function RootIDEinlesen(Anlage As clsAnlage, DB As clsDatabase, ByRef Netz As Netzeditor.clsNetz, ByRef RootID As Integer) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing

        ' The case ID comes from Anlage.AnlagenID, so that property has to hold the wanted case
        ' before the call.
        SQL = "Select RootObjectID,ProjektID From SpgFall Where SpgFallID = " & Anlage.AnlagenID

        Try
            'SpgFall einlesen 
            dbRead = DB.GetDataReader(SQL)
            If dbRead.Read = False Then
                Return False
            End If
            ' Both columns are read through .Value with no fallback, unlike the columns further
            ' down that are given a default, so these two are expected to be filled for every case
            ' row.
            RootID = clsDatabase.IntegerAuslesen(dbRead, "RootObjectID").Value
            Anlage.ProjektID = clsDatabase.IntegerAuslesen(dbRead, "ProjektID").Value
            ' The first reader is closed before the variable is reused for the second query; the
            ' Finally block only closes whichever reader is current when the method leaves.
            dbRead.Close()
            'Projektname ermitteln
            dbRead = DB.GetDataReader("Select * From Projekt Where ProjektID = " & Anlage.ProjektID)
            If dbRead.Read = False Then
                Throw New Exception(Anwendung.Translate("Projekt mit der ID = {0} nicht vorhanden", CStr(Anlage.ProjektID)))
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Copies the network parameters of one supply case into Netz. Every helper call gets a
    ''' fallback as its last argument, so a case row with empty columns still yields a complete
    ''' parameter set. Returns False when the case row does not exist or when reading throws, the
    ''' latter reported with the SQL.
    ''' </summary>
    Public Shared Function NetzdatenEinlesen(SpgFallID As Integer, DB As clsDatabase, Netz As clsNetz) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From SpgFall Where SpgFallID = " & SpgFallID
        Try

            dbRead = DB.GetDataReader(SQL)
            If dbRead.Read() = False Then
                Return False
            End If

            Netz.Param_NetzSystem = clsDatabase.StringAuslesen(dbRead, "Netz_System", "TN")
            Netz.Param_EinspeisungTyp = clsDatabase.StringAuslesen(dbRead, "Einspeisung_Typ", "NS")

            Netz.Param_Un = clsDatabase.DoubleAuslesen(dbRead, "Un", 400.0)
            ' The fallback for Ub is derived from the Un just read: with Un = 400 the default is
            ' 400 * 1.05 = 420, and with a stored Un of 230 it is 241.5. This line therefore has
            ' to stay after the Un line.
            Netz.Param_Ub = clsDatabase.DoubleAuslesen(dbRead, "Ub", Netz.Param_Un * 1.05)

            Netz.Param_U_zul = clsDatabase.DoubleAuslesen(dbRead, "U_zul", 4.0)
            Netz.Param_TT_RA = clsDatabase.DoubleAuslesen(dbRead, "TT_RA", 4.0)
            Netz.Param_Netz_SKQ = clsDatabase.DoubleAuslesen(dbRead, "Netz_SkQ", 500.0)
            Netz.Param_Netz_IKQ = clsDatabase.DoubleAuslesen(dbRead, "Netz_IkQ", 2.0)
            Netz.Param_Netz_RX = clsDatabase.DoubleAuslesen(dbRead, "Netz_RX", 0.4)

            Netz.Param_Trafo_Ur = clsDatabase.DoubleAuslesen(dbRead, "Trafo_Ur", 400.0)
            Netz.Param_Trafo_Sr = clsDatabase.DoubleAuslesen(dbRead, "Trafo_Sr", 630.0)
            Netz.Param_Trafo_Uk = clsDatabase.DoubleAuslesen(dbRead, "Trafo_Uk", 6.0)
            Netz.Param_Trafo_Pk = clsDatabase.DoubleAuslesen(dbRead, "Trafo_Pk", 6.3)

            ' Trafo_Anzahl falls back to one transformer; the column is added by
            ' UpgradeDB_InstromPro4, so older files carry it only after an upgrade.
            Netz.Param_Trafo_Anzahl = clsDatabase.IntegerAuslesen(dbRead, "Trafo_Anzahl", 1)

            dbRead.Close()


            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Creates one network object per Objekt row of the case, in ascending ObjektID order, and
    ''' registers each in dictObjekte under its stored ID. Type and ID are read by column position,
    ''' so the Select order has to stay as written. Returns False when CreateObjekt yields Nothing,
    ''' when an ID occurs twice (Dictionary.Add throws), or when the case has no objects at all;
    ''' every other method that resolves IDs depends on this dictionary.
    ''' </summary>
    Public Shared Function ObjekteEinlesen(DB As clsDatabase, ByRef Netz As clsNetz, dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing
        Dim ClassID As clsDef.enmClassID
        Dim Objekt As clsObjekt
        Dim ID As Integer

        ' ClassID is selected first and ObjektID third; the loop reads exactly these two by index
        ' 0 and 2 before any named column.
        SQL = "Select ClassID,Name,ObjektID,AnzeigenBez,PlanID,BMK,SLP_PosNr,SLP_Richtung,VAP_Breite,VAP_Hoehe,VAP_PLE,VAP_Reiheneinbau,VAP_PosX,VAP_PosY,VAP_ObjektRef,ImportExportId,CadObjectId,ArticleId,Kommentar From Objekt Where SpgFallID = " & Netz.AnlagenID & " Order By ObjektID Asc"
        Try
            'Objekte anlegen
            dbRead = DB.GetDataReader(SQL)
            Do While dbRead.Read = True
                ClassID = CType(dbRead.GetValue(0), clsDef.enmClassID)
                ID = CType(dbRead.GetValue(2), Integer)
                ' The name is passed empty because Param_Name is set from the row right after
                ' creation; the stored ID is passed so that connections and branch slots can find
                ' the object again.
                Objekt = Netz.CreateObjekt(ClassID, "", ID)
                ' A Nothing result stops the whole load with False; objects already added to
                ' dictObjekte stay in it, and the Finally block still closes the reader.
                If Objekt Is Nothing Then
                    Return False
                End If

                Objekt.Param_Name = clsDatabase.StringAuslesen(dbRead, "Name", "")
                Objekt.Param_AnzeigenBez = clsDatabase.BooleanAuslesen(dbRead, "AnzeigenBez", False)
                Objekt.VerteilerplanID = clsDatabase.IntegerAuslesen(dbRead, "PlanID", -1)
                Objekt.SLPPosNr = clsDatabase.IntegerAuslesen(dbRead, "SLP_PosNr", 0)
                Objekt.SLPRichtung = clsDatabase.IntegerAuslesen(dbRead, "SLP_Richtung", 0)

                ' Only VerteilerObjekt instances carry BMK and layout data; for all other classes
                ' these columns are read over and ignored even when filled.
                If TypeOf Objekt Is VerteilerObjekt Then
                    Dim objVOB As VerteilerObjekt = CType(Objekt, VerteilerObjekt)

                    objVOB.BMK = clsDatabase.StringAuslesen(dbRead, "BMK", "")
                    ' VAP_Reiheneinbau is stored as an integer: any non-zero value, for example 1
                    ' or -1, becomes True, while 0 or an empty column becomes False. InsertObjekte
                    ' writes it back as 1 or 0.
                    objVOB.SetReiheneinbaumodul(clsDatabase.IntegerAuslesen(dbRead, "VAP_Reiheneinbau", 0) <> 0)
                    objVOB.PLE = clsDatabase.SingleAuslesen(dbRead, "VAP_PLE", 0.0F)
                    objVOB.VAPBreite = clsDatabase.SingleAuslesen(dbRead, "VAP_Breite", 0.0F)
                    objVOB.VAPHoehe = clsDatabase.SingleAuslesen(dbRead, "VAP_Hoehe", 0.0F)
                    ' The two Single columns are widened to Double for the Windows.Point; empty
                    ' columns place the object at (0, 0).
                    objVOB.VAPPosition = New Windows.Point(CType(clsDatabase.SingleAuslesen(dbRead, "VAP_PosX", 0.0F), Double), CType(clsDatabase.SingleAuslesen(dbRead, "VAP_PosY", 0.0F), Double))
                    objVOB.VAPParentID = clsDatabase.IntegerAuslesen(dbRead, "VAP_ObjektRef", 0)
                End If

                Objekt.Param_ImportExportId = clsDatabase.StringAuslesen(dbRead, "ImportExportId", "")
                Objekt.Param_CadObjectId = clsDatabase.StringAuslesen(dbRead, "CadObjectId", "")
                Objekt.Param_ArticleId = clsDatabase.StringAuslesen(dbRead, "ArticleID", "")
                Objekt.Param_Kommentar = clsDatabase.StringAuslesen(dbRead, "Kommentar", "")

                ' Add is used rather than an indexer assignment, so a duplicate ObjektID in the
                ' table throws and the method returns False instead of quietly replacing an object
                ' created earlier.
                dictObjekte.Add(ID, Objekt)
            Loop
            'Datenintegrität prüfen
            If dictObjekte.Count = 0 Then
                ' An empty dictionary at this point means the case has no objects; that is treated
                ' as an error, and the thrown message is reported together with the SQL.
                Throw New Exception(Anwendung.Translate("Netz enthält keine Objekte"))
            End If


            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the wiring between already created objects from the Verbindung rows of the case.
    ''' Each row names a source object, a target object and the source terminal (OutKlemme), and
    ''' both objects have to be in dictObjekte from ObjekteEinlesen. A row that throws is counted
    ''' and skipped, with only the first failure shown, while a False from Netz.Connect ends the
    ''' whole load with False.
    ''' </summary>
    Public Shared Function VerbindungenDefinieren(DB As clsDatabase, ByRef Netz As clsNetz, dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing
        Dim InpID As Integer
        Dim OutID As Integer
        Dim OutA As Short
        Dim InpObjekt As clsObjekt
        Dim OutObjekt As clsObjekt
        Dim VOB As clsVerteilung
        Dim i As Short
        Dim SLP_PosNr As Integer
        Dim SLP_Richtung As Integer
        Dim nMeldungen As Integer

        ' Columns are read by position: 0 is OutObjektID, 1 is InpObjektID, 2 is OutKlemme, 3 and
        ' 4 are the SLP position and direction, matching the order of this Select.
        SQL = "Select OutObjektID,InpObjektID,OutKlemme,SLP_PosNr,SLP_Richtung From Verbindung Where SpgFallID = " & Netz.AnlagenID & " order by OutObjektID,InpObjektID,OutKlemme"

        Try
            nMeldungen = 0
            dbRead = DB.GetDataReader(SQL)
            Do While dbRead.Read()
                OutID = dbRead.GetValue(0)
                InpID = dbRead.GetValue(1)
                ' OutA is a Short, so a terminal number above Short.MaxValue fails the conversion;
                ' that happens outside the inner Try and ends the method through the outer Catch.
                OutA = dbRead.GetValue(2)
                Try
                    'Objekte aus der Collection holen
                    OutObjekt = dictObjekte.Item(OutID)
                    InpObjekt = dictObjekte.Item(InpID)
                    If OutObjekt.ClassID = clsDef.enmClassID.Verteilung Then
                        VOB = CType(OutObjekt, clsVerteilung)
                        ' Grows the distribution until it has OutA outputs: with Anzahl_Out = 2
                        ' and OutA = 5, InsertAbgang runs three times, for outputs 3, 4 and 5;
                        ' when Anzahl_Out already reaches OutA the loop does not run. This has to
                        ' happen before Set_ConfigSLP and Connect address output OutA.
                        For i = CShort(VOB.Anzahl_Out + 1) To OutA
                            VOB.InsertAbgang()
                        Next
                        ' For a distribution the SLP position and direction are kept per output
                        ' terminal on the connection row, not on the object; empty values become
                        ' 0. InsertVerbindungen writes them back the same way.
                        SLP_PosNr = clsDatabase.IntegerAuslesen(dbRead, 3, 0)
                        SLP_Richtung = clsDatabase.IntegerAuslesen(dbRead, 4, 0)
                        VOB.Set_ConfigSLP(SLP_PosNr, SLP_Richtung, OutA)
                    End If
                    'Verbindung herstellen
                    If Netz.Connect(OutObjekt, InpObjekt, OutA) = False Then
                        Return False
                    End If
                Catch ex As Exception
                    ' Only the first failure produces a message, so a file with many broken links
                    ' shows one dialog; later failures only increase nMeldungen and the loop
                    ' continues.
                    If nMeldungen = 0 Then
                        Anwendung.Fehler(Anwendung.Translate("Die Verbindung zwischen den Objekten '{0}' and '{1}' konnte nicht hergestellt werden!", CStr(InpID), CStr(OutID)))
                    End If
                    nMeldungen = nMeldungen + 1
                End Try
            Loop

            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Applies the stored conductor assignment (PEN type and phases L1 to L3) to objects that
    ''' expose a Verschaltung, and makes sure each distribution has at least as many outputs as its
    ''' highest stored Klemme. An exception for a single row, such as an unknown ObjektId, is caught
    ''' and the row is skipped without any message. The method returns False only when the query
    ''' itself fails.
    ''' </summary>
    Public Shared Function VerschaltungenEinlesen(DB As clsDatabase, ByRef Netz As clsNetz, dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing
        Dim ID As Integer
        Dim PEN As Short
        Dim VOB As clsVerteilung
        Dim i As Short
        Dim nAnz As Short
        Dim Obj As clsObjekt
        Dim Verschaltung As clsVerschaltung
        Dim leiter As clsVerschaltung.LeiterFlags

        SQL = "Select ObjektId,PEN,L1,L2,L3,Klemme From Verschaltung Where SpgFallID = " & Netz.AnlagenID & " order by objektid"
        Try
            dbRead = DB.GetDataReader(SQL)
            Do While dbRead.Read()
                Try
                    ' Columns are read by position in the Select order: 0 ObjektId, 1 PEN, 2 to 4
                    ' the phase flags L1, L2, L3, and 5 Klemme.
                    ID = dbRead.GetValue(0)
                    Obj = dictObjekte.Item(ID)
                    PEN = dbRead.GetValue(1)
                    ' Flags are built by adding each selected phase once: with L1 and L3 set the
                    ' result is L1 + L3, and with no phase set it stays 0.
                    leiter = 0
                    If dbRead.GetBoolean(2) = True Then leiter = leiter + clsVerschaltung.LeiterFlags.L1
                    If dbRead.GetBoolean(3) = True Then leiter = leiter + clsVerschaltung.LeiterFlags.L2
                    If dbRead.GetBoolean(4) = True Then leiter = leiter + clsVerschaltung.LeiterFlags.L3
                    nAnz = dbRead.GetValue(5)
                    If Obj.ClassID = clsDef.enmClassID.Verteilung Then
                        VOB = CType(Obj, clsVerteilung)
                        'ggf Ausgänge in der Verteilung anlegen
                        For i = CShort(VOB.Anzahl_Out + 1) To nAnz
                            VOB.InsertAbgang()
                        Next
                    ElseIf TypeOf (Obj) Is clsObjekt.IVerschaltung Then
                        Verschaltung = CType(Obj, clsObjekt.IVerschaltung).Verschaltung
                        Verschaltung.Param_PEN = CType(PEN, clsVerschaltung.enmPEN)
                        Verschaltung.Param_Leiter = leiter
                    End If
                Catch ex As Exception

                End Try
            Loop
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function


    ''' <summary>
    ''' Fills the numbered slots of each branch (clsZweig) from ZweigObjekt rows sorted by ZweigID
    ''' and Position, so all rows of one branch arrive together. When ZweigID changes, the finished
    ''' branch goes through KompatibilitaetCheck before the next one is taken from dictObjekte, and
    ''' the last branch is checked after the loop. Row-level exceptions are swallowed, so an unknown
    ''' object ID leaves its slot empty and the check then fills it.
    ''' </summary>
    Public Shared Function ZweigobjekteEinlesen(DB As clsDatabase, ByRef Netz As clsNetz, dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Dim SQL As String = ""
        Dim dbRead As OleDbDataReader = Nothing
        Try
            Dim Zweig As clsZweig = Nothing
            Dim ZweigID As Integer
            ' -1 makes the first row always count as a change of branch, as long as no branch has
            ' ID -1.
            Dim IDold As Integer = -1

            SQL = "Select [ZweigID],[Position],[ObjektId] from ZweigObjekt Where SpgFallID = " & Netz.AnlagenID & " Order By [ZweigID] Asc, [Position] Asc"

            dbRead = DB.GetDataReader(SQL)

            Do While dbRead.Read()
                Try

                    ZweigID = clsDatabase.IntegerAuslesen(dbRead, "ZweigID").Value

                    If ZweigID <> IDold Then
                        If Zweig IsNot Nothing Then
                            KompatibilitaetCheck(Netz, Zweig)
                        End If
                        ' The dictionary entry is assigned to a clsZweig variable, so an ID that
                        ' belongs to some other kind of object fails the conversion and that row
                        ' is skipped by the inner Catch.
                        Zweig = dictObjekte(ZweigID)
                        IDold = ZweigID
                    End If
                    Dim Platz As Short = clsDatabase.ShortAuslesen(dbRead, "Position", 0)
                    Dim ObjektID As Integer = clsDatabase.IntegerAuslesen(dbRead, "ObjektId").Value
                    ' An ObjektId of 0 or below marks an empty slot; it is left empty here and
                    ' later filled by KompatibilitaetCheck.
                    If ObjektID > 0 Then
                        Zweig.SetObjekt(dictObjekte(ObjektID), Platz)
                    End If
                Catch ex As Exception

                End Try
            Loop

            ' Without this call the last branch in the result would never reach
            ' KompatibilitaetCheck, since the check otherwise only runs when the ZweigID changes.
            If Zweig IsNot Nothing Then
                KompatibilitaetCheck(Netz, Zweig)
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Fills every empty slot of a branch with a newly created filler object: the last slot gets a
    ''' Leitung and any earlier slot a Verlaengerung. With AnzahlObjekte = 4 and slots 2 and 4
    ''' empty, slot 2 receives a Verlaengerung and slot 4 a Leitung; a branch without empty slots is
    ''' left unchanged. The filler objects are created with ID -1, and an exception is reported
    ''' without being passed on.
    ''' </summary>
    Private Shared Sub KompatibilitaetCheck(Netz As clsNetz, Zweig As clsZweig)
        'Kompatibilitätsmaßnamen, weil in V1.2 nicht vollständig
        Dim i As Short
        Try
            For i = 1 To Zweig.AnzahlObjekte
                If Zweig(i) Is Nothing Then
                    If (i = Zweig.AnzahlObjekte) Then
                        Zweig.SetObjekt(Netz.CreateObjekt(clsDef.enmClassID.Leitung, "", -1), i)
                    Else
                        Zweig.SetObjekt(Netz.CreateObjekt(clsDef.enmClassID.Verlaengerung, "", -1), i)
                    End If
                End If
            Next
        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub

#Region "Update / Insert"
    ''' <summary>
    ''' Writes every network parameter of Netz, plus the project ID and the current root object ID,
    ''' back to the SpgFall row of Netz.AnlagenID. Success requires exactly one changed row, so an
    ''' ID matching no row, or several, returns False. The column list mirrors InsertSpgFall and
    ''' NetzdatenEinlesen; a new parameter has to appear in all three to survive a save and load.
    ''' </summary>
    Public Shared Function UpdateSpgFall(ProjektID As Integer, DB As clsDatabase, Netz As clsNetz) As Boolean
        Dim Where As String

        Where = "SpgFallID = " & Netz.AnlagenID

        Try
            Dim ParamList As New clsDatabase.clsParameterListe
            With Netz
                ParamList.Add("ProjektID", ProjektID)
                ' The root object's ID is stored so that RootIDEinlesen can hand it back on the
                ' next load; a Netz without ObjectRoot throws here and the method returns False.
                ParamList.Add("RootObjectID", .ObjectRoot.ID)
                ParamList.Add("Un", .Param_Un)
                ParamList.Add("Ub", .Param_Ub)
                ParamList.Add("U_zul", .Param_U_zul)
                ParamList.Add("Netz_System", .Param_NetzSystem)
                ParamList.Add("Einspeisung_Typ", .Param_EinspeisungTyp)
                ParamList.Add("TT_RA", .Param_TT_RA)
                ParamList.Add("Netz_SkQ", .Param_Netz_SKQ)
                ParamList.Add("Netz_IkQ", .Param_Netz_IKQ)
                ParamList.Add("Netz_RX", .Param_Netz_RX)
                ParamList.Add("Trafo_Ur", .Param_Trafo_Ur)
                ParamList.Add("Trafo_Sr", .Param_Trafo_Sr)
                ParamList.Add("Trafo_Uk", .Param_Trafo_Uk)
                ParamList.Add("Trafo_Pk", .Param_Trafo_Pk)
                ParamList.Add("Trafo_Anzahl", .Param_Trafo_Anzahl)
            End With

            Return DB.Update("SpgFall", Where, ParamList) = 1
        Catch ex As Exception
            AppError.Message(ex, Where)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a new SpgFall row from the parameters of Netz. After exactly one row was inserted,
    ''' the largest SpgFallID in the table is taken as the new case ID, written to Anlage.AnlagenID,
    ''' and Anlage becomes the current one of the clsProjekt instance. Any other insert count
    ''' returns False without touching Anlage.
    ''' </summary>
    Public Shared Function InsertSpgFall(Anlage As clsAnlage, DB As clsDatabase, Netz As clsNetz) As Boolean
        Dim SQL As String = ""

        Try
            Dim ParamList As New clsDatabase.clsParameterListe
            With Netz
                ParamList.Add("ProjektID", Anlage.ProjektID)
                ParamList.Add("RootObjectID", .ObjectRoot.ID)
                ParamList.Add("Un", .Param_Un)
                ParamList.Add("Ub", .Param_Ub)
                ParamList.Add("U_zul", .Param_U_zul)
                ParamList.Add("Netz_System", .Param_NetzSystem)
                ParamList.Add("Einspeisung_Typ", .Param_EinspeisungTyp)
                ParamList.Add("TT_RA", .Param_TT_RA)
                ParamList.Add("Netz_SkQ", .Param_Netz_SKQ)
                ParamList.Add("Netz_IkQ", .Param_Netz_IKQ)
                ParamList.Add("Netz_RX", .Param_Netz_RX)
                ParamList.Add("Trafo_Ur", .Param_Trafo_Ur)
                ParamList.Add("Trafo_Sr", .Param_Trafo_Sr)
                ParamList.Add("Trafo_Uk", .Param_Trafo_Uk)
                ParamList.Add("Trafo_Pk", .Param_Trafo_Pk)
                ParamList.Add("Trafo_Anzahl", .Param_Trafo_Anzahl)
            End With

            If DB.Insert("SpgFall", ParamList) = 1 Then
                ' Reading the maximum SpgFallID relies on the row just inserted having the highest
                ' ID in the table.
                SQL = "select max([SpgFallID]) from SpgFall"
                Anlage.AnlagenID = CType(DB.ExecuteScalar(SQL), Integer)
                clsProjekt.GetInstance.Anlage = Anlage
                Return True
            End If
            Return False
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces all Objekt rows of the case with one row per non-Nothing entry of dictObjekte. One
    ''' prepared insert command is built from the parameter list and then run per object with new
    ''' values. The first row that reports no insert ends the method with False, leaving the rows
    ''' written so far in the table and the old rows already gone.
    ''' </summary>
    Public Shared Function InsertObjekte(DB As clsDatabase, Netz As clsNetz, dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Dim SQL As String = ""

        Try
            'alte Objekte in DB löschen
            SQL = "Delete From Objekt Where SpgFallID = " & Netz.AnlagenID
            ' All old rows of the case go first, so objects removed from the dictionary do not
            ' survive the save.
            DB.ExecuteNonQuery(SQL, True)

            Dim Objektcmd As New OleDbCommand

            ' InsertCommand builds Objektcmd from this list once; in the loop only the values
            ' change, so the names here have to match the Objekt columns that ObjekteEinlesen
            ' selects.
            Dim ObjektList As New clsDatabase.clsParameterListe
            ObjektList.Add("SpgFallID", OleDbType.Integer)
            ObjektList.Add("ObjektID", OleDbType.Integer)
            ObjektList.Add("ClassID", OleDbType.Integer)
            ObjektList.Add("Name", OleDbType.Char, 255)
            ObjektList.Add("AnzeigenBez", OleDbType.Boolean)
            ObjektList.Add("PlanID", OleDbType.Integer)
            ObjektList.Add("BMK", OleDbType.Char, 100)
            ObjektList.Add("SLP_PosNr", OleDbType.Integer)
            ObjektList.Add("SLP_Richtung", OleDbType.Integer)
            ObjektList.Add("VAP_Breite", OleDbType.Single)
            ObjektList.Add("VAP_Hoehe", OleDbType.Single)
            ObjektList.Add("VAP_PLE", OleDbType.Single)
            ObjektList.Add("VAP_Reiheneinbau", OleDbType.Integer)
            ObjektList.Add("VAP_PosX", OleDbType.Single)
            ObjektList.Add("VAP_PosY", OleDbType.Single)
            ObjektList.Add("VAP_ObjektRef", OleDbType.Integer)
            ObjektList.Add("ImportExportId", OleDbType.Char, 255)
            ObjektList.Add("CadObjectId", OleDbType.Char, 50)
            ObjektList.Add("ArticleID", OleDbType.Char, 30)
            ObjektList.Add("Kommentar", OleDbType.Char, 255)

            'Objekt in DB übertragen 
            If DB.InsertCommand("Objekt", ObjektList, Objektcmd) Then
                ' The command text is kept in SQL so that an error during the loop is reported
                ' together with the statement.
                SQL = Objektcmd.CommandText

                ' SpgFallID is the same for every row, so it is set once outside the loop.
                ObjektList.Value("SpgFallID") = Netz.AnlagenID
                For Each KeyElement As KeyValuePair(Of Integer, clsObjekt) In dictObjekte
                    If KeyElement.Value IsNot Nothing Then
                        Dim Objekt As clsObjekt = KeyElement.Value
                        ObjektList.Value("ObjektID") = Objekt.ID
                        ObjektList.Value("ClassID") = Objekt.ClassID
                        ' Name is cut to 255 characters and, below, BMK to 100, matching the sizes
                        ' given when the parameters were declared.
                        ObjektList.Value("Name") = Left(Objekt.Param_Name, 255)
                        ObjektList.Value("AnzeigenBez") = Objekt.Param_AnzeigenBez
                        ObjektList.Value("PlanID") = Objekt.VerteilerplanID
                        ObjektList.Value("SLP_PosNr") = Objekt.SLPPosNr
                        ObjektList.Value("SLP_Richtung") = Objekt.SLPRichtung

                        If TypeOf KeyElement.Value Is VerteilerObjekt Then
                            Dim VOB As VerteilerObjekt = CType(KeyElement.Value, VerteilerObjekt)
                            ObjektList.Value("BMK") = Left(VOB.BMK, 100)
                            ObjektList.Value("VAP_Breite") = VOB.VAPBreite
                            ObjektList.Value("VAP_Hoehe") = VOB.VAPHoehe
                            ObjektList.Value("VAP_PLE") = VOB.PLE
                            ' IsReiheneinbaumodul is written as 1 or 0, which ObjekteEinlesen
                            ' turns back into True for any non-zero value.
                            ObjektList.Value("VAP_Reiheneinbau") = IIf(VOB.IsReiheneinbaumodul, 1, 0)
                            ObjektList.Value("VAP_PosX") = VOB.VAPPosition.X
                            ObjektList.Value("VAP_PosY") = VOB.VAPPosition.Y
                            ObjektList.Value("VAP_ObjektRef") = VOB.VAPParentID
                        Else
                            ObjektList.Value("BMK") = ""
                            ObjektList.Value("VAP_Breite") = 0
                            ObjektList.Value("VAP_Hoehe") = 0
                            ObjektList.Value("VAP_PLE") = 0
                            ObjektList.Value("VAP_Reiheneinbau") = 0
                            ObjektList.Value("VAP_PosX") = 0
                            ObjektList.Value("VAP_PosY") = 0
                            ObjektList.Value("VAP_ObjektRef") = 0
                        End If
                        ObjektList.Value("ImportExportId") = Objekt.Param_ImportExportId
                        ObjektList.Value("CadObjectId") = Objekt.Param_CadObjectId
                        ObjektList.Value("ArticleID") = Objekt.Param_ArticleId
                        ObjektList.Value("Kommentar") = Objekt.Param_Kommentar

                        If DB.ExecutePrepare(Objektcmd, ObjektList) <= 0 Then
                            Return False
                        End If
                    End If
                Next
                Return True
            End If
            Return False
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects all connections, conductor assignments and branch slot entries from the objects,
    ''' then either only checks them for duplicates or writes them. With NurPruefen True it returns
    ''' False at the first duplicate and True otherwise, writing nothing. With NurPruefen False,
    ''' duplicates are dropped, the first entry found stays, and the three lists go to
    ''' InsertVerbindungen, InsertVerschaltungen and InsertZweigObjekte in that order.
    ''' </summary>
    Public Shared Function InsertVerbVerschZweigobj(DB As clsDatabase, Netz As clsNetz, dictObjekte As Dictionary(Of Integer, clsObjekt), NurPruefen As Boolean) As Boolean
        Try
            Dim Objekt As clsObjekt
            Dim objOUT As clsObjekt = Nothing
            Dim objZWG As clsObjekt
            Dim ID As Integer
            Dim Verbindung As stcVerbindung
            ' Keyed by the ID of the object on the input side, so each object can be recorded as
            ' the target of only one connection; a second source feeding the same object counts as
            ' a duplicate.
            Dim ListeVerbindungen As New Dictionary(Of Integer, stcVerbindung)
            Dim Verschaltung As stcVerschaltungKey
            Dim VerschaltungVal As stcVerschaltungValue
            ' Keyed by object and terminal together; the structure key compares field by field, so
            ' the pair (5, 1) found twice is a duplicate while (5, 1) and (5, 2) are not.
            Dim ListeVerschaltungen As New Dictionary(Of stcVerschaltungKey, stcVerschaltungValue)
            Dim Zweigobjekt As stcZweig
            ' Keyed by the ID of the object sitting in a slot, so an object may occupy only one
            ' branch slot across the whole network.
            Dim ListeZweige As New Dictionary(Of Integer, stcZweig)

            For Each KeyElement As KeyValuePair(Of Integer, clsObjekt) In dictObjekte
                ID = KeyElement.Key
                Objekt = KeyElement.Value

                ' Nothing entries in dictObjekte contribute nothing to any of the three lists.
                If Objekt IsNot Nothing = True Then
                    'Verbindungen bestimmen
                    If TypeOf Objekt Is clsObjekt.IConnectOUT Then
                        Dim objPLG As clsObjekt.IConnectOUT = CType(Objekt, clsObjekt.IConnectOUT)
                        For nA As Short = 1 To objPLG.Anzahl_Out
                            ' objOUT is read after this call as the object connected to output nA;
                            ' Nothing means the output is free and nothing is recorded.
                            objPLG.Get_ConnectionOUT(objOUT, nA)
                            If objOUT IsNot Nothing Then
                                If ListeVerbindungen.ContainsKey(objOUT.ID) Then
                                    If NurPruefen = True Then
                                        'Abbruch
                                        Return False
                                    End If
                                Else
                                    With Verbindung
                                        .OutObjektID = ID
                                        .Klemme = nA
                                    End With
                                    ' Stores source object and terminal under the target's ID;
                                    ' InsertVerbindungen later writes that key as InpObjektID.
                                    ListeVerbindungen.Item(objOUT.ID) = Verbindung
                                End If
                            End If
                        Next
                    End If

                    'Verschaltungen bestimmen 
                    If Objekt.ClassID = clsDef.enmClassID.Netzeinspeisung _
                                Or Objekt.ClassID = clsDef.enmClassID.Verbraucher _
                                Or Objekt.ClassID = clsDef.enmClassID.Zweig Then
                        ' Ausgang 1 hat die Verschaltung
                        With Verschaltung
                            .ObjektID = ID
                            .Klemme = 1
                        End With
                        If ListeVerschaltungen.ContainsKey(Verschaltung) = True Then
                            If NurPruefen = True Then
                                'Abbruch
                                Return False
                            End If
                        Else
                            ' A feed always gets all three phases with enmPE and reads no
                            ' Verschaltung from the object. Loads and branches take their stored
                            ' PEN and phases through IVerschaltung; the cast throws for an object
                            ' without that interface, which ends the whole method with False.
                            If TypeOf Objekt Is clsNetzeinspeisung Then
                                ' Standard Einspeisung
                                VerschaltungVal.LeiterFlags = clsVerschaltung.LeiterFlags.L1 Or clsVerschaltung.LeiterFlags.L2 Or clsVerschaltung.LeiterFlags.L3
                                VerschaltungVal.PEN = clsVerschaltung.enmPEN.enmPE
                            Else
                                Dim objVerschaltung As clsVerschaltung
                                objVerschaltung = CType(Objekt, clsObjekt.IVerschaltung).Verschaltung
                                VerschaltungVal.LeiterFlags = objVerschaltung.Param_Leiter
                                VerschaltungVal.PEN = objVerschaltung.Param_PEN
                            End If
                            ListeVerschaltungen.Item(Verschaltung) = VerschaltungVal
                        End If
                    ElseIf Objekt.ClassID = clsDef.enmClassID.Verteilung Then
                        ' Verschaltung bei allen Abgängen prüfen
                        For nA As Integer = 1 To CType(Objekt, clsVerteilung).Anzahl_Out
                            Verschaltung.ObjektID = ID
                            Verschaltung.Klemme = nA
                            If ListeVerschaltungen.ContainsKey(Verschaltung) Then
                                If NurPruefen = True Then
                                    'Abbruch
                                    Return False
                                End If
                            Else
                                With CType(Objekt, clsVerteilung)
                                    VerschaltungVal.LeiterFlags = .Zweig_Leiter(nA)
                                    VerschaltungVal.PEN = .Zweig_PEN(nA)
                                End With
                                ListeVerschaltungen.Item(Verschaltung) = VerschaltungVal
                            End If
                        Next
                    End If

                    'Zweigobjekte bestimmen
                    If Objekt.ClassID = clsDef.enmClassID.Zweig Then
                        Dim objZWG1 As clsZweig = CType(Objekt, clsZweig)
                        ' Slots are numbered from 1; empty slots are skipped, and each filled slot
                        ' records the branch ID and the slot number under the contained object's
                        ' ID.
                        For i As Short = 1 To objZWG1.AnzahlObjekte
                            objZWG = objZWG1(i)
                            If objZWG IsNot Nothing Then
                                If ListeZweige.ContainsKey(objZWG.ID) Then
                                    If NurPruefen = True Then
                                        'Abbruch
                                        Return False
                                    End If
                                Else
                                    With Zweigobjekt
                                        .ObjektID = ID
                                        .Position = i
                                    End With
                                    ListeZweige.Item(objZWG.ID) = Zweigobjekt
                                End If
                            End If
                        Next
                    End If
                End If

            Next

            ' In check mode nothing is written, so the database keeps its previous rows and only
            ' the True result reports that no duplicates were found.
            If NurPruefen = True Then
                'Abbruch
                Return True
            End If

            ' AndAlso stops at the first failing step: when InsertVerbindungen fails, the
            ' Verschaltung and ZweigObjekt tables are not rewritten, although the Verbindung rows
            ' of the case may already have been deleted.
            Return InsertVerbindungen(DB, Netz, ListeVerbindungen, dictObjekte) AndAlso InsertVerschaltungen(DB, Netz, ListeVerschaltungen) AndAlso InsertZweigObjekte(DB, Netz, ListeZweige)

        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Value of the connection list: the source object and its output terminal; the target's ID is
    ''' the dictionary key.
    ''' </summary>
    Private Structure stcVerbindung
        Dim OutObjektID As Integer
        Dim Klemme As Short
    End Structure

    ''' <summary>
    ''' Replaces the Verbindung rows of the case with the collected connections. Every row gets
    ''' InpKlemme 1, since the list only knows the target object. SLP position and direction come
    ''' from the source: per terminal through Get_ConfigSLP for a distribution, otherwise from the
    ''' source object's own SLP fields, mirroring how VerbindungenDefinieren reads them back.
    ''' </summary>
    Private Shared Function InsertVerbindungen(DB As clsDatabase, Netz As clsNetz, ListeVerbindungen As Dictionary(Of Integer, stcVerbindung), dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Dim SQL As String = ""


        Try
            'alte Verbindungen in DB löschen
            SQL = "Delete From Verbindung Where SpgFallID = " & Netz.AnlagenID
            DB.ExecuteNonQuery(SQL, True)

            Dim Verbindungcmd As New OleDbCommand
            Dim objOUT As clsObjekt = Nothing

            Dim VerbindungParam As New clsDatabase.clsParameterListe
            VerbindungParam.Add("SpgFallID", OleDbType.Integer, Netz.AnlagenID)
            VerbindungParam.Add("InpObjektID", OleDbType.Integer)
            VerbindungParam.Add("InpKlemme", OleDbType.Integer, 1)
            VerbindungParam.Add("OutObjektID", OleDbType.Integer)
            VerbindungParam.Add("OutKlemme", OleDbType.Integer)
            VerbindungParam.Add("SLP_PosNr", OleDbType.Integer)
            VerbindungParam.Add("SLP_Richtung", OleDbType.Integer)

            If DB.InsertCommand("Verbindung", VerbindungParam, Verbindungcmd) Then

                For Each KeyElement As KeyValuePair(Of Integer, stcVerbindung) In ListeVerbindungen

                    VerbindungParam.Value("InpObjektID") = KeyElement.Key
                    VerbindungParam.Value("OutObjektID") = KeyElement.Value.OutObjektID
                    VerbindungParam.Value("OutKlemme") = KeyElement.Value.Klemme
                    If dictObjekte.TryGetValue(KeyElement.Value.OutObjektID, objOUT) Then
                        If TypeOf objOUT Is clsVerteilung Then
                            Dim VOB As clsVerteilung = CType(objOUT, clsVerteilung)
                            Dim PosNr As Integer = 0
                            ' Start values handed to Get_ConfigSLP for terminal Klemme; what it
                            ' leaves in them is written as SLP_PosNr and SLP_Richtung.
                            Dim Richtung As Integer = 1
                            VOB.Get_ConfigSLP(PosNr, Richtung, KeyElement.Value.Klemme)
                            VerbindungParam.Value("SLP_PosNr") = PosNr
                            VerbindungParam.Value("SLP_Richtung") = Richtung
                        Else
                            VerbindungParam.Value("SLP_PosNr") = objOUT.SLPPosNr
                            VerbindungParam.Value("SLP_Richtung") = objOUT.SLPRichtung
                        End If
                    End If

                    If DB.ExecutePrepare(Verbindungcmd, VerbindungParam) <= 0 Then
                        Return False
                    End If
                Next
                Return True
            End If
            Return False
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Dictionary key for one conductor assignment; as a structure it compares by ObjektID and
    ''' Klemme together, so one object may appear once per terminal.
    ''' </summary>
    Private Structure stcVerschaltungKey
        Dim ObjektID As Integer
        Dim Klemme As Short
    End Structure

    ''' <summary>
    ''' PEN type and phase flags held as Short; InsertVerschaltungen splits the flags back into
    ''' three booleans with And.
    ''' </summary>
    Private Structure stcVerschaltungValue
        Dim LeiterFlags As Short
        Dim PEN As Short
    End Structure

    ''' <summary>
    ''' Replaces the Verschaltung rows of the case. InOut is written as the constant x for every
    ''' row, and the phase flags are split with And: LeiterFlags holding L1 and L3 writes L1 = True,
    ''' L2 = False, L3 = True, which VerschaltungenEinlesen adds back together on load.
    ''' </summary>
    Private Shared Function InsertVerschaltungen(DB As clsDatabase, Netz As clsNetz, ListeVerschaltungen As Dictionary(Of stcVerschaltungKey, stcVerschaltungValue)) As Boolean
        Dim SQL As String = ""

        Try
            'alte Verschaltungen in DB löschen
            SQL = "Delete From Verschaltung Where SpgFallID = " & Netz.AnlagenID
            DB.ExecuteNonQuery(SQL, True)

            Dim Verschaltungcmd As New OleDbCommand
            Dim VerschaltungParam As New clsDatabase.clsParameterListe
            VerschaltungParam.Add("SpgFallID", OleDbType.Integer, Netz.AnlagenID)
            VerschaltungParam.Add("ObjektID", OleDbType.Integer)
            VerschaltungParam.Add("InOut", OleDbType.Char, 5, "x")
            VerschaltungParam.Add("Klemme", OleDbType.Integer)
            VerschaltungParam.Add("L1", OleDbType.Boolean)
            VerschaltungParam.Add("L2", OleDbType.Boolean)
            VerschaltungParam.Add("L3", OleDbType.Boolean)
            VerschaltungParam.Add("PEN", OleDbType.Integer)

            If DB.InsertCommand("Verschaltung", VerschaltungParam, Verschaltungcmd) Then

                For Each KeyElement As KeyValuePair(Of stcVerschaltungKey, stcVerschaltungValue) In ListeVerschaltungen
                    VerschaltungParam.Value("ObjektID") = KeyElement.Key.ObjektID
                    VerschaltungParam.Value("Klemme") = KeyElement.Key.Klemme
                    VerschaltungParam.Value("L1") = ((KeyElement.Value.LeiterFlags And clsVerschaltung.LeiterFlags.L1) > 0)
                    VerschaltungParam.Value("L2") = ((KeyElement.Value.LeiterFlags And clsVerschaltung.LeiterFlags.L2) > 0)
                    VerschaltungParam.Value("L3") = ((KeyElement.Value.LeiterFlags And clsVerschaltung.LeiterFlags.L3) > 0)
                    VerschaltungParam.Value("PEN") = KeyElement.Value.PEN
                    If DB.ExecutePrepare(Verschaltungcmd, VerschaltungParam) <= 0 Then
                        Return False
                    End If
                Next
                Return True
            End If
            Return False
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Value for one branch slot: ObjektID holds the branch's own ID and Position the slot number;
    ''' the contained object's ID is the dictionary key.
    ''' </summary>
    Private Structure stcZweig
        Dim ObjektID As Integer
        Dim Position As Short
    End Structure

    ''' <summary>
    ''' Replaces the ZweigObjekt rows of the case. Each entry writes its key, the contained object,
    ''' as OBJEKTID and the stored branch ID as ZWEIGID, the reverse of how the field names read, so
    ''' ZweigobjekteEinlesen can group the rows by branch again.
    ''' </summary>
    Private Shared Function InsertZweigObjekte(DB As clsDatabase, Netz As clsNetz, ListeZweige As Dictionary(Of Integer, stcZweig)) As Boolean
        Dim SQL As String = ""

        Try
            'alte ZweigObjekte in DB löschen
            SQL = "Delete From ZweigObjekt Where SpgFallID = " & Netz.AnlagenID
            DB.ExecuteNonQuery(SQL, True)

            Dim ZweigObjektcmd As New OleDbCommand
            Dim ZweigObjektPram As New clsDatabase.clsParameterListe
            ZweigObjektPram.Add("SPGFALLID", OleDbType.Integer, Netz.AnlagenID)
            ZweigObjektPram.Add("OBJEKTID", OleDbType.Integer)
            ZweigObjektPram.Add("ZWEIGID", OleDbType.Integer)
            ZweigObjektPram.Add("POSITION", OleDbType.Integer)

            If DB.InsertCommand("[ZWEIGOBJEKT]", ZweigObjektPram, ZweigObjektcmd) Then
                For Each KeyElement As KeyValuePair(Of Integer, stcZweig) In ListeZweige
                    ZweigObjektPram.Value("OBJEKTID") = KeyElement.Key
                    ZweigObjektPram.Value("ZWEIGID") = KeyElement.Value.ObjektID
                    ZweigObjektPram.Value("POSITION") = KeyElement.Value.Position
                    If DB.ExecutePrepare(ZweigObjektcmd, ZweigObjektPram) <= 0 Then
                        Return False
                    End If
                Next
                Return True
            End If
            Return False

        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Removes the rows of one case from the ten per-type tables that the Save overloads write to;
    ''' the Objekt, Verbindung, Verschaltung and ZweigObjekt tables are left alone. The delete
    ''' results are not checked, so the method returns True unless a call throws, and then the
    ''' message carries the statement that failed.
    ''' </summary>
    Public Shared Function DeleteAllObjects(DB As clsDatabase, AnlagenId As Integer) As Boolean
        Dim SQL As String = ""

        Try
            SQL = "Delete From Verbraucher Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Leitung Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Schalter Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Baustromverteiler Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Motorschutz Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Sicherung Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Zaehler Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Leistungsschalter Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Zweig Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            SQL = "Delete From Klemme Where SpgFallID = " & AnlagenId
            DB.ExecuteNonQuery(SQL, True)
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks every object implementing ILoadSave to save itself and stops with False at the first
    ''' refusal. Objects without that interface, and Nothing entries, fail the TypeOf test and are
    ''' passed over. Since the Save overloads below only insert, the old rows of the case are
    ''' expected to be gone through DeleteAllObjects before this runs.
    ''' </summary>
    Public Shared Function SaveAllObjects(DB As clsDatabase, dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Try
            For Each KeyElement As KeyValuePair(Of Integer, clsObjekt) In dictObjekte
                Dim Objekt As clsObjekt = KeyElement.Value

                'Objekt speichern
                If TypeOf Objekt Is clsObjekt.ILoadSave Then
                    Dim objILS As clsObjekt.ILoadSave = CType(Objekt, clsObjekt.ILoadSave)
                    If objILS.Save(DB) = False Then
                        Return False
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

#Region "Laden / Speichern aller Objekte"

#Region "Sicherung"
    ''' <summary>
    ''' Inserts one Sicherung row for the object. Bauform, Charakteristik, Charakteristik2 and Typ
    ''' are only included when not empty, so their columns get no value from this insert; the name
    ''' is cut to 255 characters. Returns True when at least one row was inserted.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Sicherung As clsSicherung) As Boolean
        Try
            Dim SicherungParam As New clsDatabase.clsParameterListe
            With Sicherung
                SicherungParam.Add("SpgFallID", .Netz.AnlagenID)
                SicherungParam.Add("ObjektId", .ID)
                SicherungParam.Add("Bezeichnung", Left(.Param_Name, 255))
                If Not String.IsNullOrEmpty(.Param_Bauform) Then
                    SicherungParam.Add("Bauform", .Param_Bauform)
                End If
                If Not String.IsNullOrEmpty(.Param_Charakteristik) Then
                    SicherungParam.Add("Charakteristik", .Param_Charakteristik)
                End If
                SicherungParam.Add("SicherungID", .Param_SicherungID)
                SicherungParam.Add("Nennstrom", .Param_Nennstrom)
                SicherungParam.Add("ISchaltverm", .Param_Schaltvermoegen)
                SicherungParam.Add("Plombiert", .Param_Plombiert)
                SicherungParam.Add("SicherungID", .Param_SicherungID)
                If Not String.IsNullOrEmpty(.Param_Charakteristik2) Then
                    SicherungParam.Add("Charakteristik2", .Param_Charakteristik2)
                End If
                If Not String.IsNullOrEmpty(.Param_Typ) Then
                    SicherungParam.Add("Typ", .Param_Typ)
                End If

                SicherungParam.Add("Sicherung2ID", .Param_SicherungID2)
                SicherungParam.Add("Nennstrom2", .Param_Nennstrom2)
                SicherungParam.Add("AnzahlGeraete", .Param_AnzahlGeraete)
                SicherungParam.Add("AnzahlPole", .Param_AnzahlPole)
            End With


            Return DB.Insert("Sicherung", SicherungParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the Sicherung row of the object and returns False when there is none. SicherungID,
    ''' Nennstrom and Plombiert are read through .Value with no fallback; the other columns fall
    ''' back to empty text, 0, or one device.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Sicherung As clsSicherung) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Sicherung Where SpgFallID=" & Sicherung.Netz.AnlagenID & " And ObjektID=" & Sicherung.ID

        Try
            With Sicherung
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_SicherungID = clsDatabase.IntegerAuslesen(dbRead, "SicherungID").Value
                    .Param_Nennstrom = clsDatabase.DoubleAuslesen(dbRead, "Nennstrom").Value
                    .Param_Charakteristik = clsDatabase.StringAuslesen(dbRead, "Charakteristik", "")
                    .Param_Typ = clsDatabase.StringAuslesen(dbRead, "Typ", "")
                    .Param_Bauform = clsDatabase.StringAuslesen(dbRead, "Bauform", "")
                    .Param_Schaltvermoegen = clsDatabase.DoubleAuslesen(dbRead, "ISchaltverm", 0.0)
                    .Param_Plombiert = clsDatabase.BooleanAuslesen(dbRead, "Plombiert").Value

                    .Param_Charakteristik2 = clsDatabase.StringAuslesen(dbRead, "Charakteristik2", "")
                    .Param_SicherungID2 = clsDatabase.IntegerAuslesen(dbRead, "Sicherung2ID", 0)
                    .Param_Nennstrom2 = clsDatabase.DoubleAuslesen(dbRead, "Nennstrom2", 0.0)
                    .Param_Name = clsDatabase.StringAuslesen(dbRead, "Bezeichnung", "")
                    .Param_AnzahlGeraete = clsDatabase.IntegerAuslesen(dbRead, "AnzahlGeraete", 1)
                    .Param_AnzahlPole = clsDatabase.IntegerAuslesen(dbRead, "AnzahlPole", 0)

                    'Änderung bei Übergang LSFI, kann nur beim Laden korrigiert werden
                    If .ClassID = clsDef.enmClassID.Sicherung_LSFI _
                            AndAlso .Param_Nennstrom > 0.0 _
                            AndAlso .Param_Nennstrom2 = 0.0 Then
                        ' An LSFI with a rated current but no second rated current gets 0.03 for
                        ' Nennstrom2: Nennstrom 16 with Nennstrom2 0 loads as 16 and 0.03, while
                        ' Nennstrom 0 or any non-zero Nennstrom2 is kept as stored.
                        .Param_Nennstrom2 = 0.03
                    End If


                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try

    End Function
#End Region

#Region "Leistungsschalter"
    ''' <summary>
    ''' Inserts one Leistungsschalter row; the delay times go to UMZ_tx and UMZ_txx from the
    ''' properties suffixed _s and _ms, so each column holds the unit of its property.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Leistungsschalter As clsLeistungsschalter) As Boolean
        Try
            Dim LeistungsschalterParam As New clsDatabase.clsParameterListe
            With Leistungsschalter
                LeistungsschalterParam.Add("SpgFallID", .Netz.AnlagenID)
                LeistungsschalterParam.Add("ObjektId", .ID)
                LeistungsschalterParam.Add("SchutzTyp", .Param_SchutzTyp)
                LeistungsschalterParam.Add("I_Bemessung", .Param_I_Bemessung)
                LeistungsschalterParam.Add("I_Bezug", .Param_I_Bezug)
                LeistungsschalterParam.Add("UMZ_Ix", .Param_UMZ_Ix)
                LeistungsschalterParam.Add("UMZ_tx", .Param_UMZ_tx_s)
                LeistungsschalterParam.Add("UMZ_Ixx", .Param_UMZ_Ixx)
                LeistungsschalterParam.Add("UMZ_txx", .Param_UMZ_txx_ms)
                LeistungsschalterParam.Add("AMZ_Alpha", .Param_AMZ_Alpha)
                LeistungsschalterParam.Add("AMZ_k", .Param_AMZ_k)
                LeistungsschalterParam.Add("AnzahlPole", .Param_AnzahlPole)
                LeistungsschalterParam.Add("AnzahlGeraete", .Param_AnzahlGeraete)
            End With


            Return DB.Insert("Leistungsschalter", LeistungsschalterParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the Leistungsschalter row back with fallbacks of 0 for every value and one device;
    ''' returns False when the object has no row.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Leistungsschalter As clsLeistungsschalter) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Leistungsschalter Where SpgFallID=" & Leistungsschalter.Netz.AnlagenID & " And ObjektID=" & Leistungsschalter.ID

        Try
            With Leistungsschalter
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_SchutzTyp = clsDatabase.IntegerAuslesen(dbRead, "Schutztyp", 0)
                    .Param_I_Bemessung = clsDatabase.DoubleAuslesen(dbRead, "I_Bemessung", 0.0)
                    .Param_I_Bezug = clsDatabase.DoubleAuslesen(dbRead, "I_Bezug", 0.0)
                    .Param_UMZ_Ix = clsDatabase.DoubleAuslesen(dbRead, "UMZ_Ix", 0.0)
                    .Param_UMZ_tx_s = clsDatabase.DoubleAuslesen(dbRead, "UMZ_tx", 0.0)
                    .Param_UMZ_Ixx = clsDatabase.DoubleAuslesen(dbRead, "UMZ_Ixx", 0.0)
                    .Param_UMZ_txx_ms = clsDatabase.DoubleAuslesen(dbRead, "UMZ_txx", 0.0)
                    .Param_AMZ_Alpha = clsDatabase.DoubleAuslesen(dbRead, "AMZ_alpha", 0.0)
                    .Param_AMZ_k = clsDatabase.DoubleAuslesen(dbRead, "AMZ_k", 0.0)
                    .Param_AnzahlPole = clsDatabase.IntegerAuslesen(dbRead, "AnzahlPole", 0)
                    .Param_AnzahlGeraete = clsDatabase.IntegerAuslesen(dbRead, "AnzahlGeraete", 1)


                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try

    End Function
#End Region

#Region "Verbraucher"
    ''' <summary>
    ''' Inserts one Verbraucher row. Titel, Anschlussgesuch (filled from Param_BMK) and Anforderung
    ''' are written as a single space when empty or Nothing; Load reads them back without trimming.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Verbraucher As clsVerbraucher) As Boolean
        Try
            Dim VerbraucherParam As New clsDatabase.clsParameterListe
            With Verbraucher
                VerbraucherParam.Add("SpgFallID", .Netz.AnlagenID)
                VerbraucherParam.Add("ObjektId", .ID)
                VerbraucherParam.Add("Titel", IIf(String.IsNullOrEmpty(.Titel), " ", .Titel))
                VerbraucherParam.Add("Anschlussgesuch", IIf(String.IsNullOrEmpty(.Param_BMK), " ", .Param_BMK))
                VerbraucherParam.Add("VerbraucherID", .Param_VerbraucherID)
                VerbraucherParam.Add("SymbolID", .Param_SymbolID)
                VerbraucherParam.Add("typLast", .Param_Last)
                VerbraucherParam.Add("TypUess", .Param_Uess)
                VerbraucherParam.Add("STERNPUNKT", .Param_Sternpunkt)
                VerbraucherParam.Add("KONSTLEISTUNG", .Param_KonstLeistung)
                VerbraucherParam.Add("Steckdose", .Param_Steckdose)
                VerbraucherParam.Add("Cos", .Param_Cos)
                VerbraucherParam.Add("AnlaufStrom", .Param_AnlaufStrom)
                VerbraucherParam.Add("AnlaufCos", .Param_AnlaufCos)
                VerbraucherParam.Add("Anlauf", .Param_Anlauf)
                VerbraucherParam.Add("an", .Param_An)
                VerbraucherParam.Add("Anforderung", IIf(String.IsNullOrEmpty(.Param_Anforderung), " ", .Param_Anforderung))
                VerbraucherParam.Add("Schutzpegel", .Param_Schutzpegel)
                VerbraucherParam.Add("PNenn", .Param_PNenn)
                VerbraucherParam.Add("QNenn", .Param_QNenn)
                VerbraucherParam.Add("Anzahl", .Param_AnzahlGeraete)
                VerbraucherParam.Add("Wirkungsgrad", .Param_Wirkungsgrad)
                VerbraucherParam.Add("an", .Param_An)
                VerbraucherParam.Add("typVerteilung", .Param_VerteilerplanGeeignet)

            End With


            Return DB.Insert("Verbraucher", VerbraucherParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the Verbraucher row back and returns False when it does not exist. Only
    ''' Anschlussgesuch, Anforderung and Anzahl have fallbacks, every other column is taken through
    ''' .Value, and Titel is not read here.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Verbraucher As clsVerbraucher) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Verbraucher Where SpgFallID=" & Verbraucher.Netz.AnlagenID & " And ObjektID=" & Verbraucher.ID

        Try
            With Verbraucher
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_BMK = clsDatabase.StringAuslesen(dbRead, "Anschlussgesuch", "")
                    .Param_VerbraucherID = clsDatabase.IntegerAuslesen(dbRead, "VerbraucherID").Value
                    .Param_SymbolID = clsDatabase.IntegerAuslesen(dbRead, "SymbolID").Value
                    .Param_Last = clsDatabase.BooleanAuslesen(dbRead, "typLast").Value
                    .Param_Uess = clsDatabase.BooleanAuslesen(dbRead, "TypUess").Value
                    .Param_Sternpunkt = clsDatabase.BooleanAuslesen(dbRead, "STERNPUNKT").Value
                    .Param_KonstLeistung = clsDatabase.BooleanAuslesen(dbRead, "KONSTLEISTUNG").Value
                    .Param_Steckdose = clsDatabase.BooleanAuslesen(dbRead, "Steckdose").Value
                    .Param_Cos = clsDatabase.DoubleAuslesen(dbRead, "Cos").Value
                    .Param_AnlaufStrom = clsDatabase.DoubleAuslesen(dbRead, "AnlaufStrom").Value
                    .Param_AnlaufCos = clsDatabase.DoubleAuslesen(dbRead, "AnlaufCos").Value
                    .Param_Anlauf = clsDatabase.BooleanAuslesen(dbRead, "Anlauf").Value
                    .Param_Anforderung = clsDatabase.StringAuslesen(dbRead, "Anforderung", "")
                    .Param_Schutzpegel = clsDatabase.DoubleAuslesen(dbRead, "Schutzpegel").Value
                    .Param_PNenn = clsDatabase.DoubleAuslesen(dbRead, "PNenn").Value
                    .Param_QNenn = clsDatabase.DoubleAuslesen(dbRead, "QNenn").Value
                    ' Anzahl is read as Short with fallback 0, while the other Load overloads that
                    ' read a device count fall back to 1.
                    .Param_AnzahlGeraete = clsDatabase.ShortAuslesen(dbRead, "Anzahl", 0)
                    .Param_Wirkungsgrad = clsDatabase.DoubleAuslesen(dbRead, "Wirkungsgrad").Value
                    .Param_An = clsDatabase.BooleanAuslesen(dbRead, "an").Value
                    .Param_VerteilerplanGeeignet = clsDatabase.BooleanAuslesen(dbRead, "typVerteilung").Value

                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try

    End Function
#End Region

#Region "Motorschutz"
    ''' <summary>
    ''' Inserts one Motorschutz row; an empty Klasse is written as a single space, and the device
    ''' and pole counts go to the columns that UpgradeDB_InstromPro5 adds.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Motorschutz As clsMotorschutz) As Boolean
        Try
            Dim MotorschutzParam As New clsDatabase.clsParameterListe
            With Motorschutz
                MotorschutzParam.Add("SpgFallID", .Netz.AnlagenID)
                MotorschutzParam.Add("ObjektId", .ID)
                If Not String.IsNullOrEmpty(.Param_Klasse) Then
                    MotorschutzParam.Add("Klasse", .Param_Klasse)
                Else
                    MotorschutzParam.Add("Klasse", " ")
                End If
                MotorschutzParam.Add("Einstellverh", .Param_Verh)
                MotorschutzParam.Add("EinstellBereich_max", .Param_Max)
                MotorschutzParam.Add("EinstellWert", .Param_Wert)
                MotorschutzParam.Add("ISchaltverm", .Param_Schaltvermoegen)
                MotorschutzParam.Add("Kurzschlussschutz", .Param_Kurzschlussschutz)
                MotorschutzParam.Add("Kurzschluss", .Param_Kurzschlussausloesung)
                MotorschutzParam.Add("AnzahlGeraete", .Param_AnzahlGeraete)
                MotorschutzParam.Add("AnzahlPole", .Param_AnzahlPole)

            End With

            Return DB.Insert("Motorschutz", MotorschutzParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the Motorschutz row back; the setting and trip values have no fallback, while device
    ''' and pole counts default to 1 and 0, and a missing row returns False.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Motorschutz As clsMotorschutz) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Motorschutz Where SpgFallID=" & Motorschutz.Netz.AnlagenID & " And ObjektID=" & Motorschutz.ID

        Try
            With Motorschutz
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_Klasse = Trim(clsDatabase.StringAuslesen(dbRead, "Klasse", ""))
                    .Param_Verh = clsDatabase.DoubleAuslesen(dbRead, "Einstellverh").Value
                    .Param_Max = clsDatabase.DoubleAuslesen(dbRead, "EinstellBereich_max").Value
                    .Param_Wert = clsDatabase.DoubleAuslesen(dbRead, "EinstellWert").Value
                    .Param_Schaltvermoegen = clsDatabase.DoubleAuslesen(dbRead, "ISchaltverm").Value
                    .Param_Kurzschlussschutz = clsDatabase.BooleanAuslesen(dbRead, "Kurzschlussschutz").Value
                    .Param_Kurzschlussausloesung = clsDatabase.DoubleAuslesen(dbRead, "Kurzschluss").Value

                    .Param_AnzahlGeraete = clsDatabase.IntegerAuslesen(dbRead, "AnzahlGeraete", 1)
                    .Param_AnzahlPole = clsDatabase.IntegerAuslesen(dbRead, "AnzahlPole", 0)


                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try

    End Function
#End Region

#Region "Zaehler"
    ''' <summary>
    ''' Inserts the meter type and, only when it is not empty, the Uebersetzung text.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Zaehler As clsZaehler) As Boolean
        Try
            Dim ZaehlerParam As New clsDatabase.clsParameterListe
            With Zaehler
                ZaehlerParam.Add("SpgFallID", .Netz.AnlagenID)
                ZaehlerParam.Add("ObjektId", .ID)
                ZaehlerParam.Add("Typ", .Param_Typ)
                If Not String.IsNullOrEmpty(.Param_Uebersetzung) Then
                    ZaehlerParam.Add("Uebersetzung", .Param_Uebersetzung)
                End If
            End With

            Return DB.Insert("Zaehler", ZaehlerParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads Typ as Short with fallback 0 and Uebersetzung as text with fallback empty; returns
    ''' False when the meter has no row.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Zaehler As clsZaehler) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Zaehler Where SpgFallID=" & Zaehler.Netz.AnlagenID & " And ObjektID=" & Zaehler.ID

        Try
            With Zaehler
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_Typ = clsDatabase.ShortAuslesen(dbRead, "Typ", 0)
                    .Param_Uebersetzung = clsDatabase.StringAuslesen(dbRead, "Uebersetzung", "")

                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try
    End Function
#End Region


#Region "Leitung"
    ''' <summary>
    ''' Opens the cable database with the file, group file, user, password and country taken from
    ''' Anwendung. When the constructor throws, the error is reported, False is returned, and
    ''' KabelDB keeps whatever it held before.
    ''' </summary>
    Public Shared Function OpenKabelDB() As Boolean
        Try
            KabelDB = New clsKabelDB(Anwendung.KabelDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, Anwendung.Land_KabelDB, True)
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Closes and clears KabelDB; a second call finds Nothing and just returns True.
    ''' </summary>
    Public Shared Function CloseKabelDB() As Boolean
        Try
            If KabelDB IsNot Nothing Then
                KabelDB.Close()
                KabelDB = Nothing
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts one Leitung row; VerlegeartID, Bauart and Bezeichnung are only included when not
    ''' empty, the name cut to 255 characters.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Leitung As clsLeitung) As Boolean
        Try
            Dim LeitungParam As New clsDatabase.clsParameterListe
            With Leitung
                LeitungParam.Add("SpgFallID", .Netz.AnlagenID)
                LeitungParam.Add("ObjektId", .ID)
                LeitungParam.Add("R", .Param_R_eine_Leitung)
                LeitungParam.Add("X", .Param_X_eine_Leitung)
                If Not String.IsNullOrEmpty(.Param_RefVAID) Then
                    LeitungParam.Add("VerlegeartID", .Param_RefVAID)
                End If
                LeitungParam.Add("TempUmgID", .Param_TempUmgID)
                LeitungParam.Add("AnzahlStromkreise", .Param_AnzahlStromkreise)
                LeitungParam.Add("AnordnungID", .Param_AnordnungID)
                LeitungParam.Add("Strom_zul", .Param_Strom_zul)
                LeitungParam.Add("L", .Param_Laenge)
                If Not String.IsNullOrEmpty(.Param_BauartID) Then
                    LeitungParam.Add("Bauart", .Param_BauartID)
                End If
                LeitungParam.Add("Querschnitt", .Param_Querschnitt)
                LeitungParam.Add("Anzahl", .Param_Anzahl)
                If Not String.IsNullOrEmpty(.Param_Name) Then
                    LeitungParam.Add("Bezeichnung", Left(.Param_Name, 255))
                End If
            End With

            Return DB.Insert("Leitung", LeitungParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the Leitung row back; empty ID columns default to -1, counts to 1, Strom_zul to -1.0,
    ''' and a missing row returns False.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Leitung As clsLeitung) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Leitung Where SpgFallID=" & Leitung.Netz.AnlagenID & " And ObjektID=" & Leitung.ID

        Try
            With Leitung
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_Name = clsDatabase.StringAuslesen(dbRead, "Bezeichnung", "")
                    .Param_R_eine_Leitung = clsDatabase.DoubleAuslesen(dbRead, "R", 0.0)
                    .Param_X_eine_Leitung = clsDatabase.DoubleAuslesen(dbRead, "X", 0.0)
                    .Param_RefVAID = clsDatabase.StringAuslesen(dbRead, "VerlegeartID", "")
                    .Param_TempUmgID = clsDatabase.IntegerAuslesen(dbRead, "TempUmgID", -1)
                    .Param_AnzahlStromkreise = clsDatabase.IntegerAuslesen(dbRead, "AnzahlStromkreise", 1)
                    .Param_AnordnungID = clsDatabase.IntegerAuslesen(dbRead, "AnordnungID", -1)
                    .Param_Strom_zul = clsDatabase.DoubleAuslesen(dbRead, "Strom_zul", -1.0)
                    .Param_BauartID = clsDatabase.StringAuslesen(dbRead, "Bauart", "")
                    .Param_Querschnitt = clsDatabase.DoubleAuslesen(dbRead, "Querschnitt", 0.0)
                    .Param_Laenge = clsDatabase.DoubleAuslesen(dbRead, "L", 0.0)
                    .Param_Anzahl = clsDatabase.IntegerAuslesen(dbRead, "Anzahl", 1)


                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try

    End Function
#End Region

#Region "Zweig"
    ''' <summary>
    ''' T_max is the permitted disconnection time (T_zul) of the distribution at the branch output.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Zweig As clsZweig) As Boolean
        Try
            Dim ZweigParam As New clsDatabase.clsParameterListe
            With Zweig
                ZweigParam.Add("SpgFallID", .Netz.AnlagenID)
                ZweigParam.Add("ZweigID", .ID)
                If .Out_Verteilung IsNot Nothing Then ZweigParam.Add("T_max", .Out_Verteilung.T_zul)
            End With

            Return DB.Insert("Zweig", ZweigParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing row or NULL T_max leaves T_zul as it is; projects saved before the Zweig table
    ''' existed have no rows.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Zweig As clsZweig) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        ' The ? placeholders are bound by position under OLE DB, so the two parameters below have
        ' to be added in this order.
        SQL = "Select T_max From Zweig Where SpgFallID = ? And ZweigID = ?"

        Try
            Dim PL As New clsDatabase.clsParameterListe
            PL.Add("SpgFallID", OleDbType.Integer, Zweig.Netz.AnlagenID)
            PL.Add("ZweigID", OleDbType.Integer, Zweig.ID)
            dbRead = DB.GetDataReader(SQL, PL)
            ' The row is applied only when the branch has an output distribution; without one
            ' nothing is read and the method still returns True.
            If dbRead.Read = True AndAlso Zweig.Out_Verteilung IsNot Nothing Then
                Zweig.Out_Verteilung.T_zul = clsDatabase.DoubleAuslesen(dbRead, "T_max", Zweig.Out_Verteilung.T_zul)
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try
    End Function
#End Region

#Region "Schalter"
    ''' <summary>
    ''' Inserts the device and pole counts of the switch.
    ''' </summary>
    Public Shared Function Save(DB As clsDatabase, ByVal Schalter As clsSchalter) As Boolean
        Try
            Dim SchalterParam As New clsDatabase.clsParameterListe
            With Schalter
                SchalterParam.Add("SpgFallID", .Netz.AnlagenID)
                SchalterParam.Add("ObjektId", .ID)
                SchalterParam.Add("AnzahlGeraete", .Param_AnzahlGeraete)
                SchalterParam.Add("AnzahlPole", .Param_AnzahlPole)
            End With

            Return DB.Insert("Schalter", SchalterParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The device count falls back to 1 and the pole count to 0; a missing row returns False.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Schalter As clsSchalter) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Schalter Where SpgFallID=" & Schalter.Netz.AnlagenID & " And ObjektID=" & Schalter.ID

        Try
            With Schalter
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_AnzahlGeraete = clsDatabase.IntegerAuslesen(dbRead, "AnzahlGeraete", 1)
                    .Param_AnzahlPole = clsDatabase.IntegerAuslesen(dbRead, "AnzahlPole", 0)


                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try

    End Function
#End Region

#Region "Klemme"
    Public Shared Function Save(DB As clsDatabase, ByVal Klemme As clsKlemme) As Boolean
        Try
            Dim KlemmeParam As New clsDatabase.clsParameterListe
            With Klemme
                KlemmeParam.Add("SpgFallID", .Netz.AnlagenID)
                KlemmeParam.Add("ObjektId", .ID)
                KlemmeParam.Add("Neutralleitertrennung", .Param_Neutralleitertrennung)
                KlemmeParam.Add("Aussenleitertrennung", .Param_Aussenleitertrennung)
            End With

            Return DB.Insert("Klemme", KlemmeParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike most Load overloads, a missing row is not a failure here: both separation flags are
    ''' set to False and the method returns True.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Klemme As clsKlemme) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Klemme Where SpgFallID=" & Klemme.Netz.AnlagenID & " And ObjektID=" & Klemme.ID

        Try
            With Klemme
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_Neutralleitertrennung = clsDatabase.BooleanAuslesen(dbRead, "Neutralleitertrennung", False)
                    .Param_Aussenleitertrennung = clsDatabase.BooleanAuslesen(dbRead, "Aussenleitertrennung", False)
                Else
                    .Param_Neutralleitertrennung = False
                    .Param_Aussenleitertrennung = False
                End If

            End With
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try
    End Function
#End Region

#Region "Baustromverteiler"
    Public Shared Function Save(DB As clsDatabase, ByVal Baustromverteiler As clsBaustromverteiler) As Boolean
        Try
            Dim BaustromverteilerParam As New clsDatabase.clsParameterListe
            With Baustromverteiler
                BaustromverteilerParam.Add("SpgFallID", .Netz.AnlagenID)
                BaustromverteilerParam.Add("ObjektId", .ID)
                BaustromverteilerParam.Add("ID_Verbraucher", .Param_ID_Verbraucher)
                BaustromverteilerParam.Add("ID_RCD", .Param_ID_RCD)
                BaustromverteilerParam.Add("ID_NH", .Param_ID_NH)
                BaustromverteilerParam.Add("ID_LS", .Param_ID_LS)
            End With

            Return DB.Insert("Baustromverteiler", BaustromverteilerParam) > 0
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing row leaves the four IDs as they were and still returns True.
    ''' </summary>
    Public Shared Function Load(DB As clsDatabase, ByRef Baustromverteiler As clsBaustromverteiler) As Boolean
        Dim dbRead As OleDbDataReader = Nothing
        Dim SQL As String

        SQL = "Select * From Baustromverteiler Where SpgFallID=" & Baustromverteiler.Netz.AnlagenID & " And ObjektID=" & Baustromverteiler.ID

        Try
            With Baustromverteiler
                dbRead = DB.GetDataReader(SQL)
                If dbRead.Read = True Then
                    ' Werte auslesen
                    .Param_ID_Verbraucher = clsDatabase.IntegerAuslesen(dbRead, "ID_Verbraucher", 0)
                    .Param_ID_RCD = clsDatabase.IntegerAuslesen(dbRead, "ID_RCD", 0)
                    .Param_ID_NH = clsDatabase.IntegerAuslesen(dbRead, "ID_NH", 0)
                    .Param_ID_LS = clsDatabase.IntegerAuslesen(dbRead, "ID_LS", 0)
                End If

            End With
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If dbRead IsNot Nothing Then
                dbRead.Close()
            End If
        End Try
    End Function
#End Region
#End Region

#Region "Projektdatenbank prüfen und ggf konvertieren"
    ''' <summary>
    ''' Validates a project file and prepares a working copy. The file at Dateiname is opened
    ''' read-only just to read its program name and version, then closed and copied over the path
    ''' from ProjektTempFileName. When VersionsVergleich calls for an upgrade, the copy is opened
    ''' for writing, the five upgrade steps run in a fixed order, the new version is stored and
    ''' dbConverted becomes True. Any failure is reported and returns False, and Finally closes the
    ''' connection either way.
    ''' </summary>
    Public Shared Function Pruefen(Dateiname As String, ByRef dbConverted As Boolean) As Boolean
        Dim DB As New clsDatabase

        Try

            Dim DBProgrammKennung As String = ""
            Dim DBVersion As String = ""

            dbConverted = False

            'DB im reinen Lesemodus öffnen
            If DB.Open(Dateiname, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, True) = False Then
                Return False
            End If

            If PruefeProgrammKennung(DB, DBProgrammKennung) = False Then
                Throw New Exception(Anwendung.Translate("Die Datenbank ist keine gültige Projekt-Datenbank"))
            End If

            If PruefeVersion(DB, DBVersion) = False Then
                Throw New Exception(Anwendung.Translate("Die Datenbank ist keine gültige Projekt-Datenbank"))
            End If

            Dim blnUpgrade As Boolean = Anwendung.VersionsVergleich(DBVersion, Anwendung.DatenbankVersion)

            'Schreibschutz ist aktiv
            DB.Close()
            ' The copy is made even when no upgrade follows, and every upgrade step acts on the
            ' copy; the file at Dateiname is never opened for writing in this method.
            File.Copy(Dateiname, Anwendung.ProjektTempFileName(Dateiname), True)

            If blnUpgrade = True Then
                If DB.Open(Anwendung.ProjektTempFileName(Dateiname), Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort) = False Then
                    Return False
                End If

                ' Set before the upgrade steps run, so it is True even when a later step fails and
                ' the method returns False.
                dbConverted = True

                'Datenbankupgrade
                'altes Upgrade
                If UpgradeDB_alt(DB) = False Then
                    ' Err.Raise turns a failed step into an exception that the Catch reports
                    ' before returning False; the remaining steps do not run.
                    Err.Raise(-1001, Nothing, Anwendung.Translate("Angleichung der Datenbank (alt)", Anwendung.DatenbankVersion))
                End If

                'Upgrade auf Instromengine
                If UpgradeDB_InstromPro3(DB) = False Then
                    Err.Raise(-1001, Nothing, Anwendung.Translate("Angleichung der Datenbank (InstromPro3)", Anwendung.DatenbankVersion))
                End If

                ' The order matters: UpgradeDB_InstromPro4 sets MotorschutzNeu, which
                ' UpgradeDB_NIN2010 reads right after.
                If UpgradeDB_InstromPro4(DB) = False Then
                    Err.Raise(-1001, Nothing, Anwendung.Translate("Angleichung der Datenbank (InstromPro4)", Anwendung.DatenbankVersion))
                End If
                'Upgrade auf NINPro
                'UpgradeDB_NINPro(): Wird in UpgradeDB_NIN2010 mit erledigt

                If UpgradeDB_NIN2010(DB) = False Then
                    Err.Raise(-1001, Nothing, Anwendung.Translate("Angleichung der Datenbank (NIN)", Anwendung.DatenbankVersion))
                End If

                If UpgradeDB_InstromPro5(DB) = False Then
                    Err.Raise(-1001, Nothing, Anwendung.Translate("Angleichung der Datenbank (InstromPro5)", Anwendung.DatenbankVersion))
                End If

                'Datenbankversion anpassen
                DBVersion = Anwendung.DatenbankVersion
                DBVersionSave(DB, DBVersion)

                DB.Close()
            End If

            Return True

        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            DB.Close()
            DB = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Accepts the file when the Name entry of the Programm table equals the current identifier or
    ''' one of the older identifiers in DatenbankProgrammKennung_alt. A file without a Name entry is
    ''' also accepted, while a query error ends in the Catch and returns False.
    ''' </summary>
    Private Shared Function PruefeProgrammKennung(DB As clsDatabase, ByRef DBProgrammKennung As String) As Boolean
        Dim dbReader As OleDbDataReader = Nothing

        Try
            dbReader = DB.GetDataReader("select Wert from Programm where Eintrag = 'Name'")
            If dbReader.Read Then
                DBProgrammKennung = dbReader.GetValue(0).ToString
                If DBProgrammKennung = Anwendung.DatenbankProgrammKennung Then
                    Return True
                Else
                    For Each AltKennung As String In Anwendung.DatenbankProgrammKennung_alt
                        If DBProgrammKennung = AltKennung Then
                            Return True
                        End If
                    Next
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If dbReader IsNot Nothing Then
                dbReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the Version entry as text; unlike the name check, a file without a Version entry is
    ''' rejected.
    ''' </summary>
    Private Shared Function PruefeVersion(DB As clsDatabase, ByRef Version As String) As Boolean
        Dim dbReader As OleDbDataReader = Nothing

        Try
            dbReader = DB.GetDataReader("select Wert from Programm where Eintrag = 'Version'")
            If dbReader.Read Then
                Version = dbReader.GetValue(0).ToString
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If dbReader IsNot Nothing Then
                dbReader.Close()
            End If
        End Try
    End Function

    ''' <summary>True when UpgradeDB_InstromPro4 added Kurzschlussschutz on this upgrade run.</summary>
    Private Shared MotorschutzNeu As Boolean

    ''' <summary>
    ''' Adds the columns and the Zweig table introduced at this step. Statements whose result is
    ''' ignored just try to add a column and go on if it already exists. Where the result is tested,
    ''' a non-negative value is taken as newly added, and the following data fill runs only then, so
    ''' a file that already passed this step keeps its values.
    ''' </summary>
    Private Shared Function UpgradeDB_NIN2010(DB As clsDatabase) As Boolean
        Try
            DB.ExecuteNonQuery("Alter Table Deckblatt Add Column ProjektID Text(50)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Add Column ProjektBearbeiter Text(50)")
            'Neue Parameter beim Motorschutz
            DB.ExecuteNonQuery("Alter Table Motorschutz add Column Kurzschluss Double")
            DB.ExecuteNonQuery("Alter Table Motorschutz add Column Einstellverh Double")
            ' UpgradeDB_InstromPro4 runs first and may already have added Kurzschlussschutz.
            If DB.ExecuteNonQuery("Alter Table Motorschutz add Column Kurzschlussschutz Logical") >= 0 OrElse MotorschutzNeu Then
                ' Defaults for existing motor protection rows; the next statement then derives
                ' EinstellBereich_max from them: EinstellWert 10 with Einstellverh 1.6 gives 16,
                ' and rows with EinstellWert 0 or below keep their maximum.
                DB.ExecuteNonQuery("Update Motorschutz Set Kurzschlussschutz=Yes, Kurzschluss=12, Einstellverh=1.6")
                DB.ExecuteNonQuery("Update Motorschutz Set EinstellBereich_max=Einstellverh*EinstellWert where Einstellwert>0")
            End If
            'NeuerParamter beim Verbraucher
            If DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Wirkungsgrad Double") >= 0 Then
                DB.ExecuteNonQuery("Update VERBRAUCHER Set Wirkungsgrad=100")
            End If
            'NeuerParamter bei der Leitung
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Anzahl_PEN Long")
            If DB.ExecuteNonQuery("Alter Table LEITUNG add Column Querschnitt_PEN Double") >= 0 Then
                ' The new PEN columns start equal to the phase conductor count and cross-section
                ' of each existing line.
                DB.ExecuteNonQuery("Update LEITUNG Set Anzahl_PEN=Anzahl, Querschnitt_PEN=Querschnitt")
            End If
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Idealtyp Logical")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Preis1 Double")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Preis2 Double")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Preis3 Double")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Preis4 Double")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column IsoMaterialID Integer")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column LeitungsArtID Integer")
            If DB.ExecuteNonQuery("Alter Table LEITUNG add Column BetriebsartID Integer") >= 0 Then
                DB.ExecuteNonQuery("Update LEITUNG Set IsoMaterialID = -1, LeitungsArtID = -1, BetriebsartID = -1")
            End If

            'Neue Parameter beim Zweig
            DB.ExecuteNonQuery("Create Table ZWEIG (SpgFallID Long, ZweigID Long, Nr Text(30), Ikmax Text(30), Ikmin Text(30), RISO Text(30), Leitf Text(30), Ausloesezeit Text(30), PRIMARY KEY (SpgFallID, ZweigID))")

            'Neue Parameter bei den Zählen
            DB.ExecuteNonQuery("Alter Table Zaehler Add ZAEHLERNUMMER  Text(30)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add MONTAGEORT  Text(50)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add ANLAGE  Text(100)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add KONTROLLPERIODE Text(20)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add STOCKWERK Text(20)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add LAGE Text(20)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add TARIF Text(20)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add KUNDE Text(100)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add Column neu Text(30)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add Column vorh Text(30)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add Column ausw Text(30)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add Column dem Text(30)")

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the distribution plan, layout palette and project data columns and tables; most
    ''' statements may fail when the object already exists, and their results are ignored. Tested
    ''' results again gate one-time updates: typVerteilung is set for a fixed list of VerbraucherIDs
    ''' only when the column is new, and the Projekt revision columns are only attempted when
    ''' Zustand_0 could be added.
    ''' </summary>
    Private Shared Function UpgradeDB_InstromPro3(DB As clsDatabase) As Boolean
        Try
            'Neuer weiterer Parameter im Deckblatt. Kann fehlschlagen, wenn ein Parameter existiert
            DB.ExecuteNonQuery("Alter Table Deckblatt Add Column Anlagenbez Text(50)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Add Column Hersteller1 Text(50)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Add Column Hersteller2 Text(50)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Add Column Hersteller3 Text(50)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add Column Uebersetzung Text(100)")
            DB.ExecuteNonQuery("Alter Table SICHERUNG add Column Charakteristik_X Text(50)")
            DB.ExecuteNonQuery("Alter Table SICHERUNG add Column SicherungID_X  Long")
            DB.ExecuteNonQuery("Alter Table Sicherung add Column Nennstrom_X Double")
            DB.ExecuteNonQuery("Alter Table Sicherung add Column Nennstrom2_X Double")

            'Plan für die Aufstellung von Niederspannungsschaltgeräten (SLP)
            'in der Objekt Tabelle
            DB.ExecuteNonQuery("Alter Table Objekt add Column PlanID Long")
            DB.ExecuteNonQuery("Alter Table Objekt add Column BMK Text(100)")
            DB.ExecuteNonQuery("Create Table VERTEILERPLAN (PlanID Long not NULL, SPGFALLID Long not NULL, BMK Text(100), Bezeichnung Text(255), PLEBreite Double, PLEHoehe Double, Hersteller Text(255),Typbezeichnung Text(255))")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column SLP_PosNr Integer")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column SLP_Richtung Integer")
            DB.ExecuteNonQuery("Alter Table VERBINDUNG add Column SLP_PosNr Integer")
            DB.ExecuteNonQuery("Alter Table VERBINDUNG add Column SLP_Richtung Integer")

            'für das Speichern der Layout-Einstellungen (Druck) im SLP
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column SLP_Positioniert Integer")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column SLP_Papiergroesse Text(2)")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column SLP_Papierformat Text(2)")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column SLP_DruckZoom Double")
            'für die Speicherung einer Verteilerantriebspalette (Vap)
            'in der Objekt Tabelle
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_PLE Single")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_Breite Single")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_Hoehe Single")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_PosX Single")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_PosY Single")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_ObjektRef Long")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column VAP_Reiheneinbau Integer")
            'in der Verteilerplan Tabelle
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_Hoehe Double")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_Breite Double")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_Papiergroesse Text(2)")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_Papierformat Text(2)")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_DruckZoom Double")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_RasterX Single")
            DB.ExecuteNonQuery("Alter Table VERTEILERPLAN add Column VAP_RasterY Single")
            'eine neue Tabelle VAP
            DB.ExecuteNonQuery("Create Table VAPOBJEKT (PlanID Long not NULL, SPGFALLID Long not NULL, OBJEKTID Long not NULL, CLASSID Integer not NULL, Hoehe Double, Breite Double,PosX Double, PosY Double, Name Text(255), Hersteller Text(50), Typbezeichnung Text(50), Zusatzinfo Text(250) )")

            'für das Speichern der Projektdaten
            'in der Projekt Tabelle
            DB.ExecuteNonQuery("Alter Table PROJEKT add Column Geprueft Text(50)")
            DB.ExecuteNonQuery("Alter Table PROJEKT add Column Norm Text(50)")
            DB.ExecuteNonQuery("Alter Table PROJEKT add Column Ursprung Text(50)")
            DB.ExecuteNonQuery("Alter Table PROJEKT add Column Ersatz Text(50)")
            'für die Änderungen der Stromkreisverteilor per Drag und Drop
            If DB.ExecuteNonQuery("Alter Table Verbraucher add Column typVerteilung YESNO") >= 0 Then
                DB.ExecuteNonQuery("Update Verbraucher Set typVerteilung = Yes where VerbraucherID in (1,2,3,4,12,13,14,15,26,30,31,32,33,35,50,51,52,1001,1000)")
            End If
            'für die Speicherung der Stücklistendaten
            If DB.ExecuteNonQuery("Alter Table Projekt add Column Zustand_0 Text(50)") >= 0 Then
                DB.ExecuteNonQuery("Alter Table Projekt add Column Zustand_1 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Zustand_2 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Aenderung_0 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Aenderung_1 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Aenderung_2 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Datum_0 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Datum_1 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Datum_2 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Name_0 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Name_1 Text(50)")
                DB.ExecuteNonQuery("Alter Table Projekt add Column Name_2 Text(50)")
            End If
            'Update der alten SicherungIDs
            If DB.ExecuteNonQuery("Update Sicherung Set SicherungID = 110 Where SicherungID = 71") >= 0 Then
                DB.ExecuteNonQuery("Update Sicherung Set SicherungID = 111 Where SicherungID = 72")
                DB.ExecuteNonQuery("Update Sicherung Set SicherungID = 112 Where SicherungID = 73")
            End If
            If DB.ExecuteNonQuery("Update Sicherung Set SicherungID_X = 110 Where SicherungID_X = 71") >= 0 Then
                DB.ExecuteNonQuery("Update Sicherung Set SicherungID_X = 111 Where SicherungID_X = 72")
                DB.ExecuteNonQuery("Update Sicherung Set SicherungID_X = 112 Where SicherungID_X = 73")
            End If
            'Versionsprojekt das diese Datenbank mit VDE 2012 angelgt ist
            DB.ExecuteNonQuery("Alter Table Projekt add Column VDE_neu Integer")
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds Trafo_Anzahl, the motor protection columns, the Klemme table and Wirkungsgrad. The
    ''' result of adding Kurzschlussschutz is kept in MotorschutzNeu for UpgradeDB_NIN2010, which
    ''' runs later and whose own attempt to add that column may then fail.
    ''' </summary>
    Private Shared Function UpgradeDB_InstromPro4(DB As clsDatabase) As Boolean
        Try
            'für Trafoanzahl
            DB.ExecuteNonQuery("Alter Table SPGFALL add Column Trafo_Anzahl Integer")

            'für Motorschutz
            MotorschutzNeu = DB.ExecuteNonQuery("Alter Table Motorschutz add Column Kurzschlussschutz Logical") >= 0
            If MotorschutzNeu Then
                DB.ExecuteNonQuery("Alter Table Motorschutz add Column Kurzschluss double")
                DB.ExecuteNonQuery("Alter Table Motorschutz add Column Einstellverh double")
                DB.ExecuteNonQuery("Alter Table Motorschutz add Column ISchaltverm double")
            End If

            ' When the KLEMME table is newly created, existing loads with SymbolID 47 get
            ' TypVerteilung set, the column that Load reads into Param_VerteilerplanGeeignet.
            If DB.ExecuteNonQuery("Create Table KLEMME (SPGFALLID Long not NULL, OBJEKTID Long not NULL, Neutralleitertrennung Logical , Aussenleitertrennung Logical )") >= 0 Then
                ' Klemme als VerteilerObjekt übernehmen
                DB.ExecuteNonQuery("Update Verbraucher Set TypVerteilung = true Where SymbolID = 47")
            End If

            'Wirkungsgrad
            If DB.ExecuteNonQuery("Alter Table Verbraucher add Column Wirkungsgrad double") >= 0 Then
                DB.ExecuteNonQuery("Update Verbraucher Set Wirkungsgrad = 100")
                DB.ExecuteNonQuery("Update Verbraucher Set Wirkungsgrad = 80 WHERE SymbolID IN (301, 302, 303, 304, 311, 312, 314) ")
                DB.ExecuteNonQuery("Update Verbraucher Set Wirkungsgrad = 90 WHERE SymbolID =401 ")
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves the second LSFI protection values from the _X columns into Charakteristik2,
    ''' Sicherung2ID and Nennstrom2, then drops the _X columns. It also adds the DDS_XML tables,
    ''' pole and device counts, display and import columns, recreates ImportProtokoll and resizes
    ''' text columns. The drops only run when the copy succeeded, so the _X values are not dropped
    ''' before being moved.
    ''' </summary>
    Private Shared Function UpgradeDB_InstromPro5(DB As clsDatabase) As Boolean
        Try
            'Charakteristik die an 4 Stellen in der Sicherung hatte (die letzte immer in leer - weil nicht belegt)
            If DB.ExecuteNonQuery("Update Sicherung Set Charakteristik2=Charakteristik_X, Sicherung2ID=SicherungID_X, Nennstrom2=Nennstrom_X WHERE Bauform='LSFI'") >= 0 Then
                If DB.ExecuteNonQuery("Alter Table Sicherung drop Charakteristik_X") >= 0 Then
                    DB.ExecuteNonQuery("Alter Table Sicherung drop Nennstrom_X")
                    DB.ExecuteNonQuery("Alter Table Sicherung drop SicherungID_X")
                    DB.ExecuteNonQuery("Alter Table Sicherung drop Nennstrom2_X")
                End If
            End If

            DB.ExecuteNonQuery("Alter Table Objekt drop Nr")

            'Neue Tabelle für DDS_XML
            DB.ExecuteNonQuery("Create Table DDS_XMLHead (schluessel Text(50), wert Text(100) )")
            DB.ExecuteNonQuery("Create Table DDS_XMLFelder (ObjektID Integer, SpgfallID Integer, circuit_id Text(50), RCD_ID Text(50), CadObjektID Text(50), Manufacturer Text(50), FreiText Text(50), LoadAmpere Text(50), LoadWattage Text(50), Voltagedrop Text(50), EarthShield Text(50), LeitungDDS Text(50), LeitungInstrom Text(50), ImportSchutz Text(50), ImportCharacteristic Text(50), Location Text(50), Location_Storey Text(50) )")
            DB.ExecuteNonQuery("Create Table DDS_XMLReihenfolge (Reihenfolge Integer, schluessel Text(50), id Text(50) )")
            ' FreiText is dropped and added again with 150 characters, which leaves it empty for
            ' any rows already in the table.
            DB.ExecuteNonQuery("Alter Table DDS_XMLFelder drop Column FreiText")
            DB.ExecuteNonQuery("Alter Table DDS_XMLFelder add Column FreiText Text(150)")
            'Pole/Phasen bei allen anderen Geräten
            If DB.ExecuteNonQuery("Alter Table Motorschutz add Column AnzahlGeraete Long") >= 0 Then
                DB.ExecuteNonQuery("Alter Table Motorschutz add Column AnzahlPole Long")
            End If

            If DB.ExecuteNonQuery("Alter Table Schalter add Column AnzahlGeraete Long") >= 0 Then
                DB.ExecuteNonQuery("Alter Table Schalter add Column AnzahlPole Long")
            End If

            'Neuer Key für bessere Löschung der Stückliste
            DB.ExecuteNonQuery("Alter Table Stueckliste Add Column ID COUNTER")


            'Bezeichnung Anzeigen
            If DB.ExecuteNonQuery("Alter Table OBJEKT add Column AnzeigenBez Logical") >= 0 Then
                'Zuweisungen für Altprojekte
                DB.ExecuteNonQuery("Update OBJEKT Set AnzeigenBez=Yes where ClassID=" & 16)
                DB.ExecuteNonQuery("Update OBJEKT Set AnzeigenBez=Yes where ClassID=" & 15)
                DB.ExecuteNonQuery("Update OBJEKT Set AnzeigenBez=Yes where ClassID=" & 3)
            End If
            'Baustromverteiler
            DB.ExecuteNonQuery("Create Table Baustromverteiler (ObjektID Integer, SpgfallID Integer, ID_Verbraucher Integer, ID_RCD Integer, ID_NH Integer, ID_LS Integer)")
            'Unitaten ergänzen
            DB.ExecuteNonQuery("Update Leitung set Bauart='NYM-J 5x' where Bauart is NULL", True)
            DB.ExecuteNonQuery("Alter Table Leitung Alter Column Bezeichnung Text(255)")

            DB.ExecuteNonQuery("Alter Table Projekt add Column VDE_298 Integer")
            If DB.ExecuteNonQuery("Alter Table Sicherung add Column Typ Text(30)") >= 0 Then
                DB.ExecuteNonQuery("Update Sicherung Set Typ='A' where Bauform='FI'")
                DB.ExecuteNonQuery("Update Sicherung Set Typ='A' where Bauform='LSFI'")
            End If
            DB.ExecuteNonQuery("Alter Table Sicherung Alter Column Bezeichnung Text(255)")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column ImportExportId Text(255)")

            DB.ExecuteNonQuery("Alter Table OBJEKT add Column CadObjectId Text(30)")
            DB.ExecuteNonQuery("Alter Table OBJEKT Alter Column CadObjectId Text(50)")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column Kommentar Text(255)")
            DB.ExecuteNonQuery("Alter Table PROJEKT add Column ImportQuelleProjekt Text(255)")
            DB.ExecuteNonQuery("Alter Table PROJEKT add Column ImportQuelleVerteiler Text(255)")

            ' ImportProtokoll is dropped and recreated with a key on ProjektID and Nr, so any
            ' import log entries in the file are discarded at this step.
            DB.ExecuteNonQuery("Drop Table ImportProtokoll")
            DB.ExecuteNonQuery("Create Table ImportProtokoll (ProjektID Integer not Null, Nr Long not Null, Typ Integer not Null, ObjektId Integer, ImportId Text(255), Bezeichnung Text(255), Meldung Text(255), Kommentar Text(255), Klemme Integer, PRIMARY KEY (ProjektID, Nr))")

            'Verteilung: 3. Zeile zu groß
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column Kunde1 Text(100)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column Kunde2 Text(255)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column Hersteller1 Text(100)")
            ' Once Hersteller2 holds 255 characters, Hersteller3 is appended to it after a line
            ' break when it has more than one character: Hersteller2 A and Hersteller3 BC become
            ' A, CR LF, BC.
            If DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column Hersteller2 Text(255)") >= 0 Then
                ' Hersteller3 an Hersteller2 anhängen
                DB.ExecuteNonQuery("Update Deckblatt Set Hersteller2=Hersteller2 & chr(13) & chr(10) & Hersteller3 where len(Hersteller3) > 1")
            End If
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column ProjektName Text(100)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column Projektnr Text(100)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column InstallationsOrt Text(255)")
            DB.ExecuteNonQuery("Alter Table Deckblatt Alter Column Verantwortlich Text(100)")

            ' The old text columns of Zweig are dropped and T_max is added, the column that the
            ' Zweig Save and Load use.
            DB.ExecuteNonQuery("Alter Table Zweig drop Column Nr")
            DB.ExecuteNonQuery("Alter Table Zweig drop Column Ikmax")
            DB.ExecuteNonQuery("Alter Table Zweig drop Column Ikmin")
            DB.ExecuteNonQuery("Alter Table Zweig drop Column RISO")
            DB.ExecuteNonQuery("Alter Table Zweig drop Column Leitf")
            DB.ExecuteNonQuery("Alter Table Zweig drop Column Ausloesezeit")
            DB.ExecuteNonQuery("Alter Table Zweig add Column T_max double")
            DB.ExecuteNonQuery("Alter Table OBJEKT add Column ArticleId Text(30)")

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the version text in the Version entry of the Programm table, the same entry
    ''' PruefeVersion reads; the value is placed into the SQL text directly.
    ''' </summary>
    Private Shared Function DBVersionSave(DB As clsDatabase, ByRef VersionsNummer As String) As Boolean
        Try
            DB.ExecuteNonQuery("Update Programm Set Wert='" & VersionsNummer & "' where Eintrag = 'Version'", True)
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Brings the oldest layouts up to the structure the later steps expect. Its gated blocks run
    ''' one-time conversions: the supply case parameter columns replace Unenn and Uref, a newly
    ''' created SICHERUNG table is filled by SicherungenUmrechnen, and the split of the old load Typ
    ''' into separate columns is followed by VerbraucherUmrechnen, with Typ dropped only when that
    ''' conversion returns True.
    ''' </summary>
    Private Shared Function UpgradeDB_alt(DB As clsDatabase) As Boolean
        Try
            'Neuer Parameter Anzahl bei der Leitung
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Anzahl Long")
            'neue Parameter Schaltevermögen, PlombierteSicherungen, eigenrr Typ bei Sicherung und Kurzschlussschutz bei Motorschutz
            DB.ExecuteNonQuery("Alter Table Sicherung add Column ISchaltverm double")
            DB.ExecuteNonQuery("Alter Table Sicherung add Column Charakteristik2 Text(50)")
            DB.ExecuteNonQuery("Alter Table Sicherung add Column Sicherung2ID Long")
            DB.ExecuteNonQuery("Alter Table Sicherung add Column Plombiert Logical")
            DB.ExecuteNonQuery("Alter Table Sicherung add Column Bezeichnung Text(25)")
            DB.ExecuteNonQuery("Alter Table Zaehler Add Uebersetzung Text(100)")
            'Neue Parameter beim Leiter
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Materialbeiwert double")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column InstKostProM double")
            DB.ExecuteNonQuery("Alter Table LEITUNG add Column Bezeichnung Text(255)")
            DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Anschlussgesuch Text(50)")
            'Neue Tabelle für die Anlagenstückliste
            DB.ExecuteNonQuery("Create Table STUECKLISTE (ProjektID Long, Ort_Anlage1 Text(255), Ort_Anlage2 Text(255), Bezeichnung Text(255), Daten Text(255), Menge Text(255), PositionNr Long)")
            'Neue Spalten
            If DB.ExecuteNonQuery("Alter Table SPGFALL add Column Un Double") >= 0 Then
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Ub Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Netz_System Text(5)")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column TT_RA Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Netz_SkQ Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Trafo_Ur Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Trafo_Sr Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Trafo_uk Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL add Column Trafo_Pk Double")
                DB.ExecuteNonQuery("Alter Table SPGFALL drop Column Unenn")
                DB.ExecuteNonQuery("Alter Table SPGFALL drop Column Uref")
            End If
            'Sicherungen zusammenfassen
            If DB.ExecuteNonQuery("Create Table SICHERUNG (SPGFALLID Long not NULL, OBJEKTID Long not NULL, BAUFORM Text(16), CHARAKTERISTIK Text(50), SICHERUNGID Long, NENNSTROM Double)") >= 0 Then
                SicherungenUmrechnen(DB)
            End If
            'CLassType aufsplitten
            If DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Schutzpegel Double") >= 0 Then
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Titel Text(50)")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column VerbraucherID Long")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column SymbolID Long")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column TypLast Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column TypUess Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Sternpunkt Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column KonstLeistung Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Steckdose Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Cos Double")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column AnlaufStrom Double")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column AnlaufCos Double")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Anlauf Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column An Logical")
                DB.ExecuteNonQuery("Alter Table VERBRAUCHER add Column Anforderung Text(8)")
                If VerbraucherUmrechnen(DB) = True Then
                    DB.ExecuteNonQuery("Alter Table VERBRAUCHER drop Column Typ")
                End If
            End If
            'SPGFALL: Prüfspannung 
            If DB.ExecuteNonQuery("Alter Table SPGFALL add Column U_zul Double") >= 0 Then
                DB.ExecuteNonQuery("Alter Table PROJEKT add Column Gewerbebau Logical")

                ' Existing cases get U_zul 3, whereas NetzdatenEinlesen falls back to 4.0 only for
                ' an empty column.
                DB.ExecuteNonQuery("Update SPGFALL Set U_zul=3")
                DB.ExecuteNonQuery("Update Verbraucher Set An=Yes")

                ' TypLast is set for SymbolID below 47 and for 48, TypUess only for 47, so 47 is
                ' the one listed ID that becomes TypUess and not TypLast.
                DB.ExecuteNonQuery("Update Verbraucher Set TypLast=Yes where SymbolID < 47")
                DB.ExecuteNonQuery("Update Verbraucher Set TypLast=Yes where SymbolID = 48")
                DB.ExecuteNonQuery("Update Verbraucher Set TypUess=Yes where SymbolID = 47")
                DB.ExecuteNonQuery("Update Verbraucher Set KonstLeistung=Yes where SymbolID = 25")
                DB.ExecuteNonQuery("Update Verbraucher Set Steckdose=Yes where SymbolID in (6,35,44,17,45,22,10,8,46,16,18,21,20,42,11,13,36)")
                DB.ExecuteNonQuery("Update Verbraucher Set Sternpunkt=Yes where SymbolID in (42,31,22,40,26,28,29,9,0,35,21,46,10,17,39,34,33,32,44,11,13,7,19,38,37,18,16,6,45,36,3,8,15,43,20,30,27)")
                DB.ExecuteNonQuery("Update Verbraucher Set AN =Yes", True)
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies protection devices from the HAK, SICHERUNGNH, SICHERUNGLS and FI tables into
    ''' SICHERUNG. For HAK and SICHERUNGNH the Bauform follows IBEMESSUNG: 6 gives NH00, the listed
    ''' values from 10 to 200 give NH0, 224 and 250 NH1, 315 to 400 NH2, 500 and 630 NH3, 800 to
    ''' 1250 NH4, always with characteristic gL; rows with a value not listed are not copied. All
    ''' SICHERUNGLS rows become LS with characteristic B.
    ''' </summary>
    Private Shared Function SicherungenUmrechnen(DB As clsDatabase) As Boolean
        Try
            'NH-Sicherungen:gL
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH00', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=6", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=10", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=16", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=20", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=25", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=32", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=35", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=40", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=50", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=63", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=80", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=100", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=125", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=160", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=200", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH1', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=224", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH1', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=250", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH2', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=315", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH2', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=355", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH2', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=400", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH3', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=500", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH3', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=630", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH4', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=800", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH4', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=1000", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH4', 'gL', SICHERUNGID, IBEMESSUNG from HAK where IBEMESSUNG=1250", True)

            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH00', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=6", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=10", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=16", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=20", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=25", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=32", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=35", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=40", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=50", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=63", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=80", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=100", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=125", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=160", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH0', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=200", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH1', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=224", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH1', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=250", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH2', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=315", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH2', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=355", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH2', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=400", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH3', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=500", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH3', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=630", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH4', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=800", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH4', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=1000", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'NH4', 'gL', SICHERUNGID, IBEMESSUNG from SICHERUNGNH where IBEMESSUNG=1250", True)

            'LS-Sicherungen: B
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'LS', 'B', SICHERUNGID, IBEMESSUNG from SICHERUNGLS", True)
            'Fi-Schutzschalter
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'FI', 'FI', 68, 0.01 from FI where STROM=10", True)
            ' Together with the statements around it, FI rows with STROM 10, 30 and 300 become
            ' Bauform FI with a fixed SicherungID and Nennstrom STROM / 1000, so STROM 30 gives
            ' 0.03; other STROM values are not copied.
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'FI', 'FI', 67, 0.03 from FI where STROM=30", True)
            DB.ExecuteNonQuery("Insert into SICHERUNG (SPGFALLID, OBJEKTID, BAUFORM, CHARAKTERISTIK, SICHERUNGID, NENNSTROM) select SPGFALLID, OBJEKTID, 'FI', 'FI', 69, 0.3 from FI where STROM=300", True)
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits the old load Typ into VerbraucherID and SymbolID: SymbolID keeps the Typ value and
    ''' VerbraucherID comes from a fixed table, for example Typ 3 gives VerbraucherID 12, and both
    ''' Typ 40 and 41 give 30. Rows with a Typ outside 0 to 46 get no new IDs, and since every
    ''' result is ignored the method returns True unless a call throws.
    ''' </summary>
    Private Shared Function VerbraucherUmrechnen(DB As clsDatabase) As Boolean
        Try
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=1,SymbolID=Typ where Typ=0", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=2,SymbolID=Typ where Typ=1", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=3,SymbolID=Typ where Typ=2", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=12,SymbolID=Typ where Typ=3", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=44,SymbolID=Typ where Typ=4", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=25,SymbolID=Typ where Typ=5", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=26,SymbolID=Typ where Typ=6", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=17,SymbolID=Typ where Typ=7", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=9,SymbolID=Typ where Typ=8", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=20,SymbolID=Typ where Typ=9", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=41,SymbolID=Typ where Typ=10", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=21,SymbolID=Typ where Typ=11", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=8,SymbolID=Typ where Typ=12", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=18,SymbolID=Typ where Typ=13", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=19,SymbolID=Typ where Typ=14", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=22,SymbolID=Typ where Typ=15", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=10,SymbolID=Typ where Typ=16", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=40,SymbolID=Typ where Typ=17", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=11,SymbolID=Typ where Typ=18", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=16,SymbolID=Typ where Typ=19", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=23,SymbolID=Typ where Typ=20", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=24,SymbolID=Typ where Typ=21", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=29,SymbolID=Typ where Typ=22", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=5,SymbolID=Typ where Typ=23", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=27,SymbolID=Typ where Typ=24", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=28,SymbolID=Typ where Typ=25", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=31,SymbolID=Typ where Typ=26", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=7,SymbolID=Typ where Typ=27", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=32,SymbolID=Typ where Typ=28", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=33,SymbolID=Typ where Typ=29", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=4,SymbolID=Typ where Typ=30", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=35,SymbolID=Typ where Typ=31", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=36,SymbolID=Typ where Typ=32", True)

            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=37,SymbolID=Typ where Typ=33", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=38,SymbolID=Typ where Typ=34", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=34,SymbolID=Typ where Typ=35", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=13,SymbolID=Typ where Typ=36", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=14,SymbolID=Typ where Typ=37", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=15,SymbolID=Typ where Typ=38", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=39,SymbolID=Typ where Typ=39", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=30,SymbolID=Typ where Typ=40", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=30,SymbolID=Typ where Typ=41", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=43,SymbolID=Typ where Typ=42", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=6,SymbolID=Typ where Typ=43", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=45,SymbolID=Typ where Typ=44", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=46,SymbolID=Typ where Typ=45", True)
            DB.ExecuteNonQuery("Update Verbraucher set VerbraucherID=42,SymbolID=Typ where Typ=46", True)
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function
#End Region

#Region "Import-Protokoll"
    ''' <summary>
    ''' Loads the import log of the project into the Anlage: entries with Typ 1 go to ImportHinweise
    ''' and any other Typ to ImportWarnungen, each collection created on its first entry. Existing
    ''' collections are appended to, not cleared, and a project without entries leaves both as they
    ''' were.
    ''' </summary>
    Public Shared Function ImportProtokollEintraege(DB As clsDatabase, Netz As clsNetz, AktuelleAnlage As clsAnlage) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing

        SQL = "Select Nr, ObjektId, ImportId, Bezeichnung, Kommentar, Meldung, Klemme, Typ From ImportProtokoll Where ProjektID=" & AktuelleAnlage.ProjektID

        Try
            dbRead = DB.GetDataReader(SQL)
            Do While dbRead.Read()
                ' Columns are read by position in the Select order: 0 Nr, 1 ObjektId, 2 ImportId,
                ' 3 Bezeichnung, 4 Kommentar, 5 Meldung, 6 Klemme, and 7 Typ below.
                Dim Eintrag As New clsProtokollEintrag(Netz, clsDatabase.IntegerAuslesen(dbRead, 0).Value, _
                                                       clsDatabase.IntegerAuslesen(dbRead, 1).Value, _
                                                       clsDatabase.StringAuslesen(dbRead, 2, ""), _
                                                       clsDatabase.StringAuslesen(dbRead, 3, ""), _
                                                       clsDatabase.StringAuslesen(dbRead, 4, ""), _
                                                       clsDatabase.StringAuslesen(dbRead, 5, ""), _
                                                       clsDatabase.IntegerAuslesen(dbRead, 6).Value)

                If (clsDatabase.IntegerAuslesen(dbRead, 7).Value = 1) Then 'Hinweis
                    If AktuelleAnlage.ImportHinweise Is Nothing Then
                        AktuelleAnlage.ImportHinweise = New ObjectModel.ObservableCollection(Of clsProtokollEintrag)
                    End If
                    AktuelleAnlage.ImportHinweise.Add(Eintrag)
                Else 'Warnung
                    If AktuelleAnlage.ImportWarnungen Is Nothing Then
                        AktuelleAnlage.ImportWarnungen = New ObjectModel.ObservableCollection(Of clsProtokollEintrag)
                    End If
                    AktuelleAnlage.ImportWarnungen.Add(Eintrag)
                End If

            Loop
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the warnings with Typ 0 and then the hints with Typ 1 through one prepared command;
    ''' ProjektID is set once and the helper fills the rest per entry. Nothing is deleted first, so
    ''' existing rows with the same Nr would conflict with the key on ProjektID and Nr created in
    ''' UpgradeDB_InstromPro5.
    ''' </summary>
    Public Shared Function ImportProtokollSpeichern(DB As clsDatabase, Anlage As Netzeditor.clsAnlage) As Boolean
        Dim SQL As String = ""

        Dim cmd As OleDbCommand
        Dim ParamList As clsDatabase.clsParameterListe

        'cmdObjekt anlegen 
        Try
            cmd = New OleDbCommand

            ParamList = New clsDatabase.clsParameterListe
            ParamList.Add("Typ", OleDbType.Integer) '0=Warnung, 1=Hinweis
            ParamList.Add("Nr", OleDbType.Integer)
            ParamList.Add("ProjektID", OleDbType.Integer)
            ParamList.Add("ObjektID", OleDbType.Integer)
            ParamList.Add("Klemme", OleDbType.Integer)
            ParamList.Add("ImportId", OleDbType.Char, 255)
            ParamList.Add("Bezeichnung", OleDbType.Char, 255)
            ParamList.Add("Kommentar", OleDbType.Char, 255)
            ParamList.Add("Meldung", OleDbType.Char, 255)

            If DB.InsertCommand("ImportProtokoll", ParamList, cmd) Then
                SQL = cmd.CommandText
                ParamList.Value("ProjektID") = Anlage.ProjektID

                'Warnungen speichern
                If Anlage.ImportWarnungen IsNot Nothing Then
                    If ImportProtokollSpeichernTyp(0, Anlage.ImportWarnungen, DB, cmd, ParamList) = False Then Return False
                End If
                'Hinweise speichern
                If Anlage.ImportHinweise IsNot Nothing Then
                    If ImportProtokollSpeichernTyp(1, Anlage.ImportHinweise, DB, cmd, ParamList) = False Then Return False
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one row per entry with the given Typ, reusing cmd and ParamList, and stops with False
    ''' at the first entry that inserts no row. It has no error handler of its own, so exceptions
    ''' reach the caller's Catch.
    ''' </summary>
    Private Shared Function ImportProtokollSpeichernTyp(Typ As Integer, _
                                                        ProtokollEintraege As ObjectModel.ObservableCollection(Of Netzeditor.clsProtokollEintrag), _
                                                        DB As clsDatabase, cmd As OleDbCommand, ParamList As clsDatabase.clsParameterListe) As Boolean

        For Each Eintrag As Netzeditor.clsProtokollEintrag In ProtokollEintraege
            ParamList.Value("Nr") = Eintrag.Nr
            ParamList.Value("ObjektID") = Eintrag.ObjektId
            ParamList.Value("Typ") = Typ
            ParamList.Value("Klemme") = Eintrag.Klemme
            ParamList.Value("ImportId") = Eintrag.ImportId
            ParamList.Value("Bezeichnung") = Eintrag.Bezeichnung
            ParamList.Value("Kommentar") = Eintrag.Kommentar
            ParamList.Value("Meldung") = Eintrag.Meldung
            If DB.ExecutePrepare(cmd, ParamList) <= 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Deletes from the database every log entry, warning or hint, that is marked Loeschen, one
    ''' statement per entry keyed by Nr within the project. The collections in memory keep the
    ''' marked entries.
    ''' </summary>
    Public Shared Function ImportProtokollAktualisieren(DB As clsDatabase, Anlage As clsAnlage) As Boolean
        Dim SQL As String = ""
        Dim cmd As OleDbCommand
        Dim ParamList As OleDbParameter

        Try
            cmd = New OleDbCommand
            ParamList = New OleDbParameter("Nr", OleDbType.Integer)
            'DB: Protokoll löschen 
            SQL = "delete from ImportProtokoll where ProjektId= " & Anlage.ProjektID & " and Nr=?"
            ' The command runs directly on the database's connection rather than through the
            ' clsDatabase helpers used elsewhere in this class.
            cmd.Connection = DB.cnn
            cmd.CommandText = SQL
            cmd.Parameters.Add(ParamList)

            'Löschmarkierte Warnungen löschen
            If Anlage.ImportWarnungen IsNot Nothing Then
                For Each Eintrag In Anlage.ImportWarnungen
                    If Eintrag.Loeschen Then
                        ParamList.Value = Eintrag.Nr
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End If

            'Löschmarkierte Hinweise löschen
            If Anlage.ImportHinweise IsNot Nothing Then
                For Each Eintrag In Anlage.ImportHinweise
                    If Eintrag.Loeschen Then
                        ParamList.Value = Eintrag.Nr
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function
#End Region

#Region "RechnungsAdresse"
    ''' <summary>
    ''' Fills the ByRef address of the given type for a project from the Adresse table. Returns
    ''' False and leaves Adresse as passed in when there is no row, so the caller's Typ and any
    ''' prior values stay.
    ''' </summary>
    Public Shared Function LeseAdresse(DB As clsDatabase, ProjektID As Integer, ByRef Adresse As Netzeditor.clsProjekt.stcAdresse) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing
        Dim ret As Boolean

        SQL = "Select * From [Adresse] Where [ProjektID]=" & ProjektID & " and [AdresstypID]='" & Netzeditor.clsProjekt.GetAdresseTypID(Adresse.Typ) & "'"
        Try

            dbRead = DB.GetDataReader(SQL)
            If dbRead.Read() = True Then
                Adresse.Name1 = clsDatabase.StringAuslesen(dbRead, "Name1", "")
                Adresse.Name2 = clsDatabase.StringAuslesen(dbRead, "Name2", "")
                Adresse.Strasse = clsDatabase.StringAuslesen(dbRead, "Strasse", "")
                Adresse.Hausnummer = clsDatabase.StringAuslesen(dbRead, "Hausnummer", "")
                Adresse.Land = clsDatabase.StringAuslesen(dbRead, "Land", "")
                Adresse.PLZ = clsDatabase.StringAuslesen(dbRead, "PLZ", "")
                Adresse.Ort = clsDatabase.StringAuslesen(dbRead, "Ort", "")
                Adresse.Identnummer = clsDatabase.StringAuslesen(dbRead, "Identnummer", "")
                Adresse.Telefon = clsDatabase.StringAuslesen(dbRead, "Telefon", "")
                Adresse.Telefax = clsDatabase.StringAuslesen(dbRead, "Telefax", "")
                Adresse.Mobiltelefon = clsDatabase.StringAuslesen(dbRead, "Mobiltelefon", "")
                Adresse.EMail = clsDatabase.StringAuslesen(dbRead, "EMail", "")
                ret = True
            End If
            Return ret
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Stores an address by first deleting the row with the same project and address type and then
    ''' inserting the new one, so this path keeps at most one address per type and project.
    ''' AnlageKennung is always X, the delete result is not checked, and True means the insert added
    ''' a row.
    ''' </summary>
    Public Shared Function InsertAdresse(DB As clsDatabase, ProjektID As Integer, Adresse As Netzeditor.clsProjekt.stcAdresse) As Boolean
        Dim SQL As String = ""
        Try
            Dim ParamList As New clsDatabase.clsParameterListe
            ParamList.Add("PROJEKTID", ProjektID)
            ParamList.Add("AnlageKennung", "X")
            ParamList.Add("AdresstypID", CStr(clsProjekt.GetAdresseTypID(Adresse.Typ)))
            ParamList.Add("Name1", Adresse.Name1)
            ParamList.Add("Name2", Adresse.Name2)
            ParamList.Add("Strasse", Adresse.Strasse)
            ParamList.Add("Hausnummer", Adresse.Hausnummer)
            ParamList.Add("PLZ", Adresse.PLZ)
            ParamList.Add("Ort", Adresse.Ort)
            ParamList.Add("Land", Adresse.Land)
            ParamList.Add("Identnummer", Adresse.Identnummer)
            ParamList.Add("Telefon", Adresse.Telefon)
            ParamList.Add("Telefax", Adresse.Telefax)
            ParamList.Add("Mobiltelefon", Adresse.Mobiltelefon)
            ParamList.Add("EMail", Adresse.EMail)

            DB.Delete("Adresse", " [ProjektID]=" & ProjektID & " and [AdresstypID]='" & clsProjekt.GetAdresseTypID(Adresse.Typ) & "'")

            Return DB.Insert("Adresse", ParamList) > 0
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function

#End Region

#Region "Manulle Stückliste"
    ''' <summary>
    ''' Appends one ManuelleStueckliste per Stueckliste row of the project to liste, sorted by
    ''' place, plant and description. The list is not cleared first, so calling this twice on the
    ''' same list doubles the entries; ID is read through .Value with no fallback.
    ''' </summary>
    Public Shared Function LeseStuecklisten(DB As clsDatabase, ProjektID As Integer, ByRef liste As ObjectModel.ObservableCollection(Of Netzeditor.ManuelleStueckliste)) As Boolean
        Dim SQL As String
        Dim dbRead As OleDbDataReader = Nothing

        SQL = "Select * From [Stueckliste] Where [ProjektID]=" & ProjektID & " Order By Ort_Anlage1, Ort_Anlage2, Bezeichnung"
        Try

            dbRead = DB.GetDataReader(SQL)
            'Zeilen durchwandern
            Do While dbRead.Read()
                Dim ManuStueck As New ManuelleStueckliste
                With ManuStueck
                    ManuStueck.ID = clsDatabase.IntegerAuslesen(dbRead, "ID").Value
                    .Ort = clsDatabase.StringAuslesen(dbRead, "Ort_Anlage1", "")
                    .Anlage = clsDatabase.StringAuslesen(dbRead, "Ort_Anlage2", "")
                    .Bezeichnung = clsDatabase.StringAuslesen(dbRead, "Bezeichnung", "")
                    .Daten = clsDatabase.StringAuslesen(dbRead, "Daten", "")
                    .Menge = clsDatabase.StringAuslesen(dbRead, "Menge", "")
                End With
                liste.Add(ManuStueck)
            Loop

            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        Finally
            If dbRead IsNot Nothing Then dbRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the five text fields of the row whose ID matches the entry; returns True when at
    ''' least one such row changed.
    ''' </summary>
    Public Shared Function UpdateStueckliste(DB As clsDatabase, ProjektID As Integer, Stueckliste As Netzeditor.ManuelleStueckliste) As Boolean
        Dim SQL As String = ""
        Try
            Dim ParamList As New clsDatabase.clsParameterListe
            With Stueckliste
                ParamList.Add("Ort_Anlage1", OleDbType.Char, 255, .Ort)
                ParamList.Add("Ort_Anlage2", OleDbType.Char, 255, .Anlage)
                ParamList.Add("Bezeichnung", OleDbType.Char, 255, .Bezeichnung)
                ParamList.Add("Menge", OleDbType.Char, 255, .Menge)
                ParamList.Add("Daten", OleDbType.Char, 255, .Daten)
            End With

            Return DB.Update("Stueckliste", "ID = " & Stueckliste.ID, ParamList) > 0
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Inserts a new row for the project and, after exactly one row was added, stores the largest
    ''' ID in Stueckliste as the entry's ID, so later UpdateStueckliste and DeleteStueckliste calls
    ''' address that row.
    ''' </summary>
    Public Shared Function InsertStueckliste(DB As clsDatabase, ProjektID As Integer, Stueckliste As Netzeditor.ManuelleStueckliste) As Boolean
        Dim SQL As String = ""
        Try
            Dim ParamList As New clsDatabase.clsParameterListe
            With Stueckliste
                ParamList.Add("PROJEKTID", ProjektID)
                ParamList.Add("Ort_Anlage1", OleDbType.Char, 255, .Ort)
                ParamList.Add("Ort_Anlage2", OleDbType.Char, 255, .Anlage)
                ParamList.Add("Bezeichnung", OleDbType.Char, 255, .Bezeichnung)
                ParamList.Add("Menge", OleDbType.Char, 255, .Menge)
                ParamList.Add("Daten", OleDbType.Char, 255, .Daten)
            End With

            If DB.Insert("Stueckliste", ParamList) = 1 Then
                SQL = "select max([ID]) from Stueckliste"
                Stueckliste.ID = CType(DB.ExecuteScalar(SQL), Integer)
                Return True
            End If
            Return False
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes the row with the entry's ID; the Delete result is not checked, so the method returns
    ''' True even when no row matched, and False only when a call throws.
    ''' </summary>
    Public Shared Function DeleteStueckliste(DB As clsDatabase, Stueckliste As Netzeditor.ManuelleStueckliste) As Boolean
        Dim SQL As String = ""
        Try
            With Stueckliste
                DB.Delete("Stueckliste", " [ID]=" & .ID)
            End With
            Return True
        Catch ex As Exception
            AppError.Message(ex, SQL)
            Return False
        End Try
    End Function
#End Region

End Class
