' Row model for one installation offered for import, built on three XML elements: customer xk,
' project xp and installation xa. Read-only properties take names and IDs from these elements,
' using attribute names and the ID reader from clsProjektImport.Def. xk and xp are optional and
' give "" when absent, while the xa-based properties need xa to be set. Setting xa starts
' AnlageZiel at the installation's name. Later edits to AnlageZiel, Status and Aktiv raise
' PropertyChanged for the bound view.
Imports System.Xml.Linq
Imports System.ComponentModel
Public Class clsProjektImportAnlage
    Implements INotifyPropertyChanged
    'XAnlage abspeichern
#Region "Prop"
    Private _xk, _xp, _xa As XElement

    Public ReadOnly Property Kunde As String
        Get
            If xk IsNot Nothing Then Return clsXDoc.GetAttributeString(xk, clsProjektImport.Def.Property_Name1, Nothing)
            Return ""
        End Get
    End Property

    Public ReadOnly Property ProjektGebaeude As String
        Get
            If xp Is Nothing Then
                Return ""
            Else
                Dim erg = clsXDoc.GetAttributeString(xp, clsProjektImport.Def.Property_Name1, Nothing)
                ' If the project has no name, its Comment attribute is used. Either may still be
                ' Nothing.
                If String.IsNullOrEmpty(erg) Then erg = clsXDoc.GetAttributeString(xp, "Comment", Nothing)
                Return erg
            End If
        End Get
    End Property

    Public ReadOnly Property VerteilerEbene1 As String
        Get
            Return clsXDoc.GetAttributeString(xa, clsProjektImport.Def.Property_Name, Nothing)
        End Get
    End Property

    Public ReadOnly Property AnzahlElemente As Integer
        Get
            ' Descendants counts every nested element, not only the direct children of the
            ' installation.
            Return xa.Descendants.Count
        End Get
    End Property

    Public ReadOnly Property Kunden_id As String
        Get
            If xk IsNot Nothing Then Return clsProjektImport.Def.GetID(xk)
            Return ""
        End Get
    End Property

    Public ReadOnly Property Projekt_id As String
        Get
            If xp IsNot Nothing Then Return clsProjektImport.Def.GetID(xp)
            Return ""
        End Get
    End Property

    Public ReadOnly Property Anlagen_id As String
        Get
            Return clsProjektImport.Def.GetID(xa)
        End Get
    End Property

    Public Property xk As XElement
        Get
            Return _xk
        End Get
        Set(value As XElement)
            _xk = value
        End Set
    End Property

    Public Property xp As XElement
        Get
            Return _xp
        End Get
        Set(value As XElement)
            _xp = value
        End Set
    End Property

    Public Property xa As XElement
        Get
            Return _xa
        End Get
        Set(value As XElement)
            _xa = value
            ' The backing field is written directly, so no AnlageZiel notification fires.
            ' Reassigning xa replaces any target the user had entered.
            _AnlageZiel = VerteilerEbene1
        End Set
    End Property

    Private _Status As String
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If value <> _Status Then
                _Status = value
                NotifyPropertyChanged("Status")
            End If
        End Set
    End Property

    Private _Aktiv As Boolean = True
    Public Property Aktiv As Boolean
        Get
            Return _Aktiv
        End Get
        Set(value As Boolean)
            If value <> _Aktiv Then
                _Aktiv = value
                NotifyPropertyChanged("Aktiv")
            End If
        End Set
    End Property

    Private _AnlageZiel As String
    Public Property AnlageZiel As String
        Get
            Return _AnlageZiel
        End Get
        Set(value As String)
            ' Nothing and "" compare equal here, so changing between them is not reported.
            If value <> _AnlageZiel Then
                _AnlageZiel = value
                NotifyPropertyChanged("AnlageZiel")
            End If
        End Set
    End Property

#End Region
#Region "NotifiyChange"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

#End Region

End Class
