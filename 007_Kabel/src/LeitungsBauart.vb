''' <summary>
''' Leitungsbauart einer Leitung z.B. für Kabel Namyflex: Kapselung = PVC, Leitermaterial = Cu,
''' Isolation = PVC, Zulässige Spannung: 300V
''' </summary>
''' <remarks>Versorgung über Datentabellen </remarks>
Public Class LeitungsBauart
  ''' <summary>
  ''' A String key, unlike the Integer IDs of Leitermaterial and Leitungsart.
  ''' </summary>
  Private _ID As String
  Private _Bezeichnung As String
  Private _Erlaeuterung As String
  Private _UZulaessig As Double
  Private _leiterzahl As Integer
  Private _reihenfolge As Integer
  ''' <summary>
  ''' These four fields hold the Leitungsart, IsoMaterial, Leitermaterial and Betriebsart objects
  ''' exactly as passed in; the class neither checks them for Nothing nor replaces them later.
  ''' </summary>
  Private _leitungsart As Leitungsart
  Private _isomat As IsoMaterial
  Private _leitermat As Leitermaterial
  Private _notwBetriebsart As Betriebsart

  Public ReadOnly Property ID As String
    Get
      Return _ID
    End Get
  End Property
  Public ReadOnly Property Bezeichnung As String
    Get
      Return _Bezeichnung
    End Get
  End Property
  Public ReadOnly Property Erlaeuterung As String
    Get
      Return _Erlaeuterung
    End Get
  End Property
  ''' <summary>
  ''' Kept as the Double passed to the constructor; no unit conversion happens here.
  ''' </summary>
  Public ReadOnly Property UZulaessig As Double
    Get
      Return _UZulaessig
    End Get
  End Property
  Public ReadOnly Property Leitungsart As Leitungsart
    Get
      Return _leitungsart
    End Get
  End Property
  Public ReadOnly Property Isomaterial As IsoMaterial
    Get
      Return _isomat
    End Get
  End Property
  Public ReadOnly Property Leitermaterial As Leitermaterial
    Get
      Return _leitermat
    End Get
  End Property
  Public ReadOnly Property NotwendigeBetriebsart As Betriebsart
    Get
      Return _notwBetriebsart
    End Get
  End Property


  Public ReadOnly Property Leiterzahl As Integer
    Get
      Return _leiterzahl
    End Get
  End Property


  ''' <summary>
  ''' VB names are case-insensitive, so _Reihenfolge here is the same field declared as _reihenfolge
  ''' and set in the constructor.
  ''' </summary>
  Public ReadOnly Property Reihenfolge As Integer
    Get
      Return _Reihenfolge
    End Get
  End Property


  ''' <summary>
  ''' All ten arguments are stored unchanged; nothing checks uZulaessig, leiterzahl or reihenfolge
  ''' for range, so a zero or negative value is kept as given.
  ''' </summary>
  Sub New(ByVal id As String, ByVal bez As String, ByVal erlaeuterung As String, ByVal uZulaessig As Double, leiterzahl As Integer, reihenfolge As Integer, leitungsart As Leitungsart, ByVal isomat As IsoMaterial, leitermat As Leitermaterial, notwBetriebsart As Betriebsart)
    _ID = id
    _Bezeichnung = bez
    _Erlaeuterung = erlaeuterung
    _UZulaessig = uZulaessig
    _leiterzahl = leiterzahl
    _reihenfolge = reihenfolge
    _leitungsart = leitungsart
    _isomat = isomat
    _leitermat = leitermat
    _notwBetriebsart = notwBetriebsart
  End Sub

End Class
