' Loads an association table from ExportImport.xml and uses it to map between external identifiers
' and internal class IDs, designations and consumer IDs. Load must run before any Find or Get
' method, because it creates the three lookup collections they read. A section of the file is only
' used when its attribute, named after the last three characters of Def.Extension, equals "yes".
' The Find methods map incoming import names to ClassID and Bauform, and the Get methods go the
' other way for export; where the table has no answer, both fall back to clsETNetz defaults.
Imports System.Xml.Linq
Imports System.IO
Imports InstromKernel
Imports SyviNor
Imports Verbraucher

Public Class clsExportImportAssociation
#Region "Enum, Const, LokaleVar"
    Private Const csDATEINAME = "ExportImport.xml"

    Private ProtectionIdentifierList As List(Of clsProtectionIdentifier)
    Private ProtectionCharacteristicList As List(Of clsProtectionCharacteristic)
    Private ElectricalEquipmentList As Dictionary(Of Integer, clsElectricalEquipment)
    ''' <summary>
    ''' Only Def.Extension is read here; it decides which file sections apply to the current format.
    ''' </summary>
    Private Def As clsXDoc

#End Region
#Region "New, Load"
    Public Sub New(ByVal Def As clsXDoc)
        Me.Def = Def
    End Sub

    ''' <summary>
    ''' Returns True when the file was parsed. On any exception it reports through AppError.Message
    ''' and returns False. If the exception comes before the lists are recreated, they keep their
    ''' earlier content, which is Nothing on a first call.
    ''' </summary>
    Public Function Load() As Boolean
        Dim Filename As String
        Try
            ' The working path is preferred, and the application path is used when no file exists
            ' there. If neither file exists, XDocument.Load throws and Load returns False.
            Filename = Path.Combine(Anwendung.Arbeitspfad & Anwendung.cInterface, csDATEINAME)
            If Not File.Exists(Filename) Then
                Filename = Path.Combine(Anwendung.Anwendungspfad & Anwendung.cInterface, csDATEINAME)
            End If
            Dim xd As XDocument = XDocument.Load(Filename)

            ' The collections are rebuilt on every call, so a second Load replaces the earlier
            ' table instead of adding to it.
            ProtectionIdentifierList = New List(Of clsProtectionIdentifier)
            ProtectionCharacteristicList = New List(Of clsProtectionCharacteristic)
            ElectricalEquipmentList = New Dictionary(Of Integer, clsElectricalEquipment)

            For Each xl As XElement In xd.Descendants("epINSTROMAssociations")
                For Each xsx As XElement In xl.Elements
                    If xsx.Name.ToString = "ProtectionIdentifier" Then
                        ' For example, with an Extension ending in "abc", the section's attribute
                        ' "abc" must be "yes". Otherwise all of its entries are skipped.
                        If clsXDoc.GetAttributeString(xsx, Right(Def.Extension, 3), Nothing) = "yes" Then
                            For Each xspi As XElement In xsx.Elements
                                ' Export is True unless the attribute says "no". A missing
                                ' attribute gives Nothing, which VB compares as "", so it also
                                ' counts as True.
                                ProtectionIdentifierList.Add(New clsProtectionIdentifier() With {.Identifier = clsXDoc.GetAttributeString(xspi, "Identifier", Nothing), _
                                    .Bauform = clsXDoc.GetAttributeString(xspi, "Bauform", Nothing), .GeraeteKennung = clsXDoc.GetAttributeString(xspi, "Geraetekennung", Nothing), _
                                    .Typ = clsXDoc.GetAttributeString(xspi, "Typ", Nothing), .Export = (clsXDoc.GetAttributeString(xspi, "Export", Nothing) <> "no")})
                            Next
                        End If
                    ElseIf xsx.Name.ToString = "ProtectionCharacteristic" Then
                        If clsXDoc.GetAttributeString(xsx, Right(Def.Extension, 3), Nothing) = "yes" Then
                            For Each xspc As XElement In xsx.Elements
                                ProtectionCharacteristicList.Add(New clsProtectionCharacteristic() With {.Characteristic = clsXDoc.GetAttributeString(xspc, "Characteristic", Nothing), _
                                    .CharacteristicINSTROM = clsXDoc.GetAttributeString(xspc, "CharacteristicINSTROM", Nothing), .GeraeteKennung = clsXDoc.GetAttributeString(xspc, "Geraetekennung", Nothing), _
                                    .Export = (clsXDoc.GetAttributeString(xspc, "Export", Nothing) <> "no")})
                            Next
                        End If
                    ElseIf xsx.Name.ToString = "ElectricalEquipment" Then
                        ' The same format filter as the other sections, written here as an early
                        ' Continue.
                        If clsXDoc.GetAttributeString(xsx, Right(Def.Extension, 3), Nothing) <> "yes" Then Continue For
                        For Each xseq As XElement In xsx.Elements
                            ' Entries without a positive id are ignored. For a duplicate id, the
                            ' indexer assignment overwrites the earlier entry, so the last one in
                            ' the file wins.
                            Dim id As Integer = clsXDoc.GetAttributeInteger(xseq, "id", 0)
                            If id > 0 Then
                                ElectricalEquipmentList(id) = New clsElectricalEquipment() With {.Identifier = clsXDoc.GetAttributeString(xseq, "Identifier", Nothing), _
                                                                                                         .LeiterAnz = clsXDoc.GetAttributeInteger(xseq, "LeiterAnz", 0), _
                                                                                                         .Import = (clsXDoc.GetAttributeString(xseq, "Import", Nothing) <> "no")}
                            End If
                        Next
                    End If
                Next
            Next
            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

