' Gives a WPF project the My.Application, My.Computer, My.User, My.Log and My.Windows shortcuts,
' and is compiled only when _MyType is not "Empty". Computer, User, Log and the MyWindows
' collection are each obtained on demand from a ThreadSafeObjectProvider field. MyWindows builds
' each window lazily the first time its property is read and caches it in a public m_ field.
' Setting such a property to Nothing drops the cached window, so the next read constructs a new
' one. A thread-static table of types under construction makes a window constructor that reads its
' own My.Windows property fail with an exception instead of recursing.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific elements.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Nothing is created here; each provider produces its object only when GetInstance is
        ''' called from one of the properties below.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As InstromApp.Application
            Get
                ' Casts the running WPF application object; a Current of another type makes CType
                ' throw InvalidCastException, and a Current of Nothing yields Nothing.
                Return CType(Global.System.Windows.Application.Current, InstromApp.Application)
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As My.MyWpfExtension.MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' Returns the MyWindows object whose m_ fields hold the cached windows, so each
                ' window's lifetime is tied to that object.
                Return s_Windows.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Provides access to WPF windows defined in this project.
        ''' </summary>
        ''' <remarks></remarks>
        ' The window properties below are written out by hand, so the class is no compiler-filled My group.
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Partial Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Returns the given instance unchanged when it is set; otherwise it constructs a new T
            ''' with its parameterless constructor, marking T as under construction while the
            ''' constructor runs.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                Dim Resulttemp As T = Nothing
                If instance Is Nothing Then
                    ' The marker table holds only the types whose constructor is running right
                    ' now; finding T there means this call came from inside T's own constructor.
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) = True Then
                            ' For example, if MainWindow's constructor reads
                            ' My.Windows.MainWindow, m_MainWindow is still Nothing and MainWindow
                            ' is already marked, so this throws rather than starting a second
                            ' constructor that would recurse without end.
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' A thread-static field has no value on a new thread, so the table is
                        ' created on the first call on each thread.
                        s_WindowBeingCreated = New Hashtable()
                    End If
                    ' Adding cannot collide here because a duplicate key was rejected just above.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Resulttemp = New T()
                        Return Resulttemp
                    Finally
                        ' The marker is removed even when the constructor throws, so a failed
                        ' attempt does not block later reads of the same property.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    ' An existing window is handed back as it is, so repeated reads return the
                    ' same object.
                    Return instance
                End If
            End Function
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Only the reference is cleared; nothing here closes or hides the window.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                ' Always reports MyWindows as the type, no matter which object the call is made
                ' on.
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Each thread has its own table, so a window being built on one thread does not stop
            ''' the same window type from being built on another.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Hashtable
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AboutWindow As AboutWindow
            ''' <summary>
            ''' All seven window properties follow this pattern: the getter fills the field on first
            ''' read and then returns the cached window, and the setter accepts only Nothing.
            ''' </summary>
            Public Property AboutWindow() As AboutWindow
                Get
                    m_AboutWindow = Create__Instance__(m_AboutWindow)
                    Return m_AboutWindow
                End Get
                Set(value As AboutWindow)
                    ' Assigning the value already stored does nothing, so setting Nothing when no
                    ' window is cached never reaches the exception.
                    If value Is m_AboutWindow Then Return
                    ' For example, assigning a new AboutWindow throws ArgumentException, whereas
                    ' assigning Nothing clears m_AboutWindow so the next read constructs a fresh
                    ' window.
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_AboutWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AnlagenWindow As AnlagenWindow
            Public Property AnlagenWindow() As AnlagenWindow
                Get
                    m_AnlagenWindow = Create__Instance__(m_AnlagenWindow)
                    Return m_AnlagenWindow
                End Get
                Set(value As AnlagenWindow)
                    If value Is m_AnlagenWindow Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_AnlagenWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgFolderBrowser As dlgFolderBrowser
            Public Property dlgFolderBrowser() As dlgFolderBrowser
                Get
                    ' The dialog window is cached like any other window, so a second read returns
                    ' the same object until the property is set to Nothing.
                    m_dlgFolderBrowser = Create__Instance__(m_dlgFolderBrowser)
                    Return m_dlgFolderBrowser
                End Get
                Set(value As dlgFolderBrowser)
                    If value Is m_dlgFolderBrowser Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgFolderBrowser)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgPruefung As dlgPruefung
            Public Property dlgPruefung() As dlgPruefung
                Get
                    m_dlgPruefung = Create__Instance__(m_dlgPruefung)
                    Return m_dlgPruefung
                End Get
                Set(value As dlgPruefung)
                    If value Is m_dlgPruefung Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgPruefung)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgSteuerung As dlgSteuerung
            Public Property dlgSteuerung() As dlgSteuerung
                Get
                    m_dlgSteuerung = Create__Instance__(m_dlgSteuerung)
                    Return m_dlgSteuerung
                End Get
                Set(value As dlgSteuerung)
                    If value Is m_dlgSteuerung Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgSteuerung)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_MainWindow As MainWindow
            Public Property MainWindow() As MainWindow
                Get
                    ' This creates MainWindow only if no instance is cached; that instance is then
                    ' returned on every later read.
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set(value As MainWindow)
                    ' After MainWindow is set to Nothing, the next read of the property constructs
                    ' a separate MainWindow object.
                    If value Is m_MainWindow Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_MainWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_ProjektdatenWindow As ProjektdatenWindow
            Public Property ProjektdatenWindow() As ProjektdatenWindow
                Get
                    ' The window is built through its parameterless constructor, as the New
                    ' constraint on Create__Instance__ requires.
                    m_ProjektdatenWindow = Create__Instance__(m_ProjektdatenWindow)
                    Return m_ProjektdatenWindow
                End Get
                Set(value As ProjektdatenWindow)
                    If value Is m_ProjektdatenWindow Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    ' Clears the cached field through ByRef, so m_ProjektdatenWindow itself
                    ' becomes Nothing.
                    Dispose__Instance__(m_ProjektdatenWindow)
                End Set
            End Property
        End Class
    End Module

End Namespace
#End If
