Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Timers
Imports BatWatchFunctions
Imports System.Text

''' <summary>
''' Runs a TCP server that handles one connection at a time: it reads a packet, dispatches on a
''' 10-character command (EOJ, ECHO, SIGNAL, EVENT, RELAY), replies for ECHO, SIGNAL and RELAY, and
''' closes the client. After every connection it runs maintenance passes: it checks deadline
''' definitions against a fixed-length Signals file, purges old signals, retries due relays from a
''' fixed-length Relays file, compacts that file, and stores the last processed date. Because
''' AcceptTcpClient blocks, a System.Timers timer wakes the loop by connecting to the server's own
''' port and sending EVENT; SetEventTimer arms it from NextDLDate and NextRelayDate, which
''' CheckDeadlines and CheckRelays recompute. Module-level IOString, IOLen, IOBuff and MainStream
''' carry the current request from Main into the handlers. The Shutdown flag, set by EOJ or by any
''' fatal file error, ends the loop.
''' </summary>
Module Module1

    ''' <summary>
    ''' Shared deadline record. CheckDeadlines reloads it for each deadline file, and ChkDL,
    ''' CheckItems, CalcNextWakeUp, CalcStPurge and FindNextPrd all read the deadline currently
    ''' loaded; CheckItems sets its DLItemProc flags.
    ''' </summary>
    Public DLRec As New BatWatchFunctions.DeadLineRec

    Private EBCDICstr As String
    Private ASCIIstr As String

    ''' <summary>
    ''' Text of the request just received. SubSignal and SubRelay overwrite it with their reply
    ''' text, so it holds request data only until the handler builds its reply.
    ''' </summary>
    Private IOString As String
    Private IOLen As Integer
    ''' <summary>
    ''' Receive buffer of 10001 bytes (indexes 0 to 10000) that GetPacket fills; SubSignal and
    ''' SubRelay blank it and reuse it to hold their reply bytes before packing.
    ''' </summary>
    Private IOBuff(10000) As Byte
    Private PacketLen As Integer
    ''' <summary>
    ''' Holds the outbound packet built by BuildPacket; PacketLen is the number of bytes from it
    ''' written to MainStream.
    ''' </summary>
    Private PacketBuff(10000) As Byte
    ''' <summary>
    ''' Stream of the client accepted in the current loop pass; handlers write their replies to it,
    ''' and it is only usable until Main closes inClient.
    ''' </summary>
    Private MainStream As NetworkStream
    ''' <summary>
    ''' Four-byte calculated (cCRC) and received (dCRC) checksums filled by GetPacket, shown in hex
    ''' when they disagree.
    ''' </summary>
    Private cCRC(3) As Byte
    Private dCRC(3) As Byte

    Private InCmd As String
    Private InLevel As String
    Private InUserID As String
    Private InPassword As String
    Private InOSProd As String
    Private InOSVers As String
    Private InQUAVABEXProd As String
    Private InQUAVABEXVers As String
    Private InPatchID As String
    Private InRemk1 As String
    Private InMaxBlk As String
    Private InMaxRetry As String

    Private CRCErr As String  'Y if CRC Error

    Private LogRC As Integer

    ''' <summary>
    ''' Message body built by CheckDeadlines and used both for the email and for the event log
    ''' entry.
    ''' </summary>
    Public EmailMsg As String
    ''' <summary>
    ''' Two-character run status: "00" while all is well, "21" after a fatal file or date-store
    ''' error; Main maps "00" to exit code 0 and anything else to 1.
    ''' </summary>
    Private RC As String

    ''' <summary>
    ''' Returns the process exit code. The first command-line argument, if "Y" in any case, turns on
    ''' debug output, which the registry setting can override; the method then opens the listener
    ''' and loops until Shutdown, with DoReturn as the single exit point.
    ''' </summary>
    Public Function Main(ByVal CmdArgs() As String) As Integer

        Dim MainIPAddress As IPAddress
        Dim MainIPEndpoint As IPEndPoint
        Dim inClient As TcpClient
        Dim argidx As Integer
        Dim PrtMsgStr As String

        ' Routes exceptions that escape every handler in this application domain to
        ' ModPublic.GlobalErrHandler.
        AddHandler currentDomain.UnhandledException, AddressOf ModPublic.GlobalErrHandler

        ' The timer starts disabled; SetEventTimer replaces the 5000 ms interval and enables it
        ' before each wait for a client.
        AddHandler aTimer.Elapsed, AddressOf OnTimedEvent
        ' Set the Interval.
        aTimer.Interval = 5000
        ' Enable the timer.
        aTimer.Enabled = False

        BatUtil.evLogFunction = "BatWatchSvr"

        RC = "00"

        ' UBound of an empty argument array is -1, so no arguments means debug off; only the first
        ' argument is examined.
        argidx = UBound(CmdArgs)
        If argidx < 0 Then
            DebugMode = False
        Else
            If UCase(CmdArgs(0)) = "Y" Then
                DebugMode = True
            Else
                DebugMode = False
            End If
        End If

        ' Any code other than "00" from GetRegSettings becomes RC and ends the run, so Main
        ' returns 1.
        RC = GetRegSettings()
        If RC <> "00" Then GoTo DoReturn

        ' The registry value wins over the command line only when its first character is Y or N;
        ' any other value keeps the argument's choice.
        If strDebugMode <> "" Then
            If UCase(Mid(strDebugMode, 1, 1)) = "Y" Then
                DebugMode = True
            End If
            If UCase(Mid(strDebugMode, 1, 1)) = "N" Then
                DebugMode = False
            End If
        End If

        ProcessInfo("BatWatch Server Started by user " & Environment.UserName & " on system " & Environment.MachineName)

        ' A nonempty result from ChkRegP ends the run before the listener is opened.
        TStr = BatUtil.ChkRegP(BatUtil.regTempPW, True)

        If TStr <> "" Then GoTo DoReturn

        'Init Listener
        MainIPAddress = Dns.Resolve(Dns.GetHostName()).AddressList(0)
        MainIPEndpoint = New IPEndPoint(MainIPAddress, 11000)
        Dim myListener As TcpListener

        ' An empty SvrAdptAddr listens on all adapters, otherwise only on the parsed address.
        ' OnTimedEvent connects using the same SvrAdptAddr and SvrPortNum, so the timer's wake-up
        ' reaches this listener only while the two agree.
        Try
            If SvrAdptAddr = "" Then
                myListener = New TcpListener(IPAddress.Any, SvrPortNum)
            Else
                myListener = New TcpListener(System.Net.IPAddress.Parse(SvrAdptAddr), SvrPortNum)
            End If
            myListener.Start()
        Catch ex As Exception
            ProcessError("Listener new/start error: " & ex.Message)
            GoTo DoReturn
        End Try

        ' Setting NextDLDate to CurrentDate puts the first wake-up in the present, so
        ' SetEventTimer arms a 1 ms wait, the timer sends EVENT almost at once and the first
        ' deadline pass runs without waiting for a real client. Relays add no wake-up until
        ' CheckRelays finds one.
        NextDLDate = CurrentDate
        NextRelayDate = Date.MaxValue

        ' Each pass arms the timer, blocks for one connection, handles it, closes it and then runs
        ' the maintenance passes, testing Shutdown after each step that can set it.
        Do Until Shutdown = True

            ' SetEventTimer returns "Error" only when its loop guard trips, which also sets
            ' Shutdown.
            TStr = SetEventTimer()

            If TStr <> "" Then GoTo DoReturn

            'Incoming connect

            inClient = myListener.AcceptTcpClient()
            ' CurrentDate is taken once, right after a connection arrives, and every later step of
            ' this pass measures against that same instant. LastProcDate is the instant saved at
            ' the end of the previous pass, which ChkDL uses so a deadline is not acted on twice.
            CurrentDate = Date.Now
            LastProcDate = GetLastProcDate()

            Try
                ' Failing to get the stream ends the server rather than just dropping this client.
                MainStream = inClient.GetStream
            Catch ex As Exception
                ProcessError("GetStream error:" & ex.Message)
                GoTo DoReturn
            End Try

            If DebugMode = True Then
                PrtMsgStr = "Connect received: " & Date.Now.ToString
                Console.WriteLine(PrtMsgStr)
                BatUtil.LogWrite("I", TaskName, PrtMsgStr)
            End If

            ' A nonzero result is treated as a read failure and BatUtil.EMsg is logged; CRCErr
            ' comes back "Y" when the received and calculated checksums differ. In either case no
            ' reply is sent and the client is just closed.
            TDec = BatUtil.GetPacket(inClient, MainStream, TaskName, BatUtil.CurrentCmdFmt, "Y", IOBuff, IOString, IOLen, _
                                      CRCErr, cCRC, dCRC)

            If TDec <> 0 Then
                ProcessError(BatUtil.EMsg)
            Else
                If CRCErr = "Y" Then
                    TStr = "CRC Error. Recieved " & BatUtil.ToHex(dCRC) & ". Calculated " & BatUtil.ToHex(cCRC) & ". Input String:" & IOString
                    ProcessError(TStr)
                Else

                    'Process Command
                    InCmd = RTrim(Mid(IOString, 1, 10))
                    ' Request layout: columns 1 to 10 hold the command padded with blanks, 11 to
                    ' 14 a four-digit level, and data starts at column 15. For "ECHO      0001..."
                    ' InCmd is "ECHO" and InLevel "0001".
                    InLevel = Mid(IOString, 11, 4)

                    ' A request with a non-numeric level is logged and gets no reply.
                    If TestNumeric(InLevel, 4) = False Then
                        ProcessError("Version not numeric: " & RTrim(IOString))
                    Else

                        If DebugMode Then
                            PrtMsgStr = "Command received: " & InCmd & " " & InLevel
                            Console.WriteLine(PrtMsgStr)
                            BatUtil.LogWrite("I", TaskName, PrtMsgStr)
                        End If

                        ' Command names are matched case-sensitively after trailing blanks are
                        ' removed. EOJ and EVENT send no reply. SubEvent has no body, so EVENT,
                        ' sent by OnTimedEvent, works only by letting this pass go on into the
                        ' maintenance steps.
                        Select Case InCmd
                            Case "EOJ"
                                'Shutdown system
                                SubEOJ()
                            Case "ECHO"
                                'Echo test
                                SubEcho()
                            Case "SIGNAL"
                                'Process a Signal
                                SubSignal()
                            Case "EVENT"
                                'Process a Deadline check
                                SubEvent()
                            Case "RELAY"
                                'Process a Relay
                                SubRelay()
                            Case Else
                                'Invalid Symbolic Command 
                                ProcessWarning("Invalid input command: " & InCmd)
                        End Select
                    End If

                End If
            End If

            'DONE - Close Connection

            Try
                ' The client is closed before the maintenance passes, so their file work never
                ' keeps the caller's connection open. A failed close is only a warning.
                inClient.Close()
            Catch ex As Exception
                ProcessWarning("Error closing TCP Client:" & ex.Message)
            End Try

            ' After EOJ the loop ends here, skipping all maintenance passes.
            If Shutdown Then Exit Do

            'Check Deadlines
            CheckDeadlines()
            ' CheckDeadlines has just rebuilt NextDLDate and StartPurDate. PurgeSignals relies on
            ' StartPurDate from this pass, so the two must stay in this order.
            If Shutdown Then Exit Do

            'Purge Signals
            PurgeSignals()
            If Shutdown Then Exit Do

            'Check Relays
            CheckRelays()
            ' CheckRelays blanks the status of finished relays and rebuilds NextRelayDate;
            ' PurgeRelays then drops the blanked records, so it must run after it.
            If Shutdown Then Exit Do

            'Purge Relays
            PurgeRelays()
            If Shutdown Then Exit Do

            'Update Last processed date
            TStr = SetLastProcDate(CurrentDate)
            ' The stored date is this pass's CurrentDate, which becomes LastProcDate next pass. If
            ' it cannot be saved, the server stops with RC "21" so deadlines are not evaluated
            ' against a stale date.
            If TStr <> "" Then
                RC = "21"
                Shutdown = True
            End If

        Loop

        Try
            myListener.Stop()
        Catch ex As Exception
            ProcessWarning("Error stopping TCP Listener:" & ex.Message)
        End Try


