Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace com.seltarel.www
    
    ''' <summary>
    ''' Separate proxy with its own binding and namespace. Its call attaches no headers, because it
    ''' produces the key that Account2's licensee header carries.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LogonSoapBinding", [Namespace]:="http://www.seltarel.com/ssf/2001/11/wsdl/")>  _
    Public Class Logon
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The default endpoint uses https, unlike Account2's http default; Url can be
            ' reassigned after construction.
            Me.Url = "https://seltarel.com/ssf/logon.asp"
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2001/11/action/Logon.Logon", RequestNamespace:="http://www.seltarel.com/ssf/2001/11/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2001/11/message/")>  _
        Public Function Logon(ByVal LicenseeName As String, ByVal Password As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> String
            ' LicenseeName and Password travel as plain parameters in the SOAP body, in that
            ' order; a server fault surfaces as a SoapException.
            Dim results() As Object = Me.Invoke("Logon", New Object() {LicenseeName, Password})
            ' Store this string in LicenseeKeyHeader.licenseeKey and assign that header to
            ' Account2.LicenseeKeyHeaderValue.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginLogon(ByVal LicenseeName As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Logon", New Object() {LicenseeName, Password}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pairs with BeginLogon and returns the same string the blocking form would.
        ''' </summary>
        Public Function EndLogon(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
