Imports BatWatchFunctions

Public Class FormTestEmail

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Private Sub TestEmail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		txtFromAddr.Text = ""
		txtToAddr.Text = ""
		txtSubject.Text = "QUAVABEX BatWatch Test Message"
		txtData.Text = "Test Data"
		lblMsg.Text = ""
	End Sub
	Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
		lblMsg.Text = ""
	End Sub
	Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
		Dim actRec As New ActionRec
		lblMsg.Text = EditFields()
		If lblMsg.Text <> "" Then
			Beep()
			Return
		End If
		' System.Web.Mail always sends to port 25 of the server.
		actRec.EmailSMTPSvr = txtSMTP.Text
		actRec.EmailFromAddr.Address = txtFromAddr.Text
		actRec.EmailToAddr.AddrAdd(New EmailAddr(txtToAddr.Text))
		actRec.EmailSubject = txtSubject.Text
		lblMsg.Text = BatUtil.EmailMsgMM(actRec, txtData.Text)
		If lblMsg.Text = "" Then lblMsg.Text = "OK"
	End Sub

	''' <summary>
	''' Returns the first error found and focuses that field, or "" when all pass.
	''' </summary>
	Private Function EditFields() As String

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
