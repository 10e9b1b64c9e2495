' Static helpers for screen sizes: the primary screen's maximized size from SystemParameters, and
' the working area of a window's monitor via GetScreen. AdjustWindowToScreen shrinks and centers a
' window that doesn't fit.
Imports System.Windows

Public Class Screen

    Public Shared Function PrimaryScreenWidth() As Integer
        Return CInt(SystemParameters.MaximizedPrimaryScreenWidth)
    End Function

    Public Shared Function PrimaryScreenHeight() As Integer
        Return CInt(SystemParameters.MaximizedPrimaryScreenHeight)
    End Function

    Public Shared Function Width(ByVal Window As Window) As Integer
        Dim area As Rect = Extensions.GetScreen(Window)
        Return CInt(area.Width)
    End Function

    Public Shared Function Height(ByVal Window As Window) As Integer
        Dim area As Rect = Extensions.GetScreen(Window)
        Return CInt(area.Height)
    End Function

    ''' <summary>
    ''' Scales both sides by the smaller factor. Example: area 1000 high, window 1200 high, width
    ''' fitting, gives (1000-70)/1200 = 0.775, so the height becomes 930. Each side keeps at least
    ''' 100. An unset (NaN) size fails both tests and keeps factor 1. Returns True only after
    ''' resizing.
    ''' </summary>
    Public Shared Function AdjustWindowToScreen(ByVal MainWindow As Window) As Boolean
        Const SMTASKBARHEIGHT As Double = 70
        Const SMBORDERENLARGE As Double = 20
        Dim percVertical As Double = 1.0
        Dim percHorizontal As Double = 1.0
        Dim area As Rect = Extensions.GetScreen(MainWindow)

        If area.Height < MainWindow.Height AndAlso MainWindow.Height > 0 Then
            percVertical = (area.Height - SMTASKBARHEIGHT) / MainWindow.Height
        End If
        If area.Width < MainWindow.Width AndAlso MainWindow.Width > 0 Then
            percHorizontal = (area.Width - SMBORDERENLARGE) / MainWindow.Width
        End If

        Dim percent As Double = Math.Min(percVertical, percHorizontal)
        If percent < 1 Then
            MainWindow.Width = Math.Max(percent * MainWindow.Width, 100)
            MainWindow.Height = Math.Max(percent * MainWindow.Height, 100)
            ' Max(0, ...) pins the window to the area's left or top edge when it is still larger
            ' than the area.
            MainWindow.Left = area.Left + 0.5 * Math.Max(0, area.Width - MainWindow.Width)
            MainWindow.Top = area.Top + 0.5 * Math.Max(0, area.Height - MainWindow.Height)
            Return True
        End If
        Return False
    End Function
End Class
