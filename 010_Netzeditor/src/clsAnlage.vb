' Holds one installation record that lives as a Projekt row tagged ModulID 'SPGFALL' and is linked
' to a SpgFall row, whose SpgFallID is kept in AnlagenID. Shared functions move instances between
' the database and memory: they read the list or a single record, insert and update the Projekt
' row, resolve the linked SpgFall key, and delete the rows keyed by either ID from the listed
' tables. InsertAnlage fills ProjektID, and the reads and updates all select by that key. Instance
' members mark import warnings and hints for deletion after asking the user, and the answer can be
' remembered for the rest of this instance's life.
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports System.Windows
Imports SyviNor
Imports InstromKernel
Imports InstromKernel.Anwendung
Imports Verbraucher
Imports Schutz
Imports Kabel
''' <summary>
''' Errors in the shared database functions are reported through AppError.Message and returned as
''' False or -1 instead of being thrown.
''' </summary>
Public Class clsAnlage

    ' ProjektID = Projekt-Tabelle
    ' AnlagenID = SpgFall-Tabelle
    Private _Gewerbe As Boolean
    ''' <summary>
    ''' Key of the Projekt row; it stays 0 until InsertAnlage reads back the new key or a loader
    ''' sets it.
    ''' </summary>
    Private _ProjektID As Integer = 0
    ''' <summary>
    ''' Key of the linked SpgFall row; 0 marks an unsaved record for IstNeu, while GetAnlagenID
    ''' yields -1 when no SpgFall row exists.
    ''' </summary>
    Private _AnlagenID As Integer = 0

	''' <summary>
	''' Remembered answer to the import-entry question; DeleteImportEintraege uses it only while
	''' KeineImportRueckfrage is set.
	''' </summary>
	Private ImportEintraegeLoeschen As Boolean = False
	''' <summary>
	''' Once set, DeleteImportEintraege stops asking and applies ImportEintraegeLoeschen to every
	''' later object edited through this instance.
	''' </summary>
	Private KeineImportRueckfrage As Boolean = False

    ''' <summary>
    ''' Each new instance starts from the defaults of Vorgaben, so AnlagenID is 0 and IstNeu is
    ''' True.
    ''' </summary>
    Public Sub New()
        
        ' Vorgabewerte setzen
        Vorgaben(Me)

    End Sub

