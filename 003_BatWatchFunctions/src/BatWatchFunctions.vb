' Shared helper class for the BatWatch programs. It keeps product settings as values under
' HKLM\Software\<company>\<product>, parses Attribute=Value action and deadline definition files
' into ActionRec and DeadLineRec records, and sends e-mail either through System.Web.Mail or
' through its own SMTP dialogue over a TcpClient. It also frames and reads FFnnnnn packets with an
' optional CRC, writes fixed-length signal and relay records, checks product keys and trial or
' registration expiry, and logs to the Windows event log and a mutex-guarded text file. Many
' methods report through the shared EMsg, EWarn and iRC fields as well as their return values, so
' callers should read those fields straight after the call, because the next call usually clears
' them.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System
Imports System.Text
Imports System.IO
Imports System.Web.Mail
Imports System.Convert
Imports System.Security.Cryptography
Imports System.Collections
Imports System.Threading
Imports System.Web
Imports System.Reflection

Partial Public Class BatWatchFunctions

#Region "BatWatch Declarations."

    'Registry locations (only have good entries there)
    Public ReadOnly regDataPath As String = "DataPath"
    ''' <summary>
    ''' Each reg* field is the name of a value under ProdRegKey, read through GetSet or
    ''' QUAVABEXReadRegistry and written through QUAVABEXWriteRegistry; changing one of these
    ''' strings changes which registry value the whole program uses.
    ''' </summary>
    Public ReadOnly regSMTPServer As String = "SMTPServer" 'Added by BatWatch during configuration
    Public ReadOnly regSMTPPort As String = "SMTPPort" 'Added by BatWatch during configuration
    Public ReadOnly regSMTPSrcDomainName As String = "SMTPSrcDomainName" 'Added by BatWatch during configuration
    Public ReadOnly regSvrAdptAddr As String = "SvrAdptAddr"
    Public ReadOnly regSvrPortNum As String = "SvrPortNum"
    Public ReadOnly regDftSigSvrName As String = "DftSigSvrName"
    Public ReadOnly regDftSigSvrPort As String = "DftSigSvrPort"
    Public ReadOnly regSigRelay As String = "SigRelay"
    Public ReadOnly regProductKey As String = "ProductKey"
    ''' <summary>
    ''' regTempPW, regTempPWWarn, regRegPW, regRegExp and regRegWarn hold the trial and registration
    ''' state that ChkRegP reads and rewrites; the two *Warn values are digit-counter strings kept
    ''' by WarnRegT.
    ''' </summary>
    Public ReadOnly regTempPW As String = "TempPW"
    Public ReadOnly regTempPWWarn As String = "TempPWWarn"
    Public ReadOnly regRegPW As String = "RegPW"
    Public ReadOnly regRegExp As String = "RegExp"
    Public ReadOnly regRegWarn As String = "RegWarn"
    Public ReadOnly regBDSIPAddr As String = "BDSIPAddr"
    Public ReadOnly regQUAVABEXPort As String = "QUAVABEXPort"
    Public ReadOnly regProductRel As String = "ProductRel"
    Public ReadOnly regDebugMode As String = "DebugMode"
    Public ReadOnly regWebSvcURL As String = "QUAVABEXWebSvcURL"

    'Global record size for QUAVABEX relay file.
    Public ReadOnly SignalRecl As Integer = 300
    ''' <summary>
    ''' SignalRecl and RelayRecl are the fixed byte lengths of the records built by WriteSignalRec
    ''' and WriteRelayRec; each record carries CR LF in its last two bytes, and the caller's file
    ''' position is advanced by exactly this amount, so changing either value changes the file
    ''' layout.
    ''' </summary>
    Public ReadOnly RelayRecl As Integer = 400
    ''' <summary>
    ''' ActionSuffix is appended to the ActionFileName value of a deadline file when
    ''' GetDeadlineSettings builds the path of the action file to load.
    ''' </summary>
    Public ReadOnly ActionSuffix As String = ".txt"
    Public ReadOnly DLSuffix As String = ".txt"
    Public ReadOnly WorkSuffix As String = ".txt"

    'Relative names of the different subpaths
    Public ReadOnly ActionDir As String = "ActionIDs" 'Subpath for Action Definitions
    ''' <summary>
    ''' GetDeadlineSettings looks for "\" &amp; DLDir &amp; "\" in the deadline file's path to find
    ''' the data root, and reads action files from the sibling ActionDir folder under that root.
    ''' </summary>
    Public ReadOnly DLDir As String = "Deadlines" 'Subpath for Deadline Definitions
    Public ReadOnly HelpFileName As String = "BatWatchHelp.chm"

    'Shared Key constants
    Public ReadOnly ProductKeyCode As Integer = 1 'BatWatch Key
    Public ReadOnly QUAVABEXSvrLvl As Integer = 4 'BatWatch Level # (used in permanent key field 2)
    ''' <summary>
    ''' RegMult is the per-character multiplier used by ChkRegPW; ProductKeyCode is the multiplier
    ''' ChkRegP passes to CheckProductKey, which ChkFld applies to each key character.
    ''' </summary>
    Public ReadOnly RegMult As Integer = 135 'Registration constant.
    Public ReadOnly ProductName As String = "BatWatch"

    'Offset Alphabet Used (the letter O is left out)
    Public Const OffsetChars As String = "ABCDEFGHIJKLMNPQRSTUVWXYZ1234567890"

    ''' <summary>
    ''' Most times any one character may occur in a 25-character key; CheckCharCount rejects the key
    ''' on the sixth occurrence.
    ''' </summary>
    Const MaxChars As Integer = 5

    'Return codes Subs and Functions
    Public EMsg As String
    ''' <summary>
    ''' EMsg and EWarn are public result slots: GetActionID, GetDeadlineSettings, GetPacket and
    ''' ChkRegP clear EMsg and set it on failure, and WarnRegT puts its warning in EWarn when event
    ''' messages are turned off.
    ''' </summary>
    Public EWarn As String
    ''' <summary>
    ''' Numeric companion of EMsg: GetActionID sets 10, 12 or 13, GetPacket sets negative codes, and
    ''' ChkRegP sets 10 on failure.
    ''' </summary>
    Private iRC As Integer
    Private TStr As String

    'SMTP send information
    Public LogMsg As String
    ''' <summary>
    ''' EmailMsg replaces both records with new instances on every call; after EmailMsgSMTP returns,
    ''' SmtpRpyRec.LogMsg holds the transcript of the SMTP dialogue.
    ''' </summary>
    Private SmtpRpyRec As SmtpRpy
    Private inSMTPRec As SMTPRec

    'Location of the NTBackup logs under the user profile
    Private Const NTBackupLogPathName As String = "\Local Settings\Application Data\Microsoft\Windows NT\NTBackup\data"

    'Setup values
    Public SetSMTPServer As String
    Public SetAdptAddr As String
    Public SetBatSvrName As String
    Public SetBatSvrPort As Integer

#End Region

    ''' <summary>
    ''' ProcessMsg echoes every event-log message to conErr first; the fields are public so a host
    ''' can point them at other writers.
    ''' </summary>
    Public conIn As System.IO.TextReader = Console.In
    Public conErr As System.IO.TextWriter = Console.Error

    ''' <summary>
    ''' Event source for every entry written by ProcessMsg; evLogFunction is prefixed to each
    ''' message as a "Function:" line and is set to "**Not Set**" when blank.
    ''' </summary>
    Private evLogSource As String = "QUAVABEXBatWatch"
    Public evLogFunction As String

    'Object attributes
    Private objCopyright As AssemblyCopyrightAttribute = CType(System.Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
    ''' <summary>
    ''' Product and company names come from the assembly's attributes and build the registry path
    ''' below; if an attribute is absent, GetCustomAttribute returns Nothing and reading .Product or
    ''' .Company fails while the object is being built.
    ''' </summary>
    Private objProductName As AssemblyProductAttribute = CType(System.Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(AssemblyProductAttribute)), AssemblyProductAttribute)
    Private objCompany As AssemblyCompanyAttribute = CType(System.Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(AssemblyCompanyAttribute)), AssemblyCompanyAttribute)
    Private objTrademark As AssemblyTrademarkAttribute = CType(System.Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(AssemblyTrademarkAttribute)), AssemblyTrademarkAttribute)

    'Attributes
    Public ReadOnly InternalProductName As String = objProductName.Product.ToString
    Public ReadOnly InternalCompanyName As String = objCompany.Company.ToString

    'Registry Key
    Public ReadOnly CatRegKey As String = "Software"
    ''' <summary>
    ''' With company C and product P, CompRegKey is Software\C, ProdRegKey is Software\C\P and
    ''' SubKeyCust is Software\C\P\RegCust, all under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public ReadOnly CompRegKey As String = CatRegKey & "\" & InternalCompanyName
    Public ReadOnly ProdRegKey As String = CompRegKey & "\" & InternalProductName
    Public ReadOnly SubKeyCust As String = ProdRegKey & "\" & "RegCust"

    'Version info
    Public ReadOnly CurrentVersion As New Version

    'Link Info
    Public QUAVABEXInfo As New QUAVABEXInfo

    Public ReadOnly CurrentCmdFmt As String = "0001"

    'Zeros used for zero filling
    Private ConstZeros As String = "0000000000000000000000000000000000000000"

#Region "BatWatch Registry Access Functions"

    ''' <summary>
    ''' Opens the product key read-only and returns the named value as a string; a missing key
    ''' throws an ApplicationException whose text starts with UTL1001, while a missing value returns
    ''' Nothing, which GetSet relies on to tell "missing" apart from "blank".
    ''' </summary>
    Public Function QUAVABEXReadRegistry(ByVal ValueName As String) As String

        'This function reads a value entry of the Batch Delivery Product Key and returns its
        'Value. The function raises an exception whenever somethig goes wrong.

        Dim rkProducts As RegistryKey
        ' All settings live under HKEY_LOCAL_MACHINE, so writes need an account allowed to change
        ' that hive.
        Dim rkCatRegKey As RegistryKey = Registry.LocalMachine

        EMsg = ""
        iRC = 0

        'Get the product key
        rkProducts = rkCatRegKey.OpenSubKey(ProdRegKey, False)

        If rkProducts Is Nothing Then
            'Not found, raise an exception and quit
            Throw New ApplicationException("UTL1001The registry key " & ProdRegKey & " doesn't exist")
        End If

        ' Only the GetValue call is guarded; its failures are rethrown with a UTL1002 prefix so
        ' callers can tell them apart from the missing-key case.
        Try
            'Get the requested value
            QUAVABEXReadRegistry = rkProducts.GetValue(ValueName)
        Catch error_variable As Exception
            Throw New Exception("UTL1002Error occured in Read Registry:" & error_variable.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reads the setting inName into outVal. Returns "" when it is found, or a message naming the
    ''' setting when the key or the value is missing, or the value is blank and BlankOK is False.
    ''' </summary>
    Public Function GetSet(ByRef outVal As String, ByVal inName As String, _
    Optional ByVal BlankOK As Boolean = False) As String

        Dim wkVal As String

        Try
            wkVal = QUAVABEXReadRegistry(inName)
        Catch error_variable As Exception
            Return "Error retrieving Setting " & inName & ":" & error_variable.Message
        End Try

        ' QUAVABEXReadRegistry returns Nothing for a value that does not exist, which is reported
        ' differently from a value that exists but is empty.
        If wkVal Is Nothing Then
            Return "Error retrieving Setting " & inName & ":Setting does not exist."
        End If
        ' outVal is assigned before the blank check, so a blank value still reaches the caller as
        ' "" even when an error is returned; on a missing value or a read error outVal is left
        ' untouched.
        outVal = wkVal
        If wkVal = "" And Not BlankOK Then
            Return "Error retrieving Setting " & inName & ":Setting cannot be blank."
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Opens the product key for writing, creating it when absent, then stores Value; any failure
    ''' is rethrown with a UTL1003 prefix, so callers that ignore write errors must catch it
    ''' themselves, as ChkRegP does.
    ''' </summary>
    Public Sub QUAVABEXWriteRegistry(ByVal ValueName As String, ByVal Value As Object)

        'This Sub writes a value entry of the Batch Delivery Product Key.
        'The sub raises an exception whenever somethig goes wrong.

        Dim rkProducts As RegistryKey
        Dim rkCatRegKey As RegistryKey = Registry.LocalMachine

        EMsg = ""
        iRC = 0


        Try

            'Get the product key
            rkProducts = rkCatRegKey.OpenSubKey(ProdRegKey, True)

            If rkProducts Is Nothing Then
                ' CreateSubKey also creates any missing parent keys, so the first write on a new
                ' machine builds Software\<company>\<product>.
                rkProducts = rkCatRegKey.CreateSubKey(ProdRegKey)
            End If

            ' SetValue picks the registry value kind from the object's type, so passing a String
            ' stores a string value.
            rkProducts.SetValue(ValueName, Value)
            rkProducts.Close()

        Catch error_variable As Exception

            Throw New Exception("UTL1003Error occured in Write Registry:" & error_variable.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Deletes one value from the product key; a missing key or a missing value is silently
    ''' accepted, because DeleteValue is called with False for "throw if missing".
    ''' </summary>
    Public Sub QUAVABEXDeleteRegistryValue(ByVal ValueName As String)

        'This Sub deletes a value entry of the Batch Delivery Product Key.
        'The sub raises an exception whenever somethig goes wrong.

        Dim rkProducts As RegistryKey
        Dim rkCatRegKey As RegistryKey = Registry.LocalMachine

        EMsg = ""
        iRC = 0

        Try
            'Get the product key
            rkProducts = rkCatRegKey.OpenSubKey(ProdRegKey, True)

            If rkProducts Is Nothing Then
                Exit Sub
            End If

        Catch error_variable As Exception
            Throw New Exception("UTL1003Error occured in Write Registry:" & error_variable.Message)
        End Try
        Try
            ' Failures here are rethrown with the same UTL1003 code used for write errors, with
            ' "Delete Registry" in the text.
            rkProducts.DeleteValue(ValueName, False)

        Catch error_variable As Exception
            Throw New Exception("UTL1003Error occured in Delete Registry:" & error_variable.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes inSubkey and everything beneath it under the product key; the result is always 0, a
    ''' missing product key also returns 0, and any failure is thrown as a UTL1003 exception.
    ''' </summary>
    Public Function DeleteRegistryKeys(ByVal inSubkey As String) As Integer

        Dim rkProducts As RegistryKey
        Dim rkCatRegKey As RegistryKey = Registry.LocalMachine

        Try
            'Get the product key
            rkProducts = rkCatRegKey.OpenSubKey(ProdRegKey, True)

            If rkProducts Is Nothing Then
                Return 0
            End If

        Catch error_variable As Exception
            Throw New Exception("UTL1003Error occured in Delete Registry:" & error_variable.Message)
        End Try
        Try
            ' DeleteSubKeyTree throws when inSubkey does not exist, so deleting an absent subkey
            ' surfaces as an exception rather than a 0 return.
            rkProducts.DeleteSubKeyTree(inSubkey)

        Catch error_variable As Exception
            Throw New Exception("UTL1003Error occured in Delete Registry:" & error_variable.Message)
        End Try
        Return 0

    End Function

    'Functions for saving and retrieving Custom Registry Values
    Public Function QUAVABEXReadRegCust(ByVal ValueName As String) As String

        'This function reads a value entry of the Batch Watch Custom Registry and returns its
        'Value. The function raises an exception whenever somethig goes wrong.

        Dim rkProducts As RegistryKey
        ' Works like QUAVABEXReadRegistry, but against SubKeyCust, so values written with
        ' QUAVABEXWriteRegCust are kept apart from the main settings.
        Dim rkCatRegKey As RegistryKey = Registry.LocalMachine

        EMsg = ""
        iRC = 0

        'Get the product key
        rkProducts = rkCatRegKey.OpenSubKey(SubKeyCust, False)

        ' Same rules as QUAVABEXReadRegistry, but under the RegCust subkey.
        If rkProducts Is Nothing Then
            'Not found, raise an exception and quit
            Throw New ApplicationException("UTL1001The registry key " & SubKeyCust & " doesn't exist")
        End If

        Try
            'Get the requested value
            QUAVABEXReadRegCust = rkProducts.GetValue(ValueName)
        Catch error_variable As Exception
            Throw New Exception("UTL1002Error occured in Read Registry:" & error_variable.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as QUAVABEXWriteRegistry, but under RegCust. CreateSubKey also creates the product key on
    ''' the way if it is missing.
    ''' </summary>
    Public Sub QUAVABEXWriteRegCust(ByVal ValueName As String, ByVal Value As Object)

        'This Sub writes a value entry of the Batch Watch Custom Registry.
        'The sub raises an exception whenever somethig goes wrong.

        Dim rkProducts As RegistryKey
        Dim rkCatRegKey As RegistryKey = Registry.LocalMachine

        EMsg = ""
        iRC = 0


        Try

            'Get the product key
            rkProducts = rkCatRegKey.OpenSubKey(SubKeyCust, True)

            If rkProducts Is Nothing Then
                ' CreateSubKey builds both the product key and RegCust when neither exists yet.
                rkProducts = rkCatRegKey.CreateSubKey(SubKeyCust)
            End If

            rkProducts.SetValue(ValueName, Value)
            rkProducts.Close()

        Catch error_variable As Exception

            Throw New Exception("UTL1003Error occured in Write Registry:" & error_variable.Message)

        End Try

    End Sub

#End Region

#Region "SMTP Functions Moved from QUAVABEXMail.dll"

    ''' <summary>
    ''' Sends through System.Web.Mail instead of the in-house SMTP dialogue: recipients are joined
    ''' into header strings, *NTBACKUPLOG attachments are resolved to the newest NTBackup log,
    ''' unreadable attachments become warnings appended to the body, and a send failure returns the
    ''' whole exception chain as text; "" means sent.
    ''' </summary>
    Public Function EmailMsgMM(ByVal inActRec As ActionRec, ByVal inMsg As String) As String

        'This function builds the eMail message from all the information passed and then 
        'sends the message.
        'If there is an error on send, the error is returned.
        Dim outEMsg As String
        Dim i As Integer
        Dim outMsg As New MailMessage
        Dim outWarn As String

        ' Only the bare address is used; any display name on EmailFromAddr is not carried into the
        ' From field.
        outMsg.From = inActRec.EmailFromAddr.Address

        ' Addresses are joined with "; ", so two To entries a@x and b@y give "a@x; b@y"; the Cc
        ' and Bcc loops below build their fields the same way.
        For i = 0 To inActRec.EmailToAddr.Count - 1
            If i > 0 Then outMsg.To += "; "
            outMsg.To += inActRec.EmailToAddr.Address(i).Address
        Next

        'add cc recipients
        For i = 0 To inActRec.EmailCcAddr.Count - 1
            If i > 0 Then outMsg.Cc += "; "
            outMsg.Cc += inActRec.EmailCcAddr.Address(i).Address
        Next

        'add bcc recipients
        For i = 0 To inActRec.EmailBccAddr.Count - 1
            If i > 0 Then outMsg.Bcc += "; "
            outMsg.Bcc += inActRec.EmailBccAddr.Address(i).Address
        Next

        'add subject
        outMsg.Subject = inActRec.EmailSubject.ToString

        'Set the body format
        outMsg.BodyFormat = MailFormat.Text

        'Add the server name
        If inActRec.EmailSMTPSvr = "" Then
            ' SmtpMail.SmtpServer is a shared property, so the server chosen here applies to every
            ' later SmtpMail send in the process; a blank server name falls back to this machine's
            ' name.
            SmtpMail.SmtpServer = Environment.MachineName
        Else
            SmtpMail.SmtpServer = inActRec.EmailSMTPSvr
        End If

        'Add attachments
        Dim eAtch As String
        Dim atchErr As String
        Dim ma As MailAttachment
        For i = 0 To inActRec.EmailAtchFileCount - 1
            eAtch = inActRec.EmailAtchFile(i).FileName
            ' The *NTBACKUPLOG pseudo-name is replaced by the newest backup log before the access
            ' test, so the attachment path and the tested path are the same.
            If UCase(eAtch) = "*NTBACKUPLOG" Then
                eAtch = GetNTBackupLogName()
            End If
            atchErr = TestAtchFile(eAtch)
            If atchErr = "" Then
                ma = New MailAttachment(eAtch, MailEncoding.Base64)
                Try
                    outMsg.Attachments.Add(ma)
                Catch ex As Exception
                    atchErr = "Unable to access attachment " & eAtch & ": " & ex.Message _
                    & " The attachment will be skipped."
                    ProcessWarning(atchErr)
                    ' outWarn starts as Nothing; AddAtchWarn treats Nothing as "" and so writes
                    ' the heading line before the first warning.
                    AddAtchWarn(outWarn, atchErr)
                End Try
            Else
                atchErr = "Unable to access attachment " & inActRec.EmailAtchFile(i).FileName & ": " & atchErr _
                & " The attachment will be skipped."
                ProcessWarning(atchErr)
                AddAtchWarn(outWarn, atchErr)
            End If
        Next

        ' Warnings about skipped attachments are appended to the message text, so recipients see
        ' which files were left out.
        outMsg.Body = inMsg & outWarn


        Try
            ' On failure the exception and each InnerException are appended with a dashed
            ' separator, so every level's text reaches the caller instead of only the outer
            ' wrapper.
            SmtpMail.Send(outMsg)
        Catch ex As Exception
            Dim inner As Exception
            Dim outErr As String = "The following exception occurred: " & ex.ToString & vbCrLf
            inner = ex
            Do While Not inner.InnerException Is Nothing
                outErr = outErr & "--------------------------------" & vbCrLf
                Dim str As String = inner.InnerException.ToString
                outErr = outErr & "The following InnerException reported: " & str
                inner = inner.InnerException
            Loop

            outEMsg = outErr
            Return outEMsg
        End Try

        Return ""

    End Function


    ''' <summary>
    ''' Appends one warning line to inWarn; the first call also adds a leading blank line and a
    ''' "Warnings detected:" heading, so two warnings give CRLF, heading, CRLF, warning 1, CRLF,
    ''' warning 2.
    ''' </summary>
    Private Sub AddAtchWarn(ByRef inWarn As Object, ByVal inNewMsg As Object)
        If inWarn = "" Then
            inWarn = vbCrLf & "QUAVABEX BatWatch Warnings detected:" & vbCrLf & inNewMsg
        Else
            inWarn = inWarn & (vbCrLf & inNewMsg)
        End If
    End Sub

    ''' <summary>
    ''' Main mail path: copies the ActionRec into a fresh SMTPRec, puts a *MSGBODY pseudo-attachment
    ''' first so the message text becomes the first MIME part, adds the readable attachments, and
    ''' hands the record to EmailMsgSMTP. The SMTP transcript goes to the event log when
    ''' inSendLogtoEvent is True and to LogMsg when the action asks for a mail log; the return is ""
    ''' on success or the first error text.
    ''' </summary>
    Public Function EmailMsg(ByVal inActRec As ActionRec, ByVal inMsg As String, _
    Optional ByVal inSendAddrWarn As Boolean = True, Optional ByVal inSendLogtoEvent As Boolean = True) As String

        'This function builds the eMail message from all the information passed and then 
        'sends the message.
        'If there is an error on send, the error is returned. The SMTP log is written
        'to the Event Log if requested.

        Dim outEMsg As String
        Dim i As Integer
        Dim eMsg As String

        'EMail Specific
        'SMTP Specific records
        Dim inEMail As New EmailAddr
        Dim inEMailAtch As New AtchFile
        ' Both records are rebuilt per call, so nothing from an earlier message carries over into
        ' this one.
        inSMTPRec = New SMTPRec
        SmtpRpyRec = New SmtpRpy

        'Basic settings
        inSMTPRec.ServerName = inActRec.EmailSMTPSvr
        inSMTPRec.ServerPort = inActRec.EmailSMTPPort
        inSMTPRec.SrcDomainName = inActRec.EmailSMTPSrcDomainName
        inSMTPRec.MimeComment = "QUAVABEX BatWatch SendMail Utility"
        ' EmailMsgSMTP builds its transcript only when WriteLog is set, so the event log and
        ' LogMsg below get text only in that case.
        inSMTPRec.WriteLog = inActRec.EmailWriteLog
        ' MsgDate becomes the Date header through SMTPDate, so it is taken at build time and not
        ' when the server accepts the message.
        inSMTPRec.MsgDate = Date.Now

        'Add from address
        inSMTPRec.FromAddr.Address = inActRec.EmailFromAddr.Address
        inSMTPRec.FromAddr.Name = ""

        'Add To Addresses
        For i = 0 To inActRec.EmailToAddr.Count - 1
            ' A non-empty return from AddrAdd stops the whole send with an error naming the
            ' address; nothing is sent in that case.
            eMsg = inSMTPRec.ToAddr.AddrAdd(inActRec.EmailToAddr.Address(i))
            If eMsg <> "" Then
                Return "Unable to process e-mail address." & inActRec.EmailToAddr.Address(i).Full
            End If
        Next

        'add cc recipients
        For i = 0 To inActRec.EmailCcAddr.Count - 1
            eMsg = inSMTPRec.CcAddr.AddrAdd(inActRec.EmailCcAddr.Address(i))
            If eMsg <> "" Then
                Return "Unable to process e-mail address." & inActRec.EmailCcAddr.Address(i).Full
            End If
        Next

        'add bcc recipients
        For i = 0 To inActRec.EmailBccAddr.Count - 1
            eMsg = inSMTPRec.BccAddr.AddrAdd(inActRec.EmailBccAddr.Address(i))
            If eMsg <> "" Then
                Return "Unable to process e-mail address." & inActRec.EmailBccAddr.Address(i).Full
            End If
        Next

        'Add common attachments (body)
        inEMailAtch.FileName = "*MSGBODY"
        ' A blank transfer encoding sends the body through Sub7BitLine in EncodeLine, while file
        ' attachments set up by GetActionID use base64.
        inEMailAtch.ContentTransferEncoding = ""
        eMsg = inSMTPRec.AddAtchFile(inEMailAtch)

        'Add attachments
        Dim atchErr As String
        For i = 0 To inActRec.EmailAtchFileCount - 1
            ' Attachments are only tested here; EmailMsgSMTP opens them again later, and a file
            ' that cannot be opened at that point ends the send with an error instead of being
            ' skipped.
            atchErr = TestAtchFile(inActRec.EmailAtchFile(i).FileName)
            If atchErr = "" Then
                eMsg = inSMTPRec.AddAtchFile(inActRec.EmailAtchFile(i))
            Else
                atchErr = "Unable to access attachment " & inActRec.EmailAtchFile(i).FileName & ": " & atchErr _
                & " The attachment will be skipped."
                ProcessWarning(atchErr)
                ' outEMsg collects the skipped-attachment warnings; it is appended to the body,
                ' while the function's return value comes from eMsg.
                AddAtchWarn(outEMsg, atchErr)
            End If
        Next

        'Use the nested version for previous version compatibility
        inSMTPRec.MessageBody = inMsg & outEMsg
        inSMTPRec.Subject = inActRec.EmailSubject
        inSMTPRec.SendAddrWarn = inSendAddrWarn
        inSMTPRec.SendLogToEvent = inSendLogtoEvent
        ' EmailMsgSMTP returns "" when the message was accepted, otherwise the error text that is
        ' returned to the caller below.
        eMsg = EmailMsgSMTP(inSMTPRec, SmtpRpyRec)

        'Log Return Codes
        If inSendLogtoEvent Then ProcessInfo(SmtpRpyRec.LogMsg)

        ' LogMsg is only replaced when the action asks for a mail log, so otherwise it keeps
        ' whatever an earlier call left there.
        If inActRec.EmailWriteLog Then LogMsg = SmtpRpyRec.LogMsg

        Return eMsg

    End Function

    ''' <summary>
    ''' Returns "" when the file exists and can be opened for reading, else a short reason;
    ''' *NTBACKUPLOG is resolved first, so it is tested against the newest NTBackup log.
    ''' </summary>
    Private Function TestAtchFile(ByVal inAtch As String) As String

        'Test and make sure file can be monitored - copy if no error is returned.
        Dim filename As String

        filename = inAtch
        If UCase(filename) = "*NTBACKUPLOG" Then
            filename = GetNTBackupLogName()
        End If

        If Not File.Exists(filename) Then
            Return ("file not found.")
        Else
            Try
                ' FileShare.ReadWrite lets the test pass for files another process still holds
                ' open for writing, such as a log being written.
                Dim fs As New FileStream(filename, FileMode.Open, _
                                               FileAccess.Read, FileShare.ReadWrite)
                fs.Close()
            Catch ex As Exception
                Return ex.Message
            End Try
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Single-read reply reader for the RMSg record: one Read call with a 15-second timeout, then
    ''' ParseReply splits the text; a timeout or socket error returns 0 and appends the exception
    ''' text to LogMsg.
    ''' </summary>
    Public Function ReadIn(ByRef ns As NetworkStream, ByRef tc As TcpClient, _
       ByRef IOBuff As Byte(), ByRef IOString As String, _
       ByRef LogMsg As String, ByRef inRMsg As RMSg) As Integer

        'This function issues a read to the input port. The return value is set to the 
        'number of characters read. If there is an error, 0 is returned and the
        'error is added to LogMsg.

        Dim IORC As Integer
        Dim bytesRead As Integer
        Dim ErrMsg As String

        IOString = ""

        'There should be no waiting, timeout period came before this.
        tc.ReceiveTimeout = 15000

        Try
            ' IORC is never set, so the read always starts at offset 0 and may fill the whole
            ' buffer; a reply that arrives in several pieces is returned only up to the first
            ' piece.
            bytesRead = ns.Read(IOBuff, IORC, IOBuff.Length - IORC)
        Catch ex As Exception
            LogMsg = LogMsg & vbCrLf & ex.Message
            Return 0
        End Try

        ' A zero-byte read means the peer closed the connection or sent nothing, and is reported
        ' as 0 just like an exception.
        If bytesRead = 0 Then
            LogMsg = LogMsg & vbCrLf & "zero bytes read"
            Return bytesRead
        Else
            'Convert to string and Log
            IOString = System.Text.Encoding.ASCII.GetString(IOBuff, 0, bytesRead)
            ' ParseReply fills inRMsg with one return code and message per line; its own return is
            ' always "" and is not acted on here.
            ErrMsg = ParseReply(IOString, inRMsg)

            'SMTP Return Code and Status Message Logic for Return Code parsing
            Return bytesRead
        End If

    End Function

    ''' <summary>
    ''' Splits a reply on CR LF into parallel RC and Msg arrays: the first three characters of each
    ''' line are the code and the text from character 5 is the message. For "250-mail.x" CRLF "250
    ''' OK" this gives NumMsg 2, codes "250" and "250", and messages "mail.x" and "OK".
    ''' </summary>
    Private Function ParseReply(ByVal inRpy As String, ByRef outMsg As RMSg) As String

        Dim lPos As Integer
        Dim lEnd As Integer
        outMsg.NumMsg = 0
        Dim Tmp As String

        Tmp = inRpy
        Do
            If Tmp = "" Then Exit Do
            'Find end of line.
            lPos = InStr(Tmp, vbCrLf)
            ' A last line with no CR LF runs to the end of the string, and the loop ends after
            ' storing it.
            If lPos = 0 Then
                lEnd = Len(Tmp)
            Else
                lEnd = lPos
            End If
            ' The arrays grow by one per line with ReDim Preserve, so after the loop their upper
            ' bound is NumMsg - 1.
            ReDim Preserve outMsg.RC(outMsg.NumMsg)
            ReDim Preserve outMsg.Msg(outMsg.NumMsg)
            outMsg.RC(outMsg.NumMsg) = New RCSvr
            outMsg.RC(outMsg.NumMsg).RC = Mid(Tmp, 1, 3)
            ' Lines of four characters or fewer, such as a bare "250" or "250 ", leave that Msg
            ' entry as Nothing.
            If lEnd > 4 Then
                If lPos = 0 Then
                    outMsg.Msg(outMsg.NumMsg) = Mid(Tmp, 5)
                Else
                    outMsg.Msg(outMsg.NumMsg) = Mid(Tmp, 5, lEnd - 5)
                End If
            End If
            outMsg.NumMsg += 1
            If lPos = 0 Then Exit Do
            Tmp = Mid(Tmp, lPos + 2)
        Loop
        Return ""

    End Function

    ''' <summary>
    ''' Sends IOString followed by CR LF as ASCII; returns 1 on success and 0 on a write failure,
    ''' which is appended to LogMsg.
    ''' </summary>
    Public Function WriteOut(ByRef ns As NetworkStream, ByRef tc As TcpClient, _
    ByVal IOString As String, ByRef LogMsg As String) As Integer

        'This function writes a character string to the output (send) TCP/IP port. Settings
        'for the Attachment (including actual file contents) should be encoded properly
        'before this function is called.
        Dim IOBuff As Byte()

        IOBuff = System.Text.Encoding.ASCII.GetBytes(IOString & vbCrLf)

        LogMsg = LogMsg & vbCrLf & "Write " & IOString & ":"

        Try
            ns.Write(IOBuff, 0, IOBuff.Length)
        Catch ex As Exception
            LogMsg = LogMsg & vbCrLf & "Write Error" & ex.Message
            Return 0
        End Try

        LogMsg = LogMsg & "OK" & vbCrLf

        Return 1

    End Function

#End Region

#Region "Other Functions Moved from QUAVABEXMail.dll (or new)"

    ''' <summary>
    ''' Left-pads with zeros by prefixing inLen zeros and keeping the rightmost inLen characters:
    ''' ZeroFill(7, 2) gives "07", while ZeroFill(2024, 2) gives "24", so longer values lose their
    ''' leading digits; inLen is limited by the 40 characters of ConstZeros.
    ''' </summary>
    Public Function ZeroFill(ByVal inDec As Decimal, ByVal inLen As Integer) As String

        'ZeroFill the Decimal field to the length passed.
        Return Right$(Mid$(ConstZeros, 1, inLen) & CStr(inDec), inLen)

    End Function

    ''' <summary>
    ''' Same padding for strings; WarnRegT uses it to stretch its counter string to 36 digits.
    ''' </summary>
    Public Function ZeroFill(ByVal inVal As String, ByVal inLen As Integer) As String

        'ZeroFill the String field to the length passed.
        Return Right$(Mid$(ConstZeros, 1, inLen) & inVal, inLen)


    End Function

#End Region

#Region "Functions Retrieving information from Registry"

    ''' <summary>
    ''' Loads an action definition file into an ActionRec. Registry SMTP defaults are read first,
    ''' then each Attribute=Value line may override them; the first bad line stops parsing with iRC
    ''' 12 and a file-and-line message. iRC 10 means the file could not be opened and 13 a required
    ''' setting is missing; the record is returned in every case, so callers must check EMsg or iRC.
    ''' </summary>
    Public Function GetActionID(ByVal inActFile As String) As ActionRec

        'Set the return code to 0.
        Dim bMsg As String
        Dim bAttr As String
        Dim bVal As String
        Dim outActRec As New ActionRec
        Dim rc As String
        iRC = 0
        EMsg = ""

        'Get default SMTP Setup. These parms are not specified by function
        'calling getDefaultsetup
        bMsg = GetSet(outActRec.EmailSMTPSvr, regSMTPServer, True)
        ' Val("") is 0, so a blank SMTPPort setting gives port 0, which EditSMTPRecFields later
        ' rejects unless the action file sets SMTPPORT; the fallback to 25 only runs if CInt
        ' throws.
        bMsg = GetSet(bVal, regSMTPPort, True)
        Try
            outActRec.EmailSMTPPort = CInt(Val(bVal))
        Catch ex As Exception
            outActRec.EmailSMTPPort = 25
        End Try
        bMsg = GetSet(outActRec.EmailSMTPSrcDomainName, regSMTPSrcDomainName, True)
        ' A registry domain of *LOCAL is resolved right away to the user's domain, or the machine
        ' name when there is no domain; a *LOCAL given in the action file itself is kept and
        ' resolved later by EmailMsgSMTP.
        If outActRec.EmailSMTPSrcDomainName = "*LOCAL" Then
            If Environment.UserDomainName <> "" Then
                outActRec.EmailSMTPSrcDomainName = Environment.UserDomainName
            Else
                outActRec.EmailSMTPSrcDomainName = Environment.MachineName
            End If
        End If

        'read in the action file information.
        Dim sTmp As System.IO.StreamReader
        Try
            ' An unopenable file returns the partly filled record with iRC 10 and the StreamReader
            ' message in EMsg.
            sTmp = New StreamReader(inActFile)
        Catch err As Exception
            iRC = 10
            EMsg = "StreamReader Error accessing Action File " & inActFile & " : " & err.Message
            Return outActRec
        End Try

        'Read all the information
        Dim lineNum As Integer = 0
        Dim lPos As Integer
        Dim lLine As String
        ' Peek returns -1 at end of file, so the loop stops after the last line.
        Do While sTmp.Peek() > -1
            lineNum += 1
            lLine = ""
            Try
                lLine = sTmp.ReadLine()
            Catch ex As Exception
                rc = "Read error: " & ex.Message
                Exit Do
            End Try
            ' Blank lines and lines starting with "*" are skipped, but lineNum has already counted
            ' them, so error messages give the real line number in the file.
            If lLine = "" Then Continue Do
            If Mid(lLine, 1, 1) = "*" Then Continue Do
            rc = ""

            'Find attribute character position
            lPos = InStr(lLine, "=")
            'Make sure there is an attribute
            If lPos < 2 Then
                ' lPos < 2 covers both a line with no "=" (lPos 0) and one whose "=" is the first
                ' character (lPos 1), i.e. an empty attribute name.
                rc = "Line must be in the format Attribute=Value"
                Exit Do
            Else
                ' The value is everything after the first "=", so "Subject=a=b" gives attribute
                ' Subject and value "a=b".
                bAttr = Trim(Mid(lLine, 1, lPos - 1))
                'Make sure there is a value
                If lPos = Len(lLine) Then
                    bVal = ""
                Else
                    bVal = Trim(Mid(lLine, lPos + 1))
                End If
                ' An empty value is an error for every attribute, so the per-attribute blank
                ' checks below never see "".
                If bVal = "" Then
                    rc = "Line must be in the format Attribute=Value"
                    Exit Do
                End If
            End If

            'Make sure the input is valid, if so add it to the table.
            Select Case UCase(bAttr)

                ' Each Case either stores the value or sets rc; a non-empty rc stops parsing after
                ' the Select.
                Case "SENDEMAIL"
                    Select Case UCase(bVal)
                        Case "TRUE"
                            outActRec.SendEmail = True
                        Case "FALSE"
                            outActRec.SendEmail = False
                        Case Else
                            rc = "SendEmail must be True or False"
                    End Select

                Case "FROMADDR"
                    ' EditEmailAddr returns Nothing when the address passes, and Nothing = "" is
                    ' True in VB string comparisons, so the address is stored.
                    rc = EditEmailAddr(bVal)
                    If rc = "" Then outActRec.EmailFromAddr.Address = bVal

                Case "TOADDR"
                    rc = EditEmailAddr(bVal)
                    If rc = "" Then
                        Dim inTo As New EmailAddr(bVal)
                        rc = outActRec.EmailToAddr.AddrAdd(inTo)
                    End If

                Case "CCADDR"
                    rc = EditEmailAddr(bVal)
                    If rc = "" Then
                        Dim inCc As New EmailAddr(bVal)
                        rc = outActRec.EmailCcAddr.AddrAdd(inCc)
                    End If

                Case "BCCADDR"
                    rc = EditEmailAddr(bVal)
                    If rc = "" Then
                        Dim inBcc As New EmailAddr(bVal)
                        rc = outActRec.EmailBccAddr.AddrAdd(inBcc)
                    End If

                Case "SUBJECT"
                    outActRec.EmailSubject = bVal

                Case "SMTPSVR"
                    rc = EditSMTPSvr(bVal)
                    If rc = "" Then outActRec.EmailSMTPSvr = bVal

                ' EditSMTPPort has already checked that the value is all digits and at most 65535,
                ' so CInt cannot overflow.
                Case "SMTPPORT"
                    rc = EditSMTPPort(bVal)
                    If rc = "" Then outActRec.EmailSMTPPort = CInt(bVal)

                Case "SMTPSRCDOMAINNAME"
                    rc = EditSMTPSrcDomainName(bVal)
                    If rc = "" Then
                        ' *LOCAL in any case is stored as "*LOCAL"; other values are stored as
                        ' typed.
                        If UCase(bVal) = "*LOCAL" Then
                            bVal = "*LOCAL"
                        End If
                        outActRec.EmailSMTPSrcDomainName = bVal
                    End If

                Case "WRITEEVENTLOG"
                    Select Case UCase(bVal)
                        Case "TRUE"
                            outActRec.WriteEventLog = True
                        Case "FALSE"
                            outActRec.WriteEventLog = False
                        Case Else
                            rc = "WriteEventLog must be True or False"
                    End Select

                Case "EVENTTYPE"
                    Select Case UCase(bVal)
                        Case "INFORMATION"
                            outActRec.EventType = ActionRec.EventTypeVals.EventInformation
                        Case "WARNING"
                            outActRec.EventType = ActionRec.EventTypeVals.EventWarning
                        Case "ERROR"
                            outActRec.EventType = ActionRec.EventTypeVals.EventError
                        Case Else
                            rc = "EventType must be Information, Warning, or Error."
                    End Select

                Case "EVENTLOGNAME"
                    ' Assigning the name to a scratch EventLog makes the library validate it; a
                    ' failure leaves the loop at once with rc set, and the check after the loop
                    ' reports it.
                    Dim tmpEventLog As New EventLog
                    Try
                        'Test log name
                        tmpEventLog.Log = bVal
                    Catch ex As Exception
                        rc = "Event log name " & bVal & " is invalid: " & ex.Message
                        Exit Do
                    End Try
                    outActRec.EventLogName = bVal

                Case "EVENTMACHINENAME"
                    Dim tmpEventLog As New EventLog
                    Try
                        'Test machine name
                        tmpEventLog.MachineName = bVal
                    Catch ex As Exception
                        rc = "Event machine name " & bVal & " is invalid: " & ex.Message
                        Exit Do
                    End Try
                    outActRec.EventMachineName = bVal

                Case "EVENTSOURCE"
                    Dim tmpEventLog As New EventLog
                    Try
                        'Test source name
                        tmpEventLog.Source = bVal
                    Catch ex As Exception
                        rc = "Event source " & bVal & " is invalid: " & ex.Message
                        Exit Do
                    End Try
                    outActRec.EventSource = bVal

                ' Builds a base64 attachment entry whose MIME name and disposition file name are
                ' the *FILENAME placeholder, which EmailMsgSMTP replaces with the file's own name
                ' when it sends.
                Case "ATCHFILE"
                    Dim newRec As New AtchFile

                    rc = EditAtchFileName(bVal)
                    If rc = "" Then
                        ' Any spelling of *ntbackuplog is stored in one form; the send code
                        ' compares it case-insensitively and resolves it to the newest NTBackup
                        ' log.
                        If UCase(bVal) = "*NTBACKUPLOG" Then
                            bVal = "*NTBackupLog"
                        End If
                        newRec.FileName = bVal
                        newRec.ContentTransferEncoding = "base64"
                        newRec.ContentName = "*FILENAME"
                        newRec.ContentDisposition = "attachment"
                        newRec.ContentDispositionFileName = "*FILENAME"
                        rc = outActRec.AtchFileAdd(newRec)
                    End If

                Case "WRITEEMAILLOG"
                    Select Case UCase(bVal)
                        Case "TRUE"
                            outActRec.EmailWriteLog = True
                        Case "FALSE"
                            outActRec.EmailWriteLog = False
                        Case Else
                            rc = "WriteEmailLog must be True or False"
                    End Select
                ' Unknown attributes are errors, so a misspelled name stops the load instead of
                ' being ignored.
                Case Else
                    rc = "Invalid Parameter " & bAttr
            End Select

            'Exit on error
            If rc <> "" Then
                Exit Do
            End If

        Loop

        ' The reader is closed before any validation result is returned, including after a read
        ' error.
        sTmp.Close()

        If rc <> "" Then
            iRC = 12
            EMsg = BldLineErr(inActFile, lineNum, rc)
            Return outActRec
        End If

        'Verify all entries exists.
        If outActRec.SendEmail = False And outActRec.WriteEventLog = False Then
            iRC = 13
            EMsg = "SendEmail or WriteEventLog must be specified."
            Return outActRec
        End If

        ' Mail needs a From address and at least one recipient in To, Cc or Bcc combined.
        If outActRec.SendEmail = True Then
            If outActRec.EmailFromAddr.Address = "" Then
                iRC = 13
                EMsg = "From address was not specified."
                Return outActRec
            End If
            If outActRec.EmailToAddr.Count + outActRec.EmailCcAddr.Count _
            + outActRec.EmailBccAddr.Count < 1 Then
                iRC = 13
                EMsg = "To/Cc/Bcc address was not specified."
                Return outActRec
            End If
        End If

        If outActRec.WriteEventLog = True Then
        End If

        Return outActRec

    End Function

    ''' <summary>
    ''' Formats a parse error: file name, a line break, then "Line n" and the message.
    ''' </summary>
    Public Function BldLineErr(ByVal inFile As String, ByVal inLinnum As Integer, ByVal inMsg As String) As String

        Return "File: " & inFile & " " & vbCrLf & "Line " & CStr(inLinnum) & " " & inMsg

    End Function

    ''' <summary>
    ''' Returns "" only for a non-empty string of ASCII digits; signs, spaces and decimal points
    ''' fail, so callers that allow a sign, like TIMEADJUST, strip it first.
    ''' </summary>
    Public Function CheckDigits(ByVal inString As String) As String

        Dim i As Integer
        If inString = "" Then Return "Value cannot be blank."
        ' The first non-digit ends the scan, so "12a" fails at its third character.
        For i = 1 To Len(inString)
            If InStr("0123456789", Mid(inString, i, 1)) = 0 Then
                Return "Value must be digits 0-9."
            End If
        Next
        Return ""

    End Function

#End Region

#Region "Data Edit Subs"

    ''' <summary>
    ''' Rejects only a blank server name; *LOCAL and every other value are accepted.
    ''' </summary>
    Private Function EditSMTPSvr(ByVal inName As String) As String

        If inName = "" Then
            Return "SMTP Server name cannot be blank"
        Else
            If inName = "*LOCAL" Then
                Return ""
            Else
                Return ""
            End If
        End If

    End Function

    ''' <summary>
    ''' Accepts only digit strings whose value is at most 65535; "0" passes here, although
    ''' EditSMTPRecFields later requires at least 1.
    ''' </summary>
    Private Function EditSMTPPort(ByVal inVal As String) As String

        'Make sure the number specified is all digits.
        Dim rtnErr As String

        ' The digit check runs first, so the CDbl conversion below never sees a sign or letters.
        rtnErr = CheckDigits(inVal)
        If rtnErr <> "" Then
            Return rtnErr
        End If

        'Make sure number is from 0-65535.
        If CDbl(inVal) > 65535 Then
            Return "Value must be in the range 0-65535"
        End If

        'All Okay
        Return ""

    End Function

    ''' <summary>
    ''' Every value passes, including blank and *LOCAL; the source domain is resolved at send time.
    ''' </summary>
    Private Function EditSMTPSrcDomainName(ByVal inVal As String) As String

        If inVal = "" Then
            'Will set in Number later.
            Return ""
        Else
            If UCase(inVal) = "*LOCAL" Then
                Return ""

            Else
                Return ""

            End If

        End If

    End Function

    ''' <summary>
    ''' Only a blank name is rejected; whether the file exists is checked at send time by
    ''' TestAtchFile.
    ''' </summary>
    Private Function EditAtchFileName(ByVal inVal As String) As String

        'If file name is NTBACKUPLOG, just approve it - it is fixed up by the
        'SMTP send.  If any other file is specified, do the standard checking.
        If inVal = "" Then
            Return "Attachment file name cannot be blank."
        Else
            Select Case UCase(inVal)
                Case "*NTBACKUPLOG"

                    Return ""

                Case Else

                    Return ""

            End Select
        End If

    End Function

    ''' <summary>
    ''' Checks an address character by character: no spaces, none of , ; : &lt; &gt; " ( ) [ ], no
    ''' control characters, and exactly one "@" that is neither first nor last. A failure returns a
    ''' message; a pass falls off the end and returns Nothing, which every caller's = "" test
    ''' accepts. It also clears EMsg and iRC.
    ''' </summary>
    Public Function EditEmailAddr(ByVal Addr As String) As String

        'Make sure the specified address is valid
        Dim i As Integer
        Dim atcnt As Integer

        'Initialize the return code and logic
        EMsg = ""
        iRC = 0

        'Verify address is specified
        If Addr = "" Then
            ' A blank address fails before the character loop.
            Return "Address cannot be blank"
        End If

        'Verify address does not contain spaces
        For i = 1 To Len(Addr)
            If Mid(Addr, i, 1) = " " Then
                Return "Address cannot have embedded spaces."
            End If
            'Verify the address does not contain character as it will be 
            'used in a filename.
            If InStr(",;:<>""()[]", Mid(Addr, i, 1)) <> 0 Then
                ' These characters also separate or quote addresses in mail headers, so an address
                ' containing them is rejected outright.
                Return "Address cannot have invalid characters."
            End If
            ' Characters ordered below a space, such as tab or CR, fail with the format message.
            If Mid(Addr, i, 1) < " " Then
                Return "Address must be in the format xxx@yyy"
            End If
            ' "a@b" passes, "@b" fails at i = 1, "a@" fails at the last position, and "a@b@c" gets
            ' past the loop with two "@" and fails on the count.
            If Mid(Addr, i, 1) = "@" Then
                If i = 1 Or i = Len(Addr) Then
                    Return "Address must be in the format xxx@yyy"
                End If
                atcnt += 1
            End If
        Next

        'Verify the format of address
        If atcnt <> 1 Then
            ' Zero "@" characters also end here, so "ab" is rejected.
            Return "Address must be in the format xxx@yyy"
        End If

    End Function

    ''' <summary>
    ''' Gives a 14-character stamp: a four-digit year followed by two-digit month, day, hour, minute
    ''' and second; ChkRegP takes Mid(..., 3, 6) of it to get a two-digit year, month and day.
    ''' </summary>
    Public Function BldDate(ByVal inDate As Date) As String

        'Building Date in the format YYYYMMDDHHNNSS
        Return CStr(inDate.Year) + _
               ZeroFill(inDate.Month, 2) + _
               ZeroFill(inDate.Day, 2) + _
               ZeroFill(inDate.Hour, 2) + _
               ZeroFill(inDate.Minute, 2) + _
               ZeroFill(inDate.Second, 2)

    End Function

    ''' <summary>
    ''' The same fields as BldDate, separated as YYYY/MM/DD HH:NN:SS, for display.
    ''' </summary>
    Public Function BldDateLine(ByVal inDate As Date) As String

        'Function used to build displayable date in the format YYYY/MM/DD HH:NN:SS
        Return CStr(inDate.Year) + "/" + _
               ZeroFill(inDate.Month, 2) + "/" + _
               ZeroFill(inDate.Day, 2) + " " + _
               ZeroFill(inDate.Hour, 2) + ":" + _
               ZeroFill(inDate.Minute, 2) + ":" + _
               ZeroFill(inDate.Second, 2)

    End Function

    ''' <summary>
    ''' Frames inLen bytes as "FF" plus a five-digit length, the data, and four CRC bytes when
    ''' CRCChk is set. The length written counts the CRC bytes, so 100 data bytes with CRC give the
    ''' header "FF00104" and outLen 111; outBuff must hold 7 + inLen + 4 bytes.
    ''' </summary>
    Public Sub BuildPacket(ByRef inBuff As Byte(), ByRef outBuff As Byte(), ByVal inLen As _
    Integer, ByRef outLen As Integer, ByVal inLvl As String, _
    ByVal CRCChk As Boolean, ByVal DebugMode As Boolean)

        'Replace PktLen field in write buffer.
        'Note the PktLen written does not include the CRC, the actual amount sent
        'will be PktLen + 4 if the CRC is included. Also the actual data sent will
        'be PktLen + 7.
        Dim WorkCRC(3) As Byte
        Dim PktLen As Integer
        Dim StartChars(6) As Byte
        Dim CCRC As Integer

        'Find the total length of the data including the Packet length
        'and the CRC (if added).
        PktLen = inLen
        ' CRC32 is handed WorkCRC over the first inLen bytes, and those four bytes are appended
        ' after the data below.
        If CRCChk Then
            CCRC = CRC32(inBuff, 0, inLen, WorkCRC)
            PktLen = PktLen + 4
        End If

        'Move the PktLen into the packet.
        StartChars = System.Text.Encoding.ASCII.GetBytes("FF" & _
                                              ZeroFill(CDec(PktLen), 5))

        'Write all the data out. The data written will be the length of the data
        'plus the packet (7) plus the CRC (if added).
        outLen = 0
        ' The seven header bytes go first, then the data, then the CRC; outLen counts each piece
        ' as it is copied, so it ends up as the number of bytes to send.
        MoveArea(outBuff, 0, StartChars, 0, StartChars.Length)
        outLen += StartChars.Length
        MoveArea(outBuff, outLen, inBuff, 0, inLen)
        outLen = outLen + inLen
        If CRCChk Then
            MoveArea(outBuff, outLen, WorkCRC, 0, WorkCRC.Length)
            outLen += WorkCRC.Length
        End If

    End Sub

    ''' <summary>
    ''' Reads one packet framed by BuildPacket. The seven-byte header is checked for "FF" and five
    ''' digits, then exactly that many bytes are read into the start of outBuff, over the header.
    ''' Return codes are 0 for success and -1 to -9 for failures, with details in EMsg. A CRC
    ''' mismatch is reported only through CRCErr = "Y", with 0 still returned, so callers must test
    ''' CRCErr.
    ''' </summary>
    Public Function GetPacket(ByRef inClient As TcpClient, ByRef inStream As NetworkStream, _
    ByVal inModName As String, ByRef inLvl As String, ByVal PktCRCChk As String, _
    ByRef outBuff As Byte(), ByRef outString As String, ByRef outLen As Integer, _
    ByRef CRCErr As String, ByRef cCRC As Byte(), ByRef dCRC As Byte()) As Integer

        'Read the packet
        Dim PktCRC As Integer
        Dim i As Integer
        Dim MinLen As Integer
        Dim ReadLen As Integer
        Dim rtnLen As Integer
        Dim RtnCode As String
        Dim wkString As String
        iRC = 0
        EMsg = ""
        outString = ""

        ' A read that waits 30 seconds for data throws and returns -1 with the troubleshooting
        ' notes.
        inClient.ReceiveTimeout = 30000

        'Initial Read for Type and Length
        Try
            ' The header read may return fewer than seven bytes if the bytes arrive in separate
            ' pieces; that case is rejected below with -3 and is not retried.
            ReadLen = inStream.Read(outBuff, 0, 7)
        Catch ex As Exception
            EMsg = "GetPacket ReadFmt Error:" & ex.Message & " " & AddReadErrNotes()
            Return -1
        End Try
        If ReadLen = 0 Then
            EMsg = "GetPacket ReadFmt, no data received."
            Return -2
        End If
        outString = System.Text.Encoding.ASCII.GetString(outBuff)

        ' After this check only the first seven characters of outString are examined; the rest of
        ' the buffer is left over from earlier use.
        If ReadLen < 7 Then
            EMsg = "GetPacket ReadFmt, data < 7. (" & ReadLen & "):" & wkString
            Return -3
        End If
        If Mid(outString, 1, 2) <> "FF" Then
            EMsg = "GetPacket Read, format not FFnnnnn. (" & ReadLen & "):" & wkString
            Return -4
        End If
        ' "FF" followed by any non-digit, such as "FF12a45", returns -5.
        RtnCode = CheckDigits(Mid(outString, 3, 5))
        If RtnCode <> "" Then
            EMsg = "GetPacket Read, format not FFnnnnn. (" & ReadLen & "):" & wkString
            Return -5
        End If
        ' The length is the five digits after FF; a length larger than outBuff is rejected with
        ' the same -5 code, so the read loop cannot overrun the buffer.
        outLen = Val(Mid(outString, 3, 5))
        If outLen > outBuff.Length Then
            EMsg = "GetPacket Read, format len (" & outLen & ") exceeds buffer len (" & outBuff.Length & ")."
            Return -5
        End If

        ReadLen = 0
        rtnLen = outLen
        ' Read may return fewer bytes than asked, so the loop keeps reading into the next free
        ' offset until outLen bytes have arrived or the peer closes (a 0 return).
        Do While rtnLen > 0
            Try
                i = inStream.Read(outBuff, ReadLen, rtnLen)
            Catch ex As Exception
                EMsg = "GetPacket Read Error:" & ex.Message
                iRC = -6
                Return iRC
            End Try
            If i = 0 Then Exit Do
            ReadLen = ReadLen + i
            rtnLen = rtnLen - i
        Loop
        If ReadLen = 0 Then
            EMsg = "GetPacket Read, no data received."
            iRC = -7
            Return iRC
        End If

        'Adjust outstring to fit the data read (if data read > data expected)
        outString = System.Text.Encoding.ASCII.GetString(outBuff)
        ' outString is cut to the bytes actually read, so leftover buffer content past ReadLen is
        ' dropped.
        If ReadLen > 0 Then
            outString = Mid(outString, 1, ReadLen)
        Else
            outString = ""
        End If

        ' With a CRC the packet needs at least one data byte plus the four CRC bytes, hence 5;
        ' without one, a single byte is enough.
        If PktCRCChk = "Y" Then
            MinLen = 5
        Else
            MinLen = 1
        End If

        If ReadLen < MinLen Then
            EMsg = "GetPacket Read, data < 7. (" & ReadLen & "):" & wkString
            iRC = -8
            Return iRC
        End If

        CRCErr = "N"
        If PktCRCChk = "Y" Then
            ' The CRC is computed over all but the last four bytes into cCRC, the received CRC is
            ' copied into dCRC, and CompArea compares them; only CompArea's result decides CRCErr,
            ' the earlier values of PktCRC are overwritten.
            PktCRC = CRC32(outBuff, 0, outLen - 4, cCRC)
            PktCRC = MoveArea(dCRC, 0, outBuff, outLen - 4, 4)
            PktCRC = CompArea(cCRC, 0, dCRC, 0, 4)
            If PktCRC <> 0 Then
                CRCErr = "Y"
            End If
        End If

        ' A short packet (the peer closed early) gets past the CRC step and is rejected here with
        ' -9, naming both lengths.
        If outLen <> ReadLen Then
            EMsg = "GetPacket Read, format len (" & outLen & ") not = read data len (" & ReadLen & "):" & outString
            iRC = -9
            Return iRC
        End If
        If PktCRCChk = "Y" Then
            ' The four CRC characters are removed from outString, leaving only the data; outLen
            ' still includes them.
            If Len(outString) > 4 Then outString = Mid(outString, 1, Len(outString) - 4)
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Returns fixed troubleshooting text that callers append to connection errors.
    ''' </summary>
    Public Function AddConnectErrNotes()
        Dim outMsg As String

        outMsg = "Verify the specified host name/address, and port are correct. " & _
        "Verify the QUAVABEX Server is started on the receiving system and does not have " & _
        "a problem. Make sure no routers, servers, or firewalls are blocking the " & _
        "specified port. "
        Return outMsg
    End Function

    ''' <summary>
    ''' Adds the connect notes after a read-error note, because a failed connect can surface only
    ''' when the first read fails.
    ''' </summary>
    Public Function AddReadErrNotes()
        Dim outMsg As String

        outMsg = "Note: This error can be caused by a failed Connect operation. Some " & _
        "Windows versions do not return an error if a connect operation fails. " & _
          AddConnectErrNotes()
        Return outMsg
    End Function

#End Region

#Region "Event Logging Subroutines"


    'Since this function is not listed as a COM function, we 
    'can use ProcessError codes.
    Private Sub ProcessError(ByVal inMsg As String)
        ' ProcessError, ProcessWarning and ProcessInfo differ only in the entry type; each
        ' prefixes the machine-name header from ProcessHdr.
        ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Error)
    End Sub

    Private Sub ProcessWarning(ByVal inMsg As String)
        ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Warning)
    End Sub

    Private Sub ProcessInfo(ByVal inMsg As String)
        ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Information)
    End Sub

    ''' <summary>
    ''' Returns "Machine Name: &lt;name&gt;" plus CR LF.
    ''' </summary>
    Private Function ProcessHdr() As String

        Dim outMsg As String
        ' outMsg starts as Nothing, and += treats it as "", so the result is just this one line.
        outMsg += "Machine Name: " & System.Environment.MachineName & vbCrLf

        Return outMsg

    End Function

    ''' <summary>
    ''' Writes the message to conErr, then to the event log under evLogSource with a "Function:"
    ''' line in front; an event-log failure is only reported on conErr, never thrown, so logging
    ''' cannot break the caller.
    ''' </summary>
    Public Sub ProcessMsg(ByVal inMsg As String, ByVal inType As EventLogEntryType)

        Dim msLim As Long = 16384
        ' The console copy is written before the event-log attempt, so the text survives even when
        ' the event log rejects it.
        conErr.WriteLine(inMsg)

        Dim EventErr As New EventLog
        ' Setting evLogFunction here also changes the field for later calls, so once blank it
        ' stays "**Not Set**" until a caller sets it.
        If evLogFunction = "" Then evLogFunction = "**Not Set**"
        Dim logMsg As String = "Function: " & evLogFunction & vbCrLf & inMsg

        EventErr.Source = evLogSource

        Try
            ' Messages over 16384 characters are cut to their first 16384, so a 20000-character
            ' SMTP transcript loses its last 3616 characters in the event log, while conErr still
            ' gets the whole text.
            If logMsg.Length > msLim Then
                EventErr.WriteEntry(Mid(logMsg, 1, msLim), inType)
            Else
                EventErr.WriteEntry(logMsg, inType)
            End If
        Catch e As Exception
            ' Any exception from WriteEntry, such as a source that cannot be registered, ends up
            ' here.
            conErr.WriteLine("Error writing to Event Log:" & e.Message)
        End Try

    End Sub

