' Models e-mail recipients. EmailAddr pairs an address with an optional display name and builds
' the quoted header form of the two. AddrColl keeps a growing array of EmailAddr copies with a
' separate Count. Because AddrAdd stores a copy, the collection never shares an instance with the
' caller.
Imports System.Web
Imports System.Web.Mail

Public Class AddrColl
    Public Address() As EmailAddr
    Public Count As Integer

    Public Sub New()
        Count = 0
    End Sub

    ''' <summary>
    ''' Each call grows the array by one slot and stores a copy of the address. After three adds
    ''' Count is 3 and the top index is 2. The result is always an empty string.
    ''' </summary>
    Public Function AddrAdd(ByVal inAddr As EmailAddr) As String
        ReDim Preserve Address(Count)
        Address(Count) = CloneEmailAddr(inAddr)
        Count = Count + 1
        Return ""
    End Function

    Private Function CloneEmailAddr(ByVal inAddr As EmailAddr) As EmailAddr
        If inAddr Is Nothing Then Return Nothing
        Return New EmailAddr(inAddr.Name, inAddr.Address)
    End Function
End Class

<Serializable()> Public Class EmailAddr
    Public Address As String
    Public Name As String
    Public ReadOnly Property Full()
        Get
            ' A Name of Nothing also compares equal to "" in VB, so the bare address is returned
            ' for it too.
            If Name = "" Then
                Return Address
            Else
                Dim str As String
                Dim i As Integer
                For i = 1 To Len(Name)
                    ' Each quote in Name gets a "\" put before it. For example, Name Ann "A"
                    ' with Address x gives "Ann \"A\"" <x>.
                    If Mid(Name, i, 1) = Chr(34) Then str = str & "\" 'when the address name contains a quote
                    str = str & Mid(Name, i, 1)
                Next i
                Return Chr(34) & str & Chr(34) & " <" & Address & ">"
            End If
        End Get
    End Property
    Public Sub New()
        Address = ""
        Name = ""
    End Sub
    Public Sub New(ByVal inAddress As String)
        Address = inAddress
        Name = ""
    End Sub
    Public Sub New(ByVal inName As String, ByVal inAddress As String)
        Address = inAddress
        Name = inName
    End Sub
    ''' <summary>
    ''' inAddr must not be Nothing, because its fields are read directly.
    ''' </summary>
    Public Sub New(ByVal inAddr As EmailAddr)
        Address = inAddr.Address
        Name = inAddr.Name
    End Sub
End Class
