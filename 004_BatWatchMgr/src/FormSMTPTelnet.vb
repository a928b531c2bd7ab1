' Sends a single test e-mail through an SMTP server the user names. On load it sets default
' subject and body text, clears the address fields, and resets the port to 25 when it is not a
' usable number. Send validates the fields with EditFields, then copies them into an ActionRec
' with one recipient and passes it to BatUtil.EmailMsg. The status label then shows EmailMsg's
' result and any text in BatUtil.LogMsg. Clear only empties the status label.
Imports BatWatchFunctions

Public Class FormSMTPTelnet

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Private Sub SMTPTelnet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		txtFromAddr.Text = ""
		txtToAddr.Text = ""
		txtSubject.Text = "QUAVABEX BatWatch Test Message"
		txtData.Text = "Test Data"
		' CInt throws on empty or non-numeric text, which the catch turns into port 25; the Val
		' check then covers text like "0" that converts without error.
		Try
			Dim Port As Integer = CInt(txtPort.Text)
		Catch
			txtPort.Text = "25"
		End Try
		If Val(txtPort.Text) = 0 Then txtPort.Text = "25"
		lblMsg.Text = ""
		SetHelp()
	End Sub
	Private Sub SetHelp()
		HP1.HelpNamespace = BatUtil.HelpFileName
		TT1.SetToolTip(txtHost, "The Host Name or IP address of the SMTP Server.")
		TT1.SetToolTip(txtPort, "The port the SMTP Server is listening on.")
		TT1.SetToolTip(txtSrcDomainName, "The the domain name to include when sending the HELO command (yourcompany.com).")
		TT1.SetToolTip(txtFromAddr, "The mail from address (me@here.com).")
		TT1.SetToolTip(txtToAddr, "The mail recipient (you@there.com).")
		TT1.SetToolTip(txtSubject, "The mail Subject.")
		TT1.SetToolTip(txtData, "The message body.")
		TT1.SetToolTip(btnSend, "Send the e-mail.")
		TT1.SetToolTip(btnClear, "Clear the message area.")
		TT1.SetToolTip(lblMsg, "Status information from each command sent.")
	End Sub
	Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
		lblMsg.Text = ""
	End Sub
	Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
		Dim actRec As New ActionRec
		' EditFields returns "" when every check passes; any other text is the error message, and
		' the faulty box already has focus.
		lblMsg.Text = EditFields()
		If lblMsg.Text <> "" Then
			Beep()
			Return
		End If
		actRec.EmailSMTPSvr = txtHost.Text
		actRec.EmailSMTPPort = CInt(txtPort.Text)
		actRec.EmailSMTPSrcDomainName = txtSrcDomainName.Text
		actRec.EmailFromAddr.Address = txtFromAddr.Text
		actRec.EmailFromAddr.Name = ""
		Dim addrt As New EmailAddr
		addrt.Address = txtToAddr.Text
		addrt.Name = ""
		' AddrAdd returns "" on success; any other text is reported as the reason the to-address
		' was refused.
		Dim addrResult As String = actRec.EmailToAddr.AddrAdd(addrt)
		If addrResult <> "" Then
			lblMsg.Text = "Error processing to-address: " & addrResult
			Beep()
			Return
		End If
		actRec.EmailSubject = txtSubject.Text
		actRec.EmailWriteLog = True
		actRec.EmailSMTPSrcDomainName = txtSrcDomainName.Text
		lblMsg.Text = BatUtil.EmailMsg(actRec, txtData.Text, False, False)
		' LogMsg goes under EmailMsg's result, with a line break only when both are non-empty.
		If BatUtil.LogMsg <> "" Then
			If lblMsg.Text <> "" Then lblMsg.Text &= vbCrLf
			lblMsg.Text &= BatUtil.LogMsg
		End If
	End Sub

	Private Function EditFields() As String

		' Trimmed values are written back to the text boxes, so btnSend_Click reads the trimmed
		' text. The port must be all digits and at least 1, e.g. "0" fails here. The first failed
		' check is the one returned. Host and domain are not checked.
		txtPort.Text = Trim(txtPort.Text)
		Dim Err As String = BatUtil.CheckDigits(txtPort.Text)
		If Err <> "" Then
			txtPort.Focus()
			Return Err
		End If
		If Val(txtPort.Text) < 1 Then
			txtPort.Focus()
			Return "Port must be > 0."
		End If

		txtFromAddr.Text = Trim(txtFromAddr.Text)
		If txtFromAddr.Text = "" Then
			txtFromAddr.Focus()
			Return "Value cannot be blank."
		End If
		txtToAddr.Text = Trim(txtToAddr.Text)
		If txtToAddr.Text = "" Then
			txtToAddr.Focus()
			Return "Value cannot be blank."
		End If

		Return ""

	End Function
End Class
