' Models a cable duct drawn as a light-gray strip with dash-dotted edges along its run, either
' horizontal or vertical. Orientation is the only state it adds. Zusatzinfo stores it as a single
' "H" or "V", DatenText prefixes it with the Artikeltyp, and UpdateVisualVAP draws the two long
' edges plus the label, rotated for vertical ducts. The constructor starts at 30 by 30, and Edit
' opens a dialog bound to this instance.
Imports System.Windows
Imports System.Windows.Media
Imports WPFControls

Public Class VAP_Kabelkanal
    Inherits AbstractVAPObject

    Public Overrides ReadOnly Property ClassName() As String
        Get
            Return "Kabelkanal"
        End Get
    End Property
    Public Overrides ReadOnly Property ClassID As Integer
        Get
            Return VAPIDs.Kabelkanal
        End Get
    End Property

    Private _Ausrichtung As Controls.Orientation
    Public Property Ausrichtung() As System.Windows.Controls.Orientation
        Get
            Return _Ausrichtung
        End Get
        Set(newVal As System.Windows.Controls.Orientation)
            ' Notifies only on a real change.
            If Not _Ausrichtung = newVal Then
                _Ausrichtung = newVal
                NotifyPropertyChanged("Ausrichtung")
            End If
        End Set
    End Property

    Public Overrides Property Zusatzinfo() As String
        Get
            ' Only one letter is written; the setter still splits on '#' so that extra parts are
            ' tolerated.
            Dim a As String = "H"
            If Ausrichtung = Controls.Orientation.Vertical Then a = "V"
            Return a
        End Get
        Set(value As String)
            Dim comps() As String = value.Split("#")
            If comps.Count >= 1 Then
                ' Any first part other than "H", including an empty string, yields Vertical.
                If comps(0) = "H" Then
                    Ausrichtung = Controls.Orientation.Horizontal
                Else
                    Ausrichtung = Controls.Orientation.Vertical
                End If
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DatenText As String
        Get
            Dim str As String = ""
            ' Orientation has only two members, so the throw is reached only for a value cast from
            ' outside that range.
            If Ausrichtung = Controls.Orientation.Horizontal Then str &= "H" _
              Else If Ausrichtung = Controls.Orientation.Vertical Then str &= "V" _
                Else Throw New Exception("Unbekannte Ausrichtung")
            ' Example: Artikeltyp "A1" with a horizontal duct gives "A1, H".
            If Not String.IsNullOrWhiteSpace(Artikeltyp) Then str = Artikeltyp + ", " + str
            Return str
        End Get
    End Property

    Public Sub New(_id As Integer, _idVerteilerplan As Integer)
        MyBase.New(_id, _idVerteilerplan)
        VAPBreite = 30
        VAPHoehe = 30
        ' Horizontal is already the field's default value, so this assignment raises no
        ' notification.
        Ausrichtung = Controls.Orientation.Horizontal
    End Sub

    Public Overrides Function Edit(owner As Window) As Boolean
        Dim dlg As VAP_KabelkanalDlg = New VAP_KabelkanalDlg(Me)
        dlg.Owner = owner
        Return dlg.ShowDialog()
    End Function

    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        Dim rec As Rect = New Rect(0, 0, VAPBreite, VAPHoehe)
        dc.DrawRectangle(Brushes.LightGray, Nothing, rec)
        Dim p As Pen = New Pen(VAPColor, PEN_SIZE)
        ' The dash pattern is 5 on, 2 off, 2 on, 2 off, in multiples of the pen thickness.
        p.DashStyle = New DashStyle({5, 2, 2, 2}, 0)
        If Ausrichtung = Controls.Orientation.Horizontal Then
            dc.DrawLine(p, New Point(0, 0), New Point(VAPBreite, 0))
            dc.DrawLine(p, New Point(0, VAPHoehe), New Point(VAPBreite, VAPHoehe))
            If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
                ' At a height of 11 or more, the label sits inside the duct with its top at half
                ' the height minus 5 (height 30 gives y 10). Thinner ducts put the label 10 above
                ' the top edge.
                If VAPHoehe >= 11 Then
                    dc.DrawTextEx(Bezeichnung, New Point(0, VAPHoehe / 2 - 5), VAPBreite, FontWeights.Normal, Brushes.Black, 10, TextAlignment.Left, False)
                Else
                    dc.DrawTextEx(Bezeichnung, New Point(0, -10), VAPBreite, FontWeights.Normal, Brushes.Black, 10, TextAlignment.Left, False)
                End If
            End If

        Else
            dc.DrawLine(p, New Point(0, 0), New Point(0, VAPHoehe))
            dc.DrawLine(p, New Point(VAPBreite, 0), New Point(VAPBreite, VAPHoehe))
            If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
                If VAPBreite >= 11 Then
                    ' The -90 rotation about the bottom-left corner makes the text read upward
                    ' with its body extending right, inside the duct. Narrow ducts pivot at the
                    ' bottom-right corner instead, so the text lies just outside the right edge.
                    dc.PushTransform(New RotateTransform(-90, 0, VAPHoehe))
                    dc.DrawText(New FormattedText(Bezeichnung, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"), 10, Brushes.Black), New Point(0, VAPHoehe))
                Else
                    dc.PushTransform(New RotateTransform(-90, VAPBreite, VAPHoehe))
                    dc.DrawText(New FormattedText(Bezeichnung, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"), 10, Brushes.Black), New Point(VAPBreite, VAPHoehe))
                End If
                ' One Pop matches whichever transform was pushed.
                dc.Pop()
            End If
        End If


    End Sub

End Class
