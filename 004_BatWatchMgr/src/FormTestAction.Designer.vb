<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTestAction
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.TextBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents dlg1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtActionID As System.Windows.Forms.TextBox
    Friend WithEvents lblDataPath As System.Windows.Forms.Label
    Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TT1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label

    Private components As System.ComponentModel.IContainer
    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormTestAction))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtActionID = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.TextBox
        Me.btnGo = New System.Windows.Forms.Button
        Me.dlg1 = New System.Windows.Forms.OpenFileDialog
        Me.lblDataPath = New System.Windows.Forms.Label
        Me.HP1 = New System.Windows.Forms.HelpProvider
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnClear = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Data Directory:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtActionID
        '
        Me.txtActionID.Location = New System.Drawing.Point(136, 64)
        Me.txtActionID.MaxLength = 512
        Me.txtActionID.Name = "txtActionID"
        Me.txtActionID.Size = New System.Drawing.Size(352, 20)
        Me.txtActionID.TabIndex = 3
        Me.txtActionID.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Action File Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(520, 64)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 4
        Me.btnBrowse.Text = "Browse"
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(24, 160)
        Me.lblMsg.Multiline = True
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.ReadOnly = True
        Me.lblMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lblMsg.Size = New System.Drawing.Size(576, 200)
        Me.lblMsg.TabIndex = 14
        Me.lblMsg.Text = ""
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(24, 112)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.TabIndex = 15
        Me.btnGo.Text = "Go"
        '
        'dlg1
        '
        Me.dlg1.RestoreDirectory = True
        '
        'lblDataPath
        '
        Me.lblDataPath.Location = New System.Drawing.Point(136, 16)
        Me.lblDataPath.Name = "lblDataPath"
        Me.lblDataPath.Size = New System.Drawing.Size(448, 23)
        Me.lblDataPath.TabIndex = 16
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(520, 120)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.TabIndex = 17
        Me.btnClear.Text = "Clear"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(368, 104)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 32)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Press F1 for field-specific help."
        '
        'FormTestAction
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 382)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.lblDataPath)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtActionID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.HP1.SetHelpKeyword(Me, "RefManager.htm#TestAction")
        Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTestAction"
        Me.HP1.SetShowHelp(Me, True)
        Me.Text = "Test Action Files"
        Me.ResumeLayout(False)

    End Sub

End Class
