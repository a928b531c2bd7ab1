' Holds what one outgoing message needs: server and port, MIME header values, sender and recipient
' collections, subject, body, behaviour flags and attachments. The constructor fills in defaults,
' including the current time as MsgDate. Attachments are added one at a time through AddAtchFile,
' which stores copies, so later edits to the caller's AtchFile do not reach this record.
Imports System.Text
Imports System.Net.Sockets

Public Class SMTPRec
    Public ServerName As String
    Public ServerPort As Integer
    Public SrcDomainName As String
    Public MimeVersion As String
    Public MimeComment As String
    Public ContentType As String
    Public ContentCharset As String
    ''' <summary>
    ''' This is the default boundary marker for the multipart/mixed content type set in the
    ''' constructor.
    ''' </summary>
    Public ContentBoundry As String
    Public ContentTransferEncoding As String
    Public MsgDate As Date
    Public FromAddr As EmailAddr
    Public ToAddr As AddrColl
    Public BccAddr As AddrColl
    Public CcAddr As AddrColl
    Public Subject As String
    Public MessageBody As String

    Public SendAddrWarn As Boolean 'Notify user if invalid recipients
    Public SendLogToEvent As Boolean 'Put copy of SMTP Log in the error log
    Public WriteLog As Boolean
    Public EditRecipients As Boolean
    Public ReadTimeoutMS As Integer

    Public AttachFile() As AtchFile
    Public AttachfileCount As Integer

    Public Sub New()
        ServerPort = 25 'Default SMTP port is 25
        MimeVersion = "1.0"
        MimeComment = "QUAVABEX E-mail Utility 1.0"
        ContentType = "multipart/mixed"
        ContentCharset = "us-ascii"
        ContentBoundry = "QUAVABEXDataHeaderBorder"
        ContentTransferEncoding = "7bit"
        ' The time is taken at construction, so a record built early carries that earlier time
        ' unless MsgDate is reassigned.
        MsgDate = Date.Now
        FromAddr = New EmailAddr
        ToAddr = New AddrColl
        BccAddr = New AddrColl
        CcAddr = New AddrColl
        SendAddrWarn = False
        SendLogToEvent = False
        ' 15000 milliseconds is 15 seconds.
        ReadTimeoutMS = 15000
        AttachfileCount = 0
    End Sub

    ''' <summary>
    ''' Uses the same grow-by-one logic as ActionRec.AtchFileAdd: the first add uses index 0, later
    ''' ones use UBound+1, and AttachfileCount is bumped in step. The result is always an empty
    ''' string.
    ''' </summary>
    Public Function AddAtchFile(ByVal inFile As AtchFile) As String
        Dim l As Integer
        If AttachFile Is Nothing Then  'UBound of unitialized array raises an exception
            ReDim Preserve AttachFile(0)
        Else
            l = UBound(AttachFile) + 1
            ReDim Preserve AttachFile(l)
        End If
        AttachFile(l) = CloneAtchFile(inFile)
        AttachfileCount = AttachfileCount + 1
        Return ""
    End Function

    Private Function CloneAtchFile(ByVal inAtchFile As AtchFile) As AtchFile
        If inAtchFile Is Nothing Then Return Nothing
        Dim fileCopy As New AtchFile
        fileCopy.FileName = inAtchFile.FileName
        fileCopy.ContentType = inAtchFile.ContentType
        fileCopy.ContentCharset = inAtchFile.ContentCharset
        fileCopy.ContentName = inAtchFile.ContentName
        fileCopy.ContentTransferEncoding = inAtchFile.ContentTransferEncoding
        fileCopy.ContentDisposition = inAtchFile.ContentDisposition
        fileCopy.ContentDispositionFileName = inAtchFile.ContentDispositionFileName
        Return fileCopy
    End Function

End Class
