Namespace My

    ' The tool's settings (read in Main.vb), with defaults that let it run.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public ReadOnly Property LogDebugging() As Boolean
            Get
                Return CType(Me("LogDebugging"), Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("7")>
        Public ReadOnly Property LogRetentionDays() As Integer
            Get
                Return CType(Me("LogRetentionDays"), Integer)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.ArchiveQueueUpload.My.MySettings
            Get
                Return Global.ArchiveQueueUpload.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
