' Assigns and checks equipment identifiers (BMK) for the distribution objects of a network. After
' the user confirms, GenerateAllBMKs clears every identifier and then assigns each one in
' traversal order. Each new number comes from counting identifiers that are already assigned and
' share the same plant prefix and type abbreviation. GenerateBMKFor and CountSameBMK do this
' counting through the shared _bmkCounter, so the callback's result only exists during that
' recursion. Pruefen counts every parsed identifier across the net and then flags objects whose
' identifiers are empty, duplicated or of the wrong count.
Imports InstromKernel
Imports System.Windows

Public Class BMK

    Private Class CountOptions

        Public Property BMKAnlage As String

        Public Property BMKArtKuerzel As String
    End Class


    '++ Dieser counter wird als Zähler bei der Kennzeichnung verwendet.
    Private Shared _bmkCounter As Integer

    Public Shared Function GenerateAllBMKs(netz As Netzeditor.clsNetz) As Boolean

        If Anwendung.Rueckfrage("Achtung!",
                                "Diese Funktion definiert alle Betriebsmittelkennzeichnen des Anlagenplans neu. Bereits vergebene Betriebsmittelkennzeichnen werden überschrieben.",
                                MessageBoxButton.OKCancel, Nothing) = MessageBoxResult.Cancel Then Return False

        Dim alle = netz.GatherRecursion(netz.ObjectRoot, AddressOf AcceptAll, 0, Nothing)

        ' Clearing everything first matters because CountSameBMK skips blank identifiers, so
        ' numbering restarts at 1 and counts only objects assigned earlier in the second loop.
        For Each o In alle
            If TypeOf o Is Netzeditor.VerteilerObjekt Then
                Dim v = CType(o, Netzeditor.VerteilerObjekt)
                v.BMK = ""
            End If
        Next
        For Each o In alle
            If TypeOf o Is Netzeditor.VerteilerObjekt Then
                Dim v = CType(o, Netzeditor.VerteilerObjekt)
                v.BMK = GenerateBMKFor(v)
            End If
        Next
        CType(netz.NetzBefehle, Netzeditor.clsNetzBearbeiten).Changed = True
        Return True
    End Function

    ''' <summary>
    ''' Callback that accepts every object, so GatherRecursion collects the whole tree.
    ''' </summary>
    Public Shared Function AcceptAll(Objekt As Netzeditor.clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean

        Return True
    End Function


    Private Shared Function GenerateBMKFor(o As Netzeditor.VerteilerObjekt) As String

        Dim BMKAnlage = getAnlagenBMK(o)
        ' Reset before each count; CountSameBMK accumulates into this field during the recursion.
        _bmkCounter = 0

        o.Netz.StartRecursion(o.Netz.ObjectRoot, AddressOf CountSameBMK, 0, New CountOptions With {.BMKAnlage = BMKAnlage, .BMKArtKuerzel = o.BMKArtKuerzel})

        ' Example: existing "+A1"/"Q" objects with device counts 1 and 2 leave the counter at 3,
        ' giving "+A1-Q4"; with 3 devices the counter becomes 6, giving "+A1-Q4...Q6".
        _bmkCounter += 1
        Dim bmk = BMKAnlage & "-" & o.BMKArtKuerzel & _bmkCounter.ToString
        If o.Param_AnzahlGeraete > 1 Then
            _bmkCounter += o.Param_AnzahlGeraete - 1
            bmk &= "..." & o.BMKArtKuerzel & _bmkCounter.ToString
        End If

        Return bmk
    End Function

    ''' <summary>
    ''' BMK oder VID Rückgabe
    ''' </summary>
    Private Shared Function getAnlagenBMK(o As Netzeditor.clsObjekt) As String

        ' Objects whose plan ID is -1 get the fixed prefix "+A0"; all others use their plan's BMK
        ' behind a "+".
        If o.VerteilerplanID = -1 Then Return "+A0" ' Ref-Spannungsebene

        Dim v = VerteilerplanManager.Instance(o.VerteilerplanID)
        Return "+" & v.BMK
    End Function

    Private Shared Function CountSameBMK(Objekt As Netzeditor.clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean

        Dim opt = CType(param, CountOptions)

        If TypeOf Objekt Is Netzeditor.VerteilerObjekt Then
            Dim v = CType(Objekt, Netzeditor.VerteilerObjekt)
            If getAnlagenBMK(v) = opt.BMKAnlage AndAlso
               v.BMKArtKuerzel = opt.BMKArtKuerzel AndAlso
               Not String.IsNullOrWhiteSpace(v.BMK) Then
                ' Adds the device count instead of 1, because an object with several devices takes
                ' up a whole numbered range.
                _bmkCounter += v.Param_AnzahlGeraete
            End If
        End If

        Return True
    End Function

    Public Shared Function Pruefen(netz As Netzeditor.clsNetz) As Integer

        Dim alle = netz.GatherRecursion(netz.ObjectRoot, AddressOf AcceptAll, 0, Nothing)
        Dim toCount As New Dictionary(Of String, Integer) 'abuse DIctionary as Counter
        Dim anzahl As Integer

        For Each o In alle
            If TypeOf o Is Netzeditor.VerteilerObjekt Then
                Dim v = CType(o, Netzeditor.VerteilerObjekt)

                ' anzahl is compared later with the object's device count.
                Dim parsed = v.ParseBMKs(anzahl)

                ' First pass: tallies every parsed identifier across the whole net, so duplicates
                ' between different objects can be found.
                For i = 0 To UBound(parsed)
                    If toCount.ContainsKey(parsed(i)) Then
                        toCount(parsed(i)) += 1
                    Else
                        toCount.Add(parsed(i), 1)
                    End If
                Next

            End If
        Next

        netz.SetStatusKeinePruefung()

        Dim errorCounter = 0

        For Each o In alle
            If TypeOf o Is Netzeditor.VerteilerObjekt Then
                Dim v = CType(o, Netzeditor.VerteilerObjekt)
                Dim parsed = v.ParseBMKs(anzahl)
                ' Set once: the Status setter clears the error flags added below.
                v.Status = Netzeditor.clsDef.enmObjektStatus.Undefiniert

                For i = 0 To UBound(parsed)
                    If String.IsNullOrWhiteSpace(parsed(i)) Then
                        v.AddFehler(Netzeditor.clsDef.FlagFehlerStatus.Fehler_BMK_Undefiniert)
                        errorCounter += 1
                    ElseIf toCount(parsed(i)) > 1 Then
                        v.AddFehler(Netzeditor.clsDef.FlagFehlerStatus.Fehler_BMK_NichtEindeutig)
                        errorCounter += 1
                    End If
                Next

                ' A wrong count sets a flag but does not add to the returned total.
                If anzahl <> v.Param_AnzahlGeraete Then
                    v.AddFehler(Netzeditor.clsDef.FlagFehlerStatus.Fehler_BMK_FalscheAnzahl)
                End If

            End If
        Next

        Return errorCounter
    End Function
End Class
