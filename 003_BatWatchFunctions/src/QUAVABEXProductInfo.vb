''' <summary>
''' Groups product name, description, version, key code, file size and prerequisite texts. A new
''' instance has "ERROR" in each text field, zero in each number and version 0.0.0.0.
''' </summary>
Public Class QUAVABEXProductInfo
    Public ProdName As String
    Public ProdDesc As String
    Public ProdVersion As Version
    Public ProdKeyCode As Integer
    Public ProdFileSize As Long
    Public ProdQUAVABEXPrereq As String
    Public ProdOSPrereq As String
    Public Sub New()
        ProdName = "ERROR"
        ProdDesc = "ERROR"
        ProdKeyCode = 0
        ProdVersion = New Version(0, 0, 0, 0)
        ProdFileSize = 0
        ProdQUAVABEXPrereq = "ERROR"
        ProdOSPrereq = "ERROR"
    End Sub
End Class
