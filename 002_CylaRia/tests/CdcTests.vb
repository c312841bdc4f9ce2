Imports System.Net
Imports System.Net.Http
Imports Xunit

Public Class CdcTests
    ''' <summary>
    ''' The listener self-hosts Web API at NetsapiensEndpointListenURL and answers HTTP there until
    ''' Stop. Its route name and template are hidden strings: mapped with the stand-in's tokens, the
    ''' route names no controller, so Web API answers 404 at the template's URL.
    ''' </summary>
    <Fact>
    Public Sub ListenerAnswersAtItsUrlUntilStopped()
        TestSupport.OpenLog()
        CylaRia.My.MySettings.Default.NetsapiensEndpointListenURL = "http://127.0.0.1:18090/"
        Dim oListener As New NetSapiensListnerClass
        Dim sUrl As String = "http://127.0.0.1:18090/" & Uri.EscapeDataString(App.Text.StringTable.CachedString604)
        Using oClient As New HttpClient
            Try
                oListener.Start()
                Dim oResponse = oClient.PostAsync(sUrl, New StringContent("<Cdc/>", Text.Encoding.UTF8, "application/xml")).Result
                Assert.Equal(HttpStatusCode.NotFound, oResponse.StatusCode)
            Finally
                oListener.Stop()
                CylaRia.My.MySettings.Default.NetsapiensEndpointListenURL = String.Empty
            End Try
            Assert.ThrowsAny(Of Exception)(Function() oClient.PostAsync(sUrl, New StringContent("<Cdc/>")).Result)
        End Using
    End Sub
End Class
