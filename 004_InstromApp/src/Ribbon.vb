Imports System.Windows.Controls

''' <summary>
''' Band of the main window (MainWindow.xaml): a tab host whose tabs hold headed groups of buttons.
''' </summary>
Public Class Ribbon
    Inherits TabControl

    ''' <summary>
    ''' Key of the style (MainWindow.xaml resources) that shows the mode radio buttons as toggle buttons.
    ''' </summary>
    Public Const SmallRadioButtonStyle As String = "Ribbon.SmallRadioButtonStyle"

End Class

''' <summary>
''' One tab of the band.
''' </summary>
Public Class RibbonTab
    Inherits TabItem

End Class

''' <summary>
''' Group of the band: the Header above, the row of buttons (a RibbonGroupSizeDefinition) below.
''' </summary>
Public Class RibbonGroup
    Inherits GroupBox

    Public Property GroupSizeDefinitions As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property

End Class

''' <summary>
''' Lays out the buttons of a group side by side.
''' </summary>
Public Class RibbonGroupSizeDefinition
    Inherits StackPanel

    Public Sub New()
        Orientation = Orientation.Horizontal
    End Sub

End Class
