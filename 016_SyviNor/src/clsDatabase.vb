' Wraps one OLE DB connection to a Jet database, with helpers for running SQL, reading typed
' scalars and building parameterised INSERT and UPDATE statements. The command methods build their
' OleDbCommand on the shared cnn field, so Open must succeed before them. The nested
' clsParameterListe keys clsParameter entries by upper-cased name and turns them, in the
' dictionary's enumeration order, into column lists, "@NAME" placeholders and command parameters
' for Insert, Update, GetDataReader, the Select overloads and ExecutePrepare. The shared Auslesen
' functions read single reader columns, mapping NULL and read errors to a default or Nothing.
Imports System.Data.OleDb

#Region " clsDatabase "

Public Class clsDatabase
    ''' <summary>
    ''' Nothing until Open and again after Close; command methods called then fail inside their Try
    ''' and return their error value.
    ''' </summary>
    Public cnn As OleDbConnection

    ''' <summary>
    ''' Exclusive access wins over read-only, so blnReadOnly matters only when blnExclusiv is False.
    ''' Example: blnReadOnly True with blnExclusiv False gives Mode=Share Deny None, while both
    ''' False give Mode=ReadWrite|Share Deny None. A non-empty workgroup file adds User ID, Password
    ''' and System database; without one the credentials are not used.
    ''' </summary>
    Private Function ConnectString(ByVal Databasefilename As String, Optional ByVal Workgroupfilename As String = "", Optional ByVal Username As String = "", Optional ByVal Password As String = "", Optional ByVal blnReadOnly As Boolean = False, Optional ByVal blnExclusiv As Boolean = False) As String
        Dim CS As String
        Try
            ' http://www.hilfdirselbst.ch/gurus/zugriffstabellennet.htm
            Dim share As String = "Share Deny None" ' mehrere USER Zugriff
            If blnExclusiv Then
                share = "Share Exclusive" ' exklusiver Zugriff
            Else
                If Not blnReadOnly Then share = "ReadWrite|Share Deny None" ' mehrere USER Zugriff
            End If
            If Len(Workgroupfilename) > 0 Then
                CS = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Databasefilename & ";" & _
                                    "Mode=" & share & ";" & _
                                    "Jet OLEDB:Database Locking Mode=1;" & _
                                    "User ID=" & Username & "; Password=" & Password & ";" & _
                                    "Jet OLEDB:System database=" & Workgroupfilename
            Else
                CS = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Databasefilename & ";" & _
                                    "Mode=" & share & ";" & _
                                    "Jet OLEDB:Database Locking Mode=1"
            End If
            Return CS
        Catch err As Exception
            ' An empty result tells Open not to try connecting at all.
            Call AppError.Message(err, Databasefilename, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Closes any earlier connection before replacing it, so an instance holds at most one.
    ''' ConnectString runs before the Try, and its empty result returns False before cnn is touched,
    ''' leaving a previous connection as it was.
    ''' </summary>
    Public Function Open(ByVal Databasefilename As String, Optional ByVal Workgroupfilename As String = "", Optional ByVal Username As String = "", Optional ByVal Password As String = "", Optional ByVal blnReadOnly As Boolean = False, Optional ByVal blnExclusiv As Boolean = False) As Boolean
        Dim cs As String = ConnectString(Databasefilename, Workgroupfilename, Username, Password, blnReadOnly, blnExclusiv)
        Try
            If String.IsNullOrEmpty(cs) Then
                Return False
            End If
            If Not cnn Is Nothing Then cnn.Close()
            cnn = New OleDbConnection(cs)
            ' Opened at once, so a wrong path or bad credentials fail here and return False after
            ' the report.
            cnn.Open()
            Return True
        Catch err As Exception
            Call AppError.Message(err, cs, 0, True)
            Return False
        End Try
    End Function

    Public Function IsOpen() As Boolean
        ' False before Open, after Close, and for any state other than Open, such as Broken.
        Return ((Not cnn Is Nothing) AndAlso (cnn.State = ConnectionState.Open))
    End Function

    ''' <summary>
    ''' Always disposes and drops cnn; an exception from Close is swallowed so the Finally still
    ''' runs.
    ''' </summary>
    Public Sub Close()
        If Not cnn Is Nothing Then
            Try
                ' ConnectionState converts to Boolean here: Closed is 0 and so False, and every
                ' other state leads to Close.
                If cnn.State Then
                    cnn.Close()
                End If
            Catch
            Finally
                cnn.Dispose()
                cnn = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the affected row count, or -1 on failure; FehlermeldungAusgeben = False suppresses
    ''' the report but not the -1. Example: an UPDATE touching 3 rows returns 3, one touching none
    ''' returns 0.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal SQL As String, Optional ByVal FehlermeldungAusgeben As Boolean = True) As Integer
        Dim cmd As OleDbCommand
        Dim ret As Integer
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteNonQuery()
        Catch err As Exception
            If FehlermeldungAusgeben Then Call AppError.Message(err, SQL, False)
            ret = -1
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, Nothing when no row comes back and DBNull.Value
    ''' for a NULL. On failure it returns a boxed -1, which a caller cannot tell apart from a real
    ''' result of -1.
    ''' </summary>
    Public Function ExecuteScalar(ByVal SQL As String) As Object
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            ret = -1
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Define adds parameters in the list's enumeration order and OLE DB binds them by position,
    ''' not by name, so the placeholders in SQL must appear in that order. The reader is returned
    ''' open; the caller owns it and must close it.
    ''' </summary>
    Public Function GetDataReader(ByVal SQL As String, ByVal ParameterListe As clsParameterListe) As OleDbDataReader
        Dim cmd As OleDbCommand
        Dim rdr As OleDbDataReader
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If Not ParameterListe.Define(cmd) Then Return Nothing
            rdr = cmd.ExecuteReader()
            Return rdr
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A Nothing result means a failure that has already been reported.
    ''' </summary>
    Public Function GetDataReader(ByVal SQL As String) As OleDbDataReader
        Dim cmd As OleDbCommand
        Dim rdr As OleDbDataReader
        Try
            cmd = New OleDbCommand(SQL, cnn)
            cmd.CommandType = CommandType.Text
            rdr = cmd.ExecuteReader()
            Return rdr
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the statement with InsertCommand and runs it, returning the rows inserted (normally
    ''' 1) or -1; the report carries the generated SQL text.
    ''' </summary>
    Public Function Insert(ByVal TableName As String, ByVal ParameterListe As clsParameterListe) As Integer
        Dim cmd As OleDbCommand = Nothing
        Dim ret As Integer
        Try
            If Not InsertCommand(TableName, ParameterListe, cmd) Then Return -1
            ret = cmd.ExecuteNonQuery
            Return ret
        Catch err As Exception
            Call AppError.Message(err, cmd.CommandText, False)
            Return -1
        End Try
    End Function

    Public Function Insert(ByVal TableName As String, ByVal ParameterListe As clsParameterListe, ByRef Exists As Boolean) As Integer
        Dim cmd As OleDbCommand = Nothing
        Dim ret As Integer
        Try
            ' Cleared first so a value from an earlier call never survives into this attempt.
            Exists = False
            If Not InsertCommand(TableName, ParameterListe, cmd) Then Return -1
            ret = cmd.ExecuteNonQuery
            Return ret
        Catch err As Exception
            ' A duplicate key (Jet error 3022) sets Exists and returns 0 without a message.
            ' Every other failure is reported and returns -1.
            If IstDoppelterSchluessel(err) Then
                Exists = True
                Return 0
            End If
            Call AppError.Message(err, False)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' True for Jet's duplicate-key error (3022), which the Exists overloads report as an existing row.
    ''' </summary>
    Private Shared Function IstDoppelterSchluessel(ByVal err As Exception) As Boolean
        Dim oleErr As OleDbException = TryCast(err, OleDbException)
        ' The Jet error number is read from the first OleDbError's SQLState, and only when the
        ' provider's ErrorCode matches and at least one error is listed.
        Return oleErr IsNot Nothing AndAlso oleErr.ErrorCode = (-2147467259) AndAlso oleErr.Errors.Count > 0 AndAlso oleErr.Errors(0).SQLState = "3022"
    End Function

    Public Function InsertCommand(ByVal TableName As String, ByVal ParameterListe As clsParameterListe, ByRef cmd As OleDbCommand) As Boolean
        Dim SQL As String = Nothing
        Dim VariablenListe As String
        Dim ParameterListeSQL As String
        Try
            VariablenListe = Nothing
            ParameterListeSQL = Nothing
            cmd = New OleDbCommand
            If Not ParameterListe.INSERT_Liste(VariablenListe, ParameterListeSQL, cmd) Then Return False
            SQL = "INSERT INTO " & TableName & " (" & VariablenListe & ") VALUES (" & ParameterListeSQL & ")"
            cmd.Connection = cnn
            cmd.CommandText = SQL
            Return True
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows matched by Where to choose the statement: 1 runs Update, 0 runs Insert,
    ''' anything else raises the non-unique error, which is reported and gives -1. A failed count
    ''' comes back from ExecuteScalar as -1 and takes that same branch. Where is inserted as plain
    ''' SQL text and gets no parameters from the list.
    ''' </summary>
    Public Function InsertUpdate(ByVal TableName As String, ByVal Where As String, ByVal ParameterListe As clsParameterListe) As Integer
        Dim SQL As String
        Dim i As Integer
        Try
            SQL = "SELECT count(*) from " & TableName & " WHERE " & Where
            i = CInt(ExecuteScalar(SQL))
            If i = 1 Then
                ' The same Where drives the UPDATE, so the row that was counted is the row
                ' changed.
                Return Update(TableName, Where, ParameterListe)
            ElseIf i = 0 Then
                ' Insert uses the insert index range rather than the update range, so the two
                ' branches may write different column sets from one list.
                Return Insert(TableName, ParameterListe)
            Else
                Throw New Exception("Die Where-Klausel " & Where & " ist nicht eindeutig!")
            End If


        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the affected row count or -1; 0 means Where matched no row.
    ''' </summary>
    Public Function Update(ByVal TableName As String, ByVal Where As String, ByVal ParameterListe As clsParameterListe) As Integer
        Dim cmd As OleDbCommand = Nothing
        Dim ret As Integer
        Try
            If Not UpdateCommand(TableName, Where, ParameterListe, cmd) Then Return -1
            ret = cmd.ExecuteNonQuery
            Return ret
        Catch err As Exception
            Call AppError.Message(err, cmd.CommandText, False)
            Return -1
        End Try
    End Function

    Public Function Update(ByVal TableName As String, ByVal Where As String, ByVal ParameterListe As clsParameterListe, ByRef Exists As Boolean) As Integer
        Dim cmd As OleDbCommand = Nothing
        Dim ret As Integer
        Try
            Exists = False
            If Not UpdateCommand(TableName, Where, ParameterListe, cmd) Then Return -1
            ret = cmd.ExecuteNonQuery
            Return ret
        Catch err As Exception
            ' Same handling as the Insert overload with Exists: a duplicate key sets Exists and
            ' returns 0 without a report.
            If IstDoppelterSchluessel(err) Then
                Exists = True
                Return 0
            End If
            Call AppError.Message(err, False)
            Return -1
        End Try
    End Function

    Public Function UpdateCommand(ByVal TableName As String, ByVal Where As String, ByVal ParameterListe As clsParameterListe, ByRef cmd As OleDbCommand) As Boolean
        Dim SQL As String = Nothing
        Dim SetListe As String
        Try
            SetListe = Nothing
            cmd = New OleDbCommand
            If Not ParameterListe.UPDATE_Liste(SetListe, cmd) Then Return False
            ' An empty Where adds no clause, so the update then applies to every row of the table.
            If Where <> "" Then Where = " WHERE " & Where
            SQL = "UPDATE " & TableName & " Set " & SetListe & " " & Where
            cmd.Connection = cnn
            cmd.CommandText = SQL
            Return True
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return False
        End Try
    End Function

    Public Function ExecutePrepare(ByVal cmd As OleDbCommand, ByVal ParameterListe As clsParameterListe) As Integer
        Dim ret As Integer
        Try
            If Not ParameterListe.SetValues(cmd) Then Return -1
            ret = cmd.ExecuteNonQuery
            Return ret
        Catch err As Exception
            Call AppError.Message(err, cmd.CommandText, False)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Uses Jet's DELETE * form; an empty or Nothing Where deletes every row. Example: Delete("T",
    ''' "ID=4") runs DELETE * from T WHERE ID=4 and returns the count from ExecuteNonQuery, or -1
    ''' after that call has reported the failure.
    ''' </summary>
    Public Function Delete(ByVal TableName As String, ByVal Where As String) As Integer
        Dim SQL As String
        Dim ret As Integer
        Try
            SQL = "DELETE * from " & TableName & CType(IIf(String.IsNullOrEmpty(Where), "", " WHERE " & Where), String)
            ret = ExecuteNonQuery(SQL)
            Return ret
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Each Select overload runs a scalar query and converts its result: no row (Nothing) gives
    ''' Nullvalue, and a failed query or conversion is reported and also gives Nullvalue. A NULL in
    ''' the first column arrives as DBNull.Value, which the VB conversion functions reject, so it
    ''' too ends in Nullvalue through the report path.
    ''' </summary>
    Public Function SelectString(ByVal SQL As String, Optional ByVal Nullvalue As String = "") As String
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nullvalue
            Else
                Return CStr(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    ''' <summary>
    ''' Binds the list through Define first; when Define fails, having reported itself, the query is
    ''' skipped and Nullvalue is returned.
    ''' </summary>
    Public Function SelectString(ByVal SQL As String, ByVal ParameterListe As clsParameterListe, Optional ByVal Nullvalue As String = "") As String
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CStr(ret)
                End If
            End If
            Return Nullvalue
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectShort(ByVal SQL As String, Optional ByVal Nullvalue As Short = 0) As Short
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nullvalue
            Else
                ' CShort throws for a result outside -32768..32767, so for example a count of
                ' 40000 is reported and yields Nullvalue.
                Return CShort(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectShort(ByVal SQL As String, ByVal ParameterListe As clsParameterListe, Optional ByVal Nullvalue As Short = 0) As Short
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CShort(ret)
                End If
            End If
            Return Nullvalue
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectInteger(ByVal SQL As String, Optional ByVal Nullvalue As Integer = 0) As Integer
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nullvalue
            Else
                ' CInt rounds a fractional result to the nearest integer, taking the even one at
                ' .5: 2.5 gives 2 and 3.5 gives 4.
                Return CInt(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectInteger(ByVal SQL As String, ByVal ParameterListe As clsParameterListe, Optional ByVal Nullvalue As Integer = 0) As Integer
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CInt(ret)
                End If
            End If
            Return Nullvalue
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectSingle(ByVal SQL As String, Optional ByVal Nullvalue As Single = 0) As Single
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nullvalue
            Else
                Return CSng(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectSingle(ByVal SQL As String, ByVal ParameterListe As clsParameterListe, Optional ByVal Nullvalue As Single = 0) As Single
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CSng(ret)
                End If
            End If
            Return Nullvalue
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectDouble(ByVal SQL As String, Optional ByVal Nullvalue As Double = 0) As Double
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nullvalue
            Else
                Return CDbl(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectDouble(ByVal SQL As String, ByVal ParameterListe As clsParameterListe, Optional ByVal Nullvalue As Double = 0) As Double
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CDbl(ret)
                End If
            End If
            Return Nullvalue
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectBoolean(ByVal SQL As String, Optional ByVal Nullvalue As Boolean = False) As Boolean
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nullvalue
            Else
                ' CBool turns any nonzero number into True, so -1 and 5 both give True; a string
                ' must read True or False or be numeric.
                Return CBool(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    Public Function SelectBoolean(ByVal SQL As String, ByVal ParameterListe As clsParameterListe, Optional ByVal Nullvalue As Boolean = False) As Boolean
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CBool(ret)
                End If
            End If
            Return Nullvalue
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nullvalue
        End Try
    End Function

    ''' <summary>
    ''' Has no default parameter: no row or any failure gives Nothing, which for Date is
    ''' Date.MinValue, so callers compare against that value.
    ''' </summary>
    Public Function SelectDate(ByVal SQL As String) As Date
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            ret = cmd.ExecuteScalar
            If ret Is Nothing Then
                Return Nothing
            Else
                Return CDate(ret)
            End If
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nothing
        End Try
    End Function

    Public Function SelectDate(ByVal SQL As String, ByVal ParameterListe As clsParameterListe) As Date
        Dim cmd As OleDbCommand
        Dim ret As Object
        Try
            cmd = New OleDbCommand(SQL, cnn)
            If ParameterListe.Define(cmd) Then
                ret = cmd.ExecuteScalar
                If Not ret Is Nothing Then
                    Return CDate(ret)
                End If
            End If
            Return Nothing
        Catch err As Exception
            Call AppError.Message(err, SQL, False)
            Return Nothing
        End Try
    End Function


    ' **** Zuweisungen aus OleDbDataReader: Spalte kann NULL-Wert enthalten ****

    Public Shared Function StringAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, Optional ByVal NullValue As String = "") As String
        ' The Auslesen functions read column ord of the reader's current row, so Read must have
        ' returned True before. Here both DBNull and an empty string give NullValue; GetString
        ' needs a text column, and any other type is reported with the column name and gives
        ' NullValue.
        Dim str As String
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            str = Reader.GetString(ord)

            If String.IsNullOrEmpty(str) Then Return NullValue

            Return str
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return NullValue
        End Try
    End Function

    ' gibt zurueck, auch wenn das Feld zu kurz ist (also eine Exception ausloest)
    Public Shared Function CharAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, ByVal NullValue As Char) As Char
        ' Resolves the column through GetOrdinal; an unknown name throws, is reported with
        ' FieldName and gives NullValue. Each FieldName overload below follows this pattern.
        Try
            CharAuslesen = CharAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            CharAuslesen = NullValue
        End Try
    End Function

    ' gibt zurueck, auch wenn das Feld zu kurz ist (also eine Exception ausloest)
    Public Shared Function CharAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Char?
        ' CChar keeps only the first character, e.g. "AB" gives "A"; DBNull gives Nothing rather
        ' than a default.
        Try
            If Reader.IsDBNull(ord) Then Return Nothing
            Dim chValue As Char = CChar(Reader.GetString(ord))
            Return chValue
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return Nothing
        End Try
    End Function

    Public Shared Function CharAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Char?
        Try
            Return CharAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function

    ' gibt zurueck, auch wenn das Feld zu kurz ist (also eine Exception ausloest)
    Public Shared Function CharAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, ByVal NullValue As Char) As Char
        ' Same reading as the nullable overload, with NullValue in place of Nothing for DBNull and
        ' for a failed read.
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            Return CChar(Reader.GetString(ord))
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return NullValue
        End Try
    End Function

    Public Shared Function StringAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, Optional ByVal NullValue As String = "") As String
        Try
            Return StringAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function

    ''' <summary>
    ''' GetFloat does not convert, so the column must hold a Single; a Double or integer column is
    ''' reported and yields NullValue. NaN is treated like NULL.
    ''' </summary>
    Public Shared Function SingleAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, ByVal NullValue As Single) As Single
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            Dim val As Single = Reader.GetFloat(ord)
            If Single.IsNaN(val) Then Return NullValue
            Return val
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return NullValue
        End Try
    End Function

    Public Shared Function SingleAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Single?
        Try
            If Reader.IsDBNull(ord) Then Return Nothing
            Dim val As Single = Reader.GetFloat(ord)
            If Single.IsNaN(val) Then Return Nothing
            Return val
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return Nothing
        End Try
    End Function

    Public Shared Function SingleAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, ByVal NullValue As Single) As Single
        Try
            Return SingleAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function

    Public Shared Function SingleAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Single?
        Try
            Return SingleAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' GetDouble needs a Double column; a Single column is not widened here and goes to the report
    ''' path. NaN is mapped to NullValue just like NULL.
    ''' </summary>
    Public Shared Function DoubleAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, ByVal NullValue As Double) As Double
        Try
            Dim db As Double
            If Reader.IsDBNull(ord) Then Return NullValue
            db = Reader.GetDouble(ord)
            If Double.IsNaN(db) Then Return NullValue
            Return db
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return NullValue
        End Try
    End Function

    Public Shared Function DoubleAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, ByVal NullValue As Double) As Double
        Try
            Return DoubleAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function
    Public Shared Function DoubleAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Double?
        Try
            Return DoubleAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Nullable counterpart: NULL and NaN both give Nothing.
    ''' </summary>
    Public Shared Function DoubleAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Double?
        Try
            Dim db As Double
            If Reader.IsDBNull(ord) Then Return Nothing
            db = Reader.GetDouble(ord)
            If Double.IsNaN(db) Then Return Nothing
            Return db
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' NULL gives Nothing, and a non-date column is reported and gives Nothing as well, so Nothing
    ''' alone does not tell the two apart.
    ''' </summary>
    Public Shared Function DateTimeAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Date?
        Try
            Dim d As Date
            If Reader.IsDBNull(ord) Then Return Nothing
            d = Reader.GetDateTime(ord)
            Return d
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return Nothing
        End Try
    End Function

    Public Shared Function DateTimeAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Date?
        Try
            Return DateTimeAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function

    ' Integer - Quasi-Parameterfall:
    ' * 4 Byte   als Long ausgelesen
    Public Shared Function IntegerAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, ByVal NullValue As Integer) As Integer
        ' Tries a 32-bit read and, on any exception, silently retries as a 16-bit read through
        ' ShortAuslesen, which reports if that fails too. Example: a Short column holding 7 throws
        ' in GetInt32 and returns 7 from the fallback. NullValue is narrowed with CType to Short
        ' for the fallback, so a value such as 100000 throws OverflowException out of this method.
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            Return Reader.GetInt32(ord)
        Catch
            Return CType(ShortAuslesen(Reader, ord, CType(NullValue, Short)), Integer)
        End Try
    End Function

    Public Shared Function IntegerAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Integer?
        Dim err As Exception
        Try
            Return IntegerAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' NULL is handled before GetInt32, and the fallback passes 0 as its default, so a column that
    ''' fails both reads returns 0 rather than Nothing.
    ''' </summary>
    Public Shared Function IntegerAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Integer?
        Try
            If Reader.IsDBNull(ord) Then Return Nothing
            Dim value As Integer = Reader.GetInt32(ord)
            Return value
        Catch
            Return CType(ShortAuslesen(Reader, ord, 0), Integer)
        End Try
    End Function

    Public Shared Function IntegerAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, ByVal NullValue As Integer) As Integer
        Try
            Return IntegerAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function

    ' Long - Quasi-Parameterfall:
    ' * 4 Byte   als Integer ausgelesen
    Public Shared Function LongAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, ByVal NullValue As Long) As Long
        ' Widening chain: a 64-bit read, then IntegerAuslesen, which itself falls back to a 16-bit
        ' read. Example: a 32-bit column holding 12 fails in GetInt64, succeeds in GetInt32 and
        ' returns 12. NullValue is narrowed to Integer for the chain, so a value outside the
        ' Integer range throws OverflowException from inside the Catch.
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            Return Reader.GetInt64(ord)
        Catch
            Return CType(IntegerAuslesen(Reader, ord, CType(NullValue, Integer)), Long)
        End Try
    End Function

    Public Shared Function LongAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Long?
        Dim err As Exception
        Try
            Return LongAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Falls back to the nullable Integer overload, whose result widens to Long?, including its 0
    ''' for a column no width accepts.
    ''' </summary>
    Public Shared Function LongAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Long?
        Try
            If Reader.IsDBNull(ord) Then Return Nothing
            Dim value As Long = Reader.GetInt64(ord)
            Return value
        Catch
            Return CType(IntegerAuslesen(Reader, ord), Long?)
        End Try
    End Function

    Public Shared Function LongAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, ByVal NullValue As Long) As Long
        Try
            Return LongAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function

    ' Boolean - Quasi-Parameterfall:
    ' * 2Bit     als Integer ausgelesen
    Public Shared Function BooleanAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, ByVal NullValue As Boolean) As Boolean
        ' Only GetBoolean is tried, with no fallback to a numeric read; a column of another type
        ' is reported and gives NullValue.
        Dim err As Exception
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            Return Reader.GetBoolean(ord)
        Catch err
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return NullValue
        End Try
    End Function

    Public Shared Function BooleanAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, ByVal NullValue As Boolean) As Boolean
        Dim err As Exception
        Try
            Return BooleanAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function

    Public Shared Function BooleanAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer) As Boolean?
        Dim err As Exception
        Try
            If Reader.IsDBNull(ord) Then Return Nothing
            Dim value As Boolean = Reader.GetBoolean(ord)
            Return value
        Catch err
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return Nothing
        End Try
    End Function

    Public Shared Function BooleanAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String) As Boolean?
        Dim err As Exception
        Try
            Return BooleanAuslesen(Reader, Reader.GetOrdinal(FieldName))
        Catch err
            Call AppError.Message(err, FieldName, False)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Last step of the Integer and Long fallbacks, so its report names the column when none of the
    ''' widths fit.
    ''' </summary>
    Public Shared Function ShortAuslesen(ByVal Reader As OleDbDataReader, ByVal ord As Integer, Optional ByVal NullValue As Short = 0) As Short
        Try
            If Reader.IsDBNull(ord) Then Return NullValue
            Return Reader.GetInt16(ord)
        Catch err As Exception
            Call AppError.Message(err, Reader.GetName(ord), False)
            Return NullValue
        End Try
    End Function

    Public Shared Function ShortAuslesen(ByVal Reader As OleDbDataReader, ByVal FieldName As String, Optional ByVal NullValue As Short = 0) As Short
        Try
            Return ShortAuslesen(Reader, Reader.GetOrdinal(FieldName), NullValue)
        Catch err As Exception
            Call AppError.Message(err, FieldName, False)
            Return NullValue
        End Try
    End Function

