' Provides the network editor's commands for distribution plans. They add selected network objects
' to the active plan or remove them, select an object's surroundings, switch the active plan, and
' create a new plan. All of them share the EditorControl passed to the constructor and the
' VerteilerplanManager.Instance singleton, whose SelectedPlan is the active plan they read and
' change. Every CanExecute requires the editor to be in topology-editing mode with a net loaded.
' Most also require an object selection in that mode, and add and remove additionally need an
' active plan. CreateContextMenu assembles the entries from this state at build time, and
' RefreshCommands asks all six commands to update their availability.
Option Explicit On
Option Strict On

Imports Netzeditor
Imports WPFControls
Imports InstromKernel
Imports Netz_GUI
Imports SyviNor
Imports System.Windows.Controls
Imports System.Windows

Public Class Verteilerplan_Befehle
    Private _ec As EditorControl
    Public ReadOnly Property EditorControl As EditorControl
        Get
            Return _ec
        End Get
    End Property

    Private _AddToVerteilerplan As AddToVerteilerplan
    Public ReadOnly Property cmdAddToVerteilerplan As AddToVerteilerplan
        Get
            Return _AddToVerteilerplan
        End Get
    End Property

    Private _RemoveFromVerteilerplan As RemoveFromVerteilerplan
    Public ReadOnly Property cmdRemoveFromVerteilerplan As RemoveFromVerteilerplan
        Get
            Return _RemoveFromVerteilerplan
        End Get
    End Property

    Private _SelectUmgebung As SelectUmgebung
    Public ReadOnly Property cmdSelectUmgebung As SelectUmgebung
        Get
            Return _SelectUmgebung
        End Get
    End Property

    Private _ActivateVerteilerplan As ActivateVerteilerplan
    Public ReadOnly Property cmdActivateVerteilerplant As ActivateVerteilerplan
        Get
            Return _ActivateVerteilerplan
        End Get
    End Property

    Private _ActivateVerteilerplanForObjekt As ActivateVerteilerplanForObjekt
    Public ReadOnly Property cmdActivateVerteilerplanForObjekt As ActivateVerteilerplanForObjekt
        Get
            Return _ActivateVerteilerplanForObjekt
        End Get
    End Property

    Private _NewVerteilerplan As NewVerteilerplan
    Public ReadOnly Property cmdNewVerteilerplan As NewVerteilerplan
        Get
            Return _NewVerteilerplan
        End Get
    End Property

    ''' <summary>
    ''' Each nested command reads EditorControl from this object whenever it is queried, so the
    ''' control must be set before the commands are used.
    ''' </summary>
    Public Sub New(ec As EditorControl)
        If ec Is Nothing Then
            Throw New ArgumentNullException("EditorControl")
        Else
            Me._ec = ec
            Me._AddToVerteilerplan = New AddToVerteilerplan(Me)
            Me._RemoveFromVerteilerplan = New RemoveFromVerteilerplan(Me)
            Me._SelectUmgebung = New SelectUmgebung(Me)
            Me._ActivateVerteilerplan = New ActivateVerteilerplan(Me)
            Me._ActivateVerteilerplanForObjekt = New ActivateVerteilerplanForObjekt(Me)
            Me._NewVerteilerplan = New NewVerteilerplan(Me)
        End If
    End Sub

    Public Sub RefreshCommands()
        Me._AddToVerteilerplan.UpdateCanExecute()
        Me._RemoveFromVerteilerplan.UpdateCanExecute()
        Me._SelectUmgebung.UpdateCanExecute()
        Me._ActivateVerteilerplan.UpdateCanExecute()
        Me._ActivateVerteilerplanForObjekt.UpdateCanExecute()
        Me._NewVerteilerplan.UpdateCanExecute()
    End Sub

    ''' <summary>
    ''' The ec parameter is only checked for Nothing. The entries themselves act through the
    ''' EditorControl stored in the constructor.
    ''' </summary>
    Public Function CreateContextMenu(ec As EditorControl) As ContextMenu
        Dim UI As New ContextMenu()
        Dim m As MenuItem
        Dim first As Boolean = False

        If ec IsNot Nothing Then
            ' Unlike the remove entry, this entry is added without checking CanExecute, so it may
            ' appear while its command is not executable.
            m = New MenuItem
            m.Header = "Zum aktiven Verteilerplan hinzufügen"
            m.Command = Me._AddToVerteilerplan
            m.InputGestureText = Anwendung.Translate("Doppelklick")

            UI.Items.Add(m)
            first = True

            ' The remove entry appears only if at least one selected object belongs to the active
            ' plan.
            If Me._RemoveFromVerteilerplan.CanExecute(Nothing) Then
                m = New MenuItem()
                m.Header = "Aus aktivem Verteilerplan entfernen"
                m.Command = Me._RemoveFromVerteilerplan
                m.InputGestureText = Anwendung.Translate("Doppelklick")

                UI.Items.Add(m)

                first = True
            End If

            ' Because the add entry is always added above, first is True here and the separator is
            ' always inserted.
            If first Then
                UI.Items.Add(New Separator)
                first = False
            End If


            m = New MenuItem
            m.Header = "Umgebung auswählen"
            m.Command = Me._SelectUmgebung

            UI.Items.Add(m)

            ' Offered only when the first selected object belongs to a plan other than the active
            ' one.
            If Me._ActivateVerteilerplanForObjekt.CanExecute(Nothing) Then
                m = New MenuItem
                m.Header = "Verteilerplan des Objektes aktivieren"
                m.Command = Me._ActivateVerteilerplanForObjekt
                m.InputGestureText = Anwendung.Translate("Mittlere MT")

                UI.Items.Add(m)
            End If
            UI.Items.Add(New Separator)

            m = New MenuItem
            m.Header = Anwendung.Translate("Verteilerplan aktivieren")
            ' One submenu entry per plan, carrying the plan as CommandParameter.
            ' ActivateVerteilerplan.CanExecute then rejects the entry of the plan that is already
            ' active.
            For Each plan As Verteilerplan In VerteilerplanManager.Instance.Plaene
                Dim sm As New MenuItem
                sm.Header = plan.Bezeichnung
                sm.CommandParameter = plan
                sm.Command = Me._ActivateVerteilerplan

                m.Items.Add(sm)
            Next
            ' The submenu is shown for more than one plan. With a single plan it is shown only
            ' when no plan is active, since otherwise there is nothing to switch to.
            If m.Items.Count > 1 OrElse (m.Items.Count = 1 AndAlso VerteilerplanManager.Instance.SelectedPlan Is Nothing) Then
                UI.Items.Add(m)
            End If

            m = New MenuItem
            m.Header = "Neuer Verteilerplan"
            m.Command = Me._NewVerteilerplan

            UI.Items.Add(m)

        End If

        ' The menu is empty, and Nothing is returned, only when ec was Nothing.
        If UI.HasItems Then
            Return UI
        Else
            Return Nothing
        End If
    End Function

    Public Class AddToVerteilerplan
        Inherits WPFControls.TeamCommand
        Private _Befehle As Verteilerplan_Befehle
        Public Sub New(b As Verteilerplan_Befehle)
            Me._Befehle = b
        End Sub

        ''' <summary>
        ''' AndAlso short-circuits, so HasObjectSelection is never called on a Net that is Nothing,
        ''' and the loop below runs only with an active plan.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim ec As EditorControl = Me._Befehle.EditorControl
            Dim plan As Verteilerplan = VerteilerplanManager.Instance.SelectedPlan

            Dim result As Boolean = True
            result = result AndAlso plan IsNot Nothing
            result = result AndAlso ec.EditorModus = EditorModus.TopologieEditieren
            result = result AndAlso ec.Net IsNot Nothing
            result = result AndAlso ec.Net.HasObjectSelection(EditorModus.TopologieEditieren)

            If result Then
                Dim objekte As IList(Of clsObjekt) = ec.Net.SelectedObjects(EditorModus.TopologieEditieren)
                result = result AndAlso objekte.Count > 0
                ' At least one selected object must be insertable into the active plan and not yet
                ' contained in it.
                Dim oneInsertable As Boolean = False
                For Each o As clsObjekt In objekte
                    If plan.CanInsert(o) AndAlso Not plan.Contains(o) Then
                        oneInsertable = True
                        Exit For
                    End If
                Next
                ' A single selected consumer that is not suitable for distribution plans overrides
                ' the loop result. For example, one such consumer alone disables the command, but
                ' together with another insertable object it does not.
                If objekte.Count = 1 Then
                    If TypeOf objekte(0) Is clsVerbraucher Then
                        If Not DirectCast(objekte(0), clsVerbraucher).IsVerteilerplanGeeignet Then
                            oneInsertable = False
                        End If
                    End If
                End If
                result = result AndAlso oneInsertable
            End If

            Return result
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                Dim ec As EditorControl = Me._Befehle.EditorControl
                Dim net As clsNetz = ec.Net

                Dim plan As Verteilerplan = VerteilerplanManager.Instance.SelectedPlan

                ' The whole selection is passed, including objects that CanExecute found not
                ' insertable or already contained.
                plan.AddFromAnlagenplan(net.SelectedObjects(EditorModus.TopologieEditieren), True)

            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class RemoveFromVerteilerplan
        Inherits WPFControls.TeamCommand
        Private _Befehle As Verteilerplan_Befehle
        Public Sub New(b As Verteilerplan_Befehle)
            Me._Befehle = b
        End Sub

        ''' <summary>
        ''' Enabled when any selected object's VerteilerplanID equals the active plan's ID. For
        ''' example, with the active ID 4 and selected IDs 2 and 4, the command is enabled.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim ec As EditorControl = Me._Befehle.EditorControl
            Dim plan As Verteilerplan = VerteilerplanManager.Instance.SelectedPlan
            Dim result As Boolean = True

            result = result AndAlso plan IsNot Nothing
            result = result AndAlso ec.EditorModus = EditorModus.TopologieEditieren
            result = result AndAlso ec.Net IsNot Nothing
            result = result AndAlso ec.Net.HasObjectSelection(EditorModus.TopologieEditieren)

            If result Then
                'Nur wenn die Auswahl Objekte enthält, die zum aktiven VPlan gehören, kann das Kommando ausgeführt werden
                Dim ObjektAusAktuellemVPlan As Boolean = False
                For Each o As clsObjekt In ec.Net.SelectedObjects(EditorModus.TopologieEditieren)
                    If o.VerteilerplanID = plan.ID Then ObjektAusAktuellemVPlan = True
                Next
                result = result AndAlso ObjektAusAktuellemVPlan
            End If

            Return result
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' Nothing is removed unless the user answers Yes.
                If Anwendung.Rueckfrage("Sollen die ausgewählten Objekte aus dem aktiven Verteilerplan entfernt werden?", _
                                             "Dabei wird auch eine Platzierung der Elemente im Verteileraufbauplan gelöscht." & vbNewLine & vbNewLine & _
                                             "Hinweis: Objekte, die zu einem inaktiven Verteilerplan gehören, werden nicht entfernt!", _
                                             MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then
                    Dim ec As EditorControl = Me._Befehle.EditorControl
                    Dim net As clsNetz = ec.Net

                    Dim plan As Verteilerplan = VerteilerplanManager.Instance.SelectedPlan

                    ' The whole selection is passed, including objects whose VerteilerplanID
                    ' differs from the active plan's.
                    plan.Remove(net.SelectedObjects(EditorModus.TopologieEditieren), True)
                End If


            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class SelectUmgebung
        Inherits WPFControls.TeamCommand
        Private _Befehle As Verteilerplan_Befehle
        Public Sub New(b As Verteilerplan_Befehle)
            _Befehle = b
        End Sub

        ''' <summary>
        ''' Unlike add and remove, this command needs no active plan, only a selection in
        ''' topology-editing mode.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim ec As EditorControl = Me._Befehle.EditorControl
            Dim result As Boolean = True

            result = result AndAlso ec.EditorModus = EditorModus.TopologieEditieren
            result = result AndAlso ec.Net IsNot Nothing
            result = result AndAlso ec.Net.HasObjectSelection(EditorModus.TopologieEditieren)

            Return result
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                Dim ec As EditorControl = Me._Befehle.EditorControl
                Dim net As clsNetz = ec.Net

                ' The selection is read once before the loop. SelectObjects is then called once
                ' per selected object, each time with that object's surroundings as computed by
                ' Verteilerplan.GetUmgebung.
                Dim selObjects As IList(Of clsObjekt) = net.SelectedObjects(EditorModus.TopologieEditieren)
                For Each o As clsObjekt In selObjects
                    DirectCast(net.NetzBefehle, clsNetzBearbeiten).SelectObjects(EditorModus.TopologieEditieren, Verteilerplan.GetUmgebung(net, o))
                Next
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class ActivateVerteilerplan
        Inherits WPFControls.TeamCommand
        Private _Befehle As Verteilerplan_Befehle
        Public Sub New(b As Verteilerplan_Befehle)
            Me._Befehle = b
        End Sub

        ''' <summary>
        ''' Plans are compared by ID, not by reference. For example, with active plan ID 3, a
        ''' parameter with ID 3 disables the entry and ID 5 enables it. With no active plan, any
        ''' Verteilerplan is accepted.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim result As Boolean = True

            Dim ec As EditorControl = Me._Befehle.EditorControl

            Dim selectedPlan As Verteilerplan = VerteilerplanManager.Instance.SelectedPlan

            result = result AndAlso ec.EditorModus = EditorModus.TopologieEditieren
            result = result AndAlso ec.Net IsNot Nothing
            result = result AndAlso parameter IsNot Nothing
            result = result AndAlso TypeOf parameter Is Verteilerplan
            If result Then
                Dim neuAktiverPlan As Verteilerplan = DirectCast(parameter, Verteilerplan)
                If selectedPlan IsNot Nothing Then
                    result = result AndAlso Not neuAktiverPlan.ID = selectedPlan.ID
                End If
            End If

            Return result
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' The parameter becomes the manager's active plan directly; its type was checked
                ' in CanExecute.
                VerteilerplanManager.Instance.SelectedPlan = DirectCast(parameter, Verteilerplan)
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class ActivateVerteilerplanForObjekt
        Inherits WPFControls.TeamCommand
        Private _Befehle As Verteilerplan_Befehle
        Public Sub New(b As Verteilerplan_Befehle)
            Me._Befehle = b
        End Sub

        ''' <summary>
        ''' Only the first selected object is considered. A VerteilerplanID of -1 is treated as not
        ''' belonging to any plan. For example, an object with ID 5 is accepted when plan 2 is
        ''' active or no plan is active, and rejected when plan 5 is active.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim result As Boolean = True

            Dim ec As EditorControl = Me._Befehle.EditorControl

            Dim selectedPlan As Verteilerplan = VerteilerplanManager.Instance.SelectedPlan

            result = result AndAlso ec.EditorModus = EditorModus.TopologieEditieren
            result = result AndAlso ec.Net IsNot Nothing

            Dim o As clsObjekt

            'Bedingungen: Objekte gehören zu einem Verteilerplan
            '             Das aktive Objekt gehört nicht zum aktiven Verteilerplan
            '             Es wird ein Objekt selektiert.
            If result Then
                Dim selection As IList(Of clsObjekt) = ec.Net.SelectedObjects(EditorModus.TopologieEditieren)

                result = result AndAlso selection.Count > 0
                If result Then
                    o = selection(0)
                    result = result AndAlso Not o.VerteilerplanID = -1
                    If result AndAlso selectedPlan IsNot Nothing Then
                        result = result AndAlso Not o.VerteilerplanID = selectedPlan.ID
                    End If
                End If
            End If

            Return result
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                Dim o As clsObjekt
                Dim ec As EditorControl = Me._Befehle.EditorControl

                Dim objektFromPlan As Verteilerplan

                Dim selection As IList(Of clsObjekt) = ec.Net.SelectedObjects(EditorModus.TopologieEditieren)
                o = selection(0)
                ' The plan is looked up in the manager by the object's VerteilerplanID and made
                ' active as returned.
                objektFromPlan = VerteilerplanManager.Instance(o.VerteilerplanID)
                VerteilerplanManager.Instance.SelectedPlan = objektFromPlan
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class

    Public Class NewVerteilerplan
        Inherits WPFControls.TeamCommand
        Private _Befehle As Verteilerplan_Befehle
        Public Sub New(b As Verteilerplan_Befehle)
            Me._Befehle = b
        End Sub

        ''' <summary>
        ''' Needs neither a selection nor an active plan, only topology-editing mode and a loaded
        ''' net.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim result As Boolean = True

            Dim ec As EditorControl = Me._Befehle.EditorControl

            result = result AndAlso ec.EditorModus = EditorModus.TopologieEditieren
            result = result AndAlso ec.Net IsNot Nothing

            Return result
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Try
                ' The main window is passed to AddPlanNew. The active plan changes only when a
                ' plan is returned; on Nothing the current plan stays active.
                Dim neuerAktiverPlan As Verteilerplan = VerteilerplanManager.Instance.AddPlanNew(Application.Current.MainWindow)
                If neuerAktiverPlan IsNot Nothing Then
                    VerteilerplanManager.Instance.SelectedPlan = neuerAktiverPlan
                End If
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
    End Class
End Class
