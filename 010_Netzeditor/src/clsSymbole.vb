' Builds WPF DrawingVisual objects for the symbols of an electrical network plan. Each public
' entry point opens a DrawingContext on a new DrawingVisual, draws into it and returns it. Symbol
' is the main path: it first makes sure the shared fields Symbol_Pen1, Symbol_Pen2, Symbol_Brush
' and Symbol_Pen_Verschaltung hold pens for the requested colour, then chooses a private Draw
' function by class ID and, for some classes, by symbol ID. Those private functions read the
' shared pens instead of taking them as arguments, so they only draw correctly after Symbol has
' set the colour. Most symbols are laid out in a 100 by 100 unit square with the connecting line
' at y = 50, and labels and the optional debug label use the same units. The selection frame and
' background helpers use their own brushes and do not depend on the shared colour state.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports InstromKernel
Imports WPFKernel

''' <summary>
''' Zeichnet die Elektro-Symbole
''' </summary>
''' <remarks></remarks>
Public Class clsSymbole
    Inherits DrawingVisual

    ''' <summary>
    ''' Shared typeface for every piece of text this class draws: centred and left-aligned labels,
    ''' the S in the SHLS symbol and the debug output. Changing it restyles all symbol text at once.
    ''' </summary>
    Private Shared TextFont As New Typeface(New FontFamily("Trebuchet MS"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal)
    ''' <summary>
    ''' Fixed light grey for the dotted conductor marks in DrawVerschaltung. It does not follow the
    ''' symbol colour, so a conductor that is not connected stays grey whatever colour the rest of
    ''' the symbol has.
    ''' </summary>
    Private Shared brush_Verschaltung_Gray As Brush = New SolidColorBrush(Color.FromArgb(255, 180, 180, 180))
    ''' <summary>
    ''' Pen for conductors that are not connected. The shared constructor sets its dash style to
    ''' dotted before freezing it, because a frozen pen can no longer be changed.
    ''' </summary>
    Private Shared Pen_Verschaltung_Dot As New Pen(brush_Verschaltung_Gray, 1.5)

    ''' <summary>
    ''' Für die Symbolerstellung aus dem Hauptprogramm heraus
    ''' </summary>
    ''' <remarks></remarks>

    'Für die Standardzeichenfarbe:
    Private Shared Default_Pen1 As Pen
    ''' <summary>
    ''' Default_Pen2 is the 2-unit pen that Symbol_Pen2 points to in the default colour, used for
    ''' outlines and connection lines. Default_Pen1, above it, is the thin 1-unit pen for fine
    ''' details such as X marks and trip lines.
    ''' </summary>
    Private Shared Default_Pen2 As Pen
    ''' <summary>
    ''' Fill brush in the default colour. Through Symbol_Brush it fills dots and arrowheads and
    ''' colours all label text.
    ''' </summary>
    Private Shared Default_Brush As Brush
    ''' <summary>
    ''' Separate brush of the same default colour that backs only the 1.5-wide Verschaltung pen.
    ''' </summary>
    Private Shared Default_Brush_Verschaltung As Brush
    ''' <summary>
    ''' Becomes Symbol_Pen_Verschaltung in the default colour, for the conductor marks and the
    ''' internal wiring of the distribution box.
    ''' </summary>
    Private Shared Default_Pen_Verschaltung As Pen

    'Für die Alternative Zeichenfarbe:
    Private Shared Alternative_Color As Color
    ''' <summary>
    ''' Alternative_Pen1, Alternative_Pen2, Alternative_Brush and Alternative_Pen_Verschaltung are
    ''' built together in SymbolDrawColorSetzen for the last non-default colour, which is stored in
    ''' Alternative_Color. They act as a one-slot cache: a colour that differs from both the default
    ''' and the cached one replaces the whole set.
    ''' </summary>
    Private Shared Alternative_Pen1 As Pen
    Private Shared Alternative_Pen2 As Pen
    Private Shared Alternative_Brush As Brush
    Private Shared Alternative_Pen_Verschaltung As Pen

    'Zugewiesene Symbolfarbe
    Private Shared SymbolDrawColor_old As Color
    ''' <summary>
    ''' Current drawing set read by the Draw functions. These four fields are assigned only in
    ''' SymbolDrawColorSetzen, either to the default set or to the alternative set, so once assigned
    ''' they point at one complete set of a single colour.
    ''' </summary>
    Private Shared Symbol_Pen1 As Pen
    Private Shared Symbol_Pen2 As Pen
    Private Shared Symbol_Pen_Verschaltung As Pen
    Private Shared Symbol_Brush As Brush

    ''' <summary>
    ''' White fill used by many consumer symbols so that their boxes and circles hide whatever lies
    ''' beneath them; Brushes.Transparent would leave it visible.
    ''' </summary>
    Private Shared Weiss As Brush = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))



    ''' <summary>
    ''' Zum unterscheiden ob mehrfache Symbole gleichen Typs angezeigt werden
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared SymbolObjekt As clsObjekt

    ''' <summary>
    ''' Runs once, before the first use of the class. It builds the default pens and brushes from
    ''' clsDef.Color_Default and freezes them together with the grey, dotted and white resources.
    ''' Freezing makes these shared WPF objects read-only, which lets WPF skip change notification
    ''' for them and allows them to be used from threads other than the one that created them.
    ''' </summary>
    Shared Sub New()

        ' Must run before the Freeze calls below, because setting DashStyle on a frozen pen raises
        ' an InvalidOperationException.
        Pen_Verschaltung_Dot.DashStyle = DashStyles.Dot

        ' clsDef.Color_Default is read here only once, when the class is first used, for the
        ' default brush, both default pens and the Verschaltung brush.
        Default_Brush = New SolidColorBrush(clsDef.Color_Default)
        Default_Pen1 = New Pen(Default_Brush, 1)
        Default_Pen2 = New Pen(Default_Brush, 2)
        Default_Brush_Verschaltung = New SolidColorBrush(clsDef.Color_Default)
        Default_Pen_Verschaltung = New Pen(Default_Brush_Verschaltung, 1.5)

        brush_Verschaltung_Gray.Freeze()
        Pen_Verschaltung_Dot.Freeze()
        Default_Pen1.Freeze()
        Default_Pen2.Freeze()
        Default_Brush.Freeze()
        Default_Brush_Verschaltung.Freeze()
        Default_Pen_Verschaltung.Freeze()
        Weiss.Freeze()

    End Sub
    ''' <summary>
    ''' Wählt das zu zeichnende Symbol einen bestimmten Typs aus
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Public Shared Function Symbol(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        'Zeichenfarben zuweisen
        If Optionen.SymbolDrawColor <> SymbolDrawColor_old Then
            ' Switches or rebuilds the shared pens only when the requested colour differs from the
            ' colour of the previous call. Example: for ten symbols in the default colour followed
            ' by one in red, SymbolDrawColorSetzen runs at most twice, once for the first default
            ' symbol and once for the red one. The other nine calls reuse the pens already held in
            ' the Symbol_* fields.
            Call SymbolDrawColorSetzen(Optionen.SymbolDrawColor)
            ' Stored after the switch so that the comparison above sees the colour the shared pens
            ' now hold.
            SymbolDrawColor_old = Optionen.SymbolDrawColor
        End If

        ' Dispatch by object class. A class ID without a case, or a Netzeinspeisung whose SymbolID
        ' is neither 0 nor 1, leaves the Select Case without returning and reaches Return Nothing,
        ' so callers must handle a Nothing result.
        Select Case Optionen.ClassID

            Case clsDef.enmClassID.Klemme : Return DrawKlemme(Optionen)
                'Klassen-Leitung
            Case clsDef.enmClassID.Leitung : Return Draw_ClsLeitung_3Adrig(Optionen)
            Case clsDef.enmClassID.Verlaengerung : Return Draw_ClsLeitung_Verlaengerung(Optionen)
            Case clsDef.enmClassID.Netzeinspeisung
                Select Case Optionen.SymbolID
                    ' SymbolID 0 draws the low-voltage grid box and 1 draws the medium-voltage
                    ' feed with two circles.
                    Case 0 : Return DrawNetzeinspeisung_NS(Optionen)
                    Case 1 : Return DrawNetzeinspeisung(Optionen)
                End Select
            Case clsDef.enmClassID.Motorschutz
                ' Only SymbolID 0 selects the short-circuit variant; every other value, including
                ' negative ones, selects DrawMotorSchutz.
                If Optionen.SymbolID = 0 Then
                    Return DrawMotorschutz_Kurzschlussschutz(Optionen)
                Else
                    Return DrawMotorSchutz(Optionen)
                End If
            Case clsDef.enmClassID.Kommentar : Return DrawKommentar(Optionen)
            Case clsDef.enmClassID.Sicherung_F : Return Draw_ClsSicherung_F(Optionen)
            Case clsDef.enmClassID.Sicherung_FI : Return Draw_ClsSicherung_FI(Optionen)
            Case clsDef.enmClassID.Sicherung_FLT : Return Draw_ClsSicherung_FLT(Optionen)
            Case clsDef.enmClassID.Sicherung_HAK : Return Draw_ClsSicherung_HAK(Optionen)
            Case clsDef.enmClassID.Sicherung_LS : Return Draw_ClsSicherung_LS(Optionen)
            Case clsDef.enmClassID.Sicherung_LSFI : Return Draw_ClsSicherung_LSFI(Optionen)
            Case clsDef.enmClassID.Sicherung_SHLS : Return Draw_ClsSicherung_SHLS(Optionen)
            Case clsDef.enmClassID.Leistungsschalter : Return DrawLeistungsschalter(Optionen)
            Case clsDef.enmClassID.Schalter_Normal : Return Draw_ClsSchalter_Normal(Optionen)
            Case clsDef.enmClassID.Zaehler : Return DrawZaehler(Optionen)
            Case clsDef.enmClassID.Zweig : Return DrawZweig(Optionen)
            Case clsDef.enmClassID.Verbraucher : Return DrawVerbraucher(Optionen)
            Case clsDef.enmClassID.Baustromverteiler : Return DrawBaustromverteiler(Optionen)
            Case clsDef.enmClassID.Verteilung : Return DrawVerteiler(Optionen)
        End Select

        ' Reached for unmatched class IDs and unmatched Netzeinspeisung symbol IDs.
        Return Nothing

    End Function

    ''' <summary>
    ''' Green used only for the debug labels written by Testausgabe.
    ''' </summary>
    Private Shared brush_Test As Brush = New SolidColorBrush(Color.FromArgb(255, 0, 128, 0))

    ''' <summary>
    ''' Writes the ID of the shared SymbolObjekt into the given context, centred at x = 50 below the
    ''' symbol line. It reads the shared field, not the Optionen, so the caller has to set
    ''' SymbolObjekt before requesting the symbol or the label shows whatever object was set before.
    ''' With SymbolObjekt set to Nothing it draws nothing.
    ''' </summary>
    Private Shared Sub Testausgabe(ByVal dc As DrawingContext)

        If SymbolObjekt IsNot Nothing Then
            Dim Text As String = CStr(SymbolObjekt.ID)
            ' At debug level 2, the branch ID is appended after a slash when the object belongs to
            ' a branch. For example, object 12 in branch 3 is shown as 12/3, while any other level
            ' shows only 12.
            If Anwendung.Programm.DebugAnzeige = 2 AndAlso SymbolObjekt.Zweig IsNot Nothing Then Text = Text & "/" & CStr(SymbolObjekt.Zweig.ID)
            ' Size 18 text anchored at (50, 65) with centred horizontal and top vertical
            ' alignment, so it sits under the line at y = 50 in the 100-unit symbol square.
            clsDrawing.ZeichneText(dc, Text, brush_Test, 18, New Point(50, 65), TextFont, 0, TextAlignment.Center, VerticalAlignment.Top)
        End If

    End Sub

#Region "allgemeine Zeichenbefehle für Symbol- und Raumeditor"

    ''' <summary>
    ''' Zeichnet das Auswahlrechteck
    ''' </summary>
    ''' <param name="mode">Editormodus (Bearbeiten/Einfügen)</param>
    ''' <param name="einzelAuswahl">Einzelauswahl oder Mehrfachauswahl</param>
    ''' <param name="rect">Umgebendes Rechteck</param>
    ''' <returns>Das fertige Symbol als DrawingVisual</returns>
    ''' <remarks>Umbenannt von "DrawAuswahlrechteck" in "DrawAuswahlRechteck". Klassenaufruf wie bisher "Symbole.DrawAuswahlrechteck(...)"</remarks>
    Public Shared Function DrawAuswahlRechteck(ByVal mode As EditorModus, ByVal einzelAuswahl As Boolean, ByVal rect As Rect) As DrawingVisual

        ' The mode decides fill and frame. Editing shows a royal blue frame 3 units wide with no
        ' fill; selection shows a translucent red fill with a thin dark red frame.
        Dim DrawingVisual As New DrawingVisual
        Dim Fillbrush As SolidColorBrush = Nothing      'F=Flächenfarbe
        Dim FramePen As Pen = Nothing                   'F=Rahmensymbolfarbe

        ' Modes without a case leave both Fillbrush and FramePen at Nothing, so the rounded
        ' rectangle below is then drawn with neither fill nor outline.
        Select Case mode

            Case EditorModus.Bearbeiten

                ' Editing accepts only a single selection. A multiple selection raises
                ' ArgumentException before anything is drawn.
                If Not einzelAuswahl Then
                    Throw New ArgumentException("Im Bearbeitenmodus ist nur die Einzelauswahl zulässig")
                Else
                    Fillbrush = Nothing
                    FramePen = New Pen(New SolidColorBrush(Colors.RoyalBlue), 3)
                End If

            ' Insert mode always raises ArgumentException, whatever einzelAuswahl says.
            Case EditorModus.Einfügen

                Throw New ArgumentException("Im Druckenmodus unzulässig")

            Case EditorModus.Auswahl

                ' A new brush is created on every call, so setting Opacity to 0.4 affects no other
                ' frame, and the selected symbols stay visible through the fill.
                Fillbrush = New SolidColorBrush(Colors.Red)
                Fillbrush.Opacity = 0.4
                FramePen = New Pen(Brushes.DarkRed, 1)

        End Select

        Using dc As DrawingContext = DrawingVisual.RenderOpen()

            ' Corner radius 5 in both directions. rect is in the caller's coordinates, not in the
            ' 100 by 100 symbol square.
            dc.DrawRoundedRectangle(Fillbrush, FramePen, rect, 5, 5)
            ' Same debug hook as in the symbol functions: any DebugAnzeige above 0 adds the
            ' Testausgabe label.
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            ' Closing the context commits the drawing content to the DrawingVisual; the Using
            ' block then disposes the context.
            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "allgemeine Zeichenbefehle für Symbol- und Raumeditor"

    ''' <summary>
    ''' Zeichnet ein einfarbiges ausgefülltes Rechteck mit Kantenradius 5
    ''' </summary>
    ''' <param name="brush">Farbe</param>
    ''' <returns>Das fertige Symbol als DrawingVisual</returns>
    ''' <remarks>Umbenannt von "DrawRechteck" à "DrawRect"</remarks>
    Public Shared Function DrawRect(ByVal brush As Brush) As DrawingVisual

        ' Fills the whole 0..100 symbol square with the given brush and no outline. The corners
        ' are square, since DrawRectangle takes no radius.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen()

            dc.DrawRectangle(brush, Nothing, New Rect(0, 0, 100, 100))
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet ein Rechteck für das Hintergrunsymbol des Schaltplaneditors
    ''' </summary>
    ''' <param name="brush">Farbe</param>
    ''' <returns>Das fertige Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Public Shared Function DrawVerteilerplanBackground(ByVal brush As Brush) As DrawingVisual

        ' Draws a rounded background plate slightly larger than the symbol square, so that it
        ' frames a symbol drawn on top of it.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen()

            'Hintergrundsymbol zeichnen
            Dim Randbreit As Integer = 10
            ' With Randbreit = 10 the plate runs from -10 to 110 on both axes (width 100 + 2 * 10
            ' = 120), and the corner radius is 10 - 5 = 5. Changing Randbreit moves the border and
            ' the radius together.
            dc.DrawRoundedRectangle(brush, Nothing, New Rect(-Randbreit, -Randbreit, 100 + 2 * Randbreit, 100 + 2 * Randbreit), Randbreit - 5, Randbreit - 5)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region " Spezielle Zeichenlemente "

    ''' <summary>
    ''' Draws a distribution bus whose shape depends on SymbolID. BW = 50 shifts the drawing so the
    ''' vertical bus runs at x = 50 and branch lines leave at y = 50.
    ''' </summary>
    Private Shared Function DrawVerteiler(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            'Verschaltung zeichnen
            If Optionen.Verschaltung IsNot Nothing Then Call DrawVerschaltung(dc, Optionen)

            ' The conductor marks above are drawn before any bus line, so the bus lines lie over
            ' them where they cross the line at y = 50.
            Dim BW As Integer = 50 'Breitenverschiebung
            Dim HV As Integer = 0 'Höhenvershiebung

            ' SymbolID 0 draws a full-height bus from y = 0 to 100 with a branch to the right
            ' edge. SymbolID 1 draws the same branch, but the bus stops at y = 70.
            If Optionen.SymbolID = 0 Then
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 50), New Point(BW + 50, HV + 50))
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 0), New Point(BW + 0, HV + 100))
            ElseIf Optionen.SymbolID = 1 Then
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 50), New Point(BW + 50, HV + 50))
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 0), New Point(BW + 0, HV + 70))
            ElseIf Optionen.SymbolID = 2 Then
                ' SymbolID 2 draws the bus alone. A negative Anzahl adds three short strokes from
                ' the top end (50, 0) down to y = 15, ending at x = 46, 50 and 54.
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 0), New Point(BW + 0, HV + 100))
                If Optionen.Anzahl < 0 Then
                    'Nullung
                    dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 0), New Point(BW + 0, HV + 15))
                    dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 0), New Point(BW - 4, HV + 15))
                    dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 0), New Point(BW + 4, HV + 15))
                End If
            ElseIf Optionen.SymbolID = 3 Then
                ' SymbolIDs 3 and 4 draw a horizontal line across the whole square (BW - 50 = 0 to
                ' BW + 50 = 100) with a vertical stub starting at y = 30. ID 3 continues the stub
                ' to the bottom edge; ID 4 stops it at y = 70.
                dc.DrawLine(Symbol_Pen2, New Point(BW - 50, HV + 50), New Point(BW + 50, HV + 50))
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 30), New Point(BW + 0, HV + 100))
                ' Among the SymbolIDs, only 3 and 4 add the debug label in this function.
                If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            ElseIf Optionen.SymbolID = 4 Then
                dc.DrawLine(Symbol_Pen2, New Point(BW - 50, HV + 50), New Point(BW + 50, HV + 50))
                dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 30), New Point(BW + 0, HV + 70))
                If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            End If

            ' Junction dot of radius 5 at the crossing point (50, 50), filled with the symbol
            ' brush. SymbolID 2, which has no branch, gets no dot. A SymbolID outside 0..4 draws
            ' only this dot and the conductor marks.
            If Optionen.SymbolID <> 2 Then dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(BW + 0, HV + 50), 5, 5)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet eventuelle Verschaltungen
    ''' </summary>
    ''' <param name="dc">Der DrawingContext</param>
    ''' <param name="Optionen">Die Symboloptionen (incl. Objekt-Variable)</param>
    ''' <returns>Objekt wurde verschaltet</returns>
    ''' <remarks></remarks>
    Private Shared Function DrawVerschaltung(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen) As Boolean

        'Kein Verschaltungsobjekt vorhanden
        If CShort(Optionen.Verschaltung.Param_Leiter) < 0 Then Return False

        ' Each mark is a slanted stroke 10 units wide and 18 high, from (offset - 5, 59) up to
        ' (offset + 5, 41). Starting at 64, the three phase conductors sit at 64, 69 and 74, the
        ' PEN mark at 82 and the PE mark at 90, with the PE bar centred at 95. DrawVerteiler, the
        ' caller, discards the returned Boolean.
        Dim offset As Integer = 64
        ' Param_Leiter is read as a bit mask: each conductor flag that is set gets a solid stroke
        ' in the symbol colour, and each cleared flag gets a grey dotted stroke. Example: with L1
        ' and L3 set and L2 cleared, solid strokes are drawn at 64 and 74 and a dotted one at 69.
        Dim Param_Leiter As Short = CShort(Optionen.Verschaltung.Param_Leiter)


        'Verschaltung:
        If (Param_Leiter And clsVerschaltung.LeiterFlags.L1) > 0 Then dc.DrawLine(Symbol_Pen_Verschaltung, New Point(offset - 5, 59), New Point(offset + 5, 41)) Else dc.DrawLine(Pen_Verschaltung_Dot, New Point(offset - 5, 59), New Point(offset + 5, 41))
        ' Each step of 5 moves to the next phase conductor. Every stroke reads the current offset,
        ' so the additions must stay in this order.
        offset = offset + 5
        If (Param_Leiter And clsVerschaltung.LeiterFlags.L2) > 0 Then dc.DrawLine(Symbol_Pen_Verschaltung, New Point(offset - 5, 59), New Point(offset + 5, 41)) Else dc.DrawLine(Pen_Verschaltung_Dot, New Point(offset - 5, 59), New Point(offset + 5, 41))
        offset = offset + 5
        If (Param_Leiter And clsVerschaltung.LeiterFlags.L3) > 0 Then dc.DrawLine(Symbol_Pen_Verschaltung, New Point(offset - 5, 59), New Point(offset + 5, 41)) Else dc.DrawLine(Pen_Verschaltung_Dot, New Point(offset - 5, 59), New Point(offset + 5, 41))
        'PEN-Klemme
        offset = offset + 8
        ' The PEN stroke, with its small dot at the top end, appears only when Param_PEN is PEN.
        ' For any other value the slot at 82 stays empty rather than dotted.
        If Optionen.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PEN Then
            dc.DrawLine(Symbol_Pen_Verschaltung, New Point(offset - 5, 59), New Point(offset + 5, 41))
            dc.DrawEllipse(Symbol_Brush, Nothing, New Point(offset + 5, 41), 2.5, 2.5)
        End If
        'PE-Klemme
        offset = offset + 8
        ' The PE stroke and its horizontal bar are drawn unconditionally, regardless of the
        ' Param_Leiter bits.
        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(offset - 5, 59), New Point(offset + 5, 41))
        offset = offset + 5
        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(offset - 4, 41), New Point(offset + 4, 41))
        ' A second dot at (93, 45), beside the PE bar, also marks the PEN case.
        If Optionen.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PEN Then dc.DrawEllipse(Symbol_Brush, Nothing, New Point(offset - 2, 45), 2.5, 2.5)

        Return True

    End Function

    ''' <summary>
    ''' Draws a terminal. The object is read through DirectCast as clsKlemme, so Optionen.Objekt
    ''' must be Nothing or a clsKlemme; any other type raises InvalidCastException.
    ''' </summary>
    Private Shared Function DrawKlemme(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            ' If either the phase or the neutral separation flag is set, a separable terminal is
            ' drawn: two terminal circles at x = 25 and 75, with a hinged link between posts at x
            ' = 40 and 60. Otherwise, and also when no object is given, a single terminal circle
            ' sits at x = 50.
            If Optionen.Objekt IsNot Nothing AndAlso (DirectCast(Optionen.Objekt, clsKlemme).Param_Aussenleitertrennung OrElse DirectCast(Optionen.Objekt, clsKlemme).Param_Neutralleitertrennung) Then
                ' The segments stop at 20 and 30, the rims of the radius-5 circle around x = 25,
                ' and likewise at 70 and 80 for the circle around x = 75, so the lines meet the
                ' circles without crossing them.
                dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
                dc.DrawLine(Symbol_Pen2, New Point(30, 50), New Point(40, 50))
                dc.DrawLine(Symbol_Pen2, New Point(40, 50), New Point(40, 35))
                dc.DrawLine(Symbol_Pen2, New Point(80, 50), New Point(100, 50))
                dc.DrawLine(Symbol_Pen2, New Point(60, 50), New Point(70, 50))
                dc.DrawLine(Symbol_Pen2, New Point(60, 50), New Point(60, 35))
                dc.DrawLine(Symbol_Pen2, New Point(40, 25), New Point(60, 35))

                ' Transparent instead of Nothing as fill makes the circle interior part of the
                ' drawing for WPF hit testing, so a click inside the circle still hits the symbol.
                dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(25, 50), 5, 5)
                dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(75, 50), 5, 5)
            Else
                ' The line stops 5 units before and after the centre, meeting the rim of the
                ' radius-5 circle at x = 45 and 55.
                dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(45, 50))
                dc.DrawLine(Symbol_Pen2, New Point(55, 50), New Point(100, 50))

                dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(50, 50), 5, 5)
            End If

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Draws a comment marker: a grey square 30 units wide, centred on the symbol line at (50, 50).
    ''' </summary>
    Private Shared Function DrawKommentar(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual
        Dim Pen As Pen = Nothing
        ' A new, unfrozen grey brush is created on every call instead of using the shared
        ' resources. The square therefore keeps this grey when the symbol colour changes; only its
        ' outline follows Symbol_Pen2.
        Dim Brush As Brush = New SolidColorBrush(Color.FromArgb(255, 170, 170, 170))
        Pen = IIf(Pen Is Nothing, New Pen(Brush, 2), Pen)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))

            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))
            ' Drawn after the line, so the opaque grey fill covers the line between x = 35 and 65.
            dc.DrawRectangle(Brush, Symbol_Pen2, New Rect(35, 35, 30, 30))

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function


