Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports InstromKernel
Imports WPFControls
Imports SyviNor
Imports Netzeditor

''' <summary>
''' Befehle, die für Stromlaufpläne verfügbar sind. 
''' </summary>
Public Class SLP_Befehle
    Private _wnd As StromlaufplanFenster
    Private _SLP As Stromlaufplan
    Private _ElementBearbeiten As SLP_Befehle.ElementBearbeiten
    Private _AuswahlSpiegeln As SLP_Befehle.AuswahlSpiegeln
    Private _AuswahlVerschieben As SLP_Befehle.AuswahlVerschieben
    ''' <summary>
    ''' Der Stromlaufplan, dem die Befehle zugeordnet sind
    ''' </summary>
    Public ReadOnly Property SLP() As Stromlaufplan
        Get
            Return _SLP
        End Get
    End Property
    ''' <summary>
    ''' Das Fenster, in dem sich der Stromlaufplan befindet. <c>Kann Nothing sein!</c>
    ''' </summary>
    Public ReadOnly Property SLPFenster() As StromlaufplanFenster
        Get
            Return _wnd
        End Get
    End Property

    ''' <summary>
    ''' Bearbeitung der Elemente im Stromlaufplan
    ''' </summary>
    Public ReadOnly Property cmdElementBearbeiten() As SLP_Befehle.ElementBearbeiten
        Get
            Return _ElementBearbeiten
        End Get
    End Property
    ''' <summary>
    ''' Spiegeln der gewählten Elemente
    ''' </summary>
    Public ReadOnly Property cmdAuswahlSpiegeln() As SLP_Befehle.AuswahlSpiegeln
        Get
            Return _AuswahlSpiegeln
        End Get
    End Property
    ''' <summary>
    ''' Verschiebung des gewählten Elements
    ''' </summary>
    Public ReadOnly Property cmdAuswahlVerschieben() As SLP_Befehle.AuswahlVerschieben
        Get
            Return _AuswahlVerschieben
        End Get
    End Property

    ''' <summary>
    ''' Erstellt eine neue Instanz
    ''' </summary>
    Public Sub New(p As Stromlaufplan, wnd As StromlaufplanFenster)
        ' Only the plan is required. The window may be Nothing.
        If p Is Nothing Then Throw New ArgumentNullException("Stromlaufplan")
        _SLP = p
        _wnd = wnd

        ' The commands are created last. They reach the plan and the window through Me, so both
        ' must already be assigned.
        _ElementBearbeiten = New SLP_Befehle.ElementBearbeiten(Me)
        _AuswahlSpiegeln = New SLP_Befehle.AuswahlSpiegeln(Me)
        _AuswahlVerschieben = New SLP_Befehle.AuswahlVerschieben(Me)
    End Sub

    ''' <summary>
    ''' Erstellt ein Kontextmenü, das alle verfügbaren Befehle enthält. 
    ''' </summary>
    ''' <returns>Das neue ContextMenu-Objekt oder Nothing, falls keine Befehle anwendbar sind.</returns>
    Public Function CreateContextMenu() As ContextMenu
        Dim cm = New ContextMenu
        Dim mi As MenuItem

        If _AuswahlSpiegeln.CanExecute(Nothing) Then
            mi = New MenuItem()
            mi.Header = Anwendung.Translate("Spiegeln")
            mi.Command = _AuswahlSpiegeln
            ' This text is only shown in the menu. The actual keys come from SetKeyBindings, so
            ' both must be changed together.
            mi.InputGestureText = "Pfeil oben/unten"
            cm.Items.Add(mi)
        End If

        ' The Boolean parameter picks the direction: True moves left and False moves right. It
        ' must match the CommandParameter set on the menu item below, and the key bindings use the
        ' same mapping.
        If _AuswahlVerschieben.CanExecute(True) Then
            mi = New MenuItem()
            mi.Header = Anwendung.Translate("Nach links")
            mi.CommandParameter = True
            mi.Command = _AuswahlVerschieben
            mi.InputGestureText = "Pfeil links"
            cm.Items.Add(mi)
        End If
        If _AuswahlVerschieben.CanExecute(False) Then
            mi = New MenuItem()
            mi.Header = Anwendung.Translate("Nach rechts")
            mi.CommandParameter = False
            mi.Command = _AuswahlVerschieben
            mi.InputGestureText = "Pfeil rechts"
            cm.Items.Add(mi)
        End If

        ' The separator is added only when a mirror or move item comes before it.
        If cm.Items.Count > 0 Then
            cm.Items.Add(New Separator())
        End If

        If _ElementBearbeiten.CanExecute(Nothing) Then
            mi = New MenuItem()
            mi.Header = Anwendung.Translate("Bearbeiten")
            mi.Command = _ElementBearbeiten
            mi.InputGestureText = Anwendung.Translate("Strg-E")
            cm.Items.Add(mi)
        End If

        ' Callers must handle Nothing. This is returned when no command applies to the current
        ' selection.
        If cm.HasItems Then
            Return cm
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Befehls-Verfügbarkeit neu prüfen
    ''' </summary>
    Public Sub RefreshCommands()
        ' Call this after the selection changes, because all three CanExecute results depend on
        ' it.
        _ElementBearbeiten.UpdateCanExecute()
        _AuswahlSpiegeln.UpdateCanExecute()
        _AuswahlVerschieben.UpdateCanExecute()
    End Sub

    ''' <summary>
    ''' Weist einem Fenster Tastenkombinationen zu. 
    ''' </summary>
    ''' <param name="wnd">Diesem Fenster wird die Tastaturzuweisung gegeben. </param>
    Public Sub SetKeyBindings(wnd As Window)
        wnd.InputBindings.Add(New KeyBinding(_ElementBearbeiten, New KeyGesture(System.Windows.Input.Key.E, System.Windows.Input.ModifierKeys.Control)))

        ' Up and Down both trigger the same mirroring. Neither passes a parameter, because
        ' AuswahlSpiegeln ignores it.
        wnd.InputBindings.Add(New KeyBinding(_AuswahlSpiegeln, New KeyGesture(System.Windows.Input.Key.Up)))
        wnd.InputBindings.Add(New KeyBinding(_AuswahlSpiegeln, New KeyGesture(System.Windows.Input.Key.Down)))

        wnd.InputBindings.Add(New KeyBinding(_AuswahlVerschieben, New KeyGesture(System.Windows.Input.Key.Left)) With {.CommandParameter = True})
        wnd.InputBindings.Add(New KeyBinding(_AuswahlVerschieben, New KeyGesture(System.Windows.Input.Key.Right)) With {.CommandParameter = False})
    End Sub

    ''' <summary>
    ''' Element bearbeiten (öffnen)
    ''' </summary>
    Public Class ElementBearbeiten
        Inherits TeamCommand

        Private _Befehle As SLP_Befehle

        Public Sub New(b As SLP_Befehle)
            _Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            If _Befehle.SLPFenster Is Nothing Then Return False
            Dim sel = _Befehle.SLPFenster.Selection
            Return sel IsNot Nothing AndAlso sel.Objekt IsNot Nothing
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                _Befehle.SLPFenster.Selection.Objekt.Edit(_Befehle.SLPFenster)
            Catch ex As Exception
                ' The error is reported instead of thrown, so a failed edit does not escape the
                ' menu or key handler.
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Die Ein- oder Ausgänge eines Elements spiegeln. Nicht anwendbar auf Verteilungen!
    ''' </summary>
    Public Class AuswahlSpiegeln
        Inherits TeamCommand

        Private _Befehle As SLP_Befehle

        Public Sub New(b As SLP_Befehle)
            _Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            If _Befehle.SLPFenster Is Nothing Then Return False
            Dim sel = _Befehle.SLPFenster.Selection
            ' Only inputs and outputs of distributions can be mirrored. An SLPSimpleSelection is
            ' not accepted here.
            Return sel IsNot Nothing AndAlso sel.Objekt IsNot Nothing AndAlso (TypeOf sel Is SLPEingangSelection OrElse TypeOf sel Is SLPAusgangSelection)
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                _Befehle.SLPFenster.AuswahlSpiegeln()
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Ein Element verschieben. Funktioniert auf Verteilungen und Elementen. Damit das Verschieben
    ''' funktioniert, muss das Element als Ausgang selektiert sein. (Bei der Verteilung ist der
    ''' Eingang auch ohne Selektion möglich, da er die einzige verschiebbare Sache aller Elemente ist)
    ''' </summary>
    Public Class AuswahlVerschieben
        Inherits TeamCommand

        Private _Befehle As SLP_Befehle

        Public Sub New(b As SLP_Befehle)
            _Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            If _Befehle.SLPFenster Is Nothing Then Return False
            Dim sel = _Befehle.SLPFenster.Selection
            ' The parameter has to be a Boolean. A menu item or key binding that sets no
            ' CommandParameter leaves this command disabled.
            Return sel IsNot Nothing AndAlso sel.Objekt IsNot Nothing AndAlso (TypeOf sel Is SLPEingangSelection OrElse TypeOf sel Is SLPAusgangSelection) AndAlso TypeOf parameter Is Boolean
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' True moves left and False moves right, as set in CreateContextMenu and
                ' SetKeyBindings.
                Dim b = CBool(parameter)
                _Befehle.SLPFenster.AuswahlVerschieben(b)
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class
End Class

''' <summary>
''' Beschreibt allgemein, welches Element bzw. welcher Ausgang im Stromlaufplan angeklickt wurde
''' </summary>
Public MustInherit Class SLPAbstractSelection
    ''' <summary>
    ''' Liefert das angeklickte Objekt. Niemals Nothing
    ''' </summary>
    Public Property Objekt() As clsObjekt

    ''' <summary>
    ''' Koordinate X des ausgewählten Elements
    ''' </summary>
    Public MustOverride ReadOnly Property KoordinateX() As Integer
    ''' <summary>
    ''' Koordinate Y des ausgewählten Elements
    ''' </summary>
    Public MustOverride ReadOnly Property KoordinateY() As Integer


    Public Sub New(o As clsObjekt)
        Objekt = o
    End Sub
End Class
''' <summary>
''' Ein einfaches Element, keine Verteilung und nicht der Eingang einer Verteilung. 
''' </summary>
Public Class SLPSimpleSelection
    Inherits SLPAbstractSelection

    Public Overrides ReadOnly Property KoordinateX() As Integer
        Get
            Return Objekt.SLPKoordinateX
        End Get
    End Property
    Public Overrides ReadOnly Property KoordinateY() As Integer
        Get
            Return Objekt.SLPKoordinateY
        End Get
    End Property

    Public Sub New(o As clsObjekt)
        MyBase.New(o)

        ' The base constructor runs first, so Objekt is already set when the check runs.
        ' Distributions must use SLPEingangSelection or SLPAusgangSelection instead.
        If TypeOf o Is clsVerteilung Then Throw New ArgumentException("Verteilungen dürfen hiermit nicht behandelt werden")
    End Sub
