' Represents one protective device. It holds three candidate devices (NH fuse, circuit breaker,
' miniature circuit breaker) and lets Typ choose which one answers InVueSu, Anzeige and
' Ausschaltzeit. Typ is persisted in Settings under a key built from the ID and is re-read
' whenever Settings.SettingsLoaded fires. Changes in any of the three candidates are relayed as
' this object's ValueChanged. A change of Typ additionally triggers clsMain.UpdateSystem.
Imports WPFControls

Public Class clsSchutzorgan
    Private _ID As String
    Public Property NHSicherung As clsSicherung
    Public Property Leistungsschalter As clsLeistungsschalter
    Public Property Leitungsschutzschalter As clsSicherung
    Public Enum enumSchutzorganTyp
        NHSicherung
        Leistungsschalter
        Leitungsschutzschalter
    End Enum
    Public Event ValueChanged()
    Public Sub New(ID As String, _
                   SchutzorganTyp As enumSchutzorganTyp, _
                   NHSicherung As clsSicherung, _
                   Leistungsschalter As clsLeistungsschalter, _
                   Leitungschutzschalter As clsSicherung)
        ' _ID must be set before Typ, because the Typ setter builds its settings key from ID.
        _ID = ID
        Me.Typ = SchutzorganTyp
        Me.NHSicherung = NHSicherung
        Me.Leistungsschalter = Leistungsschalter
        Me.Leitungsschutzschalter = Leitungschutzschalter
        ' All three device arguments must be non-Nothing; attaching a handler to an event of
        ' Nothing throws.
        AddHandler NHSicherung.ValueChanged, AddressOf OnValueChanged
        AddHandler Leistungsschalter.ValueChanged, AddressOf OnValueChanged
        AddHandler Leitungschutzschalter.ValueChanged, AddressOf OnValueChanged
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Private ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property

    ''' <summary>
    ''' Declared without a type, so callers receive an Object. The limit depends only on the network
    ''' type and on whether InVueSu exceeds 32. Example: a Leistungsschalter with I1 = 63 in a TN
    ''' system returns 5, and in a TT system returns 1.
    ''' </summary>
    Public ReadOnly Property Tmin_max
        Get
            If clsMain.Eingabedaten.Netzsystem.Typ = clsNetzsystem.enumTyp.TT Then
                If InVueSu <= 32 Then
                    Return 0.2
                Else
                    Return 1
                End If
            Else
                If InVueSu <= 32 Then
                    Return 0.4
                Else
                    Return 5
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property InVueSu As Double
        Get
            Select Case Typ
                Case enumSchutzorganTyp.NHSicherung
                    Return NHSicherung.IBemessung
                Case enumSchutzorganTyp.Leistungsschalter
                    Return Leistungsschalter.I1
                Case Else
                    Return Leitungsschutzschalter.IBemessung
            End Select
        End Get
    End Property

    Private _Typ As enumSchutzorganTyp
    Public Property Typ As enumSchutzorganTyp
        Set(value As enumSchutzorganTyp)
            ' The setting is written on every assignment, even when the value does not change;
            ' only real changes raise ValueChanged and run UpdateSystem.
            Settings.Int(createSettingsKey("Typ")) = value

            ' _Typ starts as NHSicherung, so constructing with another type already triggers
            ' clsMain.UpdateSystem here, at a point where this object's own ValueChanged has no
            ' subscribers yet.
            If value <> _Typ Then
                _Typ = value
                RaiseEvent ValueChanged()
                clsMain.UpdateSystem()
            End If
        End Set
        Get
            Return _Typ
        End Get
    End Property

    Public ReadOnly Property Anzeige As String
        Get
            Select Case _Typ
                Case enumSchutzorganTyp.NHSicherung
                    Return NHSicherung.Anzeige
                Case enumSchutzorganTyp.Leistungsschalter
                    Return Leistungsschalter.Anzeige
                Case Else
                    Return Leitungsschutzschalter.Anzeige
            End Select
        End Get
    End Property

    Private Function createSettingsKey(ByVal prop As String) As String
        ' For example, ID "1" and prop "Typ" give "Schutzorgan1_Typ".
        Return "Schutzorgan" & ID & "_" & prop
    End Function

    ''' <summary>
    ''' Abschaltzeit is passed on ByRef, so whatever the selected device writes into it reaches the
    ''' caller.
    ''' </summary>
    Public Function Ausschaltzeit(I_F As Double, ByRef Abschaltzeit As Schutz.clsSchutzkennlinie.enmAbschaltzeit) As Double
        Select Case _Typ
            Case enumSchutzorganTyp.NHSicherung
                Return NHSicherung.Ausschaltzeit(I_F, Abschaltzeit)
            Case enumSchutzorganTyp.Leistungsschalter
                Return Leistungsschalter.Ausschaltzeit(I_F, Abschaltzeit)
            Case Else
                Return Leitungsschutzschalter.Ausschaltzeit(I_F, Abschaltzeit)
        End Select
    End Function

    Private Sub onSettingsChanged()
        Typ = Settings.Int(createSettingsKey("Typ"))
    End Sub
    Private Sub OnValueChanged()
        RaiseEvent ValueChanged()
    End Sub

End Class
