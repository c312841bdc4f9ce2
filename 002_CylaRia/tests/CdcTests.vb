Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports Xunit

Public Class CdcTests
    ''' <summary>
    ''' CdcController on Web API's in-memory server, set up as NetSapiensListnerClass sets up its
    ''' self-host (XmlSerializer formatter). The listener's route template is a hidden string, so
    ''' this route is the test's own: "{controller}".
    ''' </summary>
    Private Shared Function Post(sXml As String) As HttpResponseMessage
        Dim oConfig As New HttpConfiguration
        oConfig.Routes.MapHttpRoute("cdc", "{controller}")
        oConfig.Formatters.XmlFormatter.UseXmlSerializer = True
        Using oClient As New HttpClient(New HttpServer(oConfig))
            Return oClient.PostAsync("http://localhost/cdc", New StringContent(sXml, Text.Encoding.UTF8, "application/xml")).Result
        End Using
    End Function

    ''' <summary>One adapter without a capture device holds the calls, as the service has at least.</summary>
    Private Shared Function NewAdapter() As EthernetMonitorAdapter
        TestSupport.OpenLog()
        gApplicationPath = IO.Path.Combine(IO.Path.GetTempPath(), "cylaria-cdc-" & System.Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
        oEthernetMonitor = New EthernetMonitor
        Dim oAdapter As New EthernetMonitorAdapter(Nothing)
        oEthernetMonitor.Adapters.Add(oAdapter)
        Return oAdapter
    End Function

    <Fact>
    Public Sub OriginationToReleaseWritesTheCallRecord()
        Dim oCalls = NewAdapter().oPacketProcessor.oCalls
        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><Origination CaseId=""c1""><CallId>call-1</CallId><CallingPartyId>sip:2001@pbx</CallingPartyId><CalledPartyId>sip:5550100@pbx</CalledPartyId></Origination></Cdc>").StatusCode)
        Dim oCall As CallClass = oCalls.GetCallByID("call-1")
        Assert.Equal("2001", oCall.Caller.Phonenumber)
        Assert.Equal("5550100", oCall.Destination.Phonenumber)

        Post("<Cdc><Answer><CallId>call-1</CallId><AnsweringPartyId>sip:5550199@pbx</AnsweringPartyId></Answer></Cdc>")
        Assert.Equal("5550199", oCall.Destination.Phonenumber)

        Post("<Cdc><CCOpen><CallId>call-1</CallId><CccId>ccc-9</CccId></CCOpen></Cdc>")
        oCall.Caller.RXAudioAddressAdd("127.0.0.1", 40000)
        Post("<Cdc><CCClose><CccId>ccc-9</CccId></CCClose></Cdc>")
        Assert.Null(oCall.Caller.RXAudioAddressPrimary)

        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><Release><CallId>call-1</CallId><ReleaseReason>normal</ReleaseReason></Release></Cdc>").StatusCode)
        Assert.Null(oCalls.GetCallByID("call-1"))
        Dim sRecord As String = Assert.Single(IO.Directory.GetFiles(CaptureTests.QueueFolder, "*.xml"))
        Dim oRecord As New Xml.XmlDocument
        oRecord.Load(sRecord)
        Assert.Equal("2001", oRecord.SelectSingleNode("/call/caller/@phonenumber").Value)
        Assert.Equal("5550199", oRecord.SelectSingleNode("/call/destination/@phonenumber").Value)
    End Sub

    ''' <summary>
    ''' CCOpen creates an unknown call; Redirection and TerminationAttempt are only acknowledged, and
    ''' events for an unknown CallId change nothing; all get 200;
    ''' an empty body or bad XML gets 400; without exactly one adapter every event gets 503.
    ''' </summary>
    <Fact>
    Public Sub ErrorPathsAndUnknownCalls()
        Dim oCalls = NewAdapter().oPacketProcessor.oCalls
        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><CCOpen CaseId=""sip:2002@pbx""><CallId>call-2</CallId><CccId>ccc-2</CccId></CCOpen></Cdc>").StatusCode)
        Assert.Equal("2002", oCalls.GetCallByID("call-2").Caller.Phonenumber)
        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><Release><CallId>no-such-call</CallId></Release></Cdc>").StatusCode)
        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><Answer><CallId>no-such-call</CallId><AnsweringPartyId>sip:1@pbx</AnsweringPartyId></Answer></Cdc>").StatusCode)
        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><Redirection><CallId>call-2</CallId><RedirectedToPartyId>sip:2003@pbx</RedirectedToPartyId></Redirection></Cdc>").StatusCode)
        Assert.Equal(HttpStatusCode.OK, Post("<Cdc><TerminationAttempt><CallId>call-3</CallId><CalledPartyId>sip:2004@pbx</CalledPartyId></TerminationAttempt></Cdc>").StatusCode)
        Assert.Null(oCalls.GetCallByID("call-3"))
        Assert.NotNull(oCalls.GetCallByID("call-2"))

        Assert.Equal(HttpStatusCode.BadRequest, Post("").StatusCode)
        Assert.Equal(HttpStatusCode.BadRequest, Post("<Cdc><Origination><CallId>x</Cdc>").StatusCode)
        Assert.Equal(HttpStatusCode.BadRequest, Post("<Cdc/>").StatusCode)

        oEthernetMonitor.Adapters.Clear()
        Assert.Equal(HttpStatusCode.ServiceUnavailable, Post("<Cdc><Release><CallId>call-2</CallId></Release></Cdc>").StatusCode)
        Assert.NotNull(oCalls.GetCallByID("call-2"))
    End Sub

    ''' <summary>
    ''' The listener self-hosts Web API at NetsapiensEndpointListenURL and answers HTTP there until
    ''' Stop. Its route name and template are hidden strings: mapped with the stand-in's tokens, the
    ''' route names no controller, so Web API answers 404 at the template's URL.
    ''' </summary>
    <Fact>
    Public Sub ListenerAnswersAtItsUrlUntilStopped()
        TestSupport.OpenLog()
        CylaRia.My.MySettings.Default.NetsapiensEndpointListenURL = "http://127.0.0.1:" & TestSupport.FreePort() & "/"
        Dim oListener As New NetSapiensListnerClass
        Dim sUrl As String = CylaRia.My.MySettings.Default.NetsapiensEndpointListenURL & Uri.EscapeDataString(App.Text.StringTable.CachedString604)
        Using oClient As New HttpClient
            Try
                oListener.Start()
                Dim oResponse = oClient.PostAsync(sUrl, New StringContent("<Cdc/>", Text.Encoding.UTF8, "application/xml")).Result
                Assert.Equal(HttpStatusCode.NotFound, oResponse.StatusCode)
            Finally
                oListener.Stop()
            End Try
            Assert.ThrowsAny(Of Exception)(Function() oClient.PostAsync(sUrl, New StringContent("<Cdc/>")).Result)
        End Using
    End Sub
End Class
