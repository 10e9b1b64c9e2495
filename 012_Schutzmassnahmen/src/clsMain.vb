' Holds the pages, input data, evaluation and network model in shared fields and drives
' recalculation. Init creates them all. UpdateSystem then recomputes, evaluates and refreshes both
' info bars and the network picture, in that order. Errors are reported through AppError instead
' of being propagated.
Option Explicit On
Option Strict On

Imports SyviNor
Imports Schutz

Public Class clsMain
    Public Shared NetzBildPage As NetzBildPage
    Public Shared WirkungsbereichPage As WirkungsbereichPage
    Public Shared QuerschnittService As Querschnitte.clsQuerschnitteService
    Public Shared Eingabedaten As clsEingabedaten
    Public Shared Auswertung As clsAuswertung
    Public Shared ESB As clsESB

    Public Shared Sub Init()
        Try

            QuerschnittService = New Querschnitte.clsQuerschnitteService
            NetzBildPage = New NetzBildPage
            WirkungsbereichPage = New WirkungsbereichPage
            Eingabedaten = New clsEingabedaten
            Auswertung = New clsAuswertung
            ESB = New clsESB(InstromKernel.Anwendung.Resources)
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Public Shared Property UpdateEnabled As Boolean

    Public Shared Sub UpdateSystem()
        Try
            ' UpdateEnabled defaults to False, so nothing recalculates until it is switched on.
            If UpdateEnabled Then
                ' Berechnung must run before Auswertung and the refreshes, because those read its
                ' results.
                ESB.Berechnung()
                Auswertung.Auswertung(Eingabedaten, ESB)

                NetzBildPage.InfoLeiste.RefreshData(ESB, Auswertung)
                WirkungsbereichPage.InfoLeiste.RefreshData(ESB, Auswertung)

                NetzBildPage.RefreshData()

            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Public Shared Function GetImage(ImageName As String) As System.Windows.Media.ImageSource
        Try
            Return KFI.clsControlTools.GetImageSchutzmassnahmen(ImageName)
        Catch ex As Exception
            ' Any failure yields Nothing instead of an exception.
            Return Nothing
        End Try
    End Function
End Class
