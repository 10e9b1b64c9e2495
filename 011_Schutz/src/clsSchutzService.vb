' Loads fuse data from the database named by InstromKernel.Anwendung.SchutzmodulDatenbank and
' answers lookups from memory. Init opens the connection and fills AlleSicherungen from
' View_schSicherungen. It then fills the per-ID lists from View_schSicherungenLSFI and, if asked,
' a new clsStuetzpunkte with curve points, and closes the connection afterwards. The lookup
' methods then scan AlleSicherungen or read the dictionary, filtering by device code, construction
' form ID, characteristic or rated current. The single instance is reached through GetInstanz, and
' Init must run before any lookup because the lists stay Nothing until then.
Imports System.Data.OleDb

Public Class clsSchutzService

#Region "Singleton"
    ''' <summary>
    ''' Created on first access. The private constructor leaves GetInstanz as the only way to get an
    ''' instance, so all callers share the loaded data.
    ''' </summary>
    Private Shared _instance As clsSchutzService

    Public Shared ReadOnly Property GetInstanz() As clsSchutzService
        Get
            If _instance Is Nothing Then _instance = New clsSchutzService()

            Return _instance
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Replaced by a fresh object on each Init call with StuetzpunkteLaden True. Otherwise it keeps
    ''' whatever it held before, which is Nothing before the first such call.
    ''' </summary>
    Public Stuetzpunkte As clsStuetzpunkte

    ''' <summary>
    ''' Keyed by the ID column of View_schSicherungenLSFI. Each list is in ascending IBEMESSUNG2
    ''' order, as the query returns it.
    ''' </summary>
    Private SicherungenLSFIdict As Dictionary(Of Integer, List(Of stcSicherungenLSFI))
    ''' <summary>
    ''' Rebuilt by HoleSicherungen in query order (device code, characteristic, current), so every
    ''' lookup below returns the first match in that order.
    ''' </summary>
    Private AlleSicherungen As List(Of Sicherung)   ' Alle Sicherungen

    Private Sub New()

    End Sub

    Public Function Init(Land As String) As Boolean
        Return Init(Land, "", True)
    End Function

    ''' <summary>
    ''' One row of View_schSicherungenLSFI without its ID. Because this is a structure, each Add in
    ''' HoleSicherungenLSFI stores a copy, which lets the loop reuse one variable.
    ''' </summary>
    Public Structure stcSicherungenLSFI
        Dim ID2 As Integer
        Dim CHARAKTERISTIK2 As String
        Dim IBEMESSUNG2 As Double
    End Structure

    ''' <summary>
    ''' TypenListe is a comma-separated list of SCHALTGERAETEID values, and an empty list loads all
    ''' rows. Returns False if the database does not open, if any load fails, or on an exception.
    ''' </summary>
    Public Function Init(Land As String, TypenListe As String, StuetzpunkteLaden As Boolean) As Boolean
        Dim db As SyviNor.clsDatabase
        Try
            db = New SyviNor.clsDatabase

            Dim OK As Boolean = False

            If db.Open(InstromKernel.Anwendung.SchutzmodulDatenbank, InstromKernel.Anwendung.Gruppendatei,
                       InstromKernel.Anwendung.Benutzer, InstromKernel.Anwendung.Passwort, True, False) Then

                ' AndAlso stops the chain at the first failure, so after a failed HoleSicherungen
                ' neither the LSFI lists nor the curve points are loaded.
                OK = HoleSicherungen(db, TypenListe)
                OK = OK AndAlso HoleSicherungenLSFI(db)

                If StuetzpunkteLaden Then
                    Stuetzpunkte = New clsStuetzpunkte()
                    OK = OK AndAlso Stuetzpunkte.Init(db, TypenListe)
                End If

                ' Everything has been read into memory by this point, so the lookups need no open
                ' connection.
                db.Close()
            End If

            Return OK

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Liefert Sicherung für SicherungID zurück
    ''' </summary>
    Public Function Sicherung(ByVal SicherungID As Integer, Geraetekennung As String, BauformID As String) As Sicherung

        ' VB string = treats Nothing and an empty string as equal, so a row without a BauformID
        ' matches an empty argument.
        For Each S As Sicherung In AlleSicherungen
            If S.SicherungID = SicherungID AndAlso S.Geraetekennung = Geraetekennung AndAlso S.BauformID = BauformID Then
                Return S
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Liefert Sicherung für SicherungID zurück
    ''' </summary>
    Public Function Sicherung(ByVal SicherungID As Integer) As Sicherung

        ' Returns the first row with this ID. Any later rows sharing the ID with a different
        ' device code or form are not reached.
        For Each S As Sicherung In AlleSicherungen
            If S.SicherungID = SicherungID Then Return S
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Liefert Liste der Sicherungen zu einer Geraetekennung
    ''' </summary>
    ''' <param name="Charakteristik">Charakteristik, wenn z.B. verschiedene LS (weitere Nennströme) dieselbe Bauform haben</param>
    Public Function Sicherungen_zu_SchaltgeraeteID(ByVal Geraetekennung As String, ByVal Charakteristik As String) As List(Of Sicherung)

        ' Keeps only the first row per rated current. For rows with currents 10, 16, 16 and 20 the
        ' result has three entries, because the second 16 is skipped once L already holds one with
        ' IBemessung 16.
        Dim L As New List(Of Sicherung)

        For Each S As Sicherung In AlleSicherungen
            With S
                If .Geraetekennung = Geraetekennung AndAlso .Charakteristik = Charakteristik Then
                    Dim gefunden As Boolean = False
                    For Each L_S In L
                        If L_S.IBemessung = S.IBemessung Then
                            gefunden = True
                            Exit For
                        End If
                    Next
                    If Not gefunden Then

                        L.Add(S)

                    End If
                End If
            End With
        Next

        Return L
    End Function

    Public Function Sicherungen_zu_BauformID(ByVal Geraetekennung As String, ByVal BauformID As String, ByVal Charakteristik As String) As List(Of Sicherung)

        ' An empty or Nothing Charakteristik or BauformID acts as a wildcard, while the device
        ' code must always match. For example, ("X", "", "B") returns every X row with
        ' characteristic B, whatever its form.
        Dim L As New List(Of Sicherung)

        For Each S As Sicherung In AlleSicherungen
            With S
                If .Geraetekennung = Geraetekennung Then
                    If String.IsNullOrEmpty(Charakteristik) OrElse .Charakteristik = Charakteristik Then
                        If String.IsNullOrEmpty(BauformID) OrElse .BauformID = BauformID Then
                            L.Add(S)
                        End If
                    End If
                End If
            End With
        Next

        Return L
    End Function

    Public Function Sicherungen_zu_BauformID(ByVal Geraetekennung As String, ByVal BauformID As String) As List(Of Sicherung)

        ' Unlike the three-argument overload, an empty BauformID is no wildcard here: it matches
        ' only rows whose BauformID is empty or Nothing.
        Dim L As New List(Of Sicherung)

        For Each S As Sicherung In AlleSicherungen
            With S
                If .Geraetekennung = Geraetekennung AndAlso .BauformID = BauformID Then
                    L.Add(S)
                End If
            End With
        Next

        Return L

    End Function

    ''' <summary>
    ''' Liefert neu angelegte Liste der Charakeristiken einer Sicherungs-Geraetekennung
    ''' </summary>
    Public Function Charakteristiken_zu_SchaltgeraeteID(ByVal Geraetekennung As String) As List(Of String)

        ' Distinct characteristics in first-seen order. Since AlleSicherungen is sorted by device
        ' code and then characteristic, the result follows the database sort.
        Dim L As New List(Of String)

        Try
            For Each S As Sicherung In AlleSicherungen
                With S
                    If .Geraetekennung = Geraetekennung Then

                        If Not L.Contains(.Charakteristik) Then
                            L.Add(.Charakteristik)
                        End If

                    End If
                End With
            Next

            Return L

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return L
        End Try

    End Function

    Public Function Charakteristiken_zu_BauformID(ByVal BauformID As String) As List(Of String)

        ' Filters by BauformID alone, across all device codes. On an exception the partly filled
        ' list is returned.
        Dim L As New List(Of String)

        Try
            Dim CL As New List(Of Sicherung)

            For Each S As Sicherung In AlleSicherungen
                With S
                    If .BauformID = BauformID Then

                        If Not L.Contains(.Charakteristik) Then
                            L.Add(.Charakteristik)
                        End If

                    End If
                End With
            Next

            Return L

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return L
        End Try

    End Function

    Public Function Bauformen(ByVal Geraetekennung As String) As List(Of String)

        Try
            ' Distinct BauformID values of one device code. Here an exception yields Nothing
            ' instead of a list.
            Dim L As New List(Of String)

            For Each S As Sicherung In AlleSicherungen
                With S
                    If .Geraetekennung = Geraetekennung Then

                        If Not L.Contains(.BauformID) Then
                            L.Add(.BauformID)
                        End If

                    End If
                End With
            Next

            Return L

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return Nothing
        End Try

    End Function

    Public Function Bauform(ByVal BauformID As String) As String

        Try
            ' Takes the Bauform text from the first row with this BauformID. An unknown ID is
            ' returned unchanged, so the caller gets the ID itself as text.
            For Each S As Sicherung In AlleSicherungen
                If S.BauformID = BauformID Then
                    Return S.Bauform
                End If
            Next

            Return BauformID

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Liefert eindeutige Sicherungs-Typen-ID anhand der Hersteller-ID zurück
    ''' </summary>
    ''' <param name="ID">Hersteller-ID der Sicherung</param>
    ''' <param name="Eindeutig">true, wenn ID im Ergebnis eindeutig bestimmt ist,
    ''' false, wenn mehrdeutig (verschiedene IDs mit gleicher HerstellerID) und ID immer die erste Fundstelle darstellt</param>
    ''' <returns>true: ID gefunden, false: ID nicht gefunden</returns>
    Public Function SicherungID_zu_BauformCharakteristik(ByVal GeraeteKennung As String,
                                       ByVal BauformID As String,
                                       ByRef Charakteristik As String,
                                       ByVal IBemessung As Double,
                                       ByRef ID As Integer,
                                       ByRef Eindeutig As Boolean) As Boolean
        ' n counts the rows in the filtered set whose current equals IBemessung exactly under
        ' Double =, but ID is taken from the first of them only. Two matches give the first row's
        ' ID and Eindeutig False. With no match, ID becomes -1 and Eindeutig keeps its old value.
        Dim n As Integer = 0
        For Each S As Sicherung In Sicherungen_zu_BauformID(GeraeteKennung, BauformID, Charakteristik)
            If IBemessung = S.IBemessung Then
                n += 1
                If n = 1 Then ID = S.SicherungID
            End If
        Next
        If n > 0 Then
            Eindeutig = (n = 1)
            Return True
        Else
            ID = -1
            Return False
        End If
    End Function

    ''' <summary>
    ''' Liefert eindeutige Sicherungs-Typen-ID anhand der Hersteller-ID zurück
    ''' </summary>
    ''' <param name="ID">Hersteller-ID der Sicherung</param>
    ''' <param name="Eindeutig">true, wenn ID im Ergebnis eindeutig bestimmt ist,
    ''' false, wenn mehrdeutig (verschiedene IDs mit gleicher HerstellerID) und ID immer die erste Fundstelle darstellt</param>
    ''' <returns>true: ID gefunden, false: ID nicht gefunden</returns>
    Public Function SicherungID_zu_Bauform(ByVal GeraeteKennung As String,
                                       ByVal BauformID As String,
                                       ByVal IBemessung As Double,
                                       ByRef ID As Integer,
                                       ByRef Charakteristik As String,
                                       ByRef Eindeutig As Boolean) As Boolean
        Dim n As Integer = 0
        ' The empty characteristic makes Sicherungen_zu_BauformID ignore it, so the characteristic
        ' is found here rather than given, and it comes from the first matching row.
        For Each S As Sicherung In Sicherungen_zu_BauformID(GeraeteKennung, BauformID, "")
            If IBemessung = S.IBemessung Then
                n += 1
                If n = 1 Then
                    Charakteristik = S.Charakteristik
                    ID = S.SicherungID
                End If
            End If
        Next
        If n > 0 Then
            Eindeutig = (n = 1)
            Return True
        Else
            ID = -1
            Return False
        End If
    End Function

    ''' <summary>
    ''' Liefert eindeutige Sicherungs-Typen-ID anhand der Hersteller-ID zurück
    ''' </summary>
    ''' <param name="ID">Hersteller-ID der Sicherung</param>
    ''' <param name="BauformID">BauformID der Sicherung</param>
    ''' <param name="Eindeutig">true, wenn ID im Ergebnis eindeutig bestimmt ist,
    ''' false, wenn mehrdeutig (verschiedene IDs mit gleicher HerstellerID) und ID immer die erste Fundstelle darstellt</param>
    ''' <returns>true: ID gefunden, false: ID nicht gefunden</returns>
    Public Function SicherungID_zu_Charakteristik(ByVal GeraeteKennung As String,
                                       ByVal Charakteristik As String,
                                       ByVal IBemessung As Double,
                                       ByRef ID As Integer,
                                       ByRef BauformID As String,
                                       ByRef Eindeutig As Boolean) As Boolean
        Dim n As Integer = 0
        ' Here the empty BauformID is the wildcard and the first match supplies BauformID. With no
        ' match, BauformID keeps the caller's value.
        For Each S As Sicherung In Sicherungen_zu_BauformID(GeraeteKennung, "", Charakteristik)
            If IBemessung = S.IBemessung Then
                n += 1
                If n = 1 Then
                    BauformID = S.BauformID
                    ID = S.SicherungID
                End If
            End If
        Next
        If n > 0 Then
            Eindeutig = (n = 1)
            Return True
        Else
            ID = -1
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the stored list itself, so changes made by the caller alter the cached data. An ID
    ''' without entries gets a new empty list rather than Nothing.
    ''' </summary>
    Public Function SicherungenLSFI(SicherungID As Integer) As List(Of stcSicherungenLSFI)
        Try
            Dim LsFi As List(Of stcSicherungenLSFI) = Nothing
            If SicherungenLSFIdict.TryGetValue(SicherungID, LsFi) Then
                Return LsFi
            Else
                Return New List(Of stcSicherungenLSFI)
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function

    Public Function HoleSicherungenLSFI(db As SyviNor.clsDatabase) As Boolean
        Dim Sql As String = Nothing
        Dim SqlSelect As String = "ID, ID2, CHARAKTERISTIK2, IBEMESSUNG2"
        Dim SqlOrder As String = " order by ID, IBEMESSUNG2"
        Dim dr As OleDbDataReader = Nothing

        Try
            Sql = "Select " & SqlSelect & " From View_schSicherungenLSFI" & SqlOrder

            dr = db.GetDataReader(Sql)

            Dim LsFi As stcSicherungenLSFI
            Dim ID As Integer
            Dim LsFiList As List(Of stcSicherungenLSFI) = Nothing

            ' A new dictionary is created on each call, so a reload discards earlier entries
            ' instead of appending to them.
            SicherungenLSFIdict = New Dictionary(Of Integer, List(Of stcSicherungenLSFI))

            While dr.Read
                ID = SyviNor.clsDatabase.IntegerAuslesen(dr, 0).Value
                LsFi.ID2 = SyviNor.clsDatabase.IntegerAuslesen(dr, 1).Value
                LsFi.CHARAKTERISTIK2 = SyviNor.clsDatabase.StringAuslesen(dr, 2)
                LsFi.IBEMESSUNG2 = SyviNor.clsDatabase.DoubleAuslesen(dr, 3)

                ' TryGetValue also serves as the out target for LsFiList. This groups rows by ID
                ' correctly whatever order they arrive in.
                If SicherungenLSFIdict.TryGetValue(ID, LsFiList) Then
                    LsFiList.Add(LsFi)
                Else
                    LsFiList = New List(Of stcSicherungenLSFI)
                    LsFiList.Add(LsFi)
                    SicherungenLSFIdict(ID) = LsFiList
                End If
            End While

            Return True

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        Finally
            ' Closes the reader on success and on failure.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Baut Typenliste in Where-Bedigung ein
    ''' </summary>
    Private Function GetTypenWhere(ByVal Vorspan As String, ByVal Typenliste As String) As String
        ' Example: Vorspan " where " with Typenliste "A, B'C" gives " where SCHALTGERAETEID in
        ' ('A','B''C')". Each entry is trimmed and its quotes are doubled so it stays one SQL
        ' literal. An empty list gives "", which means no filter.
        Dim ws As String = ""
        If Not String.IsNullOrEmpty(Typenliste) Then
            Dim TL As String()
            Dim wsT As String = ""
            TL = Split(Typenliste, ",")
            For i As Integer = 0 To UBound(TL)
                wsT &= ("'" & Replace(Trim(TL(i)), "'", "''") & "'")
                If i < UBound(TL) Then wsT &= ","
            Next
            ws = Vorspan & "SCHALTGERAETEID in (" & wsT & ")"
        End If
        Return ws
    End Function

    ''' <summary>
    ''' Holt die Sicherungstypen
    ''' </summary>
    Private Function HoleSicherungen(ByVal db As SyviNor.clsDatabase, ByVal Typenliste As String) As Boolean

        ' The column order here fixes the reader indices 0 to 7 used in the loop below.
        Dim SqlSelect As String = "SICHERUNGID, GERAETEKENNUNG, KENNLINIEID, CHARAKTERISTIK, IBEMESSUNG, NENNSTROMBEZUG, BAUFORM, BAUFORMID"
        Dim SqlWhere As String = GetTypenWhere(" where ", Typenliste)
        Dim SqlOrder As String = " order by GERAETEKENNUNG, CHARAKTERISTIK, IBEMESSUNG"
        Dim dr As OleDbDataReader = Nothing

        Dim Sql As String = Nothing

        Try
            Sql = "Select " & SqlSelect & " From View_schSicherungen" & SqlWhere & SqlOrder

            dr = db.GetDataReader(Sql)

            AlleSicherungen = New List(Of Sicherung)

            While dr.Read
                Dim S As New Sicherung
                With S
                    .SicherungID = SyviNor.clsDatabase.IntegerAuslesen(dr, 0).Value
                    .Geraetekennung = SyviNor.clsDatabase.StringAuslesen(dr, 1)
                    ' The curve ID is read as an integer but stored as its text, and
                    ' clsStuetzpunkte turns it back into an integer with CInt.
                    .KennlinieID = CStr(SyviNor.clsDatabase.IntegerAuslesen(dr, 2).Value)
                    .Charakteristik = SyviNor.clsDatabase.StringAuslesen(dr, 3)
                    .IBemessung = SyviNor.clsDatabase.DoubleAuslesen(dr, 4)
                    .Nennstrombezug = SyviNor.clsDatabase.BooleanAuslesen(dr, 5)
                    .Bauform = SyviNor.clsDatabase.StringAuslesen(dr, 6)
                    .BauformID = SyviNor.clsDatabase.StringAuslesen(dr, 7)
                End With
                AlleSicherungen.Add(S)
            End While

            Return True

        Catch ex As Exception
            ' This overload also receives the SQL text, which is still Nothing if the failure
            ' happened before the text was built.
            SyviNor.AppError.Message(ex, Sql, False)
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Function

End Class
