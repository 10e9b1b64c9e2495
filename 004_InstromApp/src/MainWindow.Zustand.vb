' Keeps the main window's menus, toolbars and info grid in step with the open project and the
' current editor mode. The constructor starts the application and checks registration, ending the
' process if either fails, and DatenVorladen loads protection and cable reference data. Setting
' EditorModus is the central switch: it passes the mode to the editor control, runs Update, raises
' change notifications for the three mode flags and redraws the network. Update derives every
' enabled state from whether a project is open and from the mode. It then rebuilds the dynamic
' tails of the Anlagenplan and Dokumente menus, refreshes ProjectInfo and re-attaches the editor
' event handlers.
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Collections.Specialized
Imports System.Windows.Annotations.Storage
Imports SyviNor
Imports InstromKernel
Imports Verteilerplaene
Imports Netzeditor
Imports Netzeditor.Druckbereiche
Imports Formularwesen
Imports Netz_GUI
Imports Microsoft.Win32
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging

Partial Public Class MainWindow
  Inherits System.Windows.Window
  Implements INotifyPropertyChanged

  ''' <summary>
  ''' Starting width of the info column, 100 device-independent pixels, exposed publicly so it can
  ''' be bound or changed from outside.
  ''' </summary>
  Public _infoColumnWidth As GridLength = New GridLength(100)
  Private _isDragging As Boolean = False
  ''' <summary>
  ''' Rows of the project info grid; SetProjektInfo clears and refills this same instance, so
  ''' bindings to it see the changes through collection notifications.
  ''' </summary>
  Private _projectInfo As New ObservableCollection(Of clsDef.clsGridViewInfoItem)
  Private _undoInfo As New ObservableCollection(Of clsDef.clsGridViewInfoItem)
  Private _editorModus As InstromKernel.EditorModus = InstromKernel.EditorModus.Bearbeiten
  Private _isVerteilerplanModus As Boolean = False

  ''' <summary>
  ''' InitializeComponent must run first because the distribution-plan preinitialisation at the end
  ''' needs the EditorCustomControl it creates. If either startup check fails, End terminates the
  ''' whole process at once.
  ''' </summary>
  Public Sub New()

    InitializeComponent()

    ' Check for an instance of the application to exist
    If Not InstromKernel.Anwendung.Init(dlgInfo.GetInstance) Then
      End

    End If

    'Registrierungscheck
    If Not InstromKernel.Anwendung.CheckRegistrierung(InstromKernel.Anwendung.RegisteredUser,
                                                     InstromKernel.Anwendung.IsValidDemo,
                                                     InstromKernel.Anwendung.IsInvalidDemo,
                                                     InstromKernel.Anwendung.RestDemotage) Then
      End
    End If

    ' Runs only after both the instance check and the registration check have passed.
    Anwendung.LeseBenutzerdaten()

    ' Verteilerpläne vorerst-initialisieren
    VerteilerplanManager.Instance.Preinitialize(EditorCustomControl)

  End Sub

  ''' <summary>
  ''' Loads protection data first and ends the process if that fails, so cable data is never loaded
  ''' without it. The cable data is read with the database paths, group file and credentials held by
  ''' Anwendung.
  ''' </summary>
  Public Sub DatenVorladen()


    If Not Schutz.clsSchutzService.GetInstanz.Init(Anwendung.Land_SchutzDB,
                                                InstromKernel.Anwendung.Sicherungstypen,
                                                True) Then

      End

    End If

    'Kabeldaten Laden
    Kabel.KabelReferenz.Laden(Anwendung.KabelDatenbank,
                                  Anwendung.Gruppendatei,
                                  Anwendung.Benutzer, Anwendung.Passwort, Anwendung.Land_KabelDB)

  End Sub

  ''' <summary>
  ''' The title always starts with the application name and the translated word; the project file
  ''' name is added only when a project is open.
  ''' </summary>
  Private Sub SetWindowTitel()
    ' Titel vom Hauptfenster automatisch mit Informationen aus dem Projekt fülllen
    Me.Title = Anwendung.ApplicationName & " " & Anwendung.Translate("Anlagenplanung")


    'Windowtitel
    If Not _projektVerwaltung Is Nothing AndAlso clsProjekt.IsOpen Then
      'Titelleiste veranpassen
      Dim s As String = _projektVerwaltung.ProjektDateiname.Substring(_projektVerwaltung.ProjektDateiname.LastIndexOf("\") + 1)
      ' Keeps the part after the last backslash and drops its last four characters, e.g.
      ' "C:\Daten\Werk1.mdb" gives "Werk1".
      s = s.Substring(0, s.Length - 4 )
      ' Five spaces separate the fixed part from the file name, e.g. "<ApplicationName>
      ' Anlagenplanung     Werk1".
      Me.Title = Me.Title + "     " + s
    End If
  End Sub

  ''' <summary>
  ''' Assigning the value it already holds does nothing, so no redraw or notifications are
  ''' triggered.
  ''' </summary>
  Public Property EditorModus As InstromKernel.EditorModus
    Get
      Return _editorModus
    End Get
    Set(value As InstromKernel.EditorModus)
      If value <> _editorModus Then
        ' Entering Bearbeiten while a distribution-plan window is open throws before any state
        ' changes, so the mode stays as it was.
        If value = InstromKernel.EditorModus.Bearbeiten AndAlso VerteilerplanManager.Instance.IsFensterOffen Then
          Throw New ArgumentException("Der Edit-Modus darf nicht aktiviert werden, wenn ein Verteilerplan-Fenster geöffnet ist.")
        End If
        ' The field is stored before anything else runs, because IsModusVerteiler, Update and
        ' SetProjektInfo all read the mode through the getter.
        _editorModus = value
        EditorCustomControl.EditorModus = value
        ' The consistency check runs only when entering Verteiler mode after distribution plans
        ' were changed. Resetting ChangedVP afterwards keeps the check from repeating until the
        ' next change.
        If VerteilerplanManager.Instance.IsInited AndAlso CType(EditorControl.Net.NetzBefehle, clsNetzBearbeiten).ChangedVP AndAlso _editorModus = InstromKernel.EditorModus.Verteiler Then
          VerteilerplanManager.Instance.PruefeKonsistenz(True, True)
          CType(EditorControl.Net.NetzBefehle, clsNetzBearbeiten).ChangedVP = False
        End If
        ' Update must follow the mode change so that menu enabling and the info grid reflect the
        ' new mode, e.g. the Verteilerplan menu becomes enabled only in Verteiler mode.
        Update()
        NotifyPropertyChanged("IsModusBearbeiten")
        NotifyPropertyChanged("IsModusVerteiler")
        NotifyPropertyChanged("IsModusDrucken")
        NotifyPropertyChanged("EditorModus")
        ' Distribution plans are drawn only in Verteiler mode; the redraw on the next line applies
        ' this option.
        clsNetzZeichnen.AusgabeOptionen.DrawVerteilerplaene = IsModusVerteiler
        EditorCustomControl.NetzZeichnen()
      End If
    End Set
  End Property

  Public ReadOnly Property EditorControl As Netz_GUI.EditorControl
    Get
      Return EditorCustomControl
    End Get
  End Property

  Public Property ProjectInfo As ObservableCollection(Of clsDef.clsGridViewInfoItem)
    Get
      Return _projectInfo
    End Get
    Set(value As ObservableCollection(Of clsDef.clsGridViewInfoItem))
      _projectInfo = value
    End Set
  End Property

  Public Property UndoInfo As ObservableCollection(Of clsDef.clsGridViewInfoItem)
    Get
      Return _undoInfo
    End Get
    Set(value As ObservableCollection(Of clsDef.clsGridViewInfoItem))
      _undoInfo = value
    End Set
  End Property

  Public Property ObjectInfo As ObservableCollection(Of clsDef.clsGridViewInfoItem)
    Get
      Return EditorCustomControl.ObjectInfo
    End Get
    Set(value As ObservableCollection(Of clsDef.clsGridViewInfoItem))
      EditorCustomControl.ObjectInfo = value
    End Set
  End Property

  ''' <summary>
  ''' The assigned Boolean is never read: any assignment switches to Bearbeiten, so the three flags
  ''' act like a radio group for bindings. The two setters below work the same way.
  ''' </summary>
  Public Property IsModusBearbeiten As Boolean
    Get
      Return EditorModus = InstromKernel.EditorModus.Bearbeiten
    End Get
    Set(value As Boolean)
      If EditorModus <> InstromKernel.EditorModus.Bearbeiten Then
        EditorModus = InstromKernel.EditorModus.Bearbeiten
      End If
    End Set
  End Property

  ''' <summary>
  ''' False both when the list of files is Nothing and when it is empty.
  ''' </summary>
  Public ReadOnly Property IsProjektListe As Boolean
    Get
      Dim files As StringCollection = ProjektListe.Files
      Return files IsNot Nothing AndAlso files.Count > 0
    End Get
  End Property

  Public Property IsModusVerteiler As Boolean
    Get
      Return EditorModus = InstromKernel.EditorModus.Verteiler
    End Get
    Set(value As Boolean)
      If EditorModus <> InstromKernel.EditorModus.Verteiler Then
        EditorModus = InstromKernel.EditorModus.Verteiler
      End If
    End Set
  End Property

  Public Property IsModusDrucken As Boolean
    Get
      Return EditorModus = InstromKernel.EditorModus.Drucken
    End Get
    Set(value As Boolean)
      If EditorModus <> InstromKernel.EditorModus.Drucken Then
        EditorModus = InstromKernel.EditorModus.Drucken
      End If
    End Set
  End Property

  Public ReadOnly Property IstProjektGeladen As Boolean
    Get
      Return _projektVerwaltung IsNot Nothing AndAlso clsProjekt.IsOpen
    End Get
  End Property

  ''' <summary>
  ''' Creates the parameter object on first access and returns the same instance afterwards.
  ''' </summary>
  Private ReadOnly Property pruefParameter As clsPruefParam
    Get
      If _pruefParameter Is Nothing Then
        _pruefParameter = New clsPruefParam()
      End If
      Return _pruefParameter
    End Get
  End Property

  Private Property MenuInfoBestellscheinDrucken As Object

  ''' <summary>
  ''' Every enabled state comes from geladen, computed once at the start, and in some cases from the
  ''' current mode, so this must be called again after opening or closing a project and after a mode
  ''' change.
  ''' </summary>
  Public Sub Update()
    Dim geladen As Boolean = IstProjektGeladen
    MenuProjektProjektdaten.IsEnabled = geladen
    MenuProjektSpeichern.IsEnabled = geladen
    ToolbarDragAndDrop.IsEnabled = geladen
    MenuAnlagenplan.IsEnabled = geladen AndAlso IsModusBearbeiten
    MenuAnlagenplanVerwaltung.IsEnabled = geladen
    MenuAnlagenplanNeu.IsEnabled = geladen
    MenuAnlagenplanSpeichern.IsEnabled = geladen
    MenuAnlagenplanSpeichernUnter.IsEnabled = geladen
    MenuAnlagenplanImport.IsEnabled = geladen
    MenuAnlagenplanInfo.IsEnabled = geladen
    MenuAnlagenplanStueckliste.IsEnabled = geladen
    MenuVerteilerplan.IsEnabled = geladen AndAlso IsModusVerteiler
    ' Both plan buttons also need a selected distribution plan; StromlaufplanButton copies this
    ' result.
    AufbauplanButton.IsEnabled = geladen AndAlso IsModusVerteiler AndAlso VerteilerplanManager.Instance.SelectedPlan IsNot Nothing
    StromlaufplanButton.IsEnabled = AufbauplanButton.IsEnabled
    MenuAnlagenplanPruefungsparameter.IsEnabled = geladen
    VerwaltungOeffnenMenuButton.IsEnabled = geladen
    RueckgaenigMenuButton.IsEnabled = geladen AndAlso IsModusBearbeiten
    ' The undo and redo commands are taken from the current network's command object, so buttons
    ' and menu entries follow whichever network is loaded.
    RueckgaenigMenuButton.Command = _projektVerwaltung.Netz.NetzBefehle.Rueckgaengig
    WiederholenMenuButton.IsEnabled = geladen AndAlso IsModusBearbeiten
    WiederholenMenuButton.Command = _projektVerwaltung.Netz.NetzBefehle.Wiederholen
    MenuBearbeiten.IsEnabled = geladen
    MenuBearbeitenRueckgaengig.Command = _projektVerwaltung.Netz.NetzBefehle.Rueckgaengig
    MenuBearbeitenWiederholen.IsEnabled = geladen
    MenuBearbeitenWiederholen.Command = _projektVerwaltung.Netz.NetzBefehle.Wiederholen
    MenuZoom.IsEnabled = geladen
    MenuDokumente.IsEnabled = geladen
    MenuDokumenteGesamteAnlage.IsEnabled = geladen
    MenuDokumenteAktiverBereich.IsEnabled = geladen AndAlso EditorModus = InstromKernel.EditorModus.Drucken AndAlso EditorCustomControl.Net.Druckbereiche.SelectedDruckbereich IsNot Nothing
    MenuDokumenteAlleBereiche.IsEnabled = geladen AndAlso EditorModus = InstromKernel.EditorModus.Drucken AndAlso EditorCustomControl.Net.Druckbereiche.Druckbereiche.Count > 0
    MenuProjektExport.IsEnabled = geladen
    PruefenMenuButton.IsEnabled = geladen
    BerechnenMenuButton.IsEnabled = geladen
    SpannungseinstellungMenuButton.IsEnabled = geladen
    BMKGenerierenButton.IsEnabled = geladen
    BMKPruefenButton.IsEnabled = geladen
    SpeichernMenuButton.IsEnabled = geladen
    VerteilerplanManager.Instance.Befehle.RefreshCommands()

    ' Removes every item at or after the static count, from the end backwards so indices stay
    ' valid. Example: with a static count of 5 and 8 items, indices 7, 6 and 5 are removed. This
    ' has to happen before the rebuild below, or entries would be duplicated.
    If MenuAnlagenplan.Items.Count > _menuAnlageplanungStaticMenuItemCount - 1 Then
      For i As Integer = MenuAnlagenplan.Items.Count - 1 To _menuAnlageplanungStaticMenuItemCount Step -1
        MenuAnlagenplan.Items.RemoveAt(i)
      Next
    End If

    If MenuDokumente.Items.Count > _menuDokumenteStaticMenuItemCount - 1 Then
      For i As Integer = MenuDokumente.Items.Count - 1 To _menuDokumenteStaticMenuItemCount Step -1
        MenuDokumente.Items.RemoveAt(i)
      Next
    End If

    ' The lists are only rebuilt when a project is open; the areas list is added only in Drucken
    ' mode.
    If geladen Then
      UpdateAnlagenListe()
      StatusBearbeitenPruefenBerechnen()
      If EditorModus = InstromKernel.EditorModus.Drucken Then
        UpdateBereicheListe()
      End If
    End If

    If geladen Then
      ' The network's Gewerbe flag is copied from the plant before the Gewerbe-only buttons are
      ' updated.
      _projektVerwaltung.Netz.IstGewerbebau = _projektVerwaltung.Projekt.Anlage.Gewerbe
      UpdateGewerbemodus()
    End If

    ' Runs whether or not a project is loaded, so the grid shows empty rows once the project is
    ' closed.
    SetProjektInfo()

    If geladen Then
      ' Each handler is removed before it is added so repeated Update calls leave exactly one
      ' subscription instead of stacking them.
      Try
        RemoveHandler EditorCustomControl.Net.NetzBefehle.EditiermodusAktivieren, AddressOf OnEditiermodusAktivieren
      Catch ex As Exception
      End Try
      AddHandler EditorCustomControl.Net.NetzBefehle.EditiermodusAktivieren, AddressOf OnEditiermodusAktivieren

      Try
        RemoveHandler EditorCustomControl.Net.NetzBefehle.ObjektMarkiert, AddressOf SelectedItemChangedEditMode
      Catch ex As Exception
      End Try
      AddHandler EditorCustomControl.Net.NetzBefehle.ObjektMarkiert, AddressOf SelectedItemChangedEditMode

      Try
        RemoveHandler EditorCustomControl.Net.NetzBefehle.UndoInfo, AddressOf UndoInfo_Changed
      Catch ex As Exception
      End Try
      Try
        AddHandler EditorCustomControl.Net.NetzBefehle.UndoInfo, AddressOf UndoInfo_Changed
      Catch ex As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Mirrors the network's button status into the two toggle buttons and the two toolbars. In
  ''' Verteiler mode both toolbars are hidden and the toggles keep their state; any other status
  ''' changes nothing.
  ''' </summary>
  Private Sub StatusBearbeitenPruefenBerechnen()
    If EditorControl.EditorModus <> InstromKernel.EditorModus.Verteiler Then
      Select Case EditorCustomControl.Net.ButtonStatus
        Case clsDef.enmButtonStatus.Bearbeiten
          PruefenMenuButton.IsChecked = False
          BerechnenMenuButton.IsChecked = False
          ToolBarPruefen.Visibility = Visibility.Collapsed
          ToolBarRechnen.Visibility = Visibility.Collapsed
        Case clsDef.enmButtonStatus.Pruefung
          PruefenMenuButton.IsChecked = True
          BerechnenMenuButton.IsChecked = False
          ToolBarPruefen.Visibility = Visibility.Visible
          ToolBarRechnen.Visibility = Visibility.Collapsed
        Case clsDef.enmButtonStatus.Berechnung
          PruefenMenuButton.IsChecked = False
          BerechnenMenuButton.IsChecked = True
          ToolBarPruefen.Visibility = Visibility.Collapsed
          ToolBarRechnen.Visibility = Visibility.Visible
      End Select
    Else
      ToolBarPruefen.Visibility = Visibility.Collapsed
      ToolBarRechnen.Visibility = Visibility.Collapsed
    End If
  End Sub

  ''' <summary>
  ''' Appends after the static items a separator, the delete entry for the active area, another
  ''' separator and then one checkable entry per print area. Nothing is added when the network has
  ''' no areas.
  ''' </summary>
  Private Sub UpdateBereicheListe()
    Dim bereiche As IList(Of Druckbereich) = _projektVerwaltung.Netz.Druckbereiche.Druckbereiche
    If bereiche.Count > 0 Then
      MenuDokumente.Items.Add(New Separator())
      Dim item As New MenuItem()
      item.Header = "aktiven Bereich löschen"
      item.InputGestureText = Anwendung.Translate("Entf")
      item.Command = _projektVerwaltung.Netz.Druckbereiche.cmdLoeschen
      MenuDokumente.Items.Add(item)
      MenuDokumente.Items.Add(New Separator())
      For i As Integer = 0 To bereiche.Count - 1
        With bereiche(i)
          item = New MenuItem()
          item.Header = .Name
          ' The command's Index is the loop position, so it matches the area's position in the
          ' Druckbereiche list at build time.
          item.Command = New ContextMenuDokumente.CommandDruckBereichAktivieren() With {.Index = i, .Netz = _projektVerwaltung.Netz}
          item.Tag = bereiche(i)
          item.IsCheckable = True
          item.IsChecked = .IsSelected
          ' Each entry is tinted with its area's own background colour so it can be matched to the
          ' drawing.
          item.Background = New SolidColorBrush(.HintergrundFarbe)
          MenuDokumente.Items.Add(item)
        End With
      Next
    End If
  End Sub

  ''' <summary>
  ''' Lists the plants in the order AnlagenNachBezeichnung returns, each with the plant in Tag for
  ''' the click handler that loads it.
  ''' </summary>
  Private Sub UpdateAnlagenListe()
    Dim anlagen As List(Of clsAnlage) = _projektVerwaltung.AnlagenNachBezeichnung
    If anlagen.Count > 0 Then
      MenuAnlagenplan.Items.Add(New Separator())
      For Each anlage As clsAnlage In anlagen
        Dim item As New MenuItem()
        item.Header = anlage.Bezeichnung
        item.Tag = anlage
        AddHandler item.Click, AddressOf MenuAnlagenplan_AnlageLaden_Click
        item.IsCheckable = True
        ' The plant whose ProjektID equals the open project's ID is shown checked.
        If anlage.ProjektID = _projektVerwaltung.Projekt.ProjektID Then
          item.IsChecked = True
        Else
          item.IsChecked = False
        End If
        MenuAnlagenplan.Items.Add(item)
      Next
    End If
  End Sub

  ''' <summary>
  ''' The breaker, motor-protection and site-distributor buttons are shown only for Gewerbe plants.
  ''' SetProjektInfo then runs again so the Anlagentyp row matches.
  ''' </summary>
  Private Sub UpdateGewerbemodus()
    If _projektVerwaltung IsNot Nothing Then
      If _projektVerwaltung.Projekt.Anlage.Gewerbe Then
        LeistungsschalterButton.Visibility = Visibility.Visible
        MotorschutzschalterButton.Visibility = Visibility.Visible
        BaumstromverteilerButton.Visibility = Visibility.Visible
        MenuAnlagenplanGewerbe.IsChecked = True
      Else
        LeistungsschalterButton.Visibility = Visibility.Collapsed
        MotorschutzschalterButton.Visibility = Visibility.Collapsed
        BaumstromverteilerButton.Visibility = Visibility.Collapsed
        MenuAnlagenplanGewerbe.IsChecked = False
      End If
      SetProjektInfo()
    End If
  End Sub

  ''' <summary>
  ''' A loaded project gives six rows; in Verteiler mode a seventh names the selected plan, or shows
  ''' "----" if there is none.
  ''' </summary>
  Private Sub SetProjektInfo()
    ProjectInfo.Clear()
    If IstProjektGeladen Then
      Dim anlage As clsAnlage = _projektVerwaltung.Projekt.Anlage
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Projektname"), _projektVerwaltung.Deckblatt.Projektname))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Projektnummer"), _projektVerwaltung.Deckblatt.Projektnummer))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Installationsort"), _projektVerwaltung.Deckblatt.Installationsort))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Anlagenbez."), anlage.Bezeichnung))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Bearbeiter"), anlage.Anwender))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Anlagentyp"), CStr(IIf(anlage.Gewerbe, Anwendung.Translate("Gewerbebau"), Anwendung.Translate("Wohnungsbau")))))
      If EditorModus = InstromKernel.EditorModus.Verteiler Then
        With VerteilerplanManager.Instance
          ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Akt. Verteilerplan"), If(.SelectedPlan IsNot Nothing, .SelectedPlan.Bezeichnung, "----")))
        End With
      End If
    Else
      ' Without a project, the same six labels are shown with empty values so the grid keeps its
      ' layout.
      ProjectInfo.Clear()
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Projektname"), ""))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Projektnummer"), ""))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Installationsort"), ""))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Anlagenbez."), ""))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Bearbeiter"), ""))
      ProjectInfo.Add(New clsDef.clsGridViewInfoItem(Anwendung.Translate("Anlagentyp"), ""))
    End If
  End Sub

  ''' <summary>
  ''' Only auto-sized columns, those whose width is NaN, are changed. Setting a width of 1 and then
  ''' NaN again makes WPF measure them afresh against their current content; columns with a fixed
  ''' width are left unchanged.
  ''' </summary>
  Private Shared Sub AutoResizeGridViewColumns(view As GridView)
    If view IsNot Nothing AndAlso view.Columns.Count >= 1 Then
      For Each column As GridViewColumn In view.Columns
        If Double.IsNaN(column.Width) Then
          column.Width = 1
          column.Width = Double.NaN
        End If
      Next
    End If
  End Sub

End Class
