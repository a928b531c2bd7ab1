Partial Class FormTestEmail
	Inherits System.Windows.Forms.Form

	Friend WithEvents btnClear As System.Windows.Forms.Button
	Friend WithEvents lblMsg As System.Windows.Forms.TextBox
	Friend WithEvents btnSend As System.Windows.Forms.Button
	Friend WithEvents txtSMTP As System.Windows.Forms.TextBox
	Friend WithEvents txtFromAddr As System.Windows.Forms.TextBox
	Friend WithEvents txtToAddr As System.Windows.Forms.TextBox
	Friend WithEvents txtSubject As System.Windows.Forms.TextBox
	Friend WithEvents txtData As System.Windows.Forms.TextBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.btnClear = New System.Windows.Forms.Button
		Me.lblMsg = New System.Windows.Forms.TextBox
		Me.btnSend = New System.Windows.Forms.Button
		Me.txtSMTP = New System.Windows.Forms.TextBox
		Me.txtFromAddr = New System.Windows.Forms.TextBox
		Me.txtToAddr = New System.Windows.Forms.TextBox
		Me.txtSubject = New System.Windows.Forms.TextBox
		Me.txtData = New System.Windows.Forms.TextBox
		Me.SuspendLayout()
		Dim Row As Integer = 8
		For Each Field As Object() In New Object() { _
			New Object() {txtSMTP, "SMTP Server Name:"}, New Object() {txtFromAddr, "mail from:"}, _
			New Object() {txtToAddr, "rcpt to:"}, New Object() {txtSubject, "subject:"}, _
			New Object() {txtData, "data"}}
			Dim Caption As New System.Windows.Forms.Label
			Caption.Location = New System.Drawing.Point(24, Row)
			Caption.Size = New System.Drawing.Size(136, 16)
			Caption.Text = CStr(Field(1))
			Caption.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			Dim Box As System.Windows.Forms.TextBox = CType(Field(0), System.Windows.Forms.TextBox)
			Box.Location = New System.Drawing.Point(168, Row)
			Box.MaxLength = 128
			Box.Size = New System.Drawing.Size(368, 20)
			Me.Controls.Add(Caption)
			Me.Controls.Add(Box)
			Row += 32
		Next
		Me.btnSend.Location = New System.Drawing.Point(16, 176)
		Me.btnSend.Text = "Send"
		Me.btnClear.Location = New System.Drawing.Point(480, 176)
		Me.btnClear.Text = "Clear"
		Me.lblMsg.Location = New System.Drawing.Point(32, 216)
		Me.lblMsg.Multiline = True
		Me.lblMsg.ReadOnly = True
		Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.lblMsg.Size = New System.Drawing.Size(528, 200)
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(592, 432)
		Me.Controls.Add(Me.btnSend)
		Me.Controls.Add(Me.btnClear)
		Me.Controls.Add(Me.lblMsg)
		Me.Name = "FormTestEmail"
		Me.Text = "Test E-mail via CDOSYS"
		Me.ResumeLayout(False)

	End Sub

End Class
