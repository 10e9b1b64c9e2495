' Turns the import format held in Typ into display labels, a file extension and the XML element
' and attribute names of that format, and reads typed values from XElement attributes. Every
' attribute read goes through GetAttributeString, which yields Nothing for an absent attribute.
' The getters layer fallbacks on top of it, such as ocp_-prefixed names when ocp is True, a second
' spelling, or the type attribute. Numeric getters turn missing or unparsable text into 0, or into
' NaN for the length. Members that select on Typ return Nothing for a Typ outside the four handled
' values, and DDS_DefaultFileName derives an export path from an INI entry.
Imports System.Xml
Imports System.Xml.Linq

Public Class clsXDoc

    ''' <summary>
    ''' Typ drives every Select in the instance members; it is public and writable, so changing it
    ''' after construction switches the names used by all later reads.
    ''' </summary>
    Public Property Typ As enmXML_Typ

    Sub New(Typ As enmXML_Typ)
        Me.Typ = Typ
    End Sub

    ''' <summary>
    ''' Shared, so a label can be had without an instance; MeineBezeichnung calls it with the
    ''' instance's own Typ.
    ''' </summary>
    Public Shared Function Bezeichnung(Typ As enmXML_Typ) As String
        Select Case Typ
            Case enmXML_Typ.ELEKTROmanager : Return "ELEKTROmanager"
            Case enmXML_Typ.DDS_CAD : Return "DDS-CAD"
            Case enmXML_Typ.GMC_Profitest : Return "GMC Profitest M"
            Case enmXML_Typ.Sonel : Return "SONEL MPI 530"
            Case Else : Return Nothing
        End Select
    End Function
    Public ReadOnly Property MeineBezeichnung As String
        Get
            Return Bezeichnung(Typ)
        End Get
    End Property
    ''' <summary>
    ''' The extension includes its leading dot; two formats share .xml, so the extension alone
    ''' cannot tell them apart.
    ''' </summary>
    Public ReadOnly Property Extension As String
        Get
            Select Case Typ
                Case enmXML_Typ.ELEKTROmanager : Return ".xml"
                Case enmXML_Typ.DDS_CAD : Return ".dds"
                Case enmXML_Typ.GMC_Profitest : Return ".etc"
                Case enmXML_Typ.Sonel : Return ".xml"
                Case Else : Return Nothing
            End Select
        End Get
    End Property

 
    ''' <summary>
    ''' Only GMC_Profitest uses a different translated word, matching its BUILDING project element.
    ''' </summary>
    Public ReadOnly Property Bezeichnung_Projekt As String
        Get
            Select Case Typ
                Case enmXML_Typ.ELEKTROmanager, enmXML_Typ.DDS_CAD, enmXML_Typ.Sonel : Return InstromKernel.Anwendung.Translate("Projekt")
                Case enmXML_Typ.GMC_Profitest : Return InstromKernel.Anwendung.Translate("Gebäude")
                Case Else : Return Nothing
            End Select
        End Get
    End Property
    ''' <summary>
    ''' The same for every Typ: two translated words and the level number, joined with spaces.
    ''' </summary>
    Public ReadOnly Property Bezeichnung_Anlage As String
        Get
            Return InstromKernel.Anwendung.Translate("Verteiler") & " " & InstromKernel.Anwendung.Translate("Ebene") & " 1"
        End Get
    End Property

    Public ReadOnly Property Element_Database As String
        Get
            Return "DATABASE"
        End Get
    End Property

    Public ReadOnly Property Element_Kunde As String
        Get
            Return "CUSTOMER"
        End Get
    End Property

    Public ReadOnly Property Element_Projekt As String
        Get
            Select Case Typ
                Case enmXML_Typ.ELEKTROmanager, enmXML_Typ.DDS_CAD, enmXML_Typ.Sonel : Return "PROJECT"
                Case enmXML_Typ.GMC_Profitest : Return "BUILDING"
                Case Else : Return Nothing
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Element_Anlage and Element_Verteiler return the same element name, so lookups made with
    ''' either one match the same elements.
    ''' </summary>
    Public ReadOnly Property Element_Anlage As String
        Get
            Return "DISTRIBUTIONCABINET"
        End Get
    End Property
    Public ReadOnly Property Element_Stromkreis As String
        Get
            Return "CIRCUIT"
        End Get
    End Property

    Public ReadOnly Property Element_RCD As String
        Get
            Return "RCD"
        End Get
    End Property

    Public ReadOnly Property Element_Zaehler As String
        Get
            Return "SUPPLY_METER"
        End Get
    End Property
    Public ReadOnly Property Element_Verteiler As String
        Get
            Return "DISTRIBUTIONCABINET"
        End Get
    End Property
    Public ReadOnly Property Element_Verbraucher As String
        Get
            Return "ELECTRICALEQUIPMENT"
        End Get
    End Property

    ''' <summary>
    ''' For GMC_Profitest both this and Property_Name give txt, the same attribute GetText_ falls
    ''' back to.
    ''' </summary>
    Public ReadOnly Property Property_Name1 As String
        Get
            Select Case Typ
                Case enmXML_Typ.ELEKTROmanager, enmXML_Typ.DDS_CAD, enmXML_Typ.Sonel : Return "Name1"
                Case enmXML_Typ.GMC_Profitest : Return "txt"
                Case Else : Return Nothing
            End Select
        End Get
    End Property
    Public ReadOnly Property Property_Name As String
        Get
            Select Case Typ
                Case enmXML_Typ.ELEKTROmanager, enmXML_Typ.DDS_CAD, enmXML_Typ.Sonel : Return "Name"
                Case enmXML_Typ.GMC_Profitest : Return "txt"
                Case Else : Return Nothing
            End Select
        End Get
    End Property
    Public Function GetID(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "id")
    End Function
    Public Function GetCadObjectId(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "CadObjectId")
    End Function
    Public Function GetArticleId(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "ArticleID")
    End Function

    ''' <summary>
    ''' Diese Routine gibt den eigentlichen Namen (Text) des Elements zurück,
    ''' falls dieser nicht gefunden wird, die Typbezeichnung.
    ''' In der Regel wird nach dem Attribute "Text" gesucht. Dieses Attribute wird um die Entität "OCP" ergänzt, wenn OCP=True.
    ''' </summary>
    ''' <param name="xe"></param>
    ''' <param name="ocp"></param>
    ''' <returns></returns>
    Public Function GetText(ByVal xe As XElement, Optional ByVal ocp As Boolean = False) As String
        ' Worked case: with ocp False, Text and txt absent and type="Socket", GetText_ gives
        ' Nothing and the result is "Socket"; an empty string counts as missing here too.
        Dim Objekttext As String = GetText_(xe, ocp)
        If String.IsNullOrEmpty(Objekttext) Then
            Return GetTyp(xe)
        Else
            Return Objekttext
        End If
    End Function
    ''' <summary>
    ''' With ocp True only ocp_Text is read, with no fallback to Text or txt; otherwise Text is
    ''' tried first and txt only when Text is missing or empty.
    ''' </summary>
    Private Function GetText_(ByVal xe As XElement, Optional ByVal ocp As Boolean = False) As String
        Dim s As String = ""
        If ocp Then
            s = GetAttributeString(xe, "ocp_Text")
            Return s
        Else
            s = GetAttributeString(xe, "Text")
            If String.IsNullOrEmpty(s) Then
                s = GetAttributeString(xe, "txt")
            End If
            Return s
        End If
    End Function


    ''' <summary>
    ''' Diese Routine liefert den Namen, indem sie den Versuch macht, zwischen Text und Name und OCP-Name zu unterscheiden.
    ''' </summary>
    ''' <param name="xe"></param>
    ''' <param name="ocp"></param>
    ''' <returns></returns>
    Public Function GetName(ByVal xe As XElement, Optional ByVal ocp As Boolean = False) As String
        ' Unlike GetText there is no fallback to type, so a missing attribute returns Nothing;
        ' with ocp False the attribute name depends on Typ through Property_Name.
        If ocp Then
            Return GetAttributeString(xe, "ocp_Name")
        Else
            Return GetAttributeString(xe, Property_Name)
        End If
    End Function

    ''' <summary>
    ''' Returns the Comment attribute, or the type attribute when Comment is missing or empty.
    ''' </summary>
    Public Function GetObjektKommentar(ByVal xc As XElement, ByVal Name As String) As String
        Dim n As String = GetKommentar(xc)

        If String.IsNullOrEmpty(n) Then Return GetTyp(xc)

        Return n
    End Function
    ''' <summary>
    ''' GMC_Profitest reads the lowercase location attribute and blanks out one fixed placeholder
    ''' text; other formats try Location, then Location_Storey. The result can still be Nothing.
    ''' </summary>
    Public Function GetVerbraucherKommentar(ByVal xe As XElement) As String
        Dim s As String
        If Typ = enmXML_Typ.GMC_Profitest Then
            s = GetAttributeString(xe, "location")
            If s = "nicht definiert" Then s = ""
        Else
            s = GetAttributeString(xe, "Location")
            If String.IsNullOrEmpty(s) Then
                s = GetAttributeString(xe, "Location_Storey")
            End If
        End If
        Return s
    End Function

    Public Function GetIdentifier(ByVal xe As XElement, ByVal ocp As Boolean) As String
        If ocp Then
            Return GetAttributeString(xe, "ocp_IDENTIFIER")
        Else
            Return GetAttributeString(xe, "IDENTIFIER")
        End If
    End Function
    ''' <summary>
    ''' GetVerbraucherTyp reads this same attribute, and GetText and GetObjektKommentar use it as
    ''' their fallback.
    ''' </summary>
    Public Function GetTyp(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "type")
    End Function

    Public Function GetKommentar(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "Comment")
    End Function

    ''' <summary>
    ''' Diese Routine sucht nach einer Absicherungs-Charakteristik: "C", "B", "D"...
    ''' </summary>
    ''' <param name="xe"></param>
    ''' <param name="ocp"></param>
    ''' <returns></returns>
    Public Function GetCharakteristik(ByVal xe As XElement, ByVal ocp As Boolean) As String
        ' XML attribute names are case-sensitive, so both spellings are tried: capitalised first
        ' for ocp and lowercase first otherwise.
        Dim s As String
        If ocp Then
            s = GetAttributeString(xe, "ocp_Characteristic")
            If String.IsNullOrEmpty(s) Then
                s = GetAttributeString(xe, "ocp_characteristic")
            End If
        Else
            s = GetAttributeString(xe, "characteristic")
            If String.IsNullOrEmpty(s) Then
                s = GetAttributeString(xe, "Characteristic")
            End If
        End If
        Return s
    End Function
    Public Function GetLeitungsBauart(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "typeofconduction")
    End Function
    ''' <summary>
    ''' A missing or empty crosssection gives 0 before any parsing; other text goes to GetDouble
    ''' with 0 as its default.
    ''' </summary>
    Public Function GetLeitungsQuerschnitt(ByVal xe As XElement) As Double
        Dim s As String = GetAttributeString(xe, "crosssection")
        If String.IsNullOrEmpty(s) Then Return 0

        Return SyviNor.clsTools.GetDouble(s, 0)
    End Function
    ''' <summary>
    ''' A missing length yields NaN rather than 0, so callers can tell an absent length from a zero
    ''' one; present text is parsed with unit m and NaN as its default.
    ''' </summary>
    Public Function GetLeitungsLaenge(ByVal xe As XElement) As Double
        Dim s As String = GetAttributeString(xe, "Length")
        If String.IsNullOrEmpty(s) Then Return Double.NaN Else Return SyviNor.clsTools.ParseEinheit(s, "m", Double.NaN)

    End Function
    ''' <summary>
    ''' Text such as "3" gives 3, while a missing attribute or text that IsNumeric rejects gives 0.
    ''' </summary>
    Public Function GetAnzahlLeiter(ByVal xe As XElement) As Integer
        Dim s As String = GetAttributeString(xe, "numberofconduction")
        If String.IsNullOrEmpty(s) Then
            Return 0
        Else
            If IsNumeric(s) Then
                Return CInt(s)
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Same parsing as GetAnzahlLeiter, choosing ocp_position or position by ocp.
    ''' </summary>
    Public Function GetPosition(ByVal x As XElement, ByVal ocp As Boolean) As Integer
        Dim s As String
        If ocp Then
            s = GetAttributeString(x, "ocp_position")
        Else
            s = GetAttributeString(x, "position")
        End If
        If String.IsNullOrEmpty(s) Then Return 0

        If IsNumeric(s) Then
            Return CInt(s)
        Else
            Return 0
        End If
    End Function
 
    ''' <summary>
    ''' A missing attribute passes Nothing to ParseEinheit with unit A and default 0, and any
    ''' exception along the way also gives 0.
    ''' </summary>
    Public Function GetNennstrom(ByVal xe As XElement, ByVal ocp As Boolean) As Double
        Dim s As String
        Try
            If ocp Then
                s = GetAttributeString(xe, "ocp_nominalcurrent")
            Else
                s = GetAttributeString(xe, "nominalcurrent")
            End If

            Return SyviNor.clsTools.ParseEinheit(s, "A", 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Parsed exactly like GetNennstrom, from the fault-current attribute chosen by ocp.
    ''' </summary>
    Public Function GetFehlerstrom(ByVal xe As XElement, ByVal ocp As Boolean) As Double
        Dim s As String
        Try
            If ocp Then
                s = GetAttributeString(xe, "ocp_nominalfaultcurrent")
            Else
                s = GetAttributeString(xe, "nominalfaultcurrent")
            End If

            Return SyviNor.clsTools.ParseEinheit(s, "A", 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function
 
    Public Function GetVerbraucherTyp(ByVal xe As XElement) As String
        Return GetAttributeString(xe, "type")
    End Function

    ''' <summary>
    ''' Example: id 7 and a name attribute of Nord give "id=7 Nord"; a missing part adds nothing,
    ''' because &amp; treats Nothing as empty, so the id= prefix always appears.
    ''' </summary>
    Public Function GetKunde1(ByVal xk As XElement) As String
        Return "id=" & GetID(xk) & " " & GetAttributeString(xk, Property_Name1)
    End Function
    Public Function GetAdresse(ByVal xk As XElement) As String
        ' GMC_Profitest gets an empty string with no attributes read.
        If Typ = enmXML_Typ.GMC_Profitest Then Return ""

        Dim s As String
        Dim adr As String = GetAttributeString(xk, "Address_Line1")
        s = GetZIP_City(xk)
        ' GetZIP_City always contains the separating space, so a length of 1 means both Zip and
        ' City are missing; Zip 1000 alone gives "1000 " with length 5 and is appended.
        If Len(s) > 1 Then
            adr &= ControlChars.NewLine & s
        End If
        s = GetAttributeString(xk, "E-Mail")
        If Not String.IsNullOrEmpty(s) Then
            adr &= ControlChars.NewLine & "E-Mail: " & s
        End If
        s = GetPhoneFax(xk)
        If Not String.IsNullOrEmpty(s) Then
            adr &= ControlChars.NewLine & s
        End If

        Return adr
    End Function

    Public Function GetZIP_City(ByVal xk As XElement) As String
        Return GetAttributeString(xk, "Zip") & " " & GetAttributeString(xk, "City")
    End Function

    ''' <summary>
    ''' With no phone but a fax, the result starts with a space, because Nothing &amp; " Fax: "
    ''' gives " Fax: ..."; with neither, the result is Nothing.
    ''' </summary>
    Public Function GetPhoneFax(ByVal xk As XElement) As String
        Dim s As String
        s = GetAttributeString(xk, "Phone_No")
        If Not String.IsNullOrEmpty(s) Then
            s = "Tel: " & s
        End If
        Dim s1 As String = GetAttributeString(xk, "Fax_No")
        If Not String.IsNullOrEmpty(s1) Then
            s &= " Fax: " & s1
        End If
        Return s
    End Function

    ''' <summary>
    ''' A missing attribute or a Nothing element ends in the Catch and gives DefaultValue (Nothing
    ''' unless given), so callers check with String.IsNullOrEmpty.
    ''' </summary>
    Public Shared Function GetAttributeString(ByVal xe As XElement, ByVal AttributName As String, Optional ByVal DefaultValue As String = Nothing) As String
        Try
            Return xe.Attribute(AttributName).Value
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    Public Shared Function GetAttributeInteger(ByVal xe As XElement, ByVal AttributName As String, Optional ByVal DefaultValue As Integer = 0) As Integer
        Try
            ' A missing attribute or a value CInt cannot convert gives DefaultValue.
            Return CInt(xe.Attribute(AttributName).Value)
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

  
    ''' <summary>
    ''' Diese Routine durchsucht eine INI-Datei unter C:\ProgramData\Data Design System\MEP\DdsUtil.ini
    ''' Darin gibt es einen Eintrag "LastExportedToINSTROM", der einen Exportpfad nennt. z.B. :
    ''' [PrjPaths]
    ''' LastProjectPath=D:\Elektroplanung\Projekte\Beispiel
    '''  LastDeviceLibraryPath=D:\Elektroplanung\Projekte\DDSCAD8\Bibliothek.gde
    '''  LastSysParamPath=D:\Elektroplanung\Projekte\DDSCAD8\SysParam.utl
    '''  LastExportedToINSTROM=E:\daten
    ''' Der Wert wird im Rückgabeparameter FileName zurückgeliefert.
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <param name="DefaultFileName"></param>
    ''' <returns></returns>
    Public Function DDS_DefaultFileName(ByRef FileName As String, ByVal DefaultFileName As String) As Boolean
        ' Returns True only when the INI file exists, its PrjPaths section names a
        ' LastExportedToINSTROM directory, and that directory exists; FileName is then that
        ' directory combined with DefaultFileName, so directory X and name a.dds give X\a.dds.
        Try
            Dim Filename_INI As String = "C:\ProgramData\Data Design System\MEP\DdsUtil.ini"
            ' Cleared first, so FileName is Nothing on every False return.
            FileName = Nothing

            If IO.File.Exists(Filename_INI) Then
                Dim IniFile As New SyviNor.clsIniFile(Filename_INI)
                Dim ProjectPath As String = IniFile.GetIniEntry("PrjPaths", "LastExportedToINSTROM", "")
                If Not String.IsNullOrEmpty(ProjectPath) Then
                    Dim DI As New IO.DirectoryInfo(ProjectPath)
                    ' Only an entry that names a missing directory shows a notice; a missing INI
                    ' file or an empty entry returns False without a message.
                    If DI.Exists Then
                        FileName = IO.Path.Combine(ProjectPath, DefaultFileName)
                        Return True
                    Else
                        InstromKernel.Anwendung.Hinweis(InstromKernel.Anwendung.Translate("Der unter Data Design System festgelegte Exportpfad '{0}' ist nicht vorhanden!", {ProjectPath}), "", System.Windows.MessageBoxButton.OK, Nothing)
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            ' Any exception is reported through AppError.Message without rethrowing and turns into
            ' False.
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

End Class
