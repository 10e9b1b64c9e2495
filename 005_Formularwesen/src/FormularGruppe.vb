''' <summary>
''' Pairs one configuration group with the forms produced for it in a given network plan and
''' project. Title, format, orientation and zoom are read through from the KonfigurationsGruppe held
''' in Konfig. The form list comes from a FormularProvider delegate supplied at construction. That
''' list stays empty until RefreshFormulare calls the provider with this group, and EingangsListe
''' holds the entries used for sorting.
''' </summary>
Public Class FormularGruppe
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The provider receives the whole group, so it can read Konfig, Anlagenplan, Projekt and
    ''' Parameter to decide which forms to build.
    ''' </summary>
    Delegate Function FormularProvider(gruppe As FormularGruppe) As List(Of IFormular)
    Private _FormularProvider As FormularProvider

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _Konfig As KonfigurationsGruppe
    Public Property Konfig As KonfigurationsGruppe
        Get
            Return _Konfig
        End Get
        Set(value As KonfigurationsGruppe)
            _Konfig = value
        End Set
    End Property

    ' Daten aus der Gruppe
    Private _ContentZoom As Double = 1
    Private _IsContentZoomable As Boolean = False
    Private _Formulare As New List(Of IFormular)

    ' Daten für das Formular
    Private _Parameter As Object    ' Parameter, die übergeben werden
    Private _Anlagenplan As Netzeditor.clsNetz ' Anlagenplan, in welchem der Aufruf erfolgt
    Private _Projekt As Netzeditor.clsProjekt


    Public ReadOnly Property Parameter As Object
        Get
            Return _Parameter
        End Get
    End Property
    Public ReadOnly Property Anlagenplan As Netzeditor.clsNetz
        Get
            Return _Anlagenplan
        End Get
    End Property
    Public ReadOnly Property Projekt As Netzeditor.clsProjekt
        Get
            Return _Projekt
        End Get
    End Property

    ''' <summary>
    ''' This property and the other layout properties below read _Konfig directly, so Konfig must be
    ''' set before they are read. Changes to them are raised by the KonfigurationsGruppe, not by
    ''' this class.
    ''' </summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return _Konfig.IsEnabled
        End Get
    End Property

    Public ReadOnly Property IsSelected As Boolean
        Get
            Return _Konfig.IsSelected
        End Get
    End Property

    Public ReadOnly Property Titel As String
        Get
            Return _Konfig.Titel
        End Get
    End Property

    Public ReadOnly Property Format As Formulare.Formate
        Get
            Return _Konfig.Format
        End Get
    End Property

    Public ReadOnly Property Ausrichtung As Formulare.Ausrichtung
        Get
            Return _Konfig.Ausrichtung
        End Get
    End Property

    Public ReadOnly Property ContentZoom As Double
        Get
            Return _Konfig.ContentZoom
        End Get
    End Property

    Public ReadOnly Property IsContentZoomable As Boolean
        Get
            Return _Konfig.IsContentZoomable
        End Get
    End Property
    ''' <summary>
    ''' AsReadOnly wraps the list that is current at the time of the call. A wrapper obtained before
    ''' RefreshFormulare keeps showing the old list. If the provider returned Nothing, reading this
    ''' property throws.
    ''' </summary>
    Public ReadOnly Property Formulare As IList(Of IFormular)
        Get
            Return _Formulare.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' The network, project and optional parameter are fixed here and exposed read-only afterwards.
    ''' Only Konfig and EingangsListe can be replaced later.
    ''' </summary>
    Public Sub New(Konfig As KonfigurationsGruppe, provider As FormularProvider, anlagenplan As Netzeditor.clsNetz, projekt As Netzeditor.clsProjekt, Optional param As Object = Nothing)
        _FormularProvider = provider
        _Anlagenplan = anlagenplan
        _Parameter = param
        _Projekt = projekt
        _Konfig = Konfig
    End Sub

    Public Sub RefreshFormulare()
        ' Replaces the list instead of merging into it, so each call discards the previous forms
        ' and keeps only what the provider returns now.
        _Formulare = _FormularProvider.Invoke(Me)
    End Sub
    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(prop))
    End Sub

    '' ''ZUM SORTIEREN==========================================================
    Private _EingangsListe As List(Of Netzeditor.GroupableEntry)
    Public Property EingangsListe As List(Of Netzeditor.GroupableEntry)
        Get
            Return _EingangsListe
        End Get
        Set(value As List(Of Netzeditor.GroupableEntry))
            _EingangsListe = value
        End Set
    End Property
End Class
