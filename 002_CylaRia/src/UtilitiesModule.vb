''' <summary>
''' Byte, text and number helpers that the decoders and display emulators call.
''' </summary>
Public Module UtilitiesModule

    ''' <summary>
    ''' True for a character a display can show: anything but a control character.
    ''' </summary>
    Public Function IsPrintable(c As Char) As Boolean
        Return Not Char.IsControl(c)
    End Function

    ''' <summary>
    ''' The bytes as two-digit hex numbers separated by spaces, e.g. "1B 5B 48".
    ''' </summary>
    Public Function ToBytesString(bData() As Byte) As String
        If bData Is Nothing Then Return String.Empty
        Return String.Join(" ", bData.Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>
    ''' The bytes as characters, each one that is not printable replaced by cReplacement.
    ''' </summary>
    Public Function PrintableText(bData() As Byte, cReplacement As Char) As String
        If bData Is Nothing Then Return String.Empty
        Return New String(bData.Select(Function(b) If(IsPrintable(ChrW(b)), ChrW(b), cReplacement)).ToArray())
    End Function

    ''' <summary>
    ''' True when bData begins with every byte of bPrefix.
    ''' </summary>
    Public Function StartsWith(bData() As Byte, bPrefix() As Byte) As Boolean
        If bData Is Nothing OrElse bPrefix Is Nothing OrElse bData.Length < bPrefix.Length Then Return False
        For i = 0 To bPrefix.Length - 1
            If bData(i) <> bPrefix(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' True for a non-empty string of the digits 0 to 9 only.
    ''' </summary>
    Public Function IsAllDigits(sText As String) As Boolean
        Return Not String.IsNullOrEmpty(sText) AndAlso sText.All(Function(c) c >= "0"c AndAlso c <= "9"c)
    End Function

    ''' <summary>
    ''' Swaps the byte order, turning a value read in machine order from network order data into
    ''' its network value.
    ''' </summary>
    Public Function ReverseBytes(value As UInt32) As UInt32
        Return (value And &HFFUI) << 24 Or (value And &HFF00UI) << 8 Or (value And &HFF0000UI) >> 8 Or (value And &HFF000000UI) >> 24
    End Function

    Public Function ReverseBytes(value As UInt16) As UInt16
        Return CUShort((value And &HFFUS) << 8 Or (value And &HFF00US) >> 8)
    End Function

    Public Function ByteArrayToString(bData() As Byte) As String
        Return ToBytesString(bData)
    End Function

    Public Function ByteArrayToAsciiString(bData() As Byte) As String
        Return PrintableText(bData, "."c)
    End Function

End Module
