' Models a Zählerplatz that holds at most one clsZaehler and keeps it centered in its own frame.
' SetZaehler attaches a meter, sets its VAPParentID and subscribes to its PropertyChanged.
' UpdateInternalPositions re-centers the meter when the place changes, and Child_Changed
' re-centers or releases it when the meter changes. RemoveZaehler undoes the link, marks the meter
' as unassigned and passes it to VAP.Remove. Nothing is persisted through Zusatzinfo.
Imports System.Windows
Imports System.Windows.Media
Imports Netzeditor
Imports WPFControls

Public Class VAP_Zaehlerplatz
    Inherits AbstractVAPObject

    Public Overrides ReadOnly Property ClassName() As String
        Get
            Return "Zählerplatz"
        End Get
    End Property
    Public Overrides ReadOnly Property ClassID As Integer
        Get
            Return VAPIDs.Zaehlerplatz
        End Get
    End Property

    Private _zaehler As clsZaehler

    Public ReadOnly Property HasZaehler() As Boolean
        Get
            Return Not (_zaehler Is Nothing)
        End Get
    End Property

    Public Overrides Property Zusatzinfo() As String
        Get
            Return ""
        End Get
        Set(value As String)
            'wird ignoriert
        End Set
    End Property

    Public Sub New(_id As Integer, _idVerteilerplan As Integer)
        MyBase.New(_id,_idVerteilerplan)
        _zaehler = Nothing
        VAPBreite = 250
        VAPHoehe = 450
    End Sub

    Public Function SetZaehler(z As clsZaehler) As Boolean
        ' A second meter is refused while one is attached. Passing the same meter again succeeds
        ' and only re-centers it.
        If HasZaehler And Not (z Is _zaehler) Then
            Return False
        End If
        ' Positioning happens before subscribing, so these changes do not reach Child_Changed
        ' while _zaehler is not yet set.
        updatePosition(z)
        ' The handler is added only for a new meter, so passing the same meter again never
        ' subscribes twice.
        If Not (z Is _zaehler) Then AddHandler z.PropertyChanged, AddressOf Child_Changed
        _zaehler = z
        Return True
    End Function

    Public Sub RemoveZaehler()
        If Not _zaehler Is Nothing Then
            ' Unsubscribing first keeps Child_Changed from reacting to the parent change below.
            RemoveHandler _zaehler.PropertyChanged, AddressOf Child_Changed
            _zaehler.VAPParentID = VerteilerAufbauplan.VAPID_NichtZugeordnet
            VAP.Remove(_zaehler, True, True)
            _zaehler = Nothing
        End If
    End Sub

    Private Sub updatePosition(z As clsZaehler)
        ' Example: a 250 x 450 place with a 150 x 250 meter gives an offset of (50, 100) from the
        ' place's position.
        Dim dX = 0.5 * (Me.VAPBreite - z.VAPBreite)
        Dim dY = 0.5 * (Me.VAPHoehe - z.VAPHoehe)
        ' The parent is set before the position, so Child_Changed sees this place as the parent
        ' when the position change arrives.
        z.VAPParentID = Me.VAPID
        z.VAPPosition = New Point(Me.VAPPosition.X + dX, Me.VAPPosition.Y + dY)
    End Sub

    Public Overrides Function Edit(owner As Window) As Boolean
        Dim dlg As VAP_ZaehlerplatzDlg = New VAP_ZaehlerplatzDlg(Me)
        dlg.Owner = owner
        Return dlg.ShowDialog()
    End Function

    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        Dim rec As Rect = New Rect(0, 0, VAPBreite, VAPHoehe)
        dc.DrawRectangle(Nothing, VAPPen, rec)
        ' The inset puts the four corner circles 10 units inside the frame, for example at (240,
        ' 440) for the default size.
        rec.Inflate(-10, -10)
        dc.DrawEllipse(Nothing, VAPPen, rec.TopLeft, 3, 3)
        dc.DrawEllipse(Nothing, VAPPen, rec.TopRight, 3, 3)
        dc.DrawEllipse(Nothing, VAPPen, rec.BottomLeft, 3, 3)
        dc.DrawEllipse(Nothing, VAPPen, rec.BottomRight, 3, 3)
        If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
            ' The label reads upward inside the right edge, pivoting 12 units from the right and
            ' 20 units from the bottom.
            dc.PushTransform(New RotateTransform(-90, VAPBreite - 12, VAPHoehe - 20))
            dc.DrawText(New FormattedText(Bezeichnung, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"), 10, Brushes.Black), New Point(VAPBreite - 12, VAPHoehe - 20))
            dc.Pop()
        End If
        dc.DrawTextEx("ZP", New Point(0, 0.5 * VAPHoehe - 8), VAPBreite, FontWeights.Bold, Brushes.Gray, 14, TextAlignment.Center, False)
    End Sub

    Protected Overrides Sub UpdateInternalPositions()
        ' Keeps the meter centered after the place itself moves or changes size.
        If Not _zaehler Is Nothing Then updatePosition(_zaehler)
    End Sub

    ''' <summary>
    ''' A meter moved on its own is snapped back to the centre of the place; a meter given another
    ''' parent is let go. The handler is off meanwhile, because every VAPPosition set raises this again.
    ''' </summary>
    Private Sub Child_Changed(sender As Object, args As System.ComponentModel.PropertyChangedEventArgs)
        RemoveHandler _zaehler.PropertyChanged, AddressOf Child_Changed
        ' Once the meter is released, the handler stays removed, so this place stops tracking that
        ' meter.
        If _zaehler.VAPParentID <> Me.VAPID Then
            _zaehler = Nothing
            Return
        End If
        ' Only position changes trigger re-centering; other property changes simply pass through.
        If args.PropertyName = "VAPPosition" Then updatePosition(_zaehler)
        AddHandler _zaehler.PropertyChanged, AddressOf Child_Changed
    End Sub

End Class
