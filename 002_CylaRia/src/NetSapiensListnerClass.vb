' Starts and stops a self-hosted ASP.NET Web API server on a URL taken from settings. Start
' configures routing and the XML formatter, opens the server and keeps the instance for Stop,
' which closes and disposes it. Neither method lets an exception escape; failures are only logged.
Imports System.Net.Http.Formatting
Imports System.Web.Http
Imports System.Web.Http.SelfHost
Imports L = App.Text.StringTable

Public Class NetSapiensListnerClass

    Private oHttpServer As HttpSelfHostServer = Nothing

    Public Sub Start()
        Try
            ' An empty listen URL disables the listener: Start returns without creating a server,
            ' and Stop then does nothing.
            If Aliasing.SettingsAccess.Settings.NetsapiensEndpointListenURL.Length = 0 Then
                hLog.LogDebug(L.CachedString602)
                Return
            End If


            Dim oServ As New HttpSelfHostConfiguration(Aliasing.SettingsAccess.Settings.NetsapiensEndpointListenURL)
            oServ.Routes.MapHttpRoute(L.CachedString603, L.CachedString604, New With {.id = RouteParameter.Optional})
            ' Makes the XML formatter use XmlSerializer, so XmlSerializer attributes rather than
            ' data contract rules decide the XML shape.
            oServ.Formatters.XmlFormatter.UseXmlSerializer = True
            oHttpServer = New HttpSelfHostServer(oServ)
            Try
                oHttpServer.OpenAsync().Wait()
                hLog.LogNormal(L.CachedString605 & Aliasing.SettingsAccess.Settings.NetsapiensEndpointListenURL & L.CachedString59)
            Catch ex As AggregateException
                hLog.LogNormal(L.CachedString606 & Aliasing.SettingsAccess.Settings.NetsapiensEndpointListenURL & L.CachedString59)
                hLog.LogNormal(L.CachedString367)
                hLog.LogNormal(L.CachedString607)
                hLog.LogNormal(L.CachedString367)
                hLog.LogNormal(L.CachedString608)
                hLog.LogNormal(L.CachedString609 & Aliasing.SettingsAccess.Settings.NetsapiensEndpointListenURL & L.CachedString610)
                hLog.LogNormal(L.CachedString611)
                Throw
            End Try

        Catch ex As Exception
            hLog.LogNormal(L.CachedString612 & ex.Message & L.CachedString58 & ex.StackTrace & L.CachedString59)
        End Try
    End Sub

    Public Sub [Stop]()
        Try
            If oHttpServer Is Nothing Then Return
            oHttpServer.CloseAsync().Wait()
            oHttpServer.Dispose()

            ' Cleared so that a later Stop does nothing and a later Start builds a fresh server.
            oHttpServer = Nothing
            hLog.LogNormal(L.CachedString613)
        Catch ex As Exception
            hLog.LogNormal(L.CachedString614 & ex.Message & L.CachedString58 & ex.StackTrace & L.CachedString59)
        End Try
    End Sub
End Class
