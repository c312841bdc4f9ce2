using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using MitelOIG;
using Xunit;

namespace MitelOIGEngine.Tests
{
    // Push mode: OIGController hosts the event handler at eventAddress and the OIG pushes to it.
    // Each class runs beside the others, so the 5 s waits in the controller overlap.
    public class AdvancedPushTests : IDisposable
    {
        readonly OigServer oig = new OigServer();
        OIGController controller;

        [Fact]
        public void Pushed_advanced_events_of_a_call_reach_ProcessEvent()
        {
            controller = Oig.Start(oig, Oig.EventAddress(), true, "2001");
            oig.Call("2001", "2002");
            var events = Oig.From("2001", 3);
            Assert.Equal(new[] { "DELIVERED", "ESTABLISHED", "IDLE" }, events.Select(e => e.CallState));
            Assert.All(events, e => Assert.Equal("2002", e.OtherNumber));
            Assert.True(events[0].ThisDevice.InternalDevice);
        }

        public void Dispose()
        {
            controller.Shutdown = true;
            oig.Dispose();
        }
    }

    public class BasicPushTests : IDisposable
    {
        readonly OigServer oig = new OigServer();
        OIGController controller;

        [Fact]
        public void Pushed_basic_events_of_a_call_reach_ProcessEvent()
        {
            controller = Oig.Start(oig, Oig.EventAddress(), false, "3002");
            oig.Call("3001", "3002");
            var events = Oig.From("3001", 3);
            Assert.Equal(new[] { "DELIVERED", "ESTABLISHED", "IDLE" }, events.Select(e => e.CallState));
            Assert.All(events, e => Assert.Equal("3002", e.OtherNumber));
        }

        public void Dispose()
        {
            controller.Shutdown = true;
            oig.Dispose();
        }
    }

    public class KeepAliveTests : IDisposable
    {
        // Sessions end after 10 s without a call, so the keep-alive after 30 s is refused.
        readonly OigServer oig = new OigServer(0, 10);
        OIGController controller;

        [Fact]
        public void Refused_keep_alive_shuts_the_controller_down()
        {
            controller = Oig.Start(oig, Oig.EventAddress(), true, "5001");
            Assert.False(controller.Shutdown);
            Assert.True(SpinWait.SpinUntil(() => controller.Shutdown, 40000));
            Assert.True(controller.eventHandlerThread.Join(15000));
            Assert.False(controller.IsEventHandlerReady);
        }

        public void Dispose()
        {
            controller.Shutdown = true;
            oig.Dispose();
        }
    }

    public class EventHandlerFailureTests : IDisposable
    {
        readonly OigServer oig = new OigServer();
        readonly TcpListener taken = new TcpListener(IPAddress.Loopback, 0);

        [Fact]
        public void Controller_returns_shut_down_when_its_event_handler_cannot_listen()
        {
            taken.Start();
            var controller = Oig.Start(oig, "http://127.0.0.1:" + ((IPEndPoint)taken.LocalEndpoint).Port + "/oig/events", true, "6001");
            Assert.True(controller.Shutdown);
            Assert.False(controller.IsEventHandlerReady);
        }

        public void Dispose()
        {
            taken.Stop();
            oig.Dispose();
        }
    }
}
