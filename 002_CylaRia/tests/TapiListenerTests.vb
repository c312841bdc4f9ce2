Imports Traysoft.AddTapi
Imports Xunit

Public Class TapiListenerTests
    ''' <summary>
    ''' A connected call on an open line fills the details of the line's extension (what SIPRECListner
    ''' reads). The serial-number check stays in force: the test's own call makes the stand-in accept.
    ''' </summary>
    <Fact>
    Public Sub ConnectedCallFillsTheExtensionsDetails()
        TestSupport.OpenLog()
        Dim oLine As New TapiLine("Line 201", "201")
        TapiApp.AddProviderLine(oLine)
        Dim oListener As New TAPIListnerClass
        Try
            TapiApp.AcceptSerialNumberForTests(False)
            oListener.Start()
            oLine.Connect(New TapiCall With {.CallerID = "5551234", .CalledID = "201", .Direction = TapiCallDirection.Inbound})
            Assert.Null(oListener.GetTAPIDeviceConnectedDetails("201"))

            TapiApp.AcceptSerialNumberForTests(True)
            oListener.Start()
            oLine.Connect(New TapiCall With {.CallerID = "5551234", .CallerIDName = "Ann", .CalledID = "201", .Direction = TapiCallDirection.Inbound})
            Dim oDetails = oListener.GetTAPIDeviceConnectedDetails("201")
            Assert.Equal("5551234", oDetails.CallerPhonenumber)
            Assert.Equal(TapiCallDirection.Incoming, oDetails.Direction)

            oListener.RemoveCallFromTAPIDeviceConnectedDetails("201")
            Assert.Null(oListener.GetTAPIDeviceConnectedDetails("201"))
        Finally
            oListener.Stop()
            TapiApp.AcceptSerialNumberForTests(False)
        End Try
    End Sub
End Class
