using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using MitelOIG;

namespace MitelOIGEngine.Tests
{
    /// <summary>Starts OIGController against the stand-in OIG as 002 does, and collects what it
    /// hands to ProcessEvent (one static delegate for all tests, so each test uses its own numbers).</summary>
    static class Oig
    {
        static readonly ConcurrentQueue<CallEvent> received = new ConcurrentQueue<CallEvent>();

        // Mono's WCF can fail ("Collection was modified") when event handler hosts are set up on several
        // threads at once, so the controllers start one at a time.
        static readonly object starting = new object();

        public static OIGController Start(OigServer oig, string eventAddress, bool advanced, params string[] numbers)
        {
            lock (starting)
                return new OIGController(received.Enqueue, "127.0.0.1", "127.0.0.1:" + oig.Port, eventAddress, new ConcurrentBag<string>(numbers),
                    "Recorder", "secret", "Company", "local", "1.0", "", advanced);
        }

        public static string EventAddress()
        {
            return "http://127.0.0.1:" + FreePort() + "/oig/events";
        }

        public static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>The events acted from this number, once there are at least count of them (20 s at most).</summary>
        public static CallEvent[] From(string number, int count)
        {
            Func<CallEvent[]> events = () => received.Where(e => e.ActionFromNumber == number).ToArray();
            SpinWait.SpinUntil(() => events().Length >= count, 20000);
            return events();
        }
    }
}
