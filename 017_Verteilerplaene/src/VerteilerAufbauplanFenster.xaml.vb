Imports InstromKernel
Imports Netzeditor
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Class VerteilerAufbauplanFenster
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Eigenschaften"
    Private _VAP As VerteilerAufbauplan
    ''' <summary>
    ''' Gibt den zugehörigen Aufbauplan zurück.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property VAP As Verteilerplaene.VerteilerAufbauplan
        Get
            Return _VAP
        End Get
    End Property

    ''' <summary>
    ''' Gibt den zugehörigen Verteilerplan zurück.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Verteilerplan As Verteilerplan
        Get
            Return _VAP.Verteilerplan
        End Get
    End Property

    ''' <summary>
    ''' Gibt das aktuell ausgewählte VAP-Objekt zurück oder legt es fest.
    ''' </summary>
    ''' <returns></returns>
    Public Property SelectedObjekt As Netzeditor.IVAP_Objekt
        Get
            Return PlanCtrl.SelectedObjekt
        End Get
        Set(ByVal value As Netzeditor.IVAP_Objekt)
            PlanCtrl.SelectedObjekt = value
        End Set
    End Property
    Private _Projekt As clsProjekt
    Private _Befehle As Verteilerplaene.VAP_Befehle

    ''' <summary>
    ''' Wird bei Klick auf den Speichern-Button ausgeführt. Ist im VerteilerplanManager definiert.
    ''' </summary>
    Public Property AnlagenplanSpeichern As VerteilerplanManager.AnlagenplanSpeichernDelegate

#End Region

#Region "InfoBox"
    ''' <summary>
    ''' Gibt an, ob die Infobox angezeigt wird.
    ''' </summary>
    Private _IsInfoVisible As Boolean = True
    Public Property IsInfoVisible As Boolean
        Get
            Return _IsInfoVisible
        End Get
        Set(ByVal value As Boolean)
            ' The equality guard matters. Hiding twice would otherwise store the already collapsed
            ' width of 0 in _infoWidthOld, and showing the panel again would then keep it at 0.
            If value <> _IsInfoVisible Then
                _IsInfoVisible = value
                updateControls()
                NotifyPropertyChanged("IsInfoVisible")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The default matches the 300 px width of ColInfo in the XAML, for the case where the panel is
    ''' shown before it was ever hidden.
    ''' </summary>
    Private _infoWidthOld As New GridLength(300)
#End Region

#Region "Konstruktoren"
    ''' <summary>
    ''' Erstellt eine neue Instanz des Fensters.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' In this state all fields are Nothing. UpdateTree returns early, but Loaded and the
        ' button handlers reach through VAP.
        _VAP = Nothing
        _Befehle = Nothing
        _Projekt = Nothing
    End Sub
    ''' <summary>
    ''' Erstellt eine neue Instanz des Fensters.
    ''' </summary>
    ''' <param name="p">Der anzuzeigende Verteilplan.</param>
    Public Sub New(ByVal p As VerteilerAufbauplan, ByVal projekt As clsProjekt)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _VAP = p
        _Projekt = projekt
        Me.PlanCtrl.VAP = p
        _Befehle = New VAP_Befehle(p, Me)

        ' These handlers keep the tree and drawing in step with changes made outside this window,
        ' for example through the dialogs.
        AddHandler Me.Verteilerplan.PropertyChanged, AddressOf Verteilerplan_Changed
        AddHandler Me.VAP.PropertyChanged, AddressOf VAP_Changed
    End Sub
#End Region

