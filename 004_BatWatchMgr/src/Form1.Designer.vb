Partial Class Form1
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
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuBatWatchHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAboutBatWatch As System.Windows.Forms.MenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnTestSvr As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnTestAction As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnTestDL As System.Windows.Forms.Button
    Friend WithEvents lblCopyRight As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSMTPTelnet As System.Windows.Forms.Button
    Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TT1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnTestEmail As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnEndBWSvr As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnTestSignal As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuBatWatchHelp = New System.Windows.Forms.MenuItem
        Me.MenuAboutBatWatch = New System.Windows.Forms.MenuItem
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSettings = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnTestSvr = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnTestAction = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnTestDL = New System.Windows.Forms.Button
        Me.lblCopyRight = New System.Windows.Forms.Label
        Me.btnSMTPTelnet = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.HP1 = New System.Windows.Forms.HelpProvider
        Me.btnRegister = New System.Windows.Forms.Button
        Me.btnTestEmail = New System.Windows.Forms.Button
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnEndBWSvr = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.btnTestSignal = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelp})
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 0
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuBatWatchHelp, Me.MenuAboutBatWatch})
        Me.MenuHelp.Text = "Help"
        '
        'MenuBatWatchHelp
        '
        Me.MenuBatWatchHelp.Index = 0
        Me.MenuBatWatchHelp.Text = "BatWatch Help"
        '
        'MenuAboutBatWatch
        '
        Me.MenuAboutBatWatch.Index = 1
        Me.MenuAboutBatWatch.Text = "About BatWatch"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(48, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Manage Settings"
        '
        'btnSettings
        '
        Me.HP1.SetHelpKeyword(Me.btnSettings, "RefSettings.htm")
        Me.HP1.SetHelpNavigator(Me.btnSettings, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnSettings.Location = New System.Drawing.Point(24, 40)
        Me.btnSettings.Name = "btnSettings"
        Me.HP1.SetShowHelp(Me.btnSettings, True)
        Me.btnSettings.Size = New System.Drawing.Size(16, 16)
        Me.btnSettings.TabIndex = 1
        Me.btnSettings.Text = "X"
        '
        'lblMsg
        '
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(8, 256)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(528, 24)
        Me.lblMsg.TabIndex = 57
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(48, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(224, 16)
        Me.Label3.TabIndex = 61
        Me.Label3.Text = "Test Connection to a BatWatch Server"
        '
        'btnTestSvr
        '
        Me.HP1.SetHelpKeyword(Me.btnTestSvr, "RefManager.htm#TestServer")
        Me.HP1.SetHelpNavigator(Me.btnTestSvr, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnTestSvr.Location = New System.Drawing.Point(24, 112)
        Me.btnTestSvr.Name = "btnTestSvr"
        Me.HP1.SetShowHelp(Me.btnTestSvr, True)
        Me.btnTestSvr.Size = New System.Drawing.Size(16, 16)
        Me.btnTestSvr.TabIndex = 3
        Me.btnTestSvr.Text = "X"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(48, 136)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 16)
        Me.Label1.TabIndex = 63
        Me.Label1.Text = "Test Action Files"
        '
        'btnTestAction
        '
        Me.HP1.SetHelpKeyword(Me.btnTestAction, "RefManager.htm#TestAction")
        Me.HP1.SetHelpNavigator(Me.btnTestAction, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnTestAction.Location = New System.Drawing.Point(24, 136)
        Me.btnTestAction.Name = "btnTestAction"
        Me.HP1.SetShowHelp(Me.btnTestAction, True)
        Me.btnTestAction.Size = New System.Drawing.Size(16, 16)
        Me.btnTestAction.TabIndex = 4
        Me.btnTestAction.Text = "X"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(48, 160)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(168, 16)
        Me.Label4.TabIndex = 65
        Me.Label4.Text = "Test Deadline Files"
        '
        'btnTestDL
        '
        Me.HP1.SetHelpKeyword(Me.btnTestDL, "RefManager.htm#TestDeadline")
        Me.HP1.SetHelpNavigator(Me.btnTestDL, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnTestDL.Location = New System.Drawing.Point(24, 160)
        Me.btnTestDL.Name = "btnTestDL"
        Me.HP1.SetShowHelp(Me.btnTestDL, True)
        Me.btnTestDL.Size = New System.Drawing.Size(16, 16)
        Me.btnTestDL.TabIndex = 5
        Me.btnTestDL.Text = "X"
        '
        'lblCopyRight
        '
        Me.lblCopyRight.Location = New System.Drawing.Point(256, 192)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.Size = New System.Drawing.Size(280, 23)
        Me.lblCopyRight.TabIndex = 66
        Me.lblCopyRight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSMTPTelnet
        '
        Me.HP1.SetHelpKeyword(Me.btnSMTPTelnet, "RefManager.htm#TestSMTPTelnet")
        Me.HP1.SetHelpNavigator(Me.btnSMTPTelnet, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnSMTPTelnet.Location = New System.Drawing.Point(24, 184)
        Me.btnSMTPTelnet.Name = "btnSMTPTelnet"
        Me.HP1.SetShowHelp(Me.btnSMTPTelnet, True)
        Me.btnSMTPTelnet.Size = New System.Drawing.Size(16, 16)
        Me.btnSMTPTelnet.TabIndex = 6
        Me.btnSMTPTelnet.Text = "X"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(48, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 16)
        Me.Label5.TabIndex = 68
        Me.Label5.Text = "Test E-mail via Connection"
        '
        'btnRegister
        '
        Me.HP1.SetHelpKeyword(Me.btnRegister, "RefSettings.htm")
        Me.HP1.SetHelpNavigator(Me.btnRegister, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnRegister.Location = New System.Drawing.Point(24, 64)
        Me.btnRegister.Name = "btnRegister"
        Me.HP1.SetShowHelp(Me.btnRegister, True)
        Me.btnRegister.Size = New System.Drawing.Size(16, 16)
        Me.btnRegister.TabIndex = 2
        Me.btnRegister.Text = "X"
        '
        'btnTestEmail
        '
        Me.HP1.SetHelpKeyword(Me.btnTestEmail, "RefManager.htm#TestEmail")
        Me.HP1.SetHelpNavigator(Me.btnTestEmail, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnTestEmail.Location = New System.Drawing.Point(24, 208)
        Me.btnTestEmail.Name = "btnTestEmail"
        Me.HP1.SetShowHelp(Me.btnTestEmail, True)
        Me.btnTestEmail.Size = New System.Drawing.Size(16, 16)
        Me.btnTestEmail.TabIndex = 72
        Me.btnTestEmail.Text = "X"
        '
        'btnEndBWSvr
        '
        Me.btnEndBWSvr.Location = New System.Drawing.Point(24, 88)
        Me.btnEndBWSvr.Name = "btnEndBWSvr"
        Me.btnEndBWSvr.Size = New System.Drawing.Size(16, 16)
        Me.btnEndBWSvr.TabIndex = 74
        Me.btnEndBWSvr.Text = "X"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(48, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(168, 16)
        Me.Label9.TabIndex = 75
        Me.Label9.Text = "End a BatWatch Server"
        '
        'btnTestSignal
        '
        Me.btnTestSignal.Location = New System.Drawing.Point(24, 232)
        Me.btnTestSignal.Name = "btnTestSignal"
        Me.btnTestSignal.Size = New System.Drawing.Size(16, 16)
        Me.btnTestSignal.TabIndex = 76
        Me.btnTestSignal.Text = "X"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(48, 232)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(280, 16)
        Me.Label10.TabIndex = 77
        Me.Label10.Text = "Send a Test Signal to a BatWatch Server"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(48, 64)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(128, 16)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "Product Registration"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(160, 16)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Press F1 for field-specific help."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(416, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(120, 97)
        Me.PictureBox1.TabIndex = 71
        Me.PictureBox1.TabStop = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(48, 208)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(168, 16)
        Me.Label8.TabIndex = 73
        Me.Label8.Text = "Test E-mail via CDOSYS"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 289)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.btnTestSignal)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btnEndBWSvr)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnTestEmail)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnSMTPTelnet)
        Me.Controls.Add(Me.lblCopyRight)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnTestDL)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnTestAction)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnTestSvr)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnSettings)
        Me.HP1.SetHelpKeyword(Me, "RefManager.htm")
        Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.HP1.SetShowHelp(Me, True)
        Me.Text = "BatWatch Manager"
        Me.ResumeLayout(False)

    End Sub

End Class