#Region " clsParameterListe "

    Public Class clsParameterListe
        ''' <summary>
        ''' Inclusive position ranges of entries used by INSERT_Liste and UPDATE_Liste. Start values
        ''' are used as stored, while end values go through properties that clamp Integer.MaxValue
        ''' or any out-of-range value to the last position, so the defaults select every entry.
        ''' </summary>
        Private _StartIndexUpdate As Integer = 0
        Private _StartIndexInsert As Integer = 0
        Private _EndIndexUpdate As Integer = Integer.MaxValue
        Private _EndIndexInsert As Integer = Integer.MaxValue
        Private Liste As New Dictionary(Of String, clsParameter)
        ''' <summary>
        ''' Covers Nothing as well as an empty string, and only for entries typed Char; values of
        ''' other types pass through unchanged.
        ''' </summary>
        Private _AllowZeroLengthForCharParameter As Boolean = True ' Character-Felder mit String der Länge 0 werden als SQL-null behandelt

        ''' <summary>
        ''' Unlike the Add methods this uses Dictionary.Add, so two parameters whose names differ
        ''' only in case throw ArgumentException. Each key comes from the clsParameter's own Name
        ''' field.
        ''' </summary>
        Public Sub New(ByVal ParamArray Parameter() As clsParameter)
            For Each p As clsParameter In Parameter
                Liste.Add(UCase(p.Name), p)
            Next
        End Sub

        ''' <summary>
        ''' Removes entries only; the index ranges and AllowZeroLengthForCharParameter keep their
        ''' values for the next set of entries.
        ''' </summary>
        Public Sub Clear()
            Liste.Clear()
        End Sub
        Public Property AllowZeroLengthForCharParameter As Boolean
            Get
                Return _AllowZeroLengthForCharParameter
            End Get
            Set(ByVal value As Boolean)
                _AllowZeroLengthForCharParameter = value
            End Set
        End Property
        ''' <summary>
        ''' Every Add overload upserts: an existing entry, matched case-insensitively, is changed in
        ''' place and keeps its position, while a new one is appended. Each overload sets only the
        ''' fields it receives; this one sets Type, Len and Value.
        ''' </summary>
        Public Sub Add(ByVal Name As String, ByVal Type As OleDbType, ByVal Len As Integer, ByVal Value As Object)
            Dim p As clsParameter = Nothing
            If Not Liste.TryGetValue(UCase(Name), p) Then
                p = New clsParameter
                Liste.Add(UCase(Name), p)
            End If
            With p
                .Type = Type
                .Len = Len
                .Value = Value
            End With

        End Sub

        ''' <summary>
        ''' Leaves Len unchanged, which is 0 for a new entry.
        ''' </summary>
        Public Sub Add(ByVal Name As String, ByVal Type As OleDbType, ByVal Value As Object)
            Dim p As clsParameter = Nothing
            If Not Liste.TryGetValue(UCase(Name), p) Then
                p = New clsParameter
                Liste.Add(UCase(Name), p)
            End If
            With p
                .Type = Type
                .Value = Value
            End With
        End Sub

        ''' <summary>
        ''' Derives Type from the value through GetOleDbType, so a later call with a value of
        ''' another type retypes the entry.
        ''' </summary>
        Public Sub Add(ByVal Name As String, ByVal Value As Object)
            Dim p As clsParameter = Nothing
            If Not Liste.TryGetValue(UCase(Name), p) Then
                p = New clsParameter
                Liste.Add(UCase(Name), p)
            End If
            With p
                .Type = GetOleDbType(Value)
                .Value = Value
            End With
        End Sub

        ''' <summary>
        ''' Declares a parameter without a value, e.g. for a command built once and then filled
        ''' through Value(Name) and ExecutePrepare; Define skips the entry while its Value is
        ''' Nothing.
        ''' </summary>
        Public Sub Add(ByVal Name As String, ByVal Type As OleDbType)
            Dim p As clsParameter = Nothing
            If Not Liste.TryGetValue(UCase(Name), p) Then
                p = New clsParameter
                Liste.Add(UCase(Name), p)
            End If
            p.Type = Type
        End Sub

        Public Sub Add(ByVal Name As String, ByVal Type As OleDbType, ByVal Len As Integer)
            Dim p As clsParameter = Nothing
            If Not Liste.TryGetValue(UCase(Name), p) Then
                p = New clsParameter
                Liste.Add(UCase(Name), p)
            End If
            With p
                .Type = Type
                .Len = Len
            End With
        End Sub

        ''' <summary>
        ''' Always types the entry Char, so with AllowZeroLengthForCharParameter set an empty or
        ''' Nothing string is sent as DBNull.
        ''' </summary>
        Public Sub AddString(ByVal Name As String, ByVal Value As String)
            Dim p As clsParameter = Nothing
            If Not Liste.TryGetValue(UCase(Name), p) Then
                p = New clsParameter
                Liste.Add(UCase(Name), p)
            End If
            With p
                .Type = OleDbType.Char
                .Value = Value
            End With
        End Sub

        ' ohne Längenangabe
        Private Function GetOleDbType(ByVal Value As Object) As OleDbType
            ' Every integral width becomes Integer and every floating or Decimal value becomes
            ' Double; no length is chosen. Example: 3.5D maps to Double, a Char value matches no
            ' branch and maps to Variant, and Nothing maps to Variant.
            Dim RetValue As OleDbType

            If Value Is Nothing Then
                RetValue = OleDbType.Variant
            ElseIf TypeOf Value Is String Then
                RetValue = OleDbType.Char
            ElseIf TypeOf Value Is Integer OrElse TypeOf Value Is Short OrElse TypeOf Value Is Long OrElse _
                   TypeOf Value Is Byte OrElse TypeOf Value Is UInteger OrElse TypeOf Value Is UShort OrElse _
                   TypeOf Value Is ULong OrElse TypeOf Value Is SByte Then
                RetValue = OleDbType.Integer
            ElseIf TypeOf Value Is Double OrElse TypeOf Value Is Single OrElse TypeOf Value Is Decimal Then
                RetValue = OleDbType.Double
            ElseIf TypeOf Value Is Boolean Then
                RetValue = OleDbType.Boolean
            ElseIf TypeOf Value Is Date Then
                RetValue = OleDbType.Date
            Else
                RetValue = OleDbType.Variant
            End If
            Return RetValue
        End Function

        ' *****************  Eigenschaften ***************

        Default Public ReadOnly Property [Name](ByVal Index As Integer) As String
            Get
                ' Returns the upper-cased key at a position in enumeration order, without the "@";
                ' an index out of range returns Nothing.
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Return Liste.Keys(Index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ParameterName(ByVal Index As Integer) As String
            Get
                ' Same position lookup with the "@" prefix that INSERT_Liste, UPDATE_Liste and
                ' Define give each parameter.
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Return "@" & Liste.Keys(Index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' The setter changes only an existing entry; an unknown name is silently ignored rather
        ''' than added.
        ''' </summary>
        Public Property Value(ByVal Name As String) As Object
            Get
                Dim p As clsParameter = Nothing
                If Liste.TryGetValue(UCase(Name), p) Then
                    Return p.Value
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Object)
                Dim p As clsParameter = Nothing
                If Liste.TryGetValue(UCase(Name), p) Then
                    p.Value = value
                End If
            End Set
        End Property

        Public Property Value(ByVal Index As Integer) As Object
            Get
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Return Liste.Values(Index).Value
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Object)
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Liste.Values(Index).Value = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' OleDbType.IUnknown is the not-found result; GetOleDbType never yields that type.
        ''' </summary>
        Public Property Type(ByVal Name As String) As OleDbType
            Get
                Dim p As clsParameter = Nothing
                If Liste.TryGetValue(UCase(Name), p) Then
                    Return p.Type
                Else
                    Return OleDbType.IUnknown
                End If
            End Get
            Set(ByVal value As OleDbType)
                Dim p As clsParameter = Nothing
                If Liste.TryGetValue(UCase(Name), p) Then
                    p.Type = value
                End If
            End Set
        End Property

        Public Property Type(ByVal Index As Integer) As OleDbType
            Get
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Return Liste.Values(Index).Type
                Else
                    Return OleDbType.IUnknown
                End If
            End Get
            Set(ByVal value As OleDbType)
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Liste.Values(Index).Type = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' 0 is both the not-found result and the length of an entry added without one.
        ''' </summary>
        Public Property Len(ByVal Name As String) As Integer
            Get
                Dim p As clsParameter = Nothing
                If Liste.TryGetValue(UCase(Name), p) Then
                    Return p.Len
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                Dim p As clsParameter = Nothing
                If Liste.TryGetValue(UCase(Name), p) Then
                    p.Len = value
                End If
            End Set
        End Property

        Public Property Len(ByVal Index As Integer) As Integer
            Get
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Return Liste.Values(Index).Len
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                If Index < Liste.Count AndAlso Index >= 0 Then
                    Liste.Values(Index).Len = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Start values are not clamped: a negative start behaves like 0, and a start past the end
        ''' position selects nothing.
        ''' </summary>
        Public Property StartIndexUpdate() As Integer
            Get
                Return _StartIndexUpdate
            End Get
            Set(ByVal value As Integer)
                _StartIndexUpdate = value
            End Set
        End Property

        ''' <summary>
        ''' Example: with 3 entries the default Integer.MaxValue reads as 2, and a stored -1 or 5
        ''' also reads as 2; with no entries it reads as -1, so no position qualifies.
        ''' </summary>
        Public Property EndIndexUpdate() As Integer
            Get
                If _EndIndexUpdate >= Liste.Count OrElse _EndIndexUpdate < 0 Then
                    Return Liste.Count - 1
                Else
                    Return _EndIndexUpdate
                End If
            End Get
            Set(ByVal value As Integer)
                _EndIndexUpdate = value
            End Set
        End Property

        Public Property StartIndexInsert() As Integer
            Get
                Return _StartIndexInsert
            End Get
            Set(ByVal value As Integer)
                _StartIndexInsert = value
            End Set
        End Property

        Public Property EndIndexInsert() As Integer
            Get
                If _EndIndexInsert >= Liste.Count OrElse _EndIndexInsert < 0 Then
                    Return Liste.Count - 1
                Else
                    Return _EndIndexInsert
                End If
            End Get
            Set(ByVal value As Integer)
                _EndIndexInsert = value
            End Set
        End Property

        ' Call by reference
        Public Function INSERT_Liste(ByRef VariablenListe As String, ByRef ParameterListe As String, ByVal cmd As OleDbCommand) As Boolean
            ' Walks every entry, counting positions from 0, and uses those inside
            ' StartIndexInsert..EndIndexInsert; for each it appends "[KEY]" to VariablenListe,
            ' "@KEY" to ParameterListe and a command parameter, all in one order so OLE DB's
            ' positional binding lines up. Entries whose Value is Nothing are still included,
            ' unlike in Define.
            Dim i As Integer
            Dim ParaName, VarName As String
            Dim p As clsParameter

            Try
                i = 0
                VariablenListe = ""
                ParameterListe = ""
                For Each kvp As KeyValuePair(Of String, clsParameter) In Liste
                    If Not (i < _StartIndexInsert OrElse i > EndIndexInsert) Then
                        VarName = kvp.Key
                        ParaName = "@" & VarName
                        p = kvp.Value
                        ' Testing VariablenListe is enough, since both lists grow together and are
                        ' empty or non-empty at the same time.
                        If VariablenListe.Length > 0 Then
                            VariablenListe &= ", "
                            ParameterListe &= ", "
                        End If
                        ParameterListe &= ParaName
                        VariablenListe &= "[" & VarName & "]"
                        Call AddParameter(cmd, ParaName, p)
                    End If
                    i += 1
                Next

                Return True

            Catch err As Exception
                Call AppError.Message(err, False)
                Return False
            End Try

        End Function

        Public Function UPDATE_Liste(ByRef SetListe As String, ByVal cmd As OleDbCommand) As Boolean
            Dim i As Integer
            Dim ParaName, VarName As String
            Dim p As clsParameter

            Try
                i = 0
                SetListe = ""
                For Each kvp As KeyValuePair(Of String, clsParameter) In Liste
                    If Not (i < _StartIndexUpdate OrElse i > EndIndexUpdate) Then
                        VarName = kvp.Key
                        ParaName = "@" & VarName
                        p = kvp.Value
                        If SetListe.Length > 0 Then SetListe &= ", "
                        SetListe &= "[" & VarName & "] = " & ParaName
                        Call AddParameter(cmd, ParaName, p)
                    End If
                    i += 1
                Next

                Return True

            Catch err As Exception
                Call AppError.Message(err, False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a parameter for each entry that has a value, ignoring the index ranges, for the
        ''' hand-written SQL of GetDataReader and the Select overloads. Entries whose Value is
        ''' Nothing are left out, so each later one moves up a position and the SQL must list its
        ''' placeholders in this reduced order.
        ''' </summary>
        Public Function Define(ByVal cmd As OleDbCommand) As Boolean
            Dim p As clsParameter

            Try
                For Each kvp As KeyValuePair(Of String, clsParameter) In Liste
                    p = kvp.Value
                    If Not p.Value Is Nothing Then
                        Call AddParameter(cmd, "@" & kvp.Key, p)
                    End If
                Next
                Return True
            Catch err As Exception
                Call AppError.Message(err, False)
                Return False
            End Try
        End Function


        Public Function SetValues(ByVal cmd As OleDbCommand) As Boolean
            Dim p As clsParameter
            Dim ParaName As String

            Try
                For Each kvp As KeyValuePair(Of String, clsParameter) In Liste
                    ParaName = "@" & kvp.Key
                    If cmd.Parameters.Contains(ParaName) Then
                        p = kvp.Value
                        Call SetParameter(cmd, ParaName, p)
                    End If
                Next
                Return True
            Catch err As Exception
                Call AppError.Message(err, False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Passes the entry's Len as the size. For a Char entry with
        ''' AllowZeroLengthForCharParameter set, Nothing and "" both become DBNull.Value; the CType
        ''' to String runs only after the type test, so values of other types are never converted.
        ''' </summary>
        Private Sub AddParameter(ByVal cmd As OleDbCommand, ByVal ParameterName As String, ByVal Parameter As clsParameter)
            Dim p As clsParameter = Parameter
            If AllowZeroLengthForCharParameter AndAlso p.Type = OleDbType.Char AndAlso String.IsNullOrEmpty(CType(p.Value, String)) Then
                cmd.Parameters.Add(ParameterName, p.Type, p.Len).Value = DBNull.Value
            Else
                cmd.Parameters.Add(ParameterName, p.Type, p.Len).Value = p.Value
            End If
            p = Nothing
        End Sub

        ''' <summary>
        ''' Applies the same empty-Char rule as AddParameter, so a value on first execution and one
        ''' on a rerun through ExecutePrepare are treated alike.
        ''' </summary>
        Private Sub SetParameter(ByVal cmd As OleDbCommand, ByVal ParameterName As String, ByVal Parameter As clsParameter)
            Dim p As clsParameter = Parameter
            If AllowZeroLengthForCharParameter AndAlso p.Type = OleDbType.Char AndAlso String.IsNullOrEmpty(CType(p.Value, String)) Then
                cmd.Parameters.Item(ParameterName).Value = DBNull.Value
            Else
                cmd.Parameters.Item(ParameterName).Value = Parameter.Value
            End If
            p = Nothing
        End Sub

    End Class
#End Region

#Region " clsParameter "
    ''' <summary>
    ''' Holds one parameter's settings. clsParameterListe reads Name only in its constructor, to
    ''' build the key; its Add methods key entries by their own Name argument and leave this field
    ''' Nothing.
    ''' </summary>
    Public Class clsParameter
        Public Name As String
        Public Type As OleDbType
        Public Len As Integer
        Public Value As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal Name As String, ByVal Type As OleDbType, ByVal Value As Object)
            Me.Name = Name
            Me.Type = Type
            Me.Value = Value
        End Sub
    End Class
#End Region
End Class
#End Region
