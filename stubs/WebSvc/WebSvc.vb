' Stand-in for the maker's registration web services (ProductRegister and CustInfo), which can't
' be had: a small SOAP server on HttpListener. Usage: WebSvc <port>; then point the
' QUAVABEXWebSvcURL setting at http://127.0.0.1:<port>.
' As a licence server's stand-in, SubProdReg always refuses ("22" and the reason); SubEmlCust
' answers "31", the address is not registered, since this stand-in registers nobody.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module WebSvc

    Function Main(ByVal CmdArgs() As String) As Integer
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://+:" & CmdArgs(0) & "/")
        Listener.Start()
        Console.WriteLine("Listening on port " & CmdArgs(0))
        Do
            Dim Ctx As HttpListenerContext = Listener.GetContext()
            Dim Req As New XmlDocument
            Req.Load(Ctx.Request.InputStream)
            ' The call is the first element of the SOAP body, in its service's namespace.
            Dim CallElem As XmlNode = Req.GetElementsByTagName("Body", "http://schemas.xmlsoap.org/soap/envelope/")(0).FirstChild
            Dim Result As String
            Select Case CallElem.LocalName
                Case "SubProdReg"
                    Result = "22Registration is refused: this stand-in registers no product."
                Case "SubEmlCust"
                    Result = "31"
                Case Else
                    Ctx.Response.StatusCode = 404
                    Ctx.Response.Close()
                    Continue Do
            End Select
            Dim Reply As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & _
                "<" & CallElem.LocalName & "Response xmlns=""" & CallElem.NamespaceURI & """>" & _
                "<" & CallElem.LocalName & "Result>" & Result & "</" & CallElem.LocalName & "Result>" & _
                "</" & CallElem.LocalName & "Response></soap:Body></soap:Envelope>"
            Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Reply)
            Ctx.Response.ContentType = "text/xml; charset=utf-8"
            Ctx.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Ctx.Response.Close()
        Loop
    End Function

End Module
