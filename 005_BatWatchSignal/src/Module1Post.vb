Imports System.Net.Sockets
Partial Module Module1
    ''' <summary>
    ''' The text covers -D, -I, -S, -P, -F and -T. ProcessParms also accepts -M and -E.
    ''' </summary>
    Private Sub PrintHelp()
        Console.WriteLine("Usage: BatWatchSignal -D deadline -I item [-S server] ")
        Console.WriteLine("                      [-P port] [-F function] [-T step]")
        Console.WriteLine("")
        Console.WriteLine("Required:")
        Console.WriteLine("    -D deadline    Deadline name to report.")
        Console.WriteLine("    -I item        Item name within the deadline to report.")
        Console.WriteLine("Optional:")
        Console.WriteLine("    -S server      Server's TCP name or IP address to contact.")
        Console.WriteLine("    -P port        TCP Port number to use to contact server.")
        Console.WriteLine("    -F function    Function (file name, etc.) name to report.")
        Console.WriteLine("    -T step        Step name within the function to report.")
        Console.WriteLine("")
    End Sub

    ''' <summary>
    ''' Each setting is read in turn, and the first failure is logged and stops the run with "10".
    ''' TStr2 is reused as scratch space for the numeric and true/false values.
    ''' </summary>
    Private Function GetRegSettings() As String
        Dim TStr As String
        Dim TStr2 As String
        TStr = BatUtil.GetSet(SMTPServer, BatUtil.regSMTPServer, True)               'Name of SMTP relay server
        If TStr <> "" Then
            ProcessError(TStr)
            Return "10"
        End If
        TStr = BatUtil.GetSet(TStr2, BatUtil.regSvrPortNum, True)             'Svr Port Number
        If TStr <> "" Then
            ProcessError(TStr)
            Return "10"
        End If
        Try
            ' CInt throws on an empty or non-numeric value, so SvrPortNum must be set to a number.
            SvrPortNum = CInt(TStr2)
        Catch ex As Exception
            ProcessError("Error retrieving Setting SvrPortNum, not numeric:" + TStr2)
            Return "10"
        End Try
        TStr = BatUtil.GetSet(SigSvrName, BatUtil.regDftSigSvrName, True)             'Signal Svr addr (DNS or IP)
        If TStr <> "" Then
            ProcessError(TStr)
            Return "10"
        End If
        TStr = BatUtil.GetSet(TStr2, BatUtil.regDftSigSvrPort, True)             'Signal Svr PortNum
        If TStr <> "" Then
            ProcessError(TStr)
            Return "10"
        End If
        ' A blank signal server port falls back to SvrPortNum.
        If TStr2 = "" Then
            SigSvrPort = SvrPortNum
        Else
            Try
                SigSvrPort = CInt(TStr2)
            Catch ex As Exception
                ProcessError("Error retrieving Setting SigSvrPort, not numeric:" + TStr2)
                Return "10"
            End Try
        End If
        TStr = BatUtil.GetSet(TStr2, BatUtil.regSigRelay, False)        'If SigRelay is enabled. 
        If TStr <> "" Then
            ProcessError(TStr)
            Return "10"
        End If
        ' Case and surrounding spaces are ignored, so " true " is accepted. An empty value is
        ' rejected.
        TStr2 = UCase(Trim(TStr2))
        If Not (TStr2 = "TRUE") And Not (TStr2 = "FALSE") Then
            ProcessError("Error retrieving Setting SigRelay, not true/false:" + TStr2)
            Return "10"
        End If
        If TStr2 = "TRUE" Then
            SigRelay = True
        Else
            SigRelay = False
        End If
        TStr = BatUtil.GetSet(SvrAdptAddr, BatUtil.regSvrAdptAddr, True)             'Name of server adapter to contact (DNS or IP addr)
        If TStr <> "" Then
            ProcessError(TStr)
            Return "10"
        End If
        Return "00"
    End Function

    ''' <summary>
    ''' This builds a fixed 256-character message using the Mid statement, which never changes the
    ''' string length. Values are space-padded or cut to fit their field, so a 40-character deadline
    ''' name keeps its first 30 characters. Positions 225 to 256 stay as spaces.
    ''' </summary>
    Private Function SendSignal() As String
        Dim CRCChk As String
        Dim CRCVal(3) As Byte
        Dim TempCRC(3) As Byte
        Dim Output_Bytes(), Msg_Bytes() As Byte
        Dim OutputLen As Integer
        Dim IOString As String
        Dim TStream As NetworkStream
        Dim IOMsg As String
        Dim tSock As New TcpClient
        Dim EMsg As String
        Dim TStr As String
        ' The buffer has indexes 0 to 10000 (10001 bytes) and is used both to send the packet and
        ' to receive the reply.
        Msg_Bytes = New Byte(10000) {}

        IOString = Space(256)                               'Build the message
        Mid(IOString, 1, 10) = "SIGNAL"                     'Message written in IP Command Message Formats.inf
        Mid(IOString, 11, 4) = BatUtil.CurrentCmdFmt        '256 byte message consists of a
        Mid(IOString, 15, 30) = DeadlineName                '10 byte command type,
        Mid(IOString, 45, 30) = ItemName                    '4 byte format of the command
        Mid(IOString, 75, 30) = Environment.MachineName     'and 7 30 byte parameters in the following order
        Mid(IOString, 105, 30) = UserName                   '   Deadline name
        Mid(IOString, 135, 30) = FunctionName               '   Item name
        Mid(IOString, 165, 30) = StepName                   '   Machine name
        Mid(IOString, 195, 30) = Date.Now.ToString          '   UserName
        ' IOString is later filled with the reply, so this copy keeps the outgoing message for the
        ' relay.
        IOMsg = IOString                                    '   FunctionName
        '                                                   '   StepName
        '                                                   '   Current date/time

        If ServerName = "" Then
            SysName = Environment.MachineName
        Else
            SysName = ServerName
        End If
        Try
            ' Linger is on with a 10-second timeout, so Close waits up to 10 seconds for unsent
            ' data to be delivered.
            tSock.LingerState = New System.Net.Sockets.LingerOption(True, 10)   'Write packet to socket
            tSock.Connect(SysName, PortNum)
        Catch ex As Exception
            EMsg = "Connect error: " + ex.Message + " " & BatUtil.AddConnectErrNotes
            ' No stream exists yet, so Close is skipped and the code goes straight to the relay
            ' decision.
            GoTo CheckSent
        End Try
        Try                                                                 'Make sure the socket doesn't close 
            TStream = tSock.GetStream                                       'immediately on sending the last
        Catch ex As Exception
            EMsg = "Getstream error: " + ex.Message + " " & BatUtil.AddConnectErrNotes
            GoTo CloseSocket
        End Try
        ' ASCII encoding turns each non-ASCII character into "?". This keeps 256 characters as 256
        ' bytes.
        Output_Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(IOString)  'Message is a 256 byte message
        OutputLen = Len(IOString)                                          'Convert message to an output string
        BatUtil.BuildPacket(Output_Bytes, Msg_Bytes, Output_Bytes.Length, OutputLen, BatUtil.CurrentCmdFmt, True, DebugMode)    'Add in ETX and CRC values
        Try
            ' The write sends OutputLen bytes of Msg_Bytes as they were left by BuildPacket.
            TStream.Write(Msg_Bytes, 0, OutputLen)                           'Send the message to the server and wait for a reply
        Catch ex As Exception
            EMsg = " Signal Write Error:" + ex.Message
            GoTo CloseSocket
        End Try
        ' A nonzero result means the receive failed, and the reason is in BatUtil.EMsg. CRCChk "Y"
        ' marks a checksum mismatch.
        TDec = BatUtil.GetPacket(tSock, TStream, TaskName, BatUtil.CurrentCmdFmt, "Y", Msg_Bytes, IOString, OutputLen, CRCChk, CRCVal, TempCRC)
        If TDec <> 0 Then
            EMsg = BatUtil.EMsg
            GoTo CloseSocket
        End If
        If CRCChk = "Y" Then
            EMsg = "CRC Error. Recieved " + BatUtil.ToHex(TempCRC) + ". Calculated " + BatUtil.ToHex(CRCVal) + ". Input String:" & IOString
            GoTo CloseSocket
        End If
        ' The reply starts with a two-character status, where "00" means accepted. Any other
        ' status must be followed by error text starting at position 3.
        If OutputLen < 6 Then
            EMsg = "SendSignal Reply: Len < 6" + IOString
            GoTo CloseSocket
        End If
        TStr = RTrim(Mid(IOString, 1, 2))
        If TStr <> "00" Then
            If OutputLen < 7 Then
                EMsg = "SendSignal Reply Error: Len < 7" + IOString
                GoTo CloseSocket
            End If
            EMsg = "SendSignal Reply Error: " + Trim(Mid(IOString, 3))
            GoTo CloseSocket
        End If
