Namespace My.Resources

    ''' <summary>
    ''' The tray icons kept in My Project\Resources.resx: normal, alarm and recording disabled.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZenriNor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Network_Hard_Drive() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Network_Hard_Drive"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Network_Hard_Drive_Error() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Network_Hard_Drive_Error"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Network_Hard_Drive_Restricted() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Network_Hard_Drive_Restricted"), System.Drawing.Icon)
            End Get
        End Property
    End Module

End Namespace
