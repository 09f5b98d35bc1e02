''' <summary>
''' One saved report on the versaBoard: its name and description (as ShowHeading / ShowDescription
''' say) above the report itself, which reporting_dashboard.aspx draws for ReportID over StartDate to
''' EndDate (the board's date keys such as THISMONTH-3 and TODAY) in a ChartWidth x ChartHeight frame.
''' Params is the report's query-string parameters (param1=...&amp;param2=...), as the user's custom
''' settings page stores them; the chart options go along with the request under their own names.
''' </summary>
Public Class ReportingDashboardChart
    Inherits System.Web.UI.UserControl

    Public Property ReportID As Integer
    Public Property StartDate As String = ""
    Public Property EndDate As String = ""
    Public Property ChartType As String = ""
    Public Property ChartSeriesColours As String = ""
    Public Property ChartSettings As String = ""
    Public Property Enable3D As String = "false"
    Public Property ShowTable As String = "none"
    Public Property ShowHeader As String = "false"
    Public Property ShowFooter As String = "false"
    Public Property ShowTitle As String = "true"
    Public Property ShowHeading As String = "true"
    Public Property ShowDescription As String = "false"
    Public Property ChartWidth As String = "300"
    Public Property ChartHeight As String = "300"
    Public Property Params As String = ""

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim oReportDetails As New ReportDetails
        oReportDetails.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        oReportDetails.ID = ReportID
        If Not oReportDetails.GetReportDetails Then Exit Sub

        If IsOn(ShowHeading) Then
            writer.Write("<div class=""versaBoardReportHeading"">" & HttpUtility.HtmlEncode(oReportDetails.Name) & "</div>")
        End If
        If IsOn(ShowDescription) Then
            writer.Write("<div class=""versaBoardReportDescription"">" & HttpUtility.HtmlEncode(oReportDetails.Description) & "</div>")
        End If

        Dim sbUrl As New StringBuilder(ResolveUrl("~/reporting_dashboard.aspx"))
        sbUrl.Append("?reportid=").Append(ReportID.ToString)
        sbUrl.Append("&startdate=").Append(HttpUtility.UrlEncode(StartDate))
        sbUrl.Append("&enddate=").Append(HttpUtility.UrlEncode(EndDate))
        sbUrl.Append("&charttype=").Append(HttpUtility.UrlEncode(ChartType))
        sbUrl.Append("&chartseriescolours=").Append(HttpUtility.UrlEncode(ChartSeriesColours))
        sbUrl.Append("&chartsettings=").Append(HttpUtility.UrlEncode(ChartSettings))
        sbUrl.Append("&enable3d=").Append(HttpUtility.UrlEncode(Enable3D))
        sbUrl.Append("&showtable=").Append(HttpUtility.UrlEncode(ShowTable))
        sbUrl.Append("&showheader=").Append(HttpUtility.UrlEncode(ShowHeader))
        sbUrl.Append("&showfooter=").Append(HttpUtility.UrlEncode(ShowFooter))
        sbUrl.Append("&showtitle=").Append(HttpUtility.UrlEncode(ShowTitle))
        If Params.Contains("=") Then sbUrl.Append("&").Append(Params.TrimStart("&"c))

        writer.AddAttribute(HtmlTextWriterAttribute.Src, sbUrl.ToString)
        writer.AddAttribute(HtmlTextWriterAttribute.Width, ChartWidth)
        writer.AddAttribute(HtmlTextWriterAttribute.Height, ChartHeight)
        writer.AddAttribute("frameborder", "0")
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "versaBoardReportFrame")
        writer.RenderBeginTag(HtmlTextWriterTag.Iframe)
        writer.RenderEndTag()
    End Sub

    Private Shared Function IsOn(ByVal strValue As String) As Boolean
        Return LCase(Trim(strValue)) = "true" OrElse Trim(strValue) = "1"
    End Function

End Class