#End Region

#Region "Functions to support QUAVABEX Utilities (added 5/3/04"

    ''' <summary>
    ''' Builds one SignalRecl-byte record, copies each field as ASCII into its fixed slot, cutting
    ''' it to the slot width, places CR LF in the last two bytes, writes the record at byte offset
    ''' inRBA and advances inRBA by SignalRecl. An I/O failure returns the exception text and leaves
    ''' inRBA unchanged; success falls off the end and returns Nothing, which compares equal to "".
    ''' </summary>
    Public Function WriteSignalRec(ByRef infs As FileStream, _
    ByVal inAD As String, ByVal inDLName As String, _
    ByVal inITName As String, _
    ByVal inSysName As String, ByVal inUserName As String, _
    ByVal inFunctionName As String, ByVal inStepName As String, _
    ByVal inTimeStamp As String, ByRef inRBA As Long) As String

        Dim begSig As Byte()
        Dim tmpBytes As Byte()
        Dim AreaLen As Integer

        '***************************************************************
        '*    Area Definitions         Start    Length
        '*
        '*      QUAVABEX extract line        000       001
        '*      Folder Name Title       001       030
        '*      Item Name Title         031       030
        '*      System Name             061       030
        '*      User Name               091       030
        '*      Function Name           121       030
        '*      Step Name               151       030
        '*      Timestamp               181       030
        '*      newline                 298       002
        '*      
        '******************************************************************
        begSig = New Byte(SignalRecl - 1) {}
        ' InitArea is given the record and a space before any field is moved in, so bytes not
        ' covered by a field, including 211 to 297, stay as InitArea leaves them.
        BatWatchFunctions.InitArea(begSig, SignalRecl, " ")

        'QUAVABEX extract Line indicator.
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inAD)
        ' Each field is cut to its slot, so a 40-character folder name keeps its first 30 bytes;
        ' characters outside ASCII become "?" through the ASCII encoder.
        AreaLen = tmpBytes.Length
        If AreaLen > 1 Then AreaLen = 1
        BatWatchFunctions.MoveArea(begSig, 0, tmpBytes, 0, AreaLen)


        'Folder Name Title
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inDLName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 1, tmpBytes, 0, AreaLen)

        'Item Name
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inITName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 31, tmpBytes, 0, AreaLen)

        'System Name
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inSysName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 61, tmpBytes, 0, AreaLen)

        'User Name
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inUserName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 91, tmpBytes, 0, AreaLen)

        'Function Name
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inFunctionName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 121, tmpBytes, 0, AreaLen)

        'Step Name
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inStepName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 151, tmpBytes, 0, AreaLen)

        'TimeStamp
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inTimeStamp)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 181, tmpBytes, 0, AreaLen)

        'newline at the end of the record.
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(ControlChars.CrLf)
        AreaLen = tmpBytes.Length
        If AreaLen > 2 Then AreaLen = 2
        ' The line break is always placed at the last two bytes of the record, whatever the field
        ' contents.
        BatWatchFunctions.MoveArea(begSig, SignalRecl - 2, tmpBytes, 0, AreaLen)

        'write out the record
        Try
            ' Seeking to inRBA before each write lets a caller rewrite an existing record in place
            ' as well as append one.
            infs.Seek(inRBA, SeekOrigin.Begin)
            infs.Write(begSig, 0, SignalRecl)
        Catch e As Exception
            Return e.Message
        End Try

        ' Advancing by the full record length keeps inRBA on a record boundary for the next call.
        inRBA += SignalRecl

    End Function

    ''' <summary>
    ''' Same pattern as WriteSignalRec with RelayRecl-byte records; the numeric fields are written
    ''' as left-aligned text, so NumSend 12 gives "12" followed by padding, and values with more
    ''' than five digits are cut, so 123456 is written as "12345".
    ''' </summary>
    Public Function WriteRelayRec(ByRef infs As FileStream, _
    ByVal inAD As String, ByVal inNumSend As Integer, _
    ByVal inTotSend As Integer, ByVal inLastTS As String, _
    ByVal inNextTS As String, ByVal inHostName As String, _
    ByVal inHostPort As Integer, _
    ByVal inSendMsg As String, ByRef inRBA As Long) As String

        Dim tmpBytes As Byte()
        Dim AreaLen As Integer
        '*************************************************************
        '* Area Definitions        Start    Length
        '*
        '*      QUAVABEX relay line      000       001
        '*      NumSend             001       005
        '*      TotSend             006       005
        '*      LastTS              011       030
        '*      NextTS              041       030
        '*      Hostname/ipadr      071       030
        '*      Port Number         101       010
        '*      SendMsg/ErrCode     111       256
        '*      newline             398       002
        '***************************************************************
        Dim begSig As Byte() = New Byte(RelayRecl - 1) {}

        'Initialize the output data area.
        BatWatchFunctions.InitArea(begSig, RelayRecl, " ")

        'QUAVABEX extract Line indicator.
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inAD)
        AreaLen = tmpBytes.Length
        If AreaLen > 1 Then AreaLen = 1
        BatWatchFunctions.MoveArea(begSig, 0, tmpBytes, 0, AreaLen)


        'NumSend
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(CStr(inNumSend))
        ' CStr of a negative number keeps its minus sign, which uses one of the five positions.
        AreaLen = tmpBytes.Length
        If AreaLen > 5 Then AreaLen = 5
        BatWatchFunctions.MoveArea(begSig, 1, tmpBytes, 0, AreaLen)

        'TotSend
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(CStr(inTotSend))
        AreaLen = tmpBytes.Length
        If AreaLen > 5 Then AreaLen = 5
        BatWatchFunctions.MoveArea(begSig, 6, tmpBytes, 0, AreaLen)

        'LastTS
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inLastTS)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 11, tmpBytes, 0, AreaLen)

        'NextTS
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inNextTS)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 41, tmpBytes, 0, AreaLen)

        'Hostname/ipadr
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inHostName)
        AreaLen = tmpBytes.Length
        If AreaLen > 30 Then AreaLen = 30
        BatWatchFunctions.MoveArea(begSig, 71, tmpBytes, 0, AreaLen)

        'Port
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(CStr(inHostPort))
        AreaLen = tmpBytes.Length
        If AreaLen > 10 Then AreaLen = 10
        BatWatchFunctions.MoveArea(begSig, 101, tmpBytes, 0, AreaLen)

        'Sendmsg/ErrCode
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(inSendMsg)
        AreaLen = tmpBytes.Length
        If AreaLen > 256 Then AreaLen = 256
        ' The message slot is 256 bytes wide; longer text keeps only its first 256 bytes.
        BatWatchFunctions.MoveArea(begSig, 111, tmpBytes, 0, AreaLen)

        'newline at the end of the record.
        tmpBytes = System.Text.Encoding.ASCII.GetBytes(vbCrLf)
        AreaLen = tmpBytes.Length
        If AreaLen > 2 Then AreaLen = 2
        BatWatchFunctions.MoveArea(begSig, RelayRecl - 2, tmpBytes, 0, AreaLen)

        Try
            'write out the record
            infs.Seek(inRBA, SeekOrigin.Begin)
            infs.Write(begSig, 0, RelayRecl)
        Catch e As Exception
            Return e.Message
        End Try
        ' inRBA moves only after a successful write; on failure it still points at the failed
        ' record.
        inRBA += RelayRecl

    End Function

    ''' <summary>
    ''' Trims the value and cuts it at the first ".", so "Night.Backup.txt" becomes "Night"; a blank
    ''' value gives "" and a value with no dot is returned trimmed.
    ''' </summary>
    Public Function RemoveSuffix(ByVal inVal As String) As String

        Dim i As Integer
        Dim outval As String

        outval = Trim(inVal)

        If outval = "" Then Return ""

        ' The first dot is used, not the last, so everything after it is dropped, including dots
        ' that belong to the name.
        i = InStr(outval, ".")
        If i = 0 Then Return outval

        Return Mid(outval, 1, i - 1)

    End Function

    ''' <summary>
    ''' These edit routines accept every value; they return "" unconditionally.
    ''' </summary>
    Private Function EditAdptAddr(ByVal inVal As String) As String

        Return ""

    End Function

    Private Function EditBatSvrName(ByVal inVal As String) As String

        Return ""

    End Function

    Private Function EditBatSvrPort(ByVal inVal As String) As String

        Return ""

    End Function

    Private Function EditSMTPServer(ByVal inVal As String) As String

        Return ""

    End Function

