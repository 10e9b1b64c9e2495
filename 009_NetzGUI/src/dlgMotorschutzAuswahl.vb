' Shows motor protection switch records loaded from a database in a grid and lets the user pick
' one. The constructor loads the list, binds it to the grid and preselects the first row whose
' class and maximum setting equal the values passed in. Grid selection changes are copied into a
' field, which Accept requires before closing with a true result and which MotorschutzDS uses to
' return the chosen record.
Imports System
Imports System.Collections.Generic


Partial Public Class dlgMotorschutzAuswahl

#Region "Class Members"
    ' Klassenlokale Variable
    Private _Klasse_Init As String
    Private _Einstellwert_max_Init As Double
    Private _MotorschutzDB As Netzeditor.clsMotorschutzDB
    Private _MotorschutzDS As New List(Of Netzeditor.clsMotorschutzDB.clsMotorschutzDS)
    ''' <summary>
    ''' -1 means no selection: Accept then refuses to close and MotorschutzDS returns Nothing.
    ''' </summary>
    Private _selectedIndex As Integer = -1
#End Region

    ' +==========+
    ' | Property |
    ' +==========+
    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return _selectedIndex
        End Get
    End Property

    Public Sub New(ByVal Klasse_Init As String, ByVal Einstellwert_max_Init As Double)

        Try
            ' This call is required by the designer.
            InitializeComponent()

            _Klasse_Init = Klasse_Init
            _Einstellwert_max_Init = Einstellwert_max_Init

            _MotorschutzDB = New Netzeditor.clsMotorschutzDB(InstromKernel.Anwendung.MotorschutzDatenbank, InstromKernel.Anwendung.Gruppendatei, InstromKernel.Anwendung.Benutzer, InstromKernel.Anwendung.Passwort, "DE")
            _MotorschutzDS = _MotorschutzDB.MotorschutzListe()
            grdView.ItemsSource = _MotorschutzDS
            '+++ als Vorgabe wird der Gerätetyp ausgewählt, der mit dem bereits ausgewählten übereinstimmt. +++
            Dim i As Integer = 0
            For Each Motorschutz As Netzeditor.clsMotorschutzDB.clsMotorschutzDS In _MotorschutzDS
                ' Exact Double comparison; if no record matches, no row is preselected.
                If _Klasse_Init = Motorschutz.Klasse AndAlso _Einstellwert_max_Init = Motorschutz.Einstellwert_max Then
                    grdView.SelectedIndex = i
                    Exit For
                End If
                ' i tracks list position, so a match on the third record selects index 2.
                i += 1
            Next
        Catch ex As Exception
            ' On failure the error is reported and the dialog opens with whatever was bound so
            ' far.
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public ReadOnly Property MotorschutzDS() As Netzeditor.clsMotorschutzDB.clsMotorschutzDS
        Get
            Try
                ' Any out-of-range index, including -1, throws here and yields Nothing.
                Return _MotorschutzDS(_selectedIndex)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)

        ButtonAccept.Content = InstromKernel.Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = InstromKernel.Anwendung.Translate("Abbrechen")

        Title = InstromKernel.Anwendung.Translate("Motorschutzschalter")
        Klasse.Header = InstromKernel.Anwendung.Translate("Klasse")
        ' The unit headers are fixed text and are not translated.
        Einstellwert_max.Header = "Imax [A]"
        Einstellwert_min.Header = "Imin [A]"
        Einstellwert_verh.Header = "Imax / Imin"
        Kurzschlussausloesung.Header = "I>> / Imax"
        Schaltvermoegen.Header = "Icu [kA]"
    End Sub
    Private Sub grdView_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        _selectedIndex = grdView.SelectedIndex
    End Sub

    Private Sub ButtonAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Without a selection the click is ignored and the dialog stays open.
        If _selectedIndex <> -1 Then
            DialogResult = True
        End If
    End Sub
    Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Reset so a caller reading SelectedIndex or MotorschutzDS after cancel sees no selection.
        _selectedIndex = -1
        Me.Close()
    End Sub

End Class
