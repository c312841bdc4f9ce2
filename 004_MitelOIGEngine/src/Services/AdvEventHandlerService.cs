// Service contract for the advanced event handler that the OIG pushes events to (SOAP 1.1),
// written by hand in the shape of a service reference: only the types and members AdvEventHandler uses.
using System.ServiceModel;
using System.Xml.Serialization;

namespace MitelOIGEngine.AdvEventHandlerService
{
    [ServiceContract]
    public interface AdvEventHandlerCCServicePortType
    {
        [OperationContract(Action = "", ReplyAction = "*")]
        [XmlSerializerFormat]
        advHandleEventResponse1 advHandleEvent(advHandleEventRequest request);
    }

    [MessageContract(IsWrapped = false)]
    public class advHandleEventRequest
    {
        [MessageBodyMember(Namespace = "")]
        public advHandleEvent advHandleEvent;
    }

    public class advHandleEvent { public advEventMsg @event; }

    [MessageContract(IsWrapped = false)]
    public class advHandleEventResponse1
    {
        [MessageBodyMember(Namespace = "")]
        public advHandleEventResponse advHandleEventResponse;
    }

    public class advHandleEventResponse { public bool @return; }

    public enum advEventMsgEventType { CALL_EVENT }

    public class advEventMsg
    {
        public advEventMsgEventType eventType;
        public advEventMsgCallEvent callEvent;
    }

    public class advEventMsgCallEvent
    {
        public string type;
        public string callState;
        public string cause;
        [XmlElement("device")]
        public advEventMsgCallEventDevice[] device;
    }

    public class advEventMsgCallEventDevice
    {
        public string deviceName;
        [XmlElement("deviceAttribute")]
        public advEventMsgCallEventDeviceDeviceAttribute[] deviceAttribute;
    }

    public class advEventMsgCallEventDeviceDeviceAttribute
    {
        public string attributeName;
        public string attributeValue;
    }
}
