Partial Public Class FormTestSignal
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
    Friend WithEvents txtSvrPortNum As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TT1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label7 As System.Windows.Forms.Label

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer. 
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormTestSignal))
        Me.btnClear = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.TextBox
        Me.btnSend = New System.Windows.Forms.Button
        Me.txtSvrPortNum = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtHost = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.HP1 = New System.Windows.Forms.HelpProvider
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label7 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(472, 136)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.TabIndex = 33
        Me.btnClear.Text = "Clear"
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(32, 168)
        Me.lblMsg.Multiline = True
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.ReadOnly = True
        Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lblMsg.Size = New System.Drawing.Size(512, 200)
        Me.lblMsg.TabIndex = 32
        Me.lblMsg.Text = ""
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(32, 136)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.TabIndex = 31
        Me.btnSend.Text = "Send"
        '
        'txtSvrPortNum
        '
        Me.txtSvrPortNum.Location = New System.Drawing.Point(176, 80)
        Me.txtSvrPortNum.MaxLength = 128
        Me.txtSvrPortNum.Name = "txtSvrPortNum"
        Me.txtSvrPortNum.Size = New System.Drawing.Size(56, 20)
        Me.txtSvrPortNum.TabIndex = 30
        Me.txtSvrPortNum.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(56, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "Port Number:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(176, 16)
        Me.txtHost.MaxLength = 128
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(368, 20)
        Me.txtHost.TabIndex = 28
        Me.txtHost.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(40, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 16)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "BatWatch Server Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(376, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(208, 24)
        Me.Label3.TabIndex = 36
        Me.Label3.Text = "Name, Dotted-decimal, Blank for LOCAL"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(248, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 24)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "0-65535"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(480, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 32)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Press F1 for field-specific help."
        '
        'FormTestSignal
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 390)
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
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTestSignal"
        Me.Text = "Send a Test Signal to a BatWatch Server"
        Me.ResumeLayout(False)

    End Sub

End Class
