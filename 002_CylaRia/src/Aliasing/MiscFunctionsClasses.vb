Option Strict Off
Option Explicit On

Imports CylaRia
Imports System.Xml
Imports System.Threading
Imports App.Text

Namespace Global.Aliasing
Module Decoder
    ''' <summary>
    ''' Shared store of text buffers for the whole module, keyed by string. BinaryResult.Decode
    ''' creates and adds a buffer the first time it sees a bufferKey, and later messages with that
    ''' key keep drawing on the same rows. Parse reads this store by sessionKey to attach a buffer
    ''' to an SdpResult.
    ''' </summary>
    Public Buffers As New Dictionary(Of String, TextBuffer)()

    Public Class DefaultContext
    End Class

    ''' <summary>
    ''' Tree built by ParseTree. Each node stores a full path made of its ancestors' tags, and the
    ''' root keeps an index from each path to every node carrying it. Lookups therefore take full
    ''' paths rather than names relative to a node. Siblings, or cousins, with the same tag chain
    ''' share one index entry.
    ''' </summary>
    Private Class TreeNode
        Public Tag As String
        Public Value As String
        Public Path As String
        Public Children As New List(Of TreeNode)
        Public Parent As TreeNode
        Public Root As TreeNode
        Public Index As Dictionary(Of String, List(Of TreeNode))

        ''' <summary>
        ''' Root constructor. Only the root gets an Index and has Root pointing to itself. Child
        ''' nodes leave Index as Nothing, so every index access must go through Root.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Tag = Nothing
            Value = Nothing
            Parent = Nothing

            Root = Me
            Index = New Dictionary(Of String, List(Of TreeNode))
        End Sub

        ''' <summary>
        ''' Builds the child's path from its parent's path. The root's Path is never assigned, so a
        ''' first-level child starts from StringTable.CachedString367 instead of the separator.
        ''' Deeper children append StringTable.GetString1394 and then their own tag. For a tree root
        ''' → "a" → "b", the path of "b" is path("a") &amp; GetString1394 &amp; "b". Because Root is
        ''' copied from the parent, parentNode must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal tagName As String, ByVal nodeValue As String, ByVal parentNode As TreeNode)
            MyBase.New()
            Tag = tagName
            Value = nodeValue
            Parent = parentNode
            Root = parentNode.Root
            If String.IsNullOrEmpty(Parent.Path) Then
                Path = StringTable.CachedString367
            Else
                Path = Parent.Path & StringTable.GetString1394
            End If
            Path &= tagName
            Index = Nothing
        End Sub

        ''' <summary>
        ''' Registers the new node in the root index before linking it into Children. A repeated
        ''' path is appended to the existing list in insertion order, so GetAll returns duplicates
        ''' in document order.
        ''' </summary>
        Public Function AddChild(ByVal tagName As String, ByVal nodeValue As String) As TreeNode
            Dim child As New TreeNode(tagName, nodeValue, Me)

            If Root.Index.ContainsKey(child.Path) Then
                Root.Index(child.Path).Add(child)
            Else
                Dim nodes As New List(Of TreeNode)
                nodes.Add(child)
                Root.Index.Add(child.Path, nodes)
            End If

            Children.Add(child)
            Return child
        End Function

        ''' <summary>
        ''' The key is a full path. Returns Nothing when no node has that path. It throws when two
        ''' or more nodes share the path, because then the value is ambiguous. An index entry always
        ''' starts with one node, so a count of zero cannot occur.
        ''' </summary>
        Public Function GetValue(ByVal key As String) As String
            If Not Root.Index.ContainsKey(key) Then
                Return Nothing
            End If

            Dim nodes As List(Of TreeNode) = Root.Index(key)
            If nodes.Count <> 1 Then
                Throw New Exception(StringTable.GetString3445 + key + StringTable.CachedString498)
            End If

            Return nodes(0).Value
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty array, when the path is absent, so callers test with Is
        ''' Nothing. The array is a fresh copy of the index list.
        ''' </summary>
        Public Function GetAll(ByVal key As String) As TreeNode()
            If Not Root.Index.ContainsKey(key) Then
                Return Nothing
            End If
            Return Root.Index(key).ToArray
        End Function

        ''' <summary>
        ''' Same contract as GetValue, but it returns the node itself so callers can go on to its
        ''' path or children.
        ''' </summary>
        Public Function GetSingle(ByVal key As String) As TreeNode
            Dim nodes() As TreeNode = GetAll(key)
            If nodes Is Nothing Then
                Return Nothing
            End If
            If nodes.Length <> 1 Then
                Throw New Exception(StringTable.GetString3446 + key + StringTable.CachedString498)
            End If
            Return nodes(0)
        End Function

        ''' <summary>
        ''' Renders this node indented by depth spaces, followed by every descendant indented one
        ''' more step. For example, a grandchild rendered from the root at depth 0 gets two leading
        ''' spaces.
        ''' </summary>
        Public Function Render(Optional ByVal depth As Integer = 0) As String
            Dim result As String = New String(" ", depth)

            result &= Tag & StringTable.GetString3447 & Value & StringTable.GetString3448

            For Each child As TreeNode In Children
                result &= child.Render(depth + 1)
            Next

            Return result
        End Function
    End Class

    ''' <summary>
    ''' Screen-like grid of rows that is addressed by Row and Column. A value of -1 in either means
    ''' no cursor has been set yet, and writes are ignored until BinaryResult.Decode sets them.
    ''' </summary>
    Public Class TextBuffer
        Public Lines As New List(Of String)
        Public Column As Integer = -1
        Public Row As Integer = -1


        ''' <summary>
        ''' Overwrites text at the cursor, extending the line if needed, and then moves Column past
        ''' what was written. Example: the line is "abcdef", Column is 2 and text is "XY".
        ''' PadRight(4) leaves the line unchanged, Remove(2,2) gives "abef", Insert gives "abXYef",
        ''' and Column becomes 4.
        ''' </summary>
        Public Sub Write(ByVal text As String)
            If Row = -1 OrElse
               Column = -1 Then
                Exit Sub
            End If

            ' Grows the list with 80-space lines up to and including Row. With Count 0 and Row 2
            ' it adds three lines. When Row is already present the loop does not run.
            For lineIndex As Integer = Lines.Count To Row
                Lines.Add(New String(" ", 80))
            Next lineIndex

            Lines(Row) = Lines(Row).PadRight(Column + text.Length).Remove(Column, text.Length).Insert(Column, text)
            Column += text.Length
        End Sub

        ''' <summary>
        ''' Needs only Row. Column is left untouched, so a later Write resumes at the old column on
        ''' the blanked line.
        ''' </summary>
        Public Sub ClearLine()
            If Row = -1 Then
                Exit Sub
            End If

            For lineIndex As Integer = Lines.Count To Row
                Lines.Add(New String(" ", 80))
            Next lineIndex

            Lines(Row) = New String(" ", 80)
        End Sub

        ''' <summary>
        ''' Logs every row prefixed with its index, including the padding rows created by Write.
        ''' </summary>
        Public Sub Dump()
            For I As Integer = 0 To Lines.Count - 1
                Main.hLog.LogNormal(I & StringTable.CachedString298 & Lines(I))
            Next
        End Sub

        ''' <summary>
        ''' Takes the characters strictly between startColumn and endColumn, appends fillChar, and
        ''' puts the result back in place of the range from startColumn up to endColumn. The line
        ''' length stays the same. Example: the line is "abcdefgh", with start 2, end 5 and fill
        ''' '*'. Substring(3,2) gives "de", the segment becomes "de*", Remove(2,3) gives "abfgh",
        ''' and the result is "abde*fgh". Both columns must lie within the current line, or
        ''' Substring and Remove throw.
        ''' </summary>
        Friend Sub ReplaceBetween(ByVal startColumn As Integer, ByVal endColumn As Integer, ByVal fillChar As Char)
            If Row = -1 OrElse
               endColumn <= startColumn Then
                Exit Sub
            End If

            For lineIndex As Integer = Lines.Count To Row
                Lines.Add(New String(" ", 80))
            Next lineIndex

            Dim segment As String = Lines(Row).Substring(startColumn + 1, endColumn - startColumn - 1)
            segment &= CStr(fillChar)

            Lines(Row) = Lines(Row).Remove(startColumn, (endColumn - startColumn)).Insert(startColumn, segment)
        End Sub
    End Class

    ''' <summary>
    ''' Turns one raw message into a ParseResultBase subclass stored in Result. Result is not
    ''' cleared at the start of Parse, so a reused parser keeps its previous Result when a message
    ''' matches no branch.
    ''' </summary>
    Public Class MessageParser
        Public Result As ParseResultBase

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Validates a fixed header, then decodes the rest as ASCII and parses the text after a
        ''' marker into a TreeNode tree. The first branch that applies is chosen: a binary hex field
        ''' goes to BinaryResult, and a text hex field goes to TextResult. Otherwise the SDP and
        ''' info branches both run, and if both match the info result overwrites the SDP one.
        ''' Returns False for a rejected header or a failed binary or text decode. Returns True
        ''' otherwise, even when no branch set Result.
        ''' </summary>
        Public Function Parse(ByVal data() As Byte, _
                              ByVal sessionKey As String, _
                              ByVal bufferKey As String) As Boolean
            Dim position As Integer = 0

            Try

                If data Is Nothing OrElse _
                   data.Length < 8 Then
                    Return False
                End If

                If Not CylaRia.RecordingUtilitiesModule.ArrayBeginsWith(data, StringTable.GetString3449) Then
                    Return False
                End If

                ' Offset 6 is checked regardless of the prefix length. The length check of 8 above
                ' guarantees that offsets 6 and 7 exist.
                position = 6

                If data(position) <> 47 Then
                    Main.hLog.LogDebug(StringTable.GetString3450)
                    Return False
                End If
                position += 1

                Dim typeCode As String = Chr(data(position))
                If typeCode <> StringTable.CachedString1000 Then
                    Main.hLog.LogDebug(StringTable.GetString3451 & typeCode & StringTable.CachedString498)
                    Return False
                End If
                position += 1

                ' From here position is reused as a character index into payloadText, no longer a
                ' byte offset.
                Dim payloadText As String = Text.ASCIIEncoding.ASCII.GetString(data, position, data.Length - position)
                position = payloadText.IndexOf(StringTable.CachedString593)

                If position < 0 Then
                    Return False
                End If

                Dim bodyText As String = payloadText.Substring(position + 1)
                Dim root As New TreeNode
                ParseTree(bodyText, root)

                ' The hex string has StringTable.CachedString89 removed, then each pair of digits
                ' becomes one byte. For example, four digits give binaryCount 2 and two decoded
                ' bytes. The array is declared with upper bound binaryCount, so it holds one extra
                ' trailing byte left at zero. A decode that reports no change returns False
                ' instead of falling through to the later branches.
                Dim binaryHex As String = root.GetValue(StringTable.GetString3452)

                If binaryHex IsNot Nothing Then
                    binaryHex = binaryHex.Replace(StringTable.CachedString89, StringTable.CachedString367)
                    Dim binaryCount As Integer = Convert.ToInt32(binaryHex.Length / 2.0)
                    Dim buffer As Byte() = New Byte(binaryCount) {}
                    Dim binaryHexIndex As Integer = 0

                    Dim lastBinaryIndex As Integer = binaryCount - 1
                    For binaryIndex As Integer = 0 To lastBinaryIndex
                        buffer(binaryIndex) = Convert.ToByte(Convert.ToInt32(binaryHex.Substring(binaryHexIndex, 2), &H10))
                        binaryHexIndex += 2

                    Next
                    Dim binaryMessage As New BinaryResult
                    If binaryMessage.Decode(buffer, bufferKey) Then
                        Me.Result = binaryMessage
                        Return True
                    Else
                        Return False
                    End If

                End If

                ' Same hex-to-byte conversion as the binary branch, including the extra zero byte
                ' at the end. Reached only when the binary field is absent.
                Dim textHex As String = root.GetValue(StringTable.GetString3453)

                If textHex IsNot Nothing Then
                    textHex = textHex.Replace(StringTable.CachedString89, StringTable.CachedString367)
                    Dim textCount As Integer = Convert.ToInt32(textHex.Length / 2.0)
                    Dim buffer2 As Byte() = New Byte(textCount) {}
                    Dim textHexIndex As Integer = 0

                    Dim lastTextIndex As Integer = textCount - 1
                    For textIndex As Integer = 0 To lastTextIndex
                        buffer2(textIndex) = Convert.ToByte(Convert.ToInt32(textHex.Substring(textHexIndex, 2), &H10))
                        textHexIndex += 2

                    Next

                    Dim textMessage As New TextResult
                    If textMessage.Decode(buffer2, bufferKey) Then
                        Me.Result = textMessage
                        Return True
                    Else
                        Return False
                    End If
                End If

                Dim sdpText As String

                Dim sdpNodes As TreeNode()
                ' A candidate qualifies only if its value differs from GetString3455 and starts
                ' with GetString3456. Finding a second qualifying node throws, so at most one is
                ' ever used.
                sdpNodes = root.GetAll(StringTable.GetString3454)

                If (Not (sdpNodes) Is Nothing) Then
                    Dim sdpNode As TreeNode = Nothing
                    Dim sdpCandidates() As TreeNode = sdpNodes
                    Dim candidateIndex As Integer = 0
                    Dim candidateCount As Integer = sdpCandidates.Length
                    Do While (candidateIndex < candidateCount)
                        Dim candidate As TreeNode = sdpCandidates(candidateIndex)
                        If ((candidate.Value <> StringTable.GetString3455) AndAlso candidate.Value.StartsWith(StringTable.GetString3456)) Then
                            If (Not (sdpNode) Is Nothing) Then
                                Throw New Exception(StringTable.GetString3457)
                            End If
                            sdpNode = candidate
                        End If
                        candidateIndex += 1

                    Loop
                    If (Not (sdpNode) Is Nothing) Then
                        Dim sdpMessage As New SdpResult
                        ' GetSingle searches the root index by full path, so these paths are built
                        ' from the chosen node's own path. A missing offer or answer simply leaves
                        ' that description as Nothing.
                        Dim offerNode As TreeNode = sdpNode.GetSingle((sdpNode.Path & StringTable.GetString3458))
                        Dim answerNode As TreeNode = sdpNode.GetSingle((sdpNode.Path & StringTable.GetString3459))

                        If (Not (offerNode) Is Nothing) Then
                            sdpText = offerNode.GetValue((offerNode.Path & StringTable.GetString3460))
                            sdpMessage.OfferDescription = CylaRia.SIPSessionDescriptionClass.Parse(sdpText)
                        End If
                        If (Not (answerNode) Is Nothing) Then
                            sdpText = answerNode.GetValue((answerNode.Path & StringTable.GetString3460))
                            sdpMessage.AnswerDescription = CylaRia.SIPSessionDescriptionClass.Parse(sdpText)
                        End If

                        ' TryGetValue writes straight into the Buffer field. A missing entry
                        ' leaves it as Nothing and is only logged. This lookup uses sessionKey,
                        ' while BinaryResult.Decode stores buffers under bufferKey.
                        If (Not (Buffers.TryGetValue(sessionKey, sdpMessage.Buffer))) Then
                            Main.hLog.LogNormal((StringTable.GetString3461 & sessionKey))
                        End If
                        Me.Result = sdpMessage
                    End If
                End If

                ' Selects a node with the same value rules as the SDP branch, including throwing
                ' on a second match. Because it runs after the SDP branch, it replaces an
                ' SdpResult already set from the same message.
                Dim infoNodes As TreeNode() = root.GetAll(StringTable.GetString3462)
                If (Not (infoNodes) Is Nothing) Then
                    Dim infoSource As TreeNode = Nothing

                    For Each infoCandidate As TreeNode In infoNodes
                        If ((infoCandidate.Value <> StringTable.GetString3455) AndAlso infoCandidate.Value.StartsWith(StringTable.GetString3456)) Then
                            If (Not (infoSource) Is Nothing) Then
                                Throw New Exception(StringTable.GetString3457)
                            End If
                            infoSource = infoCandidate
                        End If
                    Next
                    If (Not (infoSource) Is Nothing) Then
                        Dim infoMessage As New InfoResult
                        ' The other terminations' children share these paths, so only this node's own children are searched.
                        Dim infoNode As TreeNode = infoSource.Children.Find(Function(c) c.Path = infoSource.Path & StringTable.GetString3463)
                        If infoNode IsNot Nothing Then
                            ' The null-conditional access yields Nothing for a missing child, and
                            ' concatenation with & treats that as an empty string, so the log line
                            ' never throws on absent children.
                            Main.hLog.LogDebug((StringTable.GetString3464 & infoNode.Children.Find(Function(c) c.Path = infoNode.Path & StringTable.GetString3465)?.Value & StringTable.GetString3466 & infoNode.Children.Find(Function(c) c.Path = infoNode.Path & StringTable.GetString3467)?.Value))
                        End If
                        ' InfoResult carries no fields. The values found above are only logged.
                        Me.Result = infoMessage
                    End If
                End If

                ' Reached only when no hex field was present.
                Return True
            Catch ex As Exception
                ' Logs the message and stack trace, then rethrows so the caller still sees errors
                ' such as duplicate-path or malformed-hex exceptions.
                Main.hLog.LogNormal(StringTable.GetString3468 & ex.Message & StringTable.CachedString59 & ex.StackTrace)
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Recursive parser for a comma-separated list of entries at one nesting level. Each entry
        ''' is a name ended by one of three delimiters. After CachedString698 the value is empty,
        ''' optionally followed at once by CachedString778, which opens children. After
        ''' CachedString778 alone, children are opened. After LazyString1619, a value is read up to
        ''' CachedString97 or CachedString778. A child block is matched by counting literal braces
        ''' and parsed recursively into the new node.
        ''' </summary>
        Private Sub ParseTree(ByVal source As String, ByVal parentNode As TreeNode)
            ' Normalises GetString3469 into LazyString1619, so both forms act as the name/value
            ' separator below.
            source = source.Replace(StringTable.GetString3469, StringTable.LazyString1619)

            Dim position As Integer = 0

            Do
                Dim name As String = StringTable.CachedString367
                Dim nodeValue As String = StringTable.CachedString367
                Dim hasChildren As Boolean = False

                ' If no delimiter is found, the For loop leaves position at source.Length, and the
                ' check below treats the whole remainder as a name with an empty value.
                For position = position To source.Length - 1
                    If source(position) = StringTable.LazyString1619 OrElse _
                       source(position) = StringTable.CachedString698 OrElse _
                       source(position) = StringTable.CachedString778 Then
                        Exit For
                    Else
                        name &= source(position)
                    End If
                Next

                If position >= source.Length Then
                    nodeValue = StringTable.CachedString367
                Else
                    If source(position) = StringTable.CachedString698 Then
                        nodeValue = StringTable.CachedString367
                        If source(position + 1) = StringTable.CachedString778 Then
                            hasChildren = True
                            position += 1
                        End If
                    ElseIf source(position) = StringTable.CachedString778 Then
                        hasChildren = True
                        nodeValue = StringTable.CachedString367
                    ElseIf source(position) = StringTable.LazyString1619 Then
                        position += 1

                        ' The loop stops on the terminator or on the child opener without
                        ' consuming it, so position still points at it for the comma test or the
                        ' block scan.
                        For position = position To source.Length - 1
                            If source(position) = StringTable.CachedString97 Then
                                Exit For
                            ElseIf source(position) = StringTable.CachedString778 Then
                                hasChildren = True
                                Exit For
                            Else
                                nodeValue &= source(position)
                            End If
                        Next
                    End If
                End If

                Dim child As TreeNode = parentNode.AddChild(name, nodeValue.Trim)

                ' In every path that sets hasChildren, position rests on the child-opening
                ' character. Depth counting starts there, so that character counts as the first
                ' '{', and the scan stops at the brace that balances it.
                If hasChildren Then
                    Dim depth As Integer = 0
                    Dim closeIndex As Integer = -1

                    Dim scanStart As Integer = position
                    Dim lastScanIndex As Integer = source.Length - 1
                    Dim scanIndex As Integer = scanStart
                    Do While (scanIndex <= lastScanIndex)
                        If (source.Chars(scanIndex) = "{"c) Then
                            depth += 1
                        End If
                        If (source.Chars(scanIndex) = "}"c) Then
                            depth -= 1
                            If (depth = 0) Then
                                closeIndex = scanIndex
                                Exit Do
                            End If
                        End If
                        scanIndex += 1

                    Loop
                    ' Takes the text strictly inside the matched pair. For example, with the
                    ' opener at 4 and its match at 11, inner is the six characters at 5 to 10.
                    Dim inner As String = source.Substring((position + 1), ((closeIndex - position) - 1))
                    inner = inner.Trim
                    ParseTree(inner, child)
                    Dim resumeIndex As Integer = (closeIndex + 1)
                    Dim lastIndex As Integer = (source.Length - 1)

                    ' Skips whitespace after the closing brace. If only whitespace remains,
                    ' position ends at source.Length and the comma test below stops the loop.
                    For position = resumeIndex To lastIndex
                        If Not (Char.IsWhiteSpace(source.Chars(position))) Then
                            Exit For
                        End If
                    Next
                End If

                ' Only a comma continues to a sibling entry, after skipping the whitespace that
                ' follows it. Any other character ends this level, and the rest of the text is
                ' ignored.
                If position <= source.Length - 1 AndAlso _
                      source.Chars(position) = ","c Then

                    position += 1
                    While position < source.Length AndAlso _
                          Char.IsWhiteSpace(source.Chars(position))
                        position += 1
                    End While

                Else
                    Exit Do
                End If
            Loop

        End Sub

        ''' <summary>
        ''' Returns a fixed label joined with details. Any failure is logged and rethrown.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim details As String = String.Empty

            Try

                Return (StringTable.GetString3470 & details)

            Catch ex As Exception
                Main.hLog.LogNormal(StringTable.GetString3471 & ex.Message & StringTable.CachedString59)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Common type for Result, so any of the four result classes below can be stored there.
        ''' </summary>
        Public Class ParseResultBase

        End Class

        ''' <summary>
        ''' Result of the SDP branch. Buffer comes from the module's Buffers store and may be
        ''' Nothing.
        ''' </summary>
        Public Class SdpResult
            Inherits ParseResultBase
            Public OfferDescription As SIPSessionDescriptionClass
            Public AnswerDescription As SIPSessionDescriptionClass
            Public Buffer As TextBuffer
        End Class

        Public Class InfoResult
            Inherits ParseResultBase
        End Class

        Public Class BinaryResult
            Inherits ParseResultBase
            Public Buffer As TextBuffer
            ''' <summary>
            ''' Interprets the bytes as opcodes, each followed by fixed-length or length-prefixed
            ''' operands. Cursor opcodes move the shared TextBuffer for bufferKey, and text opcodes
            ''' write into it. The loop stops before the last byte, and any unlisted opcode throws
            ''' with its hex value. Buffer is set and True is returned only when some opcode changed
            ''' the buffer. changed is set even when the buffer ignored a write because no cursor
            ''' had been set.
            ''' </summary>
            Public Function Decode(ByVal data() As Byte, ByVal bufferKey As String) As Boolean
                Dim target As TextBuffer = Nothing

                If Not Buffers.TryGetValue(bufferKey, target) Then
                    target = New TextBuffer
                    Buffers.Add(bufferKey, target)
                End If

                Dim changed As Boolean = False
                Dim position As Integer = 0

                Do While position < data.Length - 1
                    Select Case data(position)
                        ' Single-byte codes with no operand are skipped.
                        Case &H0, &HAA, &HCC, &HFF
                            position += 1
                        ' Codes followed by one operand byte are skipped as two bytes.
                        Case &H81, &H82, &H83, &H87, _
                             &H8C, &H8D, &H8E, &HA0, _
                             &HA1, &HA4, &HA5, &HA6, _
                             &HA7, &HDA, &HDC, &HE5, _
                             &HE6
                            position += 2
                        ' The byte after the opcode chooses how many more bytes to skip, and the
                        ' final +1 steps past that selector. With selector 6 the next opcode is
                        ' read 8 bytes after this one: the opcode, the selector and six more.
                        Case &HD8
                            position += 1
                            Select Case CInt(data(position))
                                Case 6
                                    position += 6
                                Case 3, 5
                                    position += 3
                                Case 4
                                    position += 4
                                Case 10
                                    position += 10
                                Case Else
                                    Throw New Exception(StringTable.GetString3800 & Hex(data(position)))
                            End Select
                            position += 1
                        Case &HDB
                            position += 10
                        ' The next byte is a length n. Skipping n + 1 passes over the length byte
                        ' and the data. With n = 4, the next opcode sits six bytes after the
                        ' opcode.
                        Case &HAD
                            position += 1
                            position += data(position) + 1
                        ' The next byte is the row, and the column resets to 0. Text bytes are
                        ' gathered until one whose high nibble is C, which marks the next opcode
                        ' and is left for the main loop. Example: CA 03, then two text bytes, then
                        ' C6 writes those two characters at row 3, column 0, and decoding resumes
                        ' at the C6.
                        Case &HCA
                            position += 1
                            target.Column = 0
                            target.Row = CInt(data(position))
                            position += 1
                            Dim lineText As String = StringTable.CachedString367
                            While position < data.Length - 1
                                If data(position) >> 4 = &HC Then Exit While
                                lineText &= Chr(data(position))
                                position += 1
                            End While
                            target.Write(lineText)
                            changed = True

                        Case &HC6
                            position += 1

                            target.Row = CInt(data(position))
                            position += 1
                        Case &HC7
                            position += 1
                            ' Operand values &H17 and &H18 are consumed but leave Column
                            ' unchanged.
                            If data(position) <> &H17 AndAlso _
                               data(position) <> &H18 Then

                                target.Column = CInt(data(position))
                            End If
                            position += 1
                        Case &HC0
                            position += 1
                            ' Operand &H19 blanks the current row. Any other value is a start
                            ' column that may be followed by a fill char (&HC2, then the char) and
                            ' an end column (&HC0, then the column). ReplaceBetween runs only when
                            ' the full sequence is present, with at least two bytes left before
                            ' each read. An incomplete sequence drops what was read, and the next
                            ' byte is decoded as an opcode.
                            If data(position) = &H19 Then
                                target.ClearLine()
                                changed = True
                                position += 1
                            Else
                                Dim startColumn As Integer = CInt(data(position))
                                position += 1
                                If position + 1 < data.Length - 1 AndAlso _
                                   data(position) = &HC2 Then

                                    position += 1
                                    Dim fillChar As Char = Chr(data(position))
                                    position += 1
                                    If position + 1 < data.Length - 1 AndAlso _
                                       data(position) = &HC0 Then

                                        position += 1
                                        Dim endColumn As Integer = CInt(data(position))
                                        position += 1
                                        target.ReplaceBetween(startColumn, endColumn, fillChar)
                                        changed = True
                                    End If

                                End If
                            End If

                        ' Length-prefixed text written at the current cursor. Write advances
                        ' Column, and position skips past exactly textLength bytes.
                        Case &HC9
                            position += 1
                            Dim textLength As Integer = CInt(data(position))

                            position += 1
                            Dim segment As String = Text.ASCIIEncoding.ASCII.GetString(data, position, textLength)
                            target.Write(segment)
                            changed = True
                            position += textLength

                        Case Else
                            Throw New Exception(StringTable.GetString3801 & Hex(data(position)))
                    End Select

                Loop

                If changed Then
                    Buffer = target
                End If

                Return changed
            End Function
        End Class

        Public Class TextResult
            Inherits ParseResultBase
            Public Text As String = StringTable.CachedString367
            ''' <summary>
            ''' Scans every byte except the last for 12 recognised codes, each setting Text to a
            ''' fixed string. A later match overwrites an earlier one, so the last recognised byte
            ''' wins. The return value reflects whether Text ends up non-empty.
            ''' </summary>
            Public Function Decode(ByVal data() As Byte, _
            ByVal bufferKey As String) As Boolean
                Dim found As Boolean = False

                For position As Integer = 0 To data.Length - 2
                    Select Case data(position)
                        Case &H18
                            Me.Text = StringTable.CachedString1000
                        Case &H20
                            Me.Text = StringTable.CachedString309
                        Case &H28
                            Me.Text = StringTable.CachedString310
                        Case &H19
                            Me.Text = StringTable.CachedString307
                        Case &H21
                            Me.Text = StringTable.CachedString1001
                        Case &H29
                            Me.Text = StringTable.CachedString1002
                        Case &H1A
                            Me.Text = StringTable.CachedString1003
                        Case &H22
                            Me.Text = StringTable.CachedString306
                        Case &H2A
                            Me.Text = StringTable.CachedString311
                        Case &H1B
                            Me.Text = StringTable.CachedString733
                        Case &H23
                            Me.Text = StringTable.CachedString80
                        Case &H2B
                            Me.Text = StringTable.CachedString734
                    End Select
                Next

                If Me.Text.Length > 0 Then
                    found = True
                End If

                Return found
            End Function
        End Class

    End Class
End Module
End Namespace

''' <summary>
''' Background watcher that counts running processes with a configured name about every ten seconds.
''' When the count drops from nonzero to zero it logs this and sets ReconfigureRequested on
''' Main.oReconfigureMonitor.
''' </summary>
Public Class WiresharkMonitorClass

    Private hThread As Thread = Nothing
    Public bRequestStop As Boolean = False

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Calling Stop first waits for any earlier thread to finish, so this instance runs at most one
    ''' watcher thread at a time.
    ''' </summary>
    Public Sub Start()
        Try
            [Stop]()
            bRequestStop = False
            hThread = New Thread(AddressOf Run)
            hThread.Name = StringTable.LazyString1534
            hThread.Start()
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.LazyString1535 & ex.Message & StringTable.CachedString58 & ex.StackTrace & StringTable.CachedString59)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Sets the stop flag, then polls the thread state every 10 ms until it is Stopped. Run checks
    ''' the flag every 100 ms, so stopping takes roughly that long plus one process query. Errors
    ''' while waiting are ignored.
    ''' </summary>
    Public Sub [Stop]()
        Try

            If hThread Is Nothing Then Exit Sub

            bRequestStop = True

            Try
                While (hThread.ThreadState <> System.Threading.ThreadState.Stopped)
                    Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            hThread = Nothing
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.LazyString1536 & ex.Message & StringTable.CachedString58 & ex.StackTrace & StringTable.CachedString59)
            Throw
        End Try
    End Sub

    Public Sub [Run]()
        Dim nLastWiresharkProcessCount As Integer = 0

        Try

            Main.hLog.LogDebug(StringTable.LazyString1538)

            ' The last count is updated only on the zero/nonzero transitions. For polls of 0, 2,
            ' 3, 0 the code logs at 2, does nothing at 3 because the last count stays 2, and logs
            ' and requests reconfiguration at the final 0.
            While (Not bRequestStop)

                Dim nWiresharkProcessCount As Integer = WiresharkProcessCount(StringTable.LazyString1539)

                If nLastWiresharkProcessCount = 0 AndAlso nWiresharkProcessCount > 0 Then
                    Main.hLog.LogNormal(StringTable.LazyString1540)
                    nLastWiresharkProcessCount = nWiresharkProcessCount

                ElseIf nLastWiresharkProcessCount > 0 AndAlso nWiresharkProcessCount = 0 Then
                    Main.hLog.LogNormal(StringTable.LazyString1541)
                    Main.oReconfigureMonitor.ReconfigureRequested = True
                    nLastWiresharkProcessCount = nWiresharkProcessCount
                End If

                ' Waits 100 × 100 ms, about 10 seconds, between polls, in slices so a stop request
                ' is seen within about 100 ms.
                For I As Integer = 1 To 100
                    If bRequestStop Then Exit For
                    Thread.Sleep(100)
                Next

            End While

            Main.hLog.LogDebug(StringTable.LazyString1542)

        Catch ex As Exception
            ' Any exception ends Run after logging, and nothing in this class starts it again.
            Main.hLog.LogNormal((StringTable.LazyString1543 & ex.Message & StringTable.CachedString58 & ex.StackTrace & StringTable.CachedString59))
        End Try
    End Sub
    ''' <summary>
    ''' Process.GetProcessesByName matches the name without its extension, and the array length is
    ''' the number of matching processes.
    ''' </summary>
    Private Shared Function WiresharkProcessCount(ByVal csProcessName As String) As Integer
        Dim ox As Process() = Process.GetProcessesByName(csProcessName)
        Return ox.Length
    End Function

