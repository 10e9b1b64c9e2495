' Implements a VerteilerObjekt whose Name parameter is shown as text in both the VAP and SLP views
' and is returned by DatenStueckliste. Changing the name through the Parameter indexer clears
' SymbolVisual so the symbol is rebuilt. In the SLP view, the box and conductor stubs are drawn
' inside a mirror transform when SLPIsObenAngeschlossen is true. The text is drawn after that
' transform is popped.
Imports System.Math
Imports System.Windows
Imports System.Windows.Media
Imports WPFControls.Extensions

Public Class clsKommentar
    Inherits VerteilerObjekt

    ''' <summary>
    ''' The object starts as a Reiheneinbaumodul with a 100x100 VAP size. AnzeigenBez is seeded so
    ''' the indexer's Else branch can update it later.
    ''' </summary>
    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Kommentar)
        PLE = 1.0
        VAPHoehe = 100
        VAPBreite = 100
        SetReiheneinbaumodul(True)

        Param(cParam_AnzeigenBez) = "True"
    End Sub

    Default Public Overrides Property Parameter(ByVal Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(ByVal value As String)
            ' Only a change of Name clears the cached symbol, and an equal value returns early.
            ' Other names are stored only if their key already exists.
            Select Case Name
                Case cParam_Name
                    If Param(cParam_Name) = value Then Return
                    Param(cParam_Name) = value
                    SymbolVisual = Nothing

                Case Else
                    If Param.ContainsKey(Name) Then Param(Name) = value
            End Select
        End Set
    End Property

    Public ReadOnly Property DatenStueckliste As String
        Get
            Return Me.Param_Name
        End Get
    End Property

    ''' <summary>
    ''' Same rule as in clsKlemme: 3 for exactly three Aussenleiter, otherwise 1.
    ''' </summary>
    Public ReadOnly Property MengeStueckliste As Double
        Get
            If Zweig.Verschaltung.AnzahlAussenleiter = 3 Then
                Return 3
            Else
                Return 1
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property BMKArtKuerzel As String
        Get
            Return "J"
        End Get
    End Property

    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub UpdateVisualVAP(dc As DrawingContext)
        DrawHalbrahmenVAP(dc, 0, 0)

        ' The white rectangle is inset by 3 inside the gray band that covers 30% to 70% of the
        ' height, leaving a 3-unit border. At 100x100 the inner box is 94 by 34.
        dc.DrawRectangle(Brushes.LightGray, VAPPen, New Rect(0, 0.3 * VAPHoehe, VAPBreite, 0.4 * VAPHoehe))
        dc.DrawRectangle(Brushes.White, VAPPen, New Rect(3, 0.3 * VAPHoehe + 3, VAPBreite - 6, 0.4 * VAPHoehe - 6))
        drawNameZweizeilig(dc, New Point(0, 0.3 * VAPHoehe - 20), New Point(0, 0.3 * VAPHoehe - 13), VAPBreite, 6, FontWeights.Bold, TextAlignment.Center)

        ' At height 100 the BMK is drawn at y = 87 for a Reiheneinbaumodul and at y = 82
        ' otherwise.
        If IsReiheneinbaumodul Then
            DrawBMK(dc, 0.7 * VAPHoehe + 17)
        Else
            DrawBMK(dc, 0.95 * VAPHoehe - 13)
        End If
    End Sub


    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub UpdateVisualSLP(dc As DrawingContext, info As SLPUpdateInfo)
        ' The push and pop must stay paired, so only the box and stubs are mirrored and the text
        ' is drawn upright. The name is placed higher (y 25/40 instead of 45/60) when mirrored.
        Dim SpiegelVertikal = SLPIsObenAngeschlossen
        If SpiegelVertikal Then pushSpiegeltransform(dc)

        dc.DrawRectangle(Brushes.White, clsDef.SLPTheme.Pen, New Rect(10, 35, 80, 55))

        ' Each non-PE conductor at x = Index*20 gets a line down to a dark gray 10x10 square at y
        ' 30 to 40 on the box's top edge. It also gets a stub from the box bottom at 90 down to
        ' 100.
        For Each LInfo In Zweig.Verschaltung.GetLeiterInfo
            If LInfo.IsPE Then Continue For

            Dim x As Double = LInfo.Index * 20
            dc.DrawLine(x, 0, x, 35, clsDef.SLPTheme.Pen)
            dc.DrawRectangle(Brushes.DarkGray, clsDef.SLPTheme.Pen, New Rect(x - 5, 30, 10, 10))
            dc.DrawLine(x, 90, x, 100, clsDef.SLPTheme.Pen)
        Next

        If SpiegelVertikal Then popSpiegeltransform(dc)

        If SpiegelVertikal Then
            drawNameZweizeilig(dc, New Point(5, 25), New Point(5, 40), 90, clsDef.SLPTheme.FontSizeElement, FontWeights.Normal, TextAlignment.Center)
        Else
            drawNameZweizeilig(dc, New Point(5, 45), New Point(5, 60), 90, clsDef.SLPTheme.FontSizeElement, FontWeights.Normal, TextAlignment.Center)
        End If

        ' The BMK is truncated to 50 characters and drawn at x = 110, to the right of the box,
        ' which ends at x = 90.
        If Not String.IsNullOrWhiteSpace(BMK) Then
            dc.DrawTextEx(Left(BMK, 50), New Point(110, 35), 130, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub

End Class
