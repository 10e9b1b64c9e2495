' Window for listing, adding, editing and deleting the manual parts-list entries of a project.
' Projekt.GetStueckliste is handed the Stueckliste collection on load and again after each
' successful insert or delete. Editing writes the selected object back without reloading. The grid
' selection decides whether Delete and Edit are enabled. The last selected row index stays
' readable through SelectedIndex, and Cancel resets it to -1.
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class StuecklisteSonstige

#Region "Attribute"
    Private _Stueckliste As New ObservableCollection(Of Netzeditor.ManuelleStueckliste)
    Private _Projekt As Netzeditor.clsProjekt
    ''' <summary>
    ''' Holds the last non-empty grid selection. Clearing the selection does not reset it; only
    ''' Cancel sets it back to -1.
    ''' </summary>
    Private _selectedIndex As Integer = -1
#End Region

#Region "Eigenschaften"
    ReadOnly Property Stueckliste() As ObservableCollection(Of Netzeditor.ManuelleStueckliste)
        Get
            Return Me._Stueckliste
        End Get
    End Property

    ReadOnly Property SelectedIndex() As Integer
        Get
            Return Me._selectedIndex
        End Get
    End Property

    ReadOnly Property Projekt() As Netzeditor.clsProjekt
        Get
            Return Me._Projekt
        End Get
    End Property
#End Region

    Public Sub New(ByVal Projekt As Netzeditor.clsProjekt)

        ' The Me.InitializeComponent call is required for designer support.
        Me.InitializeComponent()
        ' Projekt receives every load, save, edit and delete call this window makes.
        Me._Projekt = Projekt
        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#Region "Eventhandling"
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Me.ButtonDelete.Content = Global.InstromKernel.Anwendung.Translate("Löschen")
        Me.ButtonEdit.Content = Global.InstromKernel.Anwendung.Translate("Bearbeiten")
        Me.ButtonInsert.Content = Global.InstromKernel.Anwendung.Translate("Einfügen")
        Me.ButtonCancel.Content = Global.InstromKernel.Anwendung.Translate("Abbrechen")

        Me.ColumnBezeichnung.Header = Global.InstromKernel.Anwendung.Translate("Bezeichnung")
        Me.ColumnOrt.Header = Global.InstromKernel.Anwendung.Translate("Ort")
        Me.ColumnAnlage.Header = Global.InstromKernel.Anwendung.Translate("Anlage")
        Me.ColumnDaten.Header = Global.InstromKernel.Anwendung.Translate("Daten")
        Me.ColumnMenge.Header = Global.InstromKernel.Anwendung.Translate("Menge")

        Me.Title = Global.InstromKernel.Anwendung.Translate("Manuelle Stücklisteneinträge")

        ' The same collection instance is passed on every refresh, so Stueckliste always returns
        ' that one object.
        Projekt.GetStueckliste(Me.Stueckliste)

    End Sub

    Private Sub GridViewStueckliste_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GridViewStueckliste.SelectionChanged
        ' With no row selected, Delete and Edit have nothing to act on, so they are disabled.
        If Me.GridViewStueckliste.SelectedItem Is Nothing Then
            'btn sperren
            Me.ButtonDelete.IsEnabled = False
            Me.ButtonEdit.IsEnabled = False
        Else
            'btn freigeben
            Me._selectedIndex = Me.GridViewStueckliste.SelectedIndex
            Me.ButtonDelete.IsEnabled = True
            Me.ButtonEdit.IsEnabled = True
        End If
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonDelete.Click
        If Not Me.GridViewStueckliste.SelectedItem Is Nothing Then
            Dim sonstigeStuec As Netzeditor.ManuelleStueckliste = Me.GridViewStueckliste.SelectedItem
            ' The list is reloaded only when the project reports the delete as done.
            If Projekt.LoescheStueckliste(sonstigeStuec) Then
                Projekt.GetStueckliste(Me.Stueckliste)
            End If
        End If
    End Sub

    Private Sub ButtonInsert_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonInsert.Click
        Dim StuecklistenEintrag As New Netzeditor.ManuelleStueckliste

        Dim dlgStuecklistenEintrag As dlgStuecklistenElement = New dlgStuecklistenElement
        dlgStuecklistenEintrag.Owner = Me
        dlgStuecklistenEintrag.StuecklistenEintrag = StuecklistenEintrag

        ' A selected row passes its Anlage and Ort to the new entry as starting values.
        If Me.GridViewStueckliste.SelectedIndex >= 0 Then
            Dim SelectedItem As Netzeditor.ManuelleStueckliste = Me.GridViewStueckliste.SelectedItem
            StuecklistenEintrag.Anlage = SelectedItem.Anlage
            StuecklistenEintrag.Ort = SelectedItem.Ort
            SelectedItem = Nothing
        End If


        ' Nothing is saved unless the dialog closed with True.
        If dlgStuecklistenEintrag.ShowDialog.Value Then
            If Projekt.SpeichereStueckliste(StuecklistenEintrag) Then
                Dim id As Integer = StuecklistenEintrag.ID

                Projekt.GetStueckliste(Me.Stueckliste)

                'datagridview select item 
                For Each item In Me.GridViewStueckliste.Items
                    ' After the reload, the new entry is found again by comparing its ID with the
                    ' reloaded items, and is then selected.
                    If StuecklistenEintrag.ID = CType(item, Netzeditor.ManuelleStueckliste).ID Then
                        Me.GridViewStueckliste.SelectedItem = item
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub ButtonEdit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonEdit.Click
        Me.UpdateStueckliste()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' Marks that no row is chosen before closing.
        Me._selectedIndex = -1
        Me.Close()
    End Sub

    Private Sub GridViewStueckliste_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GridViewStueckliste.MouseDoubleClick
        Me.UpdateStueckliste()
    End Sub
#End Region

#Region "Hilfsfunktionen"
    ''' <summary>
    ''' Shared by the Edit button and a grid double-click. The selected object itself is handed to
    ''' the dialog and, on True, passed to BearbeiteStueckliste. The list is not reloaded afterward.
    ''' </summary>
    Private Sub UpdateStueckliste()
        Dim sonstigeStueckliste As Netzeditor.ManuelleStueckliste = Me.GridViewStueckliste.SelectedItem
        Dim dlgSonstStueck As dlgStuecklistenElement = New dlgStuecklistenElement

        dlgSonstStueck.Owner = Me
        dlgSonstStueck.StuecklistenEintrag = sonstigeStueckliste

        If dlgSonstStueck.ShowDialog.Value Then
            Projekt.BearbeiteStueckliste(sonstigeStueckliste)
        End If

    End Sub
#End Region
End Class
