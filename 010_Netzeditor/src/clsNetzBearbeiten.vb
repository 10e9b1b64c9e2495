' Maps the grid cells of a drawn network to the objects drawn in them, and builds the editing
' behaviour on that map: hit testing, marking, selection, insertion rules, drag and drop, context
' menus and subtree copying. The drawing code fills the cell dictionary through AddObjektRaster
' after ClearRasterObjekte, and later mouse queries turn pixel coordinates back into cell indices
' with the element width. Marking keeps two object/position pairs. The marked pair changes only
' through SetMarkierung; the reference pair is set before commands run, is overwritten for a while
' by drag-and-drop and double-click, and the drag methods restore it from the marked pair.
' Insertion checks return an enmEinfuegen value, which NeuStatusPosition and ObjektStatusPosition
' reduce to ok, verboten or undefiniert for pointer feedback. The network, the clipboard and the
' clipboard's source name are Shared, so every instance sees the same values.
Imports SyviNor
Imports InstromKernel
Imports System.Windows

''' <summary>
''' Must be inherited; derived classes reach the Protected insertion, deletion and command-type
''' members.
''' </summary>
Public MustInherit Class clsNetzBearbeiten

    ''' <summary>
    ''' Shared, and each constructor overwrites it, so every instance and the Shared CreateZweig
    ''' work on the network passed to the most recently constructed instance.
    ''' </summary>
    Public Shared Netz As clsNetz
    ''' <summary>
    ''' Undo history created per instance for the constructor's network; a failed drag-and-drop drop
    ''' calls Undo(True) on it to reverse the cut that started the drag.
    ''' </summary>
    Public Undo As clsUndo
    ''' <summary>
    ''' Setting the clipboard also records the current plant's Bezeichnung as its source, or Nothing
    ''' when no network or plant exists; EinfuegenAusMenuText compares that source with the current
    ''' plant.
    ''' </summary>
    Public Shared Property Zwischenablage As clsObjekt
        Set(ByVal value As clsObjekt)
            _Zwischenablage = value
            If Netz IsNot Nothing AndAlso Netz.Anlage IsNot Nothing Then
                ZwischenablageQuelle = Netz.Anlage.Bezeichnung
            Else
                ZwischenablageQuelle = Nothing
            End If
        End Set
        Get
            Return _Zwischenablage
        End Get
    End Property

    Private Shared _Zwischenablage As clsObjekt
    ''' <summary>
    ''' Source name written only by the Zwischenablage setter; an empty name, or one equal to the
    ''' current plant, gives the plain paste caption.
    ''' </summary>
    Private Shared ZwischenablageQuelle As String

    ''' <summary>
    ''' Carries an object and an insertion kind together; each single-argument constructor leaves
    ''' the other field at its default, Nothing or nicht_erlaubt, the first enum member.
    ''' </summary>
    Public Class clsErweiterteParameter
        Public Objekt As clsObjekt
        Public EinfugenTyp As enmEinfuegen
        Public Sub New(ByVal EinfugenTyp As enmEinfuegen)
            Me.EinfugenTyp = EinfugenTyp
        End Sub
        Public Sub New(ByVal Objekt As clsObjekt)
            Me.Objekt = Objekt
        End Sub
        Public Sub New(ByVal Objekt As clsObjekt, ByVal EinfugenTyp As enmEinfuegen)
            Me.Objekt = Objekt
            Me.EinfugenTyp = EinfugenTyp
        End Sub
    End Class

    ''' <summary>
    ''' Raised by HandleSelectionChange after the network's selection cache has been rebuilt, so
    ''' handlers read the updated cache.
    ''' </summary>
    Public Event ObjectSelectionChanged()

    Private _BezugsObjekt As clsObjekt
    Private _BezugsPosition As Short
    ''' <summary>
    ''' Becomes True once the marked object has been registered again in the current raster (for a
    ''' distribution, at the marked clamp); ClearRasterObjekte resets it.
    ''' </summary>
    Private _IsSelectedObjectEditModeValid As Boolean
    Private _SelectedObjectEditMode As clsObjekt
    Private _SelectedPositionEditMode As Short
    Private _Changed As Boolean = False

    ''' <summary>
    ''' Assigns the Shared network, so constructing a second instance also redirects the first; the
    ''' element width fixed here is used by every pixel-to-cell conversion in GetObjekt,
    ''' GetBezugsObjekt and BezugsRect.
    ''' </summary>
    Public Sub New(ByVal _Netz As clsNetz)
        Netz = _Netz
        Undo = New clsUndo(Netz)
        ElementBreite = Anwendung.ElementBreite100
    End Sub

    Public ReadOnly Property IsSelectedObjectEditModeValid As Boolean
        Get
            Return _IsSelectedObjectEditModeValid
        End Get
    End Property

    ''' <summary>
    ''' Pixel size of one square grid cell; cell index n covers the pixels from (n+1)*ElementBreite
    ''' up to (n+2)*ElementBreite, because one cell of margin is subtracted.
    ''' </summary>
    Private ElementBreite As Integer

