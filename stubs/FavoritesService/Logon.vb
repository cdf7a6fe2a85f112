' Stand-in for the Favorites web service's Logon services (see Store.vb).
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

'Logon as the favorites control calls it
<WebService(Namespace:="http://www.seltarel.com/ssf/2001/11/wsdl/")> _
Public Class Logon
    Inherits WebService

    <WebMethod(), SoapRpcMethod("http://www.seltarel.com/ssf/2001/11/action/Logon.Logon", RequestNamespace:="http://www.seltarel.com/ssf/2001/11/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2001/11/message/")> _
    Public Function Logon(ByVal LicenseeName As String, ByVal Password As String) As <SoapElement("Result")> String
        Return IssueKey(LicenseeName, Password)
    End Function
End Class

'Logon as SSFPublic calls it
<WebService(Namespace:="http://www.vendor.example/ssf/2001/11/wsdl/")> _
Public Class LicenseeLogon
    Inherits WebService

    <WebMethod(), SoapRpcMethod("http://www.vendor.example/ssf/2001/11/action/Logon.Logon", RequestNamespace:="http://www.vendor.example/ssf/2001/11/message/", ResponseNamespace:="http://www.vendor.example/ssf/2001/11/message/")> _
    Public Function Logon(ByVal LicenseeName As String, ByVal Password As String) As <SoapElement("Result")> String
        Return IssueKey(LicenseeName, Password)
    End Function
End Class

'The Phase I Logon and Account services that migrate.aspx reads; Phase I people and their passwords come from App_Data/PhaseI.xml
<WebService(Namespace:="http://www.seltarel.com/ssf/2001/08/wsdl/")> _
Public Class PhaseILogon
    Inherits WebService

    <WebMethod(), SoapRpcMethod("http://www.seltarel.com/ssf/2001/08/action/Logon.LicenseKeyLogon", RequestNamespace:="http://www.seltarel.com/ssf/2001/08/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2001/08/message/")> _
    Public Function LicenseKeyLogon(ByVal LicenseeName As String, ByVal Password As String) As <SoapElement("Result")> String
        Return IssueKey(LicenseeName, Password)
    End Function
End Class

<WebService(Namespace:="http://www.seltarel.com/ssf/2001/08/wsdl/")> _
Public Class PhaseIAccount
    Inherits WebService

    <WebMethod(), SoapRpcMethod("http://www.seltarel.com/ssf/2001/08/action/Account.GetFavorites", RequestNamespace:="http://www.seltarel.com/ssf/2001/08/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2001/08/message/")> _
    Public Function GetFavorites(ByVal LicenseKey As String, ByVal UserName As String, ByVal Password As String) As <SoapElement("Result")> String
        LicenseeOf(LicenseKey)
        Dim PhaseI As New System.Xml.XmlDocument
        PhaseI.Load(Server.MapPath("~/App_Data/PhaseI.xml"))
        Dim Person As System.Xml.XmlElement
        For Each Person In PhaseI.DocumentElement.SelectNodes("Person")
            If Person.GetAttribute("name") = UserName And Person.GetAttribute("password") = Password Then
                Return Person.SelectSingleNode("Category").OuterXml
            End If
        Next
        Throw Fault(PersonUnknown, "The Phase I user name or password is not valid.")
    End Function
End Class
