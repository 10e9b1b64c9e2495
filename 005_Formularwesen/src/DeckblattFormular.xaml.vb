' Shows a cover sheet for the open project. On each Loaded event it sets translated captions on
' the labels. If a project is open, it then copies customer, manufacturer, project, plant, comment
' and user company data into read-only text boxes. Through IFormular it reports a page size taken
' from its FormularGruppe, offers no text export, and wraps itself in a FormularPage for each
' requested page. FormularGruppe must be assigned before the page loads with an open project and
' before PageSize is read.
Imports System.Windows.Controls
Imports Netzeditor

Public Class DeckblattFormular
    Implements Formularwesen.IFormular
    Dim _formularName As String
    Dim _FormularGruppe As FormularGruppe


    ''' <summary>
    ''' Captions are set even when no project is open. Because this runs on every Loaded event,
    ''' reloading the page into the visual tree refreshes both the captions and the data fields.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded


        lbKunde.Text = InstromKernel.Anwendung.Translate("Kunde")
        lbAnlagenbezeichnung.Text = InstromKernel.Anwendung.Translate("Anlagenbezeichnung")
        ' Two translated keys are joined with " / ", so one label covers both manufacturer and
        ' company.
        lbHersteller.Text = InstromKernel.Anwendung.Translate("Hersteller") & " / " & InstromKernel.Anwendung.Translate("Firma")
        lbProjektname.Text = InstromKernel.Anwendung.Translate("Projektname")
        lbProjektnummer.Text = InstromKernel.Anwendung.Translate("Projektnummer")
        lbInstallationsOrt.Text = InstromKernel.Anwendung.Translate("Installationsort")
        lbProjektVerantwortlicher.Text = InstromKernel.Anwendung.Translate("Projektverantwortlicher")
        lbErstellt.Text = InstromKernel.Anwendung.Translate("erstellt")
        lbBearbeitet.Text = InstromKernel.Anwendung.Translate("zuletzt bearbeitet am")

        ' These controls are assigned through Content rather than Text, so they are content
        ' controls rather than text blocks.
        lbBewilligung.Content = InstromKernel.Anwendung.Translate("Bewilligung")
        lbKommentar.Text = InstromKernel.Anwendung.Translate("Kommentar")

        lbTel.Content = InstromKernel.Anwendung.Translate("Telefon")
        lbFax.Content = InstromKernel.Anwendung.Translate("Fax")
        lbEmail.Content = InstromKernel.Anwendung.Translate("Email")

        ' When no project is open, the text boxes keep whatever their markup defines. When one is
        ' open, FormularGruppe must already be set, or the With blocks below fail on Nothing.
        If clsProjekt.IsOpen Then
            With Me.FormularGruppe.Projekt.Deckblatt
                tbKunde1.Text = .Auftraggeber1
                tbKunde2.Text = .Auftraggeber2
                tbHersteller1.Text = .Hersteller1
                tbHersteller2.Text = .Hersteller2
                tbProjektname.Text = .Projektname
                tbProjektnummer.Text = .Projektnummer
                tbInstallationsOrt.Text = .Installationsort
                tbProjektVerantwortlicher.Text = .Verantwortlich
            End With

            With Me.FormularGruppe.Projekt.Anlage
                ' ToShortDateString uses the current culture's short date pattern and drops the
                ' time of day.
                tbErstellt.Text = .Erstellt.ToShortDateString
                tbBearbeitet.Text = .Gespeichert.ToShortDateString
                tbAnlagenbezeichnung.Text = .Bezeichnung
            End With


            tbKommentar.Text = Me.FormularGruppe.Projekt.Anlage.Kommentar

            With Me.FormularGruppe.Projekt.Benutzerdaten
                tbFirma.Text = .Firma
                ' Trim removes the joining space when one part is empty: Strasse "" and Hausnummer
                ' "5" gives "5" rather than " 5".
                tbFirmaStrasse.Text = (.Strasse & " " & .Hausnummer).Trim
                tbFirmaOrt.Text = (.PLZ & " " & .Ort).Trim
                tbTel.Text = .Telefon
                tbFax.Text = .Fax
                tbEmail.Text = .eMail

                tbBewilligung.Text = .Bewilligung
                ' When Bewilligung is Nothing or empty, the whole approval grid is collapsed, so
                ' it takes no layout space instead of showing an empty block.
                If String.IsNullOrEmpty(.Bewilligung) Then
                    GridBewilligung.Visibility = Windows.Visibility.Collapsed
                Else
                    GridBewilligung.Visibility = Windows.Visibility.Visible
                End If

            End With


        End If

    End Sub

    Public Property FormularName As String Implements Formularwesen.IFormular.FormularName
        Get
            Return _formularName
        End Get
        Set(value As String)
            _formularName = value
        End Set
    End Property

    Public Sub PrepareForPrint() Implements Formularwesen.IFormular.PrepareForPrint

    End Sub

    Public Sub PrepareForDisplayMode() Implements Formularwesen.IFormular.PrepareForDisplayMode

    End Sub

    Public ReadOnly Property PageSize As System.Windows.Size Implements Formularwesen.IFormular.PageSize
        Get
            ' Depends on FormularGruppe being set, because its Format and Ausrichtung choose the
            ' dimensions.
            Return Formularwesen.Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    ''' <summary>
    ''' Returning False marks text export as unavailable, and TextExport_ZeilenListe matches this by
    ''' returning an empty list.
    ''' </summary>
    Public Function TextExport_CanExecute() As Boolean Implements Formularwesen.IFormular.TextExport_CanExecute
        Return False
    End Function

    Public Function TextExport_ZeilenListe() As System.Collections.Generic.List(Of String) Implements Formularwesen.IFormular.TextExport_ZeilenListe
        Return New List(Of String)
    End Function

    Public Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As Netzeditor.clsProjekt) As System.Windows.FrameworkElement Implements Formularwesen.IFormular.CreatePage
        ' Each call builds a new FormularPage around this same form instance, passing the page
        ' number, the page total and the project through.
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, False)
    End Function

    Public Property FormularGruppe As FormularGruppe Implements Formularwesen.IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(value As FormularGruppe)
            _FormularGruppe = value
        End Set
    End Property
End Class
