''' <summary>
''' Describes one reference laying method by a String ID, a name, two explanation texts, the string
''' Bild and an integer reference temperature; Haeufungsfaktor and Strombelastbarkeit each hold a
''' RefVerlegeart, and all six values are fixed at construction.
''' </summary>
Public Class RefVerlegeart
  Private _ID As String
  Private _Bezeichnung As String
  Private _Erlaeuterung As String
      Private _Erlaeuterung2 As String
      Private _Bild As String
      Private _Bezugstemperatur As Integer


      Public ReadOnly Property ID As String
          Get
              Return _ID
          End Get
      End Property
      Public ReadOnly Property Bezeichnung As String
          Get
              Return _Bezeichnung
          End Get
      End Property
      Public ReadOnly Property Erlaeuterung As String
          Get
              Return _Erlaeuterung
          End Get
      End Property
      Public ReadOnly Property Erlaeuterung2 As String
          Get
              Return _Erlaeuterung2
          End Get
      End Property
      Public ReadOnly Property Bild As String
          Get
              Return _Bild
          End Get
      End Property
      ''' <summary>
      ''' An Integer, like Temperaturfaktor.Bezugstemperatur.
      ''' </summary>
      Public ReadOnly Property Bezugstemperatur As Integer
          Get
              Return _Bezugstemperatur
          End Get
      End Property

      ''' <summary>
      ''' The parameter Bezeichnung shadows the property, so its assignment stores the argument;
      ''' bezTemp lands in _Bezugstemperatur.
      ''' </summary>
      Sub New(ByVal id As String, ByVal Bezeichnung As String, ByVal erlaeuterung As String, ByVal erlaeuterung2 As String, ByVal bild As String, ByVal bezTemp As Integer)
          _ID = id
          _Bezeichnung = Bezeichnung
          _Erlaeuterung = erlaeuterung
          _Erlaeuterung2 = erlaeuterung2
          _Bild = bild
          _Bezugstemperatur = bezTemp
      End Sub

  End Class
