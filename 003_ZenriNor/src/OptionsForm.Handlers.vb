' Handles the options dialog's events. OK and Apply both call Save, with OK then closing the form,
' while Cancel closes without calling Save. Almost every edit handler sets btnApply.Enabled to
' True, so the Apply button works as the form's unsaved-changes signal. WinForms raises
' TextChanged and CheckedChanged for values assigned in code as well as for typing, so loading
' values or swapping placeholder text also enables it. Some handlers keep dependent controls in
' step, such as clearing a port box when its No radio is chosen, and the tab strip and the
' separator lines on each tab page are drawn in code.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports ServiceTrayInterface
Partial Public Class OptionsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Save runs before Close, so the edits are handed to Save while the controls still exist;
    ''' closing first would dispose them.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        Save()
        Close()
    End Sub

    ''' <summary>
    ''' Apply saves but leaves the dialog open, so the user can keep editing after the current
    ''' values are handed to Save.
    ''' </summary>
    Private Sub btnApply_Click(sender As Object, e As System.EventArgs) Handles btnApply.Click
        Save()
    End Sub

    ''' <summary>
    ''' Closes without calling Save, so any edits made since the last Apply or OK are not passed to
    ''' Save by this form.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Opens the logging folder in Explorer. The folder comes from the tray side through a remoting
    ''' proxy; if that reports no path, a Log folder beside the running program is used instead. If
    ''' the proxy call, the folder lookup or the process launch throws, the outer Try absorbs it and
    ''' nothing opens.
    ''' </summary>
    Private Sub btnLogOpen_Click(sender As System.Object, e As System.EventArgs) Handles btnLogOpen.Click
        Dim oExplorer As New Process
        Dim sFolderPath As String = String.Empty

        Try
            ' Activator.GetObject only builds a .NET Remoting proxy for the IPC URL; no call
            ' crosses the channel until LoggingPath is read below, so a missing endpoint fails
            ' there and lands in the outer Catch.
            Dim oSystemTray = DirectCast(Activator.GetObject(GetType(TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj"), TrayInterface)

            ' An empty LoggingPath means the default location. For example, if the entry
            ' assembly's first module is C:\App\Recorder.exe, GetDirectoryName gives C:\App and
            ' the folder becomes C:\App\Log.
            If oSystemTray.LoggingPath.Length = 0 Then
                sFolderPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().GetModules()(0).FullyQualifiedName) & "\Log"
            Else
                sFolderPath = oSystemTray.LoggingPath
            End If

            If System.IO.Directory.Exists(sFolderPath) = False Then 'possibly upgraded from version < 1 .. if so, we need to create the dir which version 1 automatically creates
                Try
                    ' Creating the folder first lets Explorer open an empty folder instead of
                    ' failing on a path that does not exist. A failure here is absorbed by the
                    ' inner Try, and the launch below still runs.
                    System.IO.Directory.CreateDirectory(sFolderPath)
                Catch ex As Exception

                End Try
            End If

            With oExplorer.StartInfo
                .FileName = "explorer"
                ' Chr(34) is the double quote, so a path such as C:\Program Files\App\Log reaches
                ' Explorer as one argument instead of being split at the space.
                .Arguments = Chr(34) & sFolderPath & Chr(34)
                .WindowStyle = ProcessWindowStyle.Normal
            End With

            oExplorer.Start()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Like the other change handlers below, this only marks the form as changed by enabling Apply.
    ''' Because the placeholder handlers further down assign Text, just entering or leaving this box
    ''' with the placeholder shown also enables Apply.
    ''' </summary>
    Private Sub txtUploadDomainName_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtUploadDomainName.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtUploadUsername_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtUploadUsername.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtUploadPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtUploadPassword.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtDomainname_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtUsername_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtPassword_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub dtStartTime_ValueChanged(sender As System.Object, e As System.EventArgs) Handles dtStartTime.ValueChanged
        btnApply.Enabled = True
    End Sub

    Private Sub dtStopTime_ValueChanged(sender As System.Object, e As System.EventArgs) Handles dtStopTime.ValueChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ddMinRecordingLengthSec_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub cbIncludeIncompleteCallsInTotal_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbIncludeIncompleteCallsInTotal.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub cbAudioNormalise_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub cbAudioTrim_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub cbAudioStereo_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub cbShowSystemTray_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbShowSystemTray.CheckedChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Fires for any change of the selected index, including when the index is set from code, so
    ''' filling the list at load time also enables Apply.
    ''' </summary>
    Private Sub ddRetentionDays_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddRetentionDays.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ddConcurrentUploadThreads_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddConcurrentUploadThreads.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtProxyServer_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProxyServername.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtProxyPort_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProxyPort.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtProxyAuthDomain_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProxyAuthDomain.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtProxyAuthUsername_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProxyAuthUsername.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtProxyAuthPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProxyAuthPassword.TextChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Saving other packets is only offered while VoIP packets are saved. Turning VoIP off also
    ''' unchecks the other option, so a hidden checked state can never remain. That raises
    ''' cbWritePcapOther_CheckedChanged when it was checked, which enables Apply as well.
    ''' </summary>
    Private Sub cbWritePcapVoIP_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbWritePcapVoIP.CheckedChanged
        If cbWritePcapVoIP.Checked Then
            cbWritePcapOther.Enabled = True
            lblOtherPackets.Enabled = True
        Else
            cbWritePcapOther.Enabled = False
            lblOtherPackets.Enabled = False
            cbWritePcapOther.Checked = False
        End If
        btnApply.Enabled = True
    End Sub

    Private Sub cbWritePcapOther_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbWritePcapOther.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub cbDebugEnabled_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbDebugEnabled.CheckedChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Owner-draws each tab header. WinForms raises DrawItem only when the control's DrawMode is
    ''' owner-drawn, and then once per tab, with e.Index identifying the tab and e.Bounds its header
    ''' rectangle. The selected tab is filled and lettered with that page's own BackColor and
    ''' ForeColor, so it blends into the page below; the others are WhiteSmoke with black text.
    ''' </summary>
    Private Sub TabControl1_DrawItem(sender As System.Object, e As System.Windows.Forms.DrawItemEventArgs) Handles TabControl1.DrawItem

        Dim g As Graphics = e.Graphics
        Dim tp As TabPage = Me.TabControl1.TabPages(e.Index)
        Dim br As Brush
        ' Center alignment applies horizontally only; the vertical position comes from the 2-pixel
        ' offset of the text rectangle below.
        Dim sf As New StringFormat

        With sf
            .Alignment = StringAlignment.Center
        End With

        Dim strTitle As String = tp.Text
        ' The text area is the header moved down 2 pixels and made 2 pixels shorter. For example,
        ' bounds (10, 0, 80, 20) give a rectangle (10, 2, 80, 18), so the title sits slightly
        ' below the header's top edge while the fill still covers the full bounds.
        Dim rect As New RectangleF(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height - 2)

        If Me.TabControl1.SelectedIndex = e.Index Then
            br = New SolidBrush(tp.BackColor)
            g.FillRectangle(br, e.Bounds)
            ' The fill brush is disposed before br is reassigned to the text brush. That way each
            ' of the two brushes created per branch is disposed exactly once, the second one at
            ' the end of the method.
            br.Dispose()
            br = New SolidBrush(tp.ForeColor)
            g.DrawString(strTitle, Me.TabControl1.Font, br, rect, sf)
        Else
            br = New SolidBrush(Color.WhiteSmoke)
            g.FillRectangle(br, e.Bounds)
            br.Dispose()
            br = New SolidBrush(Color.Black)
            g.DrawString(strTitle, Me.TabControl1.Font, br, rect, sf)
        End If
        br.Dispose()
        sf.Dispose()

    End Sub

    '================= Each pane has a horizontal line at the top - I am unable to create this via the designer so will do it via code

    Private Sub TabPageGeneral_Paint(sender As Object, e As PaintEventArgs) Handles TabPageGeneral.Paint
        ' Draws the General page's separators on every Paint of the page through a Graphics from
        ' CreateGraphics, which this handler owns and therefore disposes along with the pen.
        Dim objGraphics As Graphics = TabPageGeneral.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        ' Each separator starts at its own x and ends at x 423 (424 - 1). On this page they sit at
        ' y 13, 127, 209 and 289, starting at x 60, 60, 54 and 80.
        objGraphics.DrawLine(myPen, 60, 13, 424 - 1, 13)

        objGraphics.DrawLine(myPen, 60, 127, 424 - 1, 127)

        objGraphics.DrawLine(myPen, 54, 209, 424 - 1, 209)

        objGraphics.DrawLine(myPen, 80, 289, 424 - 1, 289)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' One separator at y 22 from x 69 to 423, drawn on each Paint of the Advanced page with a pen
    ''' and a Graphics that are both disposed before returning.
    ''' </summary>
    Private Sub TabPageAdvanced_Paint(sender As Object, e As PaintEventArgs) Handles TabPageAdvanced.Paint
        Dim objGraphics As Graphics = TabPageAdvanced.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 69, 22, 424 - 1, 22)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    Private Sub TabPageLogging_Paint(sender As Object, e As PaintEventArgs) Handles TabPageLogging.Paint
        Dim objGraphics As Graphics = TabPageLogging.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 59, 21, 424 - 1, 21)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    Private Sub TabPageWebProxy_Paint(sender As Object, e As PaintEventArgs) Handles TabPageWebProxy.Paint
        Dim objGraphics As Graphics = TabPageWebProxy.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 69, 21, 424 - 1, 21)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub
    Private Sub TabPageNetsapiens_Paint(sender As Object, e As PaintEventArgs) Handles TabPageNetsapiens.Paint
        Dim objGraphics As Graphics = TabPageNetsapiens.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 69, 21, 424 - 1, 21)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Three separators at y 14, 168 and 275, starting at x 59, 68 and 69 and all ending at x 423.
    ''' </summary>
    Private Sub TabPageNetwork_Paint(sender As Object, e As PaintEventArgs) Handles TabPageNetwork.Paint
        Dim objGraphics As Graphics = TabPageNetwork.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 59, 14, 424 - 1, 14)

        objGraphics.DrawLine(myPen, 68, 168, 424 - 1, 168)

        objGraphics.DrawLine(myPen, 69, 275, 424 - 1, 275)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Two separators at y 69 and 235, starting at x 74 and 83 and ending at x 423.
    ''' </summary>
    Private Sub TabPageRemoteCapture_Paint(sender As Object, e As PaintEventArgs) Handles TabPageRemoteCapture.Paint
        Dim objGraphics As Graphics = TabPageRemoteCapture.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 74, 69, 424 - 1, 69)

        objGraphics.DrawLine(myPen, 83, 235, 424 - 1, 235)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    Private Sub TabPageKeypad_Paint(sender As Object, e As PaintEventArgs) Handles TabPageKeypad.Paint
        Dim objGraphics As Graphics = TabPageKeypad.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 104, 13, 424 - 1, 13)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Four separators at y 88, 163, 243 and 319. The first three start at x 65 and the last at x
    ''' 88, all ending at x 423.
    ''' </summary>
    Private Sub TabPageSIPEndpoint_Paint(sender As Object, e As PaintEventArgs) Handles TabPageSIPEndpoint.Paint
        Dim objGraphics As Graphics = TabPageSIPEndpoint.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 65, 88, 424 - 1, 88)

        objGraphics.DrawLine(myPen, 65, 163, 424 - 1, 163)

        objGraphics.DrawLine(myPen, 65, 243, 424 - 1, 243)

        objGraphics.DrawLine(myPen, 88, 319, 424 - 1, 319)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both on the radio being checked and on the one being unchecked, so this
    ''' handler also runs when the selection moves to the other adapter option. The adapter list is
    ''' usable only while the record-all option is off.
    ''' </summary>
    Private Sub rbAdaptersAllRecord_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbAdaptersAllRecord.CheckedChanged
        If rbAdaptersAllRecord.Checked = True Then
            AdaptersCheckedListBox.Enabled = False
        Else
            AdaptersCheckedListBox.Enabled = True
        End If
        btnApply.Enabled = True
    End Sub

    Private Sub AdaptersCheckedListBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles AdaptersCheckedListBox.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub cbIgnoreDuplicates_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub cbRecordInternalCalls_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub rbUploadAnytime_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbUploadAnytime.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub rbUploadBetween_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbUploadBetween.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub btnLogPathDefault_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles btnLogPathDefault.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub btnLogPathPath_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles btnLogPathPath.CheckedChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Any assignment to txtLogPath.Text, from typing or from code such as filling in a saved path,
    ''' selects the custom-path radio. As a result, a non-default path shown in the box always goes
    ''' with that option.
    ''' </summary>
    Private Sub txtLogPath_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLogPath.TextChanged
        btnLogPathPath.Checked = True
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Lets the user pick the log folder. When the box already holds an existing folder, the dialog
    ''' opens on it; otherwise it opens at its default. Cancelling leaves the text and the radio
    ''' selection as they were.
    ''' </summary>
    Private Sub btnPathChange_Click(sender As System.Object, e As System.EventArgs) Handles btnPathChange.Click
        Dim fb As New FolderBrowserDialog

        If txtLogPath.Text.Length > 0 AndAlso IO.Directory.Exists(txtLogPath.Text) = True Then
            ' RootFolder MyComputer keeps every drive reachable in the browser, so SelectedPath
            ' can point anywhere instead of only below a narrower root.
            fb.RootFolder = Environment.SpecialFolder.MyComputer
            fb.SelectedPath = txtLogPath.Text
        End If

        If fb.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtLogPath.Text = fb.SelectedPath
            btnLogPathPath.Checked = True
            btnApply.Enabled = True
        End If
    End Sub

    Private Sub cbLANRawRTP_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbLanRawRTP.CheckedChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Removes the gray placeholder when the box gains focus, so the user types into an empty box
    ''' with normal styling. Text typed by the user that exactly matches the placeholder is treated
    ''' as the placeholder too.
    ''' </summary>
    Private Sub txtUploadDomainName_GotFocus(sender As System.Object, e As System.EventArgs) Handles txtUploadDomainName.GotFocus
        ' Reset the default text.
        If txtUploadDomainName.Text = "Your Domain Name" Then
            txtUploadDomainName.Text = String.Empty
            txtUploadDomainName.Font = New Font(txtUploadDomainName.Font, FontStyle.Regular)
            txtUploadDomainName.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' When the box loses focus with nothing in it, the italic gray placeholder is put back. The
    ''' Text assignment raises TextChanged, which enables Apply even though nothing real was
    ''' entered.
    ''' </summary>
    Private Sub txtUploadDomainName_LostFocus(sender As System.Object, e As System.EventArgs) Handles txtUploadDomainName.LostFocus
        ' Set the default text.
        If txtUploadDomainName.Text = "Your Domain Name" OrElse txtUploadDomainName.Text.Length = 0 Then
            txtUploadDomainName.Text = "Your Domain Name"
            txtUploadDomainName.Font = New Font(txtUploadDomainName.Font, FontStyle.Italic)
            txtUploadDomainName.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' Same placeholder scheme as the domain box: focusing the box clears the exact placeholder
    ''' text and switches to regular black text.
    ''' </summary>
    Private Sub txtUploadUsername_GotFocus(sender As System.Object, e As System.EventArgs) Handles txtUploadUsername.GotFocus
        ' Reset the default text.
        If txtUploadUsername.Text = "Your User Name" Then
            txtUploadUsername.Text = String.Empty
            txtUploadUsername.Font = New Font(txtUploadUsername.Font, FontStyle.Regular)
            txtUploadUsername.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Restores the user-name placeholder when the box is left empty or still holds the
    ''' placeholder.
    ''' </summary>
    Private Sub txtUploadUsername_LostFocus(sender As System.Object, e As System.EventArgs) Handles txtUploadUsername.LostFocus
        ' Set the default text.
        If txtUploadUsername.Text = "Your User Name" OrElse txtUploadUsername.Text.Length = 0 Then
            txtUploadUsername.Text = "Your User Name"
            txtUploadUsername.Font = New Font(txtUploadUsername.Font, FontStyle.Italic)
            txtUploadUsername.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' The password box uses Enter and Leave instead of GotFocus and LostFocus. Masking is switched
    ''' on before the placeholder is cleared, so anything typed afterwards is hidden from the first
    ''' character.
    ''' </summary>
    Private Sub txtUploadPassword_Enter(sender As System.Object, e As System.EventArgs) Handles txtUploadPassword.Enter
        ' Reset the default text.
        If txtUploadPassword.Text = "Your Password" Then
            txtUploadPassword.UseSystemPasswordChar = True
            txtUploadPassword.Text = String.Empty
            txtUploadPassword.Font = New Font(txtUploadPassword.Font, FontStyle.Regular)
            txtUploadPassword.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Masking is switched off only after the placeholder text is put back, so the words Your
    ''' Password appear readable. A real password typed by the user keeps the masking, because this
    ''' branch is skipped for it.
    ''' </summary>
    Private Sub txtUploadPassword_Leave(sender As System.Object, e As System.EventArgs) Handles txtUploadPassword.Leave
        ' Set the default text.
        If txtUploadPassword.Text = "Your Password" OrElse txtUploadPassword.Text.Length = 0 Then
            txtUploadPassword.Text = "Your Password"
            txtUploadPassword.Font = New Font(txtUploadPassword.Font, FontStyle.Italic)
            txtUploadPassword.ForeColor = Color.Gray
            txtUploadPassword.UseSystemPasswordChar = False
        End If
    End Sub

    Private Sub Label44_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub txtLDAPServerName_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtLDAPRootDSE_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtLDAPAuthUsername_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtLDAPAuthPassword_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Shared by both packet-filter help links. A help form is created and shown only while
    ''' oHelpPacketFilterForm is Nothing; while that field holds a form, further clicks do nothing
    ''' here. ParentOptionsForm is set so the help form can refer back to this dialog.
    ''' </summary>
    Private Sub lnkPacketFilterHelp_Click(sender As System.Object, e As System.EventArgs) Handles lnkPacketFilterHelp.Click, lnkRemoteCapturePacketFilterHelp.Click
        If oHelpPacketFilterForm Is Nothing Then
            oHelpPacketFilterForm = New HelpPacketFilterForm
            oHelpPacketFilterForm.Show()
            oHelpPacketFilterForm.BringToFront()
            oHelpPacketFilterForm.Activate()
            oHelpPacketFilterForm.ParentOptionsForm = Me
        End If
    End Sub

    Private Sub txtNetworkPacketFilter_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNetworkPacketFilter.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtLocation_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLocation.TextChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Compares two string arrays by value. Both Nothing counts as equal and exactly one Nothing
    ''' counts as different; otherwise the arrays are equal only when their XML serializations
    ''' match, which requires the same length and the same strings in the same order. For example,
    ''' {"a","b"} and {"b","a"} differ, while two empty arrays are equal.
    ''' </summary>
    Private Function AreArraysEqual(oObject1 As String(), oObject2 As String()) As Boolean
        Try
            ' These null checks must come first, because SerializeObjectToXML calls GetType on its
            ' argument and would throw a NullReferenceException for Nothing.
            If oObject1 Is Nothing AndAlso oObject2 Is Nothing Then Return True
            If oObject1 Is Nothing AndAlso oObject2 IsNot Nothing Then Return False
            If oObject1 IsNot Nothing AndAlso oObject2 Is Nothing Then Return False

            Dim sXML1 As String
            Dim sXML2 As String

            'serialize both objects and see if the resulting XML strings are equal
            sXML1 = SerializeObjectToXML(oObject1)
            sXML2 = SerializeObjectToXML(oObject2)

            If sXML1 <> sXML2 Then Return False

            Return True

        Catch ex As Exception
            ' Throw with no operand rethrows the original exception and keeps its stack trace, so
            ' a serialization failure reaches the caller unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Serializes any object to an XML string with an XmlSerializer built for the object's runtime
    ''' type. A type that XmlSerializer cannot handle throws, and the exception is passed on to the
    ''' caller.
    ''' </summary>
    Private Function SerializeObjectToXML(oObject As Object) As String
        Dim oStringWriter As New StringWriter
        Try
            'create an xml serializer class and use the stringwriter as the output
            Dim oXmlSerializer As New XmlSerializer(oObject.GetType)
            oXmlSerializer.Serialize(oStringWriter, oObject)

            ' The string is taken from the StringWriter before the Finally block disposes it, so
            ' the returned value is already complete when the writer is released.
            Return oStringWriter.ToString

        Catch ex As Exception
            Throw
        Finally
            oStringWriter.Dispose()
        End Try

    End Function

    Private Sub cbCriteriaKeypadIncludeAudioBeforeSequence_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Picks the local archive folder, starting from the current one when it exists. Choosing a
    ''' folder also switches archiving on by setting the Enabled radio and clearing Disabled.
    ''' Cancelling changes nothing.
    ''' </summary>
    Private Sub btnArchiveLocalPathChange_Click(sender As System.Object, e As System.EventArgs) Handles btnArchiveLocalPathChange.Click
        Dim fb As New FolderBrowserDialog

        If txtArchiveLocalPath.Text.Length > 0 AndAlso IO.Directory.Exists(txtArchiveLocalPath.Text) = True Then
            fb.RootFolder = Environment.SpecialFolder.MyComputer
            fb.SelectedPath = txtArchiveLocalPath.Text
        End If

        If fb.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtArchiveLocalPath.Text = fb.SelectedPath
            ' Both radios are set explicitly, so the pair ends with Enabled checked and Disabled
            ' cleared whether or not they share a container.
            btnArchiveLocalPathDisabled.Checked = False
            btnArchiveLocalPathEnabled.Checked = True
            btnApply.Enabled = True
        End If
    End Sub

    Private Sub ddArchiveMaxSizeBytes_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddArchiveMaxSizeBytes.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtArchiveLocalPath_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtArchiveLocalPath.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub cbKeypadRecordDefaultEnabled_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbKeypadRecordDefaultEnabled.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub cbKeypadRecordOverlayToneOnPause_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbKeypadRecordOverlayToneOnPause.CheckedChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The keypad start, resume and pause drop-downs come in pairs; each one only marks the form
    ''' changed and does not check whether the two buttons of a pair match.
    ''' </summary>
    Private Sub ddKeypadRecordStartResumeButton1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddKeypadRecordStartResumeButton1.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadRecordStartResumeButton2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddKeypadRecordStartResumeButton2.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadRecordPauseButton1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddKeypadRecordPauseButton1.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadRecordPauseButton2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddKeypadRecordPauseButton2.SelectedIndexChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtKeypadIdentify1Text_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtKeypadIdentify2Text_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadIdentify1Button1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadIdentify1Button2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadIdentify2Button1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub ddKeypadIdentify2Button2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the number-format help form under the same rule as the packet-filter help: it is
    ''' created and shown only while oHelpNumberFormatForm is Nothing, and it gets a reference back
    ''' to this dialog.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        If oHelpNumberFormatForm Is Nothing Then
            oHelpNumberFormatForm = New HelpNumberFormatForm
            oHelpNumberFormatForm.Show()
            oHelpNumberFormatForm.BringToFront()
            oHelpNumberFormatForm.Activate()
            oHelpNumberFormatForm.ParentOptionsForm = Me
        End If
    End Sub

    ''' <summary>
    ''' The four match and replace boxes are handled as independent pairs; a change to any of them
    ''' only enables Apply, and nothing is validated here.
    ''' </summary>
    Private Sub txtNumberReplaceRegExMatch1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExMatch1.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExReplace1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExReplace1.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExMatch2_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExMatch2.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExReplace2_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExReplace2.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExMatch3_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExMatch3.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExReplace3_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExReplace3.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExMatch4_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExMatch4.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNumberReplaceRegExReplace4_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNumberReplaceRegExReplace4.TextChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' One separator at y 13 from x 90 to 423 on the Archive page.
    ''' </summary>
    Private Sub TabPageArchive_Paint(sender As Object, e As PaintEventArgs) Handles TabPageArchive.Paint
        Dim objGraphics As Graphics = TabPageArchive.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer
        objGraphics.DrawLine(myPen, 90, 13, 424 - 1, 13)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' One separator at y 13 from x 120 to 423 on the Numbers page.
    ''' </summary>
    Private Sub TabPageNumbers_Paint(sender As Object, e As PaintEventArgs) Handles TabPageNumbers.Paint
        Dim objGraphics As Graphics = TabPageNumbers.CreateGraphics   'Create graphic object 
        Dim myPen As Pen = New Pen(Color.DarkGray) 'Set up color of the line to draw
        myPen.Width = 1 'make it a silar size as the one provided on the designer

        objGraphics.DrawLine(myPen, 120, 13, 424 - 1, 13)
        myPen.Dispose()
        objGraphics.Dispose()

    End Sub

    Private Sub txtSIPRECUDPPort_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSIPRECUDPPort.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtSIPRECTLSPort_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSIPRECTLSPort.TextChanged
        btnApply.Enabled = True
    End Sub
    Private Sub txtSIPRECTCPPort_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSIPRECTCPPort.TextChanged
        btnApply.Enabled = True
    End Sub
    Private Sub txtOverwritePublicIP_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Choosing No for the UDP listener empties its port box, so no port from an earlier choice
    ''' remains once the listener is off. The Text assignment raises the port box's TextChanged as
    ''' well.
    ''' </summary>
    Private Sub rbSIPRECUDPPortNo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPRECUDPPortNo.CheckedChanged
        If rbSIPRECUDPPortNo.Checked = True Then
            txtSIPRECUDPPort.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub

    Private Sub rbSIPRECUDPPortYes_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPRECUDPPortYes.CheckedChanged
        If rbSIPRECUDPPortNo.Checked = True Then
            txtSIPRECUDPPort.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Choosing No for the TCP listener empties its port box, so only an enabled listener carries a
    ''' port.
    ''' </summary>
    Private Sub rbSIPRECTCPPortNo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPRECTCPPortNo.CheckedChanged
        If rbSIPRECTCPPortNo.Checked = True Then
            txtSIPRECTCPPort.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub

    Private Sub rbSIPRECTCPPortYes_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPRECTCPPortYes.CheckedChanged
        If rbSIPRECTCPPortNo.Checked = True Then
            txtSIPRECTCPPort.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Choosing No for the TLS listener empties its port box in the same way.
    ''' </summary>
    Private Sub rbSIPRECTLSPortNo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPRECTLSPortNo.CheckedChanged
        If rbSIPRECTLSPortNo.Checked = True Then
            txtSIPRECTLSPort.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub

    Private Sub rbSIPRECTLSPortYes_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPRECTLSPortYes.CheckedChanged
        If rbSIPRECTLSPortNo.Checked = True Then
            txtSIPRECTLSPort.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub


    ''' <summary>
    ''' With a local address chosen, the manual address box is emptied, so a manual value exists
    ''' only while the manual option is in use.
    ''' </summary>
    Private Sub rbSIPEndpointIPAddressLocal_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPEndpointIPAddressLocal.CheckedChanged
        If rbSIPEndpointIPAddressLocal.Checked = True Then
            txtSIPEndpointIPAddressManual.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub
    ''' <summary>
    ''' Choosing STUN also empties the manual address box; only the manual option keeps its text.
    ''' </summary>
    Private Sub rbSIPEndpointIPAddressSTUN_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPEndpointIPAddressSTUN.CheckedChanged
        If rbSIPEndpointIPAddressSTUN.Checked = True Then
            txtSIPEndpointIPAddressManual.Text = String.Empty
        End If
        btnApply.Enabled = True
    End Sub
    Private Sub rbSIPEndpointIPAddressManual_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSIPEndpointIPAddressManual.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtRemoteCaptureServername_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtRemoteCaptureUsername_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtRemoteCaptureAuthPassword_TextChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub rbRemoteCaptureAuthPassword_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub rbRemoteCaptureAuthPrivateKey_CheckedChanged(sender As System.Object, e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub txtRemoteCapturePacketFilter_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtRemoteCapturePacketFilter.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub rbNetsapiensDisabled_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbNetsapiensDisabled.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub rbNetsapiensEnabled_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbNetsapiensEnabled.CheckedChanged
        btnApply.Enabled = True
    End Sub

    Private Sub txtNetsapiensEndpointListenURL_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNetsapiensEndpointListenURL.TextChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Picks the TLS certificate file. The filter lists .pfx files first with an all-files
    ''' fallback, and DefaultExt with AddExtension makes a name typed without an extension end in
    ''' .pfx. An existing file in the box is preselected.
    ''' </summary>
    Private Sub btnSIPRECSSLCertificatePathChange_Click(sender As System.Object, e As System.EventArgs) Handles btnSIPRECSSLCertificatePathChange.Click
        Dim fb As New OpenFileDialog

        fb.DefaultExt = ".pfx"
        fb.AddExtension = True
        fb.Filter = "Certificate (*.pfx)|*.pfx|All files (*.*)|*.*"

        If txtSIPRECTLSCertificatePfxFilename.Text.Length > 0 AndAlso IO.File.Exists(txtSIPRECTLSCertificatePfxFilename.Text) = True Then
            fb.FileName = txtSIPRECTLSCertificatePfxFilename.Text
        End If

        If fb.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Setting the file name raises the box's TextChanged, which also enables Apply;
            ' cancelling the dialog leaves the current file name untouched.
            txtSIPRECTLSCertificatePfxFilename.Text = fb.FileName

            btnApply.Enabled = True
        End If
    End Sub

    Private Sub TxtSIPRECTLSCertificatePfxFilename_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSIPRECTLSCertificatePfxFilename.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub TxtSIPRECTLSCertificatePfxPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSIPRECTLSCertificatePfxPassword.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ICPAddress_TextChanged(sender As System.Object, e As System.EventArgs) Handles ICPAddress.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub OIGAddress_TextChanged(sender As System.Object, e As System.EventArgs) Handles OIGAddress.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub MitelTunnelIPAddress_TextChanged(sender As System.Object, e As System.EventArgs) Handles MitelTunnelIPAddress.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub MitelTunnelPort_TextChanged(sender As System.Object, e As System.EventArgs) Handles MitelTunnelPort.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub MitelSRCIPAddress_TextChanged(sender As System.Object, e As System.EventArgs) Handles MitelSRCIPAddress.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub MitelSRCPort_TextChanged(sender As System.Object, e As System.EventArgs) Handles MitelSRCPort.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub EventHandlerUrl_TextChanged(sender As System.Object, e As System.EventArgs) Handles EventHandlerUrl.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ApplicationName_TextChanged(sender As System.Object, e As System.EventArgs) Handles ApplicationName.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub ApplicationPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles ApplicationPassword.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub CompanyName_TextChanged(sender As System.Object, e As System.EventArgs) Handles CompanyName.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub LocalPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles LocalPassword.TextChanged
        btnApply.Enabled = True
    End Sub

    Private Sub Version_TextChanged(sender As System.Object, e As System.EventArgs) Handles Version.TextChanged
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the remote server editor modally. Only an OK result appends its remoteCapture to
    ''' lRemoteCaptureList; any other result adds nothing.
    ''' </summary>
    Private Sub btnAddRemoteServer_Click(sender As System.Object, e As System.EventArgs) Handles btnAddRemoteServer.Click
        Dim oRemoteServer = New RemoteServer

        If oRemoteServer.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            lRemoteCaptureList.Add(oRemoteServer.remoteCapture)
        End If
    End Sub

    Private Sub gridRemoteConnections_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles gridRemoteConnections.SelectionChanged
    End Sub

End Class
