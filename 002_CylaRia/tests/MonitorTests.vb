Imports Xunit

Public Class AlarmTests
    Inherits ServiceTestBase

    Public Sub New()
        Service.StartService()
    End Sub

    <Fact>
    Public Sub HighestPriorityFirstThenNameAndClear()
        gAlarms.Set("b", "second", 2)
        gAlarms.Set("c", "first", 1)
        gAlarms.Set("a", "third", 2)
        Assert.Equal("c", gAlarms.GetHighestPriorityActive().Name)
        gAlarms.Clear("C")
        Assert.Equal("a", gAlarms.GetHighestPriorityActive().Name)
        gAlarms.Set("A", "raised again", 3)
        Assert.Equal("b", gAlarms.GetHighestPriorityActive().Name)
        gAlarms.Clear()
        Assert.Null(gAlarms.GetHighestPriorityActive())
    End Sub

    <Fact>
    Public Sub AcknowledgeSnoozesTheNamedAlarmOnlyWhenItHasADuration()
        gAlarms.Set("plain", "no duration", 1)
        gAlarms.Set("snooze", "three days", 2, TimeSpan.FromDays(3))
        gAlarms.AcknowledgeAlarm("snooze")
        Assert.Equal("plain", gAlarms.GetHighestPriorityActive().Name)
        gAlarms.AcknowledgeAlarm("plain")
        Assert.Equal("plain", gAlarms.GetHighestPriorityActive().Name)

        gAlarms.Clear("plain")
        Assert.Null(gAlarms.GetHighestPriorityActive())
        gAlarms.Set("snooze", "raised again", 1, TimeSpan.FromDays(3))
        Assert.Null(gAlarms.GetHighestPriorityActive())
    End Sub
End Class

Public Class MachineMonitorTests
    Inherits ServiceTestBase

    <Fact>
    Public Sub EmptySettingUsesTheLocalAddressDetectNowTakesALiteralAndSTUNAsksSTUN()
        Service.StartService()
        Assert.True(WaitFor(Function() oMachineMonitor.LocalMachineIPAddress.Length > 0))
        Assert.Equal(UtilitiesModule.GetLocalMachineIPAddress(), oMachineMonitor.LocalMachineIPAddress)
        Assert.True(WaitFor(Function() oMachineMonitor.SIPRECEndpointIPAddress = oMachineMonitor.LocalMachineIPAddress))
        ' The thread's first pass reads the setting at once; after it, the next read is five minutes away.
        Threading.Thread.Sleep(1000)

        Settings.SIPRECEndpointIPAddress = "10.20.30.40"
        Threading.Thread.Sleep(1500)
        Assert.Equal(oMachineMonitor.LocalMachineIPAddress, oMachineMonitor.SIPRECEndpointIPAddress)
        oMachineMonitor.bDetectNow = True
        Assert.True(WaitFor(Function() oMachineMonitor.SIPRECEndpointIPAddress = "10.20.30.40"))

        ' The tray app's word for STUN asks STUN; no server answers here, so the address falls back
        ' to the local one or keeps its value.
        Settings.SIPRECEndpointIPAddress = "STUN"
        oMachineMonitor.bDetectNow = True
        Assert.False(WaitFor(Function() oMachineMonitor.SIPRECEndpointIPAddress = "STUN", 5))
        Assert.Contains(oMachineMonitor.SIPRECEndpointIPAddress, {oMachineMonitor.LocalMachineIPAddress, "10.20.30.40"})
    End Sub
End Class

Public Class HardDriveMonitorTests
    Inherits ServiceTestBase

    <Fact>
    Public Sub MissingArchiveDriveRaisesItsAlarm()
        Settings.ArchiveLocalPath = "Q:\Archive"
        Service.StartService()
        Assert.True(WaitFor(Function() gAlarms.GetHighestPriorityActive() IsNot Nothing))
        Dim oAlarm = gAlarms.GetHighestPriorityActive()
        Assert.Equal(App.Text.StringTable.CachedString142(), oAlarm.Name)
        Assert.Equal(2, oAlarm.Priority)
        Assert.Equal(App.Text.StringTable.CachedString143() & IO.Path.GetPathRoot("Q:\Archive") & App.Text.StringTable.CachedString144(), oAlarm.Description)
    End Sub
End Class

Public Class RegistrationsTests
    Inherits ServiceTestBase

    <Fact>
    Public Sub ExpiredEntriesGoAndTheRestAreSavedAndLoadedAgain()
        Service.StartService()
        oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass("00:00:00:00:00:01", "127.0.0.11", "Old", "301", "UA", Date.UtcNow.AddSeconds(1)))
        oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass("00:00:00:00:00:02", "127.0.0.12", "Kept", "302", "UA", Date.UtcNow.AddHours(1)))
        Assert.Equal(2, oRegistrations.CurrentList().Length)
        Assert.True(WaitFor(Function() oRegistrations.CurrentList().Length = 1, 15))
        Service.StopService()

        Service.StartService()
        Dim oKept = Assert.Single(oRegistrations.CurrentList())
        Assert.Equal("302", oKept.PhoneNumber)
        Assert.Equal("Kept", oKept.DisplayName)
        Assert.Equal("127.0.0.12", oKept.IPAddress)
    End Sub

    <Fact>
    Public Sub UpdateByPhoneNumberKeepsTheNameWhenTheNewOneIsEmpty()
        Service.StartService()
        oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass("00:00:00:00:00:03", "127.0.0.13", "Bob", "303", "UA", Date.UtcNow.AddHours(1)))
        oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass("00:00:00:00:00:04", "127.0.0.14", "", "303", "UA", Date.UtcNow.AddHours(1)))
        Dim oEntry = oRegistrations.LookupViaPhoneNumber("303")
        Assert.Equal("Bob", oEntry.DisplayName)
        Assert.Equal("00:00:00:00:00:04", oEntry.MACAddress)
        Assert.Equal(1, oRegistrations.CurrentList().Count(Function(r) r.PhoneNumber = "303"))
    End Sub
End Class

Public Class CachedSettingsTests
    Inherits ServiceTestBase

    <Fact>
    Public Sub PortListsAreParsedAndHeldForThirtySeconds()
        Service.StartService()
        Settings.SIPRECUDPPort = "5060,,5062,abc, 5064"
        Assert.Equal({5060, 5062, 5064}, CachedMySettingsModule.GetSIPRECUDPPort())
        Settings.SIPRECUDPPort = "7000"
        Assert.Equal({5060, 5062, 5064}, CachedMySettingsModule.GetSIPRECUDPPort())
    End Sub

    <Fact>
    Public Sub NumberRewriteRulesArePairedByIndex()
        Service.StartService()
        Settings.NumberReplaceRegExMatch = New Specialized.StringCollection From {"^9", "^0", "^00"}
        Settings.NumberReplaceRegExReplace = New Specialized.StringCollection From {"", "+44"}
        Dim aRules = CachedMySettingsModule.GetNumberReplaceRegEx()
        Assert.Equal(2, aRules.Length)
        Assert.Equal("^0", aRules(1).Key)
        Assert.Equal("+44", aRules(1).Value)
    End Sub
End Class
