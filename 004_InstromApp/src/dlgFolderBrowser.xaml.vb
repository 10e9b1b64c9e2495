Imports System.IO
Imports System.Windows
Imports InstromKernel

''' <summary>
''' Folder picker. After ShowDialog returns True, Path holds the selected folder.
''' </summary>
Public Class dlgFolderBrowser

   
    ''' <summary>
    ''' The window title doubles as the result. It is set on every folder selection.
    ''' </summary>
    Shadows ReadOnly Property Path As String
        Get
            Return Me.Title
        End Get
    End Property


    Private _InitFolder As String


    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' DialogResult can only be set on a window opened with ShowDialog.
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' DialogResult stays unset, so ShowDialog returns False.
        Me.Close()
    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        'Schaltflächen übersetzen 
        Button_OK.Content = Anwendung.Translate("Ok")
        Button_Cancel.Content = Anwendung.Translate("Abbrechen")
        ' OK-Button deaktivieren
        Button_OK.IsEnabled = False
        ' Laufwerke einlesen
        Me.cmbDrives.ItemsSource = DriveInfo.GetDrives
        ' Counts the drives before the first fixed one, e.g. A (removable), C (fixed) gives 1.
        ' Without a fixed drive nothing is selected and the tree stays empty.
        Dim IndexDrive As Integer
        For Each Laufwerk As DriveInfo In DriveInfo.GetDrives()
            If Laufwerk.DriveType = DriveType.Fixed Then
                ' Setting the index raises cmbDrives_SelectionChanged, which fills the tree.
                Me.cmbDrives.SelectedIndex = IndexDrive
                Exit For
            Else
                IndexDrive += 1
            End If

        Next

    End Sub


    ''' <summary>
    ''' wird aufgerufen, wenn ein TreeView Item die Expanded Event erhält
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tvFolders_Item_Expandet(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim item As Controls.TreeViewItem = CType(e.OriginalSource, Controls.TreeViewItem)
        ' The "*" placeholder items have string headers and are skipped.
        If TypeOf (item.Header) Is DirectoryInfo Then
            Dim CurFolder As DirectoryInfo = CType(item.Header, DirectoryInfo)
            ' TreeView leeren
            item.Items.Clear()
            Try
                For Each directory As DirectoryInfo In CurFolder.GetDirectories()
                    ' Hidden, system and reparse-point folders are left out.
                    If (directory.Attributes And FileAttributes.Hidden) = 0 And _
                    (directory.Attributes And (FileAttributes.System Or FileAttributes.ReparsePoint)) = 0 Then
                        Dim SubFolderNode As New Controls.TreeViewItem
                        SubFolderNode.Header = directory
                        ' Reading the subfolder here makes an unreadable one throw before it is
                        ' added. The catch below then skips it and the listing goes on.
                        Try
                            directory.GetDirectories()
                            ' The placeholder makes the node expandable without reading its children
                            ' yet.
                            SubFolderNode.Items.Add("*")
                            ' UnterOrdner einhängen
                            item.Items.Add(SubFolderNode)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Catch ex As Exception
            End Try
            ' Gesamten TreeView sortieren
            Me.tvFolders.Items.SortDescriptions.Clear()
            ' Nach Namen sortieren
            Me.tvFolders.Items.SortDescriptions.Add(New System.ComponentModel.SortDescription("Header.Name", System.ComponentModel.ListSortDirection.Ascending))
            ' Darstellung aktualisieren
            Me.tvFolders.UpdateLayout()
        End If
    End Sub

    ''' <summary>
    ''' wird aufgerufen, wenn ein TreeView Item selektiert wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tvFolders_Item_Selected(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim item As Controls.TreeViewItem = CType(e.OriginalSource, Controls.TreeViewItem)
        If TypeOf item.Header Is DirectoryInfo Then
            Dim CurFolder As DirectoryInfo = CType(item.Header, DirectoryInfo)
            Me.Title = CurFolder.FullName
            Me.Button_OK.IsEnabled = True
        Else
            ' A placeholder was selected, so there is no folder to accept.
            Me.Button_OK.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' wenn das primäre laufwerkt geändert wird, wird Folders sortiert und die oberste Ebene in den Baum übernommen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbDrives_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbDrives.SelectionChanged
        Dim Drive As DriveInfo = CType(Me.cmbDrives.SelectedItem, DriveInfo)
        ' TreeView löschen
        Me.tvFolders.Items.Clear()
        ' neuen Knoten erzeugen
        Dim wurzelKnoten As Controls.TreeViewItem = New Controls.TreeViewItem
        ' neuen Knoten die selektierte Festplatte zuweisen
        wurzelKnoten.Header = Drive.RootDirectory
        wurzelKnoten.Items.Add("*")
        ' TreeView mit dem neuen Knoten füllen
        Me.tvFolders.Items.Add(wurzelKnoten)
        ' Content sortieren
        Me.tvFolders.Items.SortDescriptions.Add(New System.ComponentModel.SortDescription("Header.Name", System.ComponentModel.ListSortDirection.Ascending))
        ' Neuen Knoten expandieren
        Try
            ' Expanding raises the Expanded handler, which loads the first folder level.
            wurzelKnoten.IsExpanded = True
        Catch ex As Exception
        End Try

        ' Selecting the root sets the title and enables OK, so the drive root itself can be
        ' chosen.
        wurzelKnoten.IsSelected = True
        Me.tvFolders.UpdateLayout()
    End Sub


End Class
