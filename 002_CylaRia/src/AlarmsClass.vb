''' <summary>
''' Keeps a named, in-memory list of alarms that other code raises with Set, removes with Clear and
''' reads back with GetHighestPriorityActive. Names match without regard to case, so each name maps
''' to at most one entry, and a repeated Set updates that entry in place. Every method locks the
''' shared list before touching it, and any exception is logged with its stack trace and then
''' rethrown. AcknowledgeAlarm hides an alarm for its own acknowledge duration, and
''' GetHighestPriorityActive skips alarms whose hide time has not yet passed.
''' </summary>
Public Class AlarmsClass

    Public Class AlarmItemClass
        Public Property DateTimeCreatedUTC As Date = Date.MinValue
        Public Property DateTimeSuspendedUntilUTC As Date? = Nothing

        Public Property Priority As Integer = 0
        Public Property Name As String = String.Empty
        Public Property Description As String = Nothing
        Public Property ClickActionURL As String = String.Empty
        Public Property ClickActionAcknowledgeDuration As TimeSpan? = Nothing
    End Class

    ''' <summary>
    ''' Every method takes a SyncLock on this list itself, so calls from different threads run one
    ''' at a time.
    ''' </summary>
    Private gAlarms As New List(Of AlarmItemClass)

    Public Sub Clear()
        Try
            SyncLock gAlarms
                gAlarms.Clear()
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString132() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub Clear(sName As String)
        Try
            SyncLock gAlarms
                For Each A In gAlarms
                    ' Returning straight after Remove stops the For Each before it advances over
                    ' the changed list, which List would reject with an exception. Only the first
                    ' matching name is removed, and a name not found leaves the list unchanged.
                    If A.Name.ToLower = sName.ToLower Then
                        gAlarms.Remove(A)
                        Return
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString132() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub [Set](sName As String, sDescription As String)
        Try
            ' The two-argument form gives priority 1, which sorts first in
            ' GetHighestPriorityActive, and an empty click URL.
            [Set](sName, sDescription, 1, String.Empty)
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString133() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub [Set](sName As String, sDescription As String, iPriority As Integer)
        Try
            [Set](sName, sDescription, iPriority, String.Empty)
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString133() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub [Set](sName As String, sDescription As String, iPriority As Integer, ClickActionURL As String)
        Try
            SyncLock gAlarms
                ' Take 1 limits the result to one entry, so SingleOrDefault yields that entry or
                ' Nothing without failing on duplicates.
                Dim A = (From Alarm In gAlarms Where Alarm.Name.ToLower = sName.ToLower Take 1).SingleOrDefault
                ' An existing alarm keeps its DateTimeSuspendedUntilUTC and acknowledge duration,
                ' so setting an acknowledged alarm again refreshes its text and time but does not
                ' bring it back before the suspension ends.
                If A IsNot Nothing Then
                    A.DateTimeCreatedUTC = Date.UtcNow
                    A.Description = sDescription
                    A.Priority = iPriority
                    A.ClickActionURL = ClickActionURL
                Else
                    Dim AC As New AlarmItemClass
                    AC.Name = sName
                    AC.DateTimeCreatedUTC = Date.UtcNow
                    AC.Description = sDescription
                    AC.Priority = iPriority
                    AC.ClickActionURL = ClickActionURL
                    AC.DateTimeSuspendedUntilUTC = Nothing
                    gAlarms.Add(AC)
                End If
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString133() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub [Set](sName As String, sDescription As String, iPriority As Integer, ClickActionAcknowledgeDuration As TimeSpan)
        Try
            SyncLock gAlarms
                Dim A = (From Alarm In gAlarms Where Alarm.Name.ToLower = sName.ToLower Take 1).SingleOrDefault
                ' As in the URL overload, an existing entry keeps its click URL and suspension
                ' time. Only the duration is replaced, and the new value takes effect on the next
                ' acknowledgement.
                If A IsNot Nothing Then
                    A.DateTimeCreatedUTC = Date.UtcNow
                    A.Description = sDescription
                    A.Priority = iPriority
                    A.ClickActionAcknowledgeDuration = ClickActionAcknowledgeDuration
                Else
                    Dim AC As New AlarmItemClass
                    AC.Name = sName
                    AC.DateTimeCreatedUTC = Date.UtcNow
                    AC.Description = sDescription
                    AC.Priority = iPriority
                    AC.ClickActionAcknowledgeDuration = ClickActionAcknowledgeDuration
                    AC.DateTimeSuspendedUntilUTC = Nothing
                    gAlarms.Add(AC)
                End If
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString133() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Function GetHighestPriorityActive() As AlarmItemClass
        Try
            SyncLock gAlarms
                ' Lower Priority numbers win, and equal priorities fall back to Name order. With
                ' active alarms "B" at 2, "A" at 2 and "Z" at 1, "Z" is returned; without "Z", "A"
                ' would be. An alarm whose suspension time has passed counts as active again.
                ' Nothing is returned when no alarm is active, and the returned entry is the
                ' stored object itself.
                Return (From Alarm In gAlarms Where (Alarm.DateTimeSuspendedUntilUTC Is Nothing OrElse Alarm.DateTimeSuspendedUntilUTC < Date.UtcNow) Order By Alarm.Priority Ascending, Alarm.Name Ascending Take 1).SingleOrDefault
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString134() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Function

    Public Sub AcknowledgeAlarm(sName As String)
        Try
            SyncLock gAlarms
                ' This picks the named alarm when it is active. With a
                ' three-day duration, it stays hidden for three days from the moment of
                ' acknowledgement.
                Dim A = (From Alarm In gAlarms Where Alarm.Name.ToLower = sName.ToLower AndAlso (Not Alarm.DateTimeSuspendedUntilUTC.HasValue OrElse Alarm.DateTimeSuspendedUntilUTC.Value < Date.UtcNow) Order By Alarm.Priority Ascending, Alarm.Name Ascending Take 1).SingleOrDefault
                If A IsNot Nothing Then
                    ' Alarms set without a duration are never suspended here. An alarm that is
                    ' already suspended is not matched above, so a second acknowledgement does not
                    ' push the time further out.
                    If A.ClickActionAcknowledgeDuration.HasValue Then
                        A.DateTimeSuspendedUntilUTC = Date.UtcNow.Add(A.ClickActionAcknowledgeDuration.Value)
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString135() + ex.Message + App.Text.StringTable.CachedString58() + ex.StackTrace + App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub


End Class
