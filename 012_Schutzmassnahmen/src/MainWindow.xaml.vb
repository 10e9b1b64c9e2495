' Main window of the application. It keeps its own instance in a shared field and, once loaded,
' fits itself to the screen and runs the startup sequence. That sequence initialises clsMain,
' passes resources to the pages, shows the network page, loads input data and initialises
' elements. Only after all of that does it enable updates and run a single system update.
' Exceptions in Init and InitResourcen are reported through SyviNor.AppError.Message instead of
' being rethrown.
Imports System.Windows.Controls
Imports WPFControls

Partial Public Class MainWindow
    ''' <summary>
    ''' Set in the constructor, so it refers to the last MainWindow that was created.
    ''' </summary>
    Public Shared GetInstance As MainWindow

    Public Sub New()
        InitializeComponent()
        GetInstance = Me
    End Sub

    Private Sub MainPage_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Screen.AdjustWindowToScreen(Me)
        Init()
    End Sub
    ''' <summary>
    ''' Order matters: clsMain.UpdateEnabled is set only after input data and page elements exist,
    ''' and the explicit UpdateSystem call then performs the first complete update.
    ''' </summary>
    Private Sub Init()
        Try
            Title = "Schutzmaßnahmen"

            'Allgemeine Klassen initialisieren
            clsMain.Init()

            'Resourcen laden
            InitResourcen(InstromKernel.Anwendung.Resources)

            'Anfangsseite setzen
            ChangePage(clsMain.NetzBildPage)

            'Eingabedaten Laden
            clsMain.Eingabedaten.Init(InstromKernel.Anwendung.Resources)

            'Elemente Initialisieren
            clsMain.NetzBildPage.ElementeInitialisieren()

            'Updates freigeben
            clsMain.UpdateEnabled = True

            'Update ausführen
            clsMain.UpdateSystem()

        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the page shown in appFrame; the previous page object is simply replaced.
    ''' </summary>
    Public Sub ChangePage(ByVal Page As Page)
        appFrame.Content = Page
    End Sub

    ''' <summary>
    ''' Both pages and their InfoLeiste bars, plus the shared KFI.clsEingaben, receive the same
    ''' resource object before any input data is loaded.
    ''' </summary>
    Private Sub InitResourcen(Resourcen As InstromKernel.clsResourcen)
        Try
            clsMain.NetzBildPage.InitResource(Resourcen)
            clsMain.WirkungsbereichPage.InitResource(Resourcen)
            clsMain.NetzBildPage.InfoLeiste.InitResource(Resourcen)
            clsMain.WirkungsbereichPage.InfoLeiste.InitResource(Resourcen)
            KFI.clsEingaben.InitResource(Resourcen)
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub
End Class
