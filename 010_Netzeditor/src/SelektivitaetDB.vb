' Holds a SyviNor.clsDatabase connection and checks via VIEW_Selektiv whether the IKgrenz value
' for the NSO and VSO code/current pairs reaches Imax. Open must run before Pruefen; Close may be
' called more than once.
Imports System.Data.OleDb


Public Class SelektivitaetDB
    Private DB As SyviNor.clsDatabase

    Sub New()

    End Sub

    Public Function Open(ByVal SelektivitaetDatenbankName As String,
                         ByVal Gruppendatei As String,
                         ByVal Benutzer As String,
                         ByVal Passwort As String,
                         Optional ByVal ReadOnlyModus As Boolean = True) As Boolean

        DB = New SyviNor.clsDatabase
        Return DB.Open(SelektivitaetDatenbankName, Gruppendatei, Benutzer, Passwort, ReadOnlyModus, False)
    End Function

    Public Sub Close()
        If DB IsNot Nothing Then
            DB.Close()
            DB = Nothing
        End If
    End Sub


    Public Function Pruefen(ByVal Ch_NSO As String, ByVal In_NSO As Double, ByVal Ch_VSO As String, ByVal In_VSO As Double, ByVal Imax As Double) As Boolean
        Dim sql As String = ""

        Try
            Dim IKgrenz As Boolean = False
            Dim PL As New SyviNor.clsDatabase.clsParameterListe
            PL.Add("NSOCh", OleDbType.Char, 16, Ch_NSO)
            PL.Add("NSOIn", OleDbType.Double, In_NSO)
            PL.Add("VSOCh", OleDbType.Char, 16, Ch_VSO)
            PL.Add("VSOIn", OleDbType.Double, In_VSO)
            sql = "SELECT IKgrenz from VIEW_Selektiv"
            Dim IK As Double = DB.SelectDouble(sql, PL, -1)
            ' A value equal to Imax already counts as reaching it.
            If IK >= Imax Then IKgrenz = True

            Return IKgrenz
        Catch ex As Exception
            ' Errors are reported with the SQL text and yield False, indistinguishable from a
            ' value below Imax.
            Call SyviNor.AppError.Message(ex, sql, False)
            Return False
        End Try
    End Function


End Class
