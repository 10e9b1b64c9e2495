Imports System.Windows.Controls
Imports WPFControls
Imports InstromKernel

''' <summary>
''' Tool window of the voltage-drop calculation; 004 opens it from the Extras menu.
''' </summary>
Partial Public Class MainWindow
    ''' <summary>
    ''' Set in the constructor. Dialogs take it as owner; a second window replaces the first.
    ''' </summary>
    Public Shared GetInstance As MainWindow

    Public Sub New()
        InitializeComponent()
        GetInstance = Me
    End Sub

    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Screen.AdjustWindowToScreen(Me)
        Init()
    End Sub

    ''' <summary>
    ''' clsMain builds the page and the input data; the elements are bound to the data before
    ''' updates are enabled, then one full calculation runs.
    ''' </summary>
    Private Sub Init()
        Try
            Title = "Spannungsfall"

            clsMain.Init()

            clsMain.Netzbild.InitResource(Anwendung.Resources)
            clsEingaben.InitResource(Anwendung.Resources)

            ChangePage(clsMain.Netzbild)

            clsMain.Eingabedaten.Init(Anwendung.Resources)

            clsMain.Netzbild.ElementeInitialisieren()

            clsMain.UpdateEnabled = True

            clsMain.UpdateSystem()
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public Sub ChangePage(ByVal Page As Page)
        appFrame.Content = Page
    End Sub
End Class
