' Shows a set of equivalent circuit diagrams one at a time, with a row of numbered buttons plus
' Previous and Next for moving between them. On load it creates one button per diagram counted by
' ESB_Base.AnzahlSchaltbilder, each keeping its zero-based index in Tag. Every way of choosing a
' diagram sets SelectedButtonIndex and then calls WaehleESB. WaehleESB builds the diagram on first
' use, caches it in ESB_Liste and places it in ViewPageContainer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports WPFControls
Imports InstromKernel

Public Class ErsatzschaltbilderDialog
    ''' <summary>
    ''' Diagram cache indexed like ib_Liste; it starts with only entry 0 and WaehleESB grows it on
    ''' demand, so a slot may be Nothing or lie beyond the upper bound.
    ''' </summary>
    Dim ESB_Liste() As ESB_Base
    Dim ib_Liste As List(Of ImageButton)
    Dim ButtonIndex_max As Integer      'Höchster Index in ib_Liste bzw. ESB_Liste
    Dim SelectedButtonIndex As Integer = 0

    Public Sub New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Dim res = Anwendung.Resources
        'Texte übertragen:
        Me.Title = res.Text("Ersatzschaltbilder")
        ToolTipService.SetToolTip(ReturnButton, res.Text("Tooltip_Fenster_Schliessen"))
        ToolTipService.SetToolTip(PreviousButton, res.Text("Tooltip_Previous", res.Text("Bild")))
        ToolTipService.SetToolTip(NextButton, res.Text("Tooltip_Next", res.Text("Bild")))

    End Sub

    Private Sub ErsatzschaltbilderDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The checkbox mirrors the flag kept on the ESB_Base type, so the setting carries over to
        ' later instances of this dialog.
        chkWertAnzeigen.IsChecked = ESB_Base.WerteAnzeigen
        ReDim ESB_Liste(0)
        ESB_Liste(0) = ESB_Base.CreateESB(0)
        ButtonIndex_max = ESB_Base.AnzahlSchaltbilder - 1
        ib_Liste = New List(Of ImageButton)
        ButtonPanel.Children.Clear()                 'Panel mit Buttons füllen
        For i = 0 To ButtonIndex_max
            Dim ib_nv = New ImageButton
            ib_nv.Name = "Button" & i.ToString
            With ib_nv
                .Content = (i + 1).ToString
                .HorizontalAlignment = Windows.HorizontalAlignment.Center
                .HorizontalContentAlignment = Windows.HorizontalAlignment.Center
                .VerticalContentAlignment = Windows.VerticalAlignment.Center
                .FontSize = 24
                .HorizontalAlignment = Windows.HorizontalAlignment.Center
                .Tag = i			        'Indexwert ib_Liste und ESB_Liste in Button selbst speichern
                .Margin = New Windows.Thickness(5, 3, 5, 3)
            End With
            AddHandler ib_nv.Click, AddressOf OnButtonClick
            ib_Liste.Add(ib_nv)
            ButtonPanel.Children.Add(ib_nv)
        Next
        SelectedButtonIndex = 0
        WaehleESB()
        NextButton.IsEnabled = (ButtonIndex_max > 0)
        NextButton.Focus()

    End Sub

    Private Sub WaehleESB()
        'Bezeichner in der SelectButton ändern
        Dim ib_nv = ib_Liste(SelectedButtonIndex)
        For Each ib In ib_Liste
            ' Marks only the button whose stored index matches the selection and clears all
            ' others.
            ib.IsSelected = ib.Tag = ib_nv.Tag
        Next
        ' Example: jumping from diagram 1 straight to button 4 (index 3) grows the array from one
        ' slot to four; slots 1 and 2 stay Nothing until the ElseIf branch fills them on a visit.
        If SelectedButtonIndex > UBound(ESB_Liste) Then
            'ESB_Base selbst erstellen
            ReDim Preserve ESB_Liste(SelectedButtonIndex)
            ESB_Liste(SelectedButtonIndex) = ESB_Base.CreateESB(SelectedButtonIndex)
        ElseIf ESB_Liste(SelectedButtonIndex) Is Nothing Then
            ESB_Liste(SelectedButtonIndex) = ESB_Base.CreateESB(SelectedButtonIndex)
        End If
        ' Runs for cached diagrams too, so a WerteAnzeigen change made while another diagram was
        ' shown takes effect here.
        With ESB_Liste(SelectedButtonIndex)             'Darstellung aktualisieren
            .Display()
            .UpdateTextAnzeige()
        End With
        'ESB anzeigen:
        If SelectedButtonIndex = 0 Then ViewPageContainer.Stretch = Stretch.Uniform Else ViewPageContainer.Stretch = Stretch.None
        ViewPageContainer.Child = ESB_Liste(SelectedButtonIndex)
        NextButton.IsEnabled = (SelectedButtonIndex < ButtonIndex_max)
        PreviousButton.IsEnabled = (SelectedButtonIndex > 0)
    End Sub

    Private Sub ReturnButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ReturnButton.Click
        ' Setting DialogResult closes a dialog opened with ShowDialog, which then returns False.
        DialogResult = False
    End Sub

    Private Sub chkWertAnzeigen_Click(sender As Object, e As Windows.RoutedEventArgs) Handles chkWertAnzeigen.Click
        ' Only the diagram currently shown is refreshed; cached ones pick up the flag when
        ' WaehleESB shows them again.
        Dim esb = CType(ViewPageContainer.Child, ESB_Base)
        ESB_Base.WerteAnzeigen = chkWertAnzeigen.IsChecked.Value
        esb.UpdateTextAnzeige()
    End Sub

    Private Sub OnButtonClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ib = CType(sender, ImageButton)		    'Senderbutton auswerten; 
        SelectedButtonIndex = CType(ib.Tag, Integer)
        WaehleESB()
    End Sub

    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles NextButton.Click
        If SelectedButtonIndex < ButtonIndex_max Then
            SelectedButtonIndex += 1
            WaehleESB()
            ' Next has just been disabled, so focus moves to Previous to stay on a usable button.
            If SelectedButtonIndex = ButtonIndex_max Then PreviousButton.Focus() 'wechesln, falls nötig
        End If
    End Sub

    Private Sub PreviousButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles PreviousButton.Click
        If SelectedButtonIndex > 0 Then
            SelectedButtonIndex -= 1
            WaehleESB()
            ' Previous has just been disabled, so focus moves back to Next.
            If SelectedButtonIndex = 0 Then NextButton.Focus()  'wechseln, falls nötig
        End If
    End Sub

End Class
