' Lets the user rename a Verteilung and, when the object on its output terminal Klemme is a
' clsZweig, that branch too. The caller must set Verteilung and Klemme before the dialog loads. On
' load the dialog reads the current names into the text boxes. On accept it writes them back, then
' calls DeleteImportEintraege on the Verteilung. Both buttons close the dialog with a
' DialogResult.
Imports System.Windows
Imports System.Windows.Controls
Imports Netzeditor
Imports SyviNor.AppError
Imports InstromKernel.Anwendung


Public Class dlgVerteilung

    Public Property Verteilung As clsVerteilung
    Public Property Klemme As Short

    Private _AnschlussObjekt As clsObjekt

    Private Sub dlgVerteilung_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' No other line assigns _AnschlussObjekt, so the clsZweig checks here and on accept
            ' depend on what this call leaves in it. If Verteilung is Nothing, the exception is
            ' reported through Message instead.
            _Verteilung.Get_ConnectionOUT(_AnschlussObjekt, Klemme)
            TextBoxNameKnoten.Text = _Verteilung.Param_Name
            ' For example, Klemme = 3 gives the translated "Verteilung" followed by " - Abgang
            ' Nummer 3".
            Me.Title = Translate("Verteilung") & " - Abgang Nummer " & Klemme.ToString
            GroupBoxNameKnoten.Header = Translate("Bezeichnung des Knotens")
            If TypeOf _AnschlussObjekt Is clsZweig Then
                GroupBoxNameZweig.Header = Translate("Bezeichnung des Zweiges")
                TextBoxNameZweig.Text = _AnschlussObjekt.Param_Name
            Else
                GroupBoxNameZweig.Visibility = Visibility.Collapsed
            End If
            ButtonAccept.Content = Translate("Übernehmen")
            ButtonCancel.Content = Translate("Abbrechen")
            TextBoxNameKnoten.ToolTip = Translate("Neue Zeile mit <Shift>+<Enter>")
            GroupBoxNameZweig.ToolTip = Translate("Neue Zeile mit <Shift>+<Enter>")
        Catch ex As Exception
            Message(ex, False)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click

        ' Ok-Button

        If _Verteilung IsNot Nothing And IsLoaded Then
            _Verteilung.Param_Name = TextBoxNameKnoten.Text
            If TypeOf _AnschlussObjekt Is clsZweig Then
                _AnschlussObjekt.Param_Name = TextBoxNameZweig.Text
            End If
            _Verteilung.Netz.Anlage.DeleteImportEintraege(_Verteilung)
        End If
        Me.DialogResult = True
        Me.Close()

    End Sub

End Class
