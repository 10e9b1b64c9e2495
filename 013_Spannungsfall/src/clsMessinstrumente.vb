''' <summary>
''' Sets up a voltage gauge and a current gauge and adapts each scale to the value shown. Init sets
''' titles and units and shows 226 V as the starting voltage. AnzeigeAnpassen then updates both
''' gauges from a current and a voltage. Each update clears the measuring ranges and then chooses
''' the maximum, intervals and unit from the value. NaN puts the gauge on a default scale with the
''' needle at 0.
''' </summary>
Public Class clsMessinstrumente

    Private U_Messgeraet As MesswertInstrument
    Private I_Messgeraet As MesswertInstrument

    Public Sub New(ByVal U_Messgeraet As MesswertInstrument, ByVal I_Messgeraet As MesswertInstrument)
        Me.U_Messgeraet = U_Messgeraet
        Me.I_Messgeraet = I_Messgeraet
    End Sub

    Public Sub Init(ByVal Resourcen As InstromKernel.clsResourcen)
        'Messgeraete anpassen
        With U_Messgeraet
            .Titel.Text = "Verbraucherspannung"
            .Kennung1.Text = "U"
            .Kennung2.Text = "V"
            With .MesswertAnzeigeBogen
                .Title = "V"
            End With
        End With
        ' 226 is below 250, so the gauge starts on the 250 V scale.
        U_AnzeigeAnpassen(226)

        'Messgeraete anpassen
        With I_Messgeraet
            .Titel.Text = "Strom"
            .Kennung1.Text = "I"
            .Kennung2.Text = ""

            With .MesswertAnzeigeBogen
                .Title = "A"
            End With
        End With
    End Sub

    Public Sub AnzeigeAnpassen(ByVal Strom As Double, ByVal Spannung As Double)
        U_AnzeigeAnpassen(Spannung)
        I_AnzeigeAnpassen(Strom)
    End Sub

    Private Sub U_AnzeigeAnpassen(ByVal Spannung As Double)
        With U_Messgeraet.MesswertAnzeigeBogen
            .Messbereiche.Clear()
            ' With NaN the needle sits at 0 while the gauge's Value is set to 226.
            If Double.IsNaN(Spannung) Then
                .MaxValue = 250
                .IntervalSmall = 10
                .IntervalLarge = 50
                .IntervalNumber = 50
                .FontSizeTitle = 12
                .Value = 0
                U_Messgeraet.Value = 226
            Else
                ' E.g. 230 V selects the 250 V scale, and 250 V or more selects the 400 V scale.
                If Spannung < 250 Then
                    .MaxValue = 250
                    .IntervalSmall = 10
                    .IntervalLarge = 50
                    .IntervalNumber = 50
                Else
                    .MaxValue = 400
                    .IntervalSmall = 10
                    .IntervalLarge = 50
                    .IntervalNumber = 50
                End If
                ' The needle gets the magnitude, while the gauge's Value keeps the sign.
                .Value = Math.Abs(Spannung)
                U_Messgeraet.Value = Spannung
            End If
        End With
    End Sub

    Private Sub I_AnzeigeAnpassen(ByVal Strom As Double)
        With I_Messgeraet.MesswertAnzeigeBogen
            .Messbereiche.Clear()
            If Double.IsNaN(Strom) Then
                .MaxValue = 250
                .IntervalSmall = 10
                .IntervalLarge = 50
                .IntervalNumber = 50
                ' With NaN the unit shows "mA" even though the maximum is 250.
                .Title = "mA"
                .FontSizeTitle = 12
                .Value = 0
                I_Messgeraet.Value = Nothing
            Else
                ' Each upper limit is inclusive. For example, 0.35 A shows 350 on the 1000 mA
                ' scale, 1 A shows 1000 mA, 20 A uses the 50 A scale, 75 A the 100 A scale, and
                ' 250 A the 1000 A scale with extra text space.
                If Strom <= 1 Then
                    'mA Messbereich
                    .MaxValue = 1000
                    .IntervalLarge = 100
                    .IntervalNumber = 100
                    .IntervalSmall = 20
                    .Title = "mA"
                    I_Messgeraet.Value = Strom * 1000
                    .ExtraTextSpace = 0
                ElseIf Strom <= 50 Then
                    'A Messbereich
                    .MaxValue = 50
                    .IntervalLarge = 10
                    .IntervalNumber = 10
                    .IntervalSmall = 2
                    .Title = "A"
                    I_Messgeraet.Value = Strom
                    .ExtraTextSpace = 0
                ElseIf Strom <= 100 Then
                    'A Messbereich
                    .MaxValue = 100
                    .IntervalLarge = 20
                    .IntervalSmall = 5
                    .IntervalNumber = 20
                    .Title = "A"
                    I_Messgeraet.Value = Strom
                    .ExtraTextSpace = 0
                Else
                    'A Messbereich
                    .MaxValue = 1000
                    .IntervalLarge = 200
                    .IntervalNumber = 200
                    .IntervalSmall = 50
                    .Title = "A"
                    I_Messgeraet.Value = Strom
                    .ExtraTextSpace = 2
                End If
                ' The needle reads the value already scaled to mA or A, so it matches the scale.
                .Value = Math.Abs(CDbl(I_Messgeraet.Value))
            End If
        End With
    End Sub

End Class
