''' <summary>
''' Holds an updater version, an application name and an application version, all set once by the
''' constructor. It exposes them as read-only properties, so an instance does not change after
''' construction; the constructor takes the updater version first.
''' </summary>
Public Class UpdateInfo

    Private _AppName As String
    Private _UpdaterVersion As String
    Private _AppVersion As String

    Public ReadOnly Property AppName As String
        Get
            Return _AppName
        End Get
    End Property

    Public ReadOnly Property UpdaterVersion As String
        Get
            Return _UpdaterVersion
        End Get
    End Property

    Public ReadOnly Property AppVersion As String
        Get
            Return _AppVersion
        End Get
    End Property

    Sub New(ByVal updaterVer As String, ByVal appName As String, ByVal appVer As String)

        _AppName = appName
        _AppVersion = appVer
        _UpdaterVersion = updaterVer

    End Sub

End Class
