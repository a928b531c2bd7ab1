Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports BatWatchMgr
Imports Xunit

''' <summary>
''' The manager's forms live on one thread with its own message loop, as in the program; tests
''' hand their steps to it.
''' </summary>
Public Class Ui

    Private Shared Pump As Control

    Public Shared Sub Run(ByVal inAction As Action)
        If Pump Is Nothing Then Start()
        Pump.Invoke(inAction)
    End Sub

    ' Not a Shared Sub New: the loop's thread sets Pump while this waits.
    Private Shared Sub Start()
        Dim Ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Pump = New Control()
                                Dim h As IntPtr = Pump.Handle
                                Ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Ready.WaitOne()
    End Sub

    ''' <summary>
    ''' Runs inOpen, which shows inDialog modally; once the dialog is up, runs inAction on it and
    ''' closes it if it is still open.
    ''' </summary>
    Public Shared Sub WithDialog(ByVal inDialog As Form, ByVal inOpen As Action, ByVal inAction As Action)
        Dim Failure As Exception = Nothing
        Run(Sub()
                Dim t As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       If Not inDialog.Visible Then Return
                                       t.Stop()
                                       Try
                                           inAction()
                                       Catch ex As Exception
                                           Failure = ex
                                       End Try
                                       If inDialog.DialogResult = DialogResult.None Then inDialog.DialogResult = DialogResult.Cancel
                                   End Sub
                t.Start()
                inOpen()
            End Sub)
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub

    ''' <summary>Calls a form's own event handler, as its button or menu would.</summary>
    Public Shared Sub Handler(ByVal inForm As Object, ByVal inName As String)
        inForm.GetType().GetMethod(inName, BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(inForm, {Nothing, EventArgs.Empty})
    End Sub

End Class

Public Class MgrTests

    Private Shared Main As Form1

    Public Sub New()
        Harness.Init()
        Ui.Run(Sub()
                   If Main Is Nothing Then
                       Main = New Form1()
                       Main.Show()
                   End If
               End Sub)
    End Sub

    <Fact>
    Public Sub MainWindowShowsTrialAboutAndHelp()
        Ui.Run(Sub()
                   Dim F As New Form1()
                   F.Show()
                   Assert.StartsWith("Your trial will expire in ", F.lblMsg.Text)
                   F.Close()
               End Sub)
        Ui.WithDialog(frmAbout, Sub() Main.MenuAboutBatWatch.PerformClick(),
                      Sub()
                          Assert.Contains(" - Version ", frmAbout.lblText.Text)
                          Assert.Contains("100 Sample Road", frmAbout.lblText.Text)
                      End Sub)
        Ui.Run(Sub() Main.MenuBatWatchHelp.PerformClick())
    End Sub

    <Fact>
    Public Sub SettingsShowsChecksAndSaves()
        Dim TempPW As String = BatUtil.QUAVABEXReadRegistry("TempPW")
        Ui.WithDialog(frmSettings, Sub() Main.btnSettings.PerformClick(),
            Sub()
                With frmSettings
                    Assert.Equal("", .lblMsg.Text)
                    Assert.Equal("7788", .txtSvrPortNum.Text)
                    Assert.Equal("1.0", .txtProductRel.Text)
                    Assert.Equal(TempPW, .Temp1.Text & .Temp2.Text & .Temp3.Text)
                    .txtSMTPPort.Text = ""
                    .btnTestEmail.PerformClick()
                    Assert.Equal("Value must be an integer.", .lblMsg.Text)
                    .txtSMTPPort.Text = "70000"
                    .btnOK.PerformClick()
                    Assert.Equal("Value must be in the range of 0 thru 65535.", .lblMsg.Text)
                    .txtSMTPPort.Text = "25"
                    Dim Data As String = .txtDataPath.Text
                    .txtDataPath.Text = Data & "x"
                    .btnOK.PerformClick()
                    Assert.Equal("Directory not found.", .lblMsg.Text)
                    .txtDataPath.Text = Data
                    .txtSMTPServer.Text = "mail.example.com"
                    .btnOK.PerformClick()
                    Assert.Equal(DialogResult.OK, .DialogResult)
                End With
            End Sub)
        Assert.Equal("mail.example.com", BatUtil.QUAVABEXReadRegistry("SMTPServer"))
        Assert.Equal(TempPW, BatUtil.QUAVABEXReadRegistry("TempPW"))
    End Sub

    <Fact>
    Public Sub RegistrationSavesDetailsAndShowsRefusal()
        Dim Port As Integer = Harness.FreePort()
        Dim Svc = Harness.Start("WebSvc.exe", CStr(Port))
        Try
            Harness.WaitServer(Port, "")
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regWebSvcURL, "http://127.0.0.1:" & Port)
            Ui.WithDialog(frmRegister, Sub() Main.btnRegister.PerformClick(),
                Sub()
                    With frmRegister
                        Assert.Equal("To register your product, you must first enter a valid Product Key.", .lblMsg.Text)
                        Assert.False(.btnRegister.Enabled)
                        .optNewCustNum.Checked = True
                        .txtBilltoName.Text = "Acme Batch Ltd"
                        .txtBilltoAddr1.Text = "1 Main St"
                        .txtBilltoCity.Text = "Springfield"
                        .txtBilltoState.Text = "IL"
                        .txtBilltoContact.Text = "Pat Doe"
                        .txtBilltoSalut.Text = "Mx"
                        .txtBilltoEmailAddr.Text = "pat@acme.example"
                        .txtBilltoEmailAddrRe.Text = "pat@acme.example"
                        .chkShipSame.Checked = True
                        .btnSave.PerformClick()
                        Assert.Equal("Values saved.", .lblMsg.Text)
                        Ui.Handler(frmRegister, "btnRegister_Click")
                        Assert.Contains("not registered. Error Reported:Registration is refused", .lblMsg.Text)
                    End With
                End Sub)
            Assert.Equal("Acme Batch Ltd", BatUtil.QUAVABEXReadRegCust("BilltoName"))
            Ui.WithDialog(frmEmailInfo, Sub() frmEmailInfo.ShowDialog(),
                Sub()
                    frmEmailInfo.txtBilltoEmailAddr.Text = "pat@acme.example"
                    frmEmailInfo.txtBilltoEmailAddrRe.Text = "pat@acme.example"
                    frmEmailInfo.btnGo.PerformClick()
                    Assert.Equal("Your e-mail address is not regitered with QUAVABEX.", frmEmailInfo.lblMsg.Text)
                End Sub)
        Finally
            Svc.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub TestsActionAndDeadlineFiles()
        Dim Dir As String = Harness.NewDir()
        File.WriteAllLines(Dir & "/Act.txt", {"WriteEventLog=True"})
        File.WriteAllLines(Dir & "/Bad.txt", {"WriteEventLog=True", "Colour=Red"})
        Ui.WithDialog(frmTestAction, Sub() Main.btnTestAction.PerformClick(),
            Sub()
                frmTestAction.txtActionID.Text = Dir & "/Act.txt"
                frmTestAction.btnGo.PerformClick()
                Assert.Equal("OK", frmTestAction.lblMsg.Text)
                frmTestAction.txtActionID.Text = Dir & "/Bad.txt"
                frmTestAction.btnGo.PerformClick()
                Assert.EndsWith("Line 2 Invalid Parameter Colour", frmTestAction.lblMsg.Text)
            End Sub)
        Directory.CreateDirectory(Dir & "/Deadlines")
        Directory.CreateDirectory(Dir & "/ActionIDs")
        File.Copy(Dir & "/Act.txt", Dir & "/ActionIDs/Act.txt")
        File.WriteAllLines(Dir & "/Deadlines/DL.txt", {"ScheduleType=Daily", "ScheduleTime=06:00", "ActionFileName=Act",
                                                      "RecencyType=Hour", "RecencyValue=2", "ItemName=Load"})
        File.WriteAllLines(Dir & "/Deadlines/Bad.txt", {"ScheduleType=Hourly"})
        Ui.WithDialog(frmTestDL, Sub() Main.btnTestDL.PerformClick(),
            Sub()
                frmTestDL.txtDLName.Text = Dir & "\Deadlines\DL.txt"
                frmTestDL.btnGo.PerformClick()
                Assert.Equal("OK", frmTestDL.lblMsg.Text)
                frmTestDL.txtDLName.Text = Dir & "\Deadlines\Bad.txt"
                frmTestDL.btnGo.PerformClick()
                Assert.EndsWith("Line 1 Type must be Daily, Weekly, or Monthly", frmTestDL.lblMsg.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub EmailTestsReachSmtpServer()
        Dim Port As Integer = Harness.FreePort()
        Dim Box As String = Harness.NewDir() & "/box"
        Dim Smtp = Harness.StartSmtp(Port, Box)
        Try
            Ui.WithDialog(frmSMTPTelnet, Sub() Main.btnSMTPTelnet.PerformClick(),
                Sub()
                    frmSMTPTelnet.txtHost.Text = "127.0.0.1"
                    frmSMTPTelnet.txtPort.Text = CStr(Port)
                    frmSMTPTelnet.txtFromAddr.Text = "mgr@example.com"
                    frmSMTPTelnet.txtToAddr.Text = "ops@example.com"
                    frmSMTPTelnet.btnSend.PerformClick()
                    Assert.Contains("250", frmSMTPTelnet.lblMsg.Text)
                End Sub)
            Assert.Contains("Subject: QUAVABEX BatWatch Test Message", Harness.Mails(Box).Single())
        Finally
            Smtp.Kill()
        End Try
        Box = Harness.NewDir() & "/box"
        Smtp = Harness.StartSmtp(25, Box)
        Try
            Ui.WithDialog(frmTestEmail, Sub() Main.btnTestEmail.PerformClick(),
                Sub()
                    frmTestEmail.txtSMTP.Text = "127.0.0.1"
                    frmTestEmail.txtFromAddr.Text = "mgr@example.com"
                    frmTestEmail.txtToAddr.Text = "ops@example.com"
                    frmTestEmail.btnSend.PerformClick()
                    Assert.Equal("OK", frmTestEmail.lblMsg.Text)
                End Sub)
            Assert.Contains("From: <mgr@example.com>", Harness.Mails(Box).Single())
        Finally
            Smtp.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionTestSignalAndEndServer()
        Dim S As New Site()
        S.Start()
        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regSvrPortNum, CStr(S.Port))
            Ui.WithDialog(frmTestBatSvr, Sub() Main.btnTestSvr.PerformClick(),
                Sub()
                    frmTestBatSvr.txtHost.Text = "127.0.0.1"
                    frmTestBatSvr.txtSvrPortNum.Text = CStr(S.Port)
                    frmTestBatSvr.btnSend.PerformClick()
                    Assert.Contains("Read: 000 OK", frmTestBatSvr.lblMsg.Text)
                End Sub)
            Ui.WithDialog(frmTestSignal, Sub() Main.btnTestSignal.PerformClick(),
                Sub()
                    frmTestSignal.txtHost.Text = "127.0.0.1"
                    frmTestSignal.txtSvrPortNum.Text = CStr(S.Port)
                    frmTestSignal.btnSend.PerformClick()
                    Assert.Contains("Read: 000 OK", frmTestSignal.lblMsg.Text)
                End Sub)
            Ui.WithDialog(frmEndBWSvr, Sub() Main.btnEndBWSvr.PerformClick(),
                Sub()
                    frmEndBWSvr.txtServerName.Text = "127.0.0.1"
                    frmEndBWSvr.btnEnd.PerformClick()
                    Assert.Equal(DialogResult.OK, frmEndBWSvr.DialogResult)
                End Sub)
            Assert.True(S.Svr.WaitForExit(30000))
        Finally
            If Not S.Svr.HasExited Then S.Svr.Kill()
        End Try
    End Sub

End Class
