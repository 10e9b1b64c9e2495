' Loads all translated texts for one language from the resource database when the object is
' created and serves them through the default indexed property, optionally filling String.Format
' placeholders. In development mode, IDs that are requested but not found are collected in
' FehlendeResourcen, and SaveResourcen writes them into resTextResourcen. FehlendeZuordnungen
' works out which loaded IDs have no resZuordnung row for this module, and ZuordnungenEintragen
' inserts those rows. If the database cannot be opened in the constructor, Resourcen stays Nothing
' and every lookup returns the requested ID unchanged.
Imports SyviNor

Partial Public Class clsResourcen
    ''' <summary>
    ''' Lookup keys are cut to this length, which matches the 50-character ID parameter used when
    ''' missing IDs are written back.
    ''' </summary>
    Private max_KeyLen As Integer = 50
    Private Structure stcUebersetzung
        Dim Text As String
        Dim Modul_ID As Integer
    End Structure
    Private Resourcen As Dictionary(Of String, stcUebersetzung)
    ''' <summary>
    ''' Maps the cut key to the full requested ID; filled only in development mode, and only once
    ''' per key.
    ''' </summary>
    Private FehlendeResourcen As Dictionary(Of String, String)
    Private _Sprache As String
    Private _ModulID As Integer
    Private _Entwicklungsmodus As Boolean

    ''' <summary>
    ''' When set, every occurrence of this string in a returned text is replaced by a CRLF line
    ''' break.
    ''' </summary>
    Public Property CR_Zeichen As String = Nothing

    Public ReadOnly Property Entwicklungsmodus As Boolean
        Get
            Return _Entwicklungsmodus
        End Get
    End Property

    Public Sub New(ModulID As Integer, Sprache As String, Entwicklungsmodus As Boolean)
        Try
            _Sprache = Sprache
            _ModulID = ModulID
            _Entwicklungsmodus = Entwicklungsmodus
            Dim db As New clsDatabase
            If db.Open(Anwendung.ResourcenDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, True, False) Then
                HoleAlleUebersetzungen(db)
                db.Close()
            End If

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try

    End Sub

    Default Public ReadOnly Property Text(ID As String) As String
        Get
            Return _Text(ID)
        End Get
    End Property

    Default Public ReadOnly Property Text(ID As String, ParamArray Platzhalter() As Object) As String
        Get
            Dim msg As String = _Text(ID)
            Try
                ' If formatting fails, for example "{2}" with only one argument, the unformatted
                ' text is returned instead of throwing.
                Return String.Format(msg, Platzhalter)
            Catch ex As Exception
                Return msg
            End Try

        End Get
    End Property

    ''' <summary>
    ''' The order of checks is as follows. An empty ID is returned as is. A found entry returns its
    ''' text. A found entry with an empty text returns "§" plus the ID, so a stored but untranslated
    ''' "Speichern" shows as "§Speichern". A missing entry returns the ID itself.
    ''' </summary>
    Private Function _Text(ID As String) As String
        Dim msg As String
        Dim key As String
        Dim u As stcUebersetzung

        Try
            If String.IsNullOrEmpty(ID) Then Return ID

            msg = Nothing
            key = Left(ID, max_KeyLen)

            If Resourcen Is Nothing Then

                msg = ID

            Else
                u = Nothing
                If Resourcen.TryGetValue(key, u) Then
                    msg = u.Text
                    If String.IsNullOrEmpty(msg) Then msg = "§" & ID
                Else
                    If _Entwicklungsmodus AndAlso Not FehlendeResourcen.ContainsKey(key) Then FehlendeResourcen.Add(key, ID)
                End If
            End If

            ' This covers missing keys and the case where no translations were loaded.
            If String.IsNullOrEmpty(msg) Then msg = ID

            If Not String.IsNullOrEmpty(CR_Zeichen) Then
                msg = Replace(msg, CR_Zeichen, vbCrLf)
            End If


            Return msg

        Catch ex As Exception
            ' Any failure during lookup yields "Error: " plus the ID rather than an exception.
            Return "Error: " & ID
        End Try
    End Function

    Private Function HoleAlleUebersetzungen(db As clsDatabase) As Boolean
        Dim Ok As Boolean
        ' Apostrophes in the language name are doubled so that they stay inside the quoted SQL
        ' literal.
        Dim Sql As String = "select ID, Uebersetzung from View_resTextResourcen_Instrom where Sprache='" & Replace(_Sprache, "'", "''") & "'"

        Try
            ' Both dictionaries are recreated, so calling this again drops any missing IDs
            ' collected so far.
            Resourcen = New Dictionary(Of String, stcUebersetzung)
            FehlendeResourcen = New Dictionary(Of String, String)
            Dim u As stcUebersetzung ' Die Werte vom Typ Integer werden mit dem Wert Null initialisiert, String, Variant und Char mit Nothing (Null = kein Wert)
            Dim key As String = Nothing
            Dim rd As OleDb.OleDbDataReader = db.GetDataReader(Sql)

            Do While rd.Read
                key = clsDatabase.StringAuslesen(rd, 0, "")
                ' When the view returns the same ID more than once, the first row wins and later
                ' rows are ignored.
                If Not Resourcen.ContainsKey(key) Then
                    u.Text = clsDatabase.StringAuslesen(rd, 1, "")
                    u.Modul_ID = 0
                    ' The structure is a value type, so the dictionary keeps a copy and reusing u
                    ' for the next row does not change stored entries.
                    Resourcen.Add(key, u)
                End If
            Loop
            Ok = True

        Catch ex As Exception
            AppError.Message(ex, Sql, False)
            Ok = False
        End Try
        Return Ok
    End Function

    Public Function SaveResourcen() As Boolean
        Try
            Dim db As New clsDatabase
            If db.Open(Anwendung.ResourcenDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, False, False) Then
                If FehlendeResourcen.Count > 0 Then
                    ' The list is cleared only after a successful write, so a failed write is
                    ' tried again on the next call. The method still returns True when the
                    ' database does not open.
                    If TextResourcenEintragen(db) Then FehlendeResourcen.Clear()
                End If

                db.Close()
            End If

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Public Function TextResourcenEintragen(db As clsDatabase) As Boolean
        Dim InsertSQL As String = "INSERT INTO resTextResourcen ([ID], [DE], [Instrom]) VALUES (@ID, @DE, @Instrom)"

        Try
            Dim cmd_update As New OleDb.OleDbCommand
            Dim Parliste_select As New clsDatabase.clsParameterListe(New clsDatabase.clsParameter("ID", OleDb.OleDbType.Char, 50), _
                                                                     New clsDatabase.clsParameter("Instrom", OleDb.OleDbType.Boolean, True))
            Dim cmd_insert As New OleDb.OleDbCommand
            Dim Parliste_insert As New clsDatabase.clsParameterListe(New clsDatabase.clsParameter("ID", OleDb.OleDbType.Char, 50), _
                                                                     New clsDatabase.clsParameter("DE", OleDb.OleDbType.BSTR, 5000), _
                                                                     New clsDatabase.clsParameter("Instrom", OleDb.OleDbType.Boolean, True))

            If Not db.UpdateCommand("resTextResourcen", "ID=@ID", Parliste_select, cmd_update) Then Return False
            If Not db.InsertCommand("resTextResourcen", Parliste_insert, cmd_insert) Then Return False

            For Each kvp As KeyValuePair(Of String, String) In FehlendeResourcen
                Parliste_select.Value("ID") = kvp.Key
                If db.ExecutePrepare(cmd_update, Parliste_select) <= 0 Then
                    If Not IsNumeric(kvp.Value) Then
                        Parliste_insert.Value("ID") = kvp.Key
                        Parliste_insert.Value("DE") = kvp.Value
                        db.ExecutePrepare(cmd_insert, Parliste_insert)
                    End If
                End If
            Next
            Return True

        Catch ex As Exception
            AppError.Message(ex, InsertSQL, False)
            Return False
        End Try
    End Function

    Public Function ZuordnungenEintragen(db As clsDatabase) As Boolean
        Try
            Dim cmd_insert As New OleDb.OleDbCommand
            Dim Parliste_insert As New clsDatabase.clsParameterListe(New clsDatabase.clsParameter("ID", OleDb.OleDbType.Char, 50), _
                                                                     New clsDatabase.clsParameter("ID_Module", OleDb.OleDbType.Integer, _ModulID))

            If db.InsertCommand("resZuordnung", Parliste_insert, cmd_insert) Then
                For Each ResID As String In FehlendeZuordnungen()
                    Parliste_insert.Value("ID") = ResID
                    db.ExecutePrepare(cmd_insert, Parliste_insert)
                Next
            End If
            ' The cache is cleared even when the insert command could not be prepared. Because the
            ' cache then exists but is empty, later calls to FehlendeZuordnungen return nothing
            ' without reading the database again.
            FehlendeZuordnungen.Clear()
            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Private _FehlendeZuordnungen As List(Of String)

    ''' <summary>
    ''' IDs of the loaded translations that have no resZuordnung row for _ModulID. Read once from the
    ''' database and then kept, so that ZuordnungenEintragen can clear it after writing the rows.
    ''' </summary>
    Public Function FehlendeZuordnungen() As List(Of String)
        Dim Sql As String = "select ID from resZuordnung where ID_Module=@ID_Module"

        ' The list is built once per object. If the database cannot be opened or no translations
        ' were loaded, the empty list stays cached.
        If _FehlendeZuordnungen IsNot Nothing Then Return _FehlendeZuordnungen
        _FehlendeZuordnungen = New List(Of String)
        Try
            Dim db As New clsDatabase
            If Resourcen IsNot Nothing AndAlso db.Open(Anwendung.ResourcenDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, True, False) Then
                Dim Zugeordnet As New HashSet(Of String)
                Dim rd As OleDb.OleDbDataReader = db.GetDataReader(Sql, New clsDatabase.clsParameterListe(New clsDatabase.clsParameter("ID_Module", OleDb.OleDbType.Integer, _ModulID)))
                Do While rd.Read
                    Zugeordnet.Add(clsDatabase.StringAuslesen(rd, 0, ""))
                Loop
                rd.Close()
                db.Close()

                For Each ID As String In Resourcen.Keys
                    ' The HashSet uses its default comparer, so an ID differing only in case
                    ' counts as not assigned.
                    If Not Zugeordnet.Contains(ID) Then _FehlendeZuordnungen.Add(ID)
                Next
            End If
        Catch ex As Exception
            AppError.Message(ex, Sql, False)
        End Try
        Return _FehlendeZuordnungen
    End Function

End Class
