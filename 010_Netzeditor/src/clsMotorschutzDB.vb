' Reads the device catalogue from a separate database into simple data objects. The constructor
' opens the connection once, and MotorschutzListe maps each row of VIEW_Motorschutz to a
' clsMotorschutzDS in MotorschutzID order.
Imports SyviNor

Public Class clsMotorschutzDB

    Private DB As clsDatabase

    Public Sub New(MotorschutzDBName As String, Gruppendatei As String, Benutzer As String, Passwort As String, Land As String)

        DB = New clsDatabase
        DB.Open(MotorschutzDBName, Gruppendatei, Benutzer, Passwort, True, False)

    End Sub

    ''' <summary>
    ''' Row object. Einstellwert_verh keeps the raw ratio but returns it rounded to 4 significant
    ''' digits.
    ''' </summary>
    Public Class clsMotorschutzDS

        Private _Einstellwert_verh As Double

        Public Property ID As Integer
        Public Property Klasse As String
        Public Property Einstellwert_max As Double
        Public Property Einstellwert_verh As Double
            Get
                Return clsTools.ZahlSignifikant(_Einstellwert_verh, 4)
            End Get
            Set(value As Double)
                _Einstellwert_verh = value
            End Set
        End Property
        Public Property Kurzschlussausloesung As Double
        Public Property Einstellwert_min As Double
        Public Property Schaltvermoegen As Double
        Public Property Kurzschlussschutz As Boolean

    End Class

    ''' <summary>
    ''' Returns the full list, which is empty if the view has no rows. After any error it reports
    ''' the exception with the SQL text and returns Nothing, so callers must check for Nothing.
    ''' </summary>
    Public Function MotorschutzListe() As List(Of clsMotorschutzDS)

        Dim Reader As OleDb.OleDbDataReader = Nothing
        Dim Sql As String = ""
        Dim obj As clsMotorschutzDS
        Dim tmp As New List(Of clsMotorschutzDS)

        Try

            Sql = "SELECT * FROM VIEW_Motorschutz order by MotorschutzID"

            Reader = DB.GetDataReader(Sql)

            While Reader.Read()
                obj = New clsMotorschutzDS

                With obj
                    ' Columns map to properties, e.g. Imax_A to Einstellwert_max, ImaxzuImin to
                    ' the ratio and IggzuImax to the release factor.
                    .ID = clsDatabase.IntegerAuslesen(Reader, "MotorschutzID")
                    .Einstellwert_min = clsDatabase.DoubleAuslesen(Reader, "Imin_A")
                    .Klasse = clsDatabase.StringAuslesen(Reader, "Klasse", "")
                    .Einstellwert_max = clsDatabase.DoubleAuslesen(Reader, "Imax_A")
                    .Einstellwert_verh = clsDatabase.DoubleAuslesen(Reader, "ImaxzuImin")
                    .Kurzschlussausloesung = clsDatabase.DoubleAuslesen(Reader, "IggzuImax")
                    .Schaltvermoegen = clsDatabase.DoubleAuslesen(Reader, "Icu_kA")
                    .Kurzschlussschutz = clsDatabase.BooleanAuslesen(Reader, "MagAusloesung")
                End With

                tmp.Add(obj)

            End While

            Return tmp

        Catch ex As Exception
            AppError.Message(ex, Sql, False)

            Return Nothing

        Finally
            ' The reader is closed in every case, including after an exception.
            If Reader IsNot Nothing Then Reader.Close()

        End Try

    End Function

End Class
