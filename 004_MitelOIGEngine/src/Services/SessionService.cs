// Client proxy for the OIG session service (SOAP 1.1, document/literal, bare), written by hand
// in the shape of a web reference: only the operations and fields that OIGController uses.
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace MitelOIGEngine.SessionService
{
    [WebServiceBinding(Name = "SessionServiceBinding")]
    public class SessionService : SoapHttpClientProtocol
    {
        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("loginExResponse")]
        public loginExResponse loginEx(loginEx loginEx)
        {
            return (loginExResponse)Invoke("loginEx", new object[] { loginEx })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("authenticateResponse")]
        public authenticateResponse authenticate(authenticate authenticate)
        {
            return (authenticateResponse)Invoke("authenticate", new object[] { authenticate })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("logoutResponse")]
        public logoutResponse logout(logout logout)
        {
            return (logoutResponse)Invoke("logout", new object[] { logout })[0];
        }

        [SoapDocumentMethod("", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Bare)]
        [return: XmlElement("resetSessionTimerResponse")]
        public resetSessionTimerResponse resetSessionTimer(resetSessionTimer resetSessionTimer)
        {
            return (resetSessionTimerResponse)Invoke("resetSessionTimer", new object[] { resetSessionTimer })[0];
        }
    }

    public class loginEx { public loginExRequest req; }

    public class loginExRequest
    {
        public string applicationName;
        public string applicationPassword;
        public string companyName;
        public string localPassword;
        public string version;
        public string certificate;
    }

    public class loginExResponse { public loginExResult @return; }

    public class loginExResult
    {
        public bool result;
        public long sessionId;
        public string authenticationData;
        public string errorDesc;
    }

    public class authenticate { public authenticateSessionRequest req; }

    public class authenticateSessionRequest
    {
        public long sessionId;
        public string signedAuthenticationData;
    }

    public class authenticateResponse { public authenticateResult @return; }

    public class authenticateResult
    {
        public bool result;
        public string errorDescription;
    }

    public class logout { public long sessionId; }

    public class logoutResponse { public sessionResult @return; }

    public class resetSessionTimer { public long sessionId; }

    public class resetSessionTimerResponse { public sessionResult @return; }

    public class sessionResult { public bool result; }
}
