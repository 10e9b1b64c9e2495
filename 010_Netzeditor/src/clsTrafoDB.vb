' Reads transformer rows from the view VIEW_NSTrafos into typed objects. The constructor opens a
' clsDatabase connection with the given database file, group file and credentials. TrafoListe then
' runs one query over that connection and maps each row into a clsTrafo.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports System.Data.OleDb

Public Class clsTrafoDB
    Private DB As clsDatabase

    ''' <summary>
    ''' Holds one row of the view, with each property filled from the column of the same name.
    ''' </summary>
    Public Class clsTrafo
        Public Property Sr_kVA As Double
        Public Property Us_V As Double
        Public Property uk_proz As Double
        Public Property PCu_kW As Double
        Public Property [Default] As Boolean
    End Class
    Public Sub New(ByVal TrafoDBName As String, ByVal Gruppendatei As String, ByVal Benutzer As String, _
                   ByVal Passwort As String, ByVal Land As String)
        DB = New clsDatabase
        DB.Open( _
            TrafoDBName, _
            Gruppendatei, Benutzer, Passwort, True, False _
            )
    End Sub

    Public Function TrafoListe() As List(Of clsTrafo)

        Dim DataReader As OleDbDataReader = Nothing

        Dim MySQL As String = ""
        Dim NsTrafo As clsTrafoDB.clsTrafo
        Dim Liste As List(Of clsTrafo) = New List(Of clsTrafo)

        Try
            MySQL = "SELECT * FROM VIEW_NSTrafos"
            DataReader = DB.GetDataReader(MySQL)

            While DataReader.Read
                NsTrafo = New clsTrafo
                With NsTrafo
                    .Sr_kVA = clsDatabase.DoubleAuslesen(DataReader, "Sr_kVA").Value
                    .Us_V = clsDatabase.DoubleAuslesen(DataReader, "Us_V").Value
                    .uk_proz = clsDatabase.DoubleAuslesen(DataReader, "uk_proz").Value
                    .PCu_kW = clsDatabase.DoubleAuslesen(DataReader, "PCu_kW").Value
                    .Default = clsDatabase.BooleanAuslesen(DataReader, "Default").Value
                End With
                Liste.Add(NsTrafo)
            End While
            ' An empty view gives an empty list.
            Return Liste
        Catch ex As Exception
            AppError.Message(ex, MySQL)
            ' On failure the SQL text is reported and the method returns Nothing rather than an
            ' empty list, so callers must test for Nothing.
            Return Nothing
        Finally
            ' Closes the reader on both the success path and the failure path.
            If DataReader IsNot Nothing Then DataReader.Close()
        End Try
    End Function

End Class
