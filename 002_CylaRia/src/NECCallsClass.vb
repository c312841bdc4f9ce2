' Keeps the latest NECCallDetail for each IP string and drops an entry once it is more than 60
' seconds past its StoredDateTimeUTC, checked only when that entry is looked up.
Imports System.Text
Imports App.Text

Public Class NECCallDetail
    Public Property OtherPartyName As String = Nothing
    Public Property OtherPartyNumber As String = Nothing
    ''' <summary>
    ''' Defaults to the moment the detail is built, which starts the 60-second lifetime GetDetail
    ''' checks. AddOrUpdate does not reset it.
    ''' </summary>
    Public Property StoredDateTimeUTC As DateTime = DateTime.UtcNow
    Public Property SpeedDial As Boolean = False

    ''' <summary>
    ''' Each present value follows its own label. With both values null the result is an empty
    ''' string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Message As New StringBuilder
        If OtherPartyName IsNot Nothing Then
            Message.Append(StringTable.LazyString1572() & OtherPartyName)
        End If
        If OtherPartyNumber IsNot Nothing Then
            Message.Append(StringTable.LazyString1573() & OtherPartyNumber)
        End If
        Return Message.ToString
    End Function

End Class

Public Class NECCallsClass
    Private Calls As New Dictionary(Of String, NECCallDetail)

    Public Sub AddOrUpdate(ip As String, detail As NECCallDetail)
        ' A later detail for the same IP replaces the earlier one.
        Calls(ip) = detail
    End Sub

    Public Function GetDetail(ip As String) As NECCallDetail
        Dim detail As NECCallDetail = Nothing
        If Calls.TryGetValue(ip, detail) Then
            ' For example, a detail stored 61 seconds ago is removed here and Nothing is returned,
            ' as if it had never been added.
            If (DateTime.UtcNow - detail.StoredDateTimeUTC).TotalSeconds > 60 Then
                Calls.Remove(ip)
                Return Nothing
            End If
            Return detail
        End If
        Return Nothing
    End Function

    Public Sub Remove(ip As String)
        If Calls.ContainsKey(ip) Then
            Calls.Remove(ip)
        End If
    End Sub
End Class
