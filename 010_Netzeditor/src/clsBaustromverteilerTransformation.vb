''' <summary>
''' Converts each construction-site distributor (clsBaustromverteiler) in a network into ordinary
''' branch content and later converts it back, using two walks of the object tree through
''' Netz.StartRecursion. Transformation records the distributor's position in its branch and removes
''' it from Objekte_ohne_Leitung. It then inserts its protective devices into the branch and
''' connects its consumer to a new outgoing terminal of the branch's incoming Verteilung.
''' Ruecktransformation collects the linked consumers, pulls the devices out and puts the
''' distributor back at its recorded position, then deletes the added terminals. The shared fields
''' carry the check mode from Transformation into Ruecktransformation and pass a callback's
''' exception back to the caller.
''' </summary>
Public Class clsBaustromverteilerTransformation
  ''' <summary>
  ''' Written only by Transformation and read during Ruecktransformation, so the reverse step always
  ''' uses the mode of the most recent Transformation call.
  ''' </summary>
  Private Shared BaustromverteilerPruefmodus As Boolean

  ''' <summary>
  ''' Exception caught by a walk callback; Transformation and Ruecktransformation hand it out as e.
  ''' </summary>
  Private Shared RekursionFehler As System.Exception

  ''' <summary>
  ''' Returns True when the walk completes; on False, e holds the exception the callback stored or
  ''' one thrown here.
  ''' </summary>
  Public Shared Function Transformation(ByVal Netz As clsNetz, ByVal Pruefmodus As Boolean, Optional ByRef e As System.Exception = Nothing) As Boolean
    Try
      BaustromverteilerPruefmodus = Pruefmodus
      RekursionFehler = Nothing
      If Netz.StartRecursion(Netz.ObjectRoot, AddressOf On_BaustromverteilerTransformation, 0, Nothing) Then Return True
      e = RekursionFehler
      Return False
    Catch ex As Exception
      e = ex
      Return False
    End Try
  End Function

  Public Shared Function Ruecktransformation(ByVal Netz As clsNetz, ByRef e As System.Exception) As Boolean
    Try
      ' The callback fills this with every consumer still linked to a distributor; their terminals
      ' are deleted only after the walk has finished.
      Dim Verbraucherliste As New List(Of clsVerbraucher)
      RekursionFehler = Nothing

      If Netz.StartRecursion(Netz.ObjectRoot, AddressOf On_BaustromverteilerRuecktransformation, 0, Verbraucherliste) Then
        Dim Verteilung As clsVerteilung = Nothing
        Dim Klemme As Short

        For Each BaustromVerbraucher As clsVerbraucher In Verbraucherliste
          ' In check mode, a distributor is marked Geprueft unless the walk already set it to
          ' Fehler from a failed consumer or protective device.
          If BaustromverteilerPruefmodus AndAlso BaustromVerbraucher.Baustromverteiler.Status <> clsDef.enmObjektStatus.Fehler Then BaustromVerbraucher.Baustromverteiler.Status = clsDef.enmObjektStatus.Geprueft
          BaustromVerbraucher.Baustromverteiler = Nothing

          ' The consumer's incoming Verteilung and terminal locate the outgoing terminal added by
          ' Transformation. If either lookup fails, the remaining consumers in the list are left
          ' unprocessed.
          If Not BaustromVerbraucher.Get_ConnectionIN(Verteilung) OrElse Not BaustromVerbraucher.Get_KlemmeIN(Klemme) Then
            e = New Exception("Fehler bei der Rücktransformation des Baustromverteilers (Verbraucher)")
            Return False
          End If
          ' Stops at the first failed delete, and consumers handled before it stay converted back.
          If Not Verteilung.Abgang_Loeschen(Klemme, False, e) Then Return False
        Next
        Return True
      Else
        e = RekursionFehler
        Return False
      End If
    Catch ex As Exception
      e = ex
      Return False
    End Try
  End Function

