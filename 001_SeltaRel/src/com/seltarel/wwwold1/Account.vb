' Asks a SOAP service's GetFavorites operation over HTTP, RPC style, for a user's favorites,
' passing a licence key with the user's name and password, and returns the result string without
' parsing it.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.seltarel.wwwold1

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AccountSoapBinding", [Namespace]:="http://www.seltarel.com/ssf/2001/08/wsdl/")>  _
    Public Class Account
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' The endpoint is fixed here, so set Url after construction to reach another server.
            Me.Url = "http://favorites-server.example/SSF/Account.asp"
        End Sub

        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2001/08/action/Account.GetFavorites", RequestNamespace:="http://www.seltarel.com/ssf/2001/08/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2001/08/message/")>  _
        Public Function GetFavorites(ByVal LicenseKey As String, ByVal UserName As String, ByVal Password As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> String
            ' Invoke pairs these items with the parameters by position, so their order must match
            ' the signature; a fault from the server is thrown as a SoapException.
            Dim results() As Object = Me.Invoke("GetFavorites", New Object() {LicenseKey, UserName, Password})
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
