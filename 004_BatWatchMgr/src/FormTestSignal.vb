' Sends a test ECHO packet to a server over TCP and logs each step (connect, write, read, close)
' in lblMsg. Loading the form clears the log and sets up help and tooltips. On Send, EditFields
' checks the port first; the click handler then connects, builds the packet with
' BatUtil.BuildPacket, writes it, and reads the reply with BatUtil.GetPacket. Port validation and
' the GetPacket result code both go through the module-wide TDec, so nothing else may change it
' while a send is running.
Imports System.Net.Sockets

Public Class FormTestSignal

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

    Private Sub FormTestBatSvr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = ""
        SetHelp()
    End Sub

    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName

        TT1.SetToolTip(txtHost, "The host name or IP address of the machine that has the BatWatch Server.")
        TT1.SetToolTip(txtSvrPortNum, "The port number the BatWatch Server is listening on.")
        TT1.SetToolTip(btnSend, "Send the test message to the BatWatch Server.")
        TT1.SetToolTip(btnClear, "Clear the message area.")
        TT1.SetToolTip(lblMsg, "Status information from each command sent.")
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Dim CRC() As Byte      ' Current CRC value
        Dim CRC2() As Byte     ' CRC value received
        Dim RpyErr As String
        Dim RpyData As String
        Dim OutStream As NetworkStream
        Dim OutBuf() As Byte
        Dim OutLen As Integer
        Dim OutStr As String
        Dim OutBytes() As Byte
        Dim tc As TcpClient

        frmTestBatSvr.txtHost.Text = txtHost.Text
        lblMsg.Text = BatUtil.GetSet(frmTestBatSvr.txtSvrPortNum.Text, BatUtil.regSvrPortNum, False)
        ' Index 100 makes a 101-byte buffer. OutLen starts at that length, and its value after
        ' BuildPacket is the byte count written.
        ReDim OutBuf(100)
        tc = New TcpClient
        ' Both CRC arrays hold 4 bytes. GetPacket fills them, and they are shown in hex when the
        ' reply fails its CRC check.
        ReDim CRC(3)
        ReDim CRC2(3)

        lblMsg.Text = EditFields()
        ' A validation message stops the send before any connection is made, and the unconnected
        ' client is closed.
        If lblMsg.Text <> "" Then Beep() : tc.Close() : Exit Sub

        ' Connect
        lblMsg.Text = "Connect:"
        Try
            If txtHost.Text = "" Then
                ' With linger on, Close waits up to 10 seconds for unsent data to be delivered.
                tc.LingerState = New System.Net.Sockets.LingerOption(True, 10)
                ' A blank host means this machine, reached by name. The port text is converted
                ' implicitly; EditFields has already checked that it is an integer from 0 through
                ' 65535.
                tc.Connect(System.Environment.MachineName, txtSvrPortNum.Text)
            Else
                tc.LingerState = New System.Net.Sockets.LingerOption(True, 10)
                tc.Connect(txtHost.Text, txtSvrPortNum.Text)
            End If

        Catch e1 As Exception
            lblMsg.Text &= (vbCrLf & "Connect Error:" _
                                  & e1.Message _
                                  & vbCrLf & "Verify the Name and port " _
                                  & "are correct. Verify the server is " _
                                  & "started. Make sure no routers/servers " _
                                  & "are blocking the ports.")
            tc.Close()
            Exit Sub
        End Try
        lblMsg.Text &= " OK"

        ' Send test message
        OutStr = "ECHO" & Space(6) & BatUtil.CurrentCmdFmt
        OutBytes = System.Text.Encoding.ASCII.GetBytes(OutStr)
        OutLen = OutBuf.Length
        BatUtil.BuildPacket(OutBytes, OutBuf, OutBytes.Length, OutLen, _
                                BatUtil.CurrentCmdFmt, True, False)
        lblMsg.Text &= vbCrLf & "Write:"
        Try
            OutStream = tc.GetStream
            OutStream.Write(OutBuf, 0, OutLen)

        Catch e2 As Exception
            lblMsg.Text &= vbCrLf & "Write Error" & e2.Message
            ' If the write fails, the read is skipped and the connection is still closed.
            GoTo CloseConnection
        End Try
        lblMsg.Text &= " OK"


        ' Read reply message
        lblMsg.Text &= vbCrLf & "Read:"
        ' A non-zero return means the read failed, with the reason in BatUtil.EMsg. RpyErr "Y"
        ' means the received and calculated CRCs differ.
        TDec = BatUtil.GetPacket(tc, OutStream, "BatWatchMgr", _
                                    BatUtil.CurrentCmdFmt, "Y", OutBuf, _
                                    RpyData, OutLen, RpyErr, CRC, CRC2)
        If TDec <> 0 Then
            lblMsg.Text &= vbCrLf & BatUtil.EMsg
        Else
            If RpyErr = "Y" Then
                ' This assignment replaces the log instead of appending, so the earlier step
                ' results are lost on a CRC error.
                lblMsg.Text = "CRC Error. Recieved " & BatUtil.ToHex(CRC2) _
                                 & ". Calculated " & BatUtil.ToHex(CRC) _
                                 & ". Input String:" & RpyData
            Else
                ' OutLen now holds the reply length, so only that many characters of RpyData are
                ' shown.
                lblMsg.Text &= " " & Mid(RpyData, 1, OutLen)
            End If
        End If
CloseConnection:

        ' Close
        lblMsg.Text &= vbCrLf & "Close:"
        Try
            tc.Close()
            lblMsg.Text &= " OK"
        Catch e4 As Exception
            lblMsg.Text &= (vbCrLf & "Close Error" & e4.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns an error message, or an empty string if the port is valid. Assigning non-numeric or
    ''' empty text to the Decimal TDec throws, which is reported as not an integer.
    ''' </summary>
    Private Function EditFields() As String

        txtHost.Text = Trim(txtHost.Text)
        txtSvrPortNum.Text = Trim(txtSvrPortNum.Text)
        Try
            TDec = txtSvrPortNum.Text
        Catch ex As Exception
            txtSvrPortNum.Focus()
            Return ("Value must be an integer.")
        End Try
        ' Int strips the fraction, so "80.5" gives 80, which is not equal to 80.5, and it is
        ' rejected.
        If Int(TDec) <> TDec Then
            txtSvrPortNum.Focus()
            Return ("Value must be an integer.")
        ElseIf TDec < 0 Or TDec > 65535 Then
            txtSvrPortNum.Focus()
            Return ("Value must be in the range of 0 thru 65535.")
        End If

        Return ("")
    End Function

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        lblMsg.Text = ""
    End Sub
End Class
