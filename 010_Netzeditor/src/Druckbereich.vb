' Models one rectangular print region and keeps a ready-to-render DrawingVisual in step with its
' rectangle and selection state. Setting Rect or IsSelected rebuilds the visual through the shared
' DrawPrintRect and raises PropertyChanged for Visual as well, so bound views redraw. Name and
' Farbe only notify; the visual keeps the old label and colour until RefreshVisual or a later Rect
' or IsSelected change redraws it.
Imports System.ComponentModel

Public Class Druckbereich
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private _rect As Windows.Rect
    Public Property Rect As Windows.Rect
        Get
            Return _rect
        End Get
        Set(value As Windows.Rect)
            If value <> _rect Then
                _rect = value
                ' Draws from the current property values, so Name and Farbe must already be set
                ' for the new visual to show them; a rect without area yields Nothing.
                _visual = Druckbereich.DrawPrintRect(Rect, IsSelected, Name, Farbe)
                NotifyPropertyChanged("Rect")
                NotifyPropertyChanged("Visual")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gibt die Umrandung des Bereichs in Rastereinheiten zurück.
    ''' XMax, YMax beinhalten die letzten Raster um den gesamten Bereich.
    ''' </summary>
    Public ReadOnly Property getRasterSize As IntSize
        Get
            ' Divides by the element width and rounds with CInt, which rounds halves to even: with
            ' a divisor of 100, X=250 and Width=300 give XMin = CInt(2.5) = 2 and XMax = CInt(5.5)
            ' - 1 = 5. Math.Max keeps XMax and YMax at least 1.
            Dim sz As New IntSize
            sz.XMin = CInt(Rect.X / InstromKernel.Anwendung.ElementBreite100)
            sz.YMin = CInt(Rect.Y / InstromKernel.Anwendung.ElementBreite100)
            sz.XMax = Math.Max(CInt((Rect.X + Rect.Width) / InstromKernel.Anwendung.ElementBreite100) - 1, 1)
            sz.YMax = Math.Max(CInt((Rect.Y + Rect.Height) / InstromKernel.Anwendung.ElementBreite100) - 1, 1)
            Return sz
        End Get
    End Property

    ''' <summary>
    ''' Starts as True, so a new region is included; the setter raises no PropertyChanged.
    ''' </summary>
    Private _IsSelectedForPrint As Boolean = True
    Public Property IsSelectedForPrint As Boolean
        Get
            Return _IsSelectedForPrint
        End Get
        Set(value As Boolean)
            _IsSelectedForPrint = value
        End Set
    End Property

    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            If value <> _IsSelected Then
                _IsSelected = value
                ' Only a region with area gets a redrawn visual, but IsSelected is notified either
                ' way.
                If Rect.Width > 0 AndAlso Rect.Height > 0 Then
                    _visual = Druckbereich.DrawPrintRect(Rect, IsSelected, Name, Farbe)
                    NotifyPropertyChanged("Visual")
                End If
                NotifyPropertyChanged("IsSelected")

            End If
        End Set
    End Property


    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            If value <> _name Then
                _name = value
                NotifyPropertyChanged("Name")
            End If
        End Set
    End Property

    Public ReadOnly Property HintergrundFarbe As Windows.Media.Color
        Get
            ' Alpha 51 of 255 is 20 %, the same strength as the 0.2 opacity fill used for a
            ' selected region.
            Return Windows.Media.Color.FromArgb(51, _Farbe.R, _Farbe.G, _Farbe.B)
        End Get
    End Property

    Private _Farbe As Windows.Media.Color
    Public Property Farbe As Windows.Media.Color
        Get
            Return _Farbe
        End Get
        Set(value As Windows.Media.Color)
            If value <> _Farbe Then
                _Farbe = value
                NotifyPropertyChanged("Farbe")
            End If
        End Set
    End Property

    Private _visual As Windows.Media.DrawingVisual
    Public ReadOnly Property Visual As Windows.Media.DrawingVisual
        Get
            Return _visual
        End Get
    End Property

    ''' <summary>
    ''' Erzeugt ein neues Druckbereich-Objekt
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub RefreshVisual()
        ' Needed after Name or Farbe change, since those setters leave the visual alone; no Visual
        ' notification is raised here.
        _visual = Druckbereich.DrawPrintRect(Rect, IsSelected, Name, Farbe)
    End Sub

    Protected Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Shared Function DrawPrintRect(Rect As Windows.Rect, IsSelected As Boolean, Bezeichnung As String, Farbe As Windows.Media.Color) As Windows.Media.DrawingVisual
        If Rect.Width <= 0 OrElse Rect.Height <= 0 Then Return Nothing
        Dim visual As Windows.Media.DrawingVisual = New Windows.Media.DrawingVisual
        Dim br As Windows.Media.SolidColorBrush = Nothing
        Dim pn As Windows.Media.Pen = Nothing

        ' Both states get a 5-unit outline in Farbe; only a selected region also gets a
        ' translucent fill in that colour.
        If IsSelected Then
            br = New Windows.Media.SolidColorBrush(Farbe)
            br.Opacity = 0.2
            pn = New Windows.Media.Pen(New Windows.Media.SolidColorBrush(Farbe), 5.0)
        Else
            br = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Transparent)
            pn = New Windows.Media.Pen(New Windows.Media.SolidColorBrush(Farbe), 5.0)
        End If

        Using dc As Windows.Media.DrawingContext = visual.RenderOpen

            dc.DrawRoundedRectangle(br, pn, Rect, 5, 5)

            ' The label sits 8 units right of the left edge and 32 above the bottom, bold at size
            ' 24 in the region colour.
            WPFControls.Extensions.DrawTextEx(dc, Bezeichnung, New Windows.Point(Rect.Left + 8, Rect.Bottom - 32), 100, Windows.FontWeights.Bold, New Windows.Media.SolidColorBrush(Farbe), 24, Windows.TextAlignment.Left, False)

            dc.Close()

        End Using


        Return visual

    End Function

End Class
