Imports System.IO
Imports BatWatchFunctions
Imports System.Data.SqlClient

Module Module1

    Public TStr, TStr2 As String
    Public BatUtil As New BatWatchFunctions.BatWatchFunctions()
    Public FileWriteDate, TDate As Date
    Public FileSize As Long
    Public ArgNum, NumArgs As Integer
    Public ParmVal, ParmUnit As String
    Public ParmAmt As Long
    Public FileName As String
    Public SMTPServer As String
    Public HelpReq As Boolean
    Public ElapsedTime As Long
    Public MinSize As Long
    Public DebugMode As Boolean
    Public RC As String
    Public SysName As String = System.Environment.MachineName
    Public UserName As String = System.Environment.UserName
    ''' <summary>
    ''' The time is captured once at startup, so the age cutoff is measured from program start, not
    ''' from when the check runs.
    ''' </summary>
    Public CurrentDate As Date = System.DateTime.Now
    Public conIn As System.IO.TextReader = System.Console.In
    Public conErr As System.IO.TextWriter = System.Console.Error
    Public currentDomain As AppDomain = AppDomain.CurrentDomain
    Public GErrProcName As String


    Function Main(ByVal CmdArgs() As String) As Integer

        AddHandler currentDomain.UnhandledException, AddressOf GlobalErrHandler

        'Initialize return code variable before calling GetRegSettings for event logging
        RC = "00"
        'Once SysSettings are set, we can set the event log function
        BatUtil.evLogFunction = "BatWatchFileChk"

        ' GetRegSettings sets RC to "DB" internally, but this assignment replaces it with the
        ' returned value.
        RC = GetRegSettings()
        If RC <> "00" Then GoTo MainExit

        Dim objFileInfo As System.IO.FileInfo

        'Echo the Temp directory to screen if not blank, this way the user
        'knows that a non-standard registry setting is in effect(temp).
        TStr = BatUtil.ChkRegP(BatUtil.regTempPW, True)
        If TStr <> "" Then GoTo MainExit

        'Subtract 1 from arg array to work with UBound
        NumArgs = UBound(CmdArgs)

        'Initialize variables
        FileName = ""
        MinSize = 0
        ElapsedTime = 0
        DebugMode = False
        HelpReq = False

        'Process parms - if an error occurs, print a message & exit
        RC = ProcessParms(CmdArgs)
        If RC <> "00" Then GoTo MainExit

        If HelpReq Then
            PrintHelp()
            GoTo MainExit
        End If

        'Process the request
        'Retrieve the attributes if file exists
        Try
            objFileInfo = New System.IO.FileInfo(FileName)
        Catch ex As Exception
            ProcessError("Error retrieving " & FileName & " attributes:" & ex.Message)
            GoTo MainExit
        End Try

        'Check for existence of file - send error if file is not found.
        If Not objFileInfo.Exists Then
            ' Check failures are written only to standard error. They do not pass through
            ' ProcessError or the BatUtil message routine.
            conErr.WriteLine("BatWatchFileChk: File not found, " & FileName)
            RC = "10"
            GoTo MainExit
        End If

        'Retrieve size and write date
        FileSize = objFileInfo.Length
        ' LastWriteTime is local time, matching DateTime.Now used for CurrentDate.
        FileWriteDate = objFileInfo.LastWriteTime

        If MinSize > 0 Then
            ' A file exactly MinSize bytes long passes. A MinSize of 0 skips this check entirely.
            If MinSize > FileSize Then
                conErr.WriteLine("BatWatchFileChk: File size error, " & FileSize & " < minimum (" & MinSize & ")")
                RC = "10"
            End If
        End If

        ' Both checks run even if the size check already failed, so both messages can be printed.
        ' Either one sets RC to "10".
        If ElapsedTime > 0 Then
            'Calc the oldest allowed file date to check
            Dim ts1 As TimeSpan
            ' TimeSpan counts 100-nanosecond ticks, so 10,000,000 ticks make one second. For
            ' example, ElapsedTime 3600 gives 36,000,000,000 ticks, which is one hour. The Double
            ' product is converted to Long for the constructor.
            ts1 = New TimeSpan(10000000.0 * ElapsedTime)

            'subtract the time(converted in seconds) from the current timestamp
            TDate = CurrentDate.Subtract(ts1)
            ' Example: -T 60M gives ElapsedTime 3600 and a cutoff of one hour before start. A file
            ' last written two hours ago fails, and one written at exactly the cutoff passes.
            If TDate > FileWriteDate Then
                conErr.WriteLine("BatWatchFileChk: File write date error, " & FileWriteDate.ToString & " < minimum (" & TDate.ToString & ")")
                RC = "10"
            End If
        End If

