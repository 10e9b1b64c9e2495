Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Netz_GUI


Partial Public Class MainWindow
  Inherits System.Windows.Window
  Implements INotifyPropertyChanged


#Region "Steuerelemente"

  ' Menü Projekt

  ' Menü Anlagenplan

  ' Menü Verteilerplan

  ' Menü Bearbeiten

  ' Menü Dokumente

  ' Menü Extras

  ' Menü Programmeinstellungen

  ' Menü Zoom

  ' Menü Info

  ' Inhalt

  ' ToolBar

  ' ToolBar Prüfung

  ' ToolBar Berechnung

  ' ToolBar Drag and Drop

  ' ToolBar Verteiler

  ' Editor

  ' InfoBar

  ' Drag and Drop

#End Region  'Steuerelemente


End Class
