''' <summary>
''' Helpers that the service's classes call and no file of the first commit holds.
''' </summary>
Public Module UtilitiesModule

    ''' <summary>
    ''' The first IPv4 address of a network interface that is up and is not loopback; empty when there is none.
    ''' </summary>
    Public Function GetLocalMachineIPAddress() As String
        For Each oInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If oInterface.OperationalStatus <> System.Net.NetworkInformation.OperationalStatus.Up OrElse oInterface.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Loopback Then Continue For
            For Each oAddress In oInterface.GetIPProperties().UnicastAddresses
                If oAddress.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso Not System.Net.IPAddress.IsLoopback(oAddress.Address) Then Return oAddress.Address.ToString
            Next
        Next
        Return String.Empty
    End Function

    Public Function GetAvailableFreeSpaceMB(sRoot As String) As Int64
        Return New System.IO.DriveInfo(sRoot).AvailableFreeSpace \ (1024 * 1024)
    End Function

    Public Function SerializeObjectToXML(oObject As Object) As String
        Using oWriter As New System.IO.StringWriter
            Dim oSerializer As New System.Xml.Serialization.XmlSerializer(oObject.GetType)
            oSerializer.Serialize(oWriter, oObject)
            Return oWriter.ToString
        End Using
    End Function

    Public Function DeSerializeObjectFromXML(sXML As String, oType As Type) As Object
        Using oReader As New System.IO.StringReader(sXML)
            Return New System.Xml.Serialization.XmlSerializer(oType).Deserialize(oReader)
        End Using
    End Function

    ''' <summary>
    ''' For example "2 days 3 hours 5 minutes 0 seconds"; larger units that are zero are left out, a negative span starts with "-".
    ''' </summary>
    Public Function TimeSpanToFormattedSummayDescription(oSpan As TimeSpan) As String
        Dim sSign As String = If(oSpan < TimeSpan.Zero, "-", String.Empty)
        oSpan = oSpan.Duration
        Dim sText As String = oSpan.Seconds.ToString & " seconds"
        If oSpan.TotalMinutes >= 1 Then sText = oSpan.Minutes.ToString & " minutes " & sText
        If oSpan.TotalHours >= 1 Then sText = oSpan.Hours.ToString & " hours " & sText
        If oSpan.TotalDays >= 1 Then sText = oSpan.Days.ToString & " days " & sText
        Return sSign & sText
    End Function

End Module
