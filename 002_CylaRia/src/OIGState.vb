''' <summary>
''' Call states that MiSRCWorkerClass compares, through ToString, with CallEvent.CallState from the
''' OIG controller. The OIG gives its state words in upper case, so the members are declared so.
''' </summary>
Public Enum OIGState
    DIAL_ALERTING
    INTERCONNECT
    CONNECT
    CONNECTED
    IDLE
    INCOMING
End Enum

''' <summary>
''' Event causes that MiSRCWorkerClass compares, through ToString, with CallEvent.EventCause.
''' </summary>
Public Enum OIGCause
    INTERCONNECTED
    DEASSIGNED_STATION
    DIALING
    RINGING
    DISCONNECTED
    ABANDONED
    MISDIAL
    OUTGOING
    INCOMING
End Enum
