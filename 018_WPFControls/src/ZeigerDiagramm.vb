' Draws a polar diagram in which each registered callback yields a length and an angle, shown as a
' line from the centre inside a circle sized from the control minus Rand. On every render all
' callbacks are asked once to find the longest length, which is scaled to the circle radius. They
' are then asked again while each line is drawn, with optional arrow heads. Appearance comes from
' dependency properties registered in the shared constructor, and those marked AffectsRender make
' WPF run OnRender again when they change. The drawing methods catch exceptions and pass them to
' SyviNor.AppError.Message instead of throwing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ZeigerDiagramm
	Inherits Control
#Region "Fields"

	''' <summary>
	''' A False result means there is no value to show, so that entry is left out of scaling and not
	''' drawn. The angle is used in radians, counter-clockwise from the positive X axis.
	''' </summary>
	Public Delegate Function ZeigerWert(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
	Public Delegate Function AchsenWert(Wert As Double) As String

	Private Structure stcZeiger
		Public p As Pen
		Public Werte As ZeigerWert
	End Structure

	''' <summary>
	''' Entries are drawn in the order they were added, so later ones lie over earlier ones.
	''' </summary>
	Private ZeigerListe As List(Of stcZeiger) = New List(Of stcZeiger)

	Public Shared RahmenProperty As DependencyProperty
	Public Shared RandProperty As DependencyProperty
	Public Shared HintergrundfarbeProperty As DependencyProperty
	Public Shared LineWidthMajorProperty As DependencyProperty
	Public Shared LineWidthMinorProperty As DependencyProperty
	Public Shared LineWidthAchsenProperty As DependencyProperty
	Public Shared ArrowsProperty As DependencyProperty
#End Region

#Region "Methods"
	Shared Sub New()
		' Makes default style lookup use this type, so a theme style keyed by ZeigerDiagramm
		' applies.
		FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(GetType(ZeigerDiagramm), New FrameworkPropertyMetadata(GetType(ZeigerDiagramm)))
		EigenschaftenRegistrieren()
	End Sub

	Protected Overrides Sub OnRender(drawingContext As DrawingContext)
		MyBase.OnRender(drawingContext)
		Zeichnen(drawingContext)
	End Sub

#End Region

	Property Arrows As Boolean
		Get
			Return CBool(GetValue(ArrowsProperty))
		End Get
		Set(value As Boolean)
			SetValue(ArrowsProperty, value)
		End Set
	End Property

	Property Rand As Integer
		Get
			Return CInt(GetValue(RandProperty))
		End Get
		Set(value As Integer)
			SetValue(RandProperty, value)
		End Set
	End Property

	Property Border As Thickness
		Get
			Dim hlp = GetValue(RahmenProperty)
			If hlp Is Nothing Then
				Return New Thickness()
			Else
				Return DirectCast(hlp, Thickness)
			End If
		End Get
		Set(value As Thickness)
			SetValue(RahmenProperty, value)
		End Set
	End Property

	Property BackColor As Color
		Get
			Dim hlp = GetValue(HintergrundfarbeProperty)
			If hlp Is Nothing Then
				Return New Color
			Else
				Return DirectCast(hlp, Color)
			End If

		End Get
		Set(value As Color)
			SetValue(HintergrundfarbeProperty, value)
		End Set
	End Property

	Property LineWidthMajor As Double
		Get
			Return CDbl(GetValue(LineWidthMajorProperty))
		End Get
		Set(value As Double)
			SetValue(LineWidthMajorProperty, value)
		End Set
	End Property

	Property LineWidthMinor As Double
		Get
			Return CDbl(GetValue(LineWidthMinorProperty))
		End Get
		Set(value As Double)
			SetValue(LineWidthMinorProperty, value)
		End Set
	End Property

	Property LineWidthAchsen As Double
		Get
			Return CDbl(GetValue(LineWidthAchsenProperty))
		End Get
		Set(value As Double)
			SetValue(LineWidthAchsenProperty, value)
		End Set
	End Property

	Private Shared Function EigenschaftenRegistrieren() As Boolean
		Try
			' Border affects measuring (layout), while the other properties only trigger a redraw.
			Dim uiometa As New FrameworkPropertyMetadata(New Thickness, FrameworkPropertyMetadataOptions.AffectsMeasure)
			RahmenProperty = DependencyProperty.Register("Border", GetType(Thickness), GetType(ZeigerDiagramm), uiometa, AddressOf IsRahmenValid)

			uiometa = New FrameworkPropertyMetadata(5, FrameworkPropertyMetadataOptions.AffectsRender)
			RandProperty = DependencyProperty.Register("Rand", GetType(Integer), GetType(ZeigerDiagramm), uiometa)

			uiometa = New FrameworkPropertyMetadata(Colors.Transparent, FrameworkPropertyMetadataOptions.AffectsRender)
			HintergrundfarbeProperty = DependencyProperty.Register("BackColor", GetType(Color), GetType(ZeigerDiagramm), uiometa)

			uiometa = New FrameworkPropertyMetadata(0.2, FrameworkPropertyMetadataOptions.AffectsRender)
			LineWidthMinorProperty = DependencyProperty.Register("LineWidthMinor", GetType(Double), GetType(ZeigerDiagramm), uiometa)

			uiometa = New FrameworkPropertyMetadata(0.5, FrameworkPropertyMetadataOptions.AffectsRender)
			LineWidthMajorProperty = DependencyProperty.Register("LineWidthMajor", GetType(Double), GetType(ZeigerDiagramm), uiometa)

			uiometa = New FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.AffectsRender)
			LineWidthAchsenProperty = DependencyProperty.Register("LineWidthAchsen", GetType(Double), GetType(ZeigerDiagramm), uiometa)

			uiometa = New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.AffectsRender)
			ArrowsProperty = DependencyProperty.Register("Arrows", GetType(Boolean), GetType(ZeigerDiagramm), uiometa)
			Return True
		Catch ex As Exception
			SyviNor.AppError.Message(ex, False)
			Return False
		End Try
	End Function

	Private Shared Function IsRahmenValid(ByVal value As Object) As Boolean
		Return True
	End Function

	Private Sub Zeichnen(ByVal dc As DrawingContext)
		Try
			SyviNor.AppError.LogStufe = 3

			' Example: 300 × 200 with Rand 5 gives radius (200 − 10) / 2 = 95, so the circle fits
			' the shorter side with Rand left free at both ends.
			Dim dblR = (Math.Min(ActualWidth, ActualHeight) - (Rand * 2)) / 2.0
			' Integer division gives whole units; a width of 301 puts the centre at X 150.
			Dim pnt0 As New Point(ActualWidth \ 2, ActualHeight \ 2)
			Dim dblMaxLen = GetMaxLen()
			' With no valid entry, or a longest length of 0, the value 1 is used so the scale
			' factor dblR / dblMaxLen stays finite.
			If dblMaxLen = 0 Then
				dblMaxLen = 1
			End If

			' The background is drawn first so that lines and circles lie on top; a transparent
			' colour skips the fill.
			If Not Color.Equals(BackColor, Colors.Transparent) Then dc.DrawRectangle(New SolidColorBrush(BackColor), Nothing, New Rect(New Point(0, 0), New Point(ActualWidth, ActualHeight)))

			' Circles are drawn after the lines, so the white centre dot covers the point where
			' every line starts.
			ZeichneZeiger(dc, dblR, pnt0, dblMaxLen)
			CirclesZeichnen(dc, dblR, pnt0)
		Catch ex As Exception
			SyviNor.AppError.Message(ex, False)
		End Try
	End Sub

	Private Function GetMaxLen() As Double
		Dim dblMax As Double
		Dim Count As Integer = 0
		For Each Eintrag In ZeigerListe
			Dim dblBetrag, dblWinkel As Double
			If Eintrag.Werte(dblBetrag, dblWinkel) Then
				' The first valid length seeds the maximum, so the result holds even when all
				' lengths are negative; with no valid entry it stays 0.
				If Count = 0 Then
					dblMax = dblBetrag
				Else
					If dblMax < dblBetrag Then
						dblMax = dblBetrag
					End If
				End If
				Count += 1
			End If
		Next
		Return dblMax
	End Function

	Private Function CirclesZeichnen(ByVal dc As DrawingContext, ByVal dblR As Double, ByVal pnt0 As Point) As Boolean
		Try
			Dim Pen As New Pen(Foreground, LineWidthMinor)
			Dim brush As New SolidColorBrush(Colors.White)
			dc.DrawEllipse(Nothing, Pen, pnt0, dblR, dblR)
			' Fixed white dot of radius 4 marking the centre.
			dc.DrawEllipse(brush, Pen, pnt0, 4, 4)
			Return True
		Catch ex As Exception
			SyviNor.AppError.Message(ex, False)
			Return False
		End Try
	End Function

	Function AddZeiger(FktWerte As ZeigerWert, P As Pen) As Integer
		Dim ZEntry As stcZeiger
		ZEntry.p = P
		ZEntry.Werte = FktWerte
		ZeigerListe.Add(ZEntry)
		' Returns the new count, which equals the 1-based position of the added entry. Neither
		' this method nor ClearZeigerList redraws, so changes show only at the next render.
		Return ZeigerListe.Count
	End Function

	Sub ClearZeigerList()
		ZeigerListe.Clear()
	End Sub

	Private Function ZeichneZeiger(ByVal dc As DrawingContext, ByVal dblR As Double, ByVal pnt0 As Point, ByVal dblLMax As Double) As Boolean
		Try
			For Each Zeiger In ZeigerListe
				' The factor maps the longest length to the circle edge: a maximum of 50 and
				' radius 95 give 1.9, so a length of 25 is drawn 47.5 long.
				ZeichneZeiger(dc, Zeiger.p, Zeiger.Werte, pnt0, dblR, dblR / dblLMax)
			Next
			Return True
		Catch ex As Exception
			SyviNor.AppError.Message(ex, False)
			Return False
		End Try
	End Function

	Private Function ZeichneZeiger(ByVal dc As DrawingContext, ByVal p As Pen, ByVal Werte As ZeigerWert, ByVal pnt0 As Point, ByVal dblR As Double, ByVal dblLFaktor As Double) As Boolean
		Try
			Dim StreamGeo As StreamGeometry
			Dim pEnd, pHelp As Point
			Dim dblBetrag As Double
			Dim dblWinkel As Double

			StreamGeo = New StreamGeometry
			pEnd = New Point(0, 0)
			pHelp = New Point(0, 0)

			If Werte(dblBetrag, dblWinkel) Then
				dblBetrag = dblBetrag * dblLFaktor
				pEnd = PolarInKartesisch(dblBetrag, dblWinkel)
				pEnd.X = pnt0.X + pEnd.X
				' Screen Y grows downward, so Y is subtracted to make positive angles turn
				' counter-clockwise.
				pEnd.Y = pnt0.Y - pEnd.Y
				dc.DrawLine(p, pnt0, pEnd)
			Else
				' A zero length skips the arrow head and also avoids the division by dblBetrag
				' below.
				dblBetrag = 0
			End If

			If Arrows And dblBetrag <> 0 Then
				' The copy gets a solid dash style, so arrow heads stay solid even when the line
				' pen is dashed, and the original pen is left unchanged.
				Dim p2 As Pen = p.Clone()
				p2.DashStyle = DashStyles.Solid
				' Each head stroke ends 5% of dblR short of the tip and is turned by dblR / length
				' degrees to either side. Radius 95 and length 95 give an end point at 90.25, 1
				' degree off the line, so shorter lines get wider heads.
				pHelp = PolarInKartesisch(dblBetrag - dblR * 0.05, dblWinkel + (dblR / dblBetrag) / 180 * Math.PI)
				pHelp.X = pnt0.X + pHelp.X
				pHelp.Y = pnt0.Y - pHelp.Y
				dc.DrawLine(p2, pEnd, pHelp)
				pHelp = PolarInKartesisch(dblBetrag - dblR * 0.05, dblWinkel - (dblR / dblBetrag) / 180 * Math.PI)
				pHelp.X = pnt0.X + pHelp.X
				pHelp.Y = pnt0.Y - pHelp.Y
				dc.DrawLine(p2, pEnd, pHelp)
			End If

			Return True
		Catch ex As Exception
			SyviNor.AppError.Message(ex, False)
			Return False
		End Try
	End Function

	Private Function PolarInKartesisch(ByVal dblL As Double, ByVal dblPhi As Double) As Point
		Return New Point(dblL * Math.Cos(dblPhi), dblL * Math.Sin(dblPhi))
	End Function

	Private Sub KartesischInPolar(ByVal pnt As Point, ByRef dblL As Double, ByRef dblPhi As Double)
		Try
			dblL = pnt.X * pnt.X + pnt.Y * pnt.Y

			If dblL > 0 Then
				dblL = Math.Sqrt(dblL)
			End If

			If pnt.X <> 0 Then
				' Atan covers only −90° to 90°, so a negative X adds π to reach the left
				' half-plane; X = 0 chooses ±π/2 by the sign of Y.
				dblPhi = Math.Atan(pnt.Y / pnt.X)
				If pnt.X < 0 Then
					dblPhi = dblPhi + Math.PI
				End If
			Else
				dblPhi = CDbl(IIf(pnt.Y >= 0, Math.PI / 2, -Math.PI / 2))
			End If
		Catch ex As Exception

		End Try

	End Sub

End Class
