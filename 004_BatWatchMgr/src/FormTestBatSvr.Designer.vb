Partial Class FormTestBatSvr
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

    Friend WithEvents lblMsg As System.Windows.Forms.TextBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSvrPortNum As System.Windows.Forms.TextBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TT1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label7 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormTestBatSvr))
        Me.lblMsg = New System.Windows.Forms.TextBox
        Me.btnSend = New System.Windows.Forms.Button
        Me.txtSvrPortNum = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtHost = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnClear = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.HP1 = New System.Windows.Forms.HelpProvider
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label7 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(16, 168)
        Me.lblMsg.Multiline = True
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.ReadOnly = True
        Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lblMsg.Size = New System.Drawing.Size(528, 200)
        Me.lblMsg.TabIndex = 25
        Me.lblMsg.Text = ""
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(16, 136)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.TabIndex = 24
        Me.btnSend.Text = "Send"
        '
        'txtSvrPortNum
        '
        Me.txtSvrPortNum.Location = New System.Drawing.Point(160, 88)
        Me.txtSvrPortNum.MaxLength = 128
        Me.txtSvrPortNum.Name = "txtSvrPortNum"
        Me.txtSvrPortNum.Size = New System.Drawing.Size(56, 20)
        Me.txtSvrPortNum.TabIndex = 17
        Me.txtSvrPortNum.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Port Number:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(160, 16)
        Me.txtHost.MaxLength = 128
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(368, 20)
        Me.txtHost.TabIndex = 15
        Me.txtHost.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(40, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Host Server Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(448, 136)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.TabIndex = 26
        Me.btnClear.Text = "Clear"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(224, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 24)
        Me.Label8.TabIndex = 39
        Me.Label8.Text = "0-65535"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(352, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(208, 24)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "Name, Dotted-decimal, Blank for LOCAL"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(552, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 32)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Press F1 for field-specific help."
        '
        'FormTestBatSvr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 390)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.txtSvrPortNum)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtHost)
        Me.Controls.Add(Me.Label1)
        Me.HP1.SetHelpKeyword(Me, "RefManager.htm#TestServer")
        Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTestBatSvr"
        Me.HP1.SetShowHelp(Me, True)
        Me.Text = "Test BatWatch Server"
        Me.ResumeLayout(False)

    End Sub

End Class
