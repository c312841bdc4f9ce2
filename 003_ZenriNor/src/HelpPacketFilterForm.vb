''' <summary>
''' Help on the capture filter syntax taken by the packet filter boxes of the Network and Remote
''' Capture tabs. Opened by OptionsForm, which keeps one at a time in oHelpPacketFilterForm.
''' </summary>
Public Class HelpPacketFilterForm
    Inherits HelpForm

    Public Sub New()
        MyBase.New("Packet Filter Help",
            "The packet filter limits the packets that are captured. It takes the pcap filter syntax (as tcpdump); leave it empty to capture every packet." & vbCrLf & vbCrLf &
            "Primitives: host 10.0.0.5, net 10.0.0.0/24, port 5060, portrange 10000-20000, udp, tcp, ip, vlan." & vbCrLf &
            "Direction: src host 10.0.0.5, dst port 5060." & vbCrLf &
            "Combine with and, or, not and parentheses." & vbCrLf & vbCrLf &
            "Examples:" & vbCrLf &
            "  udp" & vbCrLf &
            "  host 10.0.0.5 and udp" & vbCrLf &
            "  (port 5060 or portrange 10000-20000) and not host 10.0.0.9",
            Sub(o) o.oHelpPacketFilterForm = Nothing)
    End Sub
End Class
