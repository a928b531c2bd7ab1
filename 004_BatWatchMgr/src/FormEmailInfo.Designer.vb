<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEmailInfo
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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

    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents txtBilltoEmailAddrRe As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoEmailAddr As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormEmailInfo))
        Me.lblMsg = New System.Windows.Forms.Label
        Me.btnGo = New System.Windows.Forms.Button
        Me.txtBilltoEmailAddrRe = New System.Windows.Forms.TextBox
        Me.txtBilltoEmailAddr = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(8, 104)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(472, 64)
        Me.lblMsg.TabIndex = 152
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(400, 56)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.TabIndex = 151
        Me.btnGo.Text = "Go"
        '
        'txtBilltoEmailAddrRe
        '
        Me.txtBilltoEmailAddrRe.Location = New System.Drawing.Point(64, 64)
        Me.txtBilltoEmailAddrRe.MaxLength = 256
        Me.txtBilltoEmailAddrRe.Name = "txtBilltoEmailAddrRe"
        Me.txtBilltoEmailAddrRe.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoEmailAddrRe.TabIndex = 148
        Me.txtBilltoEmailAddrRe.Text = ""
        '
        'txtBilltoEmailAddr
        '
        Me.txtBilltoEmailAddr.Location = New System.Drawing.Point(64, 40)
        Me.txtBilltoEmailAddr.MaxLength = 256
        Me.txtBilltoEmailAddr.Name = "txtBilltoEmailAddr"
        Me.txtBilltoEmailAddr.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoEmailAddr.TabIndex = 147
        Me.txtBilltoEmailAddr.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 32)
        Me.Label2.TabIndex = 150
        Me.Label2.Text = "Retype E-mail"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(16, 40)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(40, 23)
        Me.Label15.TabIndex = 149
        Me.Label15.Text = "E-mail"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(208, 23)
        Me.Label1.TabIndex = 146
        Me.Label1.Text = "Enter your E-mail address and click Go"
        '
        'FormEmailInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(488, 174)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.txtBilltoEmailAddrRe)
        Me.Controls.Add(Me.txtBilltoEmailAddr)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormEmailInfo"
        Me.Text = "E-mail your Customer information to you"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label

#End Region

End Class
