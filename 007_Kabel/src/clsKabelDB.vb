' Wraps one opened clsDatabase connection and answers cable-data lookups with SQL against views
' such as VIEW_Bauarten, VIEW_Strombelastbarkeit, VIEW_Tempfaktoren2 and VIEW_Haeufungsfaktoren.
' Query text is built by concatenation, with strings quoted by SqlText and decimals written with a
' point. Single values come back through the SelectX helpers, and lists through a data reader that
' is closed in Finally. Most queries carry the constructor's country value as parameter ParamLand,
' either from the shared list or from a fresh list holding extra positional parameters. Failures
' go to AppError.Message and come back as NaN, 0.0, False or Nothing, depending on the method.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports SyviNor

''' <summary>
''' Keeps one connection for its lifetime. The country value is held twice: as _Land, for building
''' fresh parameter lists, and inside ParameterLand, for queries that need only the country.
''' </summary>
Public Class clsKabelDB
    Private DB As clsDatabase
    Private _Land As String

    'Parameter für Foxpro OLE DB Zugriff mit Parameter
    Private ParameterLand As New clsDatabase.clsParameterListe

    ''' <summary>
    ''' Opens the database immediately, so errors from clsDatabase.Open reach the caller.
    ''' ReadOnlyModus defaults to True, and CH_Land becomes the ParamLand value of each later query
    ''' that takes parameters.
    ''' </summary>
    Public Sub New(ByVal KabelDatenbankName As String, ByVal Gruppendatei As String, ByVal Benutzer As String, ByVal Passwort As String, ByVal CH_Land As String, Optional ReadOnlyModus As Boolean = True)
        Me.DB = New clsDatabase
        Me.DB.Open(KabelDatenbankName, Gruppendatei, Benutzer, Passwort, ReadOnlyModus, False)

        'Parameter für Foxpro OLE DB Zugriff mit Parameter
        Me.ParameterLand.Add("ParamLand", OleDb.OleDbType.Char, 255, CH_Land)

        Me._Land = CH_Land
    End Sub

    'Textwert als Foxpro-Zeichenkettenliteral; enthaltene Hochkommas werden per Verkettung eingefügt
    Private Shared Function SqlText(ByVal Wert As String) As String
        ' Nothing yields two quote characters, so the comparison in the WHERE clause stays
        ' well-formed.
        If Wert Is Nothing Then
            Return "''"
        End If
        ' Each embedded quote closes the literal, appends a double-quoted single quote and reopens
        ' the literal. For example, a'b becomes 'a' + "'" + 'b', which the SQL engine joins back
        ' into a'b.
        Return "'" & Wert.Replace("'", "' + ""'"" + '") & "'"
    End Function

    ''' <summary>
    ''' Clearing DB makes a second call do nothing. Any lookup after Close dereferences Nothing; the
    ''' Try-wrapped methods report this through AppError, while the others throw.
    ''' </summary>
    Public Sub Close()
        If Not Me.DB Is Nothing Then
            Me.DB.Close()
            Me.DB = Nothing
        End If
    End Sub

    ''' <summary>
    ''' An empty or Nothing ID returns an empty string without touching the database. An ID with no
    ''' row gets the fallback text passed to SelectString.
    ''' </summary>
    Public Function BauartTextZurBauartID(ByVal BauartID As String) As String
        If String.IsNullOrEmpty(BauartID) Then
            Return ""
        End If

        Dim SQL As String = "Select BauartBez from VIEW_Bauarten Where BauartID = " & SqlText(BauartID)
        Return (Me.DB.SelectString(SQL, Me.ParameterLand, ""))
    End Function

    ''' <summary>
    ''' Empty input returns 1, but an ID that finds no row gets the fallback 0 passed to
    ''' SelectInteger, so the two cases give different results.
    ''' </summary>
    Public Function LeiterAnzahlZurBauartID(ByVal BauartID As String) As Integer
        If String.IsNullOrEmpty(BauartID) Then
            Return 1
        End If

        Dim SQL As String = "Select LeiterAnzahl from VIEW_Bauarten Where BauartID = " & SqlText(BauartID)
        Return (Me.DB.SelectInteger(SQL, Me.ParameterLand, 0))
    End Function

    ''' <summary>
    ''' Empty input returns 0, the same value as the fallback given to SelectDouble below, so
    ''' callers cannot tell the two cases apart.
    ''' </summary>
    Public Function TempLeiterZurBauartID(ByVal BauartID As String) As Double
        If String.IsNullOrEmpty(BauartID) Then
            Return 0
        End If

        Dim SQL As String = "Select TempLeiter from VIEW_Bauarten Where BauartID = " & SqlText(BauartID)
        Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, 0))
    End Function

    Public Function LeitermaterialIDZurBauartID(ByVal BauartID As String) As Double
        If String.IsNullOrEmpty(BauartID) Then
            Return 0
        End If

        Dim SQL As String = "Select LeitermaterialID from VIEW_Bauarten Where BauartID = " & SqlText(BauartID)
        ' The integer read from the database is widened to the Double return type.
        Return (Me.DB.SelectInteger(SQL, Me.ParameterLand, 0))
    End Function

    ''' <summary>
    ''' NaN marks both an empty VerlegeartID and, through the SelectDouble fallback, an ID that has
    ''' no Bezugstemperatur row.
    ''' </summary>
    Public Function GetBezugstemperatur(ByVal VerlegeartID As String) As Double
        If String.IsNullOrEmpty(VerlegeartID) Then
            Return Double.NaN
        End If

        Dim SQL As String = "Select Bezugstemperatur from VIEW_RefVA where RefVAID = " & SqlText(VerlegeartID)
        Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, Double.NaN))
    End Function

    ''' <summary>
    ''' Requires an exact match on all five keys and on the cross-section, and returns Imax30. NaN
    ''' is the fallback when no row matches, and also the result after a reported exception.
    ''' </summary>
    Public Function GetStrombelastbarkeit(ByVal VerlegeartID As String, ByVal IsoMaterialID As Integer, ByVal LeitungsArtID As Integer, ByVal LeiterMatID As Integer, ByVal BetriebsartID As Integer, ByVal Querschnitt As Double) As Double
        Dim SQL As String

        Try
            ' ToString follows the current culture, so a German setting writes 2.5 as 2,5.
            ' Replacing the comma restores the point the SQL literal needs, giving Querschnitt =
            ' 2.5.
            SQL = "Select " & "Imax30" & " from VIEW_Strombelastbarkeit Where RefVAID = " & SqlText(VerlegeartID) & " and IsoMaterialID = " & IsoMaterialID & " and LeitungsartID = " & LeitungsArtID & " and LeiterMaterialID = " & LeiterMatID & " and BetriebsartID = " & BetriebsartID & " and Querschnitt = " & Querschnitt.ToString().Replace(",", ".")
            Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, Double.NaN))
        Catch ex As Exception
            ' Reports the failing SQL text together with the exception before falling back to NaN.
            Call AppError.Message(ex, SQL, False)
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Finds the smallest cross-section whose Imax30 reaches Strom. With rows 1.5→18, 2.5→24 and
    ''' 4→32 and Strom 20, the ascending query returns 2.5 first. If no row qualifies the result is
    ''' NaN, while a thrown error returns 0.0.
    ''' </summary>
    Public Function GetQuerschnittMin(ByVal VerlegeartID As String, ByVal IsoMaterialID As Integer, ByVal LeitungsArtID As Integer, ByVal LeiterMatID As Integer, ByVal BetriebsartID As Integer, ByVal Strom As Double) As Double
        Dim SQL As String
        Dim dBelastungsgrenze As Double
        Dim DBReader As OleDbDataReader

        '26.08.2013: Belastungsgrenze muss in der Datenbank weiterhin 30 Grad - siehe Foxpro-Topic ID_217
        Try
            SQL = ("SELECT Querschnitt FROM VIEW_Strombelastbarkeit WHERE RefVAID = " & SqlText(VerlegeartID) & " AND IsoMaterialID = " & IsoMaterialID & " AND LeitungsartID = " & LeitungsArtID & " AND LeiterMaterialID = " & LeiterMatID & " AND BetriebsartID = " & BetriebsartID & " AND " & "Imax30" & " >= " & Strom.ToString().Replace(",", ".") & " ORDER BY Querschnitt ASC")

            DBReader = DB.GetDataReader(SQL, Me.ParameterLand)

            ' NaN remains the result when the reader yields no row, meaning no cross-section of
            ' this configuration carries Strom.
            dBelastungsgrenze = Double.NaN
            While DBReader.Read()
                ' The variable receives the Querschnitt column, not a current.
                dBelastungsgrenze = clsDatabase.DoubleAuslesen(DBReader, 0).Value
                Exit While 'Nach von unten kleinstem Querschnitt immer nur ersten Treffer zum Abbruch nehmen.
            End While

            DBReader.Close()

            Return dBelastungsgrenze
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return 0.0 'Und nicht NaN, sonst generiert unsere Programmroutine anschliessend irrtümlicherweise eine Methoden-/Laufzeitfehlermeldung
        Finally
            ' Closes the reader even when the query or a read throws.
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetStrombelastbarkeit, this method has no Try, so database errors propagate to the
    ''' caller. The Short keys are concatenated into the text as plain digits.
    ''' </summary>
    Public Function GetStromAb(ByVal VerlegeartID As String, ByVal IsoMaterialID As Short, ByVal LeitungsArtID As Short, ByVal LeiterMatID As Short, ByVal BetriebasrtID As Short, ByVal Querschnitt As Double) As Double
        Dim SQL As String

        ' Matches every cross-section at or above the given one; ascending order makes the
        ' smallest of them supply the value.
        SQL = "Select " & "Imax30" & " from VIEW_Strombelastbarkeit Where RefVAID = " & SqlText(VerlegeartID) & " and IsoMaterialID = " & IsoMaterialID & " and LeitungsartID = " & LeitungsArtID & " and LeiterMaterialID = " & LeiterMatID & " and BetriebsartID = " & BetriebasrtID & " and Querschnitt >= " & Querschnitt.ToString().Replace(",", ".") & " ORDER BY Querschnitt ASC"
        ' NaN is passed as the fallback, which covers a cross-section larger than every stored
        ' one.
        Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, Double.NaN))
    End Function

    ''' <summary>
    ''' There is no cross-section filter and no ORDER BY, so the query text alone does not fix which
    ''' matching row supplies Imax30. There is also no Try, so errors propagate.
    ''' </summary>
    Public Function GetStrom(ByVal VerlegeartID As String, ByVal IsoMaterialID As Short, ByVal LeitungsArtID As Short, ByVal LeiterMatID As Short, ByVal BetriebasrtID As Short) As Double
        Dim SQL As String

        SQL = "Select " & "Imax30" & " from VIEW_Strombelastbarkeit Where RefVAID = " & SqlText(VerlegeartID) & " and IsoMaterialID = " & IsoMaterialID & " and LeitungsartID = " & LeitungsArtID & " and LeiterMaterialID = " & LeiterMatID & " and BetriebsartID = " & BetriebasrtID
        Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, Double.NaN))
    End Function

    ''' <summary>
    ''' Requires an exact Querschnitt match in VIEW_LtgParameter. A query error is reported and
    ''' turned into 0.0, while a missing row gets the NaN fallback, so the two outcomes stay
    ''' distinct.
    ''' </summary>
    Public Function GetTempFaktorR(ByVal BauartID As String, ByVal Querschnitt As Double) As Double
        Dim SQL As String

        Try
            SQL = "Select TempFaktorR From VIEW_LtgParameter Where BauartID = " & SqlText(BauartID) & " and  Querschnitt =" & Querschnitt.ToString.Replace(",", ".")
            Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, Double.NaN))
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Builds one Strombelastbarkeit for each distinct (Querschnitt, Imax30) pair of a single
    ''' refVA, each from the same refVA, bauart and betriebsart arguments. There is no ORDER BY, so
    ''' the list order is whatever the database delivers. Errors give Nothing rather than an empty
    ''' list.
    ''' </summary>
    Public Function GetStrombelastbarkeiten(ByVal refVA As RefVerlegeart, ByVal bauart As LeitungsBauart, ByVal betriebsart As Betriebsart) As List(Of Strombelastbarkeit)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            ' bauart supplies three of the five keys through the IDs of its Isomaterial,
            ' Leitungsart and Leitermaterial. refVA.ID is quoted as text, while the other keys are
            ' plain numbers.
            SQL = "SELECT DISTINCT Querschnitt, Imax30 FROM VIEW_Strombelastbarkeit WHERE RefVAID = " & SqlText(refVA.ID) & " AND IsoMaterialID = " & bauart.Isomaterial.ID & " AND LeitungsartID = " & bauart.Leitungsart.ID & " AND LeiterMaterialID = " & bauart.Leitermaterial.ID & " AND BetriebsartID = " & betriebsart.ID
            DBReader = DB.GetDataReader(SQL, Me.ParameterLand)

            Dim strombelastbarkeiten As New List(Of Strombelastbarkeit)
            While DBReader.Read()
                Dim querschnitt As Double = clsDatabase.DoubleAuslesen(DBReader, 0).Value
                Dim imax30 As Double = clsDatabase.DoubleAuslesen(DBReader, 1).Value
                strombelastbarkeiten.Add(New Strombelastbarkeit(refVA, bauart, betriebsart, querschnitt, imax30))
            End While

            Return (strombelastbarkeiten)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works like the overload above but across every RefVAID. For each row, the extra column is
    ''' turned back into an object by KabelReferenz.RefVerlegeart.
    ''' </summary>
    Public Function GetStrombelastbarkeiten(ByVal bauart As LeitungsBauart, ByVal betriebsart As Betriebsart) As List(Of Strombelastbarkeit)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            SQL = "SELECT DISTINCT RefVAID, Querschnitt, Imax30 FROM VIEW_Strombelastbarkeit WHERE IsoMaterialID = " & bauart.Isomaterial.ID & " AND LeitungsartID = " & bauart.Leitungsart.ID & " AND LeiterMaterialID = " & bauart.Leitermaterial.ID & " AND BetriebsartID = " & betriebsart.ID
            DBReader = DB.GetDataReader(SQL, Me.ParameterLand)

            Dim strombelastbarkeiten As New List(Of Strombelastbarkeit)
            While DBReader.Read()
                Dim refVAID As String = clsDatabase.StringAuslesen(DBReader, 0, "")
                Dim querschnitt As Double = clsDatabase.DoubleAuslesen(DBReader, 1).Value
                Dim imax30 As Double = clsDatabase.DoubleAuslesen(DBReader, 2).Value
                strombelastbarkeiten.Add(New Strombelastbarkeit(KabelReferenz.RefVerlegeart(refVAID), bauart, betriebsart, querschnitt, imax30))
            End While

            Return (strombelastbarkeiten)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The WHERE text filters only on IsoMaterialID and TempUmg. The country and BezugsTemp are
    ''' passed as the two positional parameters below, in a list of their own, because the shared
    ''' ParameterLand holds only the country.
    ''' </summary>
    Public Function GetTempFaktor(ByVal UmgebTemp As Integer, ByVal IsoMatID As Integer, ByVal BezugsTemp As Integer) As Double
        Dim SQL As String

        Try
            SQL = "Select TempFaktor From VIEW_Tempfaktoren2 Where IsoMaterialID = " & IsoMatID & " And TempUmg = " & UmgebTemp
            Dim TempParameterListe As New clsDatabase.clsParameterListe()
            ' OLE DB parameters are matched by position, so ParamLand must stay before
            ' ParamBezugstemp.
            TempParameterListe.Add("ParamLand", OleDbType.Char, 255, Me._Land)
            TempParameterListe.Add("ParamBezugstemp", OleDb.OleDbType.Integer, BezugsTemp)
            Return (Me.DB.SelectDouble(SQL, TempParameterListe, Double.NaN))
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return Double.NaN
        End Try
    End Function

    Public Function GetHaufFaktor(ByVal RefVAID As String, ByVal AnordnungsID As String, ByVal AnzStromkreise As Integer) As Double
        Dim SQL As String

        Try
            ' AnordnungsID is quoted by SqlText, so AnordnungID is compared as text. An
            ' arrangement 3 must arrive as "3", which matches the '3' that GetHaeufFaktoren
            ' writes.
            SQL = "Select Faktor From VIEW_Haeufungsfaktoren Where RefVAID = " & SqlText(RefVAID) & " And AnordnungID = " & SqlText(AnordnungsID) & " And Stromkreise = " & AnzStromkreise
            Return (Me.DB.SelectDouble(SQL, Me.ParameterLand, Double.NaN))
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Returns every TempUmg/TempFaktor row of one material for the BezugsTemp passed as
    ''' ParamBezugstemp. Each Temperaturfaktor takes IsoMatID and BezugsTemp from the arguments, not
    ''' from the row.
    ''' </summary>
    Public Function GetTempFaktoren(ByVal IsoMatID As Integer, ByVal BezugsTemp As Integer) As List(Of Temperaturfaktor)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            SQL = "SELECT TempFaktorID, TempUmg, TempFaktor FROM VIEW_Tempfaktoren2 WHERE IsoMaterialID = " & IsoMatID
            Dim TempParameterListe As New clsDatabase.clsParameterListe()
            TempParameterListe.Add("ParamLand", OleDbType.Char, 255, Me._Land)
            TempParameterListe.Add("ParamBezugstemp", OleDb.OleDbType.Integer, BezugsTemp)

            DBReader = DB.GetDataReader(SQL, TempParameterListe)

            Dim liTempfaktoren As New List(Of Temperaturfaktor)
            While DBReader.Read()
                ' Columns are read by name here, so reordering the SELECT list does not break the
                ' loop.
                Dim tempFaktorID As Integer = clsDatabase.IntegerAuslesen(DBReader, "TempFaktorID").Value
                Dim tempUmg As Integer = clsDatabase.IntegerAuslesen(DBReader, "TempUmg").Value
                Dim tempFaktor As Double = clsDatabase.DoubleAuslesen(DBReader, "TempFaktor").Value
                liTempfaktoren.Add(New Temperaturfaktor(tempFaktorID, IsoMatID, BezugsTemp, tempUmg, tempFaktor))
            End While

            Return (liTempfaktoren)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    Public Function GetHaeufFaktoren(ByVal refVA As RefVerlegeart, ByVal anordnung As Anordnung) As List(Of Haeufungsfaktor)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            ' The Integer ID is placed between single quotes, giving AnordnungID = '3' for ID 3.
            ' This is the same text comparison that GetHaufFaktor makes.
            SQL = "SELECT Stromkreise, Faktor FROM VIEW_Haeufungsfaktoren WHERE RefVAID = " & SqlText(refVA.ID) & " AND AnordnungID = '" & anordnung.ID.ToString & "'"
            Dim TempParameterListe As New clsDatabase.clsParameterListe()
            TempParameterListe.Add("ParamLand", OleDbType.Char, 255, Me._Land)

            DBReader = DB.GetDataReader(SQL, TempParameterListe)

            Dim liFaktoren As New List(Of Haeufungsfaktor)
            While DBReader.Read()
                Dim stromkreise As Integer = clsDatabase.IntegerAuslesen(DBReader, "Stromkreise").Value
                Dim faktor As Double = clsDatabase.DoubleAuslesen(DBReader, "Faktor").Value
                liFaktoren.Add(New Haeufungsfaktor(refVA, anordnung, stromkreise, faktor))
            End While

            Return (liFaktoren)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return Nothing
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' One VIEW_BauartPhysik row held as a value type, filled field by field by BauartenListe.
    ''' </summary>
    Structure stcBauart
        Private _bauartID As String
        Private _bezeichnung As String
        Private _erlaeuterung As String
        Private _bemessungspannung As Double
        Private _Idealtyp As Boolean

        Public Property BauartID As String
            Get
                Return _bauartID
            End Get
            Set(value As String)
                _bauartID = value
            End Set
        End Property

        Public Property Bezeichnung As String
            Get
                Return _bezeichnung
            End Get
            Set(value As String)
                _bezeichnung = value
            End Set
        End Property

        Public Property Erlaeuterung As String
            Get
                Return _erlaeuterung
            End Get
            Set(value As String)
                _erlaeuterung = value
            End Set
        End Property

        Public Property Bemessungspannung As Double
            Get
                Return _bemessungspannung
            End Get
            Set(value As Double)
                _bemessungspannung = value
            End Set
        End Property

        Public Property Idealtyp As Boolean
            Get
                Return _Idealtyp
            End Get
            Set(value As Boolean)
                _Idealtyp = value
            End Set
        End Property
    End Structure

    ''' <summary>Reads single cable types from database for given configuration.</summary>
    Public Function BauartenListe(ByVal IsoMaterialID As Short, ByVal LeitungsArtID As Short, ByVal BetriebasrtID As Short, ByVal RefVAID As String, ByRef Bauarten As Collection(Of stcBauart)) As Boolean
        ' Success is reported through the Boolean result, and rows arrive through the ByRef
        ' Bauarten, which is created if Nothing or emptied first. No match gives True with an
        ' empty collection. After a failure, the collection can still hold the rows read before
        ' the error.
        Dim DBReader As OleDbDataReader
        Dim SQL As String
        Dim Bauart As stcBauart

        Try
            Dim TempParameterListe As New clsDatabase.clsParameterListe()

            ' The SELECT has no WHERE clause; the configuration is passed only as the five
            ' positional parameters added below, so their order must not change.
            SQL = "Select BauartID, BauartBez, BauartErl, BauartU, Idealtyp from VIEW_BauartPhysik"

            'Wenn Collection als Referenzübergaben diese gleich löschen
            If (Bauarten Is Nothing) Then
                Bauarten = New Collection(Of stcBauart)
            Else
                Bauarten.Clear()
            End If

            TempParameterListe.Add("LeitungsartParam", OleDb.OleDbType.Integer, LeitungsArtID)
            TempParameterListe.Add("IsoMaterialParam", OleDb.OleDbType.Integer, IsoMaterialID)
            TempParameterListe.Add("BetriebsartParam", OleDb.OleDbType.Integer, BetriebasrtID)
            TempParameterListe.Add("RefVAParam", OleDb.OleDbType.Char, 10, RefVAID)
            TempParameterListe.Add("ParamLand", OleDbType.Char, 255, Me._Land)

            DBReader = DB.GetDataReader(SQL, TempParameterListe)

            While DBReader.Read()
                Bauart.BauartID = clsDatabase.StringAuslesen(DBReader, 0, "")
                Bauart.Bezeichnung = clsDatabase.StringAuslesen(DBReader, 1, "")
                Bauart.Erlaeuterung = clsDatabase.StringAuslesen(DBReader, 2, "")
                Bauart.Bemessungspannung = clsDatabase.DoubleAuslesen(DBReader, 3).Value
                Bauart.Idealtyp = clsDatabase.BooleanAuslesen(DBReader, 4).Value
                ' Add stores a copy of the structure, so overwriting its fields for the next row
                ' leaves earlier entries unchanged.
                Bauarten.Add(Bauart)
            End While

            Return (True)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return (False)
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Per-cross-section values of one BauartID. GetQuerschnittParameter fills Querschnitt, Rstrich
    ''' and Xstrich and leaves Materialbeiwert at its default of 0.
    ''' </summary>
    Structure stcQuerschnitt
        Private _querschnitt As Double
        Private _rstrich As Double
        Private _xstrich As Double
        Private _materialbeiwert As Double

        Public Property Querschnitt As Double
            Get
                Return _querschnitt
            End Get
            Set(value As Double)
                _querschnitt = value
            End Set
        End Property

        Public Property Rstrich As Double
            Get
                Return _rstrich
            End Get
            Set(value As Double)
                _rstrich = value
            End Set
        End Property

        Public Property Xstrich As Double
            Get
                Return _xstrich
            End Get
            Set(value As Double)
                _xstrich = value
            End Set
        End Property

        Public Property Materialbeiwert As Double
            Get
                Return _materialbeiwert
            End Get
            Set(value As Double)
                _materialbeiwert = value
            End Set
        End Property
    End Structure

    Public Function GetQuerschnittParameter(BauartID As String) As List(Of stcQuerschnitt)
        Dim DBReader As OleDbDataReader
        Dim SQL As String

        Try
            ' DISTINCT with ORDER BY gives one entry per differing (Querschnitt, Rstrich, Xstrich)
            ' triple, in ascending cross-section order. A cross-section stored with two different
            ' value pairs would therefore appear twice.
            SQL = "Select distinct Querschnitt, Rstrich, Xstrich from VIEW_LtgParameter Where BauartID=" & SqlText(BauartID) & " Order by Querschnitt"
            Dim TempParameterListe As New clsDatabase.clsParameterListe()
            TempParameterListe.Add("ParamLand", OleDb.OleDbType.Char, 255, Me._Land)

            Dim Params As New List(Of stcQuerschnitt)

            DBReader = DB.GetDataReader(SQL, TempParameterListe)

            While DBReader.Read()
                Dim Param As stcQuerschnitt = New stcQuerschnitt
                With Param
                    .Querschnitt = clsDatabase.DoubleAuslesen(DBReader, 0).Value
                    .Rstrich = clsDatabase.DoubleAuslesen(DBReader, 1).Value
                    .Xstrich = clsDatabase.DoubleAuslesen(DBReader, 2).Value

                    Params.Add(Param)
                End With

            End While

            Return (Params)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return (Nothing)
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>Reads all arrangement types that are existing for the configured cable technology.</summary>
    Public Function GetAnordnungen(ByVal refVAID As String) As List(Of Anordnung)
        ' Filtering is passed only as parameters, in this order: the country, refVAID, and
        ' ParamKombiFaktor fixed at False. Each Anordnung also keeps the refVAID it was read for.
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try

            SQL = "Select AnordnungID, Erlaeuterung from VIEW_Anordnungen2"
            Dim TempParameterListe As New clsDatabase.clsParameterListe()
            TempParameterListe.Add("ParamLand", OleDb.OleDbType.Char, 255, Me._Land)
            TempParameterListe.Add("ParamRefVAID", OleDb.OleDbType.Char, 255, refVAID)
            TempParameterListe.Add("ParamKombiFaktor", OleDb.OleDbType.Boolean, False)

            DBReader = DB.GetDataReader(SQL, TempParameterListe)

            Dim anordnungen As New List(Of Anordnung)
            While DBReader.Read()
                Dim id As String = clsDatabase.StringAuslesen(DBReader, 0, "")
                Dim erlaeuterung As String = clsDatabase.StringAuslesen(DBReader, 1, "")
                ' AnordnungID is read as text and parsed. A single non-numeric value such as "3a"
                ' makes Integer.Parse throw, and the whole call then returns Nothing.
                anordnungen.Add(New Anordnung(Integer.Parse(id), erlaeuterung, refVAID))
            End While

            Return (anordnungen)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return (Nothing)
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>Liest alle Anzahl Stromkreise der angeforderten Anordnung aus.</summary>
    Public Function GetAnzahlStromkreise(anordnungID As Integer) As List(Of Integer)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            ' Only AnordnungID is filtered, so the counts come from every RefVAID of the
            ' arrangement. DISTINCT removes repeats, but there is no ORDER BY, so the order is not
            ' fixed.
            SQL = "Select DISTINCT Stromkreise FROM VIEW_Haeufungsfaktoren WHERE AnordnungID = '" & anordnungID.ToString & "'"
            Dim TempParameterListe As New clsDatabase.clsParameterListe()
            TempParameterListe.Add("ParamLand", OleDb.OleDbType.Char, 255, Me._Land)

            DBReader = DB.GetDataReader(SQL, TempParameterListe)

            Dim anzStromkreise As New List(Of Integer)
            While DBReader.Read()
                ' Each value passes through CStr and Integer.Parse, so a stored 4 becomes 4, while
                ' a non-numeric value makes the whole list Nothing.
                anzStromkreise.Add(Integer.Parse(CStr(DBReader(0))))
            End While

            Return (anzStromkreise)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return (Nothing)
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    ''' <summary>Reads list of all leading cross-sections that are avaliable for the given cable type.</summary>
    Public Function GetZulaessigeQuerschnitte(Optional LeitungBauartID As String = Nothing) As List(Of String)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            ' Reads the LtgParameter table directly rather than a view, uses no parameters, and
            ' takes only rows not marked Inaktiv. Omitting LeitungBauartID lists the
            ' cross-sections of every BauartID; otherwise the ID is trimmed before quoting.
            SQL = "SELECT DISTINCT Querschnitt From LtgParameter Where Inaktiv = False"
            If LeitungBauartID IsNot Nothing Then
                SQL &= " AND BauartID = " & SqlText(Trim(LeitungBauartID))
            End If
            SQL &= " ORDER By Querschnitt ASC"

            DBReader = DB.GetDataReader(SQL)
            Dim querschnitte As New List(Of String)
            While DBReader.Read()
                ' Sorting happens in the database on the numeric column, and the values become
                ' strings only afterwards, so the list keeps that order.
                querschnitte.Add(clsDatabase.DoubleAuslesen(DBReader, 0).ToString)
            End While

            Return (querschnitte)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return (Nothing)
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function

    Public Function GetUmgebungstemperaturen() As List(Of String)
        Dim SQL As String
        Dim DBReader As OleDbDataReader

        Try
            ' Reads the distinct TempUmgID values from the TempUmg table in ascending order and
            ' returns them as strings. Like GetZulaessigeQuerschnitte, it uses no parameter list,
            ' and a failure yields Nothing.
            SQL = "SELECT DISTINCT TempUmgID FROM TempUmg ORDER BY TempUmgID ASC"
            DBReader = DB.GetDataReader(SQL)

            Dim liUmgTemps As New List(Of String)
            While DBReader.Read()
                liUmgTemps.Add(clsDatabase.IntegerAuslesen(DBReader, 0).ToString)
            End While

            Return (liUmgTemps)
        Catch ex As Exception
            Call AppError.Message(ex, SQL, False)
            Return (Nothing)
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try
    End Function
End Class
