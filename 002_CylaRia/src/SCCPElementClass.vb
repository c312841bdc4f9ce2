Imports MitelOIGEngine

''' <summary>
''' Flat holder for the fields read from one SCCP message. Type starts as SCCPMessageType.None and
''' every number starts at 0, so a field that was never set reads as 0. Strings start as
''' String.Empty rather than Nothing. Nothing here checks a field or ties fields together, so
''' whoever builds the element decides which fields are filled for a given Type. IP addresses are
''' kept as text without parsing, and ports are plain Int32 with no range check.
''' </summary>
Public Class SCCPElementClass
    ''' <summary>
    ''' Type of SCCP message
    ''' </summary>
    Public Property Type As SCCPMessageType = SCCPMessageType.None

    ''' <summary>
    ''' Conference ID of the message
    ''' </summary>
    Public Property ConferenceID As Long = 0

    ''' <summary>
    ''' PassThru user of the message
    ''' </summary>
    Public Property PassThruPartyID As Long = 0

    ''' <summary>
    ''' Miliseconds of message recieved
    ''' </summary>
    Public Property MsPacket As Int32 = 0

    ''' <summary>
    ''' Payload capablity of the message
    ''' </summary>
    Public Property PayloadCapability As Int32 = 0

    ''' <summary>
    ''' Echo cancel type
    ''' </summary>
    Public Property EchoCancelType As Int32 = 0

    ''' <summary>
    ''' 723 Bit RAte of the message
    ''' </summary>
    Public Property G723BitRate As Int32 = 0

    ''' <summary>
    ''' RemoteIP address of the message
    ''' </summary>
    Public Property RemoteIPAddress As String = String.Empty

    ''' <summary>
    ''' RemotePort of the message
    ''' </summary>
    Public Property RemotePort As Int32 = 0

    ''' <summary>
    ''' Silence Supression of the message
    ''' </summary>
    Public Property SilenceSupression As Int32 = 0

    ''' <summary>
    ''' Maximum frames allowed per packet of the message
    ''' </summary>
    Public Property MaxFramesPerPacket As Int32 = 0

    ''' <summary>
    ''' Precedence Amount of message
    ''' </summary>
    Public Property Precedence As Int32 = 0

    ''' <summary>
    ''' Calling Party Name of message
    ''' </summary>
    Public Property CallingPartyName As String = String.Empty
    ''' <summary>
    ''' Calling Party Number of message
    ''' </summary>
    Public Property CallingPartyNumber As String = String.Empty

    ''' <summary>
    ''' Called Party Name of message
    ''' </summary>
    Public Property CalledPartyName As String = String.Empty

    ''' <summary>
    ''' Called Party Number of message
    ''' </summary>
    Public Property CalledPartyNumber As String = String.Empty

    ''' <summary>
    ''' Line instance (Extension) of the message
    ''' </summary>
    Public Property LineInstance As Int32 = 0

    ''' <summary>
    ''' CallID of the message
    ''' </summary>
    Public Property CallID As Int64 = 0

    ''' <summary>
    ''' Call type of the message
    ''' </summary>
    Public Property CallType As Int32 = 0
    ''' <summary>
    ''' Original Called Party Name of message
    ''' </summary>
    Public Property OriginalCalledPartyName As String = String.Empty
    ''' <summary>
    ''' Original Called Party Number of message
    ''' </summary>
    Public Property OriginalCalledPartyNumber As String = String.Empty

    ''' <summary>
    ''' Readable message being displayed
    ''' </summary>
    Public Property DisplayTextMessage As String = String.Empty
    ''' <summary>
    ''' Keypad of the message
    ''' </summary>
    Public Property Keypad As String = String.Empty

    ''' <summary>
    ''' Call state of the message
    ''' </summary>
    Public Property CallState As Int32 = 0

    ''' <summary>
    ''' Status of the message
    ''' </summary>
    Public Property Status As Int32 = 0

    ''' <summary>
    ''' IP of of the IP the SCCP message is attempting to take over
    ''' </summary>
    Public Property IPAddress As String = String.Empty

    ''' <summary>
    ''' Port of the IP the SCCP message is attempting to take over
    ''' </summary>
    Public Property Port As Int32 = 0

    ''' <summary>
    ''' mode that the SCCP message is attempting to take over
    ''' </summary>
    Public Property Mode As Int32 = 0


End Class
