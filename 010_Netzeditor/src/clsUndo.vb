' Keeps the undo and redo history of network edits as two parallel lists of ICommand entries, each
' with its target object, position and parameter. When an edit calls SaveUndo, then Add_Undo, then
' Add_Forward, entry i of both lists belongs to that edit. BefehlsNr counts the edits currently
' applied. Undo and Forward load the stored context into Netz.NetzBefehle, run the command and
' then restore the edit-mode selection. When CanUndo or CanForward flips, the matching command
' gets ExecuteChanged, and SendUndoInfo pushes a position summary to the display.
Option Explicit On

Public Class clsUndo
    Private Netz As clsNetz
    ''' <summary>
    ''' Equals StapelUndo.Count after each non-continuation Add_Undo and each Undo. Forward entries
    ''' at index BefehlsNr and above are the ones that can be redone.
    ''' </summary>
    Private BefehlsNr As Integer = 0

    Private StapelUndo As List(Of clsUndoBefehl) = _
        New List(Of clsUndoBefehl)
    Private StapelForward As List(Of clsForwardBefehl) = _
        New List(Of clsForwardBefehl)

    ''' <summary>
    ''' Holds the inverse of one edit. ZusatzBefehl keeps the entry that was on top before a
    ''' continuation was added, so one undo step can run two commands.
    ''' </summary>
    Private Class clsUndoBefehl
        Public Befehl As System.Windows.Input.ICommand
        Public BezugsObjekt As clsObjekt
        Public BezugsPosition As Short
        Public Parameter As Object
        Public BefehlTyp As clsNetzBearbeiten.BefehlTypFlag
        Public ZusatzBefehl As clsUndoBefehl
    End Class

    ''' <summary>
    ''' Holds the replay of one edit. Its target is looked up again through BezugsID, StartNextID
    ''' resets the ID counter, and ObjektBezeichnung is used only by the info display.
    ''' </summary>
    Private Class clsForwardBefehl
        Public Befehl As System.Windows.Input.ICommand
        Public BezugsID As Integer
        Public BezugsObjekt As clsObjekt
        Public BezugsPosition As Short
        Public Parameter As Object
        Public BefehlTyp As clsNetzBearbeiten.BefehlTypFlag
        Public ZusatzBefehl As clsForwardBefehl
        Public StartNextID As Integer
        Public ObjektBezeichnung As String
    End Class

    Public Sub New(ByVal Netz As clsNetz)
        Me.Netz = Netz
    End Sub

    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return BefehlsNr > 0
        End Get
    End Property

    Public ReadOnly Property CanForward() As Boolean
        Get
            Return BefehlsNr < StapelForward.Count
        End Get
    End Property

    ''' <summary>
    ''' Callers should check CanUndo first. With BefehlsNr 0 the index -1 throws, the catch returns
    ''' False, and the Finally block still runs. RemoveForward also drops the matching forward
    ''' entry, so the undone edit cannot be redone.
    ''' </summary>
    Public Function Undo(Optional ByVal RemoveForward As Boolean = False) As Boolean
        Try
            Dim CanUndoOld As Boolean = CanUndo
            Dim CanForwardOld As Boolean = CanForward

            Dim UndoBefehll As clsUndoBefehl = StapelUndo(BefehlsNr - 1)  'Undo-Befehl aus Stapel
            StapelUndo.RemoveAt(BefehlsNr - 1)
            If RemoveForward Then
                StapelForward.RemoveAt(BefehlsNr - 1)
            End If
            BefehlsNr -= 1
            Dim ZusatzBefehl As clsUndoBefehl
            ' With no edits left applied, the network counts as unchanged.
            If BefehlsNr = 0 Then
                Netz.NetzBefehle.Changed = False
            End If


            ' Befehl ausführen
            '-----------------
            With UndoBefehll
                ' The command reads its target from these shared NetzBefehle fields, so they must
                ' be set before Execute. ORing in the Undo flag marks this call as a reversal of
                ' the recorded type.
                Netz.NetzBefehle.BezugsObjekt = .BezugsObjekt
                Netz.NetzBefehle.BezugsPosition = .BezugsPosition
                Netz.NetzBefehle.BefehlTyp = .BefehlTyp Or clsNetzBearbeiten.BefehlTypFlag.Undo
                ZusatzBefehl = .ZusatzBefehl
                .Befehl.Execute(.Parameter)
            End With


            ' Zusatz-Befehl
            '--------------
            If ZusatzBefehl IsNot Nothing Then
                With ZusatzBefehl
                    Netz.NetzBefehle.BezugsObjekt = .BezugsObjekt
                    Netz.NetzBefehle.BezugsPosition = .BezugsPosition
                    Netz.NetzBefehle.BefehlTyp = .BefehlTyp Or clsNetzBearbeiten.BefehlTypFlag.Undo
                    .Befehl.Execute(.Parameter)
                End With
            End If


            ' Befehls-Eigenschaft CanExcute aktualisieren
            '--------------------------------------------
            If Me.CanUndo <> CanUndoOld Then
                CType(Netz.NetzBefehle.Rueckgaengig, clsNetzBefehle.clsRueckgaengig).ExecuteChanged()
            End If
            If Me.CanForward <> CanForwardOld Then
                CType(Netz.NetzBefehle.Wiederholen, clsNetzBefehle.clsWiederholen).ExecuteChanged()
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            ' Runs after a failure too. It restores BezugsObjekt and BezugsPosition from the
            ' edit-mode selection that the replay overwrote.
            SendUndoInfo()
            With Netz.NetzBefehle
                .BezugsObjekt = .SelectedObjectEditMode
                .BezugsPosition = .SelectedPositionEditMode
            End With
        End Try
    End Function

    ''' <summary>
    ''' Replays StapelForward(BefehlsNr) but changes neither BefehlsNr nor either list. CanUndo and
    ''' CanForward move only if the executed command records entries through this class. With
    ''' nothing to redo, the index is out of range and False is returned.
    ''' </summary>
    Public Function Forward() As Boolean
        Try
            Dim CanUndoOld As Boolean = CanUndo
            Dim CanForwardOld As Boolean = CanForward
            Dim ZusatzBefehl As clsForwardBefehl
            With StapelForward(BefehlsNr)
                ' Resetting NextID to the value SaveUndo captured at recording time makes the
                ' replay hand out IDs from the same start, so re-created objects get the same IDs
                ' again.
                Netz.NextID = .StartNextID
                ' The target is found through its stored ID, not the stored reference, so an
                ' object that an undo re-created under the same ID is still found.
                Netz.NetzBefehle.BezugsObjekt = Netz.GetObjektByID(.BezugsID)
                Netz.NetzBefehle.BezugsPosition = .BezugsPosition
                Netz.NetzBefehle.BefehlTyp = .BefehlTyp Or clsNetzBearbeiten.BefehlTypFlag.Forward
                ZusatzBefehl = .ZusatzBefehl  ' Hier war eine Endlos-Rekursion
                .Befehl.Execute(.Parameter)
            End With
            Netz.NetzBefehle.Changed = True

            ' Zusatz-Befehl
            '--------------
            If ZusatzBefehl IsNot Nothing Then
                With ZusatzBefehl
                    Netz.NextID = .StartNextID
                    Netz.NetzBefehle.BezugsObjekt = Netz.GetObjektByID(.BezugsID)
                    Netz.NetzBefehle.BezugsPosition = .BezugsPosition
                    Netz.NetzBefehle.BefehlTyp = .BefehlTyp Or clsNetzBearbeiten.BefehlTypFlag.Forward
                    .Befehl.Execute(.Parameter)
                End With
            End If

            If Me.CanUndo <> CanUndoOld Then
                CType(Netz.NetzBefehle.Rueckgaengig, clsNetzBefehle.clsRueckgaengig).ExecuteChanged()
            End If
            If Me.CanForward <> CanForwardOld Then
                CType(Netz.NetzBefehle.Wiederholen, clsNetzBefehle.clsWiederholen).ExecuteChanged()
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            SendUndoInfo()
            With Netz.NetzBefehle
                .BezugsObjekt = .SelectedObjectEditMode
                .BezugsPosition = .SelectedPositionEditMode
            End With
        End Try
    End Function

    ''' <summary>
    ''' Holds the Netz.NextID snapshot taken by SaveUndo. Each later Add_Forward copies it into its
    ''' new entry, so SaveUndo has to run before the edit allocates IDs.
    ''' </summary>
    Public StartNextId As Integer

    Public Sub SaveUndo()
        StartNextId = Netz.NextID
    End Sub

    ''' <summary>
    ''' For example, three edits followed by one undo give "2/3".
    ''' </summary>
    Public Function UndoStapelZustand() As String
        Return BefehlsNr.ToString + "/" + StapelForward.Count.ToString
    End Function

    ''' <summary>
    ''' Empties both lists and resets the position. It then raises ExecuteChanged for any flag that
    ''' flipped and refreshes the info display.
    ''' </summary>
    Public Sub Clear()
        Try
            Dim CanUndoOld As Boolean = CanUndo
            Dim CanForwardOld As Boolean = CanForward
            StapelUndo.Clear()
            StapelForward.Clear()
            BefehlsNr = 0
            If Me.CanUndo <> CanUndoOld Then
                CType(Netz.NetzBefehle.Rueckgaengig, clsNetzBefehle.clsRueckgaengig).ExecuteChanged()
            End If
            If Me.CanForward <> CanForwardOld Then
                CType(Netz.NetzBefehle.Wiederholen, clsNetzBefehle.clsWiederholen).ExecuteChanged()
            End If
            SendUndoInfo()
        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With Fortsetzung, the new entry replaces the top entry, keeps it as ZusatzBefehl and leaves
    ''' BefehlsNr unchanged; on an empty stack the continuation is dropped. Otherwise the entry is
    ''' appended and BefehlsNr follows the list length.
    ''' </summary>
    Public Function Add_Undo(Befehl As System.Windows.Input.ICommand, _
                             Objekt As clsObjekt, _
                             Optional ByVal Position As Short = 1, _
                             Optional Parameter As Object = Nothing, _
                             Optional ByVal Fortsetzung As Boolean = False) As Boolean
        Try
            Dim CanUndoOld As Boolean = CanUndo

            Dim BefehlZu As New clsUndoBefehl
            With BefehlZu
                .Befehl = Befehl
                .BezugsObjekt = Objekt
                .BezugsPosition = Position
                .Parameter = Parameter
                ' Stores the command type active at recording time, which Undo later replays with
                ' the Undo flag added.
                .BefehlTyp = Netz.NetzBefehle.BefehlTyp
            End With
            If Fortsetzung Then
                If BefehlsNr >= 1 Then
                    BefehlZu.ZusatzBefehl = StapelUndo(BefehlsNr - 1)
                    StapelUndo(BefehlsNr - 1) = BefehlZu
                End If
            Else
                StapelUndo.Add(BefehlZu)
                BefehlsNr = StapelUndo.Count
            End If

            With Netz.NetzBefehle
                If .NetzEditorLog IsNot Nothing Then
                    ' "U" and "F" tell undo entries from forward entries in the editor log.
                    .NetzEditorLog.AddUndoLog("U", Befehl, Objekt, Position, Parameter, Fortsetzung)
                End If
            End With


            If Me.CanUndo <> CanUndoOld Then
                CType(Netz.NetzBefehle.Rueckgaengig, clsNetzBefehle.clsRueckgaengig).ExecuteChanged()
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    Public Function Add_Forward(Befehl As System.Windows.Input.ICommand, _
                                ByVal InfoClassID As clsDef.enmClassID, _
                                Objekt As clsObjekt, _
                                Optional ByVal Position As Short = 1, _
                                Optional Parameter As Object = Nothing, _
                                Optional ByVal Fortsetzung As Boolean = False) As Boolean
        ' Turns the class ID into its display name with clsETNetz.ClassIDName and hands over to
        ' the string overload.
        Return Add_Forward(Befehl, clsETNetz.ClassIDName(InfoClassID), Objekt, Position, Parameter, Fortsetzung)
    End Function

    Public Function Add_Forward(Befehl As System.Windows.Input.ICommand, _
                                ByVal ObjektBezeichnung As String, _
                                Objekt As clsObjekt, _
                                Optional ByVal Position As Short = 1, _
                                Optional Parameter As Object = Nothing, _
                                Optional ByVal Fortsetzung As Boolean = False) As Boolean
        Try
            Dim CanForwardOld As Boolean = CanForward

            Dim BefehlZu As New clsForwardBefehl
            With BefehlZu
                .Befehl = Befehl
                .StartNextID = StartNextId
                .ObjektBezeichnung = ObjektBezeichnung
                .BezugsObjekt = Objekt
                ' Objekt must not be Nothing, because its ID is read here; a Nothing object ends
                ' in the catch and returns False.
                .BezugsID = Objekt.ID
                .BezugsPosition = Position
                .Parameter = Parameter
                .BefehlTyp = Netz.NetzBefehle.BefehlTyp
            End With

            If Fortsetzung Then
                If BefehlsNr >= 1 Then
                    ' The continuation becomes the ZusatzBefehl of the top forward entry,
                    ' replacing any continuation stored there. With BefehlsNr 0 it is dropped.
                    StapelForward(BefehlsNr - 1).ZusatzBefehl = BefehlZu
                End If
            Else

                ' Drops redo entries past the position and keeps the list shorter than StapelUndo
                ' before the append. Example: after edits 1 to 3 and two undos BefehlsNr is 1. A
                ' new Add_Undo raises StapelUndo.Count and BefehlsNr to 2, this loop cuts
                ' StapelForward from 3 entries to 1, and the append leaves both lists at 2.
                While StapelForward.Count > BefehlsNr OrElse StapelForward.Count >= StapelUndo.Count
                    StapelForward.RemoveAt(StapelForward.Count - 1)
                End While
                StapelForward.Add(BefehlZu)
                BefehlsNr = StapelForward.Count
            End If

            With Netz.NetzBefehle
                If .NetzEditorLog IsNot Nothing Then
                    .NetzEditorLog.AddUndoLog("F", Befehl, Objekt, Position, Parameter, Fortsetzung)
                End If
            End With


            If Me.CanForward <> CanForwardOld Then
                CType(Netz.NetzBefehle.Wiederholen, clsNetzBefehle.clsWiederholen).ExecuteChanged()
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills five rows: position and count, then the undo command and its object, then the redo
    ''' command and its object. Rows that do not apply are blanked. When neither undo nor redo is
    ''' possible, Nothing is sent instead.
    ''' </summary>
    Public Sub SendUndoInfo()
        Try
            If CanUndo OrElse CanForward Then
                Dim InfoZeile(4) As clsDef.stcInfoZeile
                SetInfoZeile(InfoZeile(0), _
                             Anwendung.Translate("Nr.") + " / " + Anwendung.Translate("Anzahl"), _
                             BefehlsNr.ToString + " / " + StapelForward.Count.ToString)
                If CanUndo Then
                    ' The undo rows read StapelForward(BefehlsNr - 1), the forward entry recorded
                    ' for the same edit, because undo entries hold no display name. The redo rows
                    ' read StapelForward(BefehlsNr).
                    SetInfoZeile(InfoZeile(1), Anwendung.Translate("Rückgängig"), InfoBefehlName(BefehlsNr))
                    SetInfoZeile(InfoZeile(2), Anwendung.Translate("Objekt"), InfoObjektName(BefehlsNr))
                Else
                    SetInfoZeile(InfoZeile(1), "", "")
                    SetInfoZeile(InfoZeile(2), "", "")
                End If
                If CanForward Then
                    SetInfoZeile(InfoZeile(3), Anwendung.Translate("Wiederholen"), InfoBefehlName(BefehlsNr + 1))
                    SetInfoZeile(InfoZeile(4), Anwendung.Translate("Objekt"), InfoObjektName(BefehlsNr + 1))
                Else
                    SetInfoZeile(InfoZeile(3), "", "")
                    SetInfoZeile(InfoZeile(4), "", "")
                End If
                Netz.NetzBefehle.EventUndoInfo(InfoZeile)
            Else
                Netz.NetzBefehle.EventUndoInfo(Nothing)
            End If
        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Numbers outside 1 to StapelForward.Count give an empty string. An entry with a continuation
    ''' is labelled "Verschieben", whatever its main command is.
    ''' </summary>
    Private Function InfoBefehlName(ByVal Nr As Integer) As String
        If Nr > 0 AndAlso Nr <= StapelForward.Count Then
            Dim Forward As clsForwardBefehl = StapelForward(Nr - 1)
            If Forward.ZusatzBefehl IsNot Nothing Then
                Return Anwendung.Translate("Verschieben")
            Else
                Return BefehlName(Forward.Befehl)
            End If
        Else
            Return ""
        End If
    End Function
    Private Function InfoObjektName(ByVal Nr As Integer) As String
        Try
            If Nr > 0 AndAlso Nr <= StapelForward.Count Then
                Dim Forward As clsForwardBefehl = StapelForward(Nr - 1)
                Dim Name As String
                ' For a two-part entry, the continuation's object name is shown.
                If Forward.ZusatzBefehl IsNot Nothing Then
                    Name = Forward.ZusatzBefehl.ObjektBezeichnung
                Else
                    Name = Forward.ObjektBezeichnung
                End If
                Return Name
            Else
                Return ""
            End If
        Catch ex As Exception
            AppError.Message(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Identifies the command by reference against the NetzBefehle instances. Bearbeiten and
    ''' Parameter share one label, EinfuegenK is labelled "Kopieren", and any other command gives
    ''' "?".
    ''' </summary>
    Private Function BefehlName(ByVal Befehl As System.Windows.Input.ICommand) As String
        If Befehl Is Netz.NetzBefehle.Ausschneiden Then
            Return Anwendung.Translate("Ausschneiden")
        ElseIf Befehl Is Netz.NetzBefehle.Neu Then
            Return Anwendung.Translate("Neu")
        ElseIf Befehl Is Netz.NetzBefehle.Bearbeiten OrElse Befehl Is Netz.NetzBefehle.Parameter Then
            Return Anwendung.Translate("Bearbeiten")
        ElseIf Befehl Is Netz.NetzBefehle.EinfuegenA Then
            Return Anwendung.Translate("Einfügen")
        ElseIf Befehl Is Netz.NetzBefehle.EinfuegenK Then
            Return Anwendung.Translate("Kopieren")
        Else
            Return "?"
        End If
    End Function

    ''' <summary>
    ''' Fills the array element in place through ByRef. A Nothing value becomes an empty string, and
    ''' the colour is always black.
    ''' </summary>
    Private Sub SetInfoZeile(ByRef InfoZeile As clsDef.stcInfoZeile, _
                           ByVal Name As String, ByVal Wert As String)
        With InfoZeile
            .Name = Name
            .Wert = If(Wert Is Nothing, "", Wert)
            .Farbe = System.Windows.Media.Colors.Black
        End With
    End Sub


End Class
