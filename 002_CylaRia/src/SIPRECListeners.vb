Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

''' <summary>
''' SIPREC over UDP: listens on all local addresses from construction until Stop, decodes each
''' datagram and answers the sender through SIPRECListner.ProcessIncomingMessage.
''' </summary>
Public Class SIPRECListenerUDP
    Inherits SIPRECListner

    Private ReadOnly miPort As Integer
    Private ReadOnly oSocket As Socket
    Private ReadOnly oThread As Thread
    Private mbStopping As Boolean = False

    Public Sub New(iPort As UShort)
        miPort = iPort
        oSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        oSocket.Bind(New IPEndPoint(IPAddress.Any, miPort))
        oThread = New Thread(AddressOf Receive) With {.IsBackground = True, .Name = "SIPREC UDP " & miPort.ToString}
        oThread.Start()
        hLog.LogNormal("SIPREC UDP Listener started on Port [" & miPort.ToString & "]")
    End Sub

    Public Overrides ReadOnly Property Port As Integer
        Get
            Return miPort
        End Get
    End Property

    Private Sub Receive()
        Dim oBuffer(65535) As Byte
        While True
            Dim oRemote As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim iLength As Integer
            Try
                iLength = oSocket.ReceiveFrom(oBuffer, oRemote)
            Catch ex As ObjectDisposedException
                Exit While
            Catch ex As SocketException
                If mbStopping Then Exit While
                Continue While
            End Try
            Try
                Dim oMessage As DecodedMessageClass = SIPDecode(oBuffer.Take(iLength).ToArray)
                If oMessage Is Nothing Then
                    hLog.LogDebug("SIPREC UDP Listener on Port [" & miPort.ToString & "] dropped a message that is not a handled SIP request from " & oRemote.ToString)
                    Continue While
                End If
                Dim oSender As IPEndPoint = DirectCast(oRemote, IPEndPoint)
                oMessage.SourceAddress = oSender.Address.ToString
                oMessage.SourcePort = oSender.Port
                oMessage.DestinationAddress = LocalAddressTowards(oSender)
                oMessage.DestinationPort = miPort
                ProcessIncomingMessage(oMessage, ProtocolType.Udp, Sub(oData As Byte()) oSocket.SendTo(oData, oSender))
            Catch ex As Exception
                hLog.LogNormal("SIPREC UDP Listener on Port [" & miPort.ToString & "] - " & ex.Message)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' The local address that a datagram to the sender leaves from: the address the sender
    ''' reached (Mono does not report a datagram's own destination address).
    ''' </summary>
    Private Shared Function LocalAddressTowards(oRemote As IPEndPoint) As String
        Using oProbe As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            oProbe.Connect(oRemote)
            Return DirectCast(oProbe.LocalEndPoint, IPEndPoint).Address.ToString
        End Using
    End Function

    Public Sub [Stop]()
        mbStopping = True
        oSocket.Close()
        oThread.Join(5000)
        hLog.LogNormal("SIPREC UDP Listener stopped on Port [" & miPort.ToString & "]")
    End Sub

End Class

