' Lets the user pick a transformer from the transformer database in a grid dialog. The constructor
' loads the list and preselects the first entry flagged as default. Grid selection changes are
' copied into _selectedIndex, which SelectedIndex and Trafo read after the dialog closes.
Imports Netzeditor.clsTrafoDB
Imports InstromKernel

Partial Public Class dlgTrafoAuswahl
    Dim _TrafoDB As Netzeditor.clsTrafoDB
    Dim _Trafos As New List(Of Netzeditor.clsTrafoDB.clsTrafo)
    ''' <summary>
    ''' -1 means no selection; otherwise it indexes _Trafos, the same list that is bound to the
    ''' grid.
    ''' </summary>
    Dim _selectedIndex As Integer = -1
    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return _selectedIndex
        End Get
    End Property

    Public Sub New()

        ' Mit InitializeComponent werden alle Steuerelemente für Laufzeitanforderungen initialisiert.
        InitializeComponent()
        _TrafoDB = New Netzeditor.clsTrafoDB(Anwendung.TrafoDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, "DE")
        ' Liste Trafos anlegen
        _Trafos = _TrafoDB.TrafoListe
        ' ListControl mit der Liste der Trafos füllen
        grdView.ItemsSource = _Trafos

        ' Ist ein Trafo in der Liste der Voreinstellung "Default" zugeordnet, so 
        ' Trafo in grdView auswählen
        Dim index As Integer
        ' index counts positions so it matches grid rows, and only the first default entry gets
        ' selected.
        For Each _trafo In _Trafos
            If _trafo.Default Then
                grdView.SelectedIndex = index
                Exit Sub
            End If
            index += 1
        Next

    End Sub
    Public ReadOnly Property Trafo() As clsTrafo
        Get
            Try
                ' With -1 or any out-of-range index, the list access throws and the caller gets
                ' Nothing.
                Return _Trafos(_selectedIndex)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        Title = Anwendung.Translate("Trafos")

        colSr_kVA.Header = Anwendung.Translate("Nennleistung") & "[kVA]"
        coluk_proz.Header = Anwendung.Translate("relative Kurzschlussspannung") & "[%]"
        colPCu_kW.Header = Anwendung.Translate("Kupferverluste") & "[kW]"
    End Sub

    Private Sub grdView_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        _selectedIndex = grdView.SelectedIndex
    End Sub

    Private Sub ButtonAccept_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' With no row selected, the click does nothing and the dialog stays open.
        If _selectedIndex <> -1 Then
            DialogResult = True
        End If
    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The reset makes Trafo return Nothing after a cancelled dialog.
        _selectedIndex = -1
        Close()
    End Sub
End Class
