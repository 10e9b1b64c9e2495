''' <summary>
''' Edits a switch (clsSchalter): name, BMK, comment and the distribution-board settings.
''' </summary>
Partial Public Class dlgSchalter
    Inherits System.Windows.Window

    Public Property Schalter As clsSchalter

    ''' <summary>
    ''' Both child controls are bound to the switch in the Loaded handler, so the Schalter property
    ''' must be set before the dialog opens.
    ''' </summary>
    Private Sub dlgSchalter_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = clsETNetz.ClassIDName(clsDef.enmClassID.Schalter_Normal)
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")
        bbc.Objekt = Schalter
        vcc.VerteilerObjekt = Schalter
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click
        ' The editors write back only for a set switch and a loaded window; the switch's import
        ' entries are removed only after both have accepted their changes.
        If Schalter IsNot Nothing And Me.IsLoaded Then
            bbc.AcceptChanges()
            vcc.AcceptChanges()
            Schalter.Netz.Anlage.DeleteImportEintraege(Schalter)
        End If
        Me.DialogResult = True
        Me.Close()
    End Sub

End Class
