''' <summary>
''' Declares Leistungsschalter with an empty body and no members of its own.
''' </summary>
Class Leistungsschalter
End Class
