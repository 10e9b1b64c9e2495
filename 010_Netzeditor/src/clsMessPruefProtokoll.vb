' Sorts the consumers of a network into circuits. Analyse is called once per object with its
' nesting Level, and private fields carry state between calls. A Zweig at a Level above 0 that
' holds a protective device opens a new clsStromkreis, which records the FI object in effect. A
' later Verbraucher that sits deeper than that Zweig joins the newest circuit, and every other
' Verbraucher goes to VerbraucherOhneStromkreis. A Zweig at the same or a shallower Level closes
' the circuit, so the results depend on the order of calls.
Imports SyviNor
Imports Schutz
Imports Verbraucher

''' <summary>
''' Vorbereitung für Analyse von Netzdaten und Zuordnung der Daten zu Stromkreisen  
''' </summary>
''' <remarks>Der erste Zweig mit einem Sicherungsobjekt wird als Stromkreis angesehen. Die nachfolgenden Verbraucher sind dem Stromkreis zugeordnet.</remarks>
Public Class clsMessPruefProtokoll
    Public Stromkreise As New List(Of clsStromkreis)
    Public VerbraucherOhneStromkreis As New List(Of clsVerbraucher)

    ''' <summary>
    ''' Each circuit holds the Zweig that opened it, its first protective object, the FI object in
    ''' effect at that point (possibly Nothing) and its consumers.
    ''' </summary>
    Public Class clsStromkreis
        Public Zweig As clsZweig
        Public SicherungsObjekt As clsObjekt
        Public FI_Objekt As clsSicherung
        Public Verbraucher As New List(Of clsVerbraucher)
    End Class

    ''' <summary>
    ''' HasStromkreisLevel becomes Integer.MaxValue when a circuit closes, and FILevel is -1 when no
    ''' FI object is known.
    ''' </summary>
    Private LevelLast As Integer
    Private HasStromkreis As Boolean
    Private HasStromkreisLevel As Integer
    Private FI As clsObjekt
    Private FILevel As Integer

    ''' <summary>
    ''' Analysefunktion zur Zuordnung der Verbraucher zu Stromkreisen
    ''' </summary>
    Function Analyse(Objekt As clsObjekt, Level As Integer, param As Object, ByRef abbrechen As Boolean) As Boolean
        Try


            Dim Netz = Objekt.Netz

            If Objekt.ClassID = clsDef.enmClassID.Zweig Then
                ' Closes the open circuit. For example, a circuit opened at Level 1 is closed by
                ' the next Zweig at Level 1.
                If Level = 0 Or Level <= HasStromkreisLevel Then
                    HasStromkreis = False
                    HasStromkreisLevel = Integer.MaxValue
                End If
            End If


            If Level = 0 Then
                FI = Nothing
                FILevel = -1
            End If
            ' Forgets the FI object when the walk moves back up to its Level. While FILevel is -1
            ' this condition never holds.
            If Level < LevelLast And Level <= FILevel Then
                FI = Nothing
                FILevel = -1
            End If

            ' A deeper Zweig is skipped while a circuit is open, so nested protective devices do
            ' not start their own circuit.
            If Objekt.ClassID = clsDef.enmClassID.Zweig And Not HasStromkreis Then
                Dim Zweig = CType(Objekt, clsZweig)
                If FI Is Nothing Then
                    'FI-Schalter suchen
                    For n As Short = 1 To Zweig.AnzahlObjekte - 1
                        With Zweig(n)
                            If .ClassID = clsDef.enmClassID.Sicherung_FI Or .ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                                FI = Zweig(n)
                                FILevel = Level
                                Exit For
                            End If
                        End With
                    Next
                End If
                If Level > 0 Then
                    Dim S1 As clsObjekt
                    S1 = Nothing
                    For n As Short = 1 To Zweig.AnzahlObjekte - 1
                        With Zweig(n)
                            ' LSFI appears in both searches, so one object can be both FI_Objekt
                            ' and SicherungsObjekt.
                            If .ClassID = clsDef.enmClassID.Sicherung_F Or .ClassID = clsDef.enmClassID.Sicherung_FLT Or .ClassID = clsDef.enmClassID.Sicherung_LS Or .ClassID = clsDef.enmClassID.Sicherung_LSFI Or .ClassID = clsDef.enmClassID.Leistungsschalter Or .ClassID = clsDef.enmClassID.Motorschutz Then
                                S1 = Zweig(n)
                                Exit For
                            End If
                        End With
                    Next
                    If S1 IsNot Nothing Then
                        Dim StromkreisLast As New clsStromkreis
                        StromkreisLast.Zweig = Zweig
                        StromkreisLast.SicherungsObjekt = S1
                        StromkreisLast.FI_Objekt = CType(FI, clsSicherung)
                        Stromkreise.Add(StromkreisLast)
                        HasStromkreis = True
                        HasStromkreisLevel = Level
                    End If
                End If
            End If
            If Objekt.ClassID = clsDef.enmClassID.Verbraucher Then
                ' A Verbraucher at Level 2 under a circuit opened at Level 1 joins it, while one
                ' at Level 1 does not.
                If HasStromkreis And Stromkreise.Count > 0 And (Level <> 0 And Level > HasStromkreisLevel) Then
                    'innerhalb des Stromkreis liegend
                    Stromkreise.Item(Stromkreise.Count - 1).Verbraucher.Add(CType(Objekt, clsVerbraucher))
                Else
                    VerbraucherOhneStromkreis.Add(CType(Objekt, clsVerbraucher))
                End If
            End If

            LevelLast = Level

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            ' Sets abbrechen on any exception.
            abbrechen = True
            Return False
        End Try
    End Function
End Class
