''' <summary>
''' Pairs one Imax30 value with the reference laying method, cable construction, operating mode and
''' cross-section it applies to; the constructor sets all five and they are read-only afterwards.
''' </summary>
Public Class Strombelastbarkeit
    Private _RefVA As RefVerlegeart
    Private _Leitungsbauart As LeitungsBauart
    Private _Betriebsart As Betriebsart
    ''' <summary>
    ''' A Double, so non-integer cross-sections are representable; no check rejects zero or negative
    ''' values.
    ''' </summary>
    Private _Querschnitt As Double
    Private _Imax30 As Double

        Public ReadOnly Property RefVA As RefVerlegeart
            Get
                Return _RefVA
            End Get
        End Property
        Public ReadOnly Property Leitungsbauart As LeitungsBauart
            Get
                Return _Leitungsbauart
            End Get
        End Property
        Public ReadOnly Property Betriebsart As Betriebsart
            Get
                Return _Betriebsart
            End Get
        End Property
        Public ReadOnly Property Querschnitt As Double
            Get
                Return _Querschnitt
            End Get
        End Property
        Public ReadOnly Property Imax30 As Double
            Get
                Return _Imax30
            End Get
        End Property


        ''' <summary>
        ''' The parameter named bauart fills _Leitungsbauart; all arguments are stored as given,
        ''' including Nothing references.
        ''' </summary>
        Sub New(refVA As RefVerlegeart, bauart As LeitungsBauart, betriebsart As Betriebsart, querschnitt As Double, iMax30 As Double)
            _RefVA = refVA
            _Leitungsbauart = bauart
            _Betriebsart = betriebsart
            _Querschnitt = querschnitt
            _Imax30 = iMax30

        End Sub
    End Class
