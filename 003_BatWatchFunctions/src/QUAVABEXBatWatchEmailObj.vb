' Records the outcome of an SMTP exchange. SmtpRpy holds a log text and a list of ErrAddr entries,
' each pairing a recipient with a reply message. AddErrAddr deep-copies both the address and the
' message, so a stored entry does not change when the caller later reuses or edits its own
' objects. AtchFile describes one attachment's MIME settings.
Imports System.Web.Mail

Public Class SmtpRpy
    Public LogMsg As String
    Public numErrAddr As Integer
    Public ErrAddrArray() As ErrAddr

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Uses the same grow-by-one pattern as AddrColl.AddrAdd, where numErrAddr is both the next
    ''' free index and the count. The function is declared without a return type, so the empty
    ''' string comes back typed as Object.
    ''' </summary>
    Public Function AddErrAddr(ByVal inAddr As EmailAddr, ByVal inMsg As SmtpRpyMsg)
        ReDim Preserve ErrAddrArray(numErrAddr)
        ErrAddrArray(numErrAddr) = New ErrAddr
        ErrAddrArray(numErrAddr).Address = CloneEmailAddr(inAddr)
        ErrAddrArray(numErrAddr).ErrMsg = CloneSmtpRpyMsg(inMsg)
        numErrAddr = numErrAddr + 1
        Return ""
    End Function

    Private Function CloneEmailAddr(ByVal inAddr As EmailAddr) As EmailAddr
        If inAddr Is Nothing Then Return Nothing
        Return New EmailAddr(inAddr.Name, inAddr.Address)
    End Function

    Private Function CloneSmtpRpyMsg(ByVal inMsg As SmtpRpyMsg) As SmtpRpyMsg
        If inMsg Is Nothing Then Return Nothing
        Dim msgCopy As New SmtpRpyMsg
        msgCopy.NumMsg = inMsg.NumMsg
        msgCopy.FullString = inMsg.FullString
        ' Array.Clone gives the copy its own array. The String elements are immutable, so sharing
        ' them does not tie the copy to the source.
        If Not inMsg.Msg Is Nothing Then msgCopy.Msg = CType(inMsg.Msg.Clone(), String())
        If Not inMsg.RC Is Nothing Then
            ReDim msgCopy.RC(UBound(inMsg.RC))
            Dim i As Integer
            For i = 0 To UBound(inMsg.RC)
                ' Null slots stay Nothing in the copy, and only the RC text is carried over into
                ' each new holder.
                If Not inMsg.RC(i) Is Nothing Then
                    msgCopy.RC(i) = New SMTPRCSvr
                    msgCopy.RC(i).RC = inMsg.RC(i).RC
                End If
            Next i
        End If
        Return msgCopy
    End Function

End Class

<Serializable()> Public Class ErrAddr
    Public Address As New EmailAddr
    Public ErrMsg As SmtpRpyMsg
    Public Sub New()

    End Sub
End Class

<Serializable()> Public Class AtchFile
    Public FileName As String
    Public ContentType As String
    Public ContentCharset As String
    Public ContentName As String
    Public ContentTransferEncoding As String
    Public ContentDisposition As String
    Public ContentDispositionFileName As String

    ''' <summary>
    ''' A new attachment defaults to plain US-ASCII text with 7bit transfer encoding. The remaining
    ''' fields start as Nothing.
    ''' </summary>
    Public Sub New()
        ContentType = "text/plain"
        ContentCharset = "us-ascii"
        ContentTransferEncoding = "7bit"
    End Sub

    Private Function Clone(ByVal inAtchFile As AtchFile) As AtchFile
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
