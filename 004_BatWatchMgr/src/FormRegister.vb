Option Explicit On 
Imports BatWatchFunctions.BatWatchFunctions
''' <summary>
''' Lets the user enter bill-to and ship-to details, or an existing customer number and password. It
''' validates the entries, saves them as customer settings, and sends an encrypted
''' product-registration request to a web service. It reads back the reply code and stores what a
''' successful reply returns.
''' </summary>
Public Class FormRegister

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The product key is read from the registry on load. It is checked on load, sent as its own
    ''' record during registration, and shown as five groups of five characters when the server
    ''' rejects it.
    ''' </summary>
    Dim ProductKey As String
    Dim RegPW As String
    Dim RegSvcURL As String
    ''' <summary>
    ''' Both flags are computed once in Load. Together they gate Register: the key must be valid and
    ''' the product must not yet have a registration password that passes ChkRegPW.
    ''' </summary>
    Dim ValidProductKey, ValidRegPW As Boolean
    ''' <summary>
    ''' CheckChanged sets this and Load clears it, but the close prompt uses btnSave.Enabled as the
    ''' unsaved-changes signal.
    ''' </summary>
    Dim ChangesMade As Boolean
    ''' <summary>
    ''' The service proxy is reused for every registration attempt; its Url and Timeout are set just
    ''' before each call.
    ''' </summary>
    Dim WebSvc As New ProductRegister.Service1

    ''' <summary>
    ''' Loads key state first, then every customer setting in a fixed order, then derives the mode,
    ''' Save and Register states. Each read failure shows its message, beeps and ends Load
    ''' immediately, so later fields and the button and option states are left as the designer set
    ''' them.
    ''' </summary>
    Private Sub FormRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetHelp()
        ' GetSet and CheckProductKey report failure as non-empty text, so an empty TStr at each
        ' step means success. TStr is a scratch string reused throughout the form.
        TStr = BatUtil.GetSet(ProductKey, BatUtil.regProductKey, True)
        If TStr <> "" Then
            ValidProductKey = False
        Else
            TStr = BatUtil.CheckProductKey(ProductKey, BatUtil.ProductKeyCode)
            If TStr <> "" Then
                ValidProductKey = False
            Else
                ValidProductKey = True
            End If
        End If
        ' The registration password counts as valid only if it reads without error and ChkRegPW
        ' accepts it for the ProductKey just read.
        TStr = BatUtil.GetSet(RegPW, BatUtil.regRegPW, False)
        If TStr <> "" Then
            ValidRegPW = False
        Else
            TStr = BatUtil.ChkRegPW(ProductKey, RegPW)
            If TStr <> "" Then
                ValidRegPW = False
            Else
                ValidRegPW = True
            End If
        End If
        TStr = BatUtil.GetSet(RegSvcURL, BatUtil.regWebSvcURL, False)
        ' ReadCustSet passes each control's Text ByRef, so Visual Basic copies the read value back
        ' into the property after the call.
        lblMsg.Text = ReadCustSet(txtBilltoName.Text, "BilltoName")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoAddr1.Text, "BilltoAddr1")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoAddr2.Text, "BilltoAddr2")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoCity.Text, "BilltoCity")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' BilltoState is read into TStr and then copied into its control, unlike the other fields,
        ' which are read straight into their Text.
        lblMsg.Text = ReadCustSet(TStr, "BilltoState")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        txtBilltoState.Text = TStr
        lblMsg.Text = ReadCustSet(txtBilltoZip.Text, "BilltoZip")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoContact.Text, "BilltoContact")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoSalut.Text, "BilltoSalut")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoPhone.Text, "BilltoPhone")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoFax.Text, "BilltoFax")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtBilltoEmailAddr.Text, "BilltoEmailAddr")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' The confirmation box is filled with the stored address so reloaded values pass the match
        ' check in EditAddrFields without retyping.
        txtBilltoEmailAddrRe.Text = txtBilltoEmailAddr.Text
        lblMsg.Text = ReadCustSet(txtShiptoName.Text, "ShiptoName")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShiptoAddr1.Text, "ShiptoAddr1")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShiptoAddr2.Text, "ShiptoAddr2")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShiptoCity.Text, "ShiptoCity")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShiptoState.Text, "ShiptoState")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShipToZip.Text, "ShiptoZip")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShipToContact.Text, "ShiptoContact")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShipToSalut.Text, "ShiptoSalut")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShipToPhone.Text, "ShiptoPhone")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShipToFax.Text, "ShiptoFax")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtShipToEmailAddr.Text, "ShiptoEmailAddr")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        txtShiptoEmailAddrRe.Text = txtShipToEmailAddr.Text
        lblMsg.Text = ReadCustSet(txtCustNum.Text, "CustNum")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = ReadCustSet(txtCustPass.Text, "CustPass")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' An empty stored CustNum selects new-customer mode. Changing the Checked state raises
        ' CheckedChanged, which runs SetCustFields and disables Register.
        If txtCustNum.Text = "" Then
            optNewCustNum.Checked = True
        Else
            optExistCustNum.Checked = True
        End If
        lblMsg.Text = ReadCustSet(TStr, "SendEmail")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' SendEmail is stored as text. Only "TRUE" after trimming and uppercasing checks the box;
        ' an empty or any other value clears it.
        If Trim(UCase(TStr)) = "TRUE" Then
            chkSendEmail.Checked = True
        Else
            chkSendEmail.Checked = False
        End If
        ' Filling the controls above raised TextChanged, and CheckChanged then enabled Save and
        ' disabled Register. These lines put the form back into its unchanged state before
        ' Register is decided.
        ChangesMade = False
        btnSave.Enabled = False
        ' EditFields is run only to decide Register; its message is discarded next. Because it may
        ' move focus to a failing field, focus is set back to the first field afterwards.
        TStr = EditFields()
        lblMsg.Text = ""
        txtBilltoName.Focus()
        ' Register needs clean fields, a valid key and no valid registration password. For
        ' example, a valid key with no stored password and complete fields enables it.
        If TStr = "" And ValidProductKey And Not ValidRegPW Then
            btnRegister.Enabled = True
        Else
            btnRegister.Enabled = False
        End If
        If Not ValidProductKey Then
            lblMsg.Text = "To register your product, you must first enter a valid Product Key."
        End If
        ' This check comes after the product-key message, so the already-registered text wins when
        ' both apply.
        If ValidRegPW Then
            lblMsg.Text = "Your product has already been registered."
        End If
    End Sub

    ''' <summary>
    ''' Points the help provider at the shared help file so the controls' help topics resolve
    ''' against it.
    ''' </summary>
    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName
    End Sub

    ''' <summary>
    ''' Returns an empty string on success. On an exception it returns "&lt;name&gt; error: "
    ''' followed by the exception message from its eighth character on. The value goes out through
    ''' outVal ByRef.
    ''' </summary>
    Private Function ReadCustSet(ByRef outVal As Object, ByVal inSetName As Object) As String
        Try
            outVal = BatUtil.QUAVABEXReadRegCust(CType(inSetName, String))
        Catch exc As Exception
            Return inSetName & " error: " & Mid(exc.Message, 8)
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Returns an empty string on success. On an exception it writes "&lt;name&gt; error: " and the
    ''' trimmed message into lblMsg itself and leaves through Exit Function.
    ''' </summary>
    Private Function WriteCustSet(ByRef inVal As Object, ByVal inSetName As Object) As String
        Try
            BatUtil.QUAVABEXWriteRegCust(CType(inSetName, String), inVal)
        Catch exc As Exception
            lblMsg.Text = inSetName & " error: " & Mid(exc.Message, 8)
            Exit Function
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Validates first, then writes every setting in a fixed order and stops at the first write
    ''' that reports an error. Settings written before that failure stay written.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        lblMsg.Text = EditFields()
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoName.Text, "BilltoName")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoAddr1.Text, "BilltoAddr1")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoAddr2.Text, "BilltoAddr2")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoCity.Text, "BilltoCity")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoState.Text, "BilltoState")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoZip.Text, "BilltoZip")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoContact.Text, "BilltoContact")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoSalut.Text, "BilltoSalut")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoPhone.Text, "BilltoPhone")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoFax.Text, "BilltoFax")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtBilltoEmailAddr.Text, "BilltoEmailAddr")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShiptoName.Text, "ShiptoName")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShiptoAddr1.Text, "ShiptoAddr1")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShiptoAddr2.Text, "ShiptoAddr2")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShiptoCity.Text, "ShiptoCity")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShiptoState.Text, "ShiptoState")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShipToZip.Text, "ShiptoZip")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShipToContact.Text, "ShiptoContact")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShipToSalut.Text, "ShiptoSalut")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShipToPhone.Text, "ShiptoPhone")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShipToFax.Text, "ShiptoFax")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtShipToEmailAddr.Text, "ShiptoEmailAddr")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' In new-customer mode the number and password are blanked before saving, so no old
        ' account is stored and the next Load selects new-customer mode again.
        If optNewCustNum.Checked Then
            txtCustNum.Text = ""
            txtCustPass.Text = ""
        End If
        lblMsg.Text = WriteCustSet(txtCustNum.Text, "CustNum")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        lblMsg.Text = WriteCustSet(txtCustPass.Text, "CustPass")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' The check box is stored as the literal "True" or "False", which the test in Load reads
        ' back.
        If chkSendEmail.Checked = True Then
            TStr = "True"
        Else
            TStr = "False"
        End If
        lblMsg.Text = WriteCustSet(TStr, "SendEmail")
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' After a complete write, Save is disabled and Register is recomputed. EditFields is not
        ' repeated here because it has just passed.
        btnSave.Enabled = False
        If ValidProductKey And Not ValidRegPW Then
            btnRegister.Enabled = True
        Else
            btnRegister.Enabled = False
        End If
        If ValidRegPW Then
            lblMsg.Text = "Your product has already been registered."
        End If
        lblMsg.Text = "Values saved."

    End Sub

    ''' <summary>
    ''' Picks the validation by mode: new-customer mode checks the address fields and
    ''' existing-customer mode checks the number and password. It returns the first error message,
    ''' or an empty string when all checks pass.
    ''' </summary>
    Private Function EditFields() As String
        If optNewCustNum.Checked Then
            TStr = EditAddrFields()
        Else
            TStr = EditCustFields()
        End If
        If TStr <> "" Then
            Return TStr
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Trims and requires both the customer number and password. It then clears every bill-to and
    ''' ship-to control, including the confirmation boxes, so a save in this mode stores empty
    ''' address settings.
    ''' </summary>
    Private Function EditCustFields() As String
        txtCustNum.Text = Trim(txtCustNum.Text)
        If txtCustNum.Text = "" Then
            txtCustNum.Focus()
            Return "Value cannot be blank."
        End If
        txtCustPass.Text = Trim(txtCustPass.Text)
        If txtCustPass.Text = "" Then
            txtCustPass.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoName.Text = ""
        txtBilltoAddr1.Text = ""
        txtBilltoAddr2.Text = ""
        txtBilltoCity.Text = ""
        txtBilltoState.Text = ""
        txtBilltoZip.Text = ""
        txtBilltoContact.Text = ""
        txtBilltoSalut.Text = ""
        txtBilltoPhone.Text = ""
        txtBilltoFax.Text = ""
        txtBilltoEmailAddr.Text = ""
        txtBilltoEmailAddrRe.Text = ""
        txtShiptoName.Text = ""
        txtShiptoAddr1.Text = ""
        txtShiptoAddr2.Text = ""
        txtShiptoCity.Text = ""
        txtShiptoState.Text = ""
        txtShipToZip.Text = ""
        txtShipToContact.Text = ""
        txtShipToSalut.Text = ""
        txtShipToPhone.Text = ""
        txtShipToFax.Text = ""
        txtShipToEmailAddr.Text = ""
        txtShiptoEmailAddrRe.Text = ""
        Return ""

    End Function

    ''' <summary>
    ''' Trims each field in place and checks the required ones in screen order, so the first failing
    ''' field gets focus. Addr2 and Zip are trimmed but may be blank; Phone and Fax are neither
    ''' trimmed nor required.
    ''' </summary>
    Private Function EditAddrFields() As String
        txtBilltoName.Text = Trim(txtBilltoName.Text)
        If txtBilltoName.Text = "" Then
            txtBilltoName.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoAddr1.Text = Trim(txtBilltoAddr1.Text)
        If txtBilltoAddr1.Text = "" Then
            txtBilltoAddr1.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoAddr2.Text = Trim(txtBilltoAddr2.Text)
        txtBilltoCity.Text = Trim(txtBilltoCity.Text)
        If txtBilltoCity.Text = "" Then
            txtBilltoCity.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoState.Text = Trim(txtBilltoState.Text)
        If txtBilltoState.Text = "" Then
            txtBilltoState.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoZip.Text = Trim(txtBilltoZip.Text)
        txtBilltoContact.Text = Trim(txtBilltoContact.Text)
        If txtBilltoContact.Text = "" Then
            txtBilltoContact.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoSalut.Text = Trim(txtBilltoSalut.Text)
        If txtBilltoSalut.Text = "" Then
            txtBilltoSalut.Focus()
            Return "Value cannot be blank."
        End If
        txtBilltoEmailAddr.Text = Trim(txtBilltoEmailAddr.Text)
        txtBilltoEmailAddrRe.Text = Trim(txtBilltoEmailAddrRe.Text)

        ' EditEmailAddr returns error text for a bad address or an empty string for a good one.
        TStr = BatUtil.EditEmailAddr(txtBilltoEmailAddr.Text)
        If TStr <> "" Then
            txtBilltoEmailAddr.Focus()
            Return TStr
        End If
        If UCase(txtBilltoEmailAddr.Text) <> UCase(txtBilltoEmailAddrRe.Text) Then
            txtBilltoEmailAddr.Focus()
            Return "E-mail addresses do not match."
        End If

        ' When the box is checked, the already-checked bill-to values, including both e-mail
        ' boxes, are copied over the ship-to fields before the ship-to checks run. Those checks
        ' then see the copied values.
        If chkShipSame.Checked = True Then
            txtShiptoName.Text = txtBilltoName.Text
            txtShiptoAddr1.Text = txtBilltoAddr1.Text
            txtShiptoAddr2.Text = txtBilltoAddr2.Text
            txtShiptoCity.Text = txtBilltoCity.Text
            txtShiptoState.Text = txtBilltoState.Text
            txtShipToZip.Text = txtBilltoZip.Text
            txtShipToContact.Text = txtBilltoContact.Text
            txtShipToSalut.Text = txtBilltoSalut.Text
            txtShipToPhone.Text = txtBilltoPhone.Text
            txtShipToFax.Text = txtBilltoFax.Text
            txtShipToEmailAddr.Text = txtBilltoEmailAddr.Text
            txtShiptoEmailAddrRe.Text = txtBilltoEmailAddrRe.Text
        End If

        txtShiptoName.Text = Trim(txtShiptoName.Text)
        If txtShiptoName.Text = "" Then
            txtShiptoName.Focus()
            Return "Value cannot be blank."
        End If
        txtShiptoAddr1.Text = Trim(txtShiptoAddr1.Text)
        If txtShiptoAddr1.Text = "" Then
            txtShiptoAddr1.Focus()
            Return "Value cannot be blank."
        End If
        txtShiptoAddr2.Text = Trim(txtShiptoAddr2.Text)
        txtShiptoCity.Text = Trim(txtShiptoCity.Text)
        If txtShiptoCity.Text = "" Then
            txtShiptoCity.Focus()
            Return "Value cannot be blank."
        End If
        txtShiptoState.Text = Trim(txtShiptoState.Text)
        If txtShiptoState.Text = "" Then
            txtShiptoState.Focus()
            Return "Value cannot be blank."
        End If
        txtShipToZip.Text = Trim(txtShipToZip.Text)
        txtShipToContact.Text = Trim(txtShipToContact.Text)
        If txtShipToContact.Text = "" Then
            txtShipToContact.Focus()
            Return "Value cannot be blank."
        End If
        txtShipToSalut.Text = Trim(txtShipToSalut.Text)
        If txtShipToSalut.Text = "" Then
            txtShipToSalut.Focus()
            Return "Value cannot be blank."
        End If
        txtShipToEmailAddr.Text = Trim(txtShipToEmailAddr.Text)
        txtShiptoEmailAddrRe.Text = Trim(txtShiptoEmailAddrRe.Text)

        TStr = BatUtil.EditEmailAddr(txtShipToEmailAddr.Text)
        If TStr <> "" Then
            txtShipToEmailAddr.Focus()
            Return TStr
        End If
        If UCase(txtShipToEmailAddr.Text) <> UCase(txtShiptoEmailAddrRe.Text) Then
            txtShipToEmailAddr.Focus()
            Return "E-mail addresses do not match."
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Validates, then builds two parts. The first is a 14-character plain header. The second is a
    ''' string of length-prefixed records from BldOut, which EncryptStr turns into bytes after the
    ''' header. A CRC32 is appended, the bytes go to SubProdReg, and the form reacts to the
    ''' two-character reply code.
    ''' </summary>
    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Dim SendBuf As String
        Dim CRC As Integer
        Dim CRCB(3) As Byte
        Dim SendByte() As Byte
        Dim RequestStr As String
        Dim len As Integer
        Dim outStr As String
        Dim SubData As String

        lblMsg.Text = EditFields()
        If lblMsg.Text <> "" Then
            Beep()
            Exit Sub
        End If
        ' SendBuf starts as 256 spaces because the Mid statement only overwrites existing
        ' characters. "PRODREG" fills 7 of its 10-character slot, leaving 3 spaces. The server
        ' level from ZeroFill goes into columns 11 to 14.
        SendBuf = Space(256)
        Mid(SendBuf, 1, 10) = "PRODREG"
        Mid(SendBuf, 11, 4) = BatUtil.ZeroFill(BatUtil.QUAVABEXSvrLvl, 4)
        len = 14
        outStr = ""
        Dim RC As Integer
        ' RC is the 1-based position in outStr where the next record begins. Each BldOut call
        ' advances it past the record it writes.
        RC = 1
        BldOut(outStr, RC, "MachineName", Environment.MachineName)
        BldOut(outStr, RC, "UserDomainName", Environment.UserDomainName)
        BldOut(outStr, RC, "UserName", Environment.UserName)
        BldOut(outStr, RC, "ProductName", BatUtil.ProductName)
        BldOut(outStr, RC, "Version", BatUtil.CurrentVersion.ToString)
        BldOut(outStr, RC, "ProductKey", ProductKey)
        BldOut(outStr, RC, "BilltoName", txtBilltoName.Text)
        BldOut(outStr, RC, "BilltoAddr1", txtBilltoAddr1.Text)
        BldOut(outStr, RC, "BilltoAddr2", txtBilltoAddr2.Text)
        BldOut(outStr, RC, "BilltoCity", txtBilltoCity.Text)
        BldOut(outStr, RC, "BilltoState", txtBilltoState.Text)
        BldOut(outStr, RC, "BilltoZip", txtBilltoZip.Text)
        BldOut(outStr, RC, "BilltoContact", txtBilltoContact.Text)
        BldOut(outStr, RC, "BilltoSalut", txtBilltoSalut.Text)
        BldOut(outStr, RC, "BilltoPhone", txtBilltoPhone.Text)
        BldOut(outStr, RC, "BilltoFax", txtBilltoFax.Text)
        BldOut(outStr, RC, "BilltoEmailAddr", txtBilltoEmailAddr.Text)
        BldOut(outStr, RC, "ShiptoName", txtShiptoName.Text)
        BldOut(outStr, RC, "ShiptoAddr1", txtShiptoAddr1.Text)
        BldOut(outStr, RC, "ShiptoAddr2", txtShiptoAddr2.Text)
        BldOut(outStr, RC, "ShiptoCity", txtShiptoCity.Text)
        BldOut(outStr, RC, "ShiptoState", txtShiptoState.Text)
        BldOut(outStr, RC, "ShipToZip", txtShipToZip.Text)
        BldOut(outStr, RC, "ShipToContact", txtShipToContact.Text)
        BldOut(outStr, RC, "ShipToSalut", txtShipToSalut.Text)
        BldOut(outStr, RC, "ShipToPhone", txtShipToPhone.Text)
        BldOut(outStr, RC, "ShipToFax", txtShipToFax.Text)
        BldOut(outStr, RC, "ShipToEmailAddr", txtShipToEmailAddr.Text)
        ' The customer number is sent only in existing-customer mode; in new-customer mode an
        ' empty CustNum record is sent.
        If optExistCustNum.Checked Then
            SubData = txtCustNum.Text
        Else
            SubData = ""
        End If
        BldOut(outStr, RC, "CustNum", SubData)
        If optExistCustNum.Checked Then
            SubData = txtCustPass.Text
        Else
            SubData = ""
        End If
        BldOut(outStr, RC, "CustPass", txtCustPass.Text)
        If chkSendEmail.Checked = True Then
            TStr = "True"
        Else
            TStr = "False"
        End If
        BldOut(outStr, RC, "SendEmail", TStr)
        ' Remarks is a single space, which RTrim reduces to length 0. Only its length field and
        ' name are written, and the length field holds 20.
        BldOut(outStr, RC, "Remarks", " ")
        ' SendStr has 10001 bytes (indexes 0 to 10000). The 14 header bytes are copied to its
        ' start.
        Dim SendStr(10000) As Byte
        ' ASCII encoding turns any non-ASCII character into '?'. The header here holds only ASCII
        ' text.
        SendByte = System.Text.Encoding.ASCII.GetBytes(Mid(SendBuf, 1, len))
        MoveArea(SendStr, 0, SendByte, 0, SendByte.Length)
        ' RequestStr starts as the header length ("14"). It is passed to EncryptStr and then read
        ' back as the number of bytes the CRC covers.
        RequestStr = CType(SendByte.Length, String)

        SubData = EncryptStr(outStr, SendStr, RequestStr)
        ' CRC32 covers bytes 0 to RequestStr-1 and its four bytes are placed directly after them.
        ' For example, a length of 500 puts the CRC at indexes 500 to 503, and the length becomes
        ' 504.
        CRC = CRC32(SendStr, 0, CType(RequestStr, Integer), CRCB)
        MoveArea(SendStr, CType(RequestStr, Integer), CRCB, 0, CRCB.Length)
        RequestStr = CType(RequestStr, Double) + 4

        ' The fixed service path is appended to the stored base URL. Timeout is in milliseconds,
        ' so the call waits up to 30 seconds.
        WebSvc.Url = RegSvcURL & "/ProductRegister/Service1.asmx"
        WebSvc.Timeout = 30000
        ' Shrinks SendStr so the service receives exactly the header, the encrypted records and
        ' the CRC.
        ReDim Preserve SendStr(CType(RequestStr, Double) - 1)
        ' Any exception, including a timeout, shows the message and leaves the Register button as
        ' it was, so the user can try again.
        Try
            outStr = WebSvc.SubProdReg(SendStr, RequestStr)
        Catch Exc As Exception
            lblMsg.Text = "Error connecting to the QUAVABEX server. Please try again later." & vbCrLf & _
                "Internal message: " & Exc.Message
            Exit Sub
        End Try

        ' The first two characters of the reply are the result code. Any text from position 3 on
        ' is the server's message or, on success, the data RegWorked reads.
        RpyRC = Mid(outStr, 1, 2)
        Select Case RpyRC
            Case "00"
                RegWorked(outStr)
                lblMsg.Text = "Your product has been registered."
                btnRegister.Enabled = False
            Case "21", "22"
                lblMsg.Text = "The server detected an error. The product was " & _
                    "not registered. Error Reported:" & Trim(Mid(outStr, 3, 256))
            Case "23"
                ' The key is shown as groups taken from positions 1, 6, 11, 16 and 21, five
                ' characters each.
                lblMsg.Text = "Your product key is invalid:  " & Mid(ProductKey, 1, 5) & _
                        "  " & Mid(ProductKey, 6, 5) & "  " & _
                        Mid(ProductKey, 11, 5) & "  " & _
                        Mid(ProductKey, 16, 5) & "  " & _
                        Mid(ProductKey, 21, 5)
            Case "31"
                lblMsg.Text = "Your customer number is invalid. The product " & _
                    "was not registered."
            Case "32"
                lblMsg.Text = "Your password is invalid. The product was not registered."
            Case "41"
                ' For code "41" the server's text is shown alone, without the not-registered
                ' prefix.
                lblMsg.Text = Trim(Mid(outStr, 3, 256))
            Case Else
                lblMsg.Text = "The server detected an error. The product was " & _
                    "not registered. Error Reported:" & _
                    Trim(Mid(outStr, 3, 256))
        End Select

    End Sub

    ''' <summary>
    ''' Reads a successful reply by fixed positions: 3 to 7 hold the registration password, 8 to 23
    ''' the customer number, and 24 to 39 the customer password, with the 16-character fields
    ''' trimmed. It writes the password, a fixed expiry value and an empty warning into the
    ''' registry.
    ''' </summary>
    Private Sub RegWorked(ByVal OString As String)

        Try
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regRegPW, Mid(OString, 3, 5))
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regRegExp, "F1F2F3F4F5F6")
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regRegWarn, "")
        Catch exc As Exception
            lblMsg.Text = "Error writing the registry: " & exc.Message
        End Try
        ' Only a new customer takes a number and password from the reply. Non-blank values are
        ' saved, and then the form switches to existing-customer mode. That switch disables the
        ' address entry and Register through CheckedChanged.
        If optNewCustNum.Checked Then
            txtCustNum.Text = Trim(Mid(OString, 8, 16))
            If txtCustNum.Text <> "" Then
                lblMsg.Text = WriteCustSet(txtCustNum.Text, "CustNum")
            End If
            txtCustPass.Text = Trim(Mid(OString, 24, 16))
            If txtCustPass.Text <> "" Then
                lblMsg.Text = WriteCustSet(txtCustPass.Text, "CustPass")
            End If
            optExistCustNum.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Appends one record at StrPos: a 5-character length, a 20-character name, then the value. The
    ''' length counts the name and the value but not itself. Results come back only through BldVar
    ''' and StrPos.
    ''' </summary>
    Private Function BldOut(ByRef BldVar As String, ByRef StrPos As Integer, ByVal inValName As String, _
        ByVal inVal As String, Optional ByVal TrimIn As Boolean = True) As String

        Dim InLen As Integer
        Dim InLenS As String

        If TrimIn Then
            InLen = Len(RTrim(inVal))
        Else
            InLen = Len(inVal)
        End If
        ' The string is padded with spaces before each Mid assignment because the Mid statement
        ' never lengthens a string. Starting empty at StrPos 1, it adds 1 - 0 + 5 - 1 = 5 spaces.
        If Len(BldVar) < StrPos + 5 - 1 Then
            BldVar = BldVar & Space(StrPos - Len(BldVar) + 5 - 1)
        End If
        ' For example, the value "jdoe  " trimmed to length 4 gives a length field of 24 formatted
        ' to 5 characters. The record then fills positions 1 to 29, and StrPos becomes 30.
        InLenS = BatUtil.ZeroFill(CType(InLen + 20, Decimal), 5)
        Mid(BldVar, StrPos, 5) = InLenS
        StrPos = StrPos + 5
        If Len(BldVar) < StrPos + 20 - 1 Then
            BldVar = BldVar & Space(StrPos - Len(BldVar) + 20 - 1)
        End If
        ' A name shorter than 20 characters leaves the rest of its slot as the padding spaces; a
        ' longer name is cut to 20.
        Mid(BldVar, StrPos, 20) = inValName
        StrPos = StrPos + 20
        If InLen > 0 Then
            If Len(BldVar) < StrPos + InLen - 1 Then
                BldVar = BldVar & Space(StrPos - Len(BldVar) + InLen - 1)
            End If
            ' With TrimIn, InLen comes from RTrim, so trailing spaces are dropped and leading
            ' spaces are kept.
            Mid(BldVar, StrPos, InLen) = inVal
            StrPos = StrPos + InLen
        End If

    End Function

    ''' <summary>
    ''' Both option handlers refresh which controls are enabled and turn Register off. Register then
    ''' stays off until a Save recomputes it.
    ''' </summary>
    Private Sub optNewCustNum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNewCustNum.CheckedChanged
        SetCustFields()
        btnRegister.Enabled = False
    End Sub

    Private Sub optExistCustNum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optExistCustNum.CheckedChanged
        SetCustFields()
        btnRegister.Enabled = False

    End Sub

    ''' <summary>
    ''' Existing-customer mode enables the number, password and e-mail button and disables every
    ''' address control and the send-email box; new-customer mode does the reverse. The ship-same
    ''' box is not consulted here.
    ''' </summary>
    Private Sub SetCustFields()
        Dim Newstate, Oldstate As Boolean

        Oldstate = optExistCustNum.Checked
        txtCustNum.Enabled = Oldstate
        txtCustPass.Enabled = Oldstate
        btnEmailCust.Enabled = Oldstate
        Newstate = Not Oldstate
        txtBilltoName.Enabled = Newstate
        txtBilltoAddr1.Enabled = Newstate
        txtBilltoAddr2.Enabled = Newstate
        txtBilltoCity.Enabled = Newstate
        txtBilltoState.Enabled = Newstate
        txtBilltoZip.Enabled = Newstate
        txtBilltoContact.Enabled = Newstate
        txtBilltoSalut.Enabled = Newstate
        txtBilltoPhone.Enabled = Newstate
        txtBilltoFax.Enabled = Newstate
        txtBilltoEmailAddr.Enabled = Newstate
        txtBilltoEmailAddrRe.Enabled = Newstate
        chkShipSame.Enabled = Newstate
        txtShiptoName.Enabled = Newstate
        txtShiptoAddr1.Enabled = Newstate
        txtShiptoAddr2.Enabled = Newstate
        txtShiptoCity.Enabled = Newstate
        txtShiptoState.Enabled = Newstate
        txtShipToZip.Enabled = Newstate
        txtShipToContact.Enabled = Newstate
        txtShipToSalut.Enabled = Newstate
        txtShipToPhone.Enabled = Newstate
        txtShipToFax.Enabled = Newstate
        txtShipToEmailAddr.Enabled = Newstate
        txtShiptoEmailAddrRe.Enabled = Newstate
        chkSendEmail.Enabled = Newstate

    End Sub

    ''' <summary>
    ''' Ship-to fields are editable only in new-customer mode with the ship-same box cleared.
    ''' Toggling the box also counts as an unsaved change.
    ''' </summary>
    Private Sub chkShipSame_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShipSame.CheckedChanged
        Dim NewState As Boolean
        CheckChanged()
        NewState = optExistCustNum.Checked
        If optExistCustNum.Checked Then
            NewState = False
        Else
            NewState = Not chkShipSame.Checked
        End If
        txtShiptoName.Enabled = NewState
        txtShiptoAddr1.Enabled = NewState
        txtShiptoAddr2.Enabled = NewState
        txtShiptoCity.Enabled = NewState
        txtShiptoState.Enabled = NewState
        txtShipToZip.Enabled = NewState
        txtShipToContact.Enabled = NewState
        txtShipToSalut.Enabled = NewState
        txtShipToPhone.Enabled = NewState
        txtShipToFax.Enabled = NewState
        txtShipToEmailAddr.Enabled = NewState
        txtShiptoEmailAddrRe.Enabled = NewState

    End Sub

    ''' <summary>
    ''' Called by every edit handler. Any change requires a Save before Register can be enabled
    ''' again.
    ''' </summary>
    Private Sub CheckChanged()
        ChangesMade = True
        btnRegister.Enabled = False
        btnSave.Enabled = True
    End Sub

    Private Sub txtBilltoName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoName.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoAddr1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoAddr1.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoAddr2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoAddr2.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoCity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoCity.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        CheckChanged()
    End Sub

    Private Sub txtBilltoZip_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoZip.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoContact_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoContact.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoSalut_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoSalut.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoPhone_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoPhone.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoFax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoFax.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoEmailAddr_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoEmailAddr.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtBilltoEmailAddrRe_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBilltoEmailAddrRe.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShiptoName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShiptoName.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShiptoAddr1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShiptoAddr1.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShiptoAddr2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShiptoAddr2.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShiptoCity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShiptoCity.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShiptoState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckChanged()
    End Sub

    Private Sub txtShipToZip_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShipToZip.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShipToContact_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShipToContact.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShipToSalut_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShipToSalut.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShipToPhone_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShipToPhone.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShipToFax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShipToFax.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShipToEmailAddr_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShipToEmailAddr.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtShiptoEmailAddrRe_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShiptoEmailAddrRe.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtCustNum_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCustNum.TextChanged
        CheckChanged()
    End Sub

    Private Sub txtCustPass_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCustPass.TextChanged
        CheckChanged()
    End Sub

    Private Sub chkSendEmail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSendEmail.CheckedChanged
        CheckChanged()
    End Sub

    ''' <summary>
    ''' An enabled Save button counts as unsaved changes. The prompt defaults to No, and answering
    ''' No cancels the close.
    ''' </summary>
    Private Sub FormRegister_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim MsgBoxResult As DialogResult

        If btnSave.Enabled Then
            MsgBoxResult = MessageBox.Show("You have made changes. Do you want to exit without saving them?", _
                "Exit without saving", MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button2)
            If MsgBoxResult = DialogResult.No Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub btnEmailCust_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEmailCust.Click
        frmEmailInfo.ShowDialog()

    End Sub

End Class
