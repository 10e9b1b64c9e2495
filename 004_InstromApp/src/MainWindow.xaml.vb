' Declares the main window's own state, which the other parts of this partial class share: the
' project management object, a rectangle, three counts of static menu entries, test parameters and
' an online updater. The window implements INotifyPropertyChanged, so WPF bindings on it can
' refresh when that event is raised. Because the updater is declared WithEvents, handlers
' elsewhere in the class can subscribe with Handles clauses. The Controls region below is switched
' off by its #If condition and adds no members to the build.
Imports System.Collections.ObjectModel
Imports Netz_GUI
Imports InstromKernel
Imports Netzeditor
Imports System.ComponentModel
Imports Netzeditor.clsSchalter
Imports System.Windows.Media.Animation
Imports SyviNor
Imports Schutzmassnahmen
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits Window
    Implements INotifyPropertyChanged

#Region "Properties"

    ''' <summary>
    ''' Being Public, this field can be read and replaced by any code holding the window. Like every
    ''' field without an initializer, it starts as Nothing, so reading a member through it before
    ''' assignment throws a NullReferenceException.
    ''' </summary>
    Public _projektVerwaltung As clsProjektverwaltung

    ''' <summary>
    ''' The full qualification pins this to the WPF shape type, whatever other imported namespaces
    ''' declare a Rectangle. It is Nothing until assigned.
    ''' </summary>
    Private _operantRect As System.Windows.Shapes.Rectangle

    Private _menuAnlageplanungStaticMenuItemCount As Integer 'Anzahl der statischen Menüeinträge im Anlagenmenü
    ''' <summary>
    ''' Same kind of count as the one above, here for the MenuDokumente menu; as an Integer field it
    ''' is 0 until it is set.
    ''' </summary>
    Private _menuDokumenteStaticMenuItemCount As Integer
    ''' <summary>
    ''' Count for the MenuVerteilerplan menu, kept the same way as the two above and also 0 until
    ''' set.
    ''' </summary>
    Private _menuVerteilerplanStaticMenuItemCount As Integer

    'Flags

    Private _pruefParameter As clsPruefParam

    ''' <summary>
    ''' With WithEvents, methods marked Handles _updater.SomeEvent are wired automatically.
    ''' Assigning a new instance moves those handlers to it, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents _updater As OnlineUpdater

#End Region

