' Turns a byte payload into an AvayaCCMSMessageClass holding a port network number and an ordered
' list of typed messages. Decode checks a three-byte header, then walks the remaining bytes one
' opcode at a time. Each opcode decides how many bytes it consumes and which AvayaMessageClass
' subclass, if any, it appends. The message classes carry little data beyond what their ToString
' overrides render, and the container joins those strings into one summary for debug logging. Any
' decoding failure yields Nothing instead of a partial result, whereas ToString failures are
' logged and rethrown.
Imports App.Text

Public Module AvayaModule


    ''' <summary>
    ''' Result of one Decode call; messages keep the order in which their opcodes appeared in the
    ''' payload.
    ''' </summary>
    Public Class AvayaCCMSMessageClass
        ''' <summary>
        ''' Decode copies this from the second payload byte, so when set there it lies between 0 and
        ''' 255.
        ''' </summary>
        Public Property PortNetwork As Integer = 0
        ''' <summary>
        ''' Starts as an empty list, so callers can add to it without a null check; ToString still
        ''' guards against it being replaced with Nothing.
        ''' </summary>
        Public Property Messages As New List(Of AvayaMessageClass)

        ''' <summary>
        ''' Builds a header chosen by message count: one table string for a single message,
        ''' otherwise the count placed between two table strings. It then appends every message's
        ''' own text, each wrapped in the same delimiter and joined by a separator.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                ' An empty or missing list short-circuits to a fixed string, so no header or join
                ' is built.
                If Messages Is Nothing OrElse Messages.Count = 0 Then Return StringTable.GetString3477()
                If Messages.Count = 1 Then
                    s &= StringTable.GetString3478()
                Else
                    s &= StringTable.GetString3479() & Messages.Count.ToString & StringTable.GetString3480()
                End If

                'Whatever happens, get the messages
                Dim lstStrings As New List(Of String)
                For Each m As AvayaMessageClass In Messages
                    lstStrings.Add(StringTable.CachedString498() & m.ToString & StringTable.CachedString498())
                Next
                s &= StringTable.CachedString698() & String.Join(StringTable.CachedString146(), lstStrings)
                Return s
            Catch ex As Exception
                ' The exception is logged with its message and rethrown unchanged, so the caller
                ' still sees the original failure.
                hLog.LogNormal(StringTable.GetString3481() & ex.Message & StringTable.CachedString59())
                Throw
            End Try
        End Function

    End Class


    ''' <summary>
    ''' Base for every decoded message; it holds no state and makes each subclass supply its own
    ''' text.
    ''' </summary>
    Public MustInherit Class AvayaMessageClass
        Public MustOverride Overrides Function ToString() As String
    End Class

    ''' <summary>
    ''' Carries the bytes of a screen update, taken from a control parameter after its leading
    ''' control-code byte.
    ''' </summary>
    Public Class AvayaMessageScreenUpdateClass
        Inherits AvayaMessageClass

        ''' <summary>
        ''' Defaults to an empty array; Decode can also set an empty array when the parameter held
        ''' only the control code.
        ''' </summary>
        Public Property Body As Byte() = {}

        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                s = StringTable.GetString3735()
                If Body Is Nothing OrElse Body.Length = 0 Then
                    s &= StringTable.GetString3736()
                Else
                    ' Renders the length with a table format string, then the bytes through
                    ' ToBytesString and again through PrintableText with '?' as its character
                    ' argument, so both forms appear in one line.
                    s &= StringTable.GetString2872() & Body.Length.ToString(StringTable.GetString1294()) & StringTable.GetString1400() & ToBytesString(Body) & StringTable.GetString1398() & PrintableText(Body, "?"c) & StringTable.LazyString1785()
                End If
                Return s
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3737() & ex.Message & StringTable.CachedString59())
                Throw
            End Try
        End Function

    End Class

    ''' <summary>
    ''' A key going down or up. Decode fills Digit with a decimal digit string for codes 1 to 9 or
    ''' 0x81 to 0x89, or with a table string for codes 0x0A to 0x0C and 0x8A to 0x8C.
    ''' </summary>
    Public Class AvayaMessageKeypressClass
        Inherits AvayaMessageClass

        Public Enum eDirection
            Unknown
            Down
            Up
        End Enum

        ''' <summary>
        ''' Unknown is only the default; Decode always passes Down or Up.
        ''' </summary>
        Public Property Direction As eDirection = eDirection.Unknown
        Public Property Digit As String = String.Empty

        Public Sub New(ByVal NewDirection As eDirection, ByVal sKey As String)
            MyBase.New
            Direction = NewDirection
            Digit = sKey
        End Sub

        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                s &= StringTable.GetString3738() & Direction.ToString & StringTable.CachedString698() & Digit
                Return s
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3739() & ex.Message & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    Public Class AvayaMessageHookStateClass
        Inherits AvayaMessageClass

        Public Enum eState
            Unknown
            [On]
            Off
        End Enum

        Public Property State As eState = eState.Unknown

        Public Sub New(ByVal NewState As eState)
            MyBase.New()
            State = NewState
        End Sub

        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                ' Lowercasing the enum name gives on, off or unknown after the table prefix.
                s &= StringTable.GetString3740() & State.ToString.ToLower
                Return s
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3741() & ex.Message & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' This and the following parameterless classes carry no data; their type alone shows which
    ''' opcode was seen, and their ToString returns a fixed table string.
    ''' </summary>
    Public Class AvayaMessageOffHookAlertClass
        Inherits AvayaMessageClass

        Public Sub New()
            MyBase.new
        End Sub
        Public Overrides Function ToString() As String
            Try
                Return StringTable.GetString3742()
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3743() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    Public Class AvayaMessageLampUpdateClass
        Inherits AvayaMessageClass

        Public Sub New()
            MyBase.new
        End Sub
        Public Overrides Function ToString() As String
            Try
                Return StringTable.GetString3744()
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3745() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    Public Class AvayaMessageRingerOnClass
        Inherits AvayaMessageClass

        Public Sub New()
            MyBase.new
        End Sub
        Public Overrides Function ToString() As String
            Try
                Return StringTable.GetString3746()
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3747() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    Public Class AvayaMessageRingerOffClass
        Inherits AvayaMessageClass

        Public Sub New()
            MyBase.new
        End Sub
        Public Overrides Function ToString() As String
            Try
                Return StringTable.GetString3748()
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3749() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    Public Class AvayaMessageDisconnectClass
        Inherits AvayaMessageClass

        Public Sub New()
            MyBase.new
        End Sub
        Public Overrides Function ToString() As String
            Try
                Return StringTable.GetString3750()
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString3751() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class


    ''' <summary>
    ''' Returns Nothing for a bad header, an unrecognised opcode or any exception, and otherwise a
    ''' container that may be empty.
    ''' </summary>
    Public Function Decode(ByVal bNonStandardParameterPayload() As Byte) As AvayaCCMSMessageClass
        Dim objToProcess As AvayaCCMSMessageClass = Nothing
        Try
            If bNonStandardParameterPayload Is Nothing OrElse bNonStandardParameterPayload.Length = 0 Then Return Nothing
            ' The first byte must equal the whole payload length; for example, a five-byte payload
            ' must start with 5. A payload needs at least the three header bytes.
            If bNonStandardParameterPayload.Length < 3 OrElse bNonStandardParameterPayload(0) <> bNonStandardParameterPayload.Length Then Return Nothing
            objToProcess = New AvayaCCMSMessageClass
            ' The second header byte is the port network; the third is read next.
            objToProcess.PortNetwork = bNonStandardParameterPayload(1)

            '3 byte packet header. So the input parameter buffer is offset by 3 bytes
            'Into this we parse the CCMS data

            'The first byte contains network and protocol information
            Dim iNetworkLocation As Integer = bNonStandardParameterPayload(2) And 15
            ' The low nibble of the third byte counts extra bytes to skip before the first opcode.
            ' For example, 0x12 gives 2, so parsing starts at index 5.
            Dim iParamIndex As Integer = 3 + iNetworkLocation  'Keep a track on where we are up to

            ' Each branch must advance iParamIndex by exactly the bytes its opcode consumes, or
            ' the next pass reads from the middle of a parameter. Reading a follow-on byte past
            ' the end throws, and the handler below then returns Nothing.
            While iParamIndex < bNonStandardParameterPayload.Length
                'Keep track of the index as it is going to be handy to the process

                Dim bValue As Byte = bNonStandardParameterPayload(iParamIndex)
                ' Opcode 0x7F takes one code byte. Values 1 to 9 and 0x0A to 0x0C are presses, and
                ' the same values with the high bit set are releases. For a release, the digit is
                ' the low nibble; for example, 0x85 gives 5.
                If bValue = &H7F Then
                    'Key press
                    Dim iCode As Byte = bNonStandardParameterPayload(iParamIndex + 1)
                    If iCode >= 1 AndAlso iCode <= 9 Then
                        'Dialled digits and terminated by sending #
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Down, bNonStandardParameterPayload(iParamIndex + 1).ToString))
                    ElseIf iCode = &HA Then
                        ' Codes 0x0A to 0x0C map to table strings rather than numbers, and the
                        ' release branch reuses the same three strings.
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Down, StringTable.CachedString80()))
                    ElseIf iCode = &HB Then
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Down, StringTable.CachedString733()))
                    ElseIf iCode = &HC Then
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Down, StringTable.CachedString734()))
                    ElseIf iCode >= &H81 AndAlso iCode <= &H89 Then
                        'Key release
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Up, (bNonStandardParameterPayload(iParamIndex + 1) And 15).ToString))
                    ElseIf iCode = &H8A Then
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Up, StringTable.CachedString80()))
                    ElseIf iCode = &H8B Then
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Up, StringTable.CachedString733()))
                    ElseIf iCode = &H8C Then
                        objToProcess.Messages.Add(New AvayaMessageKeypressClass(AvayaMessageKeypressClass.eDirection.Up, StringTable.CachedString734()))
                    End If
                    ' Two bytes are consumed even when the code matches no branch, so unknown key
                    ' codes are dropped silently.
                    iParamIndex += 2
                ElseIf bValue = &H40 Then
                    'Ringer off
                    objToProcess.Messages.Add(New AvayaMessageRingerOffClass)
                    ' Opcodes 0x40, 0x4C, 0x4B, 0x84 and 0x89 take no operand; 0x4C is consumed
                    ' without adding any message.
                    iParamIndex += 1
                ElseIf bValue = &H4C Then
                    'Lamp Off
                    iParamIndex += 1
                ElseIf bValue = &H4B Then
                    'Ringer on
                    objToProcess.Messages.Add(New AvayaMessageRingerOnClass)
                    iParamIndex += 1
                ElseIf bValue = &H80 Then
                    'On Hook Alert Status Change
                    Dim iCode As Byte = bNonStandardParameterPayload(iParamIndex + 1)
                    ' Only codes 1 and 2 produce a hook state; any other code is skipped along
                    ' with the opcode.
                    If iCode = 1 Then
                        objToProcess.Messages.Add(New AvayaMessageHookStateClass(AvayaMessageHookStateClass.eState.On))
                    ElseIf iCode = 2 Then
                        objToProcess.Messages.Add(New AvayaMessageHookStateClass(AvayaMessageHookStateClass.eState.Off))
                    End If
                    iParamIndex += 2
                ElseIf bValue = &H84 Then
                    'Immediate Disconnect
                    objToProcess.Messages.Add(New AvayaMessageDisconnectClass)
                    iParamIndex += 1
                ElseIf bValue = &H89 Then
                    'Off Hook Alert
                    objToProcess.Messages.Add(New AvayaMessageOffHookAlertClass)
                    iParamIndex += 1
                ElseIf bValue >= &HA0 AndAlso bValue <= &HAF Then
                    'Update lamp
                    Dim iSkip As Integer = bNonStandardParameterPayload(iParamIndex) And 15
                    ' Opcodes 0xA0 to 0xAF carry their parameter length in the low nibble. For
                    ' example, 0xA3 means the next three bytes form the parameter, so the index
                    ' then moves by four. A low nibble of 0 gives an empty array, and reading its
                    ' first byte below throws, so the decode returns Nothing.
                    Dim bNSParam(iSkip - 1) As Byte
                    ' Array.Copy throws if the payload ends before the declared length, which also
                    ' makes the decode return Nothing.
                    Array.Copy(bNonStandardParameterPayload, iParamIndex + 1, bNSParam, 0, iSkip)
                    If bNSParam.Length = 1 Then
                        ' The two log branches differ only in the table strings chosen for one
                        ' byte versus several.
                        hLog.LogDebug(StringTable.LazyString1555() & bNSParam.Length.ToString(StringTable.GetString1294()) & StringTable.GetString1397() & ToBytesString(bNSParam) & StringTable.GetString1398() & PrintableText(bNSParam, "?"c) & StringTable.GetString1399())
                    Else
                        hLog.LogDebug(StringTable.LazyString1556() & bNSParam.Length.ToString(StringTable.GetString1294()) & StringTable.GetString1400() & ToBytesString(bNSParam) & StringTable.GetString1398() & PrintableText(bNSParam, "?"c) & StringTable.GetString1399())
                    End If
                    'Control Language Code
                    Select Case (bNSParam(0))
                        ' The first parameter byte is a control code. Codes 0xE3 and 0xE7 carry
                        ' screen bytes after it; for example, E3 41 42 gives a two-byte body.
                        Case &HE3, &HE7
                            'Screen update
                            Dim iSkip3 As Integer = bNSParam.Length - 1
                            Dim bScreen(iSkip3 - 1) As Byte
                            Array.Copy(bNSParam, 1, bScreen, 0, iSkip3)
                            Dim Avaya As New AvayaMessageScreenUpdateClass
                            Avaya.Body = bScreen
                            objToProcess.Messages.Add(Avaya)
                        ' Codes 0x80 and 0x83 only record that a lamp update happened, and their
                        ' data is not kept. Any other control code adds nothing, though its bytes
                        ' are still skipped.
                        Case &H80, &H83
                            'LED state
                            objToProcess.Messages.Add(New AvayaMessageLampUpdateClass)
                    End Select
                    ' Moves past the opcode byte and its iSkip parameter bytes.
                    iParamIndex += iSkip + 1
                ElseIf bValue = &HBF Then
                    'Non standard parameter
                    Dim iSkip As Integer = bNonStandardParameterPayload(iParamIndex + 1) - 1
                    ' Opcode 0xBF uses an explicit length byte that counts itself. For example, BF
                    ' 04 E3 41 42 gives iSkip 3, copies E3 41 42 starting two bytes after the
                    ' opcode, and advances five bytes. A length byte of 1 leaves an empty
                    ' parameter, so the control-code read throws.
                    Dim bNSParam(iSkip - 1) As Byte
                    Array.Copy(bNonStandardParameterPayload, iParamIndex + 2, bNSParam, 0, iSkip)
                    If bNSParam.Length = 1 Then
                        hLog.LogDebug(StringTable.LazyString1557() & bNSParam.Length.ToString(StringTable.GetString1294()) & StringTable.GetString1397() & ToBytesString(bNSParam) & StringTable.GetString1398() & PrintableText(bNSParam, "?"c) & StringTable.GetString1399())
                    Else
                        hLog.LogDebug(StringTable.LazyString1558() & bNSParam.Length.ToString(StringTable.GetString1294()) & StringTable.GetString1400() & ToBytesString(bNSParam) & StringTable.GetString1398() & PrintableText(bNSParam, "?"c) & StringTable.GetString1399())
                    End If
                    'Control Language Code
                    Select Case (bNSParam(0))
                        ' Only screen updates are recognised for this opcode; the lamp control
                        ' codes add nothing here.
                        Case &HE3, &HE7
                            'Screen update
                            Dim iSkip3 As Integer = bNSParam.Length - 1
                            Dim bScreen(iSkip3 - 1) As Byte
                            Array.Copy(bNSParam, 1, bScreen, 0, iSkip3)
                            Dim Avaya As New AvayaMessageScreenUpdateClass
                            Avaya.Body = bScreen
                            objToProcess.Messages.Add(Avaya)
                    End Select
                    ' Skips the opcode, the length byte and the iSkip parameter bytes.
                    iParamIndex += (iSkip + 2)
                Else
                    ' An unknown opcode discards everything parsed so far, because the rest of the
                    ' stream cannot be framed.
                    Return Nothing
                End If
            End While
            ' An empty container is returned without logging. Callers must tell it apart from
            ' Nothing, which means the payload was rejected.
            If objToProcess.Messages.Count = 0 Then Return objToProcess  'Return what ever is in it
            hLog.LogDebug(StringTable.LazyString1559() & objToProcess.ToString & StringTable.CachedString59())
            Return objToProcess
        Catch ex As Exception
            ' Exceptions are logged with their stack trace and swallowed, so callers only ever see
            ' Nothing.
            hLog.LogNormal(StringTable.LazyString1560() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        End Try
    End Function
End Module
