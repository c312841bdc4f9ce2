Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports ServiceTrayInterface
Imports System.Data
Imports System.Data.SqlClient
Imports PacketDotNet
Imports System.Net
Imports LumiSoft.Net.RTP.Debug
Imports App.Text

Public NotInheritable Class FragmentedPacketTrackerClass
    ''' <summary>
    ''' Pairs a packet with the byte offset and check on if there are more fragments to come
    ''' </summary>
    Private Class Fragment
        Public Sub New(ByVal oPacket As Packet, ByVal oBytesOffset As UInt16, ByVal oBytesLength As UInt16, ByVal oMoreFragments As Boolean)
            Packet = oPacket
            BytesOffset = oBytesOffset
            BytesLength = oBytesLength
            MoreFragments = oMoreFragments
        End Sub

        Public Property MoreFragments As Boolean = False
        Public Property BytesOffset As UInt16 = 0
        Public Property BytesLength As UInt16 = 0
        Public Property Packet As Packet = Nothing
    End Class

    ''' <summary>
    ''' Represents a cluser of packets that may at some time have become fragmented
    ''' </summary>
    Private Class FragmentReassembler

        Public Sub AddFragment(ByVal oPacket As Packet, ByVal oBytesOffset As UInt16, ByVal oBytesLength As UInt16, ByVal oMoreFragments As Boolean)
            'A fragment at the same offset replaces the earlier copy
            FragmentPackets.RemoveAll(Function(a) a.BytesOffset = oBytesOffset)
            FragmentPackets.Add(New Fragment(oPacket, oBytesOffset, oBytesLength, oMoreFragments))
        End Sub

        Private Property FragmentPackets As New List(Of Fragment)

        Public Function Reassemble() As Packet
            Try
                'Can only assemble if there are no fragments left (the last fragment wont have anything set to MoreFragments)
                If FragmentPackets.Where(Function(a) a.MoreFragments = False).Take(1).Select(Function(b) b).Count = 0 Then Return Nothing

                ' Picks the fragment with the highest offset. Its offset plus length is the
                ' expected payload size. For example, fragments at 0 (1480 bytes), 1480 (1480
                ' bytes) and 2960 (500 bytes) give 2960 + 500 = 3460.
                Dim oHighestOffsetFragment As Fragment = FragmentPackets.OrderByDescending(Function(a) a.BytesOffset).Take(1).Select(Function(b) b).SingleOrDefault
                If oHighestOffsetFragment Is Nothing Then Return Nothing
                Dim iExpectedBytesLength As Integer = oHighestOffsetFragment.BytesOffset + oHighestOffsetFragment.BytesLength
                Dim iBytesLength As Integer = FragmentPackets.Sum(Function(a) a.BytesLength)
                ' If the lengths don't add up to the expected size, a fragment is missing. The
                ' reassembler is then left in place, so a later call can retry.
                If iExpectedBytesLength <> iBytesLength Then Return Nothing
                'For the moment only do UDP packets which start with the first fragment which has a bytesoffset of 0
                Dim oOffsetZeroPacket As Packet = FragmentPackets.Where(Function(a) a.BytesOffset = 0).Select(Function(b) b.Packet).SingleOrDefault
                ' Only the offset-zero fragment holds the transport header.
                If oOffsetZeroPacket Is Nothing Then Return Nothing
                ' Needs the Ethernet, IPv4 and transport layers all parsed on the offset-zero
                ' fragment. Otherwise nothing is built.
                If oOffsetZeroPacket.PayloadPacket Is Nothing OrElse oOffsetZeroPacket.PayloadPacket.PayloadPacket Is Nothing OrElse oOffsetZeroPacket.PayloadPacket.PayloadPacket.PayloadData Is Nothing Then Return Nothing
                ' Starts from the transport payload of the offset-zero fragment, so the
                ' transport header is not copied.
                Dim aReturnData(oOffsetZeroPacket.PayloadPacket.PayloadPacket.PayloadData.Length - 1) As Byte
                Array.ConstrainedCopy(oOffsetZeroPacket.PayloadPacket.PayloadPacket.PayloadData, 0, aReturnData, 0, oOffsetZeroPacket.PayloadPacket.PayloadPacket.PayloadData.Length)
                'Assemble the original packets data
                For Each oPayload As Fragment In FragmentPackets.Where(Function(a) a.BytesOffset > 0).OrderBy(Function(b) b.BytesOffset).Select(Function(c) c).ToArray
                    'Strip out IP header, making sure only the data payload is bing added to the data payload
                    Dim aIPv4PayloadData(oPayload.Packet.PayloadPacket.Bytes.Length - 20 - 1) As Byte
                    ' Drops a fixed 20 bytes from each later fragment. This matches the IPv4
                    ' header length only when the header has no options.
                    Array.ConstrainedCopy(oPayload.Packet.PayloadPacket.Bytes, 20, aIPv4PayloadData, 0, oPayload.Packet.PayloadPacket.Bytes.Length - 20)
                    'Append it to the previous data
                    Dim iOffset As Integer = aReturnData.Length
                    ' The array grows once per fragment and is copied each time. The fragments
                    ' are appended in ascending offset order.
                    ReDim Preserve aReturnData(aReturnData.Length + aIPv4PayloadData.Length - 1)
                    Array.ConstrainedCopy(aIPv4PayloadData, 0, aReturnData, iOffset, aIPv4PayloadData.Length)
                Next
                'Use the data to replace the payload data for the first fragment
                oOffsetZeroPacket.PayloadPacket.PayloadPacket.PayloadData = aReturnData
                'Done
                Return oOffsetZeroPacket
            Catch ex As Exception
                ' The error is logged and then rethrown to the caller.
                hLog.LogNormal("GetCompletePacket ERROR : " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
                Throw
            End Try
        End Function
    End Class

    Public Sub New()

    End Sub

    Private FragmentedPackets As New SortedDictionary(Of String, FragmentReassembler)

    Public Sub AddPacket(ByVal oPacket As Packet)
        Try
            If oPacket Is Nothing Then Throw New ArgumentNullException(NameOf(oPacket))
            'Only care about Ethernet packets
            If TypeOf oPacket Is EthernetPacket = False Then Return
            Dim oEthernetPacket As EthernetPacket = oPacket
            'Only care about IP version 4 packets currently
            If oEthernetPacket.Type <> EthernetType.IPv4 Then Return
            'There should be a payload packet
            If oEthernetPacket.PayloadPacket Is Nothing OrElse TypeOf oEthernetPacket.PayloadPacket Is IPv4Packet = False Then Return
            Dim oIPPayloadPacket As IPv4Packet = oEthernetPacket.PayloadPacket
            ' GetCompletePacket locks the same dictionary, so adding fragments and
            ' reassembling never overlap.
            SyncLock FragmentedPackets
                ' The More Fragments flag is clear only on the final fragment of a datagram.
                Dim blnMoreFragments As Boolean = (oIPPayloadPacket.FragmentFlags And 1) = 1 'First bit is the More Fragments flag
                ' Caps tracking at just over 1000 datagrams. When the cap is passed, every
                ' partial datagram is dropped, including ones that were nearly complete.
                If FragmentedPackets.Count > 1000 Then FragmentedPackets.Clear() 'Remove all tracking for fragmented payload
                ' The key is built from the source address, destination address and IP Id. The
                ' protocol is not part of the key.
                Dim sIdentifier As String = GetIPv4Identifier(oIPPayloadPacket.SourceAddress, oIPPayloadPacket.DestinationAddress, oIPPayloadPacket.Id)
                If FragmentedPackets.ContainsKey(sIdentifier) = False Then
                    Dim oFragmentedPacket As New FragmentReassembler
                    FragmentedPackets.Add(sIdentifier, oFragmentedPacket)
                End If
                Dim oFragmentPacket As FragmentReassembler = FragmentedPackets(sIdentifier)
                ' The header offset counts 8-byte units. For example, 185 gives 1480 bytes.
                ' The largest 13-bit offset, 8191 * 8 = 65528, still fits in UInt16.
                Dim iOffset As UInt16 = oIPPayloadPacket.FragmentOffset * 8
                ' The whole Ethernet packet is kept, and the length recorded is the IP payload
                ' length, without the IP header.
                oFragmentPacket.AddFragment(oPacket, iOffset, oIPPayloadPacket.PayloadLength, blnMoreFragments)
            End SyncLock
        Catch ex As Exception
            ' Unlike GetCompletePacket, errors here are only logged. A bad packet is skipped
            ' rather than thrown to the caller.
            hLog.LogNormal("AddPacket ERROR : " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
        End Try
    End Sub

    Public Function GetCompletePacket(ByVal SourceAddress As IPAddress, ByVal DestinationAddress As IPAddress, ByVal Identification As UInt16) As Packet
        Try
            If SourceAddress Is Nothing Then Throw New ArgumentNullException(NameOf(SourceAddress))
            If DestinationAddress Is Nothing Then Throw New ArgumentNullException(NameOf(DestinationAddress))
            If FragmentedPackets Is Nothing Then Throw New ArgumentNullException(NameOf(FragmentedPackets))
            SyncLock FragmentedPackets
                'Does a fragmented ip payload identifier uniquely identify the FragmentReassembler object which tracks the fragmented sequential ip packets which belong together
                Dim sIdentifier As String = GetIPv4Identifier(SourceAddress, DestinationAddress, Identification)
                ' Unknown keys and incomplete datagrams both return Nothing. The caller is
                ' expected to poll again later.
                If FragmentedPackets.ContainsKey(sIdentifier) = False Then Return Nothing
                'Return the first complete ip packet that is currenty pending
                Dim oFragmentPacket As FragmentReassembler = FragmentedPackets.Item(sIdentifier)
                If oFragmentPacket Is Nothing Then Return Nothing
                ' Reassemble replaces the payload of the stored offset-zero packet in place
                ' and returns that same object.
                Dim oCompletePacket As Packet = oFragmentPacket.Reassemble
                If oCompletePacket Is Nothing Then Return Nothing
                'Remove the fragmented packet from the collection now that it has been returned to the code which polled for a complete packet which pends
                FragmentedPackets.Remove(sIdentifier)
                Return oCompletePacket
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal("GetCompletePacket ERROR : " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try
    End Function

    Private Shared Function GetIPv4Identifier(ByVal SourceAddress As IPAddress, ByVal DestinationAddress As IPAddress, ByVal Identification As UInt16) As String
        If SourceAddress Is Nothing Then Throw New ArgumentNullException(NameOf(SourceAddress))
        If DestinationAddress Is Nothing Then Throw New ArgumentNullException(NameOf(DestinationAddress))
        Return SourceAddress.ToString & " -> " & DestinationAddress.ToString & " : " & Identification.ToString
    End Function

    Private Shared Function GetIPv4IdentifierByteArray(ByVal SourceAddress As IPAddress, ByVal DestinationAddress As IPAddress, ByVal Identification As UInt16) As Byte()
        Using oMemoryStream As New IO.MemoryStream
            Using oBinaryWriter As New IO.BinaryWriter(oMemoryStream)
                oBinaryWriter.Write(SourceAddress.GetAddressBytes)
                oBinaryWriter.Write(DestinationAddress.GetAddressBytes)
                oBinaryWriter.Write(Identification)
                Return oMemoryStream.ToArray
            End Using
        End Using
    End Function

End Class


Public Class SIPSessionDescriptionClass

    Public Sub New()
    End Sub

#Region "External Properties"

    Public Property RXAudioAddress As String = String.Empty

    Public Property RXAudioPort As Integer = 0

    Public Property RXAudioFormat As RTPAudioType = RTPAudioType.Unknown

    Public Property SessionID As UInt32 = 0

    Public Property SessionVersion As UInt32 = 0

    Public Property UsingRFC2833 As Boolean = False

    Public Property Attributes As New SIPSDPAttributes

    Public Property OwnerUsername As String = String.Empty

#End Region

    ''' <summary>
    ''' Returns Nothing for empty input, for input without a media line, or for a media line
    ''' with fewer than three fields. Other parse errors are logged and rethrown.
    ''' </summary>
    Public Shared Function Parse(ByVal sBody As String) As SIPSessionDescriptionClass

        Try
            'If the audio is not assigned here to the approriate IP address and port then nothing can work within the product

            If sBody Is Nothing OrElse sBody.Length = 0 Then Return Nothing
            'Verify that the message has a SIP Session Description String
            If sBody.Contains(StringTable.CachedString197()) = False Then Return Nothing

            Dim oSessionDescription As New SIPSessionDescriptionClass
            Using oTextReader As IO.TextReader = New System.IO.StringReader(sBody)
                Dim sLine As String = oTextReader.ReadLine
                While sLine IsNot Nothing
                    'Audio destination address
                    If sLine.StartsWith(StringTable.CachedString926()) Then
                        oSessionDescription.RXAudioAddress = FindString(sLine, StringTable.CachedString195(), {StringTable.CachedString96(), StringTable.CachedString593()}).Trim
                        'Audio destination Port, zero if not....
                    ElseIf sLine.StartsWith(StringTable.CachedString197()) AndAlso oSessionDescription.RXAudioPort = 0 Then
                        Dim sValue As String = FindString(sLine, StringTable.CachedString197(), StringTable.CachedString96())
                        ' A media line that is too short fails the whole description, not just
                        ' this line.
                        If sValue.Split(" "c).Length < 3 Then
                            hLog.LogDebug(StringTable.LazyString1580() & sValue & StringTable.CachedString566())
                            Return Nothing 'Invalid media line format
                        End If
                        ' The first token is the port. The third token is the first payload
                        ' type listed, and only that one picks the codec.
                        oSessionDescription.RXAudioPort = Val(sValue.Split({" "c, Chr(10)})(0))
                        Dim iMediaFormatPayloadType As Integer = Val(sValue.Split({" "c, Chr(10)})(2))
                        ' Numbers below 96 are static payload types. 97, 98 and 115 are
                        ' dynamic, so they are mapped to fixed codecs here without looking at
                        ' rtpmap attributes.
                        Select Case iMediaFormatPayloadType
                            Case 0
                                oSessionDescription.RXAudioFormat = RTPAudioType.G711Ulaw
                            Case 8
                                oSessionDescription.RXAudioFormat = RTPAudioType.G711Alaw
                            Case 4
                                oSessionDescription.RXAudioFormat = RTPAudioType.G723
                            Case 18
                                oSessionDescription.RXAudioFormat = RTPAudioType.G729
                            Case 3
                                oSessionDescription.RXAudioFormat = RTPAudioType.GSM8Khz
                            Case 2
                                oSessionDescription.RXAudioFormat = RTPAudioType.G726
                            Case 97
                                oSessionDescription.RXAudioFormat = RTPAudioType.Speex
                            Case 98
                                oSessionDescription.RXAudioFormat = RTPAudioType.L16
                            Case 9
                                oSessionDescription.RXAudioFormat = RTPAudioType.G722
                            Case 115
                                oSessionDescription.RXAudioFormat = RTPAudioType.G722
                            Case Else
                                oSessionDescription.RXAudioFormat = RTPAudioType.Unknown
                        End Select
                    ElseIf sLine.StartsWith(StringTable.LazyString1581()) Then
                        Dim sOriginValue As String = FindString(sLine, StringTable.LazyString1581(), StringTable.CachedString96())
                        If sOriginValue.Contains(StringTable.CachedString698()) Then 'Expected to contain space delimited values sOwnerLine SP sSessionID SP sVersionID SP sNetorkType
                            ' Fields in order: username, session id, session version, network
                            ' type, address type, address.
                            Dim aParts() As String = sOriginValue.Split({" "c, Chr(10)}) 'username sessionid sessionversion nettype addrtype addr
                            If aParts.Length >= 1 AndAlso aParts(0).Length > 0 Then
                                oSessionDescription.OwnerUsername = aParts(0)
                            End If
                            If aParts.Length >= 2 AndAlso aParts(1).Length > 0 Then
                                ' A session id above UInt32.MaxValue fails TryParse and is
                                ' stored as 0.
                                If UInt32.TryParse(aParts(1), oSessionDescription.SessionID) = False Then oSessionDescription.SessionID = 0
                            End If
                            If aParts.Length >= 3 AndAlso aParts(2).Length > 0 Then
                                If UInt32.TryParse(aParts(2), oSessionDescription.SessionVersion) = False Then oSessionDescription.SessionVersion = 0
                            End If
                        Else
                            ' Only the owner and session ID are reset. SessionVersion keeps
                            ' any earlier value.
                            oSessionDescription.OwnerUsername = String.Empty
                            oSessionDescription.SessionID = 0
                        End If
                    ElseIf sLine.StartsWith(StringTable.CachedString289()) Then
                        Dim sAttributeValue As String = FindString(sLine, StringTable.CachedString289(), StringTable.CachedString96())
                        ' Attribute lines are added in the order they appear. Duplicates are
                        ' kept.
                        oSessionDescription.Attributes.Add(sAttributeValue)
                    End If
                    ' This check runs on every line, whatever branch matched above, and
                    ' ignores case.
                    If sLine.ToLower.Contains(StringTable.LazyString1582()) Then
                        oSessionDescription.UsingRFC2833 = True
                    End If
                    sLine = oTextReader.ReadLine
                End While
            End Using
            Return oSessionDescription
        Catch ex As Exception
            hLog.LogNormal("Parse ERROR : " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try
    End Function

#Region "Override"

    Public Overloads Overrides Function ToString() As String

        Dim sReturn As String = String.Empty

        Try
            'Information line.....
            sReturn = StringTable.LazyString1584()

            'audio line
            If RXAudioAddress.Length = 0 Then              ''Not an IP address.
                ' An empty address means no connection line was found, so only the port is
                ' shown.
                sReturn &= StringTable.LazyString1585() & RXAudioPort.ToString
            Else
                sReturn &= StringTable.LazyString1586() & RXAudioAddress.ToString & " : " & RXAudioPort.ToString

            End If

            ''Show the audio payload Type.........
            sReturn &= StringTable.LazyString1587() & RXAudioFormat.ToString

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1588() & ex.Message & vbCrLf)
            Throw
        End Try

        Return sReturn

    End Function

#End Region

End Class
