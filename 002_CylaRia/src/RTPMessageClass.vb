Imports MitelOIGEngine

''' <summary>
''' Marked Serializable so captured audio packets can be serialized along with their payload bytes.
''' For this to work, the base class must also allow serialization.
''' </summary>
<Serializable()> Public Class RTPAudioMessageClass
    Inherits DecodedMessageClass

    ''' <summary>
    ''' When the packet arrived in UTC time
    ''' </summary>
    Public Property ArrivalTimeUTC As DateTime = Date.MinValue
    ''' <summary>
    ''' the originator of this audio message
    ''' </summary>
    Public Property SynchronizationSourceIdentifier As Long = 0
    ''' <summary>
    ''' the packet sequence of this message
    ''' </summary>
    Public Property SequenceNumber As Integer = 0

    ''' <summary>
    ''' timestamp of this media samples
    ''' </summary>
    Public Property Timestamp As Long = 0

    ''' <summary>
    ''' The MARKER indicates the start of a talk spurt. This also can mean for DTMF you
    ''' lost a packet and everything from that point on is part of the next spurt. It also
    ''' can indicate the same spurt.
    ''' </summary>
    Public Property Marker As Boolean = False

    ''' <summary>
    '''The PAYLOAD TYPE is 96-102 for DTMF and 0-31 for codec information
    ''' and can change during an RTP session. 5.2.2.2 Payload Type83
    ''' The meaning of the payload types is unique for each individual
    '''session (i.e., for each RTP address/port 6pair). DTMF uses values 96-102
    '''So you can detect the DTMF by the PayloadType and decode each 4 bytes of
    '''payload to represent the following DTMF states: event, end_bit and volume.
    '''** event is the DTMF digit.  Values 0-9 represent the digits.  0-9, 10==#, 
    '''11==*,  12,13,14,15 = A,B,C and D
    ''' </summary>
    Public Property PayloadType As Int16 = 0

    ''' <summary>
    ''' The actual audio payload in bytes of the codec e.g. G.711 G.723 G.729A etc
    ''' </summary>
    Public Property Bytes As Byte() = Nothing


    ''' <summary>
    ''' Builds a one-line log summary. Bytes is the only field that can be missing, because the
    ''' others are value types that always hold a value.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            ' This check comes first because Bytes.Length below would throw on a packet that has
            ' no payload.
            If Bytes Is Nothing Then
                Return "Audio RTP - NO PAYLOAD!"
            End If

            ' The "#,###" format groups thousands, so a 1500-byte payload prints as 1,500 using
            ' the current culture's separator. A zero-length array prints nothing between "Size:"
            ' and "Bytes".
            Return "Audio RTP SSRC: " + SynchronizationSourceIdentifier.ToString + " Sequence: " + SequenceNumber.ToString + " TS: " + Timestamp.ToString + " Payload Type: " + PayloadType.ToString + " Codec Desc: " + RTPModule.RTPPayloadTypeToDescription(PayloadType) + " Payload Size: " + Bytes.Length.ToString("#,###") + " Bytes"
        Catch ex As Exception
            ' The failure is logged with its stack trace and then rethrown, so callers still see
            ' the original exception.
            Main.hLog.LogNormal("Audio Message to string: " + ex.Message + ex.StackTrace)
            Throw
        End Try
    End Function
End Class
''' <summary>
''' Holds one DTMF event decoded from an RTP packet. Unlike the audio class, it keeps no payload
''' bytes, only the mapped digit, end flag, volume, duration and marker.
''' </summary>
Public Class RTPDTMFMessageClass
    Inherits DecodedMessageClass

    ''' <summary>
    ''' the originator of this DTMF message
    ''' </summary>
    Public Property SynchronizationSourceIdentifier As Long = 0

    ''' <summary>
    ''' the packet sequence of this message
    ''' </summary>
    Public Property SequenceNumber As Integer = 0

    ''' <summary>
    ''' timestamp of this media samples
    ''' </summary>
    Public Property Timestamp As Long = 0

    ''' <summary>
    ''' The actual DTMF values mapped from payload
    ''' </summary>
    Public Property EventDTMF As String = String.Empty

    ''' <summary>
    '''The END field of the DTMF event is set to 1 at the end of the event.
    ''' </summary>
    Public Property EndOfEvent As Boolean = False

    ''' <summary>
    ''' The volume of the DTMF event is measured in –dBm0 and
    ''' ranges from 0 to -63
    ''' </summary>
    Public Property Volume As Integer = 0
    ''' <summary>
    ''' The events may be of varying length depending upon the key 
    ''' mapping. The timestamp computed by a media application in an
    '''endpoint also depends on the timing relationship between audio and DTMF
    ''' events. One way to handle this is a sender MAY elect to continue to increment
    '''its timestamp at a rate determined by the audio sampling rate, even when no
    '''audio is sampled.
    ''' </summary>
    Public Property EventDuration As Integer = 0

    ''' <summary>
    ''' The MARKER indicates the start of a talk spurt
    ''' </summary>
    Public Property Marker As Boolean = False


    ''' <summary>
    ''' The summary covers the source, sequence, timestamp, digit and end flag only. Volume,
    ''' EventDuration and Marker are left out of the log line.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            ' Because & is used, a Nothing EventDTMF prints as empty text instead of throwing.
            Return "DTMF RTP SSRC: " & SynchronizationSourceIdentifier.ToString & " Sequence: " & SequenceNumber.ToString & " TS: " & Timestamp.ToString & " DTMF: " & EventDTMF & " End: " & EndOfEvent.ToString
        Catch ex As Exception
            ' Logged and then rethrown unchanged, the same as the audio summary.
            Main.hLog.LogNormal("DTMF ToString: " + ex.Message + ex.StackTrace)
            Throw
        End Try
    End Function
End Class