End Class

Public Class CiscoCallManagerXMLDocument
    ''' <summary>
    ''' Holds three strings taken from an XML post. Parse either returns a fully filled instance or
    ''' Nothing.
    ''' </summary>
    Public Class Presence
        Private sDeviceModel As String
        Private sDeviceID As String
        Private sContactSIPURL As String

        Public Sub New()
            sDeviceModel = String.Empty
            sDeviceID = String.Empty

            sContactSIPURL = String.Empty
        End Sub

        Public Property DeviceModel() As String
            Get
                Return sDeviceModel
            End Get
            Set(ByVal Value As String)
                sDeviceModel = Value
            End Set
        End Property

        Public Property DeviceID() As String
            Get
                Return sDeviceID
            End Get
            Set(ByVal Value As String)
                sDeviceID = Value
            End Set
        End Property

        Public Property ContactSIPURL() As String
            Get
                Return sContactSIPURL
            End Get
            Set(ByVal Value As String)
                sContactSIPURL = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for empty input, XML that fails to load, or a missing required node, so
        ''' callers need only test for Nothing. With namespace processing off, prefixed element
        ''' names are matched literally by the XPath queries below. DTDs are ignored and no resolver
        ''' is set, so external references are not fetched.
        ''' </summary>
        Public Shared Function Parse(ByVal sXML As String) As Presence


            ' Quick check of valid input:
            If sXML Is Nothing OrElse sXML.Length = 0 Then
                Return Nothing
            End If

            Dim doc As New XmlDocument

            'Load xml from supplied string
            Try
                Using readr As New XmlTextReader(New IO.StringReader(sXML))
                    readr.Namespaces = False
                    readr.DtdProcessing = DtdProcessing.Ignore
                    readr.XmlResolver = Nothing

                    doc.Load(readr)
                End Using
            Catch
                ' bad xml
                Return Nothing
            End Try

            ' Need to find these two items to know this is a Presence post
            If doc.SelectSingleNode(StringTable.GetString3472) Is Nothing Then
                Return Nothing
            ElseIf doc.SelectSingleNode(StringTable.GetString3473) Is Nothing Then
                Return Nothing
            End If

            Dim cccxmlpresence As New Presence

            If doc.SelectSingleNode(StringTable.GetString3474) Is Nothing Then
                Return Nothing
            Else
                ' InnerText joins all descendant text of the selected node.
                cccxmlpresence.DeviceModel = doc.SelectSingleNode(StringTable.GetString3474).InnerText
            End If

            If doc.SelectSingleNode(StringTable.GetString3475) Is Nothing Then
                Return Nothing
            Else
                cccxmlpresence.DeviceID = doc.SelectSingleNode(StringTable.GetString3475).InnerText
            End If

            Dim sSipAddressHeader As String
            If doc.SelectSingleNode(StringTable.GetString3476) Is Nothing Then
                Return Nothing
            Else
                sSipAddressHeader = doc.SelectSingleNode(StringTable.GetString3476).InnerText

                ' Only the URI extracted from the address header is stored, not the raw header
                ' text.
                cccxmlpresence.ContactSIPURL = SIPModule.GetURIFromSIPAddressHeader(sSipAddressHeader)
            End If

            Return cccxmlpresence

        End Function
    End Class