#Region "Mapping von Element-Index zu Rechteck"

    ''' <summary>
    ''' Dictionary key for a grid cell, zero-based after the margin: with a width of 100 the pixel
    ''' origin 100,100 is cell 0,0.
    ''' </summary>
    Private Structure stcRasterPosition
        Public Index_X As Short
        Public Index_Y As Short
    End Structure

    ''' <summary>
    ''' Object drawn in a cell plus its position; for a distribution this is the clamp number,
    ''' otherwise whatever AddObjektRaster received, -1 by default.
    ''' </summary>
    Private Structure stcRasterObjekt
        Public Objekt As clsObjekt
        Public Position As Short
    End Structure

    ''' <summary>
    ''' Holds one entry per cell; a second object for a cell already used makes Dictionary.Add
    ''' throw, which AddObjektRaster reports before returning False.
    ''' </summary>
    Private RasterObjekte As New Dictionary(Of stcRasterPosition, stcRasterObjekt)

    ''' <summary>
    ''' Call before redrawing so stale cells cannot be hit; this also clears the marker-visible flag
    ''' until the marked object is registered again.
    ''' </summary>
    Public Sub ClearRasterObjekte()
        RasterObjekte.Clear()
        _IsSelectedObjectEditModeValid = False
    End Sub

    Public ReadOnly Property AnzahlRasterObjekte As Integer
        Get
            Return RasterObjekte.Count
        End Get
    End Property

    ''' <summary>
    ''' Registers the cell whose top-left pixel is x0,y0; the index is x0/width-1 converted by
    ''' CShort. For origins on cell boundaries this is exact: with width 100, x0=300 gives index 2,
    ''' and GetObjekt floors any click from 300 to 399 back to 2.
    ''' </summary>
    Public Function AddObjektRaster(ByVal x0 As Integer,
                                    ByVal y0 As Integer,
                                    ByVal Objekt As clsObjekt,
                                    Optional ByVal Position As Short = -1) As Boolean
        Try
            Dim strRasterObjekt As stcRasterObjekt
            Dim RasterPos As stcRasterPosition
            RasterPos.Index_X = CShort(x0 / CDbl(ElementBreite) - 1)
            RasterPos.Index_Y = CShort(y0 / CDbl(ElementBreite) - 1)
            strRasterObjekt.Objekt = Objekt
            strRasterObjekt.Position = Position
            RasterObjekte.Add(RasterPos, strRasterObjekt)
            ' The marker counts as visible only when this exact object is drawn; a distribution
            ' must also be drawn with the marked clamp position, because its entries carry clamp
            ' positions.
            If Objekt Is SelectedObjectEditMode Then
                If TypeOf Objekt Is clsVerteilung Then
                    If Position = SelectedPositionEditMode Then
                        _IsSelectedObjectEditModeValid = True
                    End If
                Else
                    _IsSelectedObjectEditModeValid = True
                End If
            End If
            Return True
        Catch ex As Exception
            ' Any failure, a duplicate cell included, is reported through AppError and leaves the
            ' dictionary without the new entry.
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Getter Methoden"

    ''' <summary>
    ''' Hit test. It floors pixel/width before subtracting the margin, so pixels 0 to width-1 give
    ''' index -1. On an empty cell it returns False and leaves the ByRef outputs untouched.
    ''' </summary>
    Public Function GetObjekt(ByVal x As Integer,
                              ByVal y As Integer,
                              ByRef Objekt As clsObjekt,
                              ByRef Position As Short) As Boolean
        Try
            Dim RasterPos As stcRasterPosition
            RasterPos.Index_X = CShort(Math.Floor(x / CDbl(ElementBreite)) - 1)
            RasterPos.Index_Y = CShort(Math.Floor(y / CDbl(ElementBreite)) - 1)
            If RasterObjekte.ContainsKey(RasterPos) Then
                Dim RasterObjekt As stcRasterObjekt = RasterObjekte.Item(RasterPos)
                Objekt = RasterObjekt.Objekt
                Position = RasterObjekt.Position
                RasterObjekt = Nothing
                Return True
            End If
            Return False
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resolves the insertion reference under the pointer. A hit on a distribution clamp (Position
    ''' &gt; 0) may become a gap position: -n is the gap below clamp n and 0 the area above clamp 1,
    ''' which matches BezugsRect's layout. An empty cell is answered by looking one column to the
    ''' left for a distribution.
    ''' </summary>
    Protected Function GetBezugsObjekt(ByVal x As Integer,
                                       ByVal y As Integer,
                                       ByVal InsertClassID As enmClassID,
                                       ByRef Objekt As clsObjekt,
                                       ByRef Position As Short) As Boolean
        Try
            Dim RasterPos As stcRasterPosition
            RasterPos.Index_X = CShort(Math.Floor(x / CDbl(ElementBreite)) - 1)
            RasterPos.Index_Y = CShort(Math.Floor(y / CDbl(ElementBreite)) - 1)
            Dim RasterObjekt As stcRasterObjekt
            If RasterObjekte.ContainsKey(RasterPos) Then
                RasterObjekt = RasterObjekte.Item(RasterPos)
                With RasterObjekt
                    Objekt = .Objekt
                    Position = .Position
                    If Objekt.ClassID = enmClassID.Verteilung AndAlso Position > 0 Then
                        ' relPos is the pointer's vertical place inside the cell, from -0.5 at the
                        ' top edge to just under +0.5 at the bottom. With width 100 and y=1210,
                        ' y/100 is 12.1, so relPos is 0.1-0.5 = -0.4.
                        Dim relPos As Double = y / CDbl(ElementBreite) - Math.Floor(y / CDbl(ElementBreite)) - 0.5
                        ' A free clamp keeps its own positive position in the middle band |relPos|
                        ' <= 0.1, so it can be targeted directly. Outside that band, and always on
                        ' an occupied clamp, the upper half maps to -(Position-1) and the lower
                        ' half to -Position. Clamp 3 with relPos -0.4 gives -2, with +0.3 gives
                        ' -3; clamp 1's upper half gives 0.
                        If CType(Objekt, clsVerteilung).IstKlemmeFrei(Position) Then
                            If Math.Abs(relPos) > 0.1 Then
                                If relPos < 0 Then
                                    Position = CShort((Position - 1) * -1)
                                Else
                                    Position = CShort(Position * -1)
                                End If
                            End If
                        Else
                            If relPos < 0 Then
                                Position = CShort((Position - 1) * -1)
                            Else
                                Position = CShort(Position * -1)
                            End If
                        End If
                    End If
                End With
                RasterObjekt = Nothing
                Return True
            ElseIf InsertClassID = enmClassID.Verbraucher Then
                RasterPos.Index_X -= 1
                If RasterObjekte.ContainsKey(RasterPos) Then
                    RasterObjekt = RasterObjekte.Item(RasterPos)
                    If RasterObjekt.Objekt.ClassID = enmClassID.Verteilung Then
                        Objekt = RasterObjekt.Objekt
                        Position = RasterObjekt.Position
                        Return True
                    End If
                    RasterObjekt = Nothing
                End If
            Else
                ' Other classes accept the distribution to the left only where Get_ConnectionOUT
                ' finds no outgoing connection at that clamp.
                RasterPos.Index_X -= 1
                If RasterObjekte.ContainsKey(RasterPos) Then
                    RasterObjekt = RasterObjekte.Item(RasterPos)
                    If RasterObjekt.Objekt.ClassID = enmClassID.Verteilung Then
                        Dim VertAbzweig As clsObjekt = Nothing
                        If Not CType(RasterObjekt.Objekt, clsVerteilung).Get_ConnectionOUT(VertAbzweig, RasterObjekt.Position) Then
                            Objekt = RasterObjekt.Objekt
                            Position = RasterObjekt.Position
                            Return True
                        End If
                    End If
                    RasterObjekt = Nothing
                End If
            End If
            Return False
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Auswahlbearbeitung"

    ''' <summary>
    ''' Rebuilds the selection cache before raising the event; UnselectAllObjects skips this when
    ''' Refresh is False, as the Changed setter does.
    ''' </summary>
    Private Sub HandleSelectionChange()
        Netz.UpdateSelectionCache()
        RaiseEvent ObjectSelectionChanged()
    End Sub

    ''' <summary>
    ''' StartRecursion callback. The editor mode arrives boxed in param and is converted back
    ''' through Integer; it always returns True and never sets abbrechen.
    ''' </summary>
    Private Function UnselectObjekt(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        Dim modus As EditorModus = CInt(param)
        Objekt.IsSelected(modus) = False
        Return True
    End Function

    ''' <summary>
    ''' Clears the selection flag for the given mode only, on each object the walk from the object
    ''' root reaches; selections in other modes stay.
    ''' </summary>
    Public Sub UnselectAllObjects(ByVal modus As EditorModus, Optional ByVal Refresh As Boolean = True)
        Netz.StartRecursion(Netz.ObjectRoot, AddressOf UnselectObjekt, 0, modus)
        If Refresh Then
            HandleSelectionChange()
        End If
    End Sub

    ''' <summary>
    ''' Adds the hit object to the current mode's selection without clearing earlier selections, and
    ''' in distributor mode selects its branch as well. On a point that hits no cell it returns
    ''' False and raises no event.
    ''' </summary>
    Public Function SelectObjectsAt(ByVal position As Windows.Point) As Boolean

        Dim objFound As clsObjekt = Nothing
        Dim objPositFound As Short
        Dim Found As Boolean = GetObjekt(position.X, position.Y, objFound, objPositFound)

        If Found Then
            objFound.IsSelected(Netz.EditorModus) = True

            If Netz.EditorModus = EditorModus.Verteiler Then
                Call ExtendVerteilerSelection(objFound)
            End If

            HandleSelectionChange()
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns how many objects it newly selected in distributor mode. Consumers, distributions,
    ''' feeds, branches themselves and objects outside a branch are skipped. Otherwise the branch,
    ''' each of its non-line members, and the line when its length is not positive, are selected.
    ''' </summary>
    Private Function ExtendVerteilerSelection(ByVal objSel As clsObjekt) As Integer
        Dim AnzahlSelected As Integer = 0

        If objSel.ClassID = enmClassID.Verbraucher OrElse
            objSel.ClassID = enmClassID.Verteilung OrElse
            objSel.ClassID = enmClassID.Netzeinspeisung OrElse
            objSel.ClassID = enmClassID.Zweig OrElse
            objSel.Zweig Is Nothing Then
            Return AnzahlSelected
        End If

        If objSel.ClassID = enmClassID.Leitung Then
            ' A line whose branch holds other objects is not extended from here.
            If DirectCast(objSel, clsLeitung).Zweig.AnzahlObjekte <> 1 Then
                Return AnzahlSelected
            End If
        End If

        Dim Zweig As clsZweig = objSel.Zweig

        If Not Zweig.IsSelected(EditorModus.Verteiler) Then
            Zweig.IsSelected(EditorModus.Verteiler) = True
            AnzahlSelected += 1
        End If

        For Each Objekt As clsObjekt In Zweig.Objekte_ohne_Leitung()
            If Not Objekt.IsSelected(EditorModus.Verteiler) Then
                Objekt.IsSelected(EditorModus.Verteiler) = True
                AnzahlSelected += 1
            End If
        Next

        ' The line joins only when Param_Laenge is zero or negative; a line with a positive length
        ' stays unselected.
        If Zweig.Leitung.Param_Laenge <= 0 AndAlso Not Zweig.Leitung.IsSelected(EditorModus.Verteiler) Then
            Zweig.Leitung.IsSelected(EditorModus.Verteiler) = True
            AnzahlSelected += 1
        End If

        Return AnzahlSelected

    End Function

    Public Sub SelectObjects(ByVal modus As EditorModus,
                              ByVal lst As System.Collections.Generic.IList(Of clsObjekt))
        ' An empty list returns before HandleSelectionChange, so no event is raised.
        If lst.Count = 0 Then Exit Sub
        For Each ZweigObjekt As clsObjekt In lst
            ZweigObjekt.IsSelected(modus) = True
        Next
        HandleSelectionChange()
    End Sub

    ''' <summary>
    ''' Rubber-band selection that tests each registered cell by its centre, (index+1.5)*width;
    ''' index 2 at width 100 gives 350. Print-area mode selects the objects and their branches and
    ''' turns the bounding cells into a new print area; distributor mode adds the branch extension.
    ''' In any other mode nothing is selected and the result is False.
    ''' </summary>
    Public Function SelectObjectRectangle(ByVal SelectedRectangle As Rect) As Boolean
        Try
            Dim RasterPos As Windows.Point
            Dim Min_Index_x As Integer = Integer.MaxValue
            Dim Max_Index_x As Integer = Integer.MinValue
            Dim Min_Index_y As Integer = Integer.MaxValue
            Dim Max_Index_y As Integer = Integer.MinValue
            Dim AnzahlSelected As Integer = 0

            For Each kvp As KeyValuePair(Of stcRasterPosition, stcRasterObjekt) In RasterObjekte
                With kvp.Key
                    ' Anwendung.ElementBreite100 is the value the constructor stored in
                    ' ElementBreite, so these centres fall inside the same cells the hit test
                    ' uses.
                    RasterPos = New Windows.Point((.Index_X + 1.5) * Anwendung.ElementBreite100,
                                                 (.Index_Y + 1.5) * Anwendung.ElementBreite100)

                    If Netz.EditorModus = EditorModus.Druckbereich Then
                        If SelectedRectangle.Contains(RasterPos) Then
                            kvp.Value.Objekt.IsSelected(Netz.EditorModus) = True
                            ' Counts each hit cell, including objects already selected and a
                            ' distribution hit in several cells.
                            AnzahlSelected += 1
                            If .Index_X < Min_Index_x Then
                                Min_Index_x = .Index_X
                            End If
                            If .Index_X > Max_Index_x Then
                                Max_Index_x = .Index_X
                            End If
                            If .Index_Y < Min_Index_y Then
                                Min_Index_y = .Index_Y
                            End If
                            If .Index_Y > Max_Index_y Then
                                Max_Index_y = .Index_Y
                            End If

                            If kvp.Value.Objekt.Zweig IsNot Nothing Then
                                kvp.Value.Objekt.Zweig.IsSelected(Netz.EditorModus) = True
                            End If
                        End If

                    ElseIf Netz.EditorModus = EditorModus.Verteiler Then
                        If SelectedRectangle.Contains(RasterPos) Then
                            kvp.Value.Objekt.IsSelected(Netz.EditorModus) = True
                            AnzahlSelected += 1
                            ' The hit object counts even if it was already selected;
                            ' ExtendVerteilerSelection adds only branch members it newly selected.
                            AnzahlSelected += ExtendVerteilerSelection(kvp.Value.Objekt)
                        End If

                    End If
                End With

            Next

            If AnzahlSelected > 0 Then
                If Netz.EditorModus = EditorModus.Druckbereich Then
                    ' The print area spans whole cells, from the left edge of the lowest index to
                    ' the right edge of the highest: min 2 and max 4 at width 100 give 300 to 600.
                    Dim selDruckbereich As New Rect(New Windows.Point((Min_Index_x + 1) * Anwendung.ElementBreite100,
                                                                         (Min_Index_y + 1) * Anwendung.ElementBreite100),
                                                       New Windows.Point((Max_Index_x + 2) * Anwendung.ElementBreite100,
                                                                         (Max_Index_y + 2) * Anwendung.ElementBreite100))
                    If selDruckbereich.Width > 0 AndAlso selDruckbereich.Height > 0 Then
                        Netz.Druckbereiche.AddDruckbereich(selDruckbereich)
                    End If
                End If

                ' The selection event fires only when at least one cell was counted.
                HandleSelectionChange()
            End If

            Return AnzahlSelected > 0

        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Markieren"

    ''' <summary>
    ''' Reference object, set before the network commands run; it usually equals the marked object,
    ''' but drag-and-drop and double-click overwrite it for a while.
    ''' </summary>
    Public Property BezugsObjekt As clsObjekt
        Get
            Return _BezugsObjekt
        End Get
        Set(value As clsObjekt)
            _BezugsObjekt = value
        End Set
    End Property

    ''' <summary>
    ''' Object marked in edit mode; within this class only SetMarkierung assigns it.
    ''' </summary>
    Public ReadOnly Property SelectedObjectEditMode As clsObjekt
        Get
            Return _SelectedObjectEditMode
        End Get
    End Property

    ''' <summary>
    ''' Position paired with BezugsObjekt; negative values are distribution gaps as produced by
    ''' GetBezugsObjekt.
    ''' </summary>
    Public Property BezugsPosition As Short
        Get
            Return _BezugsPosition
        End Get
        Set(value As Short)
            _BezugsPosition = value
        End Set
    End Property

    Public ReadOnly Property SelectedPositionEditMode As Short
        Get
            Return _SelectedPositionEditMode
        End Get
    End Property

    ''' <summary>
    ''' Returns False and raises nothing when the same object and position are already marked.
    ''' Otherwise the marked pair and the reference pair both take the new values, then the
    ''' marked-object event and the redraw event follow, in that order. Passing Nothing clears the
    ''' marker, with Position left at its default of 1.
    ''' </summary>
    Public Function SetMarkierung(ByVal Objekt As clsObjekt,
                                  Optional ByVal Position As Short = 1) As Boolean
        If _SelectedObjectEditMode Is Objekt AndAlso Position = _SelectedPositionEditMode Then Return False
        _SelectedObjectEditMode = Objekt
        _BezugsObjekt = Objekt
        _SelectedPositionEditMode = Position
        _BezugsPosition = Position
        ' Mit der Markierung aufgerufen werden,z.B. um die Anzeige der Zeichenwerkzeuge zu aktualisieren
        Netz.NetzBefehle.EventObjektMarkiert(Objekt)
        Netz.NetzBefehle.EventNetzNeuzeichnen()
        Return True
    End Function

    ''' <summary>
    ''' unbekannt means nothing is marked; CreateContextmenu uses it to stop after the undo and redo
    ''' entries.
    ''' </summary>
    Public ReadOnly Property MarkierteClassID As enmClassID
        Get
            If _SelectedObjectEditMode Is Nothing Then
                Return enmClassID.unbekannt
            Else
                Return _SelectedObjectEditMode.ClassID
            End If
        End Get
    End Property

    Public ReadOnly Property BezugsClassID As enmClassID
        Get
            If BezugsObjekt Is Nothing Then
                Return enmClassID.unbekannt
            Else
                Return BezugsObjekt.ClassID
            End If
        End Get
    End Property

    ''' <summary>
    ''' A click on an empty cell clears the marker and returns False; a hit marks the object with
    ''' the clamp position stored in the raster.
    ''' </summary>
    Public Function ObjektMarkieren(ByVal x As Integer, ByVal y As Integer) As Boolean
        Try
            Dim Objekt As clsObjekt = Nothing
            Dim Position As Short
            If GetObjekt(x, y, Objekt, Position) Then
                SetMarkierung(Objekt, Position)
                Return True
            Else
                SetMarkierung(Nothing)
                Return False
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Acts only on a real change. Any change silently clears distributor-mode selections, and a
    ''' change to True also sets ChangedVP. In the normal drawing state the distributors are
    ''' recounted; otherwise the state switches to Edit, every object status is refreshed and the
    ''' edit-mode event is raised, also when the value becomes False.
    ''' </summary>
    Public Property Changed As Boolean
        Get
            Return _Changed
        End Get
        Set(value As Boolean)
            If _Changed <> value Then
                _Changed = value
                UnselectAllObjects(EditorModus.Verteiler, False)
                If value Then ChangedVP = True
                If Netz.ButtonStatus = enmButtonStatus.normal_zeichnen Then
                    Call ZaehleVerteiler()
                Else
                    Netz.ButtonStatus = enmButtonStatus.Edit
                    Call RefreshStatus()
                    Netz.NetzBefehle.EventEditiermodusAktivieren()
                End If
            End If
        End Set
    End Property

    Private _ChangedVP As Boolean = False
    ''' <summary>
    ''' Set by Changed whenever it becomes True; this class never sets it back to False.
    ''' </summary>
    Public Property ChangedVP As Boolean
        Get
            Return _ChangedVP
        End Get
        Set(value As Boolean)
            _ChangedVP = value
        End Set
    End Property

    Public Enum enmEinfuegen
        nicht_erlaubt
        Abgang      ' Element kann als freier Abgang eingefuegt werden
        Verbraucher
        VerbraucherAbgang   ' Verbraucher kann an belegte Klemme eingefuegt werden(als Abgang)
        Teilnetz            ' Teilnetz kann eingefügt werden, aber er muss angelegt werden um ihn dann zu versetzen
        TeilnetzAbgang
        Zweig
        ZweigAbgang         ' Zweig kann nur an die freien Abgänge eines Teilnetzes eingefuegt werden
        ZweigElement        ' Zweigelement oder Zweig kann vor hinter einem markierten Objekt eingefügt werden 
        Zweig_davor         ' Zweigelement oder Zweig kann vor einem markierten Objekt eingefügt werden 
        Zweig_dahinter      ' Zweigelement oder Zweig kann hinter einem markierten Objekt eingefügt werden 
        Objekt_als_Zweig
        Objekt_als_Abgang
    End Enum

#Region "Undo/Redo"

    ''' <summary>
    ''' Bit flags that combine: Drag_and_Drop_Cut Or Undo is 9, for which both Undo_Befehl and
    ''' Drag_and_Drop_Cut_Befehl are True.
    ''' </summary>
    <Flags()>
        Public Enum BefehlTypFlag As Short
        Drag_and_Drop_Cut = 1
        Drag_and_Drop_New = 2
        Drag_and_Drop_Copy = 4
        Undo = 8    '8 Normales Undo (kein Drag_and_Drop)
        Forward = 16
    End Enum

    Private _BefehlTyp As BefehlTypFlag
    Public Property BefehlTyp As BefehlTypFlag
        Get
            Return _BefehlTyp
        End Get
        Set(value As BefehlTypFlag)
            _BefehlTyp = value
        End Set
    End Property

    Protected ReadOnly Property Undo_Befehl As Boolean
        Get
            ' Each of these properties tests one bit of BefehlTyp with And, so other set bits do
            ' not change the answer.
            Return (BefehlTyp And BefehlTypFlag.Undo) > 0
        End Get
    End Property

    Protected ReadOnly Property Forward_Befehl As Boolean
        Get
            Return (BefehlTyp And BefehlTypFlag.Forward) > 0
        End Get
    End Property

    Protected ReadOnly Property Drag_and_Drop_Cut_Befehl As Boolean
        Get
            Return (BefehlTyp And BefehlTypFlag.Drag_and_Drop_Cut) > 0
        End Get
    End Property

    ''' <summary>
    ''' Clears every flag; the drag-and-drop methods set BefehlTyp but never reset it themselves.
    ''' </summary>
    Public Sub BefehlReset()
        _BefehlTyp = 0
    End Sub

