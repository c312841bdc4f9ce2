' Stand-in for the vendor's cloud API host that the service talks to (HandsetMonitorClass.vb and
' PelvoLioConnection.vb name it). It serves HTTPS on loopback with a self-signed certificate that
' openssl makes on first use and cert-sync adds to this user's Mono trust store. Every request needs
' Basic auth of an account given at start ("username@domain", password). It keeps what it is given
' under its data folder and answers from that, with no canned answers:
'   POST /calls                     a call record (JSON, audio in base64): stored unless its id is known
'   POST .../tasks, GET .../tasks   queue tasks for a recording node; GET waits up to ?wait= seconds
'   PUT or POST any other path      stores the body; GET of that path answers it, else 404
'   GET /account                    the account that the credentials name
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

Namespace PelvoLioApi

    Public Class ApiServer

        Private ReadOnly dataFolder As String
        Private ReadOnly port As Integer
        Private ReadOnly accounts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly taskQueues As New Dictionary(Of String, List(Of JObject))
        Private ReadOnly pollCounts As New Dictionary(Of String, Integer)
        Private listener As TcpListener = Nothing
        Private certificate As X509Certificate2 = Nothing
        Private nextTaskId As Integer = 1

        Public Sub New(ByVal dataFolder As String, Optional ByVal port As Integer = 443)
            Me.dataFolder = dataFolder
            Me.port = port
        End Sub

        Public Sub AddAccount(ByVal usernameAtDomain As String, ByVal password As String)
            SyncLock accounts
                accounts(usernameAtDomain) = password
            End SyncLock
        End Sub

        Public Sub Start()
            certificate = LoadOrCreateCertificate()
            Directory.CreateDirectory(dataFolder)
            listener = New TcpListener(IPAddress.Loopback, port)
            listener.Start()
            Dim acceptThread As New Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = "API stand-in"}
            acceptThread.Start()
        End Sub

        Public Sub [Stop]()
            If listener IsNot Nothing Then listener.Stop()
            listener = Nothing
        End Sub

        Private Sub AcceptLoop()
            Try
                While listener IsNot Nothing
                    Dim client As TcpClient = listener.AcceptTcpClient()
                    Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                    worker.Start()
                End While
            Catch ex As Exception
                ' The listener was stopped.
            End Try
        End Sub

        Private Sub Serve(ByVal client As TcpClient)
            Try
                Using tcp As TcpClient = client, tls As New SslStream(client.GetStream())
                    tls.AuthenticateAsServer(certificate, False, System.Security.Authentication.SslProtocols.Tls12, False)
                    Dim method As String = Nothing, target As String = Nothing
                    Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Dim requestLine As String = ReadLine(tls)
                    Dim parts As String() = requestLine.Split(" "c)
                    method = parts(0) : target = parts(1)
                    Dim line As String = ReadLine(tls)
                    While line.Length > 0
                        Dim colon As Integer = line.IndexOf(":"c)
                        If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                        line = ReadLine(tls)
                    End While
                    Dim body As Byte() = New Byte() {}
                    If headers.ContainsKey("Content-Length") Then body = ReadExactly(tls, Integer.Parse(headers("Content-Length")))
                    If headers.ContainsKey("Content-Encoding") AndAlso headers("Content-Encoding") = "gzip" AndAlso body.Length > 0 Then body = Gunzip(body)

                    Dim status As Integer = 200
                    Dim answer As String = Handle(method, target, headers, body, status)
                    Dim answerBytes As Byte() = Encoding.UTF8.GetBytes(If(answer, ""))
                    Dim head As String = "HTTP/1.1 " & status & " " & CType(status, HttpStatusCode).ToString() & vbCrLf &
                        "Content-Type: application/json" & vbCrLf & "Content-Length: " & answerBytes.Length & vbCrLf &
                        If(status = 401, "WWW-Authenticate: Basic realm=""api""" & vbCrLf, "") & "Connection: close" & vbCrLf & vbCrLf
                    Dim headBytes As Byte() = Encoding.ASCII.GetBytes(head)
                    tls.Write(headBytes, 0, headBytes.Length)
                    tls.Write(answerBytes, 0, answerBytes.Length)
                    tls.Flush()
                End Using
            Catch ex As Exception
                ' A broken connection ends only its own request.
            End Try
        End Sub

        Private Function Handle(ByVal method As String, ByVal target As String, ByVal headers As Dictionary(Of String, String), ByVal body As Byte(), ByRef status As Integer) As String
            Dim account As String = Authenticate(headers)
            If account Is Nothing Then status = 401 : Return "{""error"":""unauthorized""}"

            Dim query As String = String.Empty
            Dim path As String = target
            If target.Contains("?") Then path = target.Substring(0, target.IndexOf("?"c)) : query = target.Substring(target.IndexOf("?"c) + 1)
            path = "/" & Uri.UnescapeDataString(path).Trim("/"c)
            Dim accountFolder As String = IO.Path.Combine(dataFolder, account)

            If method = "GET" AndAlso path = "/account" Then
                Return New JObject(New JProperty("account", account)).ToString()
            End If

            If method = "POST" AndAlso path = "/calls" Then
                Dim record As JObject = JObject.Parse(Encoding.UTF8.GetString(body))
                Dim callId As String = SafeName(CStr(record("callid")))
                Dim callsFolder As String = IO.Path.Combine(accountFolder, "calls")
                Directory.CreateDirectory(callsFolder)
                Dim recordFile As String = IO.Path.Combine(callsFolder, callId & ".json")
                If File.Exists(recordFile) Then Return "{""stored"":false}"
                If record("audio") IsNot Nothing Then
                    File.WriteAllBytes(IO.Path.Combine(callsFolder, callId & "-" & SafeName(CStr(record("audiofilename")))), Convert.FromBase64String(CStr(record("audio"))))
                    record.Remove("audio")
                End If
                File.WriteAllText(recordFile, record.ToString())
                Return "{""stored"":true}"
            End If

            If path.EndsWith("/tasks") Then
                Dim key As String = account & path
                If method = "POST" Then
                    Dim task As JObject = JObject.Parse(Encoding.UTF8.GetString(body))
                    SyncLock taskQueues
                        If task("id") Is Nothing Then task("id") = nextTaskId : nextTaskId += 1
                        If Not taskQueues.ContainsKey(key) Then taskQueues(key) = New List(Of JObject)
                        taskQueues(key).Add(task)
                        Monitor.PulseAll(taskQueues)
                    End SyncLock
                    Return New JObject(New JProperty("id", task("id"))).ToString()
                End If
                Dim waitSeconds As Integer = 0
                If query.StartsWith("wait=") Then Integer.TryParse(query.Substring(5), waitSeconds)
                Dim deadline As Date = Date.UtcNow.AddSeconds(waitSeconds)
                SyncLock taskQueues
                    ' A node polls once at a time: a new poll answers the older ones empty.
                    Dim poll As Integer = If(pollCounts.ContainsKey(key), pollCounts(key), 0) + 1
                    pollCounts(key) = poll
                    Monitor.PulseAll(taskQueues)
                    While (Not taskQueues.ContainsKey(key) OrElse taskQueues(key).Count = 0) AndAlso Date.UtcNow < deadline AndAlso pollCounts(key) = poll
                        Monitor.Wait(taskQueues, TimeSpan.FromTicks(Math.Max(0, (deadline - Date.UtcNow).Ticks)))
                    End While
                    If pollCounts(key) <> poll Then Return "[]"
                    Dim delivered As New JArray()
                    If taskQueues.ContainsKey(key) Then
                        For Each task As JObject In taskQueues(key) : delivered.Add(task) : Next
                        taskQueues(key).Clear()
                    End If
                    Return delivered.ToString()
                End SyncLock
            End If

            Dim documentFile As String = IO.Path.Combine(accountFolder, "documents", SafeName(path.Trim("/"c)))
            If method = "PUT" OrElse method = "POST" Then
                Directory.CreateDirectory(IO.Path.GetDirectoryName(documentFile))
                File.WriteAllBytes(documentFile, body)
                Return "{}"
            End If
            If method = "GET" AndAlso File.Exists(documentFile) Then Return File.ReadAllText(documentFile)
            status = 404
            Return "{""error"":""not found""}"
        End Function

        ' Answers the account named by a Basic Authorization header whose password matches, else Nothing.
        Private Function Authenticate(ByVal headers As Dictionary(Of String, String)) As String
            If Not headers.ContainsKey("Authorization") OrElse Not headers("Authorization").StartsWith("Basic ") Then Return Nothing
            Dim pair As String = Encoding.UTF8.GetString(Convert.FromBase64String(headers("Authorization").Substring(6)))
            Dim colon As Integer = pair.IndexOf(":"c)
            If colon < 0 Then Return Nothing
            Dim user As String = pair.Substring(0, colon)
            SyncLock accounts
                If accounts.ContainsKey(user) AndAlso accounts(user) = pair.Substring(colon + 1) Then Return user.ToLowerInvariant()
            End SyncLock
            Return Nothing
        End Function

        Private Shared Function SafeName(ByVal name As String) As String
            Dim result As New StringBuilder()
            For Each c As Char In name
                result.Append(If(Char.IsLetterOrDigit(c) OrElse c = "."c OrElse c = "-"c OrElse c = "_"c OrElse c = "@"c, c, "_"c))
            Next
            Return result.ToString()
        End Function

        Private Shared Function ReadLine(ByVal stream As Stream) As String
            Dim line As New StringBuilder()
            Do
                Dim b As Integer = stream.ReadByte()
                If b < 0 OrElse b = 10 Then Exit Do
                If b <> 13 Then line.Append(ChrW(b))
            Loop
            Return line.ToString()
        End Function

        Private Shared Function ReadExactly(ByVal stream As Stream, ByVal count As Integer) As Byte()
            Dim buffer(count - 1) As Byte
            Dim offset As Integer = 0
            While offset < count
                Dim read As Integer = stream.Read(buffer, offset, count - offset)
                If read <= 0 Then Exit While
                offset += read
            End While
            Return buffer
        End Function

        Private Shared Function Gunzip(ByVal data As Byte()) As Byte()
            Using input As New MemoryStream(data), gzip As New Compression.GZipStream(input, Compression.CompressionMode.Decompress), output As New MemoryStream()
                gzip.CopyTo(output)
                Return output.ToArray()
            End Using
        End Function

        ' A self-signed certificate for the API host name, made once per user with openssl and added
        ' to the user's Mono trust store, so the service's own certificate check passes on loopback.
        Private Shared Function LoadOrCreateCertificate() As X509Certificate2
            Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "PelvoLioApiStandIn")
            Dim pfx As String = IO.Path.Combine(folder, "api.pfx")
            If Not File.Exists(pfx) Then
                Directory.CreateDirectory(folder)
                Dim crt As String = IO.Path.Combine(folder, "api.crt"), key As String = IO.Path.Combine(folder, "api.key")
                Run("openssl", "req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=" & ApiHostName & " -addext subjectAltName=DNS:" & ApiHostName & " -keyout """ & key & """ -out """ & crt & """")
                Run("openssl", "pkcs12 -export -passout pass:standin -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -inkey """ & key & """ -in """ & crt & """ -out """ & pfx & """")
                Run("cert-sync", "--user """ & crt & """")
            End If
            Return New X509Certificate2(pfx, "standin")
        End Function

        Public Const ApiHostName As String = "api.pelvolio.com"

        Private Shared Sub Run(ByVal program As String, ByVal arguments As String)
            Using p As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
                p.StandardOutput.ReadToEnd() : p.StandardError.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New Exception(program & " " & arguments & " failed with exit code " & p.ExitCode)
            End Using
        End Sub

    End Class

    Public Module Program
        ' Usage: PelvoLioApi.exe <data folder> <username@domain> <password>  (listens on 127.0.0.1:443)
        Public Sub Main(ByVal args As String())
            If args.Length <> 3 Then
                Console.WriteLine("Usage: PelvoLioApi.exe <data folder> <username@domain> <password>")
                Return
            End If
            Dim server As New ApiServer(args(0))
            server.AddAccount(args(1), args(2))
            server.Start()
            Console.WriteLine("API stand-in on https://" & ApiServer.ApiHostName & " (127.0.0.1:443), data in " & args(0))
            Thread.Sleep(Timeout.Infinite)
        End Sub
    End Module

End Namespace
