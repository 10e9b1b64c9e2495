' Reads and writes a project's cover-sheet data, stored in the table Deckblatt, through the
' clsDatabase wrapper. LeseDeckblatt copies the first row into an instance the caller supplies.
' UpdateDeckblatt writes the text fields plus creation and save dates taken from a clsAnlage, and
' falls back to an insert when the update touches no row. UpdateDeckblattBearbeitung only stamps
' the edit date. All three catch every exception, hand it to Message and return False rather than
' throwing.
Imports SyviNor.clsDatabase
Imports SyviNor.AppError
Imports SyviNor

Public Class clsDeckblatt
    Public Auftraggeber1 As String
    Public Auftraggeber2 As String

    Public Projektname As String
    Public Projektnummer As String
    Public Installationsort As String
    Public Verantwortlich As String
    Public ProjektBearbeiter As String

    Public Hersteller1 As String
    Public Hersteller2 As String

    Public AnlagenBez As String

    Public DatumErstellung As String
    Public DatumBearbeitung As String

    ''' <summary>
    ''' Only the members of Deckblatt are assigned, so the caller must pass an existing instance. If
    ''' a row is found and Deckblatt is Nothing, the resulting exception is caught and the function
    ''' returns False.
    ''' </summary>
    Public Shared Function LeseDeckblatt(ByVal DB As clsDatabase, ByRef Deckblatt As clsDeckblatt) As Boolean

        Const SQLQuery As String = "Select Kunde1,Kunde2,ProjektName,Projektnr,InstallationsOrt,Verantwortlich,ProjektBearbeiter,Hersteller1,Hersteller2,AnlagenBez,DatumErstellung, DatumBearbeitung From Deckblatt"

        Dim Reader As OleDb.OleDbDataReader = Nothing

        Try
            Reader = DB.GetDataReader(SQLQuery)

            ' Only the first row is read; an empty table leaves the instance unchanged and still
            ' returns True.
            If Reader.Read Then

                With Deckblatt
                    .Auftraggeber1 = StringAuslesen(Reader, "Kunde1")
                    .Auftraggeber2 = StringAuslesen(Reader, "Kunde2")
                    .Projektname = StringAuslesen(Reader, "ProjektName")
                    .Projektnummer = StringAuslesen(Reader, "Projektnr")
                    .Installationsort = StringAuslesen(Reader, "InstallationsOrt")
                    .Verantwortlich = StringAuslesen(Reader, "Verantwortlich")
                    .ProjektBearbeiter = StringAuslesen(Reader, "ProjektBearbeiter")

                    .Hersteller1 = StringAuslesen(Reader, "Hersteller1")
                    .Hersteller2 = StringAuslesen(Reader, "Hersteller2")

                    .AnlagenBez = StringAuslesen(Reader, "AnlagenBez")

                    .DatumErstellung = CStr(DateTimeAuslesen(Reader, "DatumErstellung").Value)
                    .DatumBearbeitung = CStr(DateTimeAuslesen(Reader, "DatumBearbeitung").Value)
                End With
            End If

            Return True

        Catch ex As Exception
            Message(ex)
            Return False
        Finally
            ' Runs on success and on failure; the Nothing check covers GetDataReader throwing
            ' before Reader was assigned.
            If Reader IsNot Nothing Then Reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' ProjektBearbeiter and AnlagenBez are not in the parameter list, so this method leaves those
    ''' columns as they are stored.
    ''' </summary>
    Public Shared Function UpdateDeckblatt(ByVal DB As clsDatabase, ByVal Deckblatt As clsDeckblatt, ByVal Anlage As clsAnlage) As Boolean

        Try
            Dim ParameterListe As New clsDatabase.clsParameterListe

            With Deckblatt
                ParameterListe.Add("Kunde1", OleDb.OleDbType.Char, 100, .Auftraggeber1)
                ParameterListe.Add("Kunde2", OleDb.OleDbType.Char, 255, .Auftraggeber2)

                ParameterListe.Add("Hersteller1", OleDb.OleDbType.Char, 100, .Hersteller1)
                ParameterListe.Add("Hersteller2", OleDb.OleDbType.Char, 255, .Hersteller2)

                ParameterListe.Add("ProjektName", OleDb.OleDbType.Char, 100, .Projektname)
                ParameterListe.Add("Projektnr", OleDb.OleDbType.Char, 100, .Projektnummer)
                ParameterListe.Add("InstallationsOrt", OleDb.OleDbType.Char, 255, .Installationsort)
                ParameterListe.Add("Verantwortlich", OleDb.OleDbType.Char, 100, .Verantwortlich)
            End With

            With Anlage
                ParameterListe.Add("DatumErstellung", .Erstellt)
                ParameterListe.Add("DatumBearbeitung", .Gespeichert)
            End With

            Dim count As Integer = DB.Update("Deckblatt", "", ParameterListe)

            ' When no row was updated, the table is taken to have no cover-sheet row yet, so one
            ' is inserted; success then requires exactly one inserted row.
            If count <= 0 Then
                Return DB.Insert("Deckblatt", ParameterListe) = 1
            Else
                Return True
            End If

        Catch ex As Exception
            Message(ex)
            Return False
        End Try

    End Function

    Public Shared Function UpdateDeckblattBearbeitung(ByVal DB As clsDatabase) As Boolean

        Try
            Dim ParameterListe As New clsDatabase.clsParameterListe

            ParameterListe.Add("DatumBearbeitung", Now)

            Dim count As Integer = DB.Update("Deckblatt", "", ParameterListe)

            ' Unlike UpdateDeckblatt there is no insert fallback, so without an existing row the
            ' result is False.
            Return (count > 0)

        Catch ex As Exception
            Message(ex)
            Return False
        End Try

    End Function
End Class
