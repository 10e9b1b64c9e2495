' Lays out the circuit diagram of one distribution plan on a grid of cells and answers edits and
' hit tests on that grid. UpdatePlan resets the terminal configuration on first use, walks the
' network with searchLastPEN to find the root object, the first distribution and the PEN
' distribution, and then calls updatePositions. updatePositions runs setKoordinatenRek from the
' root to give each object of this plan SLP coordinates and to count PE terminals, then shifts
' everything so the minimum cell is the start cell, and stores the raster size. KlemmeSpiegeln and
' KlemmeVerschieben change the position number and direction of a terminal and lay the plan out
' again, relying on the root found by an earlier UpdatePlan. Property changes are reported through
' INotifyPropertyChanged, and changes of the Verteilerplan rebuild the info rows and the
' connectivity flag.
Imports System.Windows
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports InstromKernel
Imports Netzeditor

Public Class Stromlaufplan
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Column of the cell that layout starts from. After the shift in updatePositions, the leftmost
    ''' used column is always this value.
    ''' </summary>
    Public Const ElementStartX As Integer = 1
    ''' <summary>
    ''' Row that layout starts from. After the shift in updatePositions, the topmost used row is
    ''' this value whenever a shift was needed.
    ''' </summary>
    Public Const ElementStartY As Integer = 2
    ''' <summary>
    ''' Network that contains this plan, taken from the Verteilerplan's Anlagenplan. It is used for
    ''' traversals and to flag the network as changed.
    ''' </summary>
    Private _netz As clsNetz = Nothing
    Private _verteilerplan As Verteilerplan = Nothing

    ''' <summary>
    ''' Bereits positioniert? (Koordinaten > 0)
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsPositioniert As Boolean = False

    ''' <summary>
    ''' Cell bounds of the last layout, written only by updatePositions. XMin and YMin are always
    ''' set to 1 there, so XMax and YMax are also the column and row counts.
    ''' </summary>
    Private _rasterSize As New IntSize
    ''' <summary>
    ''' Result of the last checkZusammenhang. It stays False from construction until
    ''' RefreshIsZusammenhaengend runs or the Verteilerplan raises a change.
    ''' </summary>
    Private _IsZusammenhaengend As Boolean = False
    Private _IsAchsenVisible As Boolean = True
    ''' <summary>
    ''' First object of this plan met by the searchLastPEN traversal, or the branch of the first
    ''' cable with length &gt; 0. setKoordinatenRek and verschiebePositionenRek start from here.
    ''' </summary>
    Private _ObjektRootSLP As clsObjekt = Nothing
    ''' <summary>
    ''' First distribution of this plan in traversal order. It supplies the input direction for
    ''' GetEingangRichtung.
    ''' </summary>
    Private _ErsteVerteilung As clsVerteilung = Nothing
    ''' <summary>
    ''' Distribution whose input wiring is a PEN Aufschaltung. Later matches in the traversal
    ''' overwrite earlier ones, so the last one found is kept.
    ''' </summary>
    Private _ObjektPENAufschaltung As clsObjekt = Nothing
    ''' <summary>
    ''' Count of plan exits and consumers whose PEN setting is Trennung or Umschaltung. It is reset
    ''' by updatePositions and incremented inside setKoordinatenRek.
    ''' </summary>
    Private _PEKlemmenErforderlich As Integer = 0

    ''' <summary>
    ''' Rows of label/value pairs for the general info grid. The instance is kept and refilled in
    ''' place, so bound views stay attached.
    ''' </summary>
    Private _InfoAllgemein As New ObservableCollection(Of clsDef.clsGridViewInfoItem)

    ''' <summary>
    ''' The info rows are filled at once and the plan's PropertyChanged is subscribed, so every plan
    ''' change rebuilds them and rechecks connectivity. No layout is computed here.
    ''' </summary>
    Sub New(v As Verteilerplan)
        Me._verteilerplan = v
        Me._netz = v.Anlagenplan

        updateInfoAllgemein()

        AddHandler _verteilerplan.PropertyChanged, AddressOf Verteilerplan_Changed
    End Sub

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ReadOnly Property Verteilerplan As Verteilerplan
        Get
            Return _verteilerplan
        End Get
    End Property

    Property IsPositioniert As Boolean
        Get
            Return _IsPositioniert
        End Get
        Set(value As Boolean)
            ' Raises the notification only on a real change.
            If value <> _IsPositioniert Then
                _IsPositioniert = value
                NotifyPropertyChanged("IsPositioniert")
            End If
        End Set
    End Property

    ReadOnly Property Elemente As IList(Of clsObjekt)
        Get
            ' Delegates to the Verteilerplan, so elements added there appear here without copying.
            Return Me.Verteilerplan.Elemente
        End Get
    End Property

    ReadOnly Property RasterSize As IntSize
        Get
            Return _rasterSize
        End Get
    End Property

    ReadOnly Property RasterWidth As Integer
        Get
            ' Equals the column count because updatePositions fixes XMin at 1.
            Return _rasterSize.XMax
        End Get
    End Property

    ReadOnly Property RasterHeight As Integer
        Get
            ' Equals the row count, including the two extra rows that calcSizeRaster adds below
            ' the lowest element.
            Return _rasterSize.YMax
        End Get
    End Property

    ReadOnly Property PixelSize As Size
        Get
            ' Cell counts times the cell size constants. For example, 5 columns and 4 rows give 5
            ' cell widths by 4 cell heights.
            Return New Size(Netzeditor.clsDef.SLP_CELL_WIDTH * RasterWidth, Netzeditor.clsDef.SLP_CELL_HEIGHT * RasterHeight)
        End Get
    End Property

    ReadOnly Property ObjektPENAufschaltung As clsObjekt
        Get
            Return _ObjektPENAufschaltung
        End Get
    End Property

    ReadOnly Property ObjektRootSLP As clsObjekt
        Get
            Return _ObjektRootSLP
        End Get
    End Property

    ReadOnly Property ErsteVerteilung As clsVerteilung
        Get
            Return _ErsteVerteilung
        End Get
    End Property

    Private _zoomFactor As Double = 1
    Property ZoomFactor As Double
        Get
            Return _zoomFactor
        End Get
        Set(value As Double)
            ' The value is clamped to the range 0.01 to 10 before comparing. For example, 25 is
            ' stored as 10, and the event fires only if the clamped value differs from the current
            ' one.
            If value < 0.01 Then
                value = 0.01
            ElseIf value > 10 Then
                value = 10
            End If

            If value <> _zoomFactor Then
                _zoomFactor = value
                NotifyPropertyChanged("ZoomFactor")
            End If
        End Set
    End Property

    ReadOnly Property InfoAllgemein As ObservableCollection(Of clsDef.clsGridViewInfoItem)
        Get
            Return _InfoAllgemein
        End Get
    End Property

    ''' <summary>
    ''' Ist der Netzplan zusammenhängend und somit zeichenbar?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property IsZusammenhaengend As Boolean
        Get
            Return _IsZusammenhaengend
        End Get
        Private Set(value As Boolean)
            ' Unlike the other setters, this one notifies even when the value is unchanged, so
            ' every RefreshIsZusammenhaengend reaches listeners.
            _IsZusammenhaengend = value
            NotifyPropertyChanged("IsZusammenhaengend")
        End Set
    End Property

    Property IsAchsenVisible As Boolean
        Get
            Return _IsAchsenVisible
        End Get
        Set(value As Boolean)
            ' Notification only on change. The layout does not read this flag.
            If value <> _IsAchsenVisible Then
                _IsAchsenVisible = value
                NotifyPropertyChanged("IsAchsenVisible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Positioniert automatisch alle Elemente neu (selbst bereits positionierte).
    ''' </summary>
    ''' <remarks></remarks>
    Sub UpdatePlan()
        ' On the first call every distribution gets the default terminal configuration.
        ' ResetPositionierung sets the flag afterwards, so later calls keep manual changes made
        ' through KlemmeSpiegeln or KlemmeVerschieben.
        If IsPositioniert = False Then
            ResetPositionierung()
        End If

        ' These three fields must be cleared first because searchLastPEN only fills the root and
        ' first-distribution fields while they are Nothing. Without this, results of an earlier
        ' run would survive.
        _ObjektPENAufschaltung = Nothing
        _ObjektRootSLP = Nothing
        _ErsteVerteilung = Nothing
        ' Traverses the whole network from its root, and searchLastPEN ignores objects of other
        ' plans.
        _netz.StartRecursion(_netz.ObjectRoot, AddressOf searchLastPEN, 0, Nothing)

        ' Needs the root object found by the traversal just above.
        updatePositions()
    End Sub

    ''' <summary>
    ''' [Objekt-Funktion]
    ''' Sucht nach der letzten PEN-Aufschaltung bei Einspeisung über Leitung
    ''' und nach der ersten Verteilung.
    ''' </summary>
    ''' <param name="Objekt"></param>
    ''' <param name="Level"></param>
    ''' <param name="param"></param>
    ''' <param name="abbrechen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function searchLastPEN(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        ' Objects belonging to another plan do not affect any of the three results.
        If Objekt.VerteilerplanID <> Verteilerplan.ID Then
            Return True
        End If

        ' The root is the first own object in traversal order. A cable counts only when its length
        ' is > 0, and then its branch becomes the root. A zero-length cable leaves the field
        ' empty, so a later object can take the place.
        If _ObjektRootSLP Is Nothing Then
            If TypeOf Objekt Is clsLeitung Then
                If CType(Objekt, clsLeitung).Param_Laenge > 0 Then
                    _ObjektRootSLP = Objekt.Zweig
                End If
            Else
                _ObjektRootSLP = Objekt
            End If
        End If

        ' Only the first distribution is kept, because the field is checked for Nothing.
        If _ErsteVerteilung Is Nothing AndAlso TypeOf Objekt Is clsVerteilung Then
            _ErsteVerteilung = CType(Objekt, clsVerteilung)
        End If

        If TypeOf Objekt Is clsVerteilung Then
            Dim v = CType(Objekt, clsVerteilung)
            ' No Nothing check here, so each matching distribution replaces the previous one.
            If v.GetVerschaltungEingang.Param_PEN = clsVerschaltung.enmPEN.Aufschaltung Then
                _ObjektPENAufschaltung = v
            End If
        End If

        Return True
    End Function


    Private Sub NotifyPropertyChanged(prop As String)
        ' Shared by all property setters. The sender is always this instance.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' Returns the direction of the first distribution, or -1 when there is none, the same value
    ''' ResetPositionierung assigns by default.
    ''' </summary>
    Public Function GetEingangRichtung() As Integer
        If ErsteVerteilung IsNot Nothing Then
            Return ErsteVerteilung.SLPRichtung
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Ermittelt die Eingangs-Verschaltung:
    ''' wenn direkt im oberen Verteiler vorhanden, z.B. bei spezieller Hauptverteilung,
    ''' ansonsten über angeschlossene Leitung.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetEingangVerschaltung() As clsVerschaltung
        ' The order of the checks matters. An object carrying its own wiring wins, then a
        ' distribution's input wiring, and otherwise the wiring of the root's branch. The method
        ' relies on ObjektRootSLP having been set by UpdatePlan.
        If TypeOf ObjektRootSLP Is clsObjekt.IVerschaltung Then
            Return CType(ObjektRootSLP, clsObjekt.IVerschaltung).Verschaltung
        ElseIf TypeOf ObjektRootSLP Is clsVerteilung Then
            Return CType(ObjektRootSLP, clsVerteilung).GetVerschaltungEingang
        Else
            Return ObjektRootSLP.Zweig.Verschaltung
        End If
    End Function

    Private Sub updateInfoAllgemein()
        ' Clear and then Add raises one collection notification per step, so bound grids redraw
        ' the four rows.
        _InfoAllgemein.Clear()
        _InfoAllgemein.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Verteilerplan"), Verteilerplan.Bezeichnung))
        _InfoAllgemein.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("BMK"), Verteilerplan.BMK))
        _InfoAllgemein.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Hersteller"), Verteilerplan.Hersteller))
        _InfoAllgemein.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Typbezeichnung"), Verteilerplan.Typbezeichnung))
    End Sub

    Private Sub setAnlagenplanChanged()
        ' Marks the network as modified so that terminal configuration changes count as unsaved
        ' edits.
        CType(Me._netz.NetzBefehle, clsNetzBearbeiten).Changed = True
    End Sub

    ''' <summary>
    ''' Prüft die aktuelle Positioner und gibt die erforderliche Anzahl an PEN-Klemmen zurück.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPEKlemmenCountErforderlich() As Integer
        ' Runs a full UpdatePlan, which relays the plan and recounts _PEKlemmenErforderlich as a
        ' side effect.
        UpdatePlan()

        'Eine Klemme für den eigenen PE reservieren
        'Alle aufzuschaltenden Leitungen werden in der Verteilung selbst auf den eigenen PE aufgeschaltet.
        Return _PEKlemmenErforderlich + 1
    End Function

    ''' <summary>
    ''' The private setter notifies on every call, even when the result is unchanged.
    ''' </summary>
    Sub RefreshIsZusammenhaengend()
        IsZusammenhaengend = checkZusammenhang()
    End Sub

    ''' <summary>
    ''' Setzt alle Positions- und Schaltungsinfos zurück, sodass die Verteilung standardmäßig in den Plan eingefügt werden kann.
    ''' Erforderlich beim Zuweisen der Verteilung zu einem anderen Plan.
    ''' </summary>
    ''' <remarks>Richtung wird auf Standard (-1) gesetzt.</remarks>
    Sub ResetPositionierung()
        ' Only distributions of the plan are touched. Their input goes to position 1 with
        ' direction -1.
        For Each v As clsObjekt In Verteilerplan.Elemente
            If TypeOf v Is clsVerteilung Then
                With CType(v, clsVerteilung)
                    .SLPPosNr = 1
                    .SLPRichtung = -1

                    ' Outputs get direction 1. A single output shares position 1 with the input,
                    ' in the opposite direction. With 3 outputs they get positions 2, 3 and 4, and
                    ' the input stays alone in position 1.
                    Dim AnzOut As Short = .Anzahl_Out
                    For i = 1 To AnzOut
                        .Set_ConfigSLP(If(AnzOut > 1, i + 1, i), 1, CShort(i))
                    Next
                End With
            End If
        Next
        ' The field is written directly, so no IsPositioniert notification is raised here.
        _IsPositioniert = True
        setAnlagenplanChanged()
    End Sub

    ''' <summary>
    ''' Aktualisiert alle Positionen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updatePositions()
        ' Must be zeroed first because setKoordinatenRek only adds to it.
        _PEKlemmenErforderlich = 0

        'Strangdarstellung: max. Positionsnummern je Klemmenbereich ermitteln
        setKoordinatenRek(ObjektRootSLP, ElementStartX, ElementStartY, True)

        ' Coordinates may come out below 1, because branches going upward use y0 - 1, so the
        ' extents are measured after the recursion.
        With _rasterSize

            'Minimum 0 ermitteln
            Dim act_XMax, act_XMin, act_YMax, act_YMin As Integer
            ' Measures only the elements of this plan, including distribution output columns and
            ' two extra rows.
            calcSizeRaster(act_XMin, act_XMax, act_YMin, act_YMax)
            ' Example: xMin = -2 and yMin = 3 give deltas of 3 and -1, so the minimum becomes
            ' column 1 and row 2. If both minimums are already ≥ 1, nothing moves.
            If act_XMin < 1 OrElse act_YMin < 1 Then
                verschiebePositionenRek(ObjektRootSLP, -act_XMin + ElementStartX, -act_YMin + ElementStartY)

                'Koordinaten kontrollieren:
                calcSizeRaster(act_XMin, act_XMax, act_YMin, act_YMax)
            End If

            ' After the shift the minimums are known, so only the maximums come from the
            ' measurement.
            .XMin = 1
            .XMax = act_XMax
            .YMin = 1
            .YMax = act_YMax
        End With
    End Sub


    ''' <summary>
    ''' Places objStart at x0/y0 and recursively everything behind it. It returns the next free
    ''' column to the right of the subtree. zweigIsPlanAbgang reports whether the chain ends at an
    ''' object outside this plan, and xAbgangOffset reports how far right a distribution input moved
    ''' relative to x0.
    ''' </summary>
    Private Function setKoordinatenRek(objStart As clsObjekt, x0 As Integer, y0 As Integer, isNachUnten As Boolean, Optional ByRef zweigIsPlanAbgang As Boolean = False, Optional ByRef xAbgangOffset As Integer = 0) As Integer

        'Koordinaten anpassen:
        'Koordinaten werden durch die Funktion selbst festgelegt,
        'sodass x0/y0 den Koordinaten von objStart entspricht.

        Dim Objekt As clsObjekt = objStart
        ' Receives the exit flag from branch recursions. For outputs of a distribution it is
        ' written by the child and then not read.
        Dim isPlanAbgang As Boolean = False
        ' Reset so that every path that does not find an exit reports False.
        zweigIsPlanAbgang = False

        Select Case Objekt.ClassID

            ' A distribution of another plan gets no coordinates and takes a single column as a
            ' plan exit.
            Case clsDef.enmClassID.Verteilung
                If Objekt.VerteilerplanID <> Verteilerplan.ID Then
                    'Objekt gehört nicht zum Verteilerplan: Abgang
                    zweigIsPlanAbgang = True
                    Return x0 + 1
                End If

                With CType(Objekt, clsVerteilung)
                    ' The loop relies on terminals with the same PositionNr being adjacent in this
                    ' list, because a new column group starts only when the number changes.
                    Dim StrangArray As List(Of clsVerteilung.VerteilerKlemme) = .SortiereAbgaengeSLP()

                    'x-Koordinaten
                    Dim dX As Integer = 0
                    ' NextZweigX is the column of the current position group, and MaxObjektX is
                    ' the first free column after everything placed so far.
                    Dim NextZweigX As Integer = x0
                    Dim MaxObjektX As Integer = x0
                    Dim lastPositionNr As Integer = -1
                    For j As Integer = 0 To StrangArray.Count - 1
                        Dim s As clsVerteilung.VerteilerKlemme = StrangArray(j)
                        ' Example: if position 1 used columns x0 and x0+1, MaxObjektX is x0+2, so
                        ' position 2 starts there.
                        If s.PositionNr <> lastPositionNr Then
                            NextZweigX = MaxObjektX
                            lastPositionNr = s.PositionNr
                        End If

                        ' Terminal 0 is the input. The distribution itself sits in its group's
                        ' column, and dX records that shift for the caller.
                        If s.Klemme = 0 Then
                            'Eingang:
                            'X-Koordinaten werden automatisch festgelegt:
                            dX = NextZweigX - x0
                            .SLPKoordinateX = NextZweigX
                            .SLPKoordinateY = y0
                            MaxObjektX = Math.Max(MaxObjektX, NextZweigX + 1)
                        Else
                            ' Filled by the child recursion with how far its own input moved, and
                            ' 0 for non-distribution children.
                            Dim Zx0 As Integer = 0

                            Dim o = s.Objekt
                            ' An empty output still uses one column, so the spacing stays the
                            ' same.
                            If o Is Nothing Then
                                'Abgang ist leer:
                                isPlanAbgang = False
                                MaxObjektX = Math.Max(MaxObjektX, NextZweigX + 1)
                                .SLPIsPlanAbgang(s.Klemme - 1) = False
                            Else
                                ' The exit flag is per output (index Klemme - 1). It is read below
                                ' for the PE count and later when outputs are drawn.
                                If o.VerteilerplanID = Verteilerplan.ID Then
                                    .SLPIsPlanAbgang(s.Klemme - 1) = False
                                Else
                                    'Objekt gehört nicht zum Verteilerplan: Abgang
                                    .SLPIsPlanAbgang(s.Klemme - 1) = True
                                End If

                                ' Direction 1 stacks the child downward from the next row, and any
                                ' other value stacks it upward.
                                If s.Richtung = 1 Then
                                    MaxObjektX = Math.Max(MaxObjektX, setKoordinatenRek(o, NextZweigX, y0 + 1, True, isPlanAbgang, Zx0))
                                Else
                                    MaxObjektX = Math.Max(MaxObjektX, setKoordinatenRek(o, NextZweigX, y0 - 1, False, isPlanAbgang, Zx0))
                                End If

                                ' Each output leading out of the plan whose wiring separates or
                                ' switches the PEN needs its own PE terminal.
                                If .SLPIsPlanAbgang(s.Klemme - 1) Then
                                    'Kontrolle PEN:
                                    Dim VsAb = .GetVerschaltungAbgang(s.Klemme - 1)
                                    If VsAb IsNot Nothing AndAlso (VsAb.Param_PEN = clsVerschaltung.enmPEN.Trennung OrElse VsAb.Param_PEN = clsVerschaltung.enmPEN.Umschaltung) Then
                                        _PEKlemmenErforderlich += 1
                                    End If
                                End If
                            End If

                            ' The output column follows the child's input, which may have moved
                            ' right by Zx0.
                            .SLPAbgangKoordinateX(s.Klemme - 1) = NextZweigX + Zx0

                            'Anpassung für obere Klemme bei insgesamt reversem Zweig:
                            If j > 0 Then
                                ' When two terminals share a position with opposite directions,
                                ' the earlier one (the input or an output) is moved by the same
                                ' Zx0, so both stay in one column.
                                Dim last = StrangArray(j - 1)
                                If s.PositionNr = last.PositionNr AndAlso s.Richtung <> last.Richtung Then
                                    If last.Klemme = 0 Then
                                        .SLPKoordinateX += Zx0
                                    Else
                                        .SLPAbgangKoordinateX(last.Klemme - 1) += Zx0
                                    End If
                                End If
                            End If

                            ' Moves the branch's own objects, which were placed at NextZweigX, to
                            ' the shifted column.
                            If Zx0 <> 0 AndAlso TypeOf o Is clsZweig Then
                                verschiebeZweig(CType(o, clsZweig), Zx0)
                            End If
                        End If
                    Next

                    ' Only the input's shift is reported upward. The caller uses it to align its
                    ' column.
                    xAbgangOffset = dX

                    Return MaxObjektX
                End With

            Case clsDef.enmClassID.Zweig

                ' Only objects of this plan are drawn, and cables only when their length is > 0.
                ' This is the same filter that verschiebeZweig and calcSizeRaster use.
                Dim z = CType(Objekt, clsZweig)

                Dim SLPObjekte As New List(Of clsObjekt)
                With CType(Objekt, clsZweig)
                    'Alle Elemente ermitteln:
                    For i As Integer = 1 To .AnzahlObjekte
                        Dim o As clsObjekt = .ZweigObjekt(i)
                        If o IsNot Nothing AndAlso o.VerteilerplanID = Verteilerplan.ID Then
                            If TypeOf o Is clsLeitung Then
                                Dim l = CType(o, clsLeitung)
                                If l.Param_Laenge > 0 Then
                                    SLPObjekte.Add(l)
                                End If
                            Else
                                SLPObjekte.Add(o)
                            End If
                        End If
                    Next
                End With

                ' Both directions give the same cell, so an empty branch takes the start cell
                ' itself.
                Dim nextY As Integer = y0
                If SLPObjekte.Count = 0 Then
                    'Leerer Zweig als reine Leitung
                    z.SLPKoordinateX = x0
                    If isNachUnten Then
                        z.SLPKoordinateY = y0
                    Else
                        z.SLPKoordinateY = y0
                    End If
                Else
                    'Elemente anfügen:
                    For Each itm In SLPObjekte
                        ' Objects are stacked in the travel direction. Example: y0 = 3 with 3
                        ' objects gives rows 3, 4, 5 downward (nextY = 6), or 3, 2, 1 upward
                        ' (nextY = 0).
                        itm.SLPKoordinateX = x0
                        itm.SLPKoordinateY = nextY
                        If isNachUnten Then
                            nextY += 1
                        Else
                            nextY -= 1
                        End If
                    Next

                    ' The branch takes the coordinates of its last drawn object.
                    z.SLPKoordinateX = SLPObjekte.Last.SLPKoordinateX
                    z.SLPKoordinateY = SLPObjekte.Last.SLPKoordinateY
                End If

                'Abgang:
                Dim nextX As Integer
                Dim cOut As clsObjekt = Nothing
                ' A branch with no following object ends here and takes one column.
                If Not CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(cOut, 1) Then
                    isPlanAbgang = False
                    nextX = x0 + 1
                Else
                    ' A following distribution of this plan gets the opposite of the travel
                    ' direction: -1 when going down and 1 when going up.
                    If cOut.VerteilerplanID = Verteilerplan.ID Then
                        With CType(cOut, clsVerteilung)
                            If isNachUnten Then
                                .SLPRichtung = -1
                            Else
                                .SLPRichtung = 1
                            End If
                        End With
                    End If
                    ' Continues in the same direction from the row after the branch. The exit flag
                    ' and the input offset are passed straight through to this call's caller.
                    nextX = setKoordinatenRek(cOut, x0, nextY, isNachUnten, isPlanAbgang, xAbgangOffset)
                End If
                ' Stored on the branch, so the exit state is known for branches as well.
                z.SLPIsPlanAbgang = isPlanAbgang
                If isPlanAbgang Then
                    'Kontrolle PEN:
                    Dim Vs = z.Verschaltung
                    ' Same PE rule as for distribution outputs: Trennung or Umschaltung adds one
                    ' terminal.
                    If Vs IsNot Nothing AndAlso (Vs.Param_PEN = clsVerschaltung.enmPEN.Trennung OrElse Vs.Param_PEN = clsVerschaltung.enmPEN.Umschaltung) Then
                        _PEKlemmenErforderlich += 1
                    End If
                End If

                Return nextX

            Case clsDef.enmClassID.Verbraucher
                ' Consumers of other plans are exits and use one column without coordinates.
                If Objekt.VerteilerplanID <> Verteilerplan.ID Then
                    'Objekt gehört nicht zum Verteilerplan: Abgang
                    Return x0 + 1
                End If

                Objekt.SLPKoordinateX = x0
                Objekt.SLPKoordinateY = y0

                'Richtung:
                Dim cIn As clsObjekt = Nothing
                ' The direction is copied from the SLP configuration of the feeding terminal, and
                ' only if the feeder belongs to this plan. Otherwise the consumer keeps its
                ' previous direction.
                If CType(Objekt, clsObjekt.IConnectIN).Get_ConnectionIN(cIn) Then
                    With CType(cIn, clsVerteilung)
                        If .VerteilerplanID = Verteilerplan.ID Then
                            Dim KlIn As Short = Nothing
                            If CType(Objekt, clsObjekt.IConnectIN).Get_KlemmeIN(KlIn) Then
                                Dim PosNr As Integer, Richtung As Integer
                                .Get_ConfigSLP(PosNr, Richtung, KlIn)
                                Objekt.SLPRichtung = Richtung
                            End If
                        End If
                    End With
                End If

                'Kontrolle PEN:
                With CType(Objekt, clsVerbraucher)
                    Dim VsAb = .Verschaltung
                    If VsAb IsNot Nothing AndAlso (VsAb.Param_PEN = clsVerschaltung.enmPEN.Trennung OrElse VsAb.Param_PEN = clsVerschaltung.enmPEN.Umschaltung) Then
                        _PEKlemmenErforderlich += 1
                    End If
                End With

                ' A consumer always takes exactly one column.
                Return x0 + 1

            Case clsDef.enmClassID.Netzeinspeisung
                Dim cOut As clsObjekt = Nothing
                ' A feed has no cell of its own. Its output starts one row below, going downward.
                If CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(cOut, 1) Then
                    Return setKoordinatenRek(cOut, x0, y0 + 1, True, isPlanAbgang, xAbgangOffset)
                Else
                    Return x0
                End If

            Case Else
                ' Other classes take no column.
                Return x0

        End Select
    End Function

    ''' <summary>
    ''' Verschiebt die Positionen aller Objekte eines Zweiges
    ''' </summary>
    Private Sub verschiebeZweig(z As clsZweig, deltaX As Integer, Optional deltaY As Integer = 0)
        ' Moves the branch and its visible objects by the given deltas, using the same own-plan
        ' and length filter as the layout, so objects that were never placed are not touched.
        With z
            .SLPKoordinateX += deltaX
            .SLPKoordinateY += deltaY
            For i As Integer = 1 To z.AnzahlObjekte
                Dim o = z.ZweigObjekt(i)
                If o IsNot Nothing AndAlso o.VerteilerplanID = Verteilerplan.ID Then
                    If TypeOf o Is clsLeitung Then
                        Dim l = CType(o, clsLeitung)
                        If l.Param_Laenge > 0 Then
                            l.SLPKoordinateX += deltaX
                            l.SLPKoordinateY += deltaY
                        End If
                    Else
                        o.SLPKoordinateX += deltaX
                        o.SLPKoordinateY += deltaY
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Verschiebt die Positionen aller Objekte hinter einem Zweig
    ''' </summary>
    Private Sub verschiebePositionenRek(objStart As clsObjekt, deltaX As Integer, Optional deltaY As Integer = 0)
        ' Mirrors the recursion of setKoordinatenRek, so exactly the objects that got coordinates
        ' from the root are moved.
        Dim Objekt As clsObjekt = objStart
        If Objekt Is Nothing Then Exit Sub

        Select Case Objekt.ClassID

            Case clsDef.enmClassID.Verteilung
                ' Plan exits are not moved, and recursion stops there.
                If Objekt.VerteilerplanID <> Verteilerplan.ID Then Exit Sub  'Objekt gehört nicht zum Verteilerplan (Abgang)

                With CType(Objekt, clsVerteilung)
                    Objekt.SLPKoordinateX += deltaX
                    Objekt.SLPKoordinateY += deltaY

                    ' Output columns are stored separately from the distribution's own coordinate
                    ' and must be moved too. They have no Y of their own.
                    For i As Integer = 0 To .Anzahl_Out - 1
                        .SLPAbgangKoordinateX(i) += deltaX
                    Next

                    ' Outputs are followed through Out_Objekte. Children that are Nothing end at
                    ' the check at the top.
                    For Each k In .Out_Objekte
                        verschiebePositionenRek(k.Objekt, deltaX, deltaY)
                    Next k
                End With

            Case clsDef.enmClassID.Zweig
                'Punkte (durch Leitungen innerhalb eines Verteilerplanes) verschieben:
                If Objekt.VerteilerplanID = Verteilerplan.ID Then
                    With CType(Objekt, clsZweig)
                        verschiebeZweig(CType(Objekt, clsZweig), deltaX, deltaY)
                    End With
                End If

                Dim cOut As clsObjekt = Nothing
                If Not CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(cOut, 1) Then Exit Sub  'Abgang ist leer
                verschiebePositionenRek(cOut, deltaX, deltaY)

            Case clsDef.enmClassID.Verbraucher
                If Objekt.VerteilerplanID <> Verteilerplan.ID Then Exit Sub  'Objekt gehört nicht zum Verteilerplan (Abgang)
                Objekt.SLPKoordinateX += deltaX
                Objekt.SLPKoordinateY += deltaY

            ' Feeds have no coordinates, so only their output chain is moved.
            Case clsDef.enmClassID.Netzeinspeisung
                Dim cOut As clsObjekt = Nothing
                If CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(cOut, 1) Then
                    verschiebePositionenRek(cOut, deltaX, deltaY)
                End If
        End Select
    End Sub

    'Größe ermitteln:
    Private Sub calcSizeRaster(ByRef out_xMin As Integer, ByRef out_xMax As Integer, ByRef out_yMin As Integer, ByRef out_yMax As Integer)
        ' Start values that the first element always replaces. With no counted element they stay
        ' as they are, and no shift is made.
        out_xMin = Integer.MaxValue
        out_yMin = Integer.MaxValue
        out_xMax = Integer.MinValue
        out_yMax = Integer.MinValue

        For Each Objekt In Verteilerplan.Elemente
            'Keine eigenen Positionen für Einspeisungen und Zweige
            If Objekt.ClassID <> clsDef.enmClassID.Zweig AndAlso Objekt.ClassID <> clsDef.enmClassID.Netzeinspeisung Then

                Dim tmpX As Integer
                Dim tmpY As Integer

                If TypeOf Objekt Is clsVerteilung Then
                    'Ausgänge mitberücksichtigen:
                    With CType(Objekt, clsVerteilung)
                        tmpX = .SLPKoordinateX
                        tmpY = .SLPKoordinateY
                        updateMinMax(tmpX, tmpY, out_xMin, out_xMax, out_yMin, out_yMax)
                        ' Outputs are measured in the distribution's row, because only their X is
                        ' stored.
                        For i As Integer = 0 To .Out_Objekte.Count - 1
                            tmpX = .SLPAbgangKoordinateX(i)
                            updateMinMax(tmpX, tmpY, out_xMin, out_xMax, out_yMin, out_yMax)
                        Next
                    End With
                ElseIf TypeOf Objekt Is clsLeitung Then
                    ' Cables with length 0 were never positioned and would distort the bounds.
                    If CType(Objekt, clsLeitung).Param_Laenge > 0 Then
                        tmpX = Objekt.SLPKoordinateX
                        tmpY = Objekt.SLPKoordinateY
                        updateMinMax(tmpX, tmpY, out_xMin, out_xMax, out_yMin, out_yMax)
                    End If
                Else
                    tmpX = Objekt.SLPKoordinateX
                    tmpY = Objekt.SLPKoordinateY
                    updateMinMax(tmpX, tmpY, out_xMin, out_xMax, out_yMin, out_yMax)
                End If
            End If
        Next

        ' Reserves two rows below the lowest element for the wiring drawing, so RasterHeight
        ' includes them.
        out_yMax += 2 'Verschaltungs-Design 
    End Sub

    Private Sub updateMinMax(x As Integer, y As Integer, ByRef out_xMin As Integer, ByRef out_xMax As Integer, ByRef out_yMin As Integer, ByRef out_yMax As Integer)
        ' Each axis is checked on its own, so a single point can set both a minimum and a maximum.
        If x > out_xMax Then out_xMax = x
        If y > out_yMax Then out_yMax = y
        If x < out_xMin Then out_xMin = x
        If y < out_yMin Then out_yMin = y
    End Sub

    ''' <summary>
    ''' Überprüft den Netzplan auf Zusammenhang ab dem Eingang.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function checkZusammenhang() As Boolean
        ' The plan is connected when the walk from the network root enters a region of own objects
        ' exactly once. Zero regions or separate groups of own objects give False.
        Dim tmpInRegion As Boolean = False
        Dim tmpRegionCount As Integer = 0
        checkZusammenhangRek(_netz.ObjectRoot, tmpInRegion, tmpRegionCount)
        Return tmpRegionCount = 1
    End Function


    ''' <summary>
    ''' isInRegion is -1 while inside an own region and 0 outside it. Example: own, foreign, own
    ''' along one path counts 2 regions.
    ''' </summary>
    Private Sub checkZusammenhangObjekt(obj As clsObjekt, ByRef isInRegion As Integer, ByRef regionCount As Integer)
        If obj.VerteilerplanID = Verteilerplan.ID Then
            If isInRegion <> -1 Then
                'Neue Region erreicht
                regionCount += 1
            End If
            isInRegion = -1
        Else
            isInRegion = 0
        End If
    End Sub

    ''' <summary>
    ''' isInRegion is passed by value, so each output path continues from its parent's state.
    ''' regionCount is ByRef and adds up across all paths.
    ''' </summary>
    Private Sub checkZusammenhangRek(root As clsObjekt, isInRegion As Integer, ByRef regionCount As Integer)
        Dim ObjektOut As clsObjekt = Nothing

        If root Is Nothing Then Exit Sub

        ' The state is kept as a Boolean. VB turns -1 into True and True back into -1, and 0 into
        ' False and back, so the state survives the conversions.
        Dim tmpInRegion As Boolean = isInRegion

        ' The object itself is checked first, before its contents and outputs.
        checkZusammenhangObjekt(root, tmpInRegion, regionCount)

        Select Case root.ClassID

            Case clsDef.enmClassID.Netzeinspeisung
                ' A feed passes its state on to its single output.
                If CType(root, clsObjekt.IConnectOUT).Get_ConnectionOUT(ObjektOut, 1) Then
                    'iNrVz: Abgang OUT (array)
                    checkZusammenhangRek(ObjektOut, tmpInRegion, regionCount)
                End If

            Case clsDef.enmClassID.Zweig
                With CType(root, clsZweig)

                    ' Each object inside the branch updates the state in order, so a foreign
                    ' object between own ones splits the region.
                    For i As Short = 1 To .AnzahlObjekte
                        If .ZweigObjekt(i) IsNot Nothing Then
                            checkZusammenhangObjekt(.ZweigObjekt(i), tmpInRegion, regionCount)
                        End If
                    Next

                    If CType(root, clsObjekt.IConnectOUT).Get_ConnectionOUT(ObjektOut, 1) Then
                        'iNrVz: Abgang OUT (array)
                        checkZusammenhangRek(ObjektOut, tmpInRegion, regionCount)
                    End If
                End With

            Case clsDef.enmClassID.Verteilung
                With CType(root, clsVerteilung)
                    'Alle Ausgänge absuchen:
                    For i As Short = 1 To .Anzahl_Out
                        If .Get_ConnectionOUT(ObjektOut, i) Then
                            checkZusammenhangRek(ObjektOut, tmpInRegion, regionCount)
                        End If
                    Next
                End With
        End Select
    End Sub

    ''' <summary>
    ''' Sucht nach Objekten an einer Posiiton
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindByPosition(x As Double, y As Double) As SLPAbstractSelection
        ' Pixel to 1-based cell, clamped to at least 1. Example: x at 2.5 cell widths gives
        ' Int(2.5) + 1 = 3.
        Dim xP = CInt(Math.Max(1, Int(x / Netzeditor.clsDef.SLP_CELL_WIDTH) + 1))
        Dim yP = CInt(Math.Max(1, Int(y / Netzeditor.clsDef.SLP_CELL_HEIGHT) + 1))

        For Each o In Elemente
            Select Case o.ClassID

                Case clsDef.enmClassID.Verteilung
                    With CType(o, clsVerteilung)
                        Dim inObj As SLPAbstractSelection = Nothing
                        Dim outObj As SLPAbstractSelection = Nothing

                        'Eingang
                        If xP = .SLPKoordinateX AndAlso yP = .SLPKoordinateY Then
                            If .SLPRichtung = 1 Then
                                inObj = New SLPEingangSelection(CType(o, clsVerteilung))
                            Else
                                outObj = New SLPEingangSelection(CType(o, clsVerteilung))
                            End If
                        End If

                        'Ausgänge:
                        For i As Integer = 0 To .Out_Objekte.Count - 1
                            With .Out_Objekte(i)
                                ' Outputs lie in the distribution's row. The first output matching
                                ' the cell ends the scan.
                                If xP = .SLP_KoordinateX AndAlso yP = o.SLPKoordinateY Then
                                    If .SLP_Richtung = 1 Then
                                        inObj = New SLPAusgangSelection(CType(o, clsVerteilung), CShort(i))
                                        Exit For
                                    Else
                                        outObj = New SLPAusgangSelection(CType(o, clsVerteilung), CShort(i))
                                        Exit For
                                    End If
                                End If
                            End With
                        Next

                        ' If terminals of both directions share the cell, the point decides. A
                        ' point 50 pixel units or more below the cell top picks inObj. Example: yP
                        ' = 2 gives a threshold of SLP_CELL_HEIGHT + 50.
                        If inObj IsNot Nothing AndAlso outObj IsNot Nothing Then
                            If y >= (yP - 1) * Netzeditor.clsDef.SLP_CELL_HEIGHT + 50 Then
                                Return inObj
                            Else
                                Return outObj
                            End If
                        ElseIf inObj IsNot Nothing Then
                            Return inObj
                        ElseIf outObj IsNot Nothing Then
                            Return outObj
                        End If
                    End With

                ' Cables are hit only if they were positioned, meaning their length is > 0.
                Case clsDef.enmClassID.Leitung
                    Dim l = CType(o, clsLeitung)
                    If l.Param_Laenge > 0 AndAlso xP = l.SLPKoordinateX AndAlso yP = l.SLPKoordinateY Then
                        Return New SLPSimpleSelection(o)
                    End If

                ' Branches carry the coordinates of another object and are never returned.
                Case clsDef.enmClassID.Zweig
                    'nix

                Case Else
                    If xP = o.SLPKoordinateX AndAlso yP = o.SLPKoordinateY Then
                        Return New SLPSimpleSelection(o)
                    End If

            End Select
        Next

        ' Nothing means no element of the plan occupies the cell.
        Return Nothing
    End Function

    ''' <summary>
    ''' Spiegelt alle Kinder-Klemmenleitungen eines Verteilers
    ''' </summary>
    ''' <param name="klemme"></param>
    ''' <remarks></remarks>
    Public Sub KlemmeSpiegeln(v As clsVerteilung, klemme As Short)
        Dim klemmenPos, klemmenRich As Integer
        ' Flips the chosen terminal: -1 becomes 1, and any other value becomes -1.
        v.Get_ConfigSLP(klemmenPos, klemmenRich, klemme)
        v.Set_ConfigSLP(klemmenPos, If(klemmenRich = -1, 1, -1), klemme)

        ' Flipping the input flips all distributions of this plan reachable from the network root
        ' except v, which is passed so that wechselRichtung leaves it out. Flipping an output
        ' flips only the distributions behind that output.
        If klemme = 0 Then
            _netz.StartRecursion(_netz.ObjectRoot, AddressOf wechselRichtung, 0, v)
        Else
            If v.Out_Objekte(klemme - 1).Objekt IsNot Nothing Then
                _netz.StartRecursion(v.Out_Objekte(klemme - 1).Objekt, AddressOf wechselRichtung, 0, Nothing)
            End If
        End If

        ' Re-sorts the terminals by their new configuration, marks the network as changed and lays
        ' the plan out again with the existing root.
        v.SortiereAbgaengeSLP()
        setAnlagenplanChanged()
        updatePositions()
    End Sub

    ''' <summary>
    ''' [Objekt-Funktion]
    ''' Wechselt die interne Richtung aller Verteilungen.
    ''' Ausgenommen sind Objekte des übergeordneten Verteilerplanes.
    ''' </summary>
    ''' <param name="param">Von-Verteilung übergeben. Z.B. ersten Verteiler gesamt spiegeln</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function wechselRichtung(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        ' param may be Nothing or the distribution to skip. Any other type is rejected.
        If param IsNot Nothing AndAlso Not TypeOf param Is clsVerteilung Then
            Throw New ArgumentException("Ungültiger Parametertyp: Eine Verteilung wird benötigt.")
        End If

        abbrechen = False

        Select Case Objekt.ClassID
            Case clsDef.enmClassID.Verteilung
                'Nur von Verteilerplan gehörige Objekte:
                If Objekt.VerteilerplanID <> Verteilerplan.ID Then Return True

                ' Returns False for the passed distribution, so its configuration is not flipped a
                ' second time.
                If param IsNot Nothing AndAlso CType(Objekt, clsVerteilung) Is CType(param, clsVerteilung) Then
                    'nicht den 1. Verteiler spiegeln:
                    Return False
                End If
                With CType(Objekt, clsVerteilung)
                    Dim KlPos As Integer, Rich As Integer
                    ' Goes from 0 to Count, which covers the input (terminal 0) and every output.
                    For i As Integer = 0 To .Out_Objekte.Count
                        .Get_ConfigSLP(KlPos, Rich, CShort(i))
                        .Set_ConfigSLP(KlPos, If(Rich = -1, 1, -1), CShort(i))
                    Next
                End With
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Verschiebt die gewählte Klemmenleitung eine Position nach links oder rechts.
    ''' Es wird die Position zur Diagrammposition getauscht.
    ''' </summary>
    ''' <param name="klemme"></param>
    ''' <remarks></remarks>
    Public Sub KlemmeVerschieben(v As clsVerteilung, klemme As Short, nachLinks As Boolean)
        ' Moves the terminal one position left or right. If it shares its position with a terminal
        ' of the opposite direction, the shared column is split. Otherwise it swaps positions with
        ' the same-direction neighbour.
        Dim klemmenPos, klemmenRich As Integer
        v.Get_ConfigSLP(klemmenPos, klemmenRich, klemme)

        Dim existsGegenrichtung As Boolean = False
        Dim idxNeighbour As Integer = -1
        With v
            ' Checks all terminals except the chosen one, with 0 as the input. The scan stops at
            ' the first neighbour found.
            For i As Integer = 0 To .Anzahl_Out
                If i <> klemme Then
                    Dim tmpPos, tmpRich As Integer
                    .Get_ConfigSLP(tmpPos, tmpRich, CShort(i))
                    If tmpPos = klemmenPos AndAlso tmpRich = -klemmenRich Then
                        existsGegenrichtung = True
                    End If
                    'Links Nachbar der eigenen Position ermitteln:
                    If nachLinks Then
                        'Verschieben nach links: Suchen nach 1 Position niedriger
                        If tmpPos = klemmenPos - 1 AndAlso tmpRich = klemmenRich Then
                            idxNeighbour = i
                            Exit For
                        End If
                    Else
                        'Verschieben nach rechts:
                        If tmpPos = klemmenPos + 1 AndAlso tmpRich = klemmenRich Then
                            idxNeighbour = i
                            Exit For
                        End If
                    End If
                End If
            Next
        End With

        ' Splitting to the left: every other terminal at the chosen position or further right
        ' moves right by one, so the chosen terminal alone keeps the old number.
        If existsGegenrichtung Then
            With v
                For i As Integer = 0 To .Anzahl_Out
                    If i <> klemme Then
                        Dim tmpPos, tmpRich As Integer
                        .Get_ConfigSLP(tmpPos, tmpRich, CShort(i))

                        If nachLinks Then
                            If klemmenPos <= tmpPos Then
                                .Set_ConfigSLP(tmpPos + 1, tmpRich, CShort(i))
                            End If
                        Else
                            ' Splitting to the right: terminals beyond the position move right,
                            ' then the chosen one takes position + 1. Example: input and output 1
                            ' at 2 and output 2 at 3; moving output 1 right gives input 2, output
                            ' 1 at 3 and output 2 at 4.
                            If klemmenPos < tmpPos Then
                                .Set_ConfigSLP(tmpPos + 1, tmpRich, CShort(i))
                            End If
                        End If
                    End If
                Next

                If Not nachLinks Then
                    .Set_ConfigSLP(klemmenPos + 1, klemmenRich, klemme)
                End If
            End With
        Else
            'Für alle anderen Klemmenleitungen die Position zu der verschobenen Leitung tauschen:
            If idxNeighbour >= 0 Then
                Dim tmpPos, tmpRich As Integer

                v.Get_ConfigSLP(tmpPos, tmpRich, CShort(idxNeighbour))

                If nachLinks Then
                    v.Set_ConfigSLP(tmpPos + 1, tmpRich, CShort(idxNeighbour))
                Else
                    v.Set_ConfigSLP(tmpPos - 1, tmpRich, CShort(idxNeighbour))
                End If
            End If

            'Eigene Klemme auf Position schieben:
            If nachLinks Then
                v.Set_ConfigSLP(klemmenPos - 1, klemmenRich, klemme)
            Else
                v.Set_ConfigSLP(klemmenPos + 1, klemmenRich, klemme)
            End If
        End If

        ' Same closing sequence as KlemmeSpiegeln: re-sort, flag the change and lay the plan out
        ' again.
        v.SortiereAbgaengeSLP()
        setAnlagenplanChanged()
        updatePositions()
    End Sub

    ''' <summary>
    ''' Runs on every property change of the Verteilerplan, whichever property it is.
    ''' </summary>
    Private Sub Verteilerplan_Changed(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        updateInfoAllgemein()
        RefreshIsZusammenhaengend()
    End Sub

End Class
