#Region " Namespace Imports "
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Configuration

#End Region

Public Class UsageReport
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ReportDataSet = New System.Data.DataSet()
        CType(Me.ReportDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'ReportDataSet
        '
        Me.ReportDataSet.DataSetName = "ReportDataSet"
        Me.ReportDataSet.Locale = New System.Globalization.CultureInfo("en-US")
        CType(Me.ReportDataSet, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Protected WithEvents NewUsers As System.Web.UI.WebControls.Label
    Protected WithEvents WeekStarting As System.Web.UI.WebControls.Label
    Protected WithEvents DeletedUsers As System.Web.UI.WebControls.Label
    Protected WithEvents Status As System.Web.UI.WebControls.Label
    Protected WithEvents TotalUsers As System.Web.UI.WebControls.Label
    Protected WithEvents Calendar As System.Web.UI.WebControls.Calendar
    Protected WithEvents Table1 As System.Web.UI.WebControls.Table
    Protected WithEvents ReportDataSet As System.Data.DataSet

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
    ''' Declared outside the designer region, but it must still match a control of the same ID in
    ''' the markup. Otherwise setting its Text throws, and the catch below reports it in Status.
    ''' </summary>
    Protected WithEvents AverageFavorites As Label

    ''' <summary>
    ''' Only the first request is checked. With no FavoritesKey in session, the page stores itself
    ''' as LogonReturnPage before Redirect ends the request. Postbacks skip this check.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack = False Then
            If Session("FavoritesKey") Is Nothing Then
                Session("LogonReturnPage") = "UsageReport.aspx"
                Response.Redirect("Logon.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on each date pick. It calls GetUsageStats for the selected date, fills the summary
    ''' labels, then adds one table row per call record of each day. Any failure is caught and its
    ''' message shown in Status, from the service call through to a DailyStats array shorter than
    ''' seven. Rows added before the failure stay in the table.
    ''' </summary>
    Private Sub Calendar_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Calendar.SelectionChanged
        Try
            Dim ws As SSFPublic.localhost.Report2 = _
                New SSFPublic.localhost.Report2()
            ' The service address comes from the FavoritesServiceReportServiceUrl app setting,
            ' replacing the proxy's built-in URL on every call.
            ws.Url = System.Configuration.ConfigurationSettings.AppSettings("FavoritesServiceReportServiceUrl")
            ' The session's licensee key travels as a SOAP header, so it has to be set on the
            ' proxy before GetUsageStats is called.
            Dim authHeader As New SSFPublic.localhost.LicenseeKeyHeader()
            authHeader.licenseeKey = Session("FavoritesKey")
            ws.LicenseeKeyHeaderValue = authHeader
            Dim stats As SSFPublic.localhost.WeeklyStats = _
                ws.GetUsageStats(Calendar.SelectedDate)
            WeekStarting.Text = "Service Usage Data for the Week Beginning " & CType(stats.WeekStarting, String)
            TotalUsers.Text = "Total Users: " & stats.TotalUsers
            NewUsers.Text = "Users Added This Week: " & stats.NewUsers
            DeletedUsers.Text = "Users Deleted This Week: " & stats.DeletedUsers
            AverageFavorites.Text = "Average Number of Favorites Per User: " & stats.AvgFavorites
            Dim iDay As Integer
            ' Days 0 to 6 are read by index, so DailyStats must hold at least seven entries. For
            ' example, 2 call records per day gives 7 × 2 = 14 rows, each row repeating its day's
            ' date.
            For iDay = 0 To 6
                Dim iCall As Integer
                For iCall = 0 To stats.DailyStats(iDay).CallStats.Length - 1
                    Dim RowNew As New TableRow
                    Dim DateNew As New TableCell
                    Dim MethodNew As New TableCell
                    Dim ClientErrorNew As New TableCell
                    Dim ServerErrorNew As New TableCell
                    Dim SuccessNew As New TableCell
                    Dim twoPxBorder As Unit = New Unit(2, UnitType.Pixel)
                    DateNew.BorderWidth = twoPxBorder
                    MethodNew.BorderWidth = twoPxBorder
                    ClientErrorNew.BorderWidth = twoPxBorder
                    ServerErrorNew.BorderWidth = twoPxBorder
                    SuccessNew.BorderWidth = twoPxBorder
                    DateNew.Text = CType(stats.DailyStats(iDay).Date, String)
                    ' Method names are HTML-encoded because cell Text is written into the page
                    ' as-is. The numeric counts below need no encoding.
                    MethodNew.Text = Server.HtmlEncode(stats.DailyStats(iDay).CallStats(iCall).Method)
                    ClientErrorNew.Text = CType(stats.DailyStats(iDay).CallStats(iCall).ClientError, String)
                    ServerErrorNew.Text = CType(stats.DailyStats(iDay).CallStats(iCall).ServerError, String)
                    SuccessNew.Text = CType(stats.DailyStats(iDay).CallStats(iCall).Success, String)
                    RowNew.Cells.Add(DateNew)
                    RowNew.Cells.Add(MethodNew)
                    RowNew.Cells.Add(ClientErrorNew)
                    RowNew.Cells.Add(ServerErrorNew)
                    RowNew.Cells.Add(SuccessNew)
                    ' Rows added in code are not kept in view state, so they show only for the
                    ' selection that created them.
                    Table1.Rows.Add(RowNew)
                Next
            Next
        Catch ex As Exception
            ' A Catch block also fills the VB Err object, so Err.Description holds the caught
            ' exception's message.
            Status.Text = Err.Description
        End Try
    End Sub

End Class