''' <summary>
''' SIPREC over TCP: accepts connections on all local addresses from construction until Stop,
''' reads each message by its Content-Length and answers on the same connection.
''' </summary>
Public Class SIPRECListenerTCP
    Inherits SIPRECListner

    Private ReadOnly miPort As Integer
    Private ReadOnly oListener As TcpListener
    Private ReadOnly oThread As Thread
    Private ReadOnly oClients As New List(Of TcpClient)

    Public Sub New(iPort As UShort)
        miPort = iPort
        oListener = New TcpListener(IPAddress.Any, miPort)
        oListener.Start()
        oThread = New Thread(AddressOf Accept) With {.IsBackground = True, .Name = "SIPREC " & Me.GetType.Name & " " & miPort.ToString}
        oThread.Start()
        hLog.LogNormal("SIPREC " & Me.GetType.Name & " started on Port [" & miPort.ToString & "]")
    End Sub

    Public Overrides ReadOnly Property Port As Integer
        Get
            Return miPort
        End Get
    End Property

    Private Sub Accept()
        While True
            Dim oClient As TcpClient
            Try
                oClient = oListener.AcceptTcpClient()
            Catch ex As Exception
                Exit While
            End Try
            SyncLock oClients
                oClients.Add(oClient)
            End SyncLock
            Dim oConnection As New Thread(Sub() Serve(oClient)) With {.IsBackground = True}
            oConnection.Start()
        End While
    End Sub

    ''' <summary>The stream that messages are read from and answers written to.</summary>
    Protected Overridable Function OpenStream(oClient As TcpClient) As Stream
        Return oClient.GetStream
    End Function

    Private Sub Serve(oClient As TcpClient)
        Dim oRemote As IPEndPoint = DirectCast(oClient.Client.RemoteEndPoint, IPEndPoint)
        Dim oLocal As IPEndPoint = DirectCast(oClient.Client.LocalEndPoint, IPEndPoint)
        Try
            Using oStream As Stream = OpenStream(oClient)
                Dim oSend As SendData = Sub(oData As Byte())
                                            SyncLock oStream
                                                oStream.Write(oData, 0, oData.Length)
                                                oStream.Flush()
                                            End SyncLock
                                        End Sub
                Dim oPending As New List(Of Byte)
                Dim oBuffer(65535) As Byte
                While True
                    Dim oMessageBytes As Byte() = TakeMessage(oPending)
                    If oMessageBytes Is Nothing Then
                        Dim iRead As Integer = oStream.Read(oBuffer, 0, oBuffer.Length)
                        If iRead = 0 Then Exit While
                        oPending.AddRange(oBuffer.Take(iRead))
                        Continue While
                    End If
                    Dim oMessage As DecodedMessageClass = SIPDecode(oMessageBytes)
                    If oMessage Is Nothing Then
                        hLog.LogDebug("SIPREC " & Me.GetType.Name & " on Port [" & miPort.ToString & "] dropped a message that is not a handled SIP request from " & oRemote.ToString)
                        Continue While
                    End If
                    oMessage.SourceAddress = oRemote.Address.ToString
                    oMessage.SourcePort = oRemote.Port
                    oMessage.DestinationAddress = oLocal.Address.ToString
                    oMessage.DestinationPort = miPort
                    ProcessIncomingMessage(oMessage, ProtocolType.Tcp, oSend)
                End While
            End Using
        Catch ex As Exception
            hLog.LogDebug("SIPREC " & Me.GetType.Name & " on Port [" & miPort.ToString & "] connection from " & oRemote.ToString & " ended - " & ex.Message)
        Finally
            oClient.Close()
            SyncLock oClients
                oClients.Remove(oClient)
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Removes and returns the first complete message (head up to the blank line, then
    ''' Content-Length bytes of body); Nothing while it is incomplete. Leading blank lines
    ''' (keep-alives) are dropped.
    ''' </summary>
    Friend Shared Function TakeMessage(oPending As List(Of Byte)) As Byte()
        While oPending.Count > 0 AndAlso (oPending(0) = 13 OrElse oPending(0) = 10)
            oPending.RemoveAt(0)
        End While
        Dim sText As String = Text.Encoding.ASCII.GetString(oPending.ToArray)
        Dim iHeadEnd As Integer = sText.IndexOf(vbCrLf & vbCrLf)
        If iHeadEnd < 0 Then Return Nothing
        Dim iContentLength As Integer = 0
        Integer.TryParse(SIPHeaders.Parse(sText.Substring(0, iHeadEnd).Split({vbCrLf}, StringSplitOptions.None)).Value("Content-Length"), iContentLength)
        Dim iTotal As Integer = iHeadEnd + 4 + Math.Max(iContentLength, 0)
        If oPending.Count < iTotal Then Return Nothing
        Dim oMessage As Byte() = oPending.Take(iTotal).ToArray
        oPending.RemoveRange(0, iTotal)
        Return oMessage
    End Function

    Public Sub [Stop]()
        oListener.Stop()
        oThread.Join(5000)
        SyncLock oClients
            For Each oClient As TcpClient In oClients
                oClient.Close()
            Next
        End SyncLock
        hLog.LogNormal("SIPREC " & Me.GetType.Name & " stopped on Port [" & miPort.ToString & "]")
    End Sub

End Class

''' <summary>
''' SIPREC over TLS: the TCP listener with each connection wrapped in TLS, using the certificate
''' in SIPRECTLSCertificatePfxFilename (with SIPRECTLSCertificatePfxPassword), read for each
''' connection.
''' </summary>
Public Class SIPRECListenerTCPViaTLS
    Inherits SIPRECListenerTCP

    Public Sub New(iPort As UShort)
        MyBase.New(iPort)
    End Sub

    Protected Overrides Function OpenStream(oClient As TcpClient) As Stream
        Dim oCertificate As New X509Certificate2(My.Settings.SIPRECTLSCertificatePfxFilename, My.Settings.SIPRECTLSCertificatePfxPassword)
        Dim oStream As New SslStream(oClient.GetStream, False)
        oStream.AuthenticateAsServer(oCertificate, False, SslProtocols.Tls12, False)
        Return oStream
    End Function

End Class
