Module Module1
    Private BatUtil As New BatWatchFunctions.BatWatchFunctions
    '  Program          : Install/Update/Uninstall Update File.
    '  Created          : 01/17/2002
    '  Last revised     : 09/09/2002 - Correct data/temp directory logic, buildout comment correction,
    '                     call ZeroFill for 5 for lengths and counts.
    '                     02/22/04 changed to do uninstall if uninstall selected,
    '                       rather than check version

    '  Program Files directory : Folder where program files are stored.
    '    Uses Registry key pair ProductRootKey value.
    '  Data file directory:  WindowsVolume:BatWatch                     Registry key WindowsVolume value
    '   BatWatch.mdb      (5303)  -   Settings, logs, data


    Private ExpectedArgs As Integer = 5
    Private UpdType As String           ' Update or Uninstall
    Private OldRel As String            ' Existing release number
    Private NewRel As String            ' New Release number
    Private ProductName As String       ' Product name, e.g. Backup
    Private Manufacturer As String
    Private WindowsVolume As String
    Private ProductState As String      ' For release 2.2.2548, retrieved at install
    Private DataDir As String
    Private TStr As String              ' Temp string variable
    Private strArgErrMsg As String
    Private ProductKey As String        ' Temporary product key validity
    Private OutDta As String            ' Temp file variables
    Private ODtaLen As Integer          ' data output length
    Private ODtaPos As Integer
    Private EDtaLen As Integer          ' encrypted data length
    Private ii As Integer               ' General index variables
    Private jj As Integer
    Private KeyCount As Integer
    Private OBuff() As Byte             ' Data output buffer
    Private fs As System.IO.FileStream  ' Binary I/O file stream
    Private fsRBA As Long               ' File stream RBA

    ' Update format key/value data
    ' 5 bytes - length of name
    ' n - field contents
    ' 5 bytes - length of type
    ' ....
    ' 5 bytes - length of length
    ' ....
    ' 5 bytes length of value
    '  .....
    '  Subkey names/values appear after Manufacturersname/productname registry values
    '    similar to above
    Const FieldLen As Integer = 5

    ''' <summary>
    ''' Public key used by EncryptStr at uninstall. PvtFrDisk must hold its private half.
    ''' </summary>
    Public PubToDisk As String = "<RSAKeyValue>" & _
                                "<Modulus>rhEfUfcIgsIxHBvmnUs8KJfSXNdg5tu+fCzn8TGe0JHLzvmJAyvs4q+4BLodhdZSohbzfLtlZdZc5JunXGnwFOmFpyTvV61CRB/Vm6wjavlh1ofPxYND74AKJ/zykIqOG6fojiFSqd6UvqTuEeNeY5Kfz0kpMMj02Cqjew/RxUU=</Modulus>" & _
                                "<Exponent>AQAB</Exponent>" & _
                                "</RSAKeyValue>"

    ''' <summary>
    ''' Decrypts what PubToDisk encrypted. The two must be the same key pair, or every restore fails
    ''' on the first block.
    ''' </summary>
    Public PvtFrDisk As String = "<RSAKeyValue>" & _
                                "<Modulus>rhEfUfcIgsIxHBvmnUs8KJfSXNdg5tu+fCzn8TGe0JHLzvmJAyvs4q+4BLodhdZSohbzfLtlZdZc5JunXGnwFOmFpyTvV61CRB/Vm6wjavlh1ofPxYND74AKJ/zykIqOG6fojiFSqd6UvqTuEeNeY5Kfz0kpMMj02Cqjew/RxUU=</Modulus>" & _
                                "<Exponent>AQAB</Exponent>" & _
                                "<P>1AsnVe0S+h2P2TlYpRJjMK+n0AVJ0gThYCa10L3VHVtmzXay5ya3DpZy7P0abdpUDF7ZD+Q1HAzPnq1wn8HBiQ==</P>" & _
                                "<Q>0iaZzmqguYkA2d2+YCaR60brYF679MP0kYW5lmzsPWphnGSuOIJ4svGfmcDpmIydQ2ev8jQqvS6p0IOAZC2i3Q==</Q>" & _
                                "<DP>MRDnqEV0l7XRfIV9kqz/kNuErGkc3OFOOY6bkdLrhqCI2FB4M27M+y4rJ9WlkPftbPNhrQC0nWoFfQVLQ1x1aQ==</DP>" & _
                                "<DQ>E31c+lXNPifEmnAEPeqV0dor7i4bBGJABlb+lULYzgFVuClmNvtysjXSdXH8uBciZqPxH2dTJ2Ryf1IS0DejSQ==</DQ>" & _
                                "<InverseQ>0+sE4VK9fHsXp4unvYqImMX5MvHJxvH2stfbG6Q7W1hjiKCudL4QjQNwN81zp/rplyoD2h5uAuHP5DHOl9OpEg==</InverseQ>" & _
                                "<D>ZBoysddoDJKS3YBqIkEXCp0s+/lcn8b1h8HnbTzFAVsnIxM8KRfEtiSppgZGXiaABPk/85ZtXKBncYzWNX4y81D/2cCzdDhiw0+hTPYU1c2NFwAaVfyVqn/GBBYW/16STNTdjOlsxm4YUI9XwVE2+H3bJ+BMmmuSZhlUaHEnMeE=</D>" & _
                                "</RSAKeyValue>"

    ' Temp strings

    Private EMsg As String              ' Error message
    ' =====================================================================================
    Public Function Main(ByVal CmdArgs() As String) As Integer


        ' Main Procedure 

        ' =====================================================================================

        ' Get and verify arguments  

        Dim intNoArgs As Integer

        ' Get the number of passed parameters

        intNoArgs = UBound(CmdArgs)

        ' UBound returns the last index, so six arguments (indices 0 to 5) are needed.
        If intNoArgs < ExpectedArgs Then
            ' Error - insufficient data passed to update procedures
            strArgErrMsg = "Error: Arguments not passsed to update procedure:" & CStr(intNoArgs)
            ' With no arguments at all, 0 is returned so the installer continues.
            If intNoArgs = -1 Then
                MessageBox.Show(strArgErrMsg & vbCrLf & "Process will continue", _
                   "QUAVABEX Programming error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Main = 0
                Exit Function
            ElseIf UCase(Trim(CmdArgs(0))) = "I" Then
                MessageBox.Show(strArgErrMsg & "The install/update will cancel.", _
                   "QUAVABEX Programming error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' An install with too few arguments returns 1 to cancel.
                Main = 1
                Exit Function
            Else
                MessageBox.Show(strArgErrMsg & "The uninstall will continue.", _
                   "QUAVABEX Programming error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Always true in this branch, so an uninstall with too few arguments returns 0
                ' without saving anything.
                If intNoArgs < 5 Then
                    Main = 0
                    Exit Function
                End If
            End If
        End If


        ' Process and retrieve parameters

        ' Initial version

        If intNoArgs > -1 Then UpdType = CmdArgs(0)         ' Install or uninstall
        If intNoArgs > 0 Then NewRel = CmdArgs(1)           ' New release
        If intNoArgs > 1 Then
            ProductName = CmdArgs(2)                        ' Product name
            ' The data directory name depends only on the first three characters of the product
            ' name.
            If Mid(ProductName, 1, 3) = "EDS" Then
                DataDir = "EDSDATA"
            Else
                DataDir = "BDSDATA"                         ' Data file directory
            End If
        End If
        If intNoArgs > 2 Then Manufacturer = CmdArgs(3)     ' Manufacturer
        If intNoArgs > 3 Then               ' Windows volume or CSIDL_WINDOWS
            WindowsVolume = CmdArgs(4)
            ' Drops the first and last character of the argument. For example, a wrapped C:\
            ' becomes C:\. The result must end in a backslash, because "Temp" is appended directly
            ' to it.
            WindowsVolume = Mid(WindowsVolume, 2, WindowsVolume.Length - 2)
        End If
        If intNoArgs > 4 Then ProductState = CmdArgs(5)     ' Product state (32050) or disconnect file path

        ' Compared exactly: any other value, including lowercase, only shows the message and
        ' returns 0.
        Select Case UpdType
            Case "I"
                Main = ProdInstall()
            Case "U"
                Main = ProdUninstall()
            Case Else
                MessageBox.Show("Error: Invalid option:" & UpdType, _
                   "QUAVABEX Programming error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select

    End Function

    Private Function ProdInstall() As Integer

        ' =====================================================================================

        ' Perform product updates / Install


        ' Process registry key writes and verify required values are present.

        Dim intErr As Integer
        ' Defaults are written first, so restored values overwrite them. Any value missing from
        ' the saved file keeps its default.
        intErr = WriteNewRegKeys()
        ' Only a failure here stops the install. Every later problem is a warning, and the
        ' function still returns 0.
        If intErr Then
            Return intErr
        End If

        ' Process saved settings from disconnect

        Dim tmpDir As String
        Dim tmpFName As String
        Dim flLen As Integer
        Dim EData() As Byte     ' Encrypted data
        Dim ExcMsg As String
        Dim kName As String     ' Key name
        Dim kString As String   ' key value for a string
        Dim kLength As Integer  ' key length
        Dim kType As String     ' key type
        Dim CustName As String  ' Customer Key Name
        Dim CustType As String  ' keyu Type         
        Dim CustLength As Integer
        Dim CustVal As String

        ' Must match the path built in ProdUninstall. For example, C:\, Mfr and Backup give
        ' C:\Temp\Mfr Backup.txt.
        tmpDir = WindowsVolume & "Temp"
        tmpFName = tmpDir & "\" & Manufacturer & " " & ProductName & ".txt"

        ' Without a saved file the defaults stay in place.
        If Not System.IO.Directory.Exists(tmpDir) Then GoTo InstallDone
        If Not System.IO.File.Exists(tmpFName) Then GoTo InstallDone

        Try
            fs = System.IO.File.Open(tmpFName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Catch ex As Exception
            MessageBox.Show("Error opening temp file:" & ex.Message & _
            vbCrLf & "Install will continue, data settings will be lost.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GoTo InstallDone
        End Try

        fsRBA = 0
        ' Reads the clear-text release header, which leaves fsRBA at the first encrypted block.
        ExcMsg = GetInValDisk(OldRel, flLen)
        If ExcMsg <> "" Then
            MessageBox.Show("Error processing temp file:" & ExcMsg & _
            vbCrLf & "Install will continue, data settings will be lost.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GoTo InstallDone
        End If

        ' Read encrypted data from file

        flLen = fs.Length
        ReDim EData(flLen)

        EDtaLen = 0
        ' fs.Read continues from the stream position, which GetInValDisk left at fsRBA.
        While fsRBA < fs.Length
            Try
                intErr = fs.Read(EData, EDtaLen, 128)
            Catch ex As Exception
                MessageBox.Show("Error processing temp file:" & ex.Message & _
                vbCrLf & "Install will continue, data settings will be lost.", _
                "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoTo InstallDone
            End Try
            fsRBA = fsRBA + intErr
            ' A short read means the data after the clear-text header is not made of whole
            ' 128-byte blocks. Rejecting it keeps EDtaLen a multiple of 128, which Decrypt needs.
            If intErr < 128 Then
                MessageBox.Show("Error processing temp file: Data length error. " & vbCrLf & _
                   "Install will continue, data settings will be lost.", _
                    "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoTo InstallDone
            End If
            EDtaLen = EDtaLen + 128
        End While

        ' Close the data file

        Try
            fs.Close()
        Catch ex As Exception
        End Try

        OutDta = Decrypt(EData, 0, EDtaLen)

        ' Initialize file position and write Registry settings

        ODtaPos = 1

        ' The first count covers the product values, and the second (after this loop) covers the
        ' customer values. This order must match ProdUninstall.
        ExcMsg = GetInLen(KeyCount)
        If ExcMsg <> "" Then
            MessageBox.Show("Error processing temp file:" & ExcMsg & _
            vbCrLf & "Install will continue, data settings will be lost.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GoTo InstallDone
        End If

        For intErr = 1 To KeyCount
            ExcMsg = GetInSetting(kName, kType, kString, kLength)
            If ExcMsg <> "" Then
                MessageBox.Show("Error processing temp file:" & ExcMsg & _
                vbCrLf & "Install will continue, data settings will be lost.", _
                "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoTo InstallDone
            End If
            ' The type field read with each value is not used: every value is written back as a
            ' string.
            Select Case kName
                Case "ProductRel"
                    ' Do not change the product release
                Case "QUAVABEXPort"
                    ' Do not change the QUAVABEX Com Port

                Case Else
                    Try
                        BatUtil.QUAVABEXWriteRegistry(kName, kString)

                    Catch ex As Exception
                        MessageBox.Show("Error writing new release to registry: " & ex.Message & _
                        ". Update will continue.", _
                        "QUAVABEX Programming warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
            End Select
        Next

        ' Process the customer information

        ExcMsg = GetInLen(KeyCount)
        If ExcMsg <> "" Then
            MessageBox.Show("Error processing temp file:" & ExcMsg & _
            vbCrLf & "Install will continue, data settings will be lost.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GoTo InstallDone
        End If

        For intErr = 1 To KeyCount
            ExcMsg = GetInSetting(CustName, CustType, CustVal, CustLength)
            If ExcMsg <> "" Then
                MessageBox.Show("Error processing temp file:" & ExcMsg & _
                vbCrLf & "Install will continue, data settings will be lost.", _
                "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoTo InstallDone
            End If
            Select Case CustName
                Case Else
                    Try
                        BatUtil.QUAVABEXWriteRegCust(CustName, CustVal)

                    Catch ex As Exception
                        MessageBox.Show("Error writing Customer subkey values to registry: " & ex.Message & _
                        ". Update will continue, data settings will be lost.", _
                        "QUAVABEX Programming warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
            End Select
        Next

        ' Delete temp file when finished

        Try
            ' The file is removed only after both blocks are processed. Any earlier error jumps
            ' past this line and leaves the file in place.
            System.IO.File.Delete(tmpFName)
        Catch ex As Exception
            ExcMsg = ex.Message
        End Try

' Every path ends here. Close errors are ignored, which covers a stream that was never opened or
' is already closed.
InstallDone:
        ' Make sure the data file is closed and record the new release

        Try
            fs.Close()
        Catch ex As Exception
        End Try

        Try
            ' The new release is recorded even when the restore failed or no saved file existed.
            BatUtil.QUAVABEXWriteRegistry(BatUtil.regProductRel, NewRel)
        Catch ex As Exception
            MessageBox.Show("Error writing new release to registry: " & ex.Message & _
            ". Update will continue.", _
            "QUAVABEX Programming warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return 0

    End Function

    Private Function WriteNewRegKeys() As Integer
        ' Bases strings and install key names on Release 2.2.2548, May 28, 2004

        TStr = CreateProdKey("BDSIPAddr", "vendor.example")             ' Default IP Address of QUAVABEX
        TStr = CreateProdKey("QUAVABEXWebSvcURL", "https://www.vendor.example/WebSvc") ' URL to QUAVABEX webservice
        TStr = CreateProdKey("DataPath", WindowsVolume & DataDir & "\BatWatch") ' Data file directory
        TStr = CreateProdKey("DebugMode", "")                               ' Regression test debug mode
        TStr = CreateProdKey("DftSigSvrName", "")                           ' Default server for signals
        TStr = CreateProdKey("DftSigSvrPort", "7788")               ' port for default signal server
        TStr = CreateProdKey("ProductKey", "")                      ' Encrypted product key
        TStr = CreateProdKey("RegExp", "F1F2F3F4F5F6")              ' Temp key expiration date (system.date.toFileTime())
        TStr = CreateProdKey("RegPW", "")                           ' Encrypted customer data 
        TStr = CreateProdKey("RegWarn", "")                         ' Registration warning (b4 temp) True=display
        TStr = CreateProdKey("SigRelay", "False")                   ' True - Relay signals vis web 
        TStr = CreateProdKey("SMTPServer", "")                      ' SMTP Server for mail Send
        TStr = CreateProdKey("SMTPPort", "25")                      ' SMTP Port  Send
        TStr = CreateProdKey("SMTPSrcDomainName", "*LOCAL")         ' SMTP Src Domain send
        TStr = CreateProdKey("SvrAdptAddr", "")                     ' Temporarily used as "target" when changing temp key
        TStr = CreateProdKey("SvrPortNum", "7788")                  ' port for supervisor
        TStr = CreateProdKey("TempPW", "F1F2F3F4F5F6")              ' Encrypted temp product key 
        TStr = CreateProdKey("TempPWWarn", "")                      ' Temporary key warning - (b4 temp
        '  Customer registration data saved in separate Registry folder/subkeys
        TStr = CreateCustKey("BilltoAddr1", "")                     ' Billto Addr 1
        TStr = CreateCustKey("BilltoAddr2", "")                     ' Billto Addr 2
        TStr = CreateCustKey("BilltoCity", "")                      ' Billto City
        TStr = CreateCustKey("BilltoContact", "")                   ' Billto Contact 
        TStr = CreateCustKey("BilltoEmailAddr", "")                 ' Billto Email Addr
        TStr = CreateCustKey("BilltoFax", "")                       ' Billto Fax phone
        TStr = CreateCustKey("BilltoName", "")                      ' Billto Org Name
        TStr = CreateCustKey("BilltoPhone", "")                     ' Billto Phone
        TStr = CreateCustKey("BilltoSalut", "")                     ' Billto salutation
        TStr = CreateCustKey("BilltoState", "")                     ' Billto State
        TStr = CreateCustKey("BilltoZip", "")                       ' Billto Zip
        TStr = CreateCustKey("CustNum", "")                         ' Customer number
        TStr = CreateCustKey("CustPass", "")                        ' Customer Password
        TStr = CreateCustKey("RegDate", "")                         ' Registration system.date.tojulian()
        TStr = CreateCustKey("SendEmail", "True")                   ' Send Email True/False
        TStr = CreateCustKey("ShiptoAddr1", "")                     ' Shipto Addr 1
        TStr = CreateCustKey("ShiptoAddr2", "")                     ' Shipto Addr 2
        TStr = CreateCustKey("ShiptoCity", "")                      ' Shipto City
        TStr = CreateCustKey("ShiptoContact", "")                   ' Shipto Contact
        TStr = CreateCustKey("ShiptoEmailAddr", "")                 ' Shipto Email Addr
        TStr = CreateCustKey("ShiptoFax", "")                       ' Shipto Fax Phone
        TStr = CreateCustKey("ShiptoName", "")                      ' Shipto Org Name
        TStr = CreateCustKey("ShiptoPhone", "")                     ' Shipto Phone
        TStr = CreateCustKey("ShiptoSalut", "")                     ' Shipto salutation
        TStr = CreateCustKey("ShiptoState", "")                     ' Shipto State
        TStr = CreateCustKey("ShiptoZip", "")                       ' Shipto Zip

        ' Each call shows its own failure. TStr holds only the result of the last call.
        If TStr <> "" Then
            MessageBox.Show("Error writing to registry: " & TStr & _
            ". Update will stop.", _
            "QUAVABEX Programming warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 1
        End If

        Return 0

    End Function
    ''' <summary>
    ''' Always returns 0 so the uninstall proceeds. Registry keys are deleted only after the temp
    ''' file is written and closed, so any earlier exit leaves them in place.
    ''' </summary>
    Private Function ProdUninstall() As Integer

        ' =====================================================================================

        ' Perform product uninstall

        Dim tmpDir As String
        Dim tmpFName As String
        Dim flLen As Integer
        Dim EData() As Byte     ' Encrypted data
        Dim ExcMsg As String

        tmpDir = WindowsVolume & "Temp"
        tmpFName = tmpDir & "\" & Manufacturer & " " & ProductName & ".txt"

        Dim ProdKey As Microsoft.Win32.RegistryKey
        ProdKey = Microsoft.Win32.Registry.LocalMachine

        ' Verify anything exists to save

        Dim RKey As Microsoft.Win32.RegistryKey
        RKey = ProdKey.OpenSubKey(BatUtil.ProdRegKey, False)
        If RKey Is Nothing Then
            ' Key/subkey pair does not exist
            MessageBox.Show("The registry key " & BatUtil.regProductKey & " doesn't exist" & _
            vbCrLf & "Uninstall will continue.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        ' Build a string containing all data to save

        KeyCount = RKey.ValueCount
        Dim KeyName() As String = RKey.GetValueNames
        Dim KStr As String
        ' ODtaLen is a 1-based write position from here on: the first value starts right after the
        ' five-character count.
        ODtaLen = 1
        OutDta = BatUtil.ZeroFill(KeyCount, FieldLen)
        ODtaLen = ODtaLen + FieldLen
        For ii = 0 To (KeyCount - 1)
            Try
                ' A failure here returns before anything is written or deleted.
                KStr = RKey.GetValue(KeyName(ii))
            Catch ex As Exception
                MessageBox.Show("Error retrieving key " & KeyName(ii) & _
                vbCrLf & "Uninstall will continue.", _
                "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                RKey.Close()
                Return 0
            End Try
            BldOut(OutDta, ODtaLen, KeyName(ii), KStr)
        Next ii
        RKey.Close()

        ' Save Customer registration information

        RKey = ProdKey.OpenSubKey(BatUtil.SubKeyCust, False)
        If RKey Is Nothing Then
            ' Key/subkey pair does not exist
            MessageBox.Show("The registry key " & BatUtil.SubKeyCust & " doesn't exist" & _
            vbCrLf & "Uninstall will continue.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' With no customer key, no file is written and the product values are not deleted.
            Return 0
        End If

        KeyCount = RKey.ValueCount
        KeyName = RKey.GetValueNames
        ' Make room for the second count before the Mid assignment, which cannot extend the
        ' string.
        OutDta = OutDta & Space(FieldLen)
        Mid(OutDta, ODtaLen, FieldLen) = BatUtil.ZeroFill(KeyCount, FieldLen)
        ODtaLen = ODtaLen + FieldLen
        For ii = 0 To (KeyCount - 1)
            Try
                KStr = RKey.GetValue(KeyName(ii))
            Catch ex As Exception
                MessageBox.Show("Error retrieving cust key " & KeyName(ii) & _
                vbCrLf & "Uninstall will continue.", _
                "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                RKey.Close()
                Return 0
            End Try
            BldOut(OutDta, ODtaLen, KeyName(ii), KStr)
        Next ii
        RKey.Close()
        ' ODtaLen is the 1-based next write position, so one less is the used length. The Mid then
        ' cuts off any trailing padding.
        ODtaLen = ODtaLen - 1
        OutDta = Mid(OutDta, 1, ODtaLen)

        ' Encrypt the data
        ii = ((ODtaLen / 58) + 1) * 128 + 50
        ReDim EData(ii)
        EDtaLen = 0
        ExcMsg = EncryptStr(OutDta, EData, EDtaLen)

        ' Create or open temp directory


        If Not System.IO.Directory.Exists(tmpDir) Then
            Try
                System.IO.Directory.CreateDirectory(tmpDir)
            Catch ex As Exception
                MessageBox.Show("Error creating temp directory:" & ex.Message & _
                vbCrLf & "Uninstall will continue.", _
                "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return 0
            End Try
        End If

        Try
            ' Create replaces any earlier saved file.
            fs = System.IO.File.Open(tmpFName, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.Read)
        Catch ex As Exception
            MessageBox.Show("Error creating temp file:" & ex.Message & _
            vbCrLf & "Uninstall will continue.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End Try

        ' Write the release (clear text) and encrypted information

        fsRBA = 0
        flLen = Len(NewRel)
        ' Clear-text header: a five-character length followed by the release. Install reads it
        ' back with GetInValDisk.
        ExcMsg = BatUtil.ZeroFill(flLen, FieldLen) & NewRel
        OBuff = System.Text.Encoding.ASCII.GetBytes(ExcMsg)
        Try
            fs.Seek(fsRBA, IO.SeekOrigin.Begin)
            ' The byte count assumes one ASCII byte per character of NewRel.
            fs.Write(OBuff, 0, flLen + FieldLen)
        Catch ex As Exception
            MessageBox.Show("Error writing temp file:" & ex.Message & _
            vbCrLf & "Uninstall will continue.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            fs.Close()
            Return 0
        End Try
        fsRBA = fsRBA + flLen + FieldLen

        fs.Seek(fsRBA, IO.SeekOrigin.Begin)
        fs.Write(EData, 0, EDtaLen)
        fsRBA = fsRBA + flLen + EDtaLen

        Try
            fs.Close()
        Catch ex As Exception
            MessageBox.Show("Error closing temp file:" & ex.Message & _
            vbCrLf & "Uninstall will continue.", _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End Try

        Try
            ' Reached only after the file closed without error.
            BatUtil.DeleteRegistryKeys("")
        Catch ex As Exception
            MessageBox.Show("Error deleting registry keys:" & ex.Message, _
            "QUAVABEX Programming Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return 0

    End Function
    ''' <summary>
    ''' Returns "" on success, or the exception message after showing it.
    ''' </summary>
    Private Function CreateProdKey(ByVal inName As String, ByVal inVal As String) As String

        Try
            BatUtil.QUAVABEXWriteRegistry(inName, inVal)
        Catch ex As Exception
            MessageBox.Show("Error creating registry key value " & inName & " :" & ex.Message, _
            "QUAVABEX Programming error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return (ex.Message)
        End Try
        Return ("")

    End Function
    Private Function CreateCustKey(ByVal inName As String, ByVal inVal As String) As String

        Try
            BatUtil.QUAVABEXWriteRegCust(inName, inVal)
        Catch ex As Exception
            MessageBox.Show("Error creating registry subkey value " & inName & " :" & ex.Message, _
            "QUAVABEX Programming error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return (ex.Message)

        End Try
        Return ("")

    End Function
    ''' <summary>
    ''' Writes name, type and value as three length-prefixed fields. GetInSetting must read them in
    ''' the same order.
    ''' </summary>
    Private Function BldOut(ByRef BldVar As String, ByRef StrPos As Integer, _
           ByVal inValName As String, ByVal inVal As String, _
            Optional ByVal inValType As String = "S", Optional ByVal TrimIn As Boolean = True) As String

        ' Build update output strings from passed values.

        BldO(BldVar, StrPos, inValName, TrimIn)
        BldO(BldVar, StrPos, inValType, TrimIn)
        BldO(BldVar, StrPos, inVal, TrimIn)

    End Function
    Private Function BldO(ByRef BldVar As String, ByRef StrPos As Integer, _
           ByVal inVal As String, ByVal TrimIn As Boolean) As String

        ' Build external data string with length and value embedded.

        ' Dimension variables

        Dim utLen As Integer  ' LItteral length of string
        Dim lenStr As String

        ' Get data length and zero fill in front of length

        If TrimIn Then
            utLen = Len(RTrim(inVal))
        Else
            utLen = Len(inVal)
        End If

        ' A Mid assignment never lengthens a string, so pad with spaces first. For example, length
        ' 5 and StrPos 6 add 6 - 5 + 4 = 5 spaces, giving room for the five-character length
        ' field.
        If Len(BldVar) < StrPos + FieldLen - 1 Then
            BldVar = BldVar & Space(StrPos - Len(BldVar) + FieldLen - 1)
        End If
        lenStr = BatUtil.ZeroFill(utLen, FieldLen)
        Mid(BldVar, StrPos, FieldLen) = lenStr
        StrPos = StrPos + FieldLen

        ' An empty value is stored as its length field only.
        If utLen > 0 Then
            If Len(BldVar) < StrPos + utLen - 1 Then
                BldVar = BldVar & Space(StrPos - Len(BldVar) + utLen - 1)
            End If
            ' With TrimIn, utLen excludes trailing spaces, so only that many characters of inVal
            ' are copied. For example, "abc  " is stored as a length of 3 followed by "abc".
            Mid(BldVar, StrPos, utLen) = inVal
            StrPos = StrPos + utLen
        End If

    End Function
    ''' <summary>
    ''' Reads name, type, value in the order BldOut writes them. outValLen receives the length of
    ''' the value only.
    ''' </summary>
    Private Function GetInSetting(ByRef outValName As String, ByRef outValType As String,
                    ByRef outValVal As String, ByRef outValLen As Integer) As String

        ' Retrieve data from new configuration setting.

        ' Dimension variables

        Dim Terr As Integer
        Dim tmpStr As String

        outValName = ""
        outValType = "S"
        outValVal = ""
        outValLen = 0
        tmpStr = GetInVal(outValName, Terr)
        If tmpStr <> "" Then
            Return tmpStr
        End If
        tmpStr = GetInVal(outValType, Terr)
        If tmpStr <> "" Then
            Return tmpStr
        End If
        tmpStr = GetInVal(outValVal, outValLen)
        If tmpStr <> "" Then
            Return tmpStr
        End If
        GetInSetting = ""
    End Function


    Private Function GetInVal(ByRef outVal As String, ByRef outValLen As Integer) As String

        ' Get generalized value from input stream

        ' Dimension variables

        Dim tmpStr As String
        Dim stLen As Integer

        tmpStr = GetInLen(stLen)
        If tmpStr <> "" Then
            Return tmpStr
        End If
        ' A field that would run past the end of OutDta is reported as "EOF".
        If Len(OutDta) < ODtaPos + stLen - 1 Then
            Return "EOF"
        End If

        outVal = Mid(OutDta, ODtaPos, stLen)

        outValLen = stLen
        ODtaPos = ODtaPos + stLen
        GetInVal = ""

    End Function
    Private Function GetInLen(ByRef outLen As Integer) As String

        ' Get stored data length from config file

        ' Dimension variables

        ' The five characters at ODtaPos must be digits, or CInt throws.
        If Len(OutDta) < ODtaPos + FieldLen - 1 Then
            Return "EOF"
        End If
        outLen = CInt(Mid(OutDta, ODtaPos, FieldLen))
        ODtaPos = ODtaPos + FieldLen
        Return ""

    End Function
    ''' <summary>
    ''' Reads a five-character ASCII length at fsRBA, then that many bytes. A short read of either
    ''' returns "EOF".
    ''' </summary>
    Private Function GetInValDisk(ByRef outVal As String, ByRef outValLen As Integer) As String

        ' Get generalized value from input stream (disk file)

        ' Dimension variables

        Dim tLen As Integer
        Dim inBuff() As Byte   ' Input buffer

        ReDim inBuff(FieldLen - 1)
        Try
            fs.Seek(fsRBA, IO.SeekOrigin.Begin)
            tLen = fs.Read(inBuff, 0, FieldLen)
        Catch ex As Exception
            Return ex.Message
        End Try

        fsRBA = fsRBA + (tLen)
        If tLen <> FieldLen Then
            Return "EOF"
        End If
        outValLen = System.Text.Encoding.ASCII.GetString(inBuff)
        ReDim inBuff(outValLen - 1)

        Try
            fs.Seek(fsRBA, IO.SeekOrigin.Begin)
            tLen = fs.Read(inBuff, 0, outValLen)
        Catch ex As Exception
            Return ex.Message
        End Try

        fsRBA = fsRBA + (tLen)
        If tLen <> (outValLen) Then
            Return "EOF"
        End If

        outVal = System.Text.Encoding.ASCII.GetString(inBuff)
        Return ""

    End Function
    Public Function EncryptStr(ByVal inVal As String, ByRef outBuff() As Byte, _
                ByRef outOffset As Integer) As String

        Dim iPos As Integer     ' Input position
        Dim iLen As Integer
        Dim tLen As Integer
        iLen = Len(inVal)
        Dim eBuff() As Byte

        Dim cspParams As New Security.Cryptography.CspParameters
        Dim RSAalg As Security.Cryptography.RSACryptoServiceProvider

        ReDim eBuff(127)
        ' The machine key store lets this run without a loaded user profile. FromXmlString then
        ' supplies the actual key.
        cspParams.Flags = Security.Cryptography.CspProviderFlags.UseMachineKeyStore
        RSAalg = New Security.Cryptography.RSACryptoServiceProvider(cspParams)

        ' Encrypt the passed data in chunks not to exceed 58 characters
        '  per chunk.  Output is encrypted.

        RSAalg.FromXmlString(PubToDisk)

        iPos = 1
        While iPos <= iLen
            tLen = iLen - iPos + 1
            If tLen > 58 Then
                tLen = 58
            End If
            TStr = Mid(inVal, iPos, tLen)
            eBuff = RSAalg.Encrypt(System.Text.Encoding.Unicode.GetBytes(TStr), False)
            BatWatchFunctions.BatWatchFunctions.MoveArea(outBuff, outOffset, eBuff, 0, 128)
            iPos = iPos + tLen
            ' outOffset is ByRef, so after return it holds the total number of encrypted bytes
            ' written.
            outOffset = outOffset + 128
        End While
        EncryptStr = ""
    End Function

    Private Function Decrypt(ByVal inBuff() As Byte, ByVal inPos As Integer, ByVal inLen As Integer) As String

        Dim tOut As String
        Dim iPos As Integer     ' Input position
        Dim cBuff() As Byte
        Dim tBuff() As Byte
        Dim eOut As String

        Dim cspParams As New Security.Cryptography.CspParameters
        Dim RSAalg As Security.Cryptography.RSACryptoServiceProvider

        EMsg = ""
        ReDim cBuff(127)
        cspParams.Flags = Security.Cryptography.CspProviderFlags.UseMachineKeyStore
        RSAalg = New Security.Cryptography.RSACryptoServiceProvider(cspParams)

        ' Decrypt the passed/ encrypted data in chunks not to exceed 128 characters
        '  per chunk.  

        RSAalg.FromXmlString(PvtFrDisk)

        iPos = inPos
        ' inLen must be a whole multiple of 128, or iPos steps past the end and the loop never
        ' stops. ProdInstall only passes lengths built from full 128-byte reads.
        While iPos <> inPos + inLen
            ' Each block is exactly 128 bytes, starting at iPos.
            BatWatchFunctions.BatWatchFunctions.MoveArea(cBuff, 0, inBuff, iPos, 128)
            Try
                tBuff = RSAalg.Decrypt(cBuff, False)
                tOut = System.Text.Encoding.Unicode.GetString(tBuff)
            Catch ex As Exception
                EMsg = "Decrypt error at position " & CStr(iPos) & ": " & ex.Message
                ' On failure the reason goes to EMsg and the result is empty. GetInLen then
                ' reports "EOF", so the install warning shows "EOF" rather than the decrypt error.
                Return ""
            End Try

            eOut = eOut & tOut

            iPos = iPos + 128
        End While
        Decrypt = eOut
    End Function

End Module
