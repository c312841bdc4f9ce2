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

    ''' <summary>
    ''' True for a character a display can show: anything but a control character.
    ''' </summary>
    Public Function IsPrintable(c As Char) As Boolean
        Return Not Char.IsControl(c)
    End Function

    ''' <summary>
    ''' The bytes as two-digit hex numbers separated by spaces, e.g. "1B 5B 48".
    ''' </summary>
    Public Function ToBytesString(bData() As Byte) As String
        If bData Is Nothing Then Return String.Empty
        Return String.Join(" ", bData.Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>
    ''' The bytes as characters, each one that is not printable replaced by cReplacement.
    ''' </summary>
    Public Function PrintableText(bData() As Byte, cReplacement As Char) As String
        If bData Is Nothing Then Return String.Empty
        Return New String(bData.Select(Function(b) If(IsPrintable(ChrW(b)), ChrW(b), cReplacement)).ToArray())
    End Function

    ''' <summary>
    ''' True when bData begins with every byte of bPrefix.
    ''' </summary>
    Public Function StartsWith(bData() As Byte, bPrefix() As Byte) As Boolean
        If bData Is Nothing OrElse bPrefix Is Nothing OrElse bData.Length < bPrefix.Length Then Return False
        For i = 0 To bPrefix.Length - 1
            If bData(i) <> bPrefix(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' True for a non-empty string of the digits 0 to 9 only.
    ''' </summary>
    Public Function IsAllDigits(sText As String) As Boolean
        Return Not String.IsNullOrEmpty(sText) AndAlso sText.All(Function(c) c >= "0"c AndAlso c <= "9"c)
    End Function

    ''' <summary>
    ''' Swaps the byte order, turning a value read in machine order from network order data into
    ''' its network value.
    ''' </summary>
    Public Function ReverseBytes(value As UInt32) As UInt32
        Return (value And &HFFUI) << 24 Or (value And &HFF00UI) << 8 Or (value And &HFF0000UI) >> 8 Or (value And &HFF000000UI) >> 24
    End Function

    Public Function ReverseBytes(value As UInt16) As UInt16
        Return CUShort((value And &HFFUS) << 8 Or (value And &HFF00US) >> 8)
    End Function

    Public Function ByteArrayToString(bData() As Byte) As String
        Return ToBytesString(bData)
    End Function

    Public Function ByteArrayToAsciiString(bData() As Byte) As String
        Return PrintableText(bData, "."c)
    End Function

End Module
