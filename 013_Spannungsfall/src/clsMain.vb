' Shared state for this module: the cross-section service, the network diagram (Netzbild) and the
' input data. UpdateSystem is the single recalculation entry point, reached by the setters of
' impedances, fuses and consumers. It runs only while UpdateEnabled is True. Errors from Init and
' UpdateSystem are reported through SyviNor.AppError.Message rather than passed on.
Imports System.Windows.Media

Public Class clsMain

    Public Shared Netzbild As Netzbild
    Public Shared QuerschnittService As Querschnitte.clsQuerschnitteService
    Public Shared Eingabedaten As Spannungsfall.clsEingabedaten
    Public Shared SpgfallErgebnis As Integer
    Private Shared _UpdateEnabled As Boolean
    Public Shared vPhase As String

    Public Shared Property UpdateEnabled() As Boolean
        Get
            Return _UpdateEnabled
        End Get
        Set(ByVal value As Boolean)
            _UpdateEnabled = value
        End Set
    End Property

    Public Shared Sub Init()
        Try
            ' The service is created first because clsEingabedaten.Init builds its impedances from
            ' clsMain.QuerschnittService.
            QuerschnittService = New Querschnitte.clsQuerschnitteService
            Netzbild = New Spannungsfall.Netzbild
            Eingabedaten = New Spannungsfall.clsEingabedaten
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public Shared Sub UpdateSystem()
        Try
            If UpdateEnabled Then
                ' The data is refreshed before the calculation starts, so the calculation works on
                ' the current inputs.
                Netzbild.RefreshData()
                Netzbild.BerechnungStarten()
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public Shared Function GetImage(ByVal ImageName As String) As ImageSource
        Try
            Return clsControlTools.GetImageSpannungsfall(ImageName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