#End Region

#Region "Functions Moved from BDSUTILITY.dll"

    ''' <summary>
    ''' Loads a deadline file into a DeadLineRec. Lines are parsed like GetActionID's, then the
    ''' schedule type's own checks run, required fields are confirmed, and the matching action file
    ''' is loaded through GetActionID from the ActionIDs folder beside the Deadlines folder.
    ''' Failures set EMsg only and still return the record, so callers must test EMsg.
    ''' </summary>
    Public Function GetDeadlineSettings(ByVal inFileName As String) As DeadLineRec
        'This Function reads the Deadline Definition file (named by inFilename) into memory
        'and decodes the Deadline information.

        'Set the return code to 0.
        Dim bMsg As String
        Dim bAttr As String
        Dim bVal As String
        Dim bTmp As String
        Dim outActRec As New DeadLineRec
        Dim i As Integer
        iRC = 0
        EMsg = ""
        'read in the action file information.
        Dim sTmp As System.IO.StreamReader
        Try
            sTmp = New StreamReader(inFileName)
        Catch err As Exception
            EMsg = "StreamReader Error accessing Deadline File " & inFileName & " :" & err.Message
            Return outActRec
        End Try
        ' DLName is the full path as given; DLNameShort below is the last path part with
        ' everything from its first dot removed, so "C:\Data\Deadlines\Nightly.txt" gives
        ' "Nightly".
        outActRec.DLName = inFileName

        'Set up a delimiter to split the string on.
        Dim ss As String() = Nothing
        Dim cs As Char() = {CChar("\")}
        'Split this ss now.
        ss = outActRec.DLName.Split(cs)

        'The last element is the file name.
        bMsg = ss(UBound(ss))
        outActRec.DLNameShort = RemoveSuffix(bMsg)
        outActRec.DLNumItems = 0

        'Read all the information
        Dim lineNum As Integer = 0
        Dim lPos As Integer
        Dim lTmp As String
        Dim lLine As String
        ' Errors are collected in lTmp, which starts as Nothing; Nothing <> "" is False in VB, so
        ' the error checks only fire once a message has been assigned.
        Do While sTmp.Peek() > -1
            lineNum += 1
            lLine = ""
            Try
                lLine = sTmp.ReadLine()
            Catch ex As Exception
                lTmp = "Read error: " & ex.Message
                Exit Do
            End Try
            If lLine = "" Then Continue Do
            If Mid(lLine, 1, 1) = "*" Then Continue Do
            'Find attribute character position
            lPos = InStr(lLine, "=")
            'Make sure there is an attribute
            If lPos < 2 Then
                lTmp = "Line must be in the format Attribute=Value"
                Exit Do
            Else
                bAttr = Trim(Mid(lLine, 1, lPos - 1))
                'Make sure there is a value
                If lPos = Len(lLine) Then
                    bVal = ""
                Else
                    bVal = Trim(Mid(lLine, lPos + 1))
                End If
                If bVal = "" Then
                    lTmp = "Line must be in the format Attribute=Value"
                    Exit Do
                End If
            End If
            'Make sure the input is valid, if so add it to the table.
            Select Case UCase(bAttr)
                ' The three values are accepted in any case and stored as typed; the later Select
                ' uses UCase, so "weekly" and "WEEKLY" behave the same.
                Case "SCHEDULETYPE"
                    Select Case UCase(bVal)
                        Case "DAILY"
                        Case "WEEKLY"
                        Case "MONTHLY"
                        Case Else
                            lTmp = "Type must be Daily, Weekly, or Monthly"
                    End Select
                    ' The empty Case branches leave lTmp untouched, so only the Case Else message
                    ' triggers the exit.
                    If lTmp <> "" Then Exit Do
                    outActRec.DLSchType = bVal

                Case "SCHEDULEVALUE"
                    ' The value is stored raw here; EditWeekly or EditMonthly splits and checks it
                    ' after the whole file is read.
                    outActRec.DLSchValue = bVal

                Case "SCHEDULETIME"
                    'Check to see if this the checked time format.
                    Dim tSchedTime As Date
                    Try
                        ' CDate accepts any date or time text the current culture can parse, so
                        ' both "9:00 AM" and "21:00" pass this step.
                        tSchedTime = CDate(bVal)
                    Catch timeExp As Exception
                        lTmp = "Time must be in a valid format (i.e 9:00 AM)."
                        Exit Do
                    End Try
                    'Confirm the time doesn't pass a date.
                    Dim rejectTestDate As Date = tSchedTime.Date
                    ' A time-only value parses with the date part at its minimum, which equals
                    ' Nothing for a Date, so "9:00 AM" passes; a value with a real date part sets
                    ' the error, and the check after the Select leaves the loop.
                    tSchedTime = CDate(rejectTestDate.ToShortDateString)
                    If tSchedTime <> Nothing Then
                        lTmp = "Specified time must not include a date."
                    End If

                    outActRec.DLSchTime = bVal

                Case "TIMEADJUST"
                    ' Accepts a sign followed by up to two digits with a value of 23 or less: "+5"
                    ' and "-23" pass, while "5" has no sign and "+24" is out of range.
                    bMsg = "Value must be in the format +nn or -nn, n=0-23."
                    If Len(bVal) < 1 Or Len(bVal) > 3 Then
                        lTmp = bMsg
                        Exit Do
                    End If
                    If InStr("-+", Mid(bVal, 1, 1)) = 0 Then
                        lTmp = bMsg
                        Exit Do
                    End If
                    ' bTmp is the part after the sign; a lone "+" leaves it blank, which
                    ' CheckDigits rejects, and the message is replaced by the format hint.
                    bTmp = Mid(bVal, 2)
                    lTmp = CheckDigits(bTmp)
                    If lTmp <> "" Then
                        lTmp = bMsg
                        Exit Do
                    End If
                    ' Val is safe here because the digit check has already passed; the limit keeps
                    ' the adjustment within one day.
                    If Val(bTmp) > 23 Then
                        lTmp = bMsg
                        Exit Do
                    End If
                    outActRec.DLTimeAdj = bVal

                Case "ACTIONFILENAME"
                    If bVal = "" Then
                        lTmp = "Value cannot be blank."
                        Exit Do
                    End If
                    outActRec.DLActFileName = bVal

                Case "RECENCYTYPE"
                    Select Case UCase(bVal)
                        Case "SECOND"
                        Case "MINUTE"
                        Case "HOUR"
                        Case "DAY"
                        Case Else
                            lTmp = "Recency type must be one of the following: Second, Minute, Hour, Day"
                    End Select
                    If lTmp <> "" Then Exit Do
                    outActRec.DLRecencyType = bVal

                Case "RECENCYVALUE"
                    bMsg = "Recency value must be numeric digits."
                    lTmp = CheckDigits(bVal)
                    If lTmp <> "" Then
                        lTmp = bMsg
                        Exit Do
                    End If
                    ' The digit check has already passed, so CDbl cannot fail; "0" or "00" is
                    ' rejected by this test.
                    If CDbl(bVal) < 1 Then
                        lTmp = "Recency Value must be > zero."
                        Exit Do
                    End If
                    outActRec.DLRecencyVal = bVal

                Case "ITEMNAME"
                    If bVal = "" Then
                        lTmp = "Value cannot be blank."
                        Exit Do
                    End If
                    ' DLMaxItems is the capacity of the DLItemName table; the check runs before
                    ' the increment, so at most DLMaxItems names are stored.
                    If outActRec.DLNumItems = outActRec.DLMaxItems Then
                        lTmp = "Maximum number if Deadline Items " & outActRec.DLMaxItems & " has been reached."
                        Exit Do
                    End If
                    'Confirm the item name has not been used yet.
                    For i = 1 To outActRec.DLNumItems
                        ' Names are compared case-insensitively; Exit Do inside this For leaves
                        ' the outer Do read loop, with lTmp already set.
                        If UCase(outActRec.DLItemName(i)) = UCase(bVal) Then
                            lTmp = "Item " & bVal & " specified more than once."
                            Exit Do
                        End If
                    Next
                    'If we got here, we haven't reached the Max.
                    outActRec.DLNumItems += 1
                    outActRec.DLItemName(outActRec.DLNumItems) = bVal
                    outActRec.DLItemProc(outActRec.DLNumItems) = False

                Case Else
                    lTmp = "Invalid Parameter: " & bAttr

            End Select

            'Exit on error
            If lTmp <> "" Then
                Exit Do
            End If
        Loop

        sTmp.Close()

        ' Parse errors take priority over the completeness checks below and carry the file name
        ' and line number.
        If lTmp <> "" Then
            EMsg = BldLineErr(inFileName, lineNum, lTmp)
            Return outActRec
        End If

        'Verify necessary entries exist.
        Select Case UCase(outActRec.DLSchType)
            Case "DAILY"
                ' Daily schedules need no ScheduleValue; weekly and monthly ones are split and
                ' range-checked by EditDoP.
                lTmp = EditDaily(outActRec)
                If lTmp <> "" Then
                    EMsg = lTmp
                    Return outActRec
                End If
            Case "WEEKLY"
                lTmp = EditWeekly(outActRec)
                If lTmp <> "" Then
                    EMsg = lTmp
                    Return outActRec
                End If
            Case "MONTHLY"
                lTmp = EditMonthly(outActRec)
                If lTmp <> "" Then
                    EMsg = lTmp
                    Return outActRec
                End If

            Case Else
                EMsg = "ScheduleType not specified."
                Return outActRec
        End Select

        ' These checks run only after the file parsed cleanly, so a missing setting is reported
        ' without a line number.
        If outActRec.DLSchTime = "" Then
            EMsg = "ScheduleTime must be specified."
            Return outActRec
        End If

        If outActRec.DLActFileName = "" Then
            EMsg = "ActionFileName must be specified."
            Return outActRec
        End If

        'Load up the Actions - first with commands that are required for all 
        'functions & subs.
        i = FindSubPos(inFileName, DLDir)
        ' FindSubPos finds "\Deadlines\" in the deadline path, so a file kept outside a Deadlines
        ' folder cannot locate its action file.
        If i = 0 Then
            EMsg = "Error retrieving Data SubPath Setting:DL Subdir not found."
            Return outActRec
        End If
        ' With "C:\Data\Deadlines\N.txt" the match is at position 8, so the root is "C:\Data" and
        ' the action file becomes "C:\Data\ActionIDs\<ActionFileName>.txt".
        lTmp = Mid(inFileName, 1, i - 1)
        bMsg = lTmp & "\" & ActionDir & "\" & outActRec.DLActFileName & ActionSuffix


        'Set up environment to read Action File.
        outActRec.DLActRec = GetActionID(bMsg)
        ' GetActionID reports problems through EMsg, so its error passes straight through to this
        ' method's caller.
        If EMsg <> "" Then
            Return outActRec
        End If

        'Load essential information
        If outActRec.DLActRec.EmailSMTPSvr = "" Then
            ' When neither the action file nor the SMTPServer default supplied a server, the
            ' setting is read again with blanks not allowed.
            lTmp = GetSet(outActRec.DLActRec.EmailSMTPSvr, regSMTPServer, False)
        End If

        'Load basic deadline information.
        If outActRec.DLRecencyType = "" Then
            ' The recency settings are checked only after the action file loads, so an action file
            ' error is reported ahead of a missing RecencyType or RecencyValue.
            EMsg = "RecencyType must be specified."
            Return outActRec
        End If

        If outActRec.DLRecencyVal = "" Then
            EMsg = "RecencyValue must be specified."
            Return outActRec
        End If

        Return outActRec

    End Function
    ''' <summary>
    ''' Returns the 1-based position of "\" &amp; inPat &amp; "\" in inDir, or 0 when absent. After
    ''' a match it keeps searching from the closing backslash, and the value returned is the
    ''' position found by the latest successful search within the string searched at that moment;
    ''' with a single occurrence that is its position in inDir. InStr compares case-sensitively
    ''' here, so "\deadlines\" does not match "\Deadlines\".
    ''' </summary>
    Private Function FindSubPos(ByVal inDir As String, ByVal inPat As String) As Integer

        Dim filter As String
        Dim filterlen As Integer
        Dim work As String
        Dim worklen As Integer
        Dim pos As Integer
        Dim foundall As Integer

        ' Wrapping the pattern in backslashes matches whole folder names only, so "\Deadlines2\"
        ' does not match.
        filter = "\" & inPat & "\"
        filterlen = Len(filter)
        work = inDir
        worklen = inDir.Length
        Do While worklen > 0
            worklen = work.Length
            If worklen < filterlen Then Return foundall
            pos = InStr(work, filter)
            If pos = 0 Then Return foundall
            foundall = pos
            pos = pos + filter.Length - 1
            ' The next search starts at the closing backslash of the match, so two adjacent
            ' occurrences that share a backslash are both found.
            work = Mid(work, pos)
        Loop
        Return foundall

    End Function

    ''' <summary>
    ''' Daily schedules accept any ScheduleValue, including none.
    ''' </summary>
    Private Function EditDaily(ByRef rDLRec As DeadLineRec) As String

        Return ""

    End Function

    Private Function EditWeekly(ByRef rDLRec As DeadLineRec) As String

        Dim outRC As String

        ' Weekly values must be day numbers 1 to 7, at most seven of them and with no repeats.
        outRC = EditDoP("W", rDLRec)
        If outRC <> "" Then Return outRC

        Return ""

    End Function
    Private Function EditMonthly(ByRef rDLRec As DeadLineRec) As String

        Dim outRC As String
        ' Monthly values must be day numbers 1 to 31, at most 31 of them and with no repeats.
        outRC = EditDoP("M", rDLRec)
        If outRC <> "" Then Return outRC

        Return ""

    End Function
    ''' <summary>
    ''' Splits DLSchValue on single spaces into DLDoP(1 to DLNumDoP), checking that each element is
    ''' all digits and in range for inType, then sorts the table and rejects repeats. For "W" with
    ''' "3 1 5" the table becomes 1, 3, 5; two spaces in a row produce an empty element, which fails
    ''' the digit check.
    ''' </summary>
    Private Function EditDoP(ByVal inType As String, ByRef rDLRec As DeadLineRec) As String

        Dim wrkDoP As String
        Dim pos As Integer
        Dim bVal As String
        Dim lTmp As String
        Dim i As Integer

        'Split the schedule values into the DoP entries
        wrkDoP = Trim(rDLRec.DLSchValue)
        ' The count is reset first, so a failed check still leaves DLNumDoP at the number of
        ' elements stored so far.
        rDLRec.DLNumDoP = 0
        Do
            If wrkDoP = "" Then Exit Do
            ' Only a single space separates elements; tabs or commas stay inside an element and
            ' fail the digit check.
            pos = InStr(wrkDoP, " ")
            If pos = 0 Then
                'Only one thing left
                bVal = wrkDoP
                wrkDoP = ""
            Else
                bVal = Mid(wrkDoP, 1, pos - 1)
                wrkDoP = Mid(wrkDoP, pos + 1)
            End If

            'Testing day of the week (number) is entered.
            lTmp = CheckDigits(bVal)
            If lTmp <> "" Then
                Return "ScheduleValue element at postion " & CStr(rDLRec.DLNumDoP + 1) _
                    & " must be numeric digits."
            End If
            ' The range test is the only difference between the weekly and monthly paths.
            If inType = "W" Then
                If CDbl(bVal) < 1 Or CDbl(bVal) > 7 Then
                    Return "ScheduleValue elements must be in the range 1-7."
                End If
            End If
            If inType = "M" Then
                If CDbl(bVal) < 1 Or CDbl(bVal) > 31 Then
                    Return "ScheduleValue elements must be in the range 1-31."
                End If
            End If
            ' At most 40 elements are stored, whatever the type, before the type-specific count
            ' limits below apply.
            If rDLRec.DLNumDoP = 40 Then
                Return "Too many ScheduleValue elements."
            End If

            'Add the entry.
            rDLRec.DLNumDoP += 1
            rDLRec.DLDoP(rDLRec.DLNumDoP) = bVal
        Loop

        If inType = "W" Then
            If rDLRec.DLNumDoP > 7 Then
                Return "Too many ScheduleValue elements (>7)."
            End If
        End If
        If inType = "M" Then
            If rDLRec.DLNumDoP > 31 Then
                Return "Too many ScheduleValue elements (>31)."
            End If
        End If

        'Check for valid day of the week.
        For i = 1 To rDLRec.DLNumDoP
            lTmp = CheckDigits(rDLRec.DLDoP(i))
            If lTmp <> "" Then
                Return "ScheduleValue element at postion " & CStr(i) _
                            & " must be numeric digits."
            End If
        Next

        'Sort the table
        System.Array.Sort(rDLRec.DLDoP, 1, rDLRec.DLNumDoP)

        'Check for duplicates
        For i = 2 To rDLRec.DLNumDoP
            ' After sorting, equal elements sit next to each other, so comparing each element with
            ' the one before finds every repeat.
            If rDLRec.DLDoP(i) = rDLRec.DLDoP(i - 1) Then
                Return "ScheduleValue element " & rDLRec.DLDoP(i) _
                    & " was specified more than once."
            End If
        Next i

        Return ""

    End Function


#End Region

#Region "Byte conversion functions"
    ''' <summary>
    ''' Turns each byte into two uppercase hex digits, so {10, 255} gives "0AFF"; an empty array
    ''' returns Nothing, since Work is never assigned.
    ''' </summary>
    Public Function ToHex(ByVal inByte As Byte()) As String

        Dim Work As String
        Dim TmpHex As String
        Dim ByteIdx As Integer
        For ByteIdx = 0 To inByte.Length - 1
            ' Hex gives a single digit for values below 16, so a "0" is added in front to keep
            ' exactly two characters per byte.
            TmpHex = Hex(inByte(ByteIdx))
            If TmpHex.Length = 1 Then
                TmpHex = "0" + TmpHex
            End If
            Work = Work + TmpHex
        Next

        Return Work

    End Function

    ''' <summary>
    ''' Reverses ToHex: each pair of uppercase hex digits becomes one byte, so "0AFF" gives {10,
    ''' 255}; lowercase letters or other characters get position -1 and make CByte throw, which is
    ''' why ChkExpDate checks the characters first.
    ''' </summary>
    Public Function FromHex(ByVal inStr As String) As Byte()

        Dim CharX As Integer
        Dim WorkByte As Byte()
        Dim M1pos As Integer
        Dim M2 As Integer
        Dim M2pos As Integer

        'Convert each pair of hex characters into a byte.
        ReDim WorkByte(Len(inStr) / 2 - 1)
        M1pos = 1
        For CharX = 1 To Len(inStr) / 2
            ' The high digit is its 0-based position in "0123456789ABCDEF", so "F" is 15.
            M2 = Strings.InStr("0123456789ABCDEF", Mid(inStr, M1pos, 1)) - 1
            M1pos += 1
            M2pos = Strings.InStr("0123456789ABCDEF", Mid(inStr, M1pos, 1)) - 1
            M1pos += 1
            ' For "FF": 15 * 16 + 15 = 255.
            WorkByte(CharX - 1) = CByte((M2 * 16) + M2pos)
        Next

        Return WorkByte

    End Function

#End Region

#Region "Key Verification Functions"

    ''' <summary>
    ''' Checks a 25-character key: its length, the per-character count limit, that characters 1 to
    ''' 20 come from OffsetChars in four groups of five, and that characters 21 to 24 are the check
    ''' characters of those groups. Success falls off the end and returns Nothing, which ChkRegP's =
    ''' "" test accepts.
    ''' </summary>
    Public Function CheckProductKey(ByVal inKey As String, ByVal ProdKeyCode As Integer) As String

        'Verify a 25 character license key.
        Dim RtnCode As String

        'The key must be 25 characters long.
        If Len(inKey) <> 25 Then
            ' Length is checked first, so the substring checks below can assume all 25 positions
            ' exist.
            Return "The Key must be 25 characters long."
        End If

        'Each character can only exist a certain number of times depending upon the key type.
        RtnCode = CheckCharCount(inKey)
        If RtnCode <> "" Then
            Return RtnCode
        End If

        'Verify the permanent part of field 1
        RtnCode = CheckPermField1(Mid(inKey, 1, 5), ProdKeyCode)
        If RtnCode <> "" Then
            Return RtnCode
        End If

        'Verify the permanent part of field 2
        RtnCode = CheckPermField1(Mid(inKey, 6, 5), ProdKeyCode)
        If RtnCode <> "" Then
            Return RtnCode
        End If

        'Verify the permanent part of field 3
        RtnCode = CheckPermField1(Mid(inKey, 11, 5), ProdKeyCode)
        If RtnCode <> "" Then
            Return RtnCode
        End If

        'Verify the permanent part of field 4
        RtnCode = CheckPermField1(Mid(inKey, 16, 5), ProdKeyCode)
        If RtnCode <> "" Then
            Return RtnCode
        End If

        'Check CRC of field 5 - Return Code
        RtnCode = CheckPermField5(inKey, ProdKeyCode)
        ' Character 25 is subject only to the length and count checks; the check characters cover
        ' positions 21 to 24.
        If RtnCode <> "" Then
            Return RtnCode
        End If

    End Function

    ''' <summary>
    ''' Counts occurrences of each character and fails once any count passes MaxChars. Every
    ''' position adds its own table entry while also raising the count of every earlier entry
    ''' holding the same character, so the first entry for a character carries its full count; the
    ''' sixth "A" in a key pushes that count to 6 and fails.
    ''' </summary>
    Private Function CheckCharCount(ByVal inVal As String) As String

        Dim OffTab(Len(OffsetChars)) As String
        Dim CntTab(Len(OffsetChars)) As Integer
        Dim i As Integer
        Dim ii As Integer
        Dim ix As Integer

        ' At most 25 entries are added, which fits the table sized from the 35 characters of
        ' OffsetChars.
        For ii = 1 To Len(inVal)
            For i = 1 To ix
                If OffTab(i) = Mid(inVal, ii, 1) Then
                    CntTab(i) += 1
                    If CntTab(i) > MaxChars Then
                        Return "Key is not valid."
                    End If
                End If
            Next i
            ' A new entry is appended even when the character was already seen; only the earliest
            ' entry's count reaches the limit.
            ix += 1
            OffTab(ix) = Mid(inVal, ii, 1)
            CntTab(ix) = 1
        Next

        Return ""

    End Function


    ''' <summary>
    ''' A group passes when it has exactly five characters, each found in OffsetChars; InStr
    ''' compares case-sensitively, so lowercase letters and the letter O fail.
    ''' </summary>
    Private Function CheckPermField1(ByVal inVal As String, ByVal ProdKeyCode As Integer) As String
        'Characters in the product key included in field 1 must be 5 characters long,
        'A-Z, 0-9.
        Dim TestChar As String
        Dim ix As Integer

        If Len(inVal) <> 5 Then
            Return "Field must be 5 characters"
        End If

        'Test all characters.
        For ix = 1 To 5
            TestChar = Mid(inVal, ix, 1)
            ' OffsetChars leaves out the letter O, so a key containing it is rejected here.
            If InStr(OffsetChars, TestChar) = 0 Then
                Return "Field must contain chars A-Z or 0-9."
            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' Pairs each five-character group with its check character: group 1 with character 21, group 2
    ''' with 22, group 3 with 23 and group 4 with 24; the first failure is returned.
    ''' </summary>
    Private Function CheckPermField5(ByVal inVal As String, ByVal ProdKeyCode As Integer) As String

        Dim RtnCode As String

        'Get the field set.
        RtnCode = ChkFld(Mid(inVal, 1, 5), ProdKeyCode, Mid(inVal, 21, 1))
        If RtnCode <> "" Then
            Return RtnCode
        End If
        RtnCode = ChkFld(Mid(inVal, 6, 5), ProdKeyCode, Mid(inVal, 22, 1))
        If RtnCode <> "" Then
            Return RtnCode
        End If
        RtnCode = ChkFld(Mid(inVal, 11, 5), ProdKeyCode, Mid(inVal, 23, 1))
        If RtnCode <> "" Then
            Return RtnCode
        End If
        RtnCode = ChkFld(Mid(inVal, 16, 5), ProdKeyCode, Mid(inVal, 24, 1))
        If RtnCode <> "" Then
            Return RtnCode
        End If

        Return ""

    End Function


    ''' <summary>
    ''' Sums the 1-based OffsetChars positions of the five characters, each multiplied by
    ''' ProdKeyCode, takes the total mod 35 (the length of OffsetChars), and requires the check
    ''' character's 0-based position to equal it. A check character not in OffsetChars gives -1,
    ''' which can never match.
    ''' </summary>
    Private Function ChkFld(ByVal inVal As String, ByVal ProdKeyCode As Integer, ByVal inChar As String) As String

        Dim i As Integer
        Dim j As Integer
        Dim tmp As Integer
        Dim tot As Integer

        For i = 1 To 5
            j = InStr(BatWatchFunctions.OffsetChars, Mid(inVal, i, 1))
            If j = 0 Then
                Return "Key is not valid."
            End If
            ' With ProdKeyCode 1, positions 1, 2, 3, 4 and 5 add up to 15, and 15 mod 35 leaves
            ' 15.
            tot = tot + (j * ProdKeyCode)
        Next i
        'Convert for the CheckChar (compare with CheckChar).
        tot = tot Mod Len(BatWatchFunctions.OffsetChars)
        tmp = InStr(BatWatchFunctions.OffsetChars, inChar)
        tmp -= 1
        If tot <> tmp Then
            Return "Key is not valid."
        End If

        Return ""

    End Function


#End Region

#Region "BDSKEYGEN Code"

    ''' <summary>
    ''' Encodes a six-character date (the caller passes two-digit year, month and day) as 12 hex
    ''' digits: TransDate reorders the characters, two spaces pad them to eight bytes, PWD04
    ''' combines them with the fixed eight bytes, and the first six result bytes are kept as hex.
    ''' </summary>
    Public Function CalcExpDate(ByVal inDate As String) As String

        'Temporary subroutine to encode/decode data. It gets quite
        'complicated. In essence, we are using a non-standard XOR method to encode/decode
        'the date data.
        Dim prod As Byte()
        Dim serial As Byte()
        Dim name As Byte()
        Dim tmpStr As String
        tmpStr = "12345678"
        serial = System.Text.Encoding.ASCII.GetBytes(tmpStr)
        ' Padding to eight bytes matches the eight-byte fixed array; PWD04 builds its result over
        ' the length of its first argument.
        name = System.Text.Encoding.ASCII.GetBytes(TransDate(inDate) & "  ")
        prod = PWD04(serial, name)
        ' Only the first six bytes (twelve hex digits) are kept; they are the ones that came from
        ' the date characters.
        Return Mid(ToHex(prod), 1, 12)

    End Function


    ''' <summary>
    ''' Reverses CalcExpDate and sets OutDate: any value that is not 12 hex characters, does not
    ''' decode to a valid date, or decodes to a date before today returns the same "expired"
    ''' message, so callers cannot tell a corrupt value from a genuinely expired one.
    ''' </summary>
    Public Function ChkExpDate(ByVal inTempPW As String, ByRef OutDate As Date) As String

        Dim serial As Byte()
        Dim name As Byte()
        Dim prod As Byte()
        Dim tmpStr As String
        Dim i As Integer
        Dim WorkStr As String

        'Temporary subroutine to encode/decode data. It gets quite
        'complicated. In essence, we are using a non-standard XOR method to encode/decode
        'the date data.
        tmpStr = "12345678"
        ' A length or character failure sets OutDate to Nothing, so WarnRegT never sees it.
        If Len(inTempPW) <> 12 Then
            OutDate = Nothing
            Return "The date has expired"
        End If
        For i = 1 To 12
            If InStr("1234567890ABCDEF", Mid(inTempPW, i, 1)) = 0 Then
                OutDate = Nothing
                Return "The date has expired"
            End If
        Next
        serial = System.Text.Encoding.ASCII.GetBytes(tmpStr)
        ' Two zero bytes are appended to restore the eight-byte length; their decoded values land
        ' in the last two characters, which TransDate ignores.
        name = FromHex(inTempPW & "0000")
        ' PWD04 reverses itself with the same fixed bytes: complementing the encoded byte and
        ' combining it again with the same fixed byte gives back the original, so this recovers
        ' the reordered date characters.
        prod = PWD04(serial, name)

        'Testing behavior - for date errors
        WorkStr = TransDate(Text.Encoding.ASCII.GetString(prod))
        Try
            ' TransDate undoes its own reordering, so WorkStr is year, month, day; the text is
            ' rebuilt as month/day/year and parsed with the current culture's rules.
            OutDate = CDate(Mid(WorkStr, 3, 2) & "/" & Mid(WorkStr, 5, 2) & "/" & Mid(WorkStr, 1, 2))
        Catch DateErr As Exception
            WorkStr = DateErr.Message
            OutDate = Nothing
            Return "The date has expired"
        End Try

        ' The date itself still counts as valid; it expires the day after.
        If OutDate < Today Then
            Return "The date has expired"
        End If

        Return ""

    End Function


    ''' <summary>
    ''' Complements every bit of the second argument, combines the result bit by bit with the first,
    ''' and writes the bytes back into the first argument's array, which is also returned. Both
    ''' callers pass two eight-byte arrays; a shorter second argument would run past its bits.
    ''' </summary>
    Private Function PWD04(ByVal prod() As Byte, ByVal serial() As Byte) As Byte()

        Dim WorkByte() As Byte
        Dim NotSerial As BitArray
        Dim Product As BitArray
        Dim i As Integer
        Dim j As Integer
        Dim pos As Integer

        ' The ReDim is replaced straight away: WorkByte is pointed at the caller's arrays below,
        ' so the result is written into the prod array itself.
        ReDim WorkByte(prod.Length - 1)

        'Serial number is extended with blanks
        WorkByte = serial
        NotSerial = New BitArray(WorkByte)

        'Name is space padded
        WorkByte = prod
        Product = New BitArray(WorkByte)

        'XOR serial & product
        NotSerial = NotSerial.Not  'Complement serial.
        NotSerial = NotSerial.Xor(Product) 'XOR the products

        ' BitArray numbers bit j of byte i as i * 8 + j, with bit 0 the lowest, so this loop
        ' rebuilds each byte by adding 2 ^ j for each set bit.
        For i = 0 To prod.Length - 1
            WorkByte(i) = 0
            For j = 7 To 0 Step -1
                pos = (i * 8) + j
                If NotSerial.[Get](pos) = True Then
                    WorkByte(i) += 2 ^ j
                End If
            Next j
        Next i
        Return WorkByte

    End Function


    ''' <summary>
    ''' Reorders six characters by swapping positions 1 and 5, 2 and 6, and 3 and 4, so "ABCDEF"
    ''' becomes "EFDCAB"; applying it twice gives back the original, which is how CalcExpDate and
    ''' ChkExpDate share it.
    ''' </summary>
    Private Function TransDate(ByVal inVal As Object) As String

        Dim TmpStr As String
        ' The result is always six characters; input shorter than six leaves spaces in the
        ' unfilled positions.
        TmpStr = Space$(6)
        Mid$(TmpStr, 5, 1) = Mid$(inVal, 1, 1)
        Mid$(TmpStr, 1, 1) = Mid$(inVal, 5, 1)
        Mid$(TmpStr, 6, 1) = Mid$(inVal, 2, 1)
        Mid$(TmpStr, 2, 1) = Mid$(inVal, 6, 1)
        Mid$(TmpStr, 4, 1) = Mid$(inVal, 3, 1)
        Mid$(TmpStr, 3, 1) = Mid$(inVal, 4, 1)
        Return TmpStr

    End Function


#End Region

#Region "Registration Key Verification"

    ''' <summary>
    ''' Decides whether the product may run. A valid product key resets the trial state and then
    ''' requires either a registration password that matches the key or an unexpired registration
    ''' deadline. An invalid key clears the registration state and runs on a trial deadline instead.
    ''' Deadlines are created 30 days out on first use, warnings come from WarnRegT, and failures
    ''' return a message with iRC 10; registry errors are always logged, while expiry is logged only
    ''' when EvtMsg is True.
    ''' </summary>
    Public Function ChkRegP(ByVal RegNum As String, Optional ByVal EvtMsg As Boolean = True) As String

        Dim outDate As Date
        Dim PWReg As String
        Dim PWExp As String
        Dim LogMsg As String
        Dim LogPW As String
        Dim RtnCode As String
        Dim ProductKey As String
        Dim ChkCode As String
        ' EMsg and EWarn are cleared so that after the call EWarn holds only a warning from this
        ' check.
        iRC = 0
        EMsg = ""
        EWarn = ""

        'Make sure format is correct.
        If RegNum <> regTempPW Then
            ' The call only goes ahead when RegNum is exactly the value name held in regTempPW.
            RtnCode = "Product Key is not valid."
            GoTo exitchk
        End If

        'Verify the product key is valid.
        RtnCode = GetSet(ProductKey, regProductKey, True)
        If RtnCode <> "" Then
            GoTo exiterr
        End If
        ' CheckProductKey returns Nothing on success, and Nothing = "" is True, so a valid key
        ' takes this branch.
        ChkCode = CheckProductKey(ProductKey, ProductKeyCode)
        If ChkCode = "" Then
            ' With a valid key, the trial value is reset to the marker that means "not set up", so
            ' the trial would start afresh if the key later became invalid.
            RtnCode = SetRegT("F1F2F3F4F5F6")
            If RtnCode <> "" Then
                GoTo exiterr
            End If
            Try
                QUAVABEXWriteRegistry(regTempPWWarn, "")
            Catch regException As Exception
            End Try
        Else

            'Delete the value in the Registered Password key
            Try
                ' With no valid key, the registration state is reset: blank password, marker
                ' deadline and blank warning counter. Write failures are ignored.
                QUAVABEXWriteRegistry(regRegPW, "")
                QUAVABEXWriteRegistry(regRegExp, "F1F2F3F4F5F6")
                QUAVABEXWriteRegistry(regRegWarn, "")
            Catch regException As Exception
            End Try

            'Check to see if the Temporary Password Key Exists
            ChkCode = GetSet(LogPW, regTempPW, True)
            ' The trial value is read with blanks allowed; only a registry failure stops the check
            ' here.
            If ChkCode <> "" Then
                RtnCode = "Error Reading the registry: " & ChkCode
                GoTo exiterr
            End If

            'Check to see if key is Setup for expirations.
            If LogPW = "F1F2F3F4F5F6" Then
                'If the key does not, create it and expire it in 30 days (on a weekday),
                outDate = Date.Today.AddDays(30)
                ' The deadline is pushed off a weekend: if today plus 30 days is a Saturday it
                ' moves two days to Monday, and a Sunday moves one day.
                Do While outDate.DayOfWeek = DayOfWeek.Saturday Or outDate.DayOfWeek = DayOfWeek.Sunday
                    outDate = outDate.AddDays(1)
                Loop
                ' BldDate gives a four-digit year first, so Mid(..., 3, 6) keeps the two-digit
                ' year, month and day that CalcExpDate expects.
                ChkCode = Mid(BldDate(outDate), 3, 6)
                LogPW = CalcExpDate(ChkCode)
                RtnCode = SetRegT(LogPW)
                If RtnCode <> "" Then
                    GoTo exiterr
                End If
                Try
                    QUAVABEXWriteRegistry(regTempPWWarn, "")
                Catch regException As Exception
                End Try
                'Note (2/23/02) THIS IS NOT FIXED UP ON A REREAD.

            End If

            'Read the  password, test it.
            ChkCode = ChkExpDate(LogPW, outDate)
            ' A corrupt trial value also lands here, since ChkExpDate gives the same message for
            ' bad format and past dates.
            If ChkCode <> "" Then
                RtnCode = "Your trial has expired."
                GoTo exitchk
            End If
            'Fine test...warn if it will expire soon.
            ChkCode = WarnRegT(outDate, "Date", EvtMsg)
            ' The trial path returns "" whatever WarnRegT reports, so warning problems never stop
            ' the program.
            Return ""
        End If

        'Check to see if there is a password is setup.
        ChkCode = GetSet(PWReg, regRegPW, True)
        ' Reached only with a valid product key; the registration password is read with blanks
        ' allowed.
        If ChkCode <> "" Then
            RtnCode = "Error Reading the registry: " & ChkCode
            GoTo exiterr
        End If

        'The password is set up. Test it out against the product key.
        ChkCode = ChkRegPW(ProductKey, PWReg)
        ' A matching password resets the registration deadline to the marker and clears its
        ' warnings, so registering removes any countdown.
        If ChkCode = "" Then
            'Password checks out, reset the Expiration key.
            Try
                QUAVABEXWriteRegistry(regRegExp, "F1F2F3F4F5F6")
                QUAVABEXWriteRegistry(regRegWarn, "")
            Catch regException As Exception
            End Try
            Return ""
        End If

        'If the product password fails, we need to read the 
        'encoded expiration date.  At this point, we also check to see
        'if the valid application does not exist (if so, set it to create it)
        ChkCode = GetSet(PWExp, regRegExp, True)
        ' With no valid password, the product runs on the registration deadline, created here on
        ' first use.
        If ChkCode <> "" Then
            RtnCode = "Error Reading the registry: " & ChkCode
            GoTo exiterr
        End If
        'Check to see if key is Setup for expirations.
        If PWExp = "F1F2F3F4F5F6" Then
            'If the key does not, create it and expire it in 30 days (on a weekday),
            outDate = Date.Today.AddDays(30)
            ' Same weekend push as the trial deadline, so the registration deadline also falls on
            ' a weekday.
            Do While outDate.DayOfWeek = DayOfWeek.Saturday Or outDate.DayOfWeek = DayOfWeek.Sunday
                outDate = outDate.AddDays(1)
            Loop
            ChkCode = Mid(BldDate(outDate), 3, 6)
            PWExp = CalcExpDate(ChkCode)
            RtnCode = SetRegR(PWExp)
            If RtnCode <> "" Then
                GoTo exiterr
            End If
            Try
                QUAVABEXWriteRegistry(regRegWarn, "")
            Catch regException As Exception
            End Try
        End If

        'Read the expiration password, test it.
        ChkCode = ChkExpDate(PWExp, outDate)
        ' Unlike the trial path, an expired registration deadline falls through to exitchk below
        ' with its own message.
        If ChkCode <> "" Then
            RtnCode = "You must now register your product before using it."
        Else
            'Fine test...warn if it will expire soon.
            ChkCode = WarnRegT(outDate, "Register", EvtMsg)
            Return ""
        End If

' Expiry results are logged only when EvtMsg is True, so a caller can show the message itself
' without an event-log entry.
exitchk:
        If EvtMsg Then ProcessError(RtnCode)
        iRC = 10
        Return RtnCode

' Registry failures are always logged, whatever EvtMsg says.
exiterr:
        ProcessError(RtnCode)
        iRC = 10
        Return RtnCode

    End Function

    ''' <summary>
    ''' Stores inPW as the trial value; a registry failure returns its message, success returns the
    ''' never-assigned rtnCode, which is Nothing and compares equal to "".
    ''' </summary>
    Private Function SetRegT(ByVal inPW As String) As String

        Dim rtnCode As String

        Try
            QUAVABEXWriteRegistry(regTempPW, inPW)
        Catch regException As Exception
            Return regException.Message
        End Try

        ' SetRegR below follows the same pattern for the registration deadline value.
        Return rtnCode

    End Function

    Private Function SetRegR(ByVal inPW As String) As String

        Dim rtnCode As String

        Try
            QUAVABEXWriteRegistry(regRegExp, inPW)
        Catch regException As Exception
            Return regException.Message
        End Try

        Return rtnCode

    End Function

    ''' <summary>
    ''' Issues an expiry warning when the deadline is 0 to 35 days away. When EvtMsg is False the
    ''' text only goes into EWarn; otherwise a 36-digit counter in the registry, one digit per
    ''' remaining-day count, limits each day count to nine event-log warnings.
    ''' </summary>
    Private Function WarnRegT(ByVal inDate As Date, ByVal inType As String, ByVal EvtMsg As Boolean) As String

        'test to see if the password will expire soon. If so,
        'send a warning
        Dim iterations As Integer
        Dim CntVal As Integer
        Dim WarnMsg As String
        Dim WarnCode As String
        Dim KeyName As String
        Dim WarnStr As String
        Dim RtnCode As String

        'If date has passed, return.
        If inDate < Date.Today Then
            ' A deadline already passed produces no warning; the callers report expiry separately.
            Return ""
        End If

        'Find out how many days are left.
        iterations = inDate.Subtract(Date.Today).Days

        ' Warnings start once 35 or fewer days remain, which matches the 36 digit positions for
        ' day counts 0 to 35.
        If iterations > 35 Then
            Return ""
        End If

        'Build the date message.
        If inType = "Date" Then
            WarnMsg = "Your trial will expire in " _
                     & CStr(iterations) & " days."
        Else
            WarnMsg = "You must register your product within " _
                     & CStr(iterations) & " days."
        End If
        'Don't even bother trying if you're on Windows 98 (Jan 04).
        If EvtMsg = False Then
            ' EWarn is the only output in this mode; nothing is written to the registry.
            EWarn = WarnMsg
            Return ""
        End If
        If inType = "Date" Then
            KeyName = regTempPWWarn
        Else
            KeyName = regRegWarn
        End If
        ' A failed read is logged as a warning and returned, but ChkRegP ignores the return.
        WarnCode = GetSet(WarnStr, KeyName, True)
        If WarnCode <> "" Then
            RtnCode = "Error reading Tempory code warning" & WarnCode
            ProcessWarning(RtnCode)
            Return RtnCode
        End If

        'Setup the value to write back 
        If WarnStr = "" Then
            WarnStr = "0"
        End If
        ' A blank counter becomes "0", and ZeroFill pads it to 36 zeros; a counter already 36
        ' digits long is unchanged.
        WarnStr = ZeroFill(WarnStr, 36)
        ' The digit for "n days left" is at position n + 1, so with 10 days left the eleventh
        ' digit is read.
        CntVal = CInt(Mid(WarnStr, iterations + 1, 1))
        If CntVal < 9 Then
            'Note: the first day trial is up, if trial up warning (9) is not issued.
            ProcessWarning(WarnMsg)
            ' The digit goes up by one per warning; once it reaches 9, later calls with the same
            ' day count stay silent.
            Mid(WarnStr, iterations + 1, 1) = CStr(CntVal + 1)
            Try
                QUAVABEXWriteRegistry(KeyName, WarnStr)
            Catch RegExp As Exception
                RtnCode = "Error writing " & inType & " warning key:" & RegExp.Message
                ProcessWarning(RtnCode)
                Return RtnCode
            End Try
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Checks a registration password against a product key: the password must be all digits with a
    ''' value of at least 1, and must equal the sum over the 25 key characters of their OffsetChars
    ''' positions times RegMult, mod 100000. Characters not found add 0.
    ''' </summary>
    Public Function ChkRegPW(ByVal inKey As String, ByVal inPW As String) As String

        Dim Idx As Integer
        Dim PWVal As Integer
        Dim tmp As Integer
        Dim tot As Integer

        'Make sure the PW is set
        If CheckDigits(inPW) <> "" Then
            Return "Error"
        End If

        ' Val of an all-digit string is exact, so leading zeros do not matter: "03375" and "3375"
        ' are the same password.
        PWVal = CInt(Val(inPW))
        If PWVal < 1 Then
            Return "Error"
        End If

        ' The largest possible sum is 25 * 35 * 135 = 118125 before the mod, so only the highest
        ' totals wrap around.
        For Idx = 1 To 25
            tmp = InStr(OffsetChars, Mid(inKey, Idx, 1))
            tot = tot + (tmp * RegMult)
        Next Idx

        tot = tot Mod 100000

        If tot <> PWVal Then
            Return "Error"
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Transforms each byte separately: it is combined with a fixed pad byte, then its bits are
    ''' rearranged into a new order, and the results come back in a new array of the same length. An
    ''' empty input returns Nothing.
    ''' </summary>
    Public Function ProcStrBk(ByVal inVal As Byte()) As Byte()

        Dim i As Integer
        If inVal.Length = 0 Then Return Nothing
        Dim WorkBytes As Byte() = New Byte(inVal.Length - 1) {}
        ' Work serves first as the source for Pad and then as a one-byte scratch buffer; Pad has
        ' copied its bits by the time the loop overwrites Work(0).
        Dim Work As Byte() = {166}
        Dim Pad As BitArray = New BitArray(Work)
        Dim WorkBit As BitArray = New BitArray(8)
        Dim delta As BitArray
        For i = 0 To inVal.Length - 1
            Work(0) = inVal(i)
            delta = New BitArray(Work)
            ' Xor changes delta in place and returns it, so delta holds the combined bits before
            ' they are rearranged.
            delta = delta.Xor(Pad)
            ' New bit k comes from old bit 3, 5, 6, 0, 7, 1, 2, 4 for k = 0 to 7, with bit 0 the
            ' lowest.
            WorkBit(0) = delta(3)
            WorkBit(1) = delta(5)
            WorkBit(2) = delta(6)
            WorkBit(3) = delta(0)
            WorkBit(4) = delta(7)
            WorkBit(5) = delta(1)
            WorkBit(6) = delta(2)
            WorkBit(7) = delta(4)
            ' CopyTo packs the eight bits back into Work(0) with the same lowest-bit-first order
            ' BitArray used to read them.
            WorkBit.CopyTo(Work, 0)
            WorkBytes(i) = Work(0)
        Next i
        Return WorkBytes
    End Function

#End Region

#Region "BatWatchLog Logging Routines"

    ''' <summary>
    ''' The writer is opened and closed inside every LogWrite call, so no file handle is kept
    ''' between calls.
    ''' </summary>
    Private swLog As StreamWriter
    ''' <summary>
    ''' LogMut is an unnamed Mutex, so it orders writers inside this process only, and each instance
    ''' of the class has its own.
    ''' </summary>
    Private LogMut As New Mutex()
    ''' <summary>
    ''' The path is built once, on the first LogWrite call, and kept for the instance's lifetime.
    ''' </summary>
    Private LogFile As String = ""

    ''' <summary>
    ''' Appends one line "YYMMDD HHNNSS.mmm type task text" to SvrLog.txt under the DataPath
    ''' directory, holding the mutex while the file is open; returns 0 on success and -1 when the
    ''' file cannot be opened or written, after logging an error event.
    ''' </summary>
    Public Function LogWrite(ByVal inType As String, ByVal inTaskID As String, ByVal inString As String) As Integer

        Dim outstring As String
        Dim tmp As DateTime

        ' The DataPath read happens before the mutex is taken, and its exceptions are not caught
        ' here, so a missing setting reaches the caller as an exception.
        If LogFile = "" Then
            LogFile = QUAVABEXReadRegistry(regDataPath) & "\SvrLog.txt"
        End If


        'Serialize access to the log file.
        LogMut.WaitOne()
        Try
            ' AppendText creates the file when it does not exist.
            swLog = File.AppendText(LogFile)
        Catch ex As Exception
            ProcessError(inTaskID & ": Logwrite Append error:" & ex.Message)
            LogMut.ReleaseMutex()
            Return (-1)
        End Try

        tmp = Date.Now
        ' ZeroFill(year, 2) keeps the last two digits of the year, and milliseconds are padded to
        ' three, so the stamp is always 17 characters.
        outstring = ZeroFill(tmp.Year, 2) & _
                ZeroFill(tmp.Month, 2) & _
                ZeroFill(tmp.Day, 2) & " " & _
                ZeroFill(tmp.Hour, 2) & _
                ZeroFill(tmp.Minute, 2) & _
                ZeroFill(tmp.Second, 2) & "." & _
                ZeroFill(tmp.Millisecond, 3)

        Try
            swLog.WriteLine(outstring & " " & inType & " " & inTaskID & " " & inString)
        Catch ex As Exception
            ProcessError(inTaskID & ": Logwrite write error:" & ex.Message)
            swLog.Close()
            LogMut.ReleaseMutex()
            Return -1
        End Try

        ' Every exit path after WaitOne releases the mutex, so a failed write does not block later
        ' callers.
        swLog.Close()
        LogMut.ReleaseMutex()
        Return 0

    End Function

#End Region

#Region "QUAVABEXMail Function Moved"

    ''' <summary>
    ''' Runs a whole SMTP session: checks the record, connects, greets with EHLO and falls back to
    ''' HELO, sends MAIL FROM and one RCPT TO per recipient, and sends DATA as a multipart MIME
    ''' message built from AttachFile. Any failure after connecting jumps to exitSMTP, where the
    ''' socket is closed; server refusals first go through needrset for RSET, then QUIT. The result
    ''' is "" on success or the error text, and outRec.LogMsg gets the dialogue when WriteLog is
    ''' set.
    ''' </summary>
    Public Function EmailMsgSMTP(ByVal inRec As SMTPRec, ByRef outRec As SmtpRpy) As String

        'NOTE: this function should not throw an exception. If there is 
        'an error, notification is returned in outRec.LogMsg. No 
        'warning or error messages are issued as the result of processing this 
        'function, except for rejected addresses when SendAddrWarn is set.


        Dim errmsg As String
        Dim AddedAddress As Boolean
        Dim RsetNeeded As Boolean
        Dim atchpath As String
        Dim atchcountname As String
        Dim atchdispfilename As String
        Const READBUFFLEN As Integer = 10000
        ' New Byte(READBUFFLEN) sets the upper bound, so the buffer holds 10001 bytes.
        Dim ReadBuff As Byte() = New Byte(READBUFFLEN) {}
        Dim NumRead As Integer
        Dim NumWritten As Integer
        Dim i As Integer
        Dim ns As NetworkStream
        Dim tcpSock As New TcpClient()
        Dim errvar As String
        Dim LastCRCByte As Byte()
        Dim HostCRCByte As Byte()
        Dim WriteString As String
        Dim ReadString As String
        Dim CalcRC As SmtpRpyMsg
        Dim inAtch As AtchFile
        Dim SrcDName As String


        LastCRCByte = New Byte(3) {}
        HostCRCByte = New Byte(3) {}

        CalcRC = New SmtpRpyMsg

        'Make sure record level is OK.
        errmsg = EditSMTPRecFields(inRec)
        ' Record problems are returned before any connection is made, so an invalid record never
        ' touches the network.
        If errmsg <> "" Then
            'Some sort of error
            Return errmsg
        End If

        If inRec.WriteLog Then
            outRec.LogMsg = "Connecting: "
        End If
        Try
            'Increase the timeout
            tcpSock.LingerState = New LingerOption(True, 10)
            tcpSock.Connect(inRec.ServerName, inRec.ServerPort)
        Catch ApErr As Exception
            errmsg = "Connect Error:" & ApErr.Message & vbCrLf
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & vbCrLf & errmsg
            End If
            Return errmsg
        End Try
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "OK" & vbCrLf
        End If

        ''Create the appropriate stream
        Try
            ' This early return happens before exitSMTP, so the socket is not closed on this path.
            ns = tcpSock.GetStream()
        Catch ApErr As Exception
            errmsg = "Getstream Error connecting to SMTP Server: " & ApErr.Message
            Return errmsg
        End Try

        'Read the reply (should be a 220 line)
        NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)

        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
        End If
        ' No greeting at all ends the session without RSET; a greeting that fails the RC(0).X test
        ' leads to RSET and QUIT.
        If NumRead = 0 Then
            errmsg = "Error connecting to SMTP Server: <No reply>"
            GoTo exitSMTP
        End If
        'Process HELO.
        If CalcRC.RC(0).X > "2" Then
            errmsg = "Error connecting to SMTP Server: " & ReadString
            RsetNeeded = True
            GoTo needrset
        End If

        'Send the HELO Message
        If UCase(inRec.SrcDomainName) = "*LOCAL" Then
            ' *LOCAL in any case is replaced by the user's domain, or by the machine name when
            ' there is no domain, for the EHLO and HELO argument.
            If Environment.UserDomainName <> "" Then
                SrcDName = Environment.UserDomainName
            Else
                SrcDName = Environment.MachineName
            End If
        Else
            SrcDName = inRec.SrcDomainName
        End If
        'BugFix - 5/29/06 - Out of sequence problem with MailEn, 
        'did all sends one at a time (and for EHLO and HELO)
        ReadString = "EHLO " & SrcDName

        ' Each command is written and its reply read before the next command, so replies always
        ' line up with the command that caused them.
        NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, True)
        If NumWritten = 0 Then
            errmsg = "Error writing EHLO to SMTP Server"
            GoTo exitSMTP
        End If

        NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
        End If
        If NumRead = 0 Then
            errmsg = "Error reading HELO reply from SMTP Server: <No reply>"
            GoTo exitSMTP
        End If
        ' A refused EHLO is retried once as HELO; if that is refused too, the session goes to
        ' RSET.
        If CalcRC.RC(0).X > "2" Then

            ReadString = "HELO " & SrcDName
            NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, True)
            If NumWritten = 0 Then
                errmsg = "Error writing HELO to SMTP Server"
                GoTo exitSMTP
            End If

            NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
            End If
            If NumRead = 0 Then
                errmsg = "Error reading HELO reply from SMTP Server: <No reply>"
                GoTo exitSMTP
            End If
            If CalcRC.RC(0).X > "2" Then
                errmsg = "Error reading EHLO/HELO reply from SMTP Server: " & ReadString
                RsetNeeded = True
                GoTo needrset
            End If
        End If

        'Send the FROM Message
        ReadString = "MAIL FROM: <" & inRec.FromAddr.Address & ">"
        ' The envelope sender is the bare address in angle brackets; the display form is used only
        ' in the From header.
        NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, True)
        If NumWritten = 0 Then
            errmsg = "Error writing MAIL FROM to SMTP Server"
            GoTo exitSMTP
        End If

        NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
        End If
        If NumRead = 0 Then

            errmsg = "Error reading MAIL FROM reply from SMTP Server: <No reply>"
            GoTo exitSMTP

        End If
        If CalcRC.RC(0).X > "2" Then

            errmsg = "Error processing from address: " & ReadString
            RsetNeeded = True
            GoTo needrset

        End If

        'Send the TO Message for the ToAddr, CC Addrs, and BCC Addrs.
        'BugFix - 5/29/06 - Out of sequence problem with MailEn, 
        'did all sends one at a time (and for EHLO and HELO)
        For i = 0 To inRec.ToAddr.Count - 1

            ' Rejected recipients are recorded and the send goes on; the loop only stops on write
            ' or read failures.
            NumWritten = WriteOut(ns, tcpSock, _
                       "RCPT TO: <" & inRec.ToAddr.Address(i).Address & ">", _
                       inRec.WriteLog, outRec.LogMsg, True)
            If NumWritten = 0 Then
                errmsg = "Error writing RCPT TO to SMTP Server"
                GoTo exitSMTP
            End If

            NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
            End If
            If NumRead = 0 Then
                errmsg = "Error reading RCPT TO reply from SMTP Server: <No reply>"
                GoTo exitSMTP
            End If
            If CalcRC.RC(0).X > "2" Then

                If inRec.SendAddrWarn Then
                    ProcessWarning("Server rejected address " & inRec.ToAddr.Address(i).Address & ":" & ReadString)
                End If
                ' AddErrAddr records the address together with the parsed reply, so the caller can
                ' see which recipients were refused and why.
                outRec.AddErrAddr(inRec.ToAddr.Address(i), CalcRC)

            Else
                AddedAddress = True
            End If

        Next i

        For i = 0 To inRec.CcAddr.Count - 1

            NumWritten = WriteOut(ns, tcpSock, _
                       "RCPT TO: <" & inRec.CcAddr.Address(i).Address & ">", _
                       inRec.WriteLog, outRec.LogMsg, True)
            If NumWritten = 0 Then
                errmsg = "Error writing RCPT TO to SMTP Server"
                GoTo exitSMTP
            End If

            NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
            End If
            If NumRead = 0 Then
                errmsg = "Error reading RCPT TO reply from SMTP Server: <No reply>"
                GoTo exitSMTP
            End If
            If CalcRC.RC(0).X > "2" Then
                If inRec.SendAddrWarn Then
                    ProcessWarning("Server rejected address " & inRec.CcAddr.Address(i).Address & ":" & ReadString)
                End If
                outRec.AddErrAddr(inRec.CcAddr.Address(i), CalcRC)
            Else
                AddedAddress = True
            End If

        Next i

        For i = 0 To inRec.BccAddr.Count - 1

            NumWritten = WriteOut(ns, tcpSock, _
                       "RCPT TO: <" & inRec.BccAddr.Address(i).Address & ">", _
                       inRec.WriteLog, outRec.LogMsg, True)
            If NumWritten = 0 Then
                errmsg = "Error writing RCPT TO to SMTP Server"
                GoTo exitSMTP
            End If

            NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
            End If
            If NumRead = 0 Then
                errmsg = "Error reading RCPT TO reply from SMTP Server: <No reply>"
                GoTo exitSMTP
            End If

            If CalcRC.RC(0).X > "2" Then
                If inRec.SendAddrWarn Then
                    ProcessWarning("Server rejected address " & inRec.BccAddr.Address(i).Address & ":" & ReadString)
                End If
                outRec.AddErrAddr(inRec.BccAddr.Address(i), CalcRC)
            Else
                AddedAddress = True
            End If

        Next i

        ' If the server refused every To, Cc and Bcc address, the message is abandoned with RSET
        ' instead of sending DATA.
        If AddedAddress = False Then

            errmsg = "No valid recipients were found"
            RsetNeeded = True
            GoTo needrset

        End If

        'Send the DATA Message
        NumWritten = WriteOut(ns, tcpSock, "DATA", inRec.WriteLog, outRec.LogMsg, True)
        ' The Cc and Bcc loops above work like the To loop; after them at least one recipient has
        ' been accepted.
        If NumWritten = 0 Then
            errmsg = "Error writing DATA cmd to SMTP Server"
            GoTo exitSMTP
        End If

        'Read the reply for the startdata packet (Start data 354)
        NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
        End If
        If NumRead = 0 Then
            errmsg = "Error reading DATA reply from SMTP Server: <No reply>"
            GoTo exitSMTP
        End If
        ' DATA must be answered with exactly 354; any other code, even a 2xx one, abandons the
        ' message.
        If CalcRC.RC(0).RC <> "354" Then
            errmsg = "Error starting message data: " & ReadString
            RsetNeeded = True
            GoTo needrset
        End If

        'We can now send all the data.

        'Send the general items
        ReadString = ""
        ' All header lines are collected in ReadString and sent with a single write.
        WriteString = "MIME-Version: " & inRec.MimeVersion & " " & inRec.MimeComment & vbCrLf
        ReadString = ReadString & WriteString
        ' SMTPDate formats MsgDate as "Ddd, DD Mon YY HH:NN:SS +HHMM" for the Date header.
        WriteString = "Date: " & SMTPDate(inRec.MsgDate) & " " & vbCrLf
        ReadString = ReadString & WriteString
        WriteString = "From: " & inRec.FromAddr.Full & vbCrLf
        ReadString = ReadString & WriteString

        'Adding To Addresses
        Dim TOAddrList As String
        TOAddrList = ""
        ' The To header is folded: later addresses go on continuation lines that start with four
        ' spaces, and all but the last end with ";", so two addresses give "To: A;" CRLF "    B"
        ' CRLF.
        For i = 0 To inRec.ToAddr.Count - 1
            If i = 0 Then
                TOAddrList = TOAddrList & "To: "
            Else
                TOAddrList = TOAddrList & "    "
            End If
            TOAddrList = TOAddrList & inRec.ToAddr.Address(i).Full
            If i <> inRec.ToAddr.Count - 1 Then
                TOAddrList = TOAddrList & ";"
            End If
            TOAddrList = TOAddrList & vbCrLf
        Next
        ' Cc is folded the same way; Bcc addresses never appear in the headers, only in RCPT TO.
        ReadString = ReadString & TOAddrList

        'add cc recipients
        Dim CCAddrList As String
        CCAddrList = ""
        For i = 0 To inRec.CcAddr.Count - 1
            If i = 0 Then
                CCAddrList = CCAddrList & "cc: "
            Else
                CCAddrList = CCAddrList & "    "
            End If
            CCAddrList = CCAddrList & inRec.CcAddr.Address(i).Full
            If i <> inRec.CcAddr.Count - 1 Then
                CCAddrList = CCAddrList & ";"
            End If
            CCAddrList = CCAddrList & vbCrLf
        Next
        ReadString = ReadString & CCAddrList

        'Send the general header

        'add subject
        If inRec.Subject <> "" Then
            WriteString = "Subject: " & inRec.Subject & vbCrLf
            ReadString = ReadString & WriteString
        End If

        ' EditSMTPRecFields has already required multipart/mixed and a non-empty boundary, so this
        ' header always names the boundary the parts use below.
        If inRec.ContentType <> "" Then
            WriteString = "Content-Type: " & inRec.ContentType
            If inRec.ContentCharset <> "" Then
                WriteString = WriteString & "; charset=" & ChrW(34) & inRec.ContentCharset & ChrW(34)
            End If
            If inRec.ContentBoundry <> "" Then
                WriteString = WriteString & ";" & vbCrLf & _
                " boundary=" & ChrW(34) & inRec.ContentBoundry & ChrW(34)
            End If
            WriteString = WriteString & vbCrLf
            ReadString = ReadString & WriteString
        End If

        If inRec.ContentTransferEncoding <> "" Then

            WriteString = "Content-Transfer-Encoding: " & inRec.ContentTransferEncoding
            WriteString = WriteString & vbCrLf
            ReadString = ReadString & WriteString

        End If

        'Terminate the header record
        ReadString = ReadString & vbCrLf

        'Write the header information 
        NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg)
        ' WriteOut adds one more CR LF after the blank line that ends the headers, so the body
        ' starts with an empty line before the first boundary.
        If NumWritten = 0 Then
            errmsg = "Error writing message body to SMTP Server"
            GoTo exitSMTP
        End If


        'At this point all the relays or the body must be encoded/sent.
        ReadString = ""
        ' Parts go out in AttachFile order; EmailMsg adds *MSGBODY first, so the message text is
        ' the first part.
        For Each inAtch In inRec.AttachFile


            'Setup the data.
            atchpath = inAtch.FileName
            ' The NTBackup log is resolved again here, so the newest log at sending time is
            ' attached.
            If UCase(atchpath) = "*NTBACKUPLOG" Then
                atchpath = GetNTBackupLogName()
            End If

            ' *FILENAME is replaced by the file-name part of the path, so the MIME name and the
            ' disposition file name match the file on disk.
            atchcountname = inAtch.ContentName
            If UCase(atchcountname) = "*FILENAME" Then
                errvar = SeparatePathFile(atchpath, errvar, atchcountname)
            End If
            atchdispfilename = inAtch.ContentDispositionFileName
            If UCase(atchdispfilename) = "*FILENAME" Then
                errvar = SeparatePathFile(atchpath, errvar, atchdispfilename)
            End If

            'Write out the connection line
            ReadString = "--" & inRec.ContentBoundry & vbCrLf

            'Set up the data for the attachment.
            If inAtch.ContentType <> "" Then
                WriteString = "Content-Type: " & inAtch.ContentType
                If inAtch.ContentCharset <> "" Then
                    WriteString = WriteString & "; charset=" & ChrW(34) & inAtch.ContentCharset & ChrW(34)
                End If
                ' The name parameter is added only when ContentName is set, and then uses the
                ' resolved name from above.
                If inAtch.ContentName <> "" Then
                    WriteString = WriteString & ";" & vbCrLf & _
                    " name=" & ChrW(34) & atchcountname & ChrW(34)
                End If
                WriteString = WriteString & vbCrLf
                ReadString = ReadString & WriteString
            End If
            If inAtch.ContentTransferEncoding <> "" Then
                WriteString = "Content-Transfer-Encoding: " & inAtch.ContentTransferEncoding
                WriteString = WriteString & vbCrLf
                ReadString = ReadString & WriteString
            End If
            If inAtch.ContentDisposition <> "" Then
                WriteString = "Content-Disposition: " & inAtch.ContentDisposition
                If inAtch.ContentDispositionFileName <> "" Then
                    WriteString = WriteString & "; filename=" & ChrW(34) & atchdispfilename & ChrW(34)
                End If
                WriteString = WriteString & vbCrLf
                ReadString = ReadString & WriteString
            End If
            'Terminate the header record
            ReadString = ReadString & vbCrLf

            'Write the header information
            NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg)
            If NumWritten = 0 Then
                errmsg = "Error writing message body to SMTP Server"
                GoTo exitSMTP
            End If

            'Now see if sending the message or attaching a file.
            ReadString = ""

            ' Only the exact text *MSGBODY marks the body part; any other name is opened as a
            ' file.
            If atchpath = "*MSGBODY" Then


                ' The body is encoded as ASCII, so characters outside ASCII arrive as "?".
                Dim msgbytes As Byte() = System.Text.Encoding.ASCII.GetBytes(inRec.MessageBody)
                errvar = EncodeLine(inAtch.ContentTransferEncoding, msgbytes, 0, msgbytes.Length, ReadString)
                If errvar = "" Then
                    'Send the data
                    NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg)
                    If NumWritten = 0 Then
                        errmsg = "Error writing message body to SMTP Server"
                        GoTo exitSMTP
                    End If
                Else
                    'Encode line error
                    errmsg = "Error encoding message body:" & errvar
                    GoTo exitSMTP
                End If
                ReadString = ""

            Else
                Dim fs As FileStream
                ' Opening with FileShare.ReadWrite lets files still open for writing by another
                ' process, such as a running backup log, be sent.
                Try
                    'The file wasabled to be read under VS6, but under VS.NET,
                    'we need to use the stream reader and read the last line.
                    fs = New FileStream(atchpath, FileMode.Open, _
                                        FileAccess.Read, FileShare.ReadWrite)

                Catch err As Exception
                    errmsg = "Error opening attachment " & atchpath & ":" & err.Message
                    GoTo exitSMTP
                End Try

                Dim AtchRBA As Long = 0
                ' 5400 is a multiple of 54, so each full chunk becomes exactly 100 base64 lines of
                ' 72 characters with no padding; only the last chunk can be shorter.
                Dim AtchBuff As Byte() = New Byte(5399) {}
                Dim AtchRead As Long

                ' Set the stream position to the beginning of the file.
                Do While AtchRBA < fs.Length

                    'Read the record into the buffer
                    Try
                        ' Seeking to AtchRBA before each read keeps the position right even if a
                        ' read returned fewer bytes than asked.
                        fs.Seek(AtchRBA, SeekOrigin.Begin)
                        AtchRead = fs.Read(AtchBuff, 0, AtchBuff.Length)
                    Catch err As Exception
                        errmsg = "Error reading attachment:" & err.Message
                        Try
                            fs.Close()
                        Catch
                        End Try
                        GoTo exitSMTP

                    End Try

                    ' A read of 0 bytes ends the loop early, in case the file shrank after its
                    ' length was taken.
                    If AtchRead = 0 Then
                        Exit Do
                    End If

                    'Encode data and send.
                    errvar = EncodeLine(inAtch.ContentTransferEncoding, AtchBuff, 0, CInt(AtchRead), ReadString)
                    ' An encoding failure closes the file and ends the session without RSET.
                    If errvar <> "" Then
                        errmsg = "Error encoding attach file data:" & errvar
                        Try
                            fs.Close()
                        Catch
                        End Try
                        GoTo exitSMTP
                    End If
                    ' No extra CR LF is added, because Base64Line ends each line itself and
                    ' Sub7BitLine keeps the file's own line breaks.
                    NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, False)
                    If NumWritten = 0 Then
                        errmsg = "Error writing attach file data to SMTP Server"
                        Try
                            fs.Close()
                        Catch
                        End Try
                        GoTo exitSMTP
                    End If

                    ' The position advances by the bytes actually read, which ends the loop once
                    ' fs.Length is reached.
                    AtchRBA = AtchRBA + AtchRead

                Loop

                Try
                    fs.Close()
                Catch
                End Try

            End If

        Next

        'Send the trailer - this does not add a new line if the prior item did not
        'end with a line.
        ReadString = ""

        ' The closing boundary ends with "--"; with the CR LF added before the "." and the one
        ' WriteOut adds after it, the data ends with CRLF "." CRLF, as SMTP requires.
        If inRec.ContentBoundry <> "" Then
            ReadString = ReadString & "--" & inRec.ContentBoundry & "--"
        End If
        ' The CR LF before "." makes the dot start its own line even when the last part did not
        ' end with a line break.
        ReadString = ReadString & vbCrLf & _
        "."
        NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, True)
        If NumWritten = 0 Then
            errmsg = "Error writing message body to SMTP Server"
            GoTo exitSMTP
        End If

        'Read the reply for the end of the data
        NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
        End If
        If NumRead = 0 Then
            errmsg = "Error reading message body reply from SMTP Server: <No reply>"
            GoTo exitSMTP
        End If

        ' A refusal at the end of DATA means the message was not accepted, and the session resets.
        If CalcRC.RC(0).X > "2" Then
            errmsg = "Error sending message body: " & ReadString
            RsetNeeded = True
            GoTo needrset
        End If


        'Close the link
