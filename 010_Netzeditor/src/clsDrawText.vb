' Draws text labels into the network drawing as WPF DrawingVisuals that are cached on screen. The
' shorter drawTextVisual overloads fill in the default colour and alignments and pass everything
' to the full overload. That overload reuses the visual stored in the caller's TextDrawingVisual
' or builds a new one with CreateTextVisual. Print output always gets a fresh visual and is never
' cached, and IntSize holds inclusive integer bounds.
Imports System.Windows
Imports System.Windows.Media
Imports WPFKernel.clsDrawing

Public Class clsDrawText
  ''' <summary>
  ''' Shared brushes for the two most common colours, frozen in the shared constructor so every text
  ''' visual can reuse them.
  ''' </summary>
  Private Shared TextBrushBlue As New SolidColorBrush(clsDef.Color_AnlagenplanText)
  Private Shared TextBrushRed As New SolidColorBrush(Colors.Red)

  Shared Sub New()
    ' TextBrush einfrieren, um Performance zu erhöhen

    TextBrushBlue.Freeze()
    TextBrushRed.Freeze()
  End Sub

#Region "Text"
  Public Shared Sub drawTextVisual(ByVal NetzZeichnen As clsNetzZeichnen, ByVal X0 As Double, ByVal y0 As Double, ByVal ID As String, ByVal Label As String, ByRef TextDrawingVisual As clsObjekt.TextDrawingVisual)
    drawTextVisual(NetzZeichnen, X0, y0, ID, Label, clsDef.Color_AnlagenplanText, TextAlignment.Center, VerticalAlignment.Top, TextDrawingVisual)
  End Sub

  Public Shared Sub drawTextVisual(ByVal NetzZeichnen As clsNetzZeichnen, ByVal X0 As Double, ByVal y0 As Double, ByVal ID As String, ByVal Label As String, ByVal Aligment As TextAlignment, ByRef TextDrawingVisual As clsObjekt.TextDrawingVisual)
    drawTextVisual(NetzZeichnen, X0, y0, ID, Label, clsDef.Color_AnlagenplanText, Aligment, VerticalAlignment.Top, TextDrawingVisual)
  End Sub

  Public Shared Sub drawTextVisual(ByVal NetzZeichnen As clsNetzZeichnen, ByVal X0 As Double, ByVal y0 As Double, ByVal ID As String, ByVal Label As String, ByVal Aligment As TextAlignment, ByVal VerticalAlignment As VerticalAlignment, ByRef TextDrawingVisual As clsObjekt.TextDrawingVisual)
    drawTextVisual(NetzZeichnen, X0, y0, ID, Label, clsDef.Color_AnlagenplanText, Aligment, VerticalAlignment, TextDrawingVisual)
  End Sub

  Public Shared Sub drawTextVisual(ByVal NetzZeichnen As clsNetzZeichnen, ByVal X0 As Double, ByVal y0 As Double, ByVal ID As String, ByVal Label As String, ByVal Color As Color, ByVal Aligment As TextAlignment, ByVal VerticalAlignment As VerticalAlignment, ByRef TextDrawingVisual As clsObjekt.TextDrawingVisual)
    ' A Nothing or empty label draws nothing and leaves the cached visual untouched.
    If String.IsNullOrEmpty(Label) Then Exit Sub

    ' existiert das DrawingVisual schon? und noch aktuell?
    With clsNetzZeichnen.AusgabeOptionen
      Dim Visual As DrawingVisual = TextDrawingVisual.Visual
      ' The cache is matched on text alone. A call with the same label but a different colour or
      ' alignment reuses the earlier visual unless it is print output.
      If Visual Is Nothing OrElse TextDrawingVisual.Text <> Label OrElse .Druckausgabe Then Visual = CreateTextVisual(Label, Color, Aligment, VerticalAlignment)

      ' Bildlaschenvisual nur bei Bildschirmausgabe speichern
      If Not .Druckausgabe Then
        ' Print visuals are not stored, so a later screen draw never reuses one.
        TextDrawingVisual.Visual = Visual
        TextDrawingVisual.Text = Label
      End If

      ' CInt rounds to even, so an X0 of 2.5 places the visual at 2.
      If Visual IsNot Nothing Then NetzZeichnen.AddNetVisual(CInt(X0), CInt(y0), Visual, ID)
    End With
  End Sub

  Private Shared Function CreateTextVisual(ByVal Label As String, ByVal color As Color, ByVal Alignment As TextAlignment, ByVal VerticalAlignment As VerticalAlignment) As DrawingVisual
    Dim TextDrawingVisual As New DrawingVisual
    Dim XText As Integer

    ' Textfarbe
    Dim TextBrush As Brush
    If color = clsDef.Color_AnlagenplanText Then
      TextBrush = TextBrushBlue
    ElseIf color = Colors.Red Then
      TextBrush = TextBrushRed
    Else
      ' Colours other than the two shared ones get a new, unfrozen brush on each call.
      TextBrush = New SolidColorBrush(color)
    End If

    Using dc As DrawingContext = TextDrawingVisual.RenderOpen()
      ' Text zeichnen
      If Alignment = TextAlignment.Center Then
        ' Centred text is anchored at half of ElementBreite100, for example 50 for a width of 100.
        ' Other alignments start 5 units from the left.
        XText = CInt(InstromKernel.Anwendung.ElementBreite100 / 2)
      Else
        XText = 5
      End If

      Dim YText As Integer

      ' YText starts at 0, so the text is drawn 3 units above the visual's origin.
      YText -= 3

      ZeichneText(dc, Label, TextBrush, clsDef.FontSizeBeschriftung, New Point(XText, YText), clsDef.FontBeschriftung, 0, Alignment, VerticalAlignment)
      dc.Close()
    End Using

    Return TextDrawingVisual
  End Function

#End Region
End Class

''' <summary>
''' Bounds are inclusive on both ends.
''' </summary>
Public Class IntSize
  Public Property XMin As Integer
  Public Property XMax As Integer
  Public Property YMin As Integer
  Public Property YMax As Integer
  Public ReadOnly Property Width As Integer
    Get
      ' Inclusive width: XMin 2 and XMax 5 give 4.
      Return XMax - XMin + 1
    End Get
  End Property
  Public ReadOnly Property Height As Integer
    Get
      ' Inclusive height: YMin 0 and YMax 0 give 1.
      Return YMax - YMin + 1
    End Get
  End Property
End Class
