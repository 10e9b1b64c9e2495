' Models a general component of a plan that is either a freely sized box or, when flagged as
' Reiheneinbaumodul, a module whose size follows its PLE value times
' VerteilerplanManager.PLE_BREITE, with the height fixed at PLE_HOEHE. The flag, PLE and the
' parent ID persist together through the '#'-separated Zusatzinfo string. Both the PLE setter and
' SetReiheneinbaumodul recompute the size, so the drawing and GroesseText stay consistent. Edit
' opens a dialog bound to this instance, and UpdateVisualVAP draws a half frame, a body and up to
' two centered text lines.
Imports System.Windows
Imports System.Windows.Media
Imports WPFControls

Public Class VAP_AllgKomponente
    Inherits AbstractVAPObject

    Public Overrides ReadOnly Property ClassName() As String
        Get
            Return "Allgemeine Komponente"
        End Get
    End Property
    Public Overrides ReadOnly Property ClassID As Integer
        Get
            Return VAPIDs.Allgemein
        End Get
    End Property

    Private _isReiheneinbaumodul As Boolean
    Public Overrides ReadOnly Property IsReiheneinbaumodul() As Boolean
        Get
            Return _isReiheneinbaumodul
        End Get
    End Property

    Private _PLE As Double
    Public Property PLE() As Double
        Get
            Return _PLE
        End Get
        Set(newVal As Double)
            If Not _PLE = newVal Then
                _PLE = newVal
                If IsReiheneinbaumodul Then
                    ' Example: PLE 2 gives a width of 2 * PLE_BREITE. When the flag is off,
                    ' changing PLE leaves the size as it is.
                    VAPBreite = PLE * VerteilerplanManager.PLE_BREITE
                    VAPHoehe = VerteilerplanManager.PLE_HOEHE
                End If
                NotifyPropertyChanged("PLE")
            End If
        End Set
    End Property

    Public Overrides Property Zusatzinfo() As String
        Get
            ' Example: a module with PLE 2 and no parent yields "1#2#-1". CStr here and the
            ' implicit conversion in the setter both use the current culture's number format.
            Return IIf(IsReiheneinbaumodul, "1", "0") + "#" + CStr(PLE) + "#" + CStr(VAPParentID)
        End Get
        Set(value As String)
            Dim comps() As String = value.Split("#")
            ' With fewer than three parts, all values stay unchanged.
            If comps.Length >= 3 Then
                ' The flag is set before PLE. Turning the flag on first resizes with the old PLE,
                ' and the PLE setter then resizes again with the new one.
                SetReiheneinbaumodul(comps(0) = "1")
                PLE = comps(1)
                VAPParentID = comps(2)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property GroesseText As String
        Get
            If IsReiheneinbaumodul Then
                ' A module shows its PLE count, for example "2 PLE"; any other component shows
                ' width x height.
                Return SyviNor.clsTools.FormatSignifikant(PLE, 1, 1.0E-20) + " PLE"
            End If
            Return SyviNor.clsTools.FormatSignifikant(VAPBreite, 1, 1.0E-20) + " x " + _
                    SyviNor.clsTools.FormatSignifikant(VAPHoehe, 1, 1.0E-20) + " mm²"
        End Get
    End Property

    Public Sub New(_id As Integer, _idVerteilerplan As Integer)
        MyBase.New(_id, _idVerteilerplan)
        VAPBreite = 100
        VAPHoehe = 100
        ' The field already defaults to False, so this call changes nothing. The PLE change from 0
        ' to 1 notifies but does not resize, because the flag is off.
        SetReiheneinbaumodul(False)
        PLE = 1
        VAPParentID = -1
    End Sub

    Public Sub SetReiheneinbaumodul(newVal As Boolean)
        ' Only a real change resizes and notifies. Switching the flag off keeps the last module
        ' size.
        If Not newVal = _isReiheneinbaumodul Then
            _isReiheneinbaumodul = newVal
            If IsReiheneinbaumodul Then
                VAPBreite = PLE * VerteilerplanManager.PLE_BREITE
                VAPHoehe = VerteilerplanManager.PLE_HOEHE
            End If
            NotifyPropertyChanged("IsReiheneinbaumodul")
        End If
    End Sub

    Public Overrides Function Edit(owner As Window) As Boolean
        Dim dlg As VAP_AllgKompDlg = New VAP_AllgKompDlg(Me)
        dlg.Owner = owner
        Return dlg.ShowDialog()
    End Function

    Private Sub DrawHalbrahmenVAP(ByVal dc As System.Windows.Media.DrawingContext, Optional ByVal xStart As Double = 0, Optional width As Double = 0)
        ' A width of 0 means the full VAPBreite.
        If width = 0 Then width = VAPBreite
        Dim rec As Rect = New Rect(xStart, 0, width, VAPHoehe)
        ' Draws full top and bottom edges, with side stubs 10% of the height long at each corner,
        ' rather than a closed frame.
        dc.DrawLine(VAPPenLight, New Point(xStart, 0), New Point(rec.Right, 0))
        dc.DrawLine(VAPPenLight, New Point(xStart, 0), New Point(xStart, 0.1 * rec.Height))
        dc.DrawLine(VAPPenLight, New Point(rec.Right, 0), New Point(rec.Right, 0.1 * rec.Height))
        dc.DrawLine(VAPPenLight, New Point(xStart, rec.Bottom), New Point(rec.Right, rec.Bottom))
        dc.DrawLine(VAPPenLight, New Point(xStart, rec.Bottom), New Point(xStart, rec.Bottom - 0.1 * rec.Height))
        dc.DrawLine(VAPPenLight, New Point(rec.Right, rec.Bottom), New Point(rec.Right, rec.Bottom - 0.1 * rec.Height))
    End Sub

    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        DrawHalbrahmenVAP(dc, 0, VAPBreite)

        ' Text is size 10, or 8 for modules because of their narrow band.
        Dim fs As Integer = 10
        If IsReiheneinbaumodul Then
            ' Gray band from 30% to 70% of the height, with a white inset 3 units smaller on each
            ' side.
            dc.DrawRectangle(Brushes.Gray, VAPPen, New Rect(0, 0.3 * VAPHoehe, VAPBreite, 0.4 * VAPHoehe))
            dc.DrawRectangle(Brushes.White, VAPPen, New Rect(3, 0.3 * VAPHoehe + 3, VAPBreite - 6, 0.4 * VAPHoehe - 6))
            fs = 8
        Else
            dc.DrawRectangle(Brushes.LightGray, VAPPen, New Rect(5, 5, VAPBreite - 10, VAPHoehe - 10))
        End If
        ' When an Artikeltyp is present, Bezeichnung sits 20 above the band top and Artikeltyp 10
        ' above it; otherwise Bezeichnung takes the lower slot. Example: height 100 puts the lines
        ' at y 10 and 20.
        If Not String.IsNullOrWhiteSpace(Artikeltyp) Then
            If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
                dc.DrawTextCentered(Bezeichnung, New Point(0, 0.3 * VAPHoehe - 20), VAPBreite, FontWeights.Normal, fs, False)
            End If
            dc.DrawTextCentered(Artikeltyp, New Point(0, 0.3 * VAPHoehe - 10), VAPBreite, FontWeights.Normal, fs, False)
        Else
            If Not String.IsNullOrWhiteSpace(Bezeichnung) Then
                dc.DrawTextCentered(Bezeichnung, New Point(0, 0.3 * VAPHoehe - 10), VAPBreite, FontWeights.Normal, fs, False)
            End If
        End If

    End Sub

End Class