MainExit:
        ' Pausing only on failure lets a debug run read the error before the console closes.
        If RC <> "00" And DebugMode Then
            System.Console.WriteLine("Press enter to continue.")
            System.Console.ReadLine()
        End If

        ' Any RC other than "00" becomes exit code 1. That includes "10" and any code
        ' GetRegSettings might return.
        If RC = "00" Then
            Main = 0
        Else
            Main = 1
        End If

    End Function


    ''' <summary>
    ''' Unhandled exceptions are routed to ProcessError, except when GErrProcName is "ProcessError".
    ''' In that case they go only to the console, which avoids re-entering the failing routine.
    ''' </summary>
    Public Sub GlobalErrHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim ex As Exception = CType(args.ExceptionObject, Exception)

        'DO NOT call ProcessError to avoid nested loops - BatUtil's evLogFunction var is set to the applname
        If GErrProcName = "ProcessError" Then
            System.Console.WriteLine("Unhandled exception occured: " & ex.Message & vbCrLf & ex.StackTrace)
        Else
            ProcessError("Unhandled exception occured: " & ex.Message & vbCrLf & ex.StackTrace)
        End If
    End Sub


    Private Function ProcessParms(ByVal CmdArgs() As String) As String

        Dim EndOfParms As Boolean = False
        Dim ParmPrefix, Parm As String

        'Set successful RC
        RC = "00"

        'If no args or /? or -? is passed, print the help screen
        If NumArgs < 0 Then
            HelpReq = True
            ProcessParms = RC
            Exit Function
        End If

        'Loop until all parms are processed
        ArgNum = 0
        While Not EndOfParms
            'If we have read past the last arg, exit the loop
            If ArgNum > NumArgs Then Exit While

            ' Flags are trimmed and uppercased, so -f and -F are the same. The value that follows
            ' is read raw by GetParmArg, so the file name keeps its case.
            Parm = UCase(Trim(CmdArgs(ArgNum)))
            'Increment to the next array argument
            ArgNum += 1
            ' Help stops parsing at once. Flags before it have already been applied, and flags
            ' after it are ignored.
            If Parm = "/?" Or Parm = "-?" Then
                HelpReq = True
                Return "00"
            End If

            'check for - prefix
            If Len(Parm) <> 2 Then
                ProcessError("Error: Parameter must be in the format -x")
                Return "10"
            End If

            If Mid(Parm, 1, 1) <> "-" Then
                ProcessError("Error: Parameter must be in the format -x")
                Return "10"
            End If

            'Get the 2nd character and capitalize it
            ParmPrefix = Mid(Parm, 2, 1)

            'If the value needs validated (size, time, etc.) call the appropriate sub.
            'If the value just needs copied to the parm var, do so without calling a function.
            'Verify the parameter is there, and it is a valid parm. If not, print the help screen.
            Select Case ParmPrefix

                Case Is = "F"
                    TStr = EditF(CmdArgs)
                    If TStr <> "" Then
                        ProcessError(TStr)
                        Return "10"
                    End If
                    ' A repeated -F overwrites the earlier one; the last value wins.
                    FileName = ParmVal

                Case Is = "S"
                    TStr = EditS(CmdArgs)
                    If TStr <> "" Then
                        ProcessError(TStr)
                        Return "10"
                    End If
                    'ParmAmt is the size in bytes
                    Select Case ParmUnit
                        Case Is = "K"
                            ' Example: -S 100K gives 100 * 1024 = 102,400 bytes.
                            MinSize = ParmAmt * 1024
                        Case Is = "M"
                            ' The Double product is converted back to Long when it is stored in
                            ' MinSize.
                            MinSize = ParmAmt * 1048576.0
                        Case Is = "G"
                            MinSize = ParmAmt * 1073741824.0
                        Case Else
                            MinSize = ParmAmt
                    End Select

                Case Is = "T"
                    TStr = EditT(CmdArgs)
                    If TStr <> "" Then
                        ProcessError(TStr)
                        Return "10"
                    End If
                    'ParmAmt is the time in seconds
                    Select Case ParmUnit
                        Case Is = "M"
                            ' Example: -T 60M gives 60 * 60 = 3600 seconds.
                            ElapsedTime = ParmAmt * 60
                        Case Is = "H"
                            ElapsedTime = ParmAmt * 3600
                        Case Is = "D"
                            ElapsedTime = ParmAmt * 86400
                        Case Is = "W"
                            ElapsedTime = ParmAmt * 604800
                        Case Else
                            ElapsedTime = ParmAmt
                    End Select

                Case Is = "D"
                    TStr = EditD(CmdArgs)
                    If TStr <> "" Then
                        ProcessError(TStr)
                        Return "10"
                    End If
                    DebugMode = True

                Case Else
                    'Error, invalid parm
                    ProcessError("Error, Invalid Parameter: " & ParmPrefix)
                    Return "10"

            End Select

        End While

        If HelpReq Then
            Return RC
        End If

        'Make File Name mandatory
        If Trim(FileName) = "" Then
            ProcessError("File Name cannot be blank.")
            Return "10"
        End If

        'Successful end
        Return "00"

    End Function


    ''' <summary>
    ''' This consumes the next argument as the flag's value and advances ArgNum, so the value is not
    ''' parsed as a flag. It is an error when the flag is the last argument.
    ''' </summary>
    Private Function GetParmArg(ByVal CmdArgs() As String) As String
        If ArgNum > NumArgs Then
            Return "Error, Parameter requires a specified value following it."
        Else
            ParmVal = CmdArgs(ArgNum)
            ArgNum += 1
            Return ""
        End If
    End Function


    Private Function EditF(ByVal CmdArgs() As String) As String

        Dim TStr As String

        'Get the Parm value
        TStr = GetParmArg(CmdArgs)
        If TStr <> "" Then Return (TStr)
        Return ("")
    End Function


    Private Function EditS(ByVal CmdArgs() As String) As String
        'Verify the 3rd number is a valid number with optional unit.
        'Return an error if invalid.

        Dim TStr, TStr2, TEdit As String
        Dim TNum, TLimit As Long

        'Get the Parm value
        TStr = GetParmArg(CmdArgs)
        If TStr <> "" Then Return (TStr)

        'Set max limit to stop before max number (9 * 1073741824000 = 9663676416000)
        TLimit = 1073741824000

        'Get the value and multiplyer (last char if nonnumeric)
        'If last char is numeric then only digits were entered.
        'Use default multiplyer based on units
        If InStr("0123456789", Right(ParmVal, 1)) > 0 Then
            TStr = ParmVal
        Else
            TStr2 = Mid(ParmVal, ParmVal.Length, 1)
            'Verify the remaining string is all numeric (other than last char)
            If ParmVal.Length < 2 Then Return ("Size - Format must be nnnn or nnnnU.")
            TStr = Mid(ParmVal, 1, ParmVal.Length - 1)
        End If

        ' When the last character is a digit, TStr2 is never assigned, and VB string comparison
        ' treats Nothing as equal to "". That way a value with no unit matches the empty case.
        Select Case UCase(TStr2)
            Case Is = "B", Is = "K", Is = "M", Is = "G", Is = ""
            Case Else
                Return ("Size - Unit if specified must be B, K, M, or G.")
        End Select

        'Verify the value before the unit is numeric
        TEdit = BatUtil.CheckDigits(TStr)
        If TEdit <> "" Then Return ("Size - " & TEdit)

        'Set the multiplyer based on unit
        Select Case UCase(TStr2)
            Case Is = "K"
                ' The scaled value is used only for the limit check below. It is converted to Long
                ' on assignment.
                TNum = CDbl(TStr) * 1024
            Case Is = "M"
                TNum = CDbl(TStr) * 1048576
            Case Is = "G"
                TNum = CDbl(TStr) * 1073741824
            Case Else
                TNum = CLng(TStr)
        End Select

        'Verify max value based on number of GB
        If TNum > TLimit Then
            Return ("Size - Calculated value (" & TNum & ") > maximum allowed (" & TLimit & ").")
        End If

        'Passed edits. Store values to be validated (converted) later
        ParmAmt = CLng(TStr)
        ParmUnit = UCase(TStr2)

        Return ("")
    End Function

    Private Function EditT(ByVal CmdArgs() As String) As String
        'Verify the 3rd number is a valid number with optional unit.
        'Return an error if invalid.

        Dim TStr, TStr2, TEdit As String
        Dim TNum, TLimit As Long

        'Get the Parm value
        TStr = GetParmArg(CmdArgs)
        If TStr <> "" Then Return (TStr)

        'Set max limit to stop before max number
        TLimit = 3144960000

        'Get the value and multiplyer (last char if nonnumeric)
        'If last char is numeric then only digits were entered.
        'Use default multiplyer based on units
        If InStr("0123456789", Right(ParmVal, 1)) > 0 Then
            TStr = ParmVal
        Else
            TStr2 = Mid(ParmVal, ParmVal.Length, 1)
            'Verify the remaining string is all numeric (other than last char)
            If ParmVal.Length < 2 Then Return ("Time - Format must be nnnn or nnnnU.")
            TStr = Mid(ParmVal, 1, ParmVal.Length - 1)
        End If

        Select Case UCase(TStr2)
            ' "S" is accepted here and falls to Case Else below, so it is treated the same as no
            ' unit (seconds).
            Case Is = "S", Is = "M", Is = "H", Is = "D", Is = "W", Is = ""
            Case Else
                Return ("Time - Unit if specified must be S, M, H, D, or W.")
        End Select

        'Verify the value before the unit is numeric
        TEdit = BatUtil.CheckDigits(TStr)
        If TEdit <> "" Then Return ("Time - " & TEdit)

        'Set the multiplyer based on unit
        Select Case UCase(TStr2)
            Case Is = "M"
                TNum = CDbl(TStr) * 60
            Case Is = "H"
                TNum = CDbl(TStr) * 3600
            Case Is = "D"
                TNum = CDbl(TStr) * 86400
            Case Is = "W"
                TNum = CDbl(TStr) * 604800
            Case Else
                TNum = CLng(TStr)
        End Select

        'Verify max value of seconds
        If TNum > TLimit Then
            Return ("Time - Calculated seconds (" & TNum & ") > maximum allowed (" & TLimit & ").")
        End If

        'Passed edits. Store values to be validated (converted) later
        ParmAmt = CLng(TStr)
        ParmUnit = UCase(TStr2)

        Return ("")

    End Function

    ''' <summary>
    ''' -D takes no value, so it consumes no argument.
    ''' </summary>
    Private Function EditD(ByVal CmdArgs() As String) As String

        Return ""
    End Function

    Private Sub PrintHelp()

        System.Console.WriteLine("Usage: BatWatchFileChk -F file -S size[u] -T time[u]")
        System.Console.WriteLine("")
        System.Console.WriteLine("Required:")
        System.Console.WriteLine("    -F file        File name to check. Include path if needed.")
        System.Console.WriteLine("    -S size[u]     Minimum file size. If the file is smaller, an error is sent.")
        System.Console.WriteLine("                   0=no check performed.")
        System.Console.WriteLine("                   Optional Units: B-bytes (dft), K-kilo, M-mega, G-giga")
        System.Console.WriteLine("    -T time[u]     Minimum elapsed time. This value is subtracted")
        System.Console.WriteLine("                   from the current time. If the file change date is less ")
        System.Console.WriteLine("                   than the calculated time, an error is sent.               ")
        System.Console.WriteLine("                   0=no check performed, 1=1 second ago, etc.")
        System.Console.WriteLine("                   Optional Units: S-sec (dft), M-min, H-hours, D-days, W-weeks")
        System.Console.WriteLine("Example: BatWatchFileChk -F C:\myfile.dat -S 100K -T 60M")
        System.Console.WriteLine("")

    End Sub

    Private Function GetRegSettings() As String
        Dim TStr As String

        'Set return code variable - a GOTO branches to the end of application
        RC = "DB"

        'Get the SMTPServer connection string from the registry
        TStr = BatUtil.GetSet(SMTPServer, BatUtil.regSMTPServer, True)
        ' Any non-empty message from GetSet stops the program with RC "10".
        If TStr <> "" Then
            Return "10"
        End If

        'passed edits
        Return "00"

    End Function


    Private Sub ProcessError(ByVal inMsg As String)
        ' Each logged message starts with a header line giving the machine name.
        GErrProcName = "ProcessError"
        BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Error)
        GErrProcName = ""
    End Sub

    Private Sub ProcessWarning(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Warning)
    End Sub
    Private Sub ProcessInfo(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Information)
    End Sub

    Private Function ProcessHdr() As String
        Dim outStr As String
        outStr = outStr & "Machine Name: " & System.Environment.MachineName & vbCrLf
        Return outStr
    End Function

End Module