#Region "Geerbte Methoden"

    ''' <summary>
    ''' RaiseEvent on this event does nothing when nothing has subscribed. Passing the changed
    ''' property's name in the event args tells a WPF binding which value to read again.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Controls"
    ' Hand copy of the fields the XAML compiler generates from MainWindow.xaml; out of the build.
#If False Then

    ''' <summary>
    ''' The compiler skips every line up to #End If because the condition is the constant False.
    ''' Editing these declarations therefore changes nothing, and switching the block on would
    ''' declare each name a second time beside the generated fields.
    ''' </summary>
    Friend WithEvents MenuProjekt As MenuItem
    Friend WithEvents MenuProjektNeu As MenuItem
    Friend WithEvents MenuProjektOeffnen As MenuItem
    Friend WithEvents MenuProjektSpeichern As MenuItem
    Friend WithEvents MenuProjektExport As MenuItem
    Friend WithEvents MenuProjektExportMeBeDo As MenuItem
    Friend WithEvents MenuProjektExportDDS As MenuItem
    Friend WithEvents MenuProjektExportGMC As MenuItem
    Friend WithEvents MenuProjektExportSonel As MenuItem
    Friend WithEvents MenuProjektImport As MenuItem
    Friend WithEvents MenuProjektImportMeBeDo As MenuItem
    Friend WithEvents MenuProjektImportDDS As MenuItem
    Friend WithEvents MenuProjektImportGMC As MenuItem
    Friend WithEvents MenuProjektProjektdaten As MenuItem
    Friend WithEvents MenuProjektliste As MenuItem
    Friend WithEvents MenuProjektBeenden As MenuItem
    ''' <summary>
    ''' The next fields cover the plant plan menu and its entries; the counts of static entries kept
    ''' above refer to menus of this kind.
    ''' </summary>
    Friend WithEvents MenuAnlagenplan As MenuItem
    Friend WithEvents MenuAnlagenplanNeu As MenuItem
    Friend WithEvents MenuAnlagenplanSpeichern As MenuItem
    Friend WithEvents MenuAnlagenplanSpeichernUnter As MenuItem
    Friend WithEvents MenuAnlagenplanImport As MenuItem
    Friend WithEvents MenuAnlagenplanPruefungsparameter As MenuItem
    Friend WithEvents MenuAnlagenplanInfo As MenuItem
    Friend WithEvents MenuAnlagenplanStueckliste As MenuItem
    Friend WithEvents MenuAnlagenplanVerwaltung As MenuItem
    Friend WithEvents MenuAnlagenplanGewerbe As MenuItem
    Friend WithEvents MenuVerteilerplan As MenuItem
    Friend WithEvents MenuVerteilerplanNeu As MenuItem
    Friend WithEvents MenuVerteilerplanVerwaltung As MenuItem
    Friend WithEvents MenuBearbeiten As MenuItem
    Friend WithEvents MenuBearbeitenRueckgaengig As MenuItem
    Friend WithEvents MenuBearbeitenWiederholen As MenuItem
    Friend WithEvents MenuDokumente As MenuItem
    Friend WithEvents MenuDokumenteGesamteAnlage As MenuItem
    Friend WithEvents MenuDokumenteAktiverBereich As MenuItem
    Friend WithEvents MenuDokumenteAlleBereiche As MenuItem
    Friend WithEvents MenuExtras As MenuItem
    Friend WithEvents MenuExtrasStrombelastbarkeit As MenuItem
    Friend WithEvents MenuExtrasSchutzmassnahmen As MenuItem
    Friend WithEvents MenuExtrasSpannungsfall As MenuItem
    Friend WithEvents MenuEinstellungen As MenuItem
    Friend WithEvents MenuZoom As MenuItem
    Friend WithEvents MenuZoomFenstergroesse As MenuItem
    Friend WithEvents MenuZoomFensterbreite As MenuItem
    Friend WithEvents MenuZoomFensterhoehe As MenuItem
    Friend WithEvents MenuZoomVergroessern As MenuItem
    Friend WithEvents MenuZoomVerkleinern As MenuItem
    ''' <summary>
    ''' Fixed zoom steps from 50 to 300 follow the relative zoom-in, zoom-out and fit-to-window
    ''' entries above.
    ''' </summary>
    Friend WithEvents MenuZoom50 As MenuItem
    Friend WithEvents MenuZoom75 As MenuItem
    Friend WithEvents MenuZoom100 As MenuItem
    Friend WithEvents MenuZoom150 As MenuItem
    Friend WithEvents MenuZoom200 As MenuItem
    Friend WithEvents MenuZoom300 As MenuItem
    Friend WithEvents MenuInfo As MenuItem
    Friend WithEvents MenuInfoHandbuch As MenuItem
    Friend WithEvents MenuInfoHilfe As MenuItem
    Friend WithEvents MenuInfoProduktregistrierung As MenuItem
    Friend WithEvents MenuInfoUeber As MenuItem
    Friend WithEvents MenuInfoInternet As MenuItem
    Friend WithEvents MenuInfoUpdate As MenuItem
    ''' <summary>
    ''' A separator and a menu entry are declared as a pair, so showing or hiding one usually goes
    ''' with the other.
    ''' </summary>
    Friend WithEvents SeparatorSaveresources As Separator
    Friend WithEvents MenuSaveResources As MenuItem
    Friend WithEvents ContentGrid As Grid
    ''' <summary>
    ''' colInfo is the grid column that GridSplitterInfo, further down, resizes by dragging,
    ''' together with its neighbouring column.
    ''' </summary>
    Friend WithEvents colInfo As ColumnDefinition
    Friend WithEvents NeuMenuButton As Button
    Friend WithEvents Image1 As Image
    Friend WithEvents ProjektOeffnenMenuButton As Button
    Friend WithEvents VerwaltungOeffnenMenuButton As Button
    Friend WithEvents SpeichernMenuButton As Button
    Friend WithEvents Image2 As Image
    ''' <summary>
    ''' A ToggleButton's IsChecked is a Nullable(Of Boolean); it only takes the Nothing state when
    ''' IsThreeState is set.
    ''' </summary>
    Friend WithEvents InfoButton As ToggleButton
    ''' <summary>
    ''' Radio buttons that share a parent or a GroupName uncheck each other, so at most one of these
    ''' three mode buttons is checked at a time.
    ''' </summary>
    Friend WithEvents ModusEditButton As RadioButton
    Friend WithEvents ModusVerteilerButton As RadioButton
    Friend WithEvents ModusBereicheButton As RadioButton
    Friend WithEvents RueckgaenigMenuButton As Button
    Friend WithEvents WiederholenMenuButton As Button
    Friend WithEvents SpannungseinstellungMenuButton As Button
    Friend WithEvents BMKGenerierenButton As Button
    Friend WithEvents BMKPruefenButton As Button
    Friend WithEvents PruefenMenuButton As ToggleButton
    Friend WithEvents Image3 As Image
    Friend WithEvents BerechnenMenuButton As ToggleButton
    Friend WithEvents ToolBarPruefen As ToolBar
    Friend WithEvents SpannungsfallMenuButton As ToggleButton
    Friend WithEvents StrombegrenzungMenuButton As ToggleButton
    Friend WithEvents MinKurzschlussstromButton As ToggleButton
    Friend WithEvents MaxKurzschlussstromButton As ToggleButton
    Friend WithEvents AbschaltzeitButton As ToggleButton
    Friend WithEvents ToolBarRechnen As ToolBar
    Friend WithEvents SpannungAnzeigenMenuButton As ToggleButton
    Friend WithEvents StroemeAnzeigenMenuButton As ToggleButton
    Friend WithEvents WirkleistungenAnzeigenMenuButton As ToggleButton
    Friend WithEvents BlindleistungenAnzeigenMenuButton As ToggleButton
    Friend WithEvents DeltaUMenuButton As ToggleButton
    ''' <summary>
    ''' Unlike ToolBarPruefen and ToolBarRechnen, this is a ToolBarTray, which hosts and arranges
    ''' toolbars rather than items directly.
    ''' </summary>
    Friend WithEvents ToolbarDragAndDrop As ToolBarTray
    Friend WithEvents AbgangButton As Button
    Friend WithEvents ZweigButton As Button
    Friend WithEvents VerbraucherButton As Button
    Friend WithEvents BaumstromverteilerButton As Button
    Friend WithEvents ZaehlerButton As Button
    Friend WithEvents HAKButton As Button
    Friend WithEvents SchmelzeinsatzButton As Button
    Friend WithEvents FehlerstromschutzschalterButton As Button
    Friend WithEvents SicherungslasttrennerButton As Button
    Friend WithEvents KombinierterFILSButton As Button
    Friend WithEvents SelektiverHauptleitungsschutzButton As Button
    Friend WithEvents SchalterButton As Button
    Friend WithEvents LeistungsschalterButton As Button
    Friend WithEvents LeistungsschutzschalterButton As Button
    Friend WithEvents MotorschutzschalterButton As Button
    Friend WithEvents KommentarButton As Button
    Friend WithEvents KlemmeButton As Button
    Friend WithEvents VerlaengerungButton As Button
    Friend WithEvents AufbauplanButton As Button
    Friend WithEvents StromlaufplanButton As Button
    Friend WithEvents VerteilerAddButton As Button
    Friend WithEvents VerteilerRemoveButton As Button
    Friend WithEvents VerteilerUmgebungButton As Button
    ''' <summary>
    ''' EditorControl comes from the imported editor libraries rather than from WPF itself.
    ''' </summary>
    Friend WithEvents EditorCustomControl As EditorControl
    Friend WithEvents GridSplitterInfo As GridSplitter
    Friend WithEvents GridInfo As Grid
    Friend WithEvents ScrollViewerInfoBar As ScrollViewer
    Friend WithEvents StackPanelInfoBar As StackPanel
    Friend WithEvents GroupboxProjektdaten As GroupBox
    ''' <summary>
    ''' GridViewColumn fields belong to a ListView, which shows them as the columns of its GridView;
    ''' the same pattern repeats for the object and undo groups below.
    ''' </summary>
    Friend WithEvents GridViewProjektInfo As ListView
    Friend WithEvents GridViewProjektInfoColumn1 As GridViewColumn
    Friend WithEvents GridViewProjektInfoColumn2 As GridViewColumn
    Friend WithEvents GroupBoxObjektdaten As GroupBox
    Friend WithEvents GridViewObjectInfo As ListView
    Friend WithEvents GridViewObjectInfoColumn1 As GridViewColumn
    Friend WithEvents GridViewObjectInfoColumn2 As GridViewColumn
    Friend WithEvents GroupBoxUndo As GroupBox
    Friend WithEvents GridViewUndoInfo As ListView
    Friend WithEvents GridViewUndoInfoColumn1 As GridViewColumn
    Friend WithEvents GridViewUndoInfoColumn2 As GridViewColumn
    Friend WithEvents DragCanvas As Canvas
    ''' <summary>
    ''' A ScaleTransform multiplies drawn size by ScaleX and ScaleY, where 1 leaves size unchanged.
    ''' For example, with both set to 1.5, a 100 by 40 shape on DragCanvas is drawn 150 by 60.
    ''' </summary>
    Friend WithEvents DragCanvasScale As ScaleTransform
#End If

#End Region

End Class
