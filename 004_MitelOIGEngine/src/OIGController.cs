/*
 * Connects to a Mitel OIG over SOAP, logs in, and keeps the session delivering call events for a
 * set of phone numbers. The constructor drives everything in a fixed order. It logs out any
 * earlier session, logs in through GetSession (which also builds the call-control client), looks
 * up the ICP id, then either starts a polling thread or hosts a local WCF event handler and
 * registers its URL, and finally asks the OIG to monitor each device. The session id, ICP id and
 * ccService set early are read by every later request, so this order must hold. Events reach the
 * caller through the static ProcessEventMethod, and the Shutdown flag stops whichever background
 * loop is running.
 */
using MitelOIGEngine.StandardCCService;
using MitelOIGEngine.SessionService;
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Net;
using System.ServiceModel;
using MitelOIGEngine.BasicEventHandlerService;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using MitelOIGEngine.AdvEventHandlerService;
using System.Net.Http;
using System.IO;


namespace MitelOIGEngine
{
    /// <summary>
    /// One instance owns one OIG session and one background thread, either the poller or the event
    /// handler host.
    /// </summary>
    public class OIGController
    {
        /// <summary>
        /// Created in GetSession rather than in the constructor, so it is null until login has
        /// begun; every call-control request and the poller use it.
        /// </summary>
        private StandardCCService.StandardCCService ccService;
        /// <summary>
        /// Used for login, authenticate, logout and session-timer resets; its Url is set in the
        /// constructor before any of those calls.
        /// </summary>
        private SessionService.SessionService sessionServer;
        public delegate void ProcessEvent(CallEvent callEvent);
        public Thread eventHandlerThread;
        public Thread eventPollerThread;
        /// <summary>
        /// Set from the loginEx reply and sent with each request; GetSession resets it to 0 on
        /// failure, and RegEventHandler refuses to run unless it is above 0.
        /// </summary>
        public long sessionIdent;
        /// <summary>
        /// Stays 0 if GetIcpId gets a failure result, and is sent with every phone and agent id
        /// lookup.
        /// </summary>
        private long icpIdent;
        private string icpAddress;
        private string oigAddress;
        /// <summary>
        /// Null or empty selects polling; otherwise it is a full URL on which this process hosts
        /// the event handler, and its scheme decides the binding's security.
        /// </summary>
        private string eventAddress;
        // The addresses of the OIGs and event handlers of the controllers built in this process.
        private static readonly ConcurrentDictionary<string, bool> ownAuthorities = new ConcurrentDictionary<string, bool>();
        // An OIG and our own event handler commonly have their own, untrusted certificates, so those are
        // taken for their own addresses alone; every other HTTPS connection of the process is checked as usual.
        public static bool ValidateRemoteCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors policyErrors)
        {
            // Authorities are compared as Uri.Authority gives them: an oigAddress of "host:8443"
            // is stored as "host:8443", while "host:443" is stored as "host" because 443 is the
            // default https port.
            return policyErrors == SslPolicyErrors.None || (sender is HttpWebRequest request && ownAuthorities.ContainsKey(request.RequestUri.Authority));
        }
        /// <summary>
        /// Only read in the constructor, where each entry is resolved to an object id and
        /// monitored.
        /// </summary>
        public ConcurrentBag<string> deviceList;
        private string ApplicationName;
        private string ApplicationPassword;
        private string CompanyName;
        private string LocalPassword;
        private string Version;
        public bool Debug = true;
        /// <summary>
        /// Set by the handler thread when the keep-alive or reachability check fails, and checked
        /// by every loop here; once it is true, the handler thread closes the host and logs out.
        /// </summary>
        public bool Shutdown;
        /// <summary>
        /// Set only by the handler thread after a successful HTTP probe; the constructor blocks
        /// until this or Shutdown becomes true.
        /// </summary>
        public bool IsEventHandlerReady;
        public LogFile log = new LogFile();
        public bool IsAdvancedHandler;
        /// <summary>
        /// Static, so it is shared by every controller in the process, and the last constructor
        /// call decides which method receives events from all of them.
        /// </summary>
        public static OIGController.ProcessEvent ProcessEventMethod;
        public OIGController(OIGController.ProcessEvent processEventMethod, string _icpAddress, string _oigAddress, string _eventAddress, ConcurrentBag<string> _deviceList, 
            string _applicationName, string _applicationPassword, string _companyName, string _localPassword, string _version, string oldMitelSession, bool isAdvancedHandler)
        {
            try
            {  
                Shutdown = false;
                IsEventHandlerReady = false;
                // The directory of the entry assembly's first module, so the Log folder sits
                // beside the executable.
                string logpath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().GetModules()[0].FullyQualifiedName);

                if (!Directory.Exists(logpath + @"\Log"))
                {
                    Directory.CreateDirectory(logpath + @"\Log");
                }

                // Logs go to both console and file, stamped with time to the millisecond, at
                // normal and debug levels.
                log.Open(logpath + @"\Log", "PelvoLio VoIP Client - Mitel - Debug", "txt", 7, LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL | LogFile.LOGFILE_LEVEL_TYPE.LOG_DEBUG, LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE | LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_TIME | LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_FILE | LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS, null, null);
                icpAddress = _icpAddress;
                oigAddress = _oigAddress;
                eventAddress = _eventAddress;
                deviceList = _deviceList;
                ApplicationName = _applicationName;
                ApplicationPassword = _applicationPassword;
                CompanyName = _companyName;
                LocalPassword = _localPassword;
                Version = _version;
                IsAdvancedHandler = isAdvancedHandler;
                // The OIG is always reached over https at oigAddress, so its authority is built
                // from that prefix; the event address is already a full URL.
                ownAuthorities[new Uri("https://" + oigAddress).Authority] = true;
                if (!string.IsNullOrEmpty(eventAddress)) ownAuthorities[new Uri(eventAddress).Authority] = true;
                // Delegate.Combine chains the check onto any callback already set instead of
                // replacing it; ServicePointManager is process-wide, which is why the check is
                // narrowed to ownAuthorities.
                ServicePointManager.ServerCertificateValidationCallback = (RemoteCertificateValidationCallback)Delegate.Combine(ServicePointManager.ServerCertificateValidationCallback, new RemoteCertificateValidationCallback(OIGController.ValidateRemoteCertificate));
                ProcessEventMethod = processEventMethod;
                sessionServer = new SessionService.SessionService();
                // Must be set before LogoutOldSession and GetSession below, which both call this
                // service.
                sessionServer.Url = "https://" + oigAddress + "/mitel/oig/session/SessionService";

                //Logout Old session Id
                LogoutOldSession(oldMitelSession);
                //Login and get session ID.
                GetSession();

                //Get ICP id
                GetIcpId();

                // With no event address, no server is hosted, and events are pulled from the OIG
                // by a background thread.
                if (eventAddress == null || eventAddress.Length == 0)
                {
                    eventPollerThread = new Thread(new ThreadStart(pollForEvents));
                    eventPollerThread.Start();

                }
                else
                {
                    // RegEventHandler starts the handler thread, which opens the host and probes
                    // it. This loop checks every 5 seconds, so startup usually takes at least one
                    // 5-second wait.
                    RegEventHandler(eventAddress);
                    while (!IsEventHandlerReady && !Shutdown)
                    {
                        log.LogNormal("Wait for event handler ready!");
                        Thread.Sleep(5000);
                    }
                }

                // Skipped when the handler thread has already given up and set Shutdown.
                if (!Shutdown)
                {
                    foreach (string str in deviceList)
                    {
                        // A device that cannot be resolved yields 0, and that 0 is still passed to
                        // monitorPhone, whose failure is only logged.
                        monitorPhone(getPhoneObjId(str));
                    }
                }
                else
                {
                    log.LogNormal("Cannot register event handler. Shutdown");
                }
            }
            catch (Exception ex)
            {
                // Any setup failure is logged and rethrown, so the caller gets an exception
                // instead of a controller.
                log.LogException(ex.Message, ex, false);
                throw;
            }
        }
        /// <summary>
        /// Body of eventPollerThread, used when no event address is given. Each iteration makes one
        /// blocking request that carries the timeout value 5000. A true result means an event came
        /// back; it is converted by MitelHelper and handed to ProcessEventMethod on this thread.
        /// Exceptions are logged and the loop repeats at once, ending only when Shutdown is set.
        /// </summary>
        private void pollForEvents()
        {
            // The same flag that made GetSession add certificate authentication selects
            // advGetEvent and DisplayAdvEvent here.
            if (IsAdvancedHandler)
            {
                MitelOIGEngine.StandardCCService.advGetEvent advGetEvent = new MitelOIGEngine.StandardCCService.advGetEvent();
                // The request object is built once and reused, so it carries the session id that
                // was current when the thread started.
                advGetEvent.sessionId = sessionIdent;
                advGetEvent.timeout = 5000;

                while (!Shutdown)
                {
                    try
                    {
                        var advEventRes = ccService.advGetEvent(advGetEvent);
                        if (advEventRes.@return.result)
                        {
                            ProcessEventMethod(MitelHelper.DisplayAdvEvent(advEventRes.@return));
                        }                        
                    }catch (Exception e)
                    {
                        log.LogDebug(" Exception : " + e.Message + " " + e.StackTrace);
                    }
                }
            }
            else
            {
                MitelOIGEngine.StandardCCService.getEvent getE = new MitelOIGEngine.StandardCCService.getEvent();
                getE.sessionId = sessionIdent;
                getE.timeout = 5000;

                while (!Shutdown)
                {
                    try
                    {
                        var eventRes = ccService.getEvent(getE);
                        if (eventRes.@return.result)
                        
                            ProcessEventMethod(MitelHelper.DisplayEvent(eventRes.@return));
                    }
                    catch (Exception e)
                    {
                        log.LogDebug(" Exception : " + e.Message + " " + e.StackTrace);
                    }
                }
            }


        }

        

        /// <summary>
        /// Logs in with the application credentials and stores the returned session id. Any failure
        /// zeroes sessionIdent and rethrows, so the constructor stops before any session-based
        /// call.
        /// </summary>
        private void GetSession()
        {
            try
            {
                // Building the call-control client here means it exists only after login; the
                // constructor calls GetIcpId and the event setup afterwards.
                this.ccService = new MitelOIGEngine.StandardCCService.StandardCCService();
                this.ccService.Url = "https://" + this.oigAddress + "/mitel/oig/cc/StandardCCService";
                MitelOIGEngine.SessionService.loginEx loginEx = new MitelOIGEngine.SessionService.loginEx();
                MitelOIGEngine.SessionService.loginExRequest loginExReq = new MitelOIGEngine.SessionService.loginExRequest();
                loginEx.req = loginExReq;
                loginExReq.applicationName = this.ApplicationName;
                loginExReq.applicationPassword = this.ApplicationPassword;
                loginExReq.companyName = this.CompanyName;
                loginExReq.localPassword = this.LocalPassword;
                loginExReq.version = this.Version;
                // The advanced handler logs in with a certificate, and the session must then be
                // proven by signing the authenticationData the login returns.
                if(IsAdvancedHandler)
                {
                    OIGSecurity oigSecurity = new OIGSecurity();
                    loginExReq.certificate = oigSecurity.getPEMCertificate();
                }
                MitelOIGEngine.SessionService.loginExResponse responselogin = this.sessionServer.loginEx(loginEx);

                if (responselogin.@return.result)
                {
                    this.log.LogDebug("Login was successful.");

                    sessionIdent = responselogin.@return.sessionId;
                    this.log.LogDebug("New session id : " + sessionIdent.ToString());

                    if (IsAdvancedHandler)
                    {
                        MitelOIGEngine.SessionService.authenticate authReq = new MitelOIGEngine.SessionService.authenticate();
                        MitelOIGEngine.SessionService.authenticateSessionRequest authRequest = new MitelOIGEngine.SessionService.authenticateSessionRequest();
                        authReq.req = authRequest;
                        authRequest.sessionId = sessionIdent;
                        MitelOIGEngine.SessionService.authenticateResponse resp;
                        string signedData;
                        OIGSecurity oigSecurity = new OIGSecurity();

                        try
                        {
                            signedData = oigSecurity.signData(responselogin.@return.authenticationData);
                            authRequest.signedAuthenticationData = signedData;
                        }
                        catch (Exception ex)
                        {
                            this.log.LogDebug("Caught exception signing data: " + ex.ToString());
                            // A signing failure returns without throwing, which leaves
                            // sessionIdent at the login value without authentication having been
                            // done.
                            return;
                        }

                        resp = sessionServer.authenticate(authReq);

                        if (resp.@return.result)
                        {
                            this.log.LogDebug("Authenticate returned success.");
                        }
                        else
                        {
                            this.log.LogDebug("Authenticate returned failure error: " + resp.@return.errorDescription);
                            // Throwing here lands in the outer catch, which zeroes sessionIdent
                            // before rethrowing.
                            throw new Exception("Authenticate returned failure error: " + resp.@return.errorDescription);
                        }
                    }
                }
                else
                {
                    this.log.LogDebug("Login failed error: " + responselogin.@return.errorDesc);
                    throw new Exception("Login failed error: " + responselogin.@return.errorDesc);
                }
            }catch (Exception e)
            {
                this.log.LogException(e.Message, e, false);
                // 0 marks that there is no session; RegEventHandler checks for a value above 0.
                sessionIdent = 0;
                throw;
            }
        }

        /// <summary>
        /// Resolves a directory number to the OIG object id that monitorObject needs. It first
        /// tries the number as a phone on the ICP, then as an ACD hot-desk agent. It returns 0 when
        /// both lookups fail or a call throws, so 0 means not found.
        /// </summary>
        public long getPhoneObjId(string phoneDn)
        {
            try
            {
                MitelOIGEngine.StandardCCService.getPhoneNumberId phoneNumberID = new MitelOIGEngine.StandardCCService.getPhoneNumberId();
                MitelOIGEngine.StandardCCService.getPhoneNumberIdRequest phoneNumberIDRequest = new MitelOIGEngine.StandardCCService.getPhoneNumberIdRequest();

                phoneNumberID.request = phoneNumberIDRequest;
                phoneNumberIDRequest.sessionId = sessionIdent;
                phoneNumberIDRequest.primeDn = phoneDn;
                // icpIdent is 0 if GetIcpId got a failure result.
                phoneNumberIDRequest.icpId = icpIdent;

                MitelOIGEngine.StandardCCService.getPhoneNumberIdResponse phoneResp = ccService.getPhoneNumberId(phoneNumberID);
                if (phoneResp.@return.result)
                {
                    return phoneResp.@return.objectId;
                }
                else
                {
                    //Try to get as agent extension
                    log.LogDebug("Failed to get phone " + phoneDn + " objectId error: " + phoneResp.@return.errorDescription);
                    log.LogDebug("Trying as hotdesk agent....");

                    MitelOIGEngine.StandardCCService.advGetACDAgentId advGetAgentId = new MitelOIGEngine.StandardCCService.advGetACDAgentId();

                    advGetAgentId.sessionId = sessionIdent;
                    advGetAgentId.agentDn = phoneDn;
                    advGetAgentId.icpId = icpIdent;

                    MitelOIGEngine.StandardCCService.advGetACDAgentIdResponse advAgentResp = ccService.advGetACDAgentId(advGetAgentId);
                    if (advAgentResp.@return.result)
                    {
                        return advAgentResp.@return.objectId;
                    }
                    else
                    {
                        log.LogDebug("Failed to get as hotdesk agent " + phoneDn + " objectId error: " + phoneResp.@return.errorDescription);
                        return 0;
                    }
                }
            }catch (Exception e)
            {
                log.LogException(e.Message, e, false);
            }
            return 0;
        }

        /// <summary>
        /// Asks the OIG to report events for one object id on this session. It returns true only
        /// for a success result, and false for a failure result or an exception, which is logged
        /// rather than thrown.
        /// </summary>
        public bool monitorPhone(long objId)
        {
            try
            {
                MitelOIGEngine.StandardCCService.monitorObject monitorObjectReq = new MitelOIGEngine.StandardCCService.monitorObject();
                monitorObjectReq.sessionId = sessionIdent;
                monitorObjectReq.objectId = objId;

                MitelOIGEngine.StandardCCService.monitorObjectResponse monitorResp = ccService.monitorObject(monitorObjectReq);
                bool result = true;
                if (monitorResp.@return.result)
                {
                    log.LogDebug("monitorObject objectId: " + objId + " returned success.");
                }
                else
                {
                    log.LogDebug("Monitor failed for " + monitorObjectReq.objectId + " error: " + monitorResp.@return.errorDescription);
                    result = false;
                }
                return result;
            }catch (Exception e)
            {
                log.LogException(e.Message, e, false);
            }
            return false;
        }

        /// <summary>
        /// Counterpart of monitorPhone with the same true/false rules; the reply's flag is named
        /// result1 here, not result.
        /// </summary>
        public bool stopMonitorPhone(long objId)
        {
            try
            {
                MitelOIGEngine.StandardCCService.stopMonitor stopMonitorRequest = new MitelOIGEngine.StandardCCService.stopMonitor();
                stopMonitorRequest.sessionId = sessionIdent;
                stopMonitorRequest.objectId = objId;

                MitelOIGEngine.StandardCCService.stopMonitorResponse monitorResp = ccService.stopMonitor(stopMonitorRequest);
                bool result = true;
                if (monitorResp.@return.result1)
                {
                    log.LogDebug("stopMonitor objectId: " + objId + " returned success.");
                }
                else
                {
                    log.LogDebug("Stop monitor failed for " + stopMonitorRequest.objectId + " error: " + monitorResp.@return.errorDescription);
                    result = false;
                }
                return result;
            }catch(Exception e)
            { 
                log.LogException(e.Message, e, false);
            }
            return false;
        }
        /// <summary>
        /// Body of eventHandlerThread. It hosts the WCF service the OIG sends events to. Every 30
        /// seconds it keeps the OIG session alive and checks that the host answers HTTP; the first
        /// success sets IsEventHandlerReady for the waiting constructor. Any failure sets Shutdown.
        /// The host is then closed, or aborted if closing throws, and the session is logged out, so
        /// this thread ends the controller's session.
        /// </summary>
        private void handleEventProccess()
        {

            //create the transport binding, in this case we are choosing a soap1.1 transport

            try
            {
                var eventMode = new BasicHttpBinding();
                // Only a lowercase "https" prefix selects transport security; any other address is
                // served over plain HTTP.
                if (eventAddress.StartsWith("https"))
                {
                    eventMode.Security.Mode = BasicHttpSecurityMode.Transport;
                }
                else
                {
                    eventMode.Security.Mode = BasicHttpSecurityMode.None;
                }

                eventMode.Security.Transport.ClientCredentialType = HttpClientCredentialType.None;

                System.Uri baseAddr = new System.Uri(eventAddress);

                // Each service type implements the contract added below it: AdvEventHandler with
                // AdvEventHandlerCCServicePortType, and BasicEventHandler with
                // EventHandlerCCServicePortType. IsAdvancedHandler picks both.
                ServiceHost selfServiceHost = new ServiceHost(IsAdvancedHandler ? typeof(AdvEventHandler) : typeof(BasicEventHandler), baseAddr);

                if (IsAdvancedHandler == true)
                {
                    selfServiceHost.AddServiceEndpoint(typeof(AdvEventHandlerCCServicePortType), eventMode, baseAddr.ToString());
                }
                else
                {
                    selfServiceHost.AddServiceEndpoint(typeof(EventHandlerCCServicePortType), eventMode, baseAddr.ToString());
                }

                var sdb = selfServiceHost.Description.Behaviors.Find<System.ServiceModel.Description.ServiceDebugBehavior>();
                // Makes faults returned to the OIG carry exception details, whether or not a debug
                // behavior was already configured.
                if (null == sdb) selfServiceHost.Description.Behaviors.Add(new System.ServiceModel.Description.ServiceDebugBehavior() { IncludeExceptionDetailInFaults = true });
                else if (!sdb.IncludeExceptionDetailInFaults) sdb.IncludeExceptionDetailInFaults = true;

                log.LogNormal("Start open handler");
                // Binds the listener on eventAddress; if this throws, the outer catch logs out the
                // session and the thread ends with Shutdown set.
                selfServiceHost.Open();
                log.LogNormal("The EventHandler service is ready at: " + eventAddress);

                while (!Shutdown)
                {
                    try
                    {
                        if (sessionServer != null)
                        {
                            // Keeps the OIG session alive; a false result, a missing sessionServer
                            // or an exception ends the controller.
                            MitelOIGEngine.SessionService.resetSessionTimerResponse re = sessionServer.resetSessionTimer(new MitelOIGEngine.SessionService.resetSessionTimer() { sessionId = sessionIdent });

                            log.LogNormal("Keeping session alive ... " + re.@return.result);

                            if (!re.@return.result)
                            {
                                log.LogNormal("Reset session because of last fail.");
                                Shutdown = true;
                            }
                        }
                        else
                        {
                            log.LogNormal("sessionServer is null. Need to reset service");
                            Shutdown = true;
                        }
                    }
                    catch (Exception e)
                    {
                        log.LogNormal("Reset timer error : " + e.Message);
                        Shutdown = true;
                    }
                    

                    try
                    {

                        // A GET on the handler's own address shows the host is reachable. GetAsync
                        // does not throw on an HTTP error status, so any response counts, while a
                        // connection failure or the 10-second timeout sets Shutdown.
                        HttpClient httpClient = new HttpClient();
                        httpClient.BaseAddress = baseAddr;
                        httpClient.Timeout = new TimeSpan(0, 0, 10);

                        httpClient.GetAsync("").GetAwaiter().GetResult();

                        log.LogNormal("Eventhandler is good.");
                        // Set on each successful probe; the constructor only needs the first one.
                        IsEventHandlerReady = true;
                    }
                    catch (Exception e)
                    {
                        log.LogNormal("Exception : Cannot access to Eventhandler: " + e.Message);
                        Shutdown = true;
                    }
                    // Breaking leaves only this for loop; the while condition then ends the outer
                    // loop, so a Shutdown set by another thread stops the host within about half a
                    // second.
                    for (var i = 0; i < 60; i++)
                    {
                        //Just check for shutdown every 500 milliseconds or 30 seconds for a full sleep time.
                        if (Shutdown)
                        {
                            this.log.LogNormal("Shutting down OIG Controller");
                            break;
                        }
                        System.Threading.Thread.Sleep(500);
                    }
                }

                try
                {
                    log.LogNormal("Close event handler");
                    // Close may throw, in which case Abort below forces the host down; the
                    // 5-second sleep only delays the state log.
                    selfServiceHost.Close();
                    System.Threading.Thread.Sleep(5000);
                    log.LogNormal("Wait to close event handler :" + selfServiceHost.State.ToString());
                }
                catch (Exception)
                {
                    log.LogNormal("Wait for abort event handler ");
                    try
                    {
                        log.LogNormal("Abort event handler");
                        selfServiceHost.Abort();
                        log.LogNormal("Wait to abort event handler :" + selfServiceHost.State.ToString());
                    }
                    catch (Exception e)
                    {
                        log.LogNormal("Cannot stop handler : " + e.Message);
                    }
                }

                log.LogNormal("Close OIG Session.");
                // The id is passed as text because LogoutOldSession also takes the caller's stored
                // old session id.
                LogoutOldSession(sessionIdent.ToString());
            }
            catch (Exception e)
            {
                log.LogNormal("handleEventProccess : Exception " + e.Message);
                LogoutOldSession(sessionIdent.ToString());
            }

            // Reached on every path out of this method, so the constructor's wait loop ends even
            // if the host never opened.
            this.Shutdown = true;
            IsEventHandlerReady = false;
        }
        /// <summary>
        /// Looks up the OIG's id for the ICP at icpAddress, which the phone and agent lookups need.
        /// A failure result is only logged and leaves icpIdent unchanged; an exception is rethrown
        /// and aborts the constructor.
        /// </summary>
        private void GetIcpId()
        {
            try
            {
                MitelOIGEngine.StandardCCService.getIcpId _icpId = new MitelOIGEngine.StandardCCService.getIcpId();
                MitelOIGEngine.StandardCCService.getIcpIdRequest icpIdReq = new MitelOIGEngine.StandardCCService.getIcpIdRequest();

                _icpId.request = icpIdReq;

                icpIdReq.icpIpAddress = this.icpAddress;
                icpIdReq.sessionId = this.sessionIdent;

                MitelOIGEngine.StandardCCService.getIcpIdResponse icpIdResp = this.ccService.getIcpId(_icpId);
                this.log.LogDebug("ICP address : " + icpIdReq.icpIpAddress);

                if (!icpIdResp.@return.result)
                {
                    this.log.LogDebug("Failed to get the ICP ID error: " + icpIdResp.@return.errorDescription);
                    return;
                }
                this.log.LogDebug("GetIcpId was successful: " + icpIdResp.@return.icpId.ToString());
                this.icpIdent = icpIdResp.@return.icpId;
            }catch (Exception e)
            {
                log.LogException(e.Message, e, false);
                throw;
            }
        }
        /// <summary>
        /// Ends a session whose id is given as text. Null or empty does nothing. A non-numeric
        /// value makes Convert.ToInt64 throw, and that exception, like any failed logout call, is
        /// only logged, so this method never throws. For example, "0" converts and is sent as
        /// session 0.
        /// </summary>
        private void LogoutOldSession(string sessionId)
        {
            
            try
            {
                MitelOIGEngine.SessionService.logout logout = new MitelOIGEngine.SessionService.logout();

                if (!(sessionId == null || sessionId.Length == 0))
                {

                    logout.sessionId = System.Convert.ToInt64(sessionId);

                    MitelOIGEngine.SessionService.logoutResponse logoutResponse = this.sessionServer.logout(logout);

                    if (logoutResponse.@return.result)
                    {
                        this.log.LogDebug("Logout was successful (" + sessionId + ").");
                    }
                }
            }catch (Exception)
            {
                this.log.LogDebug("Logout was unsuccessful (" + sessionId + ") or already logout before");
            }

        }

        /// <summary>
        /// Starts the handler thread before registering, so the host opens while the OIG learns the
        /// URL. It requires a session id above 0; otherwise it only logs and no thread is started.
        /// A false registration result is logged, not thrown, and exceptions are rethrown to the
        /// constructor.
        /// </summary>
        private void RegEventHandler(string handlerURL)
        {
            try
            {
                if (this.sessionIdent > 0)
                {
                    this.log.LogDebug("Create new handler thread");
                    eventHandlerThread = new Thread(new ThreadStart(handleEventProccess));
                    eventHandlerThread.Start();

                    MitelOIGEngine.StandardCCService.registerEventHandler regEventHandler = new MitelOIGEngine.StandardCCService.registerEventHandler();
                    regEventHandler.sessionId = sessionIdent;
                    regEventHandler.eventHandlerURL = handlerURL;

                    MitelOIGEngine.StandardCCService.registerEventHandlerResponse regHandlerResp = this.ccService.registerEventHandler(regEventHandler);
                    if (regHandlerResp.@return.result1)
                    {
                        this.log.LogDebug("RegisterEventHandler was successful");
                    }
                    else
                    {
                        this.log.LogDebug("Failed to register eventHandler error: " + regHandlerResp.@return.errorDescription);
                    }
                }
                else
                {
                    this.log.LogDebug("Must have a valid session Id before registering Event Handler.");
                }
            }
            catch (Exception e)
            {
                this.log.LogNormal("RegEventHandler: " + e.Message);
                throw;
            }
        }

    }
}
