' Writes a log of editor commands to a timestamped file under the work folder's Log directory.
' BefehlLog, AddUndoLog and UndoLog each append one formatted line to BefehlListe as commands and
' undo steps run. WriteLogFile then picks one of three endings by the type of its argument, adds
' any closing lines, and hands the list to WriteBefehlListe. WriteBefehlListe appends the list to
' the file and always empties it afterwards, so each log holds only the lines gathered since the
' previous write. The formatting helpers read the current command type and the clipboard from
' Netz.NetzBefehle and clsNetzBearbeiten.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports SyviNor.clsTools

Public Class clsNetzEditorLog

    ''' <summary>
    ''' Lines collected since the last write. The helpers below only add to it, and WriteBefehlListe
    ''' empties it.
    ''' </summary>
    Public BefehlListe As New List(Of String)

    Private Netz As Netzeditor.clsNetz
    ''' <summary>
    ''' Timestamp part of the file name, at one-second resolution. Calls within the same second get
    ''' the same name, and because the file is opened for appending they add to one file.
    ''' </summary>
    Private DateTime_Format As String = "yyMMdd_HHmmss"

    Public Sub New(Netz As clsNetz)
        Me.Netz = Netz
    End Sub

    ''' <summary>
    ''' Chooses the ending by argument type: Nothing means a run without errors, a String is the
    ''' name of an object that could not be created, and a List(Of String) holds consistency errors.
    ''' Any other type is ignored and nothing is written.
    ''' </summary>
    Public Sub WriteLogFile(ByVal Parameter As Object)
        Try
            If Parameter Is Nothing Then
                WriteLogFile1()
            ElseIf TypeOf Parameter Is String Then
                WriteLogFile2(CStr(Parameter))
            ElseIf TypeOf Parameter Is List(Of String) Then
                WriteLogFile3(CType(Parameter, List(Of String)))
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

#Region "Öffentliche Programmierschnittstelle"

    'Erstellen des Log-Files, wenn der Edit-Lauf fehlerfrei war.
    '
    Private Sub WriteLogFile1()
        Try
            ' LogFileName is rebuilt from Now on every read, so it is read once here to make the
            ' message name the file actually written.
            Dim FileName As String = LogFileName
            Dim Geschrieben As Boolean = WriteBefehlListe(FileName)
            BefehlListe.Clear()
            ' The notice is shown only if the write succeeded. A failed write has already been
            ' reported by WriteBefehlListe.
            If Geschrieben Then InstromKernel.Anwendung.Hinweis(InstromKernel.Anwendung.Translate("Fehlerprotokoll {0} wurde erstellt.", FileName), "", System.Windows.MessageBoxButton.OK, Nothing)
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    'Erstellen des Log-Files, wenn mit dem letzten Befehl das Objekt nicht erstellt werden konnte.
    '
    Private Sub WriteLogFile2(ByVal Kennung As String)
        Try
            Dim FileName As String = LogFileName

            Dim sFehler As String
            sFehler = InstromKernel.Anwendung.Translate("Objekt {0} konnte nicht erstellt werden", Kennung)
            ' The failure message becomes the last line of the log before it is written.
            BefehlListe.Add(sFehler)
            ' The write runs inside the If, so the file is written before the dialog opens. The
            ' dialog's second text names the file only when the write succeeded, otherwise it is
            ' empty.
            InstromKernel.Anwendung.Fehler(sFehler, If(WriteBefehlListe(FileName), InstromKernel.Anwendung.Translate("Fehlerprotokoll {0} wurde erstellt.", FileName), ""), System.Windows.MessageBoxButton.OK, Nothing)
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    'Erstellen des Log-Files, wenn nach dem Edit-Lauf das Modell nicht konsistent ist
    '
    Private Sub WriteLogFile3(ByVal FehlerListe As List(Of String))
        Try
            Dim FileName As String = LogFileName

            Dim sFehler As String
            sFehler = InstromKernel.Anwendung.Translate("Netzmodell ist nicht konsistent.")

            ' The consistency errors are appended after the logged commands, so the file shows the
            ' command sequence followed by the resulting errors.
            For Each Zeile In FehlerListe
                BefehlListe.Add(Zeile)
            Next

            InstromKernel.Anwendung.Fehler(sFehler, If(WriteBefehlListe(FileName), InstromKernel.Anwendung.Translate("Fehlerprotokoll {0} wurde erstellt.", FileName), ""), System.Windows.MessageBoxButton.OK, Nothing)
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    'Schreiben der Befehlsliste in die Log-Datei
    '
    Private Function WriteBefehlListe(ByVal FileName As String) As Boolean
        Try
            ' Creates the Log folder on first use. Otherwise the StreamWriter constructor would
            ' fail.
            If Not Directory.Exists(Path.GetDirectoryName(FileName)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(FileName))
            End If

            ' True opens in append mode, so an existing file with the same name is extended, not
            ' replaced.
            Using sw As New StreamWriter(FileName, True)
                For Each Zeile In BefehlListe
                    sw.WriteLine(Zeile)
                Next
                sw.Close()
            End Using

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        Finally
            ' Runs whether the write succeeds or fails, so lines from a failed write are dropped
            ' and are not repeated in the next log.
            BefehlListe.Clear()
        End Try
    End Function

    Private ReadOnly Property LogFileName As String
        Get
            ' Builds the path Arbeitspfad\Log\<ApplicationName> <yyMMdd_HHmmss>.log from the
            ' current time.
            Return InstromKernel.Anwendung.Arbeitspfad & "\Log\" & InstromKernel.Anwendung.ApplicationName & " " & Format(Now, DateTime_Format) & ".log"
        End Get
    End Property

#End Region

#Region "Protokollierung einzelner Befehle"
    'Protokollierung einzelner Befehle
    '
    Public Sub BefehlLog(ByVal Kennung As String, Optional ByVal Parameter As Object = Nothing)
        Try
            With Netz.NetzBefehle
                ' Line layout: type flag, two spaces, the identifier padded to 6, then reference,
                ' parameter and clipboard parts. With no flag set, reference ID 5 at position 2, a
                ' clsObjekt parameter with ID 12 and clipboard ID 7, "N" becomes "   N      B=5/2
                ' ID=12 Z=7".
                BefehlListe.Add(LogBefehlTyp() & "  " & PadR(Kennung, 6, " "c) & BezugString(.BezugsObjekt, .BezugsPosition) & ParameterString(Parameter) & ZwischenablageString)
            End With
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    'Protokollierung einzelner Undo-Befehle
    '
    Public Function AddUndoLog(ByVal Kennung As String, Befehl As System.Windows.Input.ICommand,
                           ByVal Objekt As Netzeditor.clsObjekt, ByVal Position As Int16, ByVal Parameter As Object, ByVal Fortsetzung As Boolean) As Boolean
        Try
            ' The command letter and insert type are padded together. For example, EinfuegenA with
            ' an insert type of ZweigAbgang gives "E/ZA" padded to 6, prefixed by "+" and Kennung.
            BefehlListe.Add("+" & Kennung & " " & PadR(BefehlKennung(Befehl) & BefehlParameterTyp(Parameter), 6, " "c) & BezugString(Objekt, Position) & ParameterString(Parameter))
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    'Protokollierung einzelner Undo-Befehle
    '
    Public Function UndoLog(ByVal Kennung As String, ByVal Undo As clsUndo) As Boolean
        Try
            ' Kennung "R" (undo) or "W" (redo), padded like BefehlLog, then the stack state
            ' before the step as UndoStapelZustand gives it, e.g. " S=3/5".
            BefehlListe.Add(LogBefehlTyp() & "  " & PadR(Kennung, 6, " "c) & " S=" & Undo.UndoStapelZustand())
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Private Function LogBefehlTyp() As String
        With Netz.NetzBefehle
            ' Forward is tested before Undo, so a type with both flags is logged as "F". A blank
            ' means neither flag is set.
            If (CShort(.BefehlTyp) And clsNetzBearbeiten.BefehlTypFlag.Forward) > 0 Then
                Return "F"
            ElseIf (CShort(.BefehlTyp) And clsNetzBearbeiten.BefehlTypFlag.Undo) > 0 Then
                Return "U"
            Else
                Return " "
            End If
        End With
    End Function

    Private Function BezugString(ByVal BezugsObjekt As Netzeditor.clsObjekt, ByVal BezugsPosition As Int16) As String
        If BezugsObjekt Is Nothing Then
            Return ""
        Else
            ' Logs the reference object's ID and the position inside it, e.g. " B=5/2".
            Return " B=" & CStr(BezugsObjekt.ID) & "/" & BezugsPosition
        End If
    End Function

    Private Function ParameterString(ByVal Parameter As Object) As String
        If Parameter Is Nothing Then
            Return ""
        ElseIf TypeOf Parameter Is clsObjekt Then
            Dim Objekt As Netzeditor.clsObjekt = CType(Parameter, Netzeditor.clsObjekt)
            Return " ID=" & CStr(Objekt.ID)
        ElseIf TypeOf Parameter Is Netzeditor.clsDef.enmClassID Then
            Return " P={" & CStr(CType(Parameter, Short)) & "}"
        ElseIf TypeOf Parameter Is Netzeditor.clsNetzBearbeiten.clsErweiterteParameter Then
            Dim Objekt As Netzeditor.clsObjekt = CType(Parameter, Netzeditor.clsNetzBearbeiten.clsErweiterteParameter).Objekt
            If Objekt Is Nothing Then
                Return ""
            Else
                Return " ID=" & CStr(Objekt.ID)
            End If
        ElseIf TypeOf Parameter Is Dictionary(Of String, String) Then
            Return " B/" & CType(Parameter, Dictionary(Of String, String)).Count()
        Else
            Return " P=?"
        End If
    End Function

    Private Function ZwischenablageString() As String
        With Netz.NetzBefehle
            ' The clipboard ID is added only for commands with neither the Forward nor the Undo
            ' flag, and only while the clipboard holds an object.
            If (CShort(.BefehlTyp) And clsNetzBearbeiten.BefehlTypFlag.Forward) > 0 Then
                Return ""
            ElseIf (CShort(.BefehlTyp) And clsNetzBearbeiten.BefehlTypFlag.Undo) > 0 Then
                Return ""
            ElseIf clsNetzBearbeiten.Zwischenablage Is Nothing Then
                Return ""
            Else
                With clsNetzBearbeiten.Zwischenablage
                    Return " Z=" & CStr(.ID)
                End With
            End If
        End With
    End Function

    Private Function BefehlKennung(ByVal Befehl As System.Windows.Input.ICommand) As String
        With Netz.NetzBefehle
            ' Compares by reference against the command instances of Netz.NetzBefehle. A command
            ' that is not one of these is logged as "?".
            If Befehl Is .Ausschneiden Then
                Return "A"
            ElseIf Befehl Is .Neu Then
                Return "N"
            ElseIf Befehl Is .Bearbeiten Then
                Return "B"
            ElseIf Befehl Is .EinfuegenA Then
                Return "E"
            ElseIf Befehl Is .EinfuegenK Then
                ' Lower-case "e" keeps EinfuegenK apart from EinfuegenA ("E").
                Return "e"
            ElseIf Befehl Is .Parameter Then
                Return "P"
            ElseIf Befehl Is .Speichern Then
                Return "S"
            ElseIf Befehl Is .Rueckgaengig Then
                Return "R"
            ElseIf Befehl Is .Wiederholen Then
                Return "W"
            Else
                Return "?"
            End If
        End With
    End Function

    Private Shared Function BefehlParameterTyp(ByVal Parameter As Object) As String
        ' Only extended parameters add an insert type, as "/" plus its EA_Typ code. Every other
        ' parameter adds nothing.
        If TypeOf Parameter Is Netzeditor.clsNetzBearbeiten.clsErweiterteParameter Then
            Return "/" & Netzeditor.clsNetzEditorLog.EA_Typ(CType(Parameter, Netzeditor.clsNetzBearbeiten.clsErweiterteParameter).EinfugenTyp)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Short code for each insert type, used in undo log lines. Values not listed give "?".
    ''' </summary>
    Public Shared Function EA_Typ(ByVal Einfuegen As Netzeditor.clsNetzBearbeiten.enmEinfuegen) As String
        Select Case Einfuegen
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Abgang
                Return "A"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.VerbraucherAbgang
                Return "VA"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Verbraucher
                Return "V"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Teilnetz
                Return "T"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.TeilnetzAbgang
                Return "TA"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Zweig
                Return "Z"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.ZweigElement
                Return "ZE"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.ZweigAbgang
                Return "ZA"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Zweig_dahinter
                Return "Zh"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Zweig_davor
                Return "Zv"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Objekt_als_Zweig
                Return "OZ"
            Case Netzeditor.clsNetzBearbeiten.enmEinfuegen.Objekt_als_Abgang
                Return "OA"
            Case Else
                Return "?"
        End Select
    End Function
#End Region

End Class
