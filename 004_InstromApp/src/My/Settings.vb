Imports System.Configuration

Namespace My

    ''' <summary>
    ''' Settings of the program (My.Settings); it keeps none of its own.
    ''' </summary>
    Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Public Shared ReadOnly [Default] As MySettings = CType(Synchronized(New MySettings), MySettings)

    End Class

End Namespace
