// Stand-in for the Mitel OIG server: a plain SOAP 1.1 server over HTTPS on loopback, with a
// self-signed certificate made at start. It answers the session service and the call-control
// service at the paths OIGController calls, keeps sessions, object ids, monitors and event queues
// in memory, and plays the calls it is handed: each step goes to every session that monitors a
// party of the call, pushed to its registered event handler or queued for getEvent/advGetEvent.
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace MitelOIG
{
    public class OigServer : IDisposable
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

        class Session
        {
            public long Id;
            public bool Advanced;
            public string HandlerUrl;
            public DateTime LastUse = DateTime.UtcNow;
            public ConcurrentDictionary<long, bool> Monitored = new ConcurrentDictionary<long, bool>();
            public BlockingCollection<XElement> Events = new BlockingCollection<XElement>();
        }

        readonly TcpListener listener;
        // Made once a process: servers started side by side share it.
        static readonly Lazy<X509Certificate2> SharedCertificate = new Lazy<X509Certificate2>(MakeCertificate);
        readonly X509Certificate2 certificate = SharedCertificate.Value;
        readonly TimeSpan sessionTimeout;
        readonly ConcurrentDictionary<long, Session> sessions = new ConcurrentDictionary<long, Session>();
        readonly ConcurrentDictionary<string, long> ids = new ConcurrentDictionary<string, long>();
        long lastId;

        public int Port { get; private set; }

        /// <summary>Listens on 127.0.0.1:port (0 takes a free port). A session that makes no call
        /// within sessionTimeoutSeconds ends.</summary>
        public OigServer(int port = 0, int sessionTimeoutSeconds = 120)
        {
            sessionTimeout = TimeSpan.FromSeconds(sessionTimeoutSeconds);
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            listener.Stop();
        }

        /// <summary>Plays a call from one number to another: ringing, answered, cleared.</summary>
        public void Call(string from, string to)
        {
            Play("DELIVERED", "DELIVERED", from, to, "CALLING_DEVICE", from, "CALLED_DEVICE", to);
            Play("ESTABLISHED", "ANSWERED", from, to, "CALLING_DEVICE", from, "CONNECTED_DEVICE", to);
            Play("IDLE", "CALL_CLEARED", from, to, "DROPPED_DEVICE", from, "CONNECTED_DEVICE", to);
        }

        void Play(string state, string cause, string from, string to, params string[] devices)
        {
            var evt = new XElement("event", new XElement("eventType", "CALL_EVENT"),
                new XElement("callEvent", new XElement("type", "CALL_STATE_CHANGE"), new XElement("callState", state), new XElement("cause", cause),
                    Enumerable.Range(0, devices.Length / 2).Select(i => new XElement("device", new XElement("deviceName", devices[2 * i]),
                        Attribute("NUMBER", devices[2 * i + 1]), Attribute("DEVICE_TYPE", "INTERNAL_DEVICE_TYPE")))));
            foreach (var session in sessions.Values.Where(s => DateTime.UtcNow - s.LastUse < sessionTimeout))
            {
                foreach (var objectId in session.Monitored.Keys.Where(o => o == IdOf(from) || o == IdOf(to)))
                {
                    if (session.HandlerUrl == null) session.Events.Add(evt);
                    else Push(session, evt);
                }
            }
        }

        static XElement Attribute(string name, string value)
        {
            return new XElement("deviceAttribute", new XElement("attributeName", name), new XElement("attributeValue", value));
        }

        void Push(Session session, XElement evt)
        {
            var body = new XElement(Soap + "Envelope", new XElement(Soap + "Body", new XElement(session.Advanced ? "advHandleEvent" : "handleEvent", evt)));
            try
            {
                using (var client = new WebClient())
                {
                    client.Headers["Content-Type"] = "text/xml; charset=utf-8";
                    client.Headers["SOAPAction"] = "\"\"";
                    client.UploadString(session.HandlerUrl, body.ToString(SaveOptions.DisableFormatting));
                }
            }
            catch (WebException e)
            {
                Console.Error.WriteLine("OIG stand-in: push to " + session.HandlerUrl + " failed: " + e.Message);
            }
        }

        long IdOf(string key)
        {
            return ids.GetOrAdd(key, k => Interlocked.Increment(ref lastId));
        }

        Session Find(string sessionId)
        {
            Session session;
            if (!sessions.TryGetValue(long.Parse(sessionId), out session)) return null;
            if (DateTime.UtcNow - session.LastUse >= sessionTimeout)
            {
                sessions.TryRemove(session.Id, out session);
                return null;
            }
            session.LastUse = DateTime.UtcNow;
            return session;
        }

        // Answers one operation; the reply's fields go in its "return" element.
        object[] Answer(string operation, Func<string, string> value)
        {
            if (operation == "loginEx")
            {
                var session = new Session { Id = Interlocked.Increment(ref lastId), Advanced = !string.IsNullOrEmpty(value("certificate")) };
                sessions[session.Id] = session;
                return new object[] { Field("result", true), Field("sessionId", session.Id), Field("authenticationData", Guid.NewGuid()) };
            }
            Session s;
            if (operation == "logout") return new object[] { Field("result", sessions.TryRemove(long.Parse(value("sessionId")), out s)) };
            s = Find(value("sessionId"));
            if (s == null) return new object[] { Field("result", false), Field("errorDescription", "invalid session") };
            switch (operation)
            {
                case "resetSessionTimer":
                    return new object[] { Field("result", true) };
                case "getIcpId":
                    return new object[] { Field("result", true), Field("icpId", IdOf(value("icpIpAddress"))) };
                case "registerEventHandler":
                    s.HandlerUrl = value("eventHandlerURL");
                    return new object[] { Field("result", true) };
                case "getPhoneNumberId":
                    return new object[] { Field("result", true), Field("objectId", IdOf(value("primeDn"))) };
                case "monitorObject":
                    long objectId = long.Parse(value("objectId"));
                    if (!ids.Values.Contains(objectId)) return new object[] { Field("result", false), Field("errorDescription", "unknown object") };
                    s.Monitored[objectId] = true;
                    return new object[] { Field("result", true) };
                case "stopMonitor":
                    bool was;
                    return new object[] { Field("result", s.Monitored.TryRemove(long.Parse(value("objectId")), out was)) };
                case "getEvent":
                case "advGetEvent":
                    XElement evt;
                    if (!s.Events.TryTake(out evt, int.Parse(value("timeout")))) return new object[] { Field("result", false) };
                    return new object[] { Field("result", true), evt.Elements() };
            }
            return null;
        }

        static XElement Field(string name, object value)
        {
            return new XElement(name, value is bool ? value.ToString().ToLowerInvariant() : value);
        }

        void Accept()
        {
            try
            {
                while (true)
                {
                    var client = listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException)
            {
                // Stopped.
            }
        }

        // One HTTP request a connection: read the SOAP request, answer it, close.
        void Serve(TcpClient client)
        {
            try
            {
                using (client)
                using (var stream = new SslStream(client.GetStream()))
                {
                    stream.AuthenticateAsServer(certificate, false, SslProtocols.Tls12, false);
                    var head = new StringBuilder();
                    for (int b; !head.ToString().EndsWith("\r\n\r\n") && (b = stream.ReadByte()) >= 0;) head.Append((char)b);
                    var lines = head.ToString().Split(new[] { "\r\n" }, StringSplitOptions.None);
                    string path = lines[0].Split(' ')[1];
                    var length = lines.Where(l => l.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase)).Select(l => int.Parse(l.Substring(15))).FirstOrDefault();
                    if (lines.Any(l => l.Equals("Expect: 100-continue", StringComparison.OrdinalIgnoreCase))) Write(stream, "HTTP/1.1 100 Continue\r\n\r\n");
                    var body = new byte[length];
                    for (int read = 0; read < length;) read += stream.Read(body, read, length - read);

                    var operation = XDocument.Parse(Encoding.UTF8.GetString(body)).Root.Element(Soap + "Body").Elements().First();
                    var ns = operation.Name.Namespace;
                    object[] fields = path == "/mitel/oig/session/SessionService" || path == "/mitel/oig/cc/StandardCCService"
                        ? Answer(operation.Name.LocalName, name => (string)operation.Descendants().FirstOrDefault(e => e.Name.LocalName == name))
                        : null;
                    if (fields == null)
                    {
                        Write(stream, "HTTP/1.1 404 Not Found\r\nContent-Length: 0\r\nConnection: close\r\n\r\n");
                        return;
                    }
                    var reply = new XElement(operation.Name.LocalName + "Response", new XElement("return", fields));
                    foreach (var e in reply.DescendantsAndSelf()) e.Name = ns + e.Name.LocalName;
                    var envelope = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", reply));
                    var bytes = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting));
                    Write(stream, "HTTP/1.1 200 OK\r\nContent-Type: text/xml; charset=utf-8\r\nContent-Length: " + bytes.Length + "\r\nConnection: close\r\n\r\n");
                    stream.Write(bytes, 0, bytes.Length);
                }
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("OIG stand-in: " + e.Message);
            }
        }

        static void Write(SslStream stream, string text)
        {
            var bytes = Encoding.ASCII.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
        }

        // A self-signed certificate for 127.0.0.1 with its key, made with Mono's own Mono.Security.
        static X509Certificate2 MakeCertificate()
        {
            // Mono pads a key's private numbers to full length, and one that begins with a zero byte
            // goes into the key bag as a non-minimal INTEGER that Mono's TLS (btls) cannot load:
            // every handshake with the certificate would fail. Such a key is made again.
            RSACryptoServiceProvider key;
            RSAParameters numbers;
            do
            {
                key = new RSACryptoServiceProvider(2048);
                numbers = key.ExportParameters(true);
            } while (new[] { numbers.D, numbers.DP, numbers.DQ, numbers.InverseQ }.Any(n => n[0] == 0));
            var builder = new Mono.Security.X509.X509CertificateBuilder(3)
            {
                SerialNumber = new byte[] { 1 },
                IssuerName = "CN=127.0.0.1",
                SubjectName = "CN=127.0.0.1",
                NotBefore = DateTime.UtcNow.AddDays(-1),
                NotAfter = DateTime.UtcNow.AddYears(1),
                SubjectPublicKey = key
            };
            var pkcs12 = new Mono.Security.X509.PKCS12 { Password = "oig" };
            pkcs12.AddCertificate(new Mono.Security.X509.X509Certificate(builder.Sign(key)));
            pkcs12.AddPkcs8ShroudedKeyBag(key);
            return new X509Certificate2(pkcs12.GetBytes(), "oig");
        }
    }
}
