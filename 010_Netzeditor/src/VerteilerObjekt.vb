' Abstract base for the elements drawn in the distribution-board plan view. Their plan data
' (designation, pole and device counts, position, size, PLE, parent ID, module flag) is kept in
' the inherited Param store under the string keys below and is exposed as typed properties, most
' of whose setters raise PropertyChanged. For a series-mounted module, width and height are
' recomputed from device count and PLE whenever either one or the module flag changes. VAPVisual
' renders an element by shifting a drawing context to VAPPosition and handing it to the subclass's
' UpdateVisualVAP, which can use the protected Draw helpers and the status-dependent pens.
Imports System.Windows
Imports System.Windows.Media
Imports SyviNor
Imports InstromKernel

''' <summary>
''' Basisklasse für alle Elemente, die im Verteilerplanansicht dargestellt werden.
''' </summary>
Public MustInherit Class VerteilerObjekt
    Inherits clsObjekt
    Implements IVAP_Objekt

#Region "Defaults"
    ''' <summary>
    ''' Size of one PLE in plan units: a series module is AnzahlGeraete * PLE * PLE_BREITE wide and
    ''' always PLE_HOEHE high.
    ''' </summary>
    Public Const PLE_BREITE As Double = 18
    Public Const PLE_HOEHE As Double = 150
#End Region

#Region "Parameter"
    ''' <summary>
    ''' Keys into the inherited Param store; the constructor seeds each one, so the getters below
    ''' can read them without checking first.
    ''' </summary>
    Private Const cParam_BMK As String = "BMK"
    Protected Const cParam_AnzahlPole As String = "AnzahlPole"
    Protected Const cParam_AnzahlGeraete As String = "AnzahlGeraete"

    Private Const cParam_VAP_IsReiheneinbaumodul As String = "VAP_IsReiheneinbaumodul"
    Private Const cParam_VAP_Position As String = "VAP_Position"
    Private Const cParam_VAP_Breite As String = "VAP_Breite"
    Private Const cParam_VAP_Hoehe As String = "VAP_Hoehe"
    Private Const cParam_VAP_PLE As String = "VAP_PLE"
    Private Const cParam_VAP_ParentID As String = "VAP_ParentID"
#End Region

    ''' <summary>
    ''' Kürzel für die Art des Elements,Abkürzung aus DIN 40719, z.B. F für Leitungsschutzschalter (Sicherungsautomat)
    ''' </summary>
    Public MustOverride ReadOnly Property BMKArtKuerzel() As String ' Abkürzung aus DIN 40719, z.B. F für Leitungsschutzschalter (Sicherungsautomat)
    Public MustOverride ReadOnly Property CanChangeReiheneinbaumodul() As Boolean
    Protected MustOverride Sub UpdateVisualVAP(ByVal dc As DrawingContext)
    Public TextVisualBMK As TextDrawingVisual
    ''' <summary>
    ''' Value that PLEDefault returns in the base class, whatever pole count is passed.
    ''' </summary>
    Private _PLEDefault As Double = 1.0#

    ''' <summary>
    ''' Status is kept only in this field and not in Param, so it is not written with the other
    ''' parameters.
    ''' </summary>
    Private _VAPStatus As VAPStatus = VAPStatus.OK
    Public Event PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    'Cache
    Public Overrides Sub ResetVisual()
        MyBase.ResetVisual()
        TextVisualBMK.Reset()
    End Sub

    ReadOnly Property Name() As String Implements IVAP_Objekt.Name
        Get
            Name = Param_Name2
        End Get
    End Property
    Public Overrides ReadOnly Property ClassName() As String Implements IVAP_Objekt.ClassName
        Get
            ClassName = clsETNetz.ClassIDName(_ClassID)
        End Get
    End Property

    Public Overrides Property VerteilerplanID() As Integer Implements IVAP_Objekt.VerteilerplanID
        Get
            VerteilerplanID = Param(cParam_VerteilerplanID)
        End Get
        Set(ByVal value As Integer)
            Param(cParam_VerteilerplanID) = value
        End Set
    End Property

    ''' <summary>
    ''' Speichert ID der direkt übergeordneten Verteiler
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property VAPParentID() As Integer Implements IVAP_Objekt.VAPParentID
        Get
            VAPParentID = Param(cParam_VAP_ParentID)
        End Get
        Set(ByVal value As Integer)
            Param(cParam_VAP_ParentID) = value
            NotifyPropertyChanged("VAPParentID")
        End Set
    End Property

    ''' <summary>
    ''' BMK (willkürliche Folge von Zeichen) des Verteilerobjekts, kann für Nummerierungen Aussagen über Anlagen oder Positionen enthalten
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property BMK() As String
        Get
            BMK = Param(cParam_BMK)
        End Get
        Set(ByVal value As String)
            Param(cParam_BMK) = value
        End Set
    End Property

    ''' <summary>
    ''' BMK's mit "..." kennzeichnen einen Bereich (z.B. A6...A8)
    ''' </summary>
    ''' <param name="Anzahl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ParseBMKs(ByRef Anzahl As Integer) As String()
        Dim l() As String
        ' Splits on the literal "...", so "A6...A8" gives the pieces "A6" and "A8". With more than
        ' one "...", only the last two pieces form the range.
        Dim aTexte() As String = Split(BMK.Trim, "...")
        Dim anz As Integer = UBound(aTexte)
        Dim iStart, iEnd As Integer
        Dim iSpan As Integer
        Dim Vor As String = Nothing
        ReDim l(0)
        ' Trace for "A6...A8": GetStartNr gives 6 with prefix "A", GetEndNr gives 8, so Anzahl is
        ' 3 and the loop builds A6, A7, A8.
        If anz >= 1 Then
            iStart = GetStartNr(aTexte(anz - 1), Vor)
            iEnd = GetEndNr(aTexte(anz))
            ' A missing start number (Integer.MaxValue), a missing end number (Integer.MinValue)
            ' or a descending range such as "A8...A6" all fall back to one entry holding the whole
            ' trimmed BMK.
            If iStart <= iEnd Then
                Anzahl = iEnd - iStart + 1
                Dim i As Integer = 1
                Do
                    ReDim Preserve l(i - 1)
                    l(i - 1) = Vor & iStart
                    iStart += 1
                    i += 1
                    ' The list holds at most Param_AnzahlGeraete entries and always at least one,
                    ' while Anzahl is still set from the full span; with the default of 1 device,
                    ' "A6...A8" yields only A6.
                    If i > Param_AnzahlGeraete Then Exit Do
                Loop While iStart <= iEnd
            Else
                Anzahl = 1
                l(0) = BMK.Trim
            End If
        Else
            Anzahl = 1
            l(0) = BMK.Trim
        End If
        Return l
    End Function
    ''' <summary>
    ''' Reads the trailing digit run backwards and returns it as the start number, with everything
    ''' before it passed out in Vorspan; "X12" gives 12 and "X". No trailing digits gives
    ''' Integer.MaxValue, and a digit run too long for Integer makes the conversion throw.
    ''' </summary>
    Private Function GetStartNr(ByVal BMK As String, ByRef Vorspan As String) As Integer
        Dim StartText As String = ""
        Dim Zeichen As String
        Dim i As Integer = Len(BMK)
        Do While i > 0
            Zeichen = Mid(BMK, i, 1)
            If InStr("0123456789", Zeichen) <= 0 Then Exit Do
            StartText = Zeichen & StartText
            i -= 1
        Loop

        If i > 0 Then
            Vorspan = Mid(BMK, 1, i)
        Else
            Vorspan = ""
        End If
        If String.IsNullOrEmpty(StartText) Then
            GetStartNr = Integer.MaxValue
        Else
            GetStartNr = StartText
        End If
    End Function
    ''' <summary>
    ''' Skips leading non-digits and returns the first digit run, so "B10x" gives 10 and the prefix
    ''' is ignored; unlike GetStartNr, the end piece's own prefix does not have to match. Without
    ''' any digit it returns Integer.MinValue.
    ''' </summary>
    Private Function GetEndNr(ByVal BMK As String) As Integer
        Dim EndText As String = ""
        Dim Zeichen As String
        Dim i As Integer = 1
        ' Ersten Zeichen suchen, und von hier an Endnummer ermitteln:
        Do
            If InStr("0123456789", Mid(BMK, i, 1)) > 0 Then Exit Do
            i += 1
            If i > Len(BMK) Then
                GetEndNr = Integer.MinValue
                Exit Function
            End If
        Loop

        Do
            Zeichen = Mid(BMK, i, 1)
            If InStr("0123456789", Zeichen) <= 0 Then Exit Do
            EndText = EndText & Zeichen
            i += 1
            If i > Len(BMK) Then Exit Do
        Loop
        If String.IsNullOrEmpty(EndText) Then
            GetEndNr = Integer.MinValue
        Else
            GetEndNr = EndText
        End If
    End Function
    ''' <summary>
    ''' kennzeichnet Objekt als Reiheneinbaumodul
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property IsReiheneinbaumodul() As Boolean Implements IVAP_Objekt.IsReiheneinbaumodul
        Get
            IsReiheneinbaumodul = Param(cParam_VAP_IsReiheneinbaumodul)
        End Get
    End Property

    ''' <summary>
    ''' Position innerhalb des Verteilerplanausschnitts
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property VAPPosition() As Point Implements IVAP_Objekt.VAPPosition
        Get
            ' The stored form is "x|y", written by the setter with ToString, so reading and
            ' writing both follow the current culture.
            Dim s() As String = Param(cParam_VAP_Position).Split("|")
            Return New Point(Double.Parse(s(0)), Double.Parse(s(1)))
        End Get
        Set(ByVal value As Point)
            Param(cParam_VAP_Position) = value.X.ToString & "|" & value.Y.ToString
            NotifyPropertyChanged("VAPPosition")
        End Set
    End Property

    ''' <summary>
    ''' Breite
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property VAPBreite() As Double Implements IVAP_Objekt.VAPBreite
        Get
            ' Val reads with "." as the decimal separator and skips the leading space that Str
            ' writes for non-negative numbers, so this round trip does not depend on culture.
            VAPBreite = Val(Param(cParam_VAP_Breite))
        End Get
        Set(ByVal value As Double)
            Param(cParam_VAP_Breite) = Str(clsTools.ZahlSignifikant(value, 5))
            NotifyPropertyChanged("VAPBreite")
        End Set
    End Property

    ''' <summary>
    ''' Höhe
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property VAPHoehe() As Double Implements IVAP_Objekt.VAPHoehe
        Get
            VAPHoehe = Val(Param(cParam_VAP_Hoehe))
        End Get
        Set(ByVal value As Double)
            Param(cParam_VAP_Hoehe) = Str(clsTools.ZahlSignifikant(value, 5))
            NotifyPropertyChanged("VAPHoehe")
        End Set
    End Property

    ''' <summary>
    ''' Welche Breite (?) ist eine PLE im Standardfall ?
    ''' </summary>
    Public Property PLE() As Double
        Get
            ' Stored as text like VAPBreite; the constructor seeds "0.0", so a series module has
            ' width 0 until a PLE is set.
            PLE = Val(Param(cParam_VAP_PLE))
        End Get
        Set(ByVal value As Double)
            Param(cParam_VAP_PLE) = Str(clsTools.ZahlSignifikant(value, 5))
            NotifyPropertyChanged("PLE")

            ' Recomputes the size from the stored PLE; example: 3 devices with PLE 1 give 3 * 1 *
            ' 18 = 54 wide and 150 high.
            If IsReiheneinbaumodul Then
                VAPBreite = Param_AnzahlGeraete * PLE * PLE_BREITE
                VAPHoehe = PLE_HOEHE
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default-PLE aufgrund der AnzahlPole
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable ReadOnly Property PLEDefault(ByVal AnzahlPole As Integer) As Double
        Get
            PLEDefault = _PLEDefault
        End Get
    End Property

    ''' <summary>
    ''' The getter clamps the stored count to [AnzahlPole_min, AnzahlPole_max]. Both are 0 in the
    ''' base class, so the base always returns 0 and subclasses must override the limits. The max
    ''' check runs first, so if min exceeds max the result is min.
    ''' </summary>
    Public Property Param_AnzahlPole() As Integer
        Get
            Param_AnzahlPole = Param(cParam_AnzahlPole)
            If Param_AnzahlPole > AnzahlPole_max Then Param_AnzahlPole = AnzahlPole_max
            If Param_AnzahlPole < AnzahlPole_min Then Param_AnzahlPole = AnzahlPole_min
        End Get
        Set(value As Integer)
            Param(cParam_AnzahlPole) = value
        End Set
    End Property

    ''' <summary>
    ''' AnzahlGeraete: nur falls AnzahlPole =1 gilt, Param_AnzahlGeraete=1
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Param_AnzahlGeraete() As Integer
        Get
            Param_AnzahlGeraete = Param(cParam_AnzahlGeraete)
        End Get
        Set(ByVal value As Integer)
            ' Raises no notification for itself; for a series module the size setters it calls do
            ' raise theirs.
            Param(cParam_AnzahlGeraete) = value
            If IsReiheneinbaumodul Then
                VAPBreite = value * PLE * PLE_BREITE
                VAPHoehe = PLE_HOEHE
            End If
        End Set
    End Property

    ''' <summary>
    ''' Limits that the Param_AnzahlPole getter clamps to; the base allows only 0.
    ''' </summary>
    Public Overridable ReadOnly Property AnzahlPole_min() As Integer
        Get
            AnzahlPole_min = 0
        End Get
    End Property
    Public Overridable ReadOnly Property AnzahlPole_max() As Integer
        Get
            AnzahlPole_max = 0
        End Get
    End Property
    ''' <summary>
    ''' Anzahl der hintereinander gesteckten Geräte eines Reiheneinbaumoduls
    ''' </summary>
    ''' <param name="AnzahlPole"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property AnzahlGeraete_max(ByVal AnzahlPole As Integer) As Integer
        Get
            AnzahlGeraete_max = 1
        End Get
    End Property

    Public Property VAPStatus() As VAPStatus Implements IVAP_Objekt.VAPStatus
        Get
            Return _VAPStatus
        End Get
        Set(ByVal value As VAPStatus)
            ' Notifies only on an actual change and raises VAPStatus and VAPColor; the pen
            ' properties depend on the same status but get no event of their own.
            If value <> _VAPStatus Then
                _VAPStatus = value
                NotifyPropertyChanged("VAPStatus")
                NotifyPropertyChanged("VAPColor")
            End If
        End Set
    End Property

    ''' <summary>
    ''' gibt Farbe abhängig vom Attribut "Status" an
    ''' </summary>
    ReadOnly Property VAPColor() As Media.Brush Implements IVAP_Objekt.VAPColor
        Get
            ' The Else branch is reached only by values cast from integers other than 0 and 1,
            ' because the enum's aliases share OK's and Fehler's values.
            Select Case VAPStatus
                Case VAPStatus.OK
                    Return Brushes.Black
                Case VAPStatus.Fehler
                    Return Brushes.Red
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Same choice as VAPColor: the normal or error variant of the theme pen. VAPPenLight and
    ''' VAPPenStrong below follow the same pattern.
    ''' </summary>
    ReadOnly Property VAPPen() As Media.Pen Implements IVAP_Objekt.VAPPen
        Get
            Select Case VAPStatus
                Case VAPStatus.OK
                    Return clsDef.VAPTheme.Pen
                Case VAPStatus.Fehler
                    Return clsDef.VAPTheme.PenError
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property
    ReadOnly Property VAPPenLight() As Media.Pen Implements IVAP_Objekt.VAPPenLight
        Get
            Select Case VAPStatus
                Case VAPStatus.OK
                    Return clsDef.VAPTheme.PenLight
                Case VAPStatus.Fehler
                    Return clsDef.VAPTheme.PenLightError
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property
    ReadOnly Property VAPPenStrong() As Media.Pen Implements IVAP_Objekt.VAPPenStrong
        Get
            Select Case VAPStatus
                Case VAPStatus.OK
                    Return clsDef.VAPTheme.PenStrong
                Case VAPStatus.Fehler
                    Return clsDef.VAPTheme.PenStrongError
                Case Else
                    Throw New Exception("Ungültiger VAP-Status.")
            End Select
        End Get
    End Property
    Public ReadOnly Property VAPVisual() As VAPVisual Implements IVAP_Objekt.VAPVisual
        Get
            ' A new visual is built on every read. The translate means UpdateVisualVAP draws in
            ' local coordinates with (0,0) at the element's top left, and Pop must run before
            ' Close so that push and pop stay paired.
            Dim dv = New VAPVisual(Me)
            Dim dc As DrawingContext = dv.RenderOpen()
            dc.PushTransform(New TranslateTransform(VAPPosition.X, VAPPosition.Y))
            UpdateVisualVAP(dc)
            dc.Pop()
            dc.Close()
            Return dv
        End Get
    End Property

    ''' <summary>
    ''' liefert die Anzahl der PLE als String falls es sich um ein Reiheneinbaumodul handelt, sonst die Maße des VAP
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GroesseText() As String
        Get
            ' Series modules report their PLE count and everything else reports width x height,
            ' each formatted by clsTools.FormatSignifikant.
            If IsReiheneinbaumodul Then
                GroesseText = clsTools.FormatSignifikant(PLE, 1, 1.0E-20) & " PLE"
            Else
                GroesseText = clsTools.FormatSignifikant(VAPBreite, 1, 1.0E-20) & " x " & clsTools.FormatSignifikant(VAPHoehe, 1, 1.0E-20) & " mm²"
            End If
        End Get
    End Property

    Public Sub New(ByVal Netz As clsNetz, ByVal ClassID As clsDef.enmClassID)
        ' Seeds every key so later reads find a value: no BMK, 0 poles, 1 device, not a series
        ' module, position 0|0, size and PLE 0, and parent ID "-1".
        MyBase.New(Netz, ClassID)
        Me.Param(cParam_BMK) = ""
        Me.Param(cParam_AnzahlPole) = "0"
        Me.Param(cParam_AnzahlGeraete) = "1"
        Me.Param(cParam_VAP_IsReiheneinbaumodul) = False
        Me.Param(cParam_VAP_Position) = "0.0|0.0"
        Me.Param(cParam_VAP_Breite) = "0.0"
        Me.Param(cParam_VAP_Hoehe) = "0.0"
        Me.Param(cParam_VAP_PLE) = "0.0"
        Me.Param(cParam_VAP_ParentID) = "-1"
    End Sub

    ''' <summary>
    ''' Acts only when the flag actually changes. Switching it on recomputes the size from device
    ''' count and PLE, while switching it off leaves width and height as they were; the notification
    ''' comes after the size update.
    ''' </summary>
    Public Sub SetReiheneinbaumodul(ByVal newVal As Boolean)
        If newVal <> Param(cParam_VAP_IsReiheneinbaumodul) Then
            Param(cParam_VAP_IsReiheneinbaumodul) = newVal
            If IsReiheneinbaumodul Then
                VAPBreite = Param_AnzahlGeraete * PLE * PLE_BREITE
                VAPHoehe = PLE_HOEHE
            End If
            NotifyPropertyChanged("IsReiheneinbaumodul")
        End If
    End Sub

    Public Overrides Function Edit(ByVal owner As Window) As Boolean Implements IVAP_Objekt.Edit
        Return MyBase.Edit(owner)
    End Function

    ''' <summary>
    ''' Single raise point for the PropertyChanged event that the setters above share.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(prop))
    End Sub

    Public Overrides Function GetInfo(ByVal Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            ' Fills slots 4 and 13 after the base call, so ProjektInfo must have at least 14
            ' entries. Any exception is passed to AppError.Message and makes the result False.
            MyBase.GetInfo(Position, ProjektInfo)

            SetInfoZeile(ProjektInfo(4), Anwendung.Translate("Pole/Geräte"), InfoPolegeraete)
            SetInfoZeile(ProjektInfo(13), Anwendung.Translate(cParam_BMK), Me.BMK)
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Example: 3 poles and 2 devices give the translated forms of "3-polig; 2 Stck.". With 0 poles
    ''' and 1 device the text is empty.
    ''' </summary>
    Private Function InfoPolegeraete() As String
        Dim ret As String = ""
        If Param_AnzahlPole >= 1 Then ret = Anwendung.Translate("{0}-polig", CStr(Param_AnzahlPole))
        If Param_AnzahlGeraete > 1 Then
            If Not String.IsNullOrEmpty(ret) Then ret &= "; "
            ret &= Anwendung.Translate("{0} Stck.", CStr(Param_AnzahlGeraete))
        End If
        Return ret
    End Function

    Protected Overrides Function canCopyParameter(ByVal name As String) As Boolean
        Select Case name
            ' A copied element never takes over VAP_ParentID; every other name defers to the base
            ' rule.
            Case cParam_VAP_ParentID
                Return False
            Case Else
                Return MyBase.canCopyParameter(name)
        End Select
    End Function

    ''' <summary>
    ''' Divides the width into equal slots and draws two circles of radius 3 at each slot centre, at
    ''' 30% of the height plus 5 and 70% minus 5. Example: width 54, 3 connections and height 150
    ''' give x = 9, 27, 45 and y = 50 and 100.
    ''' </summary>
    Protected Sub DrawAnschlusskreise(ByVal dc As DrawingContext, ByVal numAnschluesse As Integer)
        Dim w As Double = VAPBreite / numAnschluesse
        Dim x As Double = 0
        For i As Integer = 0 To numAnschluesse - 1
            dc.DrawEllipse(Nothing, VAPPen, New Point(x + w / 2, 0.3 * VAPHoehe + 5), 3, 3)
            dc.DrawEllipse(Nothing, VAPPen, New Point(x + w / 2, 0.7 * VAPHoehe - 5), 3, 3)
            x += w
        Next
    End Sub

    Protected Sub DrawBMK(ByVal dc As DrawingContext, ByVal yStart As Double)
        Dim Kl As Short
        Dim s As String

        ' The incoming terminal number comes from the consumer itself, or otherwise from Zweig.
        If TypeOf Me Is clsVerbraucher Then
            DirectCast(Me, clsVerbraucher).Get_KlemmeIN(Kl)
        Else
            Zweig.Get_KlemmeIN(Kl)
        End If
        ' The first line holds the BMK short text, cut to 50 characters, and the second line the
        ' terminal number. An empty BMK leaves the first line blank, so the number stays on the
        ' second line.
        If Len(Me.BMK) > 0 Then
            s = Left(clsETNetz.BMK_Kurztext(BMK), 50) & vbNewLine & Kl
        Else
            s = vbNewLine & Kl
        End If
        ' Centred across the full element width at yStart, in normal weight at size 7.
        WPFControls.Extensions.DrawTextCentered(dc, s, New Point(0, yStart), VAPBreite, FontWeights.Normal, 7, False)
    End Sub

    ''' <summary>
    ''' Draws only the top and bottom edges, each with inward corner ticks 10% of the height long,
    ''' and leaves the sides open. A width of 0 means the full VAPBreite; with height 150 the ticks
    ''' are 15 long.
    ''' </summary>
    Protected Sub DrawHalbrahmenVAP(ByVal dc As DrawingContext, Optional ByVal xStart As Double = 0, Optional ByVal width As Double = 0)
        If width = 0 Then
            width = VAPBreite
        End If
        Dim rc = New Rect(xStart, 0, width, VAPHoehe)
        dc.DrawLine(VAPPenLight, New Point(xStart, 0), New Point(rc.Right, 0))
        dc.DrawLine(VAPPenLight, New Point(xStart, 0), New Point(xStart, 0.1 * rc.Height))
        dc.DrawLine(VAPPenLight, New Point(rc.Right, 0), New Point(rc.Right, 0.1 * rc.Height))

        dc.DrawLine(VAPPenLight, New Point(xStart, rc.Bottom), New Point(rc.Right, rc.Bottom))
        dc.DrawLine(VAPPenLight, New Point(xStart, rc.Bottom), New Point(xStart, rc.Bottom - 0.1 * rc.Height))
        dc.DrawLine(VAPPenLight, New Point(rc.Right, rc.Bottom), New Point(rc.Right, rc.Bottom - 0.1 * rc.Height))
    End Sub
End Class
