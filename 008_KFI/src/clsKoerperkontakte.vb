''' <summary>
''' Builds, on construction, a fixed list of six body-contact entries. Their index arguments 0 to 5
''' equal their list positions, and each entry has a display name, a lowercase key and two numeric
''' values.
''' </summary>
Public Class clsKoerperkontakte
    Public Liste As New List(Of clsKoerperkontaktItem)

    Public Sub New()
        InitImages()
    End Sub
    Private Sub InitImages()
        Liste.Add(New clsKoerperkontaktItem(0, "Hand-Fuss", "hand_fuss", 1000, 70))
        Liste.Add(New clsKoerperkontaktItem(1, "Hand-Füsse", "hand_fuesse", 750, 70))
        Liste.Add(New clsKoerperkontaktItem(2, "Hände-Füsse", "haende_fuesse", 500, 63))
        Liste.Add(New clsKoerperkontaktItem(3, "Hand-Hand", "hand_hand", 1000, 70))
        Liste.Add(New clsKoerperkontaktItem(4, "Hand-Gesäss", "hand_gessaes", 550, 57))
        Liste.Add(New clsKoerperkontaktItem(5, "Hände-Gesäss", "haende_gessaes", 300, 49.5))
    End Sub
End Class
