''' <summary>
''' Checks clsListen's nested comparer CompareByClassID_Daten, which is reached by reflection
''' because it is not public. Entries with equal class and data compare as 0 even with different
''' names, as with Motor and Pumpe. "30 kW" sorts before "40 kW".
''' </summary>
Public Class StuecklisteTests

    <Fact>
    Public Sub Gleiche_Eintraege_sind_gleichrangig()
        Dim t = GetType(clsListen).GetNestedType("CompareByClassID_Daten", Reflection.BindingFlags.NonPublic)
        Dim vergleich = CType(Activator.CreateInstance(t), IComparer(Of clsListen.clsStueckListeEintrag))
        Dim motor As New clsListen.clsStueckListeEintrag(clsDef.enmClassID.Verbraucher, "Motor", "30 kW", 1)
        Dim pumpe As New clsListen.clsStueckListeEintrag(clsDef.enmClassID.Verbraucher, "Pumpe", "30 kW", 1)
        Assert.Equal(0, vergleich.Compare(motor, motor))
        Assert.Equal(0, vergleich.Compare(motor, pumpe))
        Assert.Equal(-1, vergleich.Compare(motor, New clsListen.clsStueckListeEintrag(clsDef.enmClassID.Verbraucher, "Motor", "40 kW", 1)))
    End Sub

End Class
