''' <summary>
''' Ein Stützpunkt einer Zeit-Strom-Kennlinie.
''' </summary>
Public Structure stcStuetzpunkt
    ''' <summary>Strom</summary>
    Public I As Double
    ''' <summary>Zeit</summary>
    Public t As Double
End Structure
