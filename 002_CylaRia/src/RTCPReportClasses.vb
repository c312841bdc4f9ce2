''' <summary>
''' Base of the parts of a compound RTCP packet (RFC 3550) that RTCPModule decodes.
''' </summary>
Public MustInherit Class RTCPMessageElementClass
    ''' <summary>
    ''' Reads a big-endian 32-bit word at iOffset.
    ''' </summary>
    Protected Shared Function Word(oBody As Byte(), iOffset As Integer) As UInteger
        Return CUInt(oBody(iOffset)) << 24 Or CUInt(oBody(iOffset + 1)) << 16 Or CUInt(oBody(iOffset + 2)) << 8 Or oBody(iOffset + 3)
    End Function

    ''' <summary>
    ''' Checks the common header: version 2, packet type iType, and a length that fits oBody and
    ''' holds iFixed bytes plus the report blocks that the count field announces.
    ''' </summary>
    Protected Shared Function HeaderValid(oBody As Byte(), iType As Integer, iFixed As Integer) As Boolean
        If oBody Is Nothing OrElse oBody.Length < 8 Then Return False
        If (oBody(0) And 192) <> 128 OrElse oBody(1) <> iType Then Return False
        Dim iLength As Integer = (oBody(2) * &H100 + oBody(3) + 1) * 4
        Return oBody.Length >= iLength AndAlso iLength >= iFixed + (oBody(0) And 31) * 24
    End Function
End Class

''' <summary>
''' RTCP sender report (type 200): the sender's SSRC, timestamps and counts.
''' </summary>
Public Class RTCPSenderReport
    Inherits RTCPMessageElementClass
    Public Property SSRC As UInteger = 0
    Public Property RTPTimestamp As UInteger = 0
    Public Property PacketCount As UInteger = 0
    Public Property OctetCount As UInteger = 0
    Public Property ReportCount As Integer = 0

    Public Function Populate(ByVal oBody As Byte()) As Boolean
        If Not HeaderValid(oBody, 200, 28) Then Return False
        SSRC = Word(oBody, 4)
        RTPTimestamp = Word(oBody, 16)
        PacketCount = Word(oBody, 20)
        OctetCount = Word(oBody, 24)
        ReportCount = oBody(0) And 31
        Return True
    End Function

    Public Overrides Function ToString() As String
        Return "RTCP - Sender Report: " & SSRC.ToString & ": " & PacketCount.ToString & " packets, " & OctetCount.ToString & " octets, " & ReportCount.ToString & " reports"
    End Function
End Class

''' <summary>
''' RTCP receiver report (type 201): the reporter's SSRC and its report block count.
''' </summary>
Public Class RTCPReceiverReport
    Inherits RTCPMessageElementClass
    Public Property SSRC As UInteger = 0
    Public Property ReportCount As Integer = 0

    Public Function Populate(ByVal oBody As Byte()) As Boolean
        If Not HeaderValid(oBody, 201, 8) Then Return False
        SSRC = Word(oBody, 4)
        ReportCount = oBody(0) And 31
        Return True
    End Function

    Public Overrides Function ToString() As String
        Return "RTCP - Receiver Report: " & SSRC.ToString & ": " & ReportCount.ToString & " reports"
    End Function
End Class
