' Loads the window's markup from its component resource at most once per instance and exposes
' EditorCustomControl through a read-only property.
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Netz.Strukturen
Imports Netz
Imports Netz_GUI

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Public ReadOnly Property EditorControl As Netz_GUI.EditorControl
        Get
            Return Me.EditorCustomControl
        End Get
    End Property

    ''' <summary>
    ''' Set before LoadComponent runs, so any later InitializeComponent call returns early instead
    ''' of loading the markup again.
    ''' </summary>
    Private _contentLoaded As Boolean

    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/epINSTROM;component/mainwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
