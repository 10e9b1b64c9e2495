' Shows a distribution-board layout plan as a printable form page. The constructor stores the plan
' and the form group. It also creates one SchaltplanFormularPage that wraps this control, and
' CreatePage only refreshes that page's context before returning it again. When the control loads,
' createPlan builds a print-mode AufbauplanCtrl inside a scaled, disabled Viewbox and places it in
' ViewBorder. Text export is not offered.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Verteilerplaene

Public Class AufbauplanFormular
    Implements IFormular

    Private _FormularName As String
    Private _FormularGruppe As FormularGruppe
    Private _VAP As VerteilerAufbauplan
    Private _Page As SchaltplanFormularPage
    Public Property FormularGruppe As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(value As FormularGruppe)
            _FormularGruppe = value
        End Set
    End Property
    Public Property FormularName As String Implements IFormular.FormularName
        Get
            Return _FormularName
        End Get
        Set(value As String)
            _FormularName = value
        End Set
    End Property
    ''' <summary>
    ''' FormularGruppe must be set before this is read, since a Nothing group throws on member
    ''' access.
    ''' </summary>
    Public ReadOnly Property PageSize As System.Windows.Size Implements IFormular.PageSize
        Get
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property
    Public Sub New(ByVal vap As VerteilerAufbauplan, gruppe As FormularGruppe, titel As String)
        InitializeComponent()
        _VAP = vap
        _FormularGruppe = gruppe
        _FormularName = titel
        _Page = New SchaltplanFormularPage(Me)
    End Sub
    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint

    End Sub
    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode

    End Sub
    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return False
    End Function

    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        ' Callers are expected to check TextExport_CanExecute first, which always returns False
        ' here.
        Throw New InvalidOperationException()
    End Function

    Public Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As Netzeditor.clsProjekt) As System.Windows.FrameworkElement Implements IFormular.CreatePage
        ' The same page instance is returned for every page number, so each call overwrites the
        ' context set by the previous one.
        _Page.SetContext(Seite, SeitenGesamt, Projekt)
        Return _Page
    End Function
    Private Function createPlan() As FrameworkElement
        Dim ctrl As New AufbauplanCtrl
        ctrl.VAP = _VAP
        ctrl.SetPrintMode(True)
        ctrl.Refresh()
        Dim vb As New Viewbox
        vb.Child = ctrl
        vb.Stretch = Stretch.Uniform
        ' Measuring at twice the plan's Breite and Hoehe, then arranging at the resulting desired
        ' size, lays the Viewbox out before it is placed in the visual tree.
        vb.Measure(New Size(_VAP.Breite * 2, _VAP.Hoehe * 2))
        vb.Arrange(New Rect(vb.DesiredSize))
        vb.HorizontalAlignment = HorizontalAlignment.Left
        vb.VerticalAlignment = VerticalAlignment.Top
        ' Disabling the Viewbox keeps the printed plan from reacting to input.
        vb.IsEnabled = False
        Return vb
    End Function
    Private Sub Page_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ViewBorder.Child = createPlan()
    End Sub
End Class
