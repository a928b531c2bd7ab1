Public Class QUAVABEXInfo

    Public QUAVABEXName As String = "Sample Software Company"
    Public QUAVABEXAddr1 As String = "100 Sample Road"
    Public QUAVABEXAddr2 As String = ""
    Public QUAVABEXCity As String = "Springfield"
    Public QUAVABEXState As String = "Anystate"
    ''' <summary>
    ''' Keep above QUAVABEXZip5, whose initializer reads this value in declaration order.
    ''' </summary>
    Public QUAVABEXZip9 As String = "00000"
    ''' <summary>
    ''' Copied once at construction from the first five characters, e.g. "123456789" gives "12345";
    ''' later edits to QUAVABEXZip9 don't update it.
    ''' </summary>
    Public QUAVABEXZip5 As String = Mid(QUAVABEXZip9, 1, 5)
    Public QUAVABEXPhone As String = "1-555-010-0100"
    Public QUAVABEXFax As String = "1-555-010-0101"

    Public QUAVABEXTechEmail As String = "Tech@company.example"
    Public QUAVABEXSalesEmail As String = "Sales@company.example"
    Public QUAVABEXHomePage As String = "http://www.company.example"


End Class
