' Builds the WPF context menu for a network plan's print areas and defines the ICommand classes
' that its entries run. CreateContextMenu reads the network's Druckbereiche collection once and
' adds three parts: a documents submenu, a delete entry bound to the collection's own delete
' command, and one checkable entry per print area. The documents submenu offers output scopes that
' depend on whether a print area is currently selected. Each of its entries passes Netz, Projekt
' and the scope to the form configuration dialog. Each per-area entry stores its list index, so
' choosing it selects that area and redraws the network.
Imports Netzeditor.clsDef
Imports System.Windows
Imports System.Windows.Input
Imports InstromKernel

Public Class ContextMenuDokumente

    ''' <summary>
    ''' Netz must not be Nothing, because its Druckbereiche collection is read before any menu item
    ''' is built. Projekt is only passed on to the output commands.
    ''' </summary>
    Public Shared Function CreateContextMenu(Netz As Netzeditor.clsNetz, Projekt As Netzeditor.clsProjekt) As Controls.ContextMenu


        Dim datenMenu As New Controls.ContextMenu

        Dim TopMenu As Controls.MenuItem
        Dim Bereiche As Netzeditor.Druckbereiche
        Bereiche = Netz.Druckbereiche


        ' Menü Dokumente
        TopMenu = New Controls.MenuItem()
        TopMenu.Header = "Dokumente"
        datenMenu.Items.Add(TopMenu)
        AddSubmenuDokumente(TopMenu, Netz, Projekt)

        datenMenu.Items.Add(New Controls.Separator)


        ' Aktionen für den aktiven Bereich 
        TopMenu = New Controls.MenuItem()
        TopMenu.Header = "aktiven Bereich löschen"
        ' InputGestureText only shows the translated key label beside the header. The key itself
        ' is not bound here.
        TopMenu.InputGestureText = Anwendung.Translate("Entf")
        TopMenu.Command = Bereiche.cmdLoeschen
        datenMenu.Items.Add(TopMenu)


        ' Liste Druckbereiche zum Auswählen der Druckbereiche
        If Bereiche.Druckbereiche.Count > 0 Then
            datenMenu.Items.Add(New Controls.Separator)
            For i As Integer = 0 To Bereiche.Druckbereiche.Count - 1
                Dim B = Bereiche.Druckbereiche(i)
                TopMenu = New Controls.MenuItem
                TopMenu.Header = B.Name

                ' The command keeps the position i, not the area object. It therefore selects
                ' whatever area sits at that index when it runs, while Tag holds the object that
                ' was there when the menu was built.
                TopMenu.Command = New CommandDruckBereichAktivieren With {.Index = i, .Netz = Netz}
                TopMenu.Tag = Netz.Druckbereiche.Druckbereiche(i)
                TopMenu.IsCheckable = True
                ' The check mark reflects the area's selection state at build time. A menu built
                ' later shows the selection made through SelectDruckbereich.
                TopMenu.IsChecked = B.IsSelected
                TopMenu.Background = New System.Windows.Media.SolidColorBrush(B.HintergrundFarbe)

                datenMenu.Items.Add(TopMenu)
                B = Nothing
            Next

        End If

        Bereiche = Nothing
        If ((datenMenu).HasItems = True) Then
            Return datenMenu
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Fills the Dokumente submenu with CommandAusgabe entries. They all share Netz and Projekt and
    ''' differ only in Auswahltyp.
    ''' </summary>
    Private Shared Sub AddSubmenuDokumente(SubMenu As Controls.MenuItem, Netz As Netzeditor.clsNetz, Projekt As Netzeditor.clsProjekt)
        'Dimübergeordneten Bereich hinzufügen
        Dim Item As Controls.MenuItem

        ' With no active print area, the entries offer the whole plant (Gesamt) and all areas
        ' (Alle). Once an area is active, the only entry offered is the active area (Aktiv).
        If Netz.Druckbereiche.SelectedDruckbereich Is Nothing Then
            Item = New Controls.MenuItem
            Item.Header = "Gesamte Anlage"
            Item.Command = New CommandAusgabe With {.Netz = Netz, .Projekt = Projekt, .Auswahltyp = Netzeditor.clsDef.enmDokumentAuswahltyp.Gesamt}
            SubMenu.Items.Add(Item)
            Item = New Controls.MenuItem
            Item.Header = "Alle Bereiche"
            Item.Command = New CommandAusgabe With {.Netz = Netz, .Projekt = Projekt, .Auswahltyp = Netzeditor.clsDef.enmDokumentAuswahltyp.Alle}
            SubMenu.Items.Add(Item)
        Else
            Item = New Controls.MenuItem
            Item.Header = "Aktiver Bereich"
            Item.Command = New CommandAusgabe With {.Netz = Netz, .Projekt = Projekt, .Auswahltyp = Netzeditor.clsDef.enmDokumentAuswahltyp.Aktiv}
            SubMenu.Items.Add(Item)
        End If


    End Sub



    Public Class CommandPlanbereiche
        Implements System.Windows.Input.ICommand

        Public Property Netz As Netzeditor.clsNetz


        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return Netz IsNot Nothing
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            Anwendung.Hinweis(Anwendung.Translate("Diese Funktion ist noch nicht realisiert."), "", MessageBoxButton.OK, Nothing)
        End Sub
    End Class

    Public Class CommandDruckBereichAktivieren
        Implements System.Windows.Input.ICommand

        Public Property Index As Integer
        Public Property Netz As Netzeditor.clsNetz

        ''' <summary>
        ''' The command reports itself executable whenever a network is set. Index is not
        ''' range-checked here.
        ''' </summary>
        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return Netz IsNot Nothing
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' The selection must change before the redraw event, so that the redraw shows the
            ' newly active area.
            Netz.Druckbereiche.SelectDruckbereich(Me.Index)
            Netz.NetzBefehle.EventNetzNeuzeichnen()
        End Sub
    End Class

    Public Class CommandAusgabe
        Implements System.Windows.Input.ICommand

        Public Property Netz As Netzeditor.clsNetz
        Public Property Projekt As Netzeditor.clsProjekt
        Public Property Auswahltyp As Netzeditor.clsDef.enmDokumentAuswahltyp

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return Netz IsNot Nothing
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' Formulargenerator aufrufen
            KonfigurationsListe.StandardDialog(Auswahltyp, Projekt, Netz)
        End Sub
    End Class



End Class
