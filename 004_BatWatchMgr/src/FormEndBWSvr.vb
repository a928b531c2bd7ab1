Imports System.Net.Sockets
Imports System.Text
Imports BatWatchFunctions.BatWatchFunctions
''' <summary>
''' Sends an end command to a BatWatch server over TCP and closes with OK only when that command was
''' written without error.
''' </summary>
Public Class FormEndBWSvr
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    Dim Sysname As String
    Dim OutCmd As String

    Private Sub FormEndBWSvr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblMsg.Text = ""

        Call SetHelp()

        txtServerName.Text = ""

    End Sub

    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName
        TT1.SetToolTip(txtServerName, "The Host name or IP Address of the machine that has the BatWatch Server.")
        TT1.SetToolTip(btnEnd, "End the BatWatch Server.")
    End Sub

    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Dim CmdClient As TcpClient = New TcpClient()
        Dim NetStream1 As NetworkStream
        Dim InBuff(512) As Byte
        Dim OutBuff() As Byte
        Dim IBLen As Integer
        Dim OrigUser As String

        lblMsg.Text = ""
        If txtServerName.Text = "" Then
            Sysname = System.Environment.MachineName
        Else
            Sysname = txtServerName.Text
        End If

        ' If the port number of BatWatch server is different from what is configured as a default, then
        '   set TCP port number to connect to.
        TStr2 = BatUtil.GetSet(TStr, BatUtil.regSvrPortNum)
        ' Val yields 0 when the stored text does not begin with a number.
        SvrPortNum = Val(TStr)

        Try
            'Connect to server using TCP at BW SvrPortNum
            CmdClient.LingerState = New LingerOption(True, 10)
            ' If the connection fails, the form stays open and shows the message.
            CmdClient.Connect(Sysname, SvrPortNum)
        Catch er1 As System.Exception
            ' if the connection failed, report it
            lblMsg.Text = "Connect error (Server may not be active)."
            CmdClient.Close()
            Exit Sub
        End Try

        ' Send sub-task end command to BatWatch server.
        OutCmd = Space(256)
        ' Fixed-column command: 1-10 command name, 11-14 format, 15-44 machine name, 45-104 user.
        ' The Mid statement never lengthens the string, so longer values are cut to their field
        ' and shorter ones are left space padded.
        Mid(OutCmd, 1, 10) = "EOJ"
        Mid(OutCmd, 11, 4) = BatUtil.CurrentCmdFmt
        Mid(OutCmd, 15, 30) = System.Environment.MachineName
        OrigUser = System.Environment.UserDomainName
        If OrigUser <> "" Then
            OrigUser = OrigUser + "\"
        End If
        OrigUser = OrigUser + System.Environment.UserName
        Mid(OutCmd, 45, 60) = OrigUser

        ' ASCII encoding turns any non-ASCII character into '?'. The packet BuildPacket makes of
        ' the 256 characters is sent.
        OutBuff = ASCIIEncoding.ASCII.GetBytes(OutCmd)
        ' InBuff(512) holds 513 bytes, so 513 is passed.
        IBLen = InBuff.Length
        'Call BatWatch server to have subtask ended
        Call BatUtil.BuildPacket(OutBuff, InBuff, OutBuff.Length, IBLen, BatUtil.CurrentCmdFmt, True, False)


        Try
            NetStream1 = CmdClient.GetStream()
            'Send the command to the Server
            NetStream1.Write(InBuff, 0, IBLen)
        Catch er1 As Exception
            lblMsg.Text = "Write Error" & er1.Message.ToString
        End Try

        ' Close connection to BatWatch
        Try
            ' Errors on close are ignored, because the result rests only on the write.
            CmdClient.Close()
        Catch ER2 As Exception
        End Try

        ' A message here means the write failed, so the form stays open.
        If lblMsg.Text <> "" Then Exit Sub
        ' If server is ended, go back to the calling GUI
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
