' Shows a parts list as a printable form page, with its rows grouped in a data grid, and exports
' it as tab-separated text. Setting FormularGruppe sizes the four grid columns for the page
' orientation, and PageSize reads the same group, so it must be set before PageSize or CreatePage
' are used. The constructor wraps the Ausgabeliste collection in a CollectionViewSource grouped by
' a Gruppe property and binds the grid to that view, so entries added to Ausgabeliste appear under
' group headers. Text export reads FormularGruppe.EingangsListe instead, as entries of the nested
' class that adds Ort, Anlage, Ebene and SonstigesElement and an ordering.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Data
Imports Netzeditor
Imports Verteilerplaene
Imports System.Windows.Media.Effects
Imports System.Windows.Controls
Imports System.Windows


Public Partial Class StuecklisteFormular
    Inherits Page
    Implements IFormular
    Implements IListenFormular

    Private _FormularGruppe As FormularGruppe
    Property FormularGruppe() As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(value As FormularGruppe)
            _FormularGruppe = value

            ' The value must not be Nothing because Format is read at once; fakt multiplies every
            ' base width, e.g. with fakt 1 the portrait columns total 40+275+275+75 = 665 and the
            ' landscape ones 40+430+430+125 = 1025.
            Dim fakt = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)

            ' Any orientation other than hoch or quer leaves the widths from the XAML or from an
            ' earlier assignment unchanged.
            Select Case _FormularGruppe.Ausrichtung
                Case Formulare.Ausrichtung.hoch
                    Me.colDummy.Width = 40 * fakt
                    Me.colBezeichnung.Width = 275 * fakt
                    Me.colDaten.Width = 275 * fakt
                    Me.colMenge.Width = 75 * fakt
                Case Formulare.Ausrichtung.quer
                    Me.colDummy.Width = 40 * fakt
                    Me.colBezeichnung.Width = 430 * fakt
                    Me.colDaten.Width = 430 * fakt
                    Me.colMenge.Width = 125 * fakt
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Clearing the cell selection first means no selection highlight is drawn, and
    ''' InvalidateVisual followed by UpdateLayout makes the grid render its current state before the
    ''' page is used.
    ''' </summary>
    Sub PrepareForPrint() Implements IFormular.PrepareForPrint
        Me.GridDaten.UnselectAllCells()
        Me.GridDaten.InvalidateVisual()
        Me.GridDaten.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Runs the same steps as PrepareForPrint, so both modes start from an unselected, freshly
    ''' laid-out grid.
    ''' </summary>
    Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode
        Me.GridDaten.UnselectAllCells()
        Me.GridDaten.InvalidateVisual()
        Me.GridDaten.UpdateLayout()
    End Sub

    Private _formularName As String
    Property FormularName() As String Implements IFormular.FormularName
        Get
            Return _formularName
        End Get
        Set(value As String)
            _formularName = value
        End Set
    End Property

    ReadOnly Property PageSize() As System.Windows.Size Implements IFormular.PageSize
        Get
            ' Reads FormularGruppe, so it throws if the group has not been assigned yet.
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As clsProjekt) As System.Windows.FrameworkElement Implements IFormular.CreatePage
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, False)
    End Function

    Private _stueckliste As ObservableCollection(Of GroupableEntry)
    ReadOnly Property Ausgabeliste() As ObservableCollection(Of GroupableEntry) Implements IListenFormular.Ausgabeliste
        Get
            Return _stueckliste
        End Get
    End Property
    ReadOnly Property HasEinspeiseinfo As Boolean Implements IListenFormular.HasEinspeiseinfo
        Get
            ' This form never reports feed-in information.
            Return False
        End Get
    End Property

    Private _showMenu As Boolean
    Property ShowMenu As Boolean
        Get
            Return _showMenu
        End Get
        Set(value As Boolean)
            _showMenu = value
        End Set
    End Property

    Enum ListenArten
        Gesamt
        NachAnlagen
        NachVerteilern
    End Enum

    ''' <summary>
    ''' Starts as Gesamt until a caller sets another list kind.
    ''' </summary>
    Private _listenArt As ListenArten = ListenArten.Gesamt
    Property ListenArt As ListenArten
        Get
            Return _listenArt
        End Get
        Set(value As ListenArten)
            _listenArt = value
        End Set
    End Property

    Private ReadOnly _stuecklisteGroupedViewSource As CollectionViewSource
    ReadOnly Property StuecklisteGroupedView() As ICollectionView
        Get
            Return Me._stuecklisteGroupedViewSource.View
        End Get
    End Property

    Private ReadOnly Property AnzahlElementeAufSeite As Integer
        Get
            ' Adds one row per group header to the entry count, e.g. 10 entries spread over 3
            ' groups give 13.
            Return _stueckliste.Count + Me._stuecklisteGroupedViewSource.View.Groups.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        ' InitializeComponent must run first so that GridDaten and the column fields exist before
        ' the grid is bound.
        Me.InitializeComponent()

        Me._stueckliste = New ObservableCollection(Of Netzeditor.GroupableEntry)

        Me._stuecklisteGroupedViewSource = New CollectionViewSource()
        Me._stuecklisteGroupedViewSource.Source = _stueckliste
        Me._stuecklisteGroupedViewSource.GroupDescriptions.Clear()
        ' Grouping finds the Gruppe property by name on each entry at run time, so entries need a
        ' property with exactly that name to be grouped.
        Me._stuecklisteGroupedViewSource.GroupDescriptions.Add(New PropertyGroupDescription("Gruppe"))

        ' The grid is bound to the grouped view, not to the collection, so sorting and grouping
        ' come from the view source.
        Me.GridDaten.ItemsSource = Me._stuecklisteGroupedViewSource.View
    End Sub

    ''' <summary>
    ''' Erweiterung des StuecklistenEintrags in der Stückliste um die Felder 
    ''' Ort, Anlage und Ebene
    ''' mit der Möglichkeit nach Ort/Anlage zu sortieren
    ''' </summary>
    Class StuecklistenFormularEintragEx
        Inherits clsListen.clsStueckListeEintrag
        Implements IComparable(Of StuecklistenFormularEintragEx)

        Public Sub New(_ClassID As clsDef.enmClassID,
                       _Bezeichnung As String,
                       _Daten As String,
                       _Menge As Double)
            MyBase.New(_ClassID, _Bezeichnung, _Daten, _Menge)
        End Sub

        Public Sub New(_Bezeichnung As String, _Daten As String, _Menge As String)
            ' Unlike the other constructor, this one takes Menge as a String and passes no class
            ' ID to the base.
            MyBase.New(_Bezeichnung, _Daten, _Menge)
        End Sub

        Private _ort As String = ""
        Public Property Ort As String
            Get
                Return _ort
            End Get
            Set(value As String)
                _ort = value
            End Set
        End Property

        Private _anlage As String = ""
        Public Property Anlage As String
            Get
                Return _anlage
            End Get
            Set(value As String)
                _anlage = value
            End Set
        End Property

        Private _ebene As Integer
        Public Property Ebene As Integer
            Get
                Return _ebene
            End Get
            Set(value As Integer)
                _ebene = value
            End Set
        End Property

        Private _sonstigesElement As Boolean = False
        Public Property SonstigesElement As Boolean
            Get
                Return _sonstigesElement
            End Get
            Set(value As Boolean)
                _sonstigesElement = value
            End Set
        End Property

        ''' <summary>
        ''' Orders by Ort, then Anlage, then Bezeichnung, e.g. ("A","X","Kabel") sorts before
        ''' ("A","Y","Abc") because Anlage already decides. other and the compared strings must not
        ''' be Nothing, because CompareTo is called on them; Ort and Anlage start as "" for that
        ''' reason.
        ''' </summary>
        Public Function CompareTo(other As StuecklistenFormularEintragEx) As Integer Implements IComparable(Of StuecklistenFormularEintragEx).CompareTo
            If Me.Ort.CompareTo(other.Ort) = 0 Then
                'gleicher verteiler
                If Me.Anlage.CompareTo(other.Anlage) = 0 Then
                    'gleiche anlage
                    Return Me.Bezeichnung.CompareTo(other.Bezeichnung)
                Else
                    Return Me.Anlage.CompareTo(other.Anlage)
                End If
            Else
                Return Me.Ort.CompareTo(other.Ort)
            End If
        End Function
    End Class

    Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return True
    End Function

    Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        Dim output As New List(Of String)
        Dim currentGruppe As Integer = -1
        ' Uses the column headers as they are at call time, which are the translated texts once
        ' Page_Loaded has run.
        output.Add("Ort/Anlage" & vbTab & colBezeichnung.Header & vbTab & colDaten.Header & vbTab &
       colMenge.Header)

        ' Every item in EingangsListe must be a StuecklistenFormularEintragEx or the For Each cast
        ' throws; rows keep the input order, not the grouped view's order.
        For Each obj As StuecklisteFormular.StuecklistenFormularEintragEx In Me.FormularGruppe.EingangsListe
            Dim gruppe As String

            ' A group label is written only when GruppenID changes from the row before, e.g. IDs
            ' 1,1,2 give label, blank, label. A group that comes back later gets its label again,
            ' and the start value -1 labels the first row unless its ID is -1.
            If currentGruppe = obj.GruppenID Then
                gruppe = ""
            Else
                gruppe = obj.GruppenBezeichnung
                currentGruppe = obj.GruppenID
            End If

            output.Add(gruppe & vbTab & obj.Bezeichnung & vbTab & obj.Daten & vbTab & obj.Menge)

        Next

        Return output
    End Function

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Headers are translated only when the page loads, replacing the XAML texts.
        colBezeichnung.Header = InstromKernel.Anwendung.Translate("Bezeichnung")
        colDaten.Header = InstromKernel.Anwendung.Translate("Daten")
        colMenge.Header = InstromKernel.Anwendung.Translate("Menge")
    End Sub

End Class
