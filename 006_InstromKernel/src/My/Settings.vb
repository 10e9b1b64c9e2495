Imports System.Configuration

Namespace My

    ''' <summary>
    ''' Settings of the kernel. The update URIs lie under the product's page, Anwendung.InternetAdresse.
    ''' </summary>
    Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single shared instance so concurrent reads and writes of these
        ''' settings are serialized; every caller reaches this same object through Default or
        ''' My.Settings.
        ''' </summary>
        Public Shared ReadOnly [Default] As MySettings = CType(Synchronized(New MySettings), MySettings)

        ''' <summary>
        ''' Application-scoped settings are read-only at run time, so this property has only a
        ''' getter and its value comes from the configuration or the default "InstromApp".
        ''' </summary>
        <ApplicationScopedSetting(), DefaultSettingValue("InstromApp")>
        Public ReadOnly Property ApplicationName As String
            Get
                ' The indexer looks the value up by the setting name, so the string key must match
                ' the property name exactly or the lookup fails.
                Return CStr(Me("ApplicationName"))
            End Get
        End Property

        ''' <summary>
        ''' The default is built at compile time from the constant Anwendung.InternetAdresse plus
        ''' the path; as a user-scoped setting, a value set through the setter overrides it for that
        ''' user once the settings are saved.
        ''' </summary>
        <UserScopedSetting(), DefaultSettingValue(Anwendung.InternetAdresse & "/update/UpdateInfo.xml")>
        Public Property OnlineUpdate_InfoURI As String
            Get
                Return CStr(Me("OnlineUpdate_InfoURI"))
            End Get
            Set(value As String)
                Me("OnlineUpdate_InfoURI") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue(Anwendung.InternetAdresse & "/update/Update.zip")>
        Public Property OnlineUpdate_ZipURI As String
            Get
                Return CStr(Me("OnlineUpdate_ZipURI"))
            End Get
            Set(value As String)
                Me("OnlineUpdate_ZipURI") = value
            End Set
        End Property

        ''' <summary>
        ''' The infrastructure converts the default string "True" to Boolean, so a fresh user
        ''' profile reads True until something sets it to False.
        ''' </summary>
        <UserScopedSetting(), DefaultSettingValue("True")>
        Public Property UpgradeProperties As Boolean
            Get
                Return CBool(Me("UpgradeProperties"))
            End Get
            Set(value As Boolean)
                Me("UpgradeProperties") = value
            End Set
        End Property

        ''' <summary>
        ''' The default is the empty string, not Nothing, so callers get "" until a value is stored.
        ''' </summary>
        <UserScopedSetting(), DefaultSettingValue("")>
        Public Property IP_LZCheck As String
            Get
                Return CStr(Me("IP_LZCheck"))
            End Get
            Set(value As String)
                Me("IP_LZCheck") = value
            End Set
        End Property

        ''' <summary>
        ''' With no DefaultSettingValue, this collection is Nothing until one is assigned, so
        ''' callers must create it before adding entries.
        ''' </summary>
        <UserScopedSetting()>
        Public Property ProjektListe As Specialized.StringCollection
            Get
                Return CType(Me("ProjektListe"), Specialized.StringCollection)
            End Get
            Set(value As Specialized.StringCollection)
                Me("ProjektListe") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 10; nothing here enforces this limit on ProjektListe, so the code that fills
        ''' the list has to apply it.
        ''' </summary>
        <UserScopedSetting(), DefaultSettingValue("10")>
        Public Property ProjektListe_maxEntrys As Integer
            Get
                Return CInt(Me("ProjektListe_maxEntrys"))
            End Get
            Set(value As Integer)
                Me("ProjektListe_maxEntrys") = value
            End Set
        End Property

        ''' <summary>
        ''' Like ProjektListe, this has no default and stays Nothing until a collection is assigned.
        ''' </summary>
        <UserScopedSetting()>
        Public Property KeinePruefungListe As Specialized.StringCollection
            Get
                Return CType(Me("KeinePruefungListe"), Specialized.StringCollection)
            End Get
            Set(value As Specialized.StringCollection)
                Me("KeinePruefungListe") = value
            End Set
        End Property

        <UserScopedSetting()>
        Public Property PruefungListe As Specialized.StringCollection
            Get
                Return CType(Me("PruefungListe"), Specialized.StringCollection)
            End Get
            Set(value As Specialized.StringCollection)
                Me("PruefungListe") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        ''' <summary>
        ''' Backs My.Settings and returns the same synchronized instance as MySettings.Default, so
        ''' both paths share one set of values.
        ''' </summary>
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
