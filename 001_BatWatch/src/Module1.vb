' Reports the outcome of a batch step: it reads registry defaults, parses command-line switches,
' loads an action record from a file, then sends an email and/or writes an event-log entry
' describing the step. The procedures share module-level state rather than passing values: RC
' carries two-character status codes, TStr carries error text, and ArgNum and ParmVal move the
' parse position and switch values between ProcessParms and GetParmArg. Main runs the steps in a
' fixed order: registry, ChkRegP check, parse, stdin, email, event log. The process exits with 0
' only when RC ends as "00".
Imports System
Imports System.IO
Imports BatWatchFunctions

Module Module1
Public BatUtil As New BatWatchFunctions.BatWatchFunctions()
Public SysName As String = System.Environment.MachineName()
Public UserName As String = System.Environment.UserName()
''' <summary>
''' Captured once when the module starts, so the email and the event-log entry carry the same
''' timestamp.
''' </summary>
Public CurrentDate As System.DateTime = System.DateTime.Now
''' <summary>
''' Shared scratch slot that helper calls fill with error text, where empty means success; several
''' procedures declare a local TStr that hides this one.
''' </summary>
Public TStr As String
Public TStr2 As String
Public conIn As IO.TextReader = Console.In
Public conErr As IO.TextWriter = Console.Error
''' <summary>
''' ArgNum is the index of the next unread argument; NumArgs is UBound of the array, so it is the
''' last valid index and is -1 when there are no arguments.
''' </summary>
Public ArgNum As Integer
Public NumArgs As Integer
''' <summary>
''' Filled by GetParmArg, then copied by ProcessParms into the field for the switch just read.
''' </summary>
Public ParmVal As String
Public FunctionName As String
Public StepName As String
Public ErrorLevel As String
Public OptMsg As String
Public ActionID As String
Public HelpReq As Boolean
Public StdInput As Boolean
Public SMTPServer As String
Public EmailMsg As String
Public DebugMode As Boolean
''' <summary>
''' Status codes used here: "00" success, "10" setup or parameter error, "21" email failure, "22"
''' event-log failure.
''' </summary>
Public RC As String
''' <summary>
''' Replaced in ProcessParms by the record loaded from the action file; its SendEmail and
''' WriteEventLog flags decide what Main does.
''' </summary>
Public ActRec As New ActionRec
Public strStdIn As String
''' <summary>
''' Holds "ProcessError" only while ProcessError runs, so GlobalErrHandler can tell that it must not
''' call back into it.
''' </summary>
Public GErrProcName As String
Public currentDomain As AppDomain = AppDomain.CurrentDomain

<STAThread()> _
Public Function Main(ByVal CmdArgs() As String) As Integer
  ' Registered before anything else, so failures during the registry reads are also reported.
  AddHandler currentDomain.UnhandledException, AddressOf GlobalErrHandler

  RC = "00"
  BatUtil.evLogFunction = "BatWatch"
  RC = GetRegSettings()
  If RC <> "00" Then
    GoTo DoneMain
  End If
  'We now loop through the input parameters, filling in variables as we go.
  'When done, we can then process... or exit.
  TStr = BatUtil.ChkRegP(BatUtil.regTempPW, True)
  ' A non-empty result ends the run without changing RC, so the exit code is still 0.
  If TStr <> "" Then GoTo DoneMain

  NumArgs = UBound(CmdArgs)
  FunctionName = ""
  StepName = ""
  ErrorLevel = ""
  OptMsg = ""
  ActionID = ""
  DebugMode = False
  HelpReq = False
  StdInput = False
  ' The fields are reset first because parsing only sets the fields whose switches appear.
  RC = ProcessParms(CmdArgs)
  If RC <> "00" Then
    GoTo DoneMain
  End If
  If HelpReq Then
    PrintHelp()
  Else
    ' Stdin is read once, before both outputs, so the email and the event log get the same text.
    If StdInput Then strStdIn = GetStdin()
    If ActRec.SendEmail Then
      TStr = SendEmailMsg()
      ' An email failure does not stop the event-log write; if both fail, RC ends as "22".
      If TStr <> "" Then RC = "21"
    End If ' end Email if
    If ActRec.WriteEventLog Then
      TStr = WriteEventLog()
      If TStr <> "" Then RC = "22"
    End If ' end Write event log if
  End If
DoneMain:
  ' The pause is skipped when stdin was consumed as report input, because ReadLine would then read
  ' from the piped data.
  If RC <> "00" And DebugMode = True And StdInput = False Then
    Console.WriteLine("Press enter to continue.")
    Console.ReadLine()
  End If
  ' Any failure code collapses to exit code 1, e.g. "21" returns 1.
  If RC = "00" Then
    Return 0
  Else
    Return 1
  End If
End Function

Public Sub GlobalErrHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
  Dim e As Exception = CType(args.ExceptionObject, Exception)
  ' Printing directly avoids re-entering ProcessError when the exception came from inside it.
  If GErrProcName = "ProcessError" Then
    Console.WriteLine("Unhandled exception occured: " & e.Message & vbNewLine & e.StackTrace)
  Else
    ProcessError("Unhandled exception occured: " & e.Message & vbNewLine & e.StackTrace)
  End If
End Sub

''' <summary>
''' Walks the arguments with a GoTo loop, where each switch must be exactly two characters and
''' value-taking switches consume the next argument. For the arguments "-f", "Load", "-d": F reads
''' "Load" and moves ArgNum from 1 to 2, D sets DebugMode and moves ArgNum to 3, and 3 &gt; NumArgs
''' 2 ends the loop. Switches are upper-cased but values are not, and a repeated switch keeps its
''' last value.
''' </summary>
Private Function ProcessParms(ByVal CmdArgs() As String) As String
  Dim ReqsMet As Boolean
  Dim CmdArg As String
  Dim Parm As String
  ReqsMet = False
  RC = "00"
  If NumArgs < 0 Then
    HelpReq = True
    Return RC
  End If
  ArgNum = 0
