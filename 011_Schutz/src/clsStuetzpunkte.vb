Imports System.Data.OleDb

Public Class clsStuetzpunkte

    ''' <summary>
    ''' Both dictionaries are Nothing until HoleStuetzpunkte runs, and the Kennlinie methods need
    ''' them loaded.
    ''' </summary>
    Private Stuetzpunkte_min_normiert As Dictionary(Of Integer, List(Of stcStuetzpunkt))
    Private Stuetzpunkte_max_normiert As Dictionary(Of Integer, List(Of stcStuetzpunkt))

    Public Function Init(db As SyviNor.clsDatabase, TypenListe As String) As Boolean
        Try
            Return HoleStuetzpunkte(db, TypenListe)
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Public Function Kennlinie_min(KennlinieID As Integer, Nennstrombezug As Boolean, IBemessung As Double) As List(Of stcStuetzpunkt)
        Dim L As List(Of stcStuetzpunkt) = Nothing
        If Stuetzpunkte_min_normiert.TryGetValue(KennlinieID, L) Then
            If Nennstrombezug Then
                Dim S As stcStuetzpunkt
                Dim Lk As New List(Of stcStuetzpunkt)
                For Each St As stcStuetzpunkt In L
                    S = St
                    S.I *= IBemessung
                    Lk.Add(S)
                Next
                Return Lk
            Else
                Return L
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses the same lookup and scaling as Kennlinie_min, applied to the TMAX points.
    ''' </summary>
    Public Function Kennlinie_max(KennlinieID As Integer, Nennstrombezug As Boolean, IBemessung As Double) As List(Of stcStuetzpunkt)
        Dim L As List(Of stcStuetzpunkt) = Nothing
        If Stuetzpunkte_max_normiert.TryGetValue(KennlinieID, L) Then
            If Nennstrombezug Then
                Dim S As stcStuetzpunkt
                Dim Lk As New List(Of stcStuetzpunkt)
                For Each St As stcStuetzpunkt In L
                    S = St
                    S.I *= IBemessung
                    Lk.Add(S)
                Next
                Return Lk
            Else
                Return L
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' KennlinieID is text in Sicherung. CInt turns "17" back into the key 17 and throws if the
    ''' text is not numeric.
    ''' </summary>
    Public Function Kennlinie_min(S As Sicherung) As List(Of stcStuetzpunkt)
        Return Kennlinie_min(CInt(S.KennlinieID), S.Nennstrombezug, S.IBemessung)
    End Function

    Public Function Kennlinie_max(S As Sicherung) As List(Of stcStuetzpunkt)
        Return Kennlinie_max(CInt(S.KennlinieID), S.Nennstrombezug, S.IBemessung)
    End Function

    ''' <summary>
    ''' Baut WHERE-Condition für Typenliste
    ''' </summary>
    Private Function GetTypenWhere(ByVal Typenliste As String) As String
        ' Always returns a clause, even for an empty list, so SelectStuetzpunkte adds it only when
        ' Typenliste is non-empty. Quotes are doubled as in clsSchutzService.
        Dim TL As String()
        Dim wsT As String = ""

        TL = Split(Typenliste, ",")
        For i As Integer = 0 To UBound(TL)
            wsT &= ("'" & Replace(Trim(TL(i)), "'", "''") & "'")
            If i < UBound(TL) Then wsT &= ","
        Next
        Return "SCHALTGERAETEID in (" & wsT & ")"
    End Function

    Public Function HoleStuetzpunkte(db As SyviNor.clsDatabase, Typenliste As String) As Boolean

        ' TMAX is read only if TMIN succeeded. A failure here leaves the max dictionary as it was
        ' after any earlier load.
        If Not SelectStuetzpunkte(db, Typenliste, "TMIN", Stuetzpunkte_min_normiert) Then Return False
        If Not SelectStuetzpunkte(db, Typenliste, "TMAX", Stuetzpunkte_max_normiert) Then Return False

        Return True
    End Function

    Public Function SelectStuetzpunkte(db As SyviNor.clsDatabase, Typenliste As String, T_Feldname As String,
                                       ByRef Stuetzpunkte As Dictionary(Of Integer, List(Of stcStuetzpunkt))) As Boolean
        Dim Sql As String = Nothing
        Dim SqlSelect As String = "KENNLINIEID, I, " & T_Feldname
        ' Only rows with a value in the chosen time column are read, so one curve can have
        ' different numbers of points in the two dictionaries.
        Dim SqlWhere As String = " Where not (" & T_Feldname & " is NULL)"
        Dim SqlOrder As String = " order by KENNLINIEID, I, " & T_Feldname & " desc"
        Dim dr As OleDbDataReader = Nothing

        Try
            If Not String.IsNullOrEmpty(Typenliste) Then SqlWhere &= " and " & GetTypenWhere(Typenliste)

            Sql = "Select distinct " & SqlSelect & " From View_schStuetzpunkte" & SqlWhere & SqlOrder

            dr = db.GetDataReader(Sql)

            Dim StP As stcStuetzpunkt
            Dim KennlinieID As Integer
            Dim KennlinID_Lst As List(Of stcStuetzpunkt) = Nothing

            ' Assigned through the ByRef parameter, this replaces the field that HoleStuetzpunkte
            ' passed in.
            Stuetzpunkte = New Dictionary(Of Integer, List(Of stcStuetzpunkt))

            While dr.Read
                KennlinieID = SyviNor.clsDatabase.IntegerAuslesen(dr, 0).Value
                StP.I = SyviNor.clsDatabase.DoubleAuslesen(dr, 1, 0.0)
                StP.t = SyviNor.clsDatabase.DoubleAuslesen(dr, 2)

                If Stuetzpunkte.TryGetValue(KennlinieID, KennlinID_Lst) Then
                    KennlinID_Lst.Add(StP)
                Else
                    KennlinID_Lst = New List(Of stcStuetzpunkt)
                    KennlinID_Lst.Add(StP)
                    Stuetzpunkte.Add(KennlinieID, KennlinID_Lst)
                End If
            End While

            Return True

        Catch ex As Exception
            SyviNor.AppError.Message(ex, Sql, False)
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Function

End Class
