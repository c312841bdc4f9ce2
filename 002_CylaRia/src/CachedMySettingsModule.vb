' Reads application settings through My.Settings and keeps each value in a module-level field
' beside the UTC time it was last read, so callers within a short window get the stored copy
' instead of going back to the settings store. All getters follow one pattern: if the stored
' timestamp lies between five seconds ago (thirty for the list-valued settings) and now, the
' cached value is returned; otherwise the setting is reread, the timestamp reset and the new value
' returned. Failures are logged through Main.hLog and turned into a default result instead of
' being rethrown. The number-replacement pairs and the three port lists are built from raw
' settings on each refresh, so that parsing runs only when the window has expired.
Imports App.Text

Public Module CachedMySettingsModule

    ''' <summary>
    ''' Nothing gives False here, and the LastCheck field starts at Date.MinValue, far outside the
    ''' window, so the first call always reads My.Settings.
    ''' </summary>
    Private myCached_WritePCAPOther As Boolean = Nothing
    Private myCached_WritePCAPOtherLastCheck As Date

    Public Function GetWritePCAPOther() As Boolean
        Try
            ' Both bounds matter: a value stored at time t is returned at t+4 s and reread at t+6
            ' s. The upper bound treats a timestamp lying in the future, as after the system clock
            ' moves backward, as stale, forcing a reread instead of serving the old value until
            ' the clock catches up.
            If myCached_WritePCAPOtherLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_WritePCAPOtherLastCheck <= Date.UtcNow Then
                Return myCached_WritePCAPOther
            End If
            ' The value is stored before the timestamp, so if reading the setting throws, the old
            ' timestamp stays expired and the next call retries.
            myCached_WritePCAPOther = My.Settings.WritePcapOther
            myCached_WritePCAPOtherLastCheck = Date.UtcNow
            Return myCached_WritePCAPOther
        Catch ex As Exception
            ' The log line joins a per-getter prefix, the exception message and the stack trace;
            ' the caller then gets False, the same as an unset flag.
            Main.hLog.LogNormal(StringTable.CachedString3262() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False
        End Try
    End Function

    Private myCached_WritePCAPVoIP As Boolean = Nothing
    Private myCached_WritePCAPVoIPLastCheck As Date

    ''' <summary>
    ''' Same five-second pattern as GetWritePCAPOther, applied to the WritePcapVoIP setting.
    ''' </summary>
    Public Function GetWritePCAPVoIP() As Boolean
        Try
            If myCached_WritePCAPVoIPLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_WritePCAPVoIPLastCheck <= Date.UtcNow Then
                Return myCached_WritePCAPVoIP
            End If
            myCached_WritePCAPVoIP = My.Settings.WritePcapVoIP
            myCached_WritePCAPVoIPLastCheck = Date.UtcNow
            Return myCached_WritePCAPVoIP
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3263() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False
        End Try
    End Function

    Private myCached_LANRawRTP As Boolean = Nothing
    Private myCached_LANRawRTPLastCheck As Date

    ''' <summary>
    ''' Same five-second pattern, for LANRawRTP; a failed read returns False.
    ''' </summary>
    Public Function GetLANRawRTP() As Boolean
        Try
            If myCached_LANRawRTPLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_LANRawRTPLastCheck <= Date.UtcNow Then
                Return myCached_LANRawRTP
            End If
            myCached_LANRawRTP = My.Settings.LANRawRTP
            myCached_LANRawRTPLastCheck = Date.UtcNow
            Return myCached_LANRawRTP
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3264() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts as String.Empty, but the error path returns Nothing, so callers can see either an
    ''' empty string or Nothing when no usable path was read.
    ''' </summary>
    Private myCached_ArchiveLocalPath As String = String.Empty
    Private myCached_ArchiveLocalPathLastCheck As Date

    Public Function GetArchiveLocalPath() As String
        Try
            If myCached_ArchiveLocalPathLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_ArchiveLocalPathLastCheck <= Date.UtcNow Then
                Return myCached_ArchiveLocalPath
            End If
            myCached_ArchiveLocalPath = My.Settings.ArchiveLocalPath
            myCached_ArchiveLocalPathLastCheck = Date.UtcNow
            Return myCached_ArchiveLocalPath
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3265() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nothing in a Long field is 0.
    ''' </summary>
    Private myCached_ArchiveMaxSizeBytes As Long = Nothing
    Private myCached_ArchiveMaxSizeBytesLastCheck As Date

    Public Function GetArchiveMaxSizeBytes() As Long
        Try
            If myCached_ArchiveMaxSizeBytesLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_ArchiveMaxSizeBytesLastCheck <= Date.UtcNow Then
                Return myCached_ArchiveMaxSizeBytes
            End If
            myCached_ArchiveMaxSizeBytes = My.Settings.ArchiveMaxSizeBytes
            myCached_ArchiveMaxSizeBytesLastCheck = Date.UtcNow
            Return myCached_ArchiveMaxSizeBytes
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3266() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            ' Return Nothing in a Long function yields 0, so a failed read looks the same to the
            ' caller as a configured size of zero.
            Return Nothing
        End Try
    End Function


    Private myCached_ConcurrentUploadThreads As Integer = Nothing
    Private myCached_ConcurrentUploadThreadsLastCheck As Date

    Public Function GetConcurrentUploadThreads() As Integer
        Try
            If myCached_ConcurrentUploadThreadsLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_ConcurrentUploadThreadsLastCheck <= Date.UtcNow Then
                Return myCached_ConcurrentUploadThreads
            End If
            myCached_ConcurrentUploadThreads = My.Settings.ConcurrentUploadThreads
            myCached_ConcurrentUploadThreadsLastCheck = Date.UtcNow
            Return myCached_ConcurrentUploadThreads
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3267() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            ' As with the Long getter, Nothing here returns 0 for the Integer result.
            Return Nothing
        End Try
    End Function

    Private myCached_KeypadRecordDefaultEnabled As Boolean = Nothing
    Private myCached_KeypadRecordDefaultEnabledLastCheck As Date

    ''' <summary>
    ''' Same five-second pattern, for KeypadRecordDefaultEnabled.
    ''' </summary>
    Public Function GetKeypadRecordDefaultEnabled() As Boolean
        Try
            If myCached_KeypadRecordDefaultEnabledLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_KeypadRecordDefaultEnabledLastCheck <= Date.UtcNow Then
                Return myCached_KeypadRecordDefaultEnabled
            End If
            myCached_KeypadRecordDefaultEnabled = My.Settings.KeypadRecordDefaultEnabled
            myCached_KeypadRecordDefaultEnabledLastCheck = Date.UtcNow
            Return myCached_KeypadRecordDefaultEnabled
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3268() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False
        End Try
    End Function

    Private myCached_KeypadRecordPauseButton As String = String.Empty
    Private myCached_KeypadRecordPauseButtonLastCheck As Date

    Public Function GetKeypadRecordPauseButton() As String
        Try
            If myCached_KeypadRecordPauseButtonLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_KeypadRecordPauseButtonLastCheck <= Date.UtcNow Then
                Return myCached_KeypadRecordPauseButton
            End If
            myCached_KeypadRecordPauseButton = My.Settings.KeypadRecordPauseButton
            myCached_KeypadRecordPauseButtonLastCheck = Date.UtcNow
            Return myCached_KeypadRecordPauseButton
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3269() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            ' On failure the caller gets Nothing rather than the empty string the field starts
            ' with.
            Return Nothing
        End Try
    End Function

    Private myCached_KeypadRecordStartResumeButton As String = String.Empty
    Private myCached_KeypadRecordStartResumeButtonLastCheck As Date

    ''' <summary>
    ''' Same pattern as GetKeypadRecordPauseButton, with the same Nothing result on failure.
    ''' </summary>
    Public Function GetKeypadRecordStartResumeButton() As String
        Try
            If myCached_KeypadRecordStartResumeButtonLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_KeypadRecordStartResumeButtonLastCheck <= Date.UtcNow Then
                Return myCached_KeypadRecordStartResumeButton
            End If
            myCached_KeypadRecordStartResumeButton = My.Settings.KeypadRecordStartResumeButton
            myCached_KeypadRecordStartResumeButtonLastCheck = Date.UtcNow
            Return myCached_KeypadRecordStartResumeButton
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3270() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        End Try
    End Function

    Private myCached_KeypadRecordOverlayToneOnPause As Boolean = Nothing
    Private myCached_KeypadRecordOverlayToneOnPauseLastCheck As Date

    ''' <summary>
    ''' Same five-second pattern; a failed read returns False.
    ''' </summary>
    Public Function GetKeypadRecordOverlayToneOnPause() As Boolean
        Try
            If myCached_KeypadRecordOverlayToneOnPauseLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_KeypadRecordOverlayToneOnPauseLastCheck <= Date.UtcNow Then
                Return myCached_KeypadRecordOverlayToneOnPause
            End If
            myCached_KeypadRecordOverlayToneOnPause = My.Settings.KeypadRecordOverlayToneOnPause
            myCached_KeypadRecordOverlayToneOnPauseLastCheck = Date.UtcNow
            Return myCached_KeypadRecordOverlayToneOnPause
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3271() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False
        End Try
    End Function

    Private myCached_WritePcapVoIPIndividual As Boolean = Nothing
    Private myCached_WritePcapVoIPIndividualLastCheck As Date

    ''' <summary>
    ''' Same five-second pattern, for WritePcapVoIPIndividual.
    ''' </summary>
    Public Function GetWritePcapVoIPIndividual() As Boolean
        Try
            If myCached_WritePcapVoIPIndividualLastCheck >= Date.UtcNow.AddSeconds(-5) AndAlso myCached_WritePcapVoIPIndividualLastCheck <= Date.UtcNow Then
                Return myCached_WritePcapVoIPIndividual
            End If
            myCached_WritePcapVoIPIndividual = My.Settings.WritePcapVoIPIndividual
            myCached_WritePcapVoIPIndividualLastCheck = Date.UtcNow
            Return myCached_WritePcapVoIPIndividual
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3272() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts as an empty array, which is never served before the first refresh because the
    ''' timestamp starts expired.
    ''' </summary>
    Private myCached_NumberReplaceRegExCache() As KeyValuePair(Of String, String) = (New List(Of KeyValuePair(Of String, String))).ToArray()
    Private myCached_NumberReplaceRegExCacheLastCheck As Date

    Public Function GetNumberReplaceRegEx() As KeyValuePair(Of String, String)()
        Try
            ' Thirty-second window instead of five, since each refresh rebuilds the whole pair
            ' array from two setting collections.
            If myCached_NumberReplaceRegExCacheLastCheck >= Date.UtcNow.AddSeconds(-30) AndAlso myCached_NumberReplaceRegExCacheLastCheck <= Date.UtcNow Then
                Return myCached_NumberReplaceRegExCache
            End If
            Dim aList As New List(Of KeyValuePair(Of String, String))
            ' Both collections must exist; if either is Nothing the loop is skipped and the result
            ' is an empty array, not Nothing.
            If My.Settings.NumberReplaceRegExMatch IsNot Nothing AndAlso My.Settings.NumberReplaceRegExReplace IsNot Nothing Then
                For I As Integer = 0 To My.Settings.NumberReplaceRegExMatch.Count - 1
                    ' Pairs are matched by index and only up to the shorter list: with 3 match
                    ' entries and 2 replace entries, 2 pairs are built and the third match is
                    ' dropped. Replace entries beyond the match count are never reached by the
                    ' loop bound.
                    If I < My.Settings.NumberReplaceRegExReplace.Count Then
                        aList.Add(New KeyValuePair(Of String, String)(My.Settings.NumberReplaceRegExMatch.Item(I), My.Settings.NumberReplaceRegExReplace.Item(I)))
                    End If
                Next
            End If
            ' A new array replaces the cached one, so a caller still holding the previous array
            ' keeps its old contents.
            myCached_NumberReplaceRegExCache = aList.ToArray()
            myCached_NumberReplaceRegExCacheLastCheck = Date.UtcNow
            Return myCached_NumberReplaceRegExCache
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3273() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
        ' Reached only after an exception, so callers get Nothing here but an empty array when the
        ' settings are merely unset.
        Return Nothing
    End Function

    ''' <summary>
    ''' Parsed port list for the SIPRECTCPPort setting, refreshed at most every thirty seconds.
    ''' </summary>
    Private myCached_SIPRECTCPPortCache() As Integer = New Integer() {}
    Private myCached_SIPRECTCPPortCacheLastCheck As Date

    Public Function GetSIPRECTCPPort() As Integer()
        Try
            If myCached_SIPRECTCPPortCacheLastCheck >= Date.UtcNow.AddSeconds(-30) AndAlso myCached_SIPRECTCPPortCacheLastCheck <= Date.UtcNow Then
                Return myCached_SIPRECTCPPortCache
            End If
            Dim aList As New List(Of Integer)
            ' The setting is a comma-separated string: "5060,,abc,5061" splits into "5060", "",
            ' "abc", "5061" and yields {5060, 5061}. If the setting itself is Nothing, Split
            ' throws, which is logged and turns into a Nothing result.
            For Each entry As String In My.Settings.SIPRECTCPPort.Split(","c)
                Dim aInt As Integer = 0
                ' Empty pieces from doubled or trailing commas are skipped before parsing.
                If entry.Length = 0 Then Continue For
                ' Integer.TryParse with its default style accepts leading and trailing spaces, so
                ' " 5061" parses; entries that do not parse are dropped without logging.
                ' Duplicates stay in their original order.
                If Integer.TryParse(entry, aInt) = True Then
                    aList.Add(aInt)
                End If
            Next
            myCached_SIPRECTCPPortCache = aList.ToArray()
            myCached_SIPRECTCPPortCacheLastCheck = Date.UtcNow
            Return myCached_SIPRECTCPPortCache
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3274() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
        ' Reached only after an exception; a setting with no valid entries instead returns an
        ' empty array.
        Return Nothing
    End Function

    Private myCached_SIPRECUDPPortCache() As Integer = New Integer() {}
    Private myCached_SIPRECUDPPortCacheLastCheck As Date

    ''' <summary>
    ''' Same parsing as GetSIPRECTCPPort, applied to the SIPRECUDPPort setting with its own cache
    ''' and timestamp.
    ''' </summary>
    Public Function GetSIPRECUDPPort() As Integer()
        Try
            If myCached_SIPRECUDPPortCacheLastCheck >= Date.UtcNow.AddSeconds(-30) AndAlso myCached_SIPRECUDPPortCacheLastCheck <= Date.UtcNow Then
                Return myCached_SIPRECUDPPortCache
            End If
            Dim aList As New List(Of Integer)
            For Each entry As String In My.Settings.SIPRECUDPPort.Split(","c)
                Dim aInt As Integer = 0
                If entry.Length = 0 Then Continue For
                If Integer.TryParse(entry, aInt) = True Then
                    aList.Add(aInt)
                End If
            Next
            myCached_SIPRECUDPPortCache = aList.ToArray()
            myCached_SIPRECUDPPortCacheLastCheck = Date.UtcNow
            Return myCached_SIPRECUDPPortCache
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3275() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
        ' Nothing only on exception; no valid entries gives an empty array.
        Return Nothing
    End Function

    Private myCached_SIPRECTLSPortCache() As Integer = New Integer() {}
    Private myCached_SIPRECTLSPortCacheLastCheck As Date

    ''' <summary>
    ''' Same parsing as GetSIPRECTCPPort, applied to the SIPRECTLSPort setting with its own cache
    ''' and timestamp.
    ''' </summary>
    Public Function GetSIPRECTLSPort() As Integer()
        Try
            If myCached_SIPRECTLSPortCacheLastCheck >= Date.UtcNow.AddSeconds(-30) AndAlso myCached_SIPRECTLSPortCacheLastCheck <= Date.UtcNow Then
                Return myCached_SIPRECTLSPortCache
            End If
            Dim aList As New List(Of Integer)
            For Each entry As String In My.Settings.SIPRECTLSPort.Split(","c)
                Dim aInt As Integer = 0
                If entry.Length = 0 Then Continue For
                If Integer.TryParse(entry, aInt) = True Then
                    aList.Add(aInt)
                End If
            Next
            myCached_SIPRECTLSPortCache = aList.ToArray()
            myCached_SIPRECTLSPortCacheLastCheck = Date.UtcNow
            Return myCached_SIPRECTLSPortCache
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.CachedString3276() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
        ' Nothing only on exception, as in the other port getters.
        Return Nothing
    End Function
End Module
