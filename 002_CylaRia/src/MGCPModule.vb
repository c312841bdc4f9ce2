Imports System.Text

''' <summary>
''' MGCP (RFC 3435) text decoding into the MGCP message classes, and the parameter value splitting
''' those classes use.
''' </summary>
Public Module MGCPModule

    ''' <summary>
    ''' Decodes one MGCP datagram: a command (CRCX, MDCX, DLCX, RQNT, NTFY) or a response (three
    ''' digit code). Returns Nothing for anything else or on error.
    ''' </summary>
    Public Function MGCPDecode(ByVal Packet As PacketDotNet.UdpPacket) As DecodedMessageClass
        Try
            If Packet Is Nothing OrElse Packet.PayloadData Is Nothing OrElse Packet.PayloadData.Length < 4 Then Return Nothing
            Dim sText As String = Encoding.ASCII.GetString(Packet.PayloadData)
            ' The session description follows the first empty line.
            Dim sHead As String = sText
            Dim sBody As String = String.Empty
            Dim m = RegularExpressions.Regex.Match(sText, "\r?\n\r?\n")
            If m.Success Then
                sHead = sText.Substring(0, m.Index)
                sBody = sText.Substring(m.Index + m.Length)
            End If
            Dim sLines() As String = sHead.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            Dim sFirst() As String = sLines(0).Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)
            If sFirst.Length < 2 Then Return Nothing

            Dim oParameters As New Dictionary(Of String, String)
            For i = 1 To sLines.Length - 1
                Dim iColon As Integer = sLines(i).IndexOf(":"c)
                If iColon > 0 Then oParameters(sLines(i).Substring(0, iColon).Trim) = sLines(i).Substring(iColon + 1).Trim
            Next
            Dim sCallID As String = If(oParameters.ContainsKey("C"), oParameters("C"), String.Empty)

            Dim oMessage As DecodedMessageClass = Nothing
            If sFirst(0).Length = 3 AndAlso IsAllDigits(sFirst(0)) Then
                oMessage = New MGCPResponseMessageClass With {.ResponseCode = sFirst(0), .TransactionID = sFirst(1),
                    .ResponseString = String.Join(" ", sFirst.Skip(2)), .SipSessionDescription = SIPSessionDescriptionClass.Parse(sBody)}
            ElseIf sFirst.Length >= 4 AndAlso sFirst(3).ToUpper = "MGCP" Then
                Select Case sFirst(0).ToUpper
                    Case "CRCX"
                        oMessage = New MGCPCreateConnectionMessageClass With {.CallID = sCallID, .SipSessionDescription = SIPSessionDescriptionClass.Parse(sBody)}
                    Case "MDCX"
                        oMessage = New MGCPModifyConnectionMessageClass With {.CallID = sCallID, .SipSessionDescription = SIPSessionDescriptionClass.Parse(sBody)}
                    Case "DLCX"
                        oMessage = New MGCPDeleteConnectionMessageClass With {.CallID = sCallID}
                    Case "RQNT"
                        ' A request that carries Panasonic display, call state or dialling events is
                        ' read through the Panasonic class, which knows those events.
                        Dim oPanasonic As New MGCPPanasonicNotificationRequestMessageClass With {.TransactionID = sFirst(1), .Parameters = oParameters}
                        If oPanasonic.DisplayLines.Length > 0 OrElse oPanasonic.IsRinging OrElse oPanasonic.IsDialing OrElse oPanasonic.IsHangup Then
                            oMessage = oPanasonic
                        Else
                            oMessage = New MGCPNotificationRequestMessageClass With {.TransactionID = sFirst(1), .Parameters = oParameters}
                        End If
                    Case "NTFY"
                        oMessage = New MGCPNotifyMessageClass With {.TransactionID = sFirst(1), .Parameters = oParameters}
                End Select
            End If
            If oMessage Is Nothing Then Return Nothing

            oMessage.SourceAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            oMessage.SourcePort = Packet.SourcePort
            oMessage.DestinationAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            oMessage.DestinationPort = Packet.DestinationPort
            Main.hLog.LogDebug("MGCPDecode: " & oMessage.ToString)
            Return oMessage
        Catch ex As Exception
            Main.hLog.LogNormal("MGCPDecode: returning nothing. " & ex.Message & ". " & ex.StackTrace & ".")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits a parameter value such as "a(1,2),b("x,y"),c" at the commas that are outside
    ''' brackets and quotes, giving "a(1,2)", "b("x,y")" and "c", each trimmed.
    ''' </summary>
    Public Function SplitParameterValueList(ByVal sValue As String) As String()
        Dim lItems As New List(Of String)
        If String.IsNullOrEmpty(sValue) Then Return lItems.ToArray
        Dim iDepth As Integer = 0
        Dim bQuoted As Boolean = False
        Dim sb As New StringBuilder
        For Each c As Char In sValue
            If c = """"c Then
                bQuoted = Not bQuoted
            ElseIf Not bQuoted AndAlso c = "("c Then
                iDepth += 1
            ElseIf Not bQuoted AndAlso c = ")"c AndAlso iDepth > 0 Then
                iDepth -= 1
            ElseIf Not bQuoted AndAlso iDepth = 0 AndAlso c = ","c Then
                lItems.Add(sb.ToString.Trim)
                sb.Clear()
                Continue For
            End If
            sb.Append(c)
        Next
        lItems.Add(sb.ToString.Trim)
        Return lItems.ToArray
    End Function

    ''' <summary>
    ''' The same split as SplitParameterValueList, with the quotes taken out of each element.
    ''' </summary>
    Public Function OneIPSplitParmElementValuesWOQ(ByVal sValue As String) As IEnumerable(Of String)
        Return SplitParameterValueList(sValue).Select(Function(s) s.Replace("""", String.Empty))
    End Function

End Module
