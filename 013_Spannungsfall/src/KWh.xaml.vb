''' <summary>
''' Declares the KWh class with no members of its own here.
''' </summary>
Public Class KWh

End Class
