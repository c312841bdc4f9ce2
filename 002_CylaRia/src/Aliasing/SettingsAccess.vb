Namespace Global.Aliasing
    ''' <summary>
    ''' The service's settings for the code in this namespace. Friend, like My.MySettings that it returns.
    ''' </summary>
    Friend NotInheritable Class SettingsAccess
        Friend Shared ReadOnly Property Settings As Global.CylaRia.My.MySettings
            Get
                Return Global.CylaRia.My.Settings
            End Get
        End Property
    End Class
End Namespace