#Region "Properties ..."

    Public Enum enmSortierNach
        Bezeichnung
        ZuletztGespeichert
    End Enum

    ''' <summary>
    ''' Stored as an integer in column VDE_Neu. VDE_1997_01 is 0 and VDE_2007_06 is 1, which matches
    ''' the readers mapping 0 to the older rule and anything else to the newer one.
    ''' </summary>
    Public Enum enmVDE_100
        VDE_1997_01
        VDE_2007_06
        ''' <summary>Die ältere Fassung (Regel "VDE_alt").</summary>
        VDE_2008_06 = VDE_1997_01
    End Enum
    Public Property VDE_100() As enmVDE_100
    Public Property VDE_298() As enmVDE_298
	Public Property Bezeichnung() As String
	Public Property Anwender() As String
	Public Property Kommentar() As String
	Public Property geprueft() As String
	Public Property Norm() As String
	Public Property Ursprung() As String
	Public Property Gespeichert() As DateTime
	Public Property Ersatz() As String
	Public Property Erstellt() As DateTime
	''' <summary>
	''' The three revision blocks (Zustand, Aenderung, Datum, Name), numbered 1 to 3, map to
	''' database columns with the suffixes _0 to _2, so Zustand1 is stored as Zustand_0.
	''' </summary>
	Public Property Zustand1() As String
	Public Property Aenderung1() As String
	Public Property Datum1() As String
	Public Property Name1() As String
	Public Property Zustand2() As String
	Public Property Aenderung2() As String
	Public Property Datum2() As String
	Public Property Name2() As String
	Public Property Zustand3() As String
	Public Property Aenderung3() As String
	Public Property Datum3() As String
	Public Property Name3() As String

	'Quelldaten von Projekt importieren, wenn gewünscht
	Public Property ImportQuelleProjekt() As String
	Public Property ImportQuelleVerteiler() As String

	''' <summary>
	''' This class never removes import log entries. DeleteImportEintraege only sets their Loeschen
	''' flag, and the counting functions treat Nothing as an empty list.
	''' </summary>
	Public Property ImportWarnungen() As ObservableCollection(Of clsProtokollEintrag)
	Public Property ImportHinweise() As ObservableCollection(Of clsProtokollEintrag)

    Public Property ProjektID() As Integer
        Get
            Return _ProjektID
        End Get
        Set(ByVal Value As Integer)
            _ProjektID = Value
        End Set
    End Property

    Public Property AnlagenID() As Integer
        Get
            Return _AnlagenID
        End Get
        Set(ByVal Value As Integer)
            _AnlagenID = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: a record from AnlagenListe whose project has no SpgFall row gets AnlagenID -1, so
    ''' it does not count as new.
    ''' </summary>
    Public ReadOnly Property IstNeu() As Boolean
        Get
            Return _AnlagenID = 0
        End Get
    End Property

    ''' <summary>
    ''' In the basis version the setter ignores every value, so Gewerbe keeps its earlier state,
    ''' which is False for a fresh instance.
    ''' </summary>
    Public Property Gewerbe() As Boolean
        Get
            Gewerbe = _Gewerbe
        End Get
        Set(ByVal Value As Boolean)
            If IstBasisversion = False Then _Gewerbe = Value
        End Set
    End Property

    Public ReadOnly Property Typ() As String
        Get
            ' Yields "G" when Gewerbe is set and "W" otherwise; IIf returns an Object, which is
            ' converted to String on return.
            Typ = IIf(Gewerbe = True, "G", "W")
        End Get
    End Property

	''' <summary>
	''' Only VDE_1997_01 gives the 1997-01 text. VDE_2008_06 shares its value 0, so it also yields
	''' 1997-01, and VDE_2007_06 yields 2007-06.
	''' </summary>
	Public ReadOnly Property VDE_100_Norm() As String
		Get
			If VDE_100 = enmVDE_100.VDE_1997_01 Then
				Return String.Format("VDE {0}", "0100-410: 1997-01")
			Else
				Return String.Format("VDE {0}", "0100-410: 2007-06")
			End If
		End Get
	End Property

	Public ReadOnly Property VDE_298_Norm() As String
		Get
			' Only VDE_2013_06 gives the 2013-06 text; every other value falls back to 2003-08.
			If VDE_298 = enmVDE_298.VDE_2013_06 Then
				Return String.Format("VDE {0}", "0298-4: 2013-06")
			Else
				Return String.Format("VDE {0}", "0298-4: 2003-08")
			End If
		End Get
	End Property

#End Region

#Region "Funktionen und Subs ..."

    ''' <summary>
    ''' Resets an instance to defaults: empty texts, no dates, AnlagenID 0 and the newer norm rules.
    ''' ProjektID, the import sources and the import log collections are left as they are, so
    ''' calling it on a loaded record keeps its Projekt key.
    ''' </summary>
    Public Shared Sub Vorgaben(ByVal Anlage As clsAnlage)

        Anlage.AnlagenID = 0
        Anlage.Anwender = ""
        Anlage.Bezeichnung = ""
        Anlage.Erstellt = Nothing
        Anlage.Gespeichert = Nothing
        ' The record is commercial by default only outside the basis version; inside it, the
        ' setter drops the value anyway.
        Anlage.Gewerbe = Not IstBasisversion
        Anlage.Kommentar = ""
        Anlage.VDE_100 = enmVDE_100.VDE_2007_06
        Anlage.VDE_298 = enmVDE_298.VDE_2013_06
        Anlage.geprueft = ""
        Anlage.Norm = ""
        Anlage.Ursprung = ""
        Anlage.Ersatz = ""
        Anlage.Zustand1 = ""
        Anlage.Zustand2 = ""
        Anlage.Zustand3 = ""
        Anlage.Aenderung1 = ""
        Anlage.Aenderung2 = ""
        Anlage.Aenderung3 = ""
        Anlage.Datum1 = ""
        Anlage.Datum2 = ""
        Anlage.Datum3 = ""
        Anlage.Name1 = ""
        Anlage.Name2 = ""
        Anlage.Name3 = ""

    End Sub

    ''' <summary>
    ''' Clears Anlagen and refills it with one new instance per SPGFALL row in Projekt, ordered by
    ''' name ascending or by last save descending. Each instance also gets its SpgFall key through a
    ''' separate GetAnlagenID query per row. On an error the list may hold the rows read so far, and
    ''' the result is False.
    ''' </summary>
    Public Shared Function AnlagenListe(ByVal DB As clsDatabase, ByVal _
      AktuelleAnlage As clsAnlage, ByVal Anlagen As List(Of clsAnlage), ByVal _
          SortiertNach As clsAnlage.enmSortierNach) As Boolean
        ' Liefert eine Liste aller Projekte, die im Projektverzeichnis vorhanden sind
        Dim OrderBy As String = ""
		Dim Reader As OleDbDataReader
		Dim SqlString As String
        Dim Anlage As clsAnlage
        Dim AnlagenID As Integer

        Select Case SortiertNach
            Case enmSortierNach.Bezeichnung
                OrderBy = "Bezeichnung ASC"
            Case enmSortierNach.ZuletztGespeichert
                OrderBy = "ZuletztGespeichert DESC"
        End Select
        Reader = Nothing
        SqlString = "Select * From Projekt Where ModulID='SPGFALL' order by " & OrderBy
        Try

            Anlagen.Clear()
            Reader = DB.GetDataReader(SqlString)
            Do While Reader.Read
                ' The ProjektID column becomes the instance's ProjektID; the SpgFall key is
                ' resolved separately at the end of the With block.
                AnlagenID = clsDatabase.IntegerAuslesen(Reader, "ProjektID").Value
                Anlage = New clsAnlage
                With Anlage
                    .ProjektID = AnlagenID
                    .Erstellt = clsDatabase.DateTimeAuslesen(Reader, "Erstellt").Value
                    .Bezeichnung = clsDatabase.StringAuslesen(Reader, "Bezeichnung")
                    .Kommentar = clsDatabase.StringAuslesen(Reader, "Kommentar")
                    .geprueft = clsDatabase.StringAuslesen(Reader, "Geprueft")
                    .Norm = clsDatabase.StringAuslesen(Reader, "Norm")
                    .Ursprung = clsDatabase.StringAuslesen(Reader, "Ursprung")
                    .Ersatz = clsDatabase.StringAuslesen(Reader, "Ersatz")
                    .Anwender = clsDatabase.StringAuslesen(Reader, "Anwender")
                    .Gespeichert = clsDatabase.DateTimeAuslesen(Reader, "zuletztGespeichert").Value
                    ' False is passed as the fallback here, unlike LeseAnlage, which takes the
                    ' Value of the Gewerbebau column directly.
                    .Gewerbe = clsDatabase.BooleanAuslesen(Reader, "Gewerbebau", False)
                    ' A VDE_Neu of 0 selects the older rule and any other value the newer one. The
                    ' same mapping is repeated in LeseAnlage and must match what UpdateAnlage
                    ' writes.
                    If clsDatabase.IntegerAuslesen(Reader, "VDE_Neu", 0) = 0 Then
                        .VDE_100 = enmVDE_100.VDE_1997_01
                    Else
                        .VDE_100 = enmVDE_100.VDE_2007_06
                    End If
                    If clsDatabase.IntegerAuslesen(Reader, "VDE_298", 0) = 0 Then
                        .VDE_298 = enmVDE_298.VDE_2003_08
                    Else
                        .VDE_298 = enmVDE_298.VDE_2013_06
                    End If
                    .Zustand1 = clsDatabase.StringAuslesen(Reader, "Zustand_0")
                    .Zustand2 = clsDatabase.StringAuslesen(Reader, "Zustand_1")
                    .Zustand3 = clsDatabase.StringAuslesen(Reader, "Zustand_2")
                    .Aenderung1 = clsDatabase.StringAuslesen(Reader, "Aenderung_0")
                    .Aenderung2 = clsDatabase.StringAuslesen(Reader, "Aenderung_1")
                    .Aenderung3 = clsDatabase.StringAuslesen(Reader, "Aenderung_2")
                    .Datum1 = clsDatabase.StringAuslesen(Reader, "Datum_0")
                    .Datum2 = clsDatabase.StringAuslesen(Reader, "Datum_1")
                    .Datum3 = clsDatabase.StringAuslesen(Reader, "Datum_2")
                    .Name1 = clsDatabase.StringAuslesen(Reader, "Name_0")
                    .Name2 = clsDatabase.StringAuslesen(Reader, "Name_1")
                    .Name3 = clsDatabase.StringAuslesen(Reader, "Name_2")
					.ImportQuelleProjekt = clsDatabase.StringAuslesen(Reader, "ImportQuelleProjekt")
					.ImportQuelleVerteiler = clsDatabase.StringAuslesen(Reader, "ImportQuelleVerteiler")
					' A project without a SpgFall row gets -1 here, which DeleteAnlage treats as
					' no SpgFall rows to remove.
					.AnlagenID = GetAnlagenID(DB, .ProjektID)
				End With
				Anlagen.Add(Anlage)
			Loop
			Return True
        Catch ex As Exception
            AppError.Message(ex, SqlString)
            Return False
        Finally
            ' The reader is closed on every path, including after an exception.
            If Reader IsNot Nothing Then Reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Reloads the fields of Anlage from its Projekt row, selected by Anlage.ProjektID; AnlagenID
    ''' is not refreshed. When no row matches, Anlage keeps its values and the result is still True.
    ''' </summary>
    Public Shared Function LeseAnlage(ByVal DB As clsDatabase, ByVal _
                        Anlage As clsAnlage) As Boolean

        Dim Reader As OleDbDataReader = Nothing
		Dim SqlString As String = ("Select * From Projekt Where ModulID='SPGFALL' and ProjektID=" & Anlage.ProjektID)
		Try
			Reader = DB.GetDataReader(SqlString)
			If Reader.Read Then
				With Anlage
					.Erstellt = clsDatabase.DateTimeAuslesen(Reader, "Erstellt").Value
					.Bezeichnung = clsDatabase.StringAuslesen(Reader, "Bezeichnung")
					.Kommentar = clsDatabase.StringAuslesen(Reader, "Kommentar")
					.geprueft = clsDatabase.StringAuslesen(Reader, "Geprueft")
					.Norm = clsDatabase.StringAuslesen(Reader, "Norm")
					.Ursprung = clsDatabase.StringAuslesen(Reader, "Ursprung")
					.Ersatz = clsDatabase.StringAuslesen(Reader, "Ersatz")
					.Anwender = clsDatabase.StringAuslesen(Reader, "Anwender")
					.Gespeichert = clsDatabase.DateTimeAuslesen(Reader, "zuletztGespeichert").Value
					.Gewerbe = clsDatabase.BooleanAuslesen(Reader, "Gewerbebau").Value
					If clsDatabase.IntegerAuslesen(Reader, "VDE_Neu", 0) = 0 Then
						.VDE_100 = enmVDE_100.VDE_1997_01
					Else
						.VDE_100 = enmVDE_100.VDE_2007_06
					End If
					If clsDatabase.IntegerAuslesen(Reader, "VDE_298", 0) = 0 Then
						.VDE_298 = enmVDE_298.VDE_2003_08
					Else
						.VDE_298 = enmVDE_298.VDE_2013_06
					End If
					.Zustand1 = clsDatabase.StringAuslesen(Reader, "Zustand_0")
					.Zustand2 = clsDatabase.StringAuslesen(Reader, "Zustand_1")
					.Zustand3 = clsDatabase.StringAuslesen(Reader, "Zustand_2")
					.Aenderung1 = clsDatabase.StringAuslesen(Reader, "Aenderung_0")
					.Aenderung2 = clsDatabase.StringAuslesen(Reader, "Aenderung_1")
					.Aenderung3 = clsDatabase.StringAuslesen(Reader, "Aenderung_2")
					.Datum1 = clsDatabase.StringAuslesen(Reader, "Datum_0")
					.Datum2 = clsDatabase.StringAuslesen(Reader, "Datum_1")
					.Datum3 = clsDatabase.StringAuslesen(Reader, "Datum_2")
					.Name1 = clsDatabase.StringAuslesen(Reader, "Name_0")
					.Name2 = clsDatabase.StringAuslesen(Reader, "Name_1")
					.Name3 = clsDatabase.StringAuslesen(Reader, "Name_2")
					.ImportQuelleProjekt = clsDatabase.StringAuslesen(Reader, "ImportQuelleProjekt")
					.ImportQuelleVerteiler = clsDatabase.StringAuslesen(Reader, "ImportQuelleVerteiler")
				End With
			End If

			' After a successful read, the result is False only when Gewerbe is set while
			' IstBasisversion holds.
			If Anlage.Gewerbe And IstBasisversion Then
				Return False
			Else
				Return True
			End If
		Catch ex As Exception
			AppError.Message(ex, SqlString)
			Return False
		Finally
			If Reader IsNot Nothing Then Reader.Close()
		End Try

	End Function

	''' <summary>
	''' Counts the Objekt rows of the SpgFall given by Anlage.AnlagenID that have the given ClassID,
	''' which is sent as its integer value. AnzahlElemente is -1 until the count is read, so it
	''' stays -1 when the query throws.
	''' </summary>
	Public Shared Function LeseAnzahlElemente(ByVal DB As clsDatabase, ByRef Anlage As clsAnlage, ByVal ClassID As clsDef.enmClassID, ByRef AnzahlElemente As Integer) As Boolean

		Dim Reader As OleDbDataReader = Nothing
		Dim SqlString As String = "Select count(*) From Objekt Where SpgFallID=" & Anlage.AnlagenID & " and ClassID=" & CInt(ClassID)
		AnzahlElemente = -1
		Try
			Reader = DB.GetDataReader(SqlString)
			If Reader.Read Then
				AnzahlElemente = clsDatabase.IntegerAuslesen(Reader, 0, 0)
			End If
			Return True
		Catch ex As Exception
			AppError.Message(ex, SqlString)
			Return False
		Finally
			If Reader IsNot Nothing Then Reader.Close()
		End Try

	End Function

	''' <summary>
	''' Writes every editable field back to the Projekt row with Anlage.ProjektID and stamps
	''' ZuletztGespeichert with the current time. Erstellt and ModulID are not changed, and
	''' Anlage.Gespeichert is not updated in memory. The result is True only when at least one row
	''' changed, so a ProjektID that matches no row yields False.
	''' </summary>
	Public Shared Function UpdateAnlage(ByVal DB As clsDatabase, ByVal Anlage As clsAnlage) As Boolean

		Dim SqlString As String = ""

		Try

			Dim PL As New clsDatabase.clsParameterListe
			With Anlage
				PL.Add("Bezeichnung", OleDbType.Char, 255, .Bezeichnung)
				PL.Add("Kommentar", OleDbType.Char, 255, .Kommentar)
				PL.Add("Geprueft", OleDbType.Char, 50, .geprueft)
				PL.Add("Norm", OleDbType.Char, 50, .Norm)
				PL.Add("Ursprung", OleDbType.Char, 50, .Ursprung)
				PL.Add("Ersatz", OleDbType.Char, 50, .Ersatz)
				PL.Add("Anwender", OleDbType.Char, 50, .Anwender)
				PL.Add("ZuletztGespeichert", OleDbType.Date, Now)
				PL.Add("Gewerbebau", OleDbType.Boolean, .Gewerbe)
				' The enum's integer value is stored; the readers decode 0 as the older rule and
				' any other value as the newer one.
				PL.Add("VDE_Neu", OleDbType.Integer, CInt(.VDE_100))
				PL.Add("VDE_298", OleDbType.Integer, CInt(.VDE_298))
				PL.Add("Zustand_0", OleDbType.Char, 50, .Zustand1)
				PL.Add("Zustand_1", OleDbType.Char, 50, .Zustand2)
				PL.Add("Zustand_2", OleDbType.Char, 50, .Zustand3)
				PL.Add("Aenderung_0", OleDbType.Char, 50, .Aenderung1)
				PL.Add("Aenderung_1", OleDbType.Char, 50, .Aenderung2)
				PL.Add("Aenderung_2", OleDbType.Char, 50, .Aenderung3)
				PL.Add("Datum_0", OleDbType.Char, 50, .Datum1)
				PL.Add("Datum_1", OleDbType.Char, 50, .Datum2)
				PL.Add("Datum_2", OleDbType.Char, 50, .Datum3)
				PL.Add("Name_0", OleDbType.Char, 50, .Name1)
				PL.Add("Name_1", OleDbType.Char, 50, .Name2)
				PL.Add("Name_2", OleDbType.Char, 50, .Name3)
				PL.Add("ImportQuelleProjekt", OleDbType.Char, 255, .ImportQuelleProjekt)
				PL.Add("ImportQuelleVerteiler", OleDbType.Char, 255, .ImportQuelleVerteiler)
				Return DB.Update("Projekt", "ProjektID = " & .ProjektID, PL) > 0
			End With
		Catch ex As Exception
			AppError.Message(ex, SqlString)
			Return False
		End Try
	End Function

	''' <summary>
	''' A lighter save that refreshes only ZuletztGespeichert and the Gewerbe flag and leaves all
	''' other columns of the Projekt row as they are.
	''' </summary>
	Public Shared Function UpdateAnlage2(ByVal DB As clsDatabase, ByVal Anlage As clsAnlage) As Boolean

		Dim SqlString As String = ""

		Try

			Dim PL As New clsDatabase.clsParameterListe
			With Anlage
				PL.Add("ZuletztGespeichert", OleDbType.Date, Now)
				PL.Add("Gewerbebau", OleDbType.Boolean, .Gewerbe)
				Return DB.Update("Projekt", "ProjektID = " & .ProjektID, PL) > 0
			End With
		Catch ex As Exception
			AppError.Message(ex, SqlString)
			Return False
		End Try
	End Function

	''' <summary>
	''' Inserts a new Projekt row tagged ModulID 'SPGFALL', the tag that AnlagenListe and LeseAnlage
	''' filter on, then stores the new key in Anlage.ProjektID. AnlagenID is left untouched, and no
	''' SpgFall row is created here.
	''' </summary>
	Public Shared Function InsertAnlage(ByVal DB As clsDatabase, ByRef Anlage As clsAnlage) As Boolean

		Dim SqlString As String = ""

		Try

			Dim PL As New clsDatabase.clsParameterListe
			Dim Datum As DateTime = Now
			With Anlage
				PL.Add("ModulID", "SPGFALL")
				PL.Add("Erstellt", .Erstellt)
				PL.Add("Bezeichnung", OleDbType.Char, 255, .Bezeichnung)
				PL.Add("Kommentar", OleDbType.Char, 255, .Kommentar)
				PL.Add("Geprueft", OleDbType.Char, 50, .geprueft)
				PL.Add("Norm", OleDbType.Char, 50, .Norm)
				PL.Add("Ursprung", OleDbType.Char, 50, .Ursprung)
				PL.Add("Ersatz", OleDbType.Char, 50, .Ersatz)
				PL.Add("Anwender", OleDbType.Char, 50, .Anwender)
				PL.Add("ZuletztGespeichert", OleDbType.Date, Now)
				PL.Add("Gewerbebau", OleDbType.Boolean, .Gewerbe)
				PL.Add("VDE_Neu", OleDbType.Integer, CInt(.VDE_100))
				PL.Add("VDE_298", OleDbType.Integer, CInt(.VDE_298))
				PL.Add("Geprueft", OleDbType.Char, 50, .geprueft)
				PL.Add("Norm", OleDbType.Char, 50, .Norm)
				PL.Add("Ursprung", OleDbType.Char, 50, .Ursprung)
				PL.Add("Ersatz", OleDbType.Char, 50, .Ersatz)
				PL.Add("Zustand_0", OleDbType.Char, 50, .Zustand1)
				PL.Add("Zustand_1", OleDbType.Char, 50, .Zustand2)
				PL.Add("Zustand_2", OleDbType.Char, 50, .Zustand3)
				PL.Add("Aenderung_0", OleDbType.Char, 50, .Aenderung1)
				PL.Add("Aenderung_1", OleDbType.Char, 50, .Aenderung2)
				PL.Add("Aenderung_2", OleDbType.Char, 50, .Aenderung3)
				PL.Add("Datum_0", OleDbType.Char, 50, .Datum1)
				PL.Add("Datum_1", OleDbType.Char, 50, .Datum2)
				PL.Add("Datum_2", OleDbType.Char, 50, .Datum3)
				PL.Add("Name_0", OleDbType.Char, 50, .Name1)
				PL.Add("Name_1", OleDbType.Char, 50, .Name2)
				PL.Add("Name_2", OleDbType.Char, 50, .Name3)
				PL.Add("ImportQuelleProjekt", OleDbType.Char, 255, .ImportQuelleProjekt)
				PL.Add("ImportQuelleVerteiler", OleDbType.Char, 255, .ImportQuelleVerteiler)
				If DB.Insert("Projekt", PL) > 0 Then
					' The new key is read back as the largest ProjektID in Projekt. SqlString is
					' set first, so an error in this step is reported with this query.
					SqlString = "select Max([ProjektID]) from Projekt"
					.ProjektID = CInt(DB.ExecuteScalar(SqlString))
					Return True
				Else
					Return False
				End If
			End With
		Catch ex As Exception
			AppError.Message(ex, SqlString)
			Return False
		End Try
	End Function

	''' <summary>
	''' Removes a record in two steps: first the rows with SpgFallID = AnlagenID from the listed
	''' tables, then the rows with ProjektID from Stueckliste, Projekt and ImportProtokoll. A
	''' negative ID skips its step. For example, AnlagenID -1 from GetAnlagenID with ProjektID 5
	''' deletes only from the three ProjektID tables, for key 5.
	''' </summary>
	Public Shared Function DeleteAnlage(ByVal DB As clsDatabase, ByVal ProjektID As Integer, ByVal AnlagenID As Integer) As Boolean
		Try
			Dim OK As Boolean = True
			Dim Where As String

			If AnlagenID >= 0 Then
				Where = " SpgFallID = " & AnlagenID
				' A delete that removes no rows still counts as success, because only a negative
				' result fails. AndAlso stops at the first failing table and leaves the later
				' tables untouched.
				OK = (DB.Delete("Objekt", Where) >= 0 AndAlso
					DB.Delete("Verschaltung", Where) >= 0 AndAlso
					DB.Delete("Verbindung", Where) >= 0 AndAlso
					DB.Delete("Verbraucher", Where) >= 0 AndAlso
					DB.Delete("Leitung", Where) >= 0 AndAlso
					DB.Delete("Schalter", Where) >= 0 AndAlso
					DB.Delete("Zaehler", Where) >= 0 AndAlso
					DB.Delete("Zweig", Where) >= 0 AndAlso
					DB.Delete("Sicherung", Where) >= 0 AndAlso
					DB.Delete("Motorschutz", Where) >= 0 AndAlso
					DB.Delete("Leistungsschalter", Where) >= 0 AndAlso
					DB.Delete("Klemme", Where) >= 0 AndAlso
					DB.Delete("Zweigobjekt", Where) >= 0 AndAlso
					DB.Delete("Baustromverteiler", Where) >= 0 AndAlso
					DB.Delete("SpgFall", Where) >= 0 AndAlso
					DB.Delete("VAPObjekt", Where) >= 0 AndAlso
					DB.Delete("VerteilerPlan", Where) >= 0)
			End If

			If ProjektID >= 0 Then
				Where = " ProjektID = " & ProjektID
				' OK is checked first, so the Projekt row is kept when any SpgFall table failed.
				OK = OK AndAlso
					DB.Delete("Stueckliste", Where) >= 0 AndAlso
					DB.Delete("Projekt", Where) >= 0 AndAlso
					DB.Delete("ImportProtokoll", Where) >= 0
			End If
			Return OK
		Catch ex As Exception
			AppError.Message(ex)
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns the SpgFallID of the first SpgFall row linked to the project, or -1 when none exists
	''' or the query fails.
	''' </summary>
	Public Shared Function GetAnlagenID(ByVal DB As clsDatabase, _
									 ByVal ProjektID As Integer) As Integer

		Dim Reader As OleDbDataReader = Nothing
		Dim SqlString As String = "Select SpgFallID From SpgFall"
		Try
			SqlString = SqlString & " Where ProjektID = " & ProjektID
			Reader = DB.GetDataReader(SqlString)
			If Reader.Read Then
				GetAnlagenID = CInt(Reader.GetValue(0))
			Else
				GetAnlagenID = -1
			End If
		Catch ex As Exception
			AppError.Message(ex, SqlString)
			Return -1
		Finally
			If Reader IsNot Nothing Then Reader.Close()
		End Try

	End Function

	''' <summary>
	''' Finds the not-yet-flagged import warnings for this object or its Zweig, and the
	''' not-yet-flagged import hints for this object, and sets Loeschen on them once deletion is
	''' confirmed. Entries are only flagged, never removed, so the indices collected before the
	''' question still point at the same entries when they are flagged.
	''' </summary>
	Sub DeleteImportEintraege(ByVal Objekt As clsObjekt)
		'Sucht doppelte Import-Warnungen und Warnungen zu einem Objekt, i.d.R. diese löschen.
		Dim idx As Integer
		Dim WarnungenListe As List(Of Integer)
		Dim HinweiseListe As List(Of Integer)

		Dim ZweigId As Integer = -1
		' Without a Zweig the ID stays -1, so warnings are then matched by the object's own ID.
		If Objekt.Zweig IsNot Nothing Then ZweigId = Objekt.Zweig.ID

		'Warnungen
		If Me.ImportWarnungen IsNot Nothing Then
			WarnungenListe = New List(Of Integer)
			For idx = 0 To Me.ImportWarnungen.Count - 1
				If Me.ImportWarnungen(idx).ObjektId = Objekt.ID OrElse Me.ImportWarnungen(idx).ObjektId = ZweigId Then
					If Not Me.ImportWarnungen(idx).Loeschen Then
						WarnungenListe.Add(idx)
					End If
				End If
			Next
		End If

		'Hinweise
		If Me.ImportHinweise IsNot Nothing Then
			HinweiseListe = New List(Of Integer)
			For idx = 0 To Me.ImportHinweise.Count - 1
				' Unlike warnings, hints match only the object's own ID, not its Zweig.
				If Me.ImportHinweise(idx).ObjektId = Objekt.ID AndAlso Not Me.ImportHinweise(idx).Loeschen Then
					HinweiseListe.Add(idx)
				End If
			Next
		End If

		'Nachfragen...
		If (WarnungenListe IsNot Nothing AndAlso WarnungenListe.Count > 0) OrElse (HinweiseListe IsNot Nothing AndAlso HinweiseListe.Count > 0) Then
			Dim DoDelete As Boolean = False
			' With a remembered choice the dialog is skipped, and DoDelete takes the stored
			' answer.
			If Me.KeineImportRueckfrage Then
				DoDelete = Me.ImportEintraegeLoeschen
			Else
				' KeineImportRueckfrage is passed along with the checkbox text and read again
				' after the call. If it is then set, the Yes or No answer is stored so later calls
				' reuse it. Any other result leaves DoDelete False and stores nothing.
				Select Case InstromKernel.Anwendung.Rueckfrage(String.Format(InstromKernel.Anwendung.Translate("Sollen die Import-Warnungen bzw. -Hinweise für diese Objekt ({0}) gelöscht werden?"), Objekt.ClassName), InstromKernel.Anwendung.Translate("Gleiche Antwort anwenden, wenn andere Elemente dieser Anlage editiert werden."), Me.KeineImportRueckfrage, "", Nothing)
					Case MessageBoxResult.Yes
						DoDelete = True
						If Me.KeineImportRueckfrage Then Me.ImportEintraegeLoeschen = True
					Case MessageBoxResult.No
						If Me.KeineImportRueckfrage Then Me.ImportEintraegeLoeschen = False
				End Select
			End If

			If DoDelete Then
				If WarnungenListe IsNot Nothing Then
					For Each idx In WarnungenListe
						Me.ImportWarnungen(idx).Loeschen = True
					Next
				End If

				If HinweiseListe IsNot Nothing Then
					For Each idx In HinweiseListe
						Me.ImportHinweise(idx).Loeschen = True
					Next
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Counts all hints, including those flagged Loeschen; returns 0 when the collection is
	''' Nothing.
	''' </summary>
	Function AnzahlImportHinweise() As Integer
		Dim anz As Integer = 0
		If Me.ImportHinweise IsNot Nothing Then anz += Me.ImportHinweise.Count
		Return anz
	End Function

	''' <summary>
	''' Counts all warnings, including those flagged Loeschen; returns 0 when the collection is
	''' Nothing.
	''' </summary>
	Function AnzahlImportWarnungen() As Integer
		Dim anz As Integer = 0
		If Me.ImportWarnungen IsNot Nothing Then anz += Me.ImportWarnungen.Count
		Return anz
	End Function

	''' <summary>
	''' Counts the entries flagged for deletion across both collections; for example, 2 flagged
	''' warnings and 1 flagged hint give 3.
	''' </summary>
	Function AnzahlLoeschenImportEintrage() As Integer
		Dim anz As Integer = 0
		If Me.ImportWarnungen IsNot Nothing Then
			For Each PE As clsProtokollEintrag In Me.ImportWarnungen
				If PE.Loeschen Then anz += 1
			Next
		End If
		If Me.ImportHinweise IsNot Nothing Then
			For Each PE As clsProtokollEintrag In Me.ImportHinweise
				If PE.Loeschen Then anz += 1
			Next
		End If
		Return anz
	End Function

#End Region

End Class
