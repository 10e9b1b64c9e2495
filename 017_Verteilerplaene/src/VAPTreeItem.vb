Imports Netzeditor

''' <summary>
''' Base of the tree nodes shown in the distribution tree.
''' </summary>
Friend Class VAPTreeItem

    ' Private Members
    Private _Title As String

    Private _Children As List(Of VAPTreeItem)


    ''' <summary>
    ''' Erstellt eine neue VAPTreeItem-Instanz.
    ''' </summary>
    Public Sub New()
        ' Subclass constructors call this implicitly, so every node starts with an empty,
        ' non-Nothing Children list.
        Children = New List(Of VAPTreeItem)
    End Sub


    ''' <summary>
    ''' Bezeichnung des Items
    ''' </summary>
    Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property


    ''' <summary>
    ''' Unterelemente eines Items
    ''' </summary>
    Property Children() As List(Of VAPTreeItem)
        Get
            Return _Children
        End Get
        Set(ByVal Value As List(Of VAPTreeItem))
            ' Replaces the list as given, including Nothing.
            _Children = Value
        End Set
    End Property

End Class


''' <summary>
''' ROOT-ELEMENT FÜR VERTEILUNGSBAUM - DIENT NUR ZUR ANZEIGE
''' 1. ebene im Tree
''' </summary>
Friend Class VAPVerteilungTreeItem
    Inherits VAPTreeItem

    ' Constructors
    Public Sub New()
    End Sub


End Class


''' <summary>
''' BAUM-ELEMENT FÜR VERTEILERPLAN IM VERTEILUNGSBAUM
''' 1. Level oder 2. Level im Tree
''' </summary>
Friend Class VAPEndNodeTreeItem
    Inherits VAPTreeItem

    ' Public Members
    Public Objekt As VerteilerObjekt	' Zugeordnetes Verteilungsobjekt

    ' Constructors
    Public Sub New()
    End Sub

End Class
