Imports Netzeditor

''' <summary>
''' Holds one result of a check: the object concerned, the kind of check and a free error text, plus
''' a display label for that kind.
''' </summary>
Public Class VAP_Fehlereintrag
    'Formularausgabe
    Public Property Objekt As IVAP_Objekt
    ''' <summary>
    ''' Still writable after construction, so setting it later changes what PruefungText returns.
    ''' </summary>
    Public Property Pruefung As VAP_Pruefungsart
    Public Property FehlerText As String

    'konstruktor
    Public Sub New(o As IVAP_Objekt, art As VAP_Pruefungsart, txt As String)
        ' Stored as given. Nothing is checked for Nothing.
        Me.Objekt = o
        Me.Pruefung = art
        Me.FehlerText = txt
    End Sub
    ''' <summary>
    ''' Worked out on every read and not stored, so it always reflects the current Pruefung value.
    ''' </summary>
    Public ReadOnly Property PruefungText As String
        Get
            ' Every VAP_Pruefungsart value needs a case here. Any other value throws when the text
            ' is read.
            Select Case Me.Pruefung
                Case VAP_Pruefungsart.Platzierung
                    Return "Platzierung der Elemente"
                Case VAP_Pruefungsart.Positionierung
                    Return "Positionierung"
                Case VAP_Pruefungsart.AnordnungReiheneinbaumodul
                    Return "Anordnung Reiheneinbaumodul"
                Case VAP_Pruefungsart.AnordnungZaehler
                    Return "Anordnung Zähler"
                ' This label does not repeat the member name, unlike most cases here.
                Case VAP_Pruefungsart.AnordnungHutschinene
                    Return "Anordnung auf Verteilerfeld"
                Case VAP_Pruefungsart.Ueberlappung
                    Return "Überlappung von Elementen"
                Case VAP_Pruefungsart.PEKlemmenzahl
                    Return "Anzahl PE-Klemmen"
                Case Else
                    ' A general Exception, so a caller can tell this failure apart only by its
                    ' message.
                    Throw New Exception("Unbekannte Fehlerart")
            End Select
        End Get
    End Property
End Class
