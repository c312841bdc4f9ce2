' Shared helpers for the recording code: whole-file binary read and write, substring extraction
' between text markers, reading zero-terminated strings or byte runs out of buffers, and lookup
' tables that turn an RTP audio type or payload number into a file extension, byte rate, default
' payload size, or repeated filler and tone audio. The text and buffer helpers log through
' Main.hLog and return an empty value (or Nothing) on any error, so callers must check results
' rather than catch. The audio-type helpers and WriteBytesToFile log and then rethrow, so bad
' input reaches the caller. RTPAudioFiller and RTPAudioOverlayTone both call
' RTPAudioTypeBytesPerSecond to cap their output at 30 minutes, and the overlay tone also needs
' bPauseOverlayToneAlaw to be assigned first. DeepClone copies an object graph through a serialize
' and deserialize round trip.
Option Explicit On 

Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary

Imports Chilkat

Public Module RecordingUtilitiesModule

    ''' <summary>
    ''' A-law byte pattern that RTPAudioOverlayTone repeats to the requested length; while it is
    ''' Nothing, that method returns an empty array for G711Alaw instead of failing.
    ''' </summary>
    Public bPauseOverlayToneAlaw() As Byte

    ''' <summary>
    ''' Returns the whole file as one array, or Nothing on a null path, a missing file, an empty
    ''' file or any read error; it never returns an empty array, so callers test for Nothing.
    ''' </summary>
    Public Function ReadBinaryFile(sFilename As String) As Byte()

        Try

            If sFilename Is Nothing Then Throw New ArgumentNullException("sFilename")

            ' This throw and the null check above are caught by the Catch below, so they only
            ' produce a log line and a Nothing result.
            If Not File.Exists(sFilename) Then Throw New Exception("The binary file could not be found '" & sFilename & "'.")

            Dim liFileBytes As Long = New FileInfo(sFilename).Length
            ' A zero-length file is treated the same as a failure and gives Nothing.
            If liFileBytes = 0 Then
                Return Nothing
            End If

            ' The length measured above sets how many bytes are read; disposing the reader also
            ' closes the file stream opened here.
            Using br As BinaryReader = New BinaryReader(File.Open(sFilename, FileMode.Open, FileAccess.Read))
                Return br.ReadBytes(CInt(liFileBytes))
            End Using

        Catch ex As Exception
            Main.hLog.LogNormal("ReadBinaryFile: returning nothing. Error reading binary data from file. " & ex.Message & ".")
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the text after the first occurrence of sBegin up to the next sEnd. For "a=1;b=2"
    ''' with sBegin "b=" and sEnd ";", the start is 4 + 2 = 6, no ";" follows, so the result is "2".
    ''' </summary>
    Public Function FindString(sInput As String, sBegin As String, sEnd As String) As String

        Dim intBeginPosition As Integer = 0
        Dim intEndPosition As Integer = 0
        Dim sValue As String = String.Empty

        Try

            ' Empty or null input gives an empty string; a null sBegin or sEnd throws inside the
            ' Try and also ends as an empty string.
            If sInput Is Nothing OrElse sInput.Length = 0 Then Return String.Empty

            'find beginning of string
            If sInput.Contains(sBegin) Then
                ' Only the first match of sBegin is used; an empty sBegin matches at 0, so the
                ' search starts at the beginning.
                intBeginPosition = sInput.IndexOf(sBegin) + sBegin.Length
                ' A begin marker at the very end leaves nothing to extract, so an empty string is
                ' returned rather than calling Substring.
                If intBeginPosition >= sInput.Length Then Return String.Empty
            Else
                Return String.Empty
            End If

            'get position of end of value
            If sEnd.Length = 0 Then
                ' An empty end marker means take everything after the begin marker.
                intEndPosition = sInput.Length
            Else
                ' The end search starts after the begin marker so an end marker that appears
                ' earlier in the text is ignored.
                intEndPosition = sInput.IndexOf(sEnd, intBeginPosition)
            End If

            ' A missing end marker falls back to returning the rest of the input.
            If intEndPosition = -1 Then

                sValue = sInput.Substring(intBeginPosition)

            Else

                sValue = sInput.Substring(intBeginPosition, intEndPosition - intBeginPosition)

            End If

            Return sValue

        Catch ex As Exception
            Main.hLog.LogNormal("FindString: returning empty. Error finding string. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Same as the single-marker overload, except the value ends at whichever end marker occurs
    ''' first. For "x=5,y=6;z" with sBegin "x=" and ends {";", ","}, the start is 2, ";" is at 7 and
    ''' "," at 3, so the result is "5".
    ''' </summary>
    Public Function FindString(sInput As String, sBegin As String, sEndStrings() As String) As String

        Dim intBeginPosition As Integer = 0
        Dim intEndPosition As Integer = 0
        Dim sValue As String = String.Empty

        Try

            If sInput Is Nothing OrElse sInput.Length = 0 Then Return String.Empty

            'find beginning of string
            If sInput.Contains(sBegin) Then
                intBeginPosition = sInput.IndexOf(sBegin) + sBegin.Length
                If intBeginPosition >= sInput.Length Then Return String.Empty
            Else
                Return String.Empty
            End If

            '<---we need to find the first occurance of an end marker
            intEndPosition = -1
            ' Empty end markers are skipped; a null array throws here and is caught, giving an
            ' empty string.
            For Each sEndString As String In sEndStrings
                If sEndString.Length > 0 Then
                    Dim intEndPos As Integer = 0
                    intEndPos = sInput.IndexOf(sEndString, intBeginPosition)
                    If intEndPos <> -1 Then
                        ' Keeps the smallest found position, with -1 meaning none found yet.
                        If intEndPos < intEndPosition OrElse intEndPosition = -1 Then
                            intEndPosition = intEndPos
                        End If
                    End If
                End If
            Next

            ' No end marker found at all, so the rest of the input is returned.
            If intEndPosition = -1 Then

                'we are simply looking for all that follows the begin string
                sValue = sInput.Substring(intBeginPosition)

            Else

                sValue = sInput.Substring(intBeginPosition, intEndPosition - intBeginPosition)

            End If

            Return sValue

        Catch ex As Exception
            Main.hLog.LogNormal("FindString: returning empty. Error finding string. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Decodes UTF-8 from StartPos up to, but not including, the first zero byte, or to the end of
    ''' the array if none exists. For bytes {65, 66, 0, 67}, StartPos 0 gives "AB" and StartPos 3
    ''' gives "C".
    ''' </summary>
    Public Function GetNullTerminatedString(BinaryData() As Byte, StartPos As Integer) As String

        Try

            If BinaryData Is Nothing OrElse BinaryData.Length = 0 Then Return String.Empty
            ' A start past the end gives an empty string; a negative start throws in GetString and
            ' is caught, also giving an empty string.
            If StartPos >= BinaryData.Length Then Return String.Empty

            For intCount As Integer = StartPos To BinaryData.Length - 1

                If BinaryData(intCount) = 0 Then

                    ' A zero byte right at StartPos decodes zero bytes and returns an empty
                    ' string.
                    Return Encoding.UTF8.GetString(BinaryData, StartPos, intCount - StartPos)

                End If

            Next

            'We didn't find the end of the string, so just return
            'to the end of the byte array
            Return Encoding.UTF8.GetString(BinaryData, StartPos, BinaryData.Length - StartPos)

        Catch ex As Exception
            Main.hLog.LogNormal("GetNullString: returning empty. Error getting null terminated string. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Bounded variant: scans from StartPos through StartPos + MaxLength for a zero byte, and if
    ''' none is found, decodes exactly MaxLength bytes from StartPos.
    ''' </summary>
    Public Function GetNullTerminatedString(BinaryData() As Byte, StartPos As Integer, MaxLength As Integer) As String

        Dim intCount As Integer = 0

        Try

            If BinaryData Is Nothing Then Return String.Empty

            ' The loop bound is inclusive, so MaxLength + 1 positions are checked; reading beyond
            ' the array throws, is caught, and gives an empty string.
            For intCount = StartPos To StartPos + MaxLength

                If BinaryData(intCount) = 0 Then

                    Return Encoding.UTF8.GetString(BinaryData, StartPos, intCount - StartPos)

                End If

            Next

            'We didn't find the end of the string, so just return
            'to the end of the byte array
            Return Encoding.UTF8.GetString(BinaryData, StartPos, MaxLength)

        Catch ex As Exception
            Main.hLog.LogNormal("GetNullString: returning empty. Error getting null terminated string. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Byte counterpart of GetNullTerminatedString: copies the bytes from StartPos up to the first
    ''' zero byte, or to the end of the array, and returns an empty array rather than Nothing on bad
    ''' input or error.
    ''' </summary>
    Public Function GetNullTerminatedBytes(BinaryData() As Byte, StartPos As Integer) As Byte()

        Try

            If BinaryData Is Nothing OrElse BinaryData.Length = 0 Then Return New Byte() {}
            If StartPos >= BinaryData.Length Then Return New Byte() {}

            For intCount As Integer = StartPos To BinaryData.Length - 1

                If BinaryData(intCount) = 0 Then

                    ' The upper bound is length minus one, so a zero byte at StartPos gives
                    ' bReturn(-1), an empty array, and the copy below moves nothing.
                    Dim bReturn(intCount - StartPos - 1) As Byte
                    Array.ConstrainedCopy(BinaryData, StartPos, bReturn, 0, intCount - StartPos)
                    Return bReturn

                End If

            Next

            'We didn't find the end of the string, so just return
            'to the end of the byte array
            Dim bReturnAll(BinaryData.Length - StartPos - 1) As Byte
            ' With no terminator, everything from StartPos to the end is returned; for a 10-byte
            ' array and StartPos 4 that is 6 bytes.
            Array.ConstrainedCopy(BinaryData, StartPos, bReturnAll, 0, BinaryData.Length - StartPos)
            Return bReturnAll

        Catch ex As Exception
            Main.hLog.LogNormal("GetNullTerminatedBytes: returning empty byte array. Error getting null terminated bytes. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return New Byte() {}

    End Function

    ''' <summary>
    ''' Bounded variant: looks for a zero byte from StartPos through StartPos + MaxLength and
    ''' otherwise returns exactly MaxLength bytes from StartPos.
    ''' </summary>
    Public Function GetNullTerminatedBytes(BinaryData() As Byte, StartPos As Integer, MaxLength As Integer) As Byte()

        Dim intCount As Integer = 0

        Try

            If BinaryData Is Nothing Then Return New Byte() {}

            ' Reading past the end of BinaryData throws and is caught, so the result is then an
            ' empty array.
            For intCount = StartPos To StartPos + MaxLength

                If BinaryData(intCount) = 0 Then

                    Dim bReturn(intCount - StartPos - 1) As Byte
                    Array.ConstrainedCopy(BinaryData, StartPos, bReturn, 0, intCount - StartPos)
                    Return bReturn

                End If

            Next

            'We didn't find the end of the string, so just return
            'the maximum length of bytes
            Dim bReturnAll(MaxLength - 1) As Byte
            ' ConstrainedCopy either copies all MaxLength bytes or throws; a throw is caught and
            ' gives an empty array.
            Array.ConstrainedCopy(BinaryData, StartPos, bReturnAll, 0, MaxLength)
            Return bReturnAll

        Catch ex As Exception
            Main.hLog.LogNormal("GetNullTerminatedBytes: returning empty byte array. Error getting null terminated bytes. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return New Byte() {}

    End Function

    ''' <summary>
    ''' Tests whether the leading bytes equal the character codes of sString, one byte per
    ''' character, such as checking a buffer for an ASCII header tag.
    ''' </summary>
    Public Function ArrayBeginsWith(ByRef oArray() As Byte, sString As String) As Boolean

        Dim intCount As Integer = 0

        Try

            If oArray Is Nothing Then Return False
            ' An array shorter than the text cannot match; a null sString throws on its length and
            ' is caught, returning False.
            If oArray.Length < sString.Length Then Return False

            For intCount = 0 To sString.Length - 1

                ' Asc gives the character code used for the comparison against each byte.
                If oArray(intCount) <> Asc(sString(intCount)) Then
                    Return False
                End If

            Next

            Return True

        Catch ex As Exception
            Main.hLog.LogNormal("ArrayBeginsWith: returning false. Error checking array begins with. " & ex.Message & ". " & ex.StackTrace & ".")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Maps an audio type to the extension used for its raw recording file; Unknown and any
    ''' unlisted value throw, and the exception is logged and then rethrown to the caller.
    ''' </summary>
    Public Function RTPAudioTypeToFileExtension(Type As RTPAudioType) As String

        Try

            Select Case Type
                Case RTPAudioType.Unknown
                    Throw New Exception("RTPAudioTypeToFileExtension: Unknown audio type.")
                Case RTPAudioType.G711Alaw
                    Return "alaw"
                Case RTPAudioType.G711Ulaw
                    Return "ulaw"
                Case RTPAudioType.G721
                    Return "g721"
                Case RTPAudioType.G722
                    Return "g722"
                Case RTPAudioType.G7221
                    Return "g7221"
                Case RTPAudioType.G723
                    Return "g723"
                Case RTPAudioType.G726
                    Return "g726"
                Case RTPAudioType.G729
                    Return "g729"
                Case RTPAudioType.GSM8Khz
                    Return "gsm"
                Case RTPAudioType.Speex
                    Return "speex"
                Case RTPAudioType.iLBC
                    Return "ilbc"
                Case RTPAudioType.L16
                    Return "L16"
                Case Else '<---should never happen
                    Throw New Exception("Unknown RTPAudioType '" & Type.ToString & "'.")
            End Select

        Catch ex As Exception
            Main.hLog.LogNormal("RTPAudioTypeToFileExtension: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Fixed byte rate per audio type, used by RTPAudioFiller and RTPAudioOverlayTone to turn a
    ''' byte count into seconds; Unknown throws, so those callers reject it before producing any
    ''' audio.
    ''' </summary>
    Public Function RTPAudioTypeBytesPerSecond(Type As RTPAudioType) As Int32

        Try

            Select Case Type
                Case RTPAudioType.Unknown
                    Throw New Exception("RTPAudioTypeBytesPerSecond: Unknown audio type.")
                Case RTPAudioType.G711Alaw, RTPAudioType.G711Ulaw
                    Return 8000
                Case RTPAudioType.G721
                    Return 4000
                Case RTPAudioType.G722
                    Return 8000
                Case RTPAudioType.G7221
                    Return 6000
                Case RTPAudioType.G723
                    Return 800
                Case RTPAudioType.G726
                    Return 4000
                Case RTPAudioType.G729
                    Return 1000
                Case RTPAudioType.GSM8Khz
                    Return 1625
                Case RTPAudioType.Speex
                    Return 1900
                Case RTPAudioType.iLBC
                    Return 1625
                Case RTPAudioType.L16
                    Return 16000
                Case Else '<---should never happen
                    Throw New Exception("Unknown RTPAudioType '" & Type.ToString & "'.")
            End Select

        Catch ex As Exception
            Main.hLog.LogNormal("RTPAudioTypeBytesPerSecond: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds ByteLength bytes of filler for the given type by repeating that type's fixed pattern
    ''' and cutting the last copy short.
    ''' </summary>
    Public Function RTPAudioFiller(Type As RTPAudioType, ByteLength As Int32) As Byte()

        Dim oStream As MemoryStream = New MemoryStream
        Dim bRTPAudioWrite() As Byte = Nothing

        Try

            ' Zero or negative lengths are rejected, and the exception is logged and rethrown like
            ' every other error here.
            If ByteLength <= 0 Then Throw New Exception("Invalid byte length.")
            ' The division is floating point. For G711Alaw, 8000 bytes per second times 1800
            ' seconds means any ByteLength of 14,400,000 or more is refused; for G729 at 1000
            ' bytes per second the limit is 1,800,000.
            If ByteLength / RTPAudioTypeBytesPerSecond(Type) >= TimeSpan.FromMinutes(30).TotalSeconds Then Throw New Exception("Too much audio data (" & ByteLength.ToString & ") for the RTPAudioType '" & Type.ToString & "'.")

            Select Case Type
                Case RTPAudioType.G711Alaw '<---160 bytes every 20 ms ms for 8kHz

                    ' Most patterns are 20 bytes, while the G729, GSM and Speex tables are 20, 33
                    ' and 75 bytes, the same sizes DefaultPayloadLength returns for those types.
                    bRTPAudioWrite = New Byte() {&HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5, &HD5}

                Case RTPAudioType.G711Ulaw '<---160 bytes every 20 ms ms for 8kHz

                    bRTPAudioWrite = New Byte() {&HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC, &HFC}

                Case RTPAudioType.G721

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case RTPAudioType.G722

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case RTPAudioType.G7221

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case RTPAudioType.G723

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case RTPAudioType.G726

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case RTPAudioType.G729

                    bRTPAudioWrite = New Byte() {&H95, &H3, &H6B, &HE5, &HF9, &H2A, &HD1, &H0, &H4A, &HD6, &H78, &H16, &HAE, &HA2, &H8, &H9A, &HD0, &HD2, &H8C, &HF0}

                Case RTPAudioType.GSM8Khz

                    bRTPAudioWrite = New Byte() {&HD8, &H20, &HA2, &HE1, &H5A, &H50, &H0, &H49, &H24, &H92, &H49, &H24, &H50, &H0, &H49, &H24, &H92, &H49, &H24, &H50, &H0, &H49, &H24, &H92, &H49, &H24, &H50, &H0, &H49, &H24, &H92, &H49, &H24}

                Case RTPAudioType.Speex

                    bRTPAudioWrite = New Byte() {&H2B, &H94, &H75, &HB, &HE3, &HB3, &H91, &HAF, &H65, &H5F, &H1C, &H52, &H96, &HA4, &HF2, &HC3, &HD8, &H5B, &HC4, &HBB, &HFB, &H52, &H64, &H7D, &H8F, &H35, &HB9, &HA4, &HB0, &H69, &H3C, &HBF, &HDA, &HA6, &H6, &HDA, &H67, &H2, &HB9, &H47, &H50, &HBE, &H3B, &H26, &H9D, &H7E, &H4F, &HEA, &H53, &H8E, &H9D, &H93, &H4E, &HD, &HAF, &HA4, &H34, &H27, &H5A, &HCF, &H96, &H1F, &HF3, &HEB, &H6, &HA2, &H73, &H67, &HCC, &H1D, &HB0, &H74, &HD4, &H8A, &HD3}

                Case RTPAudioType.iLBC

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case RTPAudioType.L16

                    bRTPAudioWrite = New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

                Case Else '<---should never happen

                    Throw New Exception("Unknown RTPAudioType '" & Type.ToString & "'.")

            End Select

            ' Stops once the stream holds exactly ByteLength bytes. For G711Alaw and 50 bytes, two
            ' full copies give 40, then 40 + 20 > 50, so only 10 more are written.
            Do Until oStream.Length >= ByteLength

                If oStream.Length + bRTPAudioWrite.Length <= ByteLength Then

                    oStream.Write(bRTPAudioWrite, 0, bRTPAudioWrite.Length)

                Else

                    ' The partial copy writes only what remains; for GSM and 160 bytes, four
                    ' copies give 132 and this writes 28.
                    oStream.Write(bRTPAudioWrite, 0, CInt(ByteLength - oStream.Length))

                End If

            Loop

            Return oStream.ToArray()

        Catch ex As Exception
            Main.hLog.LogNormal("RTPAudioFiller: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Produces ByteLength bytes of the pause overlay tone by repeating bPauseOverlayToneAlaw; only
    ''' G711Alaw is supported.
    ''' </summary>
    Public Function RTPAudioOverlayTone(Type As RTPAudioType, ByteLength As Int32) As Byte()

        Dim oStream As MemoryStream = New MemoryStream

        Try

            If ByteLength <= 0 Then Throw New Exception("Invalid byte length.")
            ' Same 30-minute cap as RTPAudioFiller, checked before the type switch, so Unknown
            ' fails here through RTPAudioTypeBytesPerSecond.
            If ByteLength / RTPAudioTypeBytesPerSecond(Type) >= TimeSpan.FromMinutes(30).TotalSeconds Then Throw New Exception("Too much audio data (" & ByteLength.ToString & ") for the RTPAudioType '" & Type.ToString & "'.")

            Select Case Type

                Case RTPAudioType.G711Alaw

                    ' An unassigned tone pattern gives an empty array rather than an error.
                    If bPauseOverlayToneAlaw Is Nothing Then Return oStream.ToArray

                    ' Repeats the tone and truncates the final copy so the output is exactly
                    ' ByteLength bytes.
                    Do Until oStream.Length >= ByteLength

                        If oStream.Length + bPauseOverlayToneAlaw.Length <= ByteLength Then

                            oStream.Write(bPauseOverlayToneAlaw, 0, bPauseOverlayToneAlaw.Length)

                        Else

                            oStream.Write(bPauseOverlayToneAlaw, 0, CInt(ByteLength - oStream.Length))

                        End If

                    Loop

                ' Any type other than G711Alaw is refused, even ones RTPAudioFiller accepts.
                Case Else '<---should never happen

                    Throw New Exception("Unknown RTPAudioType '" & Type.ToString & "'.")

            End Select

            Return oStream.ToArray()

        Catch ex As Exception
            Main.hLog.LogNormal("RTPAudioOverlayTone: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Translates an RTP payload type number to the audio type enum; unlisted numbers return
    ''' Unknown instead of throwing, and the other mappers here then reject Unknown.
    ''' </summary>
    Public Function RTPPayloadTypeToeNum(iPayloadType As Int32) As RTPAudioType

        Try

            Select Case iPayloadType

                Case 0 '<---"PCMU"
                    Return RTPAudioType.G711Ulaw

                Case 8 '<---"PCMA"
                    Return RTPAudioType.G711Alaw

                Case 4 '<---"G723"
                    Return RTPAudioType.G723

                Case 18 '<---"G729"
                    Return RTPAudioType.G729

                Case 3 '<---"GSM"
                    Return RTPAudioType.GSM8Khz

                Case 2 '<---"G726"
                    Return RTPAudioType.G726

                Case 97 '<---Speex nb
                    Return RTPAudioType.Speex

                Case 98 '<---L16 8000 hz 1 channel
                    Return RTPAudioType.L16

                ' Payload types 98 and 99 both map to L16, so the channel count is not kept in the
                ' result.
                Case 99 '<---L16 8000 hz 2 channel
                    Return RTPAudioType.L16

                Case 9 '<---"G722"
                    Return RTPAudioType.G722

                Case 115 '<---"G7221"
                    Return RTPAudioType.G7221

                Case Else
                    Return RTPAudioType.Unknown
            End Select

        Catch ex As Exception
            Main.hLog.LogNormal("RTPPayloadTypeToeNum: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Default payload size in bytes per type; dividing by RTPAudioTypeBytesPerSecond gives the
    ''' packet duration, for example 160 / 8000 = 20 ms for G711 and 20 / 1000 = 20 ms for G729.
    ''' </summary>
    Public Function DefaultPayloadLength(Type As RTPAudioType) As Int32

        Try

            Select Case Type
                Case RTPAudioType.G711Ulaw '<--160 length, 8000 bytes per second
                    Return 160
                Case RTPAudioType.G711Alaw  '<--160 length, 8000 bytes per second
                    Return 160
                Case RTPAudioType.G722
                    Return 160
                Case RTPAudioType.G7221
                    Return 120
                Case RTPAudioType.G723
                    Return 24
                Case RTPAudioType.G729
                    Return 20
                Case RTPAudioType.GSM8Khz
                    Return 33
                Case RTPAudioType.G726
                    Return 20
                Case RTPAudioType.Speex
                    Return 75
                Case RTPAudioType.iLBC
                    Return 20
                Case RTPAudioType.L16
                    Return 332
                ' Unlike the other mappers, Unknown or unlisted types return 0 instead of
                ' throwing, so callers must handle a zero length.
                Case Else
                    Return 0
            End Select

        Catch ex As Exception
            Main.hLog.LogNormal("DefaultPayloadLength: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Writes the whole array to the path; errors are logged and rethrown.
    ''' </summary>
    Public Sub WriteBytesToFile(FullFilename As String, oBytes() As Byte)

        Try

            If oBytes Is Nothing Then Throw New Exception("The bytes object is nothing.")

            ' FileMode.Create replaces any existing file of that name, so earlier contents are
            ' lost.
            Using fileStream As FileStream = New FileStream(FullFilename, FileMode.Create, FileAccess.Write)
                Using writer As BinaryWriter = New BinaryWriter(fileStream)
                    writer.Write(oBytes)
                End Using
            End Using

            ' Logged only after the writer and stream are disposed, so the bytes have already been
            ' written to the file.
            Main.hLog.LogDebug("WriteBytesToFile: Wrote the binary file '" & FullFilename & "' with " & oBytes.Length.ToString & " bytes.")

        Catch ex As Exception
            Main.hLog.LogNormal("WriteBytesToFile: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Keeps only the digits and '*' characters in their original order, so "ext. 12*3" becomes
    ''' "12*3"; Char.IsDigit also accepts non-ASCII decimal digits.
    ''' </summary>
    Public Function FindPhoneNumber(sString As String) As String

        Dim sNumber As String = String.Empty

        Try

            For Each c As Char In sString
                ' A null input throws when enumerated, and the exception is logged and rethrown.
                If Char.IsDigit(c) OrElse c = "*"c Then
                    sNumber &= c
                End If
            Next

            Return sNumber

        Catch ex As Exception
            Main.hLog.LogNormal("FindPhoneNumber: " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns an independent copy of the object graph via BinaryFormatter; every type in the graph
    ''' must be serializable, and exceptions propagate without logging.
    ''' </summary>
    Public Function DeepClone(Of T)(toClone As T) As T

        Using oStream As MemoryStream = New MemoryStream()
            Dim objectBinaryFormatter As BinaryFormatter = New BinaryFormatter()
            objectBinaryFormatter.Serialize(oStream, toClone)
            ' Serialize leaves the position at the end of the stream, so it is rewound before
            ' Deserialize reads it back.
            oStream.Seek(0, SeekOrigin.Begin)

            Return CType(objectBinaryFormatter.Deserialize(oStream), T)
        End Using

    End Function

End Module
