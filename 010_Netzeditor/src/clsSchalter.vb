' Describes a distribution element with 1 to 4 poles that can be a series-mounted module, and
' draws it in the VAP and SLP views. Its connection checks compare total poles (poles × devices)
' with the conductors of the branch's connection. Fewer poles than outer conductors is an error;
' more than outer plus neutral conductors is ambiguous. The SLP drawing and its error text reuse
' these checks, and a pole left over beyond the outer conductors marks the neutral as switched.
Imports WPFKernel
Imports SyviNor
Imports System.Windows.Media
Imports System.Windows
Imports WPFControls
Imports InstromKernel

Public Class clsSchalter
    Inherits VerteilerObjekt
    Implements clsObjekt.ILoadSave
    Implements clsObjekt.IVerschaltbar

    ''' <summary>
    ''' Starts with a 100 × 100 VAP drawing area, one pitch unit and the connection check switched
    ''' on.
    ''' </summary>
    Public Sub New(Netz As clsNetz, ClassID As clsDef.enmClassID)
        MyBase.New(Netz, ClassID)
        VerschaltungPruefen = True

        Me.VAPHoehe = 100
        Me.VAPBreite = 100
        Me.PLE = 1
        SetReiheneinbaumodul(True)
    End Sub

    Public Property FillColor As Color = Colors.White

