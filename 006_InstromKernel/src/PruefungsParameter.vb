''' <summary>
''' Decides per method name whether a check runs, using two persisted settings lists:
''' KeinePruefungListe switches checks off and PruefungListe switches them on. Pruefen looks at the
''' off list first, so a name found in both lists yields False. When the name is in neither list, or
''' a list is Nothing, the caller's default is returned. SetPruefen moves the name into the
''' requested list and out of the other one, creating a missing list if needed. It writes back only
''' the lists that changed and saves the settings only when something changed. Names are matched
''' with StringCollection.Contains, which compares exactly, including case.
''' </summary>
Public Class PruefungsParameter

    Public Shared Function Pruefen(Methode As String, Pruefen_default As Boolean) As Boolean
        Dim KeinePruefungListe As System.Collections.Specialized.StringCollection = My.Settings.KeinePruefungListe
        Dim PruefungListe As System.Collections.Specialized.StringCollection = My.Settings.PruefungListe

        If Not KeinePruefungListe Is Nothing AndAlso KeinePruefungListe.Contains(Methode) Then
            Return False
        ElseIf Not PruefungListe Is Nothing AndAlso PruefungListe.Contains(Methode) Then
            Return True
        Else
            Return Pruefen_default
        End If
    End Function

    Public Shared Sub SetPruefen(Methode As String, Pruefen As Boolean)
        Try
            Dim KeinePruefungListe As System.Collections.Specialized.StringCollection = My.Settings.KeinePruefungListe
            Dim PruefungListe As System.Collections.Specialized.StringCollection = My.Settings.PruefungListe
            Dim KeinePruefungListe_changed As Boolean = False
            Dim PruefungListe_changed As Boolean = False

            If Pruefen Then
                If Not KeinePruefungListe Is Nothing AndAlso KeinePruefungListe.Contains(Methode) Then
                    KeinePruefungListe.Remove(Methode)
                    KeinePruefungListe_changed = True
                End If
                If PruefungListe Is Nothing Then PruefungListe = New System.Collections.Specialized.StringCollection
                If Not PruefungListe.Contains(Methode) Then
                    PruefungListe.Add(Methode)
                    PruefungListe_changed = True
                End If
            Else
                If Not PruefungListe Is Nothing AndAlso PruefungListe.Contains(Methode) Then
                    PruefungListe.Remove(Methode)
                    PruefungListe_changed = True
                End If
                If KeinePruefungListe Is Nothing Then KeinePruefungListe = New System.Collections.Specialized.StringCollection
                If Not KeinePruefungListe.Contains(Methode) Then
                    KeinePruefungListe.Add(Methode)
                    KeinePruefungListe_changed = True
                End If
            End If

            If KeinePruefungListe_changed Then My.Settings.KeinePruefungListe = KeinePruefungListe
            If PruefungListe_changed Then My.Settings.PruefungListe = PruefungListe

            If KeinePruefungListe_changed OrElse PruefungListe_changed Then My.Settings.Save()

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub


End Class
