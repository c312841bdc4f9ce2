''' <summary>
''' Help on the capture filter syntax taken by the packet filter boxes of the Network and Remote
''' Capture tabs. Opened by OptionsForm, which keeps one at a time in oHelpPacketFilterForm.
''' </summary>
Public Class HelpPacketFilterForm
    Inherits System.Windows.Forms.Form

    Public Property ParentOptionsForm As OptionsForm

    Public Sub New()
        Text = "Packet Filter Help"
        ClientSize = New Size(480, 300)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8),
            .Text = "The packet filter limits the packets that are captured. It takes the pcap filter syntax (as tcpdump); leave it empty to capture every packet." & vbCrLf & vbCrLf &
                    "Primitives: host 10.0.0.5, net 10.0.0.0/24, port 5060, portrange 10000-20000, udp, tcp, ip, vlan." & vbCrLf &
                    "Direction: src host 10.0.0.5, dst port 5060." & vbCrLf &
                    "Combine with and, or, not and parentheses." & vbCrLf & vbCrLf &
                    "Examples:" & vbCrLf &
                    "  udp" & vbCrLf &
                    "  host 10.0.0.5 and udp" & vbCrLf &
                    "  (port 5060 or portrange 10000-20000) and not host 10.0.0.9"})
    End Sub

    ''' <summary>
    ''' Clears the dialog's reference, so that its Help link opens the window again.
    ''' </summary>
    Private Sub HelpPacketFilterForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If ParentOptionsForm IsNot Nothing Then ParentOptionsForm.oHelpPacketFilterForm = Nothing
    End Sub
End Class
