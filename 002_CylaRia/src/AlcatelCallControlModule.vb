Imports PacketDotNet


''' <summary>
''' ToString returns a fixed string. No message fields are decoded.
''' </summary>
Public Class AlcatelMessageClass
    Inherits DecodedMessageClass


    Public Overrides Function ToString() As String
        'http://www.freepatentsonline.com/6564265.html
        'http://www.freepatentsonline.com/y2001/0021967.html


        Dim gReturn As String = String.Empty
        Try

            Return "AlcatelMessageClass"

        Catch ex As Exception
            Main.hLog.LogNormal("Exception AlcatelMessageClass.ToString [" & ex.Message & "]")
            Throw
        End Try
    End Function

End Class


Public Module AlcatelCallControlModule

#Region "Alcatel packet header processing"

    ''' <summary>
    ''' Only logs Alcatel payload fields. It always returns Nothing, including after any
    ''' exception.
    ''' </summary>
    Public Function AlcatelDecode(ByVal Packet As UdpPacket) As LGiPECSMessageClass
        Dim lItems As New List(Of LGiPECSMessageItemClass)
        Try
            If Packet Is Nothing Then
                Return Nothing
            ElseIf Not Packet.DestinationPort = 5001 Then
                Return Nothing
            End If

            ' Signature check on the first four payload bytes: 07, 00, any nonzero byte, then
            ' 00.
            If Packet.PayloadData(0) = &H7 AndAlso Packet.PayloadData(1) = 0 AndAlso Packet.PayloadData(2) <> 0 AndAlso Packet.PayloadData(3) = 0 Then
                Main.hLog.LogNormal("Alcatel packet")
                '07 00 01 00 01 00 40 00 03 6F 6E 31 00 01 00 01 69 32 00 04 62 61 63 74 32 B4 66 03 00 02 00 04 00 00 00 00 05 07 00 00 08 00 06 82 00 00 00 
                ' 07 00 | 01 00 | 01 00 40 00 03 6F 6E 31 00 01 00 01 | 69 32 00 04 | 62 61 63 74 32 B4 66 03 00 02 00 04 00 00 00 00 05 07 00 00 08 00 06 82 00 00 00 

                ' 07 00 02 00 01 00 | meaning lost | | | | 01 00 04 00 00 00 00 0c 00 05 00 01 00 | meaning during record | | 

                '012345678901234567890
                '07001 40 00 03076F6E3100
                'Expressed as words (16-bit)
                '	 001	6F6E	3100	0100	4900	087C	5040	0300
                ' 0670	 4D69	4520	3900	0100	4339	444B	5000	0200
                '6100	 4600	5043	5200	0300	0400	6F6E	3100	0500
                '0700	 0200	0608	0100	0020	A132	AC

                'Expressed as words (16 - bit)
                '    Word 24 This is the start of the control parameters section. The value 0004 is the
                'length in bytes of this control parameter. There are 4 control parameters:
                '    Word 25 FFFF CttCdec_Ssnt Status = 0000
                '    Word 26 0004 CttCdec_Ssnt Number parameter identifier = 0008 and
                'Key_State_Change_Flag parameter length =0001
                '    Word 27 0100 CttCdec_Ssnt Key_State_Change_Flag parameter status = 0001 (word
                '31, key state change indicator, 0=no change, 1=change).
                '    Word 28 0500 CttCdec_Ssnt Key_State = 05 and Status = 00. Key_State parameter
                'length =0002.
                '    Word 29 0706 CttCdec_Ssnt Number = 0x1, 0x6 = 7x11 0x1, 0x6 = octet 6 of the
                'Number parameter. The preceding 6 octets are the header.

                'In absence of the key state change flag, the Key_State control parameter is : 0004050007040c00
                'just like in the packet described above. Following is an example packet captured from a CallMD
                'server when ICM was first installed (with 11 bytes):

                '0745 4200 0500 0100 3f90 1801 4041 0354 743a 0300 0100 0100
                '4906 006d 6963 726f 7300 0201 0600 4701 0005 0007 040c 0f05
                '0000 0000 0000 00

                'ICM Interface Guide Issue 1.0.1, Monday, September 30, 2002
                'Structure of the Computer Message Data Strings G-3
                'Table G-1 Computer Message Data String (LG-Lucent) (Sheet 10 of 16)

                'Word Old Bit: 66555555 55544444 44443333 33222222 22221111 11100000
                'Number: 54321098 76543210 98765432 10987654 32109876 54321098
                '(in decimal)
                'Purpose/
                '    Word 41 This is the start of the control parameters section. The value 000C is the
                'length in bytes of this control parameter. There is 3 control parameters:
                '    Word 42 0005 opcode = 00 and link = 05
                '    Word 43 0001 Status_Service_State control parameter length = 0001
                '    Word 44 0700 Hook_Changed control parameter status = 07 (Hook_Off) and
                'link = 00
                '    Word 45 0400 TN control parameter number = 0x4 and length = 00
                '    Word 46 0000 TN control parameter value = 0x0 (part 1 of 2)
                '    Word 47 0000 TN control parameter value = 0x0 (part 2 of 2)
                '    Word 48 00xx Checksum = Value XORs of words from 5 to 1A
                '
                '
                '
                'AcIc18B12-AA0_ed1 G-33

                ' 07 00 01 00 01 00 40 00 03 6F 6E 31 00 01 00 01 69 32 00 04 62 61 63 74 32 B4 66 03 00 02 00 04 00 00 00 00 05 07 00 00 08 00 06 82 00 00 00 
                ' 07 00 02 00 01 00 | meaning lost | | | | 01 00 04 00 00 00 00 0c 00 05 00 01 00 | meaning during record | | 

                If Packet.PayloadData.Length < 6 Then
                    Return Nothing
                End If

                Dim I As Integer = 5
                ' Stops when fewer than two bytes remain, since the length prefix needs two.
                Do Until I >= (Packet.PayloadData.Length - 1)
                    ' BitConverter uses machine byte order, which is little-endian on the x86
                    ' and x64 platforms .NET Framework runs on.
                    Dim iLength As UInt16 = BitConverter.ToUInt16(Packet.PayloadData, I)
                    I += 2
                    ' A zero length gives an empty array.
                    Dim lData(iLength - 1) As Byte
                    ' A length that runs past the end of the payload makes ConstrainedCopy
                    ' throw. Decoding then ends through the catch below, with no further
                    ' fields logged.
                    Array.ConstrainedCopy(Packet.PayloadData, I, lData, 0, iLength)
                    Main.hLog.LogNormal("Alcatel " & ByteArrayToString(lData))
                    Main.hLog.LogNormal("Alcatel " & ByteArrayToAsciiString(lData))

                    I += iLength

                Loop

            End If

            Return Nothing

        Catch ex As Exception
            Main.hLog.LogNormal("AlcatelDecode: Exception [" & ex.Message & "] at [" & ex.StackTrace & "]")
            Return Nothing
        End Try
    End Function

#End Region

End Module
