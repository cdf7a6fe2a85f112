#Region " Namespace Imports "
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Configuration

#End Region

Public Class URIReport
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents WeekBeginning As System.Web.UI.WebControls.Label
    Protected WithEvents Calendar As System.Web.UI.WebControls.Calendar
    Protected WithEvents Table1 As System.Web.UI.WebControls.Table
    Protected WithEvents Status As Label
    Protected WithEvents ReportDetail As DataGrid

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Same first-request check as the usage page, with URIReport.aspx stored as the return page
    ''' before Redirect ends the request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack = False Then
            If Session("FavoritesKey") Is Nothing Then
                Session("LogonReturnPage") = "URIReport.aspx"
                Response.Redirect("Logon.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' On a date pick, GetURIStats returns the report for that week, and each FavoriteStats entry
    ''' becomes one row of URI, new users and total users. An empty array still sets the week label
    ''' but adds no rows. A missing array or a failed call ends in the catch, which shows the
    ''' message in Status.
    ''' </summary>
    Private Sub Calendar_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Calendar.SelectionChanged
        Try
            Dim ws As SSFPublic.localhost.Report2 = _
                New SSFPublic.localhost.Report2()
            ws.Url = System.Configuration.ConfigurationSettings.AppSettings("FavoritesServiceReportServiceUrl")
            Dim authHeader As New SSFPublic.localhost.LicenseeKeyHeader()
            ' The session's key goes in the LicenseeKeyHeader, which must be on the proxy before
            ' GetURIStats is called.
            authHeader.licenseeKey = Session("FavoritesKey")
            ws.LicenseeKeyHeaderValue = authHeader
            Dim stats As SSFPublic.localhost.FavoritesReport = _
                ws.GetURIStats(Calendar.SelectedDate)
            ' StartDate is turned into text using the server's current culture format.
            WeekBeginning.Text = "URI Report for the Week Beginning " & CType(stats.StartDate, String)
            Dim i As Integer
            For i = 0 To stats.FavoriteStats.Length - 1
                Dim StatRow As TableRow
                StatRow = New TableRow
                Dim URI As TableCell
                URI = New TableCell
                URI.BorderWidth = New Unit(2, UnitType.Pixel)
                Dim NewUsers As TableCell
                NewUsers = New TableCell
                NewUsers.BorderWidth = New Unit(2, UnitType.Pixel)
                Dim TotalUsers As TableCell
                TotalUsers = New TableCell
                TotalUsers.BorderWidth = New Unit(2, UnitType.Pixel)
                ' The URI is HTML-encoded because cell Text is rendered unescaped. The two counts
                ' are converted to strings implicitly.
                URI.Text = Server.HtmlEncode(stats.FavoriteStats(i).FavURI.ToString)
                NewUsers.Text = stats.FavoriteStats(i).NewUsers
                TotalUsers.Text = stats.FavoriteStats(i).TotalUsers
                StatRow.Cells.Add(URI)
                StatRow.Cells.Add(NewUsers)
                StatRow.Cells.Add(TotalUsers)
                ' These rows are not saved in view state, so a later postback that is not a date
                ' pick shows only the rows defined in the markup.
                Table1.Rows.Add(StatRow)
            Next
        Catch ex As Exception
            Status.Text = Err.Description
        End Try
    End Sub
End Class
