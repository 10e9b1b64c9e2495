' Implements a VerteilerObjekt that draws itself in a VAP view and an SLP schematic. It stores two
' boolean flags, Neutralleitertrennung and Aussenleitertrennung, as strings in the Param
' dictionary. Setting either flag through the Parameter indexer clears SymbolVisual, so the next
' draw rebuilds the symbol. The typed Param_ properties go through that indexer and convert with
' CBool. UpdateVisualSLP reads those flags for each conductor of the branch and picks either a
' plain terminal drawing or drawLeiterMitTrennungSLP. Load and Save hand persistence to
' clsProjektDB.
Imports System.Math
Imports System.Windows
Imports System.Windows.Media
Imports WPFControls.Extensions
Imports System.Xml.Linq

Public Class clsKlemme
    Inherits VerteilerObjekt
    Implements clsObjekt.ILoadSave

    Private Const cParam_Neutralleitertrennung As String = "Neutralleitertrennung"
    Private Const cParam_Aussenleitertrennung As String = "Aussenleitertrennung"

    ''' <summary>
    ''' Both flags are seeded with "False" so that CBool in the typed properties always gets a
    ''' parseable value. AnzeigenBez is seeded so the indexer's Else branch, which writes only
    ''' existing keys, can update it later.
    ''' </summary>
    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Klemme)

        VAPHoehe = 50
        VAPBreite = 50

        PLE = 1.0
        SetReiheneinbaumodul(False)

        Param(cParam_Neutralleitertrennung) = "False"
        Param(cParam_Aussenleitertrennung) = "False"
        Param(cParam_AnzeigenBez) = "True"
    End Sub

    ''' <summary>
    ''' An unchanged flag value returns early and keeps the cached symbol. Any other name is written
    ''' only if its key already exists, so unknown names are silently dropped.
    ''' </summary>
    Default Public Overrides Property Parameter(ByVal Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(ByVal value As String)
            Select Case Name
                Case cParam_Neutralleitertrennung
                    If Param(cParam_Neutralleitertrennung) = value Then Return

                    Param(cParam_Neutralleitertrennung) = value
                    SymbolVisual = Nothing
                Case cParam_Aussenleitertrennung
                    If Param(cParam_Aussenleitertrennung) = value Then Return

                    Param(cParam_Aussenleitertrennung) = value
                    SymbolVisual = Nothing

                Case Else
                    If Param.ContainsKey(Name) Then Param(Name) = value
            End Select
        End Set
    End Property

    Public Property Param_Neutralleitertrennung As Boolean
        Get
            Return CBool(Parameter(cParam_Neutralleitertrennung))
        End Get
        Set(ByVal value As Boolean)
            ' The Boolean is turned into "True" or "False" on its way into the String indexer, and
            ' the getter reads it back with CBool.
            Parameter(cParam_Neutralleitertrennung) = value
        End Set
    End Property

    Public Property Param_Aussenleitertrennung As Boolean
        Get
            Return CBool(Parameter(cParam_Aussenleitertrennung))
        End Get
        Set(ByVal value As Boolean)
            Parameter(cParam_Aussenleitertrennung) = value
        End Set
    End Property

    Public ReadOnly Property DatenStueckliste As String
        Get
            Return " "
        End Get
    End Property

    ''' <summary>
    ''' Returns 3 only when the branch has exactly three Aussenleiter. Any other count, for example
    ''' 2, gives 1.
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
            Return "X"
        End Get
    End Property

    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul As Boolean
        Get
            Return True
        End Get
    End Property

    Public Function Save(DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function

    Public Function Load(DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function

    Protected Overrides Sub UpdateVisualVAP(dc As DrawingContext)
        DrawHalbrahmenVAP(dc, 0, 0)

        dc.DrawRectangle(Brushes.White, VAPPen, New Rect(0, 0.3 * VAPHoehe, VAPBreite, 0.4 * VAPHoehe))

        ' The square's side starts at 10 for a Reiheneinbaumodul or 30 otherwise, then is capped
        ' at 20% of the height and 90% of the width. With the default 50x50 size, both cases end
        ' up at 10, because 0.2*50 = 10.
        Dim w As Double
        If IsReiheneinbaumodul Then
            w = 10
        Else
            w = 30
        End If
        w = Min(w, 0.2 * VAPHoehe)
        w = Min(w, 0.9 * VAPBreite)

        dc.DrawRectangle(Brushes.LightGray, VAPPen, New Rect((VAPBreite - w) / 2, (VAPHoehe - w) / 2, w, w))
        ' A radius of 0.45*w gives a diameter of 0.9*w, so the circle stays inside the centred
        ' square.
        dc.DrawEllipse(Nothing, VAPPenStrong, New Point(VAPBreite / 2, VAPHoehe / 2), 0.45 * w, 0.45 * w)

        drawNameZweizeilig(dc, New Point(0, 0.3 * VAPHoehe - 20), New Point(0, 0.3 * VAPHoehe - 13), VAPBreite, 6, FontWeights.Bold, TextAlignment.Center)

        ' At height 50 the BMK is drawn at y = 52 for a Reiheneinbaumodul (just under the band,
        ' which ends at 35) and at y = 34.5 otherwise.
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
        Dim HasN As Boolean = False

        ' PE conductors are skipped. Every other conductor gets a vertical line from y = 0 to 100
        ' at x = Index*20, so index 2 lands at x = 40.
        For Each LInfo In Zweig.Verschaltung.GetLeiterInfo
            If LInfo.IsPE Then Continue For

            Dim x As Double = LInfo.Index * 20
            HasN = HasN OrElse (LInfo.IsN Or LInfo.IsPEN)

            ' A PEN conductor is treated like N here. A conductor is drawn split when it is an L
            ' with Aussenleitertrennung set, or an N/PEN with Neutralleitertrennung set. Otherwise
            ' a single circle at y = 50 interrupts the line.
            If (LInfo.IsL AndAlso Param_Aussenleitertrennung) OrElse ((LInfo.IsN Or LInfo.IsPEN) AndAlso Param_Neutralleitertrennung) Then
                drawLeiterMitTrennungSLP(dc, x)
            Else
                dc.DrawLine(x, 0, x, 45, clsDef.SLPTheme.Pen)
                dc.DrawEllipse(Nothing, clsDef.SLPTheme.Pen, New Point(x, 50), 5, 5)
                dc.DrawLine(x, 55, x, 100, clsDef.SLPTheme.Pen)
            End If
        Next

        drawNameZweizeilig(dc, New Point(110, 50), New Point(110, 60), 85, clsDef.SLPTheme.FontSizeElement, FontWeights.Normal, TextAlignment.Left)

        ' The BMK is truncated to 50 characters and placed at x = 110 next to the name.
        If Not String.IsNullOrWhiteSpace(BMK) Then
            dc.DrawTextEx(Left(BMK, 50), New Point(110, 20), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub

    ''' <summary>
    ''' Draws two circles, at y = 35 and y = 65, with horizontal stubs out to x+8 at y = 45 and y =
    ''' 55. The stubs are not joined vertically; a slanted stroke starts at the lower stub instead.
    ''' The line still spans y = 0 to 100, like the plain terminal drawing.
    ''' </summary>
    Private Sub drawLeiterMitTrennungSLP(dc As DrawingContext, x As Double)
        dc.DrawLine(x, 0, x, 30, clsDef.SLPTheme.Pen)
        dc.DrawEllipse(Nothing, clsDef.SLPTheme.Pen, New Point(x, 35), 5, 5)
        dc.DrawLine(x, 40, x, 45, clsDef.SLPTheme.Pen)
        dc.DrawLine(x, 45, x + 8, 45, clsDef.SLPTheme.Pen)
        dc.DrawLine(x + 8, 55, x + 12, 47, clsDef.SLPTheme.Pen)
        dc.DrawLine(x + 8, 55, x, 55, clsDef.SLPTheme.Pen)
        dc.DrawLine(x, 55, x, 60, clsDef.SLPTheme.Pen)
        dc.DrawEllipse(Nothing, clsDef.SLPTheme.Pen, New Point(x, 65), 5, 5)
        dc.DrawLine(x, 70, x, 100, clsDef.SLPTheme.Pen)
    End Sub

End Class
