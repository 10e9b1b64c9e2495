' Holds the shared state of an item in a distribution plan: its IDs, descriptive texts, plan
' membership, parent, position, size and status. Every change goes through NotifyPropertyChanged,
' which raises PropertyChanged and, except for VAPPosition, flags the cached drawing for
' rebuilding. VAPVisual reads that flag, shifts the drawing context by VAPPosition and lets the
' subclass draw in UpdateVisualVAP, so subclasses draw in local coordinates. The shared Create
' picks a concrete subclass from a VAPIDs value. Subclasses supply ClassName, ClassID, Zusatzinfo,
' Edit and the drawing, and may override UpdateInternalPositions, which runs on every position or
' size change before the event is raised.
Imports Netzeditor
Imports SyviNor.clsTools
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Public MustInherit Class AbstractVAPObject
    Implements IVAP_Objekt
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Type codes handed to Create. Kabelkanal and Allgemein have no explicit value, so VB numbers
    ''' them 1004 and 1005 by counting on from Klemmenblock.
    ''' </summary>
    Public Enum VAPIDs
        Verteilerfeld = 1001
        Zaehlerplatz = 1002
        Klemmenblock = 1003
        Kabelkanal
        Allgemein
    End Enum

    ' automatisch generierte Properties feuern kein changed für ganzes Objekt

    Public Const PEN_SIZE As Double = 1.0 ' mm
    Public Const PEN_SIZE_LIGHT As Double = 0.5 ' mm

    Public MustOverride ReadOnly Property ClassName As String Implements IVAP_Objekt.ClassName
    Public MustOverride ReadOnly Property ClassID As Integer
    Public MustOverride Property Zusatzinfo As String
    Public MustOverride Function Edit(owner As System.Windows.Window) As Boolean Implements Netzeditor.IVAP_Objekt.Edit
    ''' <summary>
    ''' Subclasses draw here with the origin at the object's top-left corner, because VAPVisual
    ''' pushes a translation by VAPPosition before this call and pops it afterwards.
    ''' </summary>
    Protected MustOverride Sub UpdateVisualVAP(dc As DrawingContext)

#Region "ID & Verteilerplan"

    ''' <summary>
    ''' Assigned only in the constructor and exposed read-only, so the ID stays fixed for the
    ''' object's lifetime.
    ''' </summary>
    Private _VAPID As Integer
    Public ReadOnly Property VAPID() As Integer
        Get
            Return _VAPID
        End Get
    End Property
    ''' <summary>
    ''' Interface name for Bezeichnung; changes to Bezeichnung raise PropertyChanged only under
    ''' "Bezeichnung", not under "Name".
    ''' </summary>
    Public ReadOnly Property Name As String Implements IVAP_Objekt.Name
        Get
            Return Bezeichnung
        End Get
    End Property


    Private _Bezeichnung As String
    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning "" to an unset
            ' value neither stores it nor raises an event; Hersteller and Artikeltyp behave the
            ' same way.
            If value <> _Bezeichnung Then
                _Bezeichnung = value
                NotifyPropertyChanged("Bezeichnung")
            End If
        End Set
    End Property
    Private _Hersteller As String
    Public Property Hersteller() As String
        Get
            Return _Hersteller
        End Get
        Set(value As String)
            If value <> _Hersteller Then
                _Hersteller = value
                NotifyPropertyChanged("Hersteller")
            End If
        End Set
    End Property
    Private _Artikeltyp As String
    Public Property Artikeltyp() As String
        Get
            Return _Artikeltyp
        End Get
        Set(value As String)
            If value <> _Artikeltyp Then
                _Artikeltyp = value
                NotifyPropertyChanged("Artikeltyp")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stays -1 until the constructor stores the plan ID; the VAP property uses this value to look
    ''' up the plan.
    ''' </summary>
    Private _VerteilerplanID As Integer = -1
    Public Property VerteilerplanID As Integer Implements Netzeditor.IVAP_Objekt.VerteilerPlanID
        Get
            Return _VerteilerplanID
        End Get
        Set(value As Integer)
            If value <> _VerteilerplanID Then
                _VerteilerplanID = value
                NotifyPropertyChanged("VerteilerplanID")
            End If
        End Set
    End Property

#End Region

