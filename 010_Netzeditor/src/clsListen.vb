' Builds the tables that list an electrical network: energy-supplier meters, the consumer
' installation, branches, cables, selectivity, consumers, calculation and check results, and bills
' of material. Each public list function resets a Shared accumulator field and calls
' clsNetz.StartRecursion with a private callback that receives each object and its level. It then
' returns the filled list through a ByRef parameter together with a True/False result. The
' callbacks filter by object type and, when a Druckbereich is given, by whether the object lies in
' its rectangle. They wrap each hit in one of the nested entry classes, whose properties read
' their column texts from the referenced network objects each time they are asked. Because the
' accumulators are Shared, two list builds must not overlap, and Anlagenliste nests several walks
' in a fixed order.
Imports System.Collections.ObjectModel
Imports SyviNor
Imports InstromKernel

Public Class clsListen

#Region "Konstanten"

    ''' <summary>
    ''' Used twice: as the third argument of every StartRecursion call, and as the per-level
    ''' multiplier in StrDup when group titles are indented. At 0, StrDup returns an empty string,
    ''' so titles carry no leading spaces. With a value of 2, a level-3 entry would get 6 spaces
    ''' before "3. ".
    ''' </summary>
    Private Const csEbeneEinrueckung = 0

#End Region 'Konstanten

