''' <summary>
''' Interaktionslogik für VerteilerplanEditDlg.xaml
''' </summary>
Partial Public Class VerteilerplanEditDlg
    ' Private Members
    Private _vp As Verteilerplan = Nothing
    ''' <summary>
    ''' Set only by the second constructor; Loaded uses it to choose the window title and the accept
    ''' button caption.
    ''' </summary>
    Private _isNew As Boolean = False


    ''' <summary>
    ''' Zugeordneter Verteilerplan
    ''' </summary>
    Public Property Verteilerplan() As Verteilerplan
        Get
            Return _vp
        End Get
        Set(ByVal value As Verteilerplan)
            ' The reference check means that assigning the same plan again does not call
            ' UpdateData, so text already typed into the boxes is not overwritten.
            If (Not Object.ReferenceEquals(_vp, value)) Then
                _vp = value

                UpdateData()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Erstellt ein neues GUI-Objekt.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Erstellt ein neues GUI-Objekt.
    ''' </summary>
    Public Sub New(vp As Verteilerplan, Optional isNew As Boolean = False)
        InitializeComponent()


        ' This must run after InitializeComponent, because the property setter calls UpdateData,
        ' which writes into the text boxes.
        Me.Verteilerplan = vp
        _isNew = isNew
    End Sub


    ''' <summary>
    ''' If no plan is assigned, the text boxes keep their initial content.
    ''' </summary>
    Private Sub UpdateData()
        If (_vp IsNot Nothing) Then
            txtBezeichnung.Text = _vp.Bezeichnung
            txtBMK.Text = _vp.BMK
            txtHersteller.Text = _vp.Hersteller
            txtTyp.Text = _vp.Typbezeichnung
        End If
    End Sub


    Private Sub VerteilerplanEditDlg_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If (_isNew) Then
            Me.Title = InstromKernel.Anwendung.Translate("Neuer Verteilerplan")
            ButtonAccept.Content = InstromKernel.Anwendung.Translate("Erstellen")
        Else
            Me.Title = InstromKernel.Anwendung.Translate("Verteilerplan bearbeiten")
            ButtonAccept.Content = InstromKernel.Anwendung.Translate("Übernehmen")
        End If
        ButtonCancel.Content = InstromKernel.Anwendung.Translate("Abbrechen")

        ' Fokus
        txtBezeichnung.Focus()
    End Sub


    Private Sub ButtonAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        ' A Bezeichnung that is empty or only whitespace is rejected and the dialog stays open.
        ' BMK, Hersteller and Typ may be left empty.
        If (String.IsNullOrWhiteSpace(txtBezeichnung.Text)) Then
            InstromKernel.Anwendung.Hinweis("Sie müssen eine Bezeichnung eingeben!", "", System.Windows.MessageBoxButton.OK, Nothing)

            ' Fokus
            txtBezeichnung.Focus()
            Return
        End If

        ' Button 'OK'
        If (_vp IsNot Nothing) Then
            _vp.Bezeichnung = txtBezeichnung.Text
            _vp.BMK = txtBMK.Text
            _vp.Hersteller = txtHersteller.Text
            _vp.Typbezeichnung = txtTyp.Text
        End If
        ' Setting DialogResult makes ShowDialog return True to the caller, for example
        ' AddPlanExisting, which then calls CheckBuild.
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' Button 'Cancel'
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