CloseSocket:
        Try
            tSock.Close()
        Catch ex As Exception
        End Try
CheckSent:
        ' EMsg is never assigned on the success path. In VB, Nothing compares equal to "".
        If EMsg = "" Then
            Return ""
        End If
        ' Without relay, the direct-send error is logged and returned, and Main exits with 1.
        If Not SigRelay Then                        'Are we relaying signals if we can't send
            ProcessError(EMsg)                      'directly to the server?
            Return EMsg
        End If
        ' The relay receives the untouched 256-character signal plus the target server and port,
        ' so the local server can forward it.
        EMsg = SendRelay(IOMsg, SysName, PortNum, EMsg)    'We have failed to talk to the specified server.
        Return EMsg                                 'Attempt to relay the signal through our BatWatchServer
    End Function

    ''' <summary>
    ''' This builds a 512-character RELAY message. Positions 1-10 hold the command, 11-14 the
    ''' format, 15-44 the target server, 45-54 the port text, and 55-310 the original signal. The
    ''' Integer port arrives as text, for example 5000 becomes "5000".
    ''' </summary>
    Private Function SendRelay(ByVal inIOString As String, ByVal inSvrName As String, ByVal inPortNum As String, ByVal inErrStr As String) As String
        'Connect to our default server and specify how to relay this signal to the central server
        Dim CRCChk As String
        Dim CRCVal(3) As Byte
        Dim TempCRC(3) As Byte
        Dim Output_Bytes(), Msg_Bytes() As Byte
        Dim OutputLen As Integer
        Dim IOString As String
        Dim TStream As NetworkStream
        Dim tSock As New TcpClient
        Dim TStr As String
        Dim RMsg As String
        Dim EMsg As String
        Msg_Bytes = New Byte(10000) {}

        IOString = Space(512)                               'Build the message
        Mid(IOString, 1, 10) = "RELAY"                      'Message written in IP Command Message Formats.inf
        Mid(IOString, 11, 4) = BatUtil.CurrentCmdFmt        '512 byte message consists of a
        Mid(IOString, 15, 30) = inSvrName                   '10 byte command type
        Mid(IOString, 45, 10) = inPortNum                   '4 byte format of the command
        Mid(IOString, 55, 256) = inIOString                 'Name of signal server
        '                                                   'Port number of signal server
        '                                                   '256 bytes of signal to relay

        If SvrAdptAddr = "" Then
            SysName = Environment.MachineName
        Else
            SysName = SvrAdptAddr
        End If
        Try
            tSock.LingerState = New System.Net.Sockets.LingerOption(True, 10)   'Write packet to socket
            tSock.Connect(SysName, SvrPortNum)
        Catch ex As Exception
            RMsg = "Connect error: " + ex.Message + " " & BatUtil.AddConnectErrNotes
            GoTo CheckRelayed
        End Try
        Output_Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(IOString)  'Message is a 512 byte message
        OutputLen = Len(IOString)                                          'Convert message to an output string
        BatUtil.BuildPacket(Output_Bytes, Msg_Bytes, Output_Bytes.Length, OutputLen, BatUtil.CurrentCmdFmt, True, DebugMode)    'Add in ETX and CRC values
        Try                                                                  'Write packet to socket
            TStream = tSock.GetStream                                        'Make sure the socket doesn't close 
            TStream.Write(Msg_Bytes, 0, OutputLen)                           'immediately on sending the last
        Catch ex As Exception
            RMsg = " Signal Write Error:" + ex.Message
            GoTo EndRelay
        End Try
        TDec = BatUtil.GetPacket(tSock, TStream, TaskName, BatUtil.CurrentCmdFmt, "Y", Msg_Bytes, IOString, OutputLen, CRCChk, CRCVal, TempCRC)
        If TDec <> 0 Then
            RMsg = BatUtil.EMsg
            GoTo EndRelay
        End If
        If CRCChk = "Y" Then
            RMsg = "CRC Error. Recieved " + BatUtil.ToHex(TempCRC) + ". Calculated " + BatUtil.ToHex(CRCVal) + ". Input String:" & IOString
            GoTo EndRelay
        End If
        If OutputLen < 6 Then
            RMsg = "SendSignal Reply: Len < 6" + IOString
            GoTo EndRelay
        End If
        TStr = RTrim(Mid(IOString, 1, 2))
        If TStr <> "00" Then
            If OutputLen < 7 Then
                RMsg = "SendSignal Reply Error: Len < 7" + IOString
                GoTo EndRelay
            End If
            ' This takes OutputLen - 6 characters from position 3. For example, a 20-character
            ' reply yields 14 characters of error text.
            RMsg = "SendSignal Reply Error: " + Trim(Mid(IOString, 3, OutputLen - 6))
            GoTo EndRelay
        End If
EndRelay:
        Try
            tSock.Close()
        Catch ex As Exception
        End Try
CheckRelayed:
        If RMsg <> "" Then
            ' Both the relay error and the original direct-send error are logged so the whole
            ' failure can be seen.
            ProcessError("Unable to relay signal due to error:" + RMsg + vbCrLf + "Original error:" + inErrStr)
            EMsg = RMsg
            GoTo RelayExit
        End If
        ' A successful relay is logged only as a warning and returns an empty string, so Main
        ' exits with 0.
        ProcessWarning("Problem contacting BatWatch server. Signal relayed to local server for retries:" + vbCrLf + inErrStr)
        EMsg = ""
RelayExit:
        Return EMsg
    End Function

    '***************************************************************************
    '***************************************************************************
    Private Sub ProcessError(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() + inMsg, System.Diagnostics.EventLogEntryType.Error)
    End Sub

    Private Sub ProcessWarning(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() + inMsg, System.Diagnostics.EventLogEntryType.Warning)
    End Sub

    Private Sub ProcessInfo(ByVal inMsg As String)
        BatUtil.ProcessMsg(ProcessHdr() + inMsg, System.Diagnostics.EventLogEntryType.Information)
    End Sub

    ''' <summary>
    ''' This uses the fields as currently set. Errors raised before parsing finishes show those
    ''' fields as empty.
    ''' </summary>
    Private Function ProcessHdr() As String
        Dim TStr As String
        TStr = "Machine Name: " + Environment.MachineName + vbCrLf
        TStr = TStr + "Function Name: " + FunctionName + vbCrLf
        TStr = TStr + "Step Name: " + StepName + vbCrLf
        TStr = TStr + "Deadline Name: " + DeadlineName + vbCrLf
        TStr = TStr + "Item Name: " + ItemName + vbCrLf
        Return TStr
    End Function
End Module
