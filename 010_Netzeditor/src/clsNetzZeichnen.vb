' Lays out an electrical network plan on a grid of ElementBreite100-sized cells and collects the
' resulting DrawingVisuals with their positions. DrawNet draws the whole net from Netz.ObjectRoot,
' DrawAst draws a local branch from a chosen object, and PrintVisuals_Listen draws the whole net
' and shifts it onto one print page; each sets AusgabeOptionen.Typ and resets _NetzVisuals before
' drawing. All three enter the recursive DrawNet_NextObject, which dispatches on ClassID to the
' branch, consumer and distribution routines. X grows to the right along a chain and the returned
' Y marks the next free row downward. AusgabeOptionen and the edit marker are Shared, so they are
' shared by every instance, and ExitDraw_NextVerteilung carries a stop signal from a branch to the
' following distribution.
Imports System.Windows
Imports System.Windows.Media
Imports InstromKernel
Imports Netzeditor.clsDrawText

Public Class clsNetzZeichnen
    ''' <summary>
    ''' Pairs a visual with its plan position; Order is only set for background visuals and is used
    ''' to sort them, with -1 as the default.
    ''' </summary>
    Class clsNetzVisual
        Public X, Y As Integer
        Public Visual As DrawingVisual
        Public Order As Integer = -1
    End Class

    'Label, welches an einem Verbraucher und Verteilung ausgegeben werden soll
    Public LabelTyp As clsDef.enmLabel

    Public Shared SymbolOptionen As clsDef.stcSymbolOptionen

    ''' <summary>
    ''' Shared by all instances; each entry point overwrites Typ, so the most recent call decides
    ''' the output mode.
    ''' </summary>
    Public Shared AusgabeOptionen As stcAusgabeOptionen

    Enum enmAusgabeTyp
        Gesamt
        Lokal
        Print
    End Enum

    Structure stcAusgabeOptionen
        'wenn der Level <LevelMax ist wird der Level ausgegeben
        Public LevelMax As Short

        ''' <summary>
        ''' When set, a utility meter found in a branch makes the next distribution draw with symbol
        ''' type 4 and stop descending.
        ''' </summary>
        Public StopOnEVUZaehler As Boolean

        Public Typ As enmAusgabeTyp
        ''' <summary>
        ''' True for Print and for any Typ value other than Gesamt or Lokal.
        ''' </summary>
        Public ReadOnly Property Druckausgabe As Boolean
            Get
                Return (Typ <> enmAusgabeTyp.Gesamt AndAlso Typ <> enmAusgabeTyp.Lokal)
            End Get
        End Property

        ''' <summary>
        ''' Filled by PrintVisuals_Listen from the requested cell range multiplied by the element
        ''' width.
        ''' </summary>
        Public PrintRectangle As Rect
        Public DrawVerteilerplaene As Boolean
    End Structure

    ''' <summary>
    ''' Set by the Zweig case of DrawNet_NextObject before it follows the branch and cleared after
    ''' that call returns; while set, Draw_Verteilung uses symbol type 4 and skips its subnets.
    ''' </summary>
    Private ExitDraw_NextVerteilung As Boolean
    ''' <summary>
    ''' Grid cell index of the first drawn object; multiplied by ElementBreite100, so cell 1 starts
    ''' one element in from the origin.
    ''' </summary>
    Private Const cStartZeile As Integer = 1
    Private Const cStartSpalte As Integer = 1

    Private Netz As clsNetz

    Private _NetzVisuals As List(Of clsNetzVisual)
    Private _BackgroundVisuals As List(Of clsNetzVisual)
    Private _SelectionVisuals As List(Of clsNetzVisual)

    ''' <summary>
    ''' Created lazily by AddEditSelectionVisual and then reused; the constructor resets it, so a
    ''' new instance builds a fresh one.
    ''' </summary>
    Private Shared VisualSingleSelectEdit As DrawingVisual = Nothing

    Public Sub New(ByVal _Netz As clsNetz)
        Netz = _Netz
        VisualSingleSelectEdit = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds all three visual lists, draws from Netz.ObjectRoot at cell (1, 1), adds the edit
    ''' marker, and returns background visuals sorted by Order, followed by net visuals and then
    ''' selection visuals in one list. On an exception the error is reported and False is returned,
    ''' leaving NetzVisuals unchanged.
    ''' </summary>
    Public Function DrawNet(ByVal StartObjekt As clsObjekt, ByRef NetzVisuals As List(Of clsNetzVisual)) As Boolean
        Try
            Dim X, Y As Integer

            'Startwert bei (1, 1)
            X = cStartZeile * Anwendung.ElementBreite100
            Y = cStartSpalte * Anwendung.ElementBreite100

            Netz.NetzBefehle.ClearRasterObjekte()

            ' AddBackgroundVisual and AddSelectionVisual rely on these lists, which only this
            ' method creates.
            _NetzVisuals = New List(Of clsNetzVisual)
            _BackgroundVisuals = New List(Of clsNetzVisual)
            _SelectionVisuals = New List(Of clsNetzVisual)

            AusgabeOptionen.Typ = enmAusgabeTyp.Gesamt

            ' The returned next free row is not needed for a full drawing.
            DrawNet_NextObject(X, Y, Netz.ObjectRoot, 0, 0)


            ' Runs after the net is drawn, so the edit marker is appended after all net visuals in
            ' _NetzVisuals.
            AddEditSelectionVisual()

            Dim lst As New List(Of clsNetzVisual)

            'NetzVisualsList sortieren
            'Kandidaten anhand _Order
            _BackgroundVisuals.Sort(AddressOf CompareNetVisualsByOrder)
            lst.AddRange(_BackgroundVisuals)
            lst.AddRange(_NetzVisuals)
            lst.AddRange(_SelectionVisuals)

            NetzVisuals = lst

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the edit marker only in Edit mode when a selected edit object exists and is reported
    ''' valid; it is placed at that object's position for SelectedPositionEditMode.
    ''' </summary>
    Private Sub AddEditSelectionVisual()
        Dim visualRect As Rect
        Dim x, y As Integer

        ' The negated OrElse chain is true only when all three conditions hold.
        If Not (Netz.EditorModus <> EditorModus.Edit OrElse Netz.NetzBefehle.SelectedObjectEditMode Is Nothing OrElse Netz.NetzBefehle.IsSelectedObjectEditModeValid = False) Then
            With Netz.NetzBefehle
                .SelectedObjectEditMode.Get_Position(x, y, .SelectedPositionEditMode)

                If VisualSingleSelectEdit Is Nothing Then
                    'Initialisieren
                    VisualSingleSelectEdit = clsSymbole.DrawAuswahlRechteck(EditorModus.Edit, True, New Rect(0, 0, 100, 100))
                End If

                ' With CheckVisuals on, a marker already in the list is rejected and logged under
                ' this identifier.
                AddNetVisual(x, y, VisualSingleSelectEdit, "Markierung Edit")
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sorts ascending by Order; for example, orders 3, -1, 1 become -1, 1, 3.
    ''' </summary>
    Private Shared Function CompareNetVisualsByOrder(ByVal v1 As clsNetzVisual, ByVal v2 As clsNetzVisual) As Integer
        CompareNetVisualsByOrder = v1.Order.CompareTo(v2.Order)
    End Function

    'Zeichnet einen Ast, um dem Aussschnitt Objekt herum oder auch nur die Verteilung. Dabei soll die Ausgabe
    'nicht bei X=1, Y=1 starten sondern bei einer frei wählbaren Stelle. Dies dient folgenden zwei Aufgaben:
    '-Zeichnen eines Dockable-Ausschnittes um Objekt herum
    '-Zeichnen der lokalen Masterverteilung
    'StartObjektPosition gibt über die Positionen der Klemmen dann die Richtung an, in die gezeichnet werden soll.
    ' z.B.
    'StartObjekt = Verteilung, StartObjektPosition = 2 ==> Verteilung plus Zweige und Verbraucher links der Verteilung
    'StartObjekt = Last, StartObjektPosition = 1 ==> Masterverteilung und anschließend folgende Objekte rechts der Verteilung
    'int X, Y --> gibt bei Rückgabe die Position zurück, um den Zweig auszulesen --> Anschließender Zweig in X+ElementBreite , Y
    Public Function DrawAst(ByVal StartObjekt As clsObjekt, ByVal StartPosition As Short, ByRef X As Integer, ByRef Y As Integer, ByRef NetzVisuals As List(Of clsNetzVisual)) As Boolean
        Try
            If Not StartObjekt Is Nothing Then
                StartObjekt.Get_Position(X, Y, StartPosition)
                ' A negative Y from Get_Position is replaced by the first row.
                If Y < 0 Then Y = Anwendung.ElementBreite100

                _NetzVisuals = New List(Of clsNetzVisual)

                AusgabeOptionen.Typ = enmAusgabeTyp.Lokal

                DrawNet_NextObject(X, Y, StartObjekt, 0, 0)

                NetzVisuals = _NetzVisuals

                X += 0.5 * Anwendung.ElementBreite100
                Y += 0.5 * Anwendung.ElementBreite100

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the whole net in Print mode and shifts every net visual so the page's top-left cell
    ''' sits one print border in from the corner. For example, with width 100, XMin 5, YMin 2 and
    ''' border 20, PrintAreaX = 480 and PrintAreaY = 180, so a visual at (500, 200) moves to (20,
    ''' 20).
    ''' </summary>
    Public Function PrintVisuals_Listen(ByRef Visuals As List(Of clsNetzVisual), ByVal ZellAusschnitt As IntSize) As Boolean
        Dim StartX, StartY As Double
        Dim PrintAreaX, PrintAreaY As Integer

        Try
            AusgabeOptionen.Typ = enmAusgabeTyp.Print

            ' Rect rejects a negative Width or Height with an exception, which ends in the Catch
            ' and makes the method return False.
            With AusgabeOptionen.PrintRectangle
                .X = ZellAusschnitt.XMin * Anwendung.ElementBreite100
                .Y = ZellAusschnitt.YMin * Anwendung.ElementBreite100
                .Width = ZellAusschnitt.Width * Anwendung.ElementBreite100
                .Height = ZellAusschnitt.Height * Anwendung.ElementBreite100
            End With


            'Startwert bei (1, 1)
            StartX = Anwendung.ElementBreite100
            StartY = Anwendung.ElementBreite100

            ' Only the net visual list is replaced; background and selection visuals are not part
            ' of the print output.
            _NetzVisuals = New List(Of clsNetzVisual)
            DrawNet_NextObject(StartX, StartY, Netz.ObjectRoot, 0, 0)

            PrintAreaX = ZellAusschnitt.XMin * Anwendung.ElementBreite100 - Anwendung.PrintAnlagenplanBorder
            PrintAreaY = ZellAusschnitt.YMin * Anwendung.ElementBreite100 - Anwendung.PrintAnlagenplanBorder

            'Verschieben der Visuals, um linken oberen Eckpunkt aller Visuals für 
            'entsprechende Seite in die linke obere Ecke zu verschieben
            For Each Visual In _NetzVisuals
                Visual.X -= PrintAreaX
                Visual.Y -= PrintAreaY
            Next

            Visuals = _NetzVisuals

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    'Visualisiert ein Objekt an der Stelle X, Y
    Public Function AddNetVisual(ByVal X As Integer, ByVal Y As Integer, ByVal Visual As DrawingVisual, ByVal Kennung As String) As Boolean
        Dim v As clsNetzVisual

        'Wenn Gefahr besteht, dass das Objekt bereits im Anlagenplan vorhanden ist, kann die aufrufende Funktion einen Kontrollmechanismus einbauen um etwaige
        'Exceptions zu vermeiden!!!!!!
        If Anwendung.Programm.CheckVisuals = True Then
            For Each visu In _NetzVisuals
                If Visual Is visu.Visual Then
                    If Netz.NetzBefehle.WriteLogFile.CanExecute(Nothing) Then Netz.NetzBefehle.WriteLogFile.Execute(Kennung)

                    'Visual bereits vorhanden
                    Return False
                End If
            Next
        End If

        v = New clsNetzVisual
        v.Visual = Visual
        v.X = X
        v.Y = Y

        _NetzVisuals.Add(v)
        Return True
    End Function

    ''' <summary>
    ''' Background visuals are always checked for duplicates by reference, whatever CheckVisuals
    ''' says; a duplicate is dropped silently. Order is kept for the sort in DrawNet.
    ''' </summary>
    Public Sub AddBackgroundVisual(ByVal X As Integer, ByVal Y As Integer, ByVal Visual As DrawingVisual, ByVal order As Integer)
        For Each visu In _BackgroundVisuals
            If Visual Is visu.Visual Then
                'Derzeit angedachte Doppelung: Overphase-Markierung Grundobjekt()
                Return
            End If
        Next

        Dim v = New clsNetzVisual
        v.Visual = Visual
        v.X = X
        v.Y = Y
        v.Order = order

        _BackgroundVisuals.Add(v)
    End Sub

    'Visualisiert ein Selectionobjekt an der Stelle X, Y
    Public Sub AddSelectionVisual(ByVal X As Integer, ByVal Y As Integer, ByVal Visual As DrawingVisual)
        Dim v As New clsNetzVisual

        v.Visual = Visual
        v.X = X
        v.Y = Y

        _SelectionVisuals.Add(v)
    End Sub

    ''' <summary>
    ''' Callback for Netz.StartRecursion; it always returns True and never sets abbrechen, so every
    ''' object the recursion visits gets reset.
    ''' </summary>
    Private Function ResetVisualObjekt(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        Objekt.ResetVisual()

        Return True
    End Function

    'Setzt vorhandene Visuals des Objektes im Netzeditor zurück - die Visuals selber werden deaktiviert
    Public Sub ResetVisuals(ByVal StartObjekt As clsObjekt)
        Netz.StartRecursion(StartObjekt, New clsNetz.ObjektFkt(AddressOf ResetVisualObjekt), 0, Nothing)
    End Sub

    'Zeichnet die Objekte eines Zweiges beginnend an der Position X0,Y und liefert die nächste freie X-Position zurück
    'an der ein Objekt gezeichnet werden kann.
    Private Function Draw_ZweigObjekte(ByVal Zweig As clsZweig, ByRef EVUZaehler As Boolean, ByRef X0 As Integer, ByVal Y As Integer) As Boolean
        Dim vsek As clsObjekt
        Dim X As Integer
        Dim cnt As Short
        Dim ok, erfolg As Boolean

        Try
            Zweig.Set_Position(X0, Y, 0)

            ' With zero objects the loop is skipped, X0 stays unchanged, and the label lands half
            ' an element left of it.
            For cnt = 1 To Zweig.AnzahlObjekte
                vsek = Zweig.Item(cnt)

                erfolg = Draw_ZweigObjekt(Zweig, vsek, EVUZaehler, X0, Y, Zweig.GetPosition(X0), ok)
                ' On failure X0 stays at the failing object, and the caller still receives that
                ' column.
                If erfolg = False Then Return False

                X0 += Anwendung.ElementBreite100
            Next

            If Anwendung.Programm.ZweigBezeichnung Then
                X = X0 - ((Zweig.AnzahlObjekte + 1) * Anwendung.ElementBreite100) / 2
                DrawText_Zweig(Zweig, X, Y)
            End If

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, "ObjektId = " & Zweig.ID, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A Nothing object counts as success with ok = False. A motor protection object uses symbol
    ''' variant 0 when short-circuit protection is set and 1 otherwise. EVUZaehler is only ever set
    ''' to True here, so the caller must reset it. Labels are drawn only when Draw reported ok.
    ''' </summary>
    Private Function Draw_ZweigObjekt(ByVal Zweig As clsZweig, ByVal ZweigObjekt As clsObjekt, ByRef EVUZaehler As Boolean, ByRef X As Integer, ByVal Y As Integer, ByVal Position As Short, ByRef ok As Boolean) As Boolean
        Try
            ok = False

            If ZweigObjekt Is Nothing Then Return True

            ZweigObjekt.Set_Position(X, Y, 0)

            If ZweigObjekt.ClassID = clsDef.enmClassID.Motorschutz Then
                ok = ZweigObjekt.Draw(X, Y, Position, If(CType(ZweigObjekt, clsMotorschutz).Param_Kurzschlussschutz = True, 0, 1))
            Else
                ok = ZweigObjekt.Draw(X, Y, Position, 0)
            End If

            If ZweigObjekt.ClassID <> clsDef.enmClassID.Klemme Then
                ' A meter counts only when StopOnEVUZaehler is on and it is flagged as a utility
                ' meter.
                If ZweigObjekt.ClassID = clsDef.enmClassID.Zaehler AndAlso AusgabeOptionen.StopOnEVUZaehler = True AndAlso CType(ZweigObjekt, clsZaehler).IstEVUZaehler = True Then
                    EVUZaehler = True
                End If
            End If

            If ok Then
                'Objektbezeichnung
                'Objekttypbezeichnung
                'BMK-Bezeichnung
                If Anwendung.Programm.BMKBezeichnung OrElse Anwendung.Programm.ObjektTyp OrElse ZweigObjekt.Param_AnzeigenBez Then
                    DrawText_ObjektBez_BMK(ZweigObjekt, X, Y)
                End If
            End If


            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, "ObjektId = " & ZweigObjekt.ID, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the branch label only when clsObjekt.Zeichnen accepts the position; for width 100 and
    ''' y0 = 300, the text baseline is at 300 − 5 + 18 = 313.
    ''' </summary>
    Private Function DrawText_Zweig(ByVal Zweig As clsZweig, ByVal X0 As Integer, ByVal y0 As Integer) As Boolean
        Try
            If clsObjekt.Zeichnen(X0, y0) = True Then
                drawTextVisual(Me, X0, y0 - Anwendung.ElementBreite100 / 20 + 18, "Z" & Zweig.ID, Zweig.Param_Name, TextAlignment.Center, VerticalAlignment.Bottom, Zweig.TextVisual)
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, "ObjektId = " & Zweig.ID, False)
            Return False
        End Try
    End Function

    'Bezeichnung im Anlagenplan
    'Objekttypbezeichnung (Objektsubname)
    'BMK
    Private Function DrawText_ObjektBez_BMK(ByVal Objekt As clsObjekt, ByVal X0 As Integer, ByVal y0 As Integer) As Boolean
        Dim Y As Integer

        Try
            ' Consumers are excluded because DrawText_Verbraucher already prints their name next
            ' to the symbol.
            If Objekt.Param_AnzeigenBez AndAlso Not TypeOf Objekt Is clsVerbraucher AndAlso Not String.IsNullOrEmpty(Objekt.Param_Name2) Then
                Y = y0 + 20 + clsETNetz.AnzeigeOffsetTop(Objekt)
                drawTextVisual(Me, X0, Y, "OB" & Objekt.ID, Objekt.Param_Name2, TextAlignment.Center, VerticalAlignment.Bottom, Objekt.TextVisualBezeichnungImAnlagenplan)
            End If

            Y = y0 + Anwendung.ElementBreite100 - 30
            Y += clsETNetz.AnzeigeOffsetBottom(Objekt)
            If Anwendung.Programm.ObjektTyp AndAlso Not String.IsNullOrEmpty(Objekt.TypBezeichnungImAnlagenplan) Then
                drawTextVisual(Me, X0, Y, "OT" & Objekt.ID, Objekt.TypBezeichnungImAnlagenplan, TextAlignment.Center, Objekt.TextVisualTypBezeichnungImAnlagenplan)
                Y += 15
            End If

            If Anwendung.Programm.BMKBezeichnung AndAlso TypeOf Objekt Is VerteilerObjekt AndAlso Not String.IsNullOrEmpty(CType(Objekt, VerteilerObjekt).BMK) Then
                drawTextVisual(Me, X0, Y, "BMK" & Objekt.ID, CType(Objekt, VerteilerObjekt).BMK, TextAlignment.Center, CType(Objekt, VerteilerObjekt).TextVisualBMK)
            End If

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, "ObjektId = " & Objekt.ID, False)
            Return False
        End Try
    End Function

    'Bezeichnung des Verbrauchers - zentriert den Verbraucher-Symbol
    Private Function DrawText_Verbraucher(ByVal Verbraucher As clsVerbraucher, ByVal X0 As Integer, ByVal Y0 As Integer) As Boolean
        Dim Label As String
        Dim sekText As String
        Dim cntZ As Integer, anzZ As Integer

        Try
            Dim eb = Anwendung.ElementBreite100

            'Bezeichnung oder Leistung ausgeben
            If Anwendung.Programm.VerbraucherBezeichnung AndAlso Verbraucher.Param_AnzeigenBez Then
                sekText = Verbraucher.Param_Name

            End If

            If Anwendung.Programm.VerbraucherLeistung AndAlso getLabelVerbraucherLeistung(Verbraucher, Label) Then
                If String.IsNullOrEmpty(sekText) = False Then sekText &= vbCrLf
                sekText &= Label
            End If

            If Verbraucher.Param_An = False Then
                ' A switched-off consumer with no nominal power gets no "(Aus)" marker.
                If Not Verbraucher.Param_PNenn = 0 OrElse Not Verbraucher.Param_QNenn = 0 Then
                    If String.IsNullOrEmpty(sekText) = False Then sekText = sekText & vbCrLf
                    sekText = sekText & "(" & Anwendung.Translate("Aus") & ")"
                End If
            End If

            If String.IsNullOrEmpty(sekText) = False Then
                Dim xVerb As Double = X0 + Math.Round(eb * 1.1)
                Dim yVerb As Integer = Y0 + Math.Round(eb / 2)

                anzZ = 1
                For cntZ = 1 To sekText.Length
                    ' vbCrLf contains one Chr(10), so each joined line adds exactly one to the
                    ' count.
                    If Mid(sekText, cntZ, 1) = Chr(10) Then anzZ = anzZ + 1
                Next

                yVerb -= 7 + 10 * (anzZ - 1)

                ' P and Q labels write into TextVisualPQS with a "VPQ" key; every other label type
                ' uses TextVisualName.
                Select Case LabelTyp
                    Case clsDef.enmLabel.P, clsDef.enmLabel.Q
                        drawTextVisual(Me, xVerb, yVerb, "VPQ" & Verbraucher.ID, sekText, TextAlignment.Left, Verbraucher.TextVisualPQS)
                    Case Else
                        drawTextVisual(Me, xVerb, yVerb, "VBez" & Verbraucher.ID, sekText, TextAlignment.Left, Verbraucher.TextVisualName)
                End Select
            End If

            If Anwendung.Programm.BMKBezeichnung OrElse Anwendung.Programm.ObjektTyp OrElse Verbraucher.Param_AnzeigenBez Then
                DrawText_ObjektBez_BMK(Verbraucher, X0, Y0)
            End If

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, "ObjektId = " & Verbraucher.ID, False)
            Return False
        End Try
    End Function

    'Ermittelt die Bezeichnung des Verbrauchers in Abhängigkeit des Typs der Netzberechnung
    Private Function getLabelVerbraucherLeistung(ByVal Verbraucher As clsVerbraucher, ByRef Label As String) As String
        Dim erg As Double

        Select Case LabelTyp
            Case clsDef.enmLabel.P, clsDef.enmLabel.Q

                If LabelTyp = clsDef.enmLabel.P Then
                    Label = clsETNetz.GetPErgebnis(Verbraucher)
                Else
                    Label = clsETNetz.GetQErgebnis(Verbraucher)
                End If
            Case Else
                erg = Verbraucher.Param_PNenn * Verbraucher.Anzahl
                If erg <> 0 Then Label = SyviNor.clsTools.FormatEinheit(erg, "W", "", " ", "", 3, 1.0E-20, 1)
        End Select

        Return Not (String.IsNullOrEmpty(Label))
    End Function

    'Gibt die Bezeichnung der Verteilung aus
    Private Function DrawText_Verteilung(ByVal Verteilung As clsVerteilung, ByVal X0 As Integer, ByVal Y0 As Integer) As Boolean
        Dim value As String
        Dim Color As System.Windows.Media.Color

        Try
            Color = clsDef.Color_AnlagenplanText

            value = ""
            Select Case LabelTyp
                Case clsDef.enmLabel.Kein
                    If Anwendung.Programm.KnotenBezeichnung = True Then
                        value = Verteilung.Bezeichnung
                    End If
                Case clsDef.enmLabel.SpngF
                    If Verteilung.PruefenVerteilung.SpannungsfallValid Then
                        ' Without a positive current limit, the voltage drop is not shown even
                        ' when it is valid.
                        If Verteilung.PruefenVerteilung.Strombegrenzung <= 0 Then
                            value = ""
                        Else
                            value = Format(Verteilung.PruefenVerteilung.Spannungsfall, "0.00") & " %"

                            ' Bitwise And of the flag word; any nonzero result converts to True.
                            If (Verteilung.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Spannungsfall) Then Color = System.Windows.Media.Colors.Red
                        End If
                    Else
                        'Spannungsfall noch nicht berechnet
                        value = ""
                    End If
                Case clsDef.enmLabel.IBegr
                    If Verteilung.PruefenVerteilung.Strombegrenzung <= 0 Then
                        value = ""
                    Else
                        value = SyviNor.clsTools.FormatEinheit(Verteilung.PruefenVerteilung.Strombegrenzung, "A", "", " ", "", 3, 1.0E-20, 1)
                    End If
                Case clsDef.enmLabel.Ikmin
                    ' -1 marks a missing short-circuit value, so no label is drawn.
                    If Verteilung.PruefenVerteilung.Kurzschlussstrom_min = -1 Then
                        'Bei einem Kurzschlussmaximum wird im Anlagenplan keine Aussage bzgl. der Größe des Kurzschlussstrom (min bzw. max) 
                        'getroffen --> in beiden Fällen beinhaltet "Verteilung.PruefenVerteilung.Kurzschlussstrom_min = Verteilung.PruefenVerteilung.Kurzschlussstrom_max"
                        'immer die Größe des max "vorhandenen" Kurzschlussstromes
                        value = ""
                    Else
                        value = SyviNor.clsTools.FormatEinheit(Verteilung.PruefenVerteilung.Kurzschlussstrom_min, "A", "", " ", "", 3, 1.0E-20, 1)
                    End If
                Case clsDef.enmLabel.Ikmax
                    If Verteilung.PruefenVerteilung.Kurzschlussstrom_max = -1 Then
                        'Bei einem Kurzschlussmaximum wird im Anlagenplan keine Aussage bzgl. der Größe des Kurzschlussstrom (min bzw. max) 
                        'getroffen --> in beiden Fällen beinhaltet "Verteilung.PruefenVerteilung.Kurzschlussstrom_min = Verteilung.PruefenVerteilung.Kurzschlussstrom_max"
                        'immer die Größe des max "vorhandenen" Kurzschlussstromes
                        value = ""
                    Else
                        value = SyviNor.clsTools.FormatEinheit(Verteilung.PruefenVerteilung.Kurzschlussstrom_max, "A", "", " ", "", 3, 1.0E-20, 1)
                    End If
                Case clsDef.enmLabel.Iausl
                    value = clsETNetz.FormatAusloesestrom(Verteilung.PruefenVerteilung.Ausloesestrom_min)
                Case clsDef.enmLabel.ta
                    value = clsETNetz.FormatAbschaltzeit(Verteilung.PruefenVerteilung.Abschaltzeit)
                    If (Verteilung.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Kurzschlussschutz) Then Color = System.Windows.Media.Colors.Red

                Case clsDef.enmLabel.I
                    value = clsETNetz.GetIErgebnis(Verteilung, False)
                Case clsDef.enmLabel.U
                    value = clsETNetz.GetUErgebnis(Verteilung, False)
                Case clsDef.enmLabel.P
                    value = clsETNetz.GetPErgebnis(Verteilung)
                Case clsDef.enmLabel.Q
                    value = clsETNetz.GetQErgebnis(Verteilung)
                Case clsDef.enmLabel.DeltaU
                    value = clsETNetz.GetDeltaUErgebnis(Verteilung)
            End Select

            ' Len treats Nothing as 0, so label types that set no text draw nothing.
            If Len(value) > 0 Then
                drawTextVisual(Me, X0, Y0 + Anwendung.ElementBreite100 / 10 + 5 + 18, "Ver" & Verteilung.ID, value, Color, TextAlignment.Center, VerticalAlignment.Bottom, Verteilung.TextVisualLabel)
            End If
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    'Zeichnet eine Verteilung und alle Objekte des verteilungsspezifischen Netzbereiches.
    'Abgänge mit Objekten, die bereits in einer Strecke enthalten sind, werden nicht erneut gezeichnet
    Private Function Draw_Verteilung(ByVal Verteilung As clsVerteilung, ByVal X0 As Integer, ByVal Y0 As Integer, ByVal OutKlemme As Short, ByVal Level As Integer) As Integer
        Dim cntAbg As Short
        Dim cntY As Integer
        Dim Objekt As clsObjekt
        Dim ok As Boolean

        Try
            cntY = 0

            Dim eb As Integer = Anwendung.ElementBreite100

            'das Draw-Modul zeichnet standardmäßig zweiseitig
            'Ausnahme erster Abgang
            For cntAbg = 1 To Verteilung.Anzahl_Out
                ' Objekt receives whatever is connected to this outlet, possibly Nothing.
                Verteilung.Get_ConnectionOUT(Objekt, cntAbg)
                Verteilung.Set_Position(X0, Y0, cntAbg)

                ' cntY still holds the previous outlet's row, so segments fill every full row
                ' strictly between that outlet and this one.
                If cntAbg > 1 And (Level < AusgabeOptionen.LevelMax Or AusgabeOptionen.LevelMax <= 0) Then
                    cntY = cntY + eb
                    While cntY + 0.5 * eb < Y0
                        ' Segments use a negative position derived from the outlet number and
                        ' symbol type 2.
                        Verteilung.Draw(X0, cntY, -(cntAbg - 1), 2)
                        cntY = cntY + eb
                    End While
                End If

                If cntAbg = 1 OrElse (Level < AusgabeOptionen.LevelMax Or AusgabeOptionen.LevelMax <= 0) Then
                    'Erster Aufruf "Draw" zeichnet einen ganzen Anlagenplan:
                    '   Zweiseitiges Raster (auch oberen und unteren Sammelschienen-Block z. B. bei Fehlerzeigertabelle)
                    '   Oberen Text (Objektname in gelb)
                    If ExitDraw_NextVerteilung Then
                        ' After a stopping utility meter, the distribution is drawn with symbol
                        ' type 4 instead of its per-outlet symbol.
                        ok = Verteilung.Draw(X0, Y0, cntAbg, 4)
                    Else
                        ok = Verteilung.Draw(X0, Y0, cntAbg, Verteilung.AbgangSymbolTyp(cntAbg))
                    End If


                    If ok And Anwendung.Programm.Abgangsnummern Then
                        ' The outlet number sits at 0.55 and 0.65 of the width inside the cell;
                        ' Out_Objekte is zero-based, so index cntAbg − 1.
                        drawTextVisual(Me, X0 + (Anwendung.ElementBreite100 * 0.55), Y0 + (Anwendung.ElementBreite100 * 0.65), "Ab" & Verteilung.ID & "/" & CStr(cntAbg), CStr(cntAbg), TextAlignment.Left, Verteilung.Out_Objekte(cntAbg - 1).TextVisualAbgangsKlemme)
                    End If

                    'Gibt die Bezeichnung der Verteilung aus
                    If cntAbg = 1 AndAlso ok Then
                        'Bei Fehlerhaftem oder nicht vorhandenem Symbol auch keine Bezeichnung zeichnen
                        DrawText_Verteilung(Verteilung, X0, Y0)
                    End If

                End If


                ' Records this outlet's row as the starting point for the next outlet's fill loop.
                cntY = Y0
                If (Level < AusgabeOptionen.LevelMax Or AusgabeOptionen.LevelMax <= 0) And Not ExitDraw_NextVerteilung Then
                    If Not Objekt Is Nothing Then 'wegen Zu- und Durchleitungskonzept bei Unterverteilungen vertauscht
                        Dim YNext As Integer = DrawNet_NextObject(X0 + eb, Y0, Objekt, 0, Level + 1)
                        ' A subnet that did not advance the row still takes one row, so the next
                        ' outlet never overlaps.
                        If YNext = Y0 Then
                            Y0 = YNext + eb
                        Else
                            Y0 = YNext
                        End If
                    Else
                        ' An empty outlet also takes one row.
                        Y0 = Y0 + eb
                    End If
                End If
            Next

            Return Y0
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            ' Returns the row reached so far, so the caller keeps laying out below it.
            Return Y0
        End Try
    End Function

    'Rekursives übergeben an die richtige Zeichnen Routine, die die Parameter YVerteilung und XVerteilung
    'kommt nur von der Verteilung, welche den Verteilungsabschluss kennt um rückwärts in X und Y zeichnen zu können
    Private Function DrawNet_NextObject(ByVal X0 As Integer, ByVal Y0 As Integer, ByVal Objekt As clsObjekt, ByVal OutKlemme As Integer, ByVal Level As Integer) As Integer
        Dim YVerteilung As Integer
        Dim Zweig As clsObjekt
        Dim ok, EVUZaehler As Boolean
        YVerteilung = Y0
        Try
            Select Case Objekt.ClassID
                Case clsDef.enmClassID.Netzeinspeisung
                    Objekt.Set_Position(X0, YVerteilung, 0)
                    Objekt.Draw(X0, YVerteilung, -1, CType(Objekt, clsNetzeinspeisung).SymbolID)
                    ' X0 is passed by value, so the shift only affects the following object.
                    X0 = X0 + Anwendung.ElementBreite100

                    ' A missing output ends the chain, and the feed-in's own row is returned.
                    If CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(Zweig, 1) Then YVerteilung = DrawNet_NextObject(X0, YVerteilung, Zweig, 0, Level)

                Case clsDef.enmClassID.Zweig
                    ' A fresh flag per branch keeps meters found in other branches from stopping
                    ' this one.
                    Dim EVUZaehlerZweig As Boolean = False
                    ' X0 comes back as the column after the branch's last object, where the next
                    ' object is drawn.
                    Draw_ZweigObjekte(CType(Objekt, clsZweig), EVUZaehlerZweig, X0, YVerteilung)

                    If CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(Zweig, 1) Then
                        If EVUZaehlerZweig And AusgabeOptionen.StopOnEVUZaehler Then
                            ExitDraw_NextVerteilung = True
                        End If

                        YVerteilung = DrawNet_NextObject(X0, YVerteilung, Zweig, 0, Level)
                        ' The stop flag is held for the whole nested call and cleared only after
                        ' it returns.
                        ExitDraw_NextVerteilung = False
                    End If

                Case clsDef.enmClassID.Verbraucher
                    'Verbraucher zeichnen
                    Objekt.Set_Position(X0, YVerteilung, 0)

                    If Objekt.Draw(X0, YVerteilung, -1, CType(Objekt, clsVerbraucher).Param_SymbolID) = True Then
                        DrawText_Verbraucher(CType(Objekt, clsVerbraucher), X0, YVerteilung)
                    End If

                    ' A consumer takes one row even when its symbol could not be drawn.
                    YVerteilung = YVerteilung + Anwendung.ElementBreite100

                Case clsDef.enmClassID.Verteilung
                    YVerteilung = Draw_Verteilung(CType(Objekt, clsVerteilung), X0, YVerteilung, OutKlemme, Level)

                Case Else
                    ' The meter flag and ok result are not used here, and Y stays unchanged.
                    Draw_ZweigObjekt(Objekt.Zweig, Objekt, EVUZaehler, X0, YVerteilung, 0, ok)

            End Select

            Return YVerteilung
        Catch ex As Exception
            ' Reports the object ID and level, then returns the row reached before the error.
            SyviNor.AppError.Message(ex, "ObjektId = " & Objekt.ID & "; " & "Level = " & Level, False)
            Return YVerteilung
        End Try
    End Function
End Class
