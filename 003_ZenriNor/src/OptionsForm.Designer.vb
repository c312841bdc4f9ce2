Partial Class OptionsForm
	Inherits System.Windows.Forms.Form

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageGeneral = New System.Windows.Forms.TabPage()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.cbIncludeIncompleteCallsInTotal = New System.Windows.Forms.CheckBox()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.rbUploadBetween = New System.Windows.Forms.RadioButton()
        Me.rbUploadAnytime = New System.Windows.Forms.RadioButton()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.cbShowSystemTray = New System.Windows.Forms.CheckBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.txtUploadDomainName = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.dtStopTime = New System.Windows.Forms.DateTimePicker()
        Me.dtStartTime = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtUploadPassword = New System.Windows.Forms.TextBox()
        Me.txtUploadUsername = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TabPageNetwork = New System.Windows.Forms.TabPage()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.rbSIPEndpointIPAddressSTUN = New System.Windows.Forms.RadioButton()
        Me.txtSIPEndpointIPAddressManual = New System.Windows.Forms.TextBox()
        Me.rbSIPEndpointIPAddressManual = New System.Windows.Forms.RadioButton()
        Me.rbSIPEndpointIPAddressLocal = New System.Windows.Forms.RadioButton()
        Me.lnkPacketFilterHelp = New System.Windows.Forms.LinkLabel()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.txtNetworkPacketFilter = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.AdaptersCheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.rbAdaptersOnlySelectedRecord = New System.Windows.Forms.RadioButton()
        Me.rbAdaptersAllRecord = New System.Windows.Forms.RadioButton()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.TabPageSIPEndpoint = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.txtSIPRECTLSPort = New System.Windows.Forms.TextBox()
        Me.rbSIPRECTLSPortYes = New System.Windows.Forms.RadioButton()
        Me.rbSIPRECTLSPortNo = New System.Windows.Forms.RadioButton()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.txtSIPRECTLSCertificatePfxPassword = New System.Windows.Forms.TextBox()
        Me.btnSIPRECSSLCertificatePathChange = New System.Windows.Forms.Button()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.txtSIPRECTLSCertificatePfxFilename = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtSIPRECUDPPort = New System.Windows.Forms.TextBox()
        Me.rbSIPRECUDPPortYes = New System.Windows.Forms.RadioButton()
        Me.rbSIPRECUDPPortNo = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtSIPRECTCPPort = New System.Windows.Forms.TextBox()
        Me.rbSIPRECTCPPortYes = New System.Windows.Forms.RadioButton()
        Me.rbSIPRECTCPPortNo = New System.Windows.Forms.RadioButton()
        Me.TabPageRemoteCapture = New System.Windows.Forms.TabPage()
        Me.gridRemoteConnections = New System.Windows.Forms.DataGridView()
        Me.Edit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Delete = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Server = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Username = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Password = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PrivateKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAddRemoteServer = New System.Windows.Forms.Button()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.lnkRemoteCapturePacketFilterHelp = New System.Windows.Forms.LinkLabel()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtRemoteCapturePacketFilter = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPageWebProxy = New System.Windows.Forms.TabPage()
        Me.Authentication = New System.Windows.Forms.GroupBox()
        Me.txtProxyAuthDomain = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtProxyAuthPassword = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtProxyAuthUsername = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtProxyServername = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TabPageLogging = New System.Windows.Forms.TabPage()
        Me.btnPathChange = New System.Windows.Forms.Button()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtLogPath = New System.Windows.Forms.TextBox()
        Me.btnLogPathPath = New System.Windows.Forms.RadioButton()
        Me.btnLogPathDefault = New System.Windows.Forms.RadioButton()
        Me.lblOtherPackets = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.btnLogOpen = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbWritePcapOther = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbDebugEnabled = New System.Windows.Forms.CheckBox()
        Me.cbWritePcapVoIP = New System.Windows.Forms.CheckBox()
        Me.ddRetentionDays = New System.Windows.Forms.ComboBox()
        Me.TabPageAdvanced = New System.Windows.Forms.TabPage()
        Me.cbLanRawRTP = New System.Windows.Forms.CheckBox()
        Me.ddConcurrentUploadThreads = New System.Windows.Forms.ComboBox()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TabPageArchive = New System.Windows.Forms.TabPage()
        Me.ddArchiveMaxSizeBytes = New System.Windows.Forms.ComboBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.btnArchiveLocalPathChange = New System.Windows.Forms.Button()
        Me.txtArchiveLocalPath = New System.Windows.Forms.TextBox()
        Me.btnArchiveLocalPathEnabled = New System.Windows.Forms.RadioButton()
        Me.btnArchiveLocalPathDisabled = New System.Windows.Forms.RadioButton()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.TabPageNetsapiens = New System.Windows.Forms.TabPage()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.txtNetsapiensEndpointListenURL = New System.Windows.Forms.TextBox()
        Me.rbNetsapiensEnabled = New System.Windows.Forms.RadioButton()
        Me.rbNetsapiensDisabled = New System.Windows.Forms.RadioButton()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.TabPageKeypad = New System.Windows.Forms.TabPage()
        Me.ddKeypadRecordPauseButton2 = New System.Windows.Forms.ComboBox()
        Me.ddKeypadRecordStartResumeButton2 = New System.Windows.Forms.ComboBox()
        Me.ddKeypadRecordPauseButton1 = New System.Windows.Forms.ComboBox()
        Me.ddKeypadRecordStartResumeButton1 = New System.Windows.Forms.ComboBox()
        Me.cbKeypadRecordOverlayToneOnPause = New System.Windows.Forms.CheckBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.cbKeypadRecordDefaultEnabled = New System.Windows.Forms.CheckBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.TabPageNumbers = New System.Windows.Forms.TabPage()
        Me.txtNumberReplaceRegExReplace4 = New System.Windows.Forms.TextBox()
        Me.txtNumberReplaceRegExMatch4 = New System.Windows.Forms.TextBox()
        Me.txtNumberReplaceRegExReplace3 = New System.Windows.Forms.TextBox()
        Me.txtNumberReplaceRegExMatch3 = New System.Windows.Forms.TextBox()
        Me.txtNumberReplaceRegExReplace2 = New System.Windows.Forms.TextBox()
        Me.txtNumberReplaceRegExMatch2 = New System.Windows.Forms.TextBox()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.txtNumberReplaceRegExReplace1 = New System.Windows.Forms.TextBox()
        Me.txtNumberReplaceRegExMatch1 = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.ApplicationPassword = New System.Windows.Forms.TextBox()
        Me.ICPAddress = New System.Windows.Forms.TextBox()
        Me.Version = New System.Windows.Forms.TextBox()
        Me.OIGAddress = New System.Windows.Forms.TextBox()
        Me.LocalPassword = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.CompanyName = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.ApplicationName = New System.Windows.Forms.TextBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.EventHandlerUrl = New System.Windows.Forms.TextBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.MitelTunnelIPAddress = New System.Windows.Forms.TextBox()
        Me.MitelTunnelPort = New System.Windows.Forms.TextBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.MitelSRCIPAddress = New System.Windows.Forms.TextBox()
        Me.MitelSRCPort = New System.Windows.Forms.TextBox()
        Me.rbIsAdvancedHandler = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPageGeneral.SuspendLayout()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageNetwork.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageSIPEndpoint.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabPageRemoteCapture.SuspendLayout()
        CType(Me.gridRemoteConnections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageWebProxy.SuspendLayout()
        Me.Authentication.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageLogging.SuspendLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageAdvanced.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageArchive.SuspendLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageNetsapiens.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageKeypad.SuspendLayout()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageNumbers.SuspendLayout()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(396, 461)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 22)
        Me.btnApply.TabIndex = 46
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(234, 461)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 22)
        Me.btnOK.TabIndex = 44
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(315, 461)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 22)
        Me.btnCancel.TabIndex = 45
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageGeneral)
        Me.TabControl1.Controls.Add(Me.TabPageNetwork)
        Me.TabControl1.Controls.Add(Me.TabPageSIPEndpoint)
        Me.TabControl1.Controls.Add(Me.TabPageRemoteCapture)
        Me.TabControl1.Controls.Add(Me.TabPageWebProxy)
        Me.TabControl1.Controls.Add(Me.TabPageLogging)
        Me.TabControl1.Controls.Add(Me.TabPageAdvanced)
        Me.TabControl1.Controls.Add(Me.TabPageArchive)
        Me.TabControl1.Controls.Add(Me.TabPageNetsapiens)
        Me.TabControl1.Controls.Add(Me.TabPageKeypad)
        Me.TabControl1.Controls.Add(Me.TabPageNumbers)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(479, 443)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageGeneral
        '
        Me.TabPageGeneral.Controls.Add(Me.Label58)
        Me.TabPageGeneral.Controls.Add(Me.cbIncludeIncompleteCallsInTotal)
        Me.TabPageGeneral.Controls.Add(Me.txtLocation)
        Me.TabPageGeneral.Controls.Add(Me.Label57)
        Me.TabPageGeneral.Controls.Add(Me.Label56)
        Me.TabPageGeneral.Controls.Add(Me.Label55)
        Me.TabPageGeneral.Controls.Add(Me.Label54)
        Me.TabPageGeneral.Controls.Add(Me.PictureBox13)
        Me.TabPageGeneral.Controls.Add(Me.rbUploadBetween)
        Me.TabPageGeneral.Controls.Add(Me.rbUploadAnytime)
        Me.TabPageGeneral.Controls.Add(Me.Label32)
        Me.TabPageGeneral.Controls.Add(Me.Label31)
        Me.TabPageGeneral.Controls.Add(Me.Label30)
        Me.TabPageGeneral.Controls.Add(Me.cbShowSystemTray)
        Me.TabPageGeneral.Controls.Add(Me.PictureBox6)
        Me.TabPageGeneral.Controls.Add(Me.txtUploadDomainName)
        Me.TabPageGeneral.Controls.Add(Me.Label27)
        Me.TabPageGeneral.Controls.Add(Me.PictureBox2)
        Me.TabPageGeneral.Controls.Add(Me.Label13)
        Me.TabPageGeneral.Controls.Add(Me.dtStopTime)
        Me.TabPageGeneral.Controls.Add(Me.dtStartTime)
        Me.TabPageGeneral.Controls.Add(Me.Label3)
        Me.TabPageGeneral.Controls.Add(Me.Label12)
        Me.TabPageGeneral.Controls.Add(Me.PictureBox1)
        Me.TabPageGeneral.Controls.Add(Me.txtUploadPassword)
        Me.TabPageGeneral.Controls.Add(Me.txtUploadUsername)
        Me.TabPageGeneral.Controls.Add(Me.Label2)
        Me.TabPageGeneral.Controls.Add(Me.Label1)
        Me.TabPageGeneral.Controls.Add(Me.Label11)
        Me.TabPageGeneral.Controls.Add(Me.Label10)
        Me.TabPageGeneral.Controls.Add(Me.Label28)
        Me.TabPageGeneral.Controls.Add(Me.Label29)
        Me.TabPageGeneral.Location = New System.Drawing.Point(4, 40)
        Me.TabPageGeneral.Name = "TabPageGeneral"
        Me.TabPageGeneral.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPageGeneral.Size = New System.Drawing.Size(471, 399)
        Me.TabPageGeneral.TabIndex = 0
        Me.TabPageGeneral.Text = "General"
        Me.TabPageGeneral.UseVisualStyleBackColor = True
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(107, 267)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(190, 13)
        Me.Label58.TabIndex = 5
        Me.Label58.Text = "Include incomplete calls in today's total"
        '
        'cbIncludeIncompleteCallsInTotal
        '
        Me.cbIncludeIncompleteCallsInTotal.AutoSize = True
        Me.cbIncludeIncompleteCallsInTotal.Location = New System.Drawing.Point(86, 267)
        Me.cbIncludeIncompleteCallsInTotal.Name = "cbIncludeIncompleteCallsInTotal"
        Me.cbIncludeIncompleteCallsInTotal.Size = New System.Drawing.Size(15, 14)
        Me.cbIncludeIncompleteCallsInTotal.TabIndex = 101
        Me.cbIncludeIncompleteCallsInTotal.UseVisualStyleBackColor = True
        '
        'txtLocation
        '
        Me.txtLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLocation.Location = New System.Drawing.Point(155, 177)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.Size = New System.Drawing.Size(241, 20)
        Me.txtLocation.TabIndex = 3
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(75, 179)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(48, 13)
        Me.Label57.TabIndex = 100
        Me.Label57.Text = "Location"
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(76, 158)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(302, 13)
        Me.Label56.TabIndex = 98
        Me.Label56.Text = "then be used while searching for a call across multiple offices."
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label55.Location = New System.Drawing.Point(76, 143)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(328, 13)
        Me.Label55.TabIndex = 97
        Me.Label55.Text = "Associate this recording computer with a physical location. This can"
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(7, 120)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(47, 13)
        Me.Label54.TabIndex = 96
        Me.Label54.Text = "Location"
        '
        'PictureBox13
        '
        Me.PictureBox13.Image = CType(resources.GetObject("PictureBox13.Image"), System.Drawing.Image)
        Me.PictureBox13.Location = New System.Drawing.Point(20, 143)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox13.TabIndex = 95
        Me.PictureBox13.TabStop = False
        '
        'rbUploadBetween
        '
        Me.rbUploadBetween.AutoSize = True
        Me.rbUploadBetween.Location = New System.Drawing.Point(83, 343)
        Me.rbUploadBetween.Name = "rbUploadBetween"
        Me.rbUploadBetween.Size = New System.Drawing.Size(90, 17)
        Me.rbUploadBetween.TabIndex = 7
        Me.rbUploadBetween.Text = "Only between"
        Me.rbUploadBetween.UseVisualStyleBackColor = True
        '
        'rbUploadAnytime
        '
        Me.rbUploadAnytime.AutoSize = True
        Me.rbUploadAnytime.Checked = True
        Me.rbUploadAnytime.Location = New System.Drawing.Point(83, 320)
        Me.rbUploadAnytime.Name = "rbUploadAnytime"
        Me.rbUploadAnytime.Size = New System.Drawing.Size(62, 17)
        Me.rbUploadAnytime.TabIndex = 6
        Me.rbUploadAnytime.TabStop = True
        Me.rbUploadAnytime.Text = "Anytime"
        Me.rbUploadAnytime.UseVisualStyleBackColor = True
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(80, 223)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(144, 13)
        Me.Label32.TabIndex = 91
        Me.Label32.Text = "Change the display settings."
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(7, 202)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(41, 13)
        Me.Label31.TabIndex = 90
        Me.Label31.Text = "Display"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(107, 245)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(167, 13)
        Me.Label30.TabIndex = 4
        Me.Label30.Text = "Show PelvoLio system tray on startup"
        '
        'cbShowSystemTray
        '
        Me.cbShowSystemTray.AutoSize = True
        Me.cbShowSystemTray.Location = New System.Drawing.Point(86, 244)
        Me.cbShowSystemTray.Name = "cbShowSystemTray"
        Me.cbShowSystemTray.Size = New System.Drawing.Size(15, 14)
        Me.cbShowSystemTray.TabIndex = 4
        Me.cbShowSystemTray.UseVisualStyleBackColor = True
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(20, 223)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox6.TabIndex = 88
        Me.PictureBox6.TabStop = False
        '
        'txtUploadDomainName
        '
        Me.txtUploadDomainName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUploadDomainName.Location = New System.Drawing.Point(204, 44)
        Me.txtUploadDomainName.Name = "txtUploadDomainName"
        Me.txtUploadDomainName.Size = New System.Drawing.Size(158, 20)
        Me.txtUploadDomainName.TabIndex = 0
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(80, 47)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(43, 13)
        Me.Label27.TabIndex = 1
        Me.Label27.Text = "Domain"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(20, 304)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox2.TabIndex = 83
        Me.PictureBox2.TabStop = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(80, 304)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(222, 13)
        Me.Label13.TabIndex = 80
        Me.Label13.Text = "Change the time recordings will be uploaded."
        '
        'dtStopTime
        '
        Me.dtStopTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtStopTime.Location = New System.Drawing.Point(310, 343)
        Me.dtStopTime.Name = "dtStopTime"
        Me.dtStopTime.ShowUpDown = True
        Me.dtStopTime.Size = New System.Drawing.Size(90, 20)
        Me.dtStopTime.TabIndex = 9
        '
        'dtStartTime
        '
        Me.dtStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtStartTime.Location = New System.Drawing.Point(180, 343)
        Me.dtStartTime.Name = "dtStartTime"
        Me.dtStartTime.ShowUpDown = True
        Me.dtStartTime.Size = New System.Drawing.Size(90, 20)
        Me.dtStartTime.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(278, 343)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 20)
        Me.Label3.TabIndex = 79
        Me.Label3.Text = "and"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(7, 282)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(65, 13)
        Me.Label12.TabIndex = 77
        Me.Label12.Text = "Upload Time"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(20, 27)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.TabIndex = 76
        Me.PictureBox1.TabStop = False
        '
        'txtUploadPassword
        '
        Me.txtUploadPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUploadPassword.Location = New System.Drawing.Point(159, 97)
        Me.txtUploadPassword.Name = "txtUploadPassword"
        Me.txtUploadPassword.Size = New System.Drawing.Size(171, 20)
        Me.txtUploadPassword.TabIndex = 2
        Me.txtUploadPassword.UseSystemPasswordChar = True
        '
        'txtUploadUsername
        '
        Me.txtUploadUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUploadUsername.Location = New System.Drawing.Point(159, 71)
        Me.txtUploadUsername.Name = "txtUploadUsername"
        Me.txtUploadUsername.Size = New System.Drawing.Size(171, 20)
        Me.txtUploadUsername.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(80, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 75
        Me.Label2.Text = "Password"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(80, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Username"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(80, 27)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(268, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Change your PelvoLio account's username and password."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(7, 7)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(46, 13)
        Me.Label10.TabIndex = 70
        Me.Label10.Text = "Account"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(156, 46)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(50, 14)
        Me.Label28.TabIndex = 86
        Me.Label28.Text = "https://"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(363, 46)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(61, 14)
        Me.Label29.TabIndex = 87
        Me.Label29.Text = ".pelvolio.example"
        '
        'TabPageNetwork
        '
        Me.TabPageNetwork.Controls.Add(Me.Label17)
        Me.TabPageNetwork.Controls.Add(Me.Label36)
        Me.TabPageNetwork.Controls.Add(Me.Panel3)
        Me.TabPageNetwork.Controls.Add(Me.lnkPacketFilterHelp)
        Me.TabPageNetwork.Controls.Add(Me.Label53)
        Me.TabPageNetwork.Controls.Add(Me.txtNetworkPacketFilter)
        Me.TabPageNetwork.Controls.Add(Me.Label52)
        Me.TabPageNetwork.Controls.Add(Me.AdaptersCheckedListBox)
        Me.TabPageNetwork.Controls.Add(Me.rbAdaptersOnlySelectedRecord)
        Me.TabPageNetwork.Controls.Add(Me.rbAdaptersAllRecord)
        Me.TabPageNetwork.Controls.Add(Me.PictureBox9)
        Me.TabPageNetwork.Controls.Add(Me.Label39)
        Me.TabPageNetwork.Controls.Add(Me.Label40)
        Me.TabPageNetwork.Location = New System.Drawing.Point(4, 40)
        Me.TabPageNetwork.Name = "TabPageNetwork"
        Me.TabPageNetwork.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPageNetwork.Size = New System.Drawing.Size(471, 399)
        Me.TabPageNetwork.TabIndex = 3
        Me.TabPageNetwork.Text = "Network"
        Me.TabPageNetwork.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(84, 290)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(351, 13)
        Me.Label17.TabIndex = 114
        Me.Label17.Text = "When behind a NAT that can't be discovered, provide static IP address."
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(11, 268)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(159, 13)
        Me.Label36.TabIndex = 113
        Me.Label36.Text = "Advertised Endpoint IP Address"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.rbSIPEndpointIPAddressSTUN)
        Me.Panel3.Controls.Add(Me.txtSIPEndpointIPAddressManual)
        Me.Panel3.Controls.Add(Me.rbSIPEndpointIPAddressManual)
        Me.Panel3.Controls.Add(Me.rbSIPEndpointIPAddressLocal)
        Me.Panel3.Location = New System.Drawing.Point(84, 309)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(274, 70)
        Me.Panel3.TabIndex = 115
        '
        'rbSIPEndpointIPAddressSTUN
        '
        Me.rbSIPEndpointIPAddressSTUN.AutoSize = True
        Me.rbSIPEndpointIPAddressSTUN.Location = New System.Drawing.Point(2, 24)
        Me.rbSIPEndpointIPAddressSTUN.Name = "rbSIPEndpointIPAddressSTUN"
        Me.rbSIPEndpointIPAddressSTUN.Size = New System.Drawing.Size(254, 17)
        Me.rbSIPEndpointIPAddressSTUN.TabIndex = 104
        Me.rbSIPEndpointIPAddressSTUN.Text = "Automatically detect public IP address via STUN"
        Me.rbSIPEndpointIPAddressSTUN.UseVisualStyleBackColor = True
        '
        'txtSIPEndpointIPAddressManual
        '
        Me.txtSIPEndpointIPAddressManual.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSIPEndpointIPAddressManual.Location = New System.Drawing.Point(91, 46)
        Me.txtSIPEndpointIPAddressManual.Name = "txtSIPEndpointIPAddressManual"
        Me.txtSIPEndpointIPAddressManual.Size = New System.Drawing.Size(116, 20)
        Me.txtSIPEndpointIPAddressManual.TabIndex = 103
        '
        'rbSIPEndpointIPAddressManual
        '
        Me.rbSIPEndpointIPAddressManual.AutoSize = True
        Me.rbSIPEndpointIPAddressManual.Location = New System.Drawing.Point(2, 46)
        Me.rbSIPEndpointIPAddressManual.Name = "rbSIPEndpointIPAddressManual"
        Me.rbSIPEndpointIPAddressManual.Size = New System.Drawing.Size(87, 17)
        Me.rbSIPEndpointIPAddressManual.TabIndex = 102
        Me.rbSIPEndpointIPAddressManual.Text = "Override with"
        Me.rbSIPEndpointIPAddressManual.UseVisualStyleBackColor = True
        '
        'rbSIPEndpointIPAddressLocal
        '
        Me.rbSIPEndpointIPAddressLocal.AutoSize = True
        Me.rbSIPEndpointIPAddressLocal.Checked = True
        Me.rbSIPEndpointIPAddressLocal.Location = New System.Drawing.Point(2, 1)
        Me.rbSIPEndpointIPAddressLocal.Name = "rbSIPEndpointIPAddressLocal"
        Me.rbSIPEndpointIPAddressLocal.Size = New System.Drawing.Size(165, 17)
        Me.rbSIPEndpointIPAddressLocal.TabIndex = 101
        Me.rbSIPEndpointIPAddressLocal.TabStop = True
        Me.rbSIPEndpointIPAddressLocal.Text = "Use local machine IP address"
        Me.rbSIPEndpointIPAddressLocal.UseVisualStyleBackColor = True
        '
        'lnkPacketFilterHelp
        '
        Me.lnkPacketFilterHelp.AutoSize = True
        Me.lnkPacketFilterHelp.Location = New System.Drawing.Point(371, 207)
        Me.lnkPacketFilterHelp.Name = "lnkPacketFilterHelp"
        Me.lnkPacketFilterHelp.Size = New System.Drawing.Size(29, 13)
        Me.lnkPacketFilterHelp.TabIndex = 22
        Me.lnkPacketFilterHelp.TabStop = True
        Me.lnkPacketFilterHelp.Text = "Help"
        '
        'Label53
        '
        Me.Label53.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.Location = New System.Drawing.Point(84, 184)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(320, 36)
        Me.Label53.TabIndex = 112
        Me.Label53.Text = "Filter network traffic. Can be useful for filtering only calls from one LAN segme" &
    "nt."
        '
        'txtNetworkPacketFilter
        '
        Me.txtNetworkPacketFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNetworkPacketFilter.Location = New System.Drawing.Point(101, 225)
        Me.txtNetworkPacketFilter.Name = "txtNetworkPacketFilter"
        Me.txtNetworkPacketFilter.Size = New System.Drawing.Size(300, 20)
        Me.txtNetworkPacketFilter.TabIndex = 3
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(11, 161)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(66, 13)
        Me.Label52.TabIndex = 110
        Me.Label52.Text = "Packet Filter"
        '
        'AdaptersCheckedListBox
        '
        Me.AdaptersCheckedListBox.CheckOnClick = True
        Me.AdaptersCheckedListBox.FormattingEnabled = True
        Me.AdaptersCheckedListBox.HorizontalScrollbar = True
        Me.AdaptersCheckedListBox.Location = New System.Drawing.Point(101, 85)
        Me.AdaptersCheckedListBox.Name = "AdaptersCheckedListBox"
        Me.AdaptersCheckedListBox.Size = New System.Drawing.Size(299, 49)
        Me.AdaptersCheckedListBox.TabIndex = 2
        '
        'rbAdaptersOnlySelectedRecord
        '
        Me.rbAdaptersOnlySelectedRecord.AutoSize = True
        Me.rbAdaptersOnlySelectedRecord.Location = New System.Drawing.Point(83, 63)
        Me.rbAdaptersOnlySelectedRecord.Name = "rbAdaptersOnlySelectedRecord"
        Me.rbAdaptersOnlySelectedRecord.Size = New System.Drawing.Size(160, 17)
        Me.rbAdaptersOnlySelectedRecord.TabIndex = 1
        Me.rbAdaptersOnlySelectedRecord.Text = "Only the selected adapters ;-"
        Me.rbAdaptersOnlySelectedRecord.UseVisualStyleBackColor = True
        '
        'rbAdaptersAllRecord
        '
        Me.rbAdaptersAllRecord.AutoSize = True
        Me.rbAdaptersAllRecord.Checked = True
        Me.rbAdaptersAllRecord.Location = New System.Drawing.Point(83, 43)
        Me.rbAdaptersAllRecord.Name = "rbAdaptersAllRecord"
        Me.rbAdaptersAllRecord.Size = New System.Drawing.Size(36, 17)
        Me.rbAdaptersAllRecord.TabIndex = 0
        Me.rbAdaptersAllRecord.TabStop = True
        Me.rbAdaptersAllRecord.Text = "All"
        Me.rbAdaptersAllRecord.UseVisualStyleBackColor = True
        '
        'PictureBox9
        '
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(20, 27)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox9.TabIndex = 97
        Me.PictureBox9.TabStop = False
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(80, 27)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(300, 13)
        Me.Label39.TabIndex = 96
        Me.Label39.Text = "Change which network adapters will monitor and record calls."
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(7, 7)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(51, 13)
        Me.Label40.TabIndex = 95
        Me.Label40.Text = "Adapters"
        '
        'TabPageSIPEndpoint
        '
        Me.TabPageSIPEndpoint.Controls.Add(Me.Panel5)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label60)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label59)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label51)
        Me.TabPageSIPEndpoint.Controls.Add(Me.txtSIPRECTLSCertificatePfxPassword)
        Me.TabPageSIPEndpoint.Controls.Add(Me.btnSIPRECSSLCertificatePathChange)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label48)
        Me.TabPageSIPEndpoint.Controls.Add(Me.txtSIPRECTLSCertificatePfxFilename)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label50)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label15)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label37)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label9)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label16)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label4)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Label8)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Panel1)
        Me.TabPageSIPEndpoint.Controls.Add(Me.Panel2)
        Me.TabPageSIPEndpoint.Location = New System.Drawing.Point(4, 40)
        Me.TabPageSIPEndpoint.Name = "TabPageSIPEndpoint"
        Me.TabPageSIPEndpoint.Size = New System.Drawing.Size(471, 399)
        Me.TabPageSIPEndpoint.TabIndex = 9
        Me.TabPageSIPEndpoint.Text = "SIP Endpoint"
        Me.TabPageSIPEndpoint.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.txtSIPRECTLSPort)
        Me.Panel5.Controls.Add(Me.rbSIPRECTLSPortYes)
        Me.Panel5.Controls.Add(Me.rbSIPRECTLSPortNo)
        Me.Panel5.Location = New System.Drawing.Point(82, 260)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(166, 51)
        Me.Panel5.TabIndex = 103
        '
        'txtSIPRECTLSPort
        '
        Me.txtSIPRECTLSPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSIPRECTLSPort.Location = New System.Drawing.Point(91, 26)
        Me.txtSIPRECTLSPort.Name = "txtSIPRECTLSPort"
        Me.txtSIPRECTLSPort.Size = New System.Drawing.Size(51, 20)
        Me.txtSIPRECTLSPort.TabIndex = 98
        '
        'rbSIPRECTLSPortYes
        '
        Me.rbSIPRECTLSPortYes.AutoSize = True
        Me.rbSIPRECTLSPortYes.Location = New System.Drawing.Point(3, 26)
        Me.rbSIPRECTLSPortYes.Name = "rbSIPRECTLSPortYes"
        Me.rbSIPRECTLSPortYes.Size = New System.Drawing.Size(82, 17)
        Me.rbSIPRECTLSPortYes.TabIndex = 97
        Me.rbSIPRECTLSPortYes.Text = "Yes, on port"
        Me.rbSIPRECTLSPortYes.UseVisualStyleBackColor = True
        '
        'rbSIPRECTLSPortNo
        '
        Me.rbSIPRECTLSPortNo.AutoSize = True
        Me.rbSIPRECTLSPortNo.Checked = True
        Me.rbSIPRECTLSPortNo.Location = New System.Drawing.Point(3, 3)
        Me.rbSIPRECTLSPortNo.Name = "rbSIPRECTLSPortNo"
        Me.rbSIPRECTLSPortNo.Size = New System.Drawing.Size(39, 17)
        Me.rbSIPRECTLSPortNo.TabIndex = 96
        Me.rbSIPRECTLSPortNo.TabStop = True
        Me.rbSIPRECTLSPortNo.Text = "No"
        Me.rbSIPRECTLSPortNo.UseVisualStyleBackColor = True
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label60.Location = New System.Drawing.Point(79, 246)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(214, 13)
        Me.Label60.TabIndex = 128
        Me.Label60.Text = "Listen and respond to traffic on a TLS port."
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label59.Location = New System.Drawing.Point(8, 235)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(54, 13)
        Me.Label59.TabIndex = 127
        Me.Label59.Text = "TLS Client"
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(80, 374)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(53, 13)
        Me.Label51.TabIndex = 126
        Me.Label51.Text = "Password"
        '
        'txtSIPRECTLSCertificatePfxPassword
        '
        Me.txtSIPRECTLSCertificatePfxPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSIPRECTLSCertificatePfxPassword.Location = New System.Drawing.Point(139, 372)
        Me.txtSIPRECTLSCertificatePfxPassword.Name = "txtSIPRECTLSCertificatePfxPassword"
        Me.txtSIPRECTLSCertificatePfxPassword.Size = New System.Drawing.Size(169, 20)
        Me.txtSIPRECTLSCertificatePfxPassword.TabIndex = 125
        Me.txtSIPRECTLSCertificatePfxPassword.UseSystemPasswordChar = True
        '
        'btnSIPRECSSLCertificatePathChange
        '
        Me.btnSIPRECSSLCertificatePathChange.Location = New System.Drawing.Point(385, 348)
        Me.btnSIPRECSSLCertificatePathChange.Name = "btnSIPRECSSLCertificatePathChange"
        Me.btnSIPRECSSLCertificatePathChange.Size = New System.Drawing.Size(30, 20)
        Me.btnSIPRECSSLCertificatePathChange.TabIndex = 124
        Me.btnSIPRECSSLCertificatePathChange.Text = "..."
        Me.btnSIPRECSSLCertificatePathChange.UseVisualStyleBackColor = True
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(76, 328)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(303, 18)
        Me.Label48.TabIndex = 115
        Me.Label48.Text = "When using SSL/TLS, what certificate (*.pfx) to use"
        '
        'txtSIPRECTLSCertificatePfxFilename
        '
        Me.txtSIPRECTLSCertificatePfxFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSIPRECTLSCertificatePfxFilename.Location = New System.Drawing.Point(79, 348)
        Me.txtSIPRECTLSCertificatePfxFilename.Name = "txtSIPRECTLSCertificatePfxFilename"
        Me.txtSIPRECTLSCertificatePfxFilename.Size = New System.Drawing.Size(300, 20)
        Me.txtSIPRECTLSCertificatePfxFilename.TabIndex = 113
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(8, 312)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(77, 13)
        Me.Label50.TabIndex = 114
        Me.Label50.Text = "SSL Certificate"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 39)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(404, 41)
        Me.Label15.TabIndex = 106
        Me.Label15.Text = "As well as a generic SIP trunk, this feature can also record traffic from a BroadS" &
    "oft SIPREC, CUCM SIPREC active recording and Sonus SIPREC."
        '
        'Label37
        '
        Me.Label37.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(8, 4)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(404, 41)
        Me.Label37.TabIndex = 104
        Me.Label37.Text = "When acting as a SIP Endpoint this recording client can terminate calls as a SIP t" &
    "runk. This is NOT required when you are recording SIP calls via a SPAN / mirror." &
    ""
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(79, 169)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(216, 13)
        Me.Label9.TabIndex = 94
        Me.Label9.Text = "Listen and respond to traffic on a TCP port."
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(8, 159)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(56, 13)
        Me.Label16.TabIndex = 93
        Me.Label16.Text = "TCP Client"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(79, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(217, 13)
        Me.Label4.TabIndex = 88
        Me.Label4.Text = "Listen and respond to traffic on a UDP port."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(57, 13)
        Me.Label8.TabIndex = 87
        Me.Label8.Text = "UDP Client"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtSIPRECUDPPort)
        Me.Panel1.Controls.Add(Me.rbSIPRECUDPPortYes)
        Me.Panel1.Controls.Add(Me.rbSIPRECUDPPortNo)
        Me.Panel1.Location = New System.Drawing.Point(82, 109)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(166, 48)
        Me.Panel1.TabIndex = 101
        '
        'txtSIPRECUDPPort
        '
        Me.txtSIPRECUDPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSIPRECUDPPort.Location = New System.Drawing.Point(92, 26)
        Me.txtSIPRECUDPPort.Name = "txtSIPRECUDPPort"
        Me.txtSIPRECUDPPort.Size = New System.Drawing.Size(51, 20)
        Me.txtSIPRECUDPPort.TabIndex = 93
        '
        'rbSIPRECUDPPortYes
        '
        Me.rbSIPRECUDPPortYes.AutoSize = True
        Me.rbSIPRECUDPPortYes.Location = New System.Drawing.Point(4, 26)
        Me.rbSIPRECUDPPortYes.Name = "rbSIPRECUDPPortYes"
        Me.rbSIPRECUDPPortYes.Size = New System.Drawing.Size(82, 17)
        Me.rbSIPRECUDPPortYes.TabIndex = 92
        Me.rbSIPRECUDPPortYes.Text = "Yes, on port"
        Me.rbSIPRECUDPPortYes.UseVisualStyleBackColor = True
        '
        'rbSIPRECUDPPortNo
        '
        Me.rbSIPRECUDPPortNo.AutoSize = True
        Me.rbSIPRECUDPPortNo.Checked = True
        Me.rbSIPRECUDPPortNo.Location = New System.Drawing.Point(4, 4)
        Me.rbSIPRECUDPPortNo.Name = "rbSIPRECUDPPortNo"
        Me.rbSIPRECUDPPortNo.Size = New System.Drawing.Size(39, 17)
        Me.rbSIPRECUDPPortNo.TabIndex = 91
        Me.rbSIPRECUDPPortNo.TabStop = True
        Me.rbSIPRECUDPPortNo.Text = "No"
        Me.rbSIPRECUDPPortNo.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtSIPRECTCPPort)
        Me.Panel2.Controls.Add(Me.rbSIPRECTCPPortYes)
        Me.Panel2.Controls.Add(Me.rbSIPRECTCPPortNo)
        Me.Panel2.Location = New System.Drawing.Point(82, 184)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(166, 48)
        Me.Panel2.TabIndex = 102
        '
        'txtSIPRECTCPPort
        '
        Me.txtSIPRECTCPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSIPRECTCPPort.Location = New System.Drawing.Point(91, 26)
        Me.txtSIPRECTCPPort.Name = "txtSIPRECTCPPort"
        Me.txtSIPRECTCPPort.Size = New System.Drawing.Size(51, 20)
        Me.txtSIPRECTCPPort.TabIndex = 98
        '
        'rbSIPRECTCPPortYes
        '
        Me.rbSIPRECTCPPortYes.AutoSize = True
        Me.rbSIPRECTCPPortYes.Location = New System.Drawing.Point(3, 26)
        Me.rbSIPRECTCPPortYes.Name = "rbSIPRECTCPPortYes"
        Me.rbSIPRECTCPPortYes.Size = New System.Drawing.Size(82, 17)
        Me.rbSIPRECTCPPortYes.TabIndex = 97
        Me.rbSIPRECTCPPortYes.Text = "Yes, on port"
        Me.rbSIPRECTCPPortYes.UseVisualStyleBackColor = True
        '
        'rbSIPRECTCPPortNo
        '
        Me.rbSIPRECTCPPortNo.AutoSize = True
        Me.rbSIPRECTCPPortNo.Checked = True
        Me.rbSIPRECTCPPortNo.Location = New System.Drawing.Point(3, 3)
        Me.rbSIPRECTCPPortNo.Name = "rbSIPRECTCPPortNo"
        Me.rbSIPRECTCPPortNo.Size = New System.Drawing.Size(39, 17)
        Me.rbSIPRECTCPPortNo.TabIndex = 96
        Me.rbSIPRECTCPPortNo.TabStop = True
        Me.rbSIPRECTCPPortNo.Text = "No"
        Me.rbSIPRECTCPPortNo.UseVisualStyleBackColor = True
        '
        'TabPageRemoteCapture
        '
        Me.TabPageRemoteCapture.Controls.Add(Me.gridRemoteConnections)
        Me.TabPageRemoteCapture.Controls.Add(Me.btnAddRemoteServer)
        Me.TabPageRemoteCapture.Controls.Add(Me.Label45)
        Me.TabPageRemoteCapture.Controls.Add(Me.lnkRemoteCapturePacketFilterHelp)
        Me.TabPageRemoteCapture.Controls.Add(Me.Label41)
        Me.TabPageRemoteCapture.Controls.Add(Me.txtRemoteCapturePacketFilter)
        Me.TabPageRemoteCapture.Controls.Add(Me.Label44)
        Me.TabPageRemoteCapture.Controls.Add(Me.Label6)
        Me.TabPageRemoteCapture.Location = New System.Drawing.Point(4, 40)
        Me.TabPageRemoteCapture.Name = "TabPageRemoteCapture"
        Me.TabPageRemoteCapture.Size = New System.Drawing.Size(471, 399)
        Me.TabPageRemoteCapture.TabIndex = 10
        Me.TabPageRemoteCapture.Text = "Remote Capture"
        Me.TabPageRemoteCapture.UseVisualStyleBackColor = True
        '
        'gridRemoteConnections
        '
        Me.gridRemoteConnections.AllowUserToAddRows = False
        Me.gridRemoteConnections.AllowUserToDeleteRows = False
        Me.gridRemoteConnections.ColumnHeadersHeight = 29
        Me.gridRemoteConnections.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Edit, Me.Delete, Me.Server, Me.Username, Me.Password, Me.PrivateKey})
        Me.gridRemoteConnections.Location = New System.Drawing.Point(18, 87)
        Me.gridRemoteConnections.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.gridRemoteConnections.MultiSelect = False
        Me.gridRemoteConnections.Name = "gridRemoteConnections"
        Me.gridRemoteConnections.ReadOnly = True
        Me.gridRemoteConnections.RowHeadersWidth = 51
        Me.gridRemoteConnections.RowTemplate.Height = 24
        Me.gridRemoteConnections.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.gridRemoteConnections.Size = New System.Drawing.Size(452, 161)
        Me.gridRemoteConnections.TabIndex = 120
        '
        'Edit
        '
        Me.Edit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Edit.HeaderText = ""
        Me.Edit.MinimumWidth = 6
        Me.Edit.Name = "Edit"
        Me.Edit.ReadOnly = True
        Me.Edit.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Edit.Text = "Edit"
        Me.Edit.UseColumnTextForButtonValue = True
        '
        'Delete
        '
        Me.Delete.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Delete.HeaderText = ""
        Me.Delete.MinimumWidth = 6
        Me.Delete.Name = "Delete"
        Me.Delete.ReadOnly = True
        Me.Delete.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Delete.Text = "Delete"
        Me.Delete.UseColumnTextForButtonValue = True
        '
        'Server
        '
        Me.Server.DataPropertyName = "RemoteCaptureServername"
        Me.Server.HeaderText = "Server"
        Me.Server.MinimumWidth = 6
        Me.Server.Name = "Server"
        Me.Server.ReadOnly = True
        Me.Server.Width = 125
        '
        'Username
        '
        Me.Username.DataPropertyName = "RemoteCaptureUsername"
        Me.Username.HeaderText = "Username"
        Me.Username.MinimumWidth = 6
        Me.Username.Name = "Username"
        Me.Username.ReadOnly = True
        Me.Username.Width = 125
        '
        'Password
        '
        Me.Password.DataPropertyName = "RemoteCaptureAuthPassword"
        Me.Password.HeaderText = "Password"
        Me.Password.MinimumWidth = 6
        Me.Password.Name = "Password"
        Me.Password.ReadOnly = True
        Me.Password.Visible = False
        Me.Password.Width = 125
        '
        'PrivateKey
        '
        Me.PrivateKey.DataPropertyName = "RemoteCaptureAuthPrivateKey"
        Me.PrivateKey.HeaderText = "PrivateKey"
        Me.PrivateKey.MinimumWidth = 6
        Me.PrivateKey.Name = "PrivateKey"
        Me.PrivateKey.ReadOnly = True
        Me.PrivateKey.Visible = False
        Me.PrivateKey.Width = 125
        '
        'btnAddRemoteServer
        '
        Me.btnAddRemoteServer.Location = New System.Drawing.Point(18, 253)
        Me.btnAddRemoteServer.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnAddRemoteServer.Name = "btnAddRemoteServer"
        Me.btnAddRemoteServer.Size = New System.Drawing.Size(122, 28)
        Me.btnAddRemoteServer.TabIndex = 119
        Me.btnAddRemoteServer.Text = "Add Remote Server"
        Me.btnAddRemoteServer.UseVisualStyleBackColor = True
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(16, 62)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(92, 13)
        Me.Label45.TabIndex = 117
        Me.Label45.Text = "Remote Server(s)"
        '
        'lnkRemoteCapturePacketFilterHelp
        '
        Me.lnkRemoteCapturePacketFilterHelp.AutoSize = True
        Me.lnkRemoteCapturePacketFilterHelp.Location = New System.Drawing.Point(376, 347)
        Me.lnkRemoteCapturePacketFilterHelp.Name = "lnkRemoteCapturePacketFilterHelp"
        Me.lnkRemoteCapturePacketFilterHelp.Size = New System.Drawing.Size(29, 13)
        Me.lnkRemoteCapturePacketFilterHelp.TabIndex = 114
        Me.lnkRemoteCapturePacketFilterHelp.TabStop = True
        Me.lnkRemoteCapturePacketFilterHelp.Text = "Help"
        '
        'Label41
        '
        Me.Label41.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(89, 324)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(320, 36)
        Me.Label41.TabIndex = 116
        Me.Label41.Text = "Filter network traffic. Can be useful for filtering only calls from one LAN segme" &
    "nt."
        '
        'txtRemoteCapturePacketFilter
        '
        Me.txtRemoteCapturePacketFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRemoteCapturePacketFilter.Location = New System.Drawing.Point(106, 365)
        Me.txtRemoteCapturePacketFilter.Name = "txtRemoteCapturePacketFilter"
        Me.txtRemoteCapturePacketFilter.Size = New System.Drawing.Size(300, 20)
        Me.txtRemoteCapturePacketFilter.TabIndex = 113
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(16, 301)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(66, 13)
        Me.Label44.TabIndex = 115
        Me.Label44.Text = "Packet Filter"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(16, 12)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(404, 41)
        Me.Label6.TabIndex = 105
        Me.Label6.Text = "A network capture can gathered real-time from a remote Linux server via a secure " &
    "SSH connection."
        '
        'TabPageWebProxy
        '
        Me.TabPageWebProxy.Controls.Add(Me.Authentication)
        Me.TabPageWebProxy.Controls.Add(Me.PictureBox5)
        Me.TabPageWebProxy.Controls.Add(Me.txtProxyPort)
        Me.TabPageWebProxy.Controls.Add(Me.Label21)
        Me.TabPageWebProxy.Controls.Add(Me.txtProxyServername)
        Me.TabPageWebProxy.Controls.Add(Me.Label20)
        Me.TabPageWebProxy.Controls.Add(Me.Label19)
        Me.TabPageWebProxy.Controls.Add(Me.Label18)
        Me.TabPageWebProxy.Location = New System.Drawing.Point(4, 40)
        Me.TabPageWebProxy.Name = "TabPageWebProxy"
        Me.TabPageWebProxy.Size = New System.Drawing.Size(471, 399)
        Me.TabPageWebProxy.TabIndex = 13
        Me.TabPageWebProxy.Text = "Web Proxy"
        Me.TabPageWebProxy.UseVisualStyleBackColor = True
        '
        'Authentication
        '
        Me.Authentication.Controls.Add(Me.txtProxyAuthDomain)
        Me.Authentication.Controls.Add(Me.Label24)
        Me.Authentication.Controls.Add(Me.txtProxyAuthPassword)
        Me.Authentication.Controls.Add(Me.Label23)
        Me.Authentication.Controls.Add(Me.txtProxyAuthUsername)
        Me.Authentication.Controls.Add(Me.Label22)
        Me.Authentication.Location = New System.Drawing.Point(84, 89)
        Me.Authentication.Name = "Authentication"
        Me.Authentication.Size = New System.Drawing.Size(199, 102)
        Me.Authentication.TabIndex = 80
        Me.Authentication.TabStop = False
        Me.Authentication.Text = "Authentication"
        '
        'txtProxyAuthDomain
        '
        Me.txtProxyAuthDomain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyAuthDomain.Location = New System.Drawing.Point(76, 17)
        Me.txtProxyAuthDomain.Name = "txtProxyAuthDomain"
        Me.txtProxyAuthDomain.Size = New System.Drawing.Size(103, 20)
        Me.txtProxyAuthDomain.TabIndex = 32
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(15, 24)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(43, 13)
        Me.Label24.TabIndex = 84
        Me.Label24.Text = "Domain"
        '
        'txtProxyAuthPassword
        '
        Me.txtProxyAuthPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyAuthPassword.Location = New System.Drawing.Point(76, 69)
        Me.txtProxyAuthPassword.Name = "txtProxyAuthPassword"
        Me.txtProxyAuthPassword.Size = New System.Drawing.Size(104, 20)
        Me.txtProxyAuthPassword.TabIndex = 34
        Me.txtProxyAuthPassword.UseSystemPasswordChar = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(15, 72)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(53, 13)
        Me.Label23.TabIndex = 83
        Me.Label23.Text = "Password"
        '
        'txtProxyAuthUsername
        '
        Me.txtProxyAuthUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyAuthUsername.Location = New System.Drawing.Point(76, 43)
        Me.txtProxyAuthUsername.Name = "txtProxyAuthUsername"
        Me.txtProxyAuthUsername.Size = New System.Drawing.Size(104, 20)
        Me.txtProxyAuthUsername.TabIndex = 33
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(15, 50)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(55, 13)
        Me.Label22.TabIndex = 82
        Me.Label22.Text = "Username"
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(24, 35)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox5.TabIndex = 87
        Me.PictureBox5.TabStop = False
        '
        'txtProxyPort
        '
        Me.txtProxyPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyPort.Location = New System.Drawing.Point(334, 55)
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(55, 20)
        Me.txtProxyPort.TabIndex = 82
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(305, 58)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(25, 13)
        Me.Label21.TabIndex = 86
        Me.Label21.Text = "port"
        '
        'txtProxyServername
        '
        Me.txtProxyServername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyServername.Location = New System.Drawing.Point(128, 55)
        Me.txtProxyServername.Name = "txtProxyServername"
        Me.txtProxyServername.Size = New System.Drawing.Size(171, 20)
        Me.txtProxyServername.TabIndex = 81
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(84, 58)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(38, 13)
        Me.Label20.TabIndex = 85
        Me.Label20.Text = "Server"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(84, 35)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(209, 13)
        Me.Label19.TabIndex = 84
        Me.Label19.Text = "Change your web proxy. (Usually empty)."
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(11, 15)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(60, 13)
        Me.Label18.TabIndex = 83
        Me.Label18.Text = "Web Proxy"
        '
        'TabPageLogging
        '
        Me.TabPageLogging.Controls.Add(Me.btnPathChange)
        Me.TabPageLogging.Controls.Add(Me.Label34)
        Me.TabPageLogging.Controls.Add(Me.Label35)
        Me.TabPageLogging.Controls.Add(Me.txtLogPath)
        Me.TabPageLogging.Controls.Add(Me.btnLogPathPath)
        Me.TabPageLogging.Controls.Add(Me.btnLogPathDefault)
        Me.TabPageLogging.Controls.Add(Me.lblOtherPackets)
        Me.TabPageLogging.Controls.Add(Me.Label46)
        Me.TabPageLogging.Controls.Add(Me.Label33)
        Me.TabPageLogging.Controls.Add(Me.PictureBox7)
        Me.TabPageLogging.Controls.Add(Me.Label25)
        Me.TabPageLogging.Controls.Add(Me.btnLogOpen)
        Me.TabPageLogging.Controls.Add(Me.Label5)
        Me.TabPageLogging.Controls.Add(Me.cbWritePcapOther)
        Me.TabPageLogging.Controls.Add(Me.Label7)
        Me.TabPageLogging.Controls.Add(Me.cbDebugEnabled)
        Me.TabPageLogging.Controls.Add(Me.cbWritePcapVoIP)
        Me.TabPageLogging.Controls.Add(Me.ddRetentionDays)
        Me.TabPageLogging.Location = New System.Drawing.Point(4, 40)
        Me.TabPageLogging.Name = "TabPageLogging"
        Me.TabPageLogging.Size = New System.Drawing.Size(471, 399)
        Me.TabPageLogging.TabIndex = 12
        Me.TabPageLogging.Text = "Logging"
        Me.TabPageLogging.UseVisualStyleBackColor = True
        '
        'btnPathChange
        '
        Me.btnPathChange.Location = New System.Drawing.Point(396, 90)
        Me.btnPathChange.Name = "btnPathChange"
        Me.btnPathChange.Size = New System.Drawing.Size(30, 20)
        Me.btnPathChange.TabIndex = 123
        Me.btnPathChange.Text = "..."
        Me.btnPathChange.UseVisualStyleBackColor = True
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(85, 36)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(217, 13)
        Me.Label34.TabIndex = 133
        Me.Label34.Text = "Change the log files to be used for support."
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(257, 126)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(46, 13)
        Me.Label35.TabIndex = 131
        Me.Label35.Text = "Verbose"
        '
        'txtLogPath
        '
        Me.txtLogPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLogPath.Location = New System.Drawing.Point(220, 90)
        Me.txtLogPath.Name = "txtLogPath"
        Me.txtLogPath.Size = New System.Drawing.Size(170, 20)
        Me.txtLogPath.TabIndex = 122
        '
        'btnLogPathPath
        '
        Me.btnLogPathPath.AutoSize = True
        Me.btnLogPathPath.Location = New System.Drawing.Point(127, 90)
        Me.btnLogPathPath.Name = "btnLogPathPath"
        Me.btnLogPathPath.Size = New System.Drawing.Size(87, 17)
        Me.btnLogPathPath.TabIndex = 121
        Me.btnLogPathPath.Text = "User Defined"
        Me.btnLogPathPath.UseVisualStyleBackColor = True
        '
        'btnLogPathDefault
        '
        Me.btnLogPathDefault.AutoSize = True
        Me.btnLogPathDefault.Checked = True
        Me.btnLogPathDefault.Location = New System.Drawing.Point(127, 67)
        Me.btnLogPathDefault.Name = "btnLogPathDefault"
        Me.btnLogPathDefault.Size = New System.Drawing.Size(59, 17)
        Me.btnLogPathDefault.TabIndex = 120
        Me.btnLogPathDefault.TabStop = True
        Me.btnLogPathDefault.Text = "Default"
        Me.btnLogPathDefault.UseVisualStyleBackColor = True
        '
        'lblOtherPackets
        '
        Me.lblOtherPackets.AutoSize = True
        Me.lblOtherPackets.Location = New System.Drawing.Point(228, 150)
        Me.lblOtherPackets.Name = "lblOtherPackets"
        Me.lblOtherPackets.Size = New System.Drawing.Size(75, 13)
        Me.lblOtherPackets.TabIndex = 136
        Me.lblOtherPackets.Text = "Other Packets"
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(92, 67)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(29, 13)
        Me.Label46.TabIndex = 137
        Me.Label46.Text = "Path"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(12, 16)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(44, 13)
        Me.Label33.TabIndex = 129
        Me.Label33.Text = "Logging"
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(25, 36)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox7.TabIndex = 130
        Me.PictureBox7.TabStop = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(89, 151)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(72, 13)
        Me.Label25.TabIndex = 132
        Me.Label25.Text = "VoIP Packets"
        '
        'btnLogOpen
        '
        Me.btnLogOpen.Location = New System.Drawing.Point(363, 141)
        Me.btnLogOpen.Name = "btnLogOpen"
        Me.btnLogOpen.Size = New System.Drawing.Size(63, 23)
        Me.btnLogOpen.TabIndex = 128
        Me.btnLogOpen.Text = "Open"
        Me.btnLogOpen.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(89, 123)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 13)
        Me.Label5.TabIndex = 134
        Me.Label5.Text = "Retention"
        '
        'cbWritePcapOther
        '
        Me.cbWritePcapOther.AutoSize = True
        Me.cbWritePcapOther.Location = New System.Drawing.Point(316, 150)
        Me.cbWritePcapOther.Name = "cbWritePcapOther"
        Me.cbWritePcapOther.Size = New System.Drawing.Size(15, 14)
        Me.cbWritePcapOther.TabIndex = 127
        Me.cbWritePcapOther.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(206, 126)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 135
        Me.Label7.Text = "days"
        '
        'cbDebugEnabled
        '
        Me.cbDebugEnabled.AutoSize = True
        Me.cbDebugEnabled.Location = New System.Drawing.Point(316, 126)
        Me.cbDebugEnabled.Name = "cbDebugEnabled"
        Me.cbDebugEnabled.Size = New System.Drawing.Size(15, 14)
        Me.cbDebugEnabled.TabIndex = 125
        Me.cbDebugEnabled.UseVisualStyleBackColor = True
        '
        'cbWritePcapVoIP
        '
        Me.cbWritePcapVoIP.AutoSize = True
        Me.cbWritePcapVoIP.Location = New System.Drawing.Point(169, 150)
        Me.cbWritePcapVoIP.Name = "cbWritePcapVoIP"
        Me.cbWritePcapVoIP.Size = New System.Drawing.Size(15, 14)
        Me.cbWritePcapVoIP.TabIndex = 126
        Me.cbWritePcapVoIP.UseVisualStyleBackColor = True
        '
        'ddRetentionDays
        '
        Me.ddRetentionDays.FormattingEnabled = True
        Me.ddRetentionDays.Items.AddRange(New Object() {"1", "7", "30", "90", "365"})
        Me.ddRetentionDays.Location = New System.Drawing.Point(148, 123)
        Me.ddRetentionDays.Name = "ddRetentionDays"
        Me.ddRetentionDays.Size = New System.Drawing.Size(52, 21)
        Me.ddRetentionDays.TabIndex = 124
        '
        'TabPageAdvanced
        '
        Me.TabPageAdvanced.Controls.Add(Me.cbLanRawRTP)
        Me.TabPageAdvanced.Controls.Add(Me.ddConcurrentUploadThreads)
        Me.TabPageAdvanced.Controls.Add(Me.Label73)
        Me.TabPageAdvanced.Controls.Add(Me.PictureBox3)
        Me.TabPageAdvanced.Controls.Add(Me.Label14)
        Me.TabPageAdvanced.Location = New System.Drawing.Point(4, 40)
        Me.TabPageAdvanced.Name = "TabPageAdvanced"
        Me.TabPageAdvanced.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPageAdvanced.Size = New System.Drawing.Size(471, 399)
        Me.TabPageAdvanced.TabIndex = 1
        Me.TabPageAdvanced.Text = "Advanced"
        Me.TabPageAdvanced.UseVisualStyleBackColor = True
        '
        'cbLanRawRTP
        '
        Me.cbLanRawRTP.AutoSize = True
        Me.cbLanRawRTP.Location = New System.Drawing.Point(26, 363)
        Me.cbLanRawRTP.Name = "cbLanRawRTP"
        Me.cbLanRawRTP.Size = New System.Drawing.Size(150, 17)
        Me.cbLanRawRTP.TabIndex = 119
        Me.cbLanRawRTP.Text = "Record Raw RTP streams"
        Me.cbLanRawRTP.UseVisualStyleBackColor = True
        Me.cbLanRawRTP.Visible = False
        '
        'ddConcurrentUploadThreads
        '
        Me.ddConcurrentUploadThreads.FormattingEnabled = True
        Me.ddConcurrentUploadThreads.Items.AddRange(New Object() {"1", "2", "4", "8"})
        Me.ddConcurrentUploadThreads.Location = New System.Drawing.Point(229, 38)
        Me.ddConcurrentUploadThreads.Name = "ddConcurrentUploadThreads"
        Me.ddConcurrentUploadThreads.Size = New System.Drawing.Size(49, 21)
        Me.ddConcurrentUploadThreads.TabIndex = 118
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Location = New System.Drawing.Point(91, 41)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(132, 13)
        Me.Label73.TabIndex = 117
        Me.Label73.Text = "Concurrent upload threads"
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(26, 35)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox3.TabIndex = 116
        Me.PictureBox3.TabStop = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(14, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(57, 13)
        Me.Label14.TabIndex = 115
        Me.Label14.Text = "Bandwidth"
        '
        'TabPageArchive
        '
        Me.TabPageArchive.Controls.Add(Me.ddArchiveMaxSizeBytes)
        Me.TabPageArchive.Controls.Add(Me.Label65)
        Me.TabPageArchive.Controls.Add(Me.Label63)
        Me.TabPageArchive.Controls.Add(Me.btnArchiveLocalPathChange)
        Me.TabPageArchive.Controls.Add(Me.txtArchiveLocalPath)
        Me.TabPageArchive.Controls.Add(Me.btnArchiveLocalPathEnabled)
        Me.TabPageArchive.Controls.Add(Me.btnArchiveLocalPathDisabled)
        Me.TabPageArchive.Controls.Add(Me.Label62)
        Me.TabPageArchive.Controls.Add(Me.PictureBox15)
        Me.TabPageArchive.Location = New System.Drawing.Point(4, 40)
        Me.TabPageArchive.Name = "TabPageArchive"
        Me.TabPageArchive.Size = New System.Drawing.Size(471, 399)
        Me.TabPageArchive.TabIndex = 6
        Me.TabPageArchive.Text = "Archive"
        Me.TabPageArchive.UseVisualStyleBackColor = True
        '
        'ddArchiveMaxSizeBytes
        '
        Me.ddArchiveMaxSizeBytes.FormattingEnabled = True
        Me.ddArchiveMaxSizeBytes.Items.AddRange(New Object() {"CD-ROM (700MB)", "DVD-ROM (4.3GB)", "DVD-ROM Dual Layer (7.9GB)"})
        Me.ddArchiveMaxSizeBytes.Location = New System.Drawing.Point(210, 128)
        Me.ddArchiveMaxSizeBytes.Name = "ddArchiveMaxSizeBytes"
        Me.ddArchiveMaxSizeBytes.Size = New System.Drawing.Size(175, 21)
        Me.ddArchiveMaxSizeBytes.TabIndex = 4
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(77, 131)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(126, 13)
        Me.Label65.TabIndex = 91
        Me.Label65.Text = "Maximum archive file size"
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(76, 27)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(320, 39)
        Me.Label63.TabIndex = 89
        Me.Label63.Text = "When uploading calls, also store a copy within local zip file(s)." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These" &
    " can then be used to comply with your legal and compliance" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "regulations."
        '
        'btnArchiveLocalPathChange
        '
        Me.btnArchiveLocalPathChange.Location = New System.Drawing.Point(391, 95)
        Me.btnArchiveLocalPathChange.Name = "btnArchiveLocalPathChange"
        Me.btnArchiveLocalPathChange.Size = New System.Drawing.Size(30, 20)
        Me.btnArchiveLocalPathChange.TabIndex = 3
        Me.btnArchiveLocalPathChange.Text = "..."
        Me.btnArchiveLocalPathChange.UseVisualStyleBackColor = True
        '
        'txtArchiveLocalPath
        '
        Me.txtArchiveLocalPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtArchiveLocalPath.Location = New System.Drawing.Point(133, 95)
        Me.txtArchiveLocalPath.Name = "txtArchiveLocalPath"
        Me.txtArchiveLocalPath.Size = New System.Drawing.Size(252, 20)
        Me.txtArchiveLocalPath.TabIndex = 2
        '
        'btnArchiveLocalPathEnabled
        '
        Me.btnArchiveLocalPathEnabled.AutoSize = True
        Me.btnArchiveLocalPathEnabled.Location = New System.Drawing.Point(80, 95)
        Me.btnArchiveLocalPathEnabled.Name = "btnArchiveLocalPathEnabled"
        Me.btnArchiveLocalPathEnabled.Size = New System.Drawing.Size(47, 17)
        Me.btnArchiveLocalPathEnabled.TabIndex = 1
        Me.btnArchiveLocalPathEnabled.Text = "Path"
        Me.btnArchiveLocalPathEnabled.UseVisualStyleBackColor = True
        '
        'btnArchiveLocalPathDisabled
        '
        Me.btnArchiveLocalPathDisabled.AutoSize = True
        Me.btnArchiveLocalPathDisabled.Checked = True
        Me.btnArchiveLocalPathDisabled.Location = New System.Drawing.Point(80, 72)
        Me.btnArchiveLocalPathDisabled.Name = "btnArchiveLocalPathDisabled"
        Me.btnArchiveLocalPathDisabled.Size = New System.Drawing.Size(85, 17)
        Me.btnArchiveLocalPathDisabled.TabIndex = 0
        Me.btnArchiveLocalPathDisabled.TabStop = True
        Me.btnArchiveLocalPathDisabled.Text = "No archiving"
        Me.btnArchiveLocalPathDisabled.UseVisualStyleBackColor = True
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label62.Location = New System.Drawing.Point(7, 7)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(70, 13)
        Me.Label62.TabIndex = 76
        Me.Label62.Text = "Local Archive"
        '
        'PictureBox15
        '
        Me.PictureBox15.Image = CType(resources.GetObject("PictureBox15.Image"), System.Drawing.Image)
        Me.PictureBox15.Location = New System.Drawing.Point(20, 27)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox15.TabIndex = 77
        Me.PictureBox15.TabStop = False
        '
        'TabPageNetsapiens
        '
        Me.TabPageNetsapiens.Controls.Add(Me.PictureBox4)
        Me.TabPageNetsapiens.Controls.Add(Me.Label47)
        Me.TabPageNetsapiens.Controls.Add(Me.txtNetsapiensEndpointListenURL)
        Me.TabPageNetsapiens.Controls.Add(Me.rbNetsapiensEnabled)
        Me.TabPageNetsapiens.Controls.Add(Me.rbNetsapiensDisabled)
        Me.TabPageNetsapiens.Controls.Add(Me.Label49)
        Me.TabPageNetsapiens.Location = New System.Drawing.Point(4, 40)
        Me.TabPageNetsapiens.Name = "TabPageNetsapiens"
        Me.TabPageNetsapiens.Size = New System.Drawing.Size(471, 399)
        Me.TabPageNetsapiens.TabIndex = 11
        Me.TabPageNetsapiens.Text = "Netsapiens"
        Me.TabPageNetsapiens.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(15, 36)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox4.TabIndex = 109
        Me.PictureBox4.TabStop = False
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(85, 36)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(253, 13)
        Me.Label47.TabIndex = 108
        Me.Label47.Text = "Receive call recordings from the Netsapiens service"
        '
        'txtNetsapiensEndpointListenURL
        '
        Me.txtNetsapiensEndpointListenURL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNetsapiensEndpointListenURL.Location = New System.Drawing.Point(181, 90)
        Me.txtNetsapiensEndpointListenURL.Name = "txtNetsapiensEndpointListenURL"
        Me.txtNetsapiensEndpointListenURL.Size = New System.Drawing.Size(214, 20)
        Me.txtNetsapiensEndpointListenURL.TabIndex = 104
        '
        'rbNetsapiensEnabled
        '
        Me.rbNetsapiensEnabled.AutoSize = True
        Me.rbNetsapiensEnabled.Location = New System.Drawing.Point(88, 90)
        Me.rbNetsapiensEnabled.Name = "rbNetsapiensEnabled"
        Me.rbNetsapiensEnabled.Size = New System.Drawing.Size(78, 17)
        Me.rbNetsapiensEnabled.TabIndex = 103
        Me.rbNetsapiensEnabled.Text = "Listen URL"
        Me.rbNetsapiensEnabled.UseVisualStyleBackColor = True
        '
        'rbNetsapiensDisabled
        '
        Me.rbNetsapiensDisabled.AutoSize = True
        Me.rbNetsapiensDisabled.Checked = True
        Me.rbNetsapiensDisabled.Location = New System.Drawing.Point(88, 67)
        Me.rbNetsapiensDisabled.Name = "rbNetsapiensDisabled"
        Me.rbNetsapiensDisabled.Size = New System.Drawing.Size(66, 17)
        Me.rbNetsapiensDisabled.TabIndex = 102
        Me.rbNetsapiensDisabled.TabStop = True
        Me.rbNetsapiensDisabled.Text = "Disabled"
        Me.rbNetsapiensDisabled.UseVisualStyleBackColor = True
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(12, 16)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(49, 13)
        Me.Label49.TabIndex = 106
        Me.Label49.Text = "Endpoint"
        '
        'TabPageKeypad
        '
        Me.TabPageKeypad.Controls.Add(Me.ddKeypadRecordPauseButton2)
        Me.TabPageKeypad.Controls.Add(Me.ddKeypadRecordStartResumeButton2)
        Me.TabPageKeypad.Controls.Add(Me.ddKeypadRecordPauseButton1)
        Me.TabPageKeypad.Controls.Add(Me.ddKeypadRecordStartResumeButton1)
        Me.TabPageKeypad.Controls.Add(Me.cbKeypadRecordOverlayToneOnPause)
        Me.TabPageKeypad.Controls.Add(Me.Label66)
        Me.TabPageKeypad.Controls.Add(Me.Label64)
        Me.TabPageKeypad.Controls.Add(Me.cbKeypadRecordDefaultEnabled)
        Me.TabPageKeypad.Controls.Add(Me.PictureBox10)
        Me.TabPageKeypad.Controls.Add(Me.Label42)
        Me.TabPageKeypad.Controls.Add(Me.Label43)
        Me.TabPageKeypad.Location = New System.Drawing.Point(4, 40)
        Me.TabPageKeypad.Name = "TabPageKeypad"
        Me.TabPageKeypad.Size = New System.Drawing.Size(471, 399)
        Me.TabPageKeypad.TabIndex = 7
        Me.TabPageKeypad.Text = "Keypad"
        Me.TabPageKeypad.UseVisualStyleBackColor = True
        '
        'ddKeypadRecordPauseButton2
        '
        Me.ddKeypadRecordPauseButton2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddKeypadRecordPauseButton2.FormattingEnabled = True
        Me.ddKeypadRecordPauseButton2.Items.AddRange(New Object() {"Disabled", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "*", "#"})
        Me.ddKeypadRecordPauseButton2.Location = New System.Drawing.Point(354, 153)
        Me.ddKeypadRecordPauseButton2.Name = "ddKeypadRecordPauseButton2"
        Me.ddKeypadRecordPauseButton2.Size = New System.Drawing.Size(68, 21)
        Me.ddKeypadRecordPauseButton2.TabIndex = 134
        '
        'ddKeypadRecordStartResumeButton2
        '
        Me.ddKeypadRecordStartResumeButton2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddKeypadRecordStartResumeButton2.FormattingEnabled = True
        Me.ddKeypadRecordStartResumeButton2.Items.AddRange(New Object() {"Disabled", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "*", "#"})
        Me.ddKeypadRecordStartResumeButton2.Location = New System.Drawing.Point(354, 126)
        Me.ddKeypadRecordStartResumeButton2.Name = "ddKeypadRecordStartResumeButton2"
        Me.ddKeypadRecordStartResumeButton2.Size = New System.Drawing.Size(68, 21)
        Me.ddKeypadRecordStartResumeButton2.TabIndex = 133
        '
        'ddKeypadRecordPauseButton1
        '
        Me.ddKeypadRecordPauseButton1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddKeypadRecordPauseButton1.FormattingEnabled = True
        Me.ddKeypadRecordPauseButton1.Items.AddRange(New Object() {"Disabled", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "*", "#"})
        Me.ddKeypadRecordPauseButton1.Location = New System.Drawing.Point(280, 153)
        Me.ddKeypadRecordPauseButton1.Name = "ddKeypadRecordPauseButton1"
        Me.ddKeypadRecordPauseButton1.Size = New System.Drawing.Size(68, 21)
        Me.ddKeypadRecordPauseButton1.TabIndex = 2
        '
        'ddKeypadRecordStartResumeButton1
        '
        Me.ddKeypadRecordStartResumeButton1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddKeypadRecordStartResumeButton1.FormattingEnabled = True
        Me.ddKeypadRecordStartResumeButton1.Items.AddRange(New Object() {"Disabled", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "*", "#"})
        Me.ddKeypadRecordStartResumeButton1.Location = New System.Drawing.Point(280, 126)
        Me.ddKeypadRecordStartResumeButton1.Name = "ddKeypadRecordStartResumeButton1"
        Me.ddKeypadRecordStartResumeButton1.Size = New System.Drawing.Size(68, 21)
        Me.ddKeypadRecordStartResumeButton1.TabIndex = 1
        '
        'cbKeypadRecordOverlayToneOnPause
        '
        Me.cbKeypadRecordOverlayToneOnPause.AutoSize = True
        Me.cbKeypadRecordOverlayToneOnPause.Location = New System.Drawing.Point(81, 89)
        Me.cbKeypadRecordOverlayToneOnPause.Name = "cbKeypadRecordOverlayToneOnPause"
        Me.cbKeypadRecordOverlayToneOnPause.Size = New System.Drawing.Size(237, 17)
        Me.cbKeypadRecordOverlayToneOnPause.TabIndex = 5
        Me.cbKeypadRecordOverlayToneOnPause.Text = "Overlay audio tone while recording is paused"
        Me.cbKeypadRecordOverlayToneOnPause.UseVisualStyleBackColor = True
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label66.Location = New System.Drawing.Point(78, 156)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(120, 13)
        Me.Label66.TabIndex = 117
        Me.Label66.Text = "Pause button sequence"
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label64.Location = New System.Drawing.Point(78, 129)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(163, 13)
        Me.Label64.TabIndex = 116
        Me.Label64.Text = "Start / Resume button sequence"
        '
        'cbKeypadRecordDefaultEnabled
        '
        Me.cbKeypadRecordDefaultEnabled.AutoSize = True
        Me.cbKeypadRecordDefaultEnabled.Location = New System.Drawing.Point(81, 66)
        Me.cbKeypadRecordDefaultEnabled.Name = "cbKeypadRecordDefaultEnabled"
        Me.cbKeypadRecordDefaultEnabled.Size = New System.Drawing.Size(236, 17)
        Me.cbKeypadRecordDefaultEnabled.TabIndex = 0
        Me.cbKeypadRecordDefaultEnabled.Text = "By default, record all calls from the beginning"
        Me.cbKeypadRecordDefaultEnabled.UseVisualStyleBackColor = True
        '
        'PictureBox10
        '
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(18, 27)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox10.TabIndex = 113
        Me.PictureBox10.TabStop = False
        '
        'Label42
        '
        Me.Label42.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(78, 27)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(333, 36)
        Me.Label42.TabIndex = 112
        Me.Label42.Text = "Control which calls or sections of a call that are recorded by keypad buttons."
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(7, 7)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(90, 13)
        Me.Label43.TabIndex = 111
        Me.Label43.Text = "Control recording"
        '
        'TabPageNumbers
        '
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExReplace4)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExMatch4)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExReplace3)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExMatch3)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExReplace2)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExMatch2)
        Me.TabPageNumbers.Controls.Add(Me.Label78)
        Me.TabPageNumbers.Controls.Add(Me.Label77)
        Me.TabPageNumbers.Controls.Add(Me.LinkLabel1)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExReplace1)
        Me.TabPageNumbers.Controls.Add(Me.txtNumberReplaceRegExMatch1)
        Me.TabPageNumbers.Controls.Add(Me.Label75)
        Me.TabPageNumbers.Controls.Add(Me.PictureBox17)
        Me.TabPageNumbers.Controls.Add(Me.Label76)
        Me.TabPageNumbers.Location = New System.Drawing.Point(4, 40)
        Me.TabPageNumbers.Name = "TabPageNumbers"
        Me.TabPageNumbers.Size = New System.Drawing.Size(471, 399)
        Me.TabPageNumbers.TabIndex = 8
        Me.TabPageNumbers.Text = "Numbers"
        Me.TabPageNumbers.UseVisualStyleBackColor = True
        '
        'txtNumberReplaceRegExReplace4
        '
        Me.txtNumberReplaceRegExReplace4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExReplace4.Location = New System.Drawing.Point(256, 185)
        Me.txtNumberReplaceRegExReplace4.Name = "txtNumberReplaceRegExReplace4"
        Me.txtNumberReplaceRegExReplace4.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExReplace4.TabIndex = 158
        '
        'txtNumberReplaceRegExMatch4
        '
        Me.txtNumberReplaceRegExMatch4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExMatch4.Location = New System.Drawing.Point(81, 185)
        Me.txtNumberReplaceRegExMatch4.Name = "txtNumberReplaceRegExMatch4"
        Me.txtNumberReplaceRegExMatch4.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExMatch4.TabIndex = 157
        '
        'txtNumberReplaceRegExReplace3
        '
        Me.txtNumberReplaceRegExReplace3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExReplace3.Location = New System.Drawing.Point(256, 159)
        Me.txtNumberReplaceRegExReplace3.Name = "txtNumberReplaceRegExReplace3"
        Me.txtNumberReplaceRegExReplace3.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExReplace3.TabIndex = 156
        '
        'txtNumberReplaceRegExMatch3
        '
        Me.txtNumberReplaceRegExMatch3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExMatch3.Location = New System.Drawing.Point(81, 159)
        Me.txtNumberReplaceRegExMatch3.Name = "txtNumberReplaceRegExMatch3"
        Me.txtNumberReplaceRegExMatch3.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExMatch3.TabIndex = 155
        '
        'txtNumberReplaceRegExReplace2
        '
        Me.txtNumberReplaceRegExReplace2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExReplace2.Location = New System.Drawing.Point(256, 133)
        Me.txtNumberReplaceRegExReplace2.Name = "txtNumberReplaceRegExReplace2"
        Me.txtNumberReplaceRegExReplace2.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExReplace2.TabIndex = 154
        '
        'txtNumberReplaceRegExMatch2
        '
        Me.txtNumberReplaceRegExMatch2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExMatch2.Location = New System.Drawing.Point(81, 133)
        Me.txtNumberReplaceRegExMatch2.Name = "txtNumberReplaceRegExMatch2"
        Me.txtNumberReplaceRegExMatch2.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExMatch2.TabIndex = 153
        '
        'Label78
        '
        Me.Label78.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label78.Location = New System.Drawing.Point(253, 83)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(153, 21)
        Me.Label78.TabIndex = 152
        Me.Label78.Text = "Replace Regular Expression"
        '
        'Label77
        '
        Me.Label77.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label77.Location = New System.Drawing.Point(80, 83)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(151, 21)
        Me.Label77.TabIndex = 151
        Me.Label77.Text = "Match Regular Expression"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(377, 64)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(29, 13)
        Me.LinkLabel1.TabIndex = 150
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Help"
        '
        'txtNumberReplaceRegExReplace1
        '
        Me.txtNumberReplaceRegExReplace1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExReplace1.Location = New System.Drawing.Point(256, 107)
        Me.txtNumberReplaceRegExReplace1.Name = "txtNumberReplaceRegExReplace1"
        Me.txtNumberReplaceRegExReplace1.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExReplace1.TabIndex = 141
        '
        'txtNumberReplaceRegExMatch1
        '
        Me.txtNumberReplaceRegExMatch1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumberReplaceRegExMatch1.Location = New System.Drawing.Point(81, 107)
        Me.txtNumberReplaceRegExMatch1.Name = "txtNumberReplaceRegExMatch1"
        Me.txtNumberReplaceRegExMatch1.Size = New System.Drawing.Size(150, 20)
        Me.txtNumberReplaceRegExMatch1.TabIndex = 139
        '
        'Label75
        '
        Me.Label75.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label75.Location = New System.Drawing.Point(78, 29)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(333, 43)
        Me.Label75.TabIndex = 145
        Me.Label75.Text = "Modify the phone numbers that are provided by your PBX. One example could be to re" &
    "move the pre-pended +1  country code."
        '
        'PictureBox17
        '
        Me.PictureBox17.Image = CType(resources.GetObject("PictureBox17.Image"), System.Drawing.Image)
        Me.PictureBox17.Location = New System.Drawing.Point(18, 29)
        Me.PictureBox17.Name = "PictureBox17"
        Me.PictureBox17.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox17.TabIndex = 144
        Me.PictureBox17.TabStop = False
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label76.Location = New System.Drawing.Point(7, 7)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(118, 13)
        Me.Label76.TabIndex = 143
        Me.Label76.Text = "Format phone numbers"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 40)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage1.Size = New System.Drawing.Size(471, 399)
        Me.TabPage1.TabIndex = 14
        Me.TabPage1.Text = "Mitel"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbIsAdvancedHandler)
        Me.GroupBox2.Controls.Add(Me.Label70)
        Me.GroupBox2.Controls.Add(Me.ApplicationPassword)
        Me.GroupBox2.Controls.Add(Me.ICPAddress)
        Me.GroupBox2.Controls.Add(Me.Version)
        Me.GroupBox2.Controls.Add(Me.OIGAddress)
        Me.GroupBox2.Controls.Add(Me.LocalPassword)
        Me.GroupBox2.Controls.Add(Me.Label69)
        Me.GroupBox2.Controls.Add(Me.CompanyName)
        Me.GroupBox2.Controls.Add(Me.Label71)
        Me.GroupBox2.Controls.Add(Me.Label72)
        Me.GroupBox2.Controls.Add(Me.ApplicationName)
        Me.GroupBox2.Controls.Add(Me.Label74)
        Me.GroupBox2.Controls.Add(Me.EventHandlerUrl)
        Me.GroupBox2.Controls.Add(Me.Label79)
        Me.GroupBox2.Controls.Add(Me.Label82)
        Me.GroupBox2.Controls.Add(Me.Label80)
        Me.GroupBox2.Controls.Add(Me.Label81)
        Me.GroupBox2.Location = New System.Drawing.Point(22, 169)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(425, 224)
        Me.GroupBox2.TabIndex = 135
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "OIG Settings"
        '
        'Label70
        '
        Me.Label70.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label70.Location = New System.Drawing.Point(6, 16)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(413, 31)
        Me.Label70.TabIndex = 136
        Me.Label70.Text = "The process of creating SSL certificate and binding port will be required before " &
    "connecting to OIG server. (More details in installion guide)"
        '
        'ApplicationPassword
        '
        Me.ApplicationPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ApplicationPassword.Location = New System.Drawing.Point(153, 151)
        Me.ApplicationPassword.Name = "ApplicationPassword"
        Me.ApplicationPassword.Size = New System.Drawing.Size(118, 20)
        Me.ApplicationPassword.TabIndex = 130
        Me.ApplicationPassword.UseSystemPasswordChar = True
        '
        'ICPAddress
        '
        Me.ICPAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ICPAddress.Location = New System.Drawing.Point(8, 73)
        Me.ICPAddress.Name = "ICPAddress"
        Me.ICPAddress.Size = New System.Drawing.Size(133, 20)
        Me.ICPAddress.TabIndex = 110
        '
        'Version
        '
        Me.Version.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Version.Location = New System.Drawing.Point(289, 73)
        Me.Version.Name = "Version"
        Me.Version.Size = New System.Drawing.Size(41, 20)
        Me.Version.TabIndex = 133
        '
        'OIGAddress
        '
        Me.OIGAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OIGAddress.Location = New System.Drawing.Point(153, 73)
        Me.OIGAddress.Name = "OIGAddress"
        Me.OIGAddress.Size = New System.Drawing.Size(118, 20)
        Me.OIGAddress.TabIndex = 111
        '
        'LocalPassword
        '
        Me.LocalPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LocalPassword.Location = New System.Drawing.Point(153, 190)
        Me.LocalPassword.Name = "LocalPassword"
        Me.LocalPassword.Size = New System.Drawing.Size(118, 20)
        Me.LocalPassword.TabIndex = 132
        Me.LocalPassword.UseSystemPasswordChar = True
        '
        'Label69
        '
        Me.Label69.AutoSize = True
        Me.Label69.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label69.Location = New System.Drawing.Point(7, 55)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(66, 13)
        Me.Label69.TabIndex = 120
        Me.Label69.Text = "ICP Address"
        '
        'CompanyName
        '
        Me.CompanyName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CompanyName.Location = New System.Drawing.Point(10, 190)
        Me.CompanyName.Name = "CompanyName"
        Me.CompanyName.Size = New System.Drawing.Size(131, 20)
        Me.CompanyName.TabIndex = 131
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label71.Location = New System.Drawing.Point(150, 55)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(68, 13)
        Me.Label71.TabIndex = 121
        Me.Label71.Text = "OIG Address"
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label72.Location = New System.Drawing.Point(7, 96)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(96, 13)
        Me.Label72.TabIndex = 122
        Me.Label72.Text = "Event handler URL"
        '
        'ApplicationName
        '
        Me.ApplicationName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ApplicationName.Location = New System.Drawing.Point(10, 151)
        Me.ApplicationName.Name = "ApplicationName"
        Me.ApplicationName.Size = New System.Drawing.Size(131, 20)
        Me.ApplicationName.TabIndex = 129
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label74.Location = New System.Drawing.Point(7, 135)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(89, 13)
        Me.Label74.TabIndex = 123
        Me.Label74.Text = "Application Name"
        '
        'EventHandlerUrl
        '
        Me.EventHandlerUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EventHandlerUrl.Location = New System.Drawing.Point(8, 112)
        Me.EventHandlerUrl.Name = "EventHandlerUrl"
        Me.EventHandlerUrl.Size = New System.Drawing.Size(263, 20)
        Me.EventHandlerUrl.TabIndex = 128
        '
        'Label79
        '
        Me.Label79.AutoSize = True
        Me.Label79.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label79.Location = New System.Drawing.Point(150, 135)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(108, 13)
        Me.Label79.TabIndex = 124
        Me.Label79.Text = "Application Password"
        '
        'Label82
        '
        Me.Label82.AutoSize = True
        Me.Label82.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label82.Location = New System.Drawing.Point(288, 57)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(42, 13)
        Me.Label82.TabIndex = 127
        Me.Label82.Text = "Version"
        '
        'Label80
        '
        Me.Label80.AutoSize = True
        Me.Label80.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label80.Location = New System.Drawing.Point(7, 174)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(82, 13)
        Me.Label80.TabIndex = 125
        Me.Label80.Text = "Company Name"
        '
        'Label81
        '
        Me.Label81.AutoSize = True
        Me.Label81.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label81.Location = New System.Drawing.Point(150, 174)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(80, 13)
        Me.Label81.TabIndex = 126
        Me.Label81.Text = "Local Password"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label61)
        Me.GroupBox1.Controls.Add(Me.MitelTunnelIPAddress)
        Me.GroupBox1.Controls.Add(Me.MitelTunnelPort)
        Me.GroupBox1.Controls.Add(Me.Label67)
        Me.GroupBox1.Controls.Add(Me.Label68)
        Me.GroupBox1.Controls.Add(Me.MitelSRCIPAddress)
        Me.GroupBox1.Controls.Add(Me.MitelSRCPort)
        Me.GroupBox1.Location = New System.Drawing.Point(22, 15)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(425, 129)
        Me.GroupBox1.TabIndex = 134
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mitel SRC Tunnel Endpoint"
        '
        'Label61
        '
        Me.Label61.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label61.Location = New System.Drawing.Point(6, 19)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(419, 31)
        Me.Label61.TabIndex = 135
        Me.Label61.Text = "Important : Any change in this section will delete the certificate which is using " &
    "to connect to the SRC tunnel. It will required to approve again in Mitel Border G" &
    "ateway."
        '
        'MitelTunnelIPAddress
        '
        Me.MitelTunnelIPAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MitelTunnelIPAddress.Location = New System.Drawing.Point(9, 66)
        Me.MitelTunnelIPAddress.Name = "MitelTunnelIPAddress"
        Me.MitelTunnelIPAddress.Size = New System.Drawing.Size(133, 20)
        Me.MitelTunnelIPAddress.TabIndex = 113
        '
        'MitelTunnelPort
        '
        Me.MitelTunnelPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MitelTunnelPort.Location = New System.Drawing.Point(162, 66)
        Me.MitelTunnelPort.Name = "MitelTunnelPort"
        Me.MitelTunnelPort.Size = New System.Drawing.Size(51, 20)
        Me.MitelTunnelPort.TabIndex = 114
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label67.Location = New System.Drawing.Point(6, 50)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(199, 13)
        Me.Label67.TabIndex = 112
        Me.Label67.Text = "MiSSL Tunnel Endpoint Ip Address / Port"
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label68.Location = New System.Drawing.Point(6, 89)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(136, 13)
        Me.Label68.TabIndex = 115
        Me.Label68.Text = "Mitel SRC IP address / Port"
        '
        'MitelSRCIPAddress
        '
        Me.MitelSRCIPAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MitelSRCIPAddress.Location = New System.Drawing.Point(9, 105)
        Me.MitelSRCIPAddress.Name = "MitelSRCIPAddress"
        Me.MitelSRCIPAddress.Size = New System.Drawing.Size(133, 20)
        Me.MitelSRCIPAddress.TabIndex = 116
        '
        'MitelSRCPort
        '
        Me.MitelSRCPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MitelSRCPort.Location = New System.Drawing.Point(162, 105)
        Me.MitelSRCPort.Name = "MitelSRCPort"
        Me.MitelSRCPort.Size = New System.Drawing.Size(51, 20)
        Me.MitelSRCPort.TabIndex = 117
        '
        'rbIsAdvancedHandler
        '
        Me.rbIsAdvancedHandler.AutoSize = True
        Me.rbIsAdvancedHandler.Location = New System.Drawing.Point(289, 113)
        Me.rbIsAdvancedHandler.Name = "rbIsAdvancedHandler"
        Me.rbIsAdvancedHandler.Size = New System.Drawing.Size(135, 17)
        Me.rbIsAdvancedHandler.TabIndex = 137
        Me.rbIsAdvancedHandler.Text = "Is Advanced Handler ?"
        Me.rbIsAdvancedHandler.UseVisualStyleBackColor = True
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(500, 493)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PelvoLio VoIP Options"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageGeneral.ResumeLayout(False)
        Me.TabPageGeneral.PerformLayout()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageNetwork.ResumeLayout(False)
        Me.TabPageNetwork.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageSIPEndpoint.ResumeLayout(False)
        Me.TabPageSIPEndpoint.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabPageRemoteCapture.ResumeLayout(False)
        Me.TabPageRemoteCapture.PerformLayout()
        CType(Me.gridRemoteConnections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageWebProxy.ResumeLayout(False)
        Me.TabPageWebProxy.PerformLayout()
        Me.Authentication.ResumeLayout(False)
        Me.Authentication.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageLogging.ResumeLayout(False)
        Me.TabPageLogging.PerformLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageAdvanced.ResumeLayout(False)
        Me.TabPageAdvanced.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageArchive.ResumeLayout(False)
        Me.TabPageArchive.PerformLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageNetsapiens.ResumeLayout(False)
        Me.TabPageNetsapiens.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageKeypad.ResumeLayout(False)
        Me.TabPageKeypad.PerformLayout()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageNumbers.ResumeLayout(False)
        Me.TabPageNumbers.PerformLayout()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
