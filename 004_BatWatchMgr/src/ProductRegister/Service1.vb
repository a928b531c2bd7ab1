' Submits a byte buffer with an integer length to a remote SOAP web method and returns its string
' reply, either as a blocking call or as a BeginSubProdReg/EndSubProdReg pair. Service1 builds on
' SoapHttpClientProtocol, which serializes the two arguments into a wrapped document/literal
' message, sends it to the Url set in the constructor, and turns the response back into a string.
' The IAsyncResult from the Begin method is the only link to its result, so it must reach
' EndSubProdReg on the same instance.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ProductRegister
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/ProductRegister/Service1")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is only the starting address, and callers may assign another Url before making
            ' a call.
            Me.Url = "http://localhost/BDSwebsvc/ProductRegister/service1.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ProductRegister/Service1/SubProdReg", RequestNamespace:="http://tempuri.org/ProductRegister/Service1", ResponseNamespace:="http://tempuri.org/ProductRegister/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubProdReg(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal inBuff() As Byte, ByVal IOLen As Integer) As String
            Dim results() As Object = Me.Invoke("SubProdReg", New Object() {inBuff, IOLen})
            ' Index 0 of the result array holds the return value, and CType converts it to String.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginSubProdReg(ByVal inBuff() As Byte, ByVal IOLen As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SubProdReg", New Object() {inBuff, IOLen}, callback, asyncState)
        End Function
        
        Public Function EndSubProdReg(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke blocks until the response arrives and raises any SOAP fault here rather
            ' than in BeginSubProdReg.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
