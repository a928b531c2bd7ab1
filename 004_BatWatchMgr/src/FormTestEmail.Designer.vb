Partial Class FormTestEmail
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

	Friend WithEvents btnClear As System.Windows.Forms.Button
	Friend WithEvents lblMsg As System.Windows.Forms.TextBox
	Friend WithEvents btnSend As System.Windows.Forms.Button
	Friend WithEvents txtSMTP As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtFromAddr As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtToAddr As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents txtSubject As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents txtData As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.btnClear = New System.Windows.Forms.Button
		Me.lblMsg = New System.Windows.Forms.TextBox
		Me.btnSend = New System.Windows.Forms.Button
		Me.txtSMTP = New System.Windows.Forms.TextBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.txtFromAddr = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.txtToAddr = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.txtSubject = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.txtData = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'txtSMTP
		'
		Me.txtSMTP.Location = New System.Drawing.Point(168, 8)
		Me.txtSMTP.MaxLength = 128
		Me.txtSMTP.Name = "txtSMTP"
		Me.txtSMTP.Size = New System.Drawing.Size(368, 20)
		Me.txtSMTP.TabIndex = 0
		Me.txtSMTP.Text = ""
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(24, 8)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(136, 16)
		Me.Label1.Text = "SMTP Server Name:"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtFromAddr
		'
		Me.txtFromAddr.Location = New System.Drawing.Point(168, 40)
		Me.txtFromAddr.MaxLength = 128
		Me.txtFromAddr.Name = "txtFromAddr"
		Me.txtFromAddr.Size = New System.Drawing.Size(368, 20)
		Me.txtFromAddr.TabIndex = 1
		Me.txtFromAddr.Text = ""
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(24, 40)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(136, 16)
		Me.Label2.Text = "mail from:"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtToAddr
		'
		Me.txtToAddr.Location = New System.Drawing.Point(168, 72)
		Me.txtToAddr.MaxLength = 128
		Me.txtToAddr.Name = "txtToAddr"
		Me.txtToAddr.Size = New System.Drawing.Size(368, 20)
		Me.txtToAddr.TabIndex = 2
		Me.txtToAddr.Text = ""
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(24, 72)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(136, 16)
		Me.Label3.Text = "rcpt to:"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtSubject
		'
		Me.txtSubject.Location = New System.Drawing.Point(168, 104)
		Me.txtSubject.MaxLength = 128
		Me.txtSubject.Name = "txtSubject"
		Me.txtSubject.Size = New System.Drawing.Size(368, 20)
		Me.txtSubject.TabIndex = 3
		Me.txtSubject.Text = ""
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(24, 104)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(136, 16)
		Me.Label4.Text = "subject:"
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtData
		'
		Me.txtData.Location = New System.Drawing.Point(168, 136)
		Me.txtData.MaxLength = 128
		Me.txtData.Name = "txtData"
		Me.txtData.Size = New System.Drawing.Size(368, 20)
		Me.txtData.TabIndex = 4
		Me.txtData.Text = ""
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(24, 136)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(136, 16)
		Me.Label5.Text = "data"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'btnSend
		'
		Me.btnSend.Location = New System.Drawing.Point(16, 176)
		Me.btnSend.Name = "btnSend"
		Me.btnSend.TabIndex = 5
		Me.btnSend.Text = "Send"
		'
		'btnClear
		'
		Me.btnClear.Location = New System.Drawing.Point(480, 176)
		Me.btnClear.Name = "btnClear"
		Me.btnClear.TabIndex = 6
		Me.btnClear.Text = "Clear"
		'
		'lblMsg
		'
		Me.lblMsg.Location = New System.Drawing.Point(32, 216)
		Me.lblMsg.Multiline = True
		Me.lblMsg.Name = "lblMsg"
		Me.lblMsg.ReadOnly = True
		Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.lblMsg.Size = New System.Drawing.Size(528, 200)
		Me.lblMsg.Text = ""
		'
		'FormTestEmail
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(592, 432)
		Me.Controls.Add(Me.txtSMTP)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.txtFromAddr)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.txtToAddr)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.txtSubject)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.txtData)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.btnSend)
		Me.Controls.Add(Me.btnClear)
		Me.Controls.Add(Me.lblMsg)
		Me.Name = "FormTestEmail"
		Me.Text = "Test E-mail via CDOSYS"
		Me.ResumeLayout(False)

	End Sub

End Class
