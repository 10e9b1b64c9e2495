''' <summary>
''' Holds one fuse row as a plain record: ID, rated current, characteristic, curve ID, device code
''' and construction form. clsSchutzService.HoleSicherungen fills one instance per row of
''' View_schSicherungen. KennlinieID is stored as text although it is read as an integer, and
''' clsStuetzpunkte converts it back with CInt to find the curve. Nennstrombezug tells
''' clsStuetzpunkte whether the curve currents are multiplied by IBemessung. The two read-only
''' properties only build display text from IBemessung and Charakteristik.
''' </summary>
Public Class Sicherung

    Public Const LS_Typ As String = "LS"
    Public Const NH_Typ As String = "F"

    Private _SicherungID As Integer
    Private _IBemessung As Double
    Private _Charakteristik As String
    Private _KennlinieID As String
    Private _Nennstrombezug As Boolean
    Private _BauformID As String
    Private _Bauform As String
    Private _Geraetekennung As String

    Public Property SicherungID As Integer
        Get
            Return _SicherungID
        End Get
        Set(value As Integer)
            _SicherungID = value
        End Set
    End Property

    Public Property IBemessung As Double
        Get
            Return _IBemessung
        End Get
        Set(value As Double)
            _IBemessung = value
        End Set
    End Property

    Public Property Charakteristik As String
        Get
            Return _Charakteristik
        End Get
        Set(value As String)
            _Charakteristik = value
        End Set
    End Property

    Public Property KennlinieID As String
        Get
            Return _KennlinieID
        End Get
        Set(value As String)
            _KennlinieID = value
        End Set
    End Property

    Public Property Nennstrombezug As Boolean
        Get
            Return _Nennstrombezug
        End Get
        Set(value As Boolean)
            _Nennstrombezug = value
        End Set
    End Property

    Public Property BauformID As String
        Get
            Return _BauformID
        End Get
        Set(value As String)
            _BauformID = value
        End Set
    End Property

    Public Property Bauform As String
        Get
            Return _Bauform
        End Get
        Set(value As String)
            _Bauform = value
        End Set
    End Property

    Public Property Geraetekennung As String
        Get
            Return _Geraetekennung
        End Get
        Set(value As String)
            _Geraetekennung = value
        End Set
    End Property

    Public ReadOnly Property Strom_und_Einheit As String
        Get
            ' Unlike Anzeige, the current is formatted with
            ' SyviNor.clsTools.FormatSignifikant.
            Return SyviNor.clsTools.FormatSignifikant(IBemessung, 5, 1.0E-20) & " A"
        End Get
    End Property

    Public ReadOnly Property Anzeige As String
        Get
            ' Uses the culture-dependent default ToString of the Double, so 16 with Charakteristik
            ' "B" gives "16 A (B)", and a Nothing or empty Charakteristik drops the bracket,
            ' giving "16 A".
            If String.IsNullOrEmpty(Charakteristik) Then
                Return IBemessung.ToString() & " A"
            Else
                Return IBemessung.ToString() & " A (" & Charakteristik & ")"
            End If
        End Get
    End Property

End Class
