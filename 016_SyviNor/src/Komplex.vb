Imports System.Globalization

''' <summary>
''' Komplexe Zahl in kartesischer Form, lesbar und schreibbar auch in Polarform (Winkel im
''' Bogenmaß). Jede Änderung löst ChangeEvent aus; die Operatoren geben neue Instanzen zurück.
''' Die Textform "Re + jIm" liest CType(String) wieder ein.
''' </summary>
Public Class Komplex
    Implements IFormattable

    ''' <summary>
    ''' These two fields are the whole state; Betrag and Winkel are computed from them on every read
    ''' and are never stored.
    ''' </summary>
    Private _Re As Double
    Private _Im As Double

    Public Event ChangeEvent(ByVal sender As Komplex)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Writes the fields directly, so no ChangeEvent is raised. Every operator builds its result
    ''' here.
    ''' </summary>
    Public Shared Function FromKartesisch(ByVal Re As Double, ByVal Im As Double) As Komplex
        Dim k As New Komplex
        k._Re = Re
        k._Im = Im
        Return k
    End Function

    Public Shared Function FromPolar(ByVal Betrag As Double, ByVal WinkelRad As Double) As Komplex
        Return FromKartesisch(Betrag * Math.Cos(WinkelRad), Betrag * Math.Sin(WinkelRad))
    End Function

    ''' <summary>
    ''' Both parts are set first and the event is raised once, so handlers never see a half-updated
    ''' value.
    ''' </summary>
    Public Sub InitPolar(ByVal Betrag As Double, ByVal Winkel As Double)
        _Re = Betrag * Math.Cos(Winkel)
        _Im = Betrag * Math.Sin(Winkel)
        RaiseEvent ChangeEvent(Me)
    End Sub

    Public Property Re As Double
        Get
            Return _Re
        End Get
        Set(ByVal value As Double)
            _Re = value
            RaiseEvent ChangeEvent(Me)
        End Set
    End Property

    Public Property Im As Double
        Get
            Return _Im
        End Get
        Set(ByVal value As Double)
            _Im = value
            RaiseEvent ChangeEvent(Me)
        End Set
    End Property

    Public Property Betrag As Double
        Get
            Return Math.Sqrt(_Re * _Re + _Im * _Im)
        End Get
        Set(ByVal value As Double)
            ' Keeps the current angle. For 3 + j4, setting Betrag to 10 gives 6 + j8. Once Betrag
            ' is 0 the angle is lost, because Atan2(0, 0) reads back as 0.
            InitPolar(value, Winkel)
        End Set
    End Property

    Public Property Winkel As Double
        Get
            ' Atan2 returns a value in −π..π and handles the quadrants and Re = 0. For −1 + j0 it
            ' returns π, and for 0 + j0 it returns 0.
            Return Math.Atan2(_Im, _Re)
        End Get
        Set(ByVal value As Double)
            ' Keeps the current magnitude. For 0 + j2, setting Winkel to 0 gives 2 + j0.
            InitPolar(Betrag, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns a new instance, so the original and its handlers are not touched.
    ''' </summary>
    Public ReadOnly Property GetKonjugiert As Komplex
        Get
            Return FromKartesisch(_Re, -_Im)
        End Get
    End Property

    ''' <summary>
    ''' Copies only the two parts; subscribers to ChangeEvent are not carried over.
    ''' </summary>
    Public Function Clone() As Komplex
        Return FromKartesisch(_Re, _Im)
    End Function

    Public Shared Operator +(ByVal a As Komplex, ByVal b As Komplex) As Komplex
        Return FromKartesisch(a._Re + b._Re, a._Im + b._Im)
    End Operator

    Public Shared Operator -(ByVal a As Komplex, ByVal b As Komplex) As Komplex
        Return FromKartesisch(a._Re - b._Re, a._Im - b._Im)
    End Operator

    Public Shared Operator -(ByVal a As Komplex) As Komplex
        Return FromKartesisch(-a._Re, -a._Im)
    End Operator

    Public Shared Operator *(ByVal a As Komplex, ByVal b As Komplex) As Komplex
        ' For (1 + j2) * (3 + j4): 3 − 8 = −5 and 4 + 6 = 10, so the result is −5 + j10.
        Return FromKartesisch(a._Re * b._Re - a._Im * b._Im, a._Re * b._Im + a._Im * b._Re)
    End Operator

    ''' <summary>
    ''' Only Double * Komplex is declared, with the scalar on the left.
    ''' </summary>
    Public Shared Operator *(ByVal d As Double, ByVal a As Komplex) As Komplex
        Return FromKartesisch(d * a._Re, d * a._Im)
    End Operator

    Public Shared Operator /(ByVal a As Komplex, ByVal b As Komplex) As Komplex
        ' n is |b|². The quotient is a times the conjugate of b, divided by n. For (1 + j2) / (1 +
        ' j1): n = 2, so the result is 1.5 + j0.5. A zero divisor gives n = 0, and the Double
        ' division then yields Infinity or NaN rather than an exception.
        Dim n As Double = b._Re * b._Re + b._Im * b._Im
        Return FromKartesisch((a._Re * b._Re + a._Im * b._Im) / n, (a._Im * b._Re - a._Re * b._Im) / n)
    End Operator

    Public Shared Operator /(ByVal a As Komplex, ByVal d As Double) As Komplex
        Return FromKartesisch(a._Re / d, a._Im / d)
    End Operator

    Public Overrides Function ToString() As String
        ' "R" with the invariant culture writes round-trip digits and a '.' decimal point, which
        ' is what CType(String) parses back.
        Return ToString("R", CultureInfo.InvariantCulture)
    End Function

    Public Overloads Function ToString(ByVal format As String, ByVal formatProvider As IFormatProvider) As String Implements IFormattable.ToString
        ' The sign of Im is moved into the separator and its absolute value is printed. −0.0 is
        ' not below 0, so it prints as " + j0".
        Return _Re.ToString(format, formatProvider) & If(_Im < 0, " - j", " + j") & Math.Abs(_Im).ToString(format, formatProvider)
    End Function

    ''' <summary>Liest die Textform von ToString() ("1.5 - j2") wieder ein.</summary>
    Public Shared Narrowing Operator CType(ByVal Text As String) As Komplex
        ' Relies on the exact " + j" / " − j" separator. For "1.5 - j2", " j" is found at index 5,
        ' so Pos = 3. The sign is read at index 4, the real part is "1.5", and the imaginary
        ' digits start at Pos + 4 = 7.
        Dim Pos As Integer = Text.LastIndexOf(" j", StringComparison.Ordinal) - 2
        Dim Vorzeichen As Double = If(Text(Pos + 1) = "-"c, -1, 1)
        Return FromKartesisch(Double.Parse(Text.Substring(0, Pos), CultureInfo.InvariantCulture), _
                              Vorzeichen * Double.Parse(Text.Substring(Pos + 4), CultureInfo.InvariantCulture))
    End Operator

End Class
