' Runs a console command that loads stored settings, parses dash-prefixed arguments and sends one
' signal, returning 0 on success and 1 on failure. Main calls GetRegSettings first, then
' ProcessParms, then either PrintHelp or SendSignal. Each step reports success as the string "00"
' and failure as "10", or as a non-empty message. State passes through the module-level fields:
' ProcessParms and GetParmArg share the ArgNum/NumArgs cursor, and each Edit function hands its
' value back in ParmVal.
Imports System.IO
Imports System.Net.Sockets
Module Module1

    Private EMsg As String
    Public TStr As String
    Public TStr2 As String
    Public TDec As Decimal
    Public TDec2 As Decimal
    Public ArgNum As Integer
    Public NumArgs As Integer
    Public ParmVal As String
    Public BatUtil As New BatWatchFunctions.BatWatchFunctions
    Public SysName As String = Environment.MachineName
    Public DeadlineName As String
    Public ItemName As String
    Public UserName As String = Environment.UserName
    ''' <summary>
    ''' The trailing blank from Space(1) stays part of the name that SendSignal passes to
    ''' BatUtil.GetPacket.
    ''' </summary>
    Public TaskName As String = "BatWatchSig" + Space(1)
    Public CurrentDate As Date = Date.Now()
    Public conIn As TextReader = Console.In
    Public conErr As TextWriter = Console.Error
    Public FunctionName As String
    Public StepName As String
    Public ServerName As String
    Public OptMsg As String
    Public ActRec As New BatWatchFunctions.ActionRec
    Public PortNum As Integer
    Public SvrPortNum As Integer
    Public SigRelay As Boolean
    Public SvrAdptAddr As String
    Public HelpReq As Boolean
    Public SMTPServer As String
    Public SigSvrName As String
    Public SigSvrPort As Integer
    Public EmailMsg As String
    Public DebugMode As Boolean
    Public RC As String
    Public strStdIn As String
    Public SvrLogFile As String

    Public Function Main(ByVal CmdArgs() As String) As Integer
        RC = "00"
        BatUtil.evLogFunction = "BatWatchSignal"
        'Get settings from the registry
        RC = GetRegSettings()
        If RC <> "00" Then
            GoTo MainExit
        End If
        ' A non-empty result ends the run before any argument is parsed; RC is still "00" at this
        ' point, so Main returns 0.
        TStr = BatUtil.ChkRegP(BatUtil.regTempPW, True)
        If TStr <> "" Then
            GoTo MainExit
        End If
        'Process any parms passed in to override config file settings
        NumArgs = UBound(CmdArgs)
        DeadlineName = ""
        ItemName = ""
        ' The registry defaults are copied in only after GetRegSettings has filled SigSvrName and
        ' SigSvrPort; -S and -P then overwrite them.
        ServerName = SigSvrName
        PortNum = SigSvrPort
        OptMsg = ""
        DebugMode = False
        HelpReq = False
        RC = ProcessParms(CmdArgs)
        If RC <> "00" Then
            GoTo MainExit
        End If
        If HelpReq = True Then
            PrintHelp()
            GoTo MainExit
        End If
        'Send the signal to the system
        TStr = SendSignal()
        If TStr <> "" Then
            ' SendSignal also returns empty when direct delivery failed but the relay succeeded,
            ' so only an unrelayed failure reaches this branch.
            RC = "10"
            GoTo MainExit
        End If
