' Sends a byte buffer and an integer length to a remote SOAP web method and returns the string it
' replies with, either as a blocking call or as a Begin/End asynchronous pair. Service1 inherits
' SoapHttpClientProtocol, which wraps the arguments in a document/literal request, posts it to the
' Url set in the constructor, and reads the reply back. To finish an asynchronous call, pass the
' IAsyncResult from BeginSubEmlCust to EndSubEmlCust on the same instance.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CustInfo
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/CustInfo/Service1")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The default targets the local machine, and callers can reassign Url after
            ' construction to reach another host.
            Me.Url = "http://localhost/bdswebsvc/custinfo/service1.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CustInfo/Service1/SubEmlCust", RequestNamespace:="http://tempuri.org/CustInfo/Service1", ResponseNamespace:="http://tempuri.org/CustInfo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubEmlCust(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal inBuff() As Byte, ByVal IOLen As Integer) As String
            Dim results() As Object = Me.Invoke("SubEmlCust", New Object() {inBuff, IOLen})
            ' Invoke returns the response values with the method's return value first, so index 0
            ' holds the reply string.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginSubEmlCust(ByVal inBuff() As Byte, ByVal IOLen As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SubEmlCust", New Object() {inBuff, IOLen}, callback, asyncState)
        End Function
        
        Public Function EndSubEmlCust(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' EndInvoke waits for the call to complete and throws if the server returned a SOAP
            ' fault.
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
