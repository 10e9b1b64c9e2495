''' <summary>
''' Interaktionslogik für VerteilerVerwaltungFenster.xaml
''' </summary>
Partial Public Class VerteilerVerwaltungFenster
    Inherits System.Windows.Window

    ''' <summary>
    ''' Filled once on Loaded from the manager's plans and then kept in step by hand: the New
    ''' handler adds the returned plan and the Delete handler removes it, because this window does
    ''' not listen to the manager's CollectionChanged event.
    ''' </summary>
    Private _verteiler As System.Collections.ObjectModel.ObservableCollection(Of Verteilerplan) = New System.Collections.ObjectModel.ObservableCollection(Of Verteilerplan)

    Public ReadOnly Property Verteiler() As System.Collections.ObjectModel.ObservableCollection(Of Verteilerplan)
        Get
            Return _verteiler
        End Get
    End Property

    Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Delete, Edit and Activate all act on the selected row, so they are enabled only while a row
    ''' is selected; New and Close stay enabled. This runs after loading and on every selection
    ''' change.
    ''' </summary>
    Private Sub UpdateControls()
        ButtonDelete.IsEnabled = (PlaeneGrid.SelectedItem IsNot Nothing)
        ButtonEdit.IsEnabled = (PlaeneGrid.SelectedItem IsNot Nothing)
        ButtonOpen.IsEnabled = (PlaeneGrid.SelectedItem IsNot Nothing)
    End Sub


    Private Sub VerteilerVerwaltungFenster_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' The plans appear in whatever order the manager's dictionary returns its values.
        For Each vp As Verteilerplan In VerteilerplanManager.Instance.Plaene
            Verteiler.Add(vp)
        Next vp

        ButtonNew.Content = InstromKernel.Anwendung.Translate("Neu")
        ButtonDelete.Content = InstromKernel.Anwendung.Translate("Löschen")
        ButtonEdit.Content = InstromKernel.Anwendung.Translate("Bearbeiten")
        ButtonOpen.Content = InstromKernel.Anwendung.Translate("Aktivieren")
        ButtonCancel.Content = InstromKernel.Anwendung.Translate("Schließen")

        Column1.Header = InstromKernel.Anwendung.Translate("Bezeichnung")
        Column2.Header = InstromKernel.Anwendung.Translate("BMK")
        Column3.Header = InstromKernel.Anwendung.Translate("Hersteller")
        Column4.Header = InstromKernel.Anwendung.Translate("Typbezeichnung")

        ' No row is selected right after loading, so the three row buttons start disabled.
        UpdateControls()

    End Sub

    ''' <summary>
    ''' A double-click does the same as Activate. It sets the manager's SelectedPlan, which raises
    ''' PropertyChanged only when the plan differs, and then closes the window.
    ''' </summary>
    Private Sub PlaeneGrid_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles PlaeneGrid.MouseDoubleClick
        If (PlaeneGrid.SelectedItem IsNot Nothing) Then
            Dim vp As Verteilerplan = PlaeneGrid.SelectedItem

            VerteilerplanManager.Instance.SelectedPlan = vp
            Me.Close()
        End If
    End Sub

    Private Sub GridViewVerteiler_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles PlaeneGrid.SelectionChanged
        UpdateControls()
    End Sub


    Private Sub ButtonNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonNew.Click
        ' AddPlanNew runs the wizard and may open the edit dialog, owned by this window's Owner
        ' rather than by this window. It returns Nothing when the wizard is cancelled or creates
        ' no plan, and then nothing is added here.
        Dim vp As Verteilerplan = VerteilerplanManager.Instance.AddPlanNew(Me.Owner)
        If (vp IsNot Nothing) Then
            Verteiler.Add(vp)
        End If
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonDelete.Click
        If (PlaeneGrid.SelectedItem IsNot Nothing) Then
            Dim vp As Verteilerplan = PlaeneGrid.SelectedItem
            ' The text is translated first and "{0}" is replaced afterwards, so the translated
            ' string must keep the placeholder. On Yes, the plan is removed from the manager by
            ' its Bezeichnung key and then from this list.
            If (InstromKernel.Anwendung.Rueckfrage(InstromKernel.Anwendung.Translate("Soll der Verteilerplan '{0}' gelöscht werden?").Replace("{0}", vp.Bezeichnung), "", System.Windows.MessageBoxButton.YesNo, Nothing) = System.Windows.MessageBoxResult.Yes) Then
                VerteilerplanManager.Instance.RemovePlan(vp)
                Verteiler.Remove(vp)
            End If
        End If
    End Sub

    Private Sub ButtonEdit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonEdit.Click
        If (PlaeneGrid.SelectedItem IsNot Nothing) Then
            Dim vp As Verteilerplan = PlaeneGrid.SelectedItem

            ' Accepting writes the entered values straight into vp; cancelling leaves the plan
            ' unchanged.
            Dim dlg As VerteilerplanEditDlg = New VerteilerplanEditDlg(vp)
            dlg.Owner = Me
            Dim res As Boolean = dlg.ShowDialog()

        End If
    End Sub


    Private Sub ButtonOpen_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonOpen.Click
        If (PlaeneGrid.SelectedItem IsNot Nothing) Then
            Dim vp As Verteilerplan = PlaeneGrid.SelectedItem

            VerteilerplanManager.Instance.SelectedPlan = vp
            Me.Close()
        End If

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
End Class