#End Region

#Region "Status für Position des darzustellenden Objektes"

    ''' <summary>
    ''' Decides how a new object of InsertClassID can attach to PruefObjekt at Position, where
    ''' negative positions are gaps between clamps. The order matters: distributions first, then
    ''' branches that accept the class, then end objects, then other branch members. A null
    ''' PruefObjekt or any exception gives nicht_erlaubt.
    ''' </summary>
    Protected Function NeuEinfuegenZulaessig(ByVal InsertClassID As enmClassID,
                                             ByVal PruefObjekt As clsObjekt,
                                             ByVal Position As Short) As enmEinfuegen

        Try
            Dim VorhandenerZweig As clsZweig

            ' A branch is its own container; any other object uses the branch it belongs to, which
            ' may be Nothing.
            If PruefObjekt.ClassID = enmClassID.Zweig Then
                VorhandenerZweig = CType(PruefObjekt, clsZweig)
            Else
                VorhandenerZweig = PruefObjekt.Zweig
            End If

            ' On a distribution, another distribution always becomes an Abgang and a consumer
            ' becomes Verbraucher on a positive clamp or VerbraucherAbgang in a gap. Any other
            ' class becomes ZweigAbgang in a gap, Zweig_davor on a clamp with an outgoing
            ' connection, or Zweig on an open clamp.
            If PruefObjekt.ClassID = enmClassID.Verteilung Then
                If InsertClassID = enmClassID.Verteilung Then
                    Return enmEinfuegen.Abgang
                ElseIf InsertClassID = enmClassID.Verbraucher Then
                    If Position <= 0 Then
                        Return enmEinfuegen.VerbraucherAbgang
                    Else
                        Return enmEinfuegen.Verbraucher
                    End If
                Else
                    If Position <= 0 Then
                        Return enmEinfuegen.ZweigAbgang
                    ElseIf (CType(PruefObjekt, clsVerteilung)).Get_ConnectionOUT(Nothing, Position) Then
                        Return enmEinfuegen.Zweig_davor
                    Else
                        Return enmEinfuegen.Zweig
                    End If
                End If
            ElseIf (VorhandenerZweig IsNot Nothing) AndAlso
                   InsertClassID <> enmClassID.Zweig AndAlso
                   VorhandenerZweig.ObjektZulaessig(InsertClassID) Then
                Return enmEinfuegen.ZweigElement
            ElseIf (PruefObjekt.IstEndObjekt) Then
                If InsertClassID = enmClassID.Zweig OrElse clsETNetz.IstZweigElement(InsertClassID) Then
                    Return enmEinfuegen.Zweig_davor
                End If
            ElseIf (VorhandenerZweig IsNot Nothing) Then
                If InsertClassID = enmClassID.Zweig OrElse InsertClassID = enmClassID.Leitung Then
                    If ZweigEinfuegePosition_dahinter(PruefObjekt) Then
                        Return enmEinfuegen.Zweig_dahinter
                    Else
                        Return enmEinfuegen.Zweig_davor
                    End If
                End If
            End If
            Return enmEinfuegen.nicht_erlaubt

        Catch ex As Exception
            Call AppError.Message(ex)
            Return enmEinfuegen.nicht_erlaubt
        End Try

    End Function

    ''' <summary>
    ''' Same decision for an existing object being pasted or dropped. A Nothing InsertObjekt is
    ''' answered with Abgang at once. InsertIsTeilnetz is True where IstTeilnetz returns False for
    ''' the object; for targets that are not a distribution, branch object or feed it is True for
    ''' any branch, or for a distribution for which IstTeilnetz is False.
    ''' </summary>
    Protected Function ObjektEinfuegenZulaessig(ByVal InsertObjekt As clsObjekt,
                                                ByVal PruefObjekt As clsObjekt,
                                                ByVal Position As Short) As enmEinfuegen
        Try
            If InsertObjekt Is Nothing Then
                Return enmEinfuegen.Abgang
            End If

            Dim InsertIsTeilnetz As Boolean

            If PruefObjekt.ClassID = enmClassID.Verteilung AndAlso
               InsertObjekt.ClassID = enmClassID.Verteilung Then
                ' A distribution dropped on a distribution may have at most one output.
                ' Get_ConnectionOUT then writes the object on output 1 into InsertObjekt, so the
                ' remaining checks judge that object rather than the distribution.
                InsertIsTeilnetz = Not IstTeilnetz(InsertObjekt)
                With CType(InsertObjekt, clsVerteilung)
                    If .Anzahl_Out > 1 Then Return enmEinfuegen.nicht_erlaubt
                    .Get_ConnectionOUT(InsertObjekt, 1)
                End With
            ElseIf PruefObjekt.ClassID = enmClassID.Verteilung AndAlso
                   InsertObjekt.ClassID = enmClassID.Zweig Then
                InsertIsTeilnetz = Not IstTeilnetz(InsertObjekt)
            ElseIf PruefObjekt.IstZweigObjekt OrElse
                    (PruefObjekt.ClassID = enmClassID.Netzeinspeisung AndAlso
                    InsertObjekt.ClassID = enmClassID.Verteilung) Then
                InsertIsTeilnetz = Not IstTeilnetz(InsertObjekt)
            Else
                InsertIsTeilnetz = (TypeOf InsertObjekt Is clsZweig OrElse
                                    TypeOf InsertObjekt Is clsVerteilung AndAlso Not IstTeilnetz(InsertObjekt))
            End If

            Dim VorhandenerZweig As clsZweig
            If PruefObjekt.ClassID = enmClassID.Zweig Then
                VorhandenerZweig = CType(PruefObjekt, clsZweig)
            Else
                VorhandenerZweig = PruefObjekt.Zweig
            End If

            If InsertObjekt Is Nothing Then
                'Freien Stromabnehmer bearbeiten
                If PruefObjekt.ClassID = enmClassID.Verteilung Then
                    Return enmEinfuegen.Abgang
                Else
                    Return enmEinfuegen.nicht_erlaubt
                End If

            ElseIf InsertObjekt.IstZweigObjekt AndAlso
                    Not (TypeOf InsertObjekt Is clsLeitung) Then
                If TypeOf PruefObjekt Is clsVerteilung Then
                    If Position > 0 Then
                        Return enmEinfuegen.Objekt_als_Zweig
                    Else
                        Return enmEinfuegen.Objekt_als_Abgang
                    End If
                Else
                    If PruefObjekt.IstEndObjekt Then
                        Return enmEinfuegen.Objekt_als_Zweig
                    ElseIf VorhandenerZweig IsNot Nothing AndAlso VorhandenerZweig.ObjektZulaessig(InsertObjekt.ClassID) Then
                        Return enmEinfuegen.ZweigElement
                    Else
                        Return enmEinfuegen.nicht_erlaubt
                    End If
                End If

            ElseIf PruefObjekt.ClassID = enmClassID.Verteilung Then
                If InsertObjekt.IstEndObjekt Then
                    If Position > 0 AndAlso CType(PruefObjekt, clsVerteilung).IstKlemmeFrei(Position) Then
                        Return enmEinfuegen.Verbraucher
                    Else
                        Return enmEinfuegen.VerbraucherAbgang
                    End If
                ElseIf Position > 0 Then
                    If CType(PruefObjekt, clsVerteilung).IstKlemmeFrei(Position) Then
                        If InsertIsTeilnetz Then
                            Return enmEinfuegen.Zweig_dahinter
                        Else
                            Return enmEinfuegen.Teilnetz
                        End If
                    ElseIf InsertIsTeilnetz Then
                        Return enmEinfuegen.Zweig_davor
                    Else
                        Return enmEinfuegen.TeilnetzAbgang
                    End If
                Else
                    Return enmEinfuegen.TeilnetzAbgang
                End If
            Else
                ' Targets other than distributions. End objects take branches, branch elements or
                ' InsertIsTeilnetz objects in front of them. Branch members take branches, lines
                ' or InsertIsTeilnetz distributions before or behind them, by their half of the
                ' branch. A feed takes only InsertIsTeilnetz objects, behind it.
                If PruefObjekt.IstEndObjekt Then
                    If InsertObjekt.ClassID = enmClassID.Zweig OrElse clsETNetz.IstZweigElement(InsertObjekt.ClassID) Then
                        Return enmEinfuegen.Zweig_davor
                    ElseIf InsertIsTeilnetz Then
                        Return enmEinfuegen.Zweig_davor
                    End If
                ElseIf (VorhandenerZweig IsNot Nothing) Then
                    If InsertObjekt.ClassID = enmClassID.Zweig OrElse
                        InsertObjekt.ClassID = enmClassID.Leitung OrElse
                        (VorhandenerZweig IsNot Nothing AndAlso
                        InsertIsTeilnetz AndAlso
                        TypeOf InsertObjekt Is clsVerteilung) Then
                        If ZweigEinfuegePosition_dahinter(PruefObjekt) Then
                            Return enmEinfuegen.Zweig_dahinter
                        Else
                            Return enmEinfuegen.Zweig_davor
                        End If
                    End If
                ElseIf TypeOf PruefObjekt Is clsNetzeinspeisung Then
                    If InsertIsTeilnetz Then
                        Return enmEinfuegen.Zweig_dahinter
                    End If
                End If
            End If

            Return enmEinfuegen.nicht_erlaubt

        Catch ex As Exception
            Call AppError.Message(ex)
            Return enmEinfuegen.nicht_erlaubt
        End Try

    End Function

    ''' <summary>
    ''' Pointer feedback: undefiniert when no reference object lies under the pointer, verboten when
    ''' one does but insertion is refused, ok when insertion is allowed.
    ''' </summary>
    Public Enum enmStatusPosition
        undefiniert
        ok
        verboten
    End Enum

    ''' <summary>
    ''' Feedback while placing a new object of a class. BezugsRectangle receives the highlight only
    ''' for ok; in every other case it stays at its default Rect value.
    ''' </summary>
    Public Function NeuStatusPosition(ByVal x As Integer,
                                      ByVal y As Integer,
                                      ByVal InsertClassID As enmClassID,
                                      ByRef BezugsRectangle As Rect) As enmStatusPosition
        Try
            Dim Objekt As clsObjekt = Nothing
            Dim Position As Short
            BezugsRectangle = Nothing
            If GetBezugsObjekt(x, y, InsertClassID, Objekt, Position) Then
                If NeuEinfuegenZulaessig(InsertClassID, Objekt, Position) = enmEinfuegen.nicht_erlaubt Then
                    Return enmStatusPosition.verboten
                Else
                    BezugsRectangle = BezugsRect(Objekt, Position)
                    Return enmStatusPosition.ok
                End If
            Else
                Return enmStatusPosition.undefiniert
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            Return enmStatusPosition.undefiniert
        End Try
    End Function

    ''' <summary>
    ''' Same feedback for an existing object. A distribution for which IstTeilnetz returns False is
    ''' searched as if it were a branch, so an empty cell matches only an open clamp of the
    ''' distribution to its left.
    ''' </summary>
    Private Function ObjektStatusPosition(ByVal x As Integer,
                                          ByVal y As Integer,
                                          ByVal InsertObjekt As clsObjekt,
                                          ByRef BezugsRectangle As Rect) As enmStatusPosition
        Try
            Dim Objekt As clsObjekt = Nothing
            Dim Position As Short
            Dim BezugsClassID As enmClassID
            If InsertObjekt.ClassID = enmClassID.Verteilung AndAlso
                Not IstTeilnetz(InsertObjekt) Then
                BezugsClassID = enmClassID.Zweig
            Else
                BezugsClassID = InsertObjekt.ClassID
            End If
            BezugsRectangle = Nothing
            If GetBezugsObjekt(x, y, BezugsClassID, Objekt, Position) Then
                If ObjektEinfuegenZulaessig(InsertObjekt, Objekt, Position) = enmEinfuegen.nicht_erlaubt Then
                    Return enmStatusPosition.verboten
                Else
                    BezugsRectangle = BezugsRect(Objekt, Position)
                    Return enmStatusPosition.ok
                End If
            Else
                Return enmStatusPosition.undefiniert
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            Return enmStatusPosition.undefiniert
        End Try
    End Function

    ''' <summary>
    ''' Returns False only for a distribution whose single output leads to a branch, or for a branch
    ''' itself, and then only when that branch has no following distribution or ends in a
    ''' distribution with exactly one output and a free clamp 1. Every other case gives True,
    ''' including a distribution whose single output is not a branch and any object that is neither
    ''' distribution nor branch.
    ''' </summary>
    Public Shared Function IstTeilnetz(ByVal PruefObjekt As clsObjekt) As Boolean
        ' Einfügen von Teilnetz an dieses Objekt zulässig ?

        Dim PruefVerteilung As clsVerteilung
        Dim PruefZweig As clsZweig
        Dim VerteilerAbzweig As clsObjekt

        If (TypeOf PruefObjekt Is clsVerteilung) Then
            PruefVerteilung = CType(PruefObjekt, clsVerteilung)
            If PruefVerteilung.Anzahl_Out <> 1 Then Return True
            VerteilerAbzweig = Nothing
            If Not PruefVerteilung.Get_ConnectionOUT(VerteilerAbzweig, 1) Then Return True
            If TypeOf VerteilerAbzweig Is clsZweig Then
                Dim VerteilungNachZweig As clsVerteilung = Nothing
                Dim PruefZweigTemp As clsZweig = CType(VerteilerAbzweig, clsZweig)
                If PruefZweigTemp.Get_ConnectionOUT(VerteilungNachZweig, 1) Then
                    Return (VerteilungNachZweig.Anzahl_Out <> 1 OrElse Not VerteilungNachZweig.IstKlemmeFrei(1))
                Else
                    Return False
                End If
            End If
        ElseIf TypeOf PruefObjekt Is clsZweig Then
            PruefZweig = CType(PruefObjekt, clsZweig)
            Dim VerteilungNachZweig As clsVerteilung = Nothing
            If PruefZweig.Get_ConnectionOUT(VerteilungNachZweig, 1) Then
                Return (VerteilungNachZweig.Anzahl_Out <> 1 OrElse Not VerteilungNachZweig.IstKlemmeFrei(1))
            Else
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Highlight rectangle for a reference position, built from the pixel positions Get_Position
    ''' returns. Position 0 is the top half of clamp 1's cell and a positive clamp the right half of
    ''' its cell. A gap at or past the last output is the bottom half of that clamp's cell; any
    ''' other gap is a strip from the middle of clamp n to the middle of clamp n+1. Other objects
    ''' get their full cell.
    ''' </summary>
    Private Function BezugsRect(ByVal Objekt As clsObjekt,
                                ByVal Position As Short) As Rect
        Try
            Dim x0 As Integer
            Dim y0 As Integer
            Dim y1 As Integer
            If TypeOf Objekt Is clsVerteilung Then
                If Position = 0 Then
                    Objekt.Get_Position(x0, y0, 1)
                    Return New Rect(x0, y0, ElementBreite, 0.5 * ElementBreite)
                ElseIf Position > 0 Then
                    Objekt.Get_Position(x0, y0, Position)
                    Return New Rect(x0 + 0.5 * ElementBreite, y0, 0.5 * ElementBreite, CDbl(ElementBreite))
                ElseIf Math.Abs(Position) >= CType(Objekt, clsVerteilung).Anzahl_Out Then
                    Objekt.Get_Position(x0, y0, Math.Abs(Position))
                    Return New Rect(x0, y0 + 0.5 * ElementBreite, CDbl(ElementBreite), 0.5 * ElementBreite)
                Else
                    Objekt.Get_Position(x0, y0, Math.Abs(Position))
                    Objekt.Get_Position(x0, y1, CShort(Math.Abs(Position) + 1))
                    ' Width 100, clamp 2 at y0=500 and clamp 3 at y1=600: Position -2 gives
                    ' Rect(x0+50, 550, 50, 100).
                    Return New Rect(x0 + 0.5 * ElementBreite, y0 + 0.5 * ElementBreite, 0.5 * ElementBreite, CDbl(y1 - y0))
                End If
            Else
                Objekt.Get_Position(x0, y0, Position)
                Return New Rect(x0, y0, CDbl(ElementBreite), CDbl(ElementBreite))
            End If
        Catch ex As Exception
            ' Failures are reported and return the default Rect value.
            Call AppError.Message(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when the object sits in the rear half of its branch. With 4 objects, position 2 gives 2
    ''' &lt;= 2.0, so False and insertion goes in front; position 3 gives True. Nothing, and objects
    ''' for which IstZweigObjekt is False, give False.
    ''' </summary>
    Protected Function ZweigEinfuegePosition_dahinter(ByVal ZweigObjekt As clsObjekt) As Boolean
        If ZweigObjekt Is Nothing OrElse Not ZweigObjekt.IstZweigObjekt Then Return False
        Dim Zweig As clsZweig = ZweigObjekt.Zweig
        If Zweig.BezugsPosition(ZweigObjekt) <= Zweig.AnzahlObjekte / 2.0 Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Löschen prüfen"

    ''' <summary>
    ''' Checks whether the reference object may be deleted. No reference object, or a feed, is never
    ''' allowed. A line is refused only when the distribution after its branch and the one before it
    ''' both have more than one output. A distribution with exactly one output that is fed directly
    ''' by a feed is refused. Everything else is allowed, and errors answer False.
    ''' </summary>
    Protected Function LoeschenZulaessig() As Boolean
        Try
            If BezugsObjekt Is Nothing Then
                Return False
            ElseIf BezugsObjekt.ClassID = enmClassID.Leitung Then
                Dim VertZuZweig As clsVerteilung = Nothing
                With BezugsObjekt.Zweig
                    If .Get_ConnectionOUT(VertZuZweig, 1) AndAlso
                        VertZuZweig.Anzahl_Out > 1 Then
                        Dim VertVonZweig As clsVerteilung = Nothing
                        If .Get_ConnectionIN(VertVonZweig) AndAlso
                            VertVonZweig.Anzahl_Out > 1 Then
                            Return False
                        End If
                    End If
                End With
                Return True
            ElseIf BezugsObjekt.ClassID = enmClassID.Verteilung Then
                Dim VorObjekt As clsObjekt = Nothing
                With CType(BezugsObjekt, clsVerteilung)
                    If .Anzahl_Out = 1 AndAlso
                        .Get_ConnectionIN(VorObjekt) AndAlso
                        VorObjekt.ClassID = enmClassID.Netzeinspeisung Then
                        Return False
                    Else
                        Return True
                    End If
                End With
            ElseIf BezugsObjekt.ClassID = enmClassID.Netzeinspeisung Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Drag and Drop"

    ''' <summary>
    ''' True while a cut or copy drag carries objects in the clipboard; without it
    ''' Drag_and_Drop_StatusEinfuegen answers undefiniert, and the drop's Finally clears it.
    ''' </summary>
    Private Beginn_Drag_and_Drop As Boolean
    ''' <summary>
    ''' Separates a cut drag, which a failed drop reverses through Undo, from a copy drag.
    ''' </summary>
    Private Drag_and_Drop_Cut_Mode As Boolean

    ''' <summary>
    ''' Drops a new element of a class at x,y. The reference pair points at the target only while
    ''' the Neu command runs, with BefehlTyp set to Drag_and_Drop_New. Finally restores the
    ''' reference pair from the marked pair on every path, a refusal or an exception included.
    ''' </summary>
    Public Function Drag_and_Drop_ElementNeu(ByVal x As Integer,
                                             ByVal y As Integer,
                                             ByVal InsertClassID As enmClassID) As Boolean

        Try
            Dim BezugsObjekt As clsObjekt = Nothing
            Dim BezugsPosition As Short

            If Not GetBezugsObjekt(x, y, InsertClassID, BezugsObjekt, BezugsPosition) Then
                Return False
            End If

            Me.BezugsObjekt = BezugsObjekt
            Me.BezugsPosition = BezugsPosition

            Drag_and_Drop_Cut_Mode = False

            ' Asked with the reference already on the target; a refusal returns False and Finally
            ' undoes that change.
            If Not Netz.NetzBefehle.Neu.CanExecute(InsertClassID) Then
                Return False
            End If

            BefehlTyp = BefehlTypFlag.Drag_and_Drop_New

            Netz.NetzBefehle.Neu.Execute(InsertClassID)

            Return True

        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        Finally
            Me.BezugsObjekt = SelectedObjectEditMode
            Me.BezugsPosition = SelectedPositionEditMode
        End Try

    End Function

    ''' <summary>
    ''' Starts a cut drag at x,y. The current clipboard is saved and cleared, so a clipboard that is
    ''' not Nothing afterwards shows that Ausschneiden filled it; that content is then drawn at x,y
    ''' through DrawAst. If nothing arrived, the old clipboard is put back and the drag does not
    ''' start.
    ''' </summary>
    Public Function Drag_and_Drop_Ausschneiden(ByRef x As Integer,
                                               ByRef y As Integer,
                                               ByRef NetzVisuals As List(Of clsNetzZeichnen.clsNetzVisual)) As Boolean

        Try
            Dim ZwischenObjekt As clsObjekt = Nothing
            Dim ZwischenPosition As Short

            If Not GetObjekt(x, y, ZwischenObjekt, ZwischenPosition) Then Return False

            Me.BezugsObjekt = ZwischenObjekt
            Me.BezugsPosition = ZwischenPosition

            If Not Netz.NetzBefehle.Ausschneiden.CanExecute(Nothing) Then Return False

            Zwischenablage_alt = Zwischenablage
            ' Assigning Nothing through the property still records the current plant as the
            ' clipboard source.
            Zwischenablage = Nothing

            Me.Drag_and_Drop_Cut_Mode = True
            ' Raised before Ausschneiden runs, and lowered again on both failure paths below.
            Beginn_Drag_and_Drop = True

            BefehlTyp = BefehlTypFlag.Drag_and_Drop_Cut

            '   Parameter zum Einfügen zwischenspeichern
            Netz.NetzBefehle.Ausschneiden.Execute(Nothing)

            If Zwischenablage IsNot Nothing Then
                '   Zwischenablage zeichnen
                Return Netz.NetzZeichnen.DrawAst(Zwischenablage, 1, x, y, NetzVisuals)
            Else
                Beginn_Drag_and_Drop = False
                Zwischenablage = Zwischenablage_alt
                Return False
            End If


        Catch ex As Exception
            Beginn_Drag_and_Drop = False
            Call AppError.Message(ex)
            Return False
        Finally
            Me.BezugsObjekt = SelectedObjectEditMode
            Me.BezugsPosition = SelectedPositionEditMode
        End Try

    End Function

    ''' <summary>
    ''' Starts a copy drag in the same sequence as the cut drag, except that the drag flag is raised
    ''' after Kopieren has run and the clipboard goes to DrawAst as it is.
    ''' </summary>
    Public Function Drag_and_Drop_Kopieren(ByRef x As Integer,
                                           ByRef y As Integer,
                                           ByRef NetzVisuals As List(Of clsNetzZeichnen.clsNetzVisual)) As Boolean

        Try
            Dim ZwischenObjekt As clsObjekt = Nothing
            Dim ZwischenPosition As Short

            If Not GetObjekt(x, y, ZwischenObjekt, ZwischenPosition) Then Return False

            Me.BezugsObjekt = ZwischenObjekt
            Me.BezugsPosition = ZwischenPosition

            If Not Netz.NetzBefehle.Kopieren.CanExecute(Nothing) Then Return False

            Zwischenablage_alt = Zwischenablage
            Zwischenablage = Nothing


            Me.Drag_and_Drop_Cut_Mode = False
            BefehlTyp = BefehlTypFlag.Drag_and_Drop_Copy

            '   Parameter zum Einfügen zwischenspeichern
            Netz.NetzBefehle.Kopieren.Execute(Nothing)

            Beginn_Drag_and_Drop = True

            '   Zwischenablage zeichnen
            Return Netz.NetzZeichnen.DrawAst(Zwischenablage, 1, x, y, NetzVisuals)


        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        Finally
            Me.BezugsObjekt = SelectedObjectEditMode
            Me.BezugsPosition = SelectedPositionEditMode
        End Try

    End Function

    ''' <summary>
    ''' Clipboard content from before the drag; the drop's Finally restores it, so a later ordinary
    ''' paste still inserts what was there before the drag.
    ''' </summary>
    Private Zwischenablage_alt As clsObjekt

    ''' <summary>
    ''' Feedback during a drag, judging the dragged clipboard content at x,y; outside a drag the
    ''' answer is undefiniert.
    ''' </summary>
    Public Function Drag_and_Drop_StatusEinfuegen(ByVal x As Integer,
                                                  ByVal y As Integer,
                                                  ByRef BezugsRectangle As Rect) As enmStatusPosition
        If Beginn_Drag_and_Drop Then
            Return ObjektStatusPosition(x, y, Zwischenablage, BezugsRectangle)
        Else
            Return enmStatusPosition.undefiniert
        End If
    End Function

    ''' <summary>
    ''' Ends a drag at x,y. When a reference for the clipboard's class lies under the pointer and
    ''' EinfuegenA accepts the clipboard, the paste runs with the drag's command type. Otherwise a
    ''' cut drag is reversed by one Undo and the reference pair is restored. In every case Finally
    ''' restores the pre-drag clipboard and ends the drag.
    ''' </summary>
    Public Function Drag_and_Drop_ObjektEinfuegen(ByVal x As Integer, ByVal y As Integer) As Boolean
        '   Parameter zum Einfügen zwischenspeichern

        Try
            If Not Me.Beginn_Drag_and_Drop Then Return False
            Dim ZwischenObjekt As clsObjekt = Nothing
            Dim ZwischenPosition As Short

            If Zwischenablage IsNot Nothing AndAlso
                GetBezugsObjekt(x, y, Zwischenablage.ClassID, ZwischenObjekt, ZwischenPosition) Then

                Me.BezugsObjekt = ZwischenObjekt
                Me.BezugsPosition = ZwischenPosition

                If Netz.NetzBefehle.EinfuegenA.CanExecute(Zwischenablage) Then
                    If Drag_and_Drop_Cut_Mode Then
                        BefehlTyp = BefehlTypFlag.Drag_and_Drop_Cut
                    Else
                        BefehlTyp = BefehlTypFlag.Drag_and_Drop_Copy
                    End If
                    ' On this success path the reference pair keeps the drop target; it is not
                    ' restored to the marked pair here.
                    Netz.NetzBefehle.EinfuegenA.Execute(Zwischenablage)
                    Return True
                End If
            End If

            '   Zwischenablage zeichnen ist nicht zulässig
            If Me.Drag_and_Drop_Cut_Mode AndAlso Zwischenablage IsNot Nothing AndAlso Undo.CanUndo Then
                Undo.Undo(True)
                Zwischenablage = Nothing
            End If

            Me.BezugsObjekt = SelectedObjectEditMode
            Me.BezugsPosition = SelectedPositionEditMode

            Return False

        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        Finally
            ' Guarded by the flag, so a call outside a drag leaves the clipboard alone.
            If Me.Beginn_Drag_and_Drop Then
                Zwischenablage = Zwischenablage_alt
                Me.Beginn_Drag_and_Drop = False
            End If
        End Try

    End Function