#Region "Strukturbaum"
    ''' <summary>
    ''' Aktualisiert die Liste der Elemente im Strukturbaum.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateTree()
        TreeElements.Items.Clear()
        If _VAP Is Nothing Then Exit Sub

        ' The root is walked with klemme -1. Only distribution items put klemme into a title, and
        ' they always get a real output number, so -1 never appears in a title.
        ConstructTree(Me.Verteilerplan.Anlagenplan.ObjectRoot, -1, Nothing)
        ' Pruning has to run after the whole tree is built, because group entries are created
        ' before it is known whether any child survives the filters.
        RemoveEmptyTreeItems(Nothing)
    End Sub
    'Erstellt einen Strukturbaumeintrag in den ErgebnisTree
    ''' <summary>
    ''' Erstellt einen Eintrag im Strukturbaum.
    ''' </summary>
    ''' <param name="parentItem">Der übergeordnete Strukturbaumeintrag oder Nothing, wenn der Eintrag an Wurzel-Eben eingetragen werden soll.</param>
    ''' <param name="obj">Das Netzeditor-Objekt, dessen Eigenschaften in den Strukturbaumeintrag übertragen werden sollen.</param>
    ''' <param name="klemme">Die Klemme am übergeordneten Objekt, an der das anzuzeigende Objekt angeschlossen ist.</param>
    ''' <remarks></remarks>
    Private Function AddItem(ByVal parentItem As VAPTreeItem, ByVal obj As Netzeditor.clsObjekt, ByVal klemme As Integer) As VAPTreeItem
        Dim title As String

        If obj.ClassID = Netzeditor.clsDef.enmClassID.Verteilung Then
            'Ist ein Verteilersymbol
            title = obj.ClassName & " [" & klemme & "]"
            ' For example, with Param_Name "Q1", ClassName "V" and terminal 3 the title is "Q1 [3]
            ' (V)". Without a name it is "V [3]".
            If Not String.IsNullOrWhiteSpace(obj.Param_Name) Then title = obj.Param_Name & " [" & klemme & "]" & " (" & obj.ClassName & ")"
        Else
            'Ist kein Verteilersymbol
            title = obj.ClassName
            ' A named object gives "Q1 (V)", an unnamed one just the class name.
            If Not String.IsNullOrWhiteSpace(obj.Param_Name) Then title = obj.Param_Name & " (" & title & ")"
        End If

        Dim newItem As VAPTreeItem
        If obj.ClassID = Netzeditor.clsDef.enmClassID.Verteilung Then
            newItem = New VAPVerteilungTreeItem With {.Title = title}
        Else
            ' Every non-distribution object that reaches this point must be a VerteilerObjekt,
            ' since DirectCast throws for any other type.
            newItem = New VAPEndNodeTreeItem With {.Title = title, .Objekt = DirectCast(obj, Netzeditor.VerteilerObjekt)}
        End If

        If parentItem Is Nothing Then
            TreeElements.Items.Add(newItem)
        Else
            parentItem.Children.Add(newItem)
        End If
        Return newItem
    End Function
    'Erstellt einen Strukturbaum
    ''' <summary>
    ''' Erstellt den Strukturbaum der Aufbauplanelemente rekursiv mittels der Netzknoten.
    ''' </summary>
    ''' <param name="root">Das Root-Objekt, das analysiert werden soll.</param>
    ''' <param name="parentItem">Der übergeordnete Strukturbaumeintrag oder Nothing, wenn der Eintrag an Wurzel-Eben eingetragen werden soll.</param>
    ''' <param name="klemme">Die Klemme am übergeordneten Objekt, an der das anzuzeigende Objekt angeschlossen ist.</param>
    ''' <remarks></remarks>
    Private Sub ConstructTree(ByVal root As Netzeditor.clsObjekt, ByVal klemme As Integer, ByVal parentItem As VAPTreeItem)
        Dim neuesObjekt As Netzeditor.clsObjekt = Nothing

        'Rekursionsabbruch bei passenden Klassen
        Select Case root.ClassID
            Case Netzeditor.clsDef.enmClassID.Netzeinspeisung
                'Passantenknoten sind unsichtbar --> Überspringen
                If DirectCast(root, Netzeditor.clsObjekt.IConnectOUT).Get_ConnectionOUT(neuesObjekt, 1) Then ConstructTree(neuesObjekt, klemme, parentItem)
                Exit Sub

            Case Netzeditor.clsDef.enmClassID.Verteilung
                'Verteileinheit: untere Ebene wie Zweig behandeln
                Dim anzahlOut As Short = CType(root, Netzeditor.clsVerteilung).Anzahl_Out()
                For klemmeNr As Short = 1 To anzahlOut
                    If CType(root, Netzeditor.clsVerteilung).Get_ConnectionOUT(neuesObjekt, klemmeNr) Then
                        ' An output count of 1 counts as a plain through-terminal, so it gets no
                        ' tree entry and keeps the caller's klemme and parent. With several
                        ' outputs, each connected output gets its own group entry titled with its
                        ' terminal number.
                        If anzahlOut = 1 Then
                            'Nur normale Durchgangsklemme --> keinen neuen Eintrag erzeugen
                            ConstructTree(neuesObjekt, klemme, parentItem)
                        Else
                            'Verteilertechnische Klemme
                            Dim newItem As VAPTreeItem = AddItem(parentItem, root, klemmeNr)
                            ' The subtree below this output is attached under the group item just
                            ' created for this terminal.
                            ConstructTree(neuesObjekt, klemmeNr, newItem)
                        End If
                    End If
                Next

            Case Netzeditor.clsDef.enmClassID.Zweig
                'Zweig überprüfen.
                Dim zweig As Netzeditor.clsZweig = DirectCast(root, Netzeditor.clsZweig)

                'Alle Elemente im Zweig prüfen, ob sie auf den Plan passen
                For nodeNr As Short = 1 To zweig.AnzahlObjekte
                    Dim curNode As Netzeditor.clsObjekt = zweig.ZweigObjekt(nodeNr)
                    If curNode Is Nothing Then Continue For
                    If curNode.VerteilerplanID <> Me.Verteilerplan.ID Then Continue For
                    ' The type test comes before the IVAP_Objekt cast on the next line, so that
                    ' cast only runs on VerteilerObjekt instances.
                    If TypeOf curNode IsNot Netzeditor.VerteilerObjekt Then Continue For
                    If Me.VAP.Contains(CType(curNode, Netzeditor.IVAP_Objekt)) Then Continue For 'Schon vorhanden, nichts tun!
                    If curNode.ClassID = Netzeditor.clsDef.enmClassID.BE_ENDE Then Continue For
                    AddItem(parentItem, curNode, klemme)
                Next

                'Mit letztem Element weiterfahren.
                If Not DirectCast(zweig, Netzeditor.clsObjekt.IConnectOUT).Get_ConnectionOUT(neuesObjekt, 1) Then Exit Sub
                ConstructTree(neuesObjekt, klemme, parentItem)

            Case Netzeditor.clsDef.enmClassID.BE_ENDE
                Exit Sub

            Case Else
                'Normales Objekt, untersuchen, ob es auf den Plan passt
                If TypeOf root IsNot Netzeditor.VerteilerObjekt Then Exit Sub
                If root.VerteilerplanID <> Me.Verteilerplan.ID Then Exit Sub
                ' Recursion stops at normal objects and their successors are not visited. An
                ' object already placed on the plan is left out of the tree.
                If Me.VAP.Contains(CType(root, Netzeditor.IVAP_Objekt)) Then Exit Sub  'Schon vorhanden, nichts tun!
                AddItem(parentItem, root, klemme)

        End Select
    End Sub
    ''' <summary>
    ''' Löscht Gruppenknoten rekursiv aus dem Strukturbaum, die keine Kinder enthalten.
    ''' </summary>
    ''' <param name="root">Der Root-Knoten, bei dem begonnen werden soll. Wenn Nothing übergeben wird, startet die Suche am Treeview.</param>
    ''' <remarks></remarks>
    Private Sub RemoveEmptyTreeItems(ByVal root As VAPTreeItem)
        If root Is Nothing Then
            'Am Wurzelknoten beginnen.
            For i As Integer = TreeElements.Items.Count - 1 To 0 Step -1
                Dim item As VAPTreeItem = DirectCast(TreeElements.Items(i), VAPTreeItem)
                If TypeOf item Is VAPVerteilungTreeItem Then
                    ' Children are pruned first, so a group whose children were all empty groups
                    ' becomes empty itself and is removed in the same pass. End-node items are
                    ' never removed.
                    RemoveEmptyTreeItems(item)

                    If item.Children.Count = 0 Then
                        'Knoten leer --> löschen.
                        TreeElements.Items.RemoveAt(i)
                    End If
                End If
            Next
        Else
            'Nicht am Wurzelknoten: buttom-up mittels Rekursion arbeiten.
            For i As Integer = root.Children.Count - 1 To 0 Step -1
                Dim item As VAPTreeItem = root.Children(i)
                If TypeOf item Is VAPVerteilungTreeItem Then
                    RemoveEmptyTreeItems(item)

                    If item.Children.Count = 0 Then
                        'Knoten leer --> löschen.
                        root.Children.RemoveAt(i)
                    End If
                End If
            Next
        End If
    End Sub
#End Region

#Region "Methoden"
    Private Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' Aktualisiert die Anzeige des Aufbauplanes.
    ''' </summary>
    Public Sub UpdateVAP()
        ' The drawing area has to follow the plan size before Refresh, or the redraw keeps the old
        ' extent.
        PlanCtrl.Drawing.AreaSize = New System.Windows.Size(_VAP.Breite, _VAP.Hoehe)
        PlanCtrl.Refresh()
    End Sub

    ''' <summary>
    ''' Zeigt das Befehlskontextmenu für den aktuellen Status an und öffnet es.
    ''' </summary>
    Public Sub ShowContextMenu()
        ' CreateContextMenu can return Nothing for the current state, and then no menu is shown.
        Dim cm As ContextMenu = _Befehle.CreateContextMenu

        If cm IsNot Nothing Then
            cm.PlacementTarget = PlanCtrl
            cm.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Fügt ein neues Objekt auf den Plan hinzu und öffnet den Eigenschaftendialog für dieses Objekt.
    ''' </summary>
    ''' <param name="o">Das VAP-Objekt.</param>
    ''' <remarks></remarks>
    Public Sub AddVAPObject(ByVal o As Verteilerplaene.AbstractVAPObject)
        ' Objects from another distribution plan are refused with an ArgumentException before the
        ' dialog opens.
        If o.VerteilerplanID <> Me.Verteilerplan.ID Then Throw New ArgumentException("VAP-Objekt gehört nicht zu diesem Verteilerplan.")

        ' When Edit returns False, nothing is placed and no drag starts.
        If o.Edit(Me) Then
            ' Any drag still in progress is dropped first, so only the newly edited object is
            ' attached to the cursor.
            PlanCtrl.CancelDragging(True)  'Zur Sicherheit
            PlanCtrl.StartDragging(o)
        End If
    End Sub

    ''' <summary>
    ''' Zeigt oder versteckt abhängig von <see cref="IsInfoVisible"/> die Kontrollelemente an.
    ''' </summary>
    Private Sub updateControls()
        If IsInfoVisible Then
            ColInfo.Width = _infoWidthOld
        Else
            ' The current width is saved before the column collapses, so that showing the panel
            ' again restores the width the user dragged to.
            _infoWidthOld = ColInfo.Width
            ColInfo.Width = New GridLength(0)
        End If
    End Sub
#End Region

#Region "Event-Handler"
    'Beim Laden des Fensters...
    Private Sub VerteilerAufbauplanFenster_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Titel für das Fenster berechnen
        Title = Anwendung.Translate("Aufbauplan") & " - " & Me.Verteilerplan.Bezeichnung

        'Das Plan-Control mit dem Fenster koppeln (und somit das aktuell gültige Tool aus dem Fenster erhalten).
        PlanCtrl.Fenster = Me

        'Button-Kommandos direkt als Buttons-Kommandos kopieren
        VerteilerfeldAusrichtenButton.Command = _Befehle.cmdVerteilerfeldAutoAusrichten

        'Kommandos als Bindings verwenden
        _Befehle.SetKeyBindings(Me)

        'VAP-Eigenschaften kopieren
        PlanCtrl.Drawing.ZoomFactor = Me.VAP.ZoomFactor
        PlanCtrl.Drawing.ShowRasterPoints = Me.VAP.ShowRasterPoints
        PlanCtrl.Drawing.RasterOffset = Me.VAP.RasterOffset
        PlanCtrl.Drawing.IsAchsenVisible = Me.VAP.IsAchsenVisible

        MenuRasterToggle.IsChecked = Me.VAP.ShowRasterPoints
        MenuRasterSnap.IsChecked = Me.VAP.SnapToRaster
        MenuAchsenZeigen.IsChecked = Me.VAP.IsAchsenVisible

        'Strukturbaum aktualisieren
        UpdateTree()

        'Aufbauplan anzeigen.
        UpdateVAP()
    End Sub

    'Buttons auf der Menüleiste
    Private Sub VerteilerfeldButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Each click takes a fresh ID from the plan for the new object.
        AddVAPObject(New VAP_Verteilerfeld(Me.VAP.GetNextVAPID, Me.Verteilerplan.ID))
    End Sub

    Private Sub ZaehlerplatzButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        AddVAPObject(New VAP_Zaehlerplatz(Me.VAP.GetNextVAPID, Me.Verteilerplan.ID))
    End Sub

    Private Sub PENKlemmenButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        AddVAPObject(New VAP_Klemmenblock(Me.VAP.GetNextVAPID, Me.Verteilerplan.ID))
    End Sub

    Private Sub KabelkanalButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        AddVAPObject(New VAP_Kabelkanal(Me.VAP.GetNextVAPID, Me.Verteilerplan.ID))
    End Sub

    Private Sub AllgKomponenteButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        AddVAPObject(New VAP_AllgKomponente(Me.VAP.GetNextVAPID, Me.Verteilerplan.ID))
    End Sub

    Private Sub PruefenButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim wnd As New VAPPruefungWnd(Me.VAP) With {.Owner = Me}
        wnd.Show()
    End Sub

    Private Sub SpeichernButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Saving only works if the manager has set this delegate. Otherwise the click does
        ' nothing.
        If AnlagenplanSpeichern IsNot Nothing Then AnlagenplanSpeichern.Invoke()
    End Sub

    Private Sub StuecklisteButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        VerteilerplanManager.Instance.DruckeAufbauplanKomponenten.Invoke(Me.Verteilerplan, _Projekt)
    End Sub

    Private Sub DruckenButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        VerteilerplanManager.Instance.DruckeAufbauplan.Invoke(Me.Verteilerplan, _Projekt)
    End Sub

    Private Sub BMKNeuZuweisenButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The plan is redrawn only when GenerateAllBMKs reports True, so the new labels become
        ' visible.
        If BMK.GenerateAllBMKs(Me.Verteilerplan.Anlagenplan) Then
            UpdateVAP()
        End If
    End Sub

    'Wird ausgelöst, wenn ein Objekt im Verteilerplan geändert wird
    Private Sub Verteilerplan_Changed(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' A change to the element list affects both which objects are still unplaced and what is
        ' drawn, so the tree and the drawing are both rebuilt.
        If e.PropertyName = "Elemente" Then UpdateTree() : UpdateVAP()
    End Sub

    'Wenn ein Tool im PlanCtrl geändert wird
    Private Sub PlanCtrl_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles PlanCtrl.PropertyChanged
        If e.PropertyName = "SelectedObjekt" Then
            ' The commands' enabled state depends on the selection, so they are re-evaluated
            ' whenever it changes.
            _Befehle.RefreshCommands()
        End If
    End Sub

    'Wenn sich Eigenschaften im Aufbauplan verändern...
    Private Sub VAP_Changed(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Commands are refreshed on every plan property change, because their enabled state can
        ' depend on any of them.
        _Befehle.RefreshCommands()
        If e.PropertyName = "Elemente" Then
            UpdateTree()
            UpdateVAP()
        ElseIf e.PropertyName = "Breite" OrElse e.PropertyName = "Hoehe" Then
            UpdateVAP()
        End If
    End Sub

    'Wenn im Fenster gescrollt wird
    Private Sub Window_PreviewMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        'Zoom
        If Keyboard.IsKeyDown(Key.LeftCtrl) OrElse Keyboard.IsKeyDown(Key.RightCtrl) Then
            e.Handled = True
            ' Math.Sign makes each wheel event change the zoom by exactly 0.05, whatever the delta
            ' size. The event is only marked handled while Ctrl is held, so plain wheel turns
            ' still scroll.
            Me.VAP.ZoomFactor += DrawArea.MOUSE_WHEEL_ZOOM_STEP * Math.Sign(e.Delta)
        End If
    End Sub

    'Wenn ein Element im Strukturbaum ausgewählt wird
    Private Sub TreeElements_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TreeElements.SelectedItemChanged
        PlanCtrl.CancelDragging(True)  'Dragging immer brechen, wenn ein Element im Strukturbaum ausgewählt wird
        ' Only end nodes can be placed. Selecting a group entry just cancels any current drag.
        If TreeElements.SelectedItem IsNot Nothing AndAlso TypeOf TreeElements.SelectedItem Is VAPEndNodeTreeItem Then
            'Objekt zur Einfügung freigeben
            Dim obj As Netzeditor.VerteilerObjekt = (DirectCast(TreeElements.SelectedItem, VAPEndNodeTreeItem)).Objekt
            PlanCtrl.StartDragging(obj)
        End If
    End Sub

    'Wenn der Content-Grid-Splitter doppelt angeklickt wird
    Private Sub GridSplitterContent_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GridSplitterContent.MouseDoubleClick
        IsInfoVisible = Not IsInfoVisible
    End Sub

    'Wird aufgerufen, wenn im View eine Taste gedrückt wird
    Public Sub Me_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            Case Key.OemPlus, Key.Add
                ' This runs in the window's preview phase and marks the key handled, so plus and
                ' minus never reach any child control of this window.
                Me.VAP.ZoomFactor += 0.05
                e.Handled = True
            Case Key.OemMinus, Key.Subtract
                Me.VAP.ZoomFactor -= 0.05
                e.Handled = True
        End Select
    End Sub

    'Datei-Menüpunkte
    Private Sub MenuAufbauplanEigenschaften_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim dlg As New AufbauplanEditDlg(Me.VAP) With {.Owner = Me}
        dlg.ShowDialog()
    End Sub
    Private Sub MenuAufbauplanSchliessen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    'Beim Schließen des Fensters...
    Private Sub VerteilerAufbauplanFenster_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        If _VAP Is Nothing Then Exit Sub
        RemoveHandler Me.Verteilerplan.PropertyChanged, AddressOf Verteilerplan_Changed
        RemoveHandler Me.VAP.PropertyChanged, AddressOf VAP_Changed
    End Sub

    'Ansicht-Menüpunkte
    Private Sub MenuZoom_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuZoomFenstergroesse.Click, MenuZoomVerkleinern.Click, MenuZoomVergroessern.Click, MenuZoom50.Click, MenuZoom75.Click, MenuZoom100.Click, MenuZoom150.Click, MenuZoom200.Click, MenuZoom300.Click, MenuZoomFensterbreite.Click, MenuZoomFensterhoehe.Click
        Dim data As Double = 100
        ' Double.TryParse sets data to 0 when the Tag does not parse, so such an item acts like
        ' "fit to window" rather than keeping the preset 100. A Tag of 150 becomes a zoom factor
        ' of 1.5.
        Double.TryParse(CType(sender, MenuItem).Tag.ToString, data)
        If data > 0 Then
            'Fester Wert
            data = data / 100
            Me.VAP.ZoomFactor = data
        Else
            'Berechneter Wert
            Dim zoomFensterbreite As Double = PlanCtrl.Drawing.GetInputZoomFullWidth(PlanCtrl.ViewportSize.Width)
            Dim zoomFensterhoehe As Double = PlanCtrl.Drawing.GetInputZoomFullHeight(PlanCtrl.ViewportSize.Height)
            ' Non-positive tags are codes, not percentages: 0 fits the whole plan by taking the
            ' smaller of the width and height fits, -1 fits the width, -2 fits the height, and
            ' -3/-4 step the zoom by 0.05.
            Select Case data
                Case 0
                    If zoomFensterbreite < zoomFensterhoehe Then Me.VAP.ZoomFactor = zoomFensterbreite Else Me.VAP.ZoomFactor = zoomFensterhoehe
                Case -1
                    Me.VAP.ZoomFactor = zoomFensterbreite
                Case -2
                    Me.VAP.ZoomFactor = zoomFensterhoehe
                Case -3
                    Me.VAP.ZoomFactor += 0.05
                Case -4
                    Me.VAP.ZoomFactor -= 0.05
            End Select
        End If
    End Sub
    Private Sub MenuAchsenZeigen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuAchsenZeigen.Click
        Me.VAP.IsAchsenVisible = Not Me.VAP.IsAchsenVisible
    End Sub

    'Raster-Menüpunkte
    Private Sub MenuRasterToggle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.VAP.ShowRasterPoints = Not Me.VAP.ShowRasterPoints
    End Sub

    Private Sub MenuRasterSnap_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.VAP.SnapToRaster = Not Me.VAP.SnapToRaster
    End Sub

    Private Sub MenuRasterConfig_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim dlg As New RasterConfigDlg(Me.VAP) With {.Owner = Me}
        dlg.ShowDialog()
    End Sub
#End Region
End Class
