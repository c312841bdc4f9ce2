// Client proxy for the OIG call-control service (SOAP 1.1, document/literal, bare), written by hand
// in the shape of a web reference: only the operations and fields that OIGController and MitelHelper use.
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace MitelOIGEngine.StandardCCService
{
    [WebServiceBinding(Name = "StandardCCServiceBinding")]
    public class StandardCCService : SoapHttpClientProtocol
    {
        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("advGetEventResponse")]
        public advGetEventResponse advGetEvent(advGetEvent advGetEvent)
        {
            return (advGetEventResponse)Invoke("advGetEvent", new object[] { advGetEvent })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("getEventResponse")]
        public getEventResponse getEvent(getEvent getEvent)
        {
            return (getEventResponse)Invoke("getEvent", new object[] { getEvent })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("getPhoneNumberIdResponse")]
        public getPhoneNumberIdResponse getPhoneNumberId(getPhoneNumberId getPhoneNumberId)
        {
            return (getPhoneNumberIdResponse)Invoke("getPhoneNumberId", new object[] { getPhoneNumberId })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("advGetACDAgentIdResponse")]
        public advGetACDAgentIdResponse advGetACDAgentId(advGetACDAgentId advGetACDAgentId)
        {
            return (advGetACDAgentIdResponse)Invoke("advGetACDAgentId", new object[] { advGetACDAgentId })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("monitorObjectResponse")]
        public monitorObjectResponse monitorObject(monitorObject monitorObject)
        {
            return (monitorObjectResponse)Invoke("monitorObject", new object[] { monitorObject })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("stopMonitorResponse")]
        public stopMonitorResponse stopMonitor(stopMonitor stopMonitor)
        {
            return (stopMonitorResponse)Invoke("stopMonitor", new object[] { stopMonitor })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("getIcpIdResponse")]
        public getIcpIdResponse getIcpId(getIcpId getIcpId)
        {
            return (getIcpIdResponse)Invoke("getIcpId", new object[] { getIcpId })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("registerEventHandlerResponse")]
        public registerEventHandlerResponse registerEventHandler(registerEventHandler registerEventHandler)
        {
            return (registerEventHandlerResponse)Invoke("registerEventHandler", new object[] { registerEventHandler })[0];
        }
    }

    public class advGetEvent
    {
        public long sessionId;
        public int timeout;
    }

    public class advGetEventResponse { public advEventMsg @return; }

    public class getEvent
    {
        public long sessionId;
        public int timeout;
    }

    public class getEventResponse { public standardEventMsg @return; }

    public class getPhoneNumberId { public getPhoneNumberIdRequest request; }

    public class getPhoneNumberIdRequest
    {
        public long sessionId;
        public string primeDn;
        public long icpId;
    }

    public class getPhoneNumberIdResponse { public objectIdResult @return; }

    public class advGetACDAgentId
    {
        public long sessionId;
        public string agentDn;
        public long icpId;
    }

    public class advGetACDAgentIdResponse { public objectIdResult @return; }

    public class objectIdResult
    {
        public bool result;
        public long objectId;
        public string errorDescription;
    }

    public class monitorObject
    {
        public long sessionId;
        public long objectId;
    }

    public class monitorObjectResponse { public monitorObjectResult @return; }

    public class monitorObjectResult
    {
        public bool result;
        public string errorDescription;
    }

    public class stopMonitor
    {
        public long sessionId;
        public long objectId;
    }

    public class stopMonitorResponse { public result @return; }

    public class registerEventHandler
    {
        public long sessionId;
        public string eventHandlerURL;
    }

    public class registerEventHandlerResponse { public result @return; }

    public class result
    {
        [XmlElement("result")]
        public bool result1;
        public string errorDescription;
    }

    public class getIcpId { public getIcpIdRequest request; }

    public class getIcpIdRequest
    {
        public string icpIpAddress;
        public long sessionId;
    }

    public class getIcpIdResponse { public getIcpIdResult @return; }

    public class getIcpIdResult
    {
        public bool result;
        public long icpId;
        public string errorDescription;
    }

    public enum advEventType { CALL_EVENT }

    public class advEventMsg
    {
        public bool result;
        public advEventType eventType;
        public advCallEvent callEvent;
    }

    public class advCallEvent
    {
        public string type;
        public string callState;
        public string cause;
        [XmlElement("device")]
        public advDevice[] device;
    }

    public class advDevice
    {
        public string deviceName;
        [XmlElement("deviceAttribute")]
        public deviceAttribute[] deviceAttribute;
    }

    public enum eventType { CALL_EVENT }

    public class standardEventMsg
    {
        public bool result;
        public eventType eventType;
        public callEvent callEvent;
    }

    public class callEvent
    {
        public string type;
        public string callState;
        public string cause;
        [XmlElement("device")]
        public device[] device;
    }

    public class device
    {
        public string deviceName;
        [XmlElement("deviceAttribute")]
        public deviceAttribute[] deviceAttribute;
    }

    public class deviceAttribute
    {
        public string attributeName;
        public string attributeValue;
    }
}
