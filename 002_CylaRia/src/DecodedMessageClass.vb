''' <summary>
''' Base of every message that a decoder builds from a captured or received packet: the addresses
''' and ports of that packet. Serializable, because DeepClone copies decoded messages with a
''' BinaryFormatter.
''' </summary>
<Serializable()> Public Class DecodedMessageClass

    Public Property SourceAddress As String = String.Empty
    Public Property SourcePort As Integer = 0
    Public Property DestinationAddress As String = String.Empty
    Public Property DestinationPort As Integer = 0

    Public Overrides Function ToString() As String
        Return SourceAddress & ":" & SourcePort.ToString & " -> " & DestinationAddress & ":" & DestinationPort.ToString
    End Function

End Class
