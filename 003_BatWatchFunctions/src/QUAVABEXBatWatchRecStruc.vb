' Defines the records the watcher works from. ActionRec holds an action's e-mail and event-log
' settings. DeadLineRec describes one schedule with its item and day lists and owns its own
' ActionRec. The RMSg/RCSvr and SmtpRpyMsg/SMTPRCSvr pairs hold a reply message split into code
' entries and text lines, and each code holder exposes the first three characters of its code one
' by one.
Imports System.Xml.XPath
Imports System.Xml.Serialization

Public Class ActionRec
    Public ActionID As String
    Public SendEmail As Boolean
    Public EmailFromAddr As EmailAddr
    Public EmailSMTPSvr As String
    Public EmailSMTPPort As Integer
    Public EmailSMTPSrcDomainName As String
    Public EmailToAddr As New AddrColl
    Public EmailBccAddr As New AddrColl
    Public EmailCcAddr As New AddrColl
    Public EmailSubject As String
    Public EmailAtchFile() As AtchFile
    Public EmailAtchFileCount As Integer
    Public EmailWriteLog As Boolean 'Send log message when errors occur
    Public EmailSrcDomainName As String

    Public WriteEventLog As Boolean
    Public EventType As EventTypeVals
    Public EventLogName As String
    Public EventMachineName As String
    Public EventSource As String

    ''' <summary>
    ''' Defaults are port 25, no e-mail and no event log, the error event type, and source domain
    ''' "*LOCAL". The To, Bcc and Cc collections are already created by their field initializers
    ''' before this body runs.
    ''' </summary>
    Public Sub New()
        ActionID = ""
        EmailSMTPSvr = ""
        EmailSMTPPort = 25
        EmailSMTPSrcDomainName = ""
        SendEmail = False
        EmailFromAddr = New EmailAddr("")
        EmailSubject = "QUAVABEX BatWatch Error Report"
        EmailAtchFileCount = 0
        WriteEventLog = False
        EventType = EventTypeVals.EventError
        EventLogName = ""
        EmailSrcDomainName = "*LOCAL"
        EventMachineName = ""
        EventSource = "QUAVABEXBatWatch"
    End Sub

    ''' <summary>
    ''' When the array is Nothing, l stays 0, so the first file lands at index 0. Otherwise l is
    ''' UBound+1, for example 2 after two adds. EmailAtchFileCount is kept alongside and matches
    ''' UBound+1 only while every add goes through this method.
    ''' </summary>
    Public Function AtchFileAdd(ByVal inAtchFile As AtchFile) As String
        Dim l As Integer
        If EmailAtchFile Is Nothing Then 'UBound of unitialized array raises an exception
            ReDim Preserve EmailAtchFile(0)
        Else
            l = UBound(EmailAtchFile) + 1
            ReDim Preserve EmailAtchFile(l)
        End If
        EmailAtchFile(l) = CloneAtchFile(inAtchFile)
        EmailAtchFileCount = EmailAtchFileCount + 1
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

    Public Enum EventTypeVals
        EventInformation = 4
        EventWarning = 2
        EventError = 1
    End Enum

End Class

Public Class DeadLineRec
    Public DLName As String
    Public DLNameShort As String
    Public DLSchType As String
    Public DLSchTime As String
    Public DLSchValue As String
    Public DLTimeAdj As String
    Public DLActFileName As String
    Public DLRecencyType As String
    Public DLRecencyVal As String
    ''' <summary>
    ''' DLMaxItems is 1000, and the two item arrays are declared with upper bound 1000, so each
    ''' holds 1001 slots, indexed 0 to 1000.
    ''' </summary>
    Public ReadOnly DLMaxItems As Integer = 1000
    Public DLItemName(1000) As String
    Public DLItemProc(1000) As Boolean
    Public DLNumItems As Integer
    Public DLNumDoP As Integer
    ''' <summary>
    ''' An upper bound of 31 gives 32 slots, indexed 0 to 31.
    ''' </summary>
    Public DLDoP(31) As String
    ''' <summary>
    ''' Each DeadLineRec gets its own ActionRec, carrying that class's defaults.
    ''' </summary>
    Public DLActRec As New ActionRec
    Public Sub New()
        DLName = ""
        DLName = ""
        DLNameShort = ""
        DLSchType = ""
        DLSchTime = ""
        DLSchValue = ""
        ' This is the only non-empty string default. The other strings start as "" rather than
        ' Nothing.
        DLTimeAdj = "+00"
        DLActFileName = ""
        DLRecencyType = ""
        DLRecencyVal = ""
        DLNumItems = 0
        DLNumDoP = 0
    End Sub

End Class

Public Class RMSg
    Public NumMsg As Integer
    Public RC() As RCSvr
    Public Msg() As String

    Public Sub New()

    End Sub
End Class

Public Class RCSvr
    Private strRC As String
    Public Property RC() As String
        Get
            Return strRC
        End Get
        Set(ByVal Value As String)
            strRC = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the first character of RC, or "" when RC is empty or Nothing, since Len of Nothing
    ''' is 0. For RC "451", X is "4", Y is "5" and Z is "1". For "45", Z is "".
    ''' </summary>
    Public ReadOnly Property X() As String
        Get
            If Len(strRC) < 1 Then
                Return ""
            Else
                Return Mid(strRC, 1, 1)
            End If
        End Get
    End Property
    Public ReadOnly Property Y() As String
        Get
            If Len(strRC) < 2 Then
                Return ""
            Else
                Return Mid(strRC, 2, 1)
            End If
        End Get
    End Property
    Public ReadOnly Property Z() As String
        Get
            If Len(strRC) < 3 Then
                Return ""
            Else
                Return Mid(strRC, 3, 1)
            End If
        End Get
    End Property
    Public Sub New()

    End Sub
End Class

''' <summary>
''' The serializable counterpart of RMSg, which adds FullString. Its code entries use SMTPRCSvr.
''' </summary>
<Serializable()> Public Class SmtpRpyMsg
    Public NumMsg As Integer
    Public RC() As SMTPRCSvr
    Public Msg() As String
    Public FullString As String

    Public Sub New()

    End Sub
End Class

<Serializable()> Public Class SMTPRCSvr
    Private strRC As String
    Public Sub New()

    End Sub
    Public Property RC() As String
        Get
            Return strRC
        End Get
        Set(ByVal Value As String)
            strRC = Value
        End Set
    End Property
    ''' <summary>
    ''' Splits the code into characters the same way as RCSvr.X, Y and Z, including the empty result
    ''' for short or unset codes.
    ''' </summary>
    Public ReadOnly Property X() As String
        Get
            If Len(strRC) < 1 Then
                Return ""
            Else
                Return Mid(strRC, 1, 1)
            End If
        End Get
    End Property
    Public ReadOnly Property Y() As String
        Get
            If Len(strRC) < 2 Then
                Return ""
            Else
                Return Mid(strRC, 2, 1)
            End If
        End Get
    End Property
    Public ReadOnly Property Z() As String
        Get
            If Len(strRC) < 3 Then
                Return ""
            Else
                Return Mid(strRC, 3, 1)
            End If
        End Get
    End Property

End Class
