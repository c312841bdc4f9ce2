' Holds one TCP connection, sends ASCII text over it, and reads ASCII XML documents that arrive
' separated by a delimiter. Bytes received beyond the current document are kept in
' sIncomingIncompleteData and used first on the next ReadNextXML call, so documents split across
' reads or packed into one read are both handled. Connect must come before Send and ReadNextXML.
' Close, also reached through Dispose, drops the connection and discards any partial text.
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml
Imports L = App.Text.StringTable

'TCP client to connect to a CDC listener for XML events
Public Class XMLSocketReader
    Implements IDisposable

    Private Property oClient As Net.Sockets.TcpClient = Nothing
    ''' <summary>
    ''' Text received but not yet returned; it may hold the tail of one document or several whole
    ''' ones.
    ''' </summary>
    Private Property sIncomingIncompleteData As String = String.Empty

    Private disposed As Boolean = False

    Protected Overloads Overridable Sub Dispose(disposing As Boolean)
        ' Errors from Close are swallowed so Dispose never throws.
        If (oClient IsNot Nothing) Then
            Try
                Close()
            Catch ex As Exception
            End Try
        End If
        Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub Connect(IPV4Address As String, Port As Integer)
        Try
            ' Closing first also clears leftover partial text, so data from an earlier connection
            ' is never joined to the new one.
            If oClient IsNot Nothing Then Close()
            ' This constructor resolves the host and connects before returning, throwing
            ' SocketException if it cannot.
            oClient = New TcpClient(IPV4Address, Port)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function IsConnected() As Boolean
        Try
            If oClient Is Nothing Then Return False
            ' Connected reflects the state as of the last socket operation, so a dropped peer may
            ' still read True until a read or write fails.
            Return oClient.Connected
        Catch ex As Exception
            hLog.LogNormal(L.CachedString584 & ex.Message & L.CachedString59)
            Throw
        End Try
    End Function

    Public Sub Close()
        Try

            If oClient Is Nothing Then Exit Sub
            Try
                oClient.Close()
            Catch
            End Try
            oClient = Nothing
            ' Partial text belongs to the closed stream and is discarded with it.
            sIncomingIncompleteData = String.Empty
        Catch ex As Exception
            hLog.LogNormal(L.CachedString585 & ex.Message & L.CachedString59)
            Throw
        End Try
    End Sub

    Public Sub Send(sMessage As String)
        Try
            If oClient Is Nothing Then Throw New Exception(L.CachedString586)
            If sMessage Is Nothing OrElse sMessage.Length = 0 Then Throw New ArgumentNullException(L.CachedString587)
            ' ASCII encoding turns characters outside 0 to 127 into question marks. No delimiter
            ' is appended to the message.
            Dim oBytes() As Byte = Encoding.ASCII.GetBytes(sMessage)
            oClient.Client.Send(oBytes, 0, oBytes.Length, SocketFlags.None)
        Catch ex As Exception
            hLog.LogNormal(L.CachedString588 & ex.Message & L.CachedString59)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the next whole XML document. It returns Nothing when there is no client, the wait
    ''' runs out, the peer resets or closes, or the extracted text is not well-formed XML. Buffered
    ''' text is checked before any wait, so a second document received together with the first is
    ''' returned without another read.
    ''' </summary>
    Public Function ReadNextXML(tWaitTimeout As TimeSpan) As XmlDocument
        Try
            If oClient Is Nothing Then Return Nothing

            'Wait up to timeout period for events
            Dim oStopWatch As New Stopwatch()
            oStopWatch.Start()

            'See if any data currently available
            Dim iAvailable As Integer = oClient.Available
            ' Drains whatever is already queued without blocking, since Available counts only the
            ' bytes ready to read.
            If iAvailable <> 0 Then
                Dim oBuff(iAvailable - 1) As Byte
                Dim iNumBytes As Long = oClient.GetStream.Read(oBuff, 0, iAvailable)
                Dim sIncommingData As String = Encoding.ASCII.GetString(oBuff, 0, iNumBytes)
                sIncomingIncompleteData &= sIncommingData
            End If

            ' Loops until the delimiter is buffered or the time budget runs out; each pass does at
            ' most one blocking Receive.
            Do While oStopWatch.Elapsed < tWaitTimeout
                'Process received data and return when completed
                If Not sIncomingIncompleteData.Contains(L.CachedString589) Then
                    ' Gives Receive only the time left, rounded up: with a 5 s timeout and 4.2 s
                    ' elapsed it waits 800 ms. The floor of 1 keeps the value from reaching 0,
                    ' which a socket treats as no timeout.
                    oClient.ReceiveTimeout = Math.Max(1, CInt(Math.Ceiling((tWaitTimeout - oStopWatch.Elapsed).TotalMilliseconds)))
                    Dim oBuff(4095) As Byte
                    Dim iBytesRead As Integer = 0
                    Try
                        ' Reads at most 4096 bytes per call; anything more waits for a later pass
                        ' or call.
                        iBytesRead = oClient.Client.Receive(oBuff, oBuff.Length, SocketFlags.None)
                    Catch ex As SocketException
                        ' Winsock codes: 10054 is a connection reset by the peer, 10060 is a
                        ' receive timeout (10035, would block, under Mono on Linux). A reset
                        ' closes the client, so IsConnected reports False afterwards.
                        Select Case ex.ErrorCode
                            Case 10054
                                hLog.LogNormal(L.CachedString590)
                                Close()
                                Return Nothing
                            Case 10060, 10035 'Timeout
                                ' Partial text stays buffered, so a later call can complete it.
                                Return Nothing
                            Case Else
                                Throw
                        End Select
                    End Try
                    ' A zero-byte read on a blocking socket means the peer closed its side.
                    If iBytesRead = 0 Then
                        'Server has disconnected
                        hLog.LogNormal(L.CachedString591)
                        Close()
                        Return Nothing
                    Else
                        Dim sIncommingData As String = Encoding.ASCII.GetString(oBuff, 0, iBytesRead)
                        sIncomingIncompleteData &= sIncommingData
                    End If
                End If
                If sIncomingIncompleteData.Length > 0 AndAlso sIncomingIncompleteData.Contains(L.CachedString589) Then
                    ' Takes the text up to the first form feed as the document. The length
                    ' arithmetic below assumes the separator is one character.
                    Dim sXML As String = sIncomingIncompleteData.Split(vbFormFeed)(0)
                    ' With a buffer of "<a/>", a form feed and "<b", the length is 7 and sXML is 4
                    ' long; 7 is not 5, so "<b" stays for the next call. When nothing follows the
                    ' separator, the buffer is emptied.
                    If sIncomingIncompleteData.Length = sXML.Length + 1 Then
                        sIncomingIncompleteData = String.Empty
                    Else
                        sIncomingIncompleteData = sIncomingIncompleteData.Substring(sXML.Length + 1)
                    End If

                    hLog.LogNormal(L.CachedString592 & sXML.Replace(L.CachedString593, L.CachedString594) & L.CachedString595)

                    ' The document has already been removed from the buffer, so malformed text is
                    ' logged and dropped, and the next call moves on to what follows.
                    Try
                        Dim oXML As New XmlDocument
                        oXML.LoadXml(sXML)
                        Return oXML
                    Catch ex As Exception
                        hLog.LogNormal(L.CachedString596 & sXML & L.CachedString597)
                        Return Nothing
                    End Try
                End If
            Loop
            'No XML message available to return
            hLog.LogNormal(L.CachedString598 & tWaitTimeout.TotalSeconds.ToString & L.CachedString599)
            ' Reached only when the loop ends because time ran out; any partial text stays
            ' buffered.
            Return Nothing
        Catch ex As Exception
            ' Other failures, such as those from GetStream, Read or unhandled socket codes, are
            ' logged and rethrown without closing the connection.
            hLog.LogNormal(L.CachedString600 & ex.Message & L.CachedString59)
            Throw
        End Try
    End Function


End Class
