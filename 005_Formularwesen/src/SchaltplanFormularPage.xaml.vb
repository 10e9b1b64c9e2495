' Hosts a form page inside a fixed-size frame and fills its title block with project, company and
' page data. The constructor sizes the border to the form's page size, picks margins by
' orientation and puts the form into the frame. SetContext stores the page number, page count and
' project, then fills the text blocks; the Loaded handler fills them again. Both fill paths read
' the stored project, so SetContext has to run before the page loads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Netzeditor
Imports InstromKernel

Public Class SchaltplanFormularPage
    Inherits Page
    Implements IFormularPage

#Region "sichtbarkeit legende"
    ''' <summary>
    ''' Defaults to True, but SetContext overwrites it with the value from the form group's
    ''' configuration.
    ''' </summary>
    Public Shared ReadOnly IsLegendeVisibleProperty As DependencyProperty = _
        DependencyProperty.Register("IsLegendeVisible", GetType(Boolean), GetType(SchaltplanFormularPage), New FrameworkPropertyMetadata(True))
#End Region

    Private _Projekt As clsProjekt
    Private _Formular As IFormular
    Private _Seite As Integer
    Private _SeitenGesamt As Integer


    Public Sub New(Formular As IFormular)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Formular speichern
        _Formular = Formular
        BorderRoot.Width = Formular.PageSize.Width
        BorderRoot.Height = Formular.PageSize.Height
        'Abstand setzen
        If Formular.PageSize.Height > Formular.PageSize.Width Then
            GridContent.Margin = New Thickness(70, 45, 45, 45)
        Else
            GridContent.Margin = New Thickness(45, 70, 45, 45)
        End If
        'Formular in den Frame hängen
        MyFrame.Content = Formular
    End Sub

    Public ReadOnly Property Formular As IFormular Implements IFormularPage.Formular
        Get
            Return _Formular
        End Get
    End Property


#Region "SichtbarkeitLegende"

    Public Property IsLegendeVisible As Boolean
        Get
            Return Me.GetValue(IsLegendeVisibleProperty)
        End Get
        Set(value As Boolean)
            Me.SetValue(IsLegendeVisibleProperty, value)
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Area left for form content inside the margins, e.g. 842 high in portrait minus 45 top and 45
    ''' bottom gives 752. The legend height is subtracted when the configuration shows the legend;
    ''' this reads the configuration, not IsLegendeVisible.
    ''' </summary>
    Public ReadOnly Property ContentSpace As System.Windows.Size
        Get
            Dim w As Double = Formular.PageSize.Width - GridContent.Margin.Left - GridContent.Margin.Right
            Dim h As Double = Formular.PageSize.Height - GridContent.Margin.Top - GridContent.Margin.Bottom
            If Formular.FormularGruppe.Konfig.IsLegendeVisible Then
                'Höhe der Legende entfernen
                h = h - BorderLegende.Height
            End If
            Return New Size(w, h)
        End Get
    End Property


    ''' <summary>
    ''' Stores the context that updateControls reads, so it must come before any refresh of the
    ''' title block.
    ''' </summary>
    Public Sub SetContext(Seite As Integer, SeitenGesamt As Integer, Projekt As clsProjekt)
        _Projekt = Projekt
        _Seite = Seite
        _SeitenGesamt = SeitenGesamt
        IsLegendeVisible = _Formular.FormularGruppe.Konfig.IsLegendeVisible
        updateControls()
    End Sub


    ''' <summary>
    ''' Copies project, company and page data into the title block text fields, overwriting their
    ''' contents on each call.
    ''' </summary>
    Private Sub updateControls()
        'Firmendaten
        With _Projekt.Benutzerdaten
            tbFirma.Text = .Firma
            ' Trim drops the separating space when one part is blank, and the fax part is left out
            ' when the fax is blank or whitespace.
            tbFirmaDaten.Text = (.Strasse & " " & .Hausnummer).Trim & vbNewLine &
                                (.PLZ & " " & .Ort).Trim & vbNewLine &
                                "Tel.: " & .Telefon & IIf(String.IsNullOrWhiteSpace(.Fax), "", ", Fax: " & .Fax) & vbNewLine &
                                "E-Mail: " & .eMail
        End With
        'Projektdaten
        tbProjektnummer.Text = _Projekt.Deckblatt.Projektnummer
        tbProjektname.Text = _Projekt.Deckblatt.Projektname
        'Kopfdaten
        tbAnlage.Text = _Projekt.Anlage.Bezeichnung
        tbDrucktitel.Text = _Formular.FormularName
        tbErstellungsdatum.Text = _Projekt.Anlage.Gespeichert.ToShortDateString
        tbBearbeiter.Text = _Projekt.Anlage.Anwender
        tbGeprueft.Text = _Projekt.Anlage.geprueft
        tbNorm.Text = _Projekt.Anlage.Norm
        tbUrsprung.Text = _Projekt.Anlage.Ursprung
        tbErsatzFuer.Text = _Projekt.Anlage.Ersatz

        ' For page 2 of 5 this shows "Blatt 2" and "von 5 Bl.".
        tbBlattAktuell.Text = "Blatt " & _Seite
        tbBlattTotal.Text = "von " & _SeitenGesamt & " Bl."
        tbZustand1.Text = _Projekt.Anlage.Zustand1
        tbZustand2.Text = _Projekt.Anlage.Zustand2
        tbZustand3.Text = _Projekt.Anlage.Zustand3
        tbAenderung1.Text = _Projekt.Anlage.Aenderung1
        tbAenderung2.Text = _Projekt.Anlage.Aenderung2
        tbAenderung3.Text = _Projekt.Anlage.Aenderung3
        tbDatum1.Text = _Projekt.Anlage.Datum1
        tbDatum2.Text = _Projekt.Anlage.Datum2
        tbDatum3.Text = _Projekt.Anlage.Datum3
        tbName1.Text = _Projekt.Anlage.Name1
        tbName2.Text = _Projekt.Anlage.Name2
        tbName3.Text = _Projekt.Anlage.Name3
        tbFormulartitel.Text = _Formular.FormularName
        ' Uses today's date, unlike the creation date field, which shows when the project was
        ' saved.
        tbErstelltMit.Text = "Erstellt mit " & Anwendung.ApplicationName & " " & Anwendung.ApplicationVersion & " am " & DateTime.Now.ToShortDateString()
        tbWebsite.Text = "http://www.hersteller.example"
    End Sub

    ''' <summary>
    ''' Fills the fields again on load, so they stay current if the project data changed after
    ''' SetContext.
    ''' </summary>
    Private Sub SchaltplanFormularPage_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        updateControls()
    End Sub


End Class
