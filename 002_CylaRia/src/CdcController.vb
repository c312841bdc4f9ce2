' Receives call-event messages posted as a MessageChoice body and mirrors them into the call list
' kept by the packet processor of the one monitored Ethernet adapter. Post checks the body and
' requires exactly one adapter, then dispatches on the runtime type of Item. CdcOrigination and
' CdcCCOpen create a CallClass entry when the CallId is unknown. CdcAnswer updates the destination
' number, CdcCCClose clears both parties' receive audio addresses, and CdcRelease removes the
' entry. Every recognised message gets 200, even when no matching call is found.
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports MediaSuite.Integration.Mitel.CDC
Imports StringTable = App.Text.Resources.StringTable

Public Class CdcController
    Inherits ApiController

    ''' <summary>
    ''' Only POST is routed to this action, and the message is bound from the request body.
    ''' </summary>
    <AcceptVerbs("POST")>
    Public Function Post(<FromBody()> oRequest As MessageChoice) As HttpResponseMessage

        ' A missing body, or a body whose Item is Nothing, yields 400 before any adapter or call
        ' state is read.
        If oRequest Is Nothing OrElse oRequest.Item Is Nothing Then Return New HttpResponseMessage With {.StatusCode = HttpStatusCode.BadRequest, .ReasonPhrase = StringTable.CachedString616()}

        ' Calls are looked up only on adapter 0, so the controller acts only when exactly one
        ' adapter exists. With zero or two adapters the event is logged and 503 is returned rather
        ' than picking a call list.
        If Main.oEthernetMonitor.Adapters.Count <> 1 Then
            Main.hLog.LogNormal(StringTable.CachedString617())
            Return New HttpResponseMessage With {.StatusCode = HttpStatusCode.ServiceUnavailable, .ReasonPhrase = StringTable.CachedString618()}
        End If

        Dim oAdapter As EthernetMonitorAdapter = Main.oEthernetMonitor.Adapters.Item(0)

        ' Item's runtime type is tested branch by branch. Only the first match runs, and each
        ' branch returns its own response.
        If TypeOf oRequest.Item Is CdcAnswer Then

            Dim oAnswer As CdcAnswer = DirectCast(oRequest.Item, CdcAnswer)

            Main.hLog.LogNormal(StringTable.CachedString619() & oAnswer.ToString & StringTable.CachedString59())

            ' An Answer for an unknown CallId is only logged, and the sender still receives 200.
            Dim oCall As CallClass = oAdapter.oPacketProcessor.oCalls.GetCallByID(oAnswer.CallId)

            If oCall Is Nothing Then
                Main.hLog.LogDebug(StringTable.CachedString182() & oAnswer.CallId & StringTable.CachedString620())
            Else
                Main.hLog.LogDebug(StringTable.CachedString182() & oAnswer.CallId & StringTable.CachedString621() & oAnswer.AnsweringPartyId & StringTable.CachedString59())

                Dim sPhoneNumber As String = GetPhoneNumberFromSIPURL(oAnswer.AnsweringPartyId)
                ' The destination number is replaced only when the extracted number is non-empty
                ' and differs. An empty result leaves the stored number as it is. A call created
                ' by CdcCCOpen starts with an empty destination, so any non-empty answering number
                ' fills it.
                If sPhoneNumber.Length > 0 AndAlso sPhoneNumber <> oCall.Destination.Phonenumber Then
                    oCall.Destination.Phonenumber = sPhoneNumber
                End If
            End If

            Return Request.CreateResponse(HttpStatusCode.OK)

        ElseIf TypeOf oRequest.Item Is CdcCCClose Then

            Dim oCCClose As CdcCCClose = DirectCast(oRequest.Item, CdcCCClose)

            Main.hLog.LogNormal(StringTable.CachedString619() & oCCClose.ToString & StringTable.CachedString59())

            ' Close is matched by CccId, not CallId. The CdcCCOpen branch stores that id on the
            ' call, whether it creates the call or finds an existing one.
            Dim oCall As CallClass = oAdapter.oPacketProcessor.oCalls.GetCallByNetsapiensCccId(oCCClose.CccId)
            If oCall Is Nothing Then
                Main.hLog.LogDebug(StringTable.CachedString182() & oCCClose.CccId & StringTable.CachedString622())
            Else
                Main.hLog.LogDebug(StringTable.CachedString182() & oCall.CallID & StringTable.CachedString623() & oCCClose.CccId & StringTable.CachedString59())
                ' Only the receive audio addresses are cleared, and the call stays in the list.
                ' Removal happens only on CdcRelease.
                oCall.Caller.RXAudioAddressClear()
                oCall.Destination.RXAudioAddressClear()
            End If

            Return Request.CreateResponse(HttpStatusCode.OK)

        ElseIf TypeOf oRequest.Item Is CdcCCOpen Then

            Dim oCCOpen As CdcCCOpen = DirectCast(oRequest.Item, CdcCCOpen)

            Main.hLog.LogNormal(StringTable.CachedString619() & oCCOpen.ToString & StringTable.CachedString59())

            Dim oCall As CallClass = oAdapter.oPacketProcessor.oCalls.GetCallByID(oCCOpen.CallId)

            ' For an unknown CallId a new call is built. The caller number is taken from CaseId,
            ' and the destination is left empty until a CdcAnswer supplies it.
            If oCall Is Nothing Then
                Main.hLog.LogDebug(StringTable.CachedString182() & oCCOpen.CallId & StringTable.CachedString624())
                oCall = New CallClass
                oCall.StartDateTimeUTC = DateTime.UtcNow
                oCall.CallID = oCCOpen.CallId

                oCall.Caller.Phonenumber = GetPhoneNumberFromSIPURL(oCCOpen.CaseId)
                oCall.Destination.Phonenumber = String.Empty
                ' Both creation branches mark the call as SIP with RFC2833 enabled and set the
                ' same platform string. Start, connected and last-activity times are each taken
                ' from a separate DateTime.UtcNow read at creation.
                oCall.UsingRFC2833 = True
                oCall.Destination.MACAddress = String.Empty
                oCall.DiversionName = String.Empty
                oCall.DiversionPhonenumber = String.Empty
                oCall.DiversionReason = String.Empty
                oCall.Caller.LastActivityUTC = DateTime.UtcNow
                oCall.Destination.LastActivityUTC = DateTime.UtcNow
                oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP
                oCall.TelephonyPlatform = StringTable.CachedString625()
                oCall.NetsapiensCccId = oCCOpen.CccId
                oCall.ConnectedDateTimeUTC = DateTime.UtcNow
                If Not oAdapter Is Nothing Then
                    oAdapter.oPacketProcessor.oCalls.Add(oCall)
                    Main.hLog.LogDebug(StringTable.CachedString182() & oCCOpen.CallId & StringTable.CachedString626())
                End If
            Else
                Main.hLog.LogDebug(StringTable.CachedString182() & oCCOpen.CallId & StringTable.CachedString627() & oCCOpen.CccId & StringTable.CachedString59())
                ' For a known call only the CccId is attached, so a later CdcCCClose can find it.
                oCall.NetsapiensCccId = oCCOpen.CccId
            End If
            Return Request.CreateResponse(HttpStatusCode.OK)

        ElseIf TypeOf oRequest.Item Is CdcOrigination Then

            Dim oOrigination As CdcOrigination = DirectCast(oRequest.Item, CdcOrigination)

            Main.hLog.LogNormal(StringTable.CachedString619() & oOrigination.ToString & StringTable.CachedString59())

            Dim oCall As CallClass = oAdapter.oPacketProcessor.oCalls.GetCallByID(oOrigination.CallId)

            ' An Origination whose CallId is already tracked leaves that call untouched. It is
            ' only logged.
            If oCall IsNot Nothing Then
                Main.hLog.LogDebug(StringTable.CachedString182() & oOrigination.CallId & StringTable.CachedString628())
            Else

                oCall = New CallClass

                Main.hLog.LogDebug(StringTable.CachedString182() & oOrigination.CallId & StringTable.CachedString629())
                oCall.StartDateTimeUTC = DateTime.UtcNow
                oCall.CallID = oOrigination.CallId

                ' Unlike CdcCCOpen, both numbers come from the origination's calling and called
                ' party ids.
                oCall.Caller.Phonenumber = GetPhoneNumberFromSIPURL(oOrigination.CallingPartyId)
                oCall.Destination.Phonenumber = GetPhoneNumberFromSIPURL(oOrigination.CalledPartyId)
                oCall.UsingRFC2833 = True
                oCall.Destination.MACAddress = String.Empty
                oCall.DiversionName = String.Empty
                oCall.DiversionPhonenumber = String.Empty
                oCall.DiversionReason = String.Empty
                oCall.Caller.LastActivityUTC = DateTime.UtcNow
                oCall.Destination.LastActivityUTC = DateTime.UtcNow
                oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP
                oCall.TelephonyPlatform = StringTable.CachedString625()
                oCall.ConnectedDateTimeUTC = DateTime.UtcNow
                If Not oAdapter Is Nothing Then
                    oAdapter.oPacketProcessor.oCalls.Add(oCall)
                    Main.hLog.LogDebug(StringTable.CachedString182() & oOrigination.CallId & StringTable.CachedString626())
                End If
            End If

            Return Request.CreateResponse(HttpStatusCode.OK)

        ElseIf TypeOf oRequest.Item Is CdcRedirection Then

            Dim oRedirection As CdcRedirection = DirectCast(oRequest.Item, CdcRedirection)

            Main.hLog.LogNormal(StringTable.CachedString619() & oRedirection.ToString & StringTable.CachedString59())

            ' A Redirection is logged and acknowledged, and no call state changes.
            Return Request.CreateResponse(HttpStatusCode.OK)

        ElseIf TypeOf oRequest.Item Is CdcRelease Then

            Dim oRelease As CdcRelease = DirectCast(oRequest.Item, CdcRelease)

            Main.hLog.LogNormal(StringTable.CachedString619() & oRelease.ToString & StringTable.CachedString59())

            ' A Release for an unknown CallId is logged and still answered with 200. A known call
            ' is removed by the same CallId.
            Dim oCall As CallClass = oAdapter.oPacketProcessor.oCalls.GetCallByID(oRelease.CallId)

            If oCall Is Nothing Then
                Main.hLog.LogDebug(StringTable.CachedString182() & oRelease.CallId & StringTable.CachedString630())
            Else
                Main.hLog.LogDebug(StringTable.CachedString182() & oRelease.CallId & StringTable.CachedString631())
                oAdapter.oPacketProcessor.oCalls.RemoveByCallID(oRelease.CallId)
            End If

            Return Request.CreateResponse(HttpStatusCode.OK)

        ElseIf TypeOf oRequest.Item Is CdcTerminationAttempt Then

            Dim oTerminationAttempt As CdcTerminationAttempt = DirectCast(oRequest.Item, CdcTerminationAttempt)

            Main.hLog.LogNormal(StringTable.CachedString619() & oTerminationAttempt.ToString & StringTable.CachedString59())

            ' A TerminationAttempt is logged and acknowledged only.
            Return Request.CreateResponse(HttpStatusCode.OK)

        End If

        ' An Item of any type not matched above falls through to 400. Its reason phrase comes from
        ' a different string-table entry than the empty-body case.
        Return New HttpResponseMessage With {.StatusCode = HttpStatusCode.BadRequest, .ReasonPhrase = StringTable.CachedString632()}

    End Function

End Class
