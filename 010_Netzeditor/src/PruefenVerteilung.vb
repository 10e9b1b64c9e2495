''' <summary>
''' Prüfergebnisse eines Knotens (clsVerteilung). -1 bzw. False heißt "nicht berechnet".
''' </summary>
Public Class PruefenVerteilung

    ''' <summary>
    ''' The node whose input branch and outputs the derived properties below read; it is fixed when
    ''' the object is constructed.
    ''' </summary>
    Private ReadOnly Verteilung As clsVerteilung

    Public Property Kurzschlussstrom_1pol_min As Double
    Public Property Kurzschlussstrom_2pol_min As Double
    Public Property Kurzschlussstrom_1pol_max As Double
    Public Property Kurzschlussstrom_2pol_max As Double
    Public Property Kurzschlussstrom_3pol_max As Double
    Public Property Abschaltzeit As Double
    Public Property Ausloesestrom_min As Double
    Public Property R_PE As Double
    Public Property Spannungsfall As Double
    Public Property Grenzwert As Double
    Public Property FI_Abschaltung As Boolean
    Public Property SpannungsfallValid As Boolean
    Public Property Steckdose As Boolean
    Public Property Endstromkreis As Boolean

    ''' <summary>
    ''' Calls ResetErgebnisse so that every result starts in the "not computed" state.
    ''' </summary>
    Public Sub New(ByVal Verteilung As clsVerteilung)
        Me.Verteilung = Verteilung
        ResetErgebnisse()
    End Sub

    ''' <summary>
    ''' Sets every numeric result back to -1 and every flag to False, so results from an earlier
    ''' check do not survive a new one.
    ''' </summary>
    Public Sub ResetErgebnisse()
        Kurzschlussstrom_1pol_min = -1
        Kurzschlussstrom_2pol_min = -1
        Kurzschlussstrom_1pol_max = -1
        Kurzschlussstrom_2pol_max = -1
        Kurzschlussstrom_3pol_max = -1
        Abschaltzeit = -1
        Ausloesestrom_min = -1
        R_PE = -1
        Spannungsfall = -1
        Grenzwert = -1
        FI_Abschaltung = False
        SpannungsfallValid = False
        Steckdose = False
        Endstromkreis = False
    End Sub

    ''' <summary>
    ''' Der kleinere positive der beiden Mindestkurzschlussströme, sonst -1.
    ''' </summary>
    Public ReadOnly Property Kurzschlussstrom_min As Double
        Get
            ' Values of 0 or below count as missing. For example, 0.8 and 1.2 give 0.8; -1 and 1.2
            ' give 1.2; -1 and 0 give -1.
            Dim Ik As Double = -1
            For Each Wert As Double In {Kurzschlussstrom_1pol_min, Kurzschlussstrom_2pol_min}
                If Wert > 0 AndAlso (Ik < 0 OrElse Wert < Ik) Then Ik = Wert
            Next
            Return Ik
        End Get
    End Property

    ''' <summary>
    ''' Der größte der Höchstkurzschlussströme, sonst -1.
    ''' </summary>
    Public ReadOnly Property Kurzschlussstrom_max As Double
        Get
            ' The outer Max with -1 keeps the result at -1 or above. For example, -1, -1 and 2.5
            ' give 2.5, and three values of -1 give -1.
            Return Math.Max(-1, Math.Max(Kurzschlussstrom_1pol_max, Math.Max(Kurzschlussstrom_2pol_max, Kurzschlussstrom_3pol_max)))
        End Get
    End Property

    ''' <summary>
    ''' Strombegrenzung des Zweiges, der in den Knoten führt; -1 ohne Zweig oder ohne Ergebnis.
    ''' </summary>
    Public ReadOnly Property Strombegrenzung As Double
        Get
            Dim o As clsObjekt = Nothing
            ' Only a branch on the input has a PruefenZweig. A value of Nothing, meaning the
            ' grading was not checked, returns -1, while a stored 0 (no protective device) is
            ' returned as 0.
            If Verteilung.Get_ConnectionIN(o) AndAlso TypeOf o Is clsZweig Then
                Dim s As Double? = CType(o, clsZweig).PruefenZweig.Strombegrenzung_out
                If s.HasValue Then Return s.Value
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Kein Abgang des Knotens führt in einen Zweig.
    ''' </summary>
    Public ReadOnly Property IstEndknoten As Boolean
        Get
            ' A node with no outputs at all also counts as an end node, because Any on an empty
            ' list is False.
            Return Not Verteilung.Out_Objekte.Any(Function(a) TypeOf a.Objekt Is clsZweig)
        End Get
    End Property

    ''' <summary>
    ''' Verbraucher_i: am Knoten hängen Verbraucher; Steckdose: einer davon ist eine Steckdose.
    ''' </summary>
    Public Sub CheckVerbraucher(ByRef Verbraucher_i As Boolean, ByRef Steckdose As Boolean)
        ' Both ByRef values are cleared first, so their incoming values never carry over; the
        ' parameter named Steckdose hides the property of the same name, so the property itself is
        ' not changed here.
        Verbraucher_i = False
        Steckdose = False
        For Each a As clsVerteilung.stcVerteiler In Verteilung.Out_Objekte
            If TypeOf a.Objekt Is clsVerbraucher Then
                Verbraucher_i = True
                If CType(a.Objekt, clsVerbraucher).Param_Steckdose Then Steckdose = True
            End If
        Next
    End Sub

End Class
