Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media
Imports SyviNor

''' <summary>
''' Klasse für den Zugriff auf lokale Benutzer- und Applicationseinstellungen
''' </summary>
''' <remarks>
''' Zugriff ist über Settings.Str("Schlüssel") bzw. Settings.Str("Schlüssel") = Wert möglich.
''' </remarks>
Public Class Settings

#Region "Deklarationen"
    ''' <summary>
    ''' String-Wörterbuch zur Bereitstellung der Applikationseinstellungen
    ''' </summary>
    Private Shared _appSettings As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private Shared _updateBlockieren As Boolean = False
#End Region

#Region "Eigenschaften"

#Region "Properties zum Zugriff auf das String-Wörterbuch"
    ''' <summary>
    ''' Setzt oder gibt eine lokale oder Anwendungseinstellung als String zurück.
    ''' </summary>
    ''' <param name="key">Einstellungsschlüssel</param>
    Public Shared Property Str(ByVal key As String) As String
        Get
            ' Unknown keys throw KeyNotFoundException rather than returning a default, and every
            ' typed getter inherits that.
            If _appSettings.ContainsKey(key) = False Then
                Throw New Collections.Generic.KeyNotFoundException("Unbekannter Settings-Schlüssel: " & key)
            Else
                Return _appSettings(key)
            End If
        End Get
        Set(ByVal value As String)
            ' Adds a missing key or overwrites an existing one; while _updateBlockieren is True,
            ' writes are dropped without notice.
            If _updateBlockieren = False Then
                ' Update des Settings-Wertes gestattet
                _appSettings(key) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setzt oder gibt eine lokale oder Anwendungseinstellung als Integer zurück.
    ''' </summary>
    ''' <param name="key">Einstellungsschlüssel</param>
    Public Shared Property Int(ByVal key As String) As Integer
        Get
            ' Invariant culture on both sides; text that is not a whole number in range throws on
            ' read.
            Return Integer.Parse(Str(key), CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As Integer)
            Str(key) = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Setzt oder gibt eine lokale oder Anwendungseinstellung als Double zurück.
    ''' </summary>
    ''' <param name="key">Einstellungsschlüssel</param>
    Public Shared Property Dbl(ByVal key As String) As Double
        Get
            ' Invariant culture on both sides keeps the stored text independent of the user's
            ' locale: 1.5 is stored as "1.5" and reads back the same under a German culture.
            Return Double.Parse(Str(key), CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As Double)
            Str(key) = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Setzt oder gibt eine lokale oder Anwendungseinstellung als Bool zurück.
    ''' </summary>
    ''' <param name="key">Einsttslungsschlüssel</param>
    Public Shared Property Bool(ByVal key As String) As Boolean
        Get
            ' Boolean.ToString writes "True" or "False"; Parse accepts these in any letter case
            ' and throws on anything else.
            Return Boolean.Parse(Str(key))
        End Get
        Set(ByVal value As Boolean)
            Str(key) = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Setzt oder gibt eine lokale oder Anwendungseinstellung als Komplex zurück.
    ''' </summary>
    ''' <param name="key">Einstellungsschlüssel</param>
    Public Shared Property Komplex(ByVal key As String) As Komplex
        Get
            Return Str(key)
        End Get
        Set(ByVal value As Komplex)
            Str(key) = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Setzt oder gibt eine lokale oder Anwendungseinstellung als Color zurück.
    ''' </summary>
    ''' <param name="key">Einstellungsschlüssel</param>
    Public Shared Property Color(ByVal key As String) As Color
        Get
            Return ColorFromHexString(Str(key))
        End Get
        Set(ByVal value As Color)
            Str(key) = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Konvertiert einen Hexadezimal-String in eine Color.
    ''' </summary>
    ''' <param name="HexColor">HexColor-String</param>
    ''' <returns>Color-Klasse</returns>
    Private Shared Function ColorFromHexString(ByVal HexColor As String) As Color
        Try
            ' Reads the #AARRGGBB form that Color.ToString writes in the setter, with alpha at
            ' index 1 followed by red, green and blue. Shorter or non-hex text gives Colors.Black
            ' instead of an exception.
            Return System.Windows.Media.Color.FromArgb(Convert.ToByte(HexColor.Substring(1, 2), 16), _
                                  Convert.ToByte(HexColor.Substring(3, 2), 16), _
                                  Convert.ToByte(HexColor.Substring(5, 2), 16), _
                                  Convert.ToByte(HexColor.Substring(7, 2), 16)) ' Hinzugefügt 2010-01-29, Alpha-Wert muss auch ausgelesen werden.
        Catch ex As System.Exception
            Return Colors.Black
        End Try
    End Function
#End Region

    <Obsolete("2011-12-02 (AB): Muss in Bezug auf instrom überdacht werden.")>
    Private Shared ReadOnly Property Filter As String
        Get
            Return "epINSTROM (Einstellungen)|*.ipro5"
        End Get
    End Property
#End Region

#Region "Ereignisse"

#Region "Ereignis SettingsLoaded"
    Public Shared Event SettingsLoaded()
#End Region

#Region "Ereignis UpdateFailed"
    Public Shared Event UpdateFailed()
#End Region

#End Region

#Region "Methoden"

    Public Shared Function SaveToFile() As Boolean
        MessageBox.Show("Noch nicht realisiert!")
        Return False
    End Function

    Public Shared Function LoadFromFile() As Boolean
        MessageBox.Show("Noch nicht realisiert!")
        Return False
    End Function
#End Region

End Class