#End Region

#Region "Constextmenu"

    ''' <summary>
    ''' Fills ProjektInfo from the hit object's GetInfo for the hit position; Objekt and Position
    ''' are set only on a hit.
    ''' </summary>
    Public Function StatusInfo(ByVal x As Integer,
                               ByVal y As Integer,
                               ByRef ProjektInfo As stcInfoZeile(),
                               ByRef Objekt As clsObjekt,
                               ByRef Position As Short) As Boolean
        Try
            If GetObjekt(x, y, Objekt, Position) Then
                Objekt.GetInfo(Position, ProjektInfo)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CanExecute is asked with the hit object, but Execute receives Nothing. The reference pair is
    ''' set in between and is not restored afterwards, so it stays on the double-clicked object.
    ''' </summary>
    Public Function DoubleClick_Bearbeiten(ByVal x As Integer, ByVal y As Integer) As Boolean
        Try
            Dim BezugsObjekt As clsObjekt = Nothing
            Dim BezugsPosition As Short
            If GetObjekt(x, y, BezugsObjekt, BezugsPosition) Then
                Dim cmd As System.Windows.Input.ICommand = Netz.NetzBefehle.Bearbeiten
                If cmd.CanExecute(BezugsObjekt) Then
                    Me.BezugsObjekt = BezugsObjekt
                    Me.BezugsPosition = BezugsPosition

                    cmd.Execute(Nothing)

                    Return True
                Else
                    cmd = Nothing
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Paste caption: plain when the clipboard's source is unknown, empty or the current plant;
    ''' otherwise the translated prefix followed by the source plant's name.
    ''' </summary>
    Private Function EinfuegenAusMenuText() As String

        If Netz Is Nothing OrElse
            Netz.Anlage Is Nothing OrElse
            String.IsNullOrEmpty(ZwischenablageQuelle) OrElse
            ZwischenablageQuelle = Netz.Anlage.Bezeichnung Then

            Return Anwendung.Translate("Einfügen")
        Else

            Return Anwendung.Translate("Einfügen aus") & " " & ZwischenablageQuelle
        End If
    End Function

    ''' <summary>
    ''' Builds a new context menu for the marked object and assigns it to the canvas. Undo and redo
    ''' always appear; with nothing marked the menu ends there. A feed gets only paste; other
    ''' objects get an optional Neu submenu, cut, paste, copy and delete; every marked object gets
    ''' edit, and consumers and distributions also get measuring. Errors return Nothing and leave
    ''' the canvas menu as it was.
    ''' </summary>
    Public Function CreateContextmenu(ByVal EditCanvas As Windows.Controls.Canvas) As System.Windows.Controls.ContextMenu

        Try

            Dim NewContextMenu As New System.Windows.Controls.ContextMenu
            Dim NewMenuItem As System.Windows.Controls.MenuItem
            Dim Trennzeichen As System.Windows.Controls.Separator

            Dim markierteClass As enmClassID = MarkierteClassID

            NewMenuItem = New Windows.Controls.MenuItem

            NewMenuItem.Header = Anwendung.Translate("Rückgängig")
            NewMenuItem.Command = Netz.NetzBefehle.Rueckgaengig
            NewMenuItem.InputGestureText = Anwendung.Translate("Strg Z")

            NewContextMenu.Items.Add(NewMenuItem)

            NewMenuItem = New Windows.Controls.MenuItem

            NewMenuItem.Header = Anwendung.Translate("Wiederholen")
            NewMenuItem.Command = Netz.NetzBefehle.Wiederholen
            NewMenuItem.InputGestureText = Anwendung.Translate("Strg Y")

            NewContextMenu.Items.Add(NewMenuItem)

            If markierteClass = enmClassID.unbekannt Then
                EditCanvas.ContextMenu = NewContextMenu
                Return NewContextMenu
            End If

            Trennzeichen = New Windows.Controls.Separator

            NewContextMenu.Items.Add(Trennzeichen)

            If markierteClass = enmClassID.Netzeinspeisung Then
                NewMenuItem = New Windows.Controls.MenuItem

                NewMenuItem.Header = EinfuegenAusMenuText()

                NewMenuItem.Command = Netz.NetzBefehle.EinfuegenK
                NewMenuItem.InputGestureText = Anwendung.Translate("Strg V")
                ' The clipboard object is captured when the menu is built; a later clipboard
                ' change does not update this item.
                NewMenuItem.CommandParameter = Zwischenablage
                NewContextMenu.Items.Add(NewMenuItem)
            Else
                If markierteClass = enmClassID.Verteilung Then
                    NewMenuItem = New Windows.Controls.MenuItem
                    NewMenuItem.Header = Anwendung.Translate("Neu")
                    Call SubmenuNeuConnectObjekte(NewMenuItem)
                    NewContextMenu.Items.Add(NewMenuItem)
                ElseIf clsETNetz.IstZweigElement(markierteClass) OrElse markierteClass = enmClassID.Zweig Then
                    NewMenuItem = New Windows.Controls.MenuItem
                    NewMenuItem.Header = Anwendung.Translate("Neu")
                    Call SubmenuNeuZweigObjekte(NewMenuItem)
                    NewContextMenu.Items.Add(NewMenuItem)
                End If

                NewMenuItem = New Windows.Controls.MenuItem

                NewMenuItem.Header = Anwendung.Translate("Ausschneiden")
                NewMenuItem.Command = Netz.NetzBefehle.Ausschneiden
                NewMenuItem.InputGestureText = Anwendung.Translate("Strg X")
                NewContextMenu.Items.Add(NewMenuItem)

                NewMenuItem = New Windows.Controls.MenuItem

                NewMenuItem.Header = EinfuegenAusMenuText()

                NewMenuItem.Command = Netz.NetzBefehle.EinfuegenK
                NewMenuItem.InputGestureText = Anwendung.Translate("Strg V")
                NewMenuItem.CommandParameter = Zwischenablage
                NewContextMenu.Items.Add(NewMenuItem)

                NewMenuItem = New Windows.Controls.MenuItem
                NewMenuItem.Header = Anwendung.Translate("Kopieren")
                NewMenuItem.InputGestureText = Anwendung.Translate("Strg C")
                NewMenuItem.Command = Netz.NetzBefehle.Kopieren
                NewContextMenu.Items.Add(NewMenuItem)


                NewMenuItem = New Windows.Controls.MenuItem

                ' Delete is bound to the cut command; for a line the caption names the whole
                ' branch.
                If markierteClass = enmClassID.Leitung Then
                    NewMenuItem.Header = Anwendung.Translate("Zweig löschen")
                Else
                    NewMenuItem.Header = Anwendung.Translate("Löschen")
                End If

                NewMenuItem.Command = Netz.NetzBefehle.Ausschneiden
                NewMenuItem.InputGestureText = Anwendung.Translate("Entf")
                NewContextMenu.Items.Add(NewMenuItem)

            End If

            Trennzeichen = New Windows.Controls.Separator
            NewContextMenu.Items.Add(Trennzeichen)

            NewMenuItem = New Windows.Controls.MenuItem
            NewMenuItem.Header = Anwendung.Translate("Bearbeiten")


            NewMenuItem.Command = Netz.NetzBefehle.Bearbeiten
            NewContextMenu.Items.Add(NewMenuItem)

            If markierteClass = enmClassID.Verbraucher OrElse markierteClass = enmClassID.Verteilung Then
                NewMenuItem = New Windows.Controls.MenuItem

                NewMenuItem.Header = Anwendung.Translate("Messen")
                NewMenuItem.Command = Netz.NetzBefehle.Messen

                NewContextMenu.Items.Add(NewMenuItem)
            End If

            EditCanvas.ContextMenu = NewContextMenu

            Return NewContextMenu

        Catch ex As Exception
            Call AppError.Message(ex)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Neu entries for a marked distribution: distribution and branch, a separator, then consumer,
    ''' each filtered against the distribution's own branch when it has one.
    ''' </summary>
    Private Function SubmenuNeuConnectObjekte(ByVal Submenu As System.Windows.Controls.MenuItem) As Boolean
        Try
            Dim markierteClass As enmClassID = MarkierteClassID
            Dim Trennzeichen As System.Windows.Controls.Separator
            ' SelectedObjectEditMode is not Nothing here, because CreateContextmenu calls this
            ' only for a marked distribution.
            Dim VorhandenZweig As clsZweig = SelectedObjectEditMode.Zweig
            If markierteClass = enmClassID.Verteilung Then
                Me.MenuObjektNeu(Submenu, enmClassID.Verteilung, VorhandenZweig)
                Me.MenuObjektNeu(Submenu, enmClassID.Zweig, VorhandenZweig)
                Trennzeichen = New Windows.Controls.Separator
                Submenu.Items.Add(Trennzeichen)
                Me.MenuObjektNeu(Submenu, enmClassID.Verbraucher, VorhandenZweig)
            End If
            Return True
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Neu entries for a marked branch or branch element. MenuObjektNeu drops classes the branch
    ''' refuses, and the Leistungsschalter, Motorschutz and Baustromverteiler entries are offered
    ''' only when Netz.IstGewerbebau is True.
    ''' </summary>
    Private Function SubmenuNeuZweigObjekte(ByVal Submenu As System.Windows.Controls.MenuItem) As Boolean
        Try
            Dim markierteClass As enmClassID = MarkierteClassID
            Dim VorhandenZweig As clsZweig = SelectedObjectEditMode.Zweig
            Dim Trennzeichen As System.Windows.Controls.Separator
            Me.MenuObjektNeu(Submenu, enmClassID.Zweig, VorhandenZweig)
            Trennzeichen = New Windows.Controls.Separator
            Submenu.Items.Add(Trennzeichen)
            Me.MenuObjektNeu(Submenu, enmClassID.Zaehler, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_HAK, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_F, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_FI, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_FLT, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_LS, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_LSFI, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Sicherung_SHLS, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Schalter_Normal, VorhandenZweig)
            If Netz.IstGewerbebau Then
                Me.MenuObjektNeu(Submenu, enmClassID.Leistungsschalter, VorhandenZweig)
                Me.MenuObjektNeu(Submenu, enmClassID.Motorschutz, VorhandenZweig)
            End If
            Me.MenuObjektNeu(Submenu, enmClassID.Kommentar, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Klemme, VorhandenZweig)
            Me.MenuObjektNeu(Submenu, enmClassID.Verlaengerung, VorhandenZweig)
            If Netz.IstGewerbebau Then
                Me.MenuObjektNeu(Submenu, enmClassID.Baustromverteiler, VorhandenZweig)
            End If
        Return true
        Catch ex As Exception
            Call AppError.Message(ex)
            Return false
        End Try
    End Function

    ''' <summary>
    ''' Adds one Neu item whose command parameter is the class; classes the given branch refuses are
    ''' skipped with False. For a branch-object reference, NeuEinfuegenZulaessig at the reference
    ''' position decides whether the item is enabled. A consumer under a distribution is enabled
    ''' only while the marked clamp is free, and other items keep their default state.
    ''' </summary>
    Private Function MenuObjektNeu(ByVal Submenu As System.Windows.Controls.MenuItem,
                                   ByVal ClassID As enmClassID,
                                   ByVal Zweig As clsZweig) As Boolean
        Try
            If Zweig IsNot Nothing AndAlso
                Not Zweig.ObjektZulaessig(ClassID) Then Return False

            Dim NewMenuItem As New System.Windows.Controls.MenuItem

            NewMenuItem.Header = clsETNetz.ClassIDName(ClassID)
            NewMenuItem.Command = Netz.NetzBefehle.Neu
            NewMenuItem.CommandParameter = ClassID

            If BezugsObjekt.IstZweigObjekt Then
                NewMenuItem.IsEnabled = (NeuEinfuegenZulaessig(ClassID, BezugsObjekt, BezugsPosition) <> enmEinfuegen.nicht_erlaubt)
            ElseIf ClassID = enmClassID.Verbraucher Then
                NewMenuItem.IsEnabled = (TypeOf BezugsObjekt IsNot clsVerteilung OrElse
                                            CType(SelectedObjectEditMode, clsVerteilung).IstKlemmeFrei(SelectedPositionEditMode))
            End If
            Submenu.Items.Add(NewMenuItem)

            Return True
        Catch ex As Exception
            Call AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Status aktualisieren"

    ''' <summary>
    ''' StartRecursion callback that refreshes one object; it returns True and never sets abbrechen.
    ''' </summary>
    Private Function RefreshObjektStatus(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        Objekt.RefreshStatus()
        Return True
    End Function

    Public Function RefreshStatus() As Boolean
        ' Refreshes each object the walk from the root reaches, and passes on StartRecursion's
        ' result.
        Return Netz.StartRecursion(Netz.ObjectRoot, AddressOf RefreshObjektStatus, 0, Nothing)
    End Function

#End Region

#Region "ZaehleVerteiler"

    Private Function ZaehleVerteileObjekte(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        If TypeOf Objekt Is clsVerteilung Then
            CType(Objekt, clsVerteilung).ZaehleVerteiler()
        End If
        Return True
    End Function

    Public Function ZaehleVerteiler() As Boolean
        ' The Shared counter is zeroed before the walk calls ZaehleVerteiler on each distribution.
        clsVerteilung.AnzahlVerteiler = 0
        Return Netz.StartRecursion(Netz.ObjectRoot, AddressOf ZaehleVerteileObjekte, 0, Nothing)
    End Function

#End Region

#Region "Kopiere Teilnetz"

    ''' <summary>
    ''' Maps originals to copies for one KopiereTeilnetz run; Finally sets it to Nothing, so it
    ''' exists only during that call.
    ''' </summary>
    Private _dictObjektZuordnung As Dictionary(Of clsObjekt, clsObjekt)

    '   Kopiere alle Objekte in der Zuordnungsliste und füge den Quellobjekten den Zeiger auf das neue Objekt hinzu

    Private Function KopiereObjekt(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        Try
            Dim kopie As clsObjekt = Objekt.Clone(Objekt.Param_Name)
            If kopie Is Nothing Then
                'Note: Hier NICHT Abbrechen = True setzen, damit die Konsistenz gewahrt bleibt (s.o.)!
                Return False
            Else
                ' Adding an original twice would throw, which is reported and cancels the walk.
                _dictObjektZuordnung.Add(Objekt, kopie)
                Return True
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            abbrechen = True
            Return False
        End Try
    End Function

    '   Verbinde die neuen Objekte entsprechend der alten Topologie

    Private Function VerbindeObjekte(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        Try
            ' Each visited original must have been mapped in the first walk; a key not in the map
            ' throws and cancels the walk.
            Dim neuesObjekt As clsObjekt = _dictObjektZuordnung(Objekt)

            ' False only for the subtree's start object; every other copy is told to copy its
            ' connections.
            Dim verbindungenKopieren = (_StartObjekt IsNot Objekt)

            ' Branches, distributions, consumers and feeds return straight from their CopyConnect
            ' result, setting abbrechen on failure; only lines and other classes go on to the
            ' branch placement below.
            Select Case neuesObjekt.ClassID

                Case enmClassID.Zweig
                    With DirectCast(neuesObjekt, clsZweig)
                        abbrechen = Not .CopyConnect(Objekt, _dictObjektZuordnung, verbindungenKopieren)

                        Return Not abbrechen
                    End With

                Case enmClassID.Verteilung
                    With CType(neuesObjekt, clsVerteilung)
                        abbrechen = Not .CopyConnect(Objekt, _dictObjektZuordnung, verbindungenKopieren)

                        Return Not abbrechen
                    End With

                Case enmClassID.Verbraucher
                    With CType(neuesObjekt, clsVerbraucher)
                        abbrechen = Not .CopyConnect(Objekt, _dictObjektZuordnung, verbindungenKopieren)
                        Return Not abbrechen
                    End With

                Case enmClassID.Netzeinspeisung
                    With CType(neuesObjekt, clsNetzeinspeisung)
                        abbrechen = Not .CopyConnect(Objekt, _dictObjektZuordnung)

                        Return Not abbrechen
                    End With

                Case enmClassID.Leitung
                    'Nothing to do
                Case Else

            End Select

            ' Puts the copy into the copied branch at the original's index there, so the
            ' original's branch must already be in the map.
            If Objekt.Zweig IsNot Nothing Then
                Dim neuerZweig As clsZweig = _dictObjektZuordnung(Objekt.Zweig)
                Dim neuePosition As Short = Objekt.Zweig.BezugsPosition(Objekt)
                neuerZweig.SetObjekt(neuesObjekt, neuePosition)
            End If

            Return True
        Catch ex As Exception
            Call AppError.Message(ex)
            abbrechen = True
            'Note: Hier nicht True zurückgeben, weil die Umrechnung in BooleanExceptionAllowed fehlschlägt, wenn Exceptions
            '      auftreten (abbrechen = true.
            Return False
        End Try
    End Function

    '   Funktion KopiereTeilnetz über Dictionary Objekte kopieren und verbinden

    Private _StartObjekt As clsObjekt

    ''' <summary>
    ''' Copies the subtree at StartObjekt in two walks from the same start and Klemme value: the
    ''' first clones each object into the map, the second wires each copy like its original. Returns
    ''' the start object's copy, or Nothing when a walk fails or an error occurs.
    ''' </summary>
    Public Function KopiereTeilnetz(ByVal StartObjekt As clsObjekt, Optional ByVal Klemme As Short = 0) As clsObjekt
        Try
            _dictObjektZuordnung = New Dictionary(Of clsObjekt, clsObjekt)
            _StartObjekt = StartObjekt

            If Not Netz.StartRecursion(StartObjekt, AddressOf KopiereObjekt, Klemme, Nothing) Then
                Return Nothing
            End If

            ' Wiring needs the full map from the first walk, so the two walks must run in this
            ' order.
            If Not Netz.StartRecursion(StartObjekt, AddressOf VerbindeObjekte, Klemme, Nothing) Then
                Return Nothing
            End If

            Return _dictObjektZuordnung(StartObjekt)

        Catch ex As Exception
            Call AppError.Message(ex)
            Return Nothing
        Finally
            _dictObjektZuordnung = Nothing
        End Try
    End Function

