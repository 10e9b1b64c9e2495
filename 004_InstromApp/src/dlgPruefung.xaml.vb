' Shows a WPF dialog whose eleven fixed grid rows list check methods in one of two modes:
' configuration, where each row's label and checkbox show and edit the test parameters, and check,
' where each row shows a colored result symbol. Setting the parameters, results or mode reruns
' Update, which finds row controls by name, so the order of the method list decides which row each
' method uses. Accept writes checkbox states back to the parameter object in that same order. The
' caller reads DialogButtonResult after the window closes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports InstromKernel
Imports InstromKernel.Anwendung
Imports Netzeditor

Public Class dlgPruefung

    Public Enum enmDialogModus
        Konfiguration = 0
        Pruefung = 1
    End Enum

    Const Zeichen_no As String = "û" ' Wingdings "No ride symbol" 
    Const Zeichen_fehler As String = "ú" ' Wingding2 "light X"
    Const Zeichen_ok As String = "ü" ' Wingding3 "Check mark, thick"

    ''' <summary>
    ''' Starts in configuration, so any Update before the mode is set uses the configuration layout.
    ''' </summary>
    Private _modus As enmDialogModus = enmDialogModus.Konfiguration
    Private _Projekt As clsProjekt
    Private _pruefParameter As clsPruefParam
    Private _pruefErgebnisse As clsPruefErgebnisse

    ''' <summary>
    ''' Starts as Cancel, so closing the window without pressing a button reports Cancel.
    ''' </summary>
    Private _dialogButtonResult As MessageBoxResult = MessageBoxResult.Cancel


    Property Projekt As clsProjekt
        Get
            Return _Projekt
        End Get
        Set(value As clsProjekt)
            _Projekt = value
        End Set
    End Property

    ''' <summary>
    ''' The setter refreshes the grid at once; Window_Loaded runs Update again, after the captions
    ''' are set.
    ''' </summary>
    Property PruefungsParameter() As clsPruefParam
        Set(ByVal pruefParam As clsPruefParam)
            _pruefParameter = pruefParam
            Update()
        End Set
        Get
            PruefungsParameter = _pruefParameter
        End Get
    End Property

    Property PruefungsErgebnisse() As clsPruefErgebnisse
        Set(ByVal pruefErgebnisse As clsPruefErgebnisse)
            _pruefErgebnisse = pruefErgebnisse
            Update()
        End Set
        Get
            PruefungsErgebnisse = _pruefErgebnisse
        End Get
    End Property


    Property DialogModus() As enmDialogModus
        Set(ByVal modeDialog As enmDialogModus)
            _modus = modeDialog
            Update()
        End Set
        Get
            DialogModus = _modus
        End Get
    End Property

    ReadOnly Property DialogButtonResult() As MessageBoxResult
        Get
            Return _dialogButtonResult
        End Get
    End Property

    ''' <summary>
    ''' Configuration mode uses the parameter list. Check mode collects the keys of the result
    ''' dictionary in its enumeration order. Returns Nothing when the object needed for the current
    ''' mode is not set.
    ''' </summary>
    Private ReadOnly Property Methoden As List(Of String)
        Get
            If Not _pruefParameter Is Nothing AndAlso _modus = enmDialogModus.Konfiguration Then
                Return _pruefParameter.ParameterListe

            ElseIf Not _pruefErgebnisse Is Nothing AndAlso _modus = enmDialogModus.Pruefung Then
                Dim methods As New List(Of String)
                For Each kvp As KeyValuePair(Of String, clsPruefErgebnisse.clsPruefung) In _pruefErgebnisse.Typ
                    methods.Add(kvp.Key)
                Next
                Return methods
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Works in three passes: fill each row's content for the current mode, show either the
    ''' checkbox or the result text in each listed row, then set the buttons and group caption.
    ''' </summary>
    Private Sub Update()
        Dim lMethods As List(Of String) = Methoden

        Dim row As Integer = 0
        Dim chk As CheckBox
        If _modus = enmDialogModus.Konfiguration Then
            For Each methode As String In lMethods
                ' Row n uses controls named by its index, so the third method (row 2) uses
                ' LabelRow2Column0 and CheckBoxRow2Column1.
                Dim lbl As Label = GridPruefung.FindName(String.Format("LabelRow{0}Column0", row))
                chk = GridPruefung.FindName(String.Format("CheckBoxRow{0}Column1", row))
                lbl.Content = _pruefParameter.Bezeichnung(methode)
                chk.IsChecked = _pruefParameter.Pruefen(methode)
                row += 1
            Next
        ElseIf _modus = enmDialogModus.Pruefung Then
            For Each methode As String In lMethods
                Dim tb As TextBlock = GridPruefung.FindName(String.Format("TextBlockRow{0}Column2", row))
                SetPruefErgebnis(methode, tb)
                row += 1
            Next
        End If

        ' Rows past the end of the method list are left as they are.
        row = 0
        Dim tbResult As TextBlock
        For Each methode As String In lMethods
            chk = GridPruefung.FindName(String.Format("CheckBoxRow{0}Column1", row))
            tbResult = GridPruefung.FindName(String.Format("TextBlockRow{0}Column2", row))
            If _modus = enmDialogModus.Konfiguration Then
                chk.Visibility = Visibility.Visible
                tbResult.Visibility = Visibility.Hidden
            Else
                chk.Visibility = Visibility.Hidden
                tbResult.Visibility = Visibility.Visible
            End If
            row += 1
        Next

        ' Configuration offers Accept and Cancel; check mode offers only OK.
        If _modus = enmDialogModus.Konfiguration Then
            ButtonAccept.Visibility = Visibility.Visible
            ButtonCancel.Visibility = Visibility.Visible
            ButtonOK.Visibility = Visibility.Hidden
            GroupBoxPruefung.Header = Translate("Prüfungsparameter")
        Else
            ButtonAccept.Visibility = Visibility.Hidden
            ButtonCancel.Visibility = Visibility.Hidden
            ButtonOK.Visibility = Visibility.Visible
            GroupBoxPruefung.Header = Translate("Prüfungsergebnisse")
        End If
    End Sub

    ''' <summary>
    ''' Looks up the result by method name. The color of a failed check comes from the criticality
    ''' in PruefungsParameter, so the parameters must be set as well when failed results are shown.
    ''' </summary>
    Private Sub SetPruefErgebnis(Pruefmethode As String, ByRef t As TextBlock)

        ' nicht ausgeführt: leeres Feld. ausgeführt: Kreuz, kritisch: rot, nicht kritisch - orange
        Dim methode As clsPruefErgebnisse.clsPruefung = PruefungsErgebnisse.Typ(Pruefmethode)
        If methode.Pruefen Then
            If methode.Geprueft Then
                If methode.ok Then
                    t.Foreground = New SolidColorBrush(Colors.Green)
                    t.Text = Zeichen_ok
                Else
                    If PruefungsParameter.Kritisch(Pruefmethode) Then
                        t.Foreground = New SolidColorBrush(Colors.Red)
                    Else
                        t.Foreground = New SolidColorBrush(Colors.Orange)
                    End If
                    t.Text = Zeichen_no
                End If
            Else
                ' A selected method that was not checked is always red, whatever its criticality.
                t.Foreground = New SolidColorBrush(Colors.Red)
                t.Text = Zeichen_fehler
            End If
        Else
            ' An unselected method gets empty text; its foreground color is left unchanged.
            t.Text = ""
        End If


    End Sub


    ''' <summary>
    ''' Adds the norm names from Projekt.Anlage to the captions, so Projekt must be assigned before
    ''' the window loads.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ButtonOK.Content = Translate("Ok")
        ButtonAccept.Content = Translate("Übernehmen")
        ButtonCancel.Content = Translate("Abbrechen")
        LabelVDE_100.Content = Translate("Prüfung nach") & " " & Projekt.Anlage.VDE_100_Norm
        LabelVDE_298.Content = Translate("Strombelastbarkeit nach") & " " & Projekt.Anlage.VDE_298_Norm
        Me.Title = Translate("Prüfung")

        Update()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As RoutedEventArgs)
        _dialogButtonResult = MessageBoxResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Walks ParameterListe in the same order Update used, so checkbox row n is stored to the nth
    ''' method.
    ''' </summary>
    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs)
        If Not _pruefParameter Is Nothing Then
            Dim row As Integer = 0
            For Each methode As String In _pruefParameter.ParameterListe
                Dim chk As CheckBox = GridPruefung.FindName(String.Format("CheckBoxRow{0}Column1", row))
                ' IsChecked is a nullable Boolean and is stored directly into Pruefen.
                _pruefParameter.Pruefen(methode) = chk.IsChecked
                row += 1
            Next
        End If
        _dialogButtonResult = MessageBoxResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs)
        _dialogButtonResult = MessageBoxResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Shared by all eleven checkboxes and acts only in the base version. It finds the row of the
    ''' clicked box. If that method is flagged by nur_Basisversion, it shows the notice, clears the
    ''' box and stops.
    ''' </summary>
    Private Sub CheckBoxRowColumn1_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxRow0Column1.Click, CheckBoxRow1Column1.Click, CheckBoxRow2Column1.Click, CheckBoxRow3Column1.Click, CheckBoxRow4Column1.Click, CheckBoxRow5Column1.Click, CheckBoxRow6Column1.Click, CheckBoxRow7Column1.Click, CheckBoxRow8Column1.Click, CheckBoxRow9Column1.Click, CheckBoxRow10Column1.Click
        Dim lMethods As List(Of String) = Methoden

        Dim chk As CheckBox = CType(sender, CheckBox)
        If Anwendung.IstBasisversion Then
            Dim row As Integer = 0
            For Each methode As String In lMethods
                ' The row is matched by control name; a click on CheckBoxRow3Column1 matches when
                ' row reaches 3, that is the fourth method.
                If chk.Name = String.Format("CheckBoxRow{0}Column1", row) Then
                    If _pruefParameter.nur_Basisversion(methode) Then
                        Anwendung.HinweisBasisversion()
                        chk.IsChecked = False
                        Return
                    End If
                End If
                row += 1
            Next
        End If
    End Sub

End Class
