' Base for WPF commands whose subclasses supply CanExecute and Execute and ask for a new
' CanExecute query by hand.
Imports System.Windows.Input
Imports System.Windows.Threading

''' <summary>TeamCommand mit Unterstützung der Aktualisierung von CanExecute</summary>
Public MustInherit Class TeamCommand
    Implements ICommand

    Public MustOverride Overloads Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
    Public MustOverride Overloads Sub Execute(ByVal parameter As Object) Implements ICommand.Execute

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>Update CanExecute value</summary>
    Public Sub UpdateCanExecute()
        ' Bound controls respond by calling CanExecute again and updating their enabled state.
        RaiseEvent CanExecuteChanged(Me, New EventArgs)
    End Sub

End Class