#Region "Hierarchie & Position"

    ' Vater
    Private _VAPParentID As Integer = -1
    Public Property VAPParentID As Integer Implements Netzeditor.IVAP_Objekt.VAPParentID
        Get
            Return _VAPParentID
        End Get
        Set(value As Integer)
            If value <> _VAPParentID Then
                _VAPParentID = value
                NotifyPropertyChanged("VAPParentID")
            End If
        End Set
    End Property

    ' Position

    Private _VAPPosition As New Point(0, 0)
    ''' <summary>
    ''' A position change runs UpdateInternalPositions before raising VAPPosition, so subscribers
    ''' see updated internal coordinates. This change alone does not flag the visual, and VAPVisual
    ''' applies the position that was current when the visual was last built.
    ''' </summary>
    Public Property VAPPosition As Point Implements Netzeditor.IVAP_Objekt.VAPPosition ' Top Left corner
        Get
            Return _VAPPosition
        End Get
        Set(value As Point)
            If value <> _VAPPosition Then
                _VAPPosition = value
                UpdateInternalPositions()
                NotifyPropertyChanged("VAPPosition")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Width and height start at 100 and sit in Integer fields behind Double properties; each
    ''' change runs UpdateInternalPositions, then notifies, which also flags a redraw.
    ''' </summary>
    Private _VAPBreite As Integer = 100
    Public Property VAPBreite As Double Implements Netzeditor.IVAP_Objekt.VAPBreite
        Get
            Return _VAPBreite
        End Get
        Set(value As Double)
            If value <> _VAPBreite Then
                _VAPBreite = value
                UpdateInternalPositions()
                NotifyPropertyChanged("VAPBreite")
            End If
        End Set
    End Property

    Private _VAPHoehe As Integer = 100
    Public Property VAPHoehe As Double Implements Netzeditor.IVAP_Objekt.VAPHoehe
        Get
            Return _VAPHoehe
        End Get
        Set(value As Double)
            If value <> _VAPHoehe Then
                _VAPHoehe = value
                UpdateInternalPositions()
                NotifyPropertyChanged("VAPHoehe")
            End If
        End Set
    End Property

    Private _VAPStatus As VAPStatus = VAPStatus.Unveraendert
    Public Property VAPStatus As VAPStatus Implements Netzeditor.IVAP_Objekt.VAPStatus
        Get
            Return _VAPStatus
        End Get
        Set(value As VAPStatus)
            ' VAPColor is derived from VAPStatus, so it is announced together with it; the three
            ' pen properties get no separate notification.
            If value <> _VAPStatus Then
                _VAPStatus = value
                NotifyPropertyChanged("VAPStatus")
                NotifyPropertyChanged("VAPColor")
            End If
        End Set
    End Property

    Public ReadOnly Property VAPColor As System.Windows.Media.Brush Implements Netzeditor.IVAP_Objekt.VAPColor
        Get
            ' Unveraendert (= keiner, Bewegen) and Geloescht (= Fehler) are the two values of VAPStatus;
            ' a value outside the enum throws here, and likewise in the three pen properties.
            Select Case VAPStatus
                Case VAPStatus.Unveraendert
                    Return Brushes.Black
                Case VAPStatus.Geloescht
                    Return Brushes.Red
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Picks the theme pen by status with the same mapping as VAPColor: the normal pen for
    ''' Unveraendert and the error pen for Geloescht.
    ''' </summary>
    Public ReadOnly Property VAPPen As System.Windows.Media.Pen Implements IVAP_Objekt.VAPPen
        Get
            Select Case VAPStatus
                Case VAPStatus.Unveraendert
                    Return clsDef.VAPTheme.Pen
                Case VAPStatus.Geloescht
                    Return clsDef.VAPTheme.PenError
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property

    Public ReadOnly Property VAPPenLight As System.Windows.Media.Pen Implements IVAP_Objekt.VAPPenLight
        Get
            Select Case VAPStatus
                Case VAPStatus.Unveraendert
                    Return clsDef.VAPTheme.PenLight
                Case VAPStatus.Geloescht
                    Return clsDef.VAPTheme.PenLightError
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property

    Public ReadOnly Property VAPPenStrong As System.Windows.Media.Pen Implements IVAP_Objekt.VAPPenStrong
        Get
            Select Case VAPStatus
                Case VAPStatus.Unveraendert
                    Return clsDef.VAPTheme.PenStrong
                Case VAPStatus.Geloescht
                    Return clsDef.VAPTheme.PenStrongError
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property

#End Region

    ''' <summary>
    ''' True by default so the first access to VAPVisual draws; NotifyPropertyChanged sets it again
    ''' for every property except VAPPosition.
    ''' </summary>
    Private _updateVisualRequired As Boolean = True 'Standard: immer neu zeichnen
    Private _visual As VAPVisual = Nothing
    Public ReadOnly Overridable Property VAPVisual As VAPVisual Implements IVAP_Objekt.VAPVisual
        Get
            ' Creates a new VAPVisual rather than redrawing the old one, so code holding an
            ' earlier instance keeps the old drawing.
            If _visual Is Nothing OrElse _updateVisualRequired Then
                _visual = New VAPVisual(Me)
                Dim dc = _visual.RenderOpen()
                dc.PushTransform(New System.Windows.Media.TranslateTransform(VAPPosition.X, VAPPosition.Y))
                UpdateVisualVAP(dc)
                ' The push must be popped before Close so the drawing context's transform stack is
                ' balanced when it is closed.
                dc.Pop() ' translate
                dc.Close()
            End If
            Return _visual
        End Get
    End Property
    Public ReadOnly Overridable Property IsReiheneinbaumodul() As Boolean Implements IVAP_Objekt.IsReiheneinbaumodul
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property VAP As VerteilerAufbauplan
        Get
            ' Resolves the plan through VerteilerplanManager by _VerteilerplanID on every access;
            ' nothing is cached here.
            Return VerteilerplanManager.Instance.Plan(_VerteilerplanID).VAP
        End Get
    End Property

#Region "Text für Stückliste & Auflistung"

    ' Für Auflistung
    Public Overridable ReadOnly Property GroesseText As String
        Get
            ' Joins width and height as "W x H mm²" through FormatSignifikant; with the default
            ' size, both parts come from 100.
            Return FormatSignifikant(VAPBreite) & " x " & FormatSignifikant(VAPHoehe) & " mm²"
        End Get
    End Property
    Public Overridable ReadOnly Property DatenText As String
        Get
            ' For the listing, a null, empty or whitespace Artikeltyp shows as "-";
            ' StuecklisteDaten uses a different fallback for the same case.
            If String.IsNullOrWhiteSpace(Artikeltyp) Then
                Return "-"
            Else
                Return Artikeltyp
            End If
        End Get
    End Property

    ' Für Stücklistenkomponenten
    Public Overridable ReadOnly Property StuecklisteTyp As String
        Get
            Return ClassName
        End Get
    End Property
    Public Overridable ReadOnly Property StuecklisteDaten As String
        Get
            If String.IsNullOrWhiteSpace(Artikeltyp) Then
                Return "Leerer Artikeltyp"
            Else
                Return Artikeltyp
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Stores the IDs directly without raising PropertyChanged; the visual is still drawn on first
    ''' access because of the flag's default.
    ''' </summary>
    Public Sub New(__VAPID As Integer, idVerteilerplan As Integer)
        _VAPID = __VAPID
        _VerteilerplanID = idVerteilerplan
    End Sub
    ''' <summary>
    ''' Factory: each VAPIDs member maps to one subclass that receives the same object and plan IDs.
    ''' A value outside the enum, such as 999 cast to VAPIDs, reaches Case Else and throws
    ''' ArgumentException.
    ''' </summary>
    Public Shared Function Create(typ As VAPIDs, objectID As Integer, verteilerplanID As Integer) As AbstractVAPObject
        Select Case typ
            Case VAPIDs.Verteilerfeld
                Return New VAP_Verteilerfeld(objectID, verteilerplanID)
            Case VAPIDs.Zaehlerplatz
                Return New VAP_Zaehlerplatz(objectID, verteilerplanID)
            Case VAPIDs.Klemmenblock
                Return New VAP_Klemmenblock(objectID, verteilerplanID)
            Case VAPIDs.Kabelkanal
                Return New VAP_Kabelkanal(objectID, verteilerplanID)
            Case VAPIDs.Allgemein
                Return New VAP_AllgKomponente(objectID, verteilerplanID)
            Case Else
                Throw New ArgumentException("Unbekannter VAP-Objekt-Typ")
        End Select
    End Function
    ''' <summary>
    ''' Flags the rebuild before raising the event, so a handler that reads VAPVisual already gets a
    ''' fresh drawing.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(prop As String)
        If prop <> "VAPPosition" Then
            _updateVisualRequired = True ' bei geometrischer Änderung nicht sofort neu zeichnen, das macht die Ansicht
        End If

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub
    ''' <summary>
    ''' Empty by default; runs synchronously inside the VAPPosition, VAPBreite and VAPHoehe setters,
    ''' after the field changes and before the change event.
    ''' </summary>
    Protected Overridable Sub UpdateInternalPositions()
        ' überschreiben um interne Koordinaten anzupassen

    End Sub

#Region "Implementierung INotifyPropertyChanged"

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

End Class