' Reached both from early failures and after the loop ends. In debug mode a failed run waits for
' Enter so the console output stays visible.
DoReturn:

        ProcessInfo("Batwatch Server Ended")
        If RC <> "00" And DebugMode = True Then
            Console.WriteLine("Press enter to continue.")
            Console.ReadLine()
        End If
        If RC = "00" Then
            Main = 0
        Else
            Main = 1
        End If

    End Function

    ''' <summary>
    ''' Only sets Shutdown. Main tests it right after closing the client, so no maintenance pass
    ''' runs and the loop ends; no reply is sent.
    ''' </summary>
    Private Sub SubEOJ()

        Shutdown = True

    End Sub

    ''' <summary>
    ''' Replies "000 OK" with the current short date and time, then optionally logs who called.
    ''' Caller data starts at request column 15: machine name in data columns 1 to 30, user name in
    ''' 31 to 90, and a flag in column 91. The info message is logged only when that flag is Y in
    ''' any case.
    ''' </summary>
    Private Sub SubEcho()

        Dim Textin As String
        Dim OutRecl As Integer
        Dim TestUCase As String
        Dim TestStrs() As Byte
        Dim TStr As String

        ' With 14 characters or fewer there is no data, Textin stays Nothing and Len returns 0, so
        ' no caller lines are added.
        If Len(IOString) > 14 Then Textin = Mid(IOString, 15)
        OutRecl = Len(Textin)

        'Build Output

        IOString = "000 OK " & DateTime.Now.ToShortDateString() & _
            " " & DateTime.Now.ToShortTimeString()
        IOLen = Len(IOString)
        TestStrs = Encoding.ASCII.GetBytes(IOString)
        ' The reply is packed from its ASCII bytes using IOLen as the length; BuildPacket sets
        ' PacketLen, which the write below uses.
        BatUtil.BuildPacket(TestStrs, PacketBuff, IOLen, PacketLen, BatUtil.CurrentCmdFmt, True, DebugMode)

        'Send response
        MainStream.Write(PacketBuff, 0, PacketLen)

        ' The reply has already been sent, so this log text cannot change what the caller
        ' receives.
        TStr = "Echo received. " & InLevel & " " & vbCrLf

        If OutRecl > 0 Then TStr = TStr & "From Machine: " & Trim(Mid(Textin, 1, 30)) & vbCrLf
        If OutRecl > 30 Then TStr = TStr & "From User: " & Trim(Mid(Textin, 31, 60)) & vbCrLf

        ' TestUCase stays unset unless the data reaches column 91; an unset value never equals
        ' "Y", so no log entry is written.
        If OutRecl > 90 Then TestUCase = UCase(Trim(Mid(Textin, 91, 1)))
        If TestUCase = "Y" Then ProcessInfo(TStr)

    End Sub

    ''' <summary>
    ''' Appends one active signal record to the Signals file and replies with a two-character status
    ''' followed directly by a message: "00" on success, "11" for a short request, "21" for file
    ''' errors. The "21" cases also set RC and Shutdown, so the server stops after this connection.
    ''' The fields are read from request column 15 onward by GetSigFields.
    ''' </summary>
    Private Sub SubSignal()

        Dim wUtilLogFilestream As FileStream
        Dim wUtilLogFileLen As Long
        Dim wSigFileSeek As Integer
        Dim wSigFileSpace As Integer
        Dim wByte() As Byte
        Dim wSlackByte(BatUtil.SignalRecl - 1) As Byte
        Dim wRC As String
        Dim OutRC As String
        Dim OutEMsg As String
        Dim SigDLName As String
        Dim SigITName As String
        Dim SigSysName As String
        Dim SigUserName As String
        Dim SigFunctionName As String
        Dim SigStepName As String
        Dim SigTimeStamp As String

        OutRC = "00"
        OutEMsg = ""

        'Check Length
        If IOLen < 260 Then
            OutRC = "11"
            OutEMsg = "Signal Record too short (" & CStr(IOLen) & ")."
            ProcessError("Signal Error, Record too short (" & CStr(IOLen) & "):" & Mid(IOString, 1, IOLen))
            GoTo ReturnStatus
        End If
        'Retrieve from Build area

        GetSigFields(Mid(IOString, 15), SigDLName, SigITName, SigSysName, SigUserName, SigFunctionName, SigStepName, SigTimeStamp)

        'Write data to end of file

        Try
            ' OpenOrCreate makes the file on first use. FileShare.Read lets other readers in but
            ' keeps other writers out while it is open.
            wUtilLogFilestream = System.IO.File.Open(DataPath & "\Signals" & BatUtil.WorkSuffix, FileMode.OpenOrCreate, _
                FileAccess.ReadWrite, FileShare.Read)
        Catch ex As Exception

            ProcessError("Error opening Signal file:" & ex.Message)
            RC = "21"
            Shutdown = True
            OutRC = "21"
            OutEMsg = "Error opening Signal file:" & ex.Message
            GoTo CloseFile

        End Try


        ' The new record goes at the end. If SignalRecl were 250 and the file 1010 bytes long,
        ' 1010 Mod 250 is 10, so 240 slack bytes are written first and the record starts at 1250,
        ' keeping every record on a multiple of the record length.
        wUtilLogFileLen = wUtilLogFilestream.Length

        wSigFileSeek = CInt(wUtilLogFileLen Mod BatUtil.SignalRecl)

        If wSigFileSeek <> 0 Then
            ProcessWarning("Signal length " & wUtilLogFileLen & " not multiple of recl " & BatUtil.SignalRecl & _
                ". Slack bytes added.")

            wSigFileSpace = BatUtil.SignalRecl - wSigFileSeek

            Try
                wUtilLogFilestream.Seek(wUtilLogFileLen, SeekOrigin.Begin)
                ' wSlackByte is a freshly allocated array, so the slack written is zero bytes.
                wUtilLogFilestream.Write(wSlackByte, 0, wSigFileSpace)
            Catch ex As Exception
                ProcessError("Error writing slack bytes in Signal file:" & ex.Message)
                RC = "21"
                Shutdown = True
                OutRC = "21"
                OutEMsg = "Error writing slack bytes in Signal file:" & ex.Message
                GoTo CloseFile
            End Try

            ' The record offset passed to WriteSignalRec is the realigned length.
            wUtilLogFileLen = wUtilLogFileLen + wSigFileSpace
        End If


        ' WriteSignalRec is given status "A" and the offset, and returns an empty string on
        ' success. Any text it returns becomes the reply message and stops the server.
        wRC = BatUtil.WriteSignalRec(wUtilLogFilestream, "A", SigDLName, SigITName, SigSysName, SigUserName, SigFunctionName, SigStepName, SigTimeStamp, wUtilLogFileLen)
        If wRC <> "" Then
            RC = "21"
            Shutdown = True
            OutRC = "21"
            OutEMsg = wRC
        End If
