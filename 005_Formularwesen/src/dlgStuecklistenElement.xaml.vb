' Edits one StuecklistenEintrag in a WPF dialog. On load, the entry's Ort, Anlage, Bezeichnung,
' Daten and Menge values are copied into text boxes, and the captions are set from translated
' texts. Accept checks the boxes, writes them back into the same object and closes with a true
' DialogResult. Cancel closes with false and writes nothing back.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Xml.XPath
Imports System.Windows.Threading
Imports InstromKernel

''' <summary>
''' Interaction logic for dlgStuecklistenElement.xaml
''' </summary>
''' 
Partial Public Class dlgStuecklistenElement

    ''' <summary>
    ''' Must be set before the window loads, since both loading and accepting read it; the caller
    ''' sees the edits on this same object.
    ''' </summary>
    Public Property StuecklistenEintrag As Netzeditor.ManuelleStueckliste

    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        ' Any exception here only beeps and keeps the dialog open, so DialogResult is not set.
        Try

            ''Sind Orts- und Anlagefeld beide leer, 
            ''wird als Ort "Sonstiges" hineingeschrieben,
            ''um Unkorrektheiten in den Clientdaten zu verhindern!

            If String.IsNullOrEmpty(Me.BezeichnungTextBox.Text) Then
                ' An empty Bezeichnung blocks acceptance: a hint is shown and the dialog stays
                ' open.
                Anwendung.Hinweis(Format(Anwendung.Translate("Die Angaben für {0} fehlen!", "Bezeichnung"), ""), "", MessageBoxButton.OK, Nothing)
                Exit Sub
            Else
                If String.IsNullOrEmpty(Me.OrtTextBox.Text) AndAlso String.IsNullOrEmpty(Me.AnlageTextBox.Text) Then
                    ' The default goes into the box itself, so it is what gets copied to Ort
                    ' below.
                    Me.OrtTextBox.Text = "Sonstiges"
                End If
            End If

            With StuecklistenEintrag
                .Ort = Me.OrtTextBox.Text
                .Anlage = Me.AnlageTextBox.Text
                .Bezeichnung = Me.BezeichnungTextBox.Text
                .Daten = DatenTextBox.Text
                .Menge = Me.MengeTextBox.Text
            End With

        Catch ex As Exception
            Beep()
            Exit Sub
        End Try

        ' Reached only after the copy succeeded, so true means the entry now holds the box values.
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        DialogResult = False
        Me.Close()
    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        With StuecklistenEintrag
            OrtTextBox.Text = .Ort
            AnlageTextBox.Text = .Anlage
            BezeichnungTextBox.Text = .Bezeichnung
            DatenTextBox.Text = .Daten
            MengeTextBox.Text = .Menge
        End With

        ' Captions come from Anwendung.Translate at load time rather than from fixed text.
        ElementGroupBox.Header = Anwendung.Translate("Stücklisten Eintrag")

        OrtLabel.Content = Anwendung.Translate("Ort")
        AnlageLabel.Content = Anwendung.Translate("Anlage")
        BezeichnungLabel.Content = Anwendung.Translate("Bezeichnung")
        DatenLabel.Content = Anwendung.Translate("Daten")
        MengeLabel.Content = Anwendung.Translate("Menge")

        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        Title = Anwendung.Translate("Stückliste")

    End Sub

End Class
