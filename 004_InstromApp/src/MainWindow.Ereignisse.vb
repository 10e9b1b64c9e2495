' Sets up and handles events for the main editing window: it fills menus, tooltips and headers
' with translated text, wires the project manager and editor callbacks when the window loads, and
' asks to save before the current plan is unloaded or the window closes. Toolbar symbols are
' placed by drag and drop through an overlay canvas. A button press renders the symbol into an
' image on that canvas and captures the mouse, mouse moves track the cursor and show a highlight
' rectangle where insertion is valid, and releasing the button hands the element class to a WPF
' drag-drop operation. The shared fields _projektVerwaltung, _operantRect and _isDragging tie
' these handlers together.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports InstromKernel
Imports InstromKernel.Anwendung
Imports Netzeditor
Imports Netzeditor.clsDef
Imports Netz_GUI
Imports Verteilerplaene
Imports Formularwesen
Imports SyviNor

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Initialisierung"
    ''' <summary>
    ''' initialize all controls
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeControlText()
        SetWindowTitel()
        MenuProjekt.Header = Translate("Projekt")
        MenuProjektNeu.Header = Translate("Neu")
        MenuProjektOeffnen.Header = Translate("Öffnen")
        MenuProjektSpeichern.Header = Translate("Speichern unter...")
        MenuProjektProjektdaten.Header = Translate("Projektdaten")
        MenuProjektBeenden.Header = Translate("Beenden")
        ' The shortcut text is only a label; Alt+F4 itself is handled in Window_KeyDown.
        MenuProjektBeenden.InputGestureText = Translate("Alt+F4")

        MenuAnlagenplan.Header = Translate("Anlagenplan")
        MenuAnlagenplanNeu.Header = Translate("Neu")
        MenuAnlagenplanSpeichern.Header = Translate("Speichern")
        MenuAnlagenplanSpeichernUnter.Header = Translate("Speichern unter...")
        MenuAnlagenplanImport.Header = Translate("Import")
        MenuAnlagenplanPruefungsparameter.Header = Translate("Prüfungsparameter")
        MenuAnlagenplanInfo.Header = Translate("Info")
        MenuAnlagenplanStueckliste.Header = Translate("Manuelle Stücklisteneinträge")
        MenuAnlagenplanGewerbe.Header = Translate("Gewerbebau")
        MenuAnlagenplanVerwaltung.Header = Translate("Verwaltung")

        MenuVerteilerplan.Header = Translate("Verteilerplan")
        MenuVerteilerplanNeu.Header = Translate("Neu")
        MenuVerteilerplanVerwaltung.Header = Translate("Verwaltung")

        MenuBearbeiten.Header = Translate("Bearbeiten")
        MenuBearbeitenRueckgaengig.Header = Translate("Rückgängig")
        MenuBearbeitenWiederholen.Header = Translate("Wiederholen")

        MenuDokumente.Header = Translate("Dokumente")
        MenuDokumenteGesamteAnlage.Header = Translate("Gesamte Anlage")
        MenuDokumenteAktiverBereich.Header = Translate("Aktiver Bereich")
        MenuDokumenteAlleBereiche.Header = Translate("Alle Bereiche")

        MenuExtras.Header = Translate("Extras")
        MenuExtrasStrombelastbarkeit.Header = Translate("Strombelastbarkeit")
        MenuExtrasSchutzmassnahmen.Header = Translate("Schutzmaßnahmen")
        MenuExtrasSpannungsfall.Header = Translate("Spannungsfall")
        MenuEinstellungen.Header = Translate("Einstellungen")

        MenuZoom.Header = Translate("Ansicht")
        MenuZoomFenstergroesse.Header = Translate("Fenstergrösse")
        MenuZoomFensterbreite.Header = Translate("Fensterbreite")
        MenuZoomFensterhoehe.Header = Translate("Fensterhöhe")
        MenuZoomVergroessern.Header = Translate("Vergrössern")
        ' Zoom shortcuts are shown as fixed symbols and are not translated.
        MenuZoomVergroessern.InputGestureText = "+"
        MenuZoomVerkleinern.Header = Translate("Verkleinern")
        MenuZoomVerkleinern.InputGestureText = "-"

        MenuInfoHilfe.Header = Translate("Bedienungshinweise")
        MenuInfoHandbuch.Header = Translate("Handbuch")
        MenuInfoProduktregistrierung.Header = Translate("Produktregistrierung")
        MenuInfoUeber.Header = Translate("Info über...")
        MenuInfoInternet.Header = Translate("syleTra im Internet")
        MenuInfoUpdate.Header = Translate("Programm-Update")

        AbgangButton.ToolTip = Translate("Verteilung")
        ' Each element button's tooltip is the display name of the enmClassID that the button also
        ' carries as its drag Tag.
        ZweigButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Zweig)
        VerlaengerungButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Verlaengerung)
        BaumstromverteilerButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Baustromverteiler)
        KlemmeButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Klemme)
        ZaehlerButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Zaehler)
        KommentarButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Kommentar)
        HAKButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_HAK)
        SchalterButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Schalter_Normal)
        SchmelzeinsatzButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_F)
        SicherungslasttrennerButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_FLT)
        LeistungsschalterButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Leistungsschalter)
        FehlerstromschutzschalterButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_FI)
        KombinierterFILSButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_LSFI)
        VerbraucherButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Verbraucher)
        SelektiverHauptleitungsschutzButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_SHLS)
        LeistungsschutzschalterButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Sicherung_LS)
        MotorschutzschalterButton.ToolTip = clsETNetz.ClassIDName(enmClassID.Motorschutz)

        ModusEditButton.ToolTip = Translate("Ermöglicht das Bearbeiten des Anlagenplans")
        ModusVerteilerButton.ToolTip = Translate("Erstellung von Verteilerplänen")
        ModusBereicheButton.ToolTip = Translate("Definition von Bereichen für die Dokumentenfunktion 'Bereiche'")
        ModusEditButton.Content = Translate("Bearbeiten")
        ModusVerteilerButton.Content = Translate("Verteiler")
        ModusBereicheButton.Content = Translate("Bereiche")

        NeuMenuButton.ToolTip = Translate("Neues Projekt, Anlage oder Verteilerplan")
        ProjektOeffnenMenuButton.ToolTip = Translate("Projekt öffnen")
        VerwaltungOeffnenMenuButton.ToolTip = Translate("Verwaltung")
        SpeichernMenuButton.ToolTip = Translate("Speichern")
        InfoButton.ToolTip = Translate("Infoleiste aus-/einblenden")
        RueckgaenigMenuButton.ToolTip = Translate("Rückgängig")
        WiederholenMenuButton.ToolTip = Translate("Wiederholen")
        SpannungseinstellungMenuButton.ToolTip = Translate("Spannungseinstellung")
        PruefenMenuButton.ToolTip = Translate("Prüfung")
        BerechnenMenuButton.ToolTip = Translate("Berechnung")
        SpannungsfallMenuButton.ToolTip = Translate("max. Spannungsfall")
        StrombegrenzungMenuButton.ToolTip = Translate("Strombegrenzung")
        MinKurzschlussstromButton.ToolTip = Translate("minimaler Kurzschlussstrom")
        MaxKurzschlussstromButton.ToolTip = Translate("maximaler Kurzschlussstrom")
        AbschaltzeitButton.ToolTip = Translate("Abschaltzeit")
        SpannungAnzeigenMenuButton.ToolTip = Translate("Spannungen anzeigen")
        StroemeAnzeigenMenuButton.ToolTip = Translate("Ströme anzeigen")
        WirkleistungenAnzeigenMenuButton.ToolTip = Translate("Wirkleistungen anzeigen")
        BlindleistungenAnzeigenMenuButton.ToolTip = Translate("Blindleistungen anzeigen")
        DeltaUMenuButton.ToolTip = Translate("Betriebsspannungsfall")

        GroupboxProjektdaten.Header = Translate("Projektdaten")
        GroupBoxObjektdaten.Header = Translate("Eigenschaften")
        ' The undo group box header joins two separately translated words with a slash, for
        ' example "Undo/Redo".
        GroupBoxUndo.Header = Translate("Rückgängig") + "/" + Translate("Wiederholen")

        ' remove entries for developer
        MenuSaveResources.Visibility = Windows.Visibility.Collapsed
        ' Both the developer menu entry and its separator are collapsed, so no stray separator
        ' stays in the menu.
        SeparatorSaveresources.Visibility = Windows.Visibility.Collapsed

        ' Update needs a project manager and an open project. At load time _projektVerwaltung is
        ' assigned before this method runs, so the check only skips the refresh when no project is
        ' open.
        If (_projektVerwaltung IsNot Nothing AndAlso clsProjekt.IsOpen) Then Update()
    End Sub

    ''' <summary>
    ''' informs user interface that property changed.
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <remarks>need to set Debuginfo to None in Properties</remarks>
    Protected Sub NotifyPropertyChanged(ByVal prop As String)
        ' Raises PropertyChanged with the given property name so that bindings to this window
        ' re-read that property.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' delegate that provides context menu for given editor.
    ''' </summary>
    ''' <param name="ec">editor that is required contextmenu</param>
    ''' <returns>generated contextmenu</returns>
    Private Function editorContextMenuProvider(ByVal ec As EditorControl) As System.Windows.Controls.ContextMenu
        ' Picks the context menu source by the editor's current mode: network commands in edit
        ' mode, the distribution plan manager in distributor mode, and the document menu built
        ' from the current network and project in area mode.
        Select Case ec.EditorModus
            ' Menukopie vorhanden in clsNetzbearbeiten -> ShowContextMenu. Bitte bei Änderungen dort auch ändern.
            Case EditorModus.EditModus
                Dim befehl As clsNetzBearbeiten = ec.Net.NetzBefehle
                Return befehl.CreateContextmenu(ec.Canvas)
            Case EditorModus.VerteilerModus
                Return VerteilerplanManager.Instance.Befehle.CreateContextMenu(ec) 'Menukopie vorhanden in clsVerteilerPlan -> ShowContextMenu
            Case EditorModus.BereichModus
                Return ContextMenuDokumente.CreateContextMenu(_projektVerwaltung.Netz, _projektVerwaltung.Projekt)
        End Select
        ' Any other mode gets no context menu.
        Return Nothing
    End Function

#End Region

#Region "Eventhandlers"

    ''' <summary>
    ''' Aufruf der Konsistenzprüfung vor Entladen des Anlagenplanes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function darfAnlagenplanEntladen() As Boolean
        ' Decides whether the loaded plan may be unloaded, asking the user only when there is
        ' unsaved work. It returns True with no prompt when no project is open, when the plan is
        ' unchanged and not new, or when the network is empty. Otherwise Yes saves and continues,
        ' No discards and continues, and Cancel or closing the box keeps the plan.
        Dim bReturn = False

        If (Not clsProjekt.IsOpen) Then
            bReturn = True
        Else
            ' A plan that was never saved counts as unsaved even when the command history reports
            ' no changes.
            If (Not CType(_projektVerwaltung.Netz.NetzBefehle, clsNetzBearbeiten).Changed _
                AndAlso Not _projektVerwaltung.Projekt.Anlage.IstNeu) Then
                bReturn = True
            ElseIf (_projektVerwaltung.Netz.IsEmpty) Then
                bReturn = True
            Else
                Dim question As String
                ' When the plan has no name the generic question is used, so the user never sees
                ' an empty pair of quotes.
                If String.IsNullOrWhiteSpace(_projektVerwaltung.Projekt.Anlage.Bezeichnung) Then
                    question = Translate("Wollen Sie den aktuellen Anlagenplan speichern?")
                Else
                    question = Translate("Wollen Sie den Anlagenplan '{0}' speichern?", _projektVerwaltung.Projekt.Anlage.Bezeichnung)
                End If

                Select Case Rueckfrage(question, "", MessageBoxButton.YesNoCancel, Nothing)
                    Case MessageBoxResult.Yes
                        ' A plan that was never saved first goes through the modal info dialog.
                        ' The Anlage it hands back is what gets saved, and True is passed only on
                        ' this path. Cancelling the dialog saves nothing and keeps the plan loaded.
                        If _projektVerwaltung.Projekt.Anlage.IstNeu Then
                            Dim anlage = _projektVerwaltung.Projekt.Anlage
                            Dim infoWindow As New AnlagenInfoWindow(_projektVerwaltung, anlage, False) With {.Owner = Me}
                            ' GetValueOrDefault treats a dialog closed without a result as
                            ' cancelled. This early return also skips closing the distributor
                            ' windows below.
                            If Not infoWindow.ShowDialog().GetValueOrDefault Then Return False
                            anlage = infoWindow.Anlage
                            _projektVerwaltung.AnlagenplanSpeichern(True, anlage)
                        Else
                            ' An existing plan is saved in place; False with Nothing means no
                            ' replacement Anlage is passed.
                            _projektVerwaltung.AnlagenplanSpeichern(False, Nothing)
                        End If
                        bReturn = True
                    Case MessageBoxResult.No
                        bReturn = True
                    Case Else
                        bReturn = False
                End Select

            End If
        End If

        'alle Verteiler und Stromkreisverteiler müssen danach geschlossen werden,
        'da sonst die alten Handles nach dem Entladen nicht mehr zugreifbar sind.
        If (bReturn) Then
            ' Runs only on a True result, so the distributor windows stay open whenever unloading
            ' is refused.
            VerteilerplanManager.Instance.CloseAllWindows()
        End If
        Return bReturn
    End Function

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The project manager must exist before InitializeControlText, which checks it, and
            ' before any later handler uses it.
            _projektVerwaltung = New clsProjektverwaltung()
            ' Registers this window as the application's main window so other parts can find it
            ' through Anwendung.
            Anwendung.Hauptfenster = Me
            AddHandler _projektVerwaltung.AnlagenplanLoaded, AddressOf ProjektVerwaltung_AnlagenplanLoaded
            InitializeControlText()
            ' Anzahl der statischen Einträge ermitteln
            ' Anzahl der statischen Einträge muss dynamisch festgestellt werden, da bei Releaseversion aufgrund des
            ' Menus Gewerbebau (welches erhalten bleiben soll) 9 Menüeinträge vorhanden sind.
            _menuAnlageplanungStaticMenuItemCount = MenuAnlagenplan.Items.Count
            _menuVerteilerplanStaticMenuItemCount = MenuVerteilerplan.Items.Count
            _menuDokumenteStaticMenuItemCount = MenuDokumente.Items.Count

            ' Editing a network object is routed back to this window through EditObjectDelegate.
            clsObjekt.EditObjectProvider = AddressOf EditObjectDelegate

            AddHandler VerteilerplanManager.Instance.PropertyChanged, AddressOf VerteilerplanManagerChanged
            ' Fills the distribution plan menu once at load; after that, changes from the manager
            ' arrive through VerteilerplanManagerChanged.
            UpdateVerteilerplanMenu()

            'Initialize Operant
            _operantRect = New Rectangle()
            ' The insert-position highlight gets a mostly transparent blue fill (alpha 30 of 255)
            ' with a solid outline, so the editor content stays visible under it. It is built once
            ' here and reused on every drag.
            _operantRect.Fill = New SolidColorBrush(System.Windows.Media.Color.FromArgb(30, 0, 198, 255))
            _operantRect.Stroke = New SolidColorBrush(Colors.RoyalBlue)
            _operantRect.StrokeThickness = 1.0
            _operantRect.RadiusX = 2
            _operantRect.RadiusY = 2

            ' The project info grid always starts with six label rows with empty values. The order
            ' of the rows matters to any code that fills them by position.
            ProjectInfo.Clear()
            ProjectInfo.Add(New clsGridViewInfoItem(Translate("Projektname"), ""))
            ProjectInfo.Add(New clsGridViewInfoItem(Translate("Projektnummer"), ""))
            ProjectInfo.Add(New clsGridViewInfoItem(Translate("Installationsort"), ""))
            ProjectInfo.Add(New clsGridViewInfoItem(Translate("Anlagenbez."), ""))
            ProjectInfo.Add(New clsGridViewInfoItem(Translate("Bearbeiter"), ""))
            ProjectInfo.Add(New clsGridViewInfoItem(Translate("Anlagentyp"), ""))

            ' Both the project info rows and the editor's object info rows report changes to the
            ' same handler.
            AddHandler ProjectInfo.CollectionChanged, AddressOf ObservableCollection_CollectionChanged
            AddHandler EditorCustomControl.ObjectInfo.CollectionChanged, AddressOf ObservableCollection_CollectionChanged

            '' Register delegate for changed selection mode
            AddHandler EditorCustomControl.SelectedItemChangedEditMode,
                Sub() SelectedItemChangedEditMode(Nothing)
            AddHandler EditorCustomControl.SelectionClicked,
                AddressOf EditorControl_SelectionClicked
            AddHandler EditorCustomControl.ObjectSelectionChanged,
                AddressOf EditorControl_ObjectSelectionChanged
            ' contextmenu provider
            EditorCustomControl.ContextMenuProvider = AddressOf editorContextMenuProvider
            ' link doubleclick
            EditorCustomControl.DoubleClickHandler = AddressOf editor_DoubleClick
            ' link single click
            EditorCustomControl.SingleClickHandler = AddressOf editor_SingleClick

            ' Distribution plan commands are set up after the editor callbacks are wired.
            Me.setupVerteilerplanCommands()

            ' The basic version hides the minimum and maximum short-circuit current buttons and
            ' the disconnection time button.
            If Anwendung.IstBasisversion Then
                MinKurzschlussstromButton.Visibility = Windows.Visibility.Collapsed
                MaxKurzschlussstromButton.Visibility = Windows.Visibility.Collapsed
                AbschaltzeitButton.Visibility = Windows.Visibility.Collapsed
            End If

            initializeUpdater()

            ' The first Update and menu refresh run last, after every handler and provider has
            ' been assigned.
            Update()
            UpdateProjektMenu()
        Catch ex As Exception
            ' Any failure during startup is reported and then ignored, so the window stays open
            ' even if it is only partly initialized.
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling here keeps the window open when the user cancels the save prompt or the save
    ''' dialog for a new plan.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Rückfrage, ob Anlagenplan vor dem Entladen gespeichert werden soll
        If (Not darfAnlagenplanEntladen()) Then
            e.Cancel = True
            Return
        End If
    End Sub

    ''' <summary>
    ''' By the time the window has closed, unloading was already approved in Window_Closing. The
    ''' project database is closed only when a project is open and has a file name, and any error
    ''' from closing it is swallowed because the window is already gone.
    ''' </summary>
    Private Sub MainWindow_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        If (clsProjekt.IsOpen) AndAlso _
            Not String.IsNullOrEmpty(_projektVerwaltung.ProjektDateiname) Then
            Try
                _projektVerwaltung.Projekt.CloseProjektDB()
            Catch ex As Exception
                'Do nothing
            End Try
        End If

    End Sub

    ''' <summary>
    ''' F3 opens the plan management, F2 runs the same code as the Save menu item, and F4 closes
    ''' only with Alt alone, because Modifiers must equal Alt exactly, so Ctrl+Alt+F4 does nothing.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Process appropriate keyboard shortcuts
        Select Case e.Key
            Case Key.F3
                AnlagenVerwaltung()
            Case Key.F2
                ' Calling the click handler directly passes Nothing for sender and event
                ' arguments, so that handler must not use them.
                MenuAnlagenplanSpeichern_Click(Nothing, Nothing)
            Case Key.F4
                If Keyboard.Modifiers = ModifierKeys.Alt Then
                    Me.Close()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Ends the toolbar drag when the mouse button is released. The highlight is removed first so
    ''' the dragged image is the only child left at index 0, and its Tag (the element class) becomes
    ''' the drag-drop data.
    ''' </summary>
    Private Sub DragCanvas_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles DragCanvas.MouseLeftButtonUp
        Try
            If DragCanvas.Children.Contains(_operantRect) Then DragCanvas.Children.Remove(_operantRect)

            'Reset selection
            EditorCustomControl.ResetSelection(EditorModus.EditModus)
            DragCanvas.Cursor = Cursors.Arrow

            ' Releasing capture and collapsing the overlay before DoDragDrop lets the editor
            ' underneath receive the drop. DoDragDrop blocks until the drop finishes, and only
            ' then is the overlay emptied for the next drag.
            DragCanvas.ReleaseMouseCapture()
            DragCanvas.Visibility = Windows.Visibility.Collapsed
            ' If the canvas is already empty, the index access throws, the overlay is not cleared
            ' and _isDragging stays unchanged; the catch only reports the error.
            System.Windows.DragDrop.DoDragDrop(Me, CType(DragCanvas.Children(0), Image).Tag, DragDropEffects.All)
            DragCanvas.Children.Clear()
            _isDragging = False
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' While the button is held, moves every child of the overlay and shows where the dragged
    ''' element would be inserted, using the result of the editor's position check to choose cursor
    ''' and highlight.
    ''' </summary>
    Private Sub DragCanvas_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles DragCanvas.MouseMove
        Dim size As Rect
        Dim result As clsNetzBearbeiten.enmStatusPosition

        Try
            If e.LeftButton = Input.MouseButtonState.Pressed And DragCanvas.Children.Count > 0 Then
                For Each component As System.Windows.UIElement In DragCanvas.Children
                    ' Each child is shifted 50 units up and left of the cursor so the cursor sits
                    ' inside the dragged image rather than at its corner.
                    component.SetValue(Canvas.LeftProperty, e.GetPosition(DragCanvas).X - 50)
                    component.SetValue(Canvas.TopProperty, e.GetPosition(DragCanvas).Y - 50)
                Next

                'If the mouse-butten is pressed and things are being dragged: 
                If (DragCanvas.Children.Contains(_operantRect)) Then DragCanvas.Children.Remove(_operantRect)

                ' The check takes the element class from the image's Tag and the cursor position
                ' relative to the editor, and fills size with the rectangle the new element would
                ' occupy.
                result = EditorCustomControl.ValidateInsertPosition(CType(CType(DragCanvas.Children(0), Image).Tag, enmClassID), e.GetPosition(EditorCustomControl), size)
                Select Case result
                    Case clsNetzBearbeiten.enmStatusPosition.ok
                        ' The rectangle is shifted by the editor's view offset so it lines up with
                        ' the visible part of the editor rather than the whole drawing.
                        size.X -= EditorCustomControl.ViewOffset.X
                        size.Y -= EditorCustomControl.ViewOffset.Y

                        DragCanvas.Cursor = Cursors.Arrow
                        ' The overlay is scaled by the editor zoom, so the toolbar width is
                        ' divided by the zoom to land at the right screen position. For example,
                        ' with a toolbar 40 wide and zoom 2, 20 is added, and the scaling turns
                        ' that back into 40 on screen.
                        _operantRect.SetValue(Canvas.LeftProperty, (ToolbarDragAndDrop.RenderSize.Width / EditorCustomControl.Zoom) + size.X)
                        _operantRect.SetValue(Canvas.TopProperty, size.Y)

                        _operantRect.Width = size.Width
                        _operantRect.Height = size.Height
                        DragCanvas.Children.Add(_operantRect)

                    Case clsNetzBearbeiten.enmStatusPosition.undefiniert
                        ' An undefined position hides the cursor, leaving only the dragged image
                        ' visible.
                        DragCanvas.Cursor = Cursors.None

                    Case clsNetzBearbeiten.enmStatusPosition.verboten
                        DragCanvas.Cursor = Cursors.No
                End Select
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a toolbar drag. It runs only when the overlay is empty, so a second press cannot
    ''' stack a new image on a drag that is still running. The overlay scale is set to the current
    ''' editor zoom so the symbol is drawn at the size it will have in the editor.
    ''' </summary>
    Private Sub DragButton_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Try
            If e.LeftButton = MouseButtonState.Pressed And DragCanvas.Children.Count = 0 Then
                Dim optionen As New stcSymbolOptionen
                Dim imageDrawing As DrawingVisual
                Dim newOperant As Image
                Dim rtb As RenderTargetBitmap

                'when the left mouse button is DOWN, it is time to initiate the tool.
                EditorCustomControl.ResetSelection(EditorModus.EditModus)
                DragCanvasScale.ScaleX = EditorCustomControl.Zoom
                DragCanvasScale.ScaleY = EditorCustomControl.Zoom

                newOperant = New Image() With {.Name = "DragImage"}
                ' The button's Tag holds the enmClassID that is carried through the drag and
                ' finally dropped.
                newOperant.Tag = CType(sender, System.Windows.Controls.Button).Tag

                ' Drag symbols are always drawn in black.
                optionen.SymbolDrawColor = Colors.Black

                ' Each supported class copies its id into the symbol options and draws the default
                ' symbol. Verteilung forces symbol 0 and Verbraucher uses the Dummy symbol.
                Select Case CType(CType(sender, System.Windows.Controls.Button).Tag, enmClassID)
                    'ClassID des Elementes setzen
                    Case enmClassID.Zaehler
                        optionen.ClassID = enmClassID.Zaehler
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_FI
                        optionen.ClassID = enmClassID.Sicherung_FI
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Schalter_Normal
                        optionen.ClassID = enmClassID.Schalter_Normal
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Leistungsschalter
                        optionen.ClassID = enmClassID.Leistungsschalter
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Klemme
                        optionen.ClassID = enmClassID.Klemme
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Motorschutz
                        optionen.ClassID = enmClassID.Motorschutz
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Kommentar
                        optionen.ClassID = enmClassID.Kommentar
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_HAK
                        optionen.ClassID = enmClassID.Sicherung_HAK
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_F
                        optionen.ClassID = enmClassID.Sicherung_F
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_FLT
                        optionen.ClassID = enmClassID.Sicherung_FLT
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_LS
                        optionen.ClassID = enmClassID.Sicherung_LS
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_LSFI
                        optionen.ClassID = enmClassID.Sicherung_LSFI
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Sicherung_SHLS
                        optionen.ClassID = enmClassID.Sicherung_SHLS
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Zweig
                        optionen.ClassID = enmClassID.Zweig
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Verlaengerung
                        optionen.ClassID = enmClassID.Verlaengerung
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Verteilung
                        'Abgang 4-polig (verdrahtet mit Anschlussmöglichkeit)
                        optionen.SymbolID = 0
                        optionen.ClassID = enmClassID.Verteilung
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Baustromverteiler
                        optionen.ClassID = enmClassID.Baustromverteiler
                        imageDrawing = clsSymbole.Symbol(optionen)
                    Case enmClassID.Verbraucher
                        optionen.SymbolID = enmVerbraucherSymbol.Dummy
                        optionen.ClassID = enmClassID.Verbraucher
                        imageDrawing = clsSymbole.Symbol(optionen)
                    ' A button whose Tag is not listed returns before anything is shown, so no
                    ' drag starts and the click is not marked as handled.
                    Case Else
                        Return
                End Select

                ' Symbolgrösse an Filter anpassen
                rtb = New RenderTargetBitmap(180, 180, 120, 96, PixelFormats.Pbgra32)
                rtb.Render(imageDrawing)

                newOperant.Source = rtb
                DragCanvas.Visibility = Windows.Visibility.Visible
                DragCanvas.Children.Add(newOperant)
                ' The system cursor is hidden because the rendered symbol itself follows the
                ' mouse.
                DragCanvas.Cursor = Cursors.None
                ' Mouse capture keeps the overlay's move and button-up handlers receiving events
                ' wherever the pointer goes until the button is released.
                DragCanvas.CaptureMouse()

                ' Marking the preview event as handled stops the button's normal click from
                ' running when a drag starts.
                e.Handled = True
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ' By double clicking the slider you can hide and show the information grid
    Private Sub GridSplitterInfo_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles GridSplitterInfo.MouseDoubleClick
        ' A non-null sender means the splitter itself was double-clicked, so the info toggle
        ' button is switched to match. A call with sender Nothing leaves the button as it is.
        If sender IsNot Nothing Then
            ' The event was raised by the slider itself
            ' This toggles the state of the button too 
            InfoButton.IsChecked = Not InfoButton.IsChecked
        End If

        ' A width of zero means the info column is hidden. Hiding stores the current width first,
        ' and showing restores the last stored width, so a width the user set by dragging survives
        ' a hide and show.
        If colInfo.Width = New System.Windows.GridLength(0) Then
            ' show info
            colInfo.Width = _infoColumnWidth
        Else
            ' store width
            _infoColumnWidth = colInfo.Width
            ' hide info
            colInfo.Width = New System.Windows.GridLength(0)
        End If
    End Sub

#End Region

End Class
