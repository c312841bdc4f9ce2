' Manages the remote capture grid, backed by lRemoteCaptureList: column 0 edits the selected entry
' in a RemoteServer dialog, column 1 deletes it, and selection is cleared afterwards.
Imports System.ComponentModel
Imports System.Xml.Serialization

Partial Public Class OptionsForm
    Inherits System.Windows.Forms.Form

#Region "variables"

#End Region

#Region "functions"


    Private Sub gridRemoteConnections_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridRemoteConnections.CellContentClick
        If e.ColumnIndex = 0 Then
            If gridRemoteConnections.SelectedRows.Count > 0 Then
                ' The selected row's index is used directly as the list index, so grid rows must
                ' stay in list order.
                Dim r = lRemoteCaptureList(gridRemoteConnections.SelectedRows(0).Index)
                Dim remoteDialog As New RemoteServer(r)

                If remoteDialog.ShowDialog() = DialogResult.OK Then
                    ' Only an OK result replaces the entry; cancelling leaves the list unchanged.
                    lRemoteCaptureList(gridRemoteConnections.SelectedRows(0).Index) = remoteDialog.remoteCapture

                    gridRemoteConnections.ClearSelection()
                End If
            End If
        ElseIf e.ColumnIndex = 1 Then  'delete
            If lRemoteCaptureList.Count > 0 AndAlso gridRemoteConnections.SelectedRows.Count > 0 Then
                Dim r = lRemoteCaptureList(gridRemoteConnections.SelectedRows(0).Index)
                lRemoteCaptureList.Remove(r)
                gridRemoteConnections.ClearSelection()
            End If
        End If
    End Sub

    Private Sub gridRemoteConnections_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles gridRemoteConnections.DataBindingComplete
        ' Starts with no row selected, so edit and delete act only after the user picks a row.
        gridRemoteConnections.ClearSelection()
    End Sub

#End Region

    Private Sub IsAdvancedHandler_CheckedChanged(sender As Object, e As EventArgs) Handles rbIsAdvancedHandler.CheckedChanged
        ' Both checking and unchecking the radio button enable Apply.
        btnApply.Enabled = True
    End Sub


End Class
