' A WPF control lists info items in a GridView and hides itself while the list is empty. Replacing
' EntryList moves the CollectionChanged subscription from the old collection to the new one and
' raises PropertyChanged so that bindings follow. Every content change, and the Loaded event, runs
' updateControls. That method refits auto-width columns to their content and sets visibility from
' the item count. Title is a dependency property that defaults to "Info".
Imports System.Windows
Imports System.Windows.Controls
Imports Netzeditor
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Public Class InfoList
    Implements INotifyPropertyChanged

    'extern benutzte Eigenschaft
#Region "Interface Notify Property Changed"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Properties"

    Private _EntryList As ObservableCollection(Of clsDef.clsGridViewInfoItem)
    Public Property EntryList As ObservableCollection(Of clsDef.clsGridViewInfoItem)
        Get
            Return _EntryList
        End Get
        Set(value As ObservableCollection(Of clsDef.clsGridViewInfoItem))
            ' Assigning the same instance again does nothing, which avoids attaching the handler
            ' twice. The old list is detached so that its later changes no longer update this
            ' control.
            If value IsNot _EntryList Then
                If _EntryList IsNot Nothing Then
                    RemoveHandler _EntryList.CollectionChanged, AddressOf EntryList_CollectionChanged
                End If
                _EntryList = value
                ' The new value must not be Nothing, because the handler is attached to it
                ' directly.
                AddHandler _EntryList.CollectionChanged, AddressOf EntryList_CollectionChanged 'Inhalt der Liste geändert
                NotifyPropertyChanged("EntryList")
            End If
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(InfoList), New FrameworkPropertyMetadata("Info"))

    Public Property Title As String
        Get
            Return CStr(GetValue(TitleProperty))
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

#End Region

    Public Sub New()
        InitializeComponent()
        ' Because the constructor creates an empty list, EntryList is set and subscribed from the
        ' start.
        EntryList = New ObservableCollection(Of clsDef.clsGridViewInfoItem)
    End Sub

    Private Sub updateControls()
        'Spaltenbreite anpassen
        AutoResizeColumns()

        ' For example, a Count of 0 gives Collapsed, so the empty list takes no layout space. A
        ' single entry makes it Visible.
        Visibility = If((EntryList.Count > 0), Windows.Visibility.Visible, Windows.Visibility.Collapsed)
    End Sub

    ''' <summary> Set to 'Auto' the width of the columns </summary>
    Public Sub AutoResizeColumns()
        'Access the GridView
        Dim infoGridView As GridView = CType(GridViewInfo.View, GridView)

        ' Resize only if there is GridView
        If infoGridView IsNot Nothing AndAlso infoGridView.Columns.Count >= 1 Then
            'Set the width of each column to Auto
            For Each column As GridViewColumn In infoGridView.Columns
                ' Only columns with Auto width (NaN) are touched, and columns with an explicit
                ' width keep it. Setting a fixed width and then NaN again changes the value twice,
                ' which makes WPF measure the column against its current content.
                If Double.IsNaN(column.Width) Then
                    column.Width = 1
                    column.Width = Double.NaN
                End If
            Next
        End If
    End Sub

    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Private Sub InfoList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        updateControls()
    End Sub

    ''' <summary>
    ''' Any change to the list runs this, including add, remove, replace and clear.
    ''' </summary>
    Private Sub EntryList_CollectionChanged(sender As Object, args As NotifyCollectionChangedEventArgs)
        updateControls()
    End Sub
End Class
