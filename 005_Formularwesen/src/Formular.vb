' Interfaces for printable forms: a form names itself, reports its page size, switches between
' print and display preparation, offers a tab-text export, and builds one page element per page
' number; pages link back to their form, list forms expose their output entries, and menu forms
' supply a menu item.
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls

Public Interface IFormular
    Property FormularName As String
    ReadOnly Property PageSize As System.Windows.Size
    Sub PrepareForPrint()
    Sub PrepareForDisplayMode()
    Function TextExport_CanExecute() As Boolean
    Function TextExport_ZeilenListe() As List(Of String)
    ''' <summary>
    ''' Seite and SeitenGesamt give the page's position and the total page count, so an
    ''' implementation can number its pages.
    ''' </summary>
    Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As Netzeditor.clsProjekt) As FrameworkElement
    Property FormularGruppe As FormularGruppe
End Interface
Public Interface IFormularPage
    ReadOnly Property Formular As IFormular
End Interface

Public Interface IListenFormular
    ReadOnly Property Ausgabeliste As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry)
    ReadOnly Property HasEinspeiseinfo As Boolean
End Interface

Public Interface IMenuFormular
    Function GetMenu() As MenuItem
End Interface
