''' <summary>
''' Loads the cable reference tables (insulation materials, conductor materials, operating modes,
''' line kinds, reference installation methods and line constructions) from a database once and
''' keeps them in shared lists for the whole application. Laden opens the connection, DatenVorladen
''' fills every list in a fixed order, and the connection is closed again. Constructions are linked
''' to the already loaded materials, line kinds and operating modes, so those lists must be filled
''' first. The public properties then serve read-only views, lookups by ID and filtered selections
''' of these lists; all of them throw while the lists are still Nothing.
''' </summary>
Public Class KabelReferenz

    ''' <summary>
    ''' Each list stays Nothing until Laden succeeds, and is set to Nothing again if its query or
    ''' row conversion fails.
    ''' </summary>
    Private Shared _isoMaterialien As List(Of IsoMaterial)
    Private Shared _leiterMaterialien As List(Of Leitermaterial)
    Private Shared _leitungsarten As List(Of Leitungsart)
    Private Shared _leitungsbauarten As List(Of LeitungsBauart)
    Private Shared _betriebsarten As List(Of Betriebsart)
    Private Shared _refVA As List(Of RefVerlegeart)


    ''' <summary>
    ''' Returns False only when the database cannot be opened; a failing table load is reported
    ''' inside its loader and still ends in True, leaving that list Nothing.
    ''' </summary>
    Public Shared Function Laden(ByVal KabelDatenbankName As String, ByVal Gruppendatei As String, ByVal Benutzer As String, _
    ByVal Passwort As String, ByVal Land As String) As Boolean

        Dim DB As SyviNor.clsDatabase = New SyviNor.clsDatabase
        If DB.Open(KabelDatenbankName, Gruppendatei, Benutzer, Passwort, True, False) Then

            ' The lists are loaded in dependency order: GetLeitungsBauarten resolves its rows
            ' through Leitungsarten, IsoMaterialien, Leitermaterialien and Betriebsarten, so
            ' moving it earlier makes it fail inside its Try and leaves the constructions Nothing.
            DatenVorladen(DB, Land)
            DB.Close()
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Sub DatenVorladen(ByVal Db As SyviNor.clsDatabase, ByVal Land As String)

        _isoMaterialien = GetIsoMaterial(Db, Land)
        _leiterMaterialien = GetLeiterMaterial(Db)
        _betriebsarten = GetBetriebsarten(Db, Land)
        _leitungsarten = GetLeitungsarten(Db, Land)
        _refVA = GetRefVA(Db, Land)
        _leitungsbauarten = GetLeitungsBauarten(Db, Land)
    End Sub

    Private Shared Function GetIsoMaterial(ByVal DB As SyviNor.clsDatabase, ByVal Land As String) As List(Of IsoMaterial)
        Dim IsoMatList As List(Of IsoMaterial)
        Dim SQL As String
        Dim DR As OleDb.OleDbDataReader

        Try

            ' Only active materials of the requested country are returned; the country filter
            ' applies to the joined text columns.
            SQL = "SELECT IsoMaterial.IsoMaterialID, Bezeichnung, Erlaeuterung, TempLeiter From IsoMaterial LEFT JOIN IsoMaterialText ON IsoMaterial.IsoMaterialID = IsoMaterialText.IsoMaterialID Where Inaktiv = FALSE AND Land = ?"

            Dim DBParamList As New SyviNor.clsDatabase.clsParameterListe
            ' A Nothing country is sent as an empty string, filling the single positional "?"
            ' placeholder.
            DBParamList.Add("ParamLand", OleDb.OleDbType.Char, 255, If(Land, ""))

            IsoMatList = New List(Of IsoMaterial)
            DR = DB.GetDataReader(SQL, DBParamList)
            Do While (DR.Read)
                ' Reading .Value on the ID and conductor temperature means one row without these
                ' values aborts the loop into the Catch, so the whole list becomes Nothing rather
                ' than skipping the row.
                IsoMatList.Add(New IsoMaterial(DB.IntegerAuslesen(DR, 0).Value, DB.StringAuslesen(DR, 1, ""), DB.StringAuslesen(DR, 2, ""), _
                                               DB.IntegerAuslesen(DR, 3).Value))
            Loop
            Return IsoMatList


        Catch ex As Exception
            ' The error is reported together with the failing SQL text, and Nothing tells
            ' DatenVorladen that this table is unavailable.
            SyviNor.AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            ' DR is still Nothing when GetDataReader itself threw, hence the check before closing.
            If Not DR Is Nothing Then DR.Close()
        End Try

    End Function

    ''' <summary>
    ''' AsReadOnly wraps the shared list, so callers see later reloads but cannot add or remove
    ''' entries.
    ''' </summary>
    Public Shared ReadOnly Property IsoMaterialien As IList(Of IsoMaterial)
        Get
            Return _isoMaterialien.AsReadOnly
        End Get
    End Property

    Public Shared ReadOnly Property IsoMaterial(ByVal id As Integer) As IsoMaterial
        Get
            ' First throws InvalidOperationException when no material has this ID; with duplicate
            ' IDs the first loaded entry wins.
            Return (From o In _isoMaterialien Where o.ID = id).First
        End Get
    End Property

    Private Shared Function GetLeiterMaterial(ByVal DB As SyviNor.clsDatabase) As List(Of Leitermaterial)

        Dim LiMatList As List(Of Leitermaterial)
        Dim DR As OleDb.OleDbDataReader
        Dim SQL As String


        Try
            ' Conductor materials are not filtered by country or activity, so every row of the
            ' table is loaded.
            SQL = "Select LeitermaterialID, Bezeichnung, RhoStrich, alpha20Temp From Leitermaterial"

            LiMatList = New List(Of Leitermaterial)
            DR = DB.GetDataReader(SQL)

            Do While (DR.Read())

                LiMatList.Add(New Leitermaterial(DB.IntegerAuslesen(DR, 0).Value, DB.StringAuslesen(DR, 1, ""), _
                                                 DB.DoubleAuslesen(DR, 2).Value, DB.DoubleAuslesen(DR, 3).Value))
            Loop

            Return LiMatList

        Catch ex As Exception
            SyviNor.AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            If Not DR Is Nothing Then DR.Close()
        End Try

    End Function

    Public Shared ReadOnly Property Leitermaterialien As IList(Of Leitermaterial)
        Get
            Return _leiterMaterialien.AsReadOnly
        End Get
    End Property


    Public Shared ReadOnly Property Leitermaterial(ByVal id As Integer) As Leitermaterial
        Get
            Return (From o In _leiterMaterialien Where o.ID = id).First
        End Get
    End Property


    Private Shared Function GetLeitungsarten(ByVal DB As SyviNor.clsDatabase, ByVal Land As String) As List(Of Leitungsart)

        Dim LeitungsartList As List(Of Leitungsart)
        Dim DR As OleDb.OleDbDataReader
        Dim SQL As String

        Try
            ' Line kinds are filtered by country only; there is no activity filter here.
            SQL = "SELECT Leitungsart.LeitungsartID, Bezeichnung, LeitungsartText.Erlaeuterung From Leitungsart LEFT JOIN LeitungsartText ON Leitungsart.LeitungsartID = LeitungsartText.LeitungsartID Where Land = ?"

            Dim DBParamList As New SyviNor.clsDatabase.clsParameterListe
            DBParamList.Add("ParamLand", OleDb.OleDbType.Char, 255, If(Land, ""))

            LeitungsartList = New List(Of Leitungsart)
            DR = DB.GetDataReader(SQL, DBParamList)
            While DR.Read
                LeitungsartList.Add(New Leitungsart(DB.IntegerAuslesen(DR, 0).Value, DB.StringAuslesen(DR, 1, ""), DB.StringAuslesen(DR, 2, "")))
            End While

            Return LeitungsartList
        Catch ex As Exception
            SyviNor.AppError.Message(ex, SQL, False)
            Return Nothing

        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try

    End Function

    Public Shared ReadOnly Property Leitungsarten As IList(Of Leitungsart)
        Get
            Return _leitungsarten.AsReadOnly
        End Get
    End Property

    Public Shared ReadOnly Property Leitungsart(ByVal id As Integer) As Leitungsart
        Get
            Return (From o In _leitungsarten Where o.ID = id).First
        End Get
    End Property

    Public Shared ReadOnly Property Betriebsarten As IList(Of Betriebsart)
        Get
            Return _betriebsarten.AsReadOnly
        End Get
    End Property

    Public Shared ReadOnly Property Betriebsart(ByVal id As Integer) As Betriebsart
        Get
            Return (From o In _betriebsarten Where o.ID = id).First
        End Get
    End Property

    Private Shared Function GetLeitungsBauarten(ByVal DB As SyviNor.clsDatabase, ByVal Land As String) As List(Of LeitungsBauart)


        Dim LeitungsBauartList As List(Of LeitungsBauart)
        Dim DR As OleDb.OleDbDataReader
        ' Rows are sorted by construction name, which is the order Leitungsbauarten and every
        ' filtered selection return them in.
        Dim SQL As String = "SELECT BauartID, BauartBez, BauartErl, BauartU, Leiteranzahl, Reihenfolge, LeitungsartID, IsoMaterialID, LeitermaterialID, BetriebsartID FROM VIEW_Bauarten ORDER BY BauartBez"
        Try

            LeitungsBauartList = New List(Of LeitungsBauart)

            Dim DBParamList As New SyviNor.clsDatabase.clsParameterListe
            DBParamList.Add("ParamLand", OleDb.OleDbType.Char, 255, Land)
            DR = DB.GetDataReader(SQL, DBParamList)

            While DR.Read()
                ' Each foreign ID is resolved through the public list properties; First throws
                ' when a referenced entry is missing, for example an insulation material excluded
                ' as inactive, which makes the whole construction list Nothing.
                Dim Leitungsart = (From o In Leitungsarten Where o.ID = DB.IntegerAuslesen(DR, 6)).First

                Dim IsoMat = (From o In IsoMaterialien Where o.ID = DB.IntegerAuslesen(DR, 7)).First
                Dim Leitermat = (From o In Leitermaterialien Where o.ID = DB.IntegerAuslesen(DR, 8)).First
                ' The operating mode is optional: a missing ID reads as -1, FirstOrDefault then
                ' yields Nothing, and the selection properties treat a construction without a
                ' required operating mode as matching any requested mode.
                Dim Betriebsart = (From o In Betriebsarten Where o.ID = DB.IntegerAuslesen(DR, 9, -1)).FirstOrDefault
                ' The construction ID is read as a string, unlike the integer IDs of the other
                ' tables.
                LeitungsBauartList.Add(New LeitungsBauart(DB.StringAuslesen(DR, 0, ""), DB.StringAuslesen(DR, 1, ""), _
                                                          DB.StringAuslesen(DR, 2, ""), DB.DoubleAuslesen(DR, 3).Value, DB.IntegerAuslesen(DR, 4).Value, DB.IntegerAuslesen(DR, 5).Value, Leitungsart, _
                                                          IsoMat, Leitermat, Betriebsart))
            End While
            Return LeitungsBauartList
        Catch ex As Exception
            SyviNor.AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            If DR IsNot Nothing Then
                DR.Close()
            End If

        End Try

    End Function

    Public Shared ReadOnly Property Leitungsbauarten As IList(Of LeitungsBauart)
        Get
            Return _leitungsbauarten.AsReadOnly
        End Get
    End Property

    Public Shared ReadOnly Property Leitungsbauart(ByVal id As String) As LeitungsBauart
        Get
            ' Lookup by the string ID; First throws when no construction has it.
            Return (From o In _leitungsbauarten Where o.ID = id).First
        End Get
    End Property

    Public Shared ReadOnly Property Leitungsbauarten(ByVal isoMat As IsoMaterial, ByVal leitermat As Leitermaterial, _
                                                     ByVal leitungsart As Leitungsart, ByVal notwBetriebsart As Betriebsart) As IList(Of LeitungsBauart)
        Get
            ' Each Nothing argument acts as a wildcard. Example: passing only an insulation
            ' material with ID 3 returns every construction insulated with material 3, and a
            ' construction with no required operating mode passes whatever mode is requested.
            ' ToList returns a new list, detached from the shared one.
            Return (From o In _leitungsbauarten Where (isoMat Is Nothing OrElse isoMat.ID = o.Isomaterial.ID) AndAlso (leitermat Is Nothing OrElse _
                leitermat.ID = o.Leitermaterial.ID) AndAlso (leitungsart Is Nothing OrElse leitungsart.ID = o.Leitungsart.ID) AndAlso _
                (o.NotwendigeBetriebsart Is Nothing OrElse notwBetriebsart Is Nothing OrElse notwBetriebsart.ID = o.NotwendigeBetriebsart.ID)).ToList
        End Get
    End Property

    Public Shared ReadOnly Property Leitungsbauarten(ByVal isoMatID As Integer, ByVal leitermatID As Integer, _
                                                 ByVal leitungsartID As Integer, ByVal notwBetriebsartID As Integer) As IList(Of LeitungsBauart)
        Get
            ' The first three IDs use -1 as wildcard but the operating mode uses 0. Example: (-1,
            ' -1, 2, 0) returns all constructions of line kind 2 regardless of materials and
            ' operating mode.
            Return (From o In _leitungsbauarten Where (isoMatID = -1 OrElse isoMatID = o.Isomaterial.ID) AndAlso (leitermatID = -1 OrElse _
                leitermatID = o.Leitermaterial.ID) AndAlso (leitungsartID = -1 OrElse leitungsartID = o.Leitungsart.ID) AndAlso _
                (o.NotwendigeBetriebsart Is Nothing OrElse notwBetriebsartID = 0 OrElse notwBetriebsartID = o.NotwendigeBetriebsart.ID)).ToList
        End Get
    End Property

    Public Shared ReadOnly Property Leitungsbauarten(ByVal Bauart As String, ByVal notwBetriebsartID As Integer, ByVal LeiterAnzahl As Integer) As IList(Of LeitungsBauart)
        Get
            Try
                ' Bauart is a VB Like pattern matched against the construction name, so "NYM*"
                ' selects names starting with NYM; LeiterAnzahl 0 accepts any conductor count, and
                ' notwBetriebsartID 0 accepts any operating mode.
                Return (From o In _leitungsbauarten Where (o.Bezeichnung Like Bauart) AndAlso ((LeiterAnzahl = 0 OrElse LeiterAnzahl = o.Leiterzahl) AndAlso (o.NotwendigeBetriebsart Is Nothing OrElse notwBetriebsartID = 0 OrElse notwBetriebsartID = o.NotwendigeBetriebsart.ID))).ToList
            Catch ex As Exception
                ' Any exception, for instance from a malformed Like pattern or a construction list
                ' that is still Nothing, returns Nothing instead of an empty list.
                Return Nothing
            End Try
        End Get
    End Property

    Private Shared ReadOnly Property AlleRefVerlegearten As IList(Of RefVerlegeart)
        Get
            Return _refVA.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on every call, keeping the name order from GetRefVA. For VDE_2013_06 the
    ''' entries "D_2003" and "Dx1,17" are dropped, for any other value only "D" is dropped; so from
    ''' D, D_2003 and A1 the first case returns D and A1, the second D_2003 and A1.
    ''' </summary>
    Public Shared Function RefVerlegearten(ByVal VDE_298 As enmVDE_298) As IList(Of RefVerlegeart)
        Dim liste As New List(Of RefVerlegeart)
        For Each v In _refVA
            If VDE_298 = enmVDE_298.VDE_2013_06 Then
                If Not v.ID = "D_2003" AndAlso Not v.ID = "Dx1,17" Then
                    liste.Add(v)
                End If
            Else
                If Not v.ID = "D" Then
                    liste.Add(v)
                End If
            End If
        Next
        Return liste.AsReadOnly
    End Function

    Public Shared ReadOnly Property RefVerlegeart(ByVal id As String) As RefVerlegeart
        Get
            ' First throws when the ID is not among the loaded installation methods.
            Return (From o In _refVA Where o.ID = id).First
        End Get
    End Property

    Private Shared Function GetBetriebsarten(ByVal DB As SyviNor.clsDatabase, ByVal Land As String) As List(Of Betriebsart)

        Dim BetriebsartenList As List(Of Betriebsart)
        Dim DR As OleDb.OleDbDataReader
        Dim SQL As String

        Try
            SQL = "SELECT BetriebsartID FROM VIEW_Betriebsarten"

            Dim BetriebsartenParam As New SyviNor.clsDatabase.clsParameterListe
            BetriebsartenParam.Add("ParamLand", OleDb.OleDbType.Char, 255, Land)

            BetriebsartenList = New List(Of Betriebsart)
            DR = DB.GetDataReader(SQL, BetriebsartenParam)

            While DR.Read
                ' Only the ID is read; a row with no ID aborts the loop through .Value and the
                ' list becomes Nothing.
                BetriebsartenList.Add(New Betriebsart(DB.IntegerAuslesen(DR, 0).Value))
            End While


            Return BetriebsartenList
        Catch ex As Exception
            SyviNor.AppError.Message(ex, SQL, False)
            Return Nothing

        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try

    End Function

    Private Shared Function GetRefVA(ByVal DB As SyviNor.clsDatabase, ByVal Land As String) As List(Of RefVerlegeart)
        Dim DR As OleDb.OleDbDataReader
        Dim SQL As String

        Try
            ' Sorted by name, which is the order RefVerlegearten preserves.
            SQL = "SELECT RefVAID, RefVABez, RefVABild, RefVAErl, RefVAErl2, Bezugstemperatur " &
                  "FROM VIEW_RefVA order by RefVABez"

            Dim DBParamList As New SyviNor.clsDatabase.clsParameterListe
            DBParamList.Add("ParamLand", OleDb.OleDbType.Char, 255, Land)
            DR = DB.GetDataReader(SQL, DBParamList)
            Dim RefVAList As New List(Of RefVerlegeart)
            While DR.Read
                Dim ID As String = DB.StringAuslesen(DR, 0, "")
                Dim Bez As String = DB.StringAuslesen(DR, 1, "")
                Dim bild As String = DB.StringAuslesen(DR, 2, "")
                Dim erl As String = DB.StringAuslesen(DR, 3, "")
                Dim erl2 As String = DB.StringAuslesen(DR, 4, "")
                Dim bz As Integer = DB.IntegerAuslesen(DR, 5).Value
                ' The constructor takes both explanations before the picture, unlike the column
                ' order, so the arguments must stay in this order when columns change.
                RefVAList.Add(New RefVerlegeart(ID, Bez, erl, erl2, bild, bz))
            End While


            Return RefVAList
        Catch ex As Exception
            SyviNor.AppError.Message(ex, SQL, False)
            Return Nothing

        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try

    End Function


End Class
