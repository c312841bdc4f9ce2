// Service contract for the basic event handler that the OIG pushes events to (SOAP 1.1),
// written by hand in the shape of a service reference: only the types and members BasicEventHandler uses.
using System.ServiceModel;
using System.Xml.Serialization;

namespace MitelOIGEngine.BasicEventHandlerService
{
    [ServiceContract]
    public interface EventHandlerCCServicePortType
    {
        [OperationContract(Action = "", ReplyAction = "*")]
        [XmlSerializerFormat]
        handleEventResponse1 handleEvent(handleEventRequest request);
    }

    [MessageContract(IsWrapped = false)]
    public class handleEventRequest
    {
        [MessageBodyMember(Namespace = "")]
        public handleEvent handleEvent;
    }

    public class handleEvent { public standardEventMsg @event; }

    [MessageContract(IsWrapped = false)]
    public class handleEventResponse1
    {
        [MessageBodyMember(Namespace = "")]
        public handleEventResponse handleEventResponse;
    }

    public class handleEventResponse { public bool @return; }

    public enum standardEventMsgEventType { CALL_EVENT }

    public class standardEventMsg
    {
        public standardEventMsgEventType eventType;
        public standardEventMsgCallEvent callEvent;
    }

    public class standardEventMsgCallEvent
    {
        public string type;
        public string callState;
        public string cause;
        [XmlElement("device")]
        public standardEventMsgCallEventDevice[] device;
    }

    public class standardEventMsgCallEventDevice
    {
        public string deviceName;
        [XmlElement("deviceAttribute")]
        public standardEventMsgCallEventDeviceDeviceAttribute[] deviceAttribute;
    }

    public class standardEventMsgCallEventDeviceDeviceAttribute
    {
        public string attributeName;
        public string attributeValue;
    }
}
