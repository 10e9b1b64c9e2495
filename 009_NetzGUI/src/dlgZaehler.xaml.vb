' Edits a clsZaehler's type and transformation ratio, and passes the same object to the child
' controls bbc and vcc. Setting Zaehler and the Loaded handler both call Update. Update fills the
' fields only once the window is loaded and a Zaehler is present, so the property may be set
' before or after loading. On accept, bbc.AcceptChanges runs first, then the dialog's own fields
' are copied back, then vcc.AcceptChanges, and finally DeleteImportEintraege on the Zaehler.
Imports System.Windows
Imports Netzeditor
Imports InstromKernel.Anwendung

Public Class dlgZaehler

    Private _zaehler As clsZaehler

    ' Eigenschaft(en):
    Public Property Zaehler As clsZaehler
        Get
            Return _zaehler
        End Get
        Set(ByVal value As clsZaehler)
            _zaehler = value
            Me.Update()
        End Set
    End Property
    ''' <summary>
    ''' The combo index is used directly as Param_Typ, so the order of the two Items.Add calls in
    ''' Window_Loaded decides which index means which type. With no selection, SelectedIndex is -1
    ''' and Typ becomes -1.
    ''' </summary>
    Private Property Typ As Short
        Get
            Return CShort(ComboBoxTyp.SelectedIndex)
        End Get
        Set(ByVal value As Short)
            ComboBoxTyp.SelectedIndex = value
        End Set
    End Property
    Private Property Uebersetzungsverhaeltnis As String
        Get
            Return TextBoxUebersetzung.Text
        End Get
        Set(ByVal value As String)
            TextBoxUebersetzung.Text = value
        End Set
    End Property


    ' Private Methode(n):
    Private Sub Update()
        ' Zeichnet den Zaehler neu nnd aktualisiert sämtliche Eingabefelder
        If _zaehler IsNot Nothing And IsLoaded Then
            Me.Typ = _zaehler.Param_Typ
            Me.Uebersetzungsverhaeltnis = _zaehler.Param_Uebersetzung
            Me.bbc.Objekt = _zaehler
            Me.vcc.VerteilerObjekt = _zaehler
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' Fenster initialisieren
        Title = Translate("Zähler")
        GroupBoxEigenschaften.Header = Translate("Eigenschaften")
        ButtonAccept.Content = Translate("Übernehmen")
        ButtonCancel.Content = Translate("Abbrechen")
        ' EVU_Zaehler is added first and gets index 0, Zwischenzaehler gets index 1; for example,
        ' Param_Typ = 1 selects the second entry.
        ComboBoxTyp.Items.Add(clsZaehler.Bezeichnung(clsZaehler.clsZaehler_Typ.EVU_Zaehler))
        ComboBoxTyp.Items.Add(clsZaehler.Bezeichnung(clsZaehler.clsZaehler_Typ.Zwischenzaehler))
        LabelTyp.Content = Translate("Typ:")
        LabelUebersetzung.Content = Translate("Übersetzungsverhältnis:")
        ' This covers the case where Zaehler was assigned before the window loaded, when the
        ' setter's Update skipped filling the fields.
        Update()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click
        ' Even when nothing is written back, the dialog still reports DialogResult True.
        If _zaehler IsNot Nothing And IsLoaded Then
            Me.bbc.AcceptChanges()
            _zaehler.Param_Typ = Me.Typ
            _zaehler.Param_Uebersetzung = Me.Uebersetzungsverhaeltnis
            Me.vcc.AcceptChanges()
            _zaehler.Netz.Anlage.DeleteImportEintraege(_zaehler)
        End If
        Me.DialogResult = True
        Me.Close()
    End Sub

End Class
