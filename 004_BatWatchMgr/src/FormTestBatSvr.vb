' Sends one ECHO test command to a BatWatch server over TCP and reports each step in lblMsg.
' Loading the form clears the status label and sets up help and tooltips. The Send button
' validates the port through EditFields, connects, builds a fixed-width 256-character request,
' wraps it with BatUtil.BuildPacket, writes it, reads the reply with BatUtil.GetPacket and always
' closes the socket at the end. TDec is shared scratch: EditFields puts the parsed port in it, and
' btnSend_Click then reuses it for the result of GetPacket.
Option Strict On
Option Explicit On 
Imports BatWatchFunctions
Imports System.Net.Sockets
Imports System.Text

Public Class FormTestBatSvr

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub FormTestBatSvr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = ""
        SetHelp()

    End Sub
    Private Sub SetHelp()

        HP1.HelpNamespace = BatUtil.HelpFileName

        TT1.SetToolTip(txtHost, _
            "The host name or IP address of the machine that has the BatWatch Server.")
        TT1.SetToolTip(txtSvrPortNum, _
            "The port number the BatWatch Server is listening on.")
        TT1.SetToolTip(btnSend, _
        "Send the test message to the BatWatch Server.")
        TT1.SetToolTip(btnClear, _
        "Clear the message area.")
        TT1.SetToolTip(lblMsg, _
            "Status information from each command sent.")
    End Sub

    ''' <summary>
    ''' Each step appends "OK" or an error to lblMsg. Every failure after a successful connect jumps
    ''' to CloseConnection, so the client is closed on all paths.
    ''' </summary>
    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Dim TCPClt As New TcpClient
        ' The array holds 513 bytes. Its length is passed to BuildPacket as OutPacketSize, and the
        ' write then sends OutPacketSize bytes.
        Dim OutPacket(512) As Byte
        Dim OutPacketSize As Integer
        Dim CRCCalc(3) As Byte
        Dim CRCRead(3) As Byte
        Dim SVR As NetworkStream
        Dim OrigUser As String
        Dim writestr As String
        Dim BInput As Byte()

        Dim RetStr As String
        Dim ErrStr As String


        ' EditFields returns "" when the input is valid. Any other text is an error message, which
        ' stays on screen while the unused client is closed.
        lblMsg.Text = EditFields()
        If lblMsg.Text <> "" Then
            Beep()
            TCPClt.Close()
            Return
        End If

        lblMsg.Text = "Connect:"
        Try
            ' An empty host targets this machine by its own name.
            If txtHost.Text = "" Then
                ' Close will wait up to 10 seconds to send any data still queued.
                TCPClt.LingerState = New LingerOption(True, 10)
                TCPClt.Connect(System.Environment.MachineName, CInt(txtSvrPortNum.Text))
            Else
                TCPClt.LingerState = New LingerOption(True, 10)
                TCPClt.Connect(txtHost.Text, CInt(txtSvrPortNum.Text))
            End If

        Catch ex As Exception
            lblMsg.Text = lblMsg.Text & vbCrLf & "Connect Error:" & ex.Message & _
                            vbCrLf & "Verify the Name and port are correct. " & _
                            "Verify the server is started. " & _
                            "Make sure no routers/servers are blocking the ports."
            TCPClt.Close()
            Return
        End Try

        lblMsg.Text = lblMsg.Text & " OK"

        ' The record layout is: columns 1-10 the command, 11-14 the format, 15-44 the machine
        ' name, 45-104 the user and 105 the flag. The Mid statement never lengthens the string, so
        ' Space(256) fixes its size, and longer values are cut to fit their field.
        writestr = Space(256)
        Mid(writestr, 1, 10) = "ECHO"
        Mid(writestr, 11, 4) = BatUtil.CurrentCmdFmt
        Mid(writestr, 15, 30) = System.Environment.MachineName
        OrigUser = System.Environment.UserDomainName
        ' Without a domain only the bare user name is sent, for example "bob" rather than
        ' "CORP\bob".
        If OrigUser <> "" Then OrigUser = OrigUser & "\"
        OrigUser = OrigUser & System.Environment.UserName
        Mid(writestr, 45, 60) = OrigUser
        Mid(writestr, 105, 1) = "Y"

        'Create the packet
        BInput = System.Text.Encoding.ASCII.GetBytes(writestr)
        OutPacketSize = OutPacket.Length
        BatUtil.BuildPacket(BInput, OutPacket, _
                        BInput.Length, _
                        OutPacketSize, BatUtil.CurrentCmdFmt, True, False)

        lblMsg.Text = lblMsg.Text & vbCrLf & "Write:"

        Try
            SVR = TCPClt.GetStream
            SVR.Write(OutPacket, 0, OutPacketSize)
        Catch ex As Exception
            lblMsg.Text = lblMsg.Text & vbCrLf & "Write Error" & ex.Message
            GoTo CloseConnection
        End Try
        lblMsg.Text = lblMsg.Text & " OK"

        lblMsg.Text = lblMsg.Text & vbCrLf & "Read:"
        TDec = BatUtil.GetPacket(TCPClt, SVR, "BatWatchMgr", _
                                 BatUtil.CurrentCmdFmt, _
                                 "Y", OutPacket, _
                                 RetStr, OutPacketSize, _
                                 ErrStr, CRCCalc, CRCRead)

        ' A nonzero result from GetPacket is treated as failure, and BatUtil.EMsg is shown.
        If TDec <> 0 Then
            lblMsg.Text = lblMsg.Text & vbCrLf & BatUtil.EMsg
            GoTo CloseConnection
        End If

        If ErrStr = "Y" Then
            ' This replaces the whole step log instead of adding to it, so the CRC values and raw
            ' reply stay readable.
            lblMsg.Text = "CRC Error. Recieved " & _
                BatUtil.ToHex(CRCRead) & ". Calculated " & _
                BatUtil.ToHex(CRCCalc) & ". Input String:" & RetStr
            GoTo CloseConnection
        End If

        lblMsg.Text = lblMsg.Text & " " & Mid(RetStr, 1, OutPacketSize)

CloseConnection:
        lblMsg.Text = lblMsg.Text & vbCrLf & "Close:"
        Try
            TCPClt.Close()
            lblMsg.Text = lblMsg.Text & " OK"
        Catch ex As Exception
            lblMsg.Text = lblMsg.Text & vbCrLf & "Close Error" & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Trims both fields but checks only the port. It returns the first error found, or "".
    ''' </summary>
    Private Function EditFields() As String
        'Make sure entered data is reasonable


        txtHost.Text = Trim(txtHost.Text)

        txtSvrPortNum.Text = Trim(txtSvrPortNum.Text)

        Try
            ' CDec accepts decimals, so "80.5" parses here and the Int check below rejects it,
            ' because 80 <> 80.5.
            TDec = CDec(txtSvrPortNum.Text)
        Catch ex As Exception
            txtSvrPortNum.Focus()
            Return "Value must be an integer."
        End Try
        If Int(TDec) <> TDec Then
            txtSvrPortNum.Focus()
            Return "Value must be an integer."
        End If
        ' "70000" is a whole number but falls outside 0-65535.
        If TDec < 0 Or TDec > 65535 Then
            txtSvrPortNum.Focus()
            Return "Value must be in the range of 0 thru 65535."
        End If


        Return "" ' No errors
    End Function

   

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        lblMsg.Text = ""
    End Sub

End Class
