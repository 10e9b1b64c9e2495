' A WPF page that frames one form for display or printing. The constructor sizes the border to the
' form's page size, picks margins by orientation, hosts the form in a nested Frame and then fills
' the header and footer texts. Those texts show application, project, date, page number and the
' network's feed-in data. Projekt must be assigned before Initialisieren, since that method and
' setEinspeiseinfo read it.
Imports System.Windows
Imports System.Windows.Controls
Imports SyviNor
Imports InstromKernel
Imports Netzeditor
Imports Verteilerplaene



Public Class FormularPage
  Inherits Page
  Implements IFormularPage

  Private Property Projekt As clsProjekt
  Private _Formular As IFormular

  Public Sub New(
                  ByVal Formular As IFormular,
                  ByVal Seite As Integer,
                  ByVal Seiten_von As Integer,
                  ByVal Projekt As clsProjekt,
                  Optional ByVal einspeiseInfoSichtbar As Boolean = False)

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Set before Initialisieren below, which reads Deckblatt and Anlage from this property.
    Me.Projekt = Projekt

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    _Formular = Formular
    BorderRoot.Height = Formular.PageSize.Height
    BorderRoot.Width = Formular.PageSize.Width
    ' Portrait pages get the wider margin (70) on the left, other pages at the top; a square page
    ' takes the second branch.
    If Formular.PageSize.Height > Formular.PageSize.Width Then
      GridRoot.Margin = New Thickness(70, 45, 45, 45)
    Else
      GridRoot.Margin = New Thickness(45, 70, 45, 45)
    End If

    If einspeiseInfoSichtbar Then
      Einspeiseinfo.Visibility = Visibility.Visible
    Else
      Einspeiseinfo.Visibility = Visibility.Collapsed

    End If

    ' The form is wrapped in its own Frame, and that Frame becomes the content of MyFrame.
    Dim fr As New Frame With {
      .Content = Formular
    }
    MyFrame.Content = fr

    Initialisieren(SeitenInfo(Seite, Seiten_von), Formular.FormularName)

  End Sub

  Private _BackgroundImageFile As String

  Public Property BackgroundImageFile As String
    Get
      Return Me._BackgroundImageFile
    End Get
    Set(ByVal Value As String)
      Me._BackgroundImageFile = Value
    End Set
  End Property

  Public ReadOnly Property Formular As IFormular Implements IFormularPage.Formular
    Get
      Return _Formular
    End Get
  End Property

  Private Sub Initialisieren(SeitenInfo As String, FormularName As String)

    tbProgramm.Text = Anwendung.ApplicationName
    tbVersion.Text = Anwendung.ApplicationVersion
    tbProjekt.Text = Anwendung.Translate("Projekt") + ":"
    tbProjektWert.Text = Projekt.Deckblatt.Projektname
    tbAnlage.Text = Anwendung.Translate("Anlage") + ":"
    tbAnlageWert.Text = Projekt.Anlage.Bezeichnung
    tbLizensiertWert.Text = Anwendung.LizenzInfo
    tbDatumWert.Text = Date.Now.ToShortDateString()
    ' The feed-in block is filled even when the constructor collapsed it.
    setEinspeiseinfo()

    tbFormularname.Text = FormularName
    tbSeite.Text = SeitenInfo

  End Sub

  Private Sub setEinspeiseinfo()
    Dim _Netz As clsNetz = Formular.FormularGruppe.Anlagenplan
    tbVDEVersion.Text = Projekt.Anlage.VDE_100_Norm
    ' Any network system other than "TN" is shown as a TT system.
    If _Netz.Param_NetzSystem = "TN" Then
      tbNetzsystem.Text = "TN-System"
      ' Any feed-in type other than "NS" is shown as medium-voltage feed with transformer data.
      If _Netz.Param_EinspeisungTyp = "NS" Then
        tbEinspTypLabel1.Text = "Netzkurzschlussstrom (NS):"
        tbEinspTypLabel2.Text = "Verhältnis R/X:"
        tbEinspTypWert1.Text = _Netz.Param_Netz_IKQ & " kA"
        ' An R/X ratio of 0.5 is shown as "0.500".
        tbEinspTypWert2.Text = Format(_Netz.Param_Netz_RX, "0.000")
      Else
        tbEinspTypLabel1.Text = "Netzkurzschlussleistung (MS):"
        tbEinspTypLabel2.Text = "Ortsnetztrafo:"
        tbEinspTypWert1.Text = _Netz.Param_Netz_SKQ & " MVA"
        tbEinspTypWert2.Text = _Netz.Param_Trafo_Ur & " V / " & _Netz.Param_Trafo_Sr & " kVA / " & _Netz.Param_Trafo_Uk & " % / " & _Netz.Param_Trafo_Pk & " kW"
      End If
    Else
      tbNetzsystem.Text = "TT-System"
      tbEinspTypLabel1.Text = "Erderwiderstand:"
      ' TT systems have no second value, so both second fields are blanked.
      tbEinspTypLabel2.Text = ""
      tbEinspTypWert1.Text = clsTools.FormatEinheit(_Netz.Param_TT_RA, "Ω", "", " ", "", 3, 1.0E-20, 1)
      tbEinspTypWert2.Text = ""
    End If
    tbBetriebsspannung.Text = _Netz.Param_Ub & " V"
    tbZulSpannungsfall.Text = _Netz.Param_U_zul & " %"
  End Sub

  Private Function SeitenInfo(ByVal Seite As Integer, ByVal Seite_von As Integer) As String
    ' For page 2 of 5 this yields the translated word, then " 2/5".
    Return Anwendung.Translate("Seite") + " " & Seite & "/" & Seite_von
  End Function

End Class
