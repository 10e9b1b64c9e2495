Imports System.Windows.Controls
Imports InstromKernel

''' <summary>
''' Dialog für das Editieren einer allgemeinen Komponente
''' </summary>
Partial Public Class VAP_AllgKompDlg

    Private _komp As VAP_AllgKomponente

    Public Property Komponente As VAP_AllgKomponente
        Get
            Return _komp
        End Get
        Set(value As VAP_AllgKomponente)
            ' Only a different instance reloads the fields. Assigning the same component again
            ' keeps whatever is in the controls.
            If Not Object.ReferenceEquals(_komp, value) Then
                _komp = value

                UpdateData()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    '''  Konstruktor
    ''' </summary>
    ''' <param name="k">Verteilerkomponente die editiert werden soll</param>
    Public Sub New(ByVal k As VAP_AllgKomponente)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' This is set after InitializeComponent because the setter fills GCC and the text
        ' boxes at once.
        Me.Komponente = k
    End Sub

    ''' <summary>
    ''' übernimmt die Daten vom Plan zum Fenster
    ''' </summary>
    Private Sub UpdateData()
        If Not Komponente Is Nothing Then

            GCC.IsReiheneinbaumodul = Komponente.IsReiheneinbaumodul
            GCC.VAPBreite = Komponente.VAPBreite
            GCC.VAPHoehe = Komponente.VAPHoehe

            GCC.PLE = Komponente.PLE
            Me.txtBezeichnung.Text = Komponente.Bezeichnung
            Me.txtArtikeltyp.Text = Komponente.Artikeltyp
        End If
    End Sub

    Private Sub VerteilerplanEditDlg_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Übersetzung
        Me.Title = Anwendung.Translate("Allgemeine Komponente")
        Me.gbox.Header = Anwendung.Translate("Eigenschaften")
        ' The colon is added after translation so the key is the bare word.
        Me.LabelBezeichnung.Content = Anwendung.Translate("Bezeichnung") & ":" 'Label "Bezeichnung"
        Me.LabelArtikeltyp.Content = Anwendung.Translate("Artikeltyp") & ":" 'Label "Artikeltyp"
        Me.ButtonAccept.Content = Anwendung.Translate("Übernehmen") 'Accept-Button
        Me.ButtonCancel.Content = Anwendung.Translate("Abbrechen") 'Cancel-Button
    End Sub

    ''' <summary>
    ''' wenn mein auf "Übernehmen" klickt, wird das Fenster geschlossen, und die Daten übernommen
    ''' </summary>
    Private Sub ButtonAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        ' Edits live only in the controls until this point, so Cancel leaves the component
        ' unchanged. Without a component the dialog still closes with True.
        If Not Komponente Is Nothing Then
            Komponente.VAPBreite = GCC.VAPBreite
            Komponente.VAPHoehe = GCC.VAPHoehe
            Komponente.PLE = GCC.PLE
            Komponente.SetReiheneinbaumodul(GCC.IsReiheneinbaumodul)

            Komponente.Bezeichnung = txtBezeichnung.Text
            Komponente.Artikeltyp = txtArtikeltyp.Text
        End If

        ' DialogResult can only be set when the window was opened with ShowDialog. With Show,
        ' WPF throws.
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' wenn auf "Abbrechen" geklickt wird, wird das Fenster geschlossen und es passiert sonst nichts.
    ''' </summary>
    Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' The button has IsCancel, so Escape ends up here as well.
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