End Class
''' <summary>
''' Der Eingang einer Verteilung. 
''' </summary>
Public Class SLPEingangSelection
    Inherits SLPAbstractSelection
    Public Overrides ReadOnly Property KoordinateX() As Integer
        Get
            Return Objekt.SLPKoordinateX
        End Get
    End Property
    Public Overrides ReadOnly Property KoordinateY() As Integer
        Get
            Return Objekt.SLPKoordinateY
        End Get
    End Property
    Public Sub New(o As clsVerteilung)
        MyBase.New(o)

    End Sub
End Class
''' <summary>
''' Ein Ausgang einer Verteilung oder eines Elements
''' </summary>
Public Class SLPAusgangSelection
    Inherits SLPAbstractSelection
    ''' <summary>
    ''' The output index is stored as given. It is not checked against the outputs of the
    ''' distribution here.
    ''' </summary>
    Private _Ausgang As Short

    Public Overrides ReadOnly Property KoordinateX() As Integer
        Get
            ' Objekt is a clsVerteilung here because the constructor only accepts one. If Objekt
            ' is later set to another type, DirectCast throws here.
            Return DirectCast(Objekt, clsVerteilung).SLPAbgangKoordinateX(Ausgang)
        End Get
    End Property
    Public Overrides ReadOnly Property KoordinateY() As Integer
        Get
            ' All outputs of a distribution share the Y coordinate of the object itself. Only X
            ' depends on the output.
            Return Objekt.SLPKoordinateY
        End Get
    End Property


    Public Property Ausgang() As Short
        Get
            Return _Ausgang
        End Get
        Set(value As Short)
            _Ausgang = value
        End Set
    End Property

    ''' <summary>
    ''' Erstellt ein neues Selection-Objekt
    ''' </summary>
    Public Sub New(o As clsVerteilung, ausg As Short)
        MyBase.New(o)

        Ausgang = ausg
    End Sub
End Class
