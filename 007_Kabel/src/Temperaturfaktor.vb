''' <summary>
''' Holds one temperature factor for a given ambient temperature, reference temperature and
''' insulation material, which is referenced only by its Integer ID rather than by an IsoMaterial
''' object; values are fixed by the constructor.
''' </summary>
Public Class Temperaturfaktor
    Private _ID As Integer
    Private _UmgTemp As Integer
    Private _TempFaktor As Double
        Private _BezugTemp As Integer
    Private _IsoMaterialID As Integer


        Public ReadOnly Property ID As Integer
            Get
                Return _ID
            End Get
        End Property
        Public ReadOnly Property Umgebungstemperatur As Integer
            Get
                Return _UmgTemp
            End Get
        End Property
        Public ReadOnly Property TempFaktor As Double
            Get
                Return _TempFaktor
            End Get
        End Property
        Public ReadOnly Property IsoMaterialID As Integer
            Get
                Return _IsoMaterialID
            End Get
        End Property
        Public ReadOnly Property Bezugstemperatur As Integer
            Get
                Return _BezugTemp
            End Get
        End Property


        ''' <summary>
        ''' Argument order differs from field order: isoMatID and bezugTemp come before umgTemp, so
        ''' callers must pass them in that sequence.
        ''' </summary>
        Sub New(id As Integer, isoMatID As Integer, bezugTemp As Integer, umgTemp As Integer, tempFaktor As Double)
            _ID = id
            _IsoMaterialID = isoMatID
            _BezugTemp = bezugTemp
            _UmgTemp = umgTemp
            _TempFaktor = tempFaktor
        End Sub

    End Class
