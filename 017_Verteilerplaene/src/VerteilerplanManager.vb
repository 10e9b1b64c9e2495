Imports InstromKernel
Imports Netzeditor
Imports System.Linq

''' <summary>
''' MANAGER FÜR VERTEILERPLÄNE - INTERFACE ZU VERTEILERPLÄNEN ETC.
''' </summary>
Class VerteilerplanManager
    Implements System.ComponentModel.INotifyPropertyChanged

    ' Private Members
    Private _plaene As New System.Collections.Generic.Dictionary(Of String, Verteilerplan)	' Verteilerpläne
    ''' <summary>
    ''' The plan activated from the management window.
    ''' </summary>
    Private _sel_vplan As Verteilerplan                                                     ' Selected Verteilerplan

    ''' <summary>
    ''' Selected Verteilerplan
    ''' </summary>
    Property SelectedPlan() As Verteilerplan
        Get
            Return _sel_vplan
        End Get
        Set(ByVal value As Verteilerplan)
            ' Compares references, so setting the same plan again raises no event.
            If (_sel_vplan IsNot value) Then
                _sel_vplan = value

                NotifyPropertyChanged("SelectedPlan")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Liste aller Verteilerpläne
    ''' </summary>
    ReadOnly Property Plaene() As System.Collections.Generic.IEnumerable(Of Verteilerplan)
        Get
            ' Live view over the dictionary values, not a copy. Changing _plaene during an
            ' enumeration makes it throw InvalidOperationException.
            Return _plaene.Values
        End Get
    End Property


    ''' <summary>
    ''' Ermittelt, ob ein Verteilerplan mit der angegebenen Bezeichnung bereits existiert.
    ''' Der Vergleich ist NICHT Groß-Kleinschreibungssensitiv, Leerzeichen aber sind relevant.
    ''' </summary>
    ''' <param name="vg">Vergleichstext</param>
    ''' <returns>TRUE, wenn vorhanden, FALSE sonst</returns>
    Function Exists(vg As String) As Boolean
        ' An alle anderen suchen
        For Each p As Verteilerplan In Plaene
            ' Ignores case, so "Haupt" matches "HAUPT". Spaces count, so " Haupt" does not match
            ' "Haupt".
            If (String.Compare(vg, p.Bezeichnung, True) = 0) Then
                Return True
            End If
        Next p

        ' Nicht gefunden
        Return False
    End Function

    ''' <summary>
    ''' Fügt einen neuen leeren Verteilerplan hinzu. der vorübergehend im Pool ist - deswegen sollte er fix an eine Verteilung gebunden werden!
    ''' </summary>
    ''' <returns>Verteilerplan, sofern angelegt, sonst NOTHING.</returns>
    Function AddPlanNew(pOwner As System.Windows.Window) As Verteilerplan
        ' Erstellen mit Wizard
        Dim wiz As Verteilerplaene.Wizard.NewVerteilerplaneWizard = New Verteilerplaene.Wizard.NewVerteilerplaneWizard()
        ' ShowDialog returns a Nullable(Of Boolean), and only a value of True passes here.
        If (wiz.ShowDialog() = True) Then
            Dim vp As Verteilerplan = wiz.CreatedPlan

            If (vp IsNot Nothing) Then
                ' Vorhandenen VP überschreiben
                If (Exists(vp.Bezeichnung)) Then
                    Dim feldname As String = vp.Bezeichnung
                    ' The wizard's new plan is dropped and the existing one is carried on.
                    vp = Plaene.First(Function(p) String.Compare(feldname, p.Bezeichnung, True) = 0)

                    ' Yes clears Lizenzauthentifizierung. Either answer goes on to edit the
                    ' existing plan.
                    If (Rueckfrage(Translate("Es existiert bereits ein Verteilerplan '{0}'. Soll dieser aktualisiert werden?").Replace("{0}", feldname)) = System.Windows.MessageBoxResult.Yes) Then
                        ' Metadaten löschen, um aktualisiert zu werden.
                        vp.Lizenzauthentifizierung = Nothing
                    End If
                End If

                ' Laden und editieren
                Return AddPlanExisting(vp, pOwner)
            End If
        End If

        ' Fehler?
        Return Nothing
    End Function


    ''' <summary>
    ''' Fügt einen existierenden Verteilerplan hinzu.
    ''' </summary>
    Function AddPlanExisting(vp As Verteilerplan, pOwner As System.Windows.Window) As Verteilerplan
        ' Hinzufügen
        If (vp IsNot Nothing) Then
            ' Read before the assignment because ContainsKey is always true afterwards. Only a
            ' plan not yet in the pool raises Add.
            Dim neuvp As Boolean = Not _plaene.ContainsKey(vp.Bezeichnung)
            ' The key is the Bezeichnung at the time of adding, with the default case-sensitive
            ' comparer. The indexer overwrites an entry with the same key instead of throwing.
            _plaene(vp.Bezeichnung) = vp

            ' Verteilerplan anzeigen?
            If (RegDataKonsolidiert.GetSetting("Verteilerplaene", "AutoEdit", "1") <> "0") Then
                ' Öffnen und ggfs. builden
                Dim dlg As VerteilerplanEditDlg = New VerteilerplanEditDlg(vp)
                ' Reached unless the setting AutoEdit is "0". A missing setting falls back to "1".
                dlg.Owner = pOwner
                Dim res As Boolean = dlg.ShowDialog()
                ' CheckBuild runs only on accept. A cancelled plan still stays in the pool,
                ' unbuilt.
                If (res = True) Then
                    ' Build vorab, damit alle Objekte im Compositum aktualisiert sind
                    vp.CheckBuild()

                End If
            End If

            ' Notify
            If (neuvp) Then
                ' Raised after the dialog, so listeners see the edited values.
                NotifyCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedAction.Add, vp)
            End If
            Return vp
        End If

        ' Returned only when vp is Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Löscht den angegebenen Verteilerplan und die ihm zugeordneten Objekte.
    ''' </summary>
    ''' <param name="vp">Zu löschender Verteilerplan.</param>
    Sub RemovePlan(vp As Verteilerplan)
        ' Looks the plan up by its current Bezeichnung. If that no longer matches its key, nothing
        ' is removed and no event is raised.
        If (vp IsNot Nothing AndAlso _plaene.ContainsKey(vp.Bezeichnung)) Then
            _plaene.Remove(vp.Bezeichnung)

            ' Notify
            NotifyCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedAction.Remove, vp)
        End If
    End Sub


#Region "INotifyPropertyChanged Members"

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' A plain event reusing the standard event args. The class does not implement
    ''' INotifyCollectionChanged.
    ''' </summary>
    Public Event CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

    ''' <summary>
    ''' Sendet ein "Änderung"-Event.
    ''' </summary>
    ''' <param name="name">Bezeichner des geänderten Property.</param>
    Private Sub NotifyPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(name))
    End Sub

    ''' <summary>
    ''' Information über eine Änderung in der überwachten Sammlung.
    ''' </summary>
    ''' <param name="vp">Überwachtes Objekt.</param>
    Private Sub NotifyCollectionChanged(action As System.Collections.Specialized.NotifyCollectionChangedAction, vp As Verteilerplan)
        RaiseEvent CollectionChanged(Me, New System.Collections.Specialized.NotifyCollectionChangedEventArgs(action, vp))
    End Sub

#End Region

#Region "Singleton"

    ' Singleton Members
    Private Shared _vpManager As VerteilerplanManager


    ''' <summary>
    ''' Instanz des Singletons
    ''' </summary>
    Shared ReadOnly Property Instance() As VerteilerplanManager
        Get
            ' Nothing until Create has been called.
            Return _vpManager
        End Get
    End Property

    ''' <summary>
    ''' Erstellt eine neue VerteilerplanManager-Instanz.
    ''' </summary>
    Shared Sub Create()
        ' Later calls keep the first instance.
        If (_vpManager Is Nothing) Then
            _vpManager = New VerteilerplanManager
        End If
    End Sub

#End Region


End Class
