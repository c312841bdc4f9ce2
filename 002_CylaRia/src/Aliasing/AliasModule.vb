Imports CylaRia
Imports PacketDotNet
Imports App.Text


Namespace Global.Aliasing
    Module AliasModule

        Public Class AliasEntryBase
        End Class

        ''' <summary>
        ''' A single decoded alias, held as a string of address characters.
        ''' </summary>
        Public Class AliasEntry
            Inherits AliasEntryBase

            Public Property AliasAddress As String

            Public Sub New()
                AliasAddress = String.Empty
            End Sub

            ''' <summary>
            ''' An empty address gives separate fixed text instead of a blank value.
            ''' </summary>
            Public Overrides Function ToString() As String
                Try
                    If AliasAddress.Length = 0 Then
                        Return StringTable.GetString3758()
                    End If
                    Return StringTable.GetString3759() & AliasAddress

                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3760() & ex.Message & StringTable.CachedString59())
                    Throw
                End Try
            End Function

        End Class

        Public Class AliasEntryDetail
            Inherits AliasEntryBase
        End Class

        ''' <summary>
        ''' Collects the aliases decoded from directory packets, plus the addresses and ports of the
        ''' packet that carried them.
        ''' </summary>
        Public Class AliasDirectoryMessageClass
            Inherits DecodedMessageClass

            Public Entries As List(Of AliasEntryBase)

            Public Sub New()
                Entries = New List(Of AliasEntryBase)
            End Sub

            ''' <summary>
            ''' Returns False and leaves the object unchanged for payloads that are missing, the
            ''' wrong size or the wrong type. Each accepted packet appends one more entry.
            ''' </summary>
            Public Function ParseAliasPacket(ByVal udpPacket As UdpPacket) As Boolean
                Dim iOffset As Integer = 0
                Try
                    If udpPacket.PayloadData Is Nothing OrElse udpPacket.PayloadData.Length = 0 Then Return False
                    ' Only payloads of exactly 65 bytes are accepted, so bytes 33 and 34 below are
                    ' always in range.
                    If udpPacket.PayloadData.Length <> 65 Then Return False
                    ' The first two bytes must be 14 and 128. Any other packet is not treated as a
                    ' directory packet.
                    If udpPacket.PayloadData(iOffset) <> 14 OrElse udpPacket.PayloadData(iOffset + 1) <> 128 Then Return False

                    ' The entry is added before the addresses are read. If the cast below throws,
                    ' Entries still holds this entry.
                    Dim entry As New AliasEntry()
                    entry.AliasAddress = DecodeAddressDigits(New Byte() {udpPacket.PayloadData(33), udpPacket.PayloadData(34)})
                    Entries.Add(entry)

                    ' The parent is cast to IPv4Packet. Any other parent type throws here, and the
                    ' exception is logged and rethrown.
                    SourceAddress = CType(udpPacket.ParentPacket, IPv4Packet).SourceAddress.ToString()
                    SourcePort = udpPacket.SourcePort
                    DestinationAddress = CType(udpPacket.ParentPacket, IPv4Packet).DestinationAddress.ToString()
                    DestinationPort = udpPacket.DestinationPort
                    Return True

                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3584() & ex.Message & StringTable.CachedString59() & ex.StackTrace)
                    Throw
                End Try
            End Function

            ''' <summary>
            ''' Turns each byte into up to two characters, high nibble first. Nibbles outside 3 to
            ''' 12 add nothing, so two bytes give at most four characters. Example: &amp;H4C gives
            ''' the character for 4, then the one for 12.
            ''' </summary>
            Private Function DecodeAddressDigits(ByVal addressBytes() As Byte) As String
                Dim sAddress As String = String.Empty
                For Each addressByte As Byte In addressBytes
                    ' The mask and shift take bits 7 to 4. Example: &H4C gives 4.
                    Dim iHighNibble As Integer = (addressByte And &HF0) >> 4
                    Dim iLowNibble As Integer = addressByte And &HF

                    Select Case iHighNibble
                        Case 3
                            sAddress &= StringTable.CachedString80()
                        Case 4
                            sAddress &= StringTable.CachedString1000()
                        Case 5
                            sAddress &= StringTable.CachedString309()
                        Case 6
                            sAddress &= StringTable.CachedString310()
                        Case 7
                            sAddress &= StringTable.CachedString307()
                        Case 8
                            sAddress &= StringTable.CachedString1001()
                        Case 9
                            sAddress &= StringTable.CachedString1002()
                        Case 10
                            sAddress &= StringTable.CachedString1003()
                        Case 11
                            sAddress &= StringTable.CachedString306()
                        Case 12
                            sAddress &= StringTable.CachedString311()
                    End Select

                    ' The low nibble uses the same table as the high one. A change to one table
                    ' must be made to the other.
                    Select Case iLowNibble
                        Case 3
                            sAddress &= StringTable.CachedString80()
                        Case 4
                            sAddress &= StringTable.CachedString1000()
                        Case 5
                            sAddress &= StringTable.CachedString309()
                        Case 6
                            sAddress &= StringTable.CachedString310()
                        Case 7
                            sAddress &= StringTable.CachedString307()
                        Case 8
                            sAddress &= StringTable.CachedString1001()
                        Case 9
                            sAddress &= StringTable.CachedString1002()
                        Case 10
                            sAddress &= StringTable.CachedString1003()
                        Case 11
                            sAddress &= StringTable.CachedString306()
                        Case 12
                            sAddress &= StringTable.CachedString311()
                    End Select
                Next
                Return sAddress
            End Function

            Public Overrides Function ToString() As String
                Dim sEntries As String = String.Empty
                Try
                    ' A Nothing or empty list gives fixed text, not an empty prefix.
                    If Entries Is Nothing OrElse Entries.Count = 0 Then Return StringTable.GetString3585()

                    For Each entry In Entries
                        If sEntries.Length > 0 Then
                            sEntries &= StringTable.CachedString146()
                        End If
                        sEntries &= entry.ToString()
                    Next
                    Return StringTable.GetString3586() & sEntries

                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3587() & ex.Message & StringTable.CachedString59())
                    Throw
                End Try
            End Function

        End Class

    End Module
End Namespace
