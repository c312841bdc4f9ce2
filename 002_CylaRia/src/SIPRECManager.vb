' Starts and stops the SIPREC listeners named in the settings, and reports whether one of them
' already uses a port. Start reads three comma-separated port lists in order, UDP, then TLS, then
' TCP. It creates one listener for each valid entry and collects them all in lListeners. Stop
' shuts down each collected listener and empties the list, so Start can run again afterwards.
' IsListeningOnPort scans the same list.
Imports System.Net.Sockets
Imports System.Collections.Generic
Imports Aliasing

Public Class SIPRECManager
    ''' <summary>
    ''' Holds every listener that Start created successfully, mixing UDP, TLS and TCP types; ports
    ''' whose listener failed to start never enter it.
    ''' </summary>
    Public lListeners As List(Of SIPRECListner) = New List(Of SIPRECListner)

    Public Sub Start()
        Try
            ' Splitting "5060,,5061" yields an empty middle entry, which is skipped without
            ' logging, while a non-numeric entry such as "abc" is logged before it is skipped.
            For Each sPort In SettingsAccess.Settings.SIPRECUDPPort.Split(",")
                Dim iPort As Integer = 0
                If sPort.Length = 0 Then Continue For
                If Not Integer.TryParse(sPort, iPort) Then
                    Main.hLog.LogNormal("SIPREC UDP Port was invalid [" & sPort & "]")
                    Continue For
                End If
                ' A value outside 0-65535, or a port that cannot be opened, is logged and
                ' skipped; the remaining ports are still started.
                Try
                    Dim hListener As SIPRECListenerUDP = New SIPRECListenerUDP(CUShort(iPort))
                    lListeners.Add(hListener)
                Catch ex As Exception
                    Main.hLog.LogNormal("Could not start SIPREC UDP Listener on Port [" & iPort.ToString & "] - " & ex.Message)
                End Try
            Next

            ' TLS ports follow the same parse, skip and log rules as the UDP loop above.
            For Each sPort In SettingsAccess.Settings.SIPRECTLSPort.Split(",")
                Dim iPort As Integer = 0
                If sPort.Length = 0 Then Continue For
                If Not Integer.TryParse(sPort, iPort) Then
                    Main.hLog.LogNormal("SIPREC TLS Port was invalid [" & sPort & "]")
                    Continue For
                End If
                Try
                    Dim hListener As SIPRECListenerTCPViaTLS = New SIPRECListenerTCPViaTLS(CUShort(iPort))
                    lListeners.Add(hListener)
                Catch ex As Exception
                    Main.hLog.LogNormal("Could not start SIPREC TLS Listener on Port [" & iPort.ToString & "] - " & ex.Message)
                End Try
            Next

            For Each sPort In SettingsAccess.Settings.SIPRECTCPPort.Split(",")
                Dim iPort As Integer = 0
                If sPort.Length = 0 Then Continue For
                If Not Integer.TryParse(sPort, iPort) Then
                    Main.hLog.LogNormal("SIPREC TCP Port was invalid [" & sPort & "]")
                    Continue For
                End If
                Try
                    Dim hListener As SIPRECListenerTCP = New SIPRECListenerTCP(CUShort(iPort))
                    lListeners.Add(hListener)
                Catch ex As Exception
                    Main.hLog.LogNormal("Could not start SIPREC TCP Listener on Port [" & iPort.ToString & "] - " & ex.Message)
                End Try
            Next
        Catch ex As Exception
            Main.hLog.LogNormal("Could not Start SIPREC Manager - " & ex.Message & " - " & ex.StackTrace)
        End Try
    End Sub


    Public Sub [Stop]()
        Try
            If lListeners Is Nothing OrElse lListeners.Count = 0 Then Exit Sub
            ' Each element is cast back to its concrete listener type so that the Stop of that
            ' type is called.
            For Each hListener In lListeners
                If TypeOf hListener Is SIPRECListenerTCP Then
                    CType(hListener, SIPRECListenerTCP).Stop()
                ElseIf TypeOf hListener Is SIPRECListenerUDP Then
                    CType(hListener, SIPRECListenerUDP).Stop()
                ElseIf TypeOf hListener Is SIPRECListenerTCPViaTLS Then
                    CType(hListener, SIPRECListenerTCPViaTLS).Stop()
                End If
            Next
            ' Clearing after stopping lets a later Start fill the list again without duplicate
            ' entries for the same ports.
            lListeners.Clear()
        Catch ex As Exception
            Main.hLog.LogNormal("Could not Stop SIPREC Manager - " & ex.Message & " - " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Compares against the port of every listener in the list, whatever its protocol, so a UDP
    ''' listener on 5060 and a TCP listener on 5060 both match 5060.
    ''' </summary>
    Public Function IsListeningOnPort(iPort As Integer) As Boolean
        If lListeners Is Nothing Then Return False
        For Each hListener In lListeners
            If hListener.Port = iPort Then Return True
        Next
        Return False
    End Function
End Class
