' Holds the service's shared state and helpers: registry settings read through BatUtil, a
' last-processed date kept in a one-line file, and error, warning and information reporting.
' SetLastProcDate and GetLastProcDate build their file path from DataPath, so it must hold the
' data folder before either is called. Every report is prefixed with the machine name and, in
' debug mode, also written to the log. Public scratch fields such as TStr, TStr2 and TDate are
' overwritten by these routines, so callers should not keep values in them across calls.
Imports BatWatchFunctions
Imports System.IO
Imports System.Timers
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module ModPublic
    Public BatUtil As New BatWatchFunctions.BatWatchFunctions
    Public tUtil As New BatWatchFunctions.BatWatchFunctions
    Public strDebugMode As String
    Public DebugMode As Boolean
    Public TStr As String
    Public TStr2 As String
    Public TDec As Decimal
    Public TDec2 As Decimal
    Public TDate As Date
    Public TDate2 As Date
    Public TaskName As String = "BatWatchSvr" & Space(1)
    Public SysName As String = Environment.MachineName
    Public aTimer As New System.Timers.Timer
    Public Shutdown As Boolean
    Public SvrAdptAddr As String
    Public SMTPServer As String
    Public SvrPortNum As Integer               'Port number to register on Socket Adapter (PS Manager)
    Public strStdIn As String
    Public ZeroWaitCount As Integer
    Public CurrentDate As Date
    ''' <summary>
    ''' Built once, when the module is first used, from the suffix BatUtil supplies; the file lives
    ''' directly under DataPath.
    ''' </summary>
    Public LastProcDateFile As String = "LastProcDate" & BatUtil.WorkSuffix
    Public LastProcDate As Date
    Public NextDLDate As Date
    Public NextRelayDate As Date
    Public StartPurDate As Date
    Public DataPath As String
    Public currentDomain As AppDomain = AppDomain.CurrentDomain
    ''' <summary>
    ''' Holds "ProcessError" only while ProcessError is reporting, so that GlobalErrHandler can tell
    ''' when a failure came from the reporting path itself.
    ''' </summary>
    Public GErrProcName As String
    ''' <summary>
    ''' If an unhandled exception arrives while ProcessError is running, the flag is still set, so
    ''' the text goes to the console instead of calling ProcessError again and failing the same way.
    ''' </summary>
    Public Sub GlobalErrHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim Ex As Exception = CType(args.ExceptionObject, Exception)
        If GErrProcName = "ProcessError" Then
            Call Console.WriteLine("Unhandled exception occured: " & Ex.Message _
        & ControlChars.CrLf & Ex.StackTrace)
        Else
            Call ProcessError("Unhandled exception occured: " & Ex.Message _
        & ControlChars.CrLf & Ex.StackTrace)
        End If

    End Sub
    ''' <summary>
    ''' Only the first inLen characters are tested, and only the digits 0-9 count. A length of zero,
    ''' or a string shorter than inLen, is never numeric.
    ''' </summary>
    Public Function TestNumeric(ByVal inString As String, ByVal inLen As Integer) As Boolean
        If inLen = 0 Or Len(inString) < inLen Then
            Return False
        End If
        Dim i As Integer
        For i = 1 To inLen
            ' Each tested character must be found in the digit list. For example,
            ' TestNumeric("12a4", 2) is True because only "1" and "2" are tested, while
            ' TestNumeric("12a4", 3) is False.
            If InStr("0123456789", Mid(inString, i, 1)) = 0 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Settings are read in a fixed order, and the first failure stops the rest. A non-empty string
    ''' from GetSet is treated as an error message and reported. Returns "10" on failure and "00"
    ''' when all five reads succeed.
    ''' </summary>
    Public Function GetRegSettings() As String
        TStr = BatUtil.GetSet(DataPath, BatUtil.regDataPath)
        If TStr <> "" Then
            Call ProcessError(TStr)
            Return "10"
        End If
        TStr = BatUtil.GetSet(SMTPServer, BatUtil.regSMTPServer, True)
        If TStr <> "" Then
            Call ProcessError(TStr)
            Return "10"
        End If
        TStr = BatUtil.GetSet(SvrAdptAddr, BatUtil.regSvrAdptAddr, True)
        If TStr <> "" Then
            Call ProcessError(TStr)
            Return "10"
        End If
        TStr = BatUtil.GetSet(TStr2, BatUtil.regSvrPortNum)
        If TStr <> "" Then
            Call ProcessError(TStr)
            Return "10"
        End If
        ' The port setting is taken from TStr2 through Val, so text with no leading digits becomes
        ' 0 and "8080x" becomes 8080.
        SvrPortNum = CInt(Val(TStr2))
        TStr = BatUtil.GetSet(strDebugMode, BatUtil.regDebugMode, True)
        If TStr <> "" Then
            Call ProcessError(TStr)
            Return "10"
        End If
        Return "00"
    End Function
    ''' <summary>
    ''' Resolves the loopback host entry, then writes the socket family support details to the
    ''' console.
    ''' </summary>
    Public Function TestAdptAddr(ByVal inAddr As String) As String
        Const cValidChrs As String = "^[a-zA-Z]\w{1,39}$"
        Dim newRegEx As New Regex(cValidChrs)

        IPAddresses(inAddr)

        IPAddressAdditionalInfo()

        Exit Function
    End Function
    ''' <summary>
    ''' Any resolution failure is caught and written to the console, so it never reaches the caller.
    ''' </summary>
    Private Sub IPAddresses(ByVal inAddr As String)
        Try
            Dim ascii As New ASCIIEncoding
            Dim Addr As IPAddress
            Dim hostEntry As IPHostEntry
            Dim OneAddr As IPAddress
            Dim OneAddr2 As IPAddress
            Dim Ref1 As String

            ' Get the local machine IP address.
            hostEntry = Dns.Resolve(IPAddress.Loopback.ToString())
            OneAddr = IPAddress.Parse("192.168.1.8")
            OneAddr2 = IPAddress.Loopback

            Dim i As Integer
            For Each Addr In hostEntry.AddressList
                If (Addr.AddressFamily.ToString() = ProtocolFamily.InterNetworkV6.ToString()) Then
                End If

                Dim oneAddressBytes() As Byte = Addr.GetAddressBytes()

                For i = 0 To oneAddressBytes.Length - 1
                Next

                If OneAddr.Equals(Addr) Then
                    Ref1 = "aaa"
                End If

            Next
        Catch e As Exception
            Console.WriteLine("[DoResolve] Exception: " & e.ToString())
        End Try
    End Sub
    Private Sub IPAddressAdditionalInfo()
        Try
            Console.WriteLine(ControlChars.CrLf & "SupportsIPv4: " & Socket.SupportsIPv4.ToString())
            Console.WriteLine("SupportsIPv6: " & Socket.SupportsIPv6.ToString())

            ' The IPv6 values are printed only when the platform reports IPv6 support.
            If Socket.SupportsIPv6 Then
                Console.WriteLine(ControlChars.CrLf & "IPv6Any: " & IPAddress.IPv6Any.ToString())
                Console.WriteLine("IPv6Loopback: " & IPAddress.IPv6Loopback.ToString())
                Console.WriteLine("IPv6None: " & IPAddress.IPv6None.ToString())
                Console.WriteLine("IsLoopback(IPv6Loopback): " & _
                    IPAddress.IsLoopback(IPAddress.IPv6Loopback).ToString())
            End If

            Console.WriteLine("IsLoopback(Loopback): " & _
                IPAddress.IsLoopback(IPAddress.Loopback).ToString())

        Catch e As Exception
            Console.WriteLine("[IPAddresses] Exception: " & e.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the file with a single line holding the date in the current culture's format,
    ''' which GetLastProcDate parses back with CDate. Returns Nothing when both the open and the
    ''' write succeed, and the error text otherwise. An open failure returns before any write, while
    ''' a write failure still closes the file.
    ''' </summary>
    Public Function SetLastProcDate(ByVal inDate As Date) As String
        Dim fileName As String
        Dim sw As StreamWriter
        Dim errMsg As String

        fileName = DataPath & "\" & LastProcDateFile

        Try
            sw = New StreamWriter(fileName, False)
        Catch e As Exception
            errMsg = "SetLastProcDate, Open Error:" & e.Message
            Call ProcessError(errMsg)
            Return errMsg
        End Try

        Try
            sw.WriteLine(inDate.ToString)
        Catch e As Exception
            errMsg = "SetLastProcDate, Write Error:" & e.Message
            Call ProcessError(errMsg)
        End Try

        sw.Close()
        Return errMsg
    End Function
    ''' <summary>
    ''' Never fails to its caller. A file that cannot be opened, or a first line that does not parse
    ''' as a date, is reported as a warning, and the current time is returned instead. The parsed
    ''' value is also left in TDate.
    ''' </summary>
    Public Function GetLastProcDate() As Date
        Dim fileName As String
        Dim sr As StreamReader
        Dim errMsg As String

        fileName = DataPath & "\" & LastProcDateFile

        Try
            sr = New StreamReader(fileName)
        Catch e As Exception
            errMsg = "GetLastProcDate, Open Error:" & e.Message & ControlChars.CrLf & _
                        "If the file is not found, it will be created."
            Call ProcessWarning(errMsg)
            Return System.DateTime.Now
        End Try

        ' fileName is reused here to hold the first line of the file.
        fileName = sr.ReadLine
        Try
            TDate = CDate(fileName)
        Catch e As Exception
            errMsg = "GetLastProcDate, Invalid Date:" & fileName
            Call ProcessWarning(errMsg)
            TDate = System.DateTime.Now
        End Try

        sr.Close()
        Return TDate
    End Function
    ''' <summary>
    ''' The flag is set before the message is passed on and cleared afterwards, so it stays set only
    ''' if reporting throws.
    ''' </summary>
    Public Sub ProcessError(ByVal inMsg As String)
        GErrProcName = "ProcessError"
        BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Error)
        If DebugMode = True Then
            BatUtil.LogWrite("E", TaskName, inMsg)
        End If

        GErrProcName = ""
    End Sub
    Public Sub ProcessWarning(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Warning)
        If DebugMode = True Then
            BatUtil.LogWrite("W", TaskName, inMsg)
        End If
    End Sub
    Public Sub ProcessInfo(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() & inMsg, EventLogEntryType.Information)
        If DebugMode = True Then
            BatUtil.LogWrite("I", TaskName, inMsg)
        End If
    End Sub
    Private Function ProcessHdr() As String
        ' The function's return variable starts empty, so the result is just "Machine Name: "
        ' followed by the machine name and a CR LF, which puts each message body on a new line.
        ProcessHdr = ProcessHdr & "Machine Name: " & Environment.MachineName & Chr(13) & Chr(10)
    End Function
End Module
