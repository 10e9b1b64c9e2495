' Provides a WPF dialog for editing a cable duct's mounting orientation, two installation
' dimensions, name and article type. Assigning the Kabelkanal property fills the controls through
' UpdateData, and the accept handler writes the edited values back into that same object before
' closing with DialogResult True. Cancel closes with False and leaves the object untouched. The
' two number fields are mapped to VAPBreite and VAPHoehe crosswise depending on orientation, and
' loading and saving use mirrored mappings so that the values survive a round trip.
Imports System.Windows
Imports System.Windows.Controls
Imports InstromKernel

Public Class VAP_KabelkanalDlg
    Private _kanal As VAP_Kabelkanal
    Public Property Kabelkanal As VAP_Kabelkanal
        Get
            Return _kanal
        End Get
        Set(value As VAP_Kabelkanal)
            ' The controls are reloaded only when a different instance is assigned, so reassigning
            ' the same object does not refresh them.
            If Not ReferenceEquals(_kanal, value) Then
                _kanal = value
                UpdateData()
            End If
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(k As VAP_Kabelkanal)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        cbEinbau.Items.Clear()
        ' Each item stores its Orientation in Tag; both UpdateData and the accept handler rely on
        ' that Tag rather than on the translated text.
        cbEinbau.Items.Add(New ComboBoxItem() With {.Content = Anwendung.Translate("waagerecht"), .Tag = Orientation.Horizontal})
        cbEinbau.Items.Add(New ComboBoxItem() With {.Content = Anwendung.Translate("senkrecht"), .Tag = Orientation.Vertical})
        cbEinbau.SelectedIndex = 0

        ' This must follow the filling of the combo box, because UpdateData picks the item by Tag
        ' and First() would throw on an empty list.
        Kabelkanal = k
    End Sub

    Private Sub UpdateData()
        If Not (Kabelkanal Is Nothing) Then
            ' For a horizontal duct with VAPBreite 600 and VAPHoehe 40, Länge shows 600 and Breite
            ' shows 40; a vertical duct swaps the mapping.
            If Kabelkanal.Ausrichtung = Orientation.Horizontal Then
                BreiteNumUpDown.Value = Kabelkanal.VAPHoehe
                LaengeNumUpDown.Value = Kabelkanal.VAPBreite
                cbEinbau.SelectedItem = (From o As ComboBoxItem In cbEinbau.Items
                                        Where o.Tag = Orientation.Horizontal
                                        Select o).First()
            Else
                BreiteNumUpDown.Value = Kabelkanal.VAPBreite
                LaengeNumUpDown.Value = Kabelkanal.VAPHoehe
                cbEinbau.SelectedItem = (From o As ComboBoxItem In cbEinbau.Items
                                        Where o.Tag = Orientation.Vertical
                                        Select o).First()
            End If
            txtBezeichnung.Text = Kabelkanal.Bezeichnung
            txtArtikeltyp.Text = Kabelkanal.Artikeltyp
        End If
    End Sub

    Private Sub VerteilerplanEditDlg_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = Anwendung.Translate("Kabelkanal")

        gbox.Header = Anwendung.Translate("Eigenschaften")

        LabelFlaeche.Content = Anwendung.Translate("Einbaumaße") & ":"
        LabelLaenge.Content = Anwendung.Translate("Länge") & ":"
        LabelBreite.Content = Anwendung.Translate("Breite") & ":"
        LabelEinbau.Content = Anwendung.Translate("Einbau") & ":"

        LabelBezeichnung.Content = Anwendung.Translate("Bezeichnung") & ":"
        LabelArtikeltyp.Content = Anwendung.Translate("Artikeltyp") & ":"

        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click

        ' Casts the selected item's Tag back to Orientation, so a selection is assumed to exist.
        Dim einbau As Orientation = DirectCast(CType(cbEinbau.SelectedItem, ComboBoxItem).Tag, Orientation)

        ' Without a duct, the dialog still closes with DialogResult True but writes nothing.
        If Not Kabelkanal Is Nothing Then
            Kabelkanal.Ausrichtung = einbau
            If einbau = Orientation.Horizontal Then
                Kabelkanal.VAPBreite = LaengeNumUpDown.Value
                Kabelkanal.VAPHoehe = BreiteNumUpDown.Value
            Else
                Kabelkanal.VAPBreite = BreiteNumUpDown.Value
                Kabelkanal.VAPHoehe = LaengeNumUpDown.Value
            End If
            Kabelkanal.Bezeichnung = txtBezeichnung.Text
            Kabelkanal.Artikeltyp = txtArtikeltyp.Text
        End If

        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
