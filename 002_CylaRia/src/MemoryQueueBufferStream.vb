' Implements a first-in, first-out byte stream held in memory. Write copies each chunk into a
' queue, Read drains bytes from the front across chunk boundaries, and PeekRead copies the same
' front bytes without consuming them. Each queued chunk records how much of it has already been
' read, so a partial Read leaves the rest for the next call. Length reports the unread bytes,
' while seeking, setting a length and setting Position are refused.
Imports System.IO

Public Class MemoryQueueBufferStream
    Inherits Stream

    ''' <summary>
    ''' StartOffset counts bytes already read from Data, so a 10-byte chunk with StartOffset 4 has a
    ''' DataLength of 6.
    ''' </summary>
    Private Class QueuedBuffer
        Property StartOffset As Integer = 0
        Property Data As Byte() = Nothing

        Public ReadOnly Property DataLength As Integer
            Get
                If Data Is Nothing Then Return 0
                Return Data.Length - StartOffset
            End Get
        End Property
    End Class

    Private MemoryQueue As New Queue(Of QueuedBuffer)

    Public Overrides Sub Write(buffer As Byte(), offset As Integer, count As Integer)
        ' A zero count returns before validation, so it is accepted with any buffer and queues
        ' nothing.
        If count = 0 Then Return

        ' Validate arguments.
        ValidateBufferArguments(buffer, offset, count)

        ' Enqueue the buffer.
        Dim newBufferData = New Byte(count - 1) {}
        ' Copying the slice lets the caller reuse or change its array after Write returns without
        ' altering queued data.
        System.Buffer.BlockCopy(buffer, offset, newBufferData, 0, count)
        MemoryQueue.Enqueue(New QueuedBuffer With {.StartOffset = 0, .Data = newBufferData})
    End Sub

    Public Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
        ' Validate arguments.
        ValidateBufferArguments(buffer, offset, count)

        ' Dequeue a buffer.
        Dim bytesLeft As Integer = count
        Dim totalBytesCopied As Integer = 0

        If count = 0 Then Return 0

        ' For example, with chunks of 5 and 8 bytes and a count of 7, the loop copies all 5 bytes
        ' and dequeues the first chunk. It then copies 2 bytes and moves the second chunk's
        ' StartOffset to 2, leaving 6 unread. A queue that runs dry returns fewer bytes than
        ' asked, and an empty one returns 0.
        While totalBytesCopied < count AndAlso MemoryQueue IsNot Nothing AndAlso MemoryQueue.Count > 0
            Dim currentBuffer = MemoryQueue.Peek()
            Dim bytesToCopy = Math.Min(currentBuffer.DataLength, bytesLeft)

            If bytesToCopy <= 0 Then Exit While

            System.Buffer.BlockCopy(currentBuffer.Data, currentBuffer.StartOffset, buffer, offset + totalBytesCopied, bytesToCopy)
            totalBytesCopied += bytesToCopy
            bytesLeft -= bytesToCopy

            If bytesToCopy = currentBuffer.DataLength Then
                MemoryQueue.Dequeue()
            Else
                currentBuffer.StartOffset += bytesToCopy
            End If
        End While

        Return totalBytesCopied
    End Function

    Public Function PeekRead(buffer As Byte(), offset As Integer, count As Integer) As Integer
        ' Validate arguments.
        ValidateBufferArguments(buffer, offset, count)

        Dim bytesLeft As Integer = count
        Dim totalBytesCopied As Integer = 0

        If count = 0 Then Return 0

        ' Unlike Read, neither StartOffset nor the queue changes here, so a following Read returns
        ' the same bytes. The walk stops once count is reached, because bytesToCopy then drops to
        ' 0.
        For Each currentBuffer In MemoryQueue.AsEnumerable
            Dim bytesToCopy = Math.Min(currentBuffer.DataLength, bytesLeft)

            If bytesToCopy <= 0 Then Exit For

            System.Buffer.BlockCopy(currentBuffer.Data, currentBuffer.StartOffset, buffer, offset + totalBytesCopied, bytesToCopy)
            totalBytesCopied += bytesToCopy
            bytesLeft -= bytesToCopy
        Next

        Return totalBytesCopied
    End Function

    Private Sub ValidateBufferArguments(ByVal data As Byte(), ByVal offset As Integer, ByVal count As Integer)
        If offset < 0 Then
            Throw New ArgumentOutOfRangeException(App.Text.StringTable.CachedString150(), App.Text.StringTable.CachedString151())
        End If

        If count < 0 Then
            Throw New ArgumentOutOfRangeException(App.Text.StringTable.CachedString152(), App.Text.StringTable.CachedString153())
        End If

        ' With an array of length 10, offset 8 and count 3, only 2 bytes fit, so this throws.
        If data.Length - offset < count Then
            Throw New ArgumentException(App.Text.StringTable.CachedString154())
        End If
    End Sub

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            ' Usually, non-MemoryStream Streams (like NetworkStream) cannot seek.
            Return False
        End Get
    End Property

    Public Overrides Property Position() As Long
        Get
            ' Reads consume bytes rather than moving a cursor, so the position is reported as 0.
            Return 0
        End Get
        Set
            Throw New NotSupportedException(Me.GetType().Name & App.Text.StringTable.CachedString155())
        End Set
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            ' Yes, we support writing.
            Return True
        End Get
    End Property

    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
        Throw New NotSupportedException(Me.GetType().Name & App.Text.StringTable.CachedString155())
    End Function

    Public Overrides Sub SetLength(ByVal value As Long)
        Throw New NotSupportedException(Me.GetType().Name & App.Text.StringTable.CachedString156())
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            'NetworkStream does implement Read and Write. 
            'So, yes, we can support reading (MemoryStream can).
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
        Get
            If MemoryQueue Is Nothing Then Return 0
            If MemoryQueue.Count = 0 Then Return 0
            ' Only unread bytes are counted, so partly read chunks add just what remains after
            ' their StartOffset.
            Return MemoryQueue.Sum(Function(c) c.DataLength)
        End Get
    End Property

    Public Overrides Sub Flush()
        'no work
        'NO-OP. We save the bytes within our object. 
        'We have nothing to flush.
    End Sub

    Public Sub Clear()
        ' Discards all unread data, so Length becomes 0.
        If MemoryQueue IsNot Nothing Then MemoryQueue.Clear()
    End Sub

End Class