#Region "Lokale Variablen"

    ''' <summary>
    ''' Each Shared field below is the accumulator for one callback. The public function that owns
    ''' it assigns a new instance before the walk and hands that same instance to the caller by
    ''' ByRef. A later call replaces the field but does not touch a list a caller already holds.
    ''' </summary>
    Private Shared _EVUZaehler As ObservableCollection(Of stcEVUZaehler)
    Private Shared _VerbraucherListe As List(Of stcVerbraucherInst)
    ''' <summary>
    ''' Sum of the per-consumer kVA values, each rounded to one decimal before it is added, so it
    ''' equals the sum of the Leistung_kVA column.
    ''' </summary>
    Private Shared _VerbraucherLeistungTotal As Double
    Private Shared _Zweigliste As List(Of GroupableEntry)
    ''' <summary>
    ''' Whole-network bill of material built by Gesamtliste; entries with the same ClassID,
    ''' Bezeichnung and Daten are merged by adding their quantities.
    ''' </summary>
    Private Shared _Gesamtliste As List(Of clsStueckListeEintrag)
    ''' <summary>
    ''' Main-fuse objects collected by Anlagenliste's first walk; they become the top-level groups
    ''' of the equipment list.
    ''' </summary>
    Private Shared _HAK_Liste As List(Of clsSicherung)
    ''' <summary>
    ''' Meters below the current main fuse; Anlagenliste re-creates this list for each fuse before
    ''' walking.
    ''' </summary>
    Private Shared _Zaehler_Liste As List(Of clsZaehler)
    ''' <summary>
    ''' Bill of material of one meter's branch; Anlagenliste re-creates it per meter and hands that
    ''' instance to the new clsAnlage, so it must not be reused afterwards.
    ''' </summary>
    Private Shared _Eintrag_Liste As List(Of clsStueckListeEintrag)
    Private Shared _Leitungenliste As List(Of GroupableEntry)
    Private Shared _SelektivitaetListe As List(Of GroupableEntry)
    Private Shared _VerbrListe As List(Of GroupableEntry)
    Private Shared _ListeBerechnungen As List(Of GroupableEntry)
    Private Shared _ListePruefungen As List(Of GroupableEntry)

#End Region 'Lokale Variablen

#Region "Structures"
    ''' <summary>
    ''' Structur für die EVU_Zähler
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure stcEVUZaehler
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Must be set before any property is read, because every getter dereferences it;
        ''' SucheEVUZaehler sets it right after creating the structure.
        ''' </summary>
        Public Zaehler As clsZaehler
        ''' <summary>
        ''' 1-phasig (einpoliger Zähler) / 3-phasig (dreipoliger Zähler) / 3Phu3p (3-poliger Zähler mit 3 Phasen aber kein N) / 4-leitrig-direkt (4-poliger Zähler) / 4-leitrig-mit-U
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Typ() As Short
            Get
                ' Reads the meter's type code live, so the value follows later changes to the
                ' meter parameters.
                Return Zaehler.Param_Typ
            End Get
        End Property
        ''' <summary>
        ''' Übersetzungsverhältnis
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Uebersetzung() As String
            Get
                Return Zaehler.Param_Uebersetzung
            End Get
        End Property
        ''' <summary>
        ''' Name des Zweiges
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Zaehlerzweig() As Object
            Get
                ' Typed Object but returns the meter's Param_Name, which the summary calls the
                ' branch name.
                Return Zaehler.Param_Name
            End Get
        End Property
        ''' <summary>
        ''' Angaben zur Sicherung im Zählerzweig
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Sicherung() As String
            Get
                ' Looks up the protective device in the meter's branch; when there is none, the
                ' column shows an empty string instead of a rated current.
                Dim sch As clsDef.ISchutzorgan = Zaehler.Schutzorgan_im_Zweig()
                If Not sch Is Nothing Then
                    ' CStr of the device's rated current, for example a rated current of 63 gives
                    ' "63".
                    Return CStr(sch.SchutzorganNennstrom)
                Else
                    Return ""
                End If
            End Get
        End Property
        ''' <summary>
        ''' L1 im Zweig vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property L1() As Boolean
            Get
                ' Phase flags come from the wiring of the meter's branch (Zaehler.Zweig), not from
                ' the meter itself.
                Return Zaehler.Zweig.Verschaltung.L1
            End Get
        End Property
        ''' <summary>
        ''' L2 im Zweig vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property L2() As Boolean
            Get
                Return Zaehler.Zweig.Verschaltung.L2
            End Get
        End Property
        ''' <summary>
        ''' L3 im Zweig vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property L3() As Boolean
            Get
                Return Zaehler.Zweig.Verschaltung.L3
            End Get
        End Property

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    End Structure

#End Region 'Structures

#Region "Listen"

    ''' <summary>
    ''' StartRecursion callback: only clsZaehler objects whose IstEVUZaehler is set are added, and
    ''' no print-area filter applies. It never sets abbrechen and always returns True.
    ''' </summary>
    Private Shared Function SucheEVUZaehler(ByVal Objekt As clsObjekt, _
                                      ByVal Level As Short, _
                                      ByVal param As Object, _
                                      ByRef abbrechen As Boolean) As Boolean

        Dim Eintrag As stcEVUZaehler

        If TypeOf Objekt Is clsZaehler Then
            If DirectCast(Objekt, clsZaehler).IstEVUZaehler Then
                ' The structure is a value type, so Add stores a copy, but the copy's Zaehler
                ' field still refers to the same meter object.
                Eintrag = New stcEVUZaehler
                Eintrag.Zaehler = DirectCast(Objekt, clsZaehler)
                _EVUZaehler.Add(Eintrag)
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Liste aller EVU-Zähler
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EVUZaehlerliste(ByVal Netz As clsNetz, _
                                           ByRef EVUZaehler As ObservableCollection(Of stcEVUZaehler)) As Boolean

        Try
            ' Fresh collection per call, so results of an earlier call never mix into this one.
            _EVUZaehler = New ObservableCollection(Of stcEVUZaehler)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf SucheEVUZaehler), _
                                   csEbeneEinrueckung, Nothing) Then
                ' The caller receives the Shared collection itself, not a copy.
                EVUZaehler = _EVUZaehler
                Return True
            End If

            ' When the walk reports failure, the caller gets Nothing rather than a partial list.
            EVUZaehler = Nothing
            Return False

        Catch ex As Exception
            ' On an exception the ByRef argument keeps whatever value the caller passed in; only
            ' the False result signals the failure.
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Eintrag eines Verbrauchers in der Verbraucherinstallation
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure stcVerbraucherInst
        ''' <summary>
        ''' Reference to the consumer; all properties read through it, so it must be set before use.
        ''' </summary>
        Public Verbraucher As clsVerbraucher
        ''' <summary>
        ''' Nummer
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Anzahl() As Short
            Get
                ' CShort raises an OverflowException when the device count lies outside the Short
                ' range.
                Return CShort(Verbraucher.Param_AnzahlGeraete)
            End Get
        End Property
        ''' <summary>
        ''' Bezeichnung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As String
            Get
                Return Verbraucher.ListenName
            End Get
        End Property
        ''' <summary>
        ''' Betriebsmittelkennzeichen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Betriebsmittelkennzeichen() As String
            Get
                Return Verbraucher.Param_BMK
            End Get
        End Property
        ''' <summary>
        ''' Leistung total
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Leistung_kVA() As Double
            Get
                ' Rated apparent power times device count, divided by 1000 and rounded to one
                ' decimal with Math.Round's default to-even rule. Example: SNenn 2300 and 3
                ' devices give 6900 / 1000 = 6.9.
                Return Math.Round(Verbraucher.SNenn * Verbraucher.Param_AnzahlGeraete / 1000, 1)
            End Get
        End Property
        ''' <summary>
        ''' L1 vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property L1() As Boolean
            Get
                Return Verbraucher.Verschaltung.L1
            End Get
        End Property
        ''' <summary>
        ''' L2 vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property L2() As Boolean
            Get
                Return Verbraucher.Verschaltung.L2
            End Get
        End Property
        ''' <summary>
        ''' L3 vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property L3() As Boolean
            Get
                Return Verbraucher.Verschaltung.L3
            End Get
        End Property
        ''' <summary>
        ''' Titelname
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TitelName() As String
            Get
                ' Same source as Name (ListenName); kept as a separate column property.
                Return Verbraucher.ListenName
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Callback that collects every clsVerbraucher with no print-area filter. It adds the same
    ''' rounded kVA value that Leistung_kVA shows, so the total matches the column sum.
    ''' </summary>
    Private Shared Function SucheVerbraucher(ByVal Objekt As clsObjekt, _
                                      ByVal Level As Short, _
                                      ByVal param As Object, _
                                      ByRef abbrechen As Boolean) As Boolean

        Dim Eintrag As stcVerbraucherInst

        If TypeOf Objekt Is clsVerbraucher Then
            Eintrag = New stcVerbraucherInst
            Eintrag.Verbraucher = DirectCast(Objekt, clsVerbraucher)
            With Eintrag.Verbraucher
                ' Rounding happens before summing: two consumers of 0.04 kVA each add 0.0 + 0.0 =
                ' 0.0, whereas rounding their sum 0.08 would give 0.1.
                _VerbraucherLeistungTotal += Math.Round(.SNenn * .Param_AnzahlGeraete / 1000, 1)
            End With
            _VerbraucherListe.Add(Eintrag)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Eintrag von Verbrauchern für die Verbraucherinstallation
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function VerbraucherInstallationsanzeige(ByVal Netz As clsNetz, _
                                                           ByRef Verbraucher As List(Of stcVerbraucherInst), _
                                                           ByRef LeistungTotal As Double) As Boolean

        Try
            ' List and total are reset together; without resetting the total, a second call would
            ' add onto the previous result.
            _VerbraucherListe = New List(Of stcVerbraucherInst)
            _VerbraucherLeistungTotal = 0

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf SucheVerbraucher), _
                                   csEbeneEinrueckung, Nothing) Then
                ' Both outputs are assigned only after a successful walk.
                Verbraucher = _VerbraucherListe
                LeistungTotal = _VerbraucherLeistungTotal
                Return True
            End If

            ' On failure only the list is cleared; LeistungTotal keeps the value the caller passed
            ' in.
            Verbraucher = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Shared Function ZweiglisteObjekt(ByVal Objekt As clsObjekt, _
                                             ByVal Level As Short, _
                                             ByVal param As Object, _
                                             ByRef abbrechen As Boolean) As Boolean

        ' DirectCast of Nothing yields Nothing, so a call without a print area reaches here with
        ' Druckber = Nothing.
        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        If TypeOf Objekt Is clsZweig Then
            ' OrElse short-circuits, so ImRect is only called when a print area exists; with no
            ' area every branch is taken.
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                ' The recursion level becomes the entry's Ebene, which is shown as the number in
                ' front of the branch name.
                _Zweigliste.Add(New clsZweigliste(DirectCast(Objekt, clsZweig), Level))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Liste mit allen Zweigen ihrer Ebene nach
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Zweigliste(ByVal Netz As clsNetz, _
                                      ByVal Druckbereich As Druckbereich, _
                                      ByRef Liste As List(Of GroupableEntry)) As Boolean

        Try
            ' Reset before the walk so each call starts with an empty list.
            _Zweigliste = New List(Of GroupableEntry)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf ZweiglisteObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                Liste = _Zweigliste
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Shared Function GesamtlisteObjekt(ByVal Objekt As clsObjekt, _
                                              ByVal Level As Short, _
                                              ByVal param As Object, _
                                              ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        ' Only objects flagged as branch objects contribute to the bill of material.
        If Objekt.IstZweigObjekt Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                Dim bez As String = Nothing
                Dim dat As String = Nothing
                Dim menge As Double
                ' Objects that deliver no bill-of-material data (the call returns False) are left
                ' out. When it returns True, bez, dat and menge hold that object's description,
                ' data and quantity.
                If Objekt.StuecklisteDaten_mit_Menge(bez, dat, menge) Then
                    'allenfalls im Werte aufsummieren
                    For Each SteLi As clsStueckListeEintrag In _Gesamtliste
                        ' Entries merge only when Daten, Bezeichnung and ClassID all match.
                        ' Example: two motors with Bezeichnung "Motor" and Daten "30 kW" and
                        ' quantities 1 and 2 become one entry with AnzahlMenge 3.
                        If SteLi.Daten = dat AndAlso _
                           SteLi.Bezeichnung = bez AndAlso _
                           SteLi.ClassID = Objekt.ClassID Then
                            SteLi.AnzahlMenge += menge
                            ' Leaves the callback after merging so no second entry is added; True
                            ' keeps the walk going.
                            Return True
                        End If
                    Next
                    'noch nicht enthalten -> neue Liste aufnehmen
                    _Gesamtliste.Add(New clsStueckListeEintrag(Objekt.ClassID, bez, dat, menge))
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Gesamtstückliste als Summe der Einzel-Stücklisten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Gesamtliste(ByVal Netz As clsNetz, _
                                       ByVal Druckbereich As Druckbereich, _
                                       ByRef Liste As List(Of clsStueckListeEintrag)) As Boolean

        Try
            _Gesamtliste = New List(Of clsStueckListeEintrag)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf GesamtlisteObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                ' Sorted by ClassID and then Daten only after a successful walk; on failure the
                ' caller gets Nothing.
                _Gesamtliste.Sort(New CompareByClassID_Daten)
                Liste = _Gesamtliste
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same merge logic as GesamtlisteObjekt, but it writes into _Eintrag_Liste. Anlagenliste uses
    ''' it to build one meter's bill from that meter's branch.
    ''' </summary>
    Private Shared Function EintraglisteObjekt(ByVal Objekt As clsObjekt, _
                                               ByVal Level As Short, _
                                               ByVal param As Object, _
                                               ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        If Objekt.IstZweigObjekt Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                Dim bez As String = Nothing
                Dim dat As String = Nothing
                Dim menge As Double
                If Objekt.StuecklisteDaten_mit_Menge(bez, dat, menge) Then
                    'allenfalls im Werte aufsummieren
                    For Each SteLi As clsStueckListeEintrag In _Eintrag_Liste
                        If SteLi.Daten = dat AndAlso _
                           SteLi.Bezeichnung = bez AndAlso _
                           SteLi.ClassID = Objekt.ClassID Then
                            ' Example: cable lengths 12.5 and 7.5 with equal key give one entry of
                            ' 20.
                            SteLi.AnzahlMenge += menge
                            Return True
                        End If
                    Next
                    'noch nicht enthalten -> neue Liste aufnehmen
                    _Eintrag_Liste.Add(New clsStueckListeEintrag(Objekt.ClassID, bez, dat, menge))
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Collects main fuses by ClassID; the DirectCast assumes every object with that ClassID is a
    ''' clsSicherung.
    ''' </summary>
    Private Shared Function OrtlisteObjekt(ByVal Objekt As clsObjekt, _
                                           ByVal Level As Short, _
                                           ByVal param As Object, _
                                           ByRef abbrechen As Boolean) As Boolean

        If Objekt.ClassID = clsDef.enmClassID.Sicherung_HAK Then
            _HAK_Liste.Add(DirectCast(Objekt, clsSicherung))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Collects every meter by ClassID, whether or not it is an energy-supplier meter.
    ''' </summary>
    Private Shared Function ZaehlerlisteObjekt(ByVal Objekt As clsObjekt, _
                                               ByVal Level As Short, _
                                               ByVal param As Object, _
                                               ByRef abbrechen As Boolean) As Boolean

        If Objekt.ClassID = clsDef.enmClassID.Zaehler Then
            _Zaehler_Liste.Add(DirectCast(Objekt, clsZaehler))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Anlagenliste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Anlagenliste(ByVal Netz As clsNetz, _
                                        ByVal Druckbereich As Druckbereich, _
                                        ByRef Liste As List(Of clsAnlage)) As Boolean

        Try
            ' Builds the equipment list in three nested walks. First all main fuses are collected.
            ' Then, for each fuse, the meters below its branch are collected. Finally each meter's
            ' branch is walked for its bill of material. The shared lists must be filled in
            ' exactly this order, because each inner walk re-creates the list it writes to.
            _HAK_Liste = New List(Of clsSicherung)

            ' The fuse walk passes Nothing as parameter, so fuses are collected regardless of the
            ' print area.
            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf OrtlisteObjekt), _
                                   csEbeneEinrueckung, Nothing) Then

                Dim Anlage As clsAnlage
                Dim ObjRoot As clsObjekt

                ' Filled in order: each fuse entry first, then the entries of the meters below it.
                Liste = New List(Of clsAnlage)

                'Testen auf Sicherungen
                If _HAK_Liste.Count = 0 Then
                    ' With no main fuse, a single Nothing placeholder makes the loop run once with
                    ' the network root as start, so meters are still listed.
                    _HAK_Liste.Add(Nothing)
                End If

                For Each Sic As clsSicherung In _HAK_Liste

                    'Erstempelung vornehmen
                    If Not Sic Is Nothing Then
                        ' The fuse entry's bill comes from ZweigStueckliste over the fuse's own
                        ' branch, without merging and without the print-area filter.
                        Anlage = New clsAnlage(Sic)
                        Anlage.StueckListe = ZweigStueckliste(Sic.Zweig)
                        Liste.Add(Anlage)

                        'Start-Objekt bezeichnen
                        ObjRoot = Sic.Zweig
                    Else
                        ' The placeholder case starts the meter search at the root and adds no
                        ' fuse entry.
                        ObjRoot = Netz.ObjectRoot
                    End If

                    'Liste der Zähler
                    _Zaehler_Liste = New List(Of clsZaehler)
                    ' The result of this walk is ignored; whatever was collected before a failure
                    ' is still processed.
                    Netz.StartRecursion(ObjRoot, _
                                        New clsNetz.ObjektFkt(AddressOf ZaehlerlisteObjekt), _
                                        csEbeneEinrueckung, Nothing)

                    'Einträge der Verbraucher
                    For Each Eintrag As clsZaehler In _Zaehler_Liste
                        'Liste der Einträge
                        _Eintrag_Liste = New List(Of clsStueckListeEintrag)
                        ' Walks from the meter's branch with the print area, so only objects
                        ' inside the area appear in the meter's bill.
                        Call Netz.StartRecursion(Eintrag.Zweig, _
                                                 New clsNetz.ObjektFkt(AddressOf EintraglisteObjekt), _
                                                 csEbeneEinrueckung, Druckbereich)
                        ' Same ClassID/Daten order as the whole-network bill.
                        _Eintrag_Liste.Sort(New CompareByClassID_Daten)
                        Anlage = New clsAnlage(Eintrag)
                        ' The new entry takes ownership of this list instance; the next iteration
                        ' assigns a new list to the field instead of clearing this one.
                        Anlage.StueckListe = _Eintrag_Liste
                        Liste.Add(Anlage)
                    Next

                Next
                ' Returns True even if an inner walk failed; only the first walk decides the
                ' result.
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Liste = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Lists a branch's cable and the objects inside it in their stored order. Unlike the walk
    ''' callbacks, it neither merges equal entries nor sorts.
    ''' </summary>
    Private Shared Function ZweigStueckliste(ByVal Zweig As clsZweig) As List(Of clsStueckListeEintrag)

        Dim Liste As New List(Of clsStueckListeEintrag)
        Dim bez As String = Nothing
        Dim dat As String = Nothing
        Dim menge As Double
        Dim ObjInZw As clsObjekt

        'Leitung
        If Zweig.Leitung.StuecklisteDaten_mit_Menge(bez, dat, menge) Then
            ' The cable entry gets ClassID Leitung explicitly, which makes the Menge property
            ' format its quantity in metres.
            Liste.Add(New clsStueckListeEintrag(clsDef.enmClassID.Leitung, bez, dat, menge))
        End If

        'Objekte im Zweig
        For i As Short = 1 To CShort(Zweig.AnzahlObjekte - 1)
            ' Indices run from 1 to AnzahlObjekte - 1, so index 0 is not visited. With
            ' AnzahlObjekte = 3, Zweig(1) and Zweig(2) are read; with 1 or less the loop body does
            ' not run.
            ObjInZw = Zweig(i)
            ' bez, dat and menge are reused across iterations; an entry is only added when this
            ' call returns True.
            If ObjInZw.StuecklisteDaten_mit_Menge(bez, dat, menge) Then
                Liste.Add(New clsStueckListeEintrag(ObjInZw.ClassID, bez, dat, menge))
            End If
            ObjInZw = Nothing
        Next i

        Return Liste

    End Function

    ''' <summary>
    ''' Liste der Zusatzanlagen beiTeilprojekten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ListeSonstiges(ByVal Projekt As clsProjekt, _
                                          ByRef Liste As List(Of clsAnlage)) As Boolean

        Try
            ' Starts as an empty collection, so SteLi is non-Nothing even when GetStueckliste is
            ' skipped.
            Dim SteLi As New ObservableCollection(Of ManuelleStueckliste)
            ' Manually entered items are only loaded for a project whose equipment has a positive
            ' AnlagenID.
            If Projekt.Anlage.AnlagenID > 0 Then
                Call Projekt.GetStueckliste(SteLi)
            End If

            ' Assigned before the empty check, so a False result from here still leaves the caller
            ' with an empty list, not Nothing.
            Liste = New List(Of clsAnlage)

            If SteLi Is Nothing OrElse SteLi.Count = 0 Then
                Return False
            End If

            If SteLi.Count > 0 Then

                ' The first item opens the first group, so there is no empty group before it.
                Dim Ort As String = SteLi(0).Ort
                Dim Anlage As String = SteLi(0).Anlage
                Dim NeueAnlage As clsAnlage = New clsAnlage(Ort, Anlage)

                Liste.Add(NeueAnlage)
                NeueAnlage.StueckListe = New List(Of clsStueckListeEintrag)

                For Each sl As ManuelleStueckliste In SteLi
                    ' A new group starts whenever Ort or Anlage differ from the previous item.
                    ' Grouping relies on the input order: items A, B, A produce three groups, two
                    ' of them named A.
                    If sl.Ort <> Ort OrElse sl.Anlage <> Anlage Then
                        Ort = sl.Ort
                        Anlage = sl.Anlage
                        NeueAnlage = New clsAnlage(Ort, Anlage)
                        Liste.Add(NeueAnlage)
                        NeueAnlage.StueckListe = New List(Of clsStueckListeEintrag)
                    End If
                    ' Uses the text-quantity constructor: ClassID stays unbekannt and the quantity
                    ' is shown exactly as entered.
                    NeueAnlage.StueckListe.Add(New clsStueckListeEintrag(sl.Bezeichnung, sl.Daten, sl.Menge))
                Next

            End If

            Return True

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Liste = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same type and print-area filter as ZweiglisteObjekt, but it builds cable rows.
    ''' </summary>
    Private Shared Function LeitungenlisteObjekt(ByVal Objekt As clsObjekt, _
                                                 ByVal Level As Short, _
                                                 ByVal param As Object, _
                                                 ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        If TypeOf Objekt Is clsZweig Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                _Leitungenliste.Add(New clsLeitungenliste(DirectCast(Objekt, clsZweig), Level))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Leitungenliste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Leitungenliste(ByVal Netz As clsNetz, _
                                          ByVal Druckbereich As Druckbereich, _
                                          ByRef Liste As List(Of GroupableEntry)) As Boolean

        Try
            _Leitungenliste = New List(Of GroupableEntry)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf LeitungenlisteObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                Liste = _Leitungenliste
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Shared Function SelektivitaetObjekt(ByVal Objekt As clsObjekt, _
                                                ByVal Level As Short, _
                                                ByVal param As Object, _
                                                ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        ' Matches any object that implements ISchutzorgan, whatever its class.
        If TypeOf Objekt Is clsDef.ISchutzorgan Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                ' Level becomes the entry's _Ebene.
                _SelektivitaetListe.Add(New clsSelektivitaetListe(Objekt, Level))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Selektivitätsliste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SelektivitaetListe(ByVal Netz As clsNetz, _
                                              ByVal Druckbereich As Druckbereich, _
                                              ByRef Liste As List(Of GroupableEntry)) As Boolean

        Try
            _SelektivitaetListe = New List(Of GroupableEntry)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf SelektivitaetObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                Liste = _SelektivitaetListe
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Shared Function VerbraucherObjekt(ByVal Objekt As clsObjekt, _
                                              ByVal Level As Short, _
                                              ByVal param As Object, _
                                              ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        ' Only consumers; the row's node is resolved in the clsVerbraucherListe constructor.
        If TypeOf Objekt Is clsVerbraucher Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                _VerbrListe.Add(New clsVerbraucherListe(DirectCast(Objekt, clsVerbraucher), Level))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Verbraucherliste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function VerbraucherListe(ByVal Netz As clsNetz, _
                                            ByVal Druckbereich As Druckbereich, _
                                            ByRef Liste As List(Of GroupableEntry)) As Boolean

        Try
            _VerbrListe = New List(Of GroupableEntry)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf VerbraucherObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                Liste = _VerbrListe
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Shared Function BerechnungenObjekt(ByVal Objekt As clsObjekt, _
                                               ByVal Level As Short, _
                                               ByVal param As Object, _
                                               ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        ' Both distributions and consumers appear; clsEintragBerechnungen decides at construction
        ' which one supplies the values.
        If TypeOf Objekt Is clsVerteilung OrElse TypeOf Objekt Is clsVerbraucher Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                _ListeBerechnungen.Add(New clsEintragBerechnungen(Objekt, Level))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Liste der Berechnungsresultate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ListeBerechnungen(ByVal Netz As clsNetz, _
                                             ByVal Druckbereich As Druckbereich, _
                                             ByRef Liste As List(Of GroupableEntry)) As Boolean

        Try

            _ListeBerechnungen = New List(Of GroupableEntry)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf BerechnungenObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                Liste = _ListeBerechnungen
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Shared Function PruefungsObjekt(ByVal Objekt As clsObjekt, _
                                            ByVal Level As Short, _
                                            ByVal param As Object, _
                                            ByRef abbrechen As Boolean) As Boolean

        Dim Druckber As Druckbereich = DirectCast(param, Druckbereich)

        ' Only distributions are listed; each row reads the check results stored on that node.
        If TypeOf Objekt Is clsVerteilung Then
            If Druckber Is Nothing OrElse Objekt.ImRect(Druckber.Rect) Then
                _ListePruefungen.Add(New clsEintragPruefung(DirectCast(Objekt, clsVerteilung), Level))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Liste der Prüfungsresultate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ListePruefung(ByVal Netz As clsNetz, _
                                         ByVal Druckbereich As Druckbereich, _
                                         ByRef Liste As List(Of GroupableEntry)) As Boolean

        Try

            _ListePruefungen = New List(Of GroupableEntry)

            If Netz.StartRecursion(Netz.ObjectRoot, _
                                   New clsNetz.ObjektFkt(AddressOf PruefungsObjekt), _
                                   csEbeneEinrueckung, Druckbereich) Then
                Liste = _ListePruefungen
                Return True
            End If

            Liste = Nothing
            Return False

        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

#End Region 'Listen

#Region "Instanzen"

    ''' <summary>
    ''' Allgemeiner Listeneintrag (wird bisher nicht benützt)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsListenEintrag

        Private _Typ As String
        Private _Daten As String

        ''' <summary>
        ''' Stores both texts unchanged; the class offers no way to change them later.
        ''' </summary>
        Sub New(ByVal Typ As String, ByVal Daten As String)
            _Typ = Typ
            _Daten = Daten
        End Sub

        Public ReadOnly Property Typ() As String
            Get
                Return _Typ
            End Get
        End Property

        Public ReadOnly Property Daten() As String
            Get
                Return _Daten
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Eintrag in die Zweigliste
    ''' </summary>
    ''' <remarks>
    ''' Enthält: Relative Position im Zweigbaum, Ortsbezeichnung der Anlage</remarks>
    Public Class clsZweigliste

        Inherits GroupableEntry

        Private _Ebene As Short
        Private _Zweig As clsZweig

        ''' <summary>
        ''' Einen Eintrag enstsprechend Zweig und relativer Ebene anfügen
        ''' </summary>
        ''' <param name="Zweig"></param>
        ''' <param name="Ebene"></param>
        ''' <remarks></remarks>
        Sub New(ByVal Zweig As clsZweig, ByVal Ebene As Short)
            ' The branch is stored even when it is Nothing, but Ort_Anlage dereferences it, so a
            ' Nothing branch only works as long as no name is read.
            _Zweig = Zweig
            _Ebene = Ebene
            If Not Zweig Is Nothing Then
                ' Group id follows the branch id, which keeps rows of the same branch in one
                ' group.
                GruppenID = Zweig.ID
            End If
        End Sub

        ''' <summary>
        ''' Relative Ebene in Bezug auf den Projekt-Stammzweig
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ebene() As Short
            Get
                Return _Ebene
            End Get
        End Property

        ''' <summary>
        ''' Bezeichnung der Gruppe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Property GruppenBezeichnung() As String

            Get
                ' Group title is computed each time; the empty setter discards any assigned value.
                Return Ebene_Ort_Anlage
            End Get

            Set(ByVal value As String)
            End Set

        End Property

        ''' <summary>
        ''' Relative Ebene der Projekt-Stammzweig
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ebene_Ort_Anlage() As String
            Get
                ' Example: Ebene 2 and ListenName "UV1" give "2. UV1"; with the indentation
                ' constant at 0 there is no leading space.
                Return StrDup(csEbeneEinrueckung * Ebene, " ") & Ebene.ToString & ". " & _
                    Ort_Anlage
            End Get
        End Property

        ''' <summary>
        ''' Ortsbezeichnung des Zweiges
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ort_Anlage() As String
            Get
                Return _Zweig.ListenName
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Orders bill-of-material entries for display: by ClassID first, then by Daten.
    ''' </summary>
    Private Class CompareByClassID_Daten
        Implements IComparer(Of clsListen.clsStueckListeEintrag)
        Public Function Compare(ByVal x As clsStueckListeEintrag, _
                                ByVal y As clsStueckListeEintrag) As Integer Implements System.Collections.Generic.IComparer(Of clsStueckListeEintrag).Compare
            If x.ClassID < y.ClassID Then Return -1
            If x.ClassID > y.ClassID Then Return 1
            ' Daten is compared with VB string operators, which follow the project's Option
            ' Compare setting. Bezeichnung is not part of the key, so entries differing only there
            ' compare equal, and List.Sort does not keep their original order.
            Return If(x.Daten < y.Daten, -1, If(x.Daten > y.Daten, 1, 0))
        End Function
    End Class

    ''' <summary>
    ''' Stücklisteneintrag
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsStueckListeEintrag

        Inherits GroupableEntry

        Private _ClassID As clsDef.enmClassID
        ''' <summary>
        ''' Filled by StuecklisteDaten_mit_Menge or by manual list items.
        ''' </summary>
        Private _Bezeichnung As String  'zB: "Motor" note: für Stückliste der Anlage
        Private _Daten As String        'zB: "30 kW" note: für Stückliste der Anlage
        ''' <summary>
        ''' Numeric quantity that the walk callbacks add up when they merge equal entries.
        ''' </summary>
        Private _AnzahlMenge As Double  'Anzahl Objekte / Mengenangabe
        ''' <summary>
        ''' Text quantity; only the manual-item constructor sets it, and when it is non-empty it
        ''' takes precedence in Menge.
        ''' </summary>
        Private _Menge As String        'einheit-basierte Angabe

        ''' <summary>
        ''' The parameter names equal the field names, so Me. is needed to reach the fields; without
        ''' it the assignments would only change the parameters.
        ''' </summary>
        Sub New(ByVal _ClassID As clsDef.enmClassID, ByVal _Bezeichnung As String, _
                ByVal _Daten As String, ByVal _Menge As Double)
            Me._ClassID = _ClassID
            Me._Bezeichnung = _Bezeichnung
            Me._Daten = _Daten
            Me._AnzahlMenge = _Menge
        End Sub

        ''' <summary>
        ''' Manual items keep AnzahlMenge at 0 and carry their quantity as text instead.
        ''' </summary>
        Sub New(ByVal _Bezeichnung As String, ByVal _Daten As String, ByVal _Menge As String)
            Me._ClassID = clsDef.enmClassID.unbekannt
            Me._Bezeichnung = _Bezeichnung
            Me._Daten = _Daten
            Me._Menge = _Menge
        End Sub

        ''' <summary>
        ''' Bezeichnung in der Stückliste 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Bezeichnung() As String
            Get
                Return _Bezeichnung
            End Get
        End Property

        ''' <summary>
        ''' Daten dazu
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Daten() As String
            Get
                Return _Daten
            End Get
        End Property

        ''' <summary>
        ''' Klassen-ID des Objektes
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ClassID() As clsDef.enmClassID
            Get
                Return _ClassID
            End Get
        End Property

        ''' <summary>
        ''' Anzahl, folgt aus Summary
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property AnzahlMenge() As Double
            Get
                ' Callers read and increase this value when merging entries.
                Return _AnzahlMenge
            End Get

            Set(ByVal value As Double)
                _AnzahlMenge = value
            End Set

        End Property

        ''' <summary>
        ''' Menge, also die Mengen-Ausgabe (Leitungen: m)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Menge() As String
            Get
                ' The text quantity wins when present, e.g. a manual "12 m" is returned as is.
                ' Otherwise the numeric quantity is formatted.
                If String.IsNullOrEmpty(_Menge) Then
                    If _ClassID = clsDef.enmClassID.Leitung Then
                        ' Cable quantities are formatted as a length with unit m via
                        ' FormatEinheit.
                        Return SyviNor.clsTools.FormatEinheit(_AnzahlMenge, "m", "#0.0", " ", "m", 5, 0.00000000000000000001, 1)
                    Else
                        ' Other classes show nothing for NaN or 0 and plain CStr otherwise, so a
                        ' quantity of 3 shows as "3".
                        If Double.IsNaN(_AnzahlMenge) OrElse _AnzahlMenge = 0 Then
                            Return ""
                        Else
                            Return CStr(_AnzahlMenge)
                        End If
                    End If
                Else
                    Return _Menge
                End If

            End Get
        End Property

    End Class

    ''' <summary>
    ''' Eine Anlage mit ihrer Stückliste.
    ''' </summary>
    ''' <remarks>
    ''' Enthält: Ortsbezeichnung der Anlage, Anlagenbezeichnung, 
    ''' Stückliste, wo möglich die Anlage als Objekt</remarks>
    Public Class clsAnlage

        Inherits GroupableEntry

        Private _Objekt As clsObjekt
        Private _Ort As String
        Private _Anlage As String
        Private _Ebene As Short = 0
        ''' <summary>
        ''' Public field, not a property; callers set it after construction, and nothing here copies
        ''' the list.
        ''' </summary>
        Public StueckListe As List(Of clsStueckListeEintrag)    'hier als FELD!

        ''' <summary>
        ''' Used for main fuses and meters; Nothing gives GruppenID 0, otherwise the object's id is
        ''' used.
        ''' </summary>
        Sub New(ByVal Objekt As clsObjekt)
            _Objekt = Objekt
            If _Objekt Is Nothing Then
                Me.GruppenID = 0
            Else
                Me.GruppenID = _Objekt.ID
            End If
        End Sub

        ''' <summary>
        ''' Used for manual items; no object is stored, so Ort_Anlage builds the title from the two
        ''' texts.
        ''' </summary>
        Sub New(ByVal Ort As String, ByVal Anlage As String)
            _Ort = Ort
            _Anlage = Anlage
            If String.IsNullOrEmpty(Trim(Ort)) Then
                _Ebene = 2
            Else
                _Ebene = 1
            End If
        End Sub

        ''' <summary>
        ''' Tiefe im "Zweigbaum"
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ebene() As Short
            Get
                ' Main fuses and manual groups (no object) are level 1, and every other object, in
                ' practice a meter, is level 2. This yields the two-level fuse/meter layout of
                ' Anlagenliste.
                If _Objekt Is Nothing OrElse _Objekt.ClassID = clsDef.enmClassID.Sicherung_HAK Then
                    Return 1
                Else
                    Return 2
                End If
            End Get
        End Property

        ''' <summary>
        ''' Kopfzeilen-Text
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Property GruppenBezeichnung() As String

            Get
                ' Example: a meter on branch "Zähler 1" gives "2. Zähler 1", a fuse gives "1. "
                ' followed by its branch name.
                Return StrDup(csEbeneEinrueckung * Ebene, " ") & Ebene.ToString & ". " & _
                    Ort_Anlage
            End Get

            Set(ByVal value As String)
            End Set

        End Property

        ''' <summary>
        ''' Ortsbezeichnung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ort() As String
            Get
                Return _Ort
            End Get
        End Property

        ''' <summary>
        ''' Anlagenbezeichnung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Anlage() As String
            Get
                Return _Anlage
            End Get
        End Property

        ''' <summary>
        ''' Ortsbezeichnung und/oder Anlagenbezeichnung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ort_Anlage() As String
            Get
                ' Without an object the title comes from the texts: both empty gives the
                ' translated "Unbenannt" in brackets. Only Anlage gives Anlage, only Ort gives
                ' Ort, and both give for example "Halle 1 / Pumpe". Trim decides emptiness, but
                ' the untrimmed text is returned.
                If _Objekt Is Nothing Then
                    If String.IsNullOrEmpty(Trim(_Ort)) Then
                        If String.IsNullOrEmpty(Trim(_Anlage)) Then
                            Return "(" & Anwendung.Translate("Unbenannt") & ")"
                        Else
                            Return _Anlage
                        End If
                    Else
                        If String.IsNullOrEmpty(Trim(_Anlage)) Then
                            Return _Ort
                        Else
                            Return _Ort & " / " & _Anlage
                        End If
                    End If
                Else
                    ' For fuses and meters the name of their branch is shown; any other object
                    ' gets an empty title.
                    If _Objekt.ClassID = clsDef.enmClassID.Sicherung_HAK OrElse _Objekt.ClassID = clsDef.enmClassID.Zaehler Then
                        Return _Objekt.Zweig.ListenName
                    Else
                        Return ""
                    End If
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Element einer Leitungenliste
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsLeitungenliste

        Inherits GroupableEntry

        Private _Zweig As clsZweig
        Private _Knoten As clsVerteilung
        Private _Ebene As Short

        ''' <summary>
        ''' Stores the branch and its level, and resolves the node at the branch's first outgoing
        ''' connection once, so later column reads do not repeat the lookup.
        ''' </summary>
        Sub New(ByVal Zweig As clsZweig, ByVal Ebene As Short)
            _Zweig = Zweig
            _Ebene = Ebene
            Me.GruppenID = Zweig.ID
            ' When there is no node at that connection, _Knoten stays Nothing and the voltage-drop
            ' and current-limit columns show empty text.
            Zweig.Get_ConnectionOUT(_Knoten, 1)
        End Sub

        ''' <summary>
        ''' Text Knoten
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Knoten() As String
            Get
                ' Level number plus branch name, for example "3. UV2", without the indentation
                ' used in group titles.
                Return _Ebene.ToString & ". " & _Zweig.ListenName
            End Get
        End Property

        ''' <summary>
        ''' Text Leitung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Leitung() As String
            Get
                Return _Zweig.Leitung.DatenStueckliste
            End Get
        End Property

        ''' <summary>
        ''' Länge
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Laenge() As String
            Get
                With _Zweig.Leitung
                    ' Length 0 is shown as empty rather than "0 m".
                    If .Param_Laenge = 0 Then
                        Return ""
                    Else
                        Return SyviNor.clsTools.FormatEinheit(.Param_Laenge, "m", "", " ", "m", 5, 0.00000000000000000001, 1)
                    End If
                End With
            End Get
        End Property

        ''' <summary>
        ''' Schutzabgang
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Schutzeinrichtungen() As String
            Get
                Dim Prot As clsObjekt
                ' Walks the devices in the branch from index 1 and returns the first fuse, motor
                ' protector or circuit breaker with a non-empty type text. Other object types are
                ' skipped.
                For i As Short = 1 To CShort(_Zweig.AnzahlObjekte - 1)
                    Prot = _Zweig(i)
                    If Not Prot Is Nothing Then
                        Dim _typ_abgang As String = Nothing
                        If TypeOf Prot Is clsSicherung Then
                            _typ_abgang = DirectCast(Prot, clsSicherung).TypBezeichnungImAnlagenplan
                        ElseIf TypeOf Prot Is clsMotorschutz Then
                            _typ_abgang = DirectCast(Prot, clsMotorschutz).TypBezeichnungImAnlagenplan
                        ElseIf TypeOf Prot Is clsLeistungsschalter Then
                            _typ_abgang = DirectCast(Prot, clsLeistungsschalter).TypBezeichnungImAnlagenplan
                        Else
                            Continue For
                        End If
                        If Not String.IsNullOrEmpty(_typ_abgang) Then
                            ' Appends the pole count: a device typed "C16" with 3 poles yields
                            ' "C16 (3-polig)". The cast to VerteilerObjekt is needed to reach
                            ' Param_AnzahlPole.
                            _typ_abgang &= " (" & DirectCast(Prot, VerteilerObjekt).Param_AnzahlPole.ToString & "-polig)"
                            Return _typ_abgang
                        End If
                    End If
                Next
                ' Returns Nothing, not an empty string, when no matching device has a type text.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' BMK
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_BMK() As String
            Get
                Return _Zweig.BMK
            End Get
        End Property

        ''' <summary>
        ''' Temperatur
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_T() As String
            Get
                ' The ID value is printed with a "°C" suffix as is; it is not looked up or
                ' converted.
                Return CStr(_Zweig.Leitung.Param_TempUmgID) & "°C"
            End Get
        End Property

        ''' <summary>
        ''' Verlegeart
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Verlegeart() As String
            Get
                Return _Zweig.Leitung.Param_RefVAID
            End Get
        End Property

        ''' <summary>
        ''' Anzahl
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Anzahl() As String
            Get
                Return CStr(_Zweig.Leitung.Param_Anzahl)
            End Get
        End Property

        ''' <summary>
        ''' Anzahl Stromkreise
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_AnzahlStromkreise() As String
            Get
                Return CStr(_Zweig.Leitung.Param_AnzahlStromkreise)
            End Get
        End Property

        ''' <summary>
        ''' Stromangabe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Iz() As String
            Get
                With _Zweig.Leitung
                    ' Zero or negative permissible current shows as empty; otherwise three
                    ' significant digits with " A".
                    If .Param_Strom_zul <= 0 Then
                        Return ""
                    Else
                        Return SyviNor.clsTools.FormatSignifikant(.Param_Strom_zul, 3, 0.00000000000000000001) & " A"
                    End If
                End With
            End Get
        End Property

        ''' <summary>
        ''' Spannungsfall
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_U() As String
            Get
                If _Knoten Is Nothing Then
                    Return ""
                Else
                    With _Knoten.PruefenVerteilung
                        ' The voltage drop appears only when it is valid and the current limit is
                        ' non-zero. For example 1.5 is shown as "1.50 %".
                        If .SpannungsfallValid AndAlso .Strombegrenzung <> 0 Then
                            Return Format(.Spannungsfall, "0.00") & " %"
                        Else
                            Return ""
                        End If
                    End With
                End If
            End Get
        End Property

        ''' <summary>
        ''' Strombegrenzung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Is() As String
            Get
                If _Knoten Is Nothing Then
                    Return ""
                Else
                    With _Knoten.PruefenVerteilung
                        ' The current limit is shown only when positive, with three significant
                        ' digits.
                        If .Strombegrenzung > 0 Then
                            Return SyviNor.clsTools.FormatSignifikant(.Strombegrenzung, 3, 0.00000000000000000001) & " A"
                        Else
                            Return ""
                        End If
                    End With
                End If
            End Get
        End Property

        ''' <summary>
        ''' FehlerStatus
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Fehlerstatus() As String
            Get
                Return _Zweig.Leitung.FehlerstatusText
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Element einer Selektivitätsliste
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsSelektivitaetListe

        Inherits GroupableEntry

        Private _Objekt As clsObjekt
        Private _Ebene As Short

        Sub New(ByVal Objekt As clsObjekt, ByVal Ebene As Short)
            _Objekt = Objekt
            _Ebene = Ebene
            ' Group id is the protective device's id, so each device forms its own group.
            Me.GruppenID = Objekt.ID
        End Sub

        ''' <summary>
        ''' Zweig Abgang
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ZweigAbgang() As String
            Get
                Return _Objekt.Zweig.ListenName
            End Get
        End Property

        ''' <summary>
        ''' Typ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Typ() As String
            Get
                ' Type text is derived from the object's ClassID through clsETNetz, not from the
                ' device data.
                Return clsETNetz.ClassIDName(_Objekt.ClassID)
            End Get
        End Property

        ''' <summary>
        ''' Bezeichnung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Bezeichnung() As String
            Get
                Return DirectCast(_Objekt, clsDef.ISchutzorgan).Bezeichnung
            End Get
        End Property

        ''' <summary>
        ''' BMK
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BMK() As String
            Get
                Return DirectCast(_Objekt, VerteilerObjekt).BMK
            End Get
        End Property

        ''' <summary>
        ''' Zu welcher BMK
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BMK_zu() As String
            Get
                ' Reads the upstream device that selectivity is judged against and shows its BMK;
                ' "-" means there is none.
                Dim _realObjExtern As clsObjekt = CType(CType(_Objekt, clsDef.ISchutzorgan).SelektivitaetBezugsSchutzorgan, clsObjekt)
                If Not _realObjExtern Is Nothing Then
                    Return CType(_realObjExtern, VerteilerObjekt).BMK
                Else
                    Return "-"
                End If
            End Get
        End Property

        ''' <summary>
        ''' IkMax
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IkMax() As String
            Get
                Dim _ik As Double
                ' The maximum short-circuit current comes from the branch check for this device.
                ' The call must succeed and the value must be above 0, otherwise the cell stays
                ' empty.
                If _Objekt.Zweig.PruefenZweig.SelektivitaetKurzschlussstrom(DirectCast(_Objekt, clsDef.ISchutzorgan), _ik) _
                    AndAlso _ik > 0 Then
                    Return SyviNor.clsTools.FormatEinheit(_ik, "A", "", " ", "", 3, 0.00000000000000000001, 1)
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' IkMin
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IkMin() As String
            Get
                Dim _Knoten As clsVerteilung = Nothing
                ' The minimum short-circuit current is read from the node at the branch's first
                ' outgoing connection. Unlike IkMax, no zero test is made; an empty cell only
                ' means no node was found.
                If _Objekt.Zweig.Get_ConnectionOUT(_Knoten, 1) Then
                    Return SyviNor.clsTools.FormatEinheit(_Knoten.PruefenVerteilung.Kurzschlussstrom_min, "A", "", " ", "", 3, 0.00000000000000000001, 1)
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' Fehlerstatus
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Fehlerstatus() As String
            Get
                Return _Objekt.FehlerstatusText
            End Get
        End Property

        ''' <summary>
        ''' Selektivität vorhanden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Selektiv() As String
            Get
                Dim _realObjExtern As clsObjekt = CType(CType(_Objekt, clsDef.ISchutzorgan).SelektivitaetBezugsSchutzorgan, clsObjekt)
                If Not _realObjExtern Is Nothing Then
                    ' K1 and K2 both count as selective ("ja"), NichtSelektiv gives "nein", and
                    ' undefiniert or any other status gives "-". Without a reference device the
                    ' status is not consulted at all.
                    Select Case DirectCast(_Objekt, clsDef.ISchutzorgan).SelektivitaetStatus
                        Case clsDef.enmSelektivitaetStatus.NichtSelektiv : Return Anwendung.Translate("nein")
                        Case clsDef.enmSelektivitaetStatus.SelektivK1 : Return Anwendung.Translate("ja")
                        Case clsDef.enmSelektivitaetStatus.SelektivK2 : Return Anwendung.Translate("ja")
                        Case clsDef.enmSelektivitaetStatus.undefiniert : Return "-"
                    End Select
                End If
                Return "-"
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Element einer Verbraucherliste
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsVerbraucherListe

        Inherits GroupableEntry

        Private _Verbraucher As clsVerbraucher
        Private _Knoten As clsVerteilung
        Private _Ebene As Short

        Sub New(ByVal Verbraucher As clsVerbraucher, ByVal Ebene As Short)
            _Verbraucher = Verbraucher
            _Ebene = Ebene
            ' The node is the consumer's incoming connection. GruppenID is not assigned here, so
            ' the base class value stays in place.
            Verbraucher.Get_ConnectionIN(_Knoten)
        End Sub

        ''' <summary>
        ''' Text Knoten
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Knoten() As String
            Get
                ' Dereferences the node found in the constructor, so it needs a consumer with an
                ' incoming connection.
                Return _Knoten.ListenName
            End Get
        End Property

        ''' <summary>
        ''' Bezeichnung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Bezeichnung() As String
            Get
                Return _Verbraucher.ListenName
            End Get
        End Property

        ''' <summary>
        ''' Verbraucher
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Verbraucher() As String
            Get
                Return _Verbraucher.Param_Name
            End Get
        End Property

        ''' <summary>
        ''' Typ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Typ() As String
            Get
                Return _Verbraucher.Titel
            End Get
        End Property

        ''' <summary>
        ''' Anzahl
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Anzahl() As String
            Get
                Return CStr(_Verbraucher.Param_AnzahlGeraete)
            End Get
        End Property

        ''' <summary>
        ''' Einspeiseangaben
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Ein() As String
            Get
                Return _Verbraucher.AnAsText
            End Get
        End Property

        ''' <summary>
        ''' Parameter
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Parameter() As String
            Get
                Return _Verbraucher.PNennAsText
            End Get
        End Property

        ''' <summary>
        ''' Fehlerstatus
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Fehlerstatus() As String
            Get
                Return _Verbraucher.FehlerstatusText
            End Get
        End Property

        ''' <summary>
        ''' BMK
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_BMK() As String
            Get
                Return _Verbraucher.BMK
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Element einer TotalListe Berechnungen
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsEintragBerechnungen

        Inherits GroupableEntry

        Private _Ebene As Short
        Private _Verbraucher As clsVerbraucher
        Private _Knoten As clsVerteilung

        ''' <summary>
        ''' Accepts a distribution or a consumer. For a consumer, the incoming node is resolved as
        ''' well. Other object types leave both fields Nothing, and the Col properties then pass
        ''' Nothing on to clsETNetz.
        ''' </summary>
        Sub New(ByVal Objekt As clsObjekt, ByVal Ebene As Short)
            _Ebene = Ebene
            If TypeOf Objekt Is clsVerbraucher Then
                _Verbraucher = DirectCast(Objekt, clsVerbraucher)
                _Verbraucher.Get_ConnectionIN(_Knoten)
            ElseIf TypeOf Objekt Is clsVerteilung Then
                _Knoten = DirectCast(Objekt, clsVerteilung)
            End If
            If Not Objekt Is Nothing Then
                ' The group id follows the listed object, so a consumer forms its own group
                ' separate from its node.
                GruppenID = Objekt.ID
            End If
        End Sub

        ''' <summary>
        ''' Bezeichnung der Gruppe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Property GruppenBezeichnung() As String
            Get
                Return Col0_Ebene_Knoten
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>
        ''' Ebene des Eintrages
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ebene() As Short
            Get
                Return _Ebene
            End Get
        End Property

        ''' <summary>
        ''' Knoten in Spalte 0 (Betriebsmittelebene + 1)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col0_Knoten() As String
            Get
                ' Consumers show their own name; only distribution rows show the node name.
                If _Verbraucher Is Nothing Then
                    Return _Knoten.ListenName
                Else
                    Return _Verbraucher.ListenName
                End If
            End Get
        End Property

        ''' <summary>
        ''' Knoten in Spalte 0 (Ebene + Knoten)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col0_Ebene_Knoten() As String
            Get
                If Not _Verbraucher Is Nothing Then
                    ' Consumer rows get no level number and the indentation of the next level, so
                    ' they sit under their node. Example: node at level 2 gives "2. HV", its
                    ' consumer gives "Pumpe".
                    Return StrDup(csEbeneEinrueckung * (Ebene + 1), " ") & Col0_Knoten
                Else
                    Return StrDup(csEbeneEinrueckung * Ebene, " ") & Ebene.ToString & ". " & Col0_Knoten
                End If
            End Get
        End Property

        ''' <summary>
        ''' Anzahl Zeilen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property AnzahlZeilen() As Short
            Get
                ' Each entry is always printed on exactly one line.
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' U in Spalte 1
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col1_U() As String
            Get
                ' The consumer is preferred whenever present; the node is only used for
                ' distribution rows. The same choice applies to all result columns.
                If Not _Verbraucher Is Nothing Then
                    Return clsETNetz.GetUErgebnis(_Verbraucher, True)
                Else
                    Return clsETNetz.GetUErgebnis(_Knoten, True)
                End If
            End Get
        End Property

        ''' <summary>
        ''' I in Spalte 2
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col2_I() As String
            Get
                If Not _Verbraucher Is Nothing Then
                    Return clsETNetz.GetIErgebnis(_Verbraucher, True)
                Else
                    Return clsETNetz.GetIErgebnis(_Knoten, True)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Delta U in Spalte 3
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col3_DeltaU() As String
            Get
                If Not _Verbraucher Is Nothing Then
                    Return clsETNetz.GetDeltaUErgebnis(_Verbraucher)
                Else
                    Return clsETNetz.GetDeltaUErgebnis(_Knoten)
                End If
            End Get
        End Property

        ''' <summary>
        ''' P in Spalte 4
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col4_P() As String
            Get
                If Not _Verbraucher Is Nothing Then
                    Return clsETNetz.GetPErgebnis(_Verbraucher)
                Else
                    Return clsETNetz.GetPErgebnis(_Knoten)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Q in Spalte 5
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col5_Q() As String
            Get
                If Not _Verbraucher Is Nothing Then
                    Return clsETNetz.GetQErgebnis(_Verbraucher)
                Else
                    Return clsETNetz.GetQErgebnis(_Knoten)
                End If
            End Get
        End Property

        ''' <summary>
        ''' S in Spalte 6
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col6_S() As String
            Get
                If Not _Verbraucher Is Nothing Then
                    Return clsETNetz.GetSErgebnis(_Verbraucher)
                Else
                    Return clsETNetz.GetSErgebnis(_Knoten)
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Element einer TotalListe Prüfungen
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsEintragPruefung

        Inherits GroupableEntry

        Private _Ebene As Short
        Private _Knoten As clsVerteilung
        Private _Zweig As clsZweig

        Sub New(ByVal Knoten As clsVerteilung, ByVal Ebene As Short)
            _Knoten = Knoten
            _Ebene = Ebene
            Dim Zw As clsObjekt = Nothing
            ' The incoming connection is kept only when it is a branch; otherwise _Zweig stays
            ' Nothing and the error status column is empty.
            Knoten.Get_ConnectionIN(Zw)
            If TypeOf Zw Is clsZweig Then _Zweig = DirectCast(Zw, clsZweig)
            ' Group id is the node's id.
            GruppenID = Knoten.ID
        End Sub

        ''' <summary>
        ''' Bezeichnung der Gruppe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Property GruppenBezeichnung() As String
            Get
                Return Col0_Ebene_Knoten
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>
        ''' Ebene des Eintrages
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Ebene() As Short
            Get
                Return _Ebene
            End Get
        End Property

        ''' <summary>
        ''' Knoten in Spalte 0
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col0_Knoten() As String
            Get
                Return _Knoten.ListenName
            End Get
        End Property

        ''' <summary>
        ''' Knoten in Spalte 0
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col0_Ebene_Knoten() As String
            Get
                ' Example: level 1 and node "HV" give "1. HV".
                Return StrDup(csEbeneEinrueckung * Ebene, " ") & Ebene.ToString & ". " & Col0_Knoten
            End Get
        End Property

        ''' <summary>
        ''' Delta U in Spalte 1
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col1_DeltaU() As String
            Get
                If _Knoten Is Nothing Then
                    Return ""
                Else
                    ' The voltage drop is shown only when the node's voltage drop is valid and its
                    ' current limit is positive, formatted with two decimals and " %".
                    With _Knoten.PruefenVerteilung
                        'note: Spannungsfall muss <Knoten> gerechnet worden sein
                        If .SpannungsfallValid AndAlso .Strombegrenzung > 0 Then
                            Return Format(.Spannungsfall, "0.00") & " %"
                        Else
                            Return ""
                        End If
                    End With
                End If
            End Get
        End Property

        ''' <summary>
        ''' Is in Spalte 3
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col2_Is() As String
            Get
                If _Knoten Is Nothing Then
                    Return ""
                Else
                    With _Knoten.PruefenVerteilung
                        If .Strombegrenzung > 0 Then
                            ' Positive current limits are formatted via FormatEinheit with unit A
                            ' and pattern "0.0"; zero or less stays empty.
                            Return SyviNor.clsTools.FormatEinheit(.Strombegrenzung, "A", "0.0", " ", "", 5, 0.00000000000000000001, 1)
                        Else
                            Return ""
                        End If
                    End With
                End If
            End Get
        End Property

        ''' <summary>
        ''' Ik min in Spalte 2
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col3_Ik_min() As String
            Get
                ' Rounded to whole amperes with " A", for example 1234.6 gives "1235 A"; zero or
                ' less stays empty.
                If _Knoten.PruefenVerteilung.Kurzschlussstrom_min > 0 Then
                    Return Format(_Knoten.PruefenVerteilung.Kurzschlussstrom_min, "0") & " A"
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' Ik max in Spalte 2
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col3_Ik_max() As String
            Get
                If _Knoten.PruefenVerteilung.Kurzschlussstrom_max > 0 Then
                    Return Format(_Knoten.PruefenVerteilung.Kurzschlussstrom_max, "0") & " A"
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' Ik max in Spalte 2
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col3_Ia_max() As String
            Get
                ' Shows the node's Ausloesestrom_min when positive, formatted like Col2_Is.
                If _Knoten.PruefenVerteilung.Ausloesestrom_min > 0 Then
                    Return SyviNor.clsTools.FormatEinheit(_Knoten.PruefenVerteilung.Ausloesestrom_min, "A", "0.0", " ", "", 5, 0.00000000000000000001, 1)
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' Abschaltzeit in Spalte 3
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col4_Abschaltzeit() As String
            Get
                ' Zero or less is empty, times below 0.01 s read "< 0.01 s", and longer times get
                ' two significant digits. Example: 0.005 gives "< 0.01 s".
                If _Knoten.PruefenVerteilung.Abschaltzeit <= 0 Then
                    Return ""
                ElseIf _Knoten.PruefenVerteilung.Abschaltzeit < 0.01 Then
                    Return "< 0.01 s"
                Else
                    Return SyviNor.clsTools.FormatSignifikant(_Knoten.PruefenVerteilung.Abschaltzeit, 2, 0.001) & " s"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Fehlerstatus
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Col_Fehlerstatus() As String
            Get
                ' The error status comes from the check of the incoming branch, not from the node
                ' itself.
                If _Zweig Is Nothing Then
                    Return ""
                Else
                    Return _Zweig.PruefenZweig.FehlerstatusText
                End If
            End Get
        End Property

    End Class

#End Region 'Instanzen

End Class
