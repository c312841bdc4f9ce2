Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.8.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LoggingDebug() As Boolean
            Get
                Return CType(Me("LoggingDebug"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LoggingDebug") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Your User Name")>
        Public Property UploadUsername() As String
            Get
                Return CType(Me("UploadUsername"), String)
            End Get
            Set(ByVal value As String)
                Me("UploadUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Your Password")>
        Public Property UploadPassword() As String
            Get
                Return CType(Me("UploadPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("UploadPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("23:59:59")>
        Public Property UploadTimeStop() As String
            Get
                Return CType(Me("UploadTimeStop"), String)
            End Get
            Set(ByVal value As String)
                Me("UploadTimeStop") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("00:00:00")>
        Public Property UploadTimeStart() As String
            Get
                Return CType(Me("UploadTimeStart"), String)
            End Get
            Set(ByVal value As String)
                Me("UploadTimeStart") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("7")>
        Public Property LoggingRetentionDays() As Integer
            Get
                Return CType(Me("LoggingRetentionDays"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("LoggingRetentionDays") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ProxyServername() As String
            Get
                Return CType(Me("ProxyServername"), String)
            End Get
            Set(ByVal value As String)
                Me("ProxyServername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("8080")>
        Public Property ProxyPort() As Integer
            Get
                Return CType(Me("ProxyPort"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ProxyPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ProxyAuthUsername() As String
            Get
                Return CType(Me("ProxyAuthUsername"), String)
            End Get
            Set(ByVal value As String)
                Me("ProxyAuthUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ProxyAuthPassword() As String
            Get
                Return CType(Me("ProxyAuthPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("ProxyAuthPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ProxyAuthDomain() As String
            Get
                Return CType(Me("ProxyAuthDomain"), String)
            End Get
            Set(ByVal value As String)
                Me("ProxyAuthDomain") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property WritePcapVoIP() As Boolean
            Get
                Return CType(Me("WritePcapVoIP"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("WritePcapVoIP") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property WritePcapOther() As Boolean
            Get
                Return CType(Me("WritePcapOther"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("WritePcapOther") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Your Domain Name")>
        Public Property UploadDomainName() As String
            Get
                Return CType(Me("UploadDomainName"), String)
            End Get
            Set(ByVal value As String)
                Me("UploadDomainName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property CallUpgrade() As Boolean
            Get
                Return CType(Me("CallUpgrade"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CallUpgrade") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property AdaptersSelected() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("AdaptersSelected"), Global.System.Collections.ArrayList)
            End Get
            Set(ByVal value As Global.System.Collections.ArrayList)
                Me("AdaptersSelected") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LoggingPath() As String
            Get
                Return CType(Me("LoggingPath"), String)
            End Get
            Set(ByVal value As String)
                Me("LoggingPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LANRawRTP() As Boolean
            Get
                Return CType(Me("LANRawRTP"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LANRawRTP") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("not (greater 10240 or port 445 or port 139 or port 69)")>
        Public Property LANPacketFilter() As String
            Get
                Return CType(Me("LANPacketFilter"), String)
            End Get
            Set(ByVal value As String)
                Me("LANPacketFilter") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Location() As String
            Get
                Return CType(Me("Location"), String)
            End Get
            Set(ByVal value As String)
                Me("Location") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property IncludeIncompleteCallsInTotal() As Boolean
            Get
                Return CType(Me("IncludeIncompleteCallsInTotal"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("IncludeIncompleteCallsInTotal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ArchiveLocalPath() As String
            Get
                Return CType(Me("ArchiveLocalPath"), String)
            End Get
            Set(ByVal value As String)
                Me("ArchiveLocalPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("734003200")>
        Public Property ArchiveMaxSizeBytes() As Long
            Get
                Return CType(Me("ArchiveMaxSizeBytes"), Long)
            End Get
            Set(ByVal value As Long)
                Me("ArchiveMaxSizeBytes") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property KeypadRecordDefaultEnabled() As Boolean
            Get
                Return CType(Me("KeypadRecordDefaultEnabled"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("KeypadRecordDefaultEnabled") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property KeypadRecordStartResumeButton() As String
            Get
                Return CType(Me("KeypadRecordStartResumeButton"), String)
            End Get
            Set(ByVal value As String)
                Me("KeypadRecordStartResumeButton") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property KeypadRecordPauseButton() As String
            Get
                Return CType(Me("KeypadRecordPauseButton"), String)
            End Get
            Set(ByVal value As String)
                Me("KeypadRecordPauseButton") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property KeypadRecordOverlayToneOnPause() As Boolean
            Get
                Return CType(Me("KeypadRecordOverlayToneOnPause"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("KeypadRecordOverlayToneOnPause") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property NumberReplaceRegExMatch() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("NumberReplaceRegExMatch"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set(ByVal value As Global.System.Collections.Specialized.StringCollection)
                Me("NumberReplaceRegExMatch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property NumberReplaceRegExReplace() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("NumberReplaceRegExReplace"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set(ByVal value As Global.System.Collections.Specialized.StringCollection)
                Me("NumberReplaceRegExReplace") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property WritePcapVoIPIndividual() As Boolean
            Get
                Return CType(Me("WritePcapVoIPIndividual"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("WritePcapVoIPIndividual") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("4")>
        Public Property ConcurrentUploadThreads() As Integer
            Get
                Return CType(Me("ConcurrentUploadThreads"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ConcurrentUploadThreads") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SIPRECUDPPort() As String
            Get
                Return CType(Me("SIPRECUDPPort"), String)
            End Get
            Set(ByVal value As String)
                Me("SIPRECUDPPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SIPRECTCPPort() As String
            Get
                Return CType(Me("SIPRECTCPPort"), String)
            End Get
            Set(ByVal value As String)
                Me("SIPRECTCPPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SIPRECEndpointIPAddress() As String
            Get
                Return CType(Me("SIPRECEndpointIPAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("SIPRECEndpointIPAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property AudioBitrateHigh() As Boolean
            Get
                Return CType(Me("AudioBitrateHigh"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AudioBitrateHigh") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property RemoteCaptureServername() As String
            Get
                Return CType(Me("RemoteCaptureServername"), String)
            End Get
            Set(ByVal value As String)
                Me("RemoteCaptureServername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property RemoteCaptureUsername() As String
            Get
                Return CType(Me("RemoteCaptureUsername"), String)
            End Get
            Set(ByVal value As String)
                Me("RemoteCaptureUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property RemoteCaptureAuthPassword() As String
            Get
                Return CType(Me("RemoteCaptureAuthPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("RemoteCaptureAuthPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property RemoteCaptureAuthPrivateKey() As String
            Get
                Return CType(Me("RemoteCaptureAuthPrivateKey"), String)
            End Get
            Set(ByVal value As String)
                Me("RemoteCaptureAuthPrivateKey") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("not (greater 10240 or port 445 or port 139 or port 69)")>
        Public Property RemoteCapturePacketFilter() As String
            Get
                Return CType(Me("RemoteCapturePacketFilter"), String)
            End Get
            Set(ByVal value As String)
                Me("RemoteCapturePacketFilter") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property NetsapiensEndpointListenURL() As String
            Get
                Return CType(Me("NetsapiensEndpointListenURL"), String)
            End Get
            Set(ByVal value As String)
                Me("NetsapiensEndpointListenURL") = value
            End Set
        End Property
    End Class
End Namespace
