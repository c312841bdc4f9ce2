' Pushes the option values edited on this form to the running tray process through a .NET Remoting
' IPC proxy, one setting at a time. Each control's Tag holds the value last sent, so Save compares
' the current value with the Tag, sets the matching remote property only when they differ, and
' then updates the Tag so a second Save with no edits sends nothing. Changes that need the capture
' side rebuilt set a flag, and a single Reconfigure call at the end applies them all. Any
' exception ends the pass and closes the form.
Imports ServiceTrayInterface
Imports System.Security.Principal
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Text.Encoding
Imports System.Globalization
Imports Newtonsoft.Json

Partial Public Class OptionsForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Applies every changed setting in a fixed order. Each remote property is set before
	''' Reconfigure, so the tray rebuilds with the complete new configuration rather than a partial
	''' one.
	''' </summary>
	Private Sub Save()

		Dim sTemp As String = String.Empty

		Try

			' Activator.GetObject only builds a proxy and does not contact the server. If the tray
			' is not running, the failure shows up at the first remote property access and is
			' handled by the RemotingException catch below.
			Dim oTray As TrayInterface = Activator.GetObject(GetType(TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")

			' Set by any change that needs the tray to reconfigure capture. The Mitel flag is
			' passed into Reconfigure so it can also remove the tunnel ini file.
			Dim bRestartPQCapture As Boolean = False
			Dim bRemoveMitelIni As Boolean = False

			' Trimming is written back into the box before the comparison, so an edit that only
			' adds spaces compares equal to the Tag, and the box shows exactly what was sent.
			txtUploadDomainName.Text = txtUploadDomainName.Text.Trim()
			If txtUploadDomainName.Text <> txtUploadDomainName.Tag Then
				oTray.UploadDomainName = txtUploadDomainName.Text
				txtUploadDomainName.Tag = txtUploadDomainName.Text
			End If

			txtUploadUsername.Text = txtUploadUsername.Text.Trim()
			If txtUploadUsername.Text <> txtUploadUsername.Tag Then
				oTray.UploadUsername = txtUploadUsername.Text
				txtUploadUsername.Tag = txtUploadUsername.Text
			End If

			txtUploadPassword.Text = txtUploadPassword.Text.Trim()
			If txtUploadPassword.Text <> txtUploadPassword.Tag Then
				oTray.UploadPassword = txtUploadPassword.Text
				txtUploadPassword.Tag = txtUploadPassword.Text
			End If

			txtLocation.Text = txtLocation.Text.Trim()
			If txtLocation.Text <> txtLocation.Tag Then
				oTray.Location = txtLocation.Text
				txtLocation.Tag = txtLocation.Text
			End If

			' In anytime mode the window is forced to the whole day. The Tag is parsed and
			' re-rendered in the same 12-hour lowercase form as the constants. For example, a Tag
			' of "12:00:00am" becomes "12:00:00" & "am" = "12:00:00am", which matches, so nothing
			' is sent.
			If (rbUploadAnytime.Checked()) Then

				If ("12:00:00am" <> Date.Parse(dtStartTime.Tag).ToString("h:mm:ss", CultureInfo.InvariantCulture) & Date.Parse(dtStartTime.Tag).ToString("tt", CultureInfo.InvariantCulture).ToLower) Then
					oTray.UploadTimeStart = "12:00:00am"
					dtStartTime.Tag = "12:00:00am"
				End If

				If ("11:59:59pm" <> Date.Parse(dtStopTime.Tag).ToString("h:mm:ss", CultureInfo.InvariantCulture) & Date.Parse(dtStopTime.Tag).ToString("tt", CultureInfo.InvariantCulture).ToLower) Then
					oTray.UploadTimeStop = "11:59:59pm"
					dtStopTime.Tag = "11:59:59pm"
				End If

			Else    '  HH:MM:SSpm  HH:MM:SSpm

				' Both sides are rendered in 24-hour H:mm:ss, so only the time of day is compared
				' and the date parts of the picker and Tag are ignored. CDate accepts either the
				' string form stored at 53 or the Date stored at 65.
				If (dtStartTime.Value.ToString("H:mm:ss", CultureInfo.InvariantCulture) <> CDate(dtStartTime.Tag).ToString("H:mm:ss", CultureInfo.InvariantCulture)) Then
					' The tray receives a 12-hour time with no leading zero and a lowercase
					' suffix. For example, 14:05:00 becomes "2:05:00" & "pm" = "2:05:00pm", the
					' same format as the anytime constants.
					oTray.UploadTimeStart = dtStartTime.Value.ToString("h:mm:ss", CultureInfo.InvariantCulture) & dtStartTime.Value.ToString("tt", CultureInfo.InvariantCulture).ToLower
					dtStartTime.Tag = dtStartTime.Value
				End If

				If (dtStopTime.Value.ToString("H:mm:ss", CultureInfo.InvariantCulture) <> CDate(dtStopTime.Tag).ToString("H:mm:ss", CultureInfo.InvariantCulture)) Then
					oTray.UploadTimeStop = dtStopTime.Value.ToString("h:mm:ss", CultureInfo.InvariantCulture) & dtStopTime.Value.ToString("tt", CultureInfo.InvariantCulture).ToLower
					dtStopTime.Tag = dtStopTime.Value
				End If

			End If

			' Checkbox Tags hold Checked.ToString, that is "True" or "False", so the comparison is
			' between strings.
			If (cbIncludeIncompleteCallsInTotal.Checked.ToString <> cbIncludeIncompleteCallsInTotal.Tag) Then

				oTray.IncludeIncompleteCallsInTotal = cbIncludeIncompleteCallsInTotal.Checked
				cbIncludeIncompleteCallsInTotal.Tag = cbIncludeIncompleteCallsInTotal.Checked.ToString

			End If

			If (cbShowSystemTray.Checked.ToString <> cbShowSystemTray.Tag) Then

				' This setting goes straight into the local machine registry instead of through
				' the tray. If the write throws, the generic catch closes the form, and the
				' settings after this point are not sent.
				My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PelvoLio\VoIPRecordingClient", "ShowSystemTray", cbShowSystemTray.Checked)
				cbShowSystemTray.Tag = cbShowSystemTray.Checked.ToString

			End If
			If (cbDebugEnabled.Checked.ToString <> cbDebugEnabled.Tag) Then

				oTray.LoggingDebug = cbDebugEnabled.Checked
				cbDebugEnabled.Tag = cbDebugEnabled.Checked.ToString
				bRestartPQCapture = True

			End If

			If (ddRetentionDays.Text <> ddRetentionDays.Tag) Then

				' Val reads the leading number and ignores what follows. For example, "30 days"
				' gives 30, and text with no leading digits gives 0. CInt then turns the Double
				' into an Integer.
				oTray.LoggingRetentionDays = CInt(Val(ddRetentionDays.Text))
				ddRetentionDays.Tag = ddRetentionDays.Text
				bRestartPQCapture = True

			End If

			If (ddConcurrentUploadThreads.Text <> ddConcurrentUploadThreads.Tag) Then

				oTray.ConcurrentUploadThreads = CInt(Val(ddConcurrentUploadThreads.Text))
				ddConcurrentUploadThreads.Tag = ddConcurrentUploadThreads.Text

			End If

			Dim sLogPath As String = String.Empty

			' The default-path option is stored and sent as an empty string, so the Tag is empty
			' whenever the default is in use.
			If (btnLogPathDefault.Checked) Then
				sLogPath = String.Empty
			Else
				sLogPath = txtLogPath.Text.Trim()
			End If

			If (sLogPath <> txtLogPath.Tag) Then

				txtLogPath.Tag = sLogPath

				oTray.LoggingPath = sLogPath
				bRestartPQCapture = True

			End If

			If (cbWritePcapVoIP.Checked.ToString <> cbWritePcapVoIP.Tag) Then

				oTray.WritePcapVoIP = cbWritePcapVoIP.Checked
				cbWritePcapVoIP.Tag = cbWritePcapVoIP.Checked.ToString

			End If

			If (cbWritePcapOther.Checked.ToString <> cbWritePcapOther.Tag) Then

				oTray.WritePcapOther = cbWritePcapOther.Checked
				cbWritePcapOther.Tag = cbWritePcapOther.Checked.ToString

			End If

			If cbKeypadRecordDefaultEnabled.Checked.ToString <> cbKeypadRecordDefaultEnabled.Tag Then

				oTray.KeypadRecordDefaultEnabled = cbKeypadRecordDefaultEnabled.Checked
				cbKeypadRecordDefaultEnabled.Tag = cbKeypadRecordDefaultEnabled.Checked

			End If

			If cbKeypadRecordOverlayToneOnPause.Checked.ToString <> cbKeypadRecordOverlayToneOnPause.Tag Then

				oTray.KeypadRecordOverlayToneOnPause = cbKeypadRecordOverlayToneOnPause.Checked
				cbKeypadRecordOverlayToneOnPause.Tag = cbKeypadRecordOverlayToneOnPause.Checked

			End If

			' The two dropdowns are joined into one button sequence, with any "Disabled" choice
			' removed. For example, "1" & "Disabled" gives "1", and both set to Disabled gives "".
			' The Tags are combined the same way, so only a change in the resulting sequence is
			' sent.
			sTemp = (ddKeypadRecordStartResumeButton1.SelectedItem() & ddKeypadRecordStartResumeButton2.SelectedItem()).Replace("Disabled", "")
			If sTemp <> (ddKeypadRecordStartResumeButton1.Tag & ddKeypadRecordStartResumeButton2.Tag).Replace("Disabled", "") Then

				oTray.KeypadRecordStartResumeButton = (ddKeypadRecordStartResumeButton1.SelectedItem() & ddKeypadRecordStartResumeButton2.SelectedItem()).Replace("Disabled", "")
				ddKeypadRecordStartResumeButton1.Tag = ddKeypadRecordStartResumeButton1.SelectedItem()
				ddKeypadRecordStartResumeButton2.Tag = ddKeypadRecordStartResumeButton2.SelectedItem()

			End If

			sTemp = (ddKeypadRecordPauseButton1.SelectedItem() & ddKeypadRecordPauseButton2.SelectedItem()).Replace("Disabled", "")
			If sTemp <> (ddKeypadRecordPauseButton1.Tag & ddKeypadRecordPauseButton2.Tag).Replace("Disabled", "") Then

				oTray.KeypadRecordPauseButton = (ddKeypadRecordPauseButton1.SelectedItem() & ddKeypadRecordPauseButton2.SelectedItem()).Replace("Disabled", "")
				ddKeypadRecordPauseButton1.Tag = ddKeypadRecordPauseButton1.SelectedItem()
				ddKeypadRecordPauseButton2.Tag = ddKeypadRecordPauseButton2.SelectedItem()

			End If

			' There are up to four match and replace pairs. A pair is kept if either side is
			' non-empty, and gaps are skipped, so filling only rows 1 and 3 produces a two-element
			' array in row order.
			Dim bNumberReplaceRegExChanged As Boolean = False
			Dim lTupleList As New List(Of KeyValuePair(Of String, String))

			txtNumberReplaceRegExMatch1.Text = txtNumberReplaceRegExMatch1.Text.Trim()
			txtNumberReplaceRegExReplace1.Text = txtNumberReplaceRegExReplace1.Text.Trim()
			If txtNumberReplaceRegExMatch1.Text.Length > 0 OrElse txtNumberReplaceRegExReplace1.Text.Length > 0 Then
				lTupleList.Add(New KeyValuePair(Of String, String)(txtNumberReplaceRegExMatch1.Text, txtNumberReplaceRegExReplace1.Text))
			End If
			' The change flag is raised by any of the eight trimmed fields. Clearing a row
			' therefore still counts as a change, and the row simply drops out of the list that is
			' sent.
			If txtNumberReplaceRegExMatch1.Tag <> txtNumberReplaceRegExMatch1.Text Then
				txtNumberReplaceRegExMatch1.Tag = txtNumberReplaceRegExMatch1.Text
				bNumberReplaceRegExChanged = True
			End If
			If (txtNumberReplaceRegExReplace1.Tag <> txtNumberReplaceRegExReplace1.Text) Then
				txtNumberReplaceRegExReplace1.Tag = txtNumberReplaceRegExReplace1.Text
				bNumberReplaceRegExChanged = True
			End If

			txtNumberReplaceRegExMatch2.Text = txtNumberReplaceRegExMatch2.Text.Trim()
			txtNumberReplaceRegExReplace2.Text = txtNumberReplaceRegExReplace2.Text.Trim()
			If txtNumberReplaceRegExMatch2.Text.Length > 0 OrElse txtNumberReplaceRegExReplace2.Text.Length > 0 Then
				lTupleList.Add(New KeyValuePair(Of String, String)(txtNumberReplaceRegExMatch2.Text, txtNumberReplaceRegExReplace2.Text))
			End If
			If (txtNumberReplaceRegExMatch2.Tag <> txtNumberReplaceRegExMatch2.Text) Then
				txtNumberReplaceRegExMatch2.Tag = txtNumberReplaceRegExMatch2.Text
				bNumberReplaceRegExChanged = True
			End If
			If (txtNumberReplaceRegExReplace2.Tag <> txtNumberReplaceRegExReplace2.Text) Then
				txtNumberReplaceRegExReplace2.Tag = txtNumberReplaceRegExReplace2.Text
				bNumberReplaceRegExChanged = True
			End If

			txtNumberReplaceRegExMatch3.Text = txtNumberReplaceRegExMatch3.Text.Trim()
			txtNumberReplaceRegExReplace3.Text = txtNumberReplaceRegExReplace3.Text.Trim()
			If txtNumberReplaceRegExMatch3.Text.Length > 0 OrElse txtNumberReplaceRegExReplace3.Text.Length > 0 Then
				lTupleList.Add(New KeyValuePair(Of String, String)(txtNumberReplaceRegExMatch3.Text, txtNumberReplaceRegExReplace3.Text))
			End If
			If (txtNumberReplaceRegExMatch3.Tag <> txtNumberReplaceRegExMatch3.Text) Then
				txtNumberReplaceRegExMatch3.Tag = txtNumberReplaceRegExMatch3.Text
				bNumberReplaceRegExChanged = True
			End If
			If (txtNumberReplaceRegExReplace3.Tag <> txtNumberReplaceRegExReplace3.Text) Then
				txtNumberReplaceRegExReplace3.Tag = txtNumberReplaceRegExReplace3.Text
				bNumberReplaceRegExChanged = True
			End If

			txtNumberReplaceRegExMatch4.Text = txtNumberReplaceRegExMatch4.Text.Trim()
			txtNumberReplaceRegExReplace4.Text = txtNumberReplaceRegExReplace4.Text.Trim()
			If txtNumberReplaceRegExMatch4.Text.Length > 0 OrElse txtNumberReplaceRegExReplace4.Text.Length > 0 Then
				lTupleList.Add(New KeyValuePair(Of String, String)(txtNumberReplaceRegExMatch4.Text, txtNumberReplaceRegExReplace4.Text))
			End If
			If (txtNumberReplaceRegExMatch4.Tag <> txtNumberReplaceRegExMatch4.Text) Then
				txtNumberReplaceRegExMatch4.Tag = txtNumberReplaceRegExMatch4.Text
				bNumberReplaceRegExChanged = True
			End If
			If (txtNumberReplaceRegExReplace4.Tag <> txtNumberReplaceRegExReplace4.Text) Then
				txtNumberReplaceRegExReplace4.Tag = txtNumberReplaceRegExReplace4.Text
				bNumberReplaceRegExChanged = True
			End If

			' The whole list is sent at once, never a single pair. If every row is blank, an empty
			' array is sent.
			If bNumberReplaceRegExChanged Then
				oTray.NumberReplaceRegEx = lTupleList.ToArray()
			End If

			txtProxyServername.Text = txtProxyServername.Text.Trim()
			If (txtProxyServername.Text <> txtProxyServername.Tag) Then
				oTray.ProxyServername = txtProxyServername.Text

				txtProxyServername.Tag = txtProxyServername.Text
			End If

			' The port text is compared untrimmed. Val turns empty or non-numeric text into 0
			' before sending.
			If (txtProxyPort.Text <> txtProxyPort.Tag) Then

				oTray.ProxyPort = CInt(Val(txtProxyPort.Text))

				txtProxyPort.Tag = txtProxyPort.Text
			End If
			txtProxyAuthDomain.Text = txtProxyAuthDomain.Text.Trim()
			If (txtProxyAuthDomain.Text <> txtProxyAuthDomain.Tag) Then
				oTray.ProxyAuthDomain = txtProxyAuthDomain.Text

				txtProxyAuthDomain.Tag = txtProxyAuthDomain.Text
			End If

			txtProxyAuthUsername.Text = txtProxyAuthUsername.Text.Trim()
			If (txtProxyAuthUsername.Text <> txtProxyAuthUsername.Tag) Then
				oTray.ProxyAuthUsername = txtProxyAuthUsername.Text

				txtProxyAuthUsername.Tag = txtProxyAuthUsername.Text
			End If

			txtProxyAuthPassword.Text = txtProxyAuthPassword.Text.Trim()
			If (txtProxyAuthPassword.Text <> txtProxyAuthPassword.Tag) Then
				oTray.ProxyAuthPassword = txtProxyAuthPassword.Text

				txtProxyAuthPassword.Tag = txtProxyAuthPassword.Text
			End If

			If (cbLanRawRTP.Checked.ToString <> cbLanRawRTP.Tag) Then

				oTray.LANRawRTP = cbLanRawRTP.Checked
				cbLanRawRTP.Tag = cbLanRawRTP.Checked.ToString
				bRestartPQCapture = True

			End If

			txtNetworkPacketFilter.Text = txtNetworkPacketFilter.Text.Trim()
			If (txtNetworkPacketFilter.Text <> txtNetworkPacketFilter.Tag) Then

				oTray.LANPacketFilter = txtNetworkPacketFilter.Text
				txtNetworkPacketFilter.Tag = txtNetworkPacketFilter.Text
				bRestartPQCapture = True

			End If

			Dim sArchiveLocalPath As String = String.Empty

			' When the disabled option is selected, the path is stored and sent as an empty
			' string, in the same way as the default log path above.
			If btnArchiveLocalPathDisabled.Checked Then
				sArchiveLocalPath = String.Empty
			Else
				sArchiveLocalPath = txtArchiveLocalPath.Text.Trim()
			End If

			If (sArchiveLocalPath <> txtArchiveLocalPath.Tag) Then
				txtArchiveLocalPath.Tag = sArchiveLocalPath
				oTray.ArchiveLocalPath = sArchiveLocalPath
			End If

			If (ddArchiveMaxSizeBytes.Text <> ddArchiveMaxSizeBytes.Tag) Then

				' The label is mapped to a byte count in binary units. 700 × 1,048,576 =
				' 734,003,200. 4.3 × 1024³ = 4,617,089,843.2, and 7.9 × 1024³ = 8,482,560,409.6,
				' both rounded. An unrecognised label falls back to the CD-ROM size.
				Select Case ddArchiveMaxSizeBytes.Text
					Case "CD-ROM (700MB)"
						oTray.ArchiveMaxSizeBytes = 734003200
					Case "DVD-ROM (4.3GB)"
						oTray.ArchiveMaxSizeBytes = 4617089843
					Case "DVD-ROM Dual Layer (7.9GB)"
						oTray.ArchiveMaxSizeBytes = 8482560410
					Case Else
						oTray.ArchiveMaxSizeBytes = 734003200
				End Select

				ddArchiveMaxSizeBytes.Tag = ddArchiveMaxSizeBytes.Text
			End If

			' The tray receives the trimmed port string, but the Tag keeps the raw text, so later
			' comparisons use the untrimmed value.
			If (txtSIPRECUDPPort.Text <> txtSIPRECUDPPort.Tag) Then

				oTray.SIPRECUDPPort = txtSIPRECUDPPort.Text.Trim()
				txtSIPRECUDPPort.Tag = txtSIPRECUDPPort.Text
				bRestartPQCapture = True

			End If

			If (txtSIPRECTCPPort.Text <> txtSIPRECTCPPort.Tag) Then

				oTray.SIPRECTCPPort = txtSIPRECTCPPort.Text.Trim()
				txtSIPRECTCPPort.Tag = txtSIPRECTCPPort.Text
				bRestartPQCapture = True

			End If

			If (txtSIPRECTLSPort.Text <> txtSIPRECTLSPort.Tag) Then

				oTray.SIPRECTLSPort = txtSIPRECTLSPort.Text.Trim()
				txtSIPRECTLSPort.Tag = txtSIPRECTLSPort.Text
				bRestartPQCapture = True

			End If

			' The endpoint mode is encoded in one string: empty for local, "STUN" for STUN, or the
			' typed address for manual. That encoded value is kept in the manual box's Tag, so
			' switching mode is detected even when the typed text has not changed.
			sTemp = String.Empty
			If rbSIPEndpointIPAddressLocal.Checked Then
				sTemp = String.Empty
			ElseIf rbSIPEndpointIPAddressSTUN.Checked Then
				sTemp = "STUN"
			Else
				sTemp = txtSIPEndpointIPAddressManual.Text
			End If

			If (sTemp <> txtSIPEndpointIPAddressManual.Tag) Then
				oTray.SIPRECEndpointIPAddress = sTemp
				bRestartPQCapture = True

				txtSIPEndpointIPAddressManual.Tag = sTemp
			End If

			txtSIPRECTLSCertificatePfxFilename.Text = txtSIPRECTLSCertificatePfxFilename.Text.Trim()
			If (txtSIPRECTLSCertificatePfxFilename.Text <> txtSIPRECTLSCertificatePfxFilename.Tag) Then
				oTray.SIPRECTLSCertificatePfxFilename = txtSIPRECTLSCertificatePfxFilename.Text.Trim()
				txtSIPRECTLSCertificatePfxFilename.Tag = txtSIPRECTLSCertificatePfxFilename.Text.Trim()
				bRestartPQCapture = True
			End If

			txtSIPRECTLSCertificatePfxPassword.Text = txtSIPRECTLSCertificatePfxPassword.Text.Trim()
			If (txtSIPRECTLSCertificatePfxPassword.Text <> txtSIPRECTLSCertificatePfxPassword.Tag) Then
				oTray.SIPRECTLSCertificatePfxPassword = txtSIPRECTLSCertificatePfxPassword.Text.Trim()
				txtSIPRECTLSCertificatePfxPassword.Tag = txtSIPRECTLSCertificatePfxPassword.Text.Trim()
				bRestartPQCapture = True
			End If

			' The remote capture list has no Tag check and is serialised to JSON on every Save. A
			' Nothing or empty list is sent as an empty string. On its own, this does not trigger
			' Reconfigure.
			If lRemoteCaptureList IsNot Nothing AndAlso lRemoteCaptureList.Count > 0 Then
				oTray.RemoteCaptureListJSON = Newtonsoft.Json.JsonConvert.SerializeObject(lRemoteCaptureList)
			Else
				oTray.RemoteCaptureListJSON = String.Empty
			End If

			If (txtRemoteCapturePacketFilter.Text <> txtRemoteCapturePacketFilter.Tag) Then
				oTray.RemoteCapturePacketFilter = txtRemoteCapturePacketFilter.Text.Trim()
				txtRemoteCapturePacketFilter.Tag = txtRemoteCapturePacketFilter.Text
				bRestartPQCapture = True
			End If

			If rbNetsapiensDisabled.Checked Then
				sTemp = String.Empty
			Else
				sTemp = txtNetsapiensEndpointListenURL.Text.Trim()
			End If

			' This setting is compared against the value read back from the tray, not against a
			' Tag, which costs an extra remote call.
			If (sTemp <> oTray.NetsapiensEndpointListenURL) Then
				oTray.NetsapiensEndpointListenURL = sTemp
				bRestartPQCapture = True
			End If

			' The radio buttons and text box are refreshed from the tray's stored value. When the
			' feature is disabled, the box is reset to its default listen URL.
			If oTray.NetsapiensEndpointListenURL.Length = 0 Then
				rbNetsapiensDisabled.Checked = True
				txtNetsapiensEndpointListenURL.Text = "http://localhost:540"
			Else
				rbNetsapiensEnabled.Checked = True
				txtNetsapiensEndpointListenURL.Text = oTray.NetsapiensEndpointListenURL
			End If

			Dim aAdaptersSelected() As String = Nothing

			' Selecting all adapters is represented as Nothing. Otherwise the array holds the Tag
			' of each checked item. A specific selection with nothing checked gives an empty array
			' rather than Nothing.
			If rbAdaptersAllRecord.Checked Then
				aAdaptersSelected = Nothing
			Else
				Dim lAdaptersSelected As New List(Of String)

				For Each lvi As ListViewItem In AdaptersCheckedListBox.CheckedItems
					lAdaptersSelected.Add(lvi.Tag)
				Next

				aAdaptersSelected = lAdaptersSelected.ToArray
			End If

			' The array last sent is kept in the all-adapters radio button's Tag and compared with
			' AreArraysEqual, because arrays cannot be compared with <>.
			If Not AreArraysEqual(rbAdaptersAllRecord.Tag, aAdaptersSelected) Then
				oTray.AdapterNamesSelected = aAdaptersSelected
				rbAdaptersAllRecord.Tag = aAdaptersSelected
				bRestartPQCapture = True
			End If

			' From here on, the trimmed text is sent but the untrimmed text is stored in the Tag,
			' as with the SIPREC ports.
			If (ICPAddress.Text <> ICPAddress.Tag) Then
				oTray.ICPAddress = ICPAddress.Text.Trim()
				ICPAddress.Tag = ICPAddress.Text
				bRestartPQCapture = True
			End If

			If (OIGAddress.Text <> OIGAddress.Tag) Then
				oTray.OIGAddress = OIGAddress.Text.Trim()
				OIGAddress.Tag = OIGAddress.Text
				bRestartPQCapture = True
			End If

			If (EventHandlerUrl.Text <> EventHandlerUrl.Tag) Then
				oTray.EventHandlerUrl = EventHandlerUrl.Text.Trim()
				EventHandlerUrl.Tag = EventHandlerUrl.Text
				bRestartPQCapture = True
			End If

			' The Tag holds Checked.ToString, in the same way as the checkboxes. A change triggers
			' Reconfigure.
			If (rbIsAdvancedHandler.Checked.ToString <> rbIsAdvancedHandler.Tag) Then
				oTray.IsAdvancedHandler = rbIsAdvancedHandler.Checked
				rbIsAdvancedHandler.Tag = rbIsAdvancedHandler.Checked.ToString
				bRestartPQCapture = True
			End If

			If (ApplicationName.Text <> ApplicationName.Tag) Then
				oTray.ApplicationName = ApplicationName.Text.Trim()
				ApplicationName.Tag = ApplicationName.Text
				bRestartPQCapture = True
			End If

			If (ApplicationPassword.Text <> ApplicationPassword.Tag) Then
				oTray.ApplicationPassword = ApplicationPassword.Text.Trim()
				ApplicationPassword.Tag = ApplicationPassword.Text
				bRestartPQCapture = True
			End If

			If (CompanyName.Text <> CompanyName.Tag) Then
				oTray.CompanyName = CompanyName.Text.Trim()
				CompanyName.Tag = CompanyName.Text
				bRestartPQCapture = True
			End If

			If (LocalPassword.Text <> LocalPassword.Tag) Then
				oTray.LocalPassword = LocalPassword.Text.Trim()
				LocalPassword.Tag = LocalPassword.Text
				bRestartPQCapture = True
			End If

			If (Version.Text <> Version.Tag) Then
				oTray.Version = Version.Text.Trim()
				Version.Tag = Version.Text
				bRestartPQCapture = True
			End If
			' Changing any Mitel tunnel or SRC setting also asks Reconfigure to remove the
			' MiSSL tunnel's ini file.
			If (MitelTunnelIPAddress.Text <> MitelTunnelIPAddress.Tag) Then

				oTray.MitelTunnelIPAddress = MitelTunnelIPAddress.Text.Trim()
				MitelTunnelIPAddress.Tag = MitelTunnelIPAddress.Text
				bRestartPQCapture = True
				bRemoveMitelIni = True
			End If

			If (MitelTunnelPort.Text <> MitelTunnelPort.Tag) Then
				oTray.MitelTunnelPort = MitelTunnelPort.Text.Trim()
				MitelTunnelPort.Tag = MitelTunnelPort.Text
				bRestartPQCapture = True
				bRemoveMitelIni = True
			End If
			If (MitelSRCIPAddress.Text <> MitelSRCIPAddress.Tag) Then

				oTray.MitelSRCIPAddress = MitelSRCIPAddress.Text.Trim()
				MitelSRCIPAddress.Tag = MitelSRCIPAddress.Text
				bRestartPQCapture = True
				bRemoveMitelIni = True
			End If

			If (MitelSRCPort.Text <> MitelSRCPort.Tag) Then
				oTray.MitelSRCPort = MitelSRCPort.Text.Trim()
				MitelSRCPort.Tag = MitelSRCPort.Text
				bRestartPQCapture = True
				bRemoveMitelIni = True
			End If


			' This flag is sent again on every Save, even when nothing changed. It does not set
			' the restart flag.
			If rbIsAdvancedHandler.Checked Then
				oTray.IsAdvancedHandler = True
			Else
				oTray.IsAdvancedHandler = False
			End If
			' Reconfigure runs at most once per Save, after all properties are set. Edits that did
			' not raise the flag, such as the upload credentials or the archive size, are sent
			' without it.
			If bRestartPQCapture Then

				oTray.Reconfigure(bRemoveMitelIni)

			End If

			' Apply is disabled only when every step succeeded. An exception skips this line.
			btnApply.Enabled = False

		Catch ex As System.Runtime.Remoting.RemotingException

			Me.Close()  '  The System Tray application is down.

		Catch ex As Exception
			' Any other failure also closes the form. Settings handled before the failing step
			' have already been sent and their Tags updated, while later ones have not.
			Me.Close()

		End Try

	End Sub

End Class
