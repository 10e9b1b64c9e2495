' Builds lists of print form groups for a network or a distributor plan and shows them first in a
' selection dialog, then in a form dialog owned by the application's main window. Every group is
' created through AddGruppe, which takes its KonfigurationsGruppe from the shared _StandardKonfig
' dictionary keyed by title, so settings for a title persist across dialog openings.
' StandardDialog first calls CreateGruppenListe, which disables every cached configuration, and
' AddGruppe then re-enables only the ones it adds. The last dialog title and colour are kept in
' shared fields so the one-argument KonfigDialog can reopen the selection with them.
Imports System.Windows

Public Class KonfigurationsListe
    ''' <summary>
    ''' Shared between all methods: written by the three-argument KonfigDialog (only on
    ''' confirmation), StandardDialog and FormularDialog, and read by the one-argument KonfigDialog;
    ''' it stays Nothing until one of those writers runs.
    ''' </summary>
    Private Shared _DialogTitel As String
    Private Shared _DialogTitelHintergrundfarbe As System.Windows.Media.Color = System.Windows.Media.Colors.White
    ''' <summary>
    ''' Holds the list that StandardDialog built most recently.
    ''' </summary>
    Private Shared _StandardGruppenListe As List(Of FormularGruppe)


    ''' <summary>
    ''' The form dialog opens only when the selection dialog returns True, and title and colour are
    ''' stored only in that case, so cancelling keeps the previous values for a later one-argument
    ''' call.
    ''' </summary>
    Public Shared Sub KonfigDialog(ByVal GruppenListe As List(Of FormularGruppe), ByVal DialogTitel As String, ByVal DialogTitelHintergrundfarbe As System.Windows.Media.Color)
        Dim a As New AuswahlDialog(GruppenListe, DialogTitel, DialogTitelHintergrundfarbe)
        If a.ShowDialog().Value Then
            _DialogTitel = DialogTitel
            _DialogTitelHintergrundfarbe = DialogTitelHintergrundfarbe
            Call (New FormularDialog(GruppenListe) With {.Owner = Application.Current.MainWindow}).ShowDialog()
        End If
    End Sub
    Public Shared Sub KonfigDialog(ByVal GruppenListe As List(Of FormularGruppe), ByVal DialogTitel As String)
        KonfigDialog(GruppenListe, DialogTitel, System.Windows.Media.Colors.White)
    End Sub

    ''' <summary>
    ''' Reopens only the selection dialog, using the remembered title and colour, and returns the
    ''' user's choice without opening the form dialog.
    ''' </summary>
    Public Shared Function KonfigDialog(ByVal GruppenListe As List(Of FormularGruppe)) As Boolean
        Dim a As New AuswahlDialog(GruppenListe, _DialogTitel, _DialogTitelHintergrundfarbe)
        Return a.ShowDialog().Value
    End Function

    ''' <summary>
    ''' Keyed by group title; the shown code never removes entries, so every later AddGruppe with
    ''' the same title gets the same KonfigurationsGruppe back and its user settings carry over.
    ''' </summary>
    Private Shared _StandardKonfig As New Dictionary(Of String, KonfigurationsGruppe)
    ''' <summary>
    ''' Zeigt den Dialog "Ausdruck Standard" an
    ''' </summary>
    Public Shared Sub StandardDialog(ByVal Auswahltyp As Netzeditor.clsDef.enmDokumentAuswahltyp, _
                                        ByVal Projekt As Netzeditor.clsProjekt, ByVal netz As Netzeditor.clsNetz)
        ' The list is built before the title is set, and building it also disables all cached
        ' configurations before the used ones are re-enabled.
        _StandardGruppenListe = CreateGruppenListe(netz, Projekt, Auswahltyp)
        Select Case Auswahltyp
            Case Netzeditor.clsDef.enmDokumentAuswahltyp.Gesamt
                _DialogTitel = InstromKernel.Anwendung.Translate("Gesamte Anlage")
                _DialogTitelHintergrundfarbe = System.Windows.Media.Colors.White
            Case Netzeditor.clsDef.enmDokumentAuswahltyp.Aktiv
                ' The print area name is inserted before Translate is called, so the whole
                ' formatted string is passed to the translation.
                _DialogTitel = InstromKernel.Anwendung.Translate(String.Format("Bereich {0}", netz.Druckbereiche.SelectedDruckbereich.Name))
                ' In the Aktiv case the title colour follows the selected print area; the other
                ' two cases use white.
                _DialogTitelHintergrundfarbe = netz.Druckbereiche.SelectedDruckbereich.HintergrundFarbe
            Case Netzeditor.clsDef.enmDokumentAuswahltyp.Alle
                _DialogTitel = InstromKernel.Anwendung.Translate("Alle Bereiche")
                _DialogTitelHintergrundfarbe = System.Windows.Media.Colors.White
        End Select
        ' For a selection type outside the three cases, title and colour keep their previous
        ' values and CreateGruppenListe has returned Nothing.
        Dim a As New AuswahlDialog(_StandardGruppenListe, _DialogTitel, _DialogTitelHintergrundfarbe)
        If a.ShowDialog().Value Then
            Call (New FormularDialog(_StandardGruppenListe) With {.Owner = Application.Current.MainWindow}).ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Zeigt den Formulardialog an
    ''' </summary>
    Public Shared Sub FormularDialog(ByVal GruppenListe As List(Of FormularGruppe), ByVal DialogTitel As String, ByVal DialogTitelHintergrundfarbe As System.Windows.Media.Color)
        ' Unlike KonfigDialog, the title is stored without any selection step, and the form dialog
        ' opens directly.
        _DialogTitel = DialogTitel
        _DialogTitelHintergrundfarbe = DialogTitelHintergrundfarbe
        Call (New FormularDialog(GruppenListe) With {.Owner = Application.Current.MainWindow}).ShowDialog()
    End Sub

    ''' <summary>
    ''' Erzeugt eine Konfiguartionsgruppe und fügt sie in die Liste ein
    ''' </summary>
    Public Shared Function AddGruppe(ByVal ioGruppenListe As List(Of FormularGruppe), ByVal Titel As String, _
                                     ByVal Provider As FormularGruppe.FormularProvider, _
                                     ByVal anlagenplan As Netzeditor.clsNetz, ByVal projekt As Netzeditor.clsProjekt, _
                                     ByVal param As Object) As FormularGruppe
        'gemeinsame Konfigurationsgruppe ermitteln und Namen protokollieren
        Dim Konfiguration As KonfigurationsGruppe = Nothing
        ' Because the key is the title alone, groups with equal titles share one configuration; in
        ' the Alle mode each print area's "Deckblatt" group uses the same KonfigurationsGruppe
        ' object.
        Dim key As String = Titel
        If Not _StandardKonfig.TryGetValue(key, Konfiguration) Then
            Konfiguration = New KonfigurationsGruppe(key)
            _StandardKonfig(key) = Konfiguration
        End If
        'Bei mehreren Seiten Konfiguration angleichen
        If _StandardKonfig.Count > 1 Then Konfiguration.DatenAngleichen(_StandardKonfig.Values(0))

        'Sicherheitshalber
        Konfiguration.IsEnabled = True

        'Provider erstellen
        Dim Gruppe As New FormularGruppe(Konfiguration, Provider, anlagenplan, projekt, param)
        ' The group is appended to the caller's list and also returned, so callers can set flags
        ' such as IsSelected or HasLegende on its configuration.
        ioGruppenListe.Add(Gruppe)
        Return Gruppe
    End Function


    ''' <summary>
    ''' Erzeugt die Initiale Konfiguration für den Aufbauplan
    ''' </summary>
    Public Shared Function DruckeAufbauplan(ByVal plan As Verteilerplaene.Verteilerplan, ByVal projekt As Netzeditor.clsProjekt) As Boolean
        ' Produces a one-group list whose provider receives the plan as its parameter.
        Dim GruppenListe As New List(Of FormularGruppe)
        'Ausgewählter Verteiler
        Dim Gruppe As FormularGruppe = AddGruppe(GruppenListe, "Aufbauplan", AddressOf StandardProvider.ProviderAufbauplan, plan.Anlagenplan, projekt, plan)
        ' Preselected, since it is the only group offered.
        Gruppe.Konfig.IsSelected = True
        Gruppe.Konfig.HasLegende = True

        'Dialog
        FormularDialog(GruppenListe, "Verteilerplan - " & plan.Bezeichnung, System.Windows.Media.Colors.White)
        Return True
    End Function
    ''' <summary>
    ''' Erzeugt die Initiale Konfiguration für die Komponentenliste
    ''' </summary>
    Public Shared Function DruckeAufbauplanKomponentenliste(ByVal plan As Verteilerplaene.Verteilerplan, ByVal projekt As Netzeditor.clsProjekt) As Boolean
        Dim GruppenListe As New List(Of FormularGruppe)
        'Ausgewählter Verteiler
        Dim Gruppe As FormularGruppe = AddGruppe(GruppenListe, "Verteiler-Komponentenliste", AddressOf StandardProvider.ProviderAufbauplanKomponentenliste, plan.Anlagenplan, projekt, plan)
        Gruppe.Konfig.IsSelected = True

        'Dialog
        FormularDialog(GruppenListe, "Verteilerplan - " & plan.Bezeichnung, System.Windows.Media.Colors.White)
        Return True
    End Function
    ''' <summary>
    ''' Erzeugt die Initiale Konfiguration für den Stromlaufplan
    ''' </summary>
    Public Shared Function DruckeStromlaufplan(ByVal plan As Verteilerplaene.Verteilerplan, ByVal projekt As Netzeditor.clsProjekt) As Boolean
        ' Checked before any group is built; on failure only a message is shown and False is
        ' returned without a dialog.
        If Not plan.SLP.IsZusammenhaengend Then
            InstromKernel.Anwendung.Hinweis("Der Stromlaufplan kann nicht gedruckt werden, weil er nicht zusammenhängend ist.", "", System.Windows.MessageBoxButton.OK, Nothing)
            Return False
        End If

        Dim GruppenListe As New List(Of FormularGruppe)
        'Stromlaufplan
        Dim Gruppe As FormularGruppe = AddGruppe(GruppenListe, "Stromlaufplan", AddressOf StandardProvider.ProviderStromlaufplan, plan.Anlagenplan, projekt, plan)
        Gruppe.Konfig.IsSelected = True
        Gruppe.Konfig.HasLegende = True
        Gruppe.Konfig.IsContentZoomable = True

        'Dialog
        FormularDialog(GruppenListe, "Verteilerplan - " & plan.Bezeichnung, System.Windows.Media.Colors.White)
        Return True
    End Function
    ''' <summary>
    ''' Erzeugt die Initiale Konfiguration
    ''' </summary>
    Private Shared Function CreateGruppenListe(ByVal Netz As Netzeditor.clsNetz, ByVal projekt As Netzeditor.clsProjekt, ByVal AuswahlTyp As Netzeditor.clsDef.enmDokumentAuswahltyp) As List(Of FormularGruppe)
        ' Resets every stored configuration so that titles not added in this pass stay disabled.
        For Each SeitenGruppe In _StandardKonfig
            SeitenGruppe.Value.IsEnabled = False
        Next

        Select Case AuswahlTyp
            Case Netzeditor.clsDef.enmDokumentAuswahltyp.Aktiv
                ' The selected print area becomes the parameter passed to every provider.
                Return AddStandardgruppen(Netz, projekt, AuswahlTyp, Netz.Druckbereiche.SelectedDruckbereich)
            Case Netzeditor.clsDef.enmDokumentAuswahltyp.Alle
                Dim L As New List(Of FormularGruppe)
                ' One full set of groups per print area, concatenated in area order; with three
                ' areas the result holds three "Deckblatt" groups that share one configuration.
                For Each Druckbereich As Netzeditor.Druckbereich In Netz.Druckbereiche.Druckbereiche
                    L.AddRange(AddStandardgruppen(Netz, projekt, AuswahlTyp, Druckbereich))
                Next
                Return L
            Case Netzeditor.clsDef.enmDokumentAuswahltyp.Gesamt
                ' No print area is passed, so the providers receive Nothing as parameter.
                Return AddStandardgruppen(Netz, projekt, AuswahlTyp)
        End Select
        ' Reached only for selection types other than the three handled ones.
        Return Nothing
    End Function
    ''' <summary>
    ''' Fügt Formulare hinzu
    ''' </summary>
    Private Shared Function AddStandardgruppen(ByVal Netz As Netzeditor.clsNetz, ByVal projekt As Netzeditor.clsProjekt, ByVal AuswahlTyp As Netzeditor.clsDef.enmDokumentAuswahltyp, Optional ByVal param As Object = Nothing) As List(Of FormularGruppe)
        ' The order of the AddGruppe calls below is the order of the groups in the returned list.
        Dim GruppenListe As New List(Of FormularGruppe)

        'Deckblatt/Inhaltsverzeichnis zuerst
        AddGruppe(GruppenListe, "Deckblatt", AddressOf StandardProvider.ProviderDeckblatt, Netz, projekt, param)

        'Standardgruppen
        'Stückliste
        AddGruppe(GruppenListe, "Stücklisten (Gesamt)", AddressOf StandardProvider.ProviderStuecklisteGesamt, Netz, projekt, param)
        AddGruppe(GruppenListe, "Stücklisten (nach Anlagen)", AddressOf StandardProvider.ProviderStuecklisteAnlagen, Netz, projekt, param)
        ' The per-distributor parts list is added only for the whole installation.
        If AuswahlTyp = Netzeditor.clsDef.enmDokumentAuswahltyp.Gesamt Then
            AddGruppe(GruppenListe, "Stücklisten (nach Verteilern)", AddressOf StandardProvider.ProviderStuecklisteNachVerteilern, Netz, projekt, param)
        End If
        AddGruppe(GruppenListe, "Selektivität", AddressOf StandardProvider.ProviderSelektivitaet, Netz, projekt, param)
        AddGruppe(GruppenListe, "Zweige", AddressOf StandardProvider.ProviderZweige, Netz, projekt, param)
        AddGruppe(GruppenListe, "Verbraucher", AddressOf StandardProvider.ProviderVerbraucher, Netz, projekt, param)

        ' Calculation results need both a non-basic edition and a network that has been
        ' calculated or checked (outside edit mode no results exist). Test results below need
        ' only the second.
        If Not InstromKernel.Anwendung.IstBasisversion Then
            If Netz.ButtonStatus <> Netzeditor.clsDef.enmButtonStatus.Edit Then
                AddGruppe(GruppenListe, "Ergebnisse Berechnung", AddressOf StandardProvider.ProviderErgebnisseBerechnung, Netz, projekt, param)
            End If
        End If
        ' Test results depend only on the network not being in edit mode, not on the edition.
        If Netz.ButtonStatus <> Netzeditor.clsDef.enmButtonStatus.Edit Then
            AddGruppe(GruppenListe, "Ergebnisse Prüfung", AddressOf StandardProvider.ProviderErgebnissePruefung, Netz, projekt, param)
        End If

        'Anlagenplan 
        Dim p As FormularGruppe
        ' The layout plan gets a legend and zoomable content.
        p = AddGruppe(GruppenListe, "Anlagenplan", AddressOf StandardProvider.ProviderAnlagenplan, Netz, projekt, param)
        p.Konfig.HasLegende = True
        p.Konfig.IsContentZoomable = True

        ' Distributor layout, component and circuit plans are added only for the whole
        ' installation, after the layout plan.
        If AuswahlTyp = Netzeditor.clsDef.enmDokumentAuswahltyp.Gesamt Then
            ' Verteilerplan Aufbaupläne
            Dim g As FormularGruppe = AddGruppe(GruppenListe, "Verteiler-Aufbaupläne", AddressOf StandardProvider.ProviderAufbauplaene, Netz, projekt, param)
            g.Konfig.HasLegende = True

            ' Verteilerplan Aufbaupläne per Verteiler
            AddGruppe(GruppenListe, "Verteiler-Komponentenlisten", AddressOf StandardProvider.ProviderAufbauplanKomponentenlisten, Netz, projekt, param)

            ' Verteilerplan Stromlaufpläne
            Dim gSLP As FormularGruppe = AddGruppe(GruppenListe, "Verteiler-Stromlaufpläne", AddressOf StandardProvider.ProviderStromlaufplaene, Netz, projekt, param)
            gSLP.Konfig.HasLegende = True
            gSLP.Konfig.IsContentZoomable = True
        End If

        Return GruppenListe
    End Function

End Class
