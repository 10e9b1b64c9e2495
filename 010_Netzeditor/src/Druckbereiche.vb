''' <summary>
''' Owns the ordered print regions of one clsNetz, names them by position from A and hands out a
''' default colour that is recomputed after each addition. Selection lives in each region's
''' IsSelected flag; the methods here set at most one, and SelectedDruckbereich reports it only in
''' select mode, which also gates the nested delete command.
''' </summary>
Public Class Druckbereiche
    Private Const minLuminanz As Double = 0.2
    Private Const maxLuminanz As Double = 0.7
    Private Const Alpha As Byte = 160

    Public Class CommandLoeschen
        Implements Windows.Input.ICommand

        Public Property Netz As clsNetz

        Public Function CanExecute(parameter As Object) As Boolean Implements Windows.Input.ICommand.CanExecute
            ' SelectedDruckbereich is Nothing outside select mode, so deleting is disabled in
            ' every other editor mode.
            Return Netz IsNot Nothing AndAlso Netz.Druckbereiche.SelectedDruckbereich IsNot Nothing
        End Function

        Public Custom Event CanExecuteChanged As EventHandler Implements Windows.Input.ICommand.CanExecuteChanged
            AddHandler(value As EventHandler)
                ' Tying the event to RequerySuggested lets WPF re-query CanExecute after input;
                ' the empty RaiseEvent means the command never signals on its own.
                AddHandler Windows.Input.CommandManager.RequerySuggested, value
            End AddHandler
            RemoveHandler(value As EventHandler)
                RemoveHandler Windows.Input.CommandManager.RequerySuggested, value
            End RemoveHandler
            RaiseEvent(sender As Object, e As EventArgs)
            End RaiseEvent
        End Event

        Public Sub Execute(parameter As Object) Implements Windows.Input.ICommand.Execute
            ' Relies on CanExecute having passed, so Netz and a selection exist; the redraw
            ' removes the deleted region from the view.
            Netz.Druckbereiche.RemoveDruckbereich(Netz.Druckbereiche.SelectedDruckbereich)
            Netz.NetzBefehle.EventNetzNeuzeichnen()
        End Sub
    End Class

    Public cmdLoeschen As CommandLoeschen


    Private _Druckbereiche As New List(Of Druckbereich)
    Private _Farbe As Windows.Media.Color = Windows.Media.Colors.Transparent
    Private _Netz As clsNetz


    Public Sub New(ByVal Netz As clsNetz)
        _Netz = Netz
        cmdLoeschen = New CommandLoeschen With {.Netz = Netz}
    End Sub


    Public ReadOnly Property Netz As clsNetz
        Get
            Return _Netz
        End Get
    End Property


    Public ReadOnly Property HasDruckbereiche As Boolean
        Get
            Return _Druckbereiche.Count <> 0
        End Get
    End Property

    Public ReadOnly Property Druckbereiche As IList(Of Druckbereich)
        Get
            ' Read-only, so callers must go through AddDruckbereich and RemoveDruckbereich, which
            ' assign the names.
            Return _Druckbereiche.AsReadOnly
        End Get
    End Property

    Public ReadOnly Property SelectedDruckbereich As Druckbereich
        Get
            If Netz.EditorModus = InstromKernel.EditorModus.eAuswaehlen Then
                For Each pr As Druckbereich In _Druckbereiche
                    If pr.IsSelected Then Return pr
                Next
            End If
            Return Nothing
        End Get
    End Property

    Public Property Farbe As Windows.Media.Color
        Get
            ' Transparent means "not yet chosen": a colour is computed once from the existing
            ' regions' colours, luminance 0.2 to 0.7 and alpha 160, and cached.
            If _Farbe = Windows.Media.Colors.Transparent Then
                Dim list As New List(Of Windows.Media.Color)
                For Each pr As Druckbereich In _Druckbereiche
                    list.Add(pr.Farbe)
                Next
                _Farbe = SyviNor.clsFarben.NeueFarbe(minLuminanz, maxLuminanz, Alpha, list, 0)
            End If
            Return _Farbe
        End Get
        Set(value As Windows.Media.Color)
            _Farbe = value
        End Set
    End Property

    Public Sub ResetSelectedBereich()
        For Each pr As Druckbereich In _Druckbereiche
            pr.IsSelected = False
        Next
    End Sub

    Public Function AddDruckbereich(ByVal r As Windows.Rect) As Druckbereich
        Dim pr As New Druckbereich
        ' With two regions present the new one becomes "C". Name and Farbe are set before Rect
        ' because the Rect setter draws the visual from them.
        pr.Name = ChrW(Asc("A"c) + _Druckbereiche.Count)
        pr.Farbe = Farbe
        Farbe = Windows.Media.Colors.Transparent          'Setze Farbvorgabe für neuen Bereich auf maximaler Unterschied
        pr.Rect = r
        For Each rad In _Druckbereiche
            rad.IsSelected = False
        Next

        ' Set after Rect so the visual is redrawn with the selected fill.
        pr.IsSelected = True
        _Druckbereiche.Add(pr)
        Return pr
    End Function

    Public Sub RemoveDruckbereich(ByVal pr As Druckbereich)
        ' Renames the rest in order, e.g. removing B from A, B, C turns C into B; RefreshVisual
        ' puts the new letter into the drawing.
        _Druckbereiche.Remove(pr)
        Dim lStart As Integer = 0
        For Each rd In _Druckbereiche
            rd.Name = ChrW(Asc("A"c) + lStart)
            rd.RefreshVisual()
            lStart += 1

        Next
    End Sub

    Public Sub ResetDruckbereiche()
        _Druckbereiche.Clear()
    End Sub

    Private Function SelectedBereichIndex() As Integer
        Dim i As Integer = 0

        For Each DR In _Druckbereiche
            If DR.IsSelected Then
                Return i
            End If

            i += 1
        Next

        ' Unlike SelectedDruckbereich, this ignores the editor mode.
        Return -1
    End Function

    Public Sub SelectDruckbereich(ByVal IndexSelected As Integer)

        ' An index outside 0..Count-1, such as -1, clears every selection.
        For i As Integer = 0 To _Druckbereiche.Count - 1
            If i = IndexSelected Then
                _Druckbereiche(i).IsSelected = True
            Else
                _Druckbereiche(i).IsSelected = False
            End If
        Next

    End Sub

    Public Function GetNextDruckbereichFor(ByVal pt As Windows.Point) As Boolean
        ' Searches cyclically after the current selection so repeated clicks step through
        ' overlapping regions: with three regions and index 1 selected it tests 2, 0, then 1; with
        ' none selected it starts at 0. Leaves the selection unchanged when nothing contains the
        ' point.
        Dim i As Integer = SelectedBereichIndex()

        For j As Integer = 0 To _Druckbereiche.Count - 1
            i += 1
            If i > _Druckbereiche.Count - 1 Then
                i = 0
            End If
            If _Druckbereiche(i).Rect.Contains(pt) Then
                SelectDruckbereich(i)
                Return True
            End If
        Next

        Return False

    End Function

End Class
