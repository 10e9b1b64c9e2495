' Builds the commands that act on a distribution layout plan shown in its window, and offers them
' as a context menu and as keyboard shortcuts. The constructor creates one instance of each nested
' command. Each instance keeps a back reference to this object and, when invoked, reads the plan
' and the window's selected object through it. Editing, deleting and auto-aligning depend on that
' selection, while adding depends only on the object-type value passed as the command parameter.
' Exceptions thrown in any Execute are reported through AppError.Message and are not rethrown.
Option Explicit On
Option Strict On

Imports Netzeditor
Imports WPFControls
Imports InstromKernel
Imports Netz_GUI
Imports SyviNor
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Stellt die Objekt-spezifischen Commands auf dem VAP-Forms bereit, die
''' z.B. in einem Kontextmenü verwendet werden können.
''' </summary>
Public Class VAP_Befehle
    '+++ Allgemeine Eigenschaften
    Private _wnd As VerteilerAufbauplanFenster
    Private _VAP As VerteilerAufbauplan
    Public ReadOnly Property VAP As VerteilerAufbauplan
        Get
            Return Me._VAP
        End Get
    End Property

    ''' <summary>
    ''' Window whose SelectedObjekt is read by the edit, delete and align commands in both
    ''' CanExecute and Execute.
    ''' </summary>
    Public ReadOnly Property VAPFenster As VerteilerAufbauplanFenster
        Get
            Return Me._wnd
        End Get
    End Property

    '+++ Commands
    Private _ElementBearbeiten As ElementBearbeiten
    Public ReadOnly Property cmdElementBearbeiten As ElementBearbeiten
        Get
            Return Me._ElementBearbeiten
        End Get
    End Property

    Private _ElementLoeschen As ElementLoeschen
    Public ReadOnly Property cmdElementLoeschen As ElementLoeschen
        Get
            Return Me._ElementLoeschen
        End Get
    End Property

    Private _VAPObjektHinzufuegen As VAPObjektHinzufuegen
    Public ReadOnly Property cmdVAPObjektHinzufuegen As VAPObjektHinzufuegen
        Get
            Return Me._VAPObjektHinzufuegen
        End Get
    End Property

    Private _VerteilerfeldAutoAusrichten As VerteilerfeldAutoAusrichten
    Public ReadOnly Property cmdVerteilerfeldAutoAusrichten As VerteilerfeldAutoAusrichten
        Get
            Return Me._VerteilerfeldAutoAusrichten
        End Get
    End Property

    '+++ Methoden
    Public Sub New(p As VerteilerAufbauplan, wnd As VerteilerAufbauplanFenster)
        ' Only the plan is checked for Nothing; the window is stored exactly as passed in.
        If p Is Nothing Then
            Throw New ArgumentNullException("Aufbauplan")
        Else
            Me._VAP = p
            Me._wnd = wnd
            ' Each command receives Me but only stores it. The plan and window are read later,
            ' when the command is queried or executed.
            Me._ElementBearbeiten = New ElementBearbeiten(Me)
            Me._ElementLoeschen = New ElementLoeschen(Me)
            Me._VAPObjektHinzufuegen = New VAPObjektHinzufuegen(Me)
            Me._VerteilerfeldAutoAusrichten = New VerteilerfeldAutoAusrichten(Me)
        End If
    End Sub

    ''' <summary>
    ''' Selection-dependent entries are added only if their command is executable while the menu is
    ''' being built, so the menu reflects the selection at that moment.
    ''' </summary>
    Public Function CreateContextMenu() As ContextMenu
        Dim UI As New ContextMenu()
        Dim m As MenuItem

        'Auto-Ausrichten
        If Me._VerteilerfeldAutoAusrichten.CanExecute(Nothing) Then
            m = New MenuItem
            m.Header = Anwendung.Translate("Elemente ausrichten")
            m.Command = Me._VerteilerfeldAutoAusrichten
            ' This text is only displayed; the actual shortcuts are registered by SetKeyBindings.
            m.InputGestureText = Anwendung.Translate("Strg-A")

            UI.Items.Add(m)
        End If

        'Bearbeiten
        If Me._ElementBearbeiten.CanExecute(Nothing) Then
            m = New MenuItem
            m.Header = Anwendung.Translate("Bearbeiten")
            m.Command = Me._ElementBearbeiten
            m.InputGestureText = Anwendung.Translate("Strg-E")

            UI.Items.Add(m)
        End If

        'Löschen
        If Me._ElementLoeschen.CanExecute(Nothing) Then
            m = New MenuItem
            m.Header = Anwendung.Translate("Löschen")
            m.Command = Me._ElementLoeschen
            m.InputGestureText = Anwendung.Translate("Entf")
            UI.Items.Add(m)
        End If

        ' The separator goes in only if at least one selection entry precedes it. For example,
        ' with nothing selected the menu starts directly with the Neu entry.
        If UI.Items.Count > 0 Then
            UI.Items.Add(New Separator)
        End If

        'Neu anlegen
        m = New MenuItem
        m.Header = Anwendung.Translate("Neu")

        ' Each VAPIDs value becomes a submenu entry labelled with its enum name. The value itself
        ' is the CommandParameter, which is exactly what VAPObjektHinzufuegen.CanExecute tests
        ' for.
        For Each value As Object In System.Enum.GetValues(GetType(AbstractVAPObject.VAPIDs))
            Dim mItem As New MenuItem
            mItem.Header = value.ToString
            mItem.CommandParameter = value
            mItem.Command = Me._VAPObjektHinzufuegen

            m.Items.Add(mItem)
        Next
        UI.Items.Add(m)

        ' The Neu entry is always added above, so this branch always returns the menu.
        If UI.HasItems Then
            Return UI
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' VAPObjektHinzufuegen is not refreshed here because its CanExecute depends only on the
    ''' parameter, not on the selection.
    ''' </summary>
    Public Sub RefreshCommands()
        Me._ElementBearbeiten.UpdateCanExecute()
        Me._VerteilerfeldAutoAusrichten.UpdateCanExecute()
        Me._ElementLoeschen.UpdateCanExecute()
    End Sub

    ''' <summary>
    ''' Registers Ctrl+E, Ctrl+A and Delete on the given window, matching the gesture texts shown in
    ''' the context menu.
    ''' </summary>
    Public Sub SetKeyBindings(wnd As Window)
        wnd.InputBindings.Add(New KeyBinding(_ElementBearbeiten, New KeyGesture(Input.Key.E, Input.ModifierKeys.Control)))
        wnd.InputBindings.Add(New KeyBinding(_VerteilerfeldAutoAusrichten, New KeyGesture(Input.Key.A, Input.ModifierKeys.Control)))
        wnd.InputBindings.Add(New KeyBinding(_ElementLoeschen, New KeyGesture(Input.Key.Delete)))
    End Sub

    '++++++++++++++++++++++++++++++++++++++++++
    '+++++++++++ EINZELNE KOMMANDOS +++++++++++
    '++++++++++++++++++++++++++++++++++++++++++
    Public Class ElementBearbeiten
        Inherits TeamCommand
        Private _Befehle As VAP_Befehle
        Public Sub New(b As VAP_Befehle)
            Me._Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim o As Netzeditor.IVAP_Objekt = Me._Befehle.VAPFenster.SelectedObjekt
            ' An object that is selected but not contained in this plan disables the command.
            Return o IsNot Nothing AndAlso _Befehle.VAP.Contains(o)
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' UpdateVAP runs only when Edit returns True, so an edit reported as unchanged
                ' triggers no update.
                If Me._Befehle.VAPFenster.SelectedObjekt.Edit(Me._Befehle.VAPFenster) Then
                    Me._Befehle.VAPFenster.UpdateVAP()
                End If
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class ElementLoeschen
        Inherits TeamCommand
        Private _Befehle As VAP_Befehle
        Public Sub New(b As VAP_Befehle)
            Me._Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim o As Netzeditor.IVAP_Objekt = Me._Befehle.VAPFenster.SelectedObjekt
            Return o IsNot Nothing AndAlso _Befehle.VAP.Contains(o)
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                Dim o As Netzeditor.IVAP_Objekt = Me._Befehle.VAPFenster.SelectedObjekt
                ' The selection is cleared before removal, so afterwards the selection-based
                ' commands find no selected object.
                Me._Befehle.VAPFenster.SelectedObjekt = Nothing
                Me._Befehle.VAP.Remove(o, True, True)
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class VAPObjektHinzufuegen
        Inherits TeamCommand
        Private _Befehle As VAP_Befehle
        Public Sub New(b As VAP_Befehle)
            Me._Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Only a VAPIDs value, as set by the Neu submenu entries, enables the command. Nothing
            ' or any other type disables it.
            Return parameter IsNot Nothing AndAlso TypeOf parameter Is AbstractVAPObject.VAPIDs
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' The new object gets the plan's next free VAP ID and the ID of the plan's
                ' Verteilerplan, and is then handed to the window to be added.
                Dim o As AbstractVAPObject = AbstractVAPObject.Create(DirectCast(parameter, AbstractVAPObject.VAPIDs), Me._Befehle.VAP.GetNextVAPID, Me._Befehle.VAP.Verteilerplan.ID)
                Me._Befehle.VAPFenster.AddVAPObject(o)
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class VerteilerfeldAutoAusrichten
        Inherits TeamCommand
        Private _Befehle As VAP_Befehle
        Public Sub New(b As VAP_Befehle)
            Me._Befehle = b
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim o As Netzeditor.IVAP_Objekt = Me._Befehle.VAPFenster.SelectedObjekt
            ' Alignment applies only to a selected VAP_Verteilerfeld that belongs to this plan.
            Return o IsNot Nothing AndAlso _Befehle.VAP.Contains(o) AndAlso TypeOf o Is VAP_Verteilerfeld
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' The cast relies on the type check in CanExecute. If the selection changed in
                ' between, the cast fails and the Catch reports the error.
                DirectCast(Me._Befehle.VAPFenster.SelectedObjekt, VAP_Verteilerfeld).AutoAusrichtung()
                ' After alignment only the plan control is refreshed, unlike editing, which calls
                ' UpdateVAP.
                Me._Befehle.VAPFenster.PlanCtrl.Refresh()
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class
End Class
