Partial Class Form1

    ''' <summary>
    ''' The main entry point for the application. Run
    ''' for Me form.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = ""
        SetHelp()
        BatUtil.evLogFunction = "BatWatchMgr"
        lblCopyRight.Text = "Copyright 2004, " & Today.Year & " Example Works Ltd"
        HP1.HelpNamespace = BatUtil.HelpFileName
        ' The check runs only while lblMsg is still empty after the setup steps above.
        If lblMsg.Text = "" Then CheckPW()
    End Sub
    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName
    End Sub
    ''' <summary>
    ''' A message from ChkRegP takes precedence; BatUtil.EWarn is shown only when ChkRegP returns an
    ''' empty string.
    ''' </summary>
    Private Sub CheckPW()
        lblMsg.Text = BatUtil.ChkRegP(BatUtil.regTempPW, False)
        If lblMsg.Text <> "" Then Exit Sub
        lblMsg.Text = BatUtil.EWarn
    End Sub

    Private Sub MenuAboutBatWatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAboutBatWatch.Click
        frmAbout.ShowDialog()
    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        Dim BInit As String = "You must be able to Read/Write the Regstry's Local_Machine area to use this option."
        ' Reading the debug-mode value and then writing the same value back tests registry read
        ' and write access; if either step throws, the dialog is not opened.
        Try
            TStr = BatUtil.QUAVABEXReadRegistry(BatUtil.regDebugMode)
        Catch ex As Exception
            lblMsg.Text = BInit
            Exit Sub
        End Try
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regDebugMode, TStr)
        Catch ex As Exception
            lblMsg.Text = BInit
            Exit Sub
        End Try
        frmSettings.ShowDialog()
        ' Re-check after the dialog closes, because the settings may have changed the outcome.
        CheckPW()
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        frmRegister.ShowDialog()
        CheckPW()
    End Sub

    Private Sub btnTestSvr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestSvr.Click
        frmTestBatSvr.txtHost.Text = Environment.MachineName
        ' On a non-empty message the port field is set to 0 and the message stays visible in
        ' lblMsg.
        lblMsg.Text = BatUtil.GetSet(frmTestBatSvr.txtSvrPortNum.Text, BatUtil.regSvrPortNum, False)
        If lblMsg.Text <> "" Then frmTestBatSvr.txtSvrPortNum.Text = 0
        frmTestBatSvr.ShowDialog()
    End Sub

    Private Sub btnTestAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestAction.Click
        frmTestAction.ShowDialog()
    End Sub

    Private Sub btnTestDL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestDL.Click
        frmTestDL.ShowDialog()
    End Sub

    Private Sub btnSMTPTelnet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSMTPTelnet.Click
        ' Fields are cleared first, so a failed read leaves them blank.
        frmSMTPTelnet.txtHost.Text = ""
        Dim TestPort As String
        TStr = BatUtil.GetSet(frmSMTPTelnet.txtHost.Text, BatUtil.regSMTPServer, True)
        ' TStr is overwritten here, so only a failed port lookup changes what is shown, and a
        ' failure gives port 0.
        TStr = BatUtil.GetSet(TestPort, BatUtil.regSMTPPort, False)
        If TStr <> "" Then
            frmSMTPTelnet.txtPort.Text = 0
        Else
            frmSMTPTelnet.txtPort.Text = TestPort
        End If
        frmSMTPTelnet.txtSrcDomainName.Text = ""
        ' The result of the domain lookup is not checked.
        TStr = BatUtil.GetSet(frmSMTPTelnet.txtSrcDomainName.Text, BatUtil.regSMTPSrcDomainName, True)
        frmSMTPTelnet.ShowDialog()
    End Sub

    Private Sub MenuBatWatchHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBatWatchHelp.Click
        Help.ShowHelp(Me, BatUtil.HelpFileName, HelpNavigator.TableOfContents)
    End Sub

    Private Sub btnEndBWSvr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEndBWSvr.Click
        frmEndBWSvr.ShowDialog()
    End Sub

    Private Sub btnTestSignal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestSignal.Click
        frmTestSignal.ShowDialog()
    End Sub

    Private Sub btnTestEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestEmail.Click
        frmTestEmail.txtSMTP.Text = ""
        ' The lookup result is not checked, so on failure the SMTP field stays blank.
        TStr = BatUtil.GetSet(frmTestEmail.txtSMTP.Text, BatUtil.regSMTPServer, True)
        frmTestEmail.ShowDialog()
    End Sub
End Class
