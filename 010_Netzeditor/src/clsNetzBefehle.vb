' Exposes the network editor's editing actions as WPF ICommand objects. Every command field is
' built with this instance and works through its BezugsObjekt, BezugsPosition, Undo store, Changed
' flag and the shared Zwischenablage. Most Execute methods follow one path: log through
' NetzEditorLog if present, call Undo.SaveUndo, pick an enmEinfuegen kind and run a helper that
' rewires objects with Netz.Connect and Disconnect, then raise NetzNeuzeichnen and call
' BefehlReset in Finally. Helpers record the inverse step with Undo.Add_Undo and the replay step
' with Add_Forward unless Undo_Befehl or Forward_Befehl shows the command is itself being
' replayed. Cut and paste are paired: cut helpers record an EinfuegenA undo, paste helpers an
' Ausschneiden undo, both tagged with the same kind. Dialogs, measuring, redrawing and undo
' display are left to the events declared first.
Imports InstromKernel
Imports System.Windows.Input

Public Class clsNetzBefehle
    Inherits clsNetzBearbeiten

    'Ereignisschnittstelle============================================================================================================================
    Public Event NetzNeuzeichnen(ByVal CreateVisuals As Boolean) 'Mit Optional CreateVisuals=False kann das Symbolrefreh umgangen werden
    ''' <summary>
    ''' Not raised by any command shown here; it is only reachable through EventObjektMarkiert.
    ''' </summary>
    Public Event ObjektMarkiert(ByVal MarkiertesObjekt As IParam)
    ''' <summary>
    ''' The ByRef ok lets the handler report whether the edit was confirmed. clsBearbeiten passes
    ''' its own ok field and branches on the value the handler leaves in it.
    ''' </summary>
    Public Event ObjektBearbeiten(ByVal ParamObjekt As IParam, ByRef ok As Boolean)
    ''' <summary>
    ''' Raised by clsMessen with the current BezugsObjekt converted to clsObjekt.IStrom.
    ''' </summary>
    Public Event MessenAusfuehren(ByVal verteilung As clsObjekt.IStrom)
    Public Event EditiermodusAktivieren()
    ''' <summary>
    ''' The info array is passed ByRef, so a handler can replace it and the caller of EventUndoInfo
    ''' sees the replacement.
    ''' </summary>
    Public Event UndoInfo(ByRef Info() As stcInfoZeile)

    ''' <summary>
    ''' RaiseEvent only works inside the declaring class, so these public wrappers let the nested
    ''' command classes raise events on the instance they hold. Every redraw requested through this
    ''' wrapper passes True for CreateVisuals, so symbols are always rebuilt this way.
    ''' </summary>
    Public Sub EventNetzNeuzeichnen()
        RaiseEvent NetzNeuzeichnen(True)
    End Sub
    ''' <summary>
    ''' ok is forwarded ByRef end to end, so the value the event handler assigns reaches the
    ''' variable the caller passed in.
    ''' </summary>
    Public Sub EventObjektBearbeiten(ByVal ParamObjekt As IParam, ByRef ok As Boolean)
        RaiseEvent ObjektBearbeiten(ParamObjekt, ok)
    End Sub
    Public Sub EventObjektMarkiert(ByVal MarkiertesObjekt As IParam)
        RaiseEvent ObjektMarkiert(MarkiertesObjekt)
    End Sub
    Public Sub EventMessenAusfuehren(ByVal verteilung As clsObjekt.IStrom)
        RaiseEvent MessenAusfuehren(verteilung)
    End Sub
    Public Sub EventEditiermodusAktivieren()
        RaiseEvent EditiermodusAktivieren()
    End Sub
    Public Sub EventUndoInfo(ByRef Info() As stcInfoZeile)
        RaiseEvent UndoInfo(Info)
    End Sub


    'Property Deklaration==============================================================================================================================
    Public Speichern As ICommand = New clsSpeichern(Me)
    ''' <summary>
    ''' These command fields are created once, during construction, and bound to this instance. Undo
    ''' and forward entries name them (Ausschneiden, EinfuegenA, EinfuegenK, Neu, Parameter) as the
    ''' command that replays an entry. Swapping a field at runtime therefore changes how entries
    ''' recorded earlier get replayed.
    ''' </summary>
    Public Rueckgaengig As ICommand = New clsRueckgaengig(Me)
    Public Wiederholen As ICommand = New clsWiederholen(Me)
    Public Bearbeiten As ICommand = New clsBearbeiten(Me)
    Public Messen As ICommand = New clsMessen(Me)
    Public Neu As ICommand = New clsNeu(Me)
    Public Ausschneiden As ICommand = New clsAusschneiden(Me)
    Public Kopieren As ICommand = New clsKopieren(Me)
    ''' <summary>
    ''' EinfuegenA inserts the passed object itself, while EinfuegenK inserts a copy made by
    ''' KopiereTeilnetz or Clone. After a K paste, the source object stays unattached and can be
    ''' pasted again.
    ''' </summary>
    Public EinfuegenA As ICommand = New clsEinfuegenA(Me)
    Public EinfuegenK As ICommand = New clsEinfuegenK(Me)
    Public WriteLogFile As ICommand = New clsWriteLogFile(Me)
    Public Parameter As ICommand = New clsParameter(Me)

    ''' <summary>
    ''' Stays Nothing unless the application setting NetzEditorLogFile is on. Every use below checks
    ''' IsNot Nothing first, so logging is optional throughout.
    ''' </summary>
    Public NetzEditorLog As clsNetzEditorLog

    'Konstruktor & Destruktor =========================================================================================================================
    Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz)
        ' The log is built from Me.Netz, so it has to be created after MyBase.New has run with the
        ' given net.
        If Anwendung.Programm.NetzEditorLogFile Then
            NetzEditorLog = New clsNetzEditorLog(Me.Netz)
        End If
    End Sub

    'Spezifische Befehlsklasse =========================================================================================================================
    Private Class clsSpeichern
        Implements ICommand


        ''' <summary>
        ''' Set once by the constructor. Execute reads the net state through it and resets it when
        ''' done.
        ''' </summary>
        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' Saving is offered only while Changed is True. Changed is set by the edit helpers
            ' below when they record a fresh forward step.
            Return NetzBefehle.Changed
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            ' The inner Catch reports the error and sets ok to False. The outer Catch only sees
            ' exceptions raised while that handler runs. Either way BefehlReset is reached through
            ' Finally.
            Try
                Try
                    If NetzBefehle.NetzEditorLog IsNot Nothing Then
                        NetzBefehle.NetzEditorLog.BefehlLog("S", Nothing)
                    End If

                    ' The parameter must be a clsProjekt. Any other type fails this implicit
                    ' conversion, and Nothing fails on the next line; both land in the inner Catch
                    ' with ok False.
                    Dim Projekt As clsProjekt = parameter
                    ok = Projekt.VorhandenenAnlagenplanSpeichern(Netz, True)

                Catch ex As Exception
                    AppError.Message(ex, False)
                    ok = False
                End Try
            Catch ex As Exception
                AppError.Message(ex, False)
            Finally
                ' BefehlReset runs in Finally, after success, after a reported failure and after
                ' an early exception alike. Every command in this class that edits the net ends
                ' the same way.
                NetzBefehle.BefehlReset()
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Unlike most commands here it is Public and has ExecuteChanged, so the owner can raise
    ''' CanExecuteChanged after the undo stack moves.
    ''' </summary>
    Public Class clsRueckgaengig
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' Enabled exactly while the undo store reports a step to take back.
            Return NetzBefehle.Undo.CanUndo
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        ''' <summary>
        ''' The only way CanExecuteChanged is raised for this command. Callers use it so bound
        ''' controls query CanExecute again.
        ''' </summary>
        Public Sub ExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End Sub


        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            With NetzBefehle
                Try
                    If .NetzEditorLog IsNot Nothing Then
                        ' The undo store is logged before the step is taken, so the log shows the
                        ' state the undo started from.
                        .NetzEditorLog.UndoLog("R", .Undo)
                    End If

                    ' Execute can be called without CanExecute being checked first, so CanUndo is
                    ' tested again. With nothing to undo, ok keeps its previous value and no
                    ' redraw happens.
                    If NetzBefehle.Undo.CanUndo Then
                        ok = NetzBefehle.Undo.Undo(False)
                        NetzBefehle.EventNetzNeuzeichnen()
                    End If
                Catch ex As Exception
                    AppError.Message(ex, False)
                    ok = False
                Finally
                    NetzBefehle.BefehlReset()
                End Try
            End With
        End Sub
    End Class
    Public Class clsWiederholen
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Return NetzBefehle.Undo.CanForward
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub ExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End Sub

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            With NetzBefehle
                Try
                    If .NetzEditorLog IsNot Nothing Then
                        .NetzEditorLog.UndoLog("W", .Undo)
                    End If

                    ' There is no CanForward check here: Forward's result goes straight to ok and
                    ' the net is redrawn in every case that does not throw.
                    ok = .Undo.Forward()
                    .EventNetzNeuzeichnen()
                Catch ex As Exception
                    AppError.Message(ex, False)
                    ok = False
                Finally
                    NetzBefehle.BefehlReset()
                End Try
            End With
        End Sub
    End Class

    Private Class clsBearbeiten
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            With NetzBefehle
                ' Enabled when there is a reference object that is not a clsVerlaengerung. The
                ' parameter is ignored here, although Execute would edit an explicitly passed
                ' object instead.
                Return (.BezugsObjekt IsNot Nothing AndAlso TypeOf .BezugsObjekt Is clsVerlaengerung = False)
            End With
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged
        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Dim ParamObjekt As IParam
            Dim ParameterListe As List(Of String)
            Dim AltParam As Dictionary(Of String, String)
            Dim bNeuzeichnen As Boolean

            ' The flow is: snapshot every parameter value, open the dialog through
            ' ObjektBearbeiten, then either record the changed values for undo and redo or write
            ' the snapshot back.
            Try
                ' The undo snapshot is taken before the dialog can change anything.
                NetzBefehle.Undo.SaveUndo()

                ' Holds the value each parameter had before the dialog, keyed by parameter name.
                AltParam = New Dictionary(Of String, String)

                ' An explicitly passed object wins over BezugsObjekt. A parameter that is not an
                ' IParam fails the implicit conversion and ends in Catch with ok False.
                If parameter IsNot Nothing Then
                    ParamObjekt = parameter
                Else
                    ParamObjekt = NetzBefehle.BezugsObjekt
                End If

                'Bezugsposition setzen
                ParamObjekt.ParamBezugsposition = NetzBefehle.BezugsPosition

                ' The same list is reused for comparing and for restoring, so it must still name
                ' the same parameters after the dialog. A name listed twice keeps the value read
                ' at its first occurrence; AltParam.Add would otherwise throw on the duplicate.
                ParameterListe = ParamObjekt.ParameterListe
                For Each Param As String In ParameterListe
                    'Existierende Parameter übertragen
                    If AltParam.ContainsKey(Param) Then
                        Param = Param
                    Else
                        AltParam.Add(Param, ParamObjekt(Param))
                    End If
                Next

                'bearbeiten-dialog aufrufen
                NetzBefehle.EventObjektBearbeiten(ParamObjekt, ok)

                ' ok holds whatever the ObjektBearbeiten handler assigned. If no handler sets it,
                ' ok keeps the value left by the previous Execute.
                If ok Then
                    Dim Diff As Dictionary(Of String, String)
                    Dim NeuParam As Dictionary(Of String, String)

                    Diff = New Dictionary(Of String, String)
                    NeuParam = New Dictionary(Of String, String)
                    ' Only parameters whose string value differs are collected. Diff gets the old
                    ' value and NeuParam the new one. Example: a parameter P that read "10" and
                    ' now reads "12" gives Diff(P)="10" and NeuParam(P)="12"; parameters that are
                    ' still equal appear in neither.
                    For Each Param As String In ParameterListe
                        'Geänderte Parameter
                        If AltParam(Param) = ParamObjekt(Param) Then
                            'Parameter unverändert
                        Else
                            Diff.Add(Param, AltParam(Param))
                            NeuParam.Add(Param, ParamObjekt(Param))
                        End If
                    Next

                    ' A dialog confirmed without any change records nothing and leaves Changed as
                    ' it was; only the SaveUndo snapshot above has been taken.
                    If Diff.Count > 0 Then
                        If NetzBefehle.NetzEditorLog IsNot Nothing Then
                            ' The log code carries the number of changed parameters. For example,
                            ' two changed values give "B/2".
                            NetzBefehle.NetzEditorLog.BefehlLog("B/" & Diff.Count, parameter)
                        End If

                        ' This calls the private Bearbeiten function of this class, not the
                        ' command field of the same name. Its Boolean result is not used.
                        Call Bearbeiten(ParamObjekt, Diff, NeuParam)
                        ' A redraw is decided only when the reference object itself was edited,
                        ' not an explicitly passed one. It is needed when the object has no
                        ' SymbolVisual. For a Leitung that has one, it depends on whether the
                        ' Verteilung feeding its Zweig has a visual at the incoming Klemme.
                        If parameter Is Nothing Then
                            If NetzBefehle.BezugsObjekt.SymbolVisual Is Nothing Then
                                bNeuzeichnen = True
                            Else
                                If NetzBefehle.BezugsObjekt.ClassID = enmClassID.Leitung Then
                                    Dim Zweig As clsZweig = CType(NetzBefehle.BezugsObjekt, clsLeitung).Zweig
                                    Dim Verteilung As clsVerteilung = Nothing
                                    Dim Klemme As Int16
                                    ' AndAlso ensures the Klemme is queried only when an incoming
                                    ' Verteilung exists. If either lookup fails, bNeuzeichnen
                                    ' stays False and no redraw happens.
                                    If Zweig.Get_ConnectionIN(Verteilung) AndAlso Zweig.Get_KlemmeIN(Klemme) Then
                                        bNeuzeichnen = (Verteilung.GetSymbolVisual(Klemme) Is Nothing)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If bNeuzeichnen Then
                        NetzBefehle.EventNetzNeuzeichnen()
                    End If
                Else
                    'Bearbeitung wurde abgebrochen
                    'Alten Parameter wiederherstellen
                    For Each Param As String In ParameterListe
                        ' Only values that differ are written back, so parameters the dialog left
                        ' alone are not assigned again.
                        If AltParam(Param) = ParamObjekt(Param) Then
                        Else
                            ParamObjekt(Param) = AltParam(Param)
                        End If
                    Next
                    ' RefreshStatus is called only on BezugsObjekt. An explicitly passed object is
                    ' restored without that refresh.
                    If parameter Is Nothing Then
                        NetzBefehle.BezugsObjekt.RefreshStatus()
                    End If
                End If
            Catch ex As Exception
                AppError.Message(ex, False)
                Me.ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub
        ''' <summary>
        ''' Records the edit as a pair of steps, both naming the Parameter command. The undo entry
        ''' carries the old values and the forward entry the new ones, so replaying either runs
        ''' clsParameter with that dictionary. While Undo_Befehl is set nothing is recorded. Changed
        ''' is set only together with a new forward entry.
        ''' </summary>
        Private Function Bearbeiten(ByRef ParamObjekt As clsObjekt, ByVal AltParam As Dictionary(Of String, String), ByVal NeuParam As Dictionary(Of String, String)) As Boolean
            Try
                With NetzBefehle

                    If .Undo_Befehl = False Then
                        .Undo.Add_Undo(.Parameter, ParamObjekt, .BezugsPosition, AltParam, False)
                        If .Forward_Befehl = False Then
                            .Undo.Add_Forward(.Parameter, ParamObjekt.ClassID, ParamObjekt, .BezugsPosition, NeuParam, False)
                            .Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If

                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' The command that undo and redo replay for parameter edits. It is always enabled, and its
    ''' parameter must be a Dictionary(Of String, String) of name to value.
    ''' </summary>
    Private Class clsParameter
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged
        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Try
                With NetzBefehle
                    ' During an undo, the stored old values are written back without recording
                    ' anything. Otherwise a snapshot is taken and Parameter_Forward records a new
                    ' undo entry. A parameter of any other type fails DirectCast and is reported
                    ' with ok False.
                    If .Undo_Befehl = True Then
                        If .NetzEditorLog IsNot Nothing Then
                            .NetzEditorLog.BefehlLog("P/U", parameter) 'P.. Paramter, /U Undo
                        End If
                        ok = Parameter_Undo(DirectCast(parameter, Dictionary(Of String, String)))

                    Else
                        .Undo.SaveUndo()
                        If .NetzEditorLog IsNot Nothing Then
                            .NetzEditorLog.BefehlLog("P/F", parameter) 'P.. Paramter, /F Forward
                        End If
                        ok = Parameter_Forward(DirectCast(parameter, Dictionary(Of String, String)))
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub

        ''' <summary>
        ''' Returns True once the values are written and False after a reported exception; Execute
        ''' passes this on to ok as it is.
        ''' </summary>
        Private Function Parameter_Undo(ByVal AltParam As Dictionary(Of String, String)) As Boolean
            Try
                ' Works on BezugsObjekt and BezugsPosition, so both must point at the edited
                ' object before this command runs. An object that is not an IParam fails here and
                ' the function returns False.
                Dim ParamObjekt As IParam = NetzBefehle.BezugsObjekt

                'Bezugsposition setzen
                ParamObjekt.ParamBezugsposition = NetzBefehle.BezugsPosition

                For Each kvp As KeyValuePair(Of String, String) In AltParam
                    ParamObjekt(kvp.Key) = kvp.Value
                Next
                ' RefreshStatus runs once, after all values are written. The object's Neuzeichnen
                ' flag then decides whether the net is redrawn.
                DirectCast(ParamObjekt, clsObjekt).RefreshStatus()
                With NetzBefehle
                    If DirectCast(ParamObjekt, clsObjekt).Neuzeichnen Then
                        .EventNetzNeuzeichnen()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Captures each key's current value before overwriting it, so the undo entry restores
        ''' exactly the keys this step changed. Example: NeuParam {P:"12"} on an object holding "10"
        ''' gives AltParam {P:"10"}; the object then holds "12" and the new undo entry carries
        ''' {P:"10"}.
        ''' </summary>
        Private Function Parameter_Forward(ByVal NeuParam As Dictionary(Of String, String)) As Boolean
            Try
                Dim AltParam As Dictionary(Of String, String)

                AltParam = New Dictionary(Of String, String)

                Dim ParamObjekt As IParam = NetzBefehle.BezugsObjekt

                'Bezugsposition setzen
                ParamObjekt.ParamBezugsposition = NetzBefehle.BezugsPosition

                For Each kvp As KeyValuePair(Of String, String) In NeuParam
                    AltParam(kvp.Key) = ParamObjekt(kvp.Key)

                    ParamObjekt(kvp.Key) = kvp.Value
                Next
                DirectCast(ParamObjekt, clsObjekt).RefreshStatus()
                With NetzBefehle
                    If DirectCast(ParamObjekt, clsObjekt).Neuzeichnen Then
                        .EventNetzNeuzeichnen()
                    End If
                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Parameter, ParamObjekt, .BezugsPosition, AltParam, False)
                    End If
                    ' The undo info is sent after the entry is added, so listeners see the new
                    ' step.
                    .Undo.SendUndoInfo()
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class
    Private Class clsMessen
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' Measuring is enabled only while the net's ButtonStatus is Berechnung; the parameter
            ' plays no part.
            Return (Netz.ButtonStatus = enmButtonStatus.Berechnung)
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Try
                ' BezugsObjekt is converted to clsObjekt.IStrom (Verbraucher, Verteilung) for the
                ' event. Nothing passes through; any other type fails the conversion and is reported
                ' with Befehl_ok False.
                NetzBefehle.EventMessenAusfuehren(NetzBefehle.BezugsObjekt)
                ' ok becomes True as soon as the event returns, whatever the handler did.
                ok = True
            Catch ex As Exception
                AppError.Message(ex, False)
                ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub
    End Class
    Private Class clsKopieren
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' The parameter is ignored; only the current reference object counts.
            Return KopierenZulaessig()
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Dim Objekt As clsObjekt
            Dim Typ As String

            Try
                With NetzBefehle
                    ' There are three cases. For a Leitung the whole Zweig containing it is
                    ' cloned. For a Verteilung, a clone of it receives a copy of the subnet
                    ' hanging at the selected Klemme. Anything else is cloned by itself.
                    If .BezugsObjekt.ClassID = enmClassID.Leitung Then
                        Typ = "Z"
                        Objekt = .BezugsObjekt.Zweig.Clone("")
                    ElseIf .BezugsObjekt.ClassID = enmClassID.Verteilung Then
                        Typ = "T"
                        Dim X As Integer
                        Dim Y As Integer
                        Dim Verbinder As clsObjekt = Nothing
                        With CType(.BezugsObjekt, clsVerteilung)
                            ' The position of the selected Klemme is read before cloning and
                            ' applied to Klemme 1 of the clone. The copy thus carries the outlet's
                            ' location, with its content at Klemme 1.
                            .Get_Position(X, Y, NetzBefehle.BezugsPosition)
                            ' Verbinder stays Nothing when the selected Klemme is empty. The clone
                            ' is then kept without a subnet.
                            .Get_ConnectionOUT(Verbinder, NetzBefehle.BezugsPosition)

                            Objekt = .Clone("")
                            Objekt.Set_Position(X, Y, 1)

                            If Verbinder IsNot Nothing Then
                                Dim Kopie As clsObjekt

                                ' KopiereTeilnetz copies the subtree below the Klemme, and the
                                ' copy is attached to the clone at Klemme 1. A failed Connect
                                ' aborts before the clipboard is touched.
                                Kopie = NetzBefehle.KopiereTeilnetz(Verbinder, 0)
                                If Netz.Connect(Objekt, Kopie, 1) = False Then
                                    Throw New Exception(ConnectErrorText(Objekt.ClassID))
                                End If
                            End If
                        End With
                    Else
                        Typ = "-"
                        Objekt = .BezugsObjekt.Clone("")
                    End If
                    ' The clipboard is replaced only by a fresh user action, never while an undo
                    ' or redo replays this command.
                    If .Undo_Befehl = False AndAlso .Forward_Befehl = False Then
                        Zwischenablage = Objekt
                    End If
                    If .NetzEditorLog IsNot Nothing Then
                        .NetzEditorLog.BefehlLog("K/" & Typ, Nothing) 'K kopieren, /Z Zweig, /T Teilnetz, /- sonstiges Objekt
                    End If
                End With

            Catch ex As Exception
                AppError.Message(ex, False)
                ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub
        ''' <summary>
        ''' Allowed whenever a reference object exists that is not a Netzeinspeisung. Any exception
        ''' while checking is reported and counts as not allowed.
        ''' </summary>
        Private Function KopierenZulaessig() As Boolean
            Try
                If NetzBefehle IsNot Nothing Then
                    If NetzBefehle.BezugsObjekt IsNot Nothing Then
                        If NetzBefehle.BezugsObjekt.ClassID <> enmClassID.Netzeinspeisung Then
                            Return True
                        End If
                    End If
                End If
                Return False
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Common base for both paste commands. Execute decides the enmEinfuegen kind and dispatches to
    ''' the overridable helpers. Each helper wires the object into the net and records an
    ''' Ausschneiden undo entry with the same kind. clsEinfuegenA and clsEinfuegenK override the
    ''' helpers to add forward entries or to insert copies.
    ''' </summary>
    Private MustInherit Class clsEinfuegen
        Implements ICommand

        ''' <summary>
        ''' Protected, so the two derived paste commands reach the shared instance too.
        ''' </summary>
        Protected NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            With NetzBefehle
                ' CanExecute judges the clipboard, while Execute inserts whatever arrives as its
                ' parameter. Callers therefore pass the clipboard object or, when replaying, a
                ' clsErweiterteParameter.
                Return (Zwischenablage IsNot Nothing) AndAlso (.BezugsObjekt IsNot Nothing) AndAlso (.ObjektEinfuegenZulaessig(Zwischenablage, .BezugsObjekt, .BezugsPosition) <> enmEinfuegen.nicht_erlaubt)
            End With
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub Execute(ByVal Parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Dim InsertObjekt As clsObjekt
            Dim InsertZweig As clsZweig
            Dim InsertClass As enmEinfuegen
            Dim Typ As String
            Try
                With NetzBefehle
                    .Undo.SaveUndo()

                    ' Undo and forward entries are built with clsErweiterteParameter, which
                    ' carries both the object and the kind. Replays therefore skip the decision
                    ' below; a plain object gets its kind from ObjektEinfuegenZulaessig.
                    If TypeOf Parameter Is clsErweiterteParameter Then
                        InsertObjekt = DirectCast(Parameter, clsErweiterteParameter).Objekt
                        InsertClass = DirectCast(Parameter, clsErweiterteParameter).EinfugenTyp
                    Else
                        InsertObjekt = Parameter
                        InsertClass = .ObjektEinfuegenZulaessig(InsertObjekt, .BezugsObjekt, .BezugsPosition)
                        If TypeOf .BezugsObjekt Is clsVerteilung AndAlso TypeOf Me Is clsEinfuegenK Then
                            'Hack: Wenn das Zwischenablagenobjekt ein Zweig ist und der Bezugspunkt eine Verteilung, so ist die Entscheidung Typ Teilnetz oder Zweig davor/dahinter genagelt kann aber manuell umgesetzt werden
                            If InsertClass = enmEinfuegen.Zweig_dahinter OrElse InsertClass = enmEinfuegen.Zweig_davor Then
                                ' An empty Klemme at BezugsPosition leads to Teilnetz, which
                                ' attaches the subnet to that Klemme. An occupied one leads to
                                ' TeilnetzAbgang, which creates a new Klemme at
                                ' Abs(BezugsPosition)+1.
                                If CType(.BezugsObjekt, clsVerteilung).IstKlemmeFrei(.BezugsPosition) Then
                                    'Netze als Verbraucher anschliessen
                                    InsertClass = enmEinfuegen.Teilnetz
                                Else
                                    'Netze als Abgänge anschliessen
                                    InsertClass = enmEinfuegen.TeilnetzAbgang
                                End If
                            End If
                        End If
                    End If

                    If .NetzEditorLog IsNot Nothing Then
                        ' clsEinfuegenK derives from clsEinfuegenA, so this test singles out the
                        ' copying paste. It logs as "e/", every other paste as "E/", each followed
                        ' by the EA_Typ of the kind.
                        If TypeOf Me Is clsEinfuegenK Then
                            Typ = "e/" & clsNetzEditorLog.EA_Typ(InsertClass)
                        Else
                            Typ = "E/" & clsNetzEditorLog.EA_Typ(InsertClass)
                        End If

                        .NetzEditorLog.BefehlLog(Typ, InsertObjekt)
                    End If

                    ' For the two Zweig kinds, the Zweig to insert is prepared first by
                    ' CreateZweig_davor_dahinter. If that throws, the helper never runs and
                    ' Execute's Catch reports the error with ok False.
                    Select Case InsertClass
                        Case enmEinfuegen.ZweigElement
                            ok = EinfuegenZweigElement(InsertObjekt)

                        Case enmEinfuegen.Objekt_als_Zweig
                            ok = EinfuegenObjekt_als_Zweig(InsertObjekt)

                        Case enmEinfuegen.Objekt_als_Abgang
                            ok = EinfuegenObjekt_als_Abgang(InsertObjekt)

                        Case enmEinfuegen.VerbraucherAbgang
                            ok = EinfuegenVerbraucherAbgang(InsertObjekt)

                        Case enmEinfuegen.Verbraucher
                            ok = EinfuegenVerbraucher(InsertObjekt)

                        Case enmEinfuegen.Abgang
                            ok = EinfuegenAbgang()

                        Case enmEinfuegen.Teilnetz
                            ok = EinfuegenTeilnetz(InsertObjekt)

                        Case enmEinfuegen.TeilnetzAbgang
                            ok = EinfuegenTeilnetzAbgang(InsertObjekt)

                        Case enmEinfuegen.Zweig_dahinter
                            InsertZweig = CreateZweig_davor_dahinter(InsertObjekt)
                            ok = EinfuegenZweig_dahinter(InsertObjekt, InsertZweig)

                        Case enmEinfuegen.Zweig_davor
                            InsertZweig = CreateZweig_davor_dahinter(InsertObjekt)
                            ok = EinfuegenZweig_davor(InsertObjekt, InsertZweig)

                        Case enmEinfuegen.nicht_erlaubt
                            'Nothing to do

                    End Select

                    ' Redrawing and the optional model check happen after every dispatch,
                    ' including nicht_erlaubt and failed helpers.
                    .EventNetzNeuzeichnen()
                    If Anwendung.Programm.CheckModell Then
                        Netz.CheckModell(Nothing)
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Me.ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub


        Private Function CreateZweig(ByVal ZweigObjekt As clsObjekt) As clsZweig
            Dim Zweig As clsZweig
            Dim Leitung As clsLeitung

            'Neuen Zweig erzeugen
            Zweig = Netz.CreateObjekt(enmClassID.Zweig, "", -1)
            If Zweig Is Nothing Then
                Throw New Exception(CreateObjectErrorText(enmClassID.Zweig))
            End If

            'Neue Leitung erzeugen*********************************
            If TypeOf ZweigObjekt Is clsLeitung Then
                'Bereits bestehende Leitung verwenden
                Leitung = CType(ZweigObjekt, clsLeitung)
            Else
                'Neue Leitung erzeugen
                Leitung = Netz.CreateObjekt(enmClassID.Leitung, "", -1)
                If Leitung Is Nothing Then
                    Throw New Exception(CreateObjectErrorText(enmClassID.Leitung))
                End If
            End If
            'Zweig an Leitung hängen
            Zweig.InsertObjekt(Leitung, 1)
            If TypeOf ZweigObjekt Is clsLeitung = False Then
                'Neuen Zweig an zweig hängen
                Zweig.InsertObjekt(ZweigObjekt, 1)
            End If

            Return Zweig
        End Function
        ''' <summary>
        ''' Turns the pasted object into the Zweig to insert. A Verteilung gives its Zweig at Klemme
        ''' 1, a Zweig is used as it is, and a Leitung gets a new Zweig around it. Any other type
        ''' throws.
        ''' </summary>
        Private Function CreateZweig_davor_dahinter(ByVal srcInsert As clsObjekt) As clsZweig
            Dim InsertZweig As clsZweig = Nothing

            With NetzBefehle
                If TypeOf srcInsert Is clsVerteilung Then
                    'Erste ausgehende leitung auswählen
                    With CType(srcInsert, clsVerteilung)
                        If .Get_ConnectionOUT(InsertZweig, 1) = False Then
                            Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                        End If
                    End With

                ElseIf TypeOf srcInsert Is clsZweig Then
                    'Usprüngliche Zweig verwenden
                    InsertZweig = CType(srcInsert, clsZweig)

                ElseIf TypeOf srcInsert Is clsLeitung Then
                    'Neuen Zweig erstellen einfügen
                    InsertZweig = Netz.CreateObjekt(enmClassID.Zweig, "", -1)
                    If InsertZweig Is Nothing Then
                        Throw New Exception(CreateObjectErrorText(enmClassID.Zweig))
                    End If
                    InsertZweig.InsertObjekt(srcInsert, 1)
                Else
                    Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                End If
            End With

            Return InsertZweig
        End Function
        Protected Overridable Function EinfuegenZweigElement(ByVal ZweigObjekt As clsObjekt) As Boolean
            Dim Zweig As clsZweig

            Try
                With NetzBefehle
                    ' A Zweig as reference receives the element directly; any other reference
                    ' object hands over the Zweig it belongs to.
                    If .BezugsObjekt.ClassID = enmClassID.Zweig Then
                        Zweig = .BezugsObjekt
                    Else
                        Zweig = .BezugsObjekt.Zweig

                    End If
                    Zweig.InsertObjekt(ZweigObjekt, .BezugsPosition)

                    If Not .Undo_Befehl Then
                        ' The undo entry cuts the inserted object as a ZweigElement.
                        ' Drag_and_Drop_Cut_Befehl is passed on, so the entry keeps the
                        ' drag-and-drop state of this paste.
                        .Undo.Add_Undo(.Ausschneiden, ZweigObjekt, 1, New clsErweiterteParameter(enmEinfuegen.ZweigElement), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overridable Function EinfuegenVerbraucherAbgang(ByVal Verbraucher As clsObjekt) As Boolean
            Dim Abgang As clsVerteilung
            Dim Klemme As Int16

            Try
                With NetzBefehle
                    Abgang = .BezugsObjekt
                    ' Positive positions are used as they are, zero maps to 1, and negative
                    ' positions to Abs+1. Examples: 4 gives Klemme 4, 0 gives 1, -2 gives 3. A new
                    ' outlet is created at that Klemme before connecting.
                    If .BezugsPosition > 0 Then
                        Klemme = .BezugsPosition
                    ElseIf .BezugsPosition = 0 Then
                        Klemme = 1
                    Else
                        Klemme = Math.Abs(.BezugsPosition) + 1
                    End If
                    Abgang.InsertAbgang(Klemme)

                    If Netz.Connect(Abgang, Verbraucher, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(Verbraucher.ClassID))
                    End If

                    ' The Verschaltung is aligned only on fresh user actions, not while undo or
                    ' redo replays the insert.
                    If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                        If TypeOf (Verbraucher) Is clsVerbraucher Then
                            Call VerbraucherVerschaltungPruefen(Abgang, CType(Verbraucher, clsVerbraucher))
                        End If
                    End If

                    If Not .Undo_Befehl Then
                        ' The undo entry cuts the Abgang at the Klemme computed above, so undo
                        ' removes the outlet created here.
                        .Undo.Add_Undo(.Ausschneiden, Abgang, Klemme, New clsErweiterteParameter(enmEinfuegen.VerbraucherAbgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Private, so neither paste subclass overrides it; the undo and forward steps are
        ''' therefore recorded here. Positions up to zero map to Abs+1 and positive ones are kept.
        ''' Examples: -1 gives Klemme 2, 0 gives 1, 3 gives 3.
        ''' </summary>
        Private Function EinfuegenAbgang() As Boolean
            Dim Verteilung As clsVerteilung
            Dim Klemme As Int16
            Try
                Verteilung = NetzBefehle.BezugsObjekt
                With NetzBefehle
                    If .BezugsPosition <= 0 Then
                        Klemme = Math.Abs(.BezugsPosition) + 1
                    Else
                        Klemme = .BezugsPosition
                    End If
                    Verteilung.InsertAbgang(Klemme)
                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, Verteilung, Klemme, New clsErweiterteParameter(enmEinfuegen.Abgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                        If Not .Forward_Befehl Then
                            ' The forward entry names EinfuegenA even when reached through
                            ' EinfuegenK, because no copying happens for an empty outlet.
                            .Undo.Add_Forward(.EinfuegenA, Translate("Abgang"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Abgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Connects to the existing Klemme at BezugsPosition; unlike EinfuegenVerbraucherAbgang, no
        ''' new outlet is created. The undo entry cuts the inserted object at position 1.
        ''' </summary>
        Protected Overridable Function EinfuegenVerbraucher(ByVal srcVerbraucher As clsObjekt) As Boolean
            Dim Verteilung As clsVerteilung

            Try
                With NetzBefehle
                    Verteilung = .BezugsObjekt
                    Netz.Connect(Verteilung, srcVerbraucher, .BezugsPosition)

                    If .Undo_Befehl = False AndAlso .Forward_Befehl = False AndAlso TypeOf srcVerbraucher Is clsVerbraucher Then
                        Call VerbraucherVerschaltungPruefen(Verteilung, CType(srcVerbraucher, clsVerbraucher))
                    End If

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, srcVerbraucher, 1, New clsErweiterteParameter(enmEinfuegen.Verbraucher), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Acts only when the Verteilung is fed by a Zweig whose Verschaltung differs from the
        ''' Verbraucher's and the Verbraucher is not IstDefiniert. In that case the Zweig takes over
        ''' the Verschaltung. Errors are reported but not rethrown, so the insert that called this
        ''' still completes.
        ''' </summary>
        Private Sub VerbraucherVerschaltungPruefen(ByVal Verteilung As clsVerteilung, ByVal Verbraucher As clsVerbraucher)
            Dim Zweig As clsZweig

            Try
                With NetzBefehle
                    If Verteilung.In_Objekt IsNot Nothing Then
                        If TypeOf (Verteilung.In_Objekt) Is clsZweig Then
                            Zweig = CType(Verteilung.In_Objekt, clsZweig)

                            If Not Zweig.Verschaltung.Equal(Verbraucher.Verschaltung) Then
                                If Verbraucher.IstDefiniert = False Then
                                    Zweig.VerschaltungUebernehmen()
                                End If
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
            End Try
        End Sub
        ''' <summary>
        ''' Always creates a new outlet at Abs(BezugsPosition)+1, for example 0 gives 1 and -2 gives
        ''' 3. The pasted Zweig, or the Zweig at Klemme 1 of a pasted Verteilung, is connected
        ''' there. Its far end then gets its existing Verteilung or a newly created one.
        ''' </summary>
        Protected Overridable Function EinfuegenTeilnetzAbgang(ByVal InsertObjekt As clsObjekt) As Boolean
            Dim Verteilung As clsVerteilung
            Dim InsertZweig As clsZweig = Nothing
            Dim NeueVerteilung As clsVerteilung = Nothing
            Dim Klemme As Int16

            Try
                With NetzBefehle
                    Verteilung = .BezugsObjekt
                    Klemme = Math.Abs(.BezugsPosition) + 1

                    If TypeOf InsertObjekt Is clsZweig Then
                        'Zweig übernehmen
                        InsertZweig = CType(InsertObjekt, clsZweig)
                    ElseIf TypeOf InsertObjekt Is clsVerteilung Then
                        'Erste ausgehende leitung auswählen
                        With CType(InsertObjekt, clsVerteilung)
                            If .Get_ConnectionOUT(InsertZweig, 1) = False Then
                                Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                            End If
                        End With
                    Else
                        Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                    End If

                    'Als Abgang verbinden
                    Verteilung.InsertAbgang(Klemme)
                    'Zweig anschliessen
                    If InsertZweig IsNot Nothing Then
                        If Netz.Connect(Verteilung, InsertZweig, Klemme) = False Then
                            Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                        End If

                        'Verteilung am anderen ende des Zweigs auswählen bzw erzeugen
                        If InsertZweig.Get_ConnectionOUT(NeueVerteilung, 1) Then
                            'Fall a: Vorhandene Verteilung nehmen
                        Else
                            'Fall b, neue Verteilung erzeugen
                            NeueVerteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                            If NeueVerteilung Is Nothing Then
                                Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                            End If
                            If Netz.Connect(InsertZweig, NeueVerteilung, 1) = False Then
                                Throw New Exception(ConnectErrorText(NeueVerteilung.ClassID))
                            End If
                        End If
                    End If

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, Verteilung, Klemme, New clsErweiterteParameter(enmEinfuegen.TeilnetzAbgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Uses BezugsPosition as the Klemme with no new outlet. When InsertZweig is Nothing no
        ''' connection is made, and only the undo entry is recorded. A non-Nothing object must be a
        ''' clsZweig for the CType below.
        ''' </summary>
        Protected Overridable Function EinfuegenTeilnetz(ByVal InsertZweig As clsObjekt) As Boolean
            Dim Verteilung As clsVerteilung
            Dim NewVerteilung As clsVerteilung = Nothing
            Dim Klemme As Int16

            Try
                With NetzBefehle
                    Verteilung = .BezugsObjekt
                    Klemme = .BezugsPosition
                    If InsertZweig IsNot Nothing Then
                        'Zweig neu verbinden
                        If Netz.Connect(Verteilung, InsertZweig, Klemme) = False Then
                            Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                        End If

                        'Verteilung am anderen ende des Zweigs auswählen bzw erzeugen
                        If CType(InsertZweig, clsZweig).Get_ConnectionOUT(NewVerteilung, 1) Then
                            'Vorhandene Verteilung nehmen
                        Else
                            'Neue Verteilung erzeugen
                            NewVerteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                            If NewVerteilung Is Nothing Then
                                Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                            End If
                            If Netz.Connect(InsertZweig, NewVerteilung, 1) = False Then
                                Throw New Exception(ConnectErrorText(NewVerteilung.ClassID))
                            End If
                        End If
                    End If
                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, InsertZweig, Klemme, New clsErweiterteParameter(enmEinfuegen.Teilnetz), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' With a Verteilung as reference, the Zweig gets a Verteilung at its far end and is then
        ''' hung on BezugsPosition. Otherwise the object after the predecessor is detached and moved
        ''' behind the inserted Zweig. The Zweig then gets an upstream Verteilung, which is
        ''' connected to the predecessor at Klemme 1.
        ''' </summary>
        Protected Overridable Function EinfuegenZweig_dahinter(ByVal srcInsert As clsObjekt, ByVal InsertZweig As clsZweig) As Boolean
            Dim Verteilung As clsVerteilung = Nothing

            Try
                With NetzBefehle
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        If InsertZweig.Get_ConnectionOUT(Verteilung, 1) Then
                            'Fall a Leitung1 der Leitung wird zu Leitung2 31107
                        Else
                            'Fall b Leitung1 der Leitung wird keine neue leitung angehängt
                            Verteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                            If Verteilung Is Nothing Then
                                Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                            End If
                            If Netz.Connect(InsertZweig, Verteilung, 1) = False Then
                                Throw New Exception(ConnectErrorText(Verteilung.ClassID))
                            End If
                        End If
                        If Netz.Connect(.BezugsObjekt, InsertZweig, .BezugsPosition) = False Then
                            Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                        End If
                    Else
                        Dim Verbraucher As clsVerteilung = Nothing
                        Dim Vorgaenger As clsObjekt

                        ' An object that connects outward is the predecessor itself; any other
                        ' object stands for its Zweig.
                        If TypeOf .BezugsObjekt Is clsObjekt.IConnectOUT Then
                            Vorgaenger = .BezugsObjekt
                        Else
                            Vorgaenger = .BezugsObjekt.Zweig
                        End If

                        'Bestehende Verteilung oder Verbraucher auftrennen retten
                        CType(Vorgaenger, clsObjekt.IConnectOUT).Get_ConnectionOUT(Verbraucher, 1)
                        If Netz.Disconnect(Verbraucher) = False Then
                            Throw New Exception(DisconnectErrorText(Verbraucher.ClassID))
                        End If

                        Dim Verteilung1 As clsVerteilung = Nothing
                        ' The Zweig's current outgoing Verteilung is read before the following
                        ' Connect puts Verbraucher at that outgoing slot. A Verteilung created
                        ' below can then take over its ID.
                        InsertZweig.Get_ConnectionOUT(Verteilung1, 1)
                        If Netz.Connect(InsertZweig, Verbraucher, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verbraucher.ClassID))
                        End If

                        If InsertZweig.Get_ConnectionIN(Verteilung) Then
                            'Fall a Verteilung1, der Leitung wird zu Verteilung2
                        Else
                            'Fall b Verteilung1 der Leitung wird keine neue Verteilung angehängt
                            If Verteilung1 Is Nothing Then
                                Verteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                            Else
                                ' With an earlier outgoing Verteilung, the new Verteilung is
                                ' created with its ID instead of -1.
                                Verteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", Verteilung1.ID)
                            End If
                            If Verteilung Is Nothing Then
                                Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                            End If
                            If Netz.Connect(Verteilung, InsertZweig, 1) = False Then
                                Throw New Exception(ConnectErrorText(Verteilung.ClassID))
                            End If
                        End If

                        'Abgang einfügen
                        If Netz.Connect(Vorgaenger, Verteilung, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verteilung.ClassID))
                        End If
                    End If

                    ' Only elements that belong in a Zweig hand their Verschaltung to the inserted
                    ' Zweig through Uebernehmen_davor.
                    If srcInsert.IstZweigObjekt Then
                        'Verschaltung übernehmen
                        Uebernehmen_davor(InsertZweig)
                    End If

                    If Not .Undo_Befehl Then
                        ' Undo is keyed on the inserted Zweig's Leitung, so the later cut starts
                        ' from the Leitung.
                        .Undo.Add_Undo(.Ausschneiden, InsertZweig.Leitung, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Zweig_dahinter), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Finds the object that will follow the new Zweig. For a Verteilung it is the object at
        ''' Klemme BezugsPosition, for an element inside a Zweig it is that Zweig, otherwise the
        ''' reference object. When found, it is detached and its Verteilung and Klemme are kept. The
        ''' new Zweig takes that Klemme, and the object is re-hung behind the Zweig's far Verteilung
        ''' at Klemme 1.
        ''' </summary>
        Protected Overridable Function EinfuegenZweig_davor(ByVal srcInsert As clsObjekt, ByVal InsertZweig As clsZweig) As Boolean
            Dim Verteilung As clsVerteilung = Nothing
            Dim Verteilung1 As clsVerteilung
            Dim Verteilung2 As clsVerteilung = Nothing
            Dim InsertObjekt As clsObjekt.IConnectIN = Nothing
            Dim Klemme As Int16

            Try
                With NetzBefehle
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        CType(.BezugsObjekt, clsVerteilung).Get_ConnectionOUT(InsertObjekt, .BezugsPosition)
                    ElseIf .BezugsObjekt.IstZweigObjekt Then
                        InsertObjekt = .BezugsObjekt.Zweig
                    Else
                        InsertObjekt = .BezugsObjekt
                    End If

                    'Zweig trennen (auch die Leitung muss gelöst werden)
                    If InsertObjekt IsNot Nothing Then
                        'Zweig aufrennen und klemme retten
                        InsertObjekt.Get_ConnectionIN(Verteilung)
                        InsertObjekt.Get_KlemmeIN(Klemme)
                        If Netz.Disconnect(InsertObjekt) = False Then
                            Throw New Exception(DisconnectErrorText(CType(InsertObjekt, clsObjekt).ClassID))
                        End If
                    Else
                        'Bei Teilnetz nur Klemme retten 31107 dort ist die Klemme immer 1
                        Verteilung = .BezugsObjekt
                        Klemme = .BezugsPosition
                    End If

                    'Verbindungen herstellen
                    'Teil a Einfügezweig in Verteilung einhängen
                    Verteilung1 = Nothing
                    ' The incoming Verteilung of the Zweig being inserted is read before the next
                    ' line connects it elsewhere, so a Verteilung created below can take over its
                    ' ID.
                    InsertZweig.Get_ConnectionIN(Verteilung1) '- 2012-09-11
                    If Netz.Connect(Verteilung, InsertZweig, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                    End If
                    If InsertZweig.Get_ConnectionOUT(Verteilung2, 1) Then
                        'Fall a
                    Else
                        'Fall b
                        If Verteilung1 Is Nothing Then
                            Verteilung2 = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                        Else
                            Verteilung2 = Netz.CreateObjekt(enmClassID.Verteilung, "", Verteilung1.ID)
                        End If
                        If Verteilung2 Is Nothing Then
                            Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                        End If
                        If Netz.Connect(InsertZweig, Verteilung2, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verteilung2.ClassID))
                        End If
                    End If

                    'Abhängiges Objekt anschliessen
                    If InsertObjekt IsNot Nothing Then
                        If Netz.Connect(Verteilung2, InsertObjekt, 1) = False Then
                            Throw New Exception(ConnectErrorText(CType(InsertObjekt, clsObjekt).ClassID))
                        End If
                    End If

                    'Verschaltung übernehmen
                    Uebernehmen_dahinter(InsertZweig, 1)

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, InsertZweig.Leitung, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Zweig_davor), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Builds a new Zweig holding a new Leitung and the pasted object, with a new Verteilung at
        ''' its far end. An end object as reference is detached, the Zweig takes its Klemme, and the
        ''' end object is re-hung at Klemme 1 of the new Verteilung. Any other reference must
        ''' convert to clsVerteilung and receives the Zweig at BezugsPosition.
        ''' </summary>
        Protected Overridable Function EinfuegenObjekt_als_Zweig(ByVal srcInsert As clsObjekt) As Boolean
            Dim InsertZweig As clsZweig
            Dim Verteilung As clsVerteilung
            Dim Leitung As clsLeitung

            Try
                With NetzBefehle
                    'Neuen Zweig erstellen und einfügen
                    InsertZweig = Netz.CreateObjekt(enmClassID.Zweig, "", -1)
                    If InsertZweig Is Nothing Then
                        Throw New Exception(CreateObjectErrorText(enmClassID.Zweig))
                    End If

                    'Neue Leitung erzeugen und anhängen
                    Leitung = Netz.CreateObjekt(enmClassID.Leitung, "", -1)
                    InsertZweig.InsertObjekt(Leitung, 1)
                    InsertZweig.InsertObjekt(srcInsert, 1)

                    'Neue Verteilung erzeugen & anhängen
                    Verteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                    If Verteilung Is Nothing Then
                        Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                    End If
                    If Netz.Connect(InsertZweig, Verteilung, 1) = False Then
                        Throw New Exception(ConnectErrorText(Verteilung.ClassID))
                    End If

                    'Vorgänger herausfinden und Verbindung auftrennen
                    Dim Vorgaenger As clsVerteilung = Nothing
                    Dim Klemme As Int16
                    Dim Verbraucher As clsObjekt.IConnectIN = Nothing

                    If .BezugsObjekt.IstEndObjekt Then
                        Verbraucher = .BezugsObjekt
                        Verbraucher.Get_ConnectionIN(Vorgaenger)
                        Verbraucher.Get_KlemmeIN(Klemme)

                        'Verbraucheranbindung trennen
                        If Netz.Disconnect(Verbraucher) = False Then
                            Throw New Exception(DisconnectErrorText(CType(Verbraucher, clsObjekt).ClassID))
                        End If
                    Else
                        Vorgaenger = .BezugsObjekt
                        Klemme = .BezugsPosition
                    End If

                    'Verbindungen herstellen 
                    If Netz.Connect(Vorgaenger, InsertZweig, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                    End If

                    If Verbraucher IsNot Nothing Then

                        'Ziel (Verbraucher) anschliessen
                        If Netz.Connect(Verteilung, Verbraucher, 1) = False Then
                            Throw New Exception(ConnectErrorText(CType(Verbraucher, clsObjekt).ClassID))
                        End If

                        'Verschaltung übernehmen
                        Uebernehmen_dahinter(InsertZweig, 1)

                    Else
                        'Verschaltung übernehmen
                        Uebernehmen_davor(InsertZweig)

                    End If

                    ' The undo entry names the pasted object rather than the new Zweig.
                    ' AusschneidenObjekt_als_Zweig starts from the object and reaches the Zweig
                    ' through its Zweig property.
                    If Not .Undo_Befehl Then
                        'Vor der Verwendung muss ein Zweig erstellt werden
                        .Undo.Add_Undo(.Ausschneiden, srcInsert, 1, New clsErweiterteParameter(enmEinfuegen.Objekt_als_Zweig), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Builds the same Zweig, Leitung and far Verteilung as EinfuegenObjekt_als_Zweig, but
        ''' always on a new outlet. The outlet is at Abs(BezugsPosition)+1 of the reference
        ''' Verteilung, for example 1 or -1 both give Klemme 2.
        ''' </summary>
        Protected Overridable Function EinfuegenObjekt_als_Abgang(ByVal srcInsert As clsObjekt) As Boolean
            Dim InsertZweig As clsZweig
            Dim Verteilung As clsVerteilung
            Dim Leitung As clsLeitung
            Dim Klemme As Int16

            Try
                With NetzBefehle

                    'Zweig erzeugen & Anhängen
                    InsertZweig = Netz.CreateObjekt(enmClassID.Zweig, "", -1)
                    If InsertZweig Is Nothing Then
                        Throw New Exception(CreateObjectErrorText(enmClassID.Zweig))
                    End If

                    'Leitung erstellen & anhängen
                    Leitung = Netz.CreateObjekt(enmClassID.Leitung, "", -1)
                    InsertZweig.InsertObjekt(Leitung, 1)
                    InsertZweig.InsertObjekt(srcInsert, 1)

                    'Verteilung erzeugen & anschließen
                    Verteilung = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                    If Verteilung Is Nothing Then
                        Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                    End If
                    If Netz.Connect(InsertZweig, Verteilung, 1) = False Then
                        Throw New Exception(ConnectErrorText(Verteilung.ClassID))
                    End If

                    'Abgang anlegen und anschließen
                    Dim Abgang As clsVerteilung = CType(.BezugsObjekt, clsVerteilung)
                    Klemme = Math.Abs(.BezugsPosition) + 1
                    Abgang.InsertAbgang(Klemme)

                    If Netz.Connect(Abgang, InsertZweig, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                    End If
                    Uebernehmen_davor(InsertZweig)

                    If Not .Undo_Befehl Then
                        'Vor der Verwendung muss ein Zweig erstellt werden
                        .Undo.Add_Undo(.Ausschneiden, srcInsert, 1, New clsErweiterteParameter(enmEinfuegen.Objekt_als_Abgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Pastes the passed object itself. Each override runs the base insert and, on a fresh user
    ''' action, records a forward entry naming EinfuegenA with the object and the kind, so redo
    ''' inserts the same object again. EinfuegenAbgang is not overridable and records its own
    ''' entries.
    ''' </summary>
    Private Class clsEinfuegenA
        Inherits clsEinfuegen

        Public Sub New(ByVal NetzBefehle As clsNetzBefehle)
            MyBase.New(NetzBefehle)
        End Sub

        Protected Overrides Function EinfuegenZweigElement(ByVal srcZweigObjekt As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    If MyBase.EinfuegenZweigElement(srcZweigObjekt) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenA, srcZweigObjekt.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcZweigObjekt, enmEinfuegen.ZweigElement), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenZweig_dahinter(ByVal srcInsert As clsObjekt, ByVal InsertZweig As clsZweig) As Boolean
            Try
                With NetzBefehle
                    If MyBase.EinfuegenZweig_dahinter(srcInsert, InsertZweig) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            ' For a pasted Verteilung the forward entry stores the Zweig that was
                            ' inserted, not the Verteilung. On redo, CreateZweig_davor_dahinter
                            ' then returns that Zweig through its clsZweig branch.
                            If TypeOf srcInsert Is clsVerteilung Then
                                .Undo.Add_Forward(.EinfuegenA, InsertZweig.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(InsertZweig, enmEinfuegen.Zweig_dahinter), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            Else
                                .Undo.Add_Forward(.EinfuegenA, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsert, enmEinfuegen.Zweig_dahinter), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            End If
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenZweig_davor(ByVal srcInsert As clsObjekt, ByVal InsertZweig As clsZweig) As Boolean
            Try
                With NetzBefehle
                    If MyBase.EinfuegenZweig_davor(srcInsert, InsertZweig) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenA, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsert, enmEinfuegen.Zweig_davor), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenObjekt_als_Zweig(ByVal srcInsert As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    If MyBase.EinfuegenObjekt_als_Zweig(srcInsert) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Changed = True
                            .Undo.Add_Forward(.EinfuegenA, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsert, enmEinfuegen.Objekt_als_Zweig), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenObjekt_als_Abgang(ByVal srcInsert As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    If MyBase.EinfuegenObjekt_als_Abgang(srcInsert) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Changed = True
                            .Undo.Add_Forward(.EinfuegenA, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsert, enmEinfuegen.Objekt_als_Abgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenVerbraucher(ByVal srcVerbraucher As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    ' A pasted Verteilung is replaced by the object at its Klemme 1, and a
                    ' Verteilung without one is rejected. This matches the clipboard built by the
                    ' cut commands: a cloned Verteilung carrying the cut object at Klemme 1.
                    If TypeOf srcVerbraucher Is clsVerteilung = True Then
                        If CType(srcVerbraucher, clsVerteilung).Get_ConnectionOUT(srcVerbraucher, 1) = False Then
                            Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                        End If
                    End If
                    If MyBase.EinfuegenVerbraucher(srcVerbraucher) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenA, srcVerbraucher.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcVerbraucher, enmEinfuegen.Verbraucher), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                            ' Here the undo info is sent only together with a new forward entry;
                            ' replays send nothing from this override.
                            If Not .Undo_Befehl Then
                                .Undo.SendUndoInfo()
                            End If
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenTeilnetzAbgang(ByVal srcInsertObjekt As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    If MyBase.EinfuegenTeilnetzAbgang(srcInsertObjekt) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenA, Translate("Teilnetz"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsertObjekt, enmEinfuegen.TeilnetzAbgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenTeilnetz(ByVal srcInsertZweig As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    ' A pasted Verteilung is replaced by its Zweig at Klemme 1, and a failure is
                    ' reported with the copy-tree error text.
                    If TypeOf srcInsertZweig Is clsVerteilung = True Then
                        If CType(srcInsertZweig, clsVerteilung).Get_ConnectionOUT(srcInsertZweig, 1) = False Then
                            Throw New Exception(CopyTreeErrorText(srcInsertZweig.ClassID))
                        End If
                    End If
                    If MyBase.EinfuegenTeilnetz(srcInsertZweig) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenA, Translate("Teilnetz"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsertZweig, enmEinfuegen.Teilnetz), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenVerbraucherAbgang(ByVal srcVerbraucher As clsObjekt) As Boolean
            Try
                With NetzBefehle
                    If TypeOf srcVerbraucher Is clsVerteilung Then
                        If CType(srcVerbraucher, clsVerteilung).Get_ConnectionOUT(srcVerbraucher, 1) = False Then
                            Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                        End If
                    End If
                    If MyBase.EinfuegenVerbraucherAbgang(srcVerbraucher) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenA, srcVerbraucher.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcVerbraucher, enmEinfuegen.VerbraucherAbgang), NetzBefehle.Drag_and_Drop_Cut_Befehl)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Pastes copies. Each override copies the source with KopiereTeilnetz at 0 or with Clone and
    ''' passes the copy to clsEinfuegenA's override. The forward entry names EinfuegenK and passes
    ''' False as the drag-and-drop flag.
    ''' </summary>
    Private Class clsEinfuegenK
        Inherits clsEinfuegenA

        Public Sub New(ByVal NetzBefehle As clsNetzBefehle)
            MyBase.New(NetzBefehle)
        End Sub

        Protected Overrides Function EinfuegenZweigElement(ByVal srcZweigObjekt As clsObjekt) As Boolean
            Dim Kopie As clsObjekt
            Try
                Kopie = NetzBefehle.KopiereTeilnetz(srcZweigObjekt, 0)
                With NetzBefehle
                    If Kopie Is Nothing Then
                        Throw New Exception(CopyTreeErrorText(srcZweigObjekt.ClassID))
                    End If
                    If MyBase.EinfuegenZweigElement(Kopie) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            ' The forward entry stores the original source rather than the copy,
                            ' so each redo makes a fresh copy.
                            .Undo.Add_Forward(.EinfuegenK, srcZweigObjekt.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcZweigObjekt, enmEinfuegen.ZweigElement), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenVerbraucherAbgang(ByVal srcVerbraucher As clsObjekt) As Boolean
            Dim Kopie As clsObjekt
            Try
                With NetzBefehle
                    If TypeOf srcVerbraucher Is clsVerteilung = True Then
                        If CType(srcVerbraucher, clsVerteilung).Get_ConnectionOUT(srcVerbraucher, 1) = False Then
                            Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                        End If
                    End If

                    'Kopie kann Nothing sein
                    Kopie = .KopiereTeilnetz(srcVerbraucher, 0)
                    If Kopie Is Nothing Then
                        Throw New Exception(CopyTreeErrorText(srcVerbraucher.ClassID))
                    End If

                    'Einfügen
                    If MyBase.EinfuegenVerbraucherAbgang(Kopie) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenK, srcVerbraucher.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcVerbraucher, enmEinfuegen.VerbraucherAbgang), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenVerbraucher(ByVal srcVerbraucher As clsObjekt) As Boolean
            Dim Kopie As clsObjekt
            Try
                With NetzBefehle
                    If TypeOf srcVerbraucher Is clsVerteilung = True Then
                        If CType(srcVerbraucher, clsVerteilung).Get_ConnectionOUT(srcVerbraucher, 1) = False Then
                            Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                        End If
                    End If

                    'Kopie kann Nothing sein
                    Kopie = .KopiereTeilnetz(srcVerbraucher, 0)
                    If Kopie Is Nothing Then
                        Throw New Exception(CopyTreeErrorText(srcVerbraucher.ClassID))
                    End If

                    'Einfügen
                    If MyBase.EinfuegenVerbraucher(Kopie) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenK, srcVerbraucher.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcVerbraucher, enmEinfuegen.Verbraucher), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenTeilnetzAbgang(ByVal srcInsertObjekt As clsObjekt) As Boolean
            Dim Kopie As clsObjekt
            Try
                With NetzBefehle
                    ' Nothing is passed on uncopied. The base then rejects it, because it is
                    ' neither a Zweig nor a Verteilung, and the call returns False.
                    If srcInsertObjekt Is Nothing Then
                        Kopie = srcInsertObjekt
                    Else
                        Kopie = .KopiereTeilnetz(srcInsertObjekt, 0)
                        If Kopie Is Nothing Then
                            Throw New Exception(CopyTreeErrorText(srcInsertObjekt.ClassID))
                        End If
                    End If
                    If MyBase.EinfuegenTeilnetzAbgang(Kopie) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenK, Translate("Teilnetz"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsertObjekt, enmEinfuegen.TeilnetzAbgang), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenTeilnetz(ByVal srcInsertZweig As clsObjekt) As Boolean
            Dim Kopie As clsZweig
            Try
                With NetzBefehle
                    If TypeOf srcInsertZweig Is clsVerteilung = True Then
                        If CType(srcInsertZweig, clsVerteilung).Get_ConnectionOUT(srcInsertZweig, 1) = False Then
                            Throw New Exception(CopyTreeErrorText(srcInsertZweig.ClassID))
                        End If
                    End If
                    ' Nothing is passed on uncopied. The base then records only the undo entry
                    ' without connecting anything. A real source must yield a clsZweig from
                    ' KopiereTeilnetz to fit Kopie.
                    If srcInsertZweig Is Nothing Then
                        Kopie = srcInsertZweig
                    Else
                        Kopie = .KopiereTeilnetz(srcInsertZweig, 0)
                        If Kopie Is Nothing Then
                            Throw New Exception(CopyTreeErrorText(srcInsertZweig.ClassID))
                        End If
                    End If
                    If MyBase.EinfuegenTeilnetz(Kopie) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenK, Translate("Teilnetz"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsertZweig, enmEinfuegen.Teilnetz), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenZweig_dahinter(ByVal srcInsert As clsObjekt, ByVal InsertZweig As clsZweig) As Boolean
            Dim Kopie As clsZweig
            Try
                With NetzBefehle
                    ' The Zweig prepared by CreateZweig_davor_dahinter is copied, not srcInsert.
                    ' srcInsert is only used for the IstZweigObjekt check and the forward entry.
                    Kopie = .KopiereTeilnetz(InsertZweig, 0)
                    If Kopie Is Nothing Then
                        Throw New Exception(CopyTreeErrorText(InsertZweig.ClassID))
                    End If
                    If MyBase.EinfuegenZweig_dahinter(srcInsert, Kopie) Then
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            If TypeOf srcInsert Is clsVerteilung Then
                                .Undo.Add_Forward(.EinfuegenK, Kopie.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(Kopie, enmEinfuegen.Zweig_dahinter), False)
                            Else
                                .Undo.Add_Forward(.EinfuegenK, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsert, enmEinfuegen.Zweig_dahinter), False)
                            End If
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenZweig_davor(ByVal srcInsert As clsObjekt, ByVal InsertZweig As clsZweig) As Boolean
            Dim Kopie As clsZweig
            Try
                With NetzBefehle
                    Kopie = .KopiereTeilnetz(InsertZweig, 0)
                    If Kopie Is Nothing Then
                        Throw New Exception(CopyTreeErrorText(InsertZweig.ClassID))
                    End If
                    If MyBase.EinfuegenZweig_davor(srcInsert, Kopie) Then
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.EinfuegenK, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(srcInsert, enmEinfuegen.Zweig_davor), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenObjekt_als_Zweig(ByVal srcInsert As clsObjekt) As Boolean
            Dim Kopie As clsObjekt
            Try
                With NetzBefehle
                    ' A single object is copied with Clone rather than KopiereTeilnetz. Here the
                    ' forward entry stores the clone, not the source.
                    Kopie = srcInsert.Clone("")
                    If MyBase.EinfuegenObjekt_als_Zweig(Kopie) Then
                        If Not .Forward_Befehl Then
                            .Changed = True
                            .Undo.Add_Forward(.EinfuegenK, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(Kopie, enmEinfuegen.Objekt_als_Zweig), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Protected Overrides Function EinfuegenObjekt_als_Abgang(ByVal srcInsert As clsObjekt) As Boolean
            Dim Kopie As clsObjekt
            Try
                With NetzBefehle
                    Kopie = srcInsert.Clone("")
                    If MyBase.EinfuegenObjekt_als_Abgang(Kopie) Then
                        If Not .Forward_Befehl Then
                            .Changed = True
                            .Undo.Add_Forward(.EinfuegenK, srcInsert.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(Kopie, enmEinfuegen.Objekt_als_Abgang), False)
                            .Changed = True
                        End If
                        If Not .Undo_Befehl Then
                            .Undo.SendUndoInfo()
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Cut removes the selected structure from the net. On a fresh user action it puts a reusable
    ''' object into Zwischenablage: the cut object itself, or a cloned Verteilung carrying it at
    ''' Klemme 1. Each helper records an EinfuegenA undo entry and an Ausschneiden forward entry
    ''' with the same kind. Changed is set only when the cut is not part of a drag-and-drop move.
    ''' </summary>
    Private Class clsAusschneiden
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Return NetzBefehle.LoeschenZulaessig()
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Dim RemoveClass As enmEinfuegen

            Try
                With NetzBefehle
                    .Undo.SaveUndo()
                    ' Replays bring the kind with them; a fresh cut derives it from the reference
                    ' object through AusschneidenTyp.
                    If TypeOf parameter Is clsErweiterteParameter Then
                        RemoveClass = DirectCast(parameter, clsErweiterteParameter).EinfugenTyp
                    Else
                        RemoveClass = AusschneidenTyp()
                    End If

                    If .NetzEditorLog IsNot Nothing Then
                        .NetzEditorLog.BefehlLog("A/" & clsNetzEditorLog.EA_Typ(RemoveClass), Nothing) 'A auschneiden, A/Typ
                    End If

                    Select Case RemoveClass
                        Case enmEinfuegen.Zweig_dahinter
                            ok = AusschneidenZweig_dahinter()

                        Case enmEinfuegen.Zweig_davor
                            ok = AusschneidenZweig_davor()

                        Case enmEinfuegen.Verbraucher
                            ok = AusschneidenVerbraucher()

                        Case enmEinfuegen.VerbraucherAbgang
                            ok = AusschneidenVerbraucherAbgang()

                        Case enmEinfuegen.Abgang
                            ok = AusschneidenAbgang()

                        Case enmEinfuegen.Teilnetz
                            ok = AusschneidenTeilnetz()

                        Case enmEinfuegen.TeilnetzAbgang
                            ok = AusschneidenTeilnetzAbgang()

                        Case enmEinfuegen.ZweigElement
                            ok = AusschneidenZweigElement()

                        Case enmEinfuegen.Objekt_als_Zweig
                            ok = AusschneidenObjekt_als_Zweig()

                        Case enmEinfuegen.Objekt_als_Abgang
                            ok = AusschneidenObjekt_als_Abgang()

                        ' This branch also catches nicht_erlaubt, which AusschneidenTyp returns
                        ' after an error. ok is then left unchanged.
                        Case Else
                            Hinweis(Translate("Unbekannten Typ des Befehls Ausschneiden"), "", System.Windows.MessageBoxButton.OK, Nothing)

                    End Select

                    .EventNetzNeuzeichnen()
                    If Anwendung.Programm.CheckModell Then
                        Netz.CheckModell(Nothing)
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub
        Private Function AusschneidenTyp() As enmEinfuegen
            Try
                With NetzBefehle
                    ' For a Zweig or Leitung, the Verteilung at the Zweig's far end decides. One
                    ' outgoing connection gives Zweig_davor, several give Zweig_dahinter. A Zweig
                    ' without a far Verteilung fails on Anzahl_Out and yields nicht_erlaubt
                    ' through Catch.
                    If .BezugsObjekt.ClassID = enmClassID.Zweig OrElse .BezugsObjekt.ClassID = enmClassID.Leitung Then
                        Dim Verteilung As clsVerteilung = Nothing
                        Dim Zweig As clsZweig
                        If .BezugsObjekt.ClassID = enmClassID.Leitung Then
                            'Leitungselement
                            Zweig = .BezugsObjekt.Zweig
                        Else
                            'Zweig
                            Zweig = CType(.BezugsObjekt, clsZweig)
                        End If
                        'Ausgehende Verteilung e
                        Zweig.Get_ConnectionOUT(Verteilung, 1)
                        If Verteilung.Anzahl_Out = 1 Then
                            Return enmEinfuegen.Zweig_davor
                        Else
                            Return enmEinfuegen.Zweig_dahinter
                        End If
                    ElseIf .BezugsObjekt.ClassID = enmClassID.Verbraucher Then
                        Return enmEinfuegen.Verbraucher
                    ElseIf .BezugsObjekt.ClassID = enmClassID.Verteilung Then
                        'Verteilung
                        Dim Verbraucher As clsObjekt = Nothing
                        ' For a Verteilung, an empty Klemme gives Abgang. An occupied one with a
                        ' single outgoing connection gives Verbraucher or Teilnetz; with several
                        ' outgoing connections it gives VerbraucherAbgang or TeilnetzAbgang,
                        ' chosen by IstEndObjekt. Example: three outgoing connections and a
                        ' Verbraucher at BezugsPosition 2 give VerbraucherAbgang.
                        If CType(.BezugsObjekt, clsVerteilung).Get_ConnectionOUT(Verbraucher, .BezugsPosition) Then
                            If CType(.BezugsObjekt, clsVerteilung).Anzahl_Out = 1 Then
                                If Verbraucher.IstEndObjekt Then
                                    Return enmEinfuegen.Verbraucher
                                Else
                                    Return enmEinfuegen.Teilnetz
                                End If
                            Else
                                If Verbraucher.IstEndObjekt Then
                                    Return enmEinfuegen.VerbraucherAbgang
                                Else
                                    Return enmEinfuegen.TeilnetzAbgang
                                End If
                            End If
                        Else
                            Return enmEinfuegen.Abgang
                        End If
                    Else
                        Return enmEinfuegen.ZweigElement
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                Return enmEinfuegen.nicht_erlaubt
            End Try
        End Function
        ''' <summary>
        ''' The element's index in its Zweig is saved before removal. The undo entry then reinserts
        ''' the same object into that Zweig at that index. An object without a Zweig is left alone
        ''' and the function still returns True.
        ''' </summary>
        Private Function AusschneidenZweigElement() As Boolean
            Try
                With NetzBefehle
                    'Element löschen
                    Dim Zweig As clsZweig = NetzBefehle.BezugsObjekt.Zweig
                    If Zweig IsNot Nothing Then
                        Dim bObjekt As clsObjekt
                        Dim Position As Int16

                        bObjekt = .BezugsObjekt
                        'Position retten
                        Position = Zweig.BezugsPosition(bObjekt) 'Int16 auf ?... entfernt am 2012-09-11 - ?... behalten am 2013-05-02  'Alt bis 2012-07-26
                        Zweig.RemoveObjekt(.BezugsObjekt)

                        'Undo
                        If Not .Undo_Befehl Then
                            If Not .Forward_Befehl Then
                                Zwischenablage = bObjekt
                            End If
                            ' The element is stored both in the clipboard and in the undo entry,
                            ' so a later paste and an undo refer to the same object.
                            .Undo.Add_Undo(.EinfuegenA, Zweig, Position, New clsErweiterteParameter(bObjekt, enmEinfuegen.ZweigElement), False)
                            'Forward
                            If Not .Forward_Befehl Then
                                .Undo.Add_Forward(.Ausschneiden, .BezugsObjekt.ClassID, .BezugsObjekt, 1, New clsErweiterteParameter(enmEinfuegen.ZweigElement), False)
                                If Not .Drag_and_Drop_Cut_Befehl Then
                                    NetzBefehle.Changed = True
                                End If
                            End If
                            .Undo.SendUndoInfo()
                        End If
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AusschneidenVerbraucher() As Boolean
            Dim Verbraucher As clsObjekt = Nothing
            Dim Abgang As clsVerteilung = Nothing
            Dim Klemme As Int16
            Dim X As Integer
            Dim Y As Integer

            Try
                With NetzBefehle
                    ' An end object is cut from its feeding Verteilung and Klemme. With a
                    ' Verteilung as reference, whatever sits at Klemme BezugsPosition is cut, and
                    ' that outlet's position is kept for the clipboard copy.
                    If .BezugsObjekt.IstEndObjekt Then
                        Verbraucher = .BezugsObjekt
                        CType(Verbraucher, clsObjekt.IConnectIN).Get_ConnectionIN(Abgang)
                        CType(Verbraucher, clsObjekt.IConnectIN).Get_KlemmeIN(Klemme)
                    ElseIf TypeOf .BezugsObjekt Is clsVerteilung Then
                        Abgang = .BezugsObjekt
                        Klemme = .BezugsPosition
                        Abgang.Get_ConnectionOUT(Verbraucher, Klemme)
                        Abgang.Get_Position(X, Y, .BezugsPosition)
                    Else
                        Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                    End If
                    If Netz.Disconnect(CType(Verbraucher, clsObjekt.IConnectIN)) = False Then
                        Throw New Exception(DisconnectErrorText(Verbraucher.ClassID))
                    End If
                    ' Only when cut from a Verteilung does the clipboard get a clone of that
                    ' Verteilung, placed at the outlet's position and carrying the Verbraucher at
                    ' Klemme 1. Otherwise the Verbraucher itself goes to the clipboard.
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        Dim Abgang2 As clsVerteilung = Abgang.Clone("")
                        If Netz.Connect(Abgang2, CType(Verbraucher, clsObjekt.IConnectIN), 1) = False Then
                            Throw New Exception(ConnectErrorText(Abgang2.ClassID))
                        End If
                        Abgang2.Set_Position(X, Y, 1)
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            Zwischenablage = Abgang2
                        End If
                    Else
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            Zwischenablage = Verbraucher
                        End If
                    End If

                    If Not .Undo_Befehl Then
                        ' The undo entry reinserts the Verbraucher as kind Verbraucher at the same
                        ' Klemme. EinfuegenVerbraucher connects at an existing Klemme, so the
                        ' outlet itself is kept.
                        .Undo.Add_Undo(.EinfuegenA, Abgang, Klemme, New clsErweiterteParameter(Verbraucher, enmEinfuegen.Verbraucher), False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, Verbraucher.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Verbraucher), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AusschneidenVerbraucherAbgang() As Boolean
            Dim Verbraucher As clsObjekt = Nothing
            Dim Abgang As clsVerteilung
            Dim Klemme As Int16
            Dim X As Integer
            Dim Y As Integer

            Try
                With NetzBefehle
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        Abgang = .BezugsObjekt
                        Klemme = .BezugsPosition
                        Abgang.Get_ConnectionOUT(Verbraucher, Klemme)
                    Else
                        Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                    End If
                    Abgang.Get_Position(X, Y, .BezugsPosition)
                    If Netz.Disconnect(CType(Verbraucher, clsObjekt.IConnectIN)) = False Then
                        Throw New Exception(DisconnectErrorText(Verbraucher.ClassID))
                    End If

                    ' The clone is taken while the outlet still exists; only then is the outlet
                    ' deleted and the Verbraucher hung at Klemme 1 of the clone.
                    Dim Abgang2 As clsVerteilung = Abgang.Clone("")
                    'Verbraucheranschluss löschen
                    Abgang.Abgang_Loeschen(Klemme)
                    If Netz.Connect(Abgang2, CType(Verbraucher, clsObjekt.IConnectIN), 1) = False Then
                        Throw New Exception(ConnectErrorText(Abgang2.ClassID))
                    End If

                    Abgang2.Set_Position(X, Y, 1)

                    If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                        Zwischenablage = Abgang2
                    End If

                    If Not .Undo_Befehl Then
                        ' The undo entry uses the deleted Klemme as a positive position.
                        ' EinfuegenVerbraucherAbgang keeps positive positions, so cutting at
                        ' Klemme 3 is undone by recreating outlet 3.
                        .Undo.Add_Undo(.EinfuegenA, Abgang, Klemme, New clsErweiterteParameter(Verbraucher, enmEinfuegen.VerbraucherAbgang), False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, Verbraucher.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.VerbraucherAbgang), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Chosen when the Zweig's far Verteilung has one outgoing connection. The object after
        ''' that Verteilung is detached and the Zweig removed. The Zweig is hung at Klemme 1 of a
        ''' clone of its feeding Verteilung, and the detached object goes straight onto the original
        ''' Klemme. InsertZweig here holds the far Verteilung.
        ''' </summary>
        Private Function AusschneidenZweig_davor() As Boolean
            Dim Vorgaenger As clsVerteilung = Nothing
            Dim InsertZweig As clsVerteilung = Nothing
            Dim Nachfolger As clsObjekt = Nothing
            Dim Klemme As Int16
            Dim X1 As Integer
            Dim Y1 As Integer
            Dim Zweig As clsZweig

            Try
                With NetzBefehle
                    If .BezugsObjekt.ClassID = enmClassID.Leitung Then
                        Zweig = .BezugsObjekt.Zweig
                    Else
                        Zweig = .BezugsObjekt
                    End If

                    'Zweig trennen saubere aber umständliche Lösung
                    Zweig.Get_ConnectionIN(Vorgaenger)
                    Zweig.Get_ConnectionOUT(InsertZweig, 1)
                    Zweig.Get_KlemmeIN(Klemme)

                    ' The position of the Zweig's Klemme is kept for the clone, so the clipboard
                    ' copy appears where the cut Zweig started.
                    Vorgaenger.Get_Position(X1, Y1, Klemme)

                    If InsertZweig.Get_ConnectionOUT(Nachfolger, 1) Then
                        If Netz.Disconnect(CType(Nachfolger, clsObjekt.IConnectIN)) = False Then
                            Throw New Exception(DisconnectErrorText(Nachfolger.ClassID))
                        End If
                    End If
                    If Netz.Disconnect(Zweig) = False Then
                        Throw New Exception(DisconnectErrorText(Zweig.ClassID))
                    End If

                    'Vorgänger sichern und löschen.
                    'Dann lebt multiinheritance über clone weiter und ist vor dem Löschen kopiert worden
                    Dim bVorgaenger As clsVerteilung = Vorgaenger.Clone("")

                    If Netz.Connect(bVorgaenger, Zweig, 1) = False Then
                        Throw New Exception(ConnectErrorText(Zweig.ClassID))
                    End If
                    If Nachfolger IsNot Nothing Then
                        If Netz.Connect(Vorgaenger, CType(Nachfolger, clsObjekt.IConnectIN), Klemme) = False Then
                            Throw New Exception(ConnectErrorText(Nachfolger.ClassID))
                        End If
                    End If
                    bVorgaenger.Set_Position(X1, Y1, 1)

                    'Kopie ablegen
                    If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                        Zwischenablage = bVorgaenger
                    End If

                    If Not .Undo_Befehl Then
                        ' The undo entry reinserts the Zweig at the saved Klemme of the original
                        ' feeding Verteilung, as kind Zweig_davor.
                        .Undo.Add_Undo(.EinfuegenA, Vorgaenger, Klemme, New clsErweiterteParameter(Zweig, enmEinfuegen.Zweig_davor), False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, enmClassID.Zweig, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Zweig_davor), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' The Zweig's feeding Verteilung and its far Verteilung are both detached. The Zweig gets
        ''' a clone of the far Verteilung as its new end. The original far Verteilung is then
        ''' connected, at Klemme 1, to the object that fed the removed Verteilung, and so takes its
        ''' place. The removed Verteilung goes to the clipboard.
        ''' </summary>
        Private Function AusschneidenZweig_dahinter() As Boolean
            Dim Vorgaenger As clsVerteilung = Nothing
            Dim InsertZweig As clsVerteilung = Nothing
            Dim Nachfolger As clsObjekt = Nothing
            Dim X2 As Integer
            Dim Y2 As Integer
            Dim Zweig As clsZweig

            Try
                With NetzBefehle
                    If .BezugsObjekt.ClassID = enmClassID.Leitung Then
                        Zweig = .BezugsObjekt.Zweig
                    Else
                        Zweig = .BezugsObjekt
                    End If

                    'Zweig trennen saubere aber umständliche Lösung
                    Zweig.Get_ConnectionIN(Vorgaenger)
                    Zweig.Get_ConnectionOUT(InsertZweig, 1)

                    Vorgaenger.Get_Position(X2, Y2, 1)
                    ' Reads the object feeding the Verteilung in front of the Zweig. It must
                    ' connect outward, because the far Verteilung is later connected to it.
                    Vorgaenger.Get_ConnectionIN(Nachfolger)

                    If Netz.Disconnect(Vorgaenger) = False Then
                        Throw New Exception(DisconnectErrorText(Vorgaenger.ClassID))
                    End If
                    If Netz.Disconnect(InsertZweig) = False Then
                        Throw New Exception(DisconnectErrorText(InsertZweig.ClassID))
                    End If

                    'Vorgänger sichern und löschen.
                    'Dann lebt multiinheritance über clone weiter und ist vor dem Löschen kopiert worden
                    Dim bInsertZweig As clsVerteilung = InsertZweig.Clone("")

                    If Netz.Connect(Zweig, bInsertZweig, 1) = False Then
                        Throw New Exception(ConnectErrorText(bInsertZweig.ClassID))
                    End If
                    If Netz.Connect(CType(Nachfolger, clsObjekt.IConnectOUT), InsertZweig, 1) = False Then
                        Throw New Exception(ConnectErrorText(Nachfolger.ClassID))
                    End If

                    bInsertZweig.Set_Position(X2, Y2, 1)

                    'Kopie ablegen
                    If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                        Zwischenablage = Vorgaenger
                    End If

                    If Not .Undo_Befehl Then
                        ' When the upstream object is a Zweig, the undo entry targets its Leitung
                        ' with the cut Zweig. Otherwise it targets the upstream object with the
                        ' removed Verteilung.
                        If TypeOf (Nachfolger) Is clsZweig Then
                            .Undo.Add_Undo(.EinfuegenA, CType(Nachfolger, clsZweig).Leitung, 1, New clsErweiterteParameter(Zweig, enmEinfuegen.Zweig_dahinter), False)
                        Else
                            .Undo.Add_Undo(.EinfuegenA, Nachfolger, 1, New clsErweiterteParameter(Vorgaenger, enmEinfuegen.Zweig_dahinter), False)
                        End If

                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, enmClassID.Zweig, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Zweig_dahinter), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AusschneidenAbgang() As Boolean
            Dim Verteilung As clsVerteilung
            Dim X As Integer
            Dim Y As Integer

            Try
                With NetzBefehle
                    Verteilung = .BezugsObjekt
                    ' The clipboard clone is made before the outlet is deleted, so it still
                    ' carries the outlet's position.
                    If Verteilung IsNot Nothing Then
                        'Kopie in Zwischenablage legen
                        If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                            Verteilung.Get_Position(X, Y, .BezugsPosition)
                            Dim ZwischenablageObjekt As clsVerteilung = Verteilung.Clone("")
                            ZwischenablageObjekt.Set_Position(X, Y, 1)
                            Zwischenablage = ZwischenablageObjekt
                        End If

                        If Verteilung.Abgang_Loeschen(.BezugsPosition) Then
                            'Undo
                            If Not .Undo_Befehl Then
                                ' The undo position is -(BezugsPosition-1), which EinfuegenAbgang
                                ' turns back into Abs+1. Example: cutting Klemme 3 stores -2 and
                                ' undo recreates Klemme 3; cutting Klemme 1 stores 0 and undo
                                ' recreates Klemme 1. Nothing is recorded if Abgang_Loeschen
                                ' reports False.
                                .Undo.Add_Undo(.EinfuegenA, Verteilung, -(.BezugsPosition - 1), New clsErweiterteParameter( _
                                        enmEinfuegen.Abgang), False)
                                'Forward
                                If Not .Forward_Befehl Then
                                    'Bugfix: Ursprüngliches Objekt durch Bezugsobjekt ersetzt
                                    'Zweck: Wenn ein Objekt mit einem abgehenden Zweig verschaltet wird, darf es nicht gelöscht werden und eine andere Verschaltung kann und darf keine Auswirkung auf das gerade verschaltete Objekt haben
                                    .Undo.Add_Forward(.Ausschneiden, Translate("Abgang"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Abgang), False)
                                    If Not .Drag_and_Drop_Cut_Befehl Then
                                        NetzBefehle.Changed = True
                                    End If
                                End If
                                .Undo.SendUndoInfo()
                            End If
                        End If
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AusschneidenTeilnetzAbgang() As Boolean
            Dim Verteilung As clsVerteilung = Nothing
            Dim InsertVerteilung As clsVerteilung
            Dim InsertZweig As clsZweig = Nothing
            Dim X As Integer
            Dim Y As Integer

            Try
                With NetzBefehle
                    ' The cut can start from the Verteilung, taking the Zweig at Klemme
                    ' BezugsPosition, or from the Zweig, taking its feeding Verteilung.
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        Verteilung = .BezugsObjekt
                        Verteilung.Get_ConnectionOUT(InsertZweig, .BezugsPosition)
                    ElseIf TypeOf .BezugsObjekt Is clsZweig Then
                        InsertZweig = .BezugsObjekt
                        InsertZweig.Get_ConnectionIN(Verteilung)
                    Else
                        Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                    End If
                    Verteilung.Get_Position(X, Y, .BezugsPosition)
                    If Netz.Disconnect(InsertZweig) = False Then
                        Throw New Exception(DisconnectErrorText(InsertZweig.ClassID))
                    End If
                    'Damit _verteilung2 angeschlossen werden kann muss zunächst die neue VErteilung der Klemme entzogen werden, da sonst die Verschaltung mitgenommen wird
                    InsertVerteilung = Verteilung.Clone("")
                    Verteilung.Abgang_Loeschen(.BezugsPosition)
                    If Netz.Connect(InsertVerteilung, InsertZweig, 1) = False Then
                        Throw New Exception(ConnectErrorText(InsertVerteilung.ClassID))
                    End If
                    InsertVerteilung.Set_Position(X, Y, 1)

                    If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                        Zwischenablage = InsertVerteilung
                    End If

                    If Not .Undo_Befehl Then
                        ' As with AusschneidenAbgang, -(BezugsPosition-1) is stored, and
                        ' EinfuegenTeilnetzAbgang's Abs+1 recreates the same Klemme. Example:
                        ' outlet 2 is stored as -1 and reinserted as Klemme 2.
                        .Undo.Add_Undo(.EinfuegenA, Verteilung, -(.BezugsPosition - 1), New clsErweiterteParameter(InsertZweig, enmEinfuegen.TeilnetzAbgang), False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, Translate("Abgang"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.TeilnetzAbgang), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Like AusschneidenTeilnetzAbgang, but the Klemme stays in place. The undo entry keeps
        ''' BezugsPosition unchanged, which EinfuegenTeilnetz uses directly as the Klemme.
        ''' </summary>
        Private Function AusschneidenTeilnetz() As Boolean
            Dim Verteilung As clsVerteilung
            Dim InsertVerteilung As clsVerteilung
            Dim InsertZweig As clsZweig
            Dim X As Integer
            Dim Y As Integer

            Try
                With NetzBefehle
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        Verteilung = .BezugsObjekt
                        Verteilung.Get_ConnectionOUT(InsertZweig, .BezugsPosition)
                    ElseIf TypeOf .BezugsObjekt Is clsZweig Then
                        InsertZweig = .BezugsObjekt
                        InsertZweig.Get_ConnectionIN(Verteilung)
                    Else
                        Throw New Exception(Translate("Dieser Teilnetz kann nicht eingefügt werden"))
                    End If
                    Verteilung.Get_Position(X, Y, .BezugsPosition)
                    If Netz.Disconnect(InsertZweig) = False Then
                        Throw New Exception(DisconnectErrorText(InsertZweig.ClassID))
                    End If
                    InsertVerteilung = Verteilung.Clone("")
                    If Netz.Connect(InsertVerteilung, InsertZweig, 1) = False Then
                        Throw New Exception(ConnectErrorText(InsertVerteilung.ClassID))
                    End If
                    InsertVerteilung.Set_Position(X, Y, 1)
                    If Not .Undo_Befehl AndAlso Not .Forward_Befehl Then
                        Zwischenablage = InsertVerteilung
                    End If

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.EinfuegenA, Verteilung, .BezugsPosition, New clsErweiterteParameter(InsertZweig, enmEinfuegen.Teilnetz), False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, Translate("Abgang"), .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Teilnetz), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AusschneidenObjekt_als_Zweig() As Boolean
            Dim Verteilung As clsVerteilung = Nothing
            Dim Klemme As Int16
            Dim Leitung As clsZweig

            Try
                With NetzBefehle

                    ' Despite its name, Leitung holds the Zweig containing the reference object;
                    ' the whole Zweig is removed.
                    Leitung = .BezugsObjekt.Zweig

                    Dim NachfolgerLeitung As clsVerteilung = Nothing
                    Dim Nachfolger As clsObjekt.IConnectIN = Nothing
                    Leitung.Get_ConnectionIN(Verteilung)
                    Leitung.Get_KlemmeIN(Klemme)
                    Leitung.Get_ConnectionOUT(NachfolgerLeitung, 1)
                    NachfolgerLeitung.Get_ConnectionOUT(Nachfolger, 1)

                    If Netz.Disconnect(Leitung) = False Then
                        Throw New Exception(DisconnectErrorText(Leitung.ClassID))
                    End If
                    ' The first object behind the removed Zweig's far Verteilung is reconnected to
                    ' the feeding Verteilung at the old Klemme, closing the gap.
                    If Nachfolger IsNot Nothing Then
                        If Netz.Connect(Verteilung, Nachfolger, Klemme) = False Then
                            Throw New Exception(ConnectErrorText(CType(Nachfolger, clsObjekt).ClassID))
                        End If
                    End If

                    If Not .Undo_Befehl Then
                        ' The two undo targets match EinfuegenObjekt_als_Zweig's two branches.
                        ' With nothing behind the Zweig, the undo reinserts at the Verteilung and
                        ' Klemme. Otherwise it starts from the reconnected object, which takes the
                        ' end-object path again.
                        If Nachfolger Is Nothing Then
                            .Undo.Add_Undo(.EinfuegenA, Verteilung, Klemme, New clsErweiterteParameter(.BezugsObjekt, enmEinfuegen.Objekt_als_Zweig), False)
                        Else
                            .Undo.Add_Undo(.EinfuegenA, Nachfolger, 1, New clsErweiterteParameter(.BezugsObjekt, enmEinfuegen.Objekt_als_Zweig), False)
                        End If
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, .BezugsObjekt.ClassID, .BezugsObjekt, .BezugsPosition, New clsErweiterteParameter(enmEinfuegen.Objekt_als_Zweig), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AusschneidenObjekt_als_Abgang() As Boolean
            Dim Verteilung As clsVerteilung = Nothing
            Dim Klemme As Int16
            Dim Leitung As clsZweig

            Try
                With NetzBefehle
                    Leitung = .BezugsObjekt.Zweig
                    Leitung.Get_ConnectionIN(Verteilung)
                    Leitung.Get_KlemmeIN(Klemme)
                    If Netz.Disconnect(Leitung) = False Then
                        Throw New Exception(DisconnectErrorText(Leitung.ClassID))
                    End If
                    Verteilung.Abgang_Loeschen(Klemme)
                    If Not .Undo_Befehl Then
                        ' The stored position is -(Klemme-1) and EinfuegenObjekt_als_Abgang adds
                        ' Abs+1, so Klemme 2 is stored as -1 and recreated as 2.
                        .Undo.Add_Undo(.EinfuegenA, Verteilung, -(Klemme - 1), New clsErweiterteParameter(.BezugsObjekt, enmEinfuegen.Objekt_als_Abgang), False)
                        'Forward
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Ausschneiden, .BezugsObjekt.ClassID, .BezugsObjekt, 1, New clsErweiterteParameter(enmEinfuegen.Objekt_als_Abgang), False)
                            If Not .Drag_and_Drop_Cut_Befehl Then
                                NetzBefehle.Changed = True
                            End If
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Creates new net objects from a class ID, or reuses a passed object. The kind comes from
    ''' NeuEinfuegenZulaessig. The undo entries name Ausschneiden with Nothing, so the cut derives
    ''' its kind from the object at undo time. The forward entries name Neu with the created object,
    ''' so redo reuses it instead of creating another.
    ''' </summary>
    Private Class clsNeu
        Implements ICommand

        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Private ok As Boolean
        Public ReadOnly Property Befehl_ok() As Boolean
            Get
                Return ok
            End Get
        End Property

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Try
                Dim ClassID As enmClassID
                ' The parameter is either a clsObjekt, whose ClassID is used, or a value
                ' convertible to Integer. Anything else throws, is reported, and disables the
                ' command.
                If TypeOf (parameter) Is clsObjekt Then
                    ClassID = CType(parameter, clsObjekt).ClassID
                Else
                    ClassID = CType(parameter, Integer)
                End If

                ' Unbekannt is always allowed, even without a reference object.
                If ClassID = enmClassID.Unbekannt Then
                    Return True
                Else
                    With NetzBefehle
                        Return (.BezugsObjekt IsNot Nothing AndAlso .NeuEinfuegenZulaessig(ClassID, .BezugsObjekt, .BezugsPosition) <> enmEinfuegen.nicht_erlaubt)
                    End With
                End If
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Dim ClassID As enmClassID
            Dim NeuClassID As enmEinfuegen

            Try
                If TypeOf (parameter) Is clsObjekt Then
                    ClassID = CType(parameter, clsObjekt).ClassID
                Else
                    ClassID = CType(parameter, Integer)
                End If

                With NetzBefehle
                    .Undo.SaveUndo()

                    NeuClassID = .NeuEinfuegenZulaessig(ClassID, .BezugsObjekt, .BezugsPosition)

                    If .NetzEditorLog IsNot Nothing Then
                        .NetzEditorLog.BefehlLog("N/" & clsNetzEditorLog.EA_Typ(NeuClassID), parameter) 'N neu, N/Typ
                    End If

                    ' Teilnetz, TeilnetzAbgang and nicht_erlaubt create nothing, but the net is
                    ' still redrawn and the model check still runs below.
                    Select Case NeuClassID
                        Case enmEinfuegen.Abgang
                            ok = AnschliessenAbgang()

                        Case enmEinfuegen.VerbraucherAbgang
                            ok = AnschliessenVerbraucherAbgang(ClassID, parameter)

                        Case enmEinfuegen.Verbraucher
                            ok = AnschliessenVerbraucher(ClassID, parameter)

                        Case enmEinfuegen.Zweig
                            ok = AnschliessenZweig(ClassID, parameter)

                        Case enmEinfuegen.ZweigAbgang
                            ok = AnschliessenZweigAbgang(ClassID, parameter)

                        Case enmEinfuegen.ZweigElement
                            ok = NeuesZweigElement(parameter)

                        Case enmEinfuegen.Zweig_dahinter
                            ok = NeuerZweig_dahinter(ClassID, parameter)

                        Case enmEinfuegen.Zweig_davor
                            ok = NeuerZweig_davor(ClassID, parameter)

                        Case enmEinfuegen.nicht_erlaubt
                            'Nothing to do

                        Case enmEinfuegen.Teilnetz
                            'Nothing to do

                        Case enmEinfuegen.TeilnetzAbgang
                            'Nothing to do

                    End Select

                    .EventNetzNeuzeichnen()
                    If Anwendung.Programm.CheckModell Then
                        Netz.CheckModell(Nothing)
                    End If
                End With
            Catch ex As Exception
                AppError.Message(ex, False)
                ok = False
            Finally
                NetzBefehle.BefehlReset()
            End Try
        End Sub
        ''' <summary>
        ''' A passed object is used as it is; this is how redo re-attaches the object stored in the
        ''' forward entry. Otherwise a new object of the given class is created, and a failed
        ''' creation throws.
        ''' </summary>
        Private Function CreateVerbraucher(ByVal Parameter As Object) As clsObjekt.IConnectIN
            If TypeOf Parameter Is clsObjekt Then
                CreateVerbraucher = Parameter
            Else
                CreateVerbraucher = Netz.CreateObjekt(CType(Parameter, enmClassID), "", -1)
                If CreateVerbraucher Is Nothing Then
                    Throw New Exception(CreateObjectErrorText(CType(Parameter, enmClassID)))
                End If
            End If
            Return CreateVerbraucher
        End Function
        Private Function CreateZweigObjekt(ByVal Parameter As Object) As clsObjekt
            If TypeOf Parameter Is clsObjekt Then
                CreateZweigObjekt = Parameter
            Else
                CreateZweigObjekt = Netz.CreateObjekt(CType(Parameter, enmClassID), "", -1)
                If CreateZweigObjekt Is Nothing Then
                    Throw New Exception(CreateObjectErrorText(CType(Parameter, enmClassID)))
                End If
            End If
            Return CreateZweigObjekt
        End Function
        Private Function NeuerZweig_dahinter(ByVal InsertClassID As enmClassID, ByVal Parameter As Object) As Boolean
            Dim InsertZweig As clsZweig
            Dim Verteilung2 As clsVerteilung = Nothing
            Dim Verteilung1 As clsVerteilung = Nothing

            Try
                ' Leads to the chain Leitung1, Verteilung1, the new Zweig, Verteilung2. Leitung1's
                ' old far Verteilung moves behind the new Zweig, and the Zweig gets an upstream
                ' Verteilung if it has none.
                InsertZweig = CreateZweig(Parameter)

                With NetzBefehle

                    Dim Leitung1 As clsZweig
                    Leitung1 = .BezugsObjekt.Zweig

                    'Verteilung2 hinter die Leitung hängen
                    Leitung1.Get_ConnectionOUT(Verteilung2, 1)
                    If Netz.Disconnect(Verteilung2) = False Then
                        Throw New Exception(DisconnectErrorText(Verteilung2.ClassID))
                    End If
                    If Netz.Connect(InsertZweig, Verteilung2, 1) = False Then
                        Throw New Exception(ConnectErrorText(Verteilung2.ClassID))
                    End If

                    If InsertZweig.Get_ConnectionIN(Verteilung1) = False Then
                        Verteilung1 = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                        If Verteilung1 Is Nothing Then
                            Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                        End If
                        If Netz.Connect(Verteilung1, InsertZweig, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verteilung1.ClassID))
                        End If
                    End If

                    'Neuen Leitungszweig verbinden
                    If Netz.Connect(Leitung1, Verteilung1, 1) = False Then
                        Throw New Exception(ConnectErrorText(Verteilung1.ClassID))
                    End If

                    'Verschaltung übernehmen
                    Uebernehmen_davor(InsertZweig)

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, InsertZweig.Leitung, 1, Nothing, False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Neu, InsertClassID, .BezugsObjekt, .BezugsPosition, InsertZweig, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If

                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function NeuerZweig_davor(ByVal InsertClassID As enmClassID, ByVal Parameter As Object) As Boolean
            Dim Verteilung1 As clsVerteilung = Nothing
            Dim Verteilung2 As clsVerteilung = Nothing
            Dim Vorgaenger As clsObjekt.IConnectIN = Nothing
            Dim Klemme As Int16

            Try
                ' The object that follows the reference position is found as in
                ' EinfuegenZweig_davor and detached from its Verteilung and Klemme. The new Zweig
                ' takes that Klemme, and the object is re-hung at Klemme 1 of the Zweig's far
                ' Verteilung. An empty Klemme leaves Vorgaenger Nothing, so the call fails, is
                ' reported and returns False.
                Dim InsertZweig As clsZweig = CreateZweig(Parameter) 'Zweig + Leitung


                With NetzBefehle
                    If TypeOf .BezugsObjekt Is clsVerteilung Then
                        CType(.BezugsObjekt, clsVerteilung).Get_ConnectionOUT(Vorgaenger, .BezugsPosition)
                    ElseIf .BezugsObjekt.IstZweigObjekt Then
                        Vorgaenger = .BezugsObjekt.Zweig
                    Else
                        Vorgaenger = .BezugsObjekt
                    End If

                    'Vorgänger-Verteilung trennen
                    Vorgaenger.Get_ConnectionIN(Verteilung1)
                    Vorgaenger.Get_KlemmeIN(Klemme)
                    If Netz.Disconnect(Vorgaenger) = False Then
                        Throw New Exception(DisconnectErrorText(CType(Vorgaenger, clsObjekt).ClassID))
                    End If

                    'neuen zweig anschließen
                    If Netz.Connect(Verteilung1, InsertZweig, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                    End If

                    'Folgeverteilung herstellen
                    If InsertZweig.Get_ConnectionOUT(Verteilung2, 1) Then
                        'Folgeverteilung existiert bereits
                    Else
                        Verteilung2 = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                        If Verteilung2 Is Nothing Then
                            Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                        End If
                        'Verbindung herstellen
                        If Netz.Connect(InsertZweig, Verteilung2, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verteilung2.ClassID))
                        End If
                    End If

                    'Objekt anschließen
                    If Netz.Connect(Verteilung2, Vorgaenger, 1) = False Then
                        Throw New Exception(ConnectErrorText(CType(Vorgaenger, clsObjekt).ClassID))
                    End If

                    'Verschaltung übernehmen
                    Uebernehmen_davor(InsertZweig)

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, InsertZweig.Leitung, 1, Nothing, False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Neu, InsertClassID, .BezugsObjekt, .BezugsPosition, InsertZweig, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Creates a new outlet at Abs(BezugsPosition)+1, for example -1 gives 2, and hangs the new
        ''' Zweig there. The Zweig gets a far Verteilung if it has none. Undo cuts the Abgang at
        ''' that Klemme.
        ''' </summary>
        Private Function AnschliessenZweigAbgang(ByVal InsertClassID As enmClassID, ByVal Parameter As Object) As Boolean
            Dim Abgang As clsVerteilung
            Dim Verteilung1 As clsVerteilung = Nothing
            Dim Klemme As Int16

            Try
                Dim InsertZweig As clsZweig = CreateZweig(Parameter)

                With NetzBefehle
                    Abgang = .BezugsObjekt
                    Klemme = Math.Abs(.BezugsPosition) + 1
                    Abgang.InsertAbgang(Klemme)

                    'Verbindung aufbauen
                    If Netz.Connect(Abgang, InsertZweig, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                    End If

                    'zweigverteilung anschliessen
                    If InsertZweig.Get_ConnectionOUT(Verteilung1, 1) = True Then
                        'Folgeverteilung existiert bereits
                    Else
                        Verteilung1 = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                        If Verteilung1 Is Nothing Then
                            Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                        End If
                        'Verteilung anschliessen
                        If Netz.Connect(InsertZweig, Verteilung1, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verteilung1.ClassID))
                        End If
                    End If
                    'Verschaltung übernehmen
                    Uebernehmen_davor(InsertZweig)

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, Abgang, Klemme, Nothing, False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Neu, InsertClassID, .BezugsObjekt, .BezugsPosition, InsertZweig, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AnschliessenAbgang() As Boolean
            Dim Verteilung As clsVerteilung
            Dim Klemme As Int16

            Try
                Verteilung = NetzBefehle.BezugsObjekt

                With NetzBefehle
                    ' Unlike EinfuegenAbgang, positive positions are also shifted by one.
                    ' Examples: 2 gives Klemme 3, -2 gives 3, 0 gives 1.
                    If .BezugsPosition <= 0 Then
                        Klemme = Math.Abs(.BezugsPosition) + 1
                    Else
                        Klemme = .BezugsPosition + 1
                    End If
                    Verteilung.InsertAbgang(Klemme)
                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, Verteilung, Klemme, Nothing, False)
                        If Not .Forward_Befehl Then
                            ' The forward entry stores enmClassID.Verteilung as parameter, so redo
                            ' runs this command again and NeuEinfuegenZulaessig re-decides the
                            ' kind.
                            .Undo.Add_Forward(.Neu, Translate("Abgang"), .BezugsObjekt, .BezugsPosition,
                                              enmClassID.Verteilung, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AnschliessenZweig(ByVal InsertClassID As enmClassID, ByVal Parameter As Object) As Boolean
            Dim Verteilung As clsVerteilung
            Dim Verteilung1 As clsVerteilung = Nothing
            Dim Klemme As Int16

            Try
                Dim InsertZweig As clsZweig = CreateZweig(Parameter)

                With NetzBefehle
                    Verteilung = .BezugsObjekt
                    ' Takes the absolute position without adding one and creates no outlet.
                    ' Example: -2 connects at Klemme 2.
                    Klemme = Math.Abs(.BezugsPosition)
                    'Verbindung aufbauen
                    If Netz.Connect(Verteilung, InsertZweig, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(InsertZweig.ClassID))
                    End If
                    'zweigverteilung anschliessen
                    If InsertZweig.Get_ConnectionOUT(Verteilung1, 1) = True Then
                        'Folgeverteilung existiert bereits
                    Else
                        Verteilung1 = Netz.CreateObjekt(enmClassID.Verteilung, "", -1)
                        If Verteilung1 Is Nothing Then
                            Throw New Exception(CreateObjectErrorText(enmClassID.Verteilung))
                        End If
                        'Verteilung anschliessen
                        If Netz.Connect(InsertZweig, Verteilung1, 1) = False Then
                            Throw New Exception(ConnectErrorText(Verteilung1.ClassID))
                        End If
                    End If
                    'Verschaltung übernehmen
                    Uebernehmen_davor(InsertZweig)

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, InsertZweig.Leitung, 1, Nothing, False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Neu, InsertClassID, .BezugsObjekt, .BezugsPosition, InsertZweig, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function NeuesZweigElement(ByVal Parameter As Object) As Boolean
            Dim ZweigObjekt As clsObjekt
            Dim Zweig As clsZweig

            Try
                ZweigObjekt = CreateZweigObjekt(Parameter)
                With NetzBefehle
                    If .BezugsObjekt.ClassID = enmClassID.Zweig Then
                        Zweig = .BezugsObjekt
                    Else
                        Zweig = .BezugsObjekt.Zweig
                    End If
                    ' An element the Zweig does not accept is silently skipped, and the call still
                    ' returns True.
                    If Zweig.ObjektZulaessig(ZweigObjekt.ClassID) Then
                        Zweig.InsertObjekt(ZweigObjekt, .BezugsPosition)

                        If Not .Undo_Befehl Then
                            .Undo.Add_Undo(.Ausschneiden, ZweigObjekt, 1, Nothing, False)
                            If Not .Forward_Befehl Then
                                .Undo.Add_Forward(.Neu, ZweigObjekt.ClassID, .BezugsObjekt, .BezugsPosition, ZweigObjekt, False)
                                NetzBefehle.Changed = True
                            End If
                            .Undo.SendUndoInfo()
                        End If
                    End If
                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AnschliessenVerbraucherAbgang(ByVal InsertClassID As enmClassID, ByVal Parameter As Object) As Boolean
            Dim Verbraucher As clsObjekt.IConnectIN
            Dim Abgang As clsVerteilung
            Dim Klemme As Int16

            Try
                Verbraucher = CreateVerbraucher(Parameter)

                With NetzBefehle
                    Abgang = .BezugsObjekt
                    ' Creates a new outlet at Abs(BezugsPosition)+1 before connecting. For
                    ' example, a position of 0 puts the Verbraucher on the new Klemme 1.
                    Klemme = Math.Abs(.BezugsPosition) + 1
                    Abgang.InsertAbgang(Klemme)

                    'Verbraucher anschliessen
                    If Netz.Connect(Abgang, Verbraucher, Klemme) = False Then
                        Throw New Exception(ConnectErrorText(CType(Verbraucher, clsObjekt).ClassID))
                    End If
                    If TypeOf (Verbraucher) Is clsVerbraucher Then
                        'Verschaltung löschen
                        With CType(Verbraucher, clsVerbraucher)
                            '#3.3.06 Die Verschaltung wird beim neu einsetzen bereits übernommen....
                            .Param_SymbolID = clsDef.enmVerbraucherSymbol.Dummy
                            .Param_VerbraucherID = -1
                        End With
                    End If
                    'Verschaltung übernehmen
                    Uebernehmen_davor(Verbraucher)

                    If Not .Undo_Befehl Then
                        ' Undo cuts the Abgang at the new Klemme, removing the outlet together
                        ' with the Verbraucher.
                        .Undo.Add_Undo(.Ausschneiden, Abgang, Klemme, Nothing, False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Neu, InsertClassID, .BezugsObjekt, .BezugsPosition, Verbraucher, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If

                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function
        Private Function AnschliessenVerbraucher(ByVal InsertClassID As enmClassID, ByVal Parameter As Object) As Boolean
            Dim Verbraucher As clsObjekt.IConnectIN
            Dim Abgang As clsVerteilung
            Dim Klemme As Int16

            Try
                Verbraucher = CreateVerbraucher(Parameter)

                With NetzBefehle
                    Abgang = .BezugsObjekt
                    ' Connects on the existing Klemme at BezugsPosition without creating an
                    ' outlet. Undo therefore cuts only the Verbraucher.
                    Klemme = .BezugsPosition

                    'Verbraucher anschliessen
                    Netz.Connect(Abgang, Verbraucher, Klemme)

                    If TypeOf (Verbraucher) Is clsVerbraucher Then
                        'Verschaltung löschen
                        With CType(Verbraucher, clsVerbraucher)
                            '#3.3.06 Die Verschaltung wird beim neu einsetzen bereits übernommen....
                            .Param_SymbolID = clsDef.enmVerbraucherSymbol.Dummy
                            .Param_VerbraucherID = -1
                        End With
                    End If

                    'Verschaltung übernehmen
                    Uebernehmen_davor(Verbraucher)

                    If Not .Undo_Befehl Then
                        .Undo.Add_Undo(.Ausschneiden, Verbraucher, 1, Nothing, False)
                        If Not .Forward_Befehl Then
                            .Undo.Add_Forward(.Neu, InsertClassID, .BezugsObjekt, .BezugsPosition, Verbraucher, False)
                            NetzBefehle.Changed = True
                        End If
                        .Undo.SendUndoInfo()
                    End If

                End With
                Return True
            Catch ex As Exception
                AppError.Message(ex, False)
                Return False
            End Try
        End Function

    End Class

    'Klasse zum druckbaren Schreiben einer Logdatei
    Public Class clsWriteLogFile
        Implements ICommand

        ''' <summary>
        ''' Does not edit the net, so unlike the other commands it calls neither SaveUndo nor
        ''' BefehlReset.
        ''' </summary>
        Private NetzBefehle As clsNetzBefehle

        Sub New(ByVal NetzBefehle As clsNetzBefehle)
            Me.NetzBefehle = NetzBefehle
        End Sub

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' Enabled only when logging is on and at least one command has been logged.
            Return (NetzBefehle.NetzEditorLog IsNot Nothing AndAlso NetzBefehle.NetzEditorLog.BefehlListe.Count > 0)
        End Function

        Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged
        Public Sub ExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End Sub

        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Try
                ' The parameter is handed to WriteLogFile unchanged; errors are reported and not
                ' rethrown.
                NetzBefehle.NetzEditorLog.WriteLogFile(parameter)
            Catch ex As Exception
                Call AppError.Message(ex, False)
            End Try
        End Sub
    End Class

End Class
