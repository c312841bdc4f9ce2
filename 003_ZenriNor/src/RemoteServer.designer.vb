<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RemoteServer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RemoteServer))
        Me.lblRemoteCaptureServername = New System.Windows.Forms.Label()
        Me.txtRemoteCaptureServername = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtRemoteCaptureUsername = New System.Windows.Forms.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnRemoteCaptureAuthPrivateKeyLoad = New System.Windows.Forms.Button()
        Me.txtRemoteCaptureAuthPassword = New System.Windows.Forms.TextBox()
        Me.rbRemoteCaptureAuthPrivateKey = New System.Windows.Forms.RadioButton()
        Me.rbRemoteCaptureAuthPassword = New System.Windows.Forms.RadioButton()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblRemoteCaptureServername
        '
        Me.lblRemoteCaptureServername.AutoSize = True
        Me.lblRemoteCaptureServername.Location = New System.Drawing.Point(29, 34)
        Me.lblRemoteCaptureServername.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRemoteCaptureServername.Name = "lblRemoteCaptureServername"
        Me.lblRemoteCaptureServername.Size = New System.Drawing.Size(89, 17)
        Me.lblRemoteCaptureServername.TabIndex = 113
        Me.lblRemoteCaptureServername.Text = "Server name"
        '
        'txtRemoteCaptureServername
        '
        Me.txtRemoteCaptureServername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRemoteCaptureServername.Location = New System.Drawing.Point(134, 31)
        Me.txtRemoteCaptureServername.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRemoteCaptureServername.Name = "txtRemoteCaptureServername"
        Me.txtRemoteCaptureServername.Size = New System.Drawing.Size(227, 22)
        Me.txtRemoteCaptureServername.TabIndex = 112
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(29, 66)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(73, 17)
        Me.Label26.TabIndex = 115
        Me.Label26.Text = "Username"
        '
        'txtRemoteCaptureUsername
        '
        Me.txtRemoteCaptureUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRemoteCaptureUsername.Location = New System.Drawing.Point(134, 63)
        Me.txtRemoteCaptureUsername.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRemoteCaptureUsername.Name = "txtRemoteCaptureUsername"
        Me.txtRemoteCaptureUsername.Size = New System.Drawing.Size(227, 22)
        Me.txtRemoteCaptureUsername.TabIndex = 114
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.btnRemoteCaptureAuthPrivateKeyLoad)
        Me.Panel4.Controls.Add(Me.txtRemoteCaptureAuthPassword)
        Me.Panel4.Controls.Add(Me.rbRemoteCaptureAuthPrivateKey)
        Me.Panel4.Controls.Add(Me.rbRemoteCaptureAuthPassword)
        Me.Panel4.Location = New System.Drawing.Point(134, 105)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(344, 66)
        Me.Panel4.TabIndex = 117
        '
        'btnRemoteCaptureAuthPrivateKeyLoad
        '
        Me.btnRemoteCaptureAuthPrivateKeyLoad.Location = New System.Drawing.Point(121, 32)
        Me.btnRemoteCaptureAuthPrivateKeyLoad.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRemoteCaptureAuthPrivateKeyLoad.Name = "btnRemoteCaptureAuthPrivateKeyLoad"
        Me.btnRemoteCaptureAuthPrivateKeyLoad.Size = New System.Drawing.Size(84, 28)
        Me.btnRemoteCaptureAuthPrivateKeyLoad.TabIndex = 112
        Me.btnRemoteCaptureAuthPrivateKeyLoad.Text = "Load"
        Me.btnRemoteCaptureAuthPrivateKeyLoad.UseVisualStyleBackColor = True
        '
        'txtRemoteCaptureAuthPassword
        '
        Me.txtRemoteCaptureAuthPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRemoteCaptureAuthPassword.Location = New System.Drawing.Point(121, 4)
        Me.txtRemoteCaptureAuthPassword.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRemoteCaptureAuthPassword.Name = "txtRemoteCaptureAuthPassword"
        Me.txtRemoteCaptureAuthPassword.Size = New System.Drawing.Size(172, 22)
        Me.txtRemoteCaptureAuthPassword.TabIndex = 104
        Me.txtRemoteCaptureAuthPassword.UseSystemPasswordChar = True
        '
        'rbRemoteCaptureAuthPrivateKey
        '
        Me.rbRemoteCaptureAuthPrivateKey.AutoSize = True
        Me.rbRemoteCaptureAuthPrivateKey.Location = New System.Drawing.Point(3, 36)
        Me.rbRemoteCaptureAuthPrivateKey.Margin = New System.Windows.Forms.Padding(4)
        Me.rbRemoteCaptureAuthPrivateKey.Name = "rbRemoteCaptureAuthPrivateKey"
        Me.rbRemoteCaptureAuthPrivateKey.Size = New System.Drawing.Size(99, 21)
        Me.rbRemoteCaptureAuthPrivateKey.TabIndex = 102
        Me.rbRemoteCaptureAuthPrivateKey.Text = "Private key"
        Me.rbRemoteCaptureAuthPrivateKey.UseVisualStyleBackColor = True
        '
        'rbRemoteCaptureAuthPassword
        '
        Me.rbRemoteCaptureAuthPassword.AutoSize = True
        Me.rbRemoteCaptureAuthPassword.Checked = True
        Me.rbRemoteCaptureAuthPassword.Location = New System.Drawing.Point(3, 4)
        Me.rbRemoteCaptureAuthPassword.Margin = New System.Windows.Forms.Padding(4)
        Me.rbRemoteCaptureAuthPassword.Name = "rbRemoteCaptureAuthPassword"
        Me.rbRemoteCaptureAuthPassword.Size = New System.Drawing.Size(90, 21)
        Me.rbRemoteCaptureAuthPassword.TabIndex = 101
        Me.rbRemoteCaptureAuthPassword.TabStop = True
        Me.rbRemoteCaptureAuthPassword.Text = "Password"
        Me.rbRemoteCaptureAuthPassword.UseVisualStyleBackColor = True
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(29, 105)
        Me.Label38.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(96, 17)
        Me.Label38.TabIndex = 116
        Me.Label38.Text = "Authentication"
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(32, 186)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 118
        Me.btnApply.Text = "OK"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(134, 186)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 119
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'RemoteServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(585, 221)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.lblRemoteCaptureServername)
        Me.Controls.Add(Me.txtRemoteCaptureServername)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.txtRemoteCaptureUsername)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Label38)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "RemoteServer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RemoteServer"
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRemoteCaptureServername As Label
    Friend WithEvents txtRemoteCaptureServername As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents txtRemoteCaptureUsername As TextBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents btnRemoteCaptureAuthPrivateKeyLoad As Button
    Friend WithEvents txtRemoteCaptureAuthPassword As TextBox
    Friend WithEvents rbRemoteCaptureAuthPrivateKey As RadioButton
    Friend WithEvents rbRemoteCaptureAuthPassword As RadioButton
    Friend WithEvents Label38 As Label
    Friend WithEvents btnApply As Button
    Friend WithEvents btnCancel As Button
End Class
