' Calls a SOAP service's LicenseKeyLogon operation over HTTP, RPC style, sending a licensee name
' and password and returning its string result.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.seltarel.wwwold

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LogonSoapBinding", [Namespace]:="http://www.seltarel.com/ssf/2001/08/wsdl/")>  _
    Public Class Logon
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' The endpoint is fixed here, so to reach another server, set Url after construction
            ' and before calling.
            Me.Url = "http://favorites-server.example/SSF/Logon.asp"
        End Sub

        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2001/08/action/Logon.LicenseKeyLogon", RequestNamespace:="http://www.seltarel.com/ssf/2001/08/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2001/08/message/")>  _
        Public Function LicenseKeyLogon(ByVal LicenseeName As String, ByVal Password As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> String
            ' Invoke pairs the array items with this method's parameters by position and gives the
            ' return value at index 0; a SOAP fault is thrown as a SoapException instead.
            Dim results() As Object = Me.Invoke("LicenseKeyLogon", New Object() {LicenseeName, Password})
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