#End Region

#Region "Zweigbearbeitung"

#Region "ZweigErzeugen"

    ''' <summary>Erzeugt einen neuen Zweig entsprechend der Übergabeparameter</summary>
    ''' <param name="Parameter">
    ''' enmClassID = Leitung, ein neuer Zweig mit einer Leitung wird angelegt 
    ''' clsObjekt.clsZweig, das übergebene Objekt wird als Zweigobjekt eingefügt
    ''' clsObjekt.clsLeitung, das übergebene Objekt oder der existierende Zweig der Leitung wird als Leitung eingefügt
    ''' </param>
    ''' <returns>Der Neue oder modifizierte Zweig</returns>
    Public Shared Function CreateZweig(ByVal Parameter As Object) As clsZweig

        ' Parameter is either an existing object or an enmClassID for a new one, and creation
        ' failures throw with that class's error text. A branch serves as the result itself; any
        ' other object gets a newly created branch. If the branch has no line yet, the given line
        ' or a new one is inserted at position 1.
        Dim InsertObjekt As clsObjekt

        If TypeOf Parameter Is clsObjekt Then
            InsertObjekt = CType(Parameter, clsObjekt)
        Else
            ' Anything that is not a clsObjekt is treated as an enmClassID.
            InsertObjekt = Netz.CreateObjekt(CType(Parameter, enmClassID), "", -1)
            If InsertObjekt Is Nothing Then Throw New Exception(clsETNetz.CreateObjectErrorText(CType(Parameter, enmClassID)))
        End If

        Dim InsertZweig As clsZweig
        If TypeOf InsertObjekt Is clsZweig Then
            InsertZweig = DirectCast(InsertObjekt, clsZweig)
        Else
            InsertZweig = Netz.CreateObjekt(enmClassID.Zweig, "", -1)
            If InsertZweig Is Nothing Then Throw New Exception(clsETNetz.CreateObjectErrorText(enmClassID.Zweig))
        End If
        If InsertZweig.Leitung Is Nothing Then
            Dim InsertLeitung As clsLeitung
            If TypeOf InsertObjekt Is clsLeitung Then
                InsertLeitung = CType(InsertObjekt, clsLeitung)
            Else
                InsertLeitung = Netz.CreateObjekt(enmClassID.Leitung, "", -1)
                If InsertLeitung Is Nothing Then Throw New Exception(clsETNetz.CreateObjectErrorText(enmClassID.Leitung))
            End If
            InsertZweig.InsertObjekt(InsertLeitung, 1)
        End If

        ' Lines never reach this insert; a given line enters the branch only through the line step
        ' above.
        If InsertObjekt.IstZweigObjekt AndAlso
            Not TypeOf InsertObjekt Is clsLeitung Then
            InsertZweig.InsertObjekt(InsertObjekt, 1)
        End If

        Return InsertZweig

    End Function

#End Region

#End Region

End Class