#End Region
#Region "Objekt Find"
    'Findet Schutzorgan_ID und Bauform anhand der Objektbezeichnung.
    Public Function FindSchutzorganIdentifier(ByVal Identifier As String, ByRef ClassID As clsDef.enmClassID,
                                              ByRef Bauform As String, ByRef Typ As String) As Boolean

        For Each PI As clsProtectionIdentifier In ProtectionIdentifierList
            If PI.Identifier = Identifier Then
                ClassID = PI.ClassId
                If ClassID <> clsDef.enmClassID.None Then
                    Bauform = PI.Bauform
                    Typ = PI.Typ
                    If String.IsNullOrEmpty(Bauform) Then
                        Bauform = clsETNetz.GetGeraeteKennung(ClassID)
                    End If
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        'Ansonsten Standard werte verwenden
        ClassID = clsETNetz.GetClassID_from_GK(Identifier)
        Return ClassID <> clsDef.enmClassID.None
    End Function

    'Findet Schutzorgan anhand der Charakteristik.
    'Tabelle wird durchlaufen: Für Begriff wird Schutzorgan_id ermittelt und Bauformbezeichnung
    Public Function FindSchutzorganCharakteristik(ByRef Charakteristik As String, ByRef ClassID As clsDef.enmClassID, _
                                                  ByRef Bauform As String) As Boolean

        For Each PC As clsProtectionCharacteristic In ProtectionCharacteristicList
            If PC.Characteristic = Charakteristik Then
                ClassID = PC.ClassId
                If ClassID <> clsDef.enmClassID.None Then
                    If Not String.IsNullOrEmpty(PC.CharacteristicINSTROM) Then
                        Charakteristik = PC.CharacteristicINSTROM
                    End If
                    Bauform = clsETNetz.GetGeraeteKennung(ClassID)
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return False
    End Function

    'Findet den zu importierenden Verbraucher
    Public Function FindVerbraucher(ByVal Identifier As String, ByVal Kennung As String, ByVal LeiterAnz As Integer, _
                                    ByVal VerbraucherListe As List(Of clsVerbraucherDB.stcVerbraucher2), ByRef VerbraucherId As Integer) As Boolean
        'Ermitteln der Verbraucher die Identifier passen und Anzahl Leiter passt
        Dim EquipmentList As New List(Of Integer) 'Liste aus VerbraucherID
        For Each EX As KeyValuePair(Of Integer, clsElectricalEquipment) In ElectricalEquipmentList
            If EX.Value.Identifier = Identifier Then
                If EX.Value.LeiterAnz = 0 OrElse EX.Value.LeiterAnz = LeiterAnz Then
                    If EX.Value.Import Then
                        EquipmentList.Insert(0, EX.Key)
                    Else
                        EquipmentList.Add(EX.Key)
                    End If
                End If
            End If
        Next

        'Eigentliche integration
        If EquipmentList.Count = 1 Then
            VerbraucherId = EquipmentList(0)
            Return True
        ElseIf EquipmentList.Count > 1 Then
            VerbraucherId = EquipmentList(0)
            For Each id As Integer In EquipmentList
                Dim Verbraucher = (From x As clsVerbraucherDB.stcVerbraucher2 In VerbraucherListe Where x.VerbraucherID = id Select x.Name).FirstOrDefault
                ' InStr > 0 means the consumer's name occurs inside Kennung. The first candidate
                ' in list order whose name matches wins.
                If Not String.IsNullOrEmpty(Verbraucher) AndAlso InStr(Kennung, Verbraucher) > 0 Then
                    VerbraucherId = id
                    Exit For
                End If
            Next
            Return True

        Else
            ' On False, VerbraucherId keeps the value the caller passed in.
            Return False
        End If
    End Function

