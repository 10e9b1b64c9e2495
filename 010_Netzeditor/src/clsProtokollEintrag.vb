''' <summary>
''' Holds one row of a protocol list for a net: a running number, object and import ids, terminal,
''' label, message and comment, plus a Loeschen flag. Only Loeschen raises PropertyChanged, so a
''' bound view learns of changes to that property alone, and each real change also marks the net's
''' commands as changed.
''' </summary>
Public Class clsProtokollEintrag : Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Held per entry: Loeschen flags the net passed to this entry's constructor.
    ''' </summary>
    Private Property Netz As clsNetz
    Public Property Nr As Integer
    Public Property ObjektId As Integer
    Public Property Klemme As Integer = 1
    Public Property ImportId As String

    Private _Bezeichnung As String
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            _Bezeichnung = value
        End Set
    End Property


    Public Property Meldung As String
    Public Property Kommentar As String


    Private _Loeschen As Boolean
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler _
        Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property Loeschen As Boolean
        Get
            Return _Loeschen
        End Get
        Set(value As Boolean)
            ' Setting the current value again raises no event and leaves the Changed flag alone;
            ' the net must not be Nothing, since a real change dereferences it.
            If value <> _Loeschen Then
                _Loeschen = value
                RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs("Loeschen"))

                ' Netz is the net passed to this entry's constructor.
                Netz.NetzBefehle.Changed = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Klemme defaults to 1 both here and on the property, and Loeschen starts False without
    ''' raising the event.
    ''' </summary>
    Sub New(Netz As clsNetz, Nr As Integer, ObjektId As Integer, ImportId As String, _Bezeichnung As String, Kommentar As String, Meldung As String, Optional Klemme As Integer = 1)
        Me.Netz = Netz
        Me.Nr = Nr
        Me.ObjektId = ObjektId
        Me.Klemme = Klemme
        Me.ImportId = ImportId
        Me.Bezeichnung = _Bezeichnung
        Me.Meldung = Meldung
        Me.Kommentar = Kommentar
    End Sub

  
End Class