#End Region

#Region "Leitungen"

    ''' <summary>
    ''' Draws a construction-site distribution box: leads on both sides, a 70 by 40 box with a
    ''' diagonal, an internal wiring path ending in an arrow and, when an object is given, a row of
    ''' protective devices along y = 40.
    ''' </summary>
    Private Shared Function DrawBaustromverteiler(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            Dim BW As Integer = 0 'Breitenverschiebung
            Dim HV As Integer = 0 'Höhenvershiebung

            dc.DrawLine(Symbol_Pen2, New Point(BW + 0, HV + 50), New Point(BW + 15, HV + 50))
            ' The box spans x 15 to 85 and y 30 to 70. The diagonal joins its lower left and upper
            ' right corners, and the leads continue the symbol line from the box sides to the
            ' square edges.
            dc.DrawRectangle(Brushes.Transparent, Symbol_Pen2, New Rect(BW + 15, HV + 30, 70, 40))
            dc.DrawLine(Symbol_Pen2, New Point(BW + 15, HV + 70), New Point(BW + 85, HV + 30))
            dc.DrawLine(Symbol_Pen2, New Point(BW + 85, HV + 50), New Point(BW + 100, HV + 50))
            'Verschaltung zeichnen
            dc.DrawLine(Symbol_Pen_Verschaltung, New Point(BW + 15, HV + 50), New Point(BW + 20, HV + 50))
            ' The internal wiring uses the thinner Verschaltung pen: short stubs at y = 50 inside
            ' both box walls, a left rail from y = 39.25 to 60.75, a right rail from 39.25 to
            ' 50.75, and a bottom run at y = 60 from x = 20 to the arrow tip at 55.
            dc.DrawLine(Symbol_Pen_Verschaltung, New Point(BW + 80, HV + 50), New Point(BW + 85, HV + 50))
            dc.DrawLine(Symbol_Pen_Verschaltung, New Point(BW + 20, HV + 39.25), New Point(BW + 20, HV + 60.75))
            dc.DrawLine(Symbol_Pen_Verschaltung, New Point(BW + 80, HV + 39.25), New Point(BW + 80, HV + 50.75))
            ' The triangle drawn next has its tip at (55, 60) and its base 6 units back at x = 49,
            ' 2 units above and below the run, so it points right along it.
            dc.DrawLine(Symbol_Pen_Verschaltung, New Point(BW + 20, HV + 60), New Point(BW + 55, HV + 60))
            'Verteiler
            dc.DrawGeometry(Symbol_Brush, Symbol_Pen2, clsDrawing.DreieckGeometry(New Point(BW + 55, HV + 60), New Point(BW + 55 - 6, HV + 60 + 2), New Point(BW + 55 - 6, HV + 60 - 2)))

            'Komponententrenner usw
            If Optionen.Objekt IsNot Nothing Then

                ' verschiebungX is the left edge of the next device slot. It starts at 20, and
                ' each device drawn moves it on by 20, so up to three devices fill 20..40, 40..60
                ' and 60..80. verschiebungY = 30 puts the device baseline, at verschiebungY + 10,
                ' on y = 40.
                Dim verschiebungX As Integer = 20
                Dim verschiebungY As Integer = 30
                ' CType requires Optionen.Objekt to be convertible to clsBaustromverteiler;
                ' otherwise it raises InvalidCastException.
                With CType(Optionen.Objekt, clsBaustromverteiler)
                    ' Circuit breaker slot: an open contact with a small X near the contact tip,
                    ' drawn in the Verschaltung pen and the thin pen.
                    If .Leistungsschalter IsNot Nothing Then
                        'Komponententrenner zeichnen:
                        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(verschiebungX + 13.14, verschiebungY + 10), New Point(verschiebungX + 20, verschiebungY + 10))
                        'Kreis
                        Dim points As New List(Of Point)
                        points.Add(New Point(verschiebungX + 0, verschiebungY + 10))
                        points.Add(New Point(verschiebungX + 6.7, verschiebungY + 10))
                        points.Add(New Point(verschiebungX + 13.94, verschiebungY + 6.02))
                        dc.DrawGeometry(Nothing, Symbol_Pen_Verschaltung, clsDrawing.PolygonGeometry(points))
                        'X zeichnen:
                        dc.DrawLine(Symbol_Pen1, New Point(verschiebungX + 12.2, verschiebungY + 10.98), New Point(verschiebungX + 14.1, verschiebungY + 9.1))
                        dc.DrawLine(Symbol_Pen1, New Point(verschiebungX + 14.1, verschiebungY + 10.98), New Point(verschiebungX + 12.2, verschiebungY + 9.1))

                        verschiebungX = verschiebungX + 20
                    End If
                    ' NH and LS share one slot. An NH fuse, drawn as a 10 by 4 box on the line,
                    ' wins when both are set; the LS is drawn only when NH is Nothing.
                    If .NH IsNot Nothing Then
                        'Sicherung
                        dc.DrawRectangle(Nothing, Symbol_Pen_Verschaltung, New Rect(verschiebungX + 5, verschiebungY + 8, 10, 4))
                        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(verschiebungX + 0, verschiebungY + 10), New Point(verschiebungX + 20, verschiebungY + 10))
                        verschiebungX = verschiebungX + 20
                    ElseIf .LS IsNot Nothing Then
                        'LS zeichnen:
                        dc.DrawLine(Symbol_Pen2, New Point(verschiebungX + 13.3, verschiebungY + 10), New Point(verschiebungX + 20, verschiebungY + 10))
                        'Kreis
                        Dim points As New List(Of Point)
                        ' Unlike the other devices, the LS contact and its arm use the 2-unit
                        ' Symbol_Pen2, so they appear heavier than the neighbouring devices.
                        points.Add(New Point(verschiebungX + 0, verschiebungY + 10))
                        points.Add(New Point(verschiebungX + 6.66, verschiebungY + 10))
                        points.Add(New Point(verschiebungX + 13.94, verschiebungY + 6.02))
                        dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(points))
                        'Arm + Spitze
                        dc.DrawLine(Symbol_Pen2, New Point(verschiebungX + 12, verschiebungY + 7), New Point(verschiebungX + 10.4, verschiebungY + 4))
                        dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(verschiebungX + 10.26, verschiebungY + 3.72), New Point(verschiebungX + 10.38, verschiebungY + 5.96), New Point(verschiebungX + 12.14, verschiebungY + 5)))
                        verschiebungX = verschiebungX + 20
                    End If
                    ' The residual current device slot comes last and advances verschiebungX like
                    ' the others.
                    If .RCD IsNot Nothing Then
                        'Zweig zeichnen:
                        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(verschiebungX + 13.42, verschiebungY + 10), New Point(verschiebungX + 20, verschiebungY + 10))

                        'Kreis:
                        Dim points As New List(Of Point)
                        points.Add(New Point(verschiebungX + 0, verschiebungY + 10))
                        points.Add(New Point(verschiebungX + 6.76, verschiebungY + 10))
                        points.Add(New Point(verschiebungX + 14.14, verschiebungY + 6))
                        dc.DrawGeometry(Nothing, Symbol_Pen_Verschaltung, clsDrawing.PolygonGeometry(points))
                        'Arm + Spitze
                        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(verschiebungX + 11.32, verschiebungY + 7.54), New Point(verschiebungX + 9.1, verschiebungY + 3.7))
                        dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(verschiebungX + 9.08, verschiebungY + 5.28), New Point(verschiebungX + 10.46, verschiebungY + 4.48), New Point(verschiebungX + 8.98, verschiebungY + 3.48)))
                        'X zeichnen:
                        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(verschiebungX + 7.6, verschiebungY + 3.36), New Point(verschiebungX + 9.48, verschiebungY + 2.16))
                        dc.DrawLine(Symbol_Pen_Verschaltung, New Point(verschiebungX + 8.52, verschiebungY + 2.72), New Point(verschiebungX + 7.2, verschiebungY + 0.4))

                        verschiebungX = verschiebungX + 20
                    End If
                    ' The bar along y = 40 starts where AnzahlSchutzorgane says the devices end,
                    ' not at verschiebungX, and always ends at x = 80. Example: with
                    ' AnzahlSchutzorgane = 2 it runs from 60 to 80. It meets the last device only
                    ' when that count equals the number of devices drawn above.
                    dc.DrawLine(Symbol_Pen_Verschaltung, New Point(20 + 20 * .AnzahlSchutzorgane, 40), New Point(80, 40))
                End With


            Else
                ' Without an object, the bar covers the whole row from x = 20 to 80.
                dc.DrawLine(Symbol_Pen_Verschaltung, New Point(BW + 20, HV + 40), New Point(BW + 80, HV + 40))
            End If


            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet eine Klassen-Leitung mit 3 Adern
    ''' </summary>
    ''' <param name="Optionen">Symbol-Optionen</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function Draw_ClsLeitung_3Adrig(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws a line symbol as a single stroke across the square. The optional text is centred
        ' above it in a box 100 wide starting at y = 32, in size 16.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))

            ' String.IsNullOrEmpty skips both Nothing and empty text, so no FormattedText is built
            ' for a missing label.
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 32, 100, 16, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet eine Klassen-Leitung mit 5 Adern
    ''' </summary>
    ''' <param name="Optionen">Symbol-Optionen</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function Draw_ClsLeitung_5Adrig(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Produces the same drawing as Draw_ClsLeitung_3Adrig; the number of cores does not show
        ' in the graphic.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))

            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 32, 100, 16, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet den Abgang-Verlängerung-Übergang
    ''' </summary>
    ''' <param name="Optionen">Symbol-Optionen</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function Draw_ClsLeitung_Verlaengerung(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws only the symbol line, with no label, so an extension looks like a plain continuous
        ' line.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Schaltschutz"

    ''' <summary>
    ''' Zeichnet ein Schaltschutzsymbol
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function DrawMotorSchutz(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws a motor protection switch: an open contact from the left lead, a zigzag linkage
        ' and a thermal trip arrow. The label goes below at y = 60 in size 14.
        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            'Verbindungsleitung zeichnen
            dc.DrawLine(Symbol_Pen2, New Point(67.2 - 0.7, 50), New Point(100, 50))

            'Schmelzsicherung zeichnen
            punktliste = New List(Of Point)
            ' Contact: the lead runs to x = 33.7 and the blade rises to (69.7, 30.1). The right
            ' lead starts at 67.2 - 0.7 = 66.5, below the blade tip, so the contact appears open.
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.7, 50))
            punktliste.Add(New Point(69.7, 30.1))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            '2. Wertasche
            punktliste = New List(Of Point)
            ' Six points form the zigzag linkage from the blade up to (47.4, 3.3), drawn as one
            ' geometry.
            punktliste.Add(New Point(64.6, 33.1))
            punktliste.Add(New Point(58.4, 22.4))
            punktliste.Add(New Point(68.2, 16.4))
            punktliste.Add(New Point(63.1, 7.5))
            punktliste.Add(New Point(53.3, 13.4))
            punktliste.Add(New Point(47.4, 3.3))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            'Thermisches Relais Auslösebereit
            dc.DrawLine(Symbol_Pen1, New Point(44, 8.7), New Point(81.7, 21.8))
            ' Arrowhead at the right end of the thin trip line from (44, 8.7) to (81.7, 21.8); the
            ' first triangle point is that end point.
            dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(81.7, 21.8), New Point(76.4, 17.4), New Point(74.8, 22)))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Same drawing as DrawMotorSchutz, plus a trip line with an arrowhead from the blade up
    ''' towards (33.6, 10.8). The rest of the geometry and the label position are identical, so a
    ''' change to the shared parts has to be repeated in both functions to keep them alike.
    ''' </summary>
    Private Shared Function DrawMotorschutz_Kurzschlussschutz(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen
            'Verbindungsleitung zeichnen
            dc.DrawLine(Symbol_Pen2, New Point(67.2 - 0.7, 50), New Point(100, 50))
            'Schmelzsicherung zeichnen
            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.7, 50))
            punktliste.Add(New Point(69.7, 30.1))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))

            'Linie zum Auslösen:
            dc.DrawLine(Symbol_Pen2, New Point(50.7, 40.5), New Point(35.8, 14.8))
            ' Arrowhead at the upper end of the trip line, near (35.8, 14.8), pointing up and to
            ' the left.
            dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(33.6, 10.8), New Point(41.1, 15.7), New Point(34.1, 19.8)))

            '2. Wertasche
            punktliste = New List(Of Point)
            punktliste.Add(New Point(64.6, 33.1))
            punktliste.Add(New Point(58.4, 22.4))
            punktliste.Add(New Point(68.2, 16.4))
            punktliste.Add(New Point(63.1, 7.5))
            punktliste.Add(New Point(53.3, 13.4))
            punktliste.Add(New Point(47.4, 3.3))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            'Thermisches Relais Auslösebereit
            dc.DrawLine(Symbol_Pen1, New Point(44, 8.7), New Point(81.7, 21.8))
            dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(81.7, 21.8), New Point(76.4, 17.4), New Point(74.8, 22)))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Netzeinspeisung"

    ''' <summary>
    ''' Zeichnet ein allgemeines Niederspannungsnetz
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function DrawNetzeinspeisung_NS(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws the low-voltage grid: a grey filled 90 by 80 box from (10, 10) to (100, 90), with
        ' the optional label below it at y = 92.
        Dim DrawingVisual As New DrawingVisual
        ' A fresh grey brush on every call; only the outline follows the symbol colour.
        Dim brush As Brush = New SolidColorBrush(Color.FromArgb(255, 170, 170, 170))

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawRectangle(brush, Symbol_Pen2, New Rect(10, 10, 90, 80))
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 92, 100, 16, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet ein allgemeine Mittelspannungsnetz
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function DrawNetzeinspeisung(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws the medium-voltage feed: a light grey box with two overlapping circles of radius
        ' 20 and leads on both sides.
        Dim DrawingVisual As New DrawingVisual
        Dim brush As Brush = New SolidColorBrush(Color.FromArgb(255, 230, 230, 230))

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawRectangle(brush, Symbol_Pen2, New Rect(10, 10, 85, 80))
            ' The circles centred at x = 40 and 65 overlap by 15 units. The left lead ends at 40 -
            ' 20 = 20 and the right one starts at 65 + 20 = 85, exactly at the circle rims.
            dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(40, 50), 20, 20)
            dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(65, 50), 20, 20)
            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
            dc.DrawLine(Symbol_Pen2, New Point(85, 50), New Point(100, 50))

            ' The label sits below the box at y = 92, and only when text is set.
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 92, 100, 16, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Schalter"

    ''' <summary>
    ''' Zeichnet einen normalen Schalter
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function Draw_ClsSchalter_Normal(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws a plain switch: the left lead runs to 33.5, the blade rises to (69.7, 30.1), and
        ' the right lead starts at 65.7, leaving a visible gap under the blade tip.
        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(65.7, 50), New Point(100, 50))

            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.5, 50))
            punktliste.Add(New Point(69.7, 30.1))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet einen Leistungsschalter
    ''' </summary>
    ''' <param name="Optionen">Die Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function DrawLeistungsschalter(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Circuit breaker: the same contact as the plain switch plus an X in the thin pen, centred
        ' near (65.75, 50.2), where the right lead begins.
        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(65.7, 50), New Point(100, 50))

            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.5, 50))
            punktliste.Add(New Point(69.7, 30.1))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            'X-Symbol zeichnen
            dc.DrawLine(Symbol_Pen1, New Point(61, 54.9), New Point(70.5, 45.5))
            dc.DrawLine(Symbol_Pen1, New Point(70.5, 54.9), New Point(61, 45.5))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Sicherung"

    ''' <summary>
    ''' Draws a 50 by 50 box with the fixed letters FS and an arrow pointing down out of the box
    ''' bottom. The optional label goes above the box at y = 0.
    ''' </summary>
    Private Shared Function Draw_ClsSchalter_Sperrschuetz(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawRectangle(Brushes.Transparent, Symbol_Pen2, New Rect(25, 25, 50, 50))
            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(25, 50))
            dc.DrawLine(Symbol_Pen2, New Point(75, 50), New Point(100, 50))

            ' The letters use the full width of 100 as their text box, so they are centred at x =
            ' 50 inside the box from 25 to 75, in size 30.
            DrawSymbolTextCenter(dc, "FS", 0, 34, 100, 30, True)

            'Anzahl + Bezeichnung zeichnen zeichnen:
            dc.DrawLine(Symbol_Pen2, New Point(50, 75), New Point(50, 90))
            ' The arrow shaft runs from the box bottom at y = 75 to 90, with two 5-unit barbs
            ' reaching back from the tip.
            dc.DrawLine(Symbol_Pen2, New Point(50, 90), New Point(45, 85))
            dc.DrawLine(Symbol_Pen2, New Point(50, 90), New Point(55, 85))

            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 0, 100, 14, True)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet eine Sicherung vom Typ Feinsicherung
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks>Feinsicherungen sind DIN VDE 0635-0638 genormt. Das Nennstromsymbol steht im DIN in der Mitte des Symbols, die Amperezahl in der Norm steht unterhalb des Symbols (0 bis 999)</remarks>
    Private Shared Function Draw_ClsSicherung_F(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws a fine-wire fuse: an unfilled 50 by 20 rectangle centred on the symbol line, so
        ' the line shows through it. The label goes below the box at y = 65.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawRectangle(Nothing, Symbol_Pen2, New Rect(25, 40, 50, 20))
            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))

            'Anzahl + Bezeichnung zeichnen zeichnen:

            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 65, 100, 14, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Draws a switch contact combined with a thin parallelogram along the blade and a small
    ''' circle-and-bar at the right contact. The label goes at y = 60.
    ''' </summary>
    Private Shared Function Draw_ClsSicherung_FLT(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            ' The right lead starts at 74.7, the x of the vertical bar drawn further down.
            dc.DrawLine(Symbol_Pen2, New Point(74.7, 50), New Point(100, 50))

            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(32.4, 50))
            punktliste.Add(New Point(68.2, 30.4))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            'Th. Arm
            punktliste = New List(Of Point)
            ' The first point (40.4, 51) is repeated as the last one, so the outline returns to
            ' its start and the parallelogram is closed.
            punktliste.Add(New Point(40.4, 51))
            punktliste.Add(New Point(61.9, 39.5))
            punktliste.Add(New Point(57.4, 31.3))
            punktliste.Add(New Point(35.9, 42.7))
            punktliste.Add(New Point(40.4, 51))
            dc.DrawGeometry(Nothing, Symbol_Pen1, clsDrawing.PolygonGeometry(punktliste))
            dc.DrawLine(Symbol_Pen1, New Point(74.7, 56.4), New Point(74.7, 43.9))
            ' A circle of radius 4.65 around x = 70.1 reaches x = 74.75, touching the bar at 74.7.
            dc.DrawEllipse(Brushes.Transparent, Symbol_Pen1, New Point(70.1, 50), 4.65, 4.65)


            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Draws a 60 by 60 box centred in the square, with the line passing through it. The label sits
    ''' inside the box at y = 55, below the line.
    ''' </summary>
    Private Shared Function Draw_ClsSicherung_HAK(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawRectangle(Nothing, Symbol_Pen2, New Rect(20, 20, 60, 60))
            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 55, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Draws a residual current device: the open contact, a trip line with a filled arrowhead, and
    ''' two short strokes near the top.
    ''' </summary>
    Private Shared Function Draw_ClsSicherung_FI(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(67.1, 50), New Point(100, 50))
            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.8, 50))
            punktliste.Add(New Point(70.7, 30))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            ' The trip line runs from the blade at (56.6, 37.7) up to (45.5, 18.5); the triangle
            ' drawn next sits on its upper end.
            dc.DrawLine(Symbol_Pen2, New Point(56.6, 37.7), New Point(45.5, 18.5))
            dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(45.4, 26.4), New Point(52.3, 22.4), New Point(44.9, 17.4)))
            dc.DrawLine(Symbol_Pen2, New Point(38, 16.8), New Point(47.4, 10.8))
            dc.DrawLine(Symbol_Pen2, New Point(42.6, 13.6), New Point(36, 2))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Zeichnet eine Sicherung vom Typ LS
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function Draw_ClsSicherung_LS(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws a miniature circuit breaker: the open contact plus an arm with a filled arrowhead.
        ' The label goes at y = 60.
        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            'Verschaltung zeichnen
            dc.DrawLine(Symbol_Pen2, New Point(66.5, 50), New Point(100, 50))
            'KreisA
            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.3, 50))
            punktliste.Add(New Point(69.7, 30.1))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))

            'Arm A
            dc.DrawLine(Symbol_Pen2, New Point(60, 35), New Point(52, 20))
            ' Arrowhead around the upper end of the arm at (52, 20).
            dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(51.3, 18.6), New Point(51.9, 29.8), New Point(60.7, 25)))

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Draws the LS contact with a longer arm and adds a small box holding the letter S at the
    ''' upper left.
    ''' </summary>
    Private Shared Function Draw_ClsSicherung_SHLS(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            'Verschaltung zeichnen:
            dc.DrawLine(Symbol_Pen2, New Point(67.1, 50), New Point(100, 50))
            'KreisA
            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.8, 50))
            punktliste.Add(New Point(70.7, 30))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            'Arm A
            dc.DrawLine(Symbol_Pen2, New Point(56.6, 37.6), New Point(40, 8.9))
            dc.DrawGeometry(Symbol_Brush, Nothing, clsDrawing.DreieckGeometry(New Point(39.4, 7.8), New Point(39.9, 16.9), New Point(46.9, 12.8)))
            punktliste = New List(Of Point)
            ' The box runs from (14, 8) to (32, 28) and is closed by repeating (14, 28). Its
            ' horizontal centre, (14 + 32) / 2 = 23, is the x at which the S is centred.
            punktliste.Add(New Point(14, 28))
            punktliste.Add(New Point(32, 28))
            punktliste.Add(New Point(32, 8))
            punktliste.Add(New Point(14, 8))
            punktliste.Add(New Point(14, 28))
            dc.DrawGeometry(Nothing, Symbol_Pen1, clsDrawing.PolygonGeometry(punktliste))
            ' Uses the clsDrawing text helper with Symbol_Brush, so the letter follows the symbol
            ' colour. It is top-aligned at y = 8.6, just inside the top of the box.
            Call clsDrawing.ZeichneText(dc, "S", Symbol_Brush, 16, New Point(23, 8.6), TextFont, 0, TextAlignment.Center, VerticalAlignment.Top)

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

    ''' <summary>
    ''' Draws the LS contact with one arm and arrowhead, then a second arm, arrowhead and two spark
    ''' strokes, all moved by the translation below.
    ''' </summary>
    Private Shared Function Draw_ClsSicherung_LSFI(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual
        Dim punktliste As List(Of Point)

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            'Verschaltung zeichnen:
            dc.DrawLine(Symbol_Pen2, New Point(67.1, 50), New Point(100, 50))
            'KreisA
            punktliste = New List(Of Point)
            punktliste.Add(New Point(0, 50))
            punktliste.Add(New Point(33.8, 50))
            punktliste.Add(New Point(70.7, 30))
            dc.DrawGeometry(Nothing, Symbol_Pen2, clsDrawing.PolygonGeometry(punktliste))
            'Arm A
            dc.DrawLine(Symbol_Pen2, New Point(45.2, 43.8), New Point(35.6, 27.9))
            dc.DrawGeometry(Symbol_Brush, Symbol_Pen2, clsDrawing.DreieckGeometry(New Point(35, 32), New Point(39.8, 29.2), New Point(34.1, 25.1)))

            ' One TransformGroup holding TranslateTransform(16, -9) is shared by the second
            ' triangle and the three line geometries, so all of them move 16 right and 9 up
            ' together. Example: the triangle point (35, 32) is drawn at (51, 23).
            Dim rTsymbol As New TransformGroup
            rTsymbol.Children.Add(New TranslateTransform(16, -9))
            ' Same triangle points as the first arrowhead; only the transform puts it in a
            ' different place.
            Dim rdreiecksymbol As Geometry = clsDrawing.DreieckGeometry(New Point(35, 32), New Point(39.8, 29.2), New Point(34.1, 25.1))
            rdreiecksymbol.Transform = rTsymbol
            dc.DrawGeometry(Symbol_Brush, Symbol_Pen2, rdreiecksymbol)
            ' LineGeometry takes the transform in its constructor. A line encloses no area, so the
            ' fill brush passed to DrawGeometry has no visible effect; only the pen draws it.
            Dim rarm As New LineGeometry(New Point(45.2, 43.8), New Point(35.6, 27.9), rTsymbol)
            Dim rSparke1 As New LineGeometry(New Point(26, 22.8), New Point(36.1, 16.9), rTsymbol)
            Dim rSparke2 As New LineGeometry(New Point(31.0, 19.9), New Point(24.1, 8.2), rTsymbol)
            dc.DrawGeometry(Symbol_Brush, Symbol_Pen2, rarm)
            dc.DrawGeometry(Symbol_Brush, Symbol_Pen2, rSparke1)
            dc.DrawGeometry(Symbol_Brush, Symbol_Pen2, rSparke2)

            'Anzahl + Bezeichnung zeichnen zeichnen:
            If Not String.IsNullOrEmpty(Optionen.Text) Then DrawSymbolTextCenter(dc, Optionen.Text, 0, 60, 100, 14, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Zähler"

    ''' <summary>
    ''' Draws an energy meter: a 70 by 66 box with a header strip above y = 30 and leads to both
    ''' edges. Optionen.Text is not drawn by this function.
    ''' </summary>
    Private Shared Function DrawZaehler(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawRectangle(Nothing, Symbol_Pen2, New Rect(15, 17, 70, 66))
            dc.DrawLine(Symbol_Pen2, New Point(15, 30), New Point(85, 30))
            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(15, 50))
            dc.DrawLine(Symbol_Pen2, New Point(85, 50), New Point(100, 50))
            ' kWh is centred across the full width at y = 38, below the header strip, in size 25.
            DrawSymbolTextCenter(dc, "kWh", 0, 38, 100, 25, False)

            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)
            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Zweig"

    ''' <summary>
    ''' Draws a branch marker: the symbol line with two filled dots of radius 4.3 at x = 18.5 and
    ''' 75.7, each crossed by a vertical stroke from y = 35.7 to 64.2.
    ''' </summary>
    Private Shared Function DrawZweig(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(100, 50))
            dc.DrawEllipse(Symbol_Brush, Nothing, New Point(18.5, 50), 4.3, 4.3)
            dc.DrawEllipse(Symbol_Brush, Nothing, New Point(75.7, 50), 4.3, 4.3)
            dc.DrawLine(Symbol_Pen2, New Point(18.5, 35.7), New Point(18.5, 64.2))
            dc.DrawLine(Symbol_Pen2, New Point(75.7, 35.7), New Point(75.7, 64.2))

            dc.Close()

        End Using

        Return DrawingVisual

    End Function

#End Region

#Region "Klasse Verbraucher"

    ''' <summary>
    ''' Zeichnet ein Verbrauchersymbol
    ''' </summary>
    ''' <param name="Optionen">Symboloptionen (incl. Objekt)</param>
    ''' <returns>Das Symbol als DrawingVisual</returns>
    ''' <remarks></remarks>
    Private Shared Function DrawVerbraucher(ByVal Optionen As clsDef.stcSymbolOptionen) As DrawingVisual

        ' Draws a consumer by calling one helper, chosen by SymbolID, that paints into the same
        ' DrawingContext, then adds the quantity text. An ID without a case draws no consumer
        ' graphic, but the quantity and the debug label are still drawn.
        Dim DrawingVisual As New DrawingVisual

        Using dc As DrawingContext = DrawingVisual.RenderOpen

            'Symbol zeichnen
            Select Case Optionen.SymbolID
                ' Select Case matches by value, so the cases need not be in numeric order. Several
                ' IDs share a helper; for example, 6 and 52 both draw the socket.
                Case 0 : DrawVerbraucher_Allgemein1L(dc, Optionen)
                Case 1 : DrawVerbraucher_Allgemein2L(dc, Optionen)
                Case 2 : DrawVerbraucher_Allgemein3L(dc, Optionen)
                Case 3 : DrawVerbraucher_GluehLampe(dc, Optionen)
                Case 8 : DrawVerbraucher_Heizung(dc, Optionen)
                Case 9 : DrawVerbraucher_eHerd(dc, Optionen)
                Case 7 : DrawVerbraucher_eHHGeraet(dc, Optionen)
                Case 5 : DrawVerbraucher_eMotor(dc, Optionen)
                Case 6 : DrawVerbraucher_eSteckdose(dc, Optionen)
                Case 10 : DrawVerbraucher_eVentilator(dc, Optionen)
                Case 4 : DrawVerbraucher_eWarmwasser(dc, Optionen)
                Case 11 : DrawVerbraucher_eKuehlgeraet(dc, Optionen)
                Case 12 : DrawVerbraucher_eDurchlauferhitzer(dc, Optionen)
                Case 13 : DrawVerbraucher_eHeisswasserSpeicher30(dc, Optionen)
                Case 15 : DrawVerbraucher_enHerd4(dc, Optionen)
                Case 14 : DrawVerbraucher_eHeisswasserSpeicher80(dc, Optionen)
                Case 16 : DrawVerbraucher_enFriteuse(dc, Optionen)
                Case 17 : DrawVerbraucher_enTiefkuehlGeraet(dc, Optionen)
                Case 18 : DrawVerbraucher_enSpuelMaschine(dc, Optionen)
                Case 19 : DrawVerbraucher_enHandtrockner(dc, Optionen)
                Case 20 : DrawVerbraucher_enHeisswassergeraet(dc, Optionen)
                Case 21 : DrawVerbraucher_enKlimaGeraet(dc, Optionen)
                Case 23 : DrawVerbraucher_enRaumHeizung(dc, Optionen)
                Case 24 : DrawVerbraucher_enSpeicherOfen(dc, Optionen)
                Case 25 : DrawVerbraucher_enSpeicherOfenLuefter(dc, Optionen)
                Case 22 : DrawVerbraucher_enMikrowelle(dc, Optionen)
                Case 26 : DrawVerbraucher_enRauchmelder(dc, Optionen)
                Case 27 : DrawVerbraucher_enBrandmelder(dc, Optionen)
                Case 28 : DrawVerbraucher_enEinbruchsmelder(dc, Optionen)
                Case 29 : DrawVerbraucher_enGleichrichter(dc, Optionen)
                Case 30 : DrawVerbraucher_enElektroAllgemein(dc, Optionen)

                Case 35 : DrawVerbraucher_enKuechenmaschine(dc, Optionen)
                Case 31 : DrawVerbraucher_enLeuchtstoff1(dc, Optionen)
                Case 32 : DrawVerbraucher_enLeuchtstoff2(dc, Optionen)
                Case 33 : DrawVerbraucher_enLeuchtstoff3(dc, Optionen)
                Case 34 : DrawVerbraucher_enLeuchtstoff4(dc, Optionen)

                Case 36 : DrawVerbraucher_enLampeMitSteckdose(dc, Optionen)
                Case 37 : DrawVerbraucher_enLampeMitSchalter(dc, Optionen)
                Case 38 : DrawVerbraucher_enLampeMitDimmer(dc, Optionen)
                Case 39 : DrawVerbraucher_enScheinwerfer(dc, Optionen)
                Case 40 : DrawVerbraucher_enSicherheitsleuchteKreis(dc, Optionen)
                Case 46 : DrawVerbraucher_enWaschmaschineOhne(dc, Optionen)
                Case 42 : DrawVerbraucher_enWaschmaschineMit(dc, Optionen)
                Case 43 : DrawVerbraucher_enBackofen(dc, Optionen)
                Case 44 : DrawVerbraucher_enWaermePlatte(dc, Optionen)
                Case 47 : DrawVerbraucher_enBlitzgeraet(dc, Optionen)
                Case 48 : DrawVerbraucher_enKompensationsanlage(dc, Optionen)
                Case 49 : DrawVerbraucher_enSolargeraet(dc, Optionen)
                Case 50 : DrawVerbraucher_enVerteiler(dc, Optionen)
                Case 51 : DrawVerbraucher_enGenerator(dc, Optionen)
                Case 45 : DrawVerbraucher_enTrockner(dc, Optionen)
                Case 52 : DrawVerbraucher_eSteckdose(dc, Optionen)

                ' The codes 301 to 324 form three groups, 30x, 31x and 32x. In each group the last
                ' digit picks the same tube helper as IDs 31 to 34: 301, 311 and 321 all draw what
                ' 31 draws.
                Case 301 : DrawVerbraucher_enLeuchtstoff1(dc, Optionen)
                Case 302 : DrawVerbraucher_enLeuchtstoff2(dc, Optionen)
                Case 303 : DrawVerbraucher_enLeuchtstoff3(dc, Optionen)
                Case 304 : DrawVerbraucher_enLeuchtstoff4(dc, Optionen)
                Case 311 : DrawVerbraucher_enLeuchtstoff1(dc, Optionen)
                Case 312 : DrawVerbraucher_enLeuchtstoff2(dc, Optionen)
                Case 313 : DrawVerbraucher_enLeuchtstoff3(dc, Optionen)
                Case 314 : DrawVerbraucher_enLeuchtstoff4(dc, Optionen)
                Case 321 : DrawVerbraucher_enLeuchtstoff1(dc, Optionen)
                Case 322 : DrawVerbraucher_enLeuchtstoff2(dc, Optionen)
                Case 323 : DrawVerbraucher_enLeuchtstoff3(dc, Optionen)
                Case 324 : DrawVerbraucher_enLeuchtstoff4(dc, Optionen)

                Case 999 : DrawVerbraucher_enDummy(dc, Optionen)

                Case 401 : DrawVerbraucher_enHalogenTrafo(dc, Optionen)
                Case 421 : DrawVerbraucher_enHalogenEVG(dc, Optionen)
            End Select

            ' The quantity text is drawn after the consumer graphic, so it lies on top.
            ' DrawTextAnzahl writes it only when Anzahl is above 1.
            DrawTextAnzahl(dc, Optionen.Anzahl, 15)
            If Anwendung.Programm.DebugAnzeige > 0 Then Testausgabe(dc)

            dc.Close()

        End Using

        Return DrawingVisual


    End Function

    'Die einzelnen Verbrauchersymbole zeichnen:

    Private Shared Sub DrawVerbraucher_Allgemein1L(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet allgemeinen 1-Leiter-Verbraucher
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(10, 50))
        ' A left lead into a white box (10..45) and a filled box (45..80) on the line, then a
        ' right lead to x = 99 ending in a short vertical bar from y = 45 to 55.
        dc.DrawLine(Symbol_Pen2, New Point(80, 50), New Point(99, 50))
        dc.DrawLine(Symbol_Pen2, New Point(99, 45), New Point(99, 55))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(10, 40, 35, 20))
        dc.DrawRectangle(Symbol_Brush, Symbol_Pen2, New Rect(45, 40, 35, 20))
    End Sub

    ''' <summary>
    ''' The same two boxes as the one-conductor variant, but with only the left lead and no end bar.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_Allgemein2L(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet allgemeinen 2-Leiter-Verbraucher
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(10, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(10, 40, 35, 20))
        dc.DrawRectangle(Symbol_Brush, Symbol_Pen2, New Rect(45, 40, 35, 20))
    End Sub

    ''' <summary>
    ''' Produces the same drawing as DrawVerbraucher_Allgemein1L.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_Allgemein3L(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet allgemeinen 3-Leiter-Verbraucher
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(10, 50))
        dc.DrawLine(Symbol_Pen2, New Point(80, 50), New Point(99, 50))
        dc.DrawLine(Symbol_Pen2, New Point(99, 45), New Point(99, 55))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(10, 40, 35, 20))
        dc.DrawRectangle(Symbol_Brush, Symbol_Pen2, New Rect(45, 40, 35, 20))
    End Sub

    ''' <summary>
    ''' The lead ends at x = 40, the centre of the X whose strokes run from 26 to 54 on both axes.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_GluehLampe(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet die Glühlampe
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(40, 50))
        dc.DrawLine(Symbol_Pen2, New Point(26, 36), New Point(54, 64))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(26, 64))
    End Sub

    ''' <summary>
    ''' The lead ends at x = 25, the left rim of the radius-25 circle around (50, 50); a vertical
    ''' bar crosses the lead at x = 10.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_Heizung(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet Heizungssymbol
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(25, 50))
        dc.DrawLine(Symbol_Pen2, New Point(10, 35), New Point(10, 65))
        dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(50, 50), 25, 25)
    End Sub

    ''' <summary>
    ''' A white 40 by 40 box from (20, 30) with three filled plates of radius 4: one at the top
    ''' centre and two below it.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eHerd(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Herd
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(40, 42), 4, 4)
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(30, 58), 4, 4)
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(50, 58), 4, 4)
    End Sub

    ''' <summary>
    ''' A plain white 60 by 40 box fed from the left; the hot water boiler helper draws the same
    ''' picture.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eHHGeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrisches Hausgerät
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 60, 40))
    End Sub

    ''' <summary>
    ''' The lead ends at the rim of the radius-25 circle at x = 25. The M is centred in a text box
    ''' 20 wide starting at x = 40, which puts it at x = 50.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eMotor(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Motor
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(25, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(50, 50), 25, 25)
        DrawSymbolTextCenter(dc, "M", 40, 40, 20, 20, False)

    End Sub

    ''' <summary>
    ''' A circle of radius 15 around (50, 50) with an S-shaped wave across its middle. The lead ends
    ''' at the rim, x = 35.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enDummy(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)

        Dim geometry As New PathGeometry
        Dim pthFigure As New PathFigure

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(35, 50))
        dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(50, 50), 15, 15)

        ' The figure is added before its start point and segments are set. The geometry holds the
        ' figure object itself, so the later changes still appear when it is drawn.
        geometry.Figures.Add(pthFigure)

        pthFigure.StartPoint = New Point(40, 50)
        ' Each arc spans 10 units but asks for radii of only 0.7 by 1. WPF scales an arc's ellipse
        ' up when it is too small to reach the end point, so each segment becomes a half ellipse,
        ' and the opposite sweep directions bend the two halves to opposite sides.
        pthFigure.Segments.Add(New ArcSegment(New Point(50, 50), New Size(0.7, 1), 0, False, SweepDirection.Clockwise, True))
        pthFigure.Segments.Add(New ArcSegment(New Point(60, 50), New Size(0.7, 1), 0, False, SweepDirection.Counterclockwise, True))
        dc.DrawGeometry(Nothing, Symbol_Pen2, geometry)

    End Sub

    ''' <summary>
    ''' A socket: the lead runs to a vertical bar at x = 20, followed by an arc from (40, 70) to
    ''' (40, 30). The requested radius of 1 is too small for the 40-unit span, so WPF enlarges it to
    ''' a half circle of radius 20.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eSteckdose(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Steckdose
        Dim geometry As New PathGeometry
        Dim pthFigure As New PathFigure
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(20, 70))

        geometry.Figures.Add(pthFigure)

        pthFigure.StartPoint = New Point(40, 70)
        pthFigure.Segments.Add(New ArcSegment(New Point(40, 30), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen2, geometry)
    End Sub

    ''' <summary>
    ''' The lead ends at x = 30, the left rim of the radius-20 circle around (50, 50); two nearly
    ''' vertical strokes cross the inside.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eVentilator(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet Ventilatorsymbol
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(30, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(50, 50), 20, 20)
        dc.DrawLine(Symbol_Pen2, New Point(48, 30), New Point(43, 67))
        dc.DrawLine(Symbol_Pen2, New Point(52, 30), New Point(57, 67))
    End Sub

    ''' <summary>
    ''' The same white 60 by 40 box as the household appliance helper.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eWarmwasser(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Warmwasserboiler
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 60, 40))
    End Sub

    ''' <summary>
    ''' The household appliance box with one mark made of two crossing diagonals and a short
    ''' horizontal stroke at y = 50.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eKuehlgeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Kuehlkasten
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 60, 40))
        dc.DrawLine(Symbol_Pen2, New Point(36, 55), New Point(42, 45))
        dc.DrawLine(Symbol_Pen2, New Point(42, 55), New Point(36, 45))
        dc.DrawLine(Symbol_Pen2, New Point(36, 50), New Point(43, 50))
    End Sub

    ''' <summary>
    ''' A white circle of radius 20 at (40, 50) with a small centre ring; a right lead from the rim
    ''' at 60 to 90, crossed by a bar at x = 80; and a short arrow pointing right along y = 60
    ''' inside the circle.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eDurchlauferhitzer(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Durchlauferhitzer

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 20, 20)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)
        dc.DrawLine(Symbol_Pen2, New Point(60, 50), New Point(90, 50))
        dc.DrawLine(Symbol_Pen2, New Point(80, 40), New Point(80, 60))

        dc.DrawLine(Symbol_Pen2, New Point(34, 60), New Point(45, 60))
        dc.DrawLine(Symbol_Pen2, New Point(45, 60), New Point(40, 58))
        dc.DrawLine(Symbol_Pen2, New Point(45, 60), New Point(40, 62))

    End Sub

    ''' <summary>
    ''' The storage heaters for 30 and 80 litres produce the same drawing: the flow heater without
    ''' its arrow.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eHeisswasserSpeicher30(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Heisswasserspeicher < 30 l

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 20, 20)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)
        dc.DrawLine(Symbol_Pen2, New Point(60, 50), New Point(90, 50))
        dc.DrawLine(Symbol_Pen2, New Point(80, 40), New Point(80, 60))

    End Sub

    ''' <summary>
    ''' Same drawing as DrawVerbraucher_eHeisswasserSpeicher30.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_eHeisswasserSpeicher80(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Heisswasserspeicher > 80 l

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 20, 20)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)
        dc.DrawLine(Symbol_Pen2, New Point(60, 50), New Point(90, 50))
        dc.DrawLine(Symbol_Pen2, New Point(80, 40), New Point(80, 60))

    End Sub

    ''' <summary>
    ''' Four filled plates at the corners of a 20-unit square centred on (40, 50).
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enHerd4(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet elektrischen Herd mit vier Elementen

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(30, 42), 4, 4)
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(30, 58), 4, 4)
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(50, 42), 4, 4)
        dc.DrawEllipse(Symbol_Brush, Symbol_Pen2, New Point(50, 58), 4, 4)

    End Sub

    ''' <summary>
    ''' A circle with a horizontal chord at y = 55 and a small ring below it at (40, 63).
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enFriteuse(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine elektrische Friteuse

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 20, 20)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 63), 2, 2)
        dc.DrawLine(Symbol_Pen2, New Point(21, 55), New Point(59, 55))

    End Sub

    ''' <summary>
    ''' The refrigerator mark repeated three times inside a 40 by 40 box, at x = 26, 36 and 46 in
    ''' steps of 10.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enTiefkuehlGeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen elektrischen Tiefkuehlschrank?

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawLine(Symbol_Pen2, New Point(26, 55), New Point(32, 45))
        dc.DrawLine(Symbol_Pen2, New Point(32, 55), New Point(26, 45))
        dc.DrawLine(Symbol_Pen2, New Point(26, 50), New Point(33, 50))

        dc.DrawLine(Symbol_Pen2, New Point(36, 55), New Point(42, 45))
        dc.DrawLine(Symbol_Pen2, New Point(42, 55), New Point(36, 45))
        dc.DrawLine(Symbol_Pen2, New Point(36, 50), New Point(43, 50))

        dc.DrawLine(Symbol_Pen2, New Point(46, 55), New Point(52, 45))
        dc.DrawLine(Symbol_Pen2, New Point(52, 55), New Point(46, 45))
        dc.DrawLine(Symbol_Pen2, New Point(46, 50), New Point(53, 50))

    End Sub

    ''' <summary>
    ''' A box with a circle of radius 12 and a centre ring. Four diagonals start at the box corners
    ''' and stop near the circle.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enSpuelMaschine(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine elektrische Spülmaschine

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 12, 12)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(32, 42))
        dc.DrawLine(Symbol_Pen2, New Point(20, 70), New Point(32, 58))
        dc.DrawLine(Symbol_Pen2, New Point(60, 30), New Point(48, 42))
        dc.DrawLine(Symbol_Pen2, New Point(60, 70), New Point(48, 58))

    End Sub

    ''' <summary>
    ''' A box with four 10 by 10 cells along its top edge covering x 20..60, and below them a small
    ''' circle with an upright bar.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enHandtrockner(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen elektrischen Handtrockner

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 10, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(30, 30, 10, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(40, 30, 10, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(50, 30, 10, 10))


        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 53), 7, 7)
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(40 - 3, 48, 6, 15))


    End Sub

    ''' <summary>
    ''' A circle with five vertical strokes at x = 25, 32, 40, 48 and 55, each shortened to stay
    ''' roughly inside the rim.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enHeisswassergeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet ein elektrischen Heisswassergerät

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 20, 20)

        dc.DrawLine(Symbol_Pen2, New Point(25, 38), New Point(25, 62))
        dc.DrawLine(Symbol_Pen2, New Point(32, 32), New Point(32, 67))
        dc.DrawLine(Symbol_Pen2, New Point(40, 30), New Point(40, 70))
        dc.DrawLine(Symbol_Pen2, New Point(48, 32), New Point(48, 67))
        dc.DrawLine(Symbol_Pen2, New Point(55, 38), New Point(55, 62))

    End Sub

    ''' <summary>
    ''' The same top cells as the hand dryer, with a cross and a horizontal stroke below them.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enKlimaGeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet ein elektrischen Klimagerät

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 10, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(30, 30, 10, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(40, 30, 10, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(50, 30, 10, 10))

        dc.DrawLine(Symbol_Pen2, New Point(35, 50), New Point(45, 61))
        dc.DrawLine(Symbol_Pen2, New Point(45, 49), New Point(35, 60))
        dc.DrawLine(Symbol_Pen2, New Point(35, 55), New Point(45, 55))

    End Sub

    ''' <summary>
    ''' Eight bars 5 wide start at x = 15 and step right by 5 while their height drops by 5, from 45
    ''' to 10, giving a falling staircase inside the box. A right lead leaves at x = 60.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enRaumHeizung(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine elektrische Raumheizung

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(10, 23, 50, 55))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(15, 28, 5, 45))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 28, 5, 40))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(25, 28, 5, 35))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(30, 28, 5, 30))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(35, 28, 5, 25))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(40, 28, 5, 20))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(45, 28, 5, 15))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(50, 28, 5, 10))

        dc.DrawLine(Symbol_Pen2, New Point(60, 50), New Point(80, 50))

    End Sub

    ''' <summary>
    ''' Four bars 10 wide at x = 15, 25, 35 and 45, whose heights fall by 10 from 45 to 15.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enSpeicherOfen(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen elektrischen Speicherofen

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(10, 23, 50, 55))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(15, 28, 10, 45))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(25, 28, 10, 35))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(35, 28, 10, 25))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(45, 28, 10, 15))

    End Sub

    ''' <summary>
    ''' A box with a small fan circle on the left and five stepped bars on the right. The last
    ''' rectangle has height 0, so it shows only as a line at y = 40.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enSpeicherOfenLuefter(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Speicherofen mit Luefter
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(10, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(10, 35, 60, 30))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(25, 50), 8, 8)
        dc.DrawLine(Symbol_Pen2, New Point(24, 42), New Point(21, 55))
        dc.DrawLine(Symbol_Pen2, New Point(26, 42), New Point(29, 55))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(40, 40, 5, 20))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(45, 40, 5, 15))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(50, 40, 5, 10))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(55, 40, 5, 5))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(60, 40, 5, 0))
        dc.DrawLine(Symbol_Pen2, New Point(70, 50), New Point(90, 50))
    End Sub

    ''' <summary>
    ''' Three identical waves drawn with the thin pen at y = 43, 50 and 57. Each is made of two arcs
    ''' running from x = 32 over 40 to 48.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enMikrowelle(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Mikrowelle

        Dim geometry As New PathGeometry
        Dim pthFigure As New PathFigure

        Dim geometry2 As New PathGeometry
        Dim pthFigure2 As New PathFigure

        Dim geometry3 As New PathGeometry
        Dim pthFigure3 As New PathFigure

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))

        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))


        geometry.Figures.Add(pthFigure)

        pthFigure.StartPoint = New Point(40 - 8, 50)
        pthFigure.Segments.Add(New ArcSegment(New Point(40, 50), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))
        pthFigure.Segments.Add(New ArcSegment(New Point(40 + 8, 50), New Size(1, 1), 0, False, SweepDirection.Counterclockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen1, geometry)

        geometry2.Figures.Add(pthFigure2)

        pthFigure2.StartPoint = New Point(40 - 8, 50 - 7)
        pthFigure2.Segments.Add(New ArcSegment(New Point(40, 50 - 7), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))
        pthFigure2.Segments.Add(New ArcSegment(New Point(40 + 8, 50 - 7), New Size(1, 1), 0, False, SweepDirection.Counterclockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen1, geometry2)

        geometry3.Figures.Add(pthFigure3)

        pthFigure3.StartPoint = New Point(40 - 8, 50 + 7)
        pthFigure3.Segments.Add(New ArcSegment(New Point(40, 50 + 7), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))
        pthFigure3.Segments.Add(New ArcSegment(New Point(40 + 8, 50 + 7), New Size(1, 1), 0, False, SweepDirection.Counterclockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen1, geometry3)

    End Sub

    ''' <summary>
    ''' A box 50 by 40 with the label RWA written above it. The text box starts at x = 21 and is 48
    ''' wide, so the label is centred at x = 45, the centre of the box from 20 to 70.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enRauchmelder(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Rauchmelder
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 50, 40))
        DrawSymbolTextCenter(dc, "RWA", 21, 15, 48, 12, False)

    End Sub

    ''' <summary>
    ''' Same layout as the smoke detector, with the label BMZ.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enBrandmelder(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Brandmelder

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 50, 40))
        DrawSymbolTextCenter(dc, "BMZ", 21, 15, 48, 12, False)

    End Sub

    ''' <summary>
    ''' Same layout as the smoke detector, with the label EMZ.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enEinbruchsmelder(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Einbruchsmelder

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 50, 40))
        DrawSymbolTextCenter(dc, "EMZ", 21, 15, 48, 12, False)

    End Sub

    ''' <summary>
    ''' The same 50 by 40 box with a single E centred inside it at y = 40, in size 16.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enElektroAllgemein(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Elektrokasten

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 50, 40))

        DrawSymbolTextCenter(dc, "E", 21, 40, 48, 16, False)
    End Sub

    ''' <summary>
    ''' A box with a vessel shape drawn from seven separate strokes.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enKuechenmaschine(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Küchenmaschine

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 50, 40))

        dc.DrawLine(Symbol_Pen2, New Point(35, 65), New Point(38, 45))
        dc.DrawLine(Symbol_Pen2, New Point(34, 65), New Point(56, 65))
        dc.DrawLine(Symbol_Pen2, New Point(55, 65), New Point(52, 45))
        dc.DrawLine(Symbol_Pen2, New Point(52, 45), New Point(38, 45))
        dc.DrawLine(Symbol_Pen2, New Point(38, 45), New Point(35, 37))
        dc.DrawLine(Symbol_Pen2, New Point(52, 45), New Point(55, 37))
        dc.DrawLine(Symbol_Pen2, New Point(56, 37), New Point(34, 37))


    End Sub

    ''' <summary>
    ''' A box with a diagonal, a small wave at the upper left (x 25..35, y = 38) and two parallel
    ''' strokes at the lower right at y = 60 and 63.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enGleichrichter(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Gleichrichter

        Dim geometry As New PathGeometry
        Dim pthFigure As New PathFigure

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 50, 40))
        dc.DrawLine(Symbol_Pen2, New Point(70, 30), New Point(20, 70))

        dc.DrawLine(Symbol_Pen2, New Point(55, 60), New Point(65, 60))
        dc.DrawLine(Symbol_Pen2, New Point(55, 63), New Point(65, 63))


        geometry.Figures.Add(pthFigure)

        pthFigure.StartPoint = New Point(30 - 5, 38)
        pthFigure.Segments.Add(New ArcSegment(New Point(30, 38), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))
        pthFigure.Segments.Add(New ArcSegment(New Point(30 + 5, 38), New Size(1, 1), 0, False, SweepDirection.Counterclockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen2, geometry)


    End Sub

    ''' <summary>
    ''' One tube: vertical end bars at x = 20 and 60 joined by two horizontal strokes at y = 40 and
    ''' 60.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLeuchtstoff1(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Leuchtstoff1

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(20, 70))

        dc.DrawLine(Symbol_Pen2, New Point(20, 40), New Point(60, 40))
        dc.DrawLine(Symbol_Pen2, New Point(20, 60), New Point(60, 60))
        dc.DrawLine(Symbol_Pen2, New Point(60, 30), New Point(60, 70))

    End Sub

    ''' <summary>
    ''' Same drawing as DrawVerbraucher_enLeuchtstoff1.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLeuchtstoff2(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Leuchtstoff2
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(20, 70))

        dc.DrawLine(Symbol_Pen2, New Point(20, 40), New Point(60, 40))
        dc.DrawLine(Symbol_Pen2, New Point(20, 60), New Point(60, 60))
        dc.DrawLine(Symbol_Pen2, New Point(60, 30), New Point(60, 70))

    End Sub

    ''' <summary>
    ''' Three horizontal strokes at y = 38, 50 and 62; the middle one continues the lead line.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLeuchtstoff3(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Leuchtstoff3

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(20, 70))

        dc.DrawLine(Symbol_Pen2, New Point(20, 38), New Point(60, 38))
        dc.DrawLine(Symbol_Pen2, New Point(20, 50), New Point(60, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 62), New Point(60, 62))
        dc.DrawLine(Symbol_Pen2, New Point(60, 30), New Point(60, 70))

    End Sub

    ''' <summary>
    ''' Four strokes between the end bars, at y = 35, 44, 56 and 65.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLeuchtstoff4(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Leuchtstoff4

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(20, 70))

        dc.DrawLine(Symbol_Pen2, New Point(20, 35), New Point(60, 35))
        dc.DrawLine(Symbol_Pen2, New Point(20, 44), New Point(60, 44))
        dc.DrawLine(Symbol_Pen2, New Point(20, 56), New Point(60, 56))
        dc.DrawLine(Symbol_Pen2, New Point(20, 65), New Point(60, 65))
        dc.DrawLine(Symbol_Pen2, New Point(60, 30), New Point(60, 70))

    End Sub

    ''' <summary>
    ''' A white circle of radius 20 at (45, 50) with a cross inside; the lead ends at the rim, x =
    ''' 25.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enHalogenEVG(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(25, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(45, 50), 20, 20)
        dc.DrawLine(Symbol_Pen2, New Point(31, 36), New Point(59, 64))
        dc.DrawLine(Symbol_Pen2, New Point(31, 64), New Point(59, 36))


    End Sub

    ''' <summary>
    ''' Same drawing as DrawVerbraucher_enHalogenEVG.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enHalogenTrafo(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(25, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(45, 50), 20, 20)
        dc.DrawLine(Symbol_Pen2, New Point(31, 36), New Point(59, 64))
        dc.DrawLine(Symbol_Pen2, New Point(31, 64), New Point(59, 36))


    End Sub
    ''' <summary>
    ''' Drawn from single strokes: a bracket from the lead at x = 20, a small X around (40, 40), a
    ''' vertical stroke at x = 40, and an arc from (52, 71) to (52, 49) that WPF enlarges to a half
    ''' circle of radius 11.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLampeMitSteckdose(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Lampe mit Steckdose

        Dim geometry As New PathGeometry
        Dim pthFigure As New PathFigure

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawLine(Symbol_Pen2, New Point(20, 40), New Point(20, 60))
        dc.DrawLine(Symbol_Pen2, New Point(20, 40), New Point(40, 40))
        dc.DrawLine(Symbol_Pen2, New Point(35, 35), New Point(45, 45))
        dc.DrawLine(Symbol_Pen2, New Point(45, 35), New Point(35, 45))
        dc.DrawLine(Symbol_Pen2, New Point(20, 60), New Point(40, 60))
        dc.DrawLine(Symbol_Pen2, New Point(40, 50), New Point(40, 70))


        geometry.Figures.Add(pthFigure)
        pthFigure.StartPoint = New Point(52, 71)
        pthFigure.Segments.Add(New ArcSegment(New Point(52, 49), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen2, geometry)


    End Sub

    ''' <summary>
    ''' The lamp cross of the bulb symbol, plus a short stroke continuing the upper right arm to
    ''' (59, 41).
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLampeMitSchalter(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Lampe mit Schalter

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(40, 50))
        dc.DrawLine(Symbol_Pen2, New Point(26, 36), New Point(54, 64))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(26, 64))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(59, 41))

    End Sub
    ''' <summary>
    ''' The lamp cross plus a right-angle hook at its upper right end (54, 36), with one arm down to
    ''' y = 45 and one arm left to x = 46.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enLampeMitDimmer(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Lampe mit Dimmer
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(40, 50))
        dc.DrawLine(Symbol_Pen2, New Point(26, 36), New Point(54, 64))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(26, 64))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(54, 45))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(54, 45))
        dc.DrawLine(Symbol_Pen2, New Point(54, 36), New Point(46, 36))

    End Sub

    ''' <summary>
    ''' A small white circle of radius 10 at (40, 50) with an inner diagonal, drawn before a large X
    ''' from (20, 30) to (60, 70), so the X lies over the circle.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enSicherheitsleuchteKreis(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Sicherheitsleuchte
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(60 - 20, 50), 10, 10)
        dc.DrawLine(Symbol_Pen2, New Point(35, 45), New Point(45, 55))
        dc.DrawLine(Symbol_Pen2, New Point(20, 30), New Point(60, 70))
        dc.DrawLine(Symbol_Pen2, New Point(20, 70), New Point(60, 30))
    End Sub

    ''' <summary>
    ''' A box with an inner 20 by 20 square and a centre ring.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enWaermePlatte(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Wärmeplatte
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(30, 40, 20, 20))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)
    End Sub

    ''' <summary>
    ''' A box with a small fan circle in the upper half and a ring below it.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enTrockner(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Trockner
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 42), 8, 8)
        dc.DrawLine(Symbol_Pen2, New Point(39, 34), New Point(36, 47))
        dc.DrawLine(Symbol_Pen2, New Point(41, 34), New Point(44, 47))

        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 60), 2, 2)
    End Sub

    ''' <summary>
    ''' A box from x = 35 to 75 holding a small flash shape, and a right lead from 75 to 90 ending
    ''' in a vertical bar.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enBlitzgeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet ein Blitzgerät
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(35, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(35, 40, 40, 20))
        dc.DrawLine(Symbol_Pen2, New Point(35, 50), New Point(47, 50))
        dc.DrawLine(Symbol_Pen2, New Point(47, 46), New Point(47, 54))
        dc.DrawLine(Symbol_Pen2, New Point(47, 54), New Point(55, 50))

        dc.DrawLine(Symbol_Pen2, New Point(75, 50), New Point(90, 50))
        dc.DrawLine(Symbol_Pen2, New Point(90, 42), New Point(90, 58))

    End Sub

    ''' <summary>
    ''' Two parallel plates 20 units high at x = 35 and 45; the lead ends at the first plate.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enKompensationsanlage(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine Kompensationsanlage
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(35, 50))

        dc.DrawLine(Symbol_Pen2, New Point(35, 40), New Point(35, 60))
        dc.DrawLine(Symbol_Pen2, New Point(45, 40), New Point(45, 60))
    End Sub

    ''' <summary>
    ''' A transparent, not white, 55 by 50 box, so lines beneath it stay visible, with the word
    ''' Solar centred at y = 45.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enSolargeraet(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Solargerät
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Brushes.Transparent, Symbol_Pen2, New Rect(20, 25, 55, 50))

        DrawSymbolTextCenter(dc, "Solar", 21, 45, 48, 12, False)

    End Sub
    ''' <summary>
    ''' An arc from (40, 70) to (40, 30), then a white circle of radius 14 with an X inside. The
    ''' circle is drawn after the arc and covers its inner part; drawing the arc last would put it
    ''' across the circle.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enScheinwerfer(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet einen Scheinwerfer

        Dim geometry As New PathGeometry
        Dim pthFigure As New PathFigure

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))

        geometry.Figures.Add(pthFigure)

        pthFigure.StartPoint = New Point(40, 70)
        pthFigure.Segments.Add(New ArcSegment(New Point(40, 30), New Size(1, 1), 0, False, SweepDirection.Clockwise, True))

        dc.DrawGeometry(Nothing, Symbol_Pen2, geometry)

        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 14, 14)
        dc.DrawLine(Symbol_Pen2, New Point(40 - 8, 50 - 8), New Point(40 + 8, 50 + 8))
        dc.DrawLine(Symbol_Pen2, New Point(40 + 8, 50 - 8), New Point(40 - 8, 50 + 8))

    End Sub

    ''' <summary>
    ''' The washing machines with and without heating produce the same drawing: a box with a drum
    ''' circle and a centre ring.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enWaschmaschineOhne(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine elektrische Waschmaschine ohne Heizung

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 12, 12)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)

    End Sub

    ''' <summary>
    ''' Same drawing as DrawVerbraucher_enWaschmaschineOhne.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enWaschmaschineMit(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet eine elektrische Waschmaschine mit Heizung

        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 12, 12)
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 50), 2, 2)

    End Sub

    ''' <summary>
    ''' The same outline as the construction-site distribution box, without its internal wiring or
    ''' devices.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enVerteiler(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(15, 50))
        dc.DrawRectangle(Brushes.Transparent, Symbol_Pen2, New Rect(15, 30, 70, 40))
        dc.DrawLine(Symbol_Pen2, New Point(15, 70), New Point(85, 30))
    End Sub

    ''' <summary>
    ''' A transparent circle of radius 25 with the letter G; the lead ends at the rim, x = 25.
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enGenerator(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(25, 50))
        dc.DrawEllipse(Brushes.Transparent, Symbol_Pen2, New Point(50, 50), 25, 25)

        DrawSymbolTextCenter(dc, "G", 40, 40, 20, 16, False)

    End Sub

    ''' <summary>
    ''' A box with a horizontal stroke at y = 40 and a ring at (40, 55).
    ''' </summary>
    Private Shared Sub DrawVerbraucher_enBackofen(ByVal dc As DrawingContext, ByVal Optionen As clsDef.stcSymbolOptionen)
        'zeichnet ein Backofen
        dc.DrawLine(Symbol_Pen2, New Point(0, 50), New Point(20, 50))
        dc.DrawRectangle(Weiss, Symbol_Pen2, New Rect(20, 30, 40, 40))
        dc.DrawLine(Symbol_Pen2, New Point(20, 40), New Point(60, 40))
        dc.DrawEllipse(Weiss, Symbol_Pen2, New Point(40, 55), 2, 2)
    End Sub

#End Region

    ''' <summary>
    ''' Writes the quantity as x N near the top of the symbol. Nothing is written when Anzahl is 1,
    ''' 0 or negative. Example: Anzahl 3 gives x 3, centred in a 75-wide box starting at (1, 5),
    ''' which is around x = 38.5.
    ''' </summary>
    Private Shared Sub DrawTextAnzahl(ByVal dc As DrawingContext, ByVal Anzahl As Short, ByVal x As Double)

        'Anzahl schreiben
        If Anzahl > 1 Then DrawSymbolTextCenter(dc, "x " & CInt(Anzahl), 1, 5, 75, 16, False)

    End Sub

    ''' <summary>
    ''' Builds a FormattedText with the shared typeface and Symbol_Brush, so labels follow the
    ''' current symbol colour. MaxTextWidth wraps the text onto more lines instead of letting it run
    ''' past TextBreite. Centred alignment centres each line in the box from X to X + TextBreite;
    ''' with X = 0 and TextBreite = 100 a label is centred on x = 50. Y is the top of the first
    ''' line.
    ''' </summary>
    Private Shared Sub DrawSymbolTextCenter(ByVal dc As DrawingContext, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal TextBreite As Double, ByVal FontGroesse As Integer, ByVal TextBold As Boolean)

        ' CurrentCulture is given for text formatting; the string itself is drawn as passed in.
        Dim DrawingText As New FormattedText(Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, TextFont, FontGroesse, Symbol_Brush)
        DrawingText.MaxTextWidth = TextBreite 'Text über 100 % symbolbreite ist untersagt
        DrawingText.TextAlignment = TextAlignment.Center
        dc.DrawText(DrawingText, New Point(X, Y))

    End Sub

    ''' <summary>
    ''' Left-aligned variant with no width limit, so long text extends to the right of X on a single
    ''' line unless it contains line breaks.
    ''' </summary>
    Private Shared Sub DrawSymbolTextLeft(ByVal dc As DrawingContext, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal FontGroesse As Integer, ByVal TextBold As Boolean)

        Dim DrawingText As New FormattedText(Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, TextFont, FontGroesse, Symbol_Brush)
        DrawingText.TextAlignment = TextAlignment.Left
        dc.DrawText(DrawingText, New Point(X, Y))

    End Sub

#Region "allgemeine Funktionen"

    ''' <summary>
    ''' Points the four shared Symbol_* fields at a pen set for the given colour. The default colour
    ''' maps to the frozen set from the shared constructor. A colour equal to Alternative_Color
    ''' reuses the cached alternative set. Any other colour builds a new alternative set and caches
    ''' it, replacing the previous one.
    ''' </summary>
    Private Shared Sub SymbolDrawColorSetzen(ByVal SymbolDrawColor As Color)

        'Referenziert auf die im Hauptprogramm eingestellte Zeichenfarbe:
        Dim optionen As clsDef.stcSymbolOptionen
        optionen = clsNetzZeichnen.SymbolOptionen

        ' Exit Sub keeps the switch to the alternative set at the end of this method from running
        ' for the default colour.
        If SymbolDrawColor = clsDef.Color_Default Then
            'Standardfarbe zuweisen:
            Symbol_Pen1 = Default_Pen1
            Symbol_Pen2 = Default_Pen2
            Symbol_Brush = Default_Brush
            Symbol_Pen_Verschaltung = Default_Pen_Verschaltung
            Exit Sub
        ElseIf SymbolDrawColor = Alternative_Color Then

            'In diesem Fall sind die Alternative_Color und Pen-/Brush-Attribute vorhanden
        Else
            'eine neue Alternativfarbe wurde übergeben -> Pens/Brush bauen
            Alternative_Brush = New SolidColorBrush(SymbolDrawColor)
            ' Example: drawing red, then blue, then red again builds three alternative sets,
            ' because the cache holds only the last non-default colour. Drawing red, red, blue
            ' builds two, since Symbol skips the second red call altogether.
            Alternative_Pen1 = New Pen(Alternative_Brush, 1)
            Alternative_Pen2 = New Pen(Alternative_Brush, 2)
            ' The Verschaltung pen gets its own brush of the same colour and a width of 1.5,
            ' mirroring the default set.
            Alternative_Pen_Verschaltung = New Pen(New SolidColorBrush(SymbolDrawColor), 1.5)
            Alternative_Color = SymbolDrawColor
        End If

        'Alternative Ansicht auswählen
        Symbol_Pen1 = Alternative_Pen1
        Symbol_Pen2 = Alternative_Pen2
        Symbol_Brush = Alternative_Brush
        Symbol_Pen_Verschaltung = Alternative_Pen_Verschaltung

    End Sub

#End Region

End Class
