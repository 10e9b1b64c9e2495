' Holds the user-editable layout settings of one form group: title, paper format, orientation,
' legend visibility and content zoom. Each setter raises PropertyChanged only when the stored
' value actually changes, so bound WPF views update without redundant notifications. Some getters
' combine two fields: a selection or legend counts only if its enabling flag is also true.
' ContentZoom is clamped and mirrored as a percentage, and DatenAngleichen copies page settings
' from another group.
Imports System.ComponentModel

Public Class KonfigurationsGruppe
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private _IsEnabled As Boolean = True            ' Gruppe ist ausgewählt
    Private _IsSelected As Boolean = False

    Private _Titel As String = ""                   ' Anzeige der Gruppe
    Private _IsLegendeVisible As Boolean = True     ' Legende ist per Default immer sichtbar

    Private _HasLegende As Boolean = False          ' Es ist keine Legende vorhanden
    Private _IsContentZoomable As Boolean = False
    Private _ContentZoom As Double = 1

    Private _Format As Formulare.Formate = Formulare.Formate.A4
    Private _Ausrichtung As Formulare.Ausrichtung = Formulare.Ausrichtung.quer
    Private _ZulaessigeFormate As New List(Of Formulare.Formate)


    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            If value <> _IsEnabled Then
                _IsEnabled = value
                NotifyPropertyChanged("IsEnabled")
            End If
        End Set
    End Property
    Public Property IsSelected As Boolean
        Get
            ' The effective selection is the stored flag AND IsEnabled, so a disabled group reads
            ' as unselected while keeping its stored choice. The setter compares against the raw
            ' field, not this combined value.
            Return _IsSelected And _IsEnabled
        End Get
        Set(value As Boolean)
            If value <> _IsSelected Then
                _IsSelected = value
                NotifyPropertyChanged("IsSelected")
            End If
        End Set
    End Property

    Public Property HasLegende As Boolean
        Get
            Return _HasLegende
        End Get
        Set(value As Boolean)
            If value <> _HasLegende Then
                _HasLegende = value
                NotifyPropertyChanged("HasLegende")
            End If
        End Set
    End Property
    Public Property IsLegendeVisible As Boolean
        Get
            ' A legend counts as visible only if the group has one. For example, IsLegendeVisible
            ' stays False after HasLegende is set to False, even though the stored flag defaults
            ' to True.
            Return _IsLegendeVisible AndAlso _HasLegende
        End Get
        Set(value As Boolean)
            If value <> _IsLegendeVisible Then
                _IsLegendeVisible = value
                NotifyPropertyChanged("IsLegendeVisible")
            End If
        End Set
    End Property

    Public Property IsContentZoomable As Boolean
        Get
            Return _IsContentZoomable
        End Get
        Set(value As Boolean)
            If value <> Me.IsContentZoomable Then
                _IsContentZoomable = value
                NotifyPropertyChanged("IsContentZoomable")
            End If
        End Set
    End Property

    Public Property ContentZoom As Double
        Get
            Return _ContentZoom
        End Get
        Set(value As Double)
            ' The value is clamped to the range 0.2 to 3 before comparison. Setting 5 stores 3,
            ' and setting 0.1 stores 0.2. Both notifications then fire, so percent bindings follow
            ' the change too.
            If value > 3 Then value = 3
            If value < 0.2 Then value = 0.2
            If value <> ContentZoom Then
                _ContentZoom = value
                NotifyPropertyChanged("ContentZoom")
                NotifyPropertyChanged("ContentZoomPercent")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Percent view of ContentZoom: 150 becomes 1.5 through the clamped setter, and 1000 ends up as
    ''' 3, which reads back as 300.
    ''' </summary>
    Public Property ContentZoomPercent As Double
        Get
            Return _ContentZoom * 100
        End Get
        Set(value As Double)
            ContentZoom = value / 100
        End Set
    End Property
    Public Property Titel As String
        Get
            Return _Titel
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing like an empty string. Assigning Nothing while
            ' the title is "" therefore neither changes the field nor raises an event.
            If (value <> _Titel) Then
                _Titel = value
                NotifyPropertyChanged("Titel")
            End If
        End Set
    End Property


    Public Property Format As Formulare.Formate
        Get
            Return _Format
        End Get
        Set(value As Formulare.Formate)
            If value <> _Format Then
                _Format = value
                NotifyPropertyChanged("Format")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The whole list is swapped and the notification is always raised, even for the same instance.
    ''' Adding to the returned list raises nothing.
    ''' </summary>
    Public Property ZulaessigeFormate As List(Of Formulare.Formate)
        Get
            Return _ZulaessigeFormate
        End Get
        Set(value As List(Of Formulare.Formate))
            _ZulaessigeFormate = value
            NotifyPropertyChanged("ZulaessigeFormate")
        End Set
    End Property


    Public Property Ausrichtung As Formulare.Ausrichtung
        Get
            Return _Ausrichtung
        End Get
        Set(value As Formulare.Ausrichtung)
            If value <> _Ausrichtung Then
                _Ausrichtung = value
                NotifyPropertyChanged("Ausrichtung")
            End If
        End Set
    End Property


    ''' <summary>
    ''' A new group starts with A4 in landscape orientation (quer), A4 as its only allowed format,
    ''' enabled, and not selected.
    ''' </summary>
    Public Sub New(Titel As String)
        _Titel = Titel
        _ZulaessigeFormate.Add(Formulare.Formate.A4)
    End Sub
    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' Only Ausrichtung and Format are copied, through the setters, so a notification is raised
    ''' only for a value that really differs. Title, zoom and legend settings stay as they are.
    ''' </summary>
    Public Sub DatenAngleichen(kg As KonfigurationsGruppe)
        With kg
            Ausrichtung = .Ausrichtung
            Format = .Format
        End With
    End Sub
End Class
