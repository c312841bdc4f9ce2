' Decodes a Q.931 signalling packet into a Q931Message that holds the call reference, the message
' type and a list of kept information elements, and turns the result into text. Q931Message.Decode
' moves a single position cursor through the byte array. It reads the header first, then one
' element after another, and appends an InformationElement subclass for each element it keeps.
' Embedded content with discriminator 5 is passed to H225Module.Populate. Every ToString builds
' its text from StringTable entries, and any unexpected exception is logged through Main.hLog and
' rethrown.
Imports CylaRia
Imports App.Text

Namespace Global.Aliasing
    Module Q931Codec
        ''' <summary>
        ''' Empty base type. It lets Q931Message.Elements hold every decoded element kind in one
        ''' list, and each subclass supplies its own ToString.
        ''' </summary>
        Public Class InformationElement

        End Class

        ''' <summary>
        ''' Holds the content bytes of element 0x04 unparsed; Decode fills it with exactly the bytes
        ''' its length byte covers.
        ''' </summary>
        Public Class RawElement
            Inherits InformationElement
            Private _data As Byte()
            Public Sub New()
                MyBase.New()
                ' Starts as Nothing, which ToString treats the same as an empty array.
                Data = Nothing
            End Sub
            Public Property Data() As Byte()
                Get
                    Return _data
                End Get
                Set(ByVal value As Byte())
                    _data = value
                End Set
            End Property
            ''' <summary>
            ''' Formats each byte with the StringTable.LazyString1658 format string, separates the
            ''' bytes with StringTable.CachedString698 and adds a fixed prefix; a null or empty
            ''' array returns a fixed text instead.
            ''' </summary>
            Public Overrides Function ToString() As String
                Try

                    If Data Is Nothing OrElse Data.Length = 0 Then Return StringTable.GetString3763

                    Dim str As String = String.Empty

                    For i As Integer = 0 To Data.Length - 1
                        ' The separator goes only between bytes, never before the first one.
                        If str.Length > 0 Then str += StringTable.CachedString698

                        str += Data(i).ToString(StringTable.LazyString1658)
                    Next

                    Return StringTable.GetString3764 & str

                Catch ex As Exception
                    ' Logs the failure and rethrows the original exception, so callers still see
                    ' it; the other ToString overrides follow the same pattern.
                    Main.hLog.LogNormal(StringTable.GetString3765 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Holds the content of element 0x28, which Decode reads as UTF-8.
        ''' </summary>
        Public Class TextElement
            Inherits InformationElement
            Private _text As String

            Public Sub New()
                MyBase.New()
                Text = String.Empty
            End Sub
            Public Property Text() As String
                Get
                    Return _text
                End Get
                Set(ByVal value As String)
                    _text = value
                End Set
            End Property
            Public Overrides Function ToString() As String
                Try
                    ' Null text and empty text both get the fixed placeholder, not a prefix with
                    ' nothing after it.
                    If Text Is Nothing OrElse Text.Length = 0 Then Return StringTable.GetString3766

                    Return StringTable.GetString3767 & Text

                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3768 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Wraps the object that H225Module.Populate returned for a 0x7E element whose
        ''' discriminator is 5; Decode creates it only when Populate returned something.
        ''' </summary>
        Public Class H225Element
            Inherits InformationElement
            Private _h225 As H225Module.H225Class

            Public Sub New()
                MyBase.New()
                H225 = Nothing
            End Sub
            Public Property H225() As H225Module.H225Class
                Get
                    Return _h225
                End Get
                Set(ByVal value As H225Module.H225Class)
                    _h225 = value
                End Set
            End Property
            Public Overrides Function ToString() As String
                Try
                    ' Nothing gives a fixed text; otherwise the result is the prefix followed by
                    ' the wrapped object's own ToString.
                    If H225 Is Nothing Then Return StringTable.GetString3769

                    Return StringTable.GetString3770 & H225.ToString

                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3771 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Holds the digits of element 0x6C after Decode has removed the leading type byte and,
        ''' when present, one extension byte.
        ''' </summary>
        Public Class CallingPartyElement
            Inherits InformationElement
            Private _phoneNumber As String
            Public Sub New()
                MyBase.New()
                PhoneNumber = String.Empty
            End Sub
            Public Property PhoneNumber() As String
                Get
                    Return _phoneNumber
                End Get
                Set(ByVal value As String)
                    _phoneNumber = value
                End Set
            End Property
            Public Overrides Function ToString() As String
                Try
                    ' Only Nothing gets the placeholder; an empty number still produces the
                    ' prefix.
                    If PhoneNumber Is Nothing Then Return StringTable.GetString3772
                    Return StringTable.GetString3773 & PhoneNumber
                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3774 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Holds the digits of element 0x70; Decode removes the type byte and up to two bytes after
        ''' it.
        ''' </summary>
        Public Class CalledPartyElement
            Inherits InformationElement
            Private _phoneNumber As String

            Public Sub New()
                MyBase.New()
                PhoneNumber = String.Empty
            End Sub
            Public Property PhoneNumber() As String
                Get
                    Return _phoneNumber
                End Get
                Set(ByVal value As String)
                    _phoneNumber = value
                End Set
            End Property
            Public Overrides Function ToString() As String
                Try
                    If PhoneNumber Is Nothing Then Return StringTable.GetString3772
                    Return StringTable.GetString3773 & PhoneNumber
                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3775 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Records that element 0x1E was present; its content is skipped and not kept.
        ''' </summary>
        Public Class EmptyElement
            Inherits InformationElement

            Public Sub New()
                MyBase.New()
            End Sub
            Public Overrides Function ToString() As String
                Try
                    Return StringTable.GetString3776
                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3777 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Result of one Decode call. MessageType and CallReference come from the header, and
        ''' Elements collects the kept elements in packet order.
        ''' </summary>
        Public Class Q931Message
            Private _messageType As Integer
            Private _callReference As Integer
            ''' <summary>
            ''' Public and created in the constructor. Decode only appends to it, so decoding twice
            ''' on one instance collects elements from both packets.
            ''' </summary>
            Public Elements As List(Of InformationElement)

            Public Sub New()
                MyBase.New()
                MessageType = 0
                CallReference = 0
                Elements = New List(Of InformationElement)
            End Sub
            Public Property MessageType() As Integer
                Get
                    Return _messageType
                End Get
                Set(ByVal value As Integer)
                    _messageType = value
                End Set
            End Property
            Public Property CallReference() As Integer
                Get
                    Return _callReference
                End Get
                Set(ByVal value As Integer)
                    _callReference = value
                End Set
            End Property
            ''' <summary>
            ''' Returns True only when the header is accepted and every byte up to the end has been
            ''' consumed by a known element. On False, the header fields and any elements already
            ''' appended keep whatever was set before the failure. Every branch moves position past
            ''' what it read, so the loop ends when the cursor reaches packet.Length.
            ''' </summary>
            Public Function Decode(ByVal packet As Byte()) As Boolean
                Dim position As Integer = 0

                Try
                    If packet Is Nothing OrElse packet.Length = 0 Then Return False

                    ' The first byte must be 8, the Q.931 protocol discriminator; any other value
                    ' rejects the packet.
                    If packet(0) <> 8 Then
                        Return False
                    End If

                    Dim refLength As Integer = 0

                    If packet.Length < 2 Then
                        Return False
                    End If

                    ' The second byte gives how many call reference bytes follow.
                    refLength = packet(1)

                    ' Fallback case: refLength is 1 or 2 but the packet is too short, or refLength
                    ' has any other value including 0. CallReference is then 0 and the cursor
                    ' jumps past the declared bytes. For example, refLength 0 puts position at 2,
                    ' and a too-short packet fails the length check below.
                    If refLength = 1 AndAlso packet.Length >= 3 Then
                        CallReference = packet(2)
                        position = 3
                    ElseIf refLength = 2 AndAlso packet.Length >= 4 Then
                        CallReference = packet(2) * 256 + packet(3)
                        ' Clears the top bit, which Q.931 uses as the call reference flag. For
                        ' example, bytes 0x81 0x23 give 0x8123 = 33059, which becomes 0x0123 =
                        ' 291.
                        CallReference = CallReference And 32767
                        position = 4
                    Else
                        CallReference = 0
                        position = 2 + refLength
                    End If

                    If packet.Length <= position Then
                        Return False
                    End If

                    MessageType = packet(position)
                    position = position + 1

                    ' Only the seven types in the first Case go on; every other type, including
                    ' 0x03, 0x04 and 0x06, makes Decode return False.
                    Select Case MessageType
                        Case &H1, &H2, &H5, &H7, &H5A, &H62, &H7B
                        Case &H3, &H4, &H6
                            Return False
                        Case Else
                            Return False
                    End Select

                    ' At least one byte must follow the message type, so a header with no element
                    ' after it is rejected.
                    If packet.Length <= position Then
                        Return False
                    End If

                    ' A single 0xA1 byte right after the message type is skipped without creating
                    ' an element; an 0xA1 anywhere later reaches Case Else and fails.
                    If packet(position) = &HA1 Then
                        position = position + 1
                    End If

                    Do While position < packet.Length
                        Dim elementId As Integer = 0
                        Dim elementLength As Integer = 0

                        elementId = packet(position)
                        position = position + 1

                        ' Every element needs at least one byte after its id.
                        If packet.Length <= position Then
                            Return False
                        End If

                        ' Most ids use one length byte followed by that many content bytes; 0x7E
                        ' uses a two-byte big-endian length instead.
                        Select Case elementId
                            Case &H4
                                elementLength = packet(position)
                                position = position + 1

                                ' A length byte must be followed by at least one more byte, so a
                                ' zero-length element that ends the packet makes Decode return
                                ' False.
                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                Dim rawElement As New RawElement
                                rawElement.Data = New Byte(elementLength - 1) {}
                                Array.Copy(packet, position, rawElement.Data, 0, elementLength)
                                Elements.Add(rawElement)

                                position = position + elementLength
                            Case &H28
                                elementLength = packet(position)
                                position = position + 1

                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                Dim textBytes() As Byte = New Byte(elementLength - 1) {}
                                Array.Copy(packet, position, textBytes, 0, elementLength)

                                Dim textElement As New TextElement
                                ' Bytes are decoded as UTF-8; invalid sequences get the encoding's
                                ' replacement character instead of throwing.
                                textElement.Text = System.Text.Encoding.UTF8.GetString(textBytes)
                                Elements.Add(textElement)

                                position = position + elementLength
                            Case &H7E
                                If packet.Length <= position + 1 Then
                                    Return False
                                End If

                                ' Big-endian two-byte length that counts the discriminator byte as
                                ' well as the payload. For example, 7E 00 05 05 followed by four
                                ' bytes gives elementLength 5, discriminator 5 and a four-byte
                                ' payload.
                                elementLength = packet(position) * 256 + packet(position + 1)
                                position = position + 2

                                ' A length of 0 is rejected because the discriminator byte is
                                ' always part of the content.
                                If packet.Length <= position OrElse elementLength < 1 Then
                                    Return False
                                End If

                                Dim protocolDiscriminator As Integer = 0
                                protocolDiscriminator = packet(position)
                                position = position + 1

                                ' At least one byte must follow the discriminator.
                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength - 1 > packet.Length OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                ' Only discriminator 5 is parsed; for any other discriminator, the
                                ' advance below skips the content without creating an element.
                                If protocolDiscriminator = &H5 Then
                                    Dim h225Bytes() As Byte = Nothing
                                    ' The payload holds elementLength - 1 bytes because the
                                    ' discriminator byte has already been consumed.
                                    ReDim h225Bytes(elementLength - 1 - 1)
                                    Array.Copy(packet, position, h225Bytes, 0, elementLength - 1)

                                    Dim item As H225Module.H225Class = Nothing
                                    item = H225Module.Populate(h225Bytes)

                                    ' If Populate returns Nothing, the element is dropped but
                                    ' decoding continues.
                                    If item IsNot Nothing Then
                                        Dim h225Element As New H225Element
                                        h225Element.H225 = item
                                        Elements.Add(h225Element)
                                    End If
                                End If

                                ' Together with the discriminator byte read earlier, this moves
                                ' the cursor exactly elementLength bytes past the length field.
                                position = position + elementLength - 1
                            Case &H6C
                                elementLength = packet(position)
                                position = position + 1

                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength < 1 OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                ' The first content byte is the type byte; it is consumed and not
                                ' stored.
                                Dim numberType As Byte = packet(position)
                                position = position + 1
                                elementLength = elementLength - 1

                                ' When the type byte's top bit is clear, one more byte sits before
                                ' the digits. It is skipped if at least one byte would still
                                ' remain. For example, 6C 06 01 80 31 32 33 34 gives type 0x01,
                                ' skips 0x80 and leaves four digit bytes. With type 0x81 nothing
                                ' is skipped.
                                If elementLength > 1 AndAlso (numberType And &H80) = 0 Then
                                    position = position + 1
                                    elementLength = elementLength - 1
                                End If

                                ' If the element held only the type byte, elementLength is 0 here
                                ' and the number becomes an empty string.
                                Dim callingBytes() As Byte = New Byte(elementLength - 1) {}
                                Array.Copy(packet, position, callingBytes, 0, elementLength)

                                Dim callingElement As New CallingPartyElement
                                callingElement.PhoneNumber = System.Text.Encoding.UTF8.GetString(callingBytes).Replace(StringTable.CachedString179, StringTable.CachedString367)
                                Elements.Add(callingElement)

                                position = position + elementLength
                            Case &H70
                                elementLength = packet(position)
                                position = position + 1

                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength < 1 OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                Dim numberType As Byte = packet(position)
                                position = position + 1
                                elementLength = elementLength - 1

                                If elementLength > 1 AndAlso (numberType And &H80) = 0 Then
                                    position = position + 1
                                    elementLength = elementLength - 1
                                End If

                                ' A second byte is skipped only when the byte just passed also has
                                ' its top bit clear. If the type byte had its top bit set,
                                ' position - 1 points at the type byte itself, so this test fails
                                ' too. For example, 70 05 01 00 80 31 32 skips 00 and then 80,
                                ' which leaves two digit bytes.
                                If elementLength > 1 AndAlso (packet(position - 1) And &H80) = 0 Then
                                    position = position + 1
                                    elementLength = elementLength - 1
                                End If

                                Dim calledBytes() As Byte = New Byte(elementLength - 1) {}
                                Array.Copy(packet, position, calledBytes, 0, elementLength)

                                Dim calledElement As New CalledPartyElement
                                calledElement.PhoneNumber = System.Text.Encoding.UTF8.GetString(calledBytes).Replace(StringTable.CachedString179, StringTable.CachedString367)
                                Elements.Add(calledElement)

                                position = position + elementLength
                            Case &H1E
                                elementLength = packet(position)
                                position = position + 1

                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                ' Only the presence of the element is recorded; its content bytes
                                ' are skipped.
                                Dim emptyElement As New EmptyElement
                                Elements.Add(emptyElement)

                                position = position + elementLength
                            Case &H1C
                                elementLength = packet(position)
                                position = position + 1

                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                ' Element 0x1C is consumed without creating an element, so it
                                ' never appears in Elements.
                                position = position + elementLength
                            Case &H8
                                elementLength = packet(position)
                                position = position + 1

                                If packet.Length <= position Then
                                    Return False
                                End If

                                If position + elementLength > packet.Length OrElse elementLength > 1048576 Then
                                    Return False
                                End If

                                If elementLength = 2 Then
                                    Dim causeValue As Byte = packet(position + 1)
                                End If

                                ' Element 0x08 is also consumed without adding anything to
                                ' Elements.
                                position = position + elementLength
                            Case Else
                                ' Any id not handled above stops the whole decode after its id is
                                ' logged as two hex digits; elements decoded before it stay in the
                                ' list.
                                Main.hLog.LogDebug(StringTable.GetString3642 & Hex(elementId).PadLeft(2, "0"c) & StringTable.GetString3643)
                                Return False
                        End Select
                    Loop


                    ' Reached only when the loop has consumed the whole packet.
                    Return True
                Catch ex As Exception
                    ' Exceptions raised while decoding are logged and rethrown, so a caller gets
                    ' either a Boolean result or the original exception.
                    Main.hLog.LogNormal(StringTable.GetString3644 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function

            ''' <summary>
            ''' Joins each element's own ToString in list order, separated by
            ''' StringTable.CachedString146, after a fixed prefix; a null or empty list gives a
            ''' fixed text instead.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim result As String = String.Empty

                Try
                    If Elements Is Nothing OrElse Elements.Count = 0 Then Return StringTable.GetString3645

                    For Each item As InformationElement In Elements
                        If result.Length > 0 Then result += StringTable.CachedString146
                        result += item.ToString
                    Next

                    Return StringTable.GetString3646 & result

                Catch ex As Exception
                    Main.hLog.LogNormal(StringTable.GetString3647 & ex.Message & StringTable.CachedString59)
                    Throw
                End Try
            End Function
        End Class
    End Module
End Namespace
