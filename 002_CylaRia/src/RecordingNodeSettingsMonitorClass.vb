' Runs a background thread that polls a web server for settings and applies them locally. Start
' stops any earlier thread, clears the stop flag and launches Run. Stop sets the flag and polls
' every 10 ms until the thread is Stopped. Run wakes every 100 ms and, about once a minute, calls
' LoadSettings, which sends an HTTP request with the upload credentials and machine id and turns
' the JSON reply into name/value pairs. One setting name is acted on; its two recognised values
' switch AudioBitrateHigh off or on. RequestStop is the state shared between the caller and the
' worker thread.
Imports App.Text
Imports Newtonsoft.Json

Public Class RecordingNodeSettingsMonitorClass
	'store the reference to the thread
	Private RecordingNodeSettingsMonitorThread As System.Threading.Thread = Nothing
	''' <summary>
	''' Stop the thread (by asking the thread to commit terminal suicide)
	''' </summary>
	Private Property RequestStop As Boolean = False
	''' <summary>
	''' Start the monitoring thread which loads the settings from the server
	''' </summary>
	Public Sub Start()
		Try
			'stop the existing thread
			Me.Stop()
			'request the thread not to stop
			RequestStop = False
			'start up the RecordingNode Monitor thread
			RecordingNodeSettingsMonitorThread = New System.Threading.Thread(AddressOf Run)
			RecordingNodeSettingsMonitorThread.Name = StringTable.GetString1438()
			RecordingNodeSettingsMonitorThread.Start()
			RecordingNodeSettingsMonitorThread.Priority = Threading.ThreadPriority.Lowest
		Catch ex As Exception
			Main.hRequestLog.LogNormal(StringTable.GetString1439() & ex.Message & StringTable.CachedString59())
			Throw
		End Try
	End Sub
	Public Sub [Stop]()
		Try
			' With no thread running this does nothing, so Start can always call Stop first.
			If RecordingNodeSettingsMonitorThread Is Nothing = False Then
				Main.hLog.LogDebug(StringTable.GetString1440())
				'signal the thread to stop
				RequestStop = True
				'wait for the thread to stop
				Try
					' Waits with no timeout; Stop returns only once Run has left its loop, which
					' may take a 100 ms sleep plus any LoadSettings call in progress. Errors while
					' reading the state are swallowed.
					Do While RecordingNodeSettingsMonitorThread.ThreadState <> System.Threading.ThreadState.Stopped
						Threading.Thread.Sleep(10)
					Loop
				Catch threadex As Exception
				End Try
				' Clearing the reference makes a later Stop a no-op until Start runs again.
				RecordingNodeSettingsMonitorThread = Nothing
			End If
		Catch ex As Exception
			Main.hRequestLog.LogNormal(StringTable.GetString1441() & ex.Message & StringTable.CachedString59())
			Throw
		End Try
	End Sub
	''' <summary>
	''' This thread runs the process of checking the web server for settings
	''' </summary>
	Public Sub Run()
		' Nothing for a DateTime is DateTime.MinValue, so the first pass of the loop loads
		' settings at once.
		Dim NextServerAccessTime As DateTime = Nothing
		Try
			Main.hUploadLog.LogDebug(StringTable.GetString1443())
			Do While RequestStop = False
				'get data from the server
				If System.DateTime.UtcNow >= NextServerAccessTime OrElse Math.Abs(DateDiff(DateInterval.Second, System.DateTime.UtcNow, NextServerAccessTime)) > 300 Then
					'reset the session time
					NextServerAccessTime = System.DateTime.UtcNow.AddMinutes(1)
					' The check above fires once the due time has passed, or when it is more than
					' 300 seconds away either way, so a clock set back by an hour does not stall
					' polling. The due time moves a minute ahead before loading, so a failed load
					' is retried a minute later.
					Try
						' If LoadSettings throws, the rest of this pass is skipped quietly;
						' LoadSettings has already logged the error.
						For Each setting As SettingEntry In LoadSettings()
							Select Case setting.name
								Case StringTable.GetString1444()
									Select Case setting.value
										Case StringTable.GetString1445()
											' The setting is saved and logged only when it
											' actually changes, so the same server value repeated
											' each minute causes no writes.
											If Aliasing.SettingsAccess.Settings.AudioBitrateHigh = True Then
												Main.hRequestLog.LogNormal(StringTable.GetString1447() & Aliasing.SettingsAccess.Settings.AudioBitrateHigh.ToString.ToLower & StringTable.GetString1448())
												Aliasing.SettingsAccess.Settings.AudioBitrateHigh = False
												Aliasing.SettingsAccess.Settings.Save()
											End If
										Case StringTable.GetString1446()
											If Aliasing.SettingsAccess.Settings.AudioBitrateHigh = False Then
												Main.hRequestLog.LogNormal(StringTable.GetString1447() & Aliasing.SettingsAccess.Settings.AudioBitrateHigh.ToString.ToLower & StringTable.GetString1449())
												Aliasing.SettingsAccess.Settings.AudioBitrateHigh = True
												Aliasing.SettingsAccess.Settings.Save()
											End If
									End Select
							End Select
						Next
					Catch ex As Exception
						'do nothing
					End Try
				End If
				' This sleep sets how quickly a stop request is noticed, at most about 100 ms
				' between checks.
				Threading.Thread.Sleep(100)
			Loop
			Main.hRequestLog.LogDebug(StringTable.GetString1450())
		Catch ex As Exception
			Main.hUploadLog.LogNormal(StringTable.GetString1451() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Private Function LoadSettings() As SettingEntry()
		Dim payload As SettingEntry()
		Dim RequestStart As DateTime = System.DateTime.UtcNow
		Dim result As WebHelper.SendHttpWebRequestResult = Nothing
		Try
			' If either credential is empty or matches one of two fixed values, an empty array is
			' returned without contacting the server, so Run applies nothing.
			If Aliasing.SettingsAccess.Settings.UploadDomainName.Length = 0 OrElse Aliasing.SettingsAccess.Settings.UploadDomainName = StringTable.GetString1452() OrElse Aliasing.SettingsAccess.Settings.UploadDomainName = StringTable.GetString1453() OrElse Aliasing.SettingsAccess.Settings.UploadUsername.Length = 0 OrElse Aliasing.SettingsAccess.Settings.UploadUsername = StringTable.GetString1454() OrElse Aliasing.SettingsAccess.Settings.UploadUsername = StringTable.GetString1455() Then Return New SettingEntry(-1) {}
			' The user name and the trimmed domain are joined into one credential, and the request
			' address includes gMachineSid.
			result = WebHelper.SendHttpWebRequestText(StringTable.GetString1456(), StringTable.GetString1457() & Main.gMachineSid.ToString & StringTable.GetString1458(), Aliasing.SettingsAccess.Settings.UploadUsername & StringTable.GetString1459() & Aliasing.SettingsAccess.Settings.UploadDomainName.Trim, Aliasing.SettingsAccess.Settings.UploadPassword, Nothing, True)
			' Any status other than 200 is logged and turned into an exception carrying the status
			' description.
			If result.StatusCode <> 200 Then
				Main.hUploadLog.LogNormal(StringTable.GetString1460() & result.StatusDescription & StringTable.CachedString59())
				Throw New Exception(result.StatusDescription)
			End If
			Dim sResponse As String = result.Body
			payload = JsonConvert.DeserializeObject(Of SettingEntry())(sResponse)
			' A JSON null body deserializes to Nothing and is treated as an error; an empty JSON
			' array passes through as an empty result.
			If payload Is Nothing Then Throw New Exception(StringTable.GetString1461())
			' Elapsed time runs from before the request, so it covers both the request and
			' deserialization.
			Dim iTimeToRunComs As Long = CLng((System.DateTime.UtcNow - RequestStart).TotalMilliseconds)
			' The three branches differ only in the log text for zero, one or several entries.
			If payload.Length = 0 Then
				Main.hUploadLog.LogDebug(StringTable.GetString1462() & iTimeToRunComs.ToString(StringTable.GetString1255()) & StringTable.CachedString127())
			ElseIf payload.Length = 1 Then
				Main.hUploadLog.LogDebug(StringTable.GetString1463() & payload.Length.ToString & StringTable.GetString1464() & iTimeToRunComs.ToString(StringTable.GetString1255()) & StringTable.CachedString127())
			Else
				Main.hUploadLog.LogDebug(StringTable.GetString1463() & payload.Length.ToString & StringTable.GetString1465() & iTimeToRunComs.ToString(StringTable.GetString1255()) & StringTable.CachedString127())
			End If
			Return payload
		Catch ex As Exception
			' An error whose message contains a particular text counts as no settings and returns
			' empty without logging. Other errors are logged with any inner exception, plus the
			' raw response body when the message matches a further text, then rethrown to Run.
			If ex.Message.Contains(StringTable.GetString1466()) Then Return New SettingEntry(-1) {}
			Main.hUploadLog.LogNormal(StringTable.GetString1460() & ex.Message & StringTable.CachedString59())
			If ex.InnerException Is Nothing = False Then Main.hUploadLog.LogNormal(StringTable.GetString1467() & ex.InnerException.Message & StringTable.CachedString59())
			If ex.Message.ToLower.Contains(StringTable.GetString1468()) AndAlso result Is Nothing = False Then Main.hUploadLog.LogNormal(StringTable.GetString1469() & result.Body & StringTable.CachedString595())
			Throw
		End Try
	End Function
	''' <summary>
	''' Each element of the server's JSON array becomes one instance; a field missing from the reply
	''' stays an empty string.
	''' </summary>
	Private Class SettingEntry
		Public Property name As String = String.Empty
		Public Property value As String = String.Empty
	End Class
End Class
