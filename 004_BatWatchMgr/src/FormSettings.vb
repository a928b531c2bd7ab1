' Shows and edits the application's settings in a dialog. On load, each field is filled from its
' stored setting through BatUtil.GetSet, and any messages are gathered in lblMsg. On OK,
' EditFields checks every field with help from EditServerName and EditPort, and only then is each
' value written back with BatUtil.QUAVABEXWriteRegistry. The product key and temporary password
' are stored as one string each but edited as five 5-character boxes and three 4-character boxes.
' The test buttons pass the current, unsaved field values to separate test forms.
Imports System.IO
Public Class FormSettings

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		AddHandler Me.Load, AddressOf FormSettings_Load
	End Sub

    ''' <summary>
    ''' Fills every field from its setting; a setting that can't be read adds its message to lblMsg.
    ''' </summary>
    Private Sub FormSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting holds the values that have no single text box of their own: the relay flag, the
        ' product key and the temporary password.
        Dim Setting As String
        lblMsg.Text = ""
        SetHelp()
        lblMsg.Text &= BatUtil.GetSet(txtDataPath.Text, BatUtil.regDataPath)
        lblMsg.Text &= BatUtil.GetSet(txtSMTPServer.Text, BatUtil.regSMTPServer, True)
        lblMsg.Text &= BatUtil.GetSet(txtSMTPPort.Text, BatUtil.regSMTPPort)
        lblMsg.Text &= BatUtil.GetSet(txtSMTPSrcDomainName.Text, BatUtil.regSMTPSrcDomainName, True)
        lblMsg.Text &= BatUtil.GetSet(txtSvrAdptAddr.Text, BatUtil.regSvrAdptAddr, True)
        lblMsg.Text &= BatUtil.GetSet(txtSvrPortNum.Text, BatUtil.regSvrPortNum)
        lblMsg.Text &= BatUtil.GetSet(txtDftSigSvrName.Text, BatUtil.regDftSigSvrName, True)
        lblMsg.Text &= BatUtil.GetSet(txtDftSigSvrPort.Text, BatUtil.regDftSigSvrPort, True)
        lblMsg.Text &= BatUtil.GetSet(Setting, BatUtil.regSigRelay)
        ' Only the text "true", in any case and with any padding, checks the box. btnOK stores
        ' Checked.ToString ("True" or "False"), which reads back correctly here.
        chkSigRelay.Checked = (UCase(Trim(Setting)) = "TRUE")
        ' Setting is reset before each reuse, so one read's value does not remain in the variable
        ' for the next.
        Setting = ""
        lblMsg.Text &= BatUtil.GetSet(Setting, BatUtil.regProductKey, True)
        ' Splits the stored key into 5-character pieces, for example characters 1-5, 6-10 and so
        ' on up to 21-25. A shorter value leaves the later boxes short or empty, because Mid
        ' returns "" past the end of the string.
        Perm1.Text = Mid(Setting, 1, 5)
        Perm2.Text = Mid(Setting, 6, 5)
        Perm3.Text = Mid(Setting, 11, 5)
        Perm4.Text = Mid(Setting, 16, 5)
        Perm5.Text = Mid(Setting, 21, 5)
        Setting = ""
        lblMsg.Text &= BatUtil.GetSet(Setting, BatUtil.regTempPW, True)
        ' Splits the 12-character password into three 4-character pieces, as done for the key
        ' above.
        Temp1.Text = Mid(Setting, 1, 4)
        Temp2.Text = Mid(Setting, 5, 4)
        Temp3.Text = Mid(Setting, 9, 4)
        lblMsg.Text &= BatUtil.GetSet(txtProductRel.Text, BatUtil.regProductRel)
    End Sub

    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName
        TT1.SetToolTip(txtDataPath, "The path where BatWatch places its application data.")
        TT1.SetToolTip(txtSMTPServer, "The Host Name or IP address of your mail server.")
        TT1.SetToolTip(txtSMTPPort, "The port that your mail server listens on.")
        TT1.SetToolTip(txtSMTPSrcDomainName, "The domain name placed on the helo command.")
        TT1.SetToolTip(txtSvrAdptAddr, "The adaptor address the BatWatchSvr on this machine will listen on.")
        TT1.SetToolTip(txtSvrPortNum, "The port the BatWatchSvr on this machine will listen on.")
        TT1.SetToolTip(txtDftSigSvrName, "The Machine to send signals to if not specified.")
        TT1.SetToolTip(txtDftSigSvrPort, "The Port to use to send signals to if not specified.")
        TT1.SetToolTip(chkSigRelay, "If the server cannot be connected, have the local server attempt to try later.")
        TT1.SetToolTip(btnDataPathBrowse, "Display directories.")
        TT1.SetToolTip(btnTestEmail, "Send a test e-mail messge.")
        TT1.SetToolTip(btnTestServer, "Send a test message to a BatWatch Server.")
        TT1.SetToolTip(btnOK, "Process changes.")
    End Sub

    ''' <summary>
    ''' Nothing is written unless every field passes EditFields. The writes then run in order and
    ''' stop at the first one that throws, so settings before it are already saved and later ones
    ''' keep their old values.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        lblMsg.Text = EditFields()
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regDataPath, txtDataPath.Text)
        Catch ex As Exception
            ' The exception message is shown from its 8th character on; Mid drops the first 7
            ' characters.
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSMTPServer, txtSMTPServer.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSMTPPort, txtSMTPPort.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSMTPSrcDomainName, txtSMTPSrcDomainName.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSvrAdptAddr, txtSvrAdptAddr.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSvrPortNum, txtSvrPortNum.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regDftSigSvrName, txtDftSigSvrName.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regDftSigSvrPort, txtDftSigSvrPort.Text)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSigRelay, chkSigRelay.Checked.ToString)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        ' Joins the five boxes back into one string. All-blank boxes give an empty key, which
        ' EditFields allows.
        TStr = Perm1.Text & Perm2.Text & Perm3.Text & Perm4.Text & Perm5.Text
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regProductKey, TStr)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        TStr = Temp1.Text & Temp2.Text & Temp3.Text
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regTempPW, TStr)
        Catch ex As Exception
            lblMsg.Text = "Error: " & Mid(ex.Message, 8)
            Exit Sub
        End Try
        ' Setting DialogResult closes the modal dialog and reports OK to the caller; this happens
        ' only after every write has succeeded.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns "" when all fields pass, otherwise the message for the first failing field, whose
    ''' control also gets focus. It trims and upper-cases fields in place, so the saved values match
    ''' what is shown.
    ''' </summary>
    Private Function EditFields() As String
        Dim I As Integer, TStr As String
        txtDataPath.Text = Trim(txtDataPath.Text)
        If System.IO.Directory.Exists(txtDataPath.Text) = False Then
            txtDataPath.Focus()
            EditFields = "Directory not found."
            Exit Function
        End If
        Dim Tmp As String
        Tmp = txtDataPath.Text & "\" & BatUtil.ActionDir
        ' A missing ActionDir does not return yet. If DLDir is also missing, its message is added
        ' on a new line, and the check below returns both messages together.
        If System.IO.Directory.Exists(Tmp) = False Then
            txtDataPath.Focus()
            EditFields = "Subdirectory " & BatUtil.ActionDir & " not found in specified Directory. Create it or select another directory."
        End If
        Tmp = txtDataPath.Text & "\" & BatUtil.DLDir
        If System.IO.Directory.Exists(Tmp) = False Then
            txtDataPath.Focus()
            If EditFields <> "" Then EditFields = EditFields & vbCrLf
            EditFields = EditFields & "Subdirectory " & BatUtil.DLDir & " not found in specified Directory. Create it or select another directory."
        End If
        If EditFields <> "" Then Exit Function
        txtSMTPServer.Text = Trim(txtSMTPServer.Text)
        ' The True argument is passed through to EditServerName; that function's only check is for
        ' spaces.
        Tmp = EditServerName(txtSMTPServer.Text, True)
        If Tmp <> "" Then
            txtSMTPServer.Focus()
            EditFields = Tmp
            Exit Function
        End If
        txtSMTPPort.Text = Trim(txtSMTPPort.Text)
        Tmp = EditPort(txtSMTPPort.Text)
        If Tmp <> "" Then
            txtSMTPPort.Focus()
            EditFields = Tmp
            Exit Function
        End If
        txtSMTPSrcDomainName.Text = Trim(txtSMTPSrcDomainName.Text)
        ' Any casing of "*local" is accepted as a special value rather than a host name.
        If UCase(txtSMTPSrcDomainName.Text) = "*LOCAL" Then
            txtSMTPSrcDomainName.Text = "*LOCAL"
            ' force correct case, else would say *Local
        End If
        txtSvrAdptAddr.Text = Trim(txtSvrAdptAddr.Text)
        ' A blank address skips parsing. Any text that IPAddress.Parse accepts passes; text that
        ' makes it throw fails.
        If txtSvrAdptAddr.Text <> "" Then
            Dim IPAddr As System.Net.IPAddress
            Try
                IPAddr = System.Net.IPAddress.Parse(txtSvrAdptAddr.Text)
            Catch ex As Exception
                txtSvrAdptAddr.Focus()
                EditFields = "Value must be in dotted decimal form (11.22.33.44)."
                Exit Function
            End Try
        End If
        txtSvrPortNum.Text = Trim(txtSvrPortNum.Text)
        Tmp = EditPort(txtSvrPortNum.Text)
        If Tmp <> "" Then
            txtSvrPortNum.Focus()
            EditFields = Tmp
            Exit Function
        End If
        txtDftSigSvrName.Text = Trim(txtDftSigSvrName.Text)
        Tmp = EditServerName(txtDftSigSvrName.Text, True)
        If Tmp <> "" Then
            txtDftSigSvrName.Focus()
            EditFields = Tmp
            Exit Function
        End If
        txtDftSigSvrPort.Text = Trim(txtDftSigSvrPort.Text)
        ' The default signal port is checked only when both the name and the port are filled in,
        ' so an empty port always passes.
        If txtDftSigSvrName.Text <> "" And txtDftSigSvrPort.Text <> "" Then
            Tmp = EditPort(txtDftSigSvrPort.Text)
            If Tmp <> "" Then
                txtDftSigSvrPort.Focus()
                EditFields = Tmp
                Exit Function
            End If
        End If
        Perm1.Text = UCase(Perm1.Text)
        Perm2.Text = UCase(Perm2.Text)
        Perm3.Text = UCase(Perm3.Text)
        Perm4.Text = UCase(Perm4.Text)
        Perm5.Text = UCase(Perm5.Text)
        TStr = Perm1.Text & Perm2.Text & Perm3.Text & Perm4.Text & Perm5.Text
        ' A key made entirely of spaces or empty boxes passes. Otherwise the joined text must be
        ' exactly 25 characters, each found in the set below; lowercase input was already
        ' upper-cased above.
        If Trim(TStr) <> "" Then
            If Len(TStr) <> 25 Then
                Perm1.Focus()
                EditFields = "Product Key must be 25 characters, A-Z or 0-9 (or blank)"
                Exit Function
            End If
            For I = 1 To 25
                ' InStr returns 0 when a character is not in the set, which rejects the whole key.
                If InStr("ABCDEFGHIJKLMNPQRSTUVWXYZ1234567890", Mid(TStr, I, 1)) = 0 Then
                    Perm1.Focus()
                    EditFields = "Product Key must be 25 characters, a-Z, A-Z, or 0-9 (or blank)"
                    Exit Function
                End If
            Next I
        End If
        Temp1.Text = UCase(Temp1.Text)
        Temp2.Text = UCase(Temp2.Text)
        Temp3.Text = UCase(Temp3.Text)
        TStr = Temp1.Text & Temp2.Text & Temp3.Text
        If Trim(TStr) <> "" Then
            ' For example, "0123456789AB" passes, while "0123456789AG" fails on its 12th
            ' character.
            If Len(TStr) <> 12 Then
                Temp1.Focus()
                EditFields = "Tempory password must be 12 hex digits, 0-9 A-F (or blank)"
                Exit Function
            End If
            For I = 1 To 12
                If InStr("1234567890ABCDEF", Mid(TStr, I, 1)) = 0 Then
                    Temp1.Focus()
                    EditFields = "Tempory password must be 12 hex digits, 0-9 A-F (or blank)"
                    Exit Function
                End If
            Next I
        End If
        EditFields = ""
    End Function

    ''' <summary>
    ''' Returns a message at the first space found. An empty name passes, because the loop never
    ''' runs.
    ''' </summary>
    Private Function EditServerName(ByVal inVal As String, ByVal NullOK As Boolean) As String
        Dim I As Integer
        For I = 1 To Len(inVal)
            If Mid(inVal, I, 1) = " " Then
                EditServerName = "Name cannot contain imbedded spaces."
                Exit Function
            End If
        Next I
        EditServerName = ""
    End Function

    ''' <summary>
    ''' For example, "80" passes, "80.5" fails the integer test, "70000" and "-1" fail the range
    ''' test, and "" or "abc" makes CDec throw and fails as not an integer.
    ''' </summary>
    Private Function EditPort(ByVal inVal As String) As String
        Try
            TDec = CDec(inVal)
        Catch ex As Exception
            EditPort = "Value must be an integer."
            Exit Function
        End Try
        If Int(TDec) <> TDec Then
            EditPort = "Value must be an integer."
            Exit Function
        End If
        If TDec < 0 Or TDec > 65535 Then
            EditPort = "Value must be in the range of 0 thru 65535."
            ' Value of 0 meand *CDOSYS
            Exit Function
        End If
        EditPort = ""
    End Function

    Private Sub btnTestEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestEmail.Click
        ' The port is checked first, as on save. Port 0 tests through frmTestEmail, and any other
        ' port through frmSMTPTelnet.
        lblMsg.Text = EditPort(txtSMTPPort.Text)
        If lblMsg.Text <> "" Then
            txtSMTPPort.Focus()
            Exit Sub
        End If
        ' EditPort has already accepted the text, so CDbl converts it here.
        If CDbl(txtSMTPPort.Text) = 0 Then
            frmTestEmail.txtSMTP.Text = txtSMTPServer.Text
            frmTestEmail.ShowDialog()
        Else
            frmSMTPTelnet.txtHost.Text = txtSMTPServer.Text
            frmSMTPTelnet.txtPort.Text = txtSMTPPort.Text
            frmSMTPTelnet.txtSrcDomainName.Text = txtSMTPSrcDomainName.Text
            frmSMTPTelnet.ShowDialog()
        End If
    End Sub

    Private Sub btnTestServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestServer.Click
        ' The test uses the current field values, even if they have not been saved.
        frmTestBatSvr.txtHost.Text = txtSvrAdptAddr.Text
        frmTestBatSvr.txtSvrPortNum.Text = txtSvrPortNum.Text
        frmTestBatSvr.ShowDialog()

    End Sub

    Private Sub btnDataPathBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataPathBrowse.Click
        'Puts up folder browser
        dlg1.SelectedPath = txtDataPath.Text
        dlg1.Description = "Select the BatWatch Data Folder"
        If dlg1.ShowDialog() = DialogResult.OK Then txtDataPath.Text = dlg1.SelectedPath
    End Sub


End Class
