' Holds one row of a manually entered parts list: an integer ID and five text fields, with edits
' reported to bound views through INotifyPropertyChanged. Each text setter stores the value and
' raises PropertyChanged with its own property name only when the new value differs from the
' stored one, while ID is assigned without any notification.
Imports System.ComponentModel
Public Class ManuelleStueckliste
    Implements INotifyPropertyChanged

    Private _ID As Int32
    ''' <summary>
    ''' The setter raises no PropertyChanged, so a view bound to ID does not refresh when ID is
    ''' reassigned.
    ''' </summary>
    Public Property ID As Int32
        Get
            Return _ID
        End Get
        Set(value As Int32)
            _ID = value
        End Set
    End Property

    Private _Ort As String
    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal, so assigning "" to
            ' an unset field changes nothing: the field stays Nothing and no event is raised.
            If Not (value = _Ort) Then
                _Ort = value
                NotifyPropertyChanged("Ort")
            End If
        End Set
    End Property

    Private _Anlage As String
    Public Property Anlage As String
        Get
            Return _Anlage
        End Get
        Set(ByVal value As String)
            If Not (value = _Anlage) Then
                _Anlage = value
                NotifyPropertyChanged("Anlage")
            End If
        End Set
    End Property

    Private _Bezeichnung As String
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal value As String)
            If Not (value = _Bezeichnung) Then
                _Bezeichnung = value
                NotifyPropertyChanged("Bezeichnung")
            End If
        End Set
    End Property

    Private _Daten As String
    Public Property Daten As String
        Get
            Return _Daten
        End Get
        Set(ByVal value As String)
            If Not (value = _Daten) Then
                _Daten = value
                NotifyPropertyChanged("Daten")
            End If
        End Set
    End Property

    Private _Menge As String
    Public Property Menge As String
        Get
            Return _Menge
        End Get
        Set(ByVal value As String)
            If Not (value = _Menge) Then
                _Menge = value
                NotifyPropertyChanged("Menge")
            End If
        End Set
    End Property


    ''' <summary>
    ''' The argument must match the property name exactly, because bindings pick out the changed
    ''' property by this string.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

End Class