#Region "Transformation"
  Private Shared Function On_BaustromverteilerTransformation(ByVal Objekt As clsObjekt, ByVal Level As Integer, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
    Try
      If TypeOf Objekt Is clsBaustromverteiler Then
        Dim Baustromverteiler As clsBaustromverteiler = CType(Objekt, clsBaustromverteiler)
        ' A value of 0 means the distributor was not found in its branch, and Ruecktransformation
        ' later throws for such a branch.
        Baustromverteiler.ZweigPosition = 0

        ' Positions are 1-based; if the distributor is the third object of its branch,
        ' ZweigPosition becomes 3.
        For i As Integer = 1 To Objekt.Zweig.AnzahlObjekte
          If Objekt.Zweig(CShort(i)) Is Objekt Then
            Baustromverteiler.ZweigPosition = i
            Exit For
          End If
        Next

        ' Schutzorgane verschalten und Verbraucher umhängen-----------------------
        If Objekt.Zweig.Objekte_ohne_Leitung.Remove(Objekt) Then
          ' Runs only when the Remove above found the object, so a distributor already taken out
          ' of Objekte_ohne_Leitung is not converted a second time. The branch mark is what
          ' Ruecktransformation looks for.
          Objekt.Zweig.Baustromverteiler = Baustromverteiler        ' Zweig als Baustromverteiler kennzeichnen.

          With Baustromverteiler
            If .RCD IsNot Nothing Then
              Objekt.Zweig.SetObjekt(.RCD, -1S)   ' Schutzorgan verschalten (Schutzkreis)
              .RCD.VerschaltungPruefen = False
            End If

            If .NH IsNot Nothing Then
              Objekt.Zweig.SetObjekt(.NH, -1S)    ' Schutzorgan verschalten (Schutzkreis)
              .NH.VerschaltungPruefen = False
            End If

            If .Leistungsschalter IsNot Nothing Then
              Objekt.Zweig.SetObjekt(.Leistungsschalter, -1S)   ' Schutzorgan verschalten (Schutzkreis)
              .Leistungsschalter.VerschaltungPruefen = False
            End If

            If .LS IsNot Nothing Then
              Objekt.Zweig.SetObjekt(.LS, -1S)   ' Schutzorgan verschalten (Schutzkreis)
              .LS.VerschaltungPruefen = False
            End If

            If .Verbraucher IsNot Nothing Then
              .Verbraucher.Baustromverteiler = CType(Objekt, clsBaustromverteiler)               'Verbraucher dem Baustromverteiler zuweisen

              ' Verbraucher der Verteilung des Zweiges zuordnen
              Dim Verteilung As clsVerteilung = Nothing
              If Objekt.Zweig.Get_ConnectionIN(Verteilung) Then
                ' Appends the terminal after the last one: a Verteilung with 4 outputs gets
                ' terminal 5. Without an incoming Verteilung, the consumer stays linked to the
                ' distributor but gets no terminal.
                Dim Klemme As Short = CShort(Verteilung.Anzahl_Out + 1)
                Verteilung.InsertAbgang(Klemme)   ' Abgang einfügen
                Objekt.Netz.Connect(Verteilung, .Verbraucher, Klemme)                               'Verbraucher der Verteilung zuordnen
              End If
            End If
          End With
        End If
      End If

      Return True
    Catch ex As Exception
      ' Stores the exception for the caller and sets abbrechen so the walk stops; the caller then
      ' reports False.
      RekursionFehler = ex
      abbrechen = True
      Return False
    End Try
  End Function
#End Region

#Region "Rücktransformation"
  Private Shared Function On_BaustromverteilerRuecktransformation(ByVal Objekt As clsObjekt, ByVal Level As Integer, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
    Try
      Dim Baustromverteiler As clsBaustromverteiler = Nothing

      ' Consumers are only collected here; their terminals are removed after the walk, in
      ' Ruecktransformation.
      If TypeOf Objekt Is clsVerbraucher AndAlso CType(Objekt, clsVerbraucher).Baustromverteiler IsNot Nothing Then
        ' Baustromverteiler entfernen
        Dim Verbraucher As clsVerbraucher = CType(Objekt, clsVerbraucher)
        Baustromverteiler = Verbraucher.Baustromverteiler

        With Baustromverteiler
          ' In check mode, a consumer's errors are copied onto its distributor, which is set to
          ' Fehler.
          If BaustromverteilerPruefmodus AndAlso Verbraucher.Status = clsDef.enmObjektStatus.Fehler Then
            .AddFehler(Verbraucher.FehlerStatus)
            .Status = clsDef.enmObjektStatus.Fehler
          End If

          CType(param, List(Of clsVerbraucher)).Add(Verbraucher)
        End With

      ElseIf TypeOf Objekt Is clsZweig AndAlso CType(Objekt, clsZweig).Baustromverteiler IsNot Nothing Then
        ' Schutzorgange entfernen

        Dim Zweig As clsZweig = CType(Objekt, clsZweig)
        Baustromverteiler = Zweig.Baustromverteiler

        With Baustromverteiler
          ' Schutzorgane mit Zweig verbinden
          BaustromSchutzorganRuecktransformation(Zweig, .RCD)
          BaustromSchutzorganRuecktransformation(Zweig, .Leistungsschalter)
          BaustromSchutzorganRuecktransformation(Zweig, .NH)
          BaustromSchutzorganRuecktransformation(Zweig, .LS)

          ' Baustromverteiler auf dem Zweig positionieren und die Schutzorgeane entkoppeln
          If .RCD IsNot Nothing Then .RCD.Zweig = Nothing
          If .Leistungsschalter IsNot Nothing Then .Leistungsschalter.Zweig = Nothing
          If .NH IsNot Nothing Then .NH.Zweig = Nothing
          If .LS IsNot Nothing Then .LS.Zweig = Nothing

          ' Puts the distributor back at its recorded 1-based position. A position of 0 throws,
          ' and the catch below stops the walk.
          If .ZweigPosition > 0 Then
            Zweig.InsertObjekt(Baustromverteiler, CShort(Baustromverteiler.ZweigPosition))
            .ZweigPosition = 0
          Else
            Throw New Exception("Fehler bei der Rücktransformation des Baustromverteilers")
          End If

        End With
        ' Clears the branch mark so a later walk no longer treats this branch as converted.
        Zweig.Baustromverteiler = Nothing
      End If

      Return True
    Catch ex As Exception
      RekursionFehler = ex
      abbrechen = True
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Devices the distributor lacks arrive as Nothing and are skipped.
  ''' </summary>
  Private Shared Sub BaustromSchutzorganRuecktransformation(ByVal Zweig As clsZweig, ByVal Objekt As clsObjekt)
    Dim Baustromverteiler As clsBaustromverteiler = Zweig.Baustromverteiler

    If Objekt IsNot Nothing Then
      If BaustromverteilerPruefmodus AndAlso Objekt.Status = clsDef.enmObjektStatus.Fehler Then
        Baustromverteiler.AddFehler(Objekt.FehlerStatus)
        Baustromverteiler.Status = clsDef.enmObjektStatus.Fehler
      End If

      Zweig.Objekte_ohne_Leitung.Remove(Objekt)
    End If
  End Sub
#End Region
End Class
