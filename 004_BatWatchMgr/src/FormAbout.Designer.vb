Partial Class FormAbout
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormAbout))
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblText = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 288)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'lblText
        '
        Me.lblText.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText.Location = New System.Drawing.Point(8, 16)
        Me.lblText.Multiline = True
        Me.lblText.Name = "lblText"
        Me.lblText.ReadOnly = True
        Me.lblText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lblText.Size = New System.Drawing.Size(480, 256)
        Me.lblText.TabIndex = 2
        Me.lblText.Text = ""
        '
        'FormAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 318)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormAbout"
        Me.Text = "About BatWatch"
        Me.ResumeLayout(False)

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblText As System.Windows.Forms.TextBox

End Class
