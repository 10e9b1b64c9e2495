' Row model for one installation in a project export, bound to a view through PropertyChanged.
' Assigning Anlage fills ProjektGebaeude and VerteilerEbene1 from the installation's import source
' and falls back to its Bezeichnung. Status and Aktiv carry the row's state for the user. xp holds
' an XML element for the export without raising notifications.
Imports System.ComponentModel
Imports System.Xml.Linq
Public Class clsProjektExportAnlage
    Implements INotifyPropertyChanged
#Region "Prop"
    Private _Anlage As clsAnlage
    Public Property Anlage As clsAnlage
        Get
            Return _Anlage
        End Get
        Set(value As clsAnlage)
            ' The derived fields are only refreshed when a different instance, by Equals, is
            ' assigned. ProjektGebaeude is only overwritten when an import source project exists,
            ' so otherwise an earlier value stays.
            If _Anlage Is Nothing OrElse Not _Anlage.Equals(value) Then
                _Anlage = value
                If Not String.IsNullOrEmpty(Anlage.ImportQuelleProjekt) Then
                    ProjektGebaeude = Anlage.ImportQuelleProjekt
                End If
                If String.IsNullOrEmpty(Anlage.ImportQuelleVerteiler) Then
                    VerteilerEbene1 = Anlage.Bezeichnung
                Else
                    VerteilerEbene1 = Anlage.ImportQuelleVerteiler
                End If
            End If
        End Set
    End Property

    Private _ProjektGebaeude As String
    Public Property ProjektGebaeude As String
        Get
            Return _ProjektGebaeude
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them
            ' raises no notification.
            If value <> _ProjektGebaeude Then
                _ProjektGebaeude = value
                NotifyPropertyChanged("ProjektGebaeude")
            End If
        End Set
    End Property

    Private _VerteilerEbene1 As String
    Public Property VerteilerEbene1 As String
        Get
            Return _VerteilerEbene1
        End Get
        Set(value As String)
            If _VerteilerEbene1 <> value Then
                _VerteilerEbene1 = value
                NotifyPropertyChanged("VerteilerEbene1")
            End If
        End Set
    End Property

    Private _AnzahlElemente As Integer
    Public Property AnzahlElemente As Integer
        Get
            Return _AnzahlElemente
        End Get
        Set(value As Integer)
            ' Unlike the other setters, this one raises no change notification.
            _AnzahlElemente = value
        End Set
    End Property

    ''' <summary>
    ''' Bezeichnung and AnlageQuelle both read through Anlage, so Anlage must be assigned before
    ''' either is used.
    ''' </summary>
    Public ReadOnly Property Bezeichnung As String
        Get
            Return Anlage.Bezeichnung
        End Get
    End Property

    Private _Status As String
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If value <> _Status Then
                _Status = value
                NotifyPropertyChanged("Status")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rows start active.
    ''' </summary>
    Private _Aktiv As Boolean = True
    Public Property Aktiv As Boolean
        Get
            Return _Aktiv
        End Get
        Set(value As Boolean)
            If value <> _Aktiv Then
                _Aktiv = value
                NotifyPropertyChanged("Aktiv")
            End If
        End Set
    End Property

    Private _xp As XElement
    Public Property xp As XElement
        Get
            Return _xp
        End Get
        Set(ByVal value As XElement)
            _xp = value
        End Set
    End Property
#End Region
#Region "Change"
    Public ReadOnly Property AnlageQuelle As String
        Get
            Return Anlage.Bezeichnung
        End Get
    End Property
#End Region
#Region "NotifiyChange"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

#End Region

End Class
