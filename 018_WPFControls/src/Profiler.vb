' Named numeric entries for profiling. The timer entry reports its stopwatch's elapsed seconds as
' Value, which accumulate across Start and Stop pairs.
Imports System.Diagnostics

Public Class ProfilerEntry
    Public Property Key As String
    Public Overridable Property Value As Double
End Class

Public Class ProfilerEntryTimer
    Inherits ProfilerEntry

    Private _timer As Stopwatch

    Public Sub New()
        _timer = New Stopwatch
    End Sub

    Public Overrides Property Value As Double
        Get
            Return _timer.Elapsed.TotalSeconds
        End Get
        Set(value As Double)
            ' Value is derived from the stopwatch, so assignment always throws.
            Throw New InvalidOperationException
        End Set
    End Property

    Public Sub Start()
        _timer.Start()
    End Sub

    Public Sub [Stop]()
        _timer.[Stop]()
    End Sub
End Class
