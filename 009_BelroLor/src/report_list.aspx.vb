' Lists saved reports in a grid for users who may run them, and first deletes one when the query
' string asks for it. Page_Load turns the user's rights into a security level (1 for admin
' reports, 2 for user reports) and reads the display and report modes from the query string. It
' runs any delete and then calls Set_Reports, which builds a query filtered by security, first
' letter, status and report type and binds the result to dgReports. CheckReport then fills each
' data row with click handlers, a tooltip, a security label, a date formatted for the region and a
' chart icon. The list is built only on the first request; postbacks do not rebuild it here.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports AlreRen.belroLor.Library
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class report_list
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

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
    ''' Holds the SELECT that Set_Reports builds; Delete_Report uses its own local of the same name
    ''' instead.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Read once, when the page object is constructed; both queries use it, while the security and
    ''' user checks use oGlobalSettings.ConnectionString.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Overwritten in Page_Load before any row is bound; CheckReport uses it to choose the date
    ''' format.
    ''' </summary>
    Private intRegion As Integer = 0    ' system culture

    ''' <summary>
    ''' Set only on the first request; CheckReport reads it while Set_Reports binds the grid, so
    ''' both see the same value.
    ''' </summary>
    Private intDMode As Integer
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' The security level comes from two rights checked in turn, so a user with both ends at 1
    ''' because the admin check runs last.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        Dim bSecurity As Boolean = False
        Dim intSecurity As Integer

        If oSecurityCheck.RunCheck Then

            Dim oUserDetails As New UserDetails
            oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
            oUserDetails.UserID = CType(Session("HD_USER"), UserDetails).UserID
            oUserDetails.GetUserDetails()
            If oUserDetails.CanRunReports Then
                bSecurity = True
                intSecurity = 2
            End If
            If oUserDetails.CanRunAdminReports Then
                bSecurity = True
                intSecurity = 1
            End If

        End If

        ' Server.Transfer hands the request to denied.aspx and ends this page's processing, so
        ' nothing below runs for a denied user and intSecurity is always 1 or 2 further on.
        If Not bSecurity Then
            Server.Transfer("denied.aspx")
        End If

        ' Deleting and binding happen only on the first request.
        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("dmode")) Then
                intDMode = CInt(Request.QueryString("dmode"))
            Else
                intDMode = 0        '  0=browse, 1 = Dashboards, 2 = Home Page
            End If

            '  Return current report
            Dim intRMode As Integer
            If IsNumeric(Request.QueryString("rmode")) Then
                intRMode = CInt(Request.QueryString("rmode"))
            Else
                intRMode = 0        '  0=reports(details), 2 = charts
            End If

            ' Deleting needs del=1, a numeric reportid, the user's own API token (reportsmain hands
            ' it on, so a link from elsewhere deletes nothing) and administrator rights; if any is
            ' missing, nothing is deleted. It runs before Set_Reports so the deleted row is gone
            ' from the list.
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("reportid")) Then
                        If oSecurityCheck.RunCheck AndAlso Request.QueryString("token") <> "" AndAlso Request.QueryString("token") = oSecurityCheck.UserDetails.AuthenticationToken Then
                            If oSecurityCheck.IsAdministrator Then
                                Delete_Report(CInt(Request.QueryString("reportid")))
                            End If
                        End If
                    End If
                End If
            End If

            ' The third argument chooses the table and the report type: negative reads
            ' tbl_versaReports, 1 keeps system reports (negative IDs), 0 keeps custom ones, and 2
            ' applies no type filter.
            Set_Reports(intSecurity, intDMode, intRMode)
        End If
     
    End Sub

    ''' <summary>
    ''' Deletes a single row of tbl_Reports by its ID through a parameterised command and returns
    ''' True whether or not a row matched; database errors pass up to Page_Load.
    ''' </summary>
    Function Delete_Report(ByVal intReportID As Integer) As Boolean

        Dim oDB As New SqlDatabase(strConnect)
        Dim strSQL As String

        strSQL = "DELETE FROM tbl_Reports WHERE ReportID = @ReportID"
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmd, "@ReportID", DbType.Int32, intReportID)
        oDB.ExecuteNonQuery(oCmd)

        Return True

    End Function

    Function Set_Reports(ByVal intSecurity As Integer, ByVal intDMode As Integer, ByVal intRMode As Integer) As Boolean

        'SET ALPHA
        Dim alpha As Integer
        Dim key As String

        ' The alpha value picks a starting letter. For example, 3 gives Chr(67) = "C" and later
        ' the pattern "C%". A value of 27 clears the key, so no name filter is added. Any other
        ' value outside 1 to 26, or a missing or non-numeric value, falls back to "A".
        If IsNumeric(Request.QueryString("alpha")) Then
            alpha = CInt(Request.QueryString("alpha"))
            If alpha = 27 Then
                key = ""
            Else
                If (alpha < 1) Or (alpha > 26) Then
                    alpha = 1
                End If
                key = CStr(Chr(alpha + 64))
            End If
        Else
            alpha = 1
            key = CStr(Chr(alpha + 64))
        End If

        If intRMode < 0 Then
            ' The aliases give this table the same column names as tbl_Reports, so CheckReport can
            ' read Report and Security from either source.
            strSQL = "SELECT ReportID, ReportName, ReportData As Report, Description, CreatedBy As Security, LastUpdated FROM tbl_versaReports"
        Else
            strSQL = "SELECT ReportID, ReportName, Report, Description, Security, LastUpdated FROM tbl_Reports"
        End If

        Dim ds As DataSet

        ' Admins see security 1 and 2 rows and users only 2. From tbl_versaReports a user sees
        ' only rows they created, and an admin gets no WHERE clause at all.
        Select Case intSecurity
            Case 1
                'all reports
                If intRMode >= 0 Then
                    strSQL = strSQL & " WHERE Security IN (1,2)"
                End If
            Case 2 'user
                If intRMode >= 0 Then
                    strSQL = strSQL & " WHERE Security IN (2)"
                Else
                    strSQL = strSQL & " WHERE CreatedBy = @CreatedBy"
                End If
                'reports where they are the creator
        End Select

        'check alpha key
        If key <> "" Then
            ' Only the admin query on tbl_versaReports has no WHERE clause yet, so the letter
            ' filter opens one there; every other path appends with AND.
            If intRMode < 0 And intSecurity <> 2 Then
                strSQL = strSQL & " WHERE ReportName Like @ReportKey"
            Else
                strSQL = strSQL & " AND ReportName Like @ReportKey"
            End If
        End If

        'check status
        If intDMode <> 0 And intRMode >= 0 Then
            ' Dashboard and home-page modes list only rows with Status 1; browse mode lists them
            ' all.
            strSQL = strSQL & " AND Status = 1"
        End If

        'add report type
        If intRMode = 1 Then
            'system
            strSQL = strSQL & " AND ReportID < 0"
        ElseIf intRMode = 0 Then
            'custom
            strSQL = strSQL & " AND ReportID > 0"
        End If

        strSQL = strSQL & " ORDER BY ReportName"

        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand(strSQL)
        ' Uses the same condition that added @CreatedBy to the SQL, so the parameter exists
        ' exactly when the text refers to it.
        If intSecurity = 2 And intRMode < 0 Then
            oDB.AddInParameter(oCmd, "@CreatedBy", DbType.Int32, oSecurityCheck.UserID)
        End If
        If key <> "" Then
            ' The trailing % makes LIKE match names that begin with the letter.
            oDB.AddInParameter(oCmd, "@ReportKey", DbType.String, key & "%")
        End If
        ds = New DataSet
        ds = oDB.ExecuteDataSet(oCmd)

        ' Binding the view is what raises the per-row handling in CheckReport.
        dgReports.DataSource = ds.Tables(0).DefaultView
        dgReports.DataBind()

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Only Item and AlternatingItem rows carry data; header, footer and other rows are left
    ''' untouched.
    ''' </summary>
    Sub CheckReport(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        'Check user rights
        If (objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem) Then

            ' Get Datasource for Current Row
            Dim oRow As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim rData As String = String.Empty
            Dim intReportID As Integer = 0
            Dim strReportName As String = ""
            If Not IsDBNull(oRow("ReportID")) Then intReportID = CInt(oRow("ReportID"))
            If Not IsDBNull(oRow("ReportName")) Then
                strReportName = oRow("ReportName")
                ' Escaping lets names containing quotes sit inside the single-quoted cmdSelect
                ' argument without breaking the script.
                strReportName = HttpUtility.JavaScriptStringEncode(strReportName)
            End If
            If Not IsDBNull(oRow("Report")) Then
                rData = oRow("Report")
            End If
            Dim strDescription As String
            If Not IsDBNull(oRow("Description")) Then
                strDescription = oRow("Description")
                ' The description becomes the row's hover tooltip; rows without one get no title.
                objArgs.Item.Attributes("title") = strDescription
            End If

            'Add to <tr> element

            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intReportID.ToString & "', '" & strReportName & "');"

            ' Double-click opening is wired only in home-page mode (2).
            If intDMode = 2 Then
                objArgs.Item.Attributes("ondblclick") = "cmdOpenReport();"
            End If

            'Find Label and check for unabridged description
            Dim objType As Label = CType(objArgs.Item.FindControl("lblType"), Label)

            ' Any value other than 1 or 2 leaves the label text as it stands in the markup.
            If Not IsDBNull(oRow("Security")) Then
                Select Case oRow("Security")
                    Case 1
                        objType.Text = "Administrator"
                    Case 2
                        objType.Text = "User"
                    Case Else
                        'security value is mysterious - ignore
                End Select
            End If

            'date
            Dim objDate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If Not IsDBNull(oRow("LastUpdated")) Then
                Dim dtLast As Date = CDate(oRow("LastUpdated"))
                Dim strDate As String

                ' -1 and -2 give 24-hour time and 1 and 2 give 12-hour time with AM/PM. Negative
                ' odd and positive odd values put the month first. Every other region, 0 included,
                ' gets day-first 12-hour time.
                Select Case intRegion
                    Case -1
                        strDate = Format(dtLast, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDate = Format(dtLast, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strDate = Format(dtLast, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDate = Format(dtLast, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDate = Format(dtLast, "dd/MM/yyyy h:mm:ss tt")
                End Select

                objDate.Text = strDate
            End If

            'find the image item and set the visibility
            Dim blnChartData As Boolean = False
            ' An empty or null blob skips parsing, so the chart icon stays hidden.
            If rData <> "" Then
                'parse data blob to understand the report object type and if chart data is preset
                Dim strTable As String = String.Empty
                Dim strTag As String = String.Empty
                ' The case-insensitive test picks the format: blobs containing this prefix are
                ' searched for ReportChart under ReportData, and all others for ChartData under
                ' Report.
                If InStr(rData, "<ReportData><TemplateID>", CompareMethod.Text) > 0 Then
                    'new format
                    strTable = "ReportData"
                    strTag = "ReportChart"
                Else
                    'legacy format
                    strTable = "Report"
                    strTag = "ChartData"
                End If
                ' Malformed XML is swallowed, so the flag stays False and the row simply shows no
                ' chart icon.
                Try
                    Dim objXML As New XmlDocument
                    objXML.LoadXml(rData)
                    Dim objNodes As XmlNodeList = objXML.GetElementsByTagName(strTable)
                    For Each objNode As XmlNode In objNodes
                        Dim objList As XmlNodeList = objNode.ChildNodes
                        For Each objChild As XmlNode In objList
                            ' The tag name must match exactly, case included, while the value test
                            ' accepts TRUE in any case or "1".
                            If String.Compare(objChild.Name, strTag) = 0 Then
                                If objChild.InnerText.ToUpper = "TRUE" Or objChild.InnerText = "1" Then
                                    blnChartData = True
                                    Exit For
                                End If
                            End If
                        Next
                        ' Stops scanning further parent elements once one of them flags chart
                        ' data.
                        If blnChartData = True Then Exit For
                    Next

                Catch
                End Try

            End If

            Dim objImage As Image = CType(objArgs.Item.FindControl("imgChartIcon"), Image)
            objImage.ImageUrl = "images/chart.png"
            objImage.Attributes.Add("hspace", "2")

            'check if chart data exists -
            '  if not then hide chart icon in datalist column
            If blnChartData = False Then
                ' The icon is configured on every row and then hidden here when no chart flag was
                ' found.
                objImage.Visible = False
            End If

        End If

    End Sub

End Class