needrset:
        ' Both the success path and refusals arrive here; RSET is sent only after a refusal, and
        ' QUIT follows in both cases.
        If RsetNeeded Then
            'Send the RSET Message
            ReadString = "RSET"
            NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, True)
            If NumWritten = 0 Then
                errmsg = "Error writing RSET to SMTP Server"
                GoTo exitSMTP
            End If

            NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
            End If
            If NumRead = 0 Then
                errmsg = "Error connecting to SMTP Server: <No reply>"
                GoTo exitSMTP
            End If
        End If

        'Send the QUIT Message
        ReadString = "QUIT"
        ' errmsg set by a refusal survives RSET and QUIT, so the refusal is still returned after a
        ' clean shutdown.
        NumWritten = WriteOut(ns, tcpSock, ReadString, inRec.WriteLog, outRec.LogMsg, True)
        If NumWritten = 0 Then
            errmsg = "Error writing QUIT to SMTP Server"
            GoTo exitSMTP
        End If

        NumRead = ReadIn(ns, tcpSock, ReadBuff, ReadString, inRec.WriteLog, inRec.ReadTimeoutMS, outRec.LogMsg, CalcRC)
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "Received (" & NumRead & "):" & ReadString
        End If
        If NumRead = 0 Then
            errmsg = "Error connecting to SMTP Server: <No reply>"
            GoTo exitSMTP
        End If

