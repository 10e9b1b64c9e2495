' Models a distribution field that holds child objects in rows of equal height, each row a rail of
' a fixed number of PLE units. AddChild snaps a child into the nearest row and stores its offset
' from the field, and Child_Changed keeps that offset current as the child moves. Child_Changed
' also drops the child once its parent ID points elsewhere. When the field moves,
' UpdateInternalPositions re-places each child at field position plus offset. AutoAusrichtung and
' PruefeAnordnungHutschiene first assign rows through setReihenInChildren, then pack the children
' left to right or report misplaced ones.
Imports System.Windows
Imports System.Windows.Media
Imports System.ComponentModel
Imports Netzeditor

Public Class VAP_Verteilerfeld
    Inherits AbstractVAPObject

    Public Overrides ReadOnly Property ClassName As String
        Get
            Return "Verteilerfeld"
        End Get
    End Property


    Public Overrides ReadOnly Property ClassID As Integer
        Get
            Return VAPIDs.Verteilerfeld
        End Get
    End Property

    ' Anzahl der Reihen, die im Verteilerfeld enthalten sind (wie viele Hutschienen)
    Private _AnzahlReihen As Integer

    Public Property AnzahlReihen As Integer
        Get
            Return _AnzahlReihen
        End Get
        Set(value As Integer)
            If value = _AnzahlReihen Then Return
            _AnzahlReihen = value
            NotifyPropertyChanged("AnzahlReihen")
        End Set
    End Property

    Private _PLEProReihe As Integer

    Public Property PLEProReihe As Integer
        Get
            Return _PLEProReihe
        End Get
        Set(value As Integer)
            If value = _PLEProReihe Then Return
            _PLEProReihe = value
            NotifyPropertyChanged("PLEProReihe")
        End Set
    End Property

    ''' <summary>
    ''' Splits the field height evenly across the rows, for example 150 with 3 rows gives 50; a
    ''' count of 0 or 1 falls back to the full height, which also avoids dividing by zero.
    ''' </summary>
    Public ReadOnly Property HoeheReihe As Double
        Get
            If AnzahlReihen <= 1 Then Return VAPHoehe
            Return VAPHoehe / AnzahlReihen
        End Get
    End Property

    Public ReadOnly Property NumChildren As Integer
        Get
            Return _children.Count
        End Get
    End Property


    ''' <summary>
    ''' Stored as "rows#units", for example "2#12"; the setter ignores strings with fewer than two
    ''' parts, and CInt throws on non-numeric parts.
    ''' </summary>
    Public Overrides Property Zusatzinfo As String
        Get
            Return AnzahlReihen & "#" & PLEProReihe
        End Get
        Set(value As String)
            Dim splitted = value.Split("#"c)
            If splitted.Length >= 2 Then
                AnzahlReihen = CInt(splitted(0))
                PLEProReihe = CInt(splitted(1))
            End If
        End Set
    End Property


    ''' <summary>
    ''' For example 2 rows of 12 units with an article type gives "type, 2x12 PLE"; without a type
    ''' only "2x12 PLE".
    ''' </summary>
    Public Overrides ReadOnly Property DatenText As String
        Get
            Dim res As String = CStr(AnzahlReihen)
            res &= "x" & PLEProReihe & " PLE"

            If Not String.IsNullOrWhiteSpace(Artikeltyp) Then res = Artikeltyp & ", " & res
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Offset is the child's position minus the field's position, so the child can be restored when
    ''' the field moves.
    ''' </summary>
    Private Class ChildEntry
        Public Sub New(_o As IVAP_Objekt, _offset As Point)
            Objekt = _o
            Offset = _offset
        End Sub
        Public ReadOnly Objekt As IVAP_Objekt
        Public Offset As Point
        ''' <summary>Relevant ist hier nur die Reihe, in der sich die Einbaumodule befinden. Ansonsten irrelevant.</summary>
        Public Reihe As Integer
    End Class

    ''' <summary>
    ''' Each child object is held at most once, because AddChild and Child_Changed match entries by
    ''' reference.
    ''' </summary>
    Private _children As New List(Of ChildEntry)

    ''' <summary>
    ''' Defaults are a 250 by 150 field with one row of 12 units.
    ''' </summary>
    Sub New(_id As Integer, _idVerteilerplan As Integer)
        MyBase.New(_id, _idVerteilerplan)
        VAPBreite = 250
        VAPHoehe = 150
        AnzahlReihen = 1
        PLEProReihe = 12
    End Sub

    Public Sub AddChild(o As IVAP_Objekt, pt As Point)
        ' Picks the row from the drop point's distance below the field top, rounded and clamped to
        ' 0..AnzahlReihen-1; with row height 50, a point 70 below the top gives 1.4, so row 1.
        Dim reihe As Integer = CInt(Math.Round((pt.Y - Me.VAPPosition.Y) / Me.HoeheReihe))
        reihe = Math.Min(Me.AnzahlReihen - 1, Math.Max(0, reihe))

        ' Centres a PLE-high element vertically in the chosen row, while X is taken unchanged from
        ' the drop point.
        Dim offset = (Me.HoeheReihe - VerteilerplanManager.PLE_HOEHE) / 2
        o.VAPPosition = New Point(pt.X, Me.VAPPosition.Y + Me.HoeheReihe * reihe + offset)
        o.VAPParentID = Me.VAPID
        ' Adding an existing child again only refreshes its offset, so the handler is never
        ' attached twice.
        Dim oldChild = (From x In _children Where x.Objekt Is o).FirstOrDefault
        If oldChild Is Nothing Then
            ' Position and parent ID are set before the handler is attached, so for a new child
            ' these changes do not reach Child_Changed.
            AddHandler o.PropertyChanged, AddressOf Child_Changed
            _children.Add(New ChildEntry(o, o.VAPPosition - Me.VAPPosition))
        Else
            oldChild.Offset = o.VAPPosition - Me.VAPPosition
        End If
    End Sub

    ''' <summary>Entfernt das Kindobjekt <paramref name="o"/> aus dieser Container-Klasse<para/>
    ''' Evtl. vorhandene Fehler in o bleiben erhalten
    ''' </summary>
    ''' <param name="o">Enthaltenes Kindobjekt, das entfernt werden soll.</param>
    ''' <param name="removeFromVAP">Falls True, wird o auch aus dem VAP entfernt.</param>
    ''' <remarks>Wird entweder durch Child_Changed aufgerufen, wenn sich Parent geändert hat, oder explizit durch diese Klasse.</remarks>
    Private Sub removeChild(o As IVAP_Objekt, Optional removeFromVAP As Boolean = True)
        Dim oldChild = (From x In _children Where x.Objekt Is o).FirstOrDefault
        If oldChild Is Nothing Then Throw New ArgumentException("Das Objekt gehört nicht zu diesem Verteilerfeld.")
        ' The handler is detached before the parent ID is reset, so that change does not run
        ' Child_Changed and re-enter removeChild.
        RemoveHandler o.PropertyChanged, AddressOf Child_Changed
        ' The ID is reset only if it still points here, so a child already assigned to another
        ' parent keeps that ID.
        If o.VAPParentID = Me.VAPID Then o.VAPParentID = -1
        _children.Remove(oldChild)
        If removeFromVAP Then VAP.Remove(o, True, True)
    End Sub

    Public Sub Clear()
        ' Always removes the first entry until the list is empty, and the default flag also
        ' removes each child from the VAP.
        While Me._children.Count > 0
            removeChild(Me._children(0).Objekt)
        End While
    End Sub

    Public Overrides Function Edit(owner As Window) As Boolean
        Dim dlg As New VAP_VerteilerfeldDlg(Me) With {
            .Owner = owner
        }
        ' Returns True only when the dialog was confirmed.
        Return dlg.ShowDialog() = True
    End Function

    ''' <summary>
    ''' Draws in local coordinates: the frame, four small circles inset by 5 at the corners, and the
    ''' label rotated -90 degrees about the inner bottom-right corner. The rows are drawn last.
    ''' </summary>
    Protected Overrides Sub UpdateVisualVAP(dc As DrawingContext)
        Dim r = New Rect(0, 0, VAPBreite, VAPHoehe)
        dc.DrawRectangle(Nothing, VAPPen, r)
        r.Inflate(-5, -5)
        dc.DrawEllipse(Nothing, VAPPen, r.TopLeft, 3, 3)
        dc.DrawEllipse(Nothing, VAPPen, r.TopRight, 3, 3)
        dc.DrawEllipse(Nothing, VAPPen, r.BottomLeft, 3, 3)
        dc.DrawEllipse(Nothing, VAPPen, r.BottomRight, 3, 3)
        If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
            r.Inflate(-8, -8)
            dc.PushTransform(New RotateTransform(-90, r.BottomRight.X, r.BottomRight.Y))
            dc.DrawText(New FormattedText(Bezeichnung,
                                          Globalization.CultureInfo.CurrentCulture,
                                          FlowDirection.LeftToRight,
                                          New Typeface("Verdana"), 12,
                                          Brushes.Black), r.BottomRight)
            dc.Pop()
        End If
        For i = 0 To Me.AnzahlReihen - 1
            drawReihe(dc, 0, i * HoeheReihe)
        Next
    End Sub

    Private Sub drawReihe(dc As DrawingContext, xStart As Double, yStart As Double)
        Dim PLEBreite As Double = VerteilerplanManager.PLE_BREITE 'Patchleistenelement
        ' Centres the rail horizontally: half of the width left over after units times PLE_BREITE.
        Dim xMitte = xStart + ((Me.VAPBreite - (Me.PLEProReihe * PLEBreite)) / 2)
        Dim yMitte = yStart + ((Me.HoeheReihe - 60) / 2) 'Reihe kann sich vertikal bewegen, wenn das Verteilerfeld größer ist
        Dim pn As New Pen(Brushes.Black, PEN_SIZE_LIGHT)
        pn.DashStyle = New DashStyle({5, 5}, 0)
        Dim r As New Rect(xMitte, yMitte, (PLEBreite * Me.PLEProReihe), 60)
        dc.DrawRectangle(Nothing, pn, r)
        ' Draws dividers only between units, so 12 units give 11 lines inside the outer rectangle.
        For i = 1 To Me.PLEProReihe - 1
            Dim x = xMitte + i * PLEBreite
            dc.DrawLine(pn, New Point(x, yMitte), New Point(x, yMitte + 60))
        Next
    End Sub

    Protected Overrides Sub UpdateInternalPositions()
        ' Die Kindobjekte brauchen hier nicht benachrichtigt werden.
        For Each c In Me._children
            ' The handler is detached around the assignment, so these position changes do not pass
            ' through Child_Changed and rewrite the offsets.
            RemoveHandler c.Objekt.PropertyChanged, AddressOf Child_Changed
            c.Objekt.VAPPosition = VAPPosition + c.Offset
            AddHandler c.Objekt.PropertyChanged, AddressOf Child_Changed
        Next
    End Sub

    ''' <summary>
    ''' Derives each child's row from its offset alone, so the row does not depend on the field's
    ''' current absolute position.
    ''' </summary>
    Private Sub setReihenInChildren()
        For i = 0 To _children.Count - 1
            Dim c = _children(i)
            Dim pt = c.Offset
            ' Es kann sein, dass sich Kindelemente wenig außerhalb des Verteilerfeldes befinden
            pt.X -= 1
            pt.Y -= 1
            ' Weil sich die Toleranz, dass Objekt noch zur vorhergehenden Reihe gehört teilweise sehr stark von der Aktuellen unterscheidet
            pt.Y += 0.1 * HoeheReihe
            Dim reihe As Integer = CInt(Math.Round(pt.Y / HoeheReihe))
            reihe = Math.Min(AnzahlReihen - 1, Math.Max(0, reihe))
            c.Reihe = reihe
        Next
    End Sub

    ''' <summary>
    ''' Per row, sorts the children by current X and places them edge to edge from the rail's left
    ''' end in absolute coordinates, keeping each Y. The attached handler then updates the offsets.
    ''' Children wider than the rail run past its right end, which PruefeAnordnungHutschiene
    ''' reports.
    ''' </summary>
    Public Sub AutoAusrichtung()
        setReihenInChildren()
        Dim ab = Me.VAPPosition.X + ((Me.VAPBreite - (Me.PLEProReihe * VerteilerplanManager.PLE_BREITE)) / 2)
        For reihe = 0 To AnzahlReihen - 1
            Dim elemente = From x In _children Where x.Reihe = reihe Order By x.Objekt.VAPPosition.X
            Dim xPos = ab
            For Each el In elemente
                el.Objekt.VAPPosition = New Point(xPos, el.Objekt.VAPPosition.Y)
                xPos += el.Objekt.VAPBreite
            Next
        Next
    End Sub

    Public Sub PruefeAnordnungHutschiene(ioRes As List(Of VAP_Fehlereintrag))
        ' With no children there is nothing to check, and no row assignment is done.
        If Me._children.Count = 0 Then Return
        setReihenInChildren()
        ' The rail start is in local coordinates, to match the stored offsets; with a unit width
        ' of 18 and 12 units the rail is 216 wide and starts at 17.
        Dim ab = (Me.VAPBreite - (Me.PLEProReihe * VerteilerplanManager.PLE_BREITE)) / 2
        For reihe As Integer = 0 To Me.AnzahlReihen - 1
            For c As Integer = 0 To Me._children.Count - 1
                If Me._children(c).Reihe <> reihe Then Continue For
                Dim o = Me._children(c).Objekt
                Dim offset = Me._children(c).Offset
                If offset.X < ab OrElse offset.X + o.VAPBreite > ab + Me.PLEProReihe * VerteilerplanManager.PLE_BREITE Then
                    ioRes.Add(New VAP_Fehlereintrag(
                                  o,
                                  VAP_Pruefungsart.AnordnungHutschinene,
                                  "Element außerhalb der Hutschiene Reihe " & (reihe + 1)))
                End If
            Next
        Next
        ' Elemente in der Hutschiene nicht überprüfen, da für Reiheneinbaumodule nicht zwingend notwendig.

        ' Dafür prüfen, ob sich alle Elemente tatsächlich im Verteilerfeld befinden.
        Dim y1 = Me.VAPPosition.Y
        Dim y2 = Me.VAPPosition.Y + Me.VAPHoehe
        For Each c In Me._children
            Dim o = c.Objekt
            ' Only the child's vertical centre must lie within the field's top and bottom, bounds
            ' included.
            Dim yc = o.VAPPosition.Y + 0.5 * o.VAPHoehe
            If yc >= y1 AndAlso yc <= y2 Then Continue For
            ioRes.Add(New VAP_Fehlereintrag(o, VAP_Pruefungsart.Positionierung, "Element außerhalb des Verteilerfeldes"))
        Next
    End Sub

    ''' <summary>
    ''' Keeps a child's offset in step with its moves and detaches it when it reports a different
    ''' parent ID, without removing it from the VAP.
    ''' </summary>
    Private Sub Child_Changed(sender As Object, args As PropertyChangedEventArgs)
        Dim o = DirectCast(sender, IVAP_Objekt)
        Dim oldChild = (From x In _children Where x.Objekt Is o).FirstOrDefault
        If oldChild Is Nothing Then
            ' Notifications from unknown senders are tolerated only for "IsReiheneinbaumodul"; any
            ' other property throws.
            If args.PropertyName <> "IsReiheneinbaumodul" Then
                Throw New Exception("Unbekanntes Kindelement hat benachrichtigt.")
            Else
                Return 'Aktuell hier irrelevant
            End If
        End If

        If args.PropertyName = "VAPPosition" Then
            oldChild.Offset = oldChild.Objekt.VAPPosition - VAPPosition
        ElseIf args.PropertyName = "VAPParentID" AndAlso o.VAPParentID <> VAPID Then
            removeChild(o, False)
        End If
    End Sub
End Class
