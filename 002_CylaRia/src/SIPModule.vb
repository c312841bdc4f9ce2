Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The SIP text parser shared by the SIPREC listeners and the passive SIP decoding of captured
''' packets, the SIP address helpers, and the local RTP ports handed to recorded calls.
''' </summary>
Public Module SIPModule

    Public Const FirstLocalRTPPort As Integer = 20000
    Public Const LastLocalRTPPort As Integer = 29998

    Private ReadOnly oLocalRTPPortLock As New Object
    Private miLastLocalRTPPort As Integer = 0

    ''' <summary>
    ''' Each read hands out the next even port of the range that no UDP socket on this machine
    ''' holds, wrapping at the end of the range.
    ''' </summary>
    Public ReadOnly Property NextAvailableLocalRTPPort As Integer
        Get
            SyncLock oLocalRTPPortLock
                For iTry As Integer = 0 To (LastLocalRTPPort - FirstLocalRTPPort) \ 2
                    If miLastLocalRTPPort < FirstLocalRTPPort OrElse miLastLocalRTPPort >= LastLocalRTPPort Then
                        miLastLocalRTPPort = FirstLocalRTPPort
                    Else
                        miLastLocalRTPPort += 2
                    End If
                    Try
                        Using oProbe As New UdpClient(New IPEndPoint(IPAddress.Any, miLastLocalRTPPort))
                        End Using
                        Exit For
                    Catch ex As SocketException
                    End Try
                Next
                Return miLastLocalRTPPort
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Decodes one SIP request or response (its status code in RequestURI). Returns Nothing for a
    ''' method the recorder does not handle, and for text that is not SIP with a Call-ID and a CSeq.
    ''' </summary>
    Public Function SIPDecode(oPayload As Byte()) As DecodedMessageClass
        If oPayload Is Nothing OrElse oPayload.Length = 0 Then Return Nothing
        Dim sText As String = Encoding.UTF8.GetString(oPayload)

        Dim iHeadEnd As Integer = sText.IndexOf(vbCrLf & vbCrLf)
        Dim iBodyStart As Integer = iHeadEnd + 4
        If iHeadEnd < 0 Then
            iHeadEnd = sText.IndexOf(vbLf & vbLf)
            iBodyStart = iHeadEnd + 2
        End If
        If iHeadEnd < 0 Then
            iHeadEnd = sText.Length
            iBodyStart = sText.Length
        End If

        Dim sLines() As String = sText.Substring(0, iHeadEnd).Split({vbCrLf, vbLf}, StringSplitOptions.None)
        Dim sRequestLine() As String = sLines(0).Trim.Split(" "c)
        Dim bResponse As Boolean = sRequestLine.Length >= 2 AndAlso sRequestLine(0) = "SIP/2.0"
        If Not bResponse AndAlso (sRequestLine.Length <> 3 OrElse sRequestLine(2) <> "SIP/2.0") Then Return Nothing

        Dim oHeaders As SIPHeaders = SIPHeaders.Parse(sLines)
        If oHeaders.Value("Call-ID").Length = 0 OrElse oHeaders.Value("CSeq").Length = 0 Then Return Nothing

        Dim sBody As String = sText.Substring(iBodyStart)
        Dim iContentLength As Integer
        If Integer.TryParse(oHeaders.Value("Content-Length"), iContentLength) AndAlso iContentLength >= 0 AndAlso iContentLength < Encoding.UTF8.GetByteCount(sBody) Then
            sBody = Encoding.UTF8.GetString(Encoding.UTF8.GetBytes(sBody), 0, iContentLength)
        End If

        If sRequestLine(0) = "REGISTER" Then
            Dim oRegister As New SipREGISTERMessageClass
            oRegister.Headers = oHeaders
            oRegister.FromDisplayInfo = GetDisplayInfoFromSIPAddressHeader(oHeaders.Value("From"))
            oRegister.FromURL = GetURIFromSIPAddressHeader(oHeaders.Value("From"))
            oRegister.UserAgent = oHeaders.Value("User-Agent")
            Dim iExpires As Integer
            If Integer.TryParse(oHeaders.Value("Expires"), iExpires) Then
                oRegister.ExpiresSeconds = iExpires
            ElseIf oHeaders.Contains("Contact") AndAlso Integer.TryParse(oHeaders.Item("Contact").GetElementValue("expires"), iExpires) Then
                oRegister.ExpiresSeconds = iExpires
            End If
            Return oRegister
        End If

        Dim oMessage As SipMessageClass
        Select Case sRequestLine(0)
            Case "SIP/2.0"
                oMessage = New SipResponseMessageClass
            Case "INVITE"
                oMessage = New SipINVITEMessageClass
            Case "INFO"
                oMessage = New SipINFOMessageClass
            Case "UPDATE"
                oMessage = New SipUPDATEMessageClass
            Case "BYE"
                oMessage = New SipBYEMessageClass
            Case "OPTIONS"
                oMessage = New SipOPTIONSMessageClass
            Case "ACK"
                oMessage = New SipACKMessageClass
            Case Else
                Return Nothing
        End Select
        oMessage.Populate(sRequestLine(1), oHeaders, sBody)
        Return oMessage
    End Function

    ''' <summary>
    ''' The URI of a From/To/Contact style value: the text within the angle brackets, or, without
    ''' brackets, the text before the first header parameter.
    ''' </summary>
    Public Function GetURIFromSIPAddressHeader(sHeader As String) As String
        If sHeader Is Nothing Then Return String.Empty
        Dim iOpen As Integer = sHeader.IndexOf("<"c)
        If iOpen >= 0 Then
            Dim iClose As Integer = sHeader.IndexOf(">"c, iOpen)
            If iClose < 0 Then iClose = sHeader.Length
            Return sHeader.Substring(iOpen + 1, iClose - iOpen - 1).Trim
        End If
        Return sHeader.Split(";"c)(0).Trim
    End Function

    ''' <summary>
    ''' The display name before the angle brackets, without its quotes; empty when there is none.
    ''' </summary>
    Public Function GetDisplayInfoFromSIPAddressHeader(sHeader As String) As String
        If sHeader Is Nothing Then Return String.Empty
        Dim iOpen As Integer = sHeader.IndexOf("<"c)
        If iOpen <= 0 Then Return String.Empty
        Return sHeader.Substring(0, iOpen).Trim.Trim(""""c).Trim
    End Function

    ''' <summary>
    ''' The user part of a sip:, sips: or tel: URL (or of an address header holding one), e.g.
    ''' "1001" from "sip:1001@pbx;user=phone".
    ''' </summary>
    Public Function GetPhoneNumberFromSIPURL(sURL As String) As String
        Dim sURI As String = GetURIFromSIPAddressHeader(sURL)
        Dim iColon As Integer = sURI.IndexOf(":"c)
        If iColon >= 0 Then sURI = sURI.Substring(iColon + 1)
        Dim iAt As Integer = sURI.IndexOf("@"c)
        If iAt >= 0 Then sURI = sURI.Substring(0, iAt)
        Return sURI.Split(";"c)(0).Trim
    End Function

End Module