#Region "Objekt Interface"

    Public Overrides ReadOnly Property BMKArtKuerzel As String
        Get
            Return "Q"
        End Get
    End Property

    Default Public Overrides Property Parameter(Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(value As String)
            Select Case Name
            End Select
            ' Only names already present in Param can be written; unknown names are ignored on
            ' set.
            If Param.ContainsKey(Name) Then Param(Name) = value
        End Set
    End Property
#End Region

#Region "Parameter"
    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property AnzahlPole_min As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property AnzahlPole_max As Integer
        Get
            Return 4
        End Get
    End Property

    ''' <summary>
    ''' Up to four devices are allowed only for single-pole units; units with 2 to 4 poles allow
    ''' one.
    ''' </summary>
    Public Overrides ReadOnly Property AnzahlGeraete_max(AnzahlPole As Integer) As Integer
        Get
            If AnzahlPole = 1 Then
                Return 4
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' One pitch unit per pole, e.g. 3 poles → 3; a pole count of 0 or less keeps 1.
    ''' </summary>
    Public Overrides ReadOnly Property PLEDefault(AnzahlPole As Integer) As Double
        Get
            Dim PPLE As Double = 1
            If AnzahlPole > 0 Then PPLE *= AnzahlPole
            Return PPLE
        End Get
    End Property
#End Region
#Region "Datenbank"
    Public ReadOnly Property DatenStueckliste As String
        Get
            Return ""
        End Get
    End Property

    Public Function Save(DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function

    Public Function Load(DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function
#End Region

    Private _VerschaltungPrufen As Boolean

#Region "IVerschaltbar"
    ''' <summary>
    ''' Example: 1 pole × 2 devices = 2 poles against 3 outer conductors is an error.
    ''' </summary>
    Public Function HatVerschaltungsfehler(verschaltung As clsVerschaltung) As Boolean Implements clsObjekt.IVerschaltbar.HatVerschaltungsfehler
        Return (Param_AnzahlPole * Param_AnzahlGeraete < verschaltung.AnzahlAussenleiter)
    End Function

    ''' <summary>
    ''' Example: 4 poles on a connection with only L1 and N (2 conductors) is ambiguous.
    ''' </summary>
    Public Function IsVerschaltungMehrdeutig(verschaltung As clsVerschaltung) As Boolean Implements clsObjekt.IVerschaltbar.IsVerschaltungMehrdeutig
        Return (Param_AnzahlPole * Param_AnzahlGeraete > verschaltung.AnzahlAussenleiter + verschaltung.AnzahlNeutralleiter)
    End Function

    Public Property VerschaltungPruefen As Boolean Implements clsObjekt.IVerschaltbar.VerschaltungPruefen
        Get
            Return _VerschaltungPrufen
        End Get
        Set(value As Boolean)
            _VerschaltungPrufen = value
        End Set
    End Property

#End Region

#Region "VAP-Visual"
    ''' <summary>
    ''' Splits the width into one slot per pole across all devices and draws each device as a
    ''' rectangle over its AnzahlPole slots. With width 100, 3 poles and 1 device, w ≈ 33.3 and one
    ''' rectangle is 100 wide. With 1 pole and 4 devices, w = 25 and four rectangles are drawn.
    ''' </summary>
    Protected Overrides Sub UpdateVisualVAP(dc As System.Windows.Media.DrawingContext)

        ' Clamped to 1 so that the division and the Mod below never see zero poles.
        Dim AnzahlPole = Math.Max(Me.Param_AnzahlPole, 1)
        Dim w = Me.VAPBreite / (Me.Param_AnzahlGeraete * AnzahlPole)

        Me.DrawHalbrahmenVAP(dc, 0, 0)

        Dim x As Double = 0
        For i As Integer = 0 To Me.Param_AnzahlGeraete * AnzahlPole - 1
            If i Mod AnzahlPole = 0 Then
                dc.DrawRectangle(Brushes.White, Me.VAPPen, New Rect(x, 0.3 * Me.VAPHoehe, w * AnzahlPole, 0.4 * Me.VAPHoehe))
                dc.DrawEllipse(Brushes.Gray, VAPPen, New System.Windows.Point((CDbl(x) + w * AnzahlPole / 3), (0.45 * Me.VAPHoehe)), 4, 4)
                dc.DrawLine(VAPPenStrong, New System.Windows.Point((CDbl(x) + w * (AnzahlPole) / 3), (0.45 * Me.VAPHoehe)), New System.Windows.Point((CDbl(x) + w * (AnzahlPole) / 3 + 6), (0.45 * Me.VAPHoehe + 6)))
                ' p0 is the device centre at 55 % height; the three lines around it form the
                ' contact symbol.
                Dim p0 As New System.Windows.Point(CDbl(x) + w * AnzahlPole / 2, (0.55 * Me.VAPHoehe))
                dc.DrawLine(VAPPen, New System.Windows.Point(p0.X - 7, p0.Y), New System.Windows.Point(p0.X - 2.5, p0.Y))
                dc.DrawLine(VAPPen, New System.Windows.Point(p0.X - 2.5, p0.Y), New System.Windows.Point(p0.X + 2, p0.Y - 3.5))
                dc.DrawLine(VAPPen, New System.Windows.Point(p0.X + 2.5, p0.Y), New System.Windows.Point(p0.X + 7, p0.Y))
            End If
            x += w
        Next

        Me.DrawAnschlusskreise(dc, AnzahlPole * Param_AnzahlGeraete)

        Me.drawNameZweizeilig(dc, New Point(0, 0.7 * VAPHoehe), New Point(0, 0.7 * VAPHoehe + 7), Me.VAPBreite, 6, FontWeights.Bold, TextAlignment.Center)
        Me.DrawBMK(dc, 0.7 * Me.VAPHoehe + 17)

    End Sub
#End Region

#Region "SLP-Visual"

    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property SLPHatFehler As Boolean
        Get
            Return HatVerschaltungsfehler(Me.Zweig.Verschaltung) OrElse IsVerschaltungMehrdeutig(Me.Zweig.Verschaltung)
        End Get
    End Property

    ''' <summary>
    ''' Draws one vertical line per non-PE conductor at x = Index × 20. Switched conductors get a
    ''' contact offset diagonally between y 35 and 65. With one device, a dotted line at y 50 joins
    ''' the first and last switched conductor, e.g. indices 0 to 2 give a line from −5.5 to 30.5.
    ''' </summary>
    Protected Overrides Sub UpdateVisualSLP(dc As System.Windows.Media.DrawingContext, Info As clsObjekt.SLPUpdateInfo)

        Dim obenAngeschlossen As Boolean = Me.SLPIsObenAngeschlossen
        Dim hasNeutralleiterSchutz = isNeutralleiterSchutz()
        Dim LinieStartIndex As Integer = -1
        Dim LinieEndIndex As Integer = 0

        ' The mirror transform covers only the conductor lines; the dotted line and texts are
        ' drawn after it is removed.
        If obenAngeschlossen Then Me.pushSpiegeltransform(dc)
        For Each leiterinfo In Me.Zweig.Verschaltung.GetLeiterInfo
            If leiterinfo.IsPE = False Then
                Dim x = CDbl(leiterinfo.Index * 20)

                If leiterinfo.IsL OrElse (leiterinfo.IsN AndAlso hasNeutralleiterSchutz) Then
                    LinieEndIndex = leiterinfo.Index
                    If LinieStartIndex = -1 Then LinieStartIndex = leiterinfo.Index
                    dc.DrawLine(x, 0, x, 35, SLPLinePen)
                    dc.DrawLine(x - 15, 35, x, 65, SLPLinePen)
                    dc.DrawLine(x, 65, x, 100, SLPLinePen)

                Else
                    dc.DrawLine(x, 0, x, 100, SLPLinePen)
                End If
            End If
        Next
        If obenAngeschlossen Then Me.popSpiegeltransform(dc)

        If (Param_AnzahlGeraete = 1 And LinieStartIndex <> LinieEndIndex) Then
            dc.DrawLine(LinieStartIndex * 20 - 7.5 + 2, 50, LinieEndIndex * 20 - 7.5 - 2, 50, clsDef.SLPTheme.PenDot)
        End If

        Me.drawNameZweizeilig(dc, New Point(110, 45), New Point(110, 60), 85, clsDef.SLPTheme.FontSizeElement, FontWeights.Normal, System.Windows.TextAlignment.Left)
        If Not String.IsNullOrWhiteSpace(Me.BMK) Then dc.DrawTextEx(Left(Me.BMK, 50), New Point(110, 20), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        ' The pole-count error takes precedence; the ambiguity message appears only without it.
        If HatVerschaltungsfehler(Me.Zweig.Verschaltung) Then
            dc.DrawTextEx("Ungültige Polzahl", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        ElseIf IsVerschaltungMehrdeutig(Me.Zweig.Verschaltung) Then
            dc.DrawTextEx("Anschluss mehrdeutig", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub

    ''' <summary>
    ''' True only if the connection has a neutral and the poles outnumber the outer conductors, e.g.
    ''' 4 poles on L1 to L3 plus N. The neutral is then drawn as switched.
    ''' </summary>
    Private Function isNeutralleiterSchutz() As Boolean
        If Me.Zweig.Verschaltung.AnzahlNeutralleiter = 0 Then
            Return False
        End If

        Dim AnzahlPole = Me.Param_AnzahlPole
        Dim AnzahlGeraete = Me.Param_AnzahlGeraete
        Return (AnzahlPole * AnzahlGeraete) > Me.Zweig.Verschaltung.AnzahlAussenleiter
    End Function
#End Region

End Class