End Class


''' <summary>
''' Background worker that repeatedly calls PelvoLioConnection.RecordingNodeTasksRetrieve with a
''' 30-second timeout. After each successful call it sets RequestForceCheck on
''' Main.oRequestProcessMonitor when that monitor exists. After a failure it logs and waits about 30
''' seconds before retrying.
''' </summary>
Public Class ServerRequestDownloadMonitorClass

    Private hThread As Thread = Nothing
    Private bRequestStop As Boolean = False

    Private Property RequestStop() As Boolean
        Get
            Return bRequestStop
        End Get
        Set(ByVal Value As Boolean)
            bRequestStop = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub Start()
        Try

            [Stop]()

            RequestStop = False

            ' Ensures this directory under the application path exists before the worker thread
            ' starts.
            If Not IO.Directory.Exists(Main.gApplicationPath & StringTable.LazyString1525) Then
                IO.Directory.CreateDirectory(Main.gApplicationPath & StringTable.LazyString1525)
            End If

            hThread = New Thread(AddressOf [Run])
            hThread.Name = StringTable.LazyString1526
            hThread.Start()
            ' The priority is set just after Start, so the thread briefly runs at normal priority.
            hThread.Priority = ThreadPriority.Lowest

        Catch ex As Exception
            Main.hRequestLog.LogNormal(StringTable.LazyString1527 & ex.Message & StringTable.CachedString59)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same stop protocol as the process watcher: set the flag, then poll every 10 ms until the
    ''' thread reports Stopped.
    ''' </summary>
    Public Sub [Stop]()
        Try

            If hThread Is Nothing Then Exit Sub

            Main.hRequestLog.LogDebug(StringTable.LazyString1528)

            RequestStop = True

            Try
                While hThread.ThreadState <> System.Threading.ThreadState.Stopped
                    Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            hThread = Nothing

        Catch ex As Exception
            Main.hRequestLog.LogNormal(StringTable.LazyString1529 & ex.Message & StringTable.CachedString59)
            Throw
        End Try
    End Sub

    Public Sub [Run]()

        Try

            Main.hRequestLog.LogDebug(StringTable.LazyString1531)

            ' There is no delay after a successful retrieval, so the loop's pace depends on how
            ' long the retrieval call takes.
            Do While (Not RequestStop)
                Try
                    PelvoLioConnection.RecordingNodeTasksRetrieve(TimeSpan.FromSeconds(30))

                    If Main.oRequestProcessMonitor IsNot Nothing Then

                        Main.oRequestProcessMonitor.RequestForceCheck = True

                    End If

                Catch ex As Exception
                    Main.hRequestLog.LogNormal(StringTable.LazyString1532 & ex.Message & StringTable.CachedString59)

                    ' 300 × 100 ms, about 30 seconds, of back-off after a failure, checking for a
                    ' stop request every 100 ms.
                    For I As Integer = 1 To 300
                        If RequestStop Then Exit For

                        Thread.Sleep(100)
                    Next

                End Try
            Loop

        Catch ex As ThreadAbortException

            Exit Sub

        Catch ex As Exception
            Main.hRequestLog.LogNormal(StringTable.LazyString1532 & ex.Message & StringTable.CachedString58 & ex.StackTrace & StringTable.CachedString59)
            Exit Sub
        Finally
            Main.hRequestLog.LogDebug(StringTable.LazyString1533)
        End Try

    End Sub

End Class
