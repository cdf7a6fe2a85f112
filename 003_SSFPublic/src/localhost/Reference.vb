Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost
    
    ''' <summary>
    ''' Client proxy for the Report2 SOAP service in RPC style. The SoapInclude attributes register
    ''' the nested stats types so the serializer can read them inside WeeklyStats and
    ''' FavoritesReport responses.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Report2SoapBinding", [Namespace]:="http://www.vendor.example/ssf/2002/02/wsdl/"),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(CallStatsType)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(FavoriteStatsType)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(DailyStatsType))>  _
    Public Class Report2
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public LicenseeKeyHeaderValue As LicenseeKeyHeader
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            ' This is the default endpoint; a caller can assign another Url after construction and
            ' before making calls.
            Me.Url = "http://ssfserver.example/SSF2/Report2.asp"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.vendor.example/ssf/2002/02/action/Report2.GetUsageStats", RequestNamespace:="http://www.vendor.example/ssf/2002/02/message/", ResponseNamespace:="http://www.vendor.example/ssf/2002/02/message/")>  _
        Public Function GetUsageStats(<System.Xml.Serialization.SoapElementAttribute(DataType:="date")> ByVal dWeekStarting As Date) As <System.Xml.Serialization.SoapElementAttribute("Result")> WeeklyStats
            ' Invoke finds the SOAP action and namespaces from this method's attributes. It sends
            ' dWeekStarting as an xsd:date, so any time of day is dropped. LicenseeKeyHeaderValue
            ' goes out as a header only when it is set, since the header is not required.
            Dim results() As Object = Me.Invoke("GetUsageStats", New Object() {dWeekStarting})
            ' The first returned value is the Result element; CType turns a missing Result into
            ' Nothing rather than failing.
            Return CType(results(0),WeeklyStats)
        End Function
        
        '<remarks/>
        Public Function BeginGetUsageStats(ByVal dWeekStarting As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This starts the same call without blocking; the IAsyncResult it returns must later
            ' be passed to EndGetUsageStats to obtain the WeeklyStats.
            Return Me.BeginInvoke("GetUsageStats", New Object() {dWeekStarting}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndGetUsageStats(ByVal asyncResult As System.IAsyncResult) As WeeklyStats
            ' A SOAP fault from the server is thrown here as a SoapException, not from the Begin
            ' call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),WeeklyStats)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.vendor.example/ssf/2002/02/action/Report2.GetURIStats", RequestNamespace:="http://www.vendor.example/ssf/2002/02/message/", ResponseNamespace:="http://www.vendor.example/ssf/2002/02/message/")>  _
        Public Function GetURIStats(ByVal dWeekStarting As Date) As <System.Xml.Serialization.SoapElementAttribute("Result")> FavoritesReport
            ' Unlike GetUsageStats, dWeekStarting has no date DataType here, so it is sent as a
            ' full dateTime including the time of day.
            Dim results() As Object = Me.Invoke("GetURIStats", New Object() {dWeekStarting})
            Return CType(results(0),FavoritesReport)
        End Function
        
        '<remarks/>
        Public Function BeginGetURIStats(ByVal dWeekStarting As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This is the non-blocking form of GetURIStats; pair it with EndGetURIStats and the
            ' same IAsyncResult.
            Return Me.BeginInvoke("GetURIStats", New Object() {dWeekStarting}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndGetURIStats(ByVal asyncResult As System.IAsyncResult) As FavoritesReport
            ' Faults raised by the server for the asynchronous call surface here when EndInvoke is
            ' called.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),FavoritesReport)
        End Function
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.SoapTypeAttribute("LicenseeKeyHeader", "http://www.vendor.example/ssf/2002/02/type")>  _
    Public Class LicenseeKeyHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        '<remarks/>
        Public licenseeKey As String
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.SoapTypeAttribute("FavoriteStatsType", "http://www.vendor.example/ssf/2002/02/type")>  _
    Public Class FavoriteStatsType
        
        '<remarks/>
        Public FavURI As String
        
        '<remarks/>
        Public TotalUsers As Integer
        
        '<remarks/>
        Public NewUsers As Integer
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.SoapTypeAttribute("FavoritesReport", "http://www.vendor.example/ssf/2002/02/type")>  _
    Public Class FavoritesReport
        
        '<remarks/>
        Public StartDate As Date
        
        '<remarks/>
        Public EndDate As Date
        
        '<remarks/>
        Public FavoriteStats() As FavoriteStatsType
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.SoapTypeAttribute("CallStatsType", "http://www.vendor.example/ssf/2002/02/type")>  _
    Public Class CallStatsType
        
        '<remarks/>
        Public Method As String
        
        '<remarks/>
        Public Success As Integer
        
        '<remarks/>
        Public ClientError As Integer
        
        '<remarks/>
        Public ServerError As Integer
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.SoapTypeAttribute("DailyStatsType", "http://www.vendor.example/ssf/2002/02/type")>  _
    Public Class DailyStatsType
        
        '<remarks/>
        Public [Date] As Date
        
        '<remarks/>
        Public CallStats() As CallStatsType
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.SoapTypeAttribute("WeeklyStats", "http://www.vendor.example/ssf/2002/02/type")>  _
    Public Class WeeklyStats
        
        '<remarks/>
        Public WeekStarting As Date
        
        '<remarks/>
        Public TotalUsers As Integer
        
        '<remarks/>
        Public NewUsers As Integer
        
        '<remarks/>
        Public DeletedUsers As Integer
        
        '<remarks/>
        Public AvgFavorites As Integer
        
        '<remarks/>
        Public DailyStats() As DailyStatsType
    End Class
    
End Namespace
