' Keeps per-handset state and two lookup indexes over the same HandsetStatus objects, one keyed by
' phone number and one by IP address. AddOrUpdate is the only method here that writes both
' indexes, and it keeps them pointing at one shared instance per phone number. A change made
' through either lookup is therefore seen through the other.
#Region "HandsetStatus"

Public Class HandsetStatus

    Public Property MACAddress As String
    Public Property IPAddress As String
    Public Property DisplayName As String
    Public Property PhoneNumber As String
    ''' <summary>
    ''' Display lines are indexed from 0, and SetDisplayLine grows the list as needed.
    ''' </summary>
    Public Property DisplayLines As List(Of String)

    Public Sub New()
        MACAddress = String.Empty
        IPAddress = String.Empty
        DisplayName = String.Empty
        PhoneNumber = String.Empty
        DisplayLines = New List(Of String)
    End Sub

    Public Sub New(ByVal sMACAddress As String, ByVal sIPAddress As String, ByVal sDisplayName As String, ByVal sPhoneNumber As String)
        MACAddress = String.Empty
        IPAddress = String.Empty
        DisplayName = String.Empty
        PhoneNumber = String.Empty
        DisplayLines = New List(Of String)
        Try
            Me.MACAddress = sMACAddress
            Me.IPAddress = sIPAddress
            Me.DisplayName = sDisplayName
            Me.PhoneNumber = sPhoneNumber
        Catch ex As Exception
            Main.hLog.LogNormal("Exception HandsetStatus.New [" & ex.Message & "] at [" & ex.StackTrace & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Pads the list with empty strings up to LineNo, then stores the text. For example, with 2
    ''' lines and LineNo 4 the loop runs for 2, 3 and 4, giving 5 lines, and index 4 gets the text.
    ''' LineNo must not be negative.
    ''' </summary>
    Public Sub SetDisplayLine(ByVal LineNo As Integer, ByVal Text As String)
        For x As Integer = DisplayLines.Count To LineNo
            DisplayLines.Add("")
        Next
        DisplayLines(LineNo) = Text
    End Sub

    ''' <summary>
    ''' Returns Nothing past the end instead of throwing, so callers can ask for lines that were
    ''' never set.
    ''' </summary>
    Public Function GetDisplayLine(ByVal LineNo As Integer) As String
        If LineNo >= DisplayLines.Count Then
            Return Nothing
        End If
        Return DisplayLines(LineNo)
    End Function

    Public Sub LogDisplayLines()
        For x As Integer = 0 To DisplayLines.Count - 1
            Main.hLog.LogNormal(x & ": " & DisplayLines(x))
        Next
        Main.hLog.LogNormal("-----------------------------")
    End Sub

End Class

Public NotInheritable Class HandsetStatusList

    ''' <summary>
    ''' Both dictionaries share the same HandsetStatus instances, and the phone number is the
    ''' primary key.
    ''' </summary>
    Public lHandsetsByPhoneNumber As Dictionary(Of String, HandsetStatus)
    Public lHandsetsByIPAddress As Dictionary(Of String, HandsetStatus)

    Public Sub New()
        lHandsetsByPhoneNumber = New Dictionary(Of String, HandsetStatus)
        lHandsetsByIPAddress = New Dictionary(Of String, HandsetStatus)
    End Sub

    Public Sub AddOrUpdate(ByVal IPAddress As String, ByVal MACAddress As String, ByVal PhoneNumber As String, ByVal DisplayName As String)
        Try
            ' Validation failures are thrown into the Catch below and only logged, so invalid
            ' input leaves both indexes unchanged.
            If String.IsNullOrEmpty(MACAddress) Then
                Throw New ArgumentException("Invalid parameter: MACAddress is empty", "MACAddress")
            End If
            If String.IsNullOrEmpty(IPAddress) Then
                Throw New ArgumentException("Invalid parameter: IPAddress is empty", "IPAddress")
            End If
            If String.IsNullOrEmpty(PhoneNumber) Then
                Throw New ArgumentException("Invalid parameter: PhoneNumber is empty", "PhoneNumber")
            End If
            Dim oStatus As HandsetStatus = Nothing
            If lHandsetsByPhoneNumber.TryGetValue(PhoneNumber, oStatus) Then
                Dim oOldByIP As HandsetStatus = Nothing
                ' The old IP entry is removed only if it still points to this handset, so an IP
                ' already taken over by another handset keeps its entry.
                If Not String.IsNullOrEmpty(oStatus.IPAddress) AndAlso lHandsetsByIPAddress.TryGetValue(oStatus.IPAddress, oOldByIP) AndAlso oOldByIP Is oStatus Then
                    lHandsetsByIPAddress.Remove(oStatus.IPAddress)
                End If
                oStatus.MACAddress = MACAddress
                oStatus.IPAddress = IPAddress
                oStatus.PhoneNumber = PhoneNumber
                ' An empty DisplayName keeps the previous name.
                If Not String.IsNullOrEmpty(DisplayName) Then
                    oStatus.DisplayName = DisplayName
                End If
            Else
                oStatus = New HandsetStatus
                oStatus.MACAddress = MACAddress
                oStatus.IPAddress = IPAddress
                oStatus.PhoneNumber = PhoneNumber
                oStatus.DisplayName = DisplayName
                lHandsetsByPhoneNumber.Add(PhoneNumber, oStatus)
            End If
            ' Any handset already at this IP loses its IP entry but stays in the phone index with
            ' its old IPAddress. For example, if A holds IP1 and B then reports IP1, IP1 points to
            ' B while A is still found by its number.
            lHandsetsByIPAddress.Remove(IPAddress)
            lHandsetsByIPAddress.Add(IPAddress, oStatus)
        Catch ex As Exception
            Main.hLog.LogNormal("Exception HandsetStatusList.AddOrUpdate [" & ex.Message & "] at [" & ex.StackTrace & "]")
        End Try
    End Sub

    Public Function GetHandsetStatusByPhoneNumber(ByVal PhoneNumber As String) As HandsetStatus
        Dim oStatus As HandsetStatus = Nothing
        ' A Nothing key throws ArgumentNullException from the dictionary, and an unknown key
        ' returns Nothing.
        If Not lHandsetsByPhoneNumber.TryGetValue(PhoneNumber, oStatus) Then
            Return Nothing
        End If
        Return oStatus
    End Function

    Public Function GetHandsetStatusByIPAddress(ByVal IPAddress As String) As HandsetStatus
        Dim oStatus As HandsetStatus = Nothing
        If Not lHandsetsByIPAddress.TryGetValue(IPAddress, oStatus) Then
            Return Nothing
        End If
        Return oStatus
    End Function

End Class

#End Region
