''' <summary>
''' Holds the program-wide shared state: one instance of each form, the BatUtil helper, scratch
''' variables such as TStr and TDec, and server settings. EncryptStr encrypts inVal with the
''' embedded public key. It takes chunks of at most 58 characters, encodes each as UTF-16 (up to 116
''' bytes), and encrypts it with PKCS#1 v1.5 padding. It copies 128 bytes per chunk into outBuff at
''' outOffset, advances outOffset by 128, and then returns an empty string. For example, 130
''' characters become chunks of 58, 58 and 14, which is 384 bytes. The shared TStr is overwritten
''' along the way.
''' </summary>
Module ModPublic

    ' Public procs
    Public frmAbout As New FormAbout
    Public frmSettings As New FormSettings
    Public frmTestEmail As New FormTestEmail
    Public frmEndBWSvr As New FormEndBWSvr
    Public frmTestBatSvr As New FormTestBatSvr
    Public frmTestAction As New FormTestAction
    Public frmTestDL As New FormTestDL
    Public frmSMTPTelnet As New FormSMTPTelnet
    Public frmTestSignal As New FormTestSignal
    Public frmRegister As New FormRegister
    Public frmEmailInfo As New FormEmailInfo

    ' Public vars
    Public BatUtil As New BatWatchFunctions.BatWatchFunctions
    Public CurrentDate As Date = Date.Now
    Public TStr As String
    Public TStr2 As String
    Public TDec As Decimal
    Public TDec2 As Decimal
    Public TDate As Date
    Public TDate2 As Date
    Public SvrLogFile As String
    Public SvrAdptAddr As String
    Public SMTPSvrName As String
    Public SvrPortNum As Integer
    Public DataPath As String
    Public RpyRC As String

    ' RSA Public Exponents - private in BatWatchDesktopSolution
    Public PubToQUAVABEX As String = "<RSAKeyValue><Modulus>xqX9SlFM+5zSF5L8u/gXAXL75y/RTNUMzu4xPi16J/rh11ln0C2KnJ5fyoiEZQuuv1ojvsCiqOcEM1+VRRV9nHRlnvRWgFUUjt7v1drlt/2FUvKGOYaRoPm+oFe0smlM2WiHQb6jno6RcdK1MSg7ykFRixe/j7StXx3WIgS3X+0=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    Public PvtToCst As String = "YOUR_PRIVATE_RSA_KEY_XML"


#Region "EncryptStr"

    Function EncryptStr(ByVal inVal As String, ByRef outBuff() As Byte, _
                    ByRef outOffset As Integer) As String


        Dim ll As Integer = Len(inVal)
        Dim j As Integer
        Dim RSA As System.Security.Cryptography.RSACryptoServiceProvider
        Dim RBuff(127) As Byte
        Dim CSPPar As New System.Security.Cryptography.CspParameters

        CSPPar.Flags = System.Security.Cryptography.CspProviderFlags. _
                    UseMachineKeyStore
        RSA = New System.Security.Cryptography.RSACryptoServiceProvider(CSPPar)
        RSA.FromXmlString(PubToQUAVABEX)

        For i As Integer = 1 To ll
            j = ll - i + 1
            If j > 58 Then j = 58
            TStr = Mid(inVal, i, j)
            RBuff = RSA.Encrypt(System.Text.Encoding.Unicode.GetBytes(TStr), _
                                    False)
            BatWatchFunctions.BatWatchFunctions.MoveArea(outBuff, outOffset, RBuff, 0, 128)
            i = i + j - 1
            outOffset = outOffset + 128
        Next
        Return ("")

    End Function

#End Region

End Module
