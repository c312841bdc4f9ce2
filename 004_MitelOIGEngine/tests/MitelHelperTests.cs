using System.Linq;
using MitelOIGEngine.StandardCCService;
using Xunit;

namespace MitelOIGEngine.Tests
{
    // MitelHelper maps an OIG event (advanced and standard form) to the CallEvent that 002 reads.
    public class MitelHelperTests
    {
        static readonly string[] DeviceNames = { "CALLING_DEVICE", "CALLED_DEVICE", "CONNECTED_DEVICE", "DROPPED_DEVICE", "CONTROLLER_DEVICE",
            "TRANSFERRED_DEVICE", "WAITING_DEVICE", "HOLDING_DEVICE", "ORIGINAL_DESTINATION_DEVICE", "NEW_DESTINATION_DEVICE" };

        // devices: name, then attribute name/value pairs; a name alone has no attribute list.
        static CallEvent[] Convert(string state, string cause, params string[][] devices)
        {
            var attributes = devices.Select(d => d.Length == 1 ? null : Enumerable.Range(0, d.Length / 2).Select(i => new deviceAttribute { attributeName = d[2 * i + 1], attributeValue = d[2 * i + 2] }).ToArray()).ToArray();
            var adv = new advEventMsg { eventType = advEventType.CALL_EVENT, callEvent = new advCallEvent { type = "CALL_STATE_CHANGE", callState = state, cause = cause,
                device = devices.Select((d, i) => new advDevice { deviceName = d[0], deviceAttribute = attributes[i] }).ToArray() } };
            var standard = new standardEventMsg { eventType = eventType.CALL_EVENT, callEvent = new callEvent { type = "CALL_STATE_CHANGE", callState = state, cause = cause,
                device = devices.Select((d, i) => new device { deviceName = d[0], deviceAttribute = attributes[i] }).ToArray() } };
            return new[] { MitelHelper.DisplayAdvEvent(adv), MitelHelper.DisplayEvent(standard) };
        }

        [Theory]
        [InlineData("DELIVERED", "DELIVERED", "101", "102")]
        [InlineData("DELIVERED", "REDIRECTED_TO", "101", "109")]
        [InlineData("DELIVERED", "DIVERTED_ALWAYS_TO", "101", "109")]
        [InlineData("DELIVERED", "TRANSFER_INVOKED", "110", "106")]
        [InlineData("ESTABLISHED", "ANSWERED", "101", "103")]
        [InlineData("ESTABLISHED", "SUPERVISED_TRANSFER", "106", "103")]
        [InlineData("ESTABLISHED", "ANSWERED_INVOKED", "102", "103")]
        [InlineData("ESTABLISHED", "RETRIEVE_INVOKED", "101", "103")]
        [InlineData("ESTABLISHED", "CONFERENCE_INVOKED", "105", "102")]
        [InlineData("ESTABLISHED", "CONFERENCED", "105", "")]
        [InlineData("IDLE", "ANY_CAUSE", "104", "103")]
        [InlineData("ORIGINATED", "NEW_CALL_INVOKED", "101", "")]
        [InlineData("ORIGINATED", "CONS_CALL_INVOKED", "101", "108")]
        [InlineData("HELD", "HARD_HOLD_INVOKED", "108", "107")]
        [InlineData("HELD", "HARD_HOLD", "108", "107")]
        [InlineData("FAILED", "ANY_CAUSE", "105", "")]
        [InlineData("RECEIVED", "REMOTE_PARTY_UPDATE", "103", "105")]
        [InlineData("RECEIVED", "TRANSFERRED_CALL", "103", "105")]
        public void Each_mapped_state_and_cause_takes_the_numbers_of_its_devices(string state, string cause, string actionFromNumber, string otherNumber)
        {
            // Device n of DeviceNames has number 101 + n.
            foreach (var callEvent in Convert(state, cause, DeviceNames.Select((name, i) => new[] { name, "NUMBER", (101 + i).ToString() }).ToArray()))
            {
                Assert.Equal("CALL_EVENT", callEvent.ReceivedEventType);
                Assert.Equal(state, callEvent.CallState);
                Assert.Equal(cause, callEvent.EventCause);
                Assert.Equal(actionFromNumber, callEvent.ActionFromNumber);
                Assert.Equal(otherNumber, callEvent.OtherNumber);
                Assert.Null(callEvent.UnknownMessage);
                Assert.Null(callEvent.InternalError);
            }
        }

        [Fact]
        public void Idle_takes_the_controller_only_when_the_connected_device_has_no_number_and_no_name()
        {
            var dropped = new[] { "DROPPED_DEVICE", "NUMBER", "104" };
            var controller = new[] { "CONTROLLER_DEVICE", "NUMBER", "105" };
            Assert.All(Convert("IDLE", "CLEARED", dropped, new[] { "CONNECTED_DEVICE", "NAME", "Reception" }, controller),
                e => Assert.Equal("Reception", e.OtherDevice.Name));
            Assert.All(Convert("IDLE", "CLEARED", dropped, new[] { "CONNECTED_DEVICE", "DEVICE_TYPE", "EXTERNAL" }, controller),
                e => Assert.Equal("105", e.OtherNumber));
        }

        [Fact]
        public void Dialed_digits_stand_in_for_a_missing_number_and_the_device_type_marks_internal_devices()
        {
            Assert.All(Convert("DELIVERED", "DELIVERED",
                new[] { "CALLING_DEVICE" },
                new[] { "CALLING_DEVICE", "DIALED_DIGITS", "9", "DEVICE_TYPE", "INTERNAL_DEVICE_TYPE" },
                new[] { "CALLED_DEVICE", "DIALED_DIGITS", "5", "NUMBER", "2002", "NAME", "Sales", "DEVICE_TYPE", "EXTERNAL" }), e =>
            {
                Assert.Equal("9", e.ActionFromNumber);
                Assert.True(e.ThisDevice.InternalDevice);
                Assert.Equal("2002", e.OtherNumber);
                Assert.Equal("Sales", e.OtherDevice.Name);
                Assert.False(e.OtherDevice.InternalDevice);
            });
        }

        [Fact]
        public void An_unmapped_pair_lists_its_devices_in_UnknownMessage()
        {
            Assert.All(Convert("QUEUED", "NEW_CAUSE", new[] { "CALLING_DEVICE", "NUMBER", "101", "NAME", "Front desk" }), e =>
            {
                Assert.Equal("New type STATE : QUEUED CAUSE:NEW_CAUSE [DEVICENAME : CALLING_DEVICE][NUMBER : 101][DEVICENAME : CALLING_DEVICE][NAME : Front desk]", e.UnknownMessage);
                Assert.Null(e.ThisDevice);
            });
        }

        [Fact]
        public void A_call_event_without_its_body_is_reported_in_InternalError()
        {
            var adv = MitelHelper.DisplayAdvEvent(new advEventMsg { eventType = advEventType.CALL_EVENT });
            var standard = MitelHelper.DisplayEvent(new standardEventMsg { eventType = eventType.CALL_EVENT });
            Assert.All(new[] { adv, standard }, e =>
            {
                Assert.NotNull(e.InternalError);
                Assert.StartsWith("Raw message in Json : ", e.RawMessage);
                Assert.Null(e.CallState);
            });
        }
    }
}
