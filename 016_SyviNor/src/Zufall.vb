''' <summary>
''' Zufallszahlen aus einer gemeinsamen Quelle.
''' </summary>
Public Class Zufall

    Private Shared ReadOnly _Rnd As New Random

    ''' <summary>Ganze Zufallszahl von Min bis Max, beide eingeschlossen.</summary>
    Public Shared Function IRnd(ByVal Min As Integer, ByVal Max As Integer) As Integer
        SyncLock _Rnd
            Return _Rnd.Next(Min, Max + 1)
        End SyncLock
    End Function

End Class
