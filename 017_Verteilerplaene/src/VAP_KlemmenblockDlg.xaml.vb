' A WPF dialog that edits the properties of a VAP_Klemmenblock: the number of terminals, the type,
' the mounting orientation, the dimensions, the designation and the article type. Assigning the
' Klemmenblock property runs UpdateData, which copies the object's values into the controls.
' ButtonAccept_Click writes the control values back into the same object and returns True. Cancel
' returns False and leaves the object unchanged. Length and width are swapped between the object
' and the controls according to the orientation.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports InstromKernel
Imports Netz_GUI
Imports WPFControls

Partial Public Class VAP_KlemmenblockDlg
    ''' <summary>
    ''' Backing field; it is assigned only through the property so that the controls get refreshed.
    ''' </summary>
    Private _block As VAP_Klemmenblock

    Public Property Klemmenblock As VAP_Klemmenblock
        Get
            Return _block
        End Get
        Set(value As VAP_Klemmenblock)
            ' Reassigning the same instance skips UpdateData, so edits already made in the
            ' controls are kept.
            If Not Object.ReferenceEquals(_block, value) Then
                _block = value
                UpdateData()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This constructor adds no tagged combo box items, so UpdateData and ButtonAccept_Click depend
    ''' on whatever items the XAML provides.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(k As VAP_Klemmenblock)
        ' This call is required by the designer.
        InitializeComponent()

        cbEinbau.Items.Clear()
        cbEinbau.Items.Add(New ComboBoxItem() With {.Content = Anwendung.Translate("waagerecht"), .Tag = Orientation.Horizontal})
        cbEinbau.Items.Add(New ComboBoxItem() With {.Content = Anwendung.Translate("senkrecht"), .Tag = Orientation.Vertical})
        cbEinbau.SelectedIndex = 0

        cbTyp.Items.Clear()
        cbTyp.Items.Add(New ComboBoxItem() With {.Content = Anwendung.Translate("N-Klemmblock"), .Tag = VAP_KlemmenblockTyp.N})
        cbTyp.Items.Add(New ComboBoxItem() With {.Content = Anwendung.Translate("PE-Klemmblock"), .Tag = VAP_KlemmenblockTyp.PE})
        cbTyp.SelectedIndex = 0

        Klemmenblock = k

        ' Hinzufügen aller Initialisierungen nach dem Aufruf von InitializeComponent().    
    End Sub

    Private Sub UpdateData()
        If Klemmenblock IsNot Nothing Then
            AnzahlKlemmenNumUpDown.Value = Klemmenblock.AnzahlKlemmen
            ' This is a late-bound comparison between the Tag and the enum value, and First takes
            ' the single matching item.
            cbTyp.SelectedItem = (From o As ComboBoxItem In cbTyp.Items.Cast(Of Object)() Where o.Tag = Klemmenblock.Typ Select o).First
            cbEinbau.SelectedItem = (From o As ComboBoxItem In cbEinbau.Items.Cast(Of Object)() Where o.Tag = Klemmenblock.Ausrichtung Select o).First

            ' For example, a horizontal block with VAPBreite 100 and VAPHoehe 20 shows Länge 100
            ' and Breite 20. A vertical block with VAPBreite 20 and VAPHoehe 100 shows the same
            ' values.
            If Klemmenblock.Ausrichtung = Orientation.Horizontal Then
                LaengeNumUpDown.Value = Klemmenblock.VAPBreite
                BreiteNumUpDown.Value = Klemmenblock.VAPHoehe
            Else
                LaengeNumUpDown.Value = Klemmenblock.VAPHoehe
                BreiteNumUpDown.Value = Klemmenblock.VAPBreite
            End If
            txtBezeichnung.Text = Klemmenblock.Bezeichnung
            txtArtikeltyp.Text = Klemmenblock.Artikeltyp
        End If
    End Sub

    ''' <summary>
    ''' The captions are translated when the window loads, after the constructor has run.
    ''' </summary>
    Private Sub VerteilerplanEditDlg_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Title = Anwendung.Translate("PE/N Klemmen")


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

    Private Sub ButtonAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        ' The casts require a selected item in each combo box, which the parameterized constructor
        ' guarantees by setting SelectedIndex to 0.
        Dim v As VAP_KlemmenblockTyp = DirectCast(DirectCast(cbTyp.SelectedItem, ComboBoxItem).Tag, VAP_KlemmenblockTyp)
        Dim o As Orientation = CType(DirectCast(cbEinbau.SelectedItem, ComboBoxItem).Tag, Orientation)

        If Klemmenblock IsNot Nothing Then
            Klemmenblock.AnzahlKlemmen = CInt(AnzahlKlemmenNumUpDown.Value)
            Klemmenblock.Ausrichtung = o
            Klemmenblock.Typ = v
            ' This is the inverse of the mapping in UpdateData, so opening the dialog and
            ' accepting without changes keeps VAPBreite and VAPHoehe as they were.
            If o = Orientation.Horizontal Then
                Klemmenblock.VAPBreite = LaengeNumUpDown.Value
                Klemmenblock.VAPHoehe = BreiteNumUpDown.Value
            Else
                Klemmenblock.VAPBreite = BreiteNumUpDown.Value
                Klemmenblock.VAPHoehe = LaengeNumUpDown.Value
            End If
            Klemmenblock.Bezeichnung = txtBezeichnung.Text
            Klemmenblock.Artikeltyp = txtArtikeltyp.Text
        End If
        ' After ShowDialog, the caller reads True here and False from Cancel.
        Me.DialogResult = True

        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
