Imports System.ComponentModel
Imports System.Runtime.Remoting
Imports System.Net.NetworkInformation
Imports Newtonsoft.Json

Partial Public Class OptionsForm
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Reads every setting except the adapter list from the remote object. Each value goes into a
  ''' control, and the loaded value is copied into that control's Tag so the Tag stays as loaded
  ''' while the user edits Text or Checked. A null string or a Tag left at its designer default is
  ''' not guarded against. Any exception ends the load and closes the form.
  ''' </summary>
  Private Sub OptionsForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Try

      ' get a reference to the published service.
      Dim IPC As ServiceTrayInterface.TrayInterface
      ' Activator.GetObject only builds a proxy for the IPC URL. It does not contact the service,
      ' so an unreachable service first fails at the first property read below and lands in the
      ' RemotingException handler.
      IPC = DirectCast(Activator.GetObject _
          (GetType(ServiceTrayInterface.TrayInterface), _
          "ipc://DaldaRo/SystemTrayRemoteObj"), ServiceTrayInterface.TrayInterface)


      txtUploadDomainName.Text = IPC.UploadDomainName
      txtUploadDomainName.Tag = txtUploadDomainName.Text
      ' Calls the focus handlers directly so their logic runs on the loaded value as if the user
      ' had left the field. Because sender and e are Nothing, those handlers must not rely on
      ' either argument.
      txtUploadDomainName_LostFocus(Nothing, Nothing)

      txtUploadUsername.Text = IPC.UploadUsername
      txtUploadUsername.Tag = txtUploadUsername.Text
      txtUploadUsername_LostFocus(Nothing, Nothing)

      txtUploadPassword.Text = IPC.UploadPassword
      txtUploadPassword.Tag = txtUploadPassword.Text
      txtUploadPassword_Leave(Nothing, Nothing)


      txtLocation.Text = IPC.Location
      txtLocation.Tag = txtLocation.Text

      ' DateTime.Parse throws FormatException on a malformed string. That exception is caught by
      ' the general handler, which shows a message and closes the form.
      dtStartTime.Value = DateTime.Parse(IPC.UploadTimeStart)
      dtStartTime.Tag = dtStartTime.Value
      dtStopTime.Value = DateTime.Parse(IPC.UploadTimeStop)
      dtStopTime.Tag = dtStopTime.Value

      ' Only the exact full-day window counts as "anytime". For example, start 00:00:00 with stop
      ' 23:59:59 checks rbUploadAnytime. A stop of 23:59:00 checks rbUploadBetween instead. The
      ' date part of either value is ignored.
      If (dtStartTime.Value.TimeOfDay = New TimeSpan(0, 0, 0) AndAlso dtStopTime.Value.TimeOfDay = New TimeSpan(23, 59, 59)) Then
        rbUploadAnytime.Checked = True
      Else
        rbUploadBetween.Checked = True
      End If

      cbIncludeIncompleteCallsInTotal.Checked = IPC.IncludeIncompleteCallsInTotal
      cbIncludeIncompleteCallsInTotal.Tag = cbIncludeIncompleteCallsInTotal.Checked.ToString

      ' This value comes from the local machine's registry, not the remote object. It defaults to
      ' True when the value is missing; an absent key yields Nothing, which CBool turns into
      ' False.
      cbShowSystemTray.Checked = CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PelvoLio\VoIPRecordingClient", "ShowSystemTray", True))
      cbShowSystemTray.Tag = cbShowSystemTray.Checked.ToString

      cbDebugEnabled.Checked = IPC.LoggingDebug
      cbDebugEnabled.Tag = cbDebugEnabled.Checked.ToString

      ddRetentionDays.Text = IPC.LoggingRetentionDays.ToString
      ddRetentionDays.Tag = ddRetentionDays.Text

      txtLogPath.Text = IPC.LoggingPath
      txtLogPath.Tag = txtLogPath.Text

      If (txtLogPath.Text.Length = 0) Then
        btnLogPathDefault.Checked = True
        btnLogPathPath.Checked = False
      Else
        btnLogPathDefault.Checked = False
        btnLogPathPath.Checked = True
      End If

      cbWritePcapVoIP.Checked = IPC.WritePcapVoIP
      cbWritePcapVoIP.Tag = cbWritePcapVoIP.Checked.ToString

      cbWritePcapOther.Checked = IPC.WritePcapOther
      cbWritePcapOther.Tag = cbWritePcapOther.Checked.ToString

      cbKeypadRecordDefaultEnabled.Checked = IPC.KeypadRecordDefaultEnabled
      cbKeypadRecordDefaultEnabled.Tag = cbKeypadRecordDefaultEnabled.Checked

      cbKeypadRecordOverlayToneOnPause.Checked = IPC.KeypadRecordOverlayToneOnPause
      cbKeypadRecordOverlayToneOnPause.Tag = cbKeypadRecordOverlayToneOnPause.Checked

      'populate from default Enabled dropdown from Enabled IPC variable (could only end up with 2 entries)
      If (IPC.KeypadRecordStartResumeButton.Length = 0) Then
        ddKeypadRecordStartResumeButton1.SelectedItem = "Disabled"
        ddKeypadRecordStartResumeButton2.SelectedItem = "Disabled"
      ElseIf (IPC.KeypadRecordStartResumeButton.Length = 1) Then
        ddKeypadRecordStartResumeButton1.SelectedItem = IPC.KeypadRecordStartResumeButton.Substring(0, 1)
        ddKeypadRecordStartResumeButton2.SelectedItem = "Disabled"
      Else
        ddKeypadRecordStartResumeButton1.SelectedItem = IPC.KeypadRecordStartResumeButton.Substring(0, 1)
        ddKeypadRecordStartResumeButton2.SelectedItem = IPC.KeypadRecordStartResumeButton.Substring(1, 1)
      End If
      ' The Tags take the SelectedItem that the dropdown actually accepted, not the raw characters
      ' from the setting.
      ddKeypadRecordStartResumeButton1.Tag = ddKeypadRecordStartResumeButton1.SelectedItem
      ddKeypadRecordStartResumeButton2.Tag = ddKeypadRecordStartResumeButton2.SelectedItem

      'populate from default Enabled dropdown from Enabled IPC variable (could only end up with 2 entries)
      If (IPC.KeypadRecordPauseButton.Length = 0) Then
        ddKeypadRecordPauseButton1.SelectedItem = "Disabled"
        ddKeypadRecordPauseButton2.SelectedItem = "Disabled"
      ElseIf (IPC.KeypadRecordPauseButton.Length = 1) Then
        ddKeypadRecordPauseButton1.SelectedItem = IPC.KeypadRecordPauseButton.Substring(0, 1)
        ddKeypadRecordPauseButton2.SelectedItem = "Disabled"
      Else
        ddKeypadRecordPauseButton1.SelectedItem = IPC.KeypadRecordPauseButton.Substring(0, 1)
        ddKeypadRecordPauseButton2.SelectedItem = IPC.KeypadRecordPauseButton.Substring(1, 1)
      End If
      ddKeypadRecordPauseButton1.Tag = ddKeypadRecordPauseButton1.SelectedItem
      ddKeypadRecordPauseButton2.Tag = ddKeypadRecordPauseButton2.SelectedItem

      'set the number replacement text, only if they are populated
      Dim numberReplace As KeyValuePair(Of String, String)() = Nothing
      ' Each pair holds a regex pattern as Key and its replacement as Value. Only the first four
      ' pairs have text boxes, so any more are ignored. A null or short array leaves the remaining
      ' boxes as they were, and their Tags then record that existing text.
      numberReplace = IPC.NumberReplaceRegEx
      If (numberReplace IsNot Nothing AndAlso numberReplace.Length >= 1) Then
        txtNumberReplaceRegExMatch1.Text = numberReplace(0).Key
        txtNumberReplaceRegExReplace1.Text = numberReplace(0).Value
      End If
      txtNumberReplaceRegExMatch1.Tag = txtNumberReplaceRegExMatch1.Text
      txtNumberReplaceRegExReplace1.Tag = txtNumberReplaceRegExReplace1.Text

      If (numberReplace IsNot Nothing AndAlso numberReplace.Length >= 2) Then
        txtNumberReplaceRegExMatch2.Text = numberReplace(1).Key
        txtNumberReplaceRegExReplace2.Text = numberReplace(1).Value
      End If
      txtNumberReplaceRegExMatch2.Tag = txtNumberReplaceRegExMatch2.Text
      txtNumberReplaceRegExReplace2.Tag = txtNumberReplaceRegExReplace2.Text

      If (numberReplace IsNot Nothing AndAlso numberReplace.Length >= 3) Then
        txtNumberReplaceRegExMatch3.Text = numberReplace(2).Key
        txtNumberReplaceRegExReplace3.Text = numberReplace(2).Value
      End If
      txtNumberReplaceRegExMatch3.Tag = txtNumberReplaceRegExMatch3.Text
      txtNumberReplaceRegExReplace3.Tag = txtNumberReplaceRegExReplace3.Text

      If (numberReplace IsNot Nothing AndAlso numberReplace.Length >= 4) Then
        txtNumberReplaceRegExMatch4.Text = numberReplace(3).Key
        txtNumberReplaceRegExReplace4.Text = numberReplace(3).Value
      End If
      txtNumberReplaceRegExMatch4.Tag = txtNumberReplaceRegExMatch4.Text
      txtNumberReplaceRegExReplace4.Tag = txtNumberReplaceRegExReplace4.Text


      txtProxyServername.Text = IPC.ProxyServername
      txtProxyServername.Tag = txtProxyServername.Text

      txtProxyPort.Text = IPC.ProxyPort.ToString
      txtProxyPort.Tag = txtProxyPort.Text

      txtProxyAuthDomain.Text = IPC.ProxyAuthDomain
      txtProxyAuthDomain.Tag = txtProxyAuthDomain.Text

      txtProxyAuthUsername.Text = IPC.ProxyAuthUsername
      txtProxyAuthUsername.Tag = txtProxyAuthUsername.Text

      txtProxyAuthPassword.Text = IPC.ProxyAuthPassword
      txtProxyAuthPassword.Tag = txtProxyAuthPassword.Text

      'enable the other category if voto is enabled
      If (cbWritePcapVoIP.Checked) Then
        cbWritePcapOther.Enabled = True
        lblOtherPackets.Enabled = True
      Else
        cbWritePcapOther.Enabled = False
        lblOtherPackets.Enabled = False
        cbWritePcapOther.Checked = False
      End If


      cbLanRawRTP.Checked = IPC.LANRawRTP
      cbLanRawRTP.Tag = cbLanRawRTP.Checked.ToString

      ddConcurrentUploadThreads.Text = IPC.ConcurrentUploadThreads.ToString
      ddConcurrentUploadThreads.Tag = ddConcurrentUploadThreads.Text

      txtNetworkPacketFilter.Text = IPC.LANPacketFilter
      txtNetworkPacketFilter.Tag = txtNetworkPacketFilter.Text

      txtArchiveLocalPath.Text = IPC.ArchiveLocalPath
      txtArchiveLocalPath.Tag = txtArchiveLocalPath.Text

      ' An empty archive path means archiving is off. The path box is filled either way.
      If (txtArchiveLocalPath.Text.Length = 0) Then
        btnArchiveLocalPathDisabled.Checked = True
        btnArchiveLocalPathEnabled.Checked = False
      Else
        btnArchiveLocalPathDisabled.Checked = False
        btnArchiveLocalPathEnabled.Checked = True
      End If

      ' Three exact byte counts map to the media labels. Any other size, including zero, falls
      ' back to the CD-ROM label, so a custom size shows as 700MB. The first case is 700 * 1024 *
      ' 1024 = 734003200 bytes, which still fits in an Integer.
      Select Case IPC.ArchiveMaxSizeBytes
        Case 700 * 1024 * 1024 : ddArchiveMaxSizeBytes.Text = "CD-ROM (700MB)"
        Case 4617089843L : ddArchiveMaxSizeBytes.Text = "DVD-ROM (4.3GB)"
        Case 8482560410L : ddArchiveMaxSizeBytes.Text = "DVD-ROM Dual Layer (7.9GB)"
        Case Else : ddArchiveMaxSizeBytes.Text = "CD-ROM (700MB)"
      End Select
      ddArchiveMaxSizeBytes.Tag = ddArchiveMaxSizeBytes.Text


      ' For each listener port, an empty string means the listener is off and selects the "No"
      ' radio. Any other text is shown as it is, with no numeric check here.
      If (IPC.SIPRECUDPPort.Length = 0) Then
        rbSIPRECUDPPortNo.Checked = True
        txtSIPRECUDPPort.Text = String.Empty
      Else
        rbSIPRECUDPPortYes.Checked = True
        txtSIPRECUDPPort.Text = IPC.SIPRECUDPPort
      End If
      txtSIPRECUDPPort.Tag = txtSIPRECUDPPort.Text

      If (IPC.SIPRECTCPPort.Length = 0) Then
        rbSIPRECTCPPortNo.Checked = True
        txtSIPRECTCPPort.Text = String.Empty
      Else
        rbSIPRECTCPPortYes.Checked = True
        txtSIPRECTCPPort.Text = IPC.SIPRECTCPPort
      End If
      txtSIPRECTCPPort.Tag = txtSIPRECTCPPort.Text

      If (IPC.SIPRECTLSPort.Length = 0) Then
        rbSIPRECTLSPortNo.Checked = True
        txtSIPRECTLSPort.Text = String.Empty
      Else
        rbSIPRECTLSPortYes.Checked = True
        txtSIPRECTLSPort.Text = IPC.SIPRECTLSPort
      End If
      txtSIPRECTLSPort.Tag = txtSIPRECTLSPort.Text

      If (IPC.ICPAddress.Length = 0) Then
        ICPAddress.Text = String.Empty
      Else
        ICPAddress.Text = IPC.ICPAddress
      End If
      ICPAddress.Tag = ICPAddress.Text

      If (IPC.OIGAddress.Length = 0) Then
        OIGAddress.Text = String.Empty
      Else
        OIGAddress.Text = IPC.OIGAddress
      End If
      OIGAddress.Tag = OIGAddress.Text

      If (IPC.EventHandlerUrl.Length = 0) Then
        EventHandlerUrl.Text = String.Empty
      Else
        EventHandlerUrl.Text = IPC.EventHandlerUrl
      End If
      EventHandlerUrl.Tag = EventHandlerUrl.Text

      ' Sets Checked explicitly in both branches, so a previous state cannot carry over. The Tag
      ' stores the result as the string "True" or "False".
      If (IPC.IsAdvancedHandler) Then
        rbIsAdvancedHandler.Checked = True
      Else
        rbIsAdvancedHandler.Checked = False
      End If
      rbIsAdvancedHandler.Tag = rbIsAdvancedHandler.Checked.ToString

      If (IPC.ApplicationName.Length = 0) Then
        ApplicationName.Text = String.Empty
      Else
        ApplicationName.Text = IPC.ApplicationName
      End If
      ApplicationName.Tag = ApplicationName.Text

      If (IPC.ApplicationPassword.Length = 0) Then
        ApplicationPassword.Text = String.Empty
      Else
        ApplicationPassword.Text = IPC.ApplicationPassword
      End If
      ApplicationPassword.Tag = ApplicationPassword.Text

      If (IPC.CompanyName.Length = 0) Then
        CompanyName.Text = String.Empty
      Else
        CompanyName.Text = IPC.CompanyName
      End If
      CompanyName.Tag = CompanyName.Text

      If (IPC.LocalPassword.Length = 0) Then
        LocalPassword.Text = String.Empty
      Else
        LocalPassword.Text = IPC.LocalPassword
      End If
      LocalPassword.Tag = LocalPassword.Text

      If (IPC.Version.Length = 0) Then
        Version.Text = String.Empty
      Else
        Version.Text = IPC.Version
      End If
      Version.Tag = Version.Text


      If (IPC.MitelTunnelIPAddress.Length = 0) Then
        MitelTunnelIPAddress.Text = String.Empty
      Else
        MitelTunnelIPAddress.Text = IPC.MitelTunnelIPAddress
      End If
      MitelTunnelIPAddress.Tag = MitelTunnelIPAddress.Text

      If (IPC.MitelTunnelPort.Length = 0) Then
        MitelTunnelPort.Text = String.Empty
      Else
        MitelTunnelPort.Text = IPC.MitelTunnelPort
      End If
      MitelTunnelPort.Tag = MitelTunnelPort.Text


      If (IPC.MitelSRCIPAddress.Length = 0) Then
        MitelSRCIPAddress.Text = String.Empty
      Else
        MitelSRCIPAddress.Text = IPC.MitelSRCIPAddress
      End If
      MitelSRCIPAddress.Tag = MitelSRCIPAddress.Text

      If (IPC.MitelSRCPort.Length = 0) Then
        MitelSRCPort.Text = String.Empty
      Else
        MitelSRCPort.Text = IPC.MitelSRCPort
      End If
      MitelSRCPort.Tag = MitelSRCPort.Text


      ' The endpoint setting has three forms: empty selects the local address, the literal "STUN"
      ' selects STUN, and anything else is treated as a manual address. The Tag takes the raw
      ' setting rather than the box text, so it holds "STUN" or "" in the first two cases.
      If (IPC.SIPRECEndpointIPAddress.Length = 0) Then
        rbSIPEndpointIPAddressLocal.Checked = True
        txtSIPEndpointIPAddressManual.Text = String.Empty
      ElseIf (IPC.SIPRECEndpointIPAddress = "STUN") Then
        rbSIPEndpointIPAddressSTUN.Checked = True
        txtSIPEndpointIPAddressManual.Text = String.Empty
      Else
        rbSIPEndpointIPAddressManual.Checked = True
        txtSIPEndpointIPAddressManual.Text = IPC.SIPRECEndpointIPAddress
      End If
      txtSIPEndpointIPAddressManual.Tag = IPC.SIPRECEndpointIPAddress

      txtSIPRECTLSCertificatePfxFilename.Text = IPC.SIPRECTLSCertificatePfxFilename
      txtSIPRECTLSCertificatePfxFilename.Tag = txtSIPRECTLSCertificatePfxFilename.Text

      txtSIPRECTLSCertificatePfxPassword.Text = IPC.SIPRECTLSCertificatePfxPassword
      txtSIPRECTLSCertificatePfxPassword.Tag = txtSIPRECTLSCertificatePfxPassword.Text

      If Not String.IsNullOrEmpty(IPC.RemoteCaptureListJSON) Then
        ' The service sends the remote capture list as JSON. JSON "null" deserializes to Nothing,
        ' which the next line replaces with an empty list, so the grid always gets a non-null
        ' source.
        lRemoteCaptureList = JsonConvert.DeserializeObject(Of BindingList(Of RemoteCapture))(IPC.RemoteCaptureListJSON)
      End If

      If (lRemoteCaptureList Is Nothing) Then lRemoteCaptureList = New BindingList(Of RemoteCapture)() 'create an empty list

      ' Binding to a BindingList lets the grid show rows that are added to or removed from the
      ' list without being rebound.
      gridRemoteConnections.DataSource = lRemoteCaptureList
      gridRemoteConnections.SelectionMode = DataGridViewSelectionMode.FullRowSelect

      txtRemoteCapturePacketFilter.Text = IPC.RemoteCapturePacketFilter
      txtRemoteCapturePacketFilter.Tag = txtRemoteCapturePacketFilter.Text


      ' An empty listen URL means the endpoint is disabled. The box then gets a placeholder URL so
      ' the field is not blank if the user enables it. Unlike the other fields, no Tag is recorded
      ' here.
      If (IPC.NetsapiensEndpointListenURL.Length = 0) Then
        rbNetsapiensDisabled.Checked = True
        txtNetsapiensEndpointListenURL.Text = "http://localhost:540"
      Else
        rbNetsapiensEnabled.Checked = True
        txtNetsapiensEndpointListenURL.Text = IPC.NetsapiensEndpointListenURL
      End If

      ' Set last, after every control has been filled, so the button starts disabled whatever the
      ' assignments above may have triggered.
      btnApply.Enabled = False

      ' Forces the form to repaint its invalidated areas now, before the first display.
      Update()

    Catch ex As RemotingException
      Close()
    Catch ex As Exception
      MsgBox("::OptionsForm_Load(). " & ex.Message)
      Close()
    End Try

  End Sub

  Private Sub FillRemoteCaptureRepeater(ByVal obj As ServiceTrayInterface.TrayInterface)

  End Sub

  ''' <summary>
  ''' Runs after Load has filled the other settings. It opens its own proxy and fills the adapter
  ''' checklist. It then chooses between recording on all adapters and recording only on the checked
  ''' ones, and clears Apply at the end.
  ''' </summary>
  Private Sub OptionsForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    Try
      'start by updating the display
      Update()

      ' get a reference to the published service.
      Dim IPC As ServiceTrayInterface.TrayInterface
      IPC = DirectCast(Activator.GetObject _
          (GetType(ServiceTrayInterface.TrayInterface), _
          "ipc://DaldaRo/SystemTrayRemoteObj"), ServiceTrayInterface.TrayInterface)


      'setup the checklistbox
      AdaptersCheckedListBox.DisplayMember = "Text"
      ' Clears the list first so that showing the form again does not add every adapter twice.
      AdaptersCheckedListBox.Items.Clear()
      'add adapters
      If (IPC.AdaptersAvailable IsNot Nothing) Then
        For Each item As KeyValuePair(Of String, String) In IPC.AdaptersAvailable
          ' Each entry is a ListViewItem. DisplayMember "Text" shows the adapter's display name,
          ' while the Tag holds the key the service uses to identify that adapter.
          AdaptersCheckedListBox.Items.Add(New ListViewItem(item.Value)) 'add the text entry for the adapter
          DirectCast(AdaptersCheckedListBox.Items(AdaptersCheckedListBox.Items.Count - 1), ListViewItem).Tag = item.Key 'associate the GUID with the list entry
        Next
      End If

      'set the selected items and enable
      If (IPC.AdapterNamesSelected Is Nothing) Then
        rbAdaptersAllRecord.Checked = True
        rbAdaptersOnlySelectedRecord.Checked = False
        AdaptersCheckedListBox.Enabled = False 'disable the list of interfaces
      Else
        rbAdaptersAllRecord.Checked = False
        rbAdaptersOnlySelectedRecord.Checked = True
        AdaptersCheckedListBox.Enabled = True 'enable the list of interfaces

        'parse then Set the checked items, guids are in teh tag of the adaptersCheckedListBox
        For Each selectedGUID As String In IPC.AdapterNamesSelected
          ' Keeps a separate counter because For Each does not give an index. SetItemChecked needs
          ' the position of the matching entry.
          Dim iListIndex As Integer = 0 'index into checklist control
          For Each itemGUIDs As ListViewItem In AdaptersCheckedListBox.Items
            If (selectedGUID = CStr(itemGUIDs.Tag)) Then
              AdaptersCheckedListBox.SetItemChecked(iListIndex, True)
              ' Stops at the first entry whose key matches. If keys repeat in the list, only the
              ' first one is checked, and a selected key with no entry is skipped.
              Exit For 'found a match
            End If
            iListIndex = iListIndex + 1
          Next
        Next
      End If
      ' Stores the service's selection array itself, which may be Nothing, as the loaded record
      ' for the adapter choice.
      rbAdaptersAllRecord.Tag = IPC.AdapterNamesSelected 'store items checked in tag

      btnApply.Enabled = False 'clear button run load functions

    Catch ex As RemotingException
      Close()
    Catch ex As Exception
      MsgBox("::OptionsForm_Load(). " & ex.Message)
      Close()
    End Try
  End Sub


  ''' <summary>
  ''' Holds the rows behind gridRemoteConnections. Load replaces it with the deserialized list, or
  ''' with an empty one, before binding it to the grid.
  ''' </summary>
  Public Property lRemoteCaptureList As BindingList(Of ServiceTrayInterface.TrayInterface.RemoteCapture)

End Class
