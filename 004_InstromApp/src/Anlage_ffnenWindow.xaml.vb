' Lists the plans it is given in a grid and lets the user delete, edit or pick one to open. The
' two-argument constructor copies the plans into the Anlagen collection and keeps the project
' manager, which the delete and edit handlers call. The parameterless constructor sets neither.
' Selecting a row enables the Delete, Edit and Open buttons. Delete and edit change both the
' collection and the project manager, and may ask the owning MainWindow to Update. Opening only
' records the chosen plan in ZuOeffnendeAnlage and closes the window, so the caller reads that
' property once the window is closed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports InstromKernel
Imports Netzeditor


''' <summary>
''' Interaktionslogik für AnlageÖffnenWindow.xaml
''' </summary>
Partial Public Class AnlagenWindow

    ''' <summary>
    ''' Created with the field, so Anlagen is never Nothing. It holds its own references, so
    ''' removing or reinserting items here leaves the caller's list unchanged.
    ''' </summary>
    Private _anlagen As ObjectModel.ObservableCollection(Of clsAnlage) = New ObjectModel.ObservableCollection(Of clsAnlage)
    Private _projektVerwaltung As clsProjektverwaltung
    ''' <summary>
    ''' Mirrors the grid selection and is set to Nothing when no row is selected.
    ''' </summary>
    Private _SelektierteAnlage As clsAnlage = Nothing

    ''' <summary>
    ''' The result read by the caller after closing. It stays Nothing after Cancel, after closing
    ''' the window directly, or when opening was refused.
    ''' </summary>
    Private _ZuOeffnendeAnlage As clsAnlage = Nothing

    Public ReadOnly Property Anlagen() As ObjectModel.ObservableCollection(Of clsAnlage)
        Get
            Return _anlagen
        End Get
    End Property

    Private ReadOnly Property SelektierteAnlage() As clsAnlage
        Get
            Return _SelektierteAnlage
        End Get
    End Property

    Public ReadOnly Property ZuOeffnendeAnlage() As clsAnlage
        Get
            Return _ZuOeffnendeAnlage
        End Get
    End Property

    Sub New()
        Me.InitializeComponent()
    End Sub

    Sub New(ByVal AnlagenListe As List(Of clsAnlage), ByVal projektVerwaltung As clsProjektverwaltung)

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        _projektVerwaltung = projektVerwaltung

        For Each Item As clsAnlage In AnlagenListe
            Anlagen.Add(Item)
        Next

        ' Add any initialization after the InitializeComponent() call.

        _ZuOeffnendeAnlage = Nothing

    End Sub

    ''' <summary>
    ''' Captions are set here rather than in the constructor, so each label goes through
    ''' Anwendung.Translate when the window loads.
    ''' </summary>
    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Me.ButtonDelete.Content = Anwendung.Translate("Löschen")
        Me.ButtonEdit.Content = Anwendung.Translate("Bearbeiten")
        Me.ButtonOpen.Content = Anwendung.Translate("Öffnen")
        Me.ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        Me.ColumnBezeichnung.Header = Anwendung.Translate("Anlagenbezeichnung")
        Me.ColumnTyp.Header = Anwendung.Translate("Typ")
        Me.ColumnAnwender.Header = Anwendung.Translate("Bearbeitet von")
        Me.ColumnErstellt.Header = Anwendung.Translate("erstellt")
        Me.ColumnGespeichert.Header = Anwendung.Translate("geändert")
        Me.ColumnKommentar.Header = Anwendung.Translate("Kommentar")
        Me.ColumnVDE.Header = Anwendung.Translate("Prüfung nach")

    End Sub

    ''' <summary>
    ''' Delete, Edit and Open are switched on or off together, so no handler for them can run while
    ''' nothing is selected.
    ''' </summary>
    Private Sub GridViewAnlagen_SelectionChanged(ByVal sender As System.Object, ByVal e As SelectionChangedEventArgs)

        If GridViewAnlagen.SelectedItem IsNot Nothing Then
            _SelektierteAnlage = GridViewAnlagen.SelectedItem
            ButtonDelete.IsEnabled = True
            ButtonEdit.IsEnabled = True
            ButtonOpen.IsEnabled = True
        Else
            _SelektierteAnlage = Nothing
            ButtonOpen.IsEnabled = False
            ButtonDelete.IsEnabled = False
            ButtonEdit.IsEnabled = False
        End If

    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonDelete.Click

        Dim Item As clsAnlage

        If GridViewAnlagen.SelectedItem IsNot Nothing Then
            Item = GridViewAnlagen.SelectedItem

            If Anwendung.Rueckfrage(Anwendung.Translate("Soll der Anlagenplan '{0}' gelöscht werden?", Item.Bezeichnung), "", MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then

                ' Deleting the plan that is currently loaded leaves nothing loaded. After the
                ' deletion, the first plan from AnlagenNachBezeichnung is loaded by its ProjektID,
                ' or a new plan is created if the list is empty.
                If Item.AnlagenID = _projektVerwaltung.Netz.AnlagenID Then
                    If _projektVerwaltung.AnlagenplanLoeschen(Item) Then
                        _anlagen.Remove(Item)

                        Dim anlagenplaene = _projektVerwaltung.AnlagenNachBezeichnung
                        If anlagenplaene.Count > 0 Then
                            _projektVerwaltung.AnlagenplanLaden(anlagenplaene.Item(0).ProjektID)
                        Else
                            _projektVerwaltung.ErzeugeNeueAnlage()
                        End If

                        ' The owner is cast to MainWindow. Update is called only in this branch,
                        ' where the loaded plan has changed.
                        If Me.Owner IsNot Nothing Then CType(Me.Owner, MainWindow).Update()
                    End If
                Else

                    ' A plan that is not loaded is only removed, and only if the project manager
                    ' reports that the deletion succeeded.
                    If _projektVerwaltung.AnlagenplanLoeschen(Item) Then Anlagen.Remove(Item)

                End If
            End If

        End If

    End Sub

    Private Sub ButtonEdit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonEdit.Click

        Dim ItemAlt As clsAnlage

        If GridViewAnlagen.SelectedItem IsNot Nothing Then
            ItemAlt = GridViewAnlagen.SelectedItem

            Dim InfoDialog As New AnlagenInfoWindow(_projektVerwaltung, ItemAlt, False) With {.Owner = Me}
            Dim Resultat As Boolean = InfoDialog.ShowDialog

            ' Changes are taken over only when the dialog returns True. Any other result leaves
            ' the row unchanged.
            If Resultat = True Then

                Dim Index As Integer
                ' Removing the object and reinserting it at its old index makes the collection
                ' report a change, so the grid redraws the row with its new values in the same
                ' place. For example, a row at index 2 returns to index 2. Removing it clears the
                ' selection, which is why SelectedIndex is set again afterwards.
                Index = Anlagen.IndexOf(ItemAlt)
                Anlagen.Remove(ItemAlt)
                ' Only these eight properties are copied from the dialog's Anlage. Any other
                ' properties of the plan keep their old values.
                With ItemAlt
                    .Anwender = InfoDialog.Anlage.Anwender
                    .Kommentar = InfoDialog.Anlage.Kommentar
                    .Bezeichnung = InfoDialog.Anlage.Bezeichnung
                    .Gewerbe = InfoDialog.Anlage.Gewerbe
                    .VDE_100 = InfoDialog.Anlage.VDE_100
                    .VDE_298 = InfoDialog.Anlage.VDE_298
                    .geprueft = InfoDialog.Anlage.geprueft
                    .Norm = InfoDialog.Anlage.Norm

                End With

                Anlagen.Insert(Index, ItemAlt)
                GridViewAnlagen.SelectedIndex = Index

                ' The changes are saved through the project manager only after the list has been
                ' updated.
                _projektVerwaltung.AnlagenplanAendern(ItemAlt)

                If (Me.Owner IsNot Nothing) Then CType(Me.Owner, MainWindow).Update()

            End If
        End If

    End Sub

    Private Sub ButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonOpen.Click

        OpenAnlage()

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click

        Me.Close()

    End Sub

    Private Sub GridViewAnlagen_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        OpenAnlage()

    End Sub

    ''' <summary>
    ''' Both the Open button and a double-click on the grid come here. With no selection, nothing
    ''' happens and the window stays open.
    ''' </summary>
    Private Sub OpenAnlage()

        _ZuOeffnendeAnlage = GridViewAnlagen.SelectedItem

        If _ZuOeffnendeAnlage IsNot Nothing Then
            ' In the base version a commercial plan may not be opened. The field is reset so the
            ' caller gets Nothing, a notice is shown, and the window stays open for another
            ' choice.
            If Anwendung.IstBasisversion AndAlso _ZuOeffnendeAnlage.Gewerbe Then
                _ZuOeffnendeAnlage = Nothing
                Anwendung.HinweisGewerbeAnlage()
            Else
                Me.Close()
            End If
        End If

    End Sub

End Class
