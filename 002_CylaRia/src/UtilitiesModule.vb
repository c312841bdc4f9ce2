''' <summary>
''' Helpers that the service's classes share: local address, free space, XML (de)serialization, byte and
''' text formatting, CPU speed and the file-in-use check.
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
        Return (value And &HFFUS) << 8 Or (value And &HFF00US) >> 8
    End Function

    Public Function ByteArrayToString(bData() As Byte) As String
        Return ToBytesString(bData)
    End Function

    Public Function ByteArrayToAsciiString(bData() As Byte) As String
        Return PrintableText(bData, "."c)
    End Function

    ' Monthly local archives (ArchiveMonitorClass): a zip, its HTML index and its log beside it.
    Public Const ARCHIVE_FILE_EXTENSION As String = ".zip"
    Public Const ARCHIVE_METADATA_FILE_EXTENSION As String = ".html"
    Public Const ARCHIVE_LOG_FILE_EXTENSION As String = ".log"
    Public Const ARCHIVE_TEMPORARY_FILE_EXTENSION As String = ".tmp"
    Public Const ARCHIVE_TEMPORARY_METADATA_FILE_EXTENSION As String = "-missed.html"
    Public Const ARCHIVE_TEMPORARY_LOG_FILE_EXTENSION As String = "-missed.log"
    Public Const ARCHIVE_MISSED_RENAME_EXTENSION As String = "-missed.zip"
    Public Const ARCHIVE_DIRECTORY_SLASH As String = "/"

    ' Message of the exception that WebHelper throws when it gives up a request because the service stops.
    Public Const EXCEPTION_UPLOAD_IN_PROGRESS_ABORT As String = "Upload aborted, the request upload monitor is stopping."

    ''' <summary>
    ''' Clock of the first processor in GHz: Linux tells it in /proc/cpuinfo, Windows in the registry.
    ''' </summary>
    Public Function GetCPUSpeedGhz() As Decimal
        If IO.File.Exists("/proc/cpuinfo") Then
            For Each sLine As String In IO.File.ReadAllLines("/proc/cpuinfo")
                If sLine.StartsWith("cpu MHz") Then Return Decimal.Parse(sLine.Split(":"c)(1).Trim(), Globalization.CultureInfo.InvariantCulture) / 1000D
            Next
        End If
        Return CDec(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "~MHz", 0)) / 1000D
    End Function

    ''' <summary>
    ''' True while another writer still holds the file open, so that it cannot be opened exclusively.
    ''' </summary>
    Public Function FileInUse(ByVal sFilename As String) As Boolean
        Try
            Using oStream As New IO.FileStream(sFilename, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            End Using
            Return False
        Catch ex As IO.IOException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' The text with its first letter in upper case, e.g. "december 2026" gives "December 2026".
    ''' </summary>
    Public Function FirstLetterCapital(ByVal sText As String) As String
        If String.IsNullOrEmpty(sText) Then Return sText
        Return Char.ToUpper(sText(0)) & sText.Substring(1)
    End Function

End Module
