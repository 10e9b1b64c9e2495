Imports System.ComponentModel

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements INotifyPropertyChanged

End Class
