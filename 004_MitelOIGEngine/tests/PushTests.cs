using System;
using System.Linq;
using MitelOIG;
using Xunit;

namespace MitelOIGEngine.Tests
{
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
        }

        public void Dispose()
        {
            if (controller != null) controller.Shutdown = true;
            oig.Dispose();
        }
    }
}
