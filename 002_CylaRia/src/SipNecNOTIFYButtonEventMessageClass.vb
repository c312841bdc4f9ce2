' Holds one keypad press or release decoded from a NOTIFY message: which key, whether it went down
' or up, and a SIP From tag. The properties are plain stored values that default to Key0 and Down.
' ToString renders only the key and the event for logging and leaves the From tag out.
Imports App.Text

Public Class SipNecNOTIFYButtonEventMessageClass
    Inherits SipNecNOTIFYMessageClass

#Region "Enumerations"
    ''' <summary>
    ''' Each digit key has its own digit as its value, so casting Key7 gives 7; star and hash follow
    ''' as 10 and 11.
    ''' </summary>
    Public Enum eButton
        Key0 = 0
        Key1 = 1
        Key2 = 2
        Key3 = 3
        Key4 = 4
        Key5 = 5
        Key6 = 6
        Key7 = 7
        Key8 = 8
        Key9 = 9
        KeyStar = 10
        KeyHash = 11
    End Enum

    Public Enum eButtonEvent
        Down
        Up
    End Enum
#End Region

#Region "Properties"
    Private _ButtonType As eButton = eButton.Key0
    Private _ButtonEvent As eButtonEvent = eButtonEvent.Down
    Private _sSipFromTag As String = String.Empty

    Public Property ButtonType() As eButton
        Get
            Return _ButtonType
        End Get
        Set(ByVal value As eButton)
            _ButtonType = value
        End Set
    End Property

    Public Property ButtonEvent() As eButtonEvent
        Get
            Return _ButtonEvent
        End Get
        Set(ByVal value As eButtonEvent)
            _ButtonEvent = value
        End Set
    End Property

    Public Property SIPFromTag() As String
        Get
            Return _sSipFromTag
        End Get
        Set(ByVal value As String)
            _sSipFromTag = value
        End Set
    End Property
#End Region

    Public Overrides Function ToString() As String
        Try
            ' Enum ToString gives member names, so a released star key prints 'ButtonType:
            ' KeyStar, ButtonEvent: Up'.
            Return "ButtonType: " & Me.ButtonType.ToString & ", ButtonEvent: " & Me.ButtonEvent.ToString
        Catch excp As Exception
            hLog.LogNormal(StringTable.GetString3710() & excp.Message & vbCrLf & vbTab & excp.StackTrace & StringTable.CachedString59())
            ' A bare Throw rethrows after logging and keeps the original stack trace.
            Throw
        End Try
    End Function

End Class
