' Stand-in for the Favorites web service's Report2 service (see Store.vb): weekly figures of a
' licensee, computed from the people and the calls that Account2 recorded.
Imports System.Collections.Generic
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization
Imports Rep = SSFPublic.localhost

<WebService(Namespace:="http://www.vendor.example/ssf/2002/02/wsdl/"), SoapInclude(GetType(Rep.CallStatsType)), SoapInclude(GetType(Rep.FavoriteStatsType)), SoapInclude(GetType(Rep.DailyStatsType))> _
Public Class Report2
    Inherits WebService

    Private Const Action As String = "http://www.vendor.example/ssf/2002/02/action/Report2."
    Private Const Message As String = "http://www.vendor.example/ssf/2002/02/message/"

    Public LicenseeKeyHeaderValue As Rep.LicenseeKeyHeader

    'The Person or Call elements of the key's licensee, from the saved data
    Private Function Records(ByVal Kind As String) As List(Of XmlElement)
        Dim Licensee As String = LicenseeOf(If(LicenseeKeyHeaderValue Is Nothing, Nothing, LicenseeKeyHeaderValue.licenseeKey))
        Records = New List(Of XmlElement)
        Dim Record As XmlElement
        SyncLock Store.Lock
            For Each Record In Load().DocumentElement.SelectNodes(Kind)
                If Record.GetAttribute("licensee") = Licensee Then
                    Records.Add(Record)
                End If
            Next
        End SyncLock
    End Function

    'The Sunday that starts the week holding Value
    Private Shared Function WeekStart(ByVal Value As Date) As Date
        Return Value.Date.AddDays(-Value.DayOfWeek)
    End Function

    Private Shared Function InWeek(ByVal Day As String, ByVal Start As Date) As Boolean
        Return Day >= Store.Day(Start) And Day < Store.Day(Start.AddDays(7))
    End Function

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapRpcMethod(Action & "GetUsageStats", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Function GetUsageStats(<SoapElement(DataType:="date")> ByVal dWeekStarting As Date) As <SoapElement("Result")> Rep.WeeklyStats
        Dim Stats As New Rep.WeeklyStats
        Dim Start As Date = WeekStart(dWeekStarting)
        Stats.WeekStarting = Start
        Dim Persons As List(Of XmlElement) = Records("Person")
        Dim Calls As List(Of XmlElement) = Records("Call")
        Dim Person As XmlElement
        Dim Favorites As Integer = 0
        For Each Person In Persons
            If Person.GetAttribute("added") < Store.Day(Start.AddDays(7)) Then
                Stats.TotalUsers += 1
                Favorites += Person.SelectNodes(".//Favorite").Count
            End If
            If InWeek(Person.GetAttribute("added"), Start) Then
                Stats.NewUsers += 1
            End If
        Next
        If Stats.TotalUsers > 0 Then
            Stats.AvgFavorites = Favorites \ Stats.TotalUsers
        End If
        Dim Days(6) As Rep.DailyStatsType
        Dim i As Integer
        For i = 0 To 6
            Days(i) = New Rep.DailyStatsType
            Days(i).Date = Start.AddDays(i)
            Dim Methods As New List(Of Rep.CallStatsType)
            Dim Record As XmlElement
            For Each Record In Calls
                If Record.GetAttribute("day") = Store.Day(Days(i).Date) Then
                    Dim Counts As Rep.CallStatsType = Methods.Find(Function(c) c.Method = Record.GetAttribute("method"))
                    If Counts Is Nothing Then
                        Counts = New Rep.CallStatsType
                        Counts.Method = Record.GetAttribute("method")
                        Methods.Add(Counts)
                    End If
                    Select Case Record.GetAttribute("outcome")
                        Case "0"
                            Counts.Success += 1
                        Case "1"
                            Counts.ClientError += 1
                        Case Else
                            Counts.ServerError += 1
                    End Select
                End If
            Next
            Days(i).CallStats = Methods.ToArray()
        Next
        Stats.DailyStats = Days
        Return Stats
    End Function

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapRpcMethod(Action & "GetURIStats", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Function GetURIStats(ByVal dWeekStarting As Date) As <SoapElement("Result")> Rep.FavoritesReport
        Dim Report As New Rep.FavoritesReport
        Dim Start As Date = WeekStart(dWeekStarting)
        Report.StartDate = Start
        Report.EndDate = Start.AddDays(6)
        Dim URIs As New List(Of Rep.FavoriteStatsType)
        Dim Person As XmlElement
        For Each Person In Records("Person")
            'each person counts once per URI held, and once more if one of its favorites of that URI was added this week
            Dim Held As New Dictionary(Of String, Boolean)
            Dim Favorite As XmlElement
            For Each Favorite In Person.SelectNodes(".//Favorite")
                Dim URI As String = Favorite.GetAttribute("uri")
                Held(URI) = (Held.ContainsKey(URI) AndAlso Held(URI)) Or InWeek(Favorite.GetAttribute("added"), Start)
            Next
            Dim Pair As KeyValuePair(Of String, Boolean)
            For Each Pair In Held
                Dim Key As String = Pair.Key
                Dim Stats As Rep.FavoriteStatsType = URIs.Find(Function(s) s.FavURI = Key)
                If Stats Is Nothing Then
                    Stats = New Rep.FavoriteStatsType
                    Stats.FavURI = Key
                    URIs.Add(Stats)
                End If
                Stats.TotalUsers += 1
                If Pair.Value Then
                    Stats.NewUsers += 1
                End If
            Next
        Next
        Report.FavoriteStats = URIs.ToArray()
        Return Report
    End Function
End Class
