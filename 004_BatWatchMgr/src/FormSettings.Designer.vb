Partial Class FormSettings
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents lblMsg As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents btnTestEmail As System.Windows.Forms.Button
	Friend WithEvents txtSvrAdptAddr As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents txtSvrPortNum As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents btnDataPathBrowse As System.Windows.Forms.Button
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents txtDataPath As System.Windows.Forms.TextBox
	Friend WithEvents txtSMTPServer As System.Windows.Forms.TextBox
	Friend WithEvents btnTestServer As System.Windows.Forms.Button
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtDftSigSvrName As System.Windows.Forms.TextBox
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents txtDftSigSvrPort As System.Windows.Forms.TextBox
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents dlg1 As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents Label12 As System.Windows.Forms.Label
	Friend WithEvents chkSigRelay As System.Windows.Forms.CheckBox
	Friend WithEvents TT1 As System.Windows.Forms.ToolTip
	Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
	Friend WithEvents Label13 As System.Windows.Forms.Label
	Friend WithEvents Label14 As System.Windows.Forms.Label
	Friend WithEvents Perm5 As System.Windows.Forms.TextBox
	Friend WithEvents Perm4 As System.Windows.Forms.TextBox
	Friend WithEvents Perm3 As System.Windows.Forms.TextBox
	Friend WithEvents Perm2 As System.Windows.Forms.TextBox
	Friend WithEvents Perm1 As System.Windows.Forms.TextBox
	Friend WithEvents Label15 As System.Windows.Forms.Label
	Friend WithEvents Temp3 As System.Windows.Forms.TextBox
	Friend WithEvents Temp2 As System.Windows.Forms.TextBox
	Friend WithEvents Temp1 As System.Windows.Forms.TextBox
	Friend WithEvents Label16 As System.Windows.Forms.Label
	Friend WithEvents Label17 As System.Windows.Forms.Label
	Friend WithEvents txtProductRel As System.Windows.Forms.TextBox
	Friend WithEvents Label18 As System.Windows.Forms.Label
	Friend WithEvents txtSMTPPort As System.Windows.Forms.TextBox
	Friend WithEvents Label19 As System.Windows.Forms.Label
	Friend WithEvents Label20 As System.Windows.Forms.Label
	Friend WithEvents txtSMTPSrcDomainName As System.Windows.Forms.TextBox
	Friend WithEvents Label21 As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormSettings))
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.dlg1 = New System.Windows.Forms.FolderBrowserDialog
        Me.txtSMTPServer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnTestEmail = New System.Windows.Forms.Button
        Me.txtSvrAdptAddr = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSvrPortNum = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnDataPathBrowse = New System.Windows.Forms.Button
        Me.txtDataPath = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnTestServer = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDftSigSvrName = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtDftSigSvrPort = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.chkSigRelay = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.HP1 = New System.Windows.Forms.HelpProvider
        Me.txtSMTPPort = New System.Windows.Forms.TextBox
        Me.txtSMTPSrcDomainName = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Perm5 = New System.Windows.Forms.TextBox
        Me.Perm4 = New System.Windows.Forms.TextBox
        Me.Perm3 = New System.Windows.Forms.TextBox
        Me.Perm2 = New System.Windows.Forms.TextBox
        Me.Perm1 = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Temp3 = New System.Windows.Forms.TextBox
        Me.Temp2 = New System.Windows.Forms.TextBox
        Me.Temp1 = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtProductRel = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(16, 464)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 17
        Me.btnOK.Text = "OK"
        '
        'lblMsg
        '
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(8, 496)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(472, 64)
        Me.lblMsg.TabIndex = 7
        '
        'txtSMTPServer
        '
        Me.HP1.SetHelpKeyword(Me.txtSMTPServer, "RefSettings.htm#SMTPServer")
        Me.HP1.SetHelpNavigator(Me.txtSMTPServer, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPServer.Location = New System.Drawing.Point(248, 80)
        Me.txtSMTPServer.MaxLength = 128
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.HP1.SetShowHelp(Me.txtSMTPServer, True)
        Me.txtSMTPServer.Size = New System.Drawing.Size(200, 20)
        Me.txtSMTPServer.TabIndex = 1
        Me.txtSMTPServer.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(56, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 24)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Default SMTP (mail) Server Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(472, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Name, Blank for LOCAL"
        '
        'btnTestEmail
        '
        Me.btnTestEmail.Location = New System.Drawing.Point(624, 80)
        Me.btnTestEmail.Name = "btnTestEmail"
        Me.btnTestEmail.TabIndex = 19
        Me.btnTestEmail.Text = "Test Email"
        '
        'txtSvrAdptAddr
        '
        Me.HP1.SetHelpKeyword(Me.txtSvrAdptAddr, "RefSettings.htm#AdptAddr")
        Me.HP1.SetHelpNavigator(Me.txtSvrAdptAddr, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSvrAdptAddr.Location = New System.Drawing.Point(248, 176)
        Me.txtSvrAdptAddr.MaxLength = 32
        Me.txtSvrAdptAddr.Name = "txtSvrAdptAddr"
        Me.HP1.SetShowHelp(Me.txtSvrAdptAddr, True)
        Me.txtSvrAdptAddr.Size = New System.Drawing.Size(192, 20)
        Me.txtSvrAdptAddr.TabIndex = 4
        Me.txtSvrAdptAddr.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(64, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(184, 24)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "BatWatch Server Adaptor Address:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSvrPortNum
        '
        Me.HP1.SetHelpKeyword(Me.txtSvrPortNum, "RefSettings.htm#AdptPort")
        Me.HP1.SetHelpNavigator(Me.txtSvrPortNum, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSvrPortNum.Location = New System.Drawing.Point(248, 208)
        Me.txtSvrPortNum.MaxLength = 6
        Me.txtSvrPortNum.Name = "txtSvrPortNum"
        Me.HP1.SetShowHelp(Me.txtSvrPortNum, True)
        Me.txtSvrPortNum.Size = New System.Drawing.Size(64, 20)
        Me.txtSvrPortNum.TabIndex = 5
        Me.txtSvrPortNum.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(72, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 24)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "BatWatch Server Port Num:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(464, 176)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(168, 24)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "Dotted-decimal, Blank for All"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(328, 208)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 24)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "0-65535"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnDataPathBrowse
        '
        Me.btnDataPathBrowse.Location = New System.Drawing.Point(624, 48)
        Me.btnDataPathBrowse.Name = "btnDataPathBrowse"
        Me.btnDataPathBrowse.TabIndex = 18
        Me.btnDataPathBrowse.Text = "Browse"
        '
        'txtDataPath
        '
        Me.HP1.SetHelpKeyword(Me.txtDataPath, "RefSettings.htm#DataDir")
        Me.HP1.SetHelpNavigator(Me.txtDataPath, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtDataPath.Location = New System.Drawing.Point(248, 48)
        Me.txtDataPath.MaxLength = 128
        Me.txtDataPath.Name = "txtDataPath"
        Me.HP1.SetShowHelp(Me.txtDataPath, True)
        Me.txtDataPath.Size = New System.Drawing.Size(352, 20)
        Me.txtDataPath.TabIndex = 0
        Me.txtDataPath.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(72, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(176, 24)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "Data Directory:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTestServer
        '
        Me.btnTestServer.Location = New System.Drawing.Point(624, 200)
        Me.btnTestServer.Name = "btnTestServer"
        Me.btnTestServer.TabIndex = 20
        Me.btnTestServer.Text = "Test Server"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(464, 272)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(208, 24)
        Me.Label2.TabIndex = 35
        Me.Label2.Text = "Name, Dotted-decimal, Blank for LOCAL"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDftSigSvrName
        '
        Me.HP1.SetHelpKeyword(Me.txtDftSigSvrName, "RefSettings.htm#SignalDft")
        Me.HP1.SetHelpNavigator(Me.txtDftSigSvrName, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtDftSigSvrName.Location = New System.Drawing.Point(248, 272)
        Me.txtDftSigSvrName.MaxLength = 32
        Me.txtDftSigSvrName.Name = "txtDftSigSvrName"
        Me.HP1.SetShowHelp(Me.txtDftSigSvrName, True)
        Me.txtDftSigSvrName.Size = New System.Drawing.Size(192, 20)
        Me.txtDftSigSvrName.TabIndex = 6
        Me.txtDftSigSvrName.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(72, 272)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(176, 24)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Default Server Name/Address:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(328, 304)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 24)
        Me.Label10.TabIndex = 38
        Me.Label10.Text = "0-65535, Blank for LOCAL"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDftSigSvrPort
        '
        Me.HP1.SetHelpKeyword(Me.txtDftSigSvrPort, "RefSettings.htm#SignalDft")
        Me.HP1.SetHelpNavigator(Me.txtDftSigSvrPort, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtDftSigSvrPort.Location = New System.Drawing.Point(248, 304)
        Me.txtDftSigSvrPort.MaxLength = 6
        Me.txtDftSigSvrPort.Name = "txtDftSigSvrPort"
        Me.HP1.SetShowHelp(Me.txtDftSigSvrPort, True)
        Me.txtDftSigSvrPort.Size = New System.Drawing.Size(64, 20)
        Me.txtDftSigSvrPort.TabIndex = 7
        Me.txtDftSigSvrPort.Text = ""
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(136, 304)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(112, 24)
        Me.Label11.TabIndex = 36
        Me.Label11.Text = "Dft Server Port Num:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSigRelay
        '
        Me.HP1.SetHelpKeyword(Me.chkSigRelay, "RefSettings.htm#SignalRelay")
        Me.HP1.SetHelpNavigator(Me.chkSigRelay, System.Windows.Forms.HelpNavigator.Topic)
        Me.chkSigRelay.Location = New System.Drawing.Point(248, 336)
        Me.chkSigRelay.Name = "chkSigRelay"
        Me.HP1.SetShowHelp(Me.chkSigRelay, True)
        Me.chkSigRelay.Size = New System.Drawing.Size(96, 24)
        Me.chkSigRelay.TabIndex = 8
        Me.chkSigRelay.Text = "Relay Option"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(16, 240)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(200, 24)
        Me.Label12.TabIndex = 40
        Me.Label12.Text = "BatWatchSignal Options"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HP1
        '
        '
        'txtSMTPPort
        '
        Me.HP1.SetHelpKeyword(Me.txtSMTPPort, "RefSettings.htm#SMTPPort")
        Me.HP1.SetHelpNavigator(Me.txtSMTPPort, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPPort.Location = New System.Drawing.Point(248, 112)
        Me.txtSMTPPort.MaxLength = 6
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.HP1.SetShowHelp(Me.txtSMTPPort, True)
        Me.txtSMTPPort.Size = New System.Drawing.Size(64, 20)
        Me.txtSMTPPort.TabIndex = 2
        Me.txtSMTPPort.Text = ""
        '
        'txtSMTPSrcDomainName
        '
        Me.HP1.SetHelpKeyword(Me.txtSMTPSrcDomainName, "RefSettings.htm#SMTPSrcDomainName")
        Me.HP1.SetHelpNavigator(Me.txtSMTPSrcDomainName, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPSrcDomainName.Location = New System.Drawing.Point(248, 144)
        Me.txtSMTPSrcDomainName.MaxLength = 128
        Me.txtSMTPSrcDomainName.Name = "txtSMTPSrcDomainName"
        Me.HP1.SetShowHelp(Me.txtSMTPSrcDomainName, True)
        Me.txtSMTPSrcDomainName.Size = New System.Drawing.Size(200, 20)
        Me.txtSMTPSrcDomainName.TabIndex = 3
        Me.txtSMTPSrcDomainName.Text = ""
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(8, 352)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(200, 24)
        Me.Label13.TabIndex = 41
        Me.Label13.Text = "Password Settings:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(96, 392)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(96, 23)
        Me.Label14.TabIndex = 84
        Me.Label14.Text = "Product Key:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Perm5
        '
        Me.Perm5.Location = New System.Drawing.Point(488, 392)
        Me.Perm5.MaxLength = 5
        Me.Perm5.Name = "Perm5"
        Me.Perm5.Size = New System.Drawing.Size(64, 20)
        Me.Perm5.TabIndex = 13
        Me.Perm5.Text = ""
        '
        'Perm4
        '
        Me.Perm4.Location = New System.Drawing.Point(416, 392)
        Me.Perm4.MaxLength = 5
        Me.Perm4.Name = "Perm4"
        Me.Perm4.Size = New System.Drawing.Size(64, 20)
        Me.Perm4.TabIndex = 12
        Me.Perm4.Text = ""
        '
        'Perm3
        '
        Me.Perm3.Location = New System.Drawing.Point(344, 392)
        Me.Perm3.MaxLength = 5
        Me.Perm3.Name = "Perm3"
        Me.Perm3.Size = New System.Drawing.Size(64, 20)
        Me.Perm3.TabIndex = 11
        Me.Perm3.Text = ""
        '
        'Perm2
        '
        Me.Perm2.Location = New System.Drawing.Point(272, 392)
        Me.Perm2.MaxLength = 5
        Me.Perm2.Name = "Perm2"
        Me.Perm2.Size = New System.Drawing.Size(64, 20)
        Me.Perm2.TabIndex = 10
        Me.Perm2.Text = ""
        '
        'Perm1
        '
        Me.Perm1.Location = New System.Drawing.Point(200, 392)
        Me.Perm1.MaxLength = 5
        Me.Perm1.Name = "Perm1"
        Me.Perm1.Size = New System.Drawing.Size(64, 20)
        Me.Perm1.TabIndex = 9
        Me.Perm1.Text = ""
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(80, 424)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(120, 23)
        Me.Label15.TabIndex = 78
        Me.Label15.Text = "Temporary Password:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Temp3
        '
        Me.Temp3.Location = New System.Drawing.Point(344, 424)
        Me.Temp3.MaxLength = 4
        Me.Temp3.Name = "Temp3"
        Me.Temp3.Size = New System.Drawing.Size(64, 20)
        Me.Temp3.TabIndex = 16
        Me.Temp3.Text = ""
        '
        'Temp2
        '
        Me.Temp2.Location = New System.Drawing.Point(272, 424)
        Me.Temp2.MaxLength = 4
        Me.Temp2.Name = "Temp2"
        Me.Temp2.Size = New System.Drawing.Size(64, 20)
        Me.Temp2.TabIndex = 15
        Me.Temp2.Text = ""
        '
        'Temp1
        '
        Me.Temp1.Location = New System.Drawing.Point(200, 424)
        Me.Temp1.MaxLength = 4
        Me.Temp1.Name = "Temp1"
        Me.Temp1.Size = New System.Drawing.Size(64, 20)
        Me.Temp1.TabIndex = 14
        Me.Temp1.Text = ""
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(488, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(168, 16)
        Me.Label16.TabIndex = 85
        Me.Label16.Text = "Press F1 for field-specific help."
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(144, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.TabIndex = 87
        Me.Label17.Text = "BatWatch Version:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProductRel
        '
        Me.txtProductRel.Location = New System.Drawing.Point(248, 16)
        Me.txtProductRel.Name = "txtProductRel"
        Me.txtProductRel.ReadOnly = True
        Me.txtProductRel.TabIndex = 88
        Me.txtProductRel.Text = ""
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(328, 112)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(120, 24)
        Me.Label18.TabIndex = 91
        Me.Label18.Text = "1-65535, 0=CDOSYS"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(72, 112)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(176, 24)
        Me.Label19.TabIndex = 90
        Me.Label19.Text = "Default SMTP (mail) Port Num:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(472, 152)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(128, 16)
        Me.Label20.TabIndex = 94
        Me.Label20.Text = "Name, *LOCAL"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(24, 144)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(224, 24)
        Me.Label21.TabIndex = 93
        Me.Label21.Text = "Default SMTP (mail) Src Domain Name:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FormSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(712, 566)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.txtSMTPSrcDomainName)
        Me.Controls.Add(Me.txtSMTPPort)
        Me.Controls.Add(Me.txtProductRel)
        Me.Controls.Add(Me.Perm5)
        Me.Controls.Add(Me.Perm4)
        Me.Controls.Add(Me.Perm3)
        Me.Controls.Add(Me.Perm2)
        Me.Controls.Add(Me.Perm1)
        Me.Controls.Add(Me.Temp3)
        Me.Controls.Add(Me.Temp2)
        Me.Controls.Add(Me.Temp1)
        Me.Controls.Add(Me.txtDftSigSvrPort)
        Me.Controls.Add(Me.txtDftSigSvrName)
        Me.Controls.Add(Me.txtDataPath)
        Me.Controls.Add(Me.txtSvrPortNum)
        Me.Controls.Add(Me.txtSvrAdptAddr)
        Me.Controls.Add(Me.txtSMTPServer)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.chkSigRelay)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnTestServer)
        Me.Controls.Add(Me.btnDataPathBrowse)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnTestEmail)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblMsg)
        Me.HP1.SetHelpKeyword(Me, "RefSettings.htm")
        Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormSettings"
        Me.HP1.SetShowHelp(Me, True)
        Me.Text = "Settings"
        Me.ResumeLayout(False)

    End Sub

End Class
