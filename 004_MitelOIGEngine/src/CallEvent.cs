/*
 * Holds one phone call event as plain settable properties with no logic of its own. The empty
 * constructor leaves every property null, including both DeviceDetail references, so callers must
 * check for null before reading nested fields.
 */
namespace MitelOIGEngine
{
    /// <summary>
    /// This Class Holds a Phone Call Event
    /// </summary>
    public class CallEvent
    {
        public CallEvent()
        {
        }

        public DeviceDetail ThisDevice { get; set; }

        public DeviceDetail OtherDevice { get; set; }

        public string ActionFromNumber { get; set; }
        public string OtherNumber { get; set; }

        public string ReceivedEventType { get; set; }

        public string CallEventType { get; set; }

        public string CallState { get; set; }

        public string EventCause { get; set; }

        public string InternalError { get; set; }

        public string UnknownMessage { get; set; }

        public string RawMessage { get; set; }

    }
}
