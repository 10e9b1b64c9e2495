' A WPF control edits an object's second name, its display flag and short comment, and, only for
' VerteilerObjekt instances, a BMK value. Assigning Objekt first copies the object's values into
' the text boxes and checkbox, then shows or collapses the BMK panel depending on the object's
' type. Edits stay in the controls until AcceptChanges writes them back, so the caller must call
' it to commit them.
Imports System.Windows
Imports Netzeditor

Public Class BezeichnungBMKCtrl

#Region "Properties"

    Private _o As clsObjekt = Nothing
    Public Property Objekt As clsObjekt
        Get
            Return _o
        End Get
        Set(value As clsObjekt)
            _o = value
            ' UpdateValues runs before UpdateControls. Assigning Nothing leaves the old texts in
            ' place but still collapses the BMK panel, because TypeOf Nothing Is VerteilerObjekt
            ' is False.
            UpdateValues()
            UpdateControls()
        End Set
    End Property

#Region "Param Gets and Sets"
    Private Property Bezeichnung As String
        Get
            Return TextBoxBezeichnung.Text
        End Get
        Set(value As String)
            TextBoxBezeichnung.Text = value
        End Set
    End Property

    Private Property AnzeigenBezeichnung As Boolean
        Get
            ' IsChecked is a nullable Boolean, and Value expects it to hold True or False.
            Return chkAnzeigen.IsChecked.Value
        End Get
        Set(value As Boolean)
            chkAnzeigen.IsChecked = value
        End Set
    End Property

    Private Property BMK As String
        Get
            Return TextBoxBMK.Text
        End Get
        Set(value As String)
            TextBoxBMK.Text = value
        End Set
    End Property

    Private Property Kommentar As String 'Kurzkommentar
        Get
            Return TextBoxKommentar.Text
        End Get
        Set(value As String)
            TextBoxKommentar.Text = value
        End Set
    End Property
#End Region
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    'Die Werte des Controls mit den Eigenschaften des Objekts synchronisieren
    Private Sub UpdateValues()
        ' Without an object, the controls keep whatever they showed before.
        If _o Is Nothing Then
            Exit Sub
        End If
        Bezeichnung = _o.Param_Name2
        AnzeigenBezeichnung = _o.Param_AnzeigenBez
        Kommentar = _o.Param_Kommentar
        ' Only VerteilerObjekt carries a BMK. For other types the BMK box keeps its previous text,
        ' but UpdateControls hides it.
        If TypeOf _o Is VerteilerObjekt Then
            BMK = CType(_o, VerteilerObjekt).BMK
        End If
    End Sub

    'Die Oberflächen-Elemente abhängig von den Eigenschaften des Objekt anpassen
    Private Sub UpdateControls()
        If TypeOf _o Is VerteilerObjekt Then
            StackPanelBMK.Visibility = Windows.Visibility.Visible
        Else
            StackPanelBMK.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    'Änderungen in die Eigenschaften des Objekts übertragen
    Public Sub AcceptChanges()
        ' Objekt must have been set before this call, because _o is dereferenced without a check.
        _o.Param_Name2 = Bezeichnung
        _o.Param_AnzeigenBez = AnzeigenBezeichnung
        _o.Param_Kommentar = Kommentar
        If TypeOf _o Is VerteilerObjekt Then
            CType(_o, VerteilerObjekt).BMK = BMK
        End If
    End Sub

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        tbBezeichnung.Text = InstromKernel.Anwendung.Translate("Bezeichnung")
        tbBMK.Text = InstromKernel.Anwendung.Translate("BMK")
        tbKommentar.Text = InstromKernel.Anwendung.Translate("Kommentar")
        chkAnzeigen.Content = InstromKernel.Anwendung.Translate("anzeigen")
        tbBezeichnung.ToolTip = InstromKernel.Anwendung.Translate("Neue Zeile mit <Shift>+<Enter>")
        ' All three labels share the same translated tooltip.
        tbBMK.ToolTip = tbBezeichnung.ToolTip
        tbKommentar.ToolTip = tbBezeichnung.ToolTip
    End Sub

End Class
