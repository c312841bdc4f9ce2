' Stand-in for the Mitel SRC XML peer that MiSRCWorkerClass talks to through the MiSSL tunnel
' (a host, not rebuilt). It listens on loopback, answers session_req with session_resp naming
' its device numbers, then plays a small script of calls to the client as form-feed delimited
' XML (set_device_pointer_resp, unsolicited_status_resp), and answers start_handset_audio_req by
' sending RTP (G.711 u-law, a 1 kHz tone) to the address and port that the request names.
'
' Script lines: "wait <ms>", "pointer <dn> <Success|Revert>", "status <dn> <state> [<target dn>]",
' "drop" (closes the connection, as a lost link would).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml

Namespace MitelSRC

    Public Class SrcPeer
        Private ReadOnly oListener As TcpListener
        Private ReadOnly aDevices As String()
        Private ReadOnly aScript As String()
        ''' <summary>Written between a message and its form feed (an XML comment); empty by default.</summary>
        Public Property MessageMark As String = String.Empty
        Public Property RtpPackets As Integer = 50
        Public ReadOnly Property SessionCount As Integer
            Get
                Return iSessions
            End Get
        End Property
        Public ReadOnly Property Received As New List(Of String)
        Private iSessions As Integer = 0
        Private bStopping As Boolean = False

        Public Sub New(iPort As Integer, sDevices As String(), sScript As String())
            oListener = New TcpListener(IPAddress.Loopback, iPort)
            aDevices = sDevices
            aScript = sScript
        End Sub

        Public Sub Start()
            oListener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            oListener.Start()
            Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
            t.Start()
        End Sub

        Public Sub [Stop]()
            bStopping = True
            oListener.Stop()
        End Sub

        Private Sub AcceptLoop()
            While Not bStopping
                Try
                    Dim oClient As TcpClient = oListener.AcceptTcpClient()
                    Dim t As New Thread(Sub() Serve(oClient)) With {.IsBackground = True}
                    t.Start()
                Catch ex As Exception
                    Exit While
                End Try
            End While
        End Sub

        Private Sub Send(oStream As NetworkStream, sXml As String)
            Dim sMark As String = If(MessageMark.Length > 0, "<!--" & MessageMark & "-->", "")
            Dim b As Byte() = Encoding.ASCII.GetBytes(sXml & sMark & vbFormFeed)
            SyncLock oStream
                oStream.Write(b, 0, b.Length)
            End SyncLock
        End Sub

        Private Sub Serve(oClient As TcpClient)
            Dim oStream As NetworkStream = oClient.GetStream()
            Dim sBuffer As String = String.Empty
            Dim aBuff(4095) As Byte
            Try
                While Not bStopping
                    Dim n As Integer = oStream.Read(aBuff, 0, aBuff.Length)
                    If n = 0 Then Exit While
                    sBuffer &= Encoding.ASCII.GetString(aBuff, 0, n)
                    ' The client sends each request as one XML element with no delimiter.
                    Dim oDoc As New XmlDocument()
                    Try
                        oDoc.LoadXml(sBuffer)
                    Catch ex As XmlException
                        Continue While
                    End Try
                    sBuffer = String.Empty
                    SyncLock Received
                        Received.Add(oDoc.DocumentElement.Name)
                    End SyncLock
                    Select Case oDoc.DocumentElement.Name
                        Case "session_req"
                            Interlocked.Increment(iSessions)
                            Dim sb As New StringBuilder("<session_resp>")
                            For Each sDn In aDevices
                                sb.Append("<DeviceNumber>" & sDn & "</DeviceNumber>")
                            Next
                            sb.Append("<CTI_Sync_Procedure_Status>")
                            For Each sDn In aDevices
                                sb.Append("<Device><DeviceNumber>" & sDn & "</DeviceNumber><MonitorStatus>Success</MonitorStatus><MonitorFilter>All</MonitorFilter></Device>")
                            Next
                            sb.Append("</CTI_Sync_Procedure_Status></session_resp>")
                            Send(oStream, sb.ToString())
                            Dim t As New Thread(Sub() RunScript(oClient, oStream)) With {.IsBackground = True}
                            t.Start()
                        Case "start_handset_audio_req"
                            Dim sAddr As String = oDoc.DocumentElement.GetAttribute("IPAddr")
                            Dim iPort As Integer = CInt(oDoc.DocumentElement.GetAttribute("Port"))
                            Dim t As New Thread(Sub() SendRtp(sAddr, iPort)) With {.IsBackground = True}
                            t.Start()
                    End Select
                End While
            Catch ex As Exception
            End Try
            oClient.Close()
        End Sub

        Private Sub RunScript(oClient As TcpClient, oStream As NetworkStream)
            Try
                For Each sLine In aScript
                    Dim a As String() = sLine.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If a.Length = 0 Then Continue For
                    Select Case a(0)
                        Case "wait"
                            Thread.Sleep(CInt(a(1)))
                        Case "pointer"
                            Send(oStream, "<set_device_pointer_resp><CTI_Sync_Procedure_Status>" & a(2) & "</CTI_Sync_Procedure_Status><DeviceNumber>" & a(1) & "</DeviceNumber></set_device_pointer_resp>")
                        Case "status"
                            Dim sTarget As String = If(a.Length > 3, a(3), a(1))
                            Send(oStream, "<unsolicited_status_resp><CurrentState>" & a(2) & "</CurrentState><DeviceNumber>" & a(1) & "</DeviceNumber><ConnectionECN>" & a(1) & "</ConnectionECN><TargetDeviceECN>" & sTarget & "</TargetDeviceECN></unsolicited_status_resp>")
                        Case "drop"
                            oClient.Close()
                            Return
                    End Select
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>RTP version 2, payload type 0 (PCMU), 160 samples every 20 ms, one SSRC.</summary>
        Private Sub SendRtp(sAddr As String, iPort As Integer)
            Using oUdp As New UdpClient()
                Dim iSsrc As Integer = New Random().Next()
                For i As Integer = 0 To RtpPackets - 1
                    Dim p(12 + 160 - 1) As Byte
                    p(0) = &H80
                    p(1) = 0
                    p(2) = CByte((i >> 8) And &HFF) : p(3) = CByte(i And &HFF)
                    Dim iTs As Integer = i * 160
                    For k As Integer = 0 To 3
                        p(4 + k) = CByte((iTs >> (24 - 8 * k)) And &HFF)
                        p(8 + k) = CByte((iSsrc >> (24 - 8 * k)) And &HFF)
                    Next
                    For s As Integer = 0 To 159
                        p(12 + s) = LinearToULaw(CShort(8000 * Math.Sin(2 * Math.PI * 1000 * (iTs + s) / 8000)))
                    Next
                    oUdp.Send(p, p.Length, sAddr, iPort)
                    Thread.Sleep(20)
                Next
            End Using
        End Sub

        Private Shared Function LinearToULaw(iSample As Short) As Byte
            Dim iSign As Integer = If(iSample < 0, &H80, 0)
            Dim iMag As Integer = Math.Min(Math.Abs(CInt(iSample)), 32635) + 132
            Dim iExp As Integer = 7
            While iExp > 0 AndAlso (iMag And (&H4000 >> (7 - iExp))) = 0
                iExp -= 1
            End While
            Dim iMant As Integer = (iMag >> (iExp + 3)) And &HF
            Return CByte(Not (iSign Or (iExp << 4) Or iMant) And &HFF)
        End Function
    End Class

    Public Module Program
        ''' <summary>MitelSRC.exe port devices,comma,separated [script file] [message mark]</summary>
        Public Sub Main(args As String())
            If args.Length < 2 Then
                Console.WriteLine("MitelSRC.exe <port> <devices,comma,separated> [script file] [message mark]")
                Return
            End If
            Dim iPort As Integer = CInt(args(0))
            Dim aDevices As String() = args(1).Split(","c)
            Dim aScript As String() = If(args.Length > 2, File.ReadAllLines(args(2)), New String() {})
            Dim oPeer As New SrcPeer(iPort, aDevices, aScript)
            If args.Length > 3 Then oPeer.MessageMark = args(3)
            oPeer.Start()
            Console.WriteLine("Mitel SRC stand-in on 127.0.0.1:" & iPort & ", devices " & String.Join(",", aDevices))
            Thread.Sleep(Timeout.Infinite)
        End Sub
    End Module
End Namespace
