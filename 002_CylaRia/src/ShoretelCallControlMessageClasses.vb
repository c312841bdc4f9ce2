''' <summary>
''' A call set-up event decoded by ShoretelCallControlModule: the call and both parties.
''' </summary>
Public Class ShoretelCallSetupMessageClass
    Inherits DecodedMessageClass

    Public Property CallID As String = String.Empty
    Public Property CallerPhone As String = String.Empty
    Public Property CallerName As String = String.Empty
    Public Property DestinationPhone As String = String.Empty
    Public Property DestinationName As String = String.Empty

    Public Overrides Function ToString() As String
        Return "ShoreTel call setup: call " & CallID & ", caller " & CallerPhone & " (" & CallerName & "), destination " & DestinationPhone & " (" & DestinationName & ")"
    End Function

End Class

''' <summary>
''' A name look-up answer decoded by ShoretelCallControlModule: the name that goes with a number.
''' </summary>
Public Class ShoretelNameResolutionMessageClass
    Inherits DecodedMessageClass

    Public Property PhoneNumber As String = String.Empty
    Public Property Name As String = String.Empty

    Public Overrides Function ToString() As String
        Return "ShoreTel name resolution: " & PhoneNumber & " is " & Name
    End Function

End Class
