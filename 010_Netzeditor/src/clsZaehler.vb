' Models an electricity meter as a distribution object whose settings live in the inherited Param
' string dictionary under the keys Typ, Uebersetzung and BMK, seeded by the constructor. Typed
' properties read and write those keys through the default Parameter property, which reacts to
' name and type changes. The type code drives the label used in the parts list, the info lines and
' the VAP drawing. Persistence is handed to clsProjektDB, and two drawing overrides render the
' meter for the VAP view and the SLP diagram.
Imports System.Windows
Imports System.Windows.Media
Imports InstromKernel
Imports SyviNor
Imports WPFControls

Public Class clsZaehler
    Inherits VerteilerObjekt
    Implements clsObjekt.ILoadSave

    ''' <summary>
    ''' Values of Param_Typ: 0 = utility meter, 1 = intermediate meter (see Bezeichnung).
    ''' </summary>
    Public Enum clsZaehler_Typ
        EVU_Zaehler = 0
        Zwischenzaehler = 1
    End Enum

    Private Const cParam_Typ = "Typ"
    Private Const cParam_Uebersetzung = "Uebersetzung"
    Private Const cParam_BMK = "BMK"

    ''' <summary>
    ''' The keys must be seeded here, because the Parameter setter only updates keys already in
    ''' Param and ignores all others. Typ starts as "0", so a new meter is a utility meter.
    ''' </summary>
    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Zaehler)

        VAPBreite = 150
        VAPHoehe = 300


        SetReiheneinbaumodul(False)

        Param(cParam_Typ) = "0"
        Param(cParam_Uebersetzung) = ""
        Param(cParam_BMK) = ""
    End Sub

    Public Overloads Overrides Property Param_Name() As String
        Get
            ' A blank or whitespace-only stored name falls back to the branch's name, or to the
            ' translated word for meter when no branch is attached. The stored value itself stays
            ' blank.
            If Trim(MyBase.Param_Name) = "" Then
                If Zweig IsNot Nothing Then
                    Return Zweig.Param_Name
                Else
                    Return Anwendung.Translate("Zähler")
                End If
            Else
                Return MyBase.Param_Name
            End If
        End Get
        Set(ByVal value As String)
            MyBase.Param_Name = value
        End Set
    End Property

    Public Overloads ReadOnly Property Bezeichnung As String
        Get
            ' The type label and the ratio text are joined with one space, so type 1 with ratio
            ' "100/5" gives the translated intermediate-meter label followed by " 100/5".
            Return Bezeichnung((Param_Typ)) & " " & Param_Uebersetzung
        End Get
    End Property

    Public Overrides ReadOnly Property TypBezeichnungImAnlagenplan() As String
        Get
            ' IstDefiniert is overridden to always return True, so this always yields the ratio
            ' text.
            If IstDefiniert() Then
                Return Param_Uebersetzung
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unknown codes give "?" instead of failing, unlike the VAP drawing, which throws for them.
    ''' </summary>
    Public Overloads Shared ReadOnly Property Bezeichnung(ByVal Typ As Integer) As String
        Get
            Select Case Typ
                Case 0
                    Return Anwendung.Translate("EVU-Zähler")
                Case 1
                    Return Anwendung.Translate("Zwischenzähler")
                Case Else
                    Return "?"
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property IstDefiniert() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Property FillColor() As Color = Colors.White

    Public ReadOnly Property DatenStueckliste() As String
        Get
            Return Bezeichnung
        End Get
    End Property

    Public ReadOnly Property MengeStueckliste() As Double
        Get
            Return 1.0
        End Get
    End Property

    Public Overrides ReadOnly Property BMKArtKuerzel() As String
        Get
            Return "P"
        End Get
    End Property

    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reads go straight to Param. Writes act only when the value really changes: a new name clears
    ''' SymbolVisual so the symbol is rebuilt, and a new type calls RefreshStatus.
    ''' </summary>
    Default Overrides Property Parameter(ByVal Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(ByVal Value As String)
            Select Case Name
                Case cParam_Name
                    If Param(cParam_Name) <> Value Then
                        Param(cParam_Name) = Value
                        SymbolVisual = Nothing
                    End If
                Case cParam_Typ
                    ' The type is stored via Str, which puts a leading space before non-negative
                    ' numbers, so the stored text can look like " 1". Val in Param_Typ skips that
                    ' space.
                    If Param(cParam_Typ) <> Str(Value) Then
                        Param(cParam_Typ) = Str(Value)
                        RefreshStatus()
                    End If
                Case Else
                    ' Names that were never seeded are dropped silently rather than added.
                    If Param.ContainsKey(Name) Then
                        Param(Name) = Value
                    End If
            End Select
        End Set
    End Property

    Public Property Param_Typ() As Short
        Get
            ' Val reads only the leading number, so text that holds no number gives type 0, the
            ' utility meter.
            Return CShort(Val(Parameter(cParam_Typ)))
        End Get
        Set(ByVal Value As Short)
            Parameter(cParam_Typ) = Str(Value)
        End Set
    End Property

    Public Property Param_Uebersetzung() As String
        Get
            Return Parameter(cParam_Uebersetzung)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_Uebersetzung) = value
        End Set
    End Property

    Public Property Param_Betriebsmittelkennzeichen() As String
        Get
            Return Parameter(cParam_BMK)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_BMK) = value
        End Set
    End Property

    Public ReadOnly Property IstEVUZaehler() As Boolean
        Get
            ' Type 0 and any stored text that parses to 0 both count as a utility meter.
            Return Param_Typ = 0
        End Get
    End Property

    Public ReadOnly Property Schutzorgan_im_Zweig() As clsDef.ISchutzorgan
        Get
            ' Returns the first object in the branch that implements ISchutzorgan. The branch is
            ' walked with indexes 1 to AnzahlObjekte. When no object matches, or the branch or
            ' network is missing, the result is Nothing.
            If Zweig Is Nothing Or Netz Is Nothing Then
                Return Nothing
            End If

            Dim Obj As clsObjekt

            For I As Short = 1 To Zweig.AnzahlObjekte
                Obj = Zweig.Objekt(I)

                If TypeOf (Obj) Is clsDef.ISchutzorgan Then
                    Return Obj
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Overloads Function Save(ByVal DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function

    Public Overloads Function Load(ByVal DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function

    Public Overrides Function GetInfo(ByVal Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            ' The base call fills the shared rows first. Rows 2 and 3 are then overwritten with
            ' the type label and the ratio, so the base must size ProjektInfo to at least four
            ' rows.
            Call MyBase.GetInfo(Position, ProjektInfo)

            Dim Bezeichnung, Uebersetzung As String
            ' Type -1 shows both rows empty. Any exception is reported through AppError without
            ' rethrowing, and the method then returns False.
            If Param_Typ = -1 Then
                Bezeichnung = ""
                Uebersetzung = ""
            Else
                Bezeichnung = Me.Bezeichnung
                Uebersetzung = Param_Uebersetzung
            End If

            Call SetInfoZeile(ProjektInfo(2), Anwendung.Translate(cParam_Typ), Bezeichnung)
            Call SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Übersetzung"), Uebersetzung)

            Return True
        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Protected Overrides Sub UpdateVisualVAP(ByVal dc As DrawingContext)
        ' With the default size of 150 by 300, the upper body is 150 by 240, with an inner border
        ' inset by 3 on each side.
        dc.DrawRectangle(Brushes.White, VAPPen, New Rect(0, 0, VAPBreite, 0.8 * VAPHoehe))
        dc.DrawRectangle(Brushes.White, VAPPen, New Rect(3, 3, VAPBreite - 6, 0.8 * VAPHoehe - 6))

        ' The lower label strip starts 3 units below the body, at y 243 with height 57 in the
        ' default size.
        dc.DrawRectangle(Brushes.White, VAPPen, New Rect(0, 0.8 * VAPHoehe + 3, VAPBreite, 0.2 * VAPHoehe - 3))

        ' The grey display window sits at 22.5, 30 with size 105 by 60 in the default size. The
        ' type text is centered in its top part.
        dc.DrawRectangle(Brushes.LightGray, VAPPenStrong, New Rect(0.15 * VAPBreite, 0.1 * VAPHoehe, 0.7 * VAPBreite, 0.2 * VAPHoehe))

        Dim Bezeichnung As String
        If Param_Typ = 0 Then
            Bezeichnung = Anwendung.Translate("EVU-Zähler")
        ElseIf Param_Typ = 1 Then
            Bezeichnung = Anwendung.Translate("Zwischenzähler")
        ElseIf Param_Typ = -1 Then
            ' Type -1 draws no type text, as in the info lines.
            Bezeichnung = ""
        Else
            ' Unlike the shared Bezeichnung, drawing fails for any type other than -1, 0 or 1.
            Throw New Exception("Unbekannter Zählertyp.")
        End If

        dc.DrawTextCentered(Bezeichnung, New Point(0.15 * VAPBreite, 0.15 * VAPHoehe), 0.7 * VAPBreite, FontWeights.Normal, 10, False)

        If Not String.IsNullOrWhiteSpace(Param_Name) Then
            ' The name and the BMK go into the lower strip, at 30 and 20 units above the bottom
            ' edge.
            dc.DrawTextCentered(Param_Name, New Point(0, VAPHoehe - 30), VAPBreite, FontWeights.Normal, 7, False)
        End If

        Me.DrawBMK(dc, VAPHoehe - 20)
    End Sub

    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True

        End Get
    End Property

    Protected Overrides Sub UpdateVisualSLP(dc As System.Windows.Media.DrawingContext, info As clsObjekt.SLPUpdateInfo)
        Dim spiegeln = SLPIsObenAngeschlossen
        ' When the meter is connected from above, only the box and the conductor stubs are
        ' mirrored. The transform is popped before the text, so the text is never mirrored.
        If spiegeln Then pushSpiegeltransform(dc)

        dc.DrawRectangle(Brushes.White, clsDef.SLPTheme.Pen, New Rect(15, 20, 70, 60))

        ' Each conductor except PE gets a stub above and below the box at x equal to its index
        ' times 20. Index 1 lands at 20 and index 3 lands at 60.
        For Each lieinfo As clsVerschaltung.LeiterInfo In Zweig.Verschaltung.GetLeiterInfo()
            If Not lieinfo.IsPE Then
                Dim x = lieinfo.Index * 20
                dc.DrawLine(x, 0, x, 20, clsDef.SLPTheme.Pen)
                dc.DrawLine(x, 80, x, 100, clsDef.SLPTheme.Pen)
            End If
        Next

        If spiegeln Then popSpiegeltransform(dc)

        dc.DrawLine(15, 30, 85, 30, clsDef.SLPTheme.Pen)
        dc.DrawTextCentered("kWh", New Point(15, 40), 70, FontWeights.Normal, clsDef.SLPTheme.FontSizeElement + 4, False)

        If Not String.IsNullOrWhiteSpace(Param_Name) Then
            dc.DrawTextEx(Param_Name, New Point(110, 50), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If

        If Not String.IsNullOrWhiteSpace(BMK) Then
            ' Only the first 50 characters of the BMK are drawn, to the right of the box above the
            ' name.
            dc.DrawTextEx(Left(BMK, 50), New Point(110, 20), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub


End Class
