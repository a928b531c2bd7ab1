Partial Class FormSMTPTelnet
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
	Friend WithEvents btnClear As System.Windows.Forms.Button
	Friend WithEvents lblMsg As System.Windows.Forms.TextBox
	Friend WithEvents btnSend As System.Windows.Forms.Button
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtHost As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtFromAddr As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents txtToAddr As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents txtData As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents txtPort As System.Windows.Forms.TextBox
	Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
	Friend WithEvents TT1 As System.Windows.Forms.ToolTip
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents txtSrcDomainName As System.Windows.Forms.TextBox
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents txtSubject As System.Windows.Forms.TextBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormSMTPTelnet))
		Me.btnClear = New System.Windows.Forms.Button
		Me.lblMsg = New System.Windows.Forms.TextBox
		Me.btnSend = New System.Windows.Forms.Button
		Me.txtPort = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.txtHost = New System.Windows.Forms.TextBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.txtFromAddr = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.txtToAddr = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.txtData = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.HP1 = New System.Windows.Forms.HelpProvider
		Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.Label7 = New System.Windows.Forms.Label
		Me.txtSrcDomainName = New System.Windows.Forms.TextBox
		Me.Label8 = New System.Windows.Forms.Label
		Me.txtSubject = New System.Windows.Forms.TextBox
		Me.Label9 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'btnClear
		'
		Me.btnClear.Location = New System.Drawing.Point(480, 264)
		Me.btnClear.Name = "btnClear"
		Me.btnClear.TabIndex = 8
		Me.btnClear.Text = "Clear"
		'
		'lblMsg
		'
		Me.lblMsg.Location = New System.Drawing.Point(32, 304)
		Me.lblMsg.Multiline = True
		Me.lblMsg.Name = "lblMsg"
		Me.lblMsg.ReadOnly = True
		Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.lblMsg.Size = New System.Drawing.Size(528, 312)
		Me.lblMsg.TabIndex = 32
		Me.lblMsg.Text = ""
		'
		'btnSend
		'
		Me.btnSend.Location = New System.Drawing.Point(16, 264)
		Me.btnSend.Name = "btnSend"
		Me.btnSend.TabIndex = 7
		Me.btnSend.Text = "Send"
		'
		'txtPort
		'
		Me.txtPort.Location = New System.Drawing.Point(168, 40)
		Me.txtPort.MaxLength = 128
		Me.txtPort.Name = "txtPort"
		Me.txtPort.Size = New System.Drawing.Size(56, 20)
		Me.txtPort.TabIndex = 1
		Me.txtPort.Text = ""
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(48, 40)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(112, 16)
		Me.Label2.TabIndex = 29
		Me.Label2.Text = "Port Number:"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtHost
		'
		Me.txtHost.Location = New System.Drawing.Point(168, 8)
		Me.txtHost.MaxLength = 128
		Me.txtHost.Name = "txtHost"
		Me.txtHost.Size = New System.Drawing.Size(368, 20)
		Me.txtHost.TabIndex = 0
		Me.txtHost.Text = ""
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(48, 8)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(112, 16)
		Me.Label1.TabIndex = 27
		Me.Label1.Text = "Host Server Name:"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtFromAddr
		'
		Me.txtFromAddr.Location = New System.Drawing.Point(168, 104)
		Me.txtFromAddr.MaxLength = 128
		Me.txtFromAddr.Name = "txtFromAddr"
		Me.txtFromAddr.Size = New System.Drawing.Size(368, 20)
		Me.txtFromAddr.TabIndex = 3
		Me.txtFromAddr.Text = ""
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(48, 104)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(112, 16)
		Me.Label3.TabIndex = 34
		Me.Label3.Text = "mail from:"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtToAddr
		'
		Me.txtToAddr.Location = New System.Drawing.Point(168, 136)
		Me.txtToAddr.MaxLength = 128
		Me.txtToAddr.Name = "txtToAddr"
		Me.txtToAddr.Size = New System.Drawing.Size(368, 20)
		Me.txtToAddr.TabIndex = 4
		Me.txtToAddr.Text = ""
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(48, 136)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(112, 16)
		Me.Label4.TabIndex = 36
		Me.Label4.Text = "rcpt to:"
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtData
		'
		Me.txtData.Location = New System.Drawing.Point(168, 200)
		Me.txtData.MaxLength = 128
		Me.txtData.Name = "txtData"
		Me.txtData.Size = New System.Drawing.Size(368, 20)
		Me.txtData.TabIndex = 6
		Me.txtData.Text = ""
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(48, 200)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(112, 16)
		Me.Label5.TabIndex = 38
		Me.Label5.Text = "data"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(160, 240)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(200, 23)
		Me.Label6.TabIndex = 40
		Me.Label6.Text = "CR-LF  <dot>  CR-LF will be added"
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(480, 232)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(100, 32)
		Me.Label7.TabIndex = 73
		Me.Label7.Text = "Press F1 for field-specific help."
		'
		'txtSrcDomainName
		'
		Me.txtSrcDomainName.Location = New System.Drawing.Point(168, 72)
		Me.txtSrcDomainName.MaxLength = 128
		Me.txtSrcDomainName.Name = "txtSrcDomainName"
		Me.txtSrcDomainName.Size = New System.Drawing.Size(368, 20)
		Me.txtSrcDomainName.TabIndex = 2
		Me.txtSrcDomainName.Text = ""
		'
		'Label8
		'
		Me.Label8.Location = New System.Drawing.Point(24, 72)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(136, 16)
		Me.Label8.TabIndex = 75
		Me.Label8.Text = "Source Domain Name:"
		Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtSubject
		'
		Me.txtSubject.Location = New System.Drawing.Point(168, 168)
		Me.txtSubject.MaxLength = 128
		Me.txtSubject.Name = "txtSubject"
		Me.txtSubject.Size = New System.Drawing.Size(368, 20)
		Me.txtSubject.TabIndex = 5
		Me.txtSubject.Text = ""
		'
		'Label9
		'
		Me.Label9.Location = New System.Drawing.Point(48, 168)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(112, 16)
		Me.Label9.TabIndex = 77
		Me.Label9.Text = "subject:"
		Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'FormSMTPTelnet
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(592, 622)
		Me.Controls.Add(Me.txtSubject)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.txtSrcDomainName)
		Me.Controls.Add(Me.Label8)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.txtData)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.txtToAddr)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.txtFromAddr)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.btnClear)
		Me.Controls.Add(Me.lblMsg)
		Me.Controls.Add(Me.btnSend)
		Me.Controls.Add(Me.txtPort)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.txtHost)
		Me.Controls.Add(Me.Label1)
		Me.HP1.SetHelpKeyword(Me, "RefManager.htm#TestSMTPTelnet")
		Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "FormSMTPTelnet"
		Me.HP1.SetShowHelp(Me, True)
		Me.Text = "Test E-mail via Connection"
		Me.ResumeLayout(False)

	End Sub

End Class
