' Collects named numeric and timer entries in one list and, while profiling is switched on, shows
' them in a window whose grid is rebound once per second. Callers reach one shared window through
' Default. They then write values by key through Value, or bracket work with StartTimer and
' StopTimer on the same key. Entry, Value and the timer methods all look up and add to the same
' _entries list.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports SyviNor

Public Class SimpleProfiler
    Inherits Window
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Created on the first read of Default and reused after that.
    ''' </summary>
    Shared _defaultProfiler As SimpleProfiler
    Shared _profilerEnabled As Boolean = False

    Private _entries As New List(Of ProfilerEntry)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public ReadOnly Property Entries As List(Of ProfilerEntry)
        Get
            Return _entries
        End Get
    End Property

    Default Public ReadOnly Property Entry(ByVal key As String) As ProfilerEntry
        Get
            ' Linear search that returns the first entry with the key, or Nothing when none
            ' matches.
            Return (From x In Entries Where x.Key = key Select x).FirstOrDefault
        End Get
    End Property

    Public Property Value(ByVal key As String) As Double
        Get
            ' Reading an unknown key adds an entry holding 0, so a read also grows the list.
            If Entry(key) Is Nothing Then
                _entries.Add(New ProfilerEntry With {.Key = key, .Value = 0})
            End If
            Return Entry(key).Value
        End Get
        Set(ByVal newValue As Double)
            If Entry(key) Is Nothing Then
                _entries.Add(New ProfilerEntry With {.Key = key, .Value = 0})
            End If
            Entry(key).Value = newValue
        End Set
    End Property

    Sub New()
        InitializeComponent()

        If _profilerEnabled Then
            _updateTimer.Interval = TimeSpan.FromMilliseconds(1000)
            _updateTimer.Start()
        End If
        
    End Sub

    Public Shared ReadOnly Property [Default]() As SimpleProfiler
        Get

            If _defaultProfiler Is Nothing Then
                _defaultProfiler = New SimpleProfiler

                If _profilerEnabled Then
                    _defaultProfiler.Show()
                End If
            End If

            Return _defaultProfiler
        End Get
    End Property

    Private Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Private Sub updateList()
        If _profilerEnabled Then
            ' Clearing ItemsSource first makes the grid read the list again, because a plain List
            ' raises no change notifications.
            EntryGrid.ItemsSource = Nothing
            EntryGrid.ItemsSource = _entries
        End If

    End Sub

    Public Sub StartTimer(ByVal key As String)
        If _profilerEnabled Then
            If Entry(key) Is Nothing Then
                _entries.Add(New ProfilerEntryTimer With {.Key = key})
            End If
            ' If the key already holds an entry that is not a ProfilerEntryTimer, this cast
            ' throws.
            DirectCast(Entry(key), ProfilerEntryTimer).Start()
        End If

    End Sub

    Public Sub StopTimer(ByVal key As String)
        If _profilerEnabled Then
            ' The key must already hold a timer entry from StartTimer; otherwise Stop is called on
            ' Nothing.
            DirectCast(Entry(key), ProfilerEntryTimer).Stop()
        End If

    End Sub

    Private WithEvents _updateTimer As New Windows.Threading.DispatcherTimer

    Private Sub _updateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _updateTimer.Tick
        updateList()
    End Sub
End Class
