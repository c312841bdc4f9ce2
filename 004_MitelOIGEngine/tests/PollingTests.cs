using System;
using System.Linq;
using System.Net;
using MitelOIG;
using Xunit;

namespace MitelOIGEngine.Tests
{
    // Polling mode (no eventAddress): OIGController asks the OIG for events with getEvent or advGetEvent.
    public class PollingTests : IDisposable
    {
        readonly OigServer oig = new OigServer();
        OIGController controller;

        [Fact]
        public void Logs_in_monitors_phones_and_stops_monitoring_one()
        {
            controller = Oig.Start(oig, "", false, "4001", "4003");
            Assert.True(controller.sessionIdent > 0);
            oig.Call("4001", "4002");
            Assert.Equal(new[] { "DELIVERED", "ESTABLISHED", "IDLE" }, Oig.From("4001", 3).Select(e => e.CallState));

            long objectId = controller.getPhoneObjId("4001");
            Assert.True(controller.stopMonitorPhone(objectId));
            Assert.False(controller.stopMonitorPhone(objectId));
            oig.Call("4001", "4002");
            oig.Call("4003", "4004");
            Assert.Equal(3, Oig.From("4003", 3).Length);
            Assert.Equal(3, Oig.From("4001", 3).Length);

            // The OIG's untrusted certificate is taken for its own address only: another HTTPS server
            // of the process with such a certificate is refused.
            using (var other = new OigServer())
            {
                var refused = Assert.Throws<WebException>(() => WebRequest.Create("https://127.0.0.1:" + other.Port + "/").GetResponse());
                Assert.Equal(WebExceptionStatus.TrustFailure, refused.Status);
            }
        }

        [Fact]
        public void Advanced_polling_hands_events_to_ProcessEvent()
        {
            controller = Oig.Start(oig, null, true, "4101");
            oig.Call("4101", "4102");
            var events = Oig.From("4101", 3);
            Assert.Equal(new[] { "DELIVERED", "ESTABLISHED", "IDLE" }, events.Select(e => e.CallState));
            Assert.All(events, e => Assert.Equal("4102", e.OtherNumber));
        }

        [Fact]
        public void Unreachable_OIG_fails_the_constructor()
        {
            oig.Dispose();
            Assert.ThrowsAny<Exception>(() => Oig.Start(oig, "", false, "4201"));
        }

        public void Dispose()
        {
            if (controller != null) controller.Shutdown = true;
            oig.Dispose();
        }
    }
}