CloseFile:

        ' Reached with no stream when the open failed, hence the Nothing test.
        If Not wUtilLogFilestream Is Nothing Then wUtilLogFilestream.Close()

' The reply joins the code and message with no separator, for example "11Signal Record too short
' (100)." for a 100-byte request.
ReturnStatus:

        'Return Status
        IOString = OutRC & OutEMsg
        IOLen = Len(IOString)
        wByte = Encoding.ASCII.GetBytes(IOString)
        ' IOBuff is blanked and the reply copied to its start; only the first IOLen bytes are
        ' packed.
        InitArea(IOBuff, IOBuff.Length, " ")
        MoveArea(IOBuff, 0, wByte, 0, IOLen)
        BatUtil.BuildPacket(IOBuff, PacketBuff, IOLen, PacketLen, BatUtil.CurrentCmdFmt, True, DebugMode)
        'Send response
        Try
            MainStream.Write(PacketBuff, 0, PacketLen)
        Catch ex As Exception
            ProcessError("GetUpd Write error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Has no body; an EVENT request has its effect through Main continuing into the maintenance
    ''' passes after the connection closes.
    ''' </summary>
    Private Sub SubEvent()


    End Sub

    ''' <summary>
    ''' Queues a relay record and replies in the same code-plus-message form as SubSignal. The
    ''' request must be at least 516 bytes. From column 15: 30 characters SigUser, 10 characters
    ''' SigLRetry (which must be numeric), then 256 characters SigData. The record is appended to
    ''' the Relays file with the same realignment as signals.
    ''' </summary>
    Private Sub SubRelay()

        Dim wUtilLogFilestream As FileStream
        Dim wUtilLogFileLen As Long
        Dim wSigFileSeek As Integer
        Dim wSigFileSpace As Integer
        Dim wByte() As Byte
        Dim wSlackByte(BatUtil.RelayRecl - 1) As Byte
        Dim OutRC As String
        Dim OutEMsg As String
        Dim SigUser As String
        Dim SigData As String
        Dim SigLRetry As String

        Dim RWrc As String

        OutRC = "00"
        OutEMsg = ""

        'Check Length
        If IOLen < 516 Then
            OutRC = "11"
            OutEMsg = "Relay Record too short."
            ProcessError("Relay Error, Record too short" & IOString)
            GoTo ReturnStatus
        End If
        'Retrieve from Build area

        SigUser = RTrim(Mid(IOString, 15, 30))
        SigLRetry = RTrim(Mid(IOString, 45, 10))
        SigData = Mid(IOString, 55, 256)
        ' The numeric test covers the whole trimmed field; CInt(SigLRetry) in the write below
        ' relies on it passing.
        If TestNumeric(SigLRetry, Len(SigLRetry)) = False Then
            OutRC = "11"
            OutEMsg = "Relay port not numeric."
            ProcessError("Relay Error, port not numeric:" & SigLRetry)
            GoTo ReturnStatus
        End If

        'Write data to end of file

        Try
            wUtilLogFilestream = System.IO.File.Open(DataPath & "\Relays" & BatUtil.WorkSuffix, FileMode.OpenOrCreate, _
                FileAccess.ReadWrite, FileShare.Read)
        Catch ex As Exception

            ProcessError("Error opening Relay file:" & ex.Message)
            RC = "21"
            Shutdown = True
            OutRC = "21"
            OutEMsg = "Error opening Relay file:" & ex.Message
            GoTo CloseFile

        End Try

        ' Same alignment rule as SubSignal, using RelayRecl. Slack bytes are zeros from the new
        ' wSlackByte array.
        wUtilLogFileLen = wUtilLogFilestream.Length

        wSigFileSeek = CInt(wUtilLogFileLen Mod BatUtil.RelayRecl)

        If wSigFileSeek <> 0 Then
            ProcessWarning("Relay length " & wUtilLogFileLen & " not multiple of recl " & BatUtil.RelayRecl & _
                ". Slack bytes added.")

            wSigFileSpace = BatUtil.RelayRecl - wSigFileSeek

            Try
                wUtilLogFilestream.Seek(wUtilLogFileLen, SeekOrigin.Begin)
                wUtilLogFilestream.Write(wSlackByte, 0, wSigFileSpace)
            Catch ex As Exception
                ProcessError("Error writing slack bytes in Relay file:" & ex.Message)
                RC = "21"
                Shutdown = True
                OutRC = "21"
                OutEMsg = "Error writing slack bytes in Relay file:" & ex.Message
                GoTo CloseFile
            End Try

            wUtilLogFileLen = wUtilLogFileLen + wSigFileSpace
        End If


        ' The record is written with status "A", the current time as the last timestamp, and
        ' CalcNextTS with zero tries as the next timestamp, which is ten minutes later (queued at
        ' 10:00, first due at 10:10). NextRelayDate is not touched here; CheckRelays picks the
        ' record up in this pass's maintenance.
        RWrc = BatUtil.WriteRelayRec(wUtilLogFilestream, "A", 0, 12, CurrentDate.ToString, CalcNextTS(CDate(CurrentDate.ToString), 0), SigUser, CInt(SigLRetry), SigData, _
             wUtilLogFileLen)

        If RWrc <> "" Then
            RC = "21"
            Shutdown = True
            OutRC = "21"
            OutEMsg = RWrc
        End If
CloseFile:

        If Not wUtilLogFilestream Is Nothing Then wUtilLogFilestream.Close()

ReturnStatus:

        'Return Status
        IOString = OutRC & OutEMsg
        IOLen = Len(IOString)
        wByte = Encoding.ASCII.GetBytes(IOString)
        InitArea(IOBuff, IOBuff.Length, " ")
        MoveArea(IOBuff, 0, wByte, 0, IOLen)
        BatUtil.BuildPacket(IOBuff, PacketBuff, IOLen, PacketLen, BatUtil.CurrentCmdFmt, True, DebugMode)
        'Send response
        Try
            MainStream.Write(PacketBuff, 0, PacketLen)
        Catch ex As Exception
            ProcessError("GetUpd Write error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Arms aTimer for the earlier of NextDLDate and NextRelayDate. The wait is the milliseconds
    ''' until then plus 100, so the wake-up lands just after the scheduled time rather than before
    ''' it: a 12:00:00 target at 11:59:30 gives 30100 ms. Targets already past get 1 ms. Waits are
    ''' capped at four hours, after which the next pass re-arms. The result is "Error" only when the
    ''' loop guard trips.
    ''' </summary>
    Private Function SetEventTimer() As String

        Dim NextWakeUpDate As Date
        ' 1000 * 60 * 60 * 4 is 14,400,000 ms.
        Dim MaxWakeUpInterval As Long = 1000 * 60 * 60 * 4 '4 hours
        Dim TS As TimeSpan
        Dim td As Double
        Dim PrtMsgStr As String

        NextWakeUpDate = NextDLDate
        If NextRelayDate < NextWakeUpDate Then NextWakeUpDate = NextRelayDate

        ' Both dates at MaxValue means nothing is scheduled, so the timer is disabled and the
        ' server waits only for real clients; the short-wait counter is reset.
        If NextWakeUpDate = Date.MaxValue Then
            aTimer.Enabled = False
            ZeroWaitCount = 0
            Return ""
        End If

        If DebugMode Then
            PrtMsgStr = "Next Wakeup: " & NextWakeUpDate.ToString
            Console.WriteLine(PrtMsgStr)
            BatUtil.LogWrite("I", TaskName, PrtMsgStr)
        End If

        'Check if next event is in the past
        If CurrentDate < NextWakeUpDate Then
            TS = NextWakeUpDate.Subtract(CurrentDate)
            td = TS.TotalMilliseconds + 100
        Else
            td = 1
        End If

        If td < 1 Then
            ProcessWarning("Calculated wait interval < 1 ms. 1 used.")
            td = 1
        End If

        ' A wake-up that stays in the past keeps producing 1 ms waits and a loop that never
        ' blocks. ZeroWaitCount counts consecutive waits under 10 ms, and the 10001st in a row
        ' disables the timer and stops the server. Any longer wait resets the count.
        If td < 10 Then
            ZeroWaitCount += 1
            If ZeroWaitCount > 10000 Then
                aTimer.Enabled = False
                ProcessError("Loop detected calculating wait interval (wait < 10 ms multiple times).")
                Shutdown = True
                Return "Error"
            End If
        Else
            ZeroWaitCount = 0
        End If

        If td > MaxWakeUpInterval Then
            td = MaxWakeUpInterval
            If DebugMode Then
                PrtMsgStr = "Ammended: " & DateTime.Now.AddMilliseconds(MaxWakeUpInterval).ToString
                Console.WriteLine(PrtMsgStr)
                BatUtil.LogWrite("I", TaskName, PrtMsgStr)
            End If
        End If

        ' The interval is set before enabling; OnTimedEvent disables the timer as its first step,
        ' so each arming yields one wake-up.
        aTimer.Interval = td
        aTimer.Enabled = True

    End Function

    ''' <summary>
    ''' Runs when aTimer elapses. It connects to the server's own listener, using the machine name
    ''' or SvrAdptAddr with SvrPortNum, and sends one EVENT packet so the blocked AcceptTcpClient in
    ''' Main returns. Main runs the maintenance passes after every connection whatever its content,
    ''' so the wake-up depends on the connection arriving, not on this text being accepted. A failed
    ''' connect is retried every 500 ms: the 11th consecutive failure logs an error and gives up,
    ''' after about five seconds of sleeping.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)

        Dim newSend As TcpClient
        Dim maxretry As Integer
        Dim currretry As Integer
        Dim cPacketBuff(100) As Byte
        Dim cPacketLen As Integer
        Dim EventMsg As String
        Dim EventMsgBuff() As Byte
        Dim PrtMsgStr As String

        currretry = 0
        maxretry = 10

        aTimer.Enabled = False

        If DebugMode = True Then
            PrtMsgStr = "Hello World! " & Date.Now.ToString
            Console.WriteLine(PrtMsgStr)
            BatUtil.LogWrite("I", TaskName, PrtMsgStr)
        End If

        newSend = New TcpClient

        Do
            Try
                ' With linger on for 10 seconds, Close waits up to that long for unsent data to go
                ' out.
                newSend.LingerState = New LingerOption(True, 10)
                If SvrAdptAddr = "" Then
                    newSend.Connect(Environment.MachineName, SvrPortNum)
                Else
                    newSend.Connect(SvrAdptAddr, SvrPortNum)
                End If

            Catch ex As Exception

                currretry = currretry + 1

                ' The warning is logged only for the first failure so retries do not flood the
                ' log.
                If currretry <= maxretry Then
                    If currretry = 1 Then
                        ProcessWarning("TimerEvent Connect Error:" & ex.Message & vbCrLf & _
                            "The operation will retry.")
                    End If
                    Thread.Sleep(500)
                    ' Jumps to the end of the Do body so the loop repeats the Connect; a
                    ' successful connect reaches Exit Do instead.
                    GoTo RetryConnect
                Else
                    ProcessError("TimerEvent Connect Error:" & ex.Message & vbCrLf & _
                        "Maximum retries reached.")
                    newSend.Close()
                    Exit Sub
                End If
            End Try

            Exit Do

RetryConnect:

        Loop

        ' Builds a 10-character command field ("EVENT" plus five blanks) followed by
        ' CurrentCmdFmt, which Main reads as the level in columns 11 to 14.
        EventMsg = "EVENT" & Space(5) & BatUtil.CurrentCmdFmt
        EventMsgBuff = Encoding.ASCII.GetBytes(EventMsg)
        EventMsgBuff = Encoding.ASCII.GetBytes(EventMsg)
        ' cPacketLen enters as the size of the 101-byte buffer and is then used as the number of
        ' bytes to send.
        cPacketLen = cPacketBuff.Length
        tUtil.BuildPacket(EventMsgBuff, cPacketBuff, EventMsgBuff.Length, cPacketLen, BatUtil.CurrentCmdFmt, _
                         True, DebugMode)
        'Send response
        Try
            Dim cStream As NetworkStream = newSend.GetStream()
            cStream.Write(cPacketBuff, 0, cPacketLen)
        Catch ex As Exception
            ProcessError("Write Error" & ex.Message)
        End Try

        Try
            newSend.Close()
        Catch ex As Exception
            ProcessError("Close Error" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads each file in the deadline directory into DLRec. For each one it folds the next
    ''' wake-up into NextDLDate and the signal cutoff into StartPurDate. If the deadline is due
    ''' (ChkDL) and not every item has a recent signal (CheckItems), it sends an email and/or writes
    ''' an event log entry listing the missing items. Both dates start at MaxValue, so with no
    ''' deadline files the timer gets no deadline wake-up, and StartPurDate stays MaxValue, which
    ''' makes PurgeSignals drop every signal.
    ''' </summary>
    Private Sub CheckDeadlines()

        Dim DirInfo As New IO.DirectoryInfo(DataPath & "\" & BatUtil.DLDir)
        Dim DLFiles() As IO.FileInfo = DirInfo.GetFiles()
        Dim DLFile As IO.FileInfo
        Dim idx As Integer
        Dim ProcDL As Boolean
        Dim EmRC As String
        Dim EventLog1 As EventLog
        Dim EventType1 As EventLogEntryType

        NextDLDate = Date.MaxValue
        StartPurDate = Date.MaxValue

        For Each DLFile In DLFiles

            ' A file whose settings fail to load, shown by a nonempty BatUtil.EMsg, is skipped
            ' entirely and adds nothing to either date.
            DLRec = BatUtil.GetDeadlineSettings(DataPath & "\" & BatUtil.DLDir & "\" & DLFile.Name)
            If BatUtil.EMsg <> "" Then
                ProcessError("Error retrieving Deadline " & BatUtil.RemoveSuffix(DLFile.Name) & " settings: " & BatUtil.EMsg)
                GoTo NextDL
            End If

            'calculate date for when to wakeup
            TDate = CalcNextWakeUp()
            If TDate < NextDLDate Then NextDLDate = TDate

            'Calculate when signals can be purged
            TDate = CalcStPurge()
            If TDate < StartPurDate Then StartPurDate = TDate

            'Check if deadline is ready to be checked.
            ProcDL = ChkDL(DLFile.Name)
            If ProcDL = False Then GoTo NextDL

            'See if Deadline conditions met
            ProcDL = CheckItems(Mid(DLFile.Name, 1, Len(DLFile.Name) - 4))
            If ProcDL = True Then GoTo NextDL

            'Write Email or Event Log

            If DLRec.DLActRec.SendEmail = True Then
                EmailMsg = "Date/Time: " & BatUtil.BldDateLine(CurrentDate) & vbCrLf
                EmailMsg = EmailMsg & "From System: " & SysName & vbCrLf
                EmailMsg = EmailMsg & "Deadline " & DLRec.DLNameShort & " passed, Items not processed:" & vbCrLf
                ' Item arrays are indexed from 1 to DLNumItems; only items CheckItems left False
                ' are listed.
                For idx = 1 To DLRec.DLNumItems
                    If DLRec.DLItemProc(idx) = False Then
                        EmailMsg = EmailMsg & "    " & DLRec.DLItemName(idx) & vbCrLf
                    End If
                Next

                If DLRec.DLActRec.EmailSMTPPort = 0 Then
                    EmRC = BatUtil.EmailMsgMM(DLRec.DLActRec, EmailMsg)
                Else
                    EmRC = BatUtil.EmailMsg(DLRec.DLActRec, EmailMsg, True, DLRec.DLActRec.EmailWriteLog)
                End If

                If EmRC <> "" Then
                    ProcessError("Email send error:" & EmRC)
                End If


            End If

            ' The event log text is built again with the same content, so it does not depend on
            ' SendEmail being set.
            If DLRec.DLActRec.WriteEventLog = True Then
                EmailMsg = "Date/Time: " & BatUtil.BldDateLine(CurrentDate) & vbCrLf
                EmailMsg = EmailMsg & "From System: " & SysName & vbCrLf
                EmailMsg = EmailMsg & "Deadline " & DLRec.DLNameShort & " passed, Items not processed:" & vbCrLf
                For idx = 1 To DLRec.DLNumItems
                    If DLRec.DLItemProc(idx) = False Then
                        EmailMsg = EmailMsg & "    " & DLRec.DLItemName(idx) & vbCrLf
                    End If
                Next

                EventType1 = New EventLogEntryType
                EventType1 = DLRec.DLActRec.EventType
                EventLog1 = New EventLog
                ' Blank settings leave the EventLog defaults in place; a failed WriteEntry is only
                ' logged.
                If DLRec.DLActRec.EventLogName <> "" Then EventLog1.Log = DLRec.DLActRec.EventLogName
                If DLRec.DLActRec.EventMachineName <> "" Then EventLog1.MachineName = DLRec.DLActRec.EventMachineName
                If DLRec.DLActRec.EventSource <> "" Then EventLog1.Source = DLRec.DLActRec.EventSource
                Try
                    EventLog1.WriteEntry(EmailMsg, EventType1)
                Catch ex As Exception
                    ProcessError("Error writing to Event Log:" & ex.Message)
                End Try

            End If

NextDL:

        Next

    End Sub

    ''' <summary>
    ''' Returns True when the loaded deadline is due in this pass. DLTimeAdj hours are subtracted
    ''' from CurrentDate before the weekday and day of month are taken: with 6 at 03:00 Tuesday the
    ''' check uses Monday. The scheduled instant is today's date at DLSchTime. For 08:00 with
    ''' LastProcDate 07:59 and CurrentDate 08:00:05 the deadline is due; the next pass has
    ''' LastProcDate 08:00:05, so it is not due again that day.
    ''' </summary>
    Private Function ChkDL(ByVal inName As String) As Boolean

        Dim wDay As Integer
        Dim wHour As Integer
        Dim wMonthDay As Integer
        Dim idx As Integer
        Dim SkipDL As Boolean

        'Correct for delay and time reload
        wHour = CInt(DLRec.DLTimeAdj)
        If wHour = 0 Then
            wDay = CurrentDate.DayOfWeek
            wMonthDay = CurrentDate.Day
        Else
            TDate = CurrentDate.AddHours(wHour * -1)
            wDay = TDate.DayOfWeek
            wMonthDay = TDate.Day
        End If

        'Set next deadline time
        Dim ResetDLDateTime As Date
        ResetDLDateTime = CDate(Date.Today.ToShortDateString & " " & DLRec.DLSchTime)

        ' A scheduled time at or before the previous pass's instant was already handled.
        If ResetDLDateTime <= LastProcDate Then Return False

        ' Matching here is case-sensitive, so only the exact spellings Weekly and Monthly restrict
        ' the day; any other type, daily included, passes straight to the time test.
        Select Case DLRec.DLSchType
            Case "Weekly"
                SkipDL = True
                For idx = 1 To DLRec.DLNumDoP
                    ' DLDoP entries are compared numerically with DayOfWeek, which counts Sunday
                    ' as 0 through Saturday as 6.
                    If CDbl(DLRec.DLDoP(idx)) = wDay Then
                        SkipDL = False
                        Exit For
                    End If
                Next
                If SkipDL = True Then Return False
            Case "Monthly"
                SkipDL = True
                For idx = 1 To DLRec.DLNumDoP
                    If CDbl(DLRec.DLDoP(idx)) = wMonthDay Then
                        SkipDL = False
                        Exit For
                    End If
                Next
                If SkipDL = True Then Return False
        End Select

        ' The scheduled time has not arrived yet in this pass.
        If ResetDLDateTime > CurrentDate Then Return False

        'All time tests met, work on the file.

        Return True


    End Function

    ''' <summary>
    ''' Returns True only when every item of the loaded deadline has a recent active signal. The
    ''' cutoff is CurrentDate minus DLRecencyVal units, with hours used for an unknown unit: HOUR 2
    ''' at 10:00 gives 08:00. The Signals file is scanned from offset 0 one record at a time. A
    ''' record counts when its status is "A", its deadline name matches inName ignoring case, and
    ''' its timestamp parses and is not before the cutoff; its status byte is then overwritten with
    ''' a blank so it is consumed and cannot satisfy a later check.
    ''' </summary>
    Private Function CheckItems(ByVal inName As String) As Boolean

        Dim AllItemsDone As Boolean
        Dim wUtilLogFilestream As FileStream
        Dim idx As Integer
        Dim wRC As Object
        Dim wUtilLogFileLen As Integer
        Dim wByte(BatUtil.SignalRecl - 1) As Byte
        Dim wRecency As Date
        Dim wRecencyRec As String
        Dim wDLName As Object
        Dim wITName As Object
        Dim wSysName As Object
        Dim wUserName As Object
        Dim wFunctionName As Object
        Dim wStepName As Object
        Dim wTimeStamp As Object

        'Set Recency Test date/time
        Select Case UCase(DLRec.DLRecencyType)
            Case "SECOND"
                wRecency = CurrentDate.AddSeconds(CDbl(DLRec.DLRecencyVal) * -1)
            Case "MINUTE"
                wRecency = CurrentDate.AddMinutes(CDbl(DLRec.DLRecencyVal) * -1)
            Case "HOUR"
                wRecency = CurrentDate.AddHours(CDbl(DLRec.DLRecencyVal) * -1)
            Case "DAY"
                wRecency = CurrentDate.AddDays(CDbl(DLRec.DLRecencyVal) * -1)
            Case Else
                ProcessWarning("Invalid Recency type " & DLRec.DLRecencyType & ". Hour used")
                wRecency = CurrentDate.AddHours(CDbl(DLRec.DLRecencyVal) * -1)
        End Select

        wUtilLogFilestream = System.IO.File.Open(DataPath & "\Signals" & BatUtil.WorkSuffix, FileMode.OpenOrCreate, _
            FileAccess.ReadWrite, FileShare.Read)

        'Mark the matching signals in the file as processed
        wUtilLogFileLen = 0
        AllItemsDone = False

        Do Until AllItemsDone = True

            InitArea(wByte, BatUtil.SignalRecl, " ")
            wUtilLogFilestream.Seek(wUtilLogFileLen, SeekOrigin.Begin)

            ' TDec is the number of bytes read; 0 means end of file.
            TDec = wUtilLogFilestream.Read(wByte, 0, BatUtil.SignalRecl)

            If TDec = 0 Then Exit Do
            wRecencyRec = Encoding.ASCII.GetString(wByte, 0, CInt(TDec))
            ' A partial record at the end ends the scan. The single blank is written at the stream
            ' position, which after a short read is the end of the file.
            If TDec < BatUtil.SignalRecl Then
                ProcessWarning("Short Signal Record recl (" & TDec & ") " & wRecencyRec & " ignored.")
                wUtilLogFilestream.WriteByte(32)
                Exit Do
            End If

            wRC = Trim(Encoding.ASCII.GetString(wByte, 0, 1))

            ' Mid is 1-based, so starting at 2 skips the status byte; the seven 30-character
            ' fields follow.
            Call GetSigFields(Mid(Encoding.ASCII.GetString(wByte), 2), wDLName, wITName, wSysName, wUserName, _
                wFunctionName, wStepName, wTimeStamp)

            If wRC = "A" Then
                If UCase(wDLName) = UCase(inName) Then
                    Try
                        TDate = CDate(wTimeStamp)
                    Catch ex As Exception
                        ProcessWarning("Invalid Timestamp " & wTimeStamp & " in Signal record " & wRecencyRec & _
                            ". Record skipped.")
                        GoTo NextRec
                    End Try

                    ' Signals older than the cutoff keep status "A"; PurgeSignals decides later
                    ' whether to remove them.
                    If TDate < wRecency Then GoTo NextRec
                    For idx = 1 To DLRec.DLNumItems
                        If UCase(DLRec.DLItemName(idx)) = UCase(wITName) Then
                            DLRec.DLItemProc(idx) = True
                        End If
                    Next
                    ' Read has moved the position past the record, so it seeks back to the record
                    ' start before rewriting it with a blank status.
                    wByte(0) = 32
                    wUtilLogFilestream.Seek(wUtilLogFileLen, SeekOrigin.Begin)
                    Try
                        wUtilLogFilestream.Write(wByte, 0, BatUtil.SignalRecl)
                    Catch ex As Exception
                        ProcessError("Error rewriting Signal Rec " & wRecencyRec & ":" & ex.Message)
                        GoTo NextRec
                    End Try
                End If
            End If
NextRec:
            wUtilLogFileLen = wUtilLogFileLen + BatUtil.SignalRecl
        Loop

        wUtilLogFilestream.Close()
        For idx = 1 To DLRec.DLNumItems
            ' Exit Function here returns the Boolean default, False.
            If DLRec.DLItemProc(idx) = False Then Exit Function
        Next
        Return True

    End Function

    ''' <summary>
    ''' For a daily schedule returns today at DLSchTime, or tomorrow if that time is already earlier
    ''' than CurrentDate: 08:00 seen at 09:15 gives tomorrow 08:00. Weekly and monthly types use
    ''' FindNextPrd; the type is compared in upper case.
    ''' </summary>
    Private Function CalcNextWakeUp() As Date

        Dim ResetDLDateTime As Date
        Dim ResetDLDate As Date
        Dim wNextPrdDate As Date

        Select Case UCase(DLRec.DLSchType)
            Case "DAILY"
                ResetDLDate = Date.Now
                ResetDLDateTime = CDate(ResetDLDate.ToShortDateString & " " & DLRec.DLSchTime)
                If ResetDLDateTime < CurrentDate Then
                    ResetDLDateTime = ResetDLDateTime.AddDays(1)
                End If
                Return ResetDLDateTime
            Case "WEEKLY"
                wNextPrdDate = FindNextPrd()
                Return wNextPrdDate
            Case "MONTHLY"
                wNextPrdDate = FindNextPrd()
                Return wNextPrdDate
            Case Else

        End Select


    End Function

    ''' <summary>
    ''' Returns the signal cutoff for the loaded deadline: CurrentDate minus the recency span, for
    ''' example DAY 3 gives three days ago. For an unrecognized type wTS stays zero and the cutoff
    ''' is CurrentDate itself.
    ''' </summary>
    Private Function CalcStPurge() As Date

        Dim wTS As TimeSpan

        Select Case UCase(DLRec.DLRecencyType)
            Case "SECOND"
                wTS = TimeSpan.FromSeconds(CDbl(DLRec.DLRecencyVal))
            Case "MINUTE"
                wTS = TimeSpan.FromMinutes(CDbl(DLRec.DLRecencyVal))
            Case "HOUR"
                wTS = TimeSpan.FromHours(CDbl(DLRec.DLRecencyVal))
            Case "DAY"
                wTS = TimeSpan.FromDays(CDbl(DLRec.DLRecencyVal))
            Case Else

        End Select
        Return CurrentDate.Subtract(wTS)

    End Function

    ''' <summary>
    ''' Returns the earliest next scheduled instant among the listed days. The day for each entry is
    ''' reached by adding days to today at DLSchTime: a later day adds the difference, the same day
    ''' gives today if the time is still ahead and otherwise one full period later, and an earlier
    ''' day wraps by the period length. Weekly example at Wednesday (3) 10:00 with days 1 and 5 at
    ''' 08:00: day 1 gives 7+1-3 = 5 days, Monday; day 5 gives 2 days, Friday; the result is Friday
    ''' 08:00.
    ''' </summary>
    Private Function FindNextPrd() As Date

        Dim wNowWeekDay As Integer
        Dim wNowMonthDay As Integer
        Dim idx As Integer
        Dim wCalcDate As Date
        Dim wMinDate As Date
        Dim wTime As Date
        Dim wTotDaysInPeriod As Integer

        wNowWeekDay = CInt(CurrentDate.DayOfWeek)
        wNowMonthDay = CurrentDate.Day
        wMinDate = Date.MaxValue
        Select Case UCase(DLRec.DLSchType)
            Case "WEEKLY"
                wTotDaysInPeriod = 7
            Case "MONTHLY"
                ' A monthly period is the current month's length and compares days of the month:
                ' in a 30-day month on the 28th, day 5 gives 30+5-28 = 7 days ahead.
                wTotDaysInPeriod = Date.DaysInMonth(CurrentDate.Year, CurrentDate.Month)
                'Monthly periods compare the day of the month
                wNowWeekDay = wNowMonthDay
            Case Else

        End Select

        wTime = CDate(Date.Now.ToShortDateString & " " & DLRec.DLSchTime)
        For idx = 1 To DLRec.DLNumDoP

            'Calculate next date
            If wNowWeekDay < CDbl(DLRec.DLDoP(idx)) Then
                wCalcDate = wTime.AddDays(CDbl(DLRec.DLDoP(idx)) - wNowWeekDay)
            End If

            If wNowWeekDay = CDbl(DLRec.DLDoP(idx)) Then
                If wTime > CurrentDate Then
                    wCalcDate = wTime
                Else
                    wCalcDate = wTime.AddDays(wTotDaysInPeriod)
                End If
            End If

            If wNowWeekDay > CDbl(DLRec.DLDoP(idx)) Then
                wCalcDate = wTime.AddDays((wTotDaysInPeriod + CDbl(DLRec.DLDoP(idx))) - wNowWeekDay)
            End If

            'Return lowest next date
            If wCalcDate < wMinDate Then wMinDate = wCalcDate
        Next

        ' No listed days leaves wMinDate at MaxValue, and this warning is logged.
        If wMinDate = Date.MaxValue Then ProcessWarning("Deadline " & DLRec.DLNameShort & ": Calculated next deadline error.")

        ' A result not after CurrentDate is replaced by MaxValue, so this deadline adds no wake-up
        ' instead of making SetEventTimer spin.
        If CurrentDate >= wMinDate Then
            ProcessWarning("Deadline " & DLRec.DLNameShort & ": Calculated next deadline (" & wMinDate.ToString & ") not > current.")
            wMinDate = Date.MaxValue
        End If

        Return wMinDate

    End Function

    ''' <summary>
    ''' Rebuilds the Signals file, keeping only active records whose timestamp parses and is not
    ''' before StartPurDate. Records are copied to SignalsNew; then the original is deleted, the
    ''' work file copied back under the original name and the work file deleted. Every failure logs
    ''' an error, sets RC "21" and Shutdown, and leaves by ReturnFail. Between the delete and the
    ''' copy, the kept signals exist only in the work file.
    ''' </summary>
    Private Sub PurgeSignals()

        Dim wUtilLogInFilestream As FileStream
        Dim wUtilLogOutFilestream As FileStream
        Dim wUtilLogOutFileLen As Long
        Dim wUtilLogOutFileName As String
        Dim wUtilLogInFileName As String
        Dim wByte(BatUtil.SignalRecl - 1) As Byte
        Dim wRC As Object
        Dim wRecencyRec As String
        Dim wDLName As Object
        Dim wITName As Object
        Dim wSysName As Object
        Dim wUserName As Object
        Dim wFunctionName As Object
        Dim wStepName As Object
        Dim wTimeStamp As Object
        Dim InLen As Long

        wUtilLogInFileName = DataPath & "\Signals" & BatUtil.WorkSuffix
        wUtilLogOutFileName = DataPath & "\SignalsNew" & BatUtil.WorkSuffix

        ' Ensure that the target does not exist.
        If File.Exists(wUtilLogOutFileName) Then
            Try
                File.Delete(wUtilLogOutFileName)
            Catch ex As Exception
                ProcessError("Error Deleting existing work file " & wUtilLogOutFileName & ":" & ex.Message)
                RC = "21"
                Shutdown = True
                GoTo ReturnFail
            End Try
        End If

        Try
            wUtilLogInFilestream = System.IO.File.Open(wUtilLogInFileName, FileMode.OpenOrCreate, _
                FileAccess.Read, FileShare.Read)
        Catch ex As Exception
            ProcessError("Error opening Signal file:" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

        Try
            wUtilLogOutFilestream = System.IO.File.Open(wUtilLogOutFileName, FileMode.OpenOrCreate, _
                FileAccess.Write, FileShare.Read)
        Catch ex As Exception
            ProcessError("Error opening Work Signal file:" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

        'Copy the active signals that are still recent to the work file
        InLen = 0
        Do

            InitArea(wByte, BatUtil.SignalRecl, " ")

            Try
                wUtilLogInFilestream.Seek(InLen, SeekOrigin.Begin)
                TDec = wUtilLogInFilestream.Read(wByte, 0, BatUtil.SignalRecl)
            Catch ex As Exception
                ProcessError("Error reading Signal file:" & ex.Message)
                RC = "21"
                Shutdown = True
                GoTo ReturnFail
            End Try

            If TDec = 0 Then Exit Do
            ' A partial record at the end is not copied, so the rebuilt file holds only whole
            ' records.
            If TDec < BatUtil.SignalRecl Then
                ProcessWarning("Error purging Signal file: Record too short. Record skipped.")
                Exit Do
            End If

            wRecencyRec = Encoding.ASCII.GetString(wByte, 0, CInt(TDec))

            wRC = Trim(Encoding.ASCII.GetString(wByte, 0, 1))
            ' Zero-based offsets: status at 0, then 30-byte fields at 1, 31, 61, 91, 121, 151 and
            ' 181, the same layout GetSigFields reads from the second character.
            wDLName = Trim(Encoding.ASCII.GetString(wByte, 1, 30))
            wITName = Trim(Encoding.ASCII.GetString(wByte, 31, 30))
            wSysName = Trim(Encoding.ASCII.GetString(wByte, 61, 30))
            wUserName = Trim(Encoding.ASCII.GetString(wByte, 91, 30))
            wFunctionName = Trim(Encoding.ASCII.GetString(wByte, 121, 30))
            wStepName = Trim(Encoding.ASCII.GetString(wByte, 151, 30))
            wTimeStamp = Trim(Encoding.ASCII.GetString(wByte, 181, 30))

            If wRC = "A" Then

                Try
                    TDate = CDate(wTimeStamp)
                Catch ex As Exception
                    ' A record whose timestamp will not parse is dropped from the new file.
                    ProcessWarning("Invalid Timestamp " & wTimeStamp & " in Signal record " & wRecencyRec & _
                        ". Record Purged.")
                    GoTo NextPurgeRec
                End Try

                If TDate < StartPurDate Then GoTo NextPurgeRec

                Try
                    wUtilLogOutFilestream.Seek(wUtilLogOutFileLen, SeekOrigin.Begin)
                    wUtilLogOutFilestream.Write(wByte, 0, BatUtil.SignalRecl)

                Catch ex As Exception
                    ProcessError("Error writing New Signal Rec " & wRecencyRec & ":" & ex.Message)
                    RC = "21"
                    Shutdown = True
                    GoTo ReturnFail
                End Try
                ' wUtilLogOutFileLen starts at zero, so output records are packed from the start
                ' of the work file.
                wUtilLogOutFileLen = wUtilLogOutFileLen + BatUtil.SignalRecl
            End If

NextPurgeRec:
            InLen = InLen + BatUtil.SignalRecl
        Loop

        ' Both streams are closed before the files are deleted and copied.
        wUtilLogInFilestream.Close()
        wUtilLogOutFilestream.Close()

        Try
            File.Delete(wUtilLogInFileName)
        Catch ex As Exception
            ProcessError("Error Deleting existing file " & wUtilLogInFileName & ":" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

        'Rename File
        Try
            File.Copy(wUtilLogOutFileName, wUtilLogInFileName)
        Catch ex As Exception
            ProcessError("Error copying file " & wUtilLogOutFileName & " to " & wUtilLogInFileName & ":" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try


        ' Delete the work file.
        Try
            File.Delete(wUtilLogOutFileName)
        Catch ex As Exception
            ProcessError("Error Deleting work file " & wUtilLogOutFileName & ":" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

ReturnFail:

    End Sub

    ''' <summary>
    ''' Walks the Relays file and sends every active relay that is due. Byte layout: status at 0,
    ''' retry count 1 to 5, limit 6 to 10, last timestamp 11 to 40, next timestamp 41 to 70, host 71
    ''' to 100, port 101 to 110, data 111 to 366. Relays not yet due only pull NextRelayDate
    ''' earlier. A successful send or bad timestamps blank the status; a failure bumps the count and
    ''' reschedules, or blanks the record once the count reaches the limit. Records are rewritten in
    ''' place, and PurgeRelays later drops blanked ones.
    ''' </summary>
    Private Sub CheckRelays()

        Dim wUtilLogInFilestream As FileStream
        Dim wByte(BatUtil.RelayRecl - 1) As Byte
        Dim RWRC As String
        Dim wRecencyRec As String
        Dim wRC As String
        Dim Swait As Boolean
        Dim InLen As Integer

        Dim LastRelayTS As Date
        Dim NextRelayTS As Date
        Dim lstRelayTS As String
        Dim nxtRelayTS As String
        Dim RelayHost As String
        Dim RelayPort As String
        Dim RelayRetry As String
        Dim RelayLimit As String
        Dim RelayData As String
        Dim SendRC As String

        Dim DLName As String
        Dim ITName As String
        Dim FromSys As String
        Dim FromUser As String
        Dim FunctionName As String
        Dim StepName As String
        Dim TimeSent As String

        'Initialize Next TS
        NextRelayDate = Date.MaxValue

        Try
            wUtilLogInFilestream = File.Open(DataPath & "\Relays" & BatUtil.WorkSuffix, FileMode.OpenOrCreate, _
                FileAccess.ReadWrite, FileShare.Read)
        Catch ex As Exception
            RWRC = "Error opening Relays file:" & ex.Message
            ProcessError(RWRC)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

        'Locate Ready relays.
        InLen = 0

        Do Until Swait = True

            'Clear record
            InitArea(wByte, BatUtil.RelayRecl, " ")

            'Read Relay File
            Try
                wUtilLogInFilestream.Seek(InLen, SeekOrigin.Begin)
                TDec = wUtilLogInFilestream.Read(wByte, 0, BatUtil.RelayRecl)
            Catch ex As Exception
                RWRC = "Error reading Relays file:" & ex.Message
                ProcessError(RWRC)
                RC = "21"
                Shutdown = True
                Exit Do
            End Try

            If TDec = 0 Then Exit Do


            wRecencyRec = Encoding.ASCII.GetString(wByte, 0, CInt(TDec))
            If TDec < BatUtil.RelayRecl Then
                ProcessWarning("Short Relay Record recl (" & TDec & ") " & wRecencyRec & " ignored.")
                ' Same handling as in CheckItems: one blank is written at the end of the file and
                ' the scan stops.
                wUtilLogInFilestream.WriteByte(32)
                Exit Do
            End If

            wRC = Trim(Encoding.ASCII.GetString(wByte, 0, 1))
            RelayRetry = Trim(Encoding.ASCII.GetString(wByte, 1, 5))
            RelayLimit = Trim(Encoding.ASCII.GetString(wByte, 6, 5))
            lstRelayTS = Trim(Encoding.ASCII.GetString(wByte, 11, 30))
            nxtRelayTS = Trim(Encoding.ASCII.GetString(wByte, 41, 30))
            RelayHost = Trim(Encoding.ASCII.GetString(wByte, 71, 30))
            RelayPort = Trim(Encoding.ASCII.GetString(wByte, 101, 10))
            RelayData = Encoding.ASCII.GetString(wByte, 111, 256)

            ' Records already blanked are skipped but still counted in the offset.
            If wRC <> "A" Then
                GoTo NextRelay
            End If

            'Test LastRelayTS and NextRelayTS
            Try
                LastRelayTS = CDate(lstRelayTS)
            Catch ex As Exception
                ProcessWarning("Invalid Last Timestamp " & lstRelayTS & " in Relay record " & _
                wRecencyRec & ". Record skipped.")
                ' A relay with an unparseable timestamp is blanked rather than left to fail on
                ' every pass.
                wByte(0) = 32
                GoTo RewriteRelay
            End Try

            Try
                NextRelayTS = CDate(nxtRelayTS)
            Catch ex As Exception
                ProcessWarning("Invalid Next Timestamp " & nxtRelayTS & " in Relay record " & _
                wRecencyRec & ". Record skipped.")
                wByte(0) = 32
                GoTo RewriteRelay
            End Try

            ' Not yet due: only its next time is folded into NextRelayDate.
            If CDate(nxtRelayTS) > CurrentDate Then
                'Store Next Wakeup time in NextRelayDate
                If CDate(nxtRelayTS) < NextRelayDate Then NextRelayDate = CDate(nxtRelayTS)
                GoTo NextRelay
            End If

            'Ready Relay. Read signal record message
            GetSigFields(Mid(RelayData, 15), DLName, ITName, FromSys, FromUser, FunctionName, StepName, TimeSent)

            'Send Relay
            SendRC = SendSignal(RelayData, RelayHost, CInt(Val(RelayPort)))

            'If retry limit exceeded, send error and delete relay record.
            'Otherwise calculate new time

            If SendRC = "" Then
                'Delete sent relay
                wByte(0) = 32
                ' RelayData is a full request with a 14-character header, so the signal fields
                ' parsed from column 15 are used only to describe the relay if it is finally
                ' dropped. A successful send blanks the status for PurgeRelays.
                GoTo RewriteRelay
            End If

            RelayRetry = CStr(CDbl(RelayRetry) + 1)
            ' The relay is dropped on the failure that brings the count to the limit: with a limit
            ' of 3 it is sent three times.
            If Val(RelayRetry) >= Val(RelayLimit) Then
                'Limits met, send error and delete retry file
                ProcessError("Retry limit exceeded. Signal not sent." & _
                    "Deadline:" & DLName & " Item:" & ITName & _
                    " FromSys:" & FromSys & " FromUser:" & FromUser & _
                    " Function:" & FunctionName & " Step:" & StepName & _
                    " TimeSent:" & TimeSent & " ")
                wByte(0) = 32
                GoTo RewriteRelay
            End If

            'Retry not expired, recalculate next time

            lstRelayTS = Date.Now.ToString()

            ' The new count picks the delay: after failures 1 and 2 the next try is ten minutes
            ' later, from failure 3 on it is one hour later.
            nxtRelayTS = CalcNextTS(CDate(lstRelayTS), CInt(RelayRetry))

            If CDate(nxtRelayTS) < NextRelayDate Then NextRelayDate = CDate(nxtRelayTS)

            ' MoveField takes zero-based offsets, matching the reads above, and blank-pads each
            ' field to its width.
            MoveField(wByte, 1, 5, RelayRetry)
            MoveField(wByte, 11, 30, lstRelayTS)
            MoveField(wByte, 41, 30, nxtRelayTS)

            'Write rewrite record
RewriteRelay:
            ' The write position is the start of the record just read, since Read has moved past
            ' it.
            wUtilLogInFilestream.Seek(InLen, SeekOrigin.Begin)
            Try
                wUtilLogInFilestream.Write(wByte, 0, BatUtil.RelayRecl)
            Catch ex As Exception
                RWRC = "Error rewriting Relay Rec " & wRecencyRec & ":" & ex.Message
                ProcessError(RWRC)
                RC = "21"
                Shutdown = True
                Exit Do
            End Try

NextRelay:
            InLen = InLen + BatUtil.RelayRecl
        Loop
ReturnFail:
        ' The stream is Nothing when the open failed; any close error is ignored.
        Try
            wUtilLogInFilestream.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends inMsg as one packet to inHost:inPort and waits for the reply packet. It returns an
    ''' empty string only when the reply arrives, its checksum matches and its text starts with
    ''' "00", the success code SubSignal and SubRelay use. Otherwise it returns an error text, which
    ''' CheckRelays treats as a failed attempt.
    ''' </summary>
    Private Function SendSignal(ByVal inMsg As String, ByVal inHost As String, ByVal inPort As Integer) As String

        Dim CRC(3) As Byte
        Dim SendCRC(3) As Byte
        Dim iIOString As String
        Dim iIOBuff(10000) As Byte
        Dim iIOLen As Integer
        Dim iStream As NetworkStream
        Dim RetMsg As String
        Dim ReadLen As Integer
        Dim GetRC As String

        Dim iDSSock As New TcpClient()

        iIOString = inMsg
        RetMsg = ""

        Try
            ' Linger for 10 seconds lets Close wait for the outgoing packet to be sent.
            iDSSock.LingerState = New LingerOption(True, 10)
            iDSSock.Connect(inHost, inPort)
            iStream = iDSSock.GetStream
            Dim OutBytes() As Byte = Encoding.ASCII.GetBytes(iIOString)
            BatUtil.BuildPacket(OutBytes, iIOBuff, OutBytes.Length, iIOLen, BatUtil.CurrentCmdFmt, True, DebugMode)
            iStream.Write(iIOBuff, 0, iIOLen)
        Catch ex As Exception
            RetMsg = "Connect error: " & ex.Message
            GoTo CloseSock
        End Try

        'Read the reply, check its CRC and status
        ReadLen = BatUtil.GetPacket(iDSSock, iStream, TaskName, BatUtil.CurrentCmdFmt, "Y", iIOBuff, iIOString, _
                                    iIOLen, GetRC, CRC, SendCRC)
        ' GetRC plays the same role as CRCErr in Main: "Y" means the checksums differ.
        If ReadLen <> 0 Then
            RetMsg = BatUtil.EMsg
        ElseIf GetRC = "Y" Then
            RetMsg = "CRC Error. Recieved " & BatUtil.ToHex(SendCRC) & ". Calculated " & BatUtil.ToHex(CRC) & _
                ". Input String:" & iIOString
        ElseIf RTrim(Mid(iIOString, 1, 2)) <> "00" Then
            RetMsg = "SendSignal Reply Error: " & Trim(iIOString)
        End If

CloseSock:
        Try
            ' Errors closing the socket are ignored so they cannot change the result.
            iDSSock.Close()
        Catch ex As Exception
        End Try

        Return RetMsg

    End Function

    ''' <summary>
    ''' Next retry time as text: fewer than three tries adds ten minutes (2 tries at 10:00 gives
    ''' 10:10), three or more adds an hour (3 tries at 10:00 gives 11:00). CStr uses the current
    ''' culture, the same one CheckRelays relies on when it parses the value with CDate.
    ''' </summary>
    Private Function CalcNextTS(ByVal inLastTS As Date, ByVal inNumTry As Integer) As String

        If inNumTry < 3 Then
            Return CStr(inLastTS.AddMinutes(10))
        Else
            Return CStr(inLastTS.AddHours(1))
        End If

    End Function

    ''' <summary>
    ''' Writes inVal into inRec at zero-based offset inOff, exactly inLen bytes: shorter values are
    ''' blank-padded on the right, longer ones cut to inLen. "7" into 5 bytes gives "7" and four
    ''' blanks. outBBuff is at least inLen long, so the final copy never runs past it.
    ''' </summary>
    Private Sub MoveField(ByRef inRec() As Byte, ByVal inOff As Integer, ByVal inLen As Integer, ByVal inVal As String)

        Dim inValBuff() As Byte
        Dim outBLen As Integer
        Dim outBBuff() As Byte

        inValBuff = Encoding.ASCII.GetBytes(inVal)

        If inValBuff.Length > inLen Then
            outBLen = inValBuff.Length
        Else
            outBLen = inLen
        End If

        ReDim outBBuff(outBLen - 1)

        InitArea(outBBuff, outBLen, " ")
        MoveArea(outBBuff, 0, inValBuff, 0, inValBuff.Length)

        MoveArea(inRec, inOff, outBBuff, 0, inLen)

    End Sub

    ''' <summary>
    ''' Splits a signal field area into seven 30-character fields using 1-based positions 1, 31, 61,
    ''' 91, 121, 151 and 181. Only trailing blanks are removed; a string too short for a field gives
    ''' an empty or partial value, since Mid past the end returns what remains.
    ''' </summary>
    Private Sub GetSigFields(ByVal inIOString As String, ByRef rDLName As String, ByRef rITName As String, _
        ByRef rSysName As String, ByRef rUserName As String, ByRef rFunctionName As String, _
        ByRef rStepName As String, ByRef rTimeStamp As String)

        rDLName = RTrim(Mid(inIOString, 1, 30))
        rITName = RTrim(Mid(inIOString, 31, 30))
        rSysName = RTrim(Mid(inIOString, 61, 30))
        rUserName = RTrim(Mid(inIOString, 91, 30))
        rFunctionName = RTrim(Mid(inIOString, 121, 30))
        rStepName = RTrim(Mid(inIOString, 151, 30))
        rTimeStamp = RTrim(Mid(inIOString, 181, 30))

    End Sub


    ''' <summary>
    ''' Rebuilds the Relays file with only active records, with no age test, using the same copy,
    ''' delete, copy back and delete sequence as PurgeSignals. Every failure sets RC "21" and
    ''' Shutdown.
    ''' </summary>
    Private Sub PurgeRelays()

        Dim wUtilLogInFilestream As FileStream
        Dim wUtilLogOutFilestream As FileStream
        Dim wUtilLogOutFileLen As Long
        Dim wUtilLogOutFileName As String
        Dim wUtilLogInFileName As String
        Dim wByte(BatUtil.RelayRecl - 1) As Byte

        Dim wRC As Object
        Dim wRecencyRec As String
        Dim InLen As Long

        wUtilLogInFileName = DataPath & "\Relays" & BatUtil.WorkSuffix
        wUtilLogOutFileName = DataPath & "\RelaysNew" & BatUtil.WorkSuffix

        ' Ensure that the target does not exist.
        If File.Exists(wUtilLogOutFileName) Then
            Try
                File.Delete(wUtilLogOutFileName)
            Catch ex As Exception
                ProcessError("Error Deleting existing work file " & wUtilLogOutFileName & ":" & ex.Message)
                RC = "21"
                Shutdown = True
                GoTo ReturnFail
            End Try
        End If

        'Open Current file for read and new file for write
        Try
            wUtilLogInFilestream = System.IO.File.Open(wUtilLogInFileName, FileMode.OpenOrCreate, _
                FileAccess.Read, FileShare.Read)
        Catch ex As Exception
            ProcessError("Error opening Relay file:" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try


        Try
            wUtilLogOutFilestream = System.IO.File.Open(wUtilLogOutFileName, FileMode.OpenOrCreate, _
                FileAccess.Write, FileShare.Read)
        Catch ex As Exception
            ProcessError("Error opening Work Relay file:" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

        'Copy the active relays to the work file
        InLen = 0
        Do

            'Read record
            InitArea(wByte, BatUtil.RelayRecl, " ")

            Try
                wUtilLogInFilestream.Seek(InLen, SeekOrigin.Begin)
                TDec = wUtilLogInFilestream.Read(wByte, 0, BatUtil.RelayRecl)
            Catch ex As Exception
                ProcessError("Error reading Relay file:" & ex.Message)
                RC = "21"
                Shutdown = True
                GoTo ReturnFail
            End Try

            If TDec = 0 Then Exit Do
            ' A partial trailing record is not copied to the new file.
            If TDec < BatUtil.RelayRecl Then
                ProcessWarning("Error purging Relay file: Record too short. Record skipped.")
                Exit Do
            End If

            wRecencyRec = Encoding.ASCII.GetString(wByte, 0, CInt(TDec))

            wRC = Trim(Encoding.ASCII.GetString(wByte, 0, 1))

            ' Records blanked by CheckRelays, sent or abandoned, are left out here.
            If wRC <> "A" Then
                GoTo NextRelayRec
            End If

            Try
                wUtilLogOutFilestream.Seek(wUtilLogOutFileLen, SeekOrigin.Begin)
                wUtilLogOutFilestream.Write(wByte, 0, BatUtil.RelayRecl)

            Catch ex As Exception
                ProcessError("Error writing New Relay Rec " & wRecencyRec & ":" & ex.Message)
                RC = "21"
                Shutdown = True
                GoTo ReturnFail
            End Try

            wUtilLogOutFileLen = wUtilLogOutFileLen + BatUtil.RelayRecl


NextRelayRec:
            InLen = InLen + BatUtil.RelayRecl
        Loop

        wUtilLogInFilestream.Close()
        wUtilLogOutFilestream.Close()


        Try
            File.Delete(wUtilLogInFileName)
        Catch ex As Exception
            ProcessError("Error Deleting Relay existing file " & wUtilLogInFileName & ":" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

        'Rename File
        Try
            File.Copy(wUtilLogOutFileName, wUtilLogInFileName)
        Catch ex As Exception
            ProcessError("Error copying file " & wUtilLogOutFileName & " to " & wUtilLogInFileName & ":" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try


        ' Delete the work file.
        Try
            File.Delete(wUtilLogOutFileName)
        Catch ex As Exception
            ProcessError("Error Deleting work file " & wUtilLogOutFileName & ":" & ex.Message)
            RC = "21"
            Shutdown = True
            GoTo ReturnFail
        End Try

ReturnFail:

    End Sub


End Module
