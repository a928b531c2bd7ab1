' Asks a remote web service to e-mail a customer's account details to the address typed twice on
' the form. btnGo_Click first runs EditFields, and any message it returns stops the request. It
' then builds a 14-character command, runs EncryptStr over it with a key made from the address,
' and appends a CRC32. It sends the result through the CustInfo service and turns the
' two-character reply code into a message in lblMsg.
Imports System.Net.Sockets
Imports System.Text
Imports BatWatchFunctions.BatWatchFunctions
Public Class FormEmailInfo
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    Dim WebSvc As New CustInfo.Service1
    Dim RegSvcURL As String

    Private Sub FormEmailInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtBilltoEmailAddr.Text = ""
        txtBilltoEmailAddrRe.Text = ""
        lblMsg.Text = ""
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim ClntSkt As New TcpClient
        Dim OutBuff() As Byte
        Dim InBuff(10000) As Byte
        Dim TempOutBuff() As Byte
        Dim EncBuffLen As Integer
        Dim CRC32Byte(3) As Byte
        Dim OutCmd As String
        Dim RtnStr As String
        Dim I1 As Integer
        Dim KeyStr As String

        OutBuff = New Byte(3) {}
        TempOutBuff = New Byte(3) {}

        ' EditFields returns an empty string when the input passes, so any text shown here means
        ' no request is made.
        lblMsg.Text = EditFields()
        If lblMsg.Text <> "" Then
            Beep()
            ClntSkt.Close()
            Exit Sub
        End If

        TStr = BatUtil.GetSet(RegSvcURL, BatUtil.regWebSvcURL)

        'Build command to request for account change email setup
        OutCmd = Space(1024)
        ' The Mid statement writes the seven letters into a ten-character field and leaves spaces
        ' after them. Columns 11 to 14 then hold the zero-filled level, so the first 14
        ' characters, SLen, cover both fields.
        Mid(OutCmd, 1, 10) = "EMLCUST"
        Mid(OutCmd, 11, 4) = BatUtil.ZeroFill(BatUtil.QUAVABEXSvrLvl, 4)

        Dim SLen As Integer
        Dim TempBuff() As Byte
        Dim T1 As String
        Dim EncStr As String

        SLen = 14
        ' The key is the first address padded with spaces to 256 characters. The Mid statement
        ' copies at most 256 characters, so a longer address is cut.
        KeyStr = Space(256)
        Mid(KeyStr, 1, 256) = txtBilltoEmailAddr.Text
        EncBuffLen = 256
        OutBuff = New Byte(10000) {}
        TempBuff = ASCIIEncoding.ASCII.GetBytes(Mid(OutCmd, 1, SLen))
        MoveArea(OutBuff, 0, TempBuff, 0, TempBuff.Length)
        T1 = TempBuff.Length
        EncStr = EncryptStr(KeyStr, OutBuff, T1)
        ' The CRC covers the first T1 (14) bytes after the EncryptStr call. Its four bytes are
        ' placed right after them, at offsets 14 to 17.
        I1 = CRC32(OutBuff, 0, T1, CRC32Byte)
        Call MoveArea(OutBuff, T1, CRC32Byte, 0, CRC32Byte.Length)
        T1 = T1 + 4

        WebSvc.Url = RegSvcURL + "/CustInfo/Service1.asmx"
        WebSvc.Timeout = 30000

        ' This shrinks the 10001-byte buffer to T1 bytes, 14 + 4 = 18, at indexes 0 to 17, so only
        ' the command and the CRC are passed along with that length.
        ReDim Preserve OutBuff(T1 - 1)
        Try
            RtnStr = WebSvc.SubEmlCust(OutBuff, CInt(T1))
        Catch Er1 As Exception
            lblMsg.Text = "Error connecting to the QUAVABEX server. Please try again later." & vbCrLf & "Internal message: " & Er1.Message
            ClntSkt.Close()
            Exit Sub
        End Try

        ' The first two characters are the result code. In the default case, up to 256 characters
        ' after the code are shown as the server's text.
        RpyRC = Mid(RtnStr, 1, 2)
        Select Case RpyRC
            Case "00"
                lblMsg.Text = "Your information has been e-mailed."
            Case "21"
                lblMsg.Text = "The QUAVABEX server detected an error. Please try again later."
            Case "31"
                lblMsg.Text = "Your e-mail address is not regitered with QUAVABEX."
            Case Else
                lblMsg.Text = "The server detected an error. Error Reported:" & Trim(Mid(RtnStr, 3, 256))
        End Select

        ' Close the client socket connection
        Try
            ClntSkt.Close()
        Catch ER2 As Exception
            ' Catch the exception and exit.  We don't need to process this
            ' exception
        End Try
    End Sub

    Private Function EditFields() As String
        txtBilltoEmailAddr.Text = Trim(txtBilltoEmailAddr.Text)

        txtBilltoEmailAddrRe.Text = Trim(txtBilltoEmailAddrRe.Text)

        TStr = BatUtil.EditEmailAddr(txtBilltoEmailAddr.Text)
        If TStr <> "" Then
            txtBilltoEmailAddr.Focus()
            EditFields = TStr
            Exit Function
        End If

        TStr = BatUtil.EditEmailAddr(txtBilltoEmailAddr.Text)
        If TStr <> "" Then
            txtBilltoEmailAddr.Focus()
            EditFields = TStr
            Exit Function
        End If

        ' UCase makes the comparison ignore letter case, so addresses that differ only in capitals
        ' are accepted.
        If UCase(txtBilltoEmailAddr.Text) <> UCase(txtBilltoEmailAddrRe.Text) Then
            txtBilltoEmailAddr.Focus()
            EditFields = "E-mail addresses do not match."
            Exit Function
        End If

        EditFields = ""

    End Function


End Class    ' FormEmailInfo
