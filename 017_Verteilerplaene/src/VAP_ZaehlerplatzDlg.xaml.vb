' A WPF dialog that edits a meter place's installation width and height, label and article type.
' Assigning the Zaehlerplatz property loads its values into the controls. The Loaded handler
' translates every caption. Accept writes the control values straight back into the assigned
' instance and closes with DialogResult True. Cancel closes with False and leaves the object
' untouched.
Imports System.Windows
Imports System.Windows.Controls
Imports Netzeditor
Imports InstromKernel

Partial Public Class VAP_ZaehlerplatzDlg

    Private _platz As VAP_Zaehlerplatz

    Public Property Zaehlerplatz As VAP_Zaehlerplatz
        Get
            Return _platz
        End Get
        Set(value As VAP_Zaehlerplatz)
            ' Reassigning the same instance skips reloading, so pending edits in the controls are
            ' not overwritten.
            If value Is _platz Then Return
            _platz = value
            UpdateData()
        End Set
    End Property


    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(p As VAP_Zaehlerplatz)
        InitializeComponent()
        ' Assigning through the property after InitializeComponent ensures the controls exist when
        ' UpdateData fills them.
        Zaehlerplatz = p
    End Sub

    Private Sub UpdateData()
        ' With no object assigned, the controls keep their defaults.
        If Zaehlerplatz Is Nothing Then Return
        BreiteNumUpDown.Value = Zaehlerplatz.VAPBreite
        HoeheNumUpDown.Value = Zaehlerplatz.VAPHoehe
        txtBezeichnung.Text = Zaehlerplatz.Bezeichnung
        txtArtikeltyp.Text = Zaehlerplatz.Artikeltyp

    End Sub

    ''' <summary>
    ''' Übersetzen
    ''' </summary>
    Private Sub VerteilerplanEditDlg_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Title = Anwendung.Translate("Zählerplatz")
        gbox.Header = Anwendung.Translate("Eigenschaften")
        LabelFlaeche.Content = Anwendung.Translate("Einbaumaße") & ":"
        LabelHoehe.Content = Anwendung.Translate("Höhe") & ":"
        LabelBreite.Content = Anwendung.Translate("Breite") & ":"
        LabelBezeichnung.Content = Anwendung.Translate("Bezeichnung") & ":"
        LabelArtikeltyp.Content = Anwendung.Translate("Artikeltyp") & ":"

        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click
        ' Without an object, Accept still closes with True but stores nothing.
        If Zaehlerplatz IsNot Nothing Then
            Zaehlerplatz.VAPBreite = BreiteNumUpDown.Value
            Zaehlerplatz.VAPHoehe = HoeheNumUpDown.Value
            Zaehlerplatz.Bezeichnung = txtBezeichnung.Text
            Zaehlerplatz.Artikeltyp = txtArtikeltyp.Text

        End If

        ' ShowDialog returns this value to the caller.
        DialogResult = True
        Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        DialogResult = False
        Close()
    End Sub

End Class
