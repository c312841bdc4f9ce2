' The My.Settings accessor, and the settings that the code reads and writes beyond MySettings.Designer.vb.
Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.CylaRia.My.MySettings
            Get
                Return Global.CylaRia.My.MySettings.Default
            End Get
        End Property
    End Module

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono's settings provider saves a setting that still holds its default (never read, or
        ''' read but not set) as an empty value, which loads empty at the next start. Before a save
        ''' each such setting is given its value, so that the provider writes it.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(sender As Object, e As Global.System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each oValue As Global.System.Configuration.SettingsPropertyValue In PropertyValues
                Dim oCurrent As Object = oValue.PropertyValue
                If oValue.UsingDefaultValue Then oValue.PropertyValue = oCurrent
            Next
        End Sub

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SIPRECTLSPort() As String
            Get
                Return CType(Me("SIPRECTLSPort"), String)
            End Get
            Set(ByVal value As String)
                Me("SIPRECTLSPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SIPRECTLSCertificatePfxFilename() As String
            Get
                Return CType(Me("SIPRECTLSCertificatePfxFilename"), String)
            End Get
            Set(ByVal value As String)
                Me("SIPRECTLSCertificatePfxFilename") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SIPRECTLSCertificatePfxPassword() As String
            Get
                Return CType(Me("SIPRECTLSCertificatePfxPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("SIPRECTLSCertificatePfxPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property RemoteCaptureListJSON() As String
            Get
                Return CType(Me("RemoteCaptureListJSON"), String)
            End Get
            Set(ByVal value As String)
                Me("RemoteCaptureListJSON") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ICPAddress() As String
            Get
                Return CType(Me("ICPAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("ICPAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property OIGAddress() As String
            Get
                Return CType(Me("OIGAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("OIGAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property EventHandlerUrl() As String
            Get
                Return CType(Me("EventHandlerUrl"), String)
            End Get
            Set(ByVal value As String)
                Me("EventHandlerUrl") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ApplicationName() As String
            Get
                Return CType(Me("ApplicationName"), String)
            End Get
            Set(ByVal value As String)
                Me("ApplicationName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ApplicationPassword() As String
            Get
                Return CType(Me("ApplicationPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("ApplicationPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property CompanyName() As String
            Get
                Return CType(Me("CompanyName"), String)
            End Get
            Set(ByVal value As String)
                Me("CompanyName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LocalPassword() As String
            Get
                Return CType(Me("LocalPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("LocalPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Version() As String
            Get
                Return CType(Me("Version"), String)
            End Get
            Set(ByVal value As String)
                Me("Version") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property IsAdvancedHandler() As Boolean
            Get
                Return CType(Me("IsAdvancedHandler"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("IsAdvancedHandler") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property OldMitelSessionId() As String
            Get
                Return CType(Me("OldMitelSessionId"), String)
            End Get
            Set(ByVal value As String)
                Me("OldMitelSessionId") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MitelTunnelIPAddress() As String
            Get
                Return CType(Me("MitelTunnelIPAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("MitelTunnelIPAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MitelTunnelPort() As String
            Get
                Return CType(Me("MitelTunnelPort"), String)
            End Get
            Set(ByVal value As String)
                Me("MitelTunnelPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MitelSRCIPAddress() As String
            Get
                Return CType(Me("MitelSRCIPAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("MitelSRCIPAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MitelSRCPort() As String
            Get
                Return CType(Me("MitelSRCPort"), String)
            End Get
            Set(ByVal value As String)
                Me("MitelSRCPort") = value
            End Set
        End Property
    End Class
End Namespace
