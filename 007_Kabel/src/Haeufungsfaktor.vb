''' <summary>
''' Stores one factor value with the reference laying method, arrangement and circuit count it
''' belongs to; the constructor fixes all four and read-only properties expose them unchecked.
''' </summary>
Public Class Haeufungsfaktor
    Private _RefVA As RefVerlegeart
    Private _Anordnung As Anordnung
    Private _AnzahlStromkreise As Integer
    Private _HaeufungsFaktor As Double

    Public ReadOnly Property RefVA As RefVerlegeart
        Get
            Return _RefVA
        End Get
    End Property
    Public ReadOnly Property Anordnung As Anordnung
        Get
            Return _Anordnung
        End Get
    End Property
    Public ReadOnly Property AnzahlStromkreise As Integer
        Get
            Return _AnzahlStromkreise
        End Get
    End Property
    Public ReadOnly Property HaeufungsFaktor As Double
        Get
            Return _HaeufungsFaktor
        End Get
    End Property





    ''' <summary>
    ''' Parameters match property names up to case; VB resolves them to the parameters here, so each
    ''' assignment stores the argument.
    ''' </summary>
    Sub New(refVA As RefVerlegeart, anordnung As Anordnung, anzahlStromkreise As Integer, haeufungsFaktor As Double)
        _RefVA = refVA
        _Anordnung = anordnung
        _AnzahlStromkreise = anzahlStromkreise
        _HaeufungsFaktor = haeufungsFaktor

    End Sub

End Class
