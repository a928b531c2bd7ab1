Partial Class FormTestDL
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

    Friend WithEvents lblDataPath As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents dlg1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDLName As System.Windows.Forms.TextBox
    Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TT1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormTestDL))
        Me.lblDataPath = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.dlg1 = New System.Windows.Forms.OpenFileDialog()
        Me.txtDLName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HP1 = New System.Windows.Forms.HelpProvider()
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnClear = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblDataPath
        '
        Me.lblDataPath.Location = New System.Drawing.Point(144, 16)
        Me.lblDataPath.Name = "lblDataPath"
        Me.lblDataPath.Size = New System.Drawing.Size(448, 23)
        Me.lblDataPath.TabIndex = 23
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(32, 112)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.TabIndex = 22
        Me.btnGo.Text = "Go"
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(32, 152)
        Me.lblMsg.Multiline = True
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.ReadOnly = True
        Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lblMsg.Size = New System.Drawing.Size(568, 200)
        Me.lblMsg.TabIndex = 21
        Me.lblMsg.Text = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(528, 64)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 20
        Me.btnBrowse.Text = "Browse"
        '
        'dlg1
        '
        Me.dlg1.RestoreDirectory = True
        '
        'txtDLName
        '
        Me.txtDLName.Location = New System.Drawing.Point(144, 64)
        Me.txtDLName.MaxLength = 512
        Me.txtDLName.Name = "txtDLName"
        Me.txtDLName.Size = New System.Drawing.Size(352, 20)
        Me.txtDLName.TabIndex = 19
        Me.txtDLName.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Deadline File Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Data Directory:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(528, 112)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.TabIndex = 35
        Me.btnClear.Text = "Clear"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(608, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 32)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Press F1 for field-specific help."
        '
        'FormTestDL
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(720, 358)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.txtDLName)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDataPath)
        Me.HP1.SetHelpKeyword(Me, "RefManager.htm#TestDeadline")
        Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTestDL"
        Me.HP1.SetShowHelp(Me, True)
        Me.Text = "Test Deadlines"
        Me.ResumeLayout(False)

    End Sub

End Class
