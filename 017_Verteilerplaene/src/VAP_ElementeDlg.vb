' Two WPF dialogs edit objects in place: one edits a plan's raster point spacing and visibility,
' the other edits a distribution field's size, layout and labels. Each dialog keeps its object in
' a property whose setter copies the values into the controls, and the constructor that takes an
' object sets it only after InitializeComponent has created those controls. Captions are
' translated in the Loaded handler. Accept writes the control values back to the object and closes
' with DialogResult True, while Cancel closes with False and leaves the object unchanged.
Imports System.Windows
Imports System.Windows.Controls

Imports TextBox = System.Windows.Controls.TextBox

Imports Rect = System.Windows.Rect
Imports Size = System.Windows.Size
Imports WPFControls
Imports InstromKernel


''' <summary>
''' Konfigurations-Fenster für die Rasterlinien in VAPs
''' </summary>
Public Class RasterConfigDlg
#Region "Properties"
    Private _VAP As VerteilerAufbauplan = Nothing
    Public Property VAP As VerteilerAufbauplan
        Get
            Return _VAP
        End Get
        Set(value As VerteilerAufbauplan)
            ' Assigning the same instance again does nothing, so edits already made in the
            ' controls are not reset by a reload.
            If Not Object.ReferenceEquals(_VAP, value) Then
                _VAP = value
                UpdateData()
            End If
        End Set
    End Property
#End Region

#Region "Konstruktoren"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

    End Sub

    Public Sub New(v As VerteilerAufbauplan)
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()
        Me.VAP = v
    End Sub

#End Region

#Region "Methoden"
    Private Sub UpdateData()

        ' With no plan assigned, the controls keep their designer defaults, and Accept later
        ' writes nothing.
        If Not VAP Is Nothing Then
            Me.XNumUpDown.Value = VAP.RasterOffset.X
            Me.YNumUpDown.Value = VAP.RasterOffset.Y
            Me.cbSichtbarkeit.IsChecked = VAP.ShowRasterPoints
        End If

    End Sub

#End Region

#Region "Ereignis-Methoden"
    ''' <summary>
    ''' Captions are set on every load, so they follow the current translation rather than the text
    ''' in the designer.
    ''' </summary>
    Private Sub VerteilerplanEditDlg_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Me.Title = Anwendung.Translate("Raster")
        gbox.Header = Anwendung.Translate("Einstellungen")

        LabelSichtbarkeit.Content = Anwendung.Translate("Sichtbarkeit") & ":"
        cbSichtbarkeit.Content = Anwendung.Translate("Raster anzeigen")
        LabelAbstand.Content = Anwendung.Translate("Punktabstand") & ":"

        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

    End Sub

    Private Sub ButtonAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click

        If Not VAP Is Nothing Then
            ' The two spin values become the width and height of the raster spacing, so X and Y
            ' can differ.
            VAP.RasterOffset = New Size(XNumUpDown.Value, YNumUpDown.Value)
            ' IsChecked is a nullable Boolean, so it is converted when assigned to
            ' ShowRasterPoints.
            VAP.ShowRasterPoints = cbSichtbarkeit.IsChecked
        End If

        Me.DialogResult = True
        Me.Close()

    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click

        Me.DialogResult = False
        Me.Close()

    End Sub

#End Region

End Class

Public Class VAP_VerteilerfeldDlg

#Region "Properties"
    Public Property Verteilerfeld As VAP_Verteilerfeld
        Get
            Return _feld
        End Get
        Set(value As VAP_Verteilerfeld)
            If Not Object.ReferenceEquals(_feld, value) Then
                _feld = value
                UpdateData()
            End If
        End Set
    End Property
    Private _feld As VAP_Verteilerfeld
#End Region


#Region "Konstruktoren"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()
    End Sub

    Public Sub New(f As VAP_Verteilerfeld)
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()
        Me.Verteilerfeld = f
    End Sub

#End Region

#Region "Methoden"
    ''' <summary>
    ''' Only fills the controls; it never reads them back, so the field stays unchanged until Accept
    ''' succeeds.
    ''' </summary>
    Private Sub UpdateData()

        If Not Verteilerfeld Is Nothing Then
            Me.BreiteNumUpDown.Value = Verteilerfeld.VAPBreite
            Me.HoeheNumUpDown.Value = Verteilerfeld.VAPHoehe
            Me.PLEProReiheUpDown.Value = Verteilerfeld.PLEProReihe
            Me.AnzahlReihenUpDown.Value = Verteilerfeld.AnzahlReihen
            Me.txtBezeichnung.Text = Verteilerfeld.Bezeichnung
            Me.txtArtikeltyp.Text = Verteilerfeld.Artikeltyp

        End If

    End Sub
#End Region

#Region "Ereignis-Methoden"

    Private Sub VerteilerplanEditDlg_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Me.Title = Anwendung.Translate("Verteilerfeld")
        gbox.Header = Anwendung.Translate("Eigenschaften")

        LabelFlaeche.Content = Anwendung.Translate("Einbaumaße") & ":"
        LabelHoehe.Content = Anwendung.Translate("Höhe") & ":"
        LabelBreite.Content = Anwendung.Translate("Breite") & ":"
        LabelPLEProReihe.Content = Anwendung.Translate("Anzahl PLE je Reihe") & ":"
        LabelAnzahlReihen.Content = Anwendung.Translate("Anzahl Reihen") & ":"

        LabelBezeichnung.Content = Anwendung.Translate("Bezeichnung") & ":"
        LabelArtikeltyp.Content = Anwendung.Translate("Artikeltyp") & ":"

        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

    End Sub

    Private Sub ButtonAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click

        ' The minimum size is the count multiplied by the fixed unit size, so 3 PLE per row needs
        ' at least 3 × PLE_BREITE of width.
        Dim pleMinBreite As Double = PLEProReiheUpDown.Value * VerteilerplanManager.PLE_BREITE
        Dim reihenMinHoehe As Double = AnzahlReihenUpDown.Value * VerteilerplanManager.PLE_HOEHE

        ' Width is checked before height, so only the first failing rule is reported. Returning
        ' here keeps the dialog open and the field untouched, and the user can correct the input.
        If pleMinBreite > BreiteNumUpDown.Value Then
            ' N0 formats the minimum with group separators and no decimals, so a fractional limit
            ' is shown rounded.
            Anwendung.Hinweis("Ungültige Eingabe", "Die Breite ist zu klein für die Anzahl der PLE je Reihe." & vbNewLine & vbNewLine & "Minimale Breite: " & pleMinBreite.ToString("N0"), MessageBoxButton.OK, Nothing)
            Return
        Else
            'Höhe checken
            If reihenMinHoehe > HoeheNumUpDown.Value Then
                Anwendung.Hinweis("Ungültige Eingabe", "Die Höhe ist zu klein für die Anzahl der Reihen!" & vbNewLine & vbNewLine & "Minimale Höhe: " & reihenMinHoehe.ToString("N0"), MessageBoxButton.OK, Nothing)
                Return
            End If

        End If

        ' Values are written back only after both size checks pass, so an accepted field always
        ' fits its rows and PLE.
        If Not Verteilerfeld Is Nothing Then
            Verteilerfeld.VAPBreite = BreiteNumUpDown.Value
            Verteilerfeld.VAPHoehe = HoeheNumUpDown.Value
            Verteilerfeld.PLEProReihe = PLEProReiheUpDown.Value
            Verteilerfeld.AnzahlReihen = AnzahlReihenUpDown.Value

            Verteilerfeld.Bezeichnung = txtBezeichnung.Text
            Verteilerfeld.Artikeltyp = txtArtikeltyp.Text
        End If

        Me.DialogResult = True
        Me.Close()

    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click

        Me.DialogResult = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Suggests the smallest height that fits the chosen row count, replacing any height the user
    ''' entered before. For example, 4 rows gives 4 × PLE_HOEHE.
    ''' </summary>
    Private Sub AnzahlReihenUpDown_ValueChanged(newValue As Double)

        ' While the constructor fills the controls, the window is not yet loaded. This check
        ' therefore keeps the stored height instead of replacing it with the computed minimum.
        If Me.IsLoaded Then
            'Ensprechenden Vorschlag für Höhe generieren und eintragen
            HoeheNumUpDown.Value = AnzahlReihenUpDown.Value * VerteilerplanManager.PLE_HOEHE
        End If

    End Sub

#End Region
End Class