MainExit:
        ' Pauses only in debug mode after a failure, holding the console open until Enter is
        ' pressed.
        If Not (RC = "00") And DebugMode = True Then
            Console.WriteLine("Press enter to continue.")
            Console.ReadLine()
        End If
        If RC = "00" Then
            Return 0
        Else
            Return 1
        End If
    End Function

    '**************************************************************************
    ' Process Parameters (Command line arguments). All must be specified with
    ' a minus sign (-). 
    '**************************************************************************
    Private Function ProcessParms(ByVal CmdArgs() As String) As String
        Dim DoneWithParsing As Boolean = False
        Dim ParmCode As String
        Dim ParmText As String
        RC = "00"
        ' With no arguments at all, the help text is printed and the required-name checks are
        ' skipped.
        If NumArgs < 0 Then
            HelpReq = True
            Return RC
        End If
        ArgNum = 0
        Do While DoneWithParsing = False
            If ArgNum > NumArgs Then
                GoTo CheckParms
            End If
            ' Only the option code is upper-cased here, so -d matches "D"; values read by
            ' GetParmArg keep their original case and spacing.
            ParmText = UCase(Trim(CmdArgs(ArgNum)))
            ArgNum = ArgNum + 1

            ' Help returns at once, ignoring any later arguments and the blank-name checks at
            ' CheckParms.
            If ParmText = "/?" Or ParmText = "-?" Then
                HelpReq = True
                Return "00"
            End If

            ' The check rejects "-DX" (length 3) here; "xD" has length 2 and is caught by the dash
            ' check below.
            If Len(ParmText) <> 2 Then
                ProcessError("Error: Parameter must be in the format -x")
                Return ("10")
            End If
            If Mid(ParmText, 1, 1) <> "-" Then
                ProcessError("Error: Parameter must be in the format -x")
                Return ("10")
            End If
            ParmCode = Mid(ParmText, 2, 1)
            ' Options may repeat, and the last one wins: "-D A -D B" leaves DeadlineName as "B".
            Select Case ParmCode
                Case "D"
                    ' Each Edit call consumes the argument after the option by calling GetParmArg,
                    ' which advances ArgNum and leaves the value in ParmVal for the assignment
                    ' after the error check.
                    TStr = EditD(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    DeadlineName = ParmVal
                Case "I"
                    TStr = EditI(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    ItemName = ParmVal
                Case "S"
                    TStr = EditS(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    ServerName = ParmVal
                Case "P"
                    TStr = EditP(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    ' EditP has already passed ParmVal through BatUtil.CheckDigits before this
                    ' conversion runs.
                    PortNum = CInt(ParmVal)
                Case "F"
                    TStr = EditF(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    FunctionName = ParmVal
                Case "T"
                    TStr = EditT(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    StepName = ParmVal
                Case "M"
                    TStr = EditM(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    OptMsg = ParmVal
                Case "E"
                    TStr = EditE(CmdArgs)
                    If TStr = "" Then
                    Else
                        ProcessError(TStr)
                        Return "10"
                    End If
                    ' -E takes no value, so it only switches on DebugMode, which pauses the
                    ' console on failure and is passed to BatUtil.BuildPacket.
                    DebugMode = True
                Case Else
                    ProcessError("Error, Invalid Parameter: " + ParmCode)
                    Return "10"
            End Select
        Loop
' Reached only when the argument cursor runs past the last index, so every option has been
' consumed.
CheckParms:
        '
        '   Check set of parms for completeness
        '
        If Trim(DeadlineName) = "" Then
            ProcessError("Deadline name cannot be blank.")
            Return "10"
        End If
        If Trim(ItemName) = "" Then
            ProcessError("Item name cannot be blank.")
            Return "10"
        End If
        ' A blank or all-space -S value falls back to the local machine name.
        If Trim(ServerName) = "" Then
            ServerName = Environment.MachineName
        End If
        Return "00"
    End Function

    '**************************************************************************
    '   Process subfunctions for parameters.
    '**************************************************************************
    Private Function GetParmArg(ByVal CmdArgs() As String) As String
        ' Example: for the arguments "-D", "X", NumArgs is 1; after "-D" is read, ArgNum is 1, so
        ' "X" is taken and ArgNum becomes 2, which ends the loop. A trailing "-D" alone gives
        ' ArgNum 1 against NumArgs 0 and returns this message.
        If ArgNum > NumArgs Then
            Return "Error, Parameter requires a specified value following it."
        End If
        ' The value is taken verbatim, even if it starts with a dash: "-D -I" makes the deadline
        ' name "-I".
        ParmVal = CmdArgs(ArgNum)
        ArgNum = ArgNum + 1
        Return ""
    End Function

    Private Function EditD(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'D -Deadline Name
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    Private Function EditI(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'I -Item Name
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    Private Function EditS(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'S -Server Name
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    Private Function EditP(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'P -TCP Port Num
        If TStr <> "" Then
            Return TStr
        End If
        ' A non-empty message from BatUtil.CheckDigits is returned as the error, which stops
        ' ProcessParms before CInt runs.
        TStr = BatUtil.CheckDigits(ParmVal)
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    Private Function EditF(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'F -FunctionName
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    Private Function EditT(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'T -Step Name
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    Private Function EditM(ByVal CmdArgs() As String) As String
        Dim TStr As String = GetParmArg(CmdArgs)                            'M -batch misc action
        If TStr <> "" Then
            Return TStr
        End If
        Return ("")
    End Function

    ''' <summary>
    ''' Always succeeds and consumes no argument, so the next token is read as an option.
    ''' </summary>
    Private Function EditE(ByVal CmdArgs() As String) As String
        Return ("")
    End Function
End Module
