' Models a Klemmenblock drawn as AnzahlKlemmen equal cells in a row or column, each cell holding a
' white circle. Cells are yellow for type PE and blue otherwise. Count, type and orientation form
' its state. Zusatzinfo round-trips them as "count#type#orientation", DatenText builds the short
' description, and the constructor starts at 100 by 10 with ten horizontal N cells. Edit opens a
' dialog bound to this instance.
Imports System.Windows
Imports System.Windows.Media
Imports WPFControls

Public Class VAP_Klemmenblock
    Inherits AbstractVAPObject

    Public Overrides ReadOnly Property ClassName() As String
        Get
            Return "Klemmenblock"
        End Get
    End Property
    Public Overrides ReadOnly Property ClassID As Integer
        Get
            Return VAPIDs.Klemmenblock
        End Get
    End Property

    Private _Typ As VAP_KlemmenblockTyp
    Public Property Typ() As VAP_KlemmenblockTyp
        Get
            Return _Typ
        End Get
        Set(newVal As VAP_KlemmenblockTyp)
            ' Each setter notifies only when the value really changes.
            If Not newVal = _Typ Then
                _Typ = newVal
                NotifyPropertyChanged("Typ")
            End If
        End Set
    End Property

    Private _AnzahlKlemmen As Integer
    Public Property AnzahlKlemmen() As Integer
        Get
            Return _AnzahlKlemmen
        End Get
        Set(newVal As Integer)
            If Not newVal = _AnzahlKlemmen Then
                _AnzahlKlemmen = newVal
                NotifyPropertyChanged("AnzahlKlemmen")
            End If
        End Set
    End Property

    Private _Ausrichtung As Controls.Orientation
    Public Property Ausrichtung() As System.Windows.Controls.Orientation
        Get
            Return _Ausrichtung
        End Get
        Set(newVal As System.Windows.Controls.Orientation)
            If Not _Ausrichtung = newVal Then
                _Ausrichtung = newVal
                NotifyPropertyChanged("Ausrichtung")
            End If
        End Set
    End Property

    Public Overrides Property Zusatzinfo() As String
        Get
            Dim a As String = "H"
            If Ausrichtung = Controls.Orientation.Vertical Then a = "V"
            Dim b As String = "N"
            If Typ = VAP_KlemmenblockTyp.PE Then b = "PE"
            ' Example: 12 PE cells placed vertically give "12#PE#V".
            Return AnzahlKlemmen & "#" & b & "#" & a
        End Get
        Set(value As String)
            Dim comps() As String = value.Split("#")
            ' With fewer than three parts, nothing is changed.
            If comps.Count >= 3 Then
                ' Text that is not a number makes this implicit conversion throw an
                ' InvalidCastException.
                AnzahlKlemmen = comps(0)
                ' Anything other than "N" yields PE, and anything other than "H" yields Vertical.
                If comps(1) = "N" Then
                    Typ = VAP_KlemmenblockTyp.N
                Else
                    Typ = VAP_KlemmenblockTyp.PE
                End If
                If comps(2) = "H" Then
                    Ausrichtung = Controls.Orientation.Horizontal
                Else
                    Ausrichtung = Controls.Orientation.Vertical
                End If
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DatenText As String
        Get
            'zuerst Blöcke beschreiben
            Dim str As String = CStr(AnzahlKlemmen)
            ' Example: 10 N cells, horizontal, with an Artikeltyp give "<Artikeltyp>, 10 N H".
            If Typ = VAP_KlemmenblockTyp.N Then str &= " N" _
              Else If Typ = VAP_KlemmenblockTyp.PE Then str &= " PE" _
                Else Throw New Exception("Unbekannter Typ")
            If Ausrichtung = Controls.Orientation.Horizontal Then str &= " H" _
              Else If Ausrichtung = Controls.Orientation.Vertical Then str &= " V" _
                Else Throw New Exception("Unbekannte Ausrichtung")
            If Not String.IsNullOrWhiteSpace(Artikeltyp) Then str = Artikeltyp + ", " + str
            Return str
        End Get
    End Property

    Public Sub New(_id As Integer, _idVerteilerplan As Integer)
        MyBase.New(_id, _idVerteilerplan)
        VAPBreite = 100
        VAPHoehe = 10
        Ausrichtung = Controls.Orientation.Horizontal
        ' N and Horizontal equal the field defaults, so only the change of AnzahlKlemmen from 0 to
        ' 10 notifies.
        Typ = VAP_KlemmenblockTyp.N
        AnzahlKlemmen = 10
    End Sub

    Public Overrides Function Edit(owner As Window) As Boolean
        Dim dlg As VAP_KlemmenblockDlg = New VAP_KlemmenblockDlg(Me)
        dlg.Owner = owner
        Return dlg.ShowDialog()
    End Function

    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        Dim br As Brush
        If Typ = VAP_KlemmenblockTyp.PE Then br = Brushes.Yellow _
            Else br = Brushes.DodgerBlue
        Dim rec As Rect = New Rect(0, 0, VAPBreite, VAPHoehe)
        Dim smallRadius As Double
        dc.DrawRectangle(Nothing, VAPPen, rec)
        If Ausrichtung = Controls.Orientation.Horizontal Then
            ' Math.Max prevents a division by zero. A count of 0 or less skips the loop, leaving
            ' only the outline. Example: width 100 with 10 cells gives cells 10 wide and a circle
            ' radius of 0.45 * min(10, 10) = 4.5.
            Dim dKlemmeBreite As Double = VAPBreite / Math.Max(1, AnzahlKlemmen)
            smallRadius = 0.45 * Math.Min(dKlemmeBreite, VAPHoehe)
            Dim x As Double = 0
            For i As Integer = 0 To AnzahlKlemmen - 1
                dc.DrawRectangle(br, VAPPenLight, New Rect(x, 0, dKlemmeBreite, VAPHoehe))
                dc.DrawEllipse(Brushes.White, VAPPenLight, New Point(x + 0.5 * dKlemmeBreite, 0.5 * VAPHoehe), smallRadius, smallRadius)
                x += dKlemmeBreite
            Next
            If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
                ' The label sits 13 units above the top edge.
                dc.DrawTextEx(Bezeichnung, New Point(0, -13), VAPBreite, FontWeights.Normal, Brushes.Black, 10, TextAlignment.Left, False)
            End If
        Else
            ' The vertical case mirrors the horizontal one, splitting the height into cells
            ' instead of the width.
            Dim dKlemmeHoehe As Double = VAPHoehe / Math.Max(1, AnzahlKlemmen)
            smallRadius = 0.45 * Math.Min(dKlemmeHoehe, VAPBreite)
            Dim y As Double = 0
            For i As Integer = 0 To AnzahlKlemmen - 1
                dc.DrawRectangle(br, VAPPenLight, New Rect(0, y, VAPBreite, dKlemmeHoehe))
                dc.DrawEllipse(Brushes.White, VAPPenLight, New Point(0.5 * VAPBreite, y + 0.5 * dKlemmeHoehe), smallRadius, smallRadius)
                y += dKlemmeHoehe
            Next
            If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
                ' Rotating about the bottom-right corner makes the label read upward just outside
                ' the right edge.
                dc.PushTransform(New RotateTransform(-90, VAPBreite, VAPHoehe))
                dc.DrawText(New FormattedText(Bezeichnung, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"), 10, Brushes.Black), New Point(VAPBreite, VAPHoehe))
                dc.Pop()
            End If
        End If

    End Sub

End Class
