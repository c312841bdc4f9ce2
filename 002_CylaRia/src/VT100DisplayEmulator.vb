' Keeps an in-memory grid of characters that mirrors a text display with inclusive X and Y
' coordinate ranges, and updates it from raw terminal byte streams. WriteData parses each buffer
' with a small state machine. It writes plain bytes through Write(Char) and turns recognised
' escape sequences into calls to the clear methods and the cursor setters. All drawing goes
' through the shared cursor, whose setters enforce the ranges, and through Data, indexed by
' coordinate minus the range minimum. ReadLine, ReadLines and LogDisplayImage read the grid back
' row by row. Most methods log and swallow their own exceptions, but range checks placed before a
' Try reach the caller.
Imports CylaRia.PelvoLio.Library

Public Class VT100DisplayEmulator
#Region "  Properties  "

    ''' <summary>
    ''' Inclusive coordinate bounds set once by the constructor. Every read, write and cursor check
    ''' is measured against them, and Data is offset by MinXPos and MinYPos so the minimum
    ''' coordinate lands on index 0.
    ''' </summary>
    Private Property MinXPos As Integer = 0
    Private Property MaxXPos As Integer = 0
    Private Property MinYPos As Integer = 0
    Private Property MaxYPos As Integer = 0
    ''' <summary>
    ''' Character grid indexed (column, row). The initial 1-by-1 array is replaced in the
    ''' constructor. VB array bounds are upper indexes, so a 0..19 by 0..3 range gives 20 by 4
    ''' cells.
    ''' </summary>
    Private Property Data As Char(,) = New Char(0, 0) {}
    ''' <summary>
    ''' Backing field for CursorXPos; it holds 0 until Clear in the constructor moves it to MinXPos.
    ''' </summary>
    Private Property mCursorXPos As Integer = 0

    Public Property CursorXPos As Integer
        Get
            Return Me.mCursorXPos
        End Get
        Set(value As Integer)
            ' The range checks sit before the Try, so an out-of-range value throws
            ' ArgumentException to the caller instead of being logged here. Callers such as
            ' SetCursor and WriteData rely on their own handlers to catch it.
            If value < MinXPos Then Throw New ArgumentException("Value must be >= " & MinXPos.ToString())
            If value > MaxXPos Then Throw New ArgumentException("Value must be <= " & MaxXPos.ToString())
            Try
                ' Setting the current value again only logs and returns; this is what happens when
                ' Clear homes a cursor that is already home.
                If mCursorXPos = value Then
                    hLog.LogDebug(Me.DeviceDescription & " - Tried to set cursor X pos to same value! " & value.ToString() & ".")
                    Exit Property
                End If
                hLog.LogDebug(Me.DeviceDescription & " - Setting cursor X pos to " & value.ToString() & ".")
                mCursorXPos = value
            Catch ex As Exception
                hLog.LogNormal("[CursorXPos-set] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
            End Try
        End Set
    End Property

    Private Property mCursorYPos As Integer = 0

    Public Property CursorYPos As Integer
        Get
            Return Me.mCursorYPos
        End Get
        Set(value As Integer)
            ' Same rules as CursorXPos: an out-of-range value throws to the caller, and an
            ' unchanged value only logs.
            If value < MinYPos Then Throw New ArgumentException("Value must be >= " & MinYPos.ToString())
            If value > MaxYPos Then Throw New ArgumentException("Value must be <= " & MaxYPos.ToString())
            Try
                If mCursorYPos = value Then
                    hLog.LogDebug(Me.DeviceDescription & " - Tried to set cursor Y pos to same value! " & value.ToString() & ".")
                    Exit Property
                End If
                mCursorYPos = value
                hLog.LogDebug(Me.DeviceDescription & " - Set cursor Y pos to " & value.ToString() & ".")
            Catch ex As Exception
                hLog.LogNormal("[CursorYPos-set] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
            End Try
        End Set
    End Property

    Public Property DeviceDescription As String = String.Empty

#End Region
#Region "  Constructor  "

    ''' <summary>
    ''' The min/max checks run before the Try, so an inverted range throws a plain Exception to the
    ''' caller. Anything that fails after that is only logged.
    ''' </summary>
    Public Sub New(iMinXPos As Integer, iMaxXPos As Integer, iMinYPos As Integer, iMaxYPos As Integer, sDeviceDescription As String)
        If iMinXPos > iMaxXPos Then Throw New Exception("Min X pos should be <= max X pos!")
        If iMinYPos > iMaxYPos Then Throw New Exception("Min Y pos should be <= max Y pos!")
        Try
            MinXPos = iMinXPos
            MaxXPos = iMaxXPos
            MinYPos = iMinYPos
            MaxYPos = iMaxYPos
            DeviceDescription = sDeviceDescription
            ' Sizes the grid to the span of each range. For X 0..19 and Y 0..3 this allocates
            ' indexes 0..19 by 0..3.
            ReDim Data(MaxXPos - MinXPos, MaxYPos - MinYPos)
            ' Fills every cell with spaces and homes the cursor, so a new display reads back as
            ' blank rows of full width.
            Clear()
        Catch ex As Exception
            hLog.LogNormal("[New] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

#End Region
#Region "  Methods  "

    Public Sub Clear()
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing target device!")
            For i = MinYPos To MaxYPos
                ClearLine(i)
            Next
            ' Homes the cursor after blanking, to the range minimum rather than to a fixed 0,0.
            Me.CursorXPos = MinXPos
            Me.CursorYPos = MinYPos
        Catch ex As Exception
            hLog.LogNormal("[Clear] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub ClearCurrentLine()
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing current line!")
            ' Uses the row the cursor is on; the cursor itself does not move.
            ClearLine(Me.CursorYPos)
        Catch ex As Exception
            hLog.LogNormal("[ClearCurrentLine] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub ClearLine(iYPos As Integer)
        ' Out-of-range rows throw to the caller before the Try. When WriteData passes such a row,
        ' its outer handler catches the exception and the rest of the buffer is abandoned.
        If iYPos < MinYPos Then Throw New ArgumentException("Value must be >= " & MinYPos.ToString(), "iYPos")
        If iYPos > MaxYPos Then Throw New ArgumentException("Value must be <= " & MaxYPos.ToString(), "iYPos")
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing line " & Me.CursorYPos.ToString() & ".")
            For i = MinXPos To MaxXPos
                ' Row and column are shifted by the minimums to reach array indexes.
                Data(i - MinXPos, iYPos - MinYPos) = " "c
            Next
        Catch ex As Exception
            hLog.LogNormal("[ClearLine] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub ClearToEndOfLine()
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing from cursor position till end of line " & Me.CursorYPos.ToString() & ".")
            ' Clears from the cursor column through MaxXPos inclusive, so the cell under the
            ' cursor is blanked too. The cursor does not move.
            For i = CursorXPos To MaxXPos
                Data(i - MinXPos, CursorYPos - MinYPos) = " "c
            Next
        Catch ex As Exception
            hLog.LogNormal("[ClearToEndOfLine] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub ClearToStartOfLine()
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing from cursor position till start of line " & Me.CursorYPos.ToString() & ".")
            ' Walks backward from the cursor column to MinXPos inclusive; with the cursor at
            ' MinXPos only that one cell is blanked.
            For i = CursorXPos To MinXPos Step -1
                Data(i - MinXPos, CursorYPos - MinYPos) = " "c
            Next
        Catch ex As Exception
            hLog.LogNormal("[ClearToStartOfLine] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub ClearToEndOfScreen()
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing from cursor position to end of screen.")
            ' The cursor row is cleared only from the cursor onward, and the rows below are
            ' cleared whole. On the last row the loop is skipped.
            ClearToEndOfLine()
            If CursorYPos < MaxYPos Then
                For i = CursorYPos + 1 To MaxYPos
                    ClearLine(i)
                Next
            End If
        Catch ex As Exception
            hLog.LogNormal("[ClearToEndOfScreen] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub ClearToStartOfScreen()
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Clearing from cursor position to start of screen.")
            ' Mirror of ClearToEndOfScreen: the cursor row is cleared back to its start, then
            ' every row above it is cleared whole, walking upward.
            ClearToStartOfLine()
            If CursorYPos > MinYPos Then
                For i = CursorYPos - 1 To MinYPos Step -1
                    ClearLine(i)
                Next
            End If
        Catch ex As Exception
            hLog.LogNormal("[ClearToEndOfScreen] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub SetCursor(iXPos As Integer, iYPos As Integer)
        Try
            hLog.LogDebug(Me.DeviceDescription & " - Setting cursor to X:" & iXPos.ToString() & ", Y:" & iYPos.ToString() & ".")
            ' X is assigned before Y. If only Y is out of range, the X change has already taken
            ' effect by the time the exception is logged below.
            Me.CursorXPos = iXPos
            Me.CursorYPos = iYPos
        Catch ex As Exception
            hLog.LogNormal("[SetCursor] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub SetCursorStartNextLine()
        Try
            ' There is no scrolling. On the last row the cursor stays on that row and only returns
            ' to MinXPos, so the next text overwrites that row.
            If Me.CursorYPos < Me.MaxYPos Then
                Me.CursorYPos += 1
            End If
            Me.CursorXPos = Me.MinXPos
        Catch ex As Exception
            hLog.LogNormal("[SetCursorStartNextLine] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub Write(sText As String)
        Try
            ' A Nothing string writes nothing. Each character goes through Write(Char), which
            ' handles its own exceptions, so one failing character does not stop the rest.
            If sText Is Nothing Then
                Exit Sub
            End If
            For Each c In sText
                Me.Write(c)
            Next
        Catch ex As Exception
            hLog.LogNormal("[Write(string)] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Sub Write(character As Char)
        Try
            ' Characters that IsPrintable rejects are stored as '?', so each input character still
            ' occupies exactly one cell.
            If IsPrintable(character) Then
                Data(Me.CursorXPos - MinXPos, Me.CursorYPos - MinYPos) = character
                Select Case character
                    Case " "c
                        hLog.LogDebug(Me.DeviceDescription & " - Writing <SPACE> at X:" & CursorXPos.ToString() & ", Y:" & CursorYPos.ToString() & ".")
                    Case Else
                        hLog.LogDebug(Me.DeviceDescription & " - Writing '" & character & "' at X:" & CursorXPos.ToString() & ", Y:" & CursorYPos.ToString() & ".")
                End Select
            Else
                Data(Me.CursorXPos - MinXPos, Me.CursorYPos - MinYPos) = "?"c
                hLog.LogDebug(Me.DeviceDescription & " - Writing '?' at X:" & CursorXPos.ToString() & ", Y:" & CursorYPos.ToString() & ".")
            End If
            ' The cursor advances only while it is below MaxXPos; at the last column it stays put
            ' and lines never wrap. With X 0..19, a 25-character string puts its 20th to 25th
            ' characters all in column 19, and only the 25th remains.
            If CursorXPos < MaxXPos Then CursorXPos += 1
        Catch ex As Exception
            hLog.LogNormal("[Write(string)] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Public Function ReadLine(iYPos As Integer) As String
        If iYPos < MinYPos Then Throw New ArgumentException("Value must be >= " & MinYPos.ToString(), "iYPos")
        If iYPos > MaxYPos Then Throw New ArgumentException("Value must be <= " & MaxYPos.ToString(), "iYPos")
        Try
            Dim sBuilder As New System.Text.StringBuilder
            ' Returns exactly MaxXPos - MinXPos + 1 characters, trailing spaces included, because
            ' cleared cells hold spaces.
            For i = MinXPos To MaxXPos
                sBuilder.Append(Data(i - MinXPos, iYPos - MinYPos))
            Next
            Return sBuilder.ToString()
        Catch ex As Exception
            hLog.LogNormal("[ReadLine] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
            ' Unlike most methods here, the exception is rethrown after logging, so callers see a
            ' failed read.
            Throw
        End Try
    End Function

    Public Function ReadLines() As String()
        Try
            Dim sLines As New List(Of String)
            ' One string per row from MinYPos to MaxYPos, top row first.
            For i = MinYPos To MaxYPos
                sLines.Add(ReadLine(i))
            Next
            Return sLines.ToArray()
        Catch ex As Exception
            hLog.LogNormal("[ReadLines] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
            Throw
        End Try
    End Function

    Public Sub LogDisplayImage()
        Try
            ' The dash rule is as wide as a row so the logged rows line up under it; the same rule
            ' closes the image.
            hLog.LogDebug(Me.DeviceDescription & " - Displaying target device image:" & New String("-"c, MaxXPos - MinXPos + 1) & ControlChars.CrLf)
            For i = MinYPos To MaxYPos
                hLog.LogDebug(Me.DeviceDescription & " - " & ReadLine(i) & ControlChars.CrLf)
            Next
            hLog.LogDebug(Me.DeviceDescription & " - Displaying target device image:" & New String("-"c, MaxXPos - MinXPos + 1) & ControlChars.CrLf)
        Catch ex As Exception
            hLog.LogNormal("[LogDisplayImage] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

    ''' <summary>
    ''' Write VT100 data to the VT100 display.  Only a subset of VT100 instructions are currently
    ''' supported, but this should be expanded as needed!
    ''' </summary>
    ''' <param name="bData">VT100 Data.</param>
    Public Sub WriteData(bData() As Byte)
        Try
            If bData.Length = 1 Then
                hLog.LogDebug("Writing " & bData.Length.ToString("000") & " VT100 byte: " & ToBytesString(bData) & " [ " & PrintableText(bData, "?"c) & " ]")
            Else
                hLog.LogDebug("Writing " & bData.Length.ToString("000") & " VT100 bytes: " & ToBytesString(bData) & " [ " & PrintableText(bData, "?"c) & " ]")
            End If
            'Convert byte array to Bytes queue we can parse more easily...
            Dim qBytes As New Queue(Of Byte)
            ' Copied into a queue so the parser and the look-ahead checks can consume varying
            ' numbers of bytes from the front.
            For Each b In bData
                qBytes.Enqueue(b)
            Next

            Dim bCurrent As Byte = 0
            ' Parser state: 0 plain text, 1 after ESC, 2 collecting the first parameter after '[',
            ' 3 collecting the parameter after ';', 10 executing the finished sequence. All state
            ' is local, so a sequence split across two WriteData calls is not joined; its second
            ' half is parsed as plain text.
            Dim iState As UInt16 = 0
            ' qPm and qPs hold the raw bytes of the first and second parameters, and bPn holds the
            ' final byte that selects the action.
            Dim qPm As New Queue(Of Byte)
            Dim qPs As New Queue(Of Byte)
            Dim bPn As Byte = 0

            ' The OrElse keeps the loop running in state 10 after the last byte is read, so a
            ' sequence that ends the buffer is still executed. State 10 consumes no byte.
            While qBytes.Count > 0 OrElse iState = 10
                If iState <> 10 Then
                    bCurrent = qBytes.Dequeue()
                End If
                Select Case iState
                    Case 0 'Looking for ESCAPE...
                        Select Case bCurrent
                            ' A NUL byte acts as a line break through SetCursorStartNextLine. ESC
                            ' starts a sequence, and every other byte is written as a character at
                            ' the cursor.
                            Case &H0
                                SetCursorStartNextLine()
                            Case &H1B
                                iState = 1
                            Case Else
                                Write(Chr(bCurrent))
                        End Select
                    Case 1 'Got ESCAPE... looking for [...
                        Select Case bCurrent
                            ' ESC followed by &H54 drops up to four following bytes, fewer if the
                            ' buffer runs out, and returns to plain text.
                            Case &H54 'Possible RS232
                                For i = 1 To 4
                                    If qBytes.Count > 0 Then qBytes.Dequeue()
                                Next
                                iState = 0
                                Continue While
                            ' ESC followed by &H46 runs a fixed list of prefix checks against the
                            ' rest of the buffer, in order, against the shrinking queue, so more
                            ' than one can fire. Each match removes a fixed number of bytes, which
                            ' can exceed the prefix length, and most then clear the screen and set
                            ' the cursor to 0,0.
                            Case &H46 '  [F padding
                                If StartsWith(qBytes.ToArray(), New Byte() {&H11, &H0}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("TLV backspace trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                ' Only the first byte is compared but two are removed, so the byte
                                ' after &H12 is discarded whatever it is.
                                If qBytes.Count >= 2 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H12}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[4 GPM clear and home] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                ' This must run before the plain {&H13, &H0} check below. It needs
                                ' a third byte in &H30..&H39, and after it fires the queue no
                                ' longer starts with &H13, so the general check does not also
                                ' clear the whole screen. Here only row 1 is cleared.
                                If qBytes.Count >= 3 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H13, &H0}) AndAlso qBytes.ToArray()(2) >= &H30 AndAlso qBytes.ToArray()(2) <= &H39 Then
                                    'I've seen cases where the first byte after the HT is null when sending data to a pooled device...
                                    'This causes that to be displayed on line 1 of the GPM's display, rather than line 0.
                                    'To address that, I'll de-queue a null...
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    ' The two matched bytes are replaced by the fixed pair &H61,
                                    ' &H3D ahead of the remaining bytes. The skip loop below stops
                                    ' at the first of these, so the remnant loop writes them at
                                    ' the start of row 1, followed by the rest.
                                    Dim remainingBytes() As Byte = qBytes.ToArray()
                                    qBytes.Clear()
                                    qBytes.Enqueue(&H61)
                                    qBytes.Enqueue(&H3D)
                                    For Each b In remainingBytes
                                        qBytes.Enqueue(b)
                                    Next
                                    hLog.LogDebug("[4 HT clear, cursor to r1, 1*-9* match] trick applied! [2]")
                                    ' Row 1 and column 0 are fixed values, so a display whose
                                    ' ranges exclude them makes ClearLine or the cursor setter
                                    ' throw. The outer handler logs that and ends this call.
                                    ClearLine(1)
                                    SetCursor(0, 1)
                                End If
                                If qBytes.Count >= 2 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H13, &H0}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[4 HT clear, cursor to r0] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                If qBytes.Count >= 3 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H21}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[4 GPS clear, cursor to r0] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                If qBytes.Count >= 3 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H22}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[4 GS clear, cursor to r0] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                ' Checked before the single-byte {&H23} test below for the same
                                ' reason as the &H13 pair: once it fires, the queue starts with
                                ' the injected pair and the general case is skipped.
                                If qBytes.Count >= 3 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H23, &H31, &HC2}) Then
                                    'I've seen cases where the first byte after the FF is null when sending data to a pooled device...
                                    'This causes that to be displayed on line 1 of the GPM's display, rather than line 0.
                                    'To address that, I'll de-queue a null...
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    Dim remainingBytes() As Byte = qBytes.ToArray()
                                    qBytes.Clear()
                                    qBytes.Enqueue(&H61)
                                    qBytes.Enqueue(&H3D)
                                    For Each b In remainingBytes
                                        qBytes.Enqueue(b)
                                    Next
                                    hLog.LogDebug("[4 FF clear, cursor to r1, 1*-? match] trick applied! [2]")
                                    ClearLine(1)
                                    SetCursor(0, 1)
                                End If
                                If qBytes.Count >= 3 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H23}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[4 FF clear, cursor to r0] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                If qBytes.Count >= 2 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H31}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[clear and home - HO @ 1] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                ' A five-byte prefix that is compared in full, unlike the checks
                                ' that match only a leading byte.
                                If qBytes.Count >= 5 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H32, &HC2, &H2F, &HC4, &H0}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("TLV backspace trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                If qBytes.Count >= 4 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H33}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("[clear and home - HO @ 3] trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                If qBytes.Count >= 5 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&H4C}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("ACDS clear and home trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                If qBytes.Count >= 5 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&HA5}) Then
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    qBytes.Dequeue()
                                    hLog.LogDebug("Model 50 clear and home trick applied! [2]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                ' This check needs only the one matched byte and removes just that
                                ' byte.
                                If qBytes.Count >= 1 AndAlso StartsWith(qBytes.ToArray(), New Byte() {&HB4}) Then
                                    qBytes.Dequeue()
                                    hLog.LogDebug("Clear and home - TLV] trick applied! [1]")
                                    Clear()
                                    SetCursor(0, 0)
                                End If
                                ' Skip loop. It removes known control groups with fixed lengths
                                ' (&H1C plus two, &H1F plus one, &HC4 plus two, &H4C plus four,
                                ' the four listed bytes plus one) and drops other bytes singly. It
                                ' stops at the first ASCII letter, digit, space or &H3D, so
                                ' visible text is kept.
                                While qBytes.Count > 0
                                    Dim bNext As Byte = qBytes.Peek()
                                    If bNext = &H1C Then
                                        qBytes.Dequeue()
                                        For i = 1 To 2
                                            If qBytes.Count > 0 Then
                                                qBytes.Dequeue()
                                            End If
                                        Next
                                    ElseIf bNext = &H1F Then
                                        qBytes.Dequeue()
                                        If qBytes.Count > 0 Then
                                            qBytes.Dequeue()
                                        End If
                                    ElseIf bNext = &HC4 Then
                                        qBytes.Dequeue()
                                        For i = 1 To 2
                                            If qBytes.Count > 0 Then
                                                qBytes.Dequeue()
                                            End If
                                        Next
                                    ElseIf bNext = &H4C Then
                                        qBytes.Dequeue()
                                        For i = 1 To 4
                                            If qBytes.Count > 0 Then
                                                qBytes.Dequeue()
                                            End If
                                        Next
                                    ElseIf bNext = &H2E OrElse bNext = &H2D OrElse bNext = &HC0 OrElse bNext = &HC2 Then
                                        'THIS MIGHT BE WRONG... IT'S A GUESS...
                                        qBytes.Dequeue()
                                        If qBytes.Count > 0 Then
                                            qBytes.Dequeue()
                                        End If
                                    Else
                                        If (bNext >= &H61 AndAlso bNext <= &H7A) OrElse (bNext >= &H41 AndAlso bNext <= &H5A) OrElse (bNext >= &H30 AndAlso bNext <= &H39) Then
                                            Exit While
                                        ElseIf bNext = &H20 OrElse bNext = &H3D Then
                                            Exit While
                                        Else
                                            qBytes.Dequeue()
                                        End If
                                    End If
                                End While
                                ' Remnant loop. Everything left in the buffer is consumed here:
                                ' NUL bytes act as line breaks, printable bytes are written, and
                                ' others are dropped. Because the queue ends empty, any later ESC
                                ' in this buffer is not parsed as a sequence.
                                While qBytes.Count > 0
                                    Dim bCurr As Char = Chr(qBytes.Dequeue())
                                    If bCurr = Chr(&H0) Then
                                        hLog.LogDebug("<NULL> caught as a remnant.")
                                        SetCursorStartNextLine()
                                    ElseIf IsPrintable(bCurr) Then
                                        hLog.LogDebug("Remnant '" & bCurr & "' caught.")
                                        Me.Write(bCurr)
                                    End If
                                End While
                                'End of use case padding...
                                iState = 0
                            Case &H5B '[
                                iState = 2
                            ' Any other byte after ESC is dropped along with the ESC.
                            Case Else
                                iState = 0
                        End Select
                    Case 2 'Got [...looking for Pm...
                        Select Case bCurrent
                            ' Bytes 0 to 57, which include the digits &H30..&H39, are collected as
                            ' the first parameter, and ';' switches to the second. A byte in
                            ' &H40..&H7E ends the sequence; anything else returns to plain text
                            ' without writing the sequence's bytes.
                            Case 0 To 57
                                qPm.Enqueue(bCurrent)
                            Case &H3B
                                iState = 3
                            Case &H40 To &H7E
                                bPn = bCurrent
                                iState = 10
                            Case Else
                                iState = 0
                        End Select
                    Case 3 'Got [#... looking for Pm...
                        Select Case bCurrent
                            Case 0 To 57
                                ' Same rules for the second parameter, except that a second ';' is
                                ' not accepted and ends the sequence without action.
                                qPs.Enqueue(bCurrent)
                            Case &H40 To &H7E
                                bPn = bCurrent
                                iState = 10
                            Case Else
                                iState = 0
                        End Select
                    Case 10 'Act on sequence...
                        Select Case bPn
                            ' Final byte &H4A: with no parameter, clears from the cursor to the
                            ' end of the screen. A single parameter byte of 0, 1, 2 or 3 clears to
                            ' the end, to the start, or the whole screen. Any other value or a
                            ' longer parameter does nothing.
                            Case &H4A
                                Select Case qPm.Count
                                    Case 0
                                        hLog.LogDebug("Clearing to end of screen.")
                                        ClearToEndOfScreen()
                                    Case 1
                                        Dim iValue As Integer = qPm.Dequeue()
                                        Select Case iValue
                                            Case 0
                                                hLog.LogDebug("Clearing to end of screen.")
                                                ClearToEndOfScreen()
                                            Case 1
                                                hLog.LogDebug("Clearing to start of screen.")
                                                ClearToStartOfScreen()
                                            Case 2
                                                hLog.LogDebug("Clearing entire screen.")
                                                Clear()
                                            Case 3
                                                hLog.LogDebug("Clearing entire screen.")
                                                Clear()
                                        End Select
                                End Select
                            ' Final byte &H4B works on the cursor row the same way: no parameter
                            ' or 0 clears to the end of the line, 1 to its start, 2 the whole row.
                            Case &H4B
                                Select Case qPm.Count
                                    Case 0
                                        ClearToEndOfLine()
                                    Case 1
                                        Dim iValue As Integer = qPm.Dequeue()
                                        Select Case iValue
                                            Case 0
                                                hLog.LogDebug("Clearing to end of line.")
                                                ClearToEndOfLine()
                                            Case 1
                                                hLog.LogDebug("Clearing to start of line.")
                                                ClearToStartOfLine()
                                            Case 2
                                                hLog.LogDebug("Clearing whole of line.")
                                                ClearCurrentLine()
                                        End Select
                                End Select
                                ' After a line clear, an &H1 &H3D pair that directly follows in
                                ' the buffer is dropped so it is not written as text.
                                If qBytes.Count >= 2 Then
                                    If qBytes.ToArray()(0) = &H1 AndAlso qBytes.ToArray()(1) = &H3D Then
                                        qBytes.Dequeue()
                                        qBytes.Dequeue()
                                    End If
                                End If
                            Case &H48 'H "direct cursor address" - sets cursor to line Pn column Pm of the display.
                                'For VT52 emulation, H "cursor home" - moves cursor to upper left-hand corner.
                                Dim iValue As Integer = 0, iColumn As Integer = 0
                                Select Case qPm.Count
                                    Case 1
                                        iValue = qPm.Dequeue()
                                    Case 2
                                        iValue = CByte(qPm.Dequeue() - 48) * 10 + CByte(qPm.Dequeue() - 48)
                                    Case Else
                                        iValue = 0
                                End Select
                                Select Case qPs.Count
                                    Case 1
                                        iColumn = qPs.Dequeue()
                                    Case 2
                                        iColumn = CByte(qPs.Dequeue() - 48) * 10 + CByte(qPs.Dequeue() - 48)
                                    Case Else
                                        iColumn = 0
                                End Select
                                hLog.LogDebug("Setting cursor to X:" & iColumn.ToString() & ", Y:" & iValue.ToString() & ".")
                                ' The coordinates go straight to the setters without adjustment by
                                ' MinXPos or MinYPos. A value outside the range throws, and the
                                ' outer handler abandons the rest of the buffer.
                                Me.CursorXPos = iColumn
                                Me.CursorYPos = iValue
                            ' These final bytes are recognised but change nothing; the sequence is
                            ' simply consumed.
                            Case &H46
                            Case &H47
                            Case &H49
                            Case &H54
                        End Select
                        ' Reset after every executed sequence so its parameters do not carry into
                        ' the next one.
                        iState = 0
                        bPn = 0
                        qPm.Clear()
                        qPs.Clear()
                End Select
            End While
        Catch ex As Exception
            ' Any exception ends parsing of the rest of this buffer; bytes already applied to the
            ' grid stay applied.
            hLog.LogNormal("[WriteData] Exception: " & ex.Message & ControlChars.CrLf & ex.StackTrace & ".")
        End Try
    End Sub

#End Region

End Class