Loop1:
  If ReqsMet = True Then GoTo DoneMain
  If ArgNum > NumArgs Then GoTo DoneMain
  CmdArg = UCase(Trim(CmdArgs(ArgNum)))
  ArgNum = ArgNum + 1
  ' A help request stops parsing at once and skips the required-field checks.
  If CmdArg = "/?" Or CmdArg = "-?" Then 'Print help request
    HelpReq = True
    RC = "00"
    GoTo DoneMain
  ElseIf Len(CmdArg) <> 2 Then
    ProcessError("Error: Parameter must be in the format -x")
    RC = "10"
    Return RC
  ElseIf Mid(CmdArg, 1, 1) <> "-" Then
    ProcessError("Error: Parameter must be in the format -x")
    RC = "10"
    Return RC
  Else
    Parm = Mid(CmdArg, 2, 1)
    Select Case Parm
        Case "F"    'Function Name
          TStr = EditF(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          FunctionName = ParmVal
        Case "S"
          TStr = EditS(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          StepName = ParmVal
        Case "E"
          TStr = EditE(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          ErrorLevel = ParmVal
        Case "M"
          TStr = EditM(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          OptMsg = ParmVal
        Case "A"
          TStr = EditA(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          ActionID = ParmVal
        Case "D"
          TStr = EditD(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          DebugMode = True
        Case "I"
          TStr = EditI(CmdArgs)
          If TStr <> "" Then
            ProcessError(TStr)
            RC = "10"
            Return RC
          End If
          StdInput = True
        Case Else
          ProcessError("Error, Invalid Parameter: " & Parm)
          RC = "10"
          Return RC
      End Select
  End If
  GoTo Loop1
  'We now have all of the options read in. Check to make sure that required fields are present...
  '  and we are ready to process.
DoneMain:
  ' These checks run only after every argument is read, so the order of switches does not matter.
  If HelpReq Then Return RC    'If helping, everything else is OK
  If Trim(FunctionName) = "" Then
    ProcessError("Function Name cannot be blank.")
    RC = "10"
    Return RC
  End If
  If Trim(StepName) = "" Then
    ProcessError("Step Name cannot be blank.")
    RC = "10"
    Return RC
  End If
  If Trim(ErrorLevel) = "" Then
    ProcessError("Error Level cannot be blank.")
    RC = "10"
    Return RC
  End If
  If Trim(ActionID) = "" Then
    ProcessError("Action ID cannot be blank.")
    RC = "10"
    Return RC
  End If
  Dim ActFile As String
  Dim DataPath As String
  TStr = BatUtil.GetSet(DataPath, BatUtil.regDataPath, False)
  ' With DataPath "C:\Data" and ActionID "Nightly", this gives "C:\Data\" & ActionDir & "\Nightly"
  ' & ActionSuffix.
  ActFile = DataPath & "\" & BatUtil.ActionDir & "\" & ActionID & BatUtil.ActionSuffix
  ActRec = BatUtil.GetActionID(ActFile)
  ' GetActionID reports failure through BatUtil.EMsg rather than through its return value.
  If BatUtil.EMsg <> "" Then
    ProcessError(BatUtil.EMsg)
    RC = "10"
    Return RC
  End If
  'Move in the default email SMTP server if the user didn't specify something else.
  If ActRec.EmailSMTPSvr = "" Then
    ActRec.EmailSMTPSvr = SMTPServer
  End If
  RC = "00"
  Return RC
End Function

''' <summary>
''' Takes the argument at ArgNum as the value and moves past it. It fails only when the switch was
''' the last argument, and a value that starts with "-" is accepted as is.
''' </summary>
Private Function GetParmArg(ByVal CmdArgs() As String) As String
  If ArgNum > NumArgs Then
    Return "Error, Parameter requires a specified value following it."
  Else
    ParmVal = CmdArgs(ArgNum)
    ArgNum = ArgNum + 1
    Return ""
  End If
End Function

Private Function EditF(ByVal CmdArgs() As String) As String
  Dim TStr As String
  TStr = GetParmArg(CmdArgs)
  If TStr <> "" Then Return TStr
  Return ""
End Function
Private Function EditS(ByVal CmdArgs() As String) As String
  Dim TStr As String
  TStr = GetParmArg(CmdArgs)
  If TStr <> "" Then Return TStr
  Return ""
End Function
Private Function EditE(ByVal CmdArgs() As String) As String
  Dim TStr As String
  TStr = GetParmArg(CmdArgs)
  If TStr <> "" Then Return TStr
  Return ""
End Function
Private Function EditM(ByVal CmdArgs() As String) As String
  Dim TStr As String
  TStr = GetParmArg(CmdArgs)
  If TStr <> "" Then Return TStr
  Return ""
End Function
Private Function EditA(ByVal CmdArgs() As String) As String
  Dim TStr As String
  TStr = GetParmArg(CmdArgs)
  If TStr <> "" Then Return TStr
  Return ""
End Function
Private Function EditD(ByVal CmdArgs() As String) As String
  Return ""
End Function
Private Function EditI(ByVal CmdArgs() As String) As String
  Return ""
End Function

Private Sub PrintHelp()
  Console.WriteLine("Usage: BatWatch -F function -S step -E errLvl -A actionID ")
  Console.WriteLine("                [-M message] [-I]")
  Console.WriteLine("")
  Console.WriteLine("Required:")
  Console.WriteLine("    -F function    Function (file name, etc.) name to report.")
  Console.WriteLine("    -S step        Step name within the function to report.")
  Console.WriteLine("    -E errLvl      DOS errorlevel to report.")
  Console.WriteLine("    -A actionID    File (no suffix) in subdir \ActionIDs containing options.")
  Console.WriteLine("Optional:")
  Console.WriteLine("    -M message     Optional message to report.")
  Console.WriteLine("    -I             Stdin contains information to report.")
  Console.WriteLine("")
End Sub

Private Function SendEmailMsg() As String
  'This routine sends an email msg and returns the results
  'Parms: None
  'Uses: EmailMsg
  'Sets: EmailMsg: Msg to be emailed
  Dim TStr As String
  ' The body is built in the shared EmailMsg with the same layout as WriteEventLog, except that
  ' the stdin text gets no trailing newline here.
  EmailMsg = "Date/Time: " & BatUtil.BldDateLine(CurrentDate) & vbNewLine
  EmailMsg = EmailMsg & "From System: " & SysName & vbNewLine
  EmailMsg = EmailMsg & "User ID: " & UserName & vbNewLine
  EmailMsg = EmailMsg & "Function Name: " & FunctionName & vbNewLine
  EmailMsg = EmailMsg & "Step Name: " & StepName & vbNewLine
  EmailMsg = EmailMsg & "Error Level: " & ErrorLevel & vbNewLine
  If OptMsg <> "" Then
    EmailMsg = EmailMsg & "Message: " & OptMsg & vbNewLine
  End If
  If StdInput Then
    EmailMsg = EmailMsg & "Command Output: " & vbNewLine
    EmailMsg = EmailMsg & strStdIn
  End If
  ' A port of 0 selects EmailMsgMM; any other port uses EmailMsg with the record's log flag.
  If ActRec.EmailSMTPPort = 0 Then
    TStr = BatUtil.EmailMsgMM(ActRec, EmailMsg)
  Else
    TStr = BatUtil.EmailMsg(ActRec, EmailMsg, True, ActRec.EmailWriteLog)
  End If
  If TStr <> "" Then
    ProcessError("Email send error:" & TStr)
    ' Main only tests for a non-empty result and maps it to "21".
    SendEmailMsg = "10"
  Else
    SendEmailMsg = ""
  End If
End Function

Private Function WriteEventLog() As String
  'This routine writes an event log entry
  'Parms: None
  'Uses: EmailMsg
  'Sets: EmailMsg: Msg to be written
  Dim eTmp As EventLogEntryType
  Dim evLog As EventLog
  eTmp = ActRec.EventType
  EmailMsg = "Date/Time: " & BatUtil.BldDateLine(CurrentDate) & vbNewLine
  EmailMsg = EmailMsg & "From System: " & SysName & vbNewLine
  EmailMsg = EmailMsg & "User ID: " & UserName & vbNewLine
  EmailMsg = EmailMsg & "Function Name: " & FunctionName & vbNewLine
  EmailMsg = EmailMsg & "Step Name: " & StepName & vbNewLine
  EmailMsg = EmailMsg & "Error Level: " & ErrorLevel & vbNewLine
  If OptMsg <> "" Then
    EmailMsg = EmailMsg & "Message: " & OptMsg & vbNewLine
  End If
  If StdInput Then
    EmailMsg = EmailMsg & "Command Output: " & vbNewLine
    EmailMsg = EmailMsg & strStdIn & vbNewLine
  End If
  evLog = New EventLog
  ' Each EventLog property is set only when the action record supplies a non-blank value.
  If ActRec.EventLogName <> "" Then evLog.Log = ActRec.EventLogName
  If ActRec.EventMachineName <> "" Then evLog.MachineName = ActRec.EventMachineName
  If ActRec.EventSource <> "" Then evLog.Source = ActRec.EventSource
  Try
    ' Write failures are caught here and turned into "10", which Main maps to "22".
    evLog.WriteEntry(EmailMsg, eTmp)
  Catch e As Exception
    ProcessError("Error writing to Event Log:" & e.Message)
    Return "10"
  End Try
  Return ""
End Function

Private Function GetStdin()
  'Parms: None
  'Uses: conIn
  'Sets: None
  Dim strInput As String
  Dim inByte As Integer
  ' Reads one character at a time until Read returns -1 at end of input.
  Do
    inByte = conIn.Read
    If inByte = -1 Then Exit Do
    strInput = strInput & ChrW(inByte)
  Loop
  GetStdin = strInput
End Function

Private Function GetRegSettings() As String
  'Read the registry for default settings.
  TStr = BatUtil.GetSet(SMTPServer, BatUtil.regSMTPServer, True)
  ' A non-empty result is error text; it is reported and turned into code "10".
  If TStr <> "" Then
    ProcessError(TStr)
    Return "10"
  Else
    Return "00"
  End If
End Function

'=========================================================================
' Methods for everyday utility
'=========================================================================
Private Sub ProcessError(ByVal inMsg As String)
  'Writes error messages to the defined location(s)
  'Parms: Message to be written
  'Uses:  None
  'Sets:  None
  GErrProcName = "ProcessError"
  ' The guard flag brackets the ProcessMsg call so an unhandled exception raised inside it is
  ' printed rather than re-reported.
  BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Error)
  GErrProcName = ""
End Sub
Private Sub ProcessWarning(ByVal inMsg As String)
  'Writes warning messages to the defined location(s)
  'Parms: Message to be written
  'Uses:  None
  'Sets:  None
  BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Warning)
End Sub
Private Sub ProcessInfo(ByVal inMsg As String)
  'Writes informational messages to the defined location(s)
  'Parms: Message to be written
  'Uses:  None
  'Sets:  None
  BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Information)
End Sub
''' <summary>
''' Prefixes every error, warning and info message; the function and step lines are blank for errors
''' raised before parsing.
''' </summary>
Private Function ProcessHdr() As String
  'Builds a standard msg line
  'Parms:  None
  'Uses:   None
  'Sets:   None
  Dim outStr As String
  ' The machine name is read again here instead of using SysName.
  outStr = outStr & "Machine Name: " & System.Environment.MachineName() & vbNewLine  ' Do this directly
  outStr = outStr & "Function Name: " & FunctionName & vbNewLine
  outStr = outStr & "Step Name: " & StepName & vbNewLine
  Return outStr
End Function
End Module