#End Region
#Region "Objekt Get"
    ''' <summary>
    ''' Uses the first exported entry with the object's ClassID. For FI and LSFI classes, Typ must
    ''' equal the object's Param_Typ unless the entry's Typ is empty. For other classes, an entry
    ''' with an empty Bauform matches any object. Otherwise the object must be a clsSicherung whose
    ''' Param_Bauform is equal or empty. With no match, the default designation is used.
    ''' </summary>
    Public Function GetSchutzorganIdentifier(ByVal Objekt As clsObjekt) As String
        For Each PS As clsProtectionIdentifier In ProtectionIdentifierList
            If PS.ClassId = Objekt.ClassID AndAlso PS.Export Then
                If Objekt.ClassID = clsDef.enmClassID.Sicherung_FI OrElse Objekt.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                    ' The cast requires FI and LSFI objects to be clsSicherung instances.
                    If DirectCast(Objekt, clsSicherung).Param_Typ <> PS.Typ AndAlso Not String.IsNullOrEmpty(PS.Typ) Then
                        Continue For
                    End If
                    Return PS.Identifier

                Else 'Sicherung
                    If String.IsNullOrEmpty(PS.Bauform) Then Return PS.Identifier
                    If TypeOf Objekt Is clsSicherung Then
                        If DirectCast(Objekt, clsSicherung).Param_Bauform = PS.Bauform OrElse String.IsNullOrEmpty(DirectCast(Objekt, clsSicherung).Param_Bauform) Then
                            Return PS.Identifier
                        End If
                    End If
                End If
            End If
        Next

        'Ermittlung nach Standard
        Dim erg As String = clsETNetz.GetGeraeteKennung(Objekt.ClassID)
        ' "?" from the default lookup means there is no designation, so export gets an empty
        ' string instead.
        If erg = "?" Then Return ""
        Return erg

    End Function

    ''' <summary>
    ''' Looks up by the consumer's ID key. An unknown ID gives "" rather than Nothing.
    ''' </summary>
    Public Function GetVerbraucherIdentifier(ByVal Verbraucher As clsVerbraucher) As String
        If ElectricalEquipmentList.ContainsKey(Verbraucher.Param_VerbraucherID) Then
            Return ElectricalEquipmentList(Verbraucher.Param_VerbraucherID).Identifier
        End If
        Return ""
    End Function
#End Region
#Region "TClasses"

    ''' <summary>
    ''' ClassId is not stored; it is computed from GeraeteKennung on every read.
    ''' </summary>
    Private Class clsProtectionIdentifier
        Public Property GeraeteKennung As String
        Public Property Identifier As String
        Public Property Bauform As String
        Public Property Export As Boolean
        Public Property Typ As String
        Public ReadOnly Property ClassId As clsDef.enmClassID
            Get
                Return clsETNetz.GetClassID_from_GK(GeraeteKennung)
            End Get
        End Property
    End Class

    Private Class clsProtectionCharacteristic
        Public Property GeraeteKennung As String
        Public Property Characteristic As String
        Public Property CharacteristicINSTROM As String
        Public Property Export As Boolean
        Public ReadOnly Property ClassId As clsDef.enmClassID
            Get
                Return clsETNetz.GetClassID_from_GK(GeraeteKennung)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A LeiterAnz of 0 acts as a wildcard in FindVerbraucher.
    ''' </summary>
    Private Class clsElectricalEquipment
        Public Property Identifier As String
        Public Property Import As Boolean
        Public Property LeiterAnz As Integer
    End Class
#End Region

End Class
