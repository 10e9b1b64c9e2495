''' <summary>
''' Edits a comment box (clsKommentar): name, BMK, comment and the distribution-board settings.
''' </summary>
Partial Public Class dlgKommentar
    Inherits System.Windows.Window

    Public Property Kommentar As clsKommentar

    ''' <summary>
    ''' The dialog hands the comment to both child controls only once the window has loaded, so
    ''' Kommentar must be set before the dialog is shown.
    ''' </summary>
    Private Sub dlgKommentar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = clsETNetz.ClassIDName(clsDef.enmClassID.Kommentar)
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")
        bbc.Objekt = Kommentar
        vcc.VerteilerObjekt = Kommentar
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click
        ' Changes are written only if a comment is set and the window has loaded, that is, after
        ' the controls were bound; the import entries are deleted only after both controls have
        ' written their changes.
        If Kommentar IsNot Nothing And Me.IsLoaded Then
            bbc.AcceptChanges()
            vcc.AcceptChanges()
            Kommentar.Netz.Anlage.DeleteImportEintraege(Kommentar)
        End If
        Me.DialogResult = True
        Me.Close()
    End Sub

End Class
