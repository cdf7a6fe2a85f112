Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost1
    
    ''' <summary>
    ''' SOAP client for the Logon service. It has its own namespace and binding, separate from the
    ''' Report2 client, and sends no SOAP headers.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LogonSoapBinding", [Namespace]:="http://www.vendor.example/ssf/2001/11/wsdl/")>  _
    Public Class Logon
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            ' This is the default endpoint; a caller can assign Url before calling to use another
            ' server.
            Me.Url = "https://ssfserver.example/SSF2/Logon.asp"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.vendor.example/ssf/2001/11/action/Logon.Logon", RequestNamespace:="http://www.vendor.example/ssf/2001/11/message/", ResponseNamespace:="http://www.vendor.example/ssf/2001/11/message/")>  _
        Public Function Logon(ByVal LicenseeName As String, ByVal Password As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> String
            ' The licensee name and password go out as the two RPC parameters, and the string
            ' Result comes back. A server fault is thrown from Invoke as a SoapException.
            Dim results() As Object = Me.Invoke("Logon", New Object() {LicenseeName, Password})
            Return CType(results(0),String)
        End Function
        
        '<remarks/>
        Public Function BeginLogon(ByVal LicenseeName As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This starts the logon call without blocking; pass the returned IAsyncResult to
            ' EndLogon.
            Return Me.BeginInvoke("Logon", New Object() {LicenseeName, Password}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndLogon(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits for the reply if it has not yet arrived, and it throws any fault
            ' from the server.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
