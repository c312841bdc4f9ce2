' Closes whichever help windows this options form still references when it closes, and clears each
' reference so no closed window is reused.
Imports System.ComponentModel

Partial Public Class OptionsForm
    Inherits System.Windows.Forms.Form

    Public Property oHelpPacketFilterForm As HelpPacketFilterForm
    Public Property oHelpNumberFormatForm As HelpNumberFormatForm

    Private Sub OptionsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If oHelpPacketFilterForm IsNot Nothing Then
                oHelpPacketFilterForm.Close()
                ' Clearing the reference lets a later null check treat this help window as not
                ' open.
                oHelpPacketFilterForm = Nothing
            End If

            If oHelpNumberFormatForm IsNot Nothing Then
                oHelpNumberFormatForm.Close()
                oHelpNumberFormatForm = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
