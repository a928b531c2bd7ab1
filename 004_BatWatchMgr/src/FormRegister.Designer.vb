Partial Class FormRegister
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

    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents txtShipToEmailAddr As System.Windows.Forms.TextBox
    Friend WithEvents txtShipToFax As System.Windows.Forms.TextBox
    Friend WithEvents txtShipToPhone As System.Windows.Forms.TextBox
    Friend WithEvents txtShipToSalut As System.Windows.Forms.TextBox
    Friend WithEvents txtShipToContact As System.Windows.Forms.TextBox
    Friend WithEvents txtShipToZip As System.Windows.Forms.TextBox
    Friend WithEvents txtShiptoCity As System.Windows.Forms.TextBox
    Friend WithEvents txtShiptoAddr2 As System.Windows.Forms.TextBox
    Friend WithEvents txtShiptoAddr1 As System.Windows.Forms.TextBox
    Friend WithEvents txtShiptoName As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoEmailAddr As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoFax As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoPhone As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoSalut As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoContact As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoZip As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoCity As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoAddr2 As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoAddr1 As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoName As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtShiptoEmailAddrRe As System.Windows.Forms.TextBox
    Friend WithEvents txtBilltoEmailAddrRe As System.Windows.Forms.TextBox
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents optNewCustNum As System.Windows.Forms.RadioButton
    Friend WithEvents optExistCustNum As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCustNum As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents chkSendEmail As System.Windows.Forms.CheckBox
    Friend WithEvents txtCustPass As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents HP1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TT1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkShipSame As System.Windows.Forms.CheckBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtBilltoState As System.Windows.Forms.TextBox
    Friend WithEvents txtShiptoState As System.Windows.Forms.TextBox
    Friend WithEvents btnEmailCust As System.Windows.Forms.Button
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents gbCustNum As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormRegister))
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.txtShipToEmailAddr = New System.Windows.Forms.TextBox()
        Me.txtShipToFax = New System.Windows.Forms.TextBox()
        Me.txtShipToPhone = New System.Windows.Forms.TextBox()
        Me.txtShipToSalut = New System.Windows.Forms.TextBox()
        Me.txtShipToContact = New System.Windows.Forms.TextBox()
        Me.txtShipToZip = New System.Windows.Forms.TextBox()
        Me.txtShiptoCity = New System.Windows.Forms.TextBox()
        Me.txtShiptoAddr2 = New System.Windows.Forms.TextBox()
        Me.txtShiptoAddr1 = New System.Windows.Forms.TextBox()
        Me.txtShiptoName = New System.Windows.Forms.TextBox()
        Me.txtBilltoEmailAddr = New System.Windows.Forms.TextBox()
        Me.txtBilltoFax = New System.Windows.Forms.TextBox()
        Me.txtBilltoPhone = New System.Windows.Forms.TextBox()
        Me.txtBilltoSalut = New System.Windows.Forms.TextBox()
        Me.txtBilltoContact = New System.Windows.Forms.TextBox()
        Me.txtBilltoZip = New System.Windows.Forms.TextBox()
        Me.txtBilltoCity = New System.Windows.Forms.TextBox()
        Me.txtBilltoAddr2 = New System.Windows.Forms.TextBox()
        Me.txtBilltoAddr1 = New System.Windows.Forms.TextBox()
        Me.txtBilltoName = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtShiptoEmailAddrRe = New System.Windows.Forms.TextBox()
        Me.txtBilltoEmailAddrRe = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.gbCustNum = New System.Windows.Forms.GroupBox()
        Me.txtCustPass = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtCustNum = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.optExistCustNum = New System.Windows.Forms.RadioButton()
        Me.optNewCustNum = New System.Windows.Forms.RadioButton()
        Me.chkSendEmail = New System.Windows.Forms.CheckBox()
        Me.HP1 = New System.Windows.Forms.HelpProvider()
        Me.TT1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkShipSame = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtBilltoState = New System.Windows.Forms.TextBox()
        Me.txtShiptoState = New System.Windows.Forms.TextBox()
        Me.btnEmailCust = New System.Windows.Forms.Button()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.gbCustNum.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(8, 520)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(808, 88)
        Me.lblMsg.TabIndex = 75
        '
        'txtShipToEmailAddr
        '
        Me.txtShipToEmailAddr.Location = New System.Drawing.Point(488, 424)
        Me.txtShipToEmailAddr.MaxLength = 256
        Me.txtShipToEmailAddr.Name = "txtShipToEmailAddr"
        Me.txtShipToEmailAddr.Size = New System.Drawing.Size(312, 20)
        Me.txtShipToEmailAddr.TabIndex = 22
        Me.txtShipToEmailAddr.Text = ""
        '
        'txtShipToFax
        '
        Me.txtShipToFax.Location = New System.Drawing.Point(488, 400)
        Me.txtShipToFax.MaxLength = 14
        Me.txtShipToFax.Name = "txtShipToFax"
        Me.txtShipToFax.Size = New System.Drawing.Size(152, 20)
        Me.txtShipToFax.TabIndex = 21
        Me.txtShipToFax.Text = ""
        '
        'txtShipToPhone
        '
        Me.txtShipToPhone.Location = New System.Drawing.Point(488, 376)
        Me.txtShipToPhone.MaxLength = 14
        Me.txtShipToPhone.Name = "txtShipToPhone"
        Me.txtShipToPhone.Size = New System.Drawing.Size(152, 20)
        Me.txtShipToPhone.TabIndex = 20
        Me.txtShipToPhone.Text = ""
        '
        'txtShipToSalut
        '
        Me.txtShipToSalut.Location = New System.Drawing.Point(488, 352)
        Me.txtShipToSalut.MaxLength = 30
        Me.txtShipToSalut.Name = "txtShipToSalut"
        Me.txtShipToSalut.Size = New System.Drawing.Size(312, 20)
        Me.txtShipToSalut.TabIndex = 19
        Me.txtShipToSalut.Text = ""
        '
        'txtShipToContact
        '
        Me.txtShipToContact.Location = New System.Drawing.Point(488, 328)
        Me.txtShipToContact.MaxLength = 30
        Me.txtShipToContact.Name = "txtShipToContact"
        Me.txtShipToContact.Size = New System.Drawing.Size(312, 20)
        Me.txtShipToContact.TabIndex = 18
        Me.txtShipToContact.Text = ""
        '
        'txtShipToZip
        '
        Me.txtShipToZip.Location = New System.Drawing.Point(488, 304)
        Me.txtShipToZip.MaxLength = 9
        Me.txtShipToZip.Name = "txtShipToZip"
        Me.txtShipToZip.Size = New System.Drawing.Size(88, 20)
        Me.txtShipToZip.TabIndex = 17
        Me.txtShipToZip.Text = ""
        '
        'txtShiptoCity
        '
        Me.txtShiptoCity.Location = New System.Drawing.Point(488, 256)
        Me.txtShiptoCity.MaxLength = 30
        Me.txtShiptoCity.Name = "txtShiptoCity"
        Me.txtShiptoCity.Size = New System.Drawing.Size(312, 20)
        Me.txtShiptoCity.TabIndex = 15
        Me.txtShiptoCity.Text = ""
        '
        'txtShiptoAddr2
        '
        Me.txtShiptoAddr2.Location = New System.Drawing.Point(488, 232)
        Me.txtShiptoAddr2.MaxLength = 30
        Me.txtShiptoAddr2.Name = "txtShiptoAddr2"
        Me.txtShiptoAddr2.Size = New System.Drawing.Size(312, 20)
        Me.txtShiptoAddr2.TabIndex = 14
        Me.txtShiptoAddr2.Text = ""
        '
        'txtShiptoAddr1
        '
        Me.txtShiptoAddr1.Location = New System.Drawing.Point(488, 208)
        Me.txtShiptoAddr1.MaxLength = 30
        Me.txtShiptoAddr1.Name = "txtShiptoAddr1"
        Me.txtShiptoAddr1.Size = New System.Drawing.Size(312, 20)
        Me.txtShiptoAddr1.TabIndex = 13
        Me.txtShiptoAddr1.Text = ""
        '
        'txtShiptoName
        '
        Me.txtShiptoName.Location = New System.Drawing.Point(488, 184)
        Me.txtShiptoName.MaxLength = 30
        Me.txtShiptoName.Name = "txtShiptoName"
        Me.txtShiptoName.Size = New System.Drawing.Size(312, 20)
        Me.txtShiptoName.TabIndex = 12
        Me.txtShiptoName.Text = ""
        '
        'txtBilltoEmailAddr
        '
        Me.txtBilltoEmailAddr.Location = New System.Drawing.Point(80, 424)
        Me.txtBilltoEmailAddr.MaxLength = 256
        Me.txtBilltoEmailAddr.Name = "txtBilltoEmailAddr"
        Me.txtBilltoEmailAddr.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoEmailAddr.TabIndex = 10
        Me.txtBilltoEmailAddr.Text = ""
        '
        'txtBilltoFax
        '
        Me.txtBilltoFax.Location = New System.Drawing.Point(80, 400)
        Me.txtBilltoFax.MaxLength = 14
        Me.txtBilltoFax.Name = "txtBilltoFax"
        Me.txtBilltoFax.Size = New System.Drawing.Size(152, 20)
        Me.txtBilltoFax.TabIndex = 9
        Me.txtBilltoFax.Text = ""
        '
        'txtBilltoPhone
        '
        Me.txtBilltoPhone.Location = New System.Drawing.Point(80, 376)
        Me.txtBilltoPhone.MaxLength = 14
        Me.txtBilltoPhone.Name = "txtBilltoPhone"
        Me.txtBilltoPhone.Size = New System.Drawing.Size(152, 20)
        Me.txtBilltoPhone.TabIndex = 8
        Me.txtBilltoPhone.Text = ""
        '
        'txtBilltoSalut
        '
        Me.txtBilltoSalut.Location = New System.Drawing.Point(80, 352)
        Me.txtBilltoSalut.MaxLength = 30
        Me.txtBilltoSalut.Name = "txtBilltoSalut"
        Me.txtBilltoSalut.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoSalut.TabIndex = 7
        Me.txtBilltoSalut.Text = ""
        '
        'txtBilltoContact
        '
        Me.txtBilltoContact.Location = New System.Drawing.Point(80, 328)
        Me.txtBilltoContact.MaxLength = 30
        Me.txtBilltoContact.Name = "txtBilltoContact"
        Me.txtBilltoContact.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoContact.TabIndex = 6
        Me.txtBilltoContact.Text = ""
        '
        'txtBilltoZip
        '
        Me.txtBilltoZip.Location = New System.Drawing.Point(80, 304)
        Me.txtBilltoZip.MaxLength = 9
        Me.txtBilltoZip.Name = "txtBilltoZip"
        Me.txtBilltoZip.Size = New System.Drawing.Size(88, 20)
        Me.txtBilltoZip.TabIndex = 5
        Me.txtBilltoZip.Text = ""
        '
        'txtBilltoCity
        '
        Me.txtBilltoCity.Location = New System.Drawing.Point(80, 256)
        Me.txtBilltoCity.MaxLength = 30
        Me.txtBilltoCity.Name = "txtBilltoCity"
        Me.txtBilltoCity.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoCity.TabIndex = 3
        Me.txtBilltoCity.Text = ""
        '
        'txtBilltoAddr2
        '
        Me.txtBilltoAddr2.Location = New System.Drawing.Point(80, 232)
        Me.txtBilltoAddr2.MaxLength = 30
        Me.txtBilltoAddr2.Name = "txtBilltoAddr2"
        Me.txtBilltoAddr2.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoAddr2.TabIndex = 2
        Me.txtBilltoAddr2.Text = ""
        '
        'txtBilltoAddr1
        '
        Me.txtBilltoAddr1.Location = New System.Drawing.Point(80, 208)
        Me.txtBilltoAddr1.MaxLength = 30
        Me.txtBilltoAddr1.Name = "txtBilltoAddr1"
        Me.txtBilltoAddr1.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoAddr1.TabIndex = 1
        Me.txtBilltoAddr1.Text = ""
        '
        'txtBilltoName
        '
        Me.txtBilltoName.Location = New System.Drawing.Point(80, 184)
        Me.txtBilltoName.MaxLength = 30
        Me.txtBilltoName.Name = "txtBilltoName"
        Me.txtBilltoName.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoName.TabIndex = 0
        Me.txtBilltoName.Text = ""
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(440, 424)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(40, 23)
        Me.Label16.TabIndex = 134
        Me.Label16.Text = "E-mail"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(440, 400)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(40, 23)
        Me.Label17.TabIndex = 133
        Me.Label17.Text = "Fax"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(432, 376)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(48, 23)
        Me.Label18.TabIndex = 132
        Me.Label18.Text = "Phone"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(416, 352)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(64, 23)
        Me.Label19.TabIndex = 131
        Me.Label19.Text = "Salutation"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(424, 328)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(56, 23)
        Me.Label20.TabIndex = 130
        Me.Label20.Text = "Contact"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(448, 304)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(32, 23)
        Me.Label21.TabIndex = 129
        Me.Label21.Text = "Zip"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(416, 280)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(64, 23)
        Me.Label22.TabIndex = 128
        Me.Label22.Text = "State/Prov"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(448, 256)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(32, 16)
        Me.Label23.TabIndex = 127
        Me.Label23.Text = "City"
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(440, 232)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(40, 23)
        Me.Label24.TabIndex = 126
        Me.Label24.Text = "Addr 2"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(440, 208)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(40, 23)
        Me.Label25.TabIndex = 125
        Me.Label25.Text = "Addr 1"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(440, 184)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(40, 23)
        Me.Label26.TabIndex = 124
        Me.Label26.Text = "Name"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(488, 152)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(48, 16)
        Me.Label27.TabIndex = 123
        Me.Label27.Text = "Ship to:"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(32, 424)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(40, 23)
        Me.Label15.TabIndex = 122
        Me.Label15.Text = "E-mail"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(32, 400)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(40, 23)
        Me.Label14.TabIndex = 121
        Me.Label14.Text = "Fax"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(24, 376)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 23)
        Me.Label13.TabIndex = 120
        Me.Label13.Text = "Phone"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(8, 352)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(64, 23)
        Me.Label12.TabIndex = 119
        Me.Label12.Text = "Salutation"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 328)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 23)
        Me.Label11.TabIndex = 118
        Me.Label11.Text = "Contact"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(40, 304)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(32, 23)
        Me.Label10.TabIndex = 117
        Me.Label10.Text = "Zip"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 280)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 23)
        Me.Label9.TabIndex = 116
        Me.Label9.Text = "State/Prov"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(40, 256)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 16)
        Me.Label8.TabIndex = 114
        Me.Label8.Text = "City"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(32, 232)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(40, 23)
        Me.Label7.TabIndex = 112
        Me.Label7.Text = "Addr 2"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(32, 208)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 23)
        Me.Label6.TabIndex = 108
        Me.Label6.Text = "Addr 1"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(32, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 23)
        Me.Label5.TabIndex = 106
        Me.Label5.Text = "Name"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(80, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 104
        Me.Label4.Text = "Bill to:"
        '
        'txtShiptoEmailAddrRe
        '
        Me.txtShiptoEmailAddrRe.Location = New System.Drawing.Point(488, 448)
        Me.txtShiptoEmailAddrRe.MaxLength = 256
        Me.txtShiptoEmailAddrRe.Name = "txtShiptoEmailAddrRe"
        Me.txtShiptoEmailAddrRe.Size = New System.Drawing.Size(312, 20)
        Me.txtShiptoEmailAddrRe.TabIndex = 23
        Me.txtShiptoEmailAddrRe.Text = ""
        '
        'txtBilltoEmailAddrRe
        '
        Me.txtBilltoEmailAddrRe.Location = New System.Drawing.Point(80, 448)
        Me.txtBilltoEmailAddrRe.MaxLength = 256
        Me.txtBilltoEmailAddrRe.Name = "txtBilltoEmailAddrRe"
        Me.txtBilltoEmailAddrRe.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoEmailAddrRe.TabIndex = 11
        Me.txtBilltoEmailAddrRe.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(32, 448)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 32)
        Me.Label2.TabIndex = 139
        Me.Label2.Text = "Retype E-mail"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(440, 448)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 32)
        Me.Label1.TabIndex = 140
        Me.Label1.Text = "Retype E-mail"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(32, 40)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(88, 23)
        Me.btnSave.TabIndex = 24
        Me.btnSave.Text = "Save Settings"
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(168, 40)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.TabIndex = 141
        Me.btnRegister.Text = "Register "
        '
        'gbCustNum
        '
        Me.gbCustNum.Controls.Add(Me.Label30)
        Me.gbCustNum.Controls.Add(Me.btnEmailCust)
        Me.gbCustNum.Controls.Add(Me.txtCustPass)
        Me.gbCustNum.Controls.Add(Me.Label28)
        Me.gbCustNum.Controls.Add(Me.txtCustNum)
        Me.gbCustNum.Controls.Add(Me.Label3)
        Me.gbCustNum.Controls.Add(Me.optExistCustNum)
        Me.gbCustNum.Controls.Add(Me.optNewCustNum)
        Me.gbCustNum.Location = New System.Drawing.Point(280, 8)
        Me.gbCustNum.Name = "gbCustNum"
        Me.gbCustNum.Size = New System.Drawing.Size(384, 112)
        Me.gbCustNum.TabIndex = 142
        Me.gbCustNum.TabStop = False
        '
        'txtCustPass
        '
        Me.txtCustPass.Location = New System.Drawing.Point(256, 48)
        Me.txtCustPass.MaxLength = 16
        Me.txtCustPass.Name = "txtCustPass"
        Me.txtCustPass.TabIndex = 5
        Me.txtCustPass.Text = ""
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(152, 48)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(72, 23)
        Me.Label28.TabIndex = 4
        Me.Label28.Text = "Password:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustNum
        '
        Me.txtCustNum.Location = New System.Drawing.Point(256, 16)
        Me.txtCustNum.MaxLength = 16
        Me.txtCustNum.Name = "txtCustNum"
        Me.txtCustNum.TabIndex = 3
        Me.txtCustNum.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(128, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Customer Number:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'optExistCustNum
        '
        Me.optExistCustNum.Location = New System.Drawing.Point(16, 56)
        Me.optExistCustNum.Name = "optExistCustNum"
        Me.optExistCustNum.Size = New System.Drawing.Size(120, 24)
        Me.optExistCustNum.TabIndex = 1
        Me.optExistCustNum.Text = "Existing Customer"
        '
        'optNewCustNum
        '
        Me.HP1.SetHelpKeyword(Me.optNewCustNum, "RefSettings.htm")
        Me.HP1.SetHelpNavigator(Me.optNewCustNum, System.Windows.Forms.HelpNavigator.Topic)
        Me.optNewCustNum.Location = New System.Drawing.Point(16, 24)
        Me.optNewCustNum.Name = "optNewCustNum"
        Me.HP1.SetShowHelp(Me.optNewCustNum, True)
        Me.optNewCustNum.TabIndex = 0
        Me.optNewCustNum.Text = "New Customer"
        '
        'chkSendEmail
        '
        Me.chkSendEmail.Location = New System.Drawing.Point(80, 488)
        Me.chkSendEmail.Name = "chkSendEmail"
        Me.chkSendEmail.Size = New System.Drawing.Size(160, 24)
        Me.chkSendEmail.TabIndex = 143
        Me.chkSendEmail.Text = "Send E-mail notifications"
        '
        'chkShipSame
        '
        Me.chkShipSame.Location = New System.Drawing.Point(592, 152)
        Me.chkShipSame.Name = "chkShipSame"
        Me.chkShipSame.TabIndex = 144
        Me.chkShipSame.Text = "Same as Billto"
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(704, 24)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(100, 32)
        Me.Label29.TabIndex = 145
        Me.Label29.Text = "Press F1 for field-specific help."
        '
        'txtBilltoState
        '
        Me.txtBilltoState.Location = New System.Drawing.Point(80, 280)
        Me.txtBilltoState.MaxLength = 30
        Me.txtBilltoState.Name = "txtBilltoState"
        Me.txtBilltoState.Size = New System.Drawing.Size(312, 20)
        Me.txtBilltoState.TabIndex = 4
        Me.txtBilltoState.Text = ""
        '
        'txtShiptoState
        '
        Me.txtShiptoState.Location = New System.Drawing.Point(488, 280)
        Me.txtShiptoState.MaxLength = 30
        Me.txtShiptoState.Name = "txtShiptoState"
        Me.txtShiptoState.Size = New System.Drawing.Size(312, 20)
        Me.txtShiptoState.TabIndex = 16
        Me.txtShiptoState.Text = ""
        '
        'btnEmailCust
        '
        Me.btnEmailCust.Location = New System.Drawing.Point(256, 80)
        Me.btnEmailCust.Name = "btnEmailCust"
        Me.btnEmailCust.TabIndex = 6
        Me.btnEmailCust.Text = "E-mail"
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(16, 80)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(208, 23)
        Me.Label30.TabIndex = 7
        Me.Label30.Text = "Click here to e-mail your customer info:"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FormRegister
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(872, 614)
        Me.Controls.Add(Me.txtShiptoState)
        Me.Controls.Add(Me.txtBilltoState)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.chkShipSame)
        Me.Controls.Add(Me.chkSendEmail)
        Me.Controls.Add(Me.gbCustNum)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtShiptoEmailAddrRe)
        Me.Controls.Add(Me.txtBilltoEmailAddrRe)
        Me.Controls.Add(Me.txtShipToEmailAddr)
        Me.Controls.Add(Me.txtShipToFax)
        Me.Controls.Add(Me.txtShipToPhone)
        Me.Controls.Add(Me.txtShipToSalut)
        Me.Controls.Add(Me.txtShipToContact)
        Me.Controls.Add(Me.txtShipToZip)
        Me.Controls.Add(Me.txtShiptoCity)
        Me.Controls.Add(Me.txtShiptoAddr2)
        Me.Controls.Add(Me.txtShiptoAddr1)
        Me.Controls.Add(Me.txtShiptoName)
        Me.Controls.Add(Me.txtBilltoEmailAddr)
        Me.Controls.Add(Me.txtBilltoFax)
        Me.Controls.Add(Me.txtBilltoPhone)
        Me.Controls.Add(Me.txtBilltoSalut)
        Me.Controls.Add(Me.txtBilltoContact)
        Me.Controls.Add(Me.txtBilltoZip)
        Me.Controls.Add(Me.txtBilltoCity)
        Me.Controls.Add(Me.txtBilltoAddr2)
        Me.Controls.Add(Me.txtBilltoAddr1)
        Me.Controls.Add(Me.txtBilltoName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblMsg)
        Me.HP1.SetHelpKeyword(Me, "RefManager.htm#Register")
        Me.HP1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormRegister"
        Me.HP1.SetShowHelp(Me, True)
        Me.Text = "Product Registration"
        Me.gbCustNum.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