exitSMTP:
        ' All failures, early or late, come through here, so the socket is always closed once the
        ' connection succeeded.
        If errmsg <> "" Then
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & vbCrLf & errmsg
            End If
        End If

        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & vbCrLf & "Closing: "
        End If
        ' A close error replaces any earlier errmsg, so a failed close can hide the original
        ' failure text.
        Try
            tcpSock.Close()
        Catch closeErr As Exception
            errmsg = "Close Error: " & closeErr.Message
            If inRec.WriteLog Then
                outRec.LogMsg = outRec.LogMsg & vbCrLf & errmsg
            End If
        End Try
        If inRec.WriteLog Then
            outRec.LogMsg = outRec.LogMsg & "OK" & vbCrLf
        End If
        ' "" only when every step succeeded, including the final reply and QUIT.
        Return errmsg

    End Function


    ''' <summary>
    ''' Checks an SMTPRec before any connection: port 1 to 65535, ContentType multipart/mixed in any
    ''' case, a non-empty boundary, a valid From address, and at least one recipient; each recipient
    ''' address is checked too when EditRecipients is set. The first failure is returned.
    ''' </summary>
    Private Function EditSMTPRecFields(ByVal inRec As SMTPRec) As String

        Dim i As Integer
        Dim chkAddr As String
        Dim rtnErr As String

        ' Make sure that serverport is in the range 1-65535
        If inRec.ServerPort < 1 Or inRec.ServerPort > 65535 Then
            ' Port 0, which a blank SMTPPort setting produces, is rejected here.
            Return "ServerPort must be 1-65535"
        End If

        'Verify the Content-type.
        If UCase(inRec.ContentType) <> "MULTIPART/MIXED" Then
            ' Only multipart/mixed is accepted, because EmailMsgSMTP always sends the body and
            ' attachments as boundary-separated parts.
            Return "ContentType not valid"
        End If

        ' Without a boundary, the parts sent by EmailMsgSMTP could not be told apart.
        If inRec.ContentBoundry = "" Then
            Return "ContentBoundry cannot be spaces."
        End If
        Dim EditDate As Date
        Try
            EditDate = inRec.MsgDate
        Catch MsgDateerr As Exception
            Return "MsgDate must be in a valid format."
        End Try
        'Verify from 
        rtnErr = EditEmailAddr(inRec.FromAddr.Address)
        If rtnErr <> "" Then
            Return "Invalid E-mail from address " & inRec.FromAddr.Address & ":" & rtnErr
        End If

        'Verify if at least 1 send address is specified - to save time.
        If inRec.ToAddr.Count + inRec.CcAddr.Count _
        + inRec.BccAddr.Count = 0 Then
            Return "At least 1 recipient must be specified."
        End If

        ' Without EditRecipients, bad recipient addresses are sent as they are and left to the
        ' server to refuse.
        If inRec.EditRecipients Then

            'Verify To recipients 
            For i = 0 To inRec.ToAddr.Count - 1
                chkAddr = inRec.ToAddr.Address(i).Address
                rtnErr = EditEmailAddr(chkAddr)
                If rtnErr <> "" Then
                    Return "Invalid E-mail address " & chkAddr & ":" & rtnErr
                End If
            Next

            'Verify Cc recipients 
            For i = 0 To inRec.CcAddr.Count - 1
                chkAddr = inRec.CcAddr.Address(i).Address
                rtnErr = EditEmailAddr(chkAddr)
                If rtnErr <> "" Then
                    Return "Invalid E-mail address " & chkAddr & ":" & rtnErr
                End If
            Next

            'Verify Bcc recipients 
            For i = 0 To inRec.BccAddr.Count - 1
                chkAddr = inRec.BccAddr.Address(i).Address
                rtnErr = EditEmailAddr(chkAddr)
                If rtnErr <> "" Then
                    Return "Invalid E-mail address " & chkAddr & ":" & rtnErr
                End If
            Next

        End If

        'Everything checks out.
        Return ""

    End Function

    ''' <summary>
    ''' Reads a whole SMTP reply: it keeps appending to IOBuff until the text ends with CR LF and
    ''' its last line has no "-" after the code, or the peer closes. For "250-A" CRLF "250 B" CRLF
    ''' the last line's fourth character is a space, so reading stops; after only "250-A" CRLF it is
    ''' "-", so reading goes on. A timeout or socket error returns 0.
    ''' </summary>
    Public Function ReadIn(ByRef ns As NetworkStream, ByRef tc As TcpClient, _
       ByRef IOBuff As Byte(), ByRef IOString As String, _
        ByVal WriteLog As Boolean, ByVal ReadTimeOutMS As Integer, ByRef LogMsg As String, _
        ByRef inRMsg As SmtpRpyMsg) As Integer

        'Read a reply and parse its return codes.
        Dim IORC As Integer
        Dim bytesRead As Integer
        Dim ErrMsg As String

        IOString = ""

        'There should be no waiting, timeout period came before this.
        tc.ReceiveTimeout = ReadTimeOutMS

        ' When the buffer fills, the next Read is asked for 0 bytes and returns 0, which ends the
        ' loop with what has been received so far.
        Try
            ' A reply of several lines can come in several pieces: read on until its last line,
            ' where a space follows the code, is in.
            Do
                ' Each read continues at offset IORC, so pieces of a reply that arrive separately
                ' are joined in order.
                bytesRead = ns.Read(IOBuff, IORC, IOBuff.Length - IORC)
                IORC += bytesRead
                IOString = System.Text.Encoding.ASCII.GetString(IOBuff, 0, IORC)
            Loop Until bytesRead = 0 OrElse (IOString.EndsWith(vbCrLf) AndAlso _
                Mid(IOString.Substring(IOString.TrimEnd().LastIndexOf(vbLf) + 1), 4, 1) <> "-")
            ' bytesRead becomes the total received; it is 0 only if nothing at all arrived before
            ' the peer closed.
            bytesRead = IORC
        Catch ex As Exception
            If WriteLog Then LogMsg = LogMsg & vbCrLf & ex.Message
            Return 0
        End Try

        ' Zero bytes are reported like a read error, and every caller treats a 0 return as "no
        ' reply".
        If bytesRead = 0 Then
            If WriteLog Then LogMsg = LogMsg & vbCrLf & "zero bytes read"
            Return bytesRead
        Else
            'Convert to string and Log
            IOString = System.Text.Encoding.ASCII.GetString(IOBuff, 0, bytesRead)
            ErrMsg = ParseReply(IOString, inRMsg)

            'SMTP Return Code and Status Message Logic for Return Code parsing
            Return bytesRead
        End If

    End Function

    ''' <summary>
    ''' Same line splitting as the RMSg version, but also keeps the raw reply in FullString;
    ''' EmailMsgSMTP's callers test only RC(0), the first line.
    ''' </summary>
    Private Function ParseReply(ByVal inRpy As String, ByRef outMsg As SmtpRpyMsg) As String
        'Split the reply into its return codes and messages.
        Dim lPos As Integer
        Dim lEnd As Integer
        outMsg.NumMsg = 0
        Dim Tmp As String

        Tmp = inRpy
        ' FullString keeps the text exactly as received, including every line of a multi-line
        ' reply.
        outMsg.FullString = inRpy
        Do
            If Tmp = "" Then Exit Do

            'Find end of line.
            lPos = InStr(Tmp, vbCrLf)
            If lPos = 0 Then
                lEnd = Len(Tmp)
            Else
                lEnd = lPos
            End If

            'Create the arrays.
            ReDim Preserve outMsg.RC(outMsg.NumMsg)
            ReDim Preserve outMsg.Msg(outMsg.NumMsg)
            outMsg.RC(outMsg.NumMsg) = New SMTPRCSvr
            ' The code is always the first three characters, even for a line that is shorter or
            ' not a reply line.
            outMsg.RC(outMsg.NumMsg).RC = Mid(Tmp, 1, 3)
            If lEnd > 4 Then
                If lPos = 0 Then
                    outMsg.Msg(outMsg.NumMsg) = Mid(Tmp, 5)
                Else
                    outMsg.Msg(outMsg.NumMsg) = Mid(Tmp, 5, lEnd - 5)
                End If
            End If
            outMsg.NumMsg += 1
            If lPos = 0 Then
                Exit Do
            End If
            Tmp = Mid(Tmp, lPos + 2)
        Loop

        Return ""

    End Function

    ''' <summary>
    ''' Sends IOString as ASCII, followed by CR LF unless AddCRLF is False; returns 1 on success and
    ''' 0 on failure, logging to LogMsg only when WriteLog is set.
    ''' </summary>
    Public Function WriteOut(ByRef ns As NetworkStream, ByRef tc As TcpClient, _
       ByVal IOString As String, ByVal WriteLog As Boolean, ByRef LogMsg As String, _
       Optional ByVal AddCRLF As Boolean = True) As Integer

        Dim IOBuff() As Byte
        Dim AddChar As String

        ' Attachment chunks are sent with AddCRLF False, so data split across several writes
        ' arrives unchanged.
        If AddCRLF Then
            AddChar = vbCrLf
        Else
            AddChar = ""
        End If

        IOBuff = System.Text.Encoding.ASCII.GetBytes(IOString & AddChar)
        If WriteLog Then LogMsg = LogMsg & vbCrLf & "Write " & IOString & ":"

        Try
            ns.Write(IOBuff, 0, IOBuff.Length)
        Catch ex As Exception
            If WriteLog Then LogMsg = LogMsg & vbCrLf & "Write Error" & ex.Message
            Return 0
        End Try

        If WriteLog Then LogMsg = LogMsg & "OK" & vbCrLf

        Return 1

    End Function


    ''' <summary>
    ''' Only the exact lowercase "base64" selects base64 encoding; any other value, including blank
    ''' or "BASE64", sends the bytes as 7-bit text with dot-stuffing.
    ''' </summary>
    Private Function EncodeLine(ByVal EncodeType As String, ByVal inBuff As Byte(), _
    ByVal inOffset As Integer, ByVal inLen As Integer, ByRef outVal As String) As String

        Select Case EncodeType
            Case "base64"

                Return Base64Line(inBuff, inOffset, inLen, outVal)

            Case Else

                Return Sub7BitLine(inBuff, inOffset, inLen, outVal)

        End Select

    End Function

    ''' <summary>
    ''' Copies the bytes as ASCII text, doubling a "." that starts a line, so ".x" CRLF "." CRLF
    ''' becomes "..x" CRLF ".." CRLF; this keeps a lone "." line in the data from ending the DATA
    ''' command early.
    ''' </summary>
    Private Function Sub7BitLine(ByVal inBuff As Byte(), ByVal inOffset As Integer, _
       ByVal inLen As Integer, ByRef outVal As String) As String

        outVal = ""

        Dim LPtr As Integer
        Dim LastChar As Integer
        LPtr = inOffset
        ' LastChar 1 means "at the start of a line"; each call starts in that state.
        LastChar = 1
        While LPtr < inOffset + inLen
            ' Either CR or LF starts a new line, so a bare LF also resets the line start.
            If inBuff(LPtr) = Asc(vbCr) Or inBuff(LPtr) = Asc(vbLf) Then
                LastChar = 1
            Else
                'Not a CR/LF
                If LastChar = 1 Then
                    ' Only a dot in the first column is doubled; dots inside a line pass through
                    ' unchanged.
                    If Chr(inBuff(LPtr)) = "." Then
                        outVal = outVal & "."
                    End If
                End If
                LastChar = LastChar + 1
            End If
            outVal = outVal & Text.Encoding.ASCII.GetString(inBuff, LPtr, 1)
            LPtr = LPtr + 1
        End While

        Return ""

    End Function

    ''' <summary>
    ''' Encodes in slices of at most 54 bytes, each giving a 72-character base64 line ended by CR
    ''' LF; 120 bytes give slices of 54, 54 and 12, so lines of 72, 72 and 16 characters.
    ''' </summary>
    Private Function Base64Line(ByVal inBuff As Byte(), ByVal inOffset As Integer, _
       ByVal inLen As Integer, ByRef outVal As String) As String

        outVal = ""

        'Encode base 64 does not show line terminators
        Dim LPtr As Integer

        Dim LineLen As Integer
        LPtr = inOffset
        While LPtr < inOffset + inLen
            LineLen = inOffset + inLen - LPtr
            ' 54 is a multiple of 3, so only the final slice of a call can produce "=" padding.
            If LineLen > 54 Then
                LineLen = 54
            End If
            Try
                ' Only ArgumentNullException is caught; other exceptions from the conversion reach
                ' the caller.
                outVal = outVal & System.Convert.ToBase64String(inBuff, LPtr, LineLen)
            Catch ece As ArgumentNullException
                Return "Error converting message body to base64:" & ece.Message
            End Try
            LPtr += LineLen
            outVal = outVal & vbCrLf
        End While

        Return ""

    End Function

    ''' <summary>
    ''' Formats a date as "Ddd, DD Mon YY HH:NN:SS +HHMM" using the local time zone offset for that
    ''' date; the year is written as year - 2000 padded to two digits.
    ''' </summary>
    Public Function SMTPDate(ByVal inDate As Date) As String
        Dim outDate As String
        'arrays to determine day month text
        Dim Day() As String = {"Sun", "Mon", "Tue", "Wed", "Thu", _
                               "Fri", "Sat"}

        ' Months are indexed from 1, so entry 0 is only a placeholder and Date.Month can be used
        ' directly.
        Dim mon() As String = {" ", "Jan", "Feb", "Mar", "Apr", "May", "Jun", _
                               "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}

        'timezone variables
        Dim tz As System.TimeZone
        Dim uo As System.TimeSpan
        Dim direction As String

        'get and set current timezone
        tz = System.TimeZone.CurrentTimeZone
        ' GetUtcOffset is asked for inDate itself, so daylight saving is applied as it was on that
        ' date.
        uo = tz.GetUtcOffset(inDate)
        If uo.TotalHours < 0 Then
            direction = "-"
        Else
            direction = "+"
        End If
        'build the date string
        outDate = outDate & Day(inDate.DayOfWeek) & ", "

        ' DayOfWeek counts from Sunday as 0, matching the order of the Day array.
        outDate = outDate & ZeroFill(inDate.Day, 2) & " " & mon(inDate.Month) & " " & _
                   ZeroFill(inDate.Year - 2000, 2) & " " & _
                   ZeroFill(inDate.Hour, 2) & ":" & ZeroFill(inDate.Minute, 2) & _
                   ":" & ZeroFill(inDate.Second, 2) & " "
        ' The sign comes from the total offset and the digits from absolute values: -3:30 gives
        ' "-0330", since ZeroFill keeps only the last two characters of "-30", and +5:30 gives
        ' "+0530".
        outDate = outDate & direction & ZeroFill(System.Math.Abs(uo.Hours), 2) & _
                   ZeroFill(uo.Minutes, 2)
        Return outDate
    End Function

    ''' <summary>
    ''' Splits a path at its last "\" or, when it comes later, its last ":". "C:\Logs\a.log" gives
    ''' "C:\Logs" and "a.log", "D:a.log" gives "D:" and "a.log", and a name with no separator gives
    ''' "" and the whole name. Success falls off the end and returns Nothing.
    ''' </summary>
    Public Function SeparatePathFile(ByVal inFilePath As String, _
    ByRef outPath As String, ByRef outFile As String) As String

        Dim nPos As Integer
        Dim cPos As Integer
        Dim dpos As Integer

        cPos = InStrRev(inFilePath, "\")
        'In case the part is unmapped network drives.
        dpos = InStrRev(inFilePath, ":")
        ' When the colon comes last it stays in the path part (nPos 0); a backslash is dropped
        ' (nPos 1), so "C:\a.log" gives path "C:".
        If dpos > cPos Then
            nPos = 0
            cPos = dpos
        Else
            nPos = 1
        End If

        ' No separator at all means the whole input is a file name.
        If cPos = 0 Then
            outPath = ""
            outFile = inFilePath
            Return ""
        End If

        Try
            ' A path ending in a separator, such as "C:\Logs\", gives an empty file name.
            outPath = Left(inFilePath, cPos - nPos)
            outFile = Right(inFilePath, Len(inFilePath) - cPos)
        Catch cpErr As Exception
            Return cpErr.Message
        End Try


    End Function

    ''' <summary>
    ''' Returns the path of the newest backup*.log in the NTBackup data folder under the user
    ''' profile, picked by last write time; with no such file it returns the folder followed by "\",
    ''' which TestAtchFile reports as not found. GetFiles throws when the folder does not exist.
    ''' </summary>
    Public Function GetNTBackupLogName() As String

        Dim LogPath As String
        Dim LogFilename As String
        Dim LogDir As System.IO.DirectoryInfo
        Dim aryFi As System.IO.FileInfo()
        Dim fi As System.IO.FileInfo
        Dim FileDT As DateTime
        LogFilename = ""

        ' The profile folder comes from the UserProfile environment variable of the account
        ' running the code.
        LogPath = Environ("UserProfile") & NTBackupLogPathName
        LogDir = New System.IO.DirectoryInfo(LogPath)
        aryFi = LogDir.GetFiles

        'look for the latest backup*.log file.
        For Each fi In aryFi
            ' Names are compared in lower case, so "Backup01.LOG" qualifies.
            If LCase(Mid(fi.Name, 1, 6)) = "backup" And _
            LCase(fi.Extension) = ".log" Then
                If fi.LastWriteTime > FileDT Then
                    LogFilename = fi.Name
                    FileDT = fi.LastWriteTime
                End If
            End If
        Next

        ' If several files share the newest time, the first one found wins, because only a
        ' strictly later time replaces the choice.
        Return LogPath & "\" & LogFilename

    End Function

#End Region

    ''' <summary>
    ''' Loads the release string from the ProductRel setting into CurrentVersion; a missing key or
    ''' value, or a string that Version cannot parse, is ignored and leaves the default Version.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' Field initializers, including the registry path built from the assembly attributes, run
        ' before this point, so the read uses the final ProdRegKey.
        Try
            CurrentVersion = New Version(Me.QUAVABEXReadRegistry(regProductRel))
        Catch ex As Exception
        End Try

    End Sub

End Class
