''' <summary>
''' Checks the attribute readers of clsXDoc under German culture. A missing attribute returns the
''' given default. The non-numeric id reads as integer 0, "12 m" gives a length of 12, and a missing
''' length gives NaN. GetPosition returns 0 with False and 3 with True.
''' </summary>
Public Class XDocTests

    <Fact>
    Public Sub Attribute_lesen()
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Dim xe = XElement.Parse("<Circuit id=""K1"" Length=""12 m"" numberofconduction=""5"" position=""x"" ocp_position=""3"" />")
        Dim d As New clsXDoc(enmXML_Typ.ELEKTROmanager)
        Assert.Equal("K1", d.GetID(xe))
        Assert.Equal("vorgabe", clsXDoc.GetAttributeString(xe, "fehlt", "vorgabe"))
        Assert.Equal(5, clsXDoc.GetAttributeInteger(xe, "numberofconduction"))
        Assert.Equal(0, clsXDoc.GetAttributeInteger(xe, "id"))
        Assert.Equal(12.0, d.GetLeitungsLaenge(xe), 9)
        Assert.True(Double.IsNaN(d.GetLeitungsLaenge(New XElement("Circuit"))))
        Assert.Equal(5, d.GetAnzahlLeiter(xe))
        Assert.Equal(0, d.GetPosition(xe, False))
        Assert.Equal(3, d.GetPosition(xe, True))
    End Sub

End Class
