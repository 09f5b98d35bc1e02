' Serves the report builder page. On first load it fills the start and end date lists, and it can
' restore a saved report or take print dates from the query string. On postback it deletes, saves
' or runs the report described by the posted hidden fields. RunReport builds a SELECT from the
' posted field list, filters and date range, admitting only names listed in the
' versaReportBuilderTemplate_n.xml files for the base table. It binds the result to a grid and
' keeps the table in view state, so the same request can stream it as an Excel download or a
' printable HTML page. SaveReport and LoadReport write and read one XML document per report in
' tbl_ixvadorReports, and GetKeyDate turns keywords such as LASTMONTH into concrete start and end
' dates.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Security.Principal
Imports System.Text.RegularExpressions

Imports AlreRen.belroLor.Library
Imports AlreRen.ixvadorMenuDN4

Public Class ixvadorReportBuilder
    Inherits System.Web.UI.Page

    ' ******************************************************************
    ' Page controls
    ' ******************************************************************
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' The values posted in these hidden inputs drive Page_Load on postback: they carry the report
    ''' description (template, base table, fields, filters, date field) and the command flags for
    ''' save, delete, export and print between requests.
    ''' </summary>
    Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReportID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReportName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' "1" makes Page_Load call SaveReport; after saving it is set to "-1", so a later postback
    ''' runs the report instead of saving again.
    ''' </summary>
    Protected WithEvents hdnSave As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A numeric value here is the ReportID to delete, and it is checked before anything else on
    ''' postback.
    ''' </summary>
    Protected WithEvents hdnDelete As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBrowse As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set to "1" after a save and to "2" after a run, telling the page which tab to show.
    ''' </summary>
    Protected WithEvents hdnTabID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' "1" requests an Excel download; Page_Load clears it at the end of every request, so each
    ''' download needs a fresh request.
    ''' </summary>
    Protected WithEvents hdnExport As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPrint As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReportTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBaseTable As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReportCategory As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReportChart As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Field list in the form table|field|alias|link|target|compare, entries separated by ";",
    ''' which RunReport parses and SaveReport stores.
    ''' </summary>
    Protected WithEvents hdnReportFields As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Filter list in the form position,name,operator,value, entries separated by ":", parsed by
    ''' RunReport.
    ''' </summary>
    Protected WithEvents hdnAppliedFilters As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDateField As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents plcSection1 As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents plc1 As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents lstReportType As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstReportCategory As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstChartType As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstShow As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents cboxShowTable As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    ''' <summary>
    ''' The start and end hidden inputs hold the date strings that RunReport and SaveReport use; the
    ''' day, month and year lists filled by Set_Date are separate controls.
    ''' </summary>
    Protected WithEvents startDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' field2, field3 and field4 are the start day, month and year lists; field5, field6 and field7
    ''' are the same for the end date. Set_Date fills them.
    ''' </summary>
    Protected WithEvents field2 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field3 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field4 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents endDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents field5 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field6 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field7 As Global.System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' Results grid; its RowDataBound handler turns cells into links using aryReportFieldLink.
    ''' </summary>
    Protected WithEvents gvReportResults As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents lblReportError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hdnSortBy As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxPages As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDir As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblNumRecords As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Saved-report listing, filled on every request by Show_Report_Listing.
    ''' </summary>
    Protected WithEvents gvReportListing As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents lblSysMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents plcSection2 As Global.System.Web.UI.WebControls.PlaceHolder

    ' ******************************************************************
	' Settings and values needed function-wide
	' ******************************************************************
    Public oGlobalSettings As New GlobalSettings()
    Private oSecurityCheck As New SecurityCheck
    Private oUserDetails As New UserDetails()
    ''' <summary>
    ''' Field initialisers run in declaration order, so oGlobalSettings must stay declared above
    ''' this line or ConnectionString would be read from Nothing.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Row 0 holds a field's link path and row 1 its target, with one column per position in the
    ''' field list (0 to 1000, so at most 1001 fields). RunReport fills it before binding, so the
    ''' results grid's RowDataBound can read it in the same request.
    ''' </summary>
    Private aryReportFieldLink(1, 1000) As String
    ''' <summary>
    ''' Joins the year, month and day parts GetKeyDate builds, giving strings such as year/01/01
    ''' that CDate and IsDate accept.
    ''' </summary>
    Private strDelimiter As String = "/"
    
	''' <summary>
    ''' Process Page_Load event for loading the page and calling routines
    ''' as required.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The security check needs the connection string before RunCheck is called.
        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck() = False Then
            ' Response.Redirect with one argument ends the response, so nothing below runs for a
            ' user who fails either check.
            Response.Redirect("../../denied.aspx")
        
			' CAN USER VIEW REPORTS ?
        ElseIf oSecurityCheck.UserDetails.CanRunReports = False Then
            Response.Redirect("../../denied.aspx")
        
		End If

        ' ******************************************************************
        ' Local Variables
        ' ******************************************************************
		Dim boolExport As Boolean = False	' Export Report
		Dim boolPrint As Boolean = False	' Show printable Report 
		Dim intTemplateID As Integer = 0
		Dim strBaseTable As String = String.Empty
		Dim strReportCategory As String = String.Empty
		Dim strReportChart As String = String.Empty
		Dim strAppliedFilters As String = String.Empty
		Dim strReportFields As String = String.Empty
		Dim intTop As Integer = 0	'	Number of records to retrieve
		Dim strDateField As String = String.Empty
		Dim strStartDate As String = String.Empty
		Dim strEndDate As String = String.Empty
        Dim intYear As Integer = 0
        Dim intMonth As Integer = 0
        Dim intDay As Integer = 0

        ' Section 1 holds the normal page and section 2 the export/print output; only the export
        ' and print path swaps them.
        plcSection1.Visible = True
        plcSection2.Visible = False

        ' ******************************************************************
        ' First load
        ' ******************************************************************
        If Page.IsPostBack = False Then

            ' Set the Start Date to the same day one month ago
            intYear = Year(DateAdd(DateInterval.Month, -1, Now()))
            intMonth = Month(DateAdd(DateInterval.Month, -1, Now()))
            intDay = DateAndTime.Day(DateAdd(DateInterval.Month, -1, Now()))
            ' DateAdd clamps to the end of a shorter month, so running on the 31st of a month that
            ' follows a 30-day month gives day 30 of the previous month. Mode 1 fills and selects
            ' the start lists.
            Me.Set_Date(1, intDay, intMonth, intYear)

            ' Set the End Date to today
            intYear = Year(Now())
            intMonth = Month(Now())
            intDay = DateAndTime.Day(Now())
            ' Mode 2 fills and selects the end lists with today's date.
            Me.Set_Date(2, intDay, intMonth, intYear)

            ' Are we opening a saved report ?
            If IsNumeric(Request.QueryString("reportid")) Then

                ' The ID is kept in hdnReportID so a later save updates this report instead of
                ' inserting a new one.
                hdnReportID.Value = Request.QueryString("reportid")
                ' Runs after the default dates are set, so a saved report's dates replace them.
                Me.LoadReport(CInt(hdnReportID.Value))
            
			End If

			' Print
            If IsNumeric(Request.QueryString("print")) Then
                
				' The value travels to the next postback, where "1" selects printable output.
				hdnPrint.Value = Request.QueryString("print")
                ' Clearing the save flag makes that next postback run the report rather than save
                ' it.
                hdnSave.Value = ""

                ' A real date is used as given; anything else, such as LASTMONTH or THISYEAR -1,
                ' is converted by GetKeyDate.
                If Request.QueryString("startdate") <> "" Then

                    If IsDate(Request.QueryString("startdate")) = True Then
                        strStartDate = Request.QueryString("startdate")
                    Else
                        ' Position 0 asks GetKeyDate for the start of the period. Its result must
                        ' be a date string, because CDate follows at once.
                        strStartDate = Me.GetKeyDate(Request.QueryString("startdate"), 0)
                    
					End If

                    intYear = Year(CDate(strStartDate))
                    intMonth = Month(CDate(strStartDate))
                    intDay = DateAndTime.Day(CDate(strStartDate))

                    ' Set the Start Date
                    Me.Set_Date(1, intDay, intMonth, intYear)

                End If

                If Request.QueryString("enddate") <> "" Then

                    If IsDate(Request.QueryString("enddate")) = True Then
                        strEndDate = Request.QueryString("enddate")
                    Else
                        ' Position 1 asks for the end of the period, for example the last day of
                        ' the month for THISMONTH.
                        strEndDate = Me.GetKeyDate(Request.QueryString("enddate"), 1)
                    
					End If

                    intYear = Year(CDate(strEndDate))
                    intMonth = Month(CDate(strEndDate))
                    intDay = DateAndTime.Day(CDate(strEndDate))

                    ' Set the End Date
                    Me.Set_Date(2, intDay, intMonth, intYear)

                End If

            End If

        Else

            ' ******************************************************************
            ' Run a report or save/export a report
            ' ******************************************************************

			' Delete - hdnDelete comes here - not lower
            If IsNumeric(hdnDelete.Value) Then

                ' The flag is cleared after deleting so the next postback does not try the same
                ' delete again.
                Me.DeleteReport()
                hdnDelete.Value = ""

            Else
				
                ' ******************************************************************
                ' Save Report
                ' ******************************************************************
                intTemplateID = CInt(hdnReportTemplateID.Value)
                ' hdnReportTemplateID was just read with CInt, so every postback that is not a
                ' delete must carry a number there. The other values are passed on as posted.
                strBaseTable = hdnBaseTable.Value
                strReportCategory = hdnReportCategory.Value
                strReportChart = hdnReportChart.Value
                strReportFields = hdnReportFields.Value
                strAppliedFilters = hdnAppliedFilters.Value
                strDateField = hdnDateField.Value
                strStartDate = startDate.Value
                strEndDate = endDate.Value

                ' A non-numeric or empty choice leaves intTop at 0, which RunReport reads as no
                ' TOP limit.
                If IsNumeric(lstShow.Value) Then intTop = CInt(lstShow.Value)

				' Save the report
                If hdnSave.Value = "1" Then

                    ' Saving only stores the description and does not run the query; hdnReportID
                    ' decides between update and insert.
                    Me.SaveReport(intTemplateID, strReportCategory, strReportChart,
                        strAppliedFilters, strReportFields, intTop, strDateField, strStartDate, strEndDate)
                        
					hdnTabID.Value = "1"
                    hdnSave.Value = "-1"

                    ' ******************************************************************
                    ' Export as Excel
                    ' ******************************************************************
                Else

                    'Exports the grid as an Excel document
                    If IsNumeric(hdnExport.Value) AndAlso CInt(hdnExport.Value) = 1 Then
                        boolExport = True
                    End If

                    'Exports the grid as a printer-friendly document
                    If IsNumeric(hdnPrint.Value) AndAlso CInt(hdnPrint.Value) = 1 Then
                        boolPrint = True
                    End If

                    ' Run the Report
                    Me.RunReport(strBaseTable, strAppliedFilters, strReportFields, intTop, strDateField, strStartDate, strEndDate)

                    ' RunReport has already run in this request, so the view state table used
                    ' below holds the result of this exact query.
                    hdnTabID.Value = "2"

                    ' Export and print share one path: the result is rendered into section 2 and
                    ' written raw, and the normal page is never sent.
                    If boolExport = True Or boolPrint = True Then

                        ' Remove the grid from section 1
                        plcSection2.Visible = True
                        plcSection1.Visible = False

                        Dim fileName As [String]

                        ' An empty report name falls back to a fixed file name; the name is also
                        ' used as the print page title.
                        If hdnReportName.Value = "" Then
                            fileName = "Report_Builder.xls"
                        Else
                            fileName = hdnReportName.Value & ".xls"
                        End If

                        ' Keeps the rendered output free of view state data.
                        EnableViewState = False

                        ' Prepare the response
                        Response.Clear()
                        ' Clearing the buffered content and headers before writing makes the
                        ' output contain only the report.
                        Response.ClearContent()
                        Response.ClearHeaders()

                        ' Send it to the client to download.
                        If boolExport = True Then
                            ' Only export sends the Excel content type and the attachment header;
                            ' print sends the HTML inline so the browser shows it.
                            Response.ContentType = "application/vnd.ms-excel"
                            Response.AddHeader("Content-Disposition", "attachment; filename=" + fileName)
                            Response.ContentEncoding = System.Text.Encoding.UTF8
                        End If

                        ' An empty Charset stops a charset parameter being added to the
                        ' Content-Type header.
                        Response.Charset = ""
                        Response.Cache.SetCacheability(HttpCacheability.NoCache)

                        ' Convert the DataGrid to its HTML source code.
                        Dim sWriter As New StringWriter()
                        Dim hTextW As New HtmlTextWriter(sWriter)

                        ' A plain DataGrid is built from the stored table instead of rendering
                        ' gvReportResults, so the output carries none of that grid's click scripts
                        ' or links.
                        Dim dataGrid As New DataGrid()

                        ' Build a DataGrid from the report table
                        dataGrid.CssClass = "datagrid"
                        dataGrid.Width = Unit.Percentage(100)
                        dataGrid.CellPadding = CInt("2")
                        dataGrid.CellSpacing = CInt("0")
                        dataGrid.ItemStyle.CssClass = "datagridRow"
                        dataGrid.AlternatingItemStyle.CssClass = "datagridAltRow"
                        ' Holds the DataTable that RunReport stored in view state; if the query
                        ' failed, this is whatever an earlier request left there.
                        dataGrid.DataSource = Me.ViewState("ReportTable")
                        dataGrid.DataBind()
                        dataGrid.HeaderStyle.CssClass = "datagridHeader"

                        ' Add the grid to section 2
                        plcSection2.Controls.Add(dataGrid)
                        Dim urlString As String = Mid(HttpContext.Current.Request.Url.AbsoluteUri, 1, InStr(HttpContext.Current.Request.Url.AbsoluteUri, "/modules/ixvadorReportBuilder/ixvadorReportBuilder.aspx", CompareMethod.Text) - 1)

                        ' Render section 2 to HTML
                        plcSection2.RenderControl(hTextW)

                        ' Print wraps the rendered grid in a complete HTML page with the
                        ' stylesheet inlined, so it can be viewed without the site's layout.
                        If boolPrint = True Then
                            'Send entire PlaceHolder contents
                            Dim content As String = String.Empty
                            Dim wRequest As System.Net.WebRequest

                            ' Pull in the reporting.css for styling
                            wRequest = System.Net.WebRequest.Create(New Uri(Server.MapPath("../../css/reporting.css")))
                            ' Creating a request on a file Uri from Server.MapPath reads
                            ' reporting.css from disk through the file request handler.
                            wRequest.Credentials = System.Net.CredentialCache.DefaultCredentials
                            Dim cssString As String = String.Empty
                            Using wResponse As System.Net.WebResponse = wRequest.GetResponse()
                                Using responseStream As Stream = wResponse.GetResponseStream()
                                    ' The whole stylesheet text is embedded below in a style
                                    ' element.
                                    cssString = (New StreamReader(responseStream)).ReadToEnd()
                                End Using
                            End Using

                            content = vbCrLf
                            content += sWriter.ToString
                            content += vbCrLf
                            'Apply Report Builder CSS
                            cssString = vbCrLf + "<style type=""text/css"">" + vbCrLf + cssString + vbCrLf + "</style>" + vbCrLf
                            ' The body tag is opened and closed around the grid, but no closing
                            ' html tag is added.
                            content = "<html><head><title>" + fileName + "</title>" + cssString + "</head>" + vbCrLf + "<body>" + content + "</body>"

                            'Check if any images exist and rewrite them
                            Dim uri As String = HttpContext.Current.Request.Url.Host
                            Dim stringWithURL As String = Mid(urlString, 1, InStr(urlString, uri, CompareMethod.Text) - 1)
                            content = Replace(content, "src=""/", "src=""" & stringWithURL & uri & "/", 1, -1, CompareMethod.Text)
                            Response.Write(content)
                        Else
                            Response.Write(sWriter.ToString())
                        End If

                        ' Ends the request here, so the listing, the menu and the normal page are
                        ' not rendered after the file.
                        Response.End()

                    End If

                End If

            End If

            ' After any postback the print flag is moved off "1", so printing happens once per
            ' request that sets it.
            hdnPrint.Value = "2"

        End If

        ' Cleared on every request, including first loads, so an export is never repeated by a
        ' later postback.
        hdnExport.Value = ""

        ' ******************************************************************
        ' Show recent reports
        ' ******************************************************************
        Me.Show_Report_Listing()

        ' The menu control is added on every request, postbacks included, because dynamically
        ' added controls are not recreated by ASP.NET.
        BuildMenu()

        ' Binds any data-binding expressions in the page markup after the grids and lists have
        ' been filled.
        Page.DataBind()

    End Sub
	
	''' <summary>
	''' Build the menu from the menu.xml file beside the page
	''' </summary>
    Public Sub BuildMenu()

        ' The cast to ixvadorMenuControl requires the .ascx at this path to be of that type; the
        ' fixed ID keeps the control's ID stable across postbacks.
        Dim oIxvadorMenuControl As ixvadorMenuControl = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        oIxvadorMenuControl.ID = "VRBM1"

        ' The menu file is menu.xml in the same physical folder as the requested page: everything
        ' up to the last directory separator is kept.
        Dim tXmlMnuFile As String = Request.PhysicalPath

        ' Read in the menu document
        Dim xmlDoc As New System.Xml.XmlDocument()
        xmlDoc.Load(Left(tXmlMnuFile, InStrRev(tXmlMnuFile, Path.DirectorySeparatorChar)) + "menu.xml")
        Dim xnMenuItems As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")

        ' Add necessary doc
        oIxvadorMenuControl.xmlDoc = xmlDoc.OuterXml

        ' The control receives the whole menu document as an XML string rather than the loaded
        ' document object.
        oIxvadorMenuControl.Visible = True

        plc1.Controls.Add(oIxvadorMenuControl)

    End Sub

	''' <summary>
	''' Show report listing information
	''' </summary>
    Public Sub Show_Report_Listing()

        ' ******************************************************************
        ' Local Variables
        ' ******************************************************************
        Dim strSQL As String = String.Empty

        ' Lists every saved report, with no filter by user. The creator's name comes from a
        ' subquery on tbl_Users and is NULL when no user matches, which the row handler displays
        ' as Unknown.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT ReportID, ReportName, tbl_ixvadorReports.CreatedBy As CreatedByID, " & _
            "(SELECT LastName + ', ' + FirstName FROM tbl_Users WHERE tbl_Users.UserID = tbl_ixvadorReports.CreatedBy) As CreatedByName, LastUpdated " & _
            "FROM tbl_ixvadorReports ORDER BY ReportName "

        Dim objDataSet As New DataSet
        objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
        ' Binding raises gvReportListing_RowDataBound for each row, where the lock and trash
        ' images are set.
        gvReportListing.DataSource = objDataSet.Tables(0).DefaultView
        gvReportListing.DataBind()

        Dim intNumRows As Integer = 0

        intNumRows = objDataSet.Tables(0).Rows.Count

        ' The first grid column is hidden for every listing; the IDs are still available to the
        ' row handler through the data item.
        gvReportListing.Columns(0).Visible = False

        ' The column's visibility is kept in view state: set it both ways, or a first empty listing hides it for good.
        lblSysMsg.Visible = (intNumRows = 0)
        gvReportListing.Columns(1).Visible = (intNumRows > 0)

        ' The count is shown as text and is 0 when no report is saved.
        lblNumRecords.Text = CStr(intNumRows)

    End Sub
	
	''' <summary>
	''' Process Gridview row databound event for editing
	''' information.
	''' </summary>
    Protected Sub gvReportListing_RowDataBound(sender As Object, e As GridViewRowEventArgs)

        ' Only data rows carry a report; header and footer rows are left as they are.
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' Read the values of the data row
            Dim oDataRow As DataRowView = e.Row.DataItem

            ' CreatedByID and ReportID are read straight into Integer, so both columns must be
            ' non-NULL.
            Dim intUserID As Integer = oDataRow("CreatedByID")
            Dim intReportID As Integer = oDataRow("ReportID")
            ' The name is JavaScript-encoded because it is placed inside a quoted string in the
            ' trash image's onclick handler below.
            Dim strReportName As String = HttpUtility.JavaScriptStringEncode(CStr(oDataRow("ReportName")))

            ' Click selects the row and passes its ReportID to the page script; double-click opens
            ' it for editing.
            e.Row.Attributes("onclick") = "CmdRecordClick(this); CmdRowSelected(" & intReportID.ToString & ");"
            e.Row.Attributes("ondblclick") = "CmdEditRecord();"

			' Lock and Trash images
            Dim imgLock As Image = CType(e.Row.FindControl("imgLocked"), Image)
            ' Both images must exist in the row template, because the code below sets their
            ' properties without checking for Nothing.
            Dim imgTrash As Image = CType(e.Row.FindControl("imgTrash"), Image)

            ' A non-administrator sees a lock on reports owned by others and a trash image only on
            ' their own reports.
            If Not oSecurityCheck.IsAdministrator Then
				
                ' Locks/Trash
                imgLock.ImageUrl = "../../images/lock1.png"
                imgLock.Visible = True

                ' The tooltip names the creator; when no user row matched, it shows the raw
                ' creator ID instead.
                If Not IsDBNull(oDataRow("CreatedByName")) Then
                    imgLock.ToolTip = "Locked By " & oDataRow("CreatedByName")
                    imgLock.AlternateText = "Locked By " & oDataRow("CreatedByName")
                Else
                    imgLock.ToolTip = "Locked By Unknown (" & intUserID.ToString & ")"
                    imgLock.AlternateText = "Locked By Unknown (" & intUserID.ToString & ")"
                End If

                ' A report with a negative ID shows no lock, like the user's own reports.
                If oSecurityCheck.UserID = intUserID Or intReportID < 0 Then
                    imgLock.Visible = False
                End If

                imgTrash.Visible = False

                ' Only positive IDs can be deleted; IDs of zero or below never get a trash image.
                If oSecurityCheck.UserID = intUserID And intReportID > 0 Then

                    imgTrash.ImageUrl = "../../images/trash1.png"
                    imgTrash.ToolTip = "Delete Report"
                    imgTrash.Attributes.Add("style", "cursor: pointer;")
                    imgTrash.Attributes.Add("onclick", "CmdDeleteReport(" & intReportID.ToString & ", '" & strReportName & "');")
                    imgTrash.Visible = True

                End If
				
            ElseIf intReportID > 0 Then

                ' An administrator gets the trash image on every report with a positive ID,
                ' whoever created it.
                imgTrash.ImageUrl = "../../images/trash1.png"
                imgTrash.ToolTip = "Delete Report"
                imgTrash.Attributes.Add("style", "cursor: pointer;")
                imgTrash.Attributes.Add("onclick", "CmdDeleteReport(" & intReportID.ToString & ", '" & strReportName & "');")
                imgTrash.Visible = True
            Else
                imgTrash.Visible = False

            End If

        End If

    End Sub
	
	''' <summary>
    ''' Delete data from database.
    ''' </summary>
    Private Sub DeleteReport()

        ' ******************************************************************
        ' Local Variables
        ' ******************************************************************
        Dim intReportID As Integer = 0
        Dim strSQL As String = String.Empty
        Dim db As SqlDatabase

        ' Page_Load already checked the value; it is checked again because this method reads
        ' hdnDelete itself.
        If IsNumeric(hdnDelete.Value) Then

            intReportID = CInt(hdnDelete.Value)

            ' Zero and negative IDs are ignored, matching the rows that never show a trash image.
            If intReportID > 0 Then

                ' The ID is concatenated as an Integer, so only digits and a sign can reach the
                ' SQL text.
                strSQL = "DELETE FROM tbl_ixvadorReports WHERE ReportID = " & intReportID.ToString
                ' A non-administrator can delete only a row they created; for anyone else the
                ' statement matches no rows and deletes nothing.
                If Not oSecurityCheck.IsAdministrator Then strSQL = strSQL & " AND CreatedBy = " & oSecurityCheck.UserID
                db = New SqlDatabase(strConnect)
                db.ExecuteNonQuery(CommandType.Text, strSQL)

            End If

        End If

    End Sub
	
	''' <summary>
	''' Process storing information in database
	''' </summary>
    Private Sub SaveReport(ByVal TemplateID As Integer, ByVal strReportCategory As String, _
        ByVal strReportChart As String, ByVal strAppliedFilters As String, ByVal strReportFields As String, _
        ByVal intTop As Integer, ByVal strDateField As String, ByVal strStartDate As String, _
        ByVal strEndDate As String)

        ' ******************************************************************
        ' Local Variables
        ' ******************************************************************
        Dim strReportName As String
        Dim strReportData As String = String.Empty
        Dim strSQL As String = String.Empty

        ' The name is taken from the hidden field rather than passed in; an empty name is stored
        ' as it is.
        strReportName = hdnReportName.Value

        ' Nothing is saved unless hdnReportID is numeric: a positive value updates that report,
        ' and 0 or below inserts a new one.
        If IsNumeric(hdnReportID.Value) Then

            ' Every text value is XML-escaped, so characters such as < and & do not break the
            ' document that LoadReport parses. CStr of the checkbox gives True or False, which
            ' CBool reads back.
            strReportData = "<ReportData>" _
                & "<TemplateID>" & TemplateID.ToString & "</TemplateID>" _
                & "<ReportCategory>" & System.Security.SecurityElement.Escape(strReportCategory) & "</ReportCategory>" _
                & "<ReportChart>" & System.Security.SecurityElement.Escape(strReportChart) & "</ReportChart>" _
                & "<ShowTop>" & intTop.ToString & "</ShowTop>" _
                & "<ShowTable>" & CStr(cboxShowTable.Checked) & "</ShowTable>" _
                & "<DateFilter>" _
                & "<DateField>" & System.Security.SecurityElement.Escape(strDateField) & "</DateField>" _
                & "<StartDate>" & System.Security.SecurityElement.Escape(strStartDate) & "</StartDate>" _
                & "<EndDate>" & System.Security.SecurityElement.Escape(strEndDate) & "</EndDate>" _
                & "</DateFilter>" _
                & "<Filters>" & System.Security.SecurityElement.Escape(strAppliedFilters) & "</Filters>" _
                & "<Fields>" & System.Security.SecurityElement.Escape(strReportFields) & "</Fields>" _
                & "</ReportData>"

            ' The same command object is used for either statement; only its text and parameters
            ' differ.
            Dim db As New SqlDatabase(strConnect)
            Dim cmdSave As New SqlCommand()

            ' An update keeps the original creator and creation date and changes only the name,
            ' the data and the last-update fields.
            If CInt(hdnReportID.Value) > 0 Then

                strSQL = "UPDATE tbl_ixvadorReports SET " _
                    & "ReportName = @ReportName, " _
                    & "Description = N'', " _
                    & "ReportData = @ReportData, " _
                    & "LastUpdatedBy = " & oSecurityCheck.UserID & ", " _
                    & "LastUpdated = GETDATE() " _
                    & "WHERE ReportID = @ReportID"

                cmdSave.CommandText = strSQL
                cmdSave.Parameters.AddWithValue("@ReportName", strReportName)
                cmdSave.Parameters.AddWithValue("@ReportData", strReportData)
                cmdSave.Parameters.AddWithValue("@ReportID", CInt(hdnReportID.Value))

                ' If the ID matches no row, the update changes nothing and no error is raised.
                db.ExecuteNonQuery(cmdSave)

            Else

                ' Variables needed for SQL statements
                Dim strSQLFields As String = String.Empty
                Dim strSQLValues As String = String.Empty
                ' The new row records the current user as both creator and last updater, with both
                ' dates set to the server time.
                strSQLFields = "(ReportName, Description, ReportData, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated)"
                strSQLValues = "(@ReportName, N'', @ReportData" _
                    & ", " & oSecurityCheck.UserID & ", " & oSecurityCheck.UserID & ", GETDATE(), GETDATE())"

                ' The batch inserts the row and then selects the identity value in the same
                ' command, so the new ID comes back in a reader.
                strSQL = "INSERT INTO tbl_ixvadorReports " & strSQLFields & " VALUES " & strSQLValues & _
                    "; SELECT @@IDENTITY As 'Identity' FROM tbl_ixvadorReports"

                cmdSave.CommandText = strSQL
                cmdSave.Parameters.AddWithValue("@ReportName", strReportName)
                cmdSave.Parameters.AddWithValue("@ReportData", strReportData)

                ' SQL INSERT
                Dim hReader As SqlClient.SqlDataReader
                hReader = db.ExecuteReader(cmdSave)

                ' The first row read gives the new ID. Storing it in hdnReportID makes the next
                ' save of this page update the row instead of inserting a copy.
                If hReader.Read Then

                    If IsDBNull(hReader("Identity")) = False Then hdnReportID.Value = hReader("Identity")

                End If

                ' The reader is closed explicitly, and only on this path; an exception above would
                ' leave it open.
                hReader.Close()
                hReader = Nothing

            End If

        End If

    End Sub

	''' <summary>
	''' Read a saved report back into the fields the page's lists are restored from
	''' </summary>
    Private Sub LoadReport(ByVal intReportID As Integer)

        ' The ID is passed as a parameter; a report that no longer exists leaves every field
        ' unchanged through the early exit below.
        Dim cmdLoad As New SqlCommand("SELECT ReportName, ReportData FROM tbl_ixvadorReports WHERE ReportID = @ReportID")
        cmdLoad.Parameters.AddWithValue("@ReportID", intReportID)
        Dim objDataSet As DataSet = New SqlDatabase(strConnect).ExecuteDataSet(cmdLoad)
        If objDataSet.Tables(0).Rows.Count = 0 Then Exit Sub

        Dim xmlReport As New System.Xml.XmlDocument()
        ' ReportData must be the XML written by SaveReport. Each element is then looked up by
        ' name, and a missing element gives Nothing, making InnerText throw.
        xmlReport.LoadXml(CStr(objDataSet.Tables(0).Rows(0)("ReportData")))
        Dim xData As System.Xml.XmlElement = xmlReport.DocumentElement
        ' The hidden fields filled here are posted back with the next request, where Page_Load
        ' passes them on to RunReport or SaveReport.
        hdnReportName.Value = CStr(objDataSet.Tables(0).Rows(0)("ReportName"))
        hdnReportTemplateID.Value = xData("TemplateID").InnerText
        hdnReportCategory.Value = xData("ReportCategory").InnerText
        hdnReportChart.Value = xData("ReportChart").InnerText
        lstShow.Value = xData("ShowTop").InnerText
        ' CBool reads the True or False text that SaveReport wrote for the checkbox.
        cboxShowTable.Checked = CBool(xData("ShowTable").InnerText)
        hdnDateField.Value = xData("DateFilter")("DateField").InnerText
        hdnAppliedFilters.Value = xData("Filters").InnerText
        hdnReportFields.Value = xData("Fields").InnerText
        ' Each field begins with the base table
        hdnBaseTable.Value = Split(hdnReportFields.Value, "|")(0)

        ' The saved dates (year-month-day) in the day, month and year lists
        For intMode As Integer = 1 To 2
            ' Mode 1 reads StartDate and mode 2 reads EndDate, matching Set_Date's modes.
            Dim strDate As String = xData("DateFilter")(If(intMode = 1, "StartDate", "EndDate")).InnerText
            ' A stored date that IsDate rejects leaves the default date that Page_Load already
            ' set.
            If IsDate(strDate) Then Me.Set_Date(intMode, DateAndTime.Day(CDate(strDate)), Month(CDate(strDate)), Year(CDate(strDate)))
        Next

    End Sub

	''' <summary>
	''' Builds and runs the report query: it gathers the offered names, turns the field list into
	''' SELECT columns, turns the filter list into WHERE terms with parameters for text values, adds
	''' the date range and ORDER BY, and binds the result. It returns True in every case, and
	''' failures show only in lblReportError.
	''' </summary>
	Private Function RunReport(ByVal strBaseTable As String, ByVal strAppliedFilters As String, ByVal strReportFields As String, ByVal intTop As Integer, _
        ByVal strDateField As String, ByVal strStartDate As String, ByVal strEndDate As String) As Boolean

        ' ******************************************************************
        ' Local Variables
        ' ******************************************************************
        Dim intPos As Integer = 0
        Dim strPos As String = String.Empty
        Dim strTable As String = String.Empty
        Dim strName As String = String.Empty
        Dim strValue As String = String.Empty

        Dim strField As String = String.Empty
        Dim strAlias As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strCriteria As String = String.Empty
        Dim strOrderBy As String = String.Empty
        Dim strSQLWhere As String = String.Empty

        Dim strOperator As String = String.Empty
        Dim intCompare As Integer = 0
        ' Filter and date parameters are added to this command as the WHERE clause is built, so
        ' the names in the SQL and the parameters always match.
        Dim cmdReport As New SqlCommand()

        ' The fields and date fields the report types of this base table offer (versaReportBuilderTemplate_n.xml,
        ' which the page's lists are filled from): no other table or field is put into the SQL
        Dim colOffered As New List(Of String)
        ' Templates are probed as _1, _2, _3 and so on until a number has no file, so the
        ' numbering must have no gaps: with files 1, 2 and 4, file 4 is never read.
        Dim intTemplate As Integer = 1
        Do While File.Exists(Server.MapPath("~/versaReportBuilderTemplate_" & intTemplate.ToString & ".xml"))
            Dim xmlTemplate As New System.Xml.XmlDocument()
            xmlTemplate.Load(Server.MapPath("~/versaReportBuilderTemplate_" & intTemplate.ToString & ".xml"))
            ' Only templates whose basetable attribute equals the posted base table contribute
            ' names. If none match, colOffered stays empty and no SQL is built.
            If xmlTemplate.DocumentElement.GetAttribute("basetable") = strBaseTable Then
                colOffered.Add(xmlTemplate.DocumentElement.GetAttribute("datefield"))
                For Each xmlField As System.Xml.XmlElement In xmlTemplate.DocumentElement.GetElementsByTagName("Field")
                    colOffered.Add(xmlField.GetAttribute("name"))
                Next
            End If
            intTemplate += 1
        Loop

        ' ******************************************************************
        ' Collect fields
        ' ******************************************************************
        If strReportFields <> "" And colOffered.Count > 0 Then

            ' Each entry is table|field|alias|link|target|compare; an entry with a different
            ' number of parts, or a field not offered by a template, is skipped.
            Dim aryReportFields As Array = Split(strReportFields, ";")

            ' With intTop 50 the query starts SELECT TOP 50; with 0 it has no limit.
            If intTop > 0 Then
                strSQL = "SELECT TOP " & intTop.ToString
            Else
                strSQL = "SELECT"
            End If

			' This loop is reading from the aryReportFields array
            For intPos = 0 To aryReportFields.Length - 1

                Dim aryTemp As Array = Split(aryReportFields(intPos), "|")

                ' Expected length = 6, a field a report type offers
                If aryTemp.Length = 6 AndAlso colOffered.Contains(aryTemp(1)) Then

                    ' The table part is not used in the SQL; every column is selected from the
                    ' posted base table.
                    strTable = aryTemp(0)
                    strField = aryTemp(1)
                    strAlias = aryTemp(2)

                    'Get link to a webpage.
                    If aryTemp(3) <> "" And aryTemp(3) <> "null" Then
                        ' An empty link or the literal text null means no link. The position index
                        ' ties the link to the grid cell in the same position.
                        aryReportFieldLink(0, intPos) = aryTemp(3)      'Link path
                        aryReportFieldLink(1, intPos) = aryTemp(4)      'Target
                    Else
                        aryReportFieldLink(0, intPos) = ""
                        aryReportFieldLink(1, intPos) = ""
                    End If

                    If IsNumeric(aryTemp(5)) Then

                        intCompare = CInt(aryTemp(5))

                    End If

                    If intPos = 0 Then

                        ' Closing brackets in the alias are doubled so the alias stays inside its
                        ' brackets: A]B becomes [A]]B].
                        strSQL = strSQL & " " & strField & " AS [" & Replace(strAlias, "]", "]]") & "]"

                    Else

                        strSQL = strSQL & ", " & strField & " AS [" & Replace(strAlias, "]", "]]") & "]"

                    End If

                    ' The report is sorted by the first field in the list, and only when that
                    ' entry passes the checks above.
                    If intPos = 0 Then strOrderBy = " ORDER BY " & strField

                End If

                aryTemp = Nothing

            Next

            aryReportFields = Nothing

            ' The base table is used only here and in the date filter; it has already been matched
            ' against the templates' basetable attribute.
            strSQL = strSQL & " FROM " & strBaseTable

        End If

        ' ******************************************************************
        ' Collect filters
        ' ******************************************************************
        If strAppliedFilters <> "" Then

            ' Example: x,Status,1,Open:x,Qty,3,5 gives WHERE Status = @Filter0 AND Qty > 5.
            Dim aryFilters As Array = Split(strAppliedFilters, ":")

			' This loop reads from the aryFilters array
            For intPos = 0 To aryFilters.Length - 1

                strName = ""
                strOperator = ""
                strValue = ""

                ' The name, operator and value are reset first, so an entry without exactly four
                ' parts adds nothing.
                Dim aryTemp As Array = Split(aryFilters(intPos), ",")

                ' Expected length = 4
                If aryTemp.Length = 4 Then

                    strPos = aryTemp(0)
                    strName = aryTemp(1)

                    If IsNumeric(aryTemp(2)) Then

                        ' Codes 1 to 4 map to =, <>, > and <. Any other number, or a non-numeric
                        ' code, leaves the operator empty, so the filter is dropped.
                        Select Case CInt(aryTemp(2))

                            Case 1
                                strOperator = " = "
                            Case 2
                                strOperator = " <> "
                            Case 3
                                strOperator = " > "
                            Case 4
                                strOperator = " < "

                        End Select

                    Else

                        strOperator = ""

                    End If

                    strValue = aryTemp(3)

                End If

                ' Add to where clause (a field a report type offers)
                If strName <> "" And strOperator <> "" And colOffered.Contains(strName) Then

                    ' Add WHERE
                    If strSQLWhere = "" Then
                        strSQLWhere = " WHERE "
                    Else
                        strSQLWhere = strSQLWhere & " AND "
                    End If

                    ' Text values become parameters named after the entry's position, so two text
                    ' filters never share a name; numeric values are written into the SQL as they
                    ' are.
                    If Not IsNumeric(strValue) Then
                        cmdReport.Parameters.AddWithValue("@Filter" & intPos.ToString, strValue)
                        strValue = "@Filter" & intPos.ToString
                    End If
                    strSQLWhere = strSQLWhere & strName & strOperator & strValue

                End If

            Next

        End If

        ' An empty strSQL means no field was admitted, so nothing runs and the grids keep their
        ' previous state.
        If strSQL <> "" Then

            ' Add Where Clause ?
            If strSQLWhere <> "" Then
                ' The filter clause is added after FROM and before the date filter, which then
                ' joins it with AND.
                strSQL = strSQL & strSQLWhere
            End If

            ' Date filter
            If strDateField <> "0" And colOffered.Contains(strDateField) Then

                If strSQLWhere <> "" Then

                    ' The value 0 means no date filter; any other value must be a date field
                    ' offered by a template.
                    strSQL = strSQL & " AND (" & strBaseTable & "." & strDateField & " BETWEEN @StartDate AND @EndDate)"

                Else

                    strSQL = strSQL & " WHERE (" & strBaseTable & "." & strDateField & " BETWEEN @StartDate AND @EndDate)"

                End If

                ' The start gets midnight and the end gets 23:59:59, so BETWEEN covers the whole
                ' end day.
                cmdReport.Parameters.AddWithValue("@StartDate", strStartDate & " 0:00:00")
                cmdReport.Parameters.AddWithValue("@EndDate", " " & strEndDate & " 23:59:59")

            End If

            ' Add sort order
            If strOrderBy <> "" Then strSQL = strSQL & strOrderBy

            ' ******************************************************************
            ' Run the query
            ' ******************************************************************
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim objDataSet As New DataSet

            Try

                ' Any database error, such as a bad column or a text value in a numeric
                ' comparison, is caught below and shown instead of the grid.
                cmdReport.CommandText = strSQL
                objDataSet = db.ExecuteDataSet(cmdReport)
                ' The table is kept in view state so the export and print path in Page_Load can
                ' rebuild the output from it.
                Me.ViewState("ReportTable") = objDataSet.Tables(0)
                gvReportResults.DataSource = objDataSet.Tables(0).DefaultView
                gvReportResults.DataBind()

                gvReportResults.Visible = True
                lblReportError.Visible = False
                lblReportError.CssClass = "style1"
                lblReportError.Text = ""

                ' An empty result still shows the grid, with a message beside it.
                If objDataSet.Tables(0).Rows.Count = 0 Then
                    lblReportError.Visible = True
                    lblReportError.Text = "No records to display"
                End If

            Catch ex As Exception
                ' The error text includes the generated SQL, and the grid is hidden so no stale
                ' rows are shown.
                lblReportError.Text = "Error: " & ex.Source & " - " & ex.Message & "<br />SQL Query: " & strSQL
                lblReportError.CssClass = "comp1"
                gvReportResults.Visible = False
                lblReportError.Visible = True
            End Try

            objDataSet.Dispose()
            objDataSet = Nothing

            db = Nothing

        End If

        Return True

    End Function
	
	''' <summary>
    ''' Process the GridviewRowDataBound event.
    ''' </summary>
    Protected Sub gvReportResults_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvReportResults.RowDataBound

        Dim i As Integer = 0

        ' The header cells get the same class and style as the exported grid's header.
        If e.Row.RowType = DataControlRowType.Header Then

            For i = 0 To e.Row.Cells.Count - 1

                e.Row.Cells(i).Attributes("class") = "datagridHeader"
                e.Row.Cells(i).Attributes("style") = "height: 19px; border-top: 1px solid #fff; white-space: nowrap;"
            Next


        ElseIf e.Row.RowType = DataControlRowType.DataRow Then

            e.Row.Attributes("onclick") = "CmdRecordClick(this);"

            Dim strLink As String = String.Empty
            Dim strTarget As String = String.Empty

            ' Change link value
            For i = 0 To e.Row.Cells.Count - 1

                ' The cell index is used as the field position. Unset array entries are Nothing,
                ' which VB compares as equal to "", so those cells get no link.
                If aryReportFieldLink(0, i) <> "" Then
                    strLink = aryReportFieldLink(0, i)
                Else
                    strLink = ""
                End If

                If aryReportFieldLink(1, i) <> "" Then
                    strTarget = aryReportFieldLink(1, i)
                Else
                    ' Without a stored target, links open in a new window.
                    strTarget = "_blank"
                End If

                'Change the [FIELDNAME] to the cell content
                If strLink <> "" Then
                    ' [FIELDNAME] is matched without regard to case and replaced by the cell's
                    ' displayed text, so a link path such as view.aspx?id=[FIELDNAME] becomes
                    ' view.aspx?id=42 for a cell showing 42.
                    strLink = Replace(strLink, "[FIELDNAME]", e.Row.Cells(i).Text, 1, -1, vbTextCompare)
                    e.Row.Cells(i).Text = "<a href=""" & strLink & """ target=""" & strTarget & """>" & e.Row.Cells(i).Text & "</a>"
                End If

            Next i

        End If

    End Sub
	
	''' <summary>
    ''' Get sort direction
    ''' </summary>
    Public Property GridViewSortDirection() As SortDirection
        Get
            ' The direction is kept in view state and starts as ascending the first time it is
            ' read.
            If Me.ViewState("sortDirection") Is Nothing Then
                Me.ViewState("sortDirection") = SortDirection.Ascending
            End If
            Return Me.ViewState("sortDirection")
        End Get
        Set(ByVal value As SortDirection)
            Me.ViewState("sortDirection") = value
        End Set
    End Property
	
	''' <summary>
    ''' Process Gridview sorting event
    ''' </summary>
    Protected Sub gvReportResults_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles gvReportResults.Sorting
        Dim mySortExpression As String = e.SortExpression

        ' The stored direction decides the next one: ascending switches to descending and passes
        ' "1", and descending switches back to ascending and passes "0".
        If Me.GridViewSortDirection = SortDirection.Ascending Then
            Me.GridViewSortDirection = SortDirection.Descending
            SortGridView(mySortExpression, CStr(1))
        Else
            Me.GridViewSortDirection = SortDirection.Ascending
            SortGridView(mySortExpression, CStr(0))
        End If
    End Sub
	
	''' <summary>
	''' Sort gridview based on user's selection.
	''' </summary>
    Private Sub SortGridView(ByVal sortExpression As String, ByVal direction As String)

    End Sub
	
	''' <summary>
    ''' Set dates based on current month, current day or whatever dates assigned.
    ''' </summary>
    Public Function Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer) As Boolean

        Dim intRowPos As Integer = 0
        Dim strDisplay As String = String.Empty
        Dim intDaysInMonth As Integer = 0
        Dim aryMonth As Integer() = New Integer(12) {}

        Dim strDay As String = String.Empty
        Dim strMonth As String = String.Empty
        Dim strYear As String = String.Empty

        ' Day and month are padded to two digits so they match the list values, for example 5
        ' becomes 05.
        strDay = intTheDay.ToString("00")
        strMonth = intTheMonth.ToString("00")
        strYear = intTheYear.ToString()

        ' Index 0 is unused, so a month number indexes the array directly; February is worked out
        ' separately below.
        aryMonth(1) = 31
        aryMonth(2) = 28
        aryMonth(3) = 31
        aryMonth(4) = 30
        aryMonth(5) = 31
        aryMonth(6) = 30
        aryMonth(7) = 31
        aryMonth(8) = 31
        aryMonth(9) = 30
        aryMonth(10) = 31
        aryMonth(11) = 30
        aryMonth(12) = 31

        Select Case intMode

            Case 1 'Start Date

                ' Clean-up
                field2.Items.Clear()
                field3.Items.Clear()
                field4.Items.Clear()

                ' Populate Days
                If intTheMonth <> 2 Then
                    intDaysInMonth = aryMonth(intTheMonth)
                Else
                    ' A year divisible by 4 gives February 29 days: 2000 / 4 = 500 gives 29, and
                    ' 2001 / 4 = 500.25 gives 28.
                    IF (intTheYear / 4) = [Int](intTheYear / 4) Then
                        intDaysInMonth = 29
                    Else
                        intDaysInMonth = 28
                    End If
                End If

                ' The day list holds only the days of the given month, so any day passed in that
                ' month can be selected.
                For intRowPos = 1 To intDaysInMonth
                    strDisplay = intRowPos.ToString("00")
                    field2.Items.Add(New ListItem(strDisplay, strDisplay))
                Next
                field2.DataBind()

                ' Select the Day
                intRowPos = field2.Items.IndexOf(field2.Items.FindByValue(strDay))

                ' FindByValue returns Nothing for a missing value, and IndexOf then returns -1, so
                ' an unknown value leaves the list's default selection.
                If intRowPos <> -1 Then
                    field2.SelectedIndex = intRowPos
                End If

                ' Populate Months
                For intRowPos = 1 To 12
                    strDisplay = intRowPos.ToString("00")
                    field3.Items.Add(New ListItem(strDisplay, strDisplay))
                Next
                field3.DataBind()

                ' Select the Month
                intRowPos = field3.Items.IndexOf(field3.Items.FindByValue(strMonth))

                If intRowPos <> -1 Then
                    field3.SelectedIndex = intRowPos
                End If

                ' Populate Years
                For intRowPos = 2000 To Math.Max(2020, Year(Now()) + 1)
                    ' Years run from 2000 to next year, and at least to 2020; a date outside that
                    ' range is left unselected.
                    strDisplay = intRowPos.ToString()
                    field4.Items.Add(New ListItem(strDisplay, strDisplay))
                Next
                field4.DataBind()

                ' Select the Year
                intRowPos = field4.Items.IndexOf(field4.Items.FindByValue(strYear))

                If intRowPos <> -1 Then
                    field4.SelectedIndex = intRowPos
                End If


            Case 2 'End Date

                field5.Items.Clear()
                field6.Items.Clear()
                field7.Items.Clear()

                ' Populate Days
                If intTheMonth <> 2 Then
                    ' The end-date lists are filled by the same steps as the start lists, with
                    ' field5, field6 and field7.
                    intDaysInMonth = aryMonth(intTheMonth)
                Else
                    If (intTheYear / 4) = [Int](intTheYear / 4) Then
                        intDaysInMonth = 29
                    Else
                        intDaysInMonth = 28
                    End If
                End If

                For intRowPos = 1 To intDaysInMonth
                    strDisplay = intRowPos.ToString("00")
                    field5.Items.Add(New ListItem(strDisplay, strDisplay))
                Next
                field5.DataBind()

                ' Select the Day
                intRowPos = field5.Items.IndexOf(field5.Items.FindByValue(strDay))

                If intRowPos <> -1 Then field5.SelectedIndex = intRowPos

                ' Populate Months
                For intRowPos = 1 To 12
                    strDisplay = intRowPos.ToString("00")
                    field6.Items.Add(New ListItem(strDisplay, strDisplay))
                Next
                field6.DataBind()

                ' Select the Month
                intRowPos = field6.Items.IndexOf(field6.Items.FindByValue(strMonth))
                If intRowPos <> -1 Then field6.SelectedIndex = intRowPos

                ' Populate Years
                For intRowPos = 2000 To Math.Max(2020, Year(Now()) + 1)
                    strDisplay = intRowPos.ToString()
                    field7.Items.Add(New ListItem(strDisplay, strDisplay))
                Next
                field7.DataBind()

                ' Select the Year
                intRowPos = field7.Items.IndexOf(field7.Items.FindByValue(strYear))

                If intRowPos <> -1 Then
                    field7.SelectedIndex = intRowPos
                End If

        End Select

        ' The result is always True; callers do not use it.
        Return True

    End Function
	
	''' <summary>
	''' Remove tags data not necessary to display on the screen
	''' </summary>
    Public Function RemoveUnwantedTags(ByVal strSourceData As String) As String

        Dim strOutput As String = String.Empty

        ' Only these exact tags, without attributes, are removed, and they are matched without
        ' regard to case.
        strOutput = Replace(strSourceData, "<html>", "", 1, -1, vbTextCompare)
        strOutput = Replace(strOutput, "</html>", "", 1, -1, vbTextCompare)
        strOutput = Replace(strOutput, "<body>", "", 1, -1, vbTextCompare)
        strOutput = Replace(strOutput, "</body>", "", 1, -1, vbTextCompare)

        Return strOutput

    End Function

    ' ******************************************************************
    ' convert a date like THISYEAR -1 to 2008/01/08
    ' Pass position 0 for Start Date and 1 for End Date
    ' ******************************************************************
    Public Function GetKeyDate(ByVal inputDate As String, ByVal position As Integer) As String
        Dim tempDate As DateTime
        ' Keywords are uppercased and shorthand forms rewritten first, so LASTMONTH arrives here
        ' as THISMONTH -1.
        Dim inputString As String = ConvertSpecialCases(inputDate)
        Dim strPeriod As String = String.Empty
        Dim intPeriodsBack As Integer
        Dim strInputParts(2) As String
        Dim strKeyDate As String = String.Empty

        ' The text after the sign must convert with CInt or the call throws. THISMONTH -1 gives
        ' period THISMONTH and 1 period back.
        If inputString.Contains("-") Then
            strInputParts = inputString.Split("-")
            strPeriod = strInputParts(0).Trim
            intPeriodsBack = CInt(strInputParts(1).Trim)
        ElseIf inputString.Contains("+") Then
            strInputParts = inputString.Split("+")
            strPeriod = strInputParts(0).Trim
            ' A plus sign moves forward: THISYEAR +2 gives -2 periods back, which the AddYears
            ' call below turns into two years ahead.
            intPeriodsBack = -CInt(strInputParts(1).Trim)
        Else
            strPeriod = inputString
            intPeriodsBack = 0
        End If

        Select Case strPeriod.ToUpper()

            Case "THISYEAR"
                ' Start is 1 January and end is 31 December of the shifted year, since December
                ' always has 31 days.
                tempDate = DateAndTime.Now.AddYears(-intPeriodsBack)

                If position = 0 Then
                    strKeyDate = tempDate.Year.ToString & strDelimiter & "01" & strDelimiter & "01"
                Else
                    strKeyDate = tempDate.Year.ToString & strDelimiter & "12" & strDelimiter & System.DateTime.DaysInMonth(tempDate.Year, 12).ToString
                End If

            Case "THISMONTH"
                ' Run in March with THISMONTH -1, this gives the first of February as the start
                ' and the 28th or 29th as the end, from DaysInMonth.
                tempDate = DateAndTime.Now.AddMonths(-intPeriodsBack)

                If position = 0 Then
                    strKeyDate = tempDate.Year.ToString & strDelimiter & Format(tempDate.Month, "0#") & strDelimiter & "01"
                Else
                    strKeyDate = tempDate.Year.ToString & strDelimiter & Format(tempDate.Month, "0#") & strDelimiter & System.DateTime.DaysInMonth(tempDate.Year, tempDate.Month).ToString
                End If

            Case "THISWEEK"
                ' Moves back whole weeks, then takes the Monday (start) or Sunday (end) of that
                ' week.
                tempDate = DateAndTime.Now.AddDays(-7 * intPeriodsBack)

                If position = 0 Then
                    tempDate = Me.FirstDayOfTheWeek(tempDate)

                Else
                    tempDate = Me.LastDayOfTheWeek(tempDate)

                End If
                ' Month and day are padded to two digits, and the parts are joined with
                ' strDelimiter in year, month, day order.
                strKeyDate = tempDate.Year.ToString & strDelimiter & Format(tempDate.Month, "0#") & strDelimiter & Format(tempDate.Day, "0#")

            Case "THISDAY"
                ' THISDAY -1 is yesterday; start and end are the same day.
                tempDate = DateAndTime.Now.AddDays(-intPeriodsBack)
                strKeyDate = tempDate.Year.ToString & strDelimiter & Format(tempDate.Month, "0#") & strDelimiter & Format(tempDate.Day, "0#")


            Case "THISFISCALYEAR"

                ' The fiscal start and end come from global settings; when either is not a date,
                ' the result is an empty string.
                Dim strFiscalStart As String = oGlobalSettings.FiscalStart
                Dim strFiscalEnd As String = oGlobalSettings.FiscalEnd

                If IsDate(strFiscalStart) And IsDate(strFiscalEnd) Then

                    ' The pattern removes the digits and the letters it matches, and the first
                    ' remaining character is taken as the separator. The values must be in year,
                    ' month, day order, because parts 1 and 2 are read as month and day.
                    Dim myRegularExp As New Regex("[0-9]|[a-z]|[A-Z]$")
                    Dim strSeparator As String = Mid(myRegularExp.Replace(strFiscalStart, ""), 1, 1)
                    Dim strParts() As String = Split(strFiscalStart, strSeparator)
                    Dim startMonth As Integer = CInt(strParts(1))
                    Dim startDay As Integer = CInt(strParts(2))
                    strSeparator = Mid(myRegularExp.Replace(strFiscalEnd, ""), 1, 1)
                    strParts = Split(strFiscalEnd, strSeparator)
                    Dim endMonth As Integer = CInt(strParts(1))
                    Dim endDay As Integer = CInt(strParts(2))
                    ' With a fiscal year from month 7 day 1 to month 6 day 30, running in month 9
                    ' gives a start of 7/1 this year and an end of 6/30 next year, because the end
                    ' month comes before the start month.
                    If DateAndTime.Now.Month >= startMonth Then
                        If position = 0 Then
                            tempDate = CDate(DateAndTime.Now.Year.ToString & strDelimiter & startMonth.ToString & strDelimiter & startDay.ToString)
                        Else
                            tempDate = CDate(DateAndTime.Now.AddYears(If(endMonth < startMonth Or (endMonth = startMonth And endDay < startDay), 1, 0)).Year.ToString & strDelimiter & endMonth.ToString & strDelimiter & endDay.ToString)
                        End If
                    Else
                        If DateAndTime.Now.Month = startMonth And DateAndTime.Now.Day <= endDay Then
                            If position = 0 Then
                                tempDate = CDate(DateAndTime.Now.AddYears(-1).Year.ToString & strDelimiter & startMonth.ToString & strDelimiter & startDay.ToString)
                            Else
                                tempDate = CDate(DateAndTime.Now.Year.ToString & strDelimiter & endMonth.ToString & strDelimiter & endDay.ToString)
                            End If
                        Else
                            ' Running before the start month, for example in month 3, the fiscal
                            ' year began last year: start 7/1 last year, end 6/30 this year.
                            If DateAndTime.Now.Month < startMonth Then
                                If position = 0 Then
                                    tempDate = CDate(DateAndTime.Now.AddYears(-1).Year.ToString & strDelimiter & startMonth.ToString & strDelimiter & startDay.ToString)
                                Else
                                    tempDate = CDate(DateAndTime.Now.Year.ToString & strDelimiter & endMonth.ToString & strDelimiter & endDay.ToString)
                                End If
                            End If
                        End If
                    End If

                    ' Earlier fiscal years are reached by shifting the computed date whole years,
                    ' so LASTFISCALYEAR moves the start or end back one year.
                    tempDate = tempDate.AddYears(-intPeriodsBack)
                    strKeyDate = tempDate.Year.ToString & strDelimiter & Format(tempDate.Month, "0#") & strDelimiter & Format(tempDate.Day, "0#")
                Else
                    strKeyDate = ""
                End If

            Case Else
                ' Unknown text is returned unchanged, in its original case, and the caller's CDate
                ' must then accept it.
                strKeyDate = inputDate

        End Select


        Return strKeyDate
    End Function
	
	''' <summary>
    ''' Convert special cases to a usable string.
    ''' </summary>
    Private Function ConvertSpecialCases(ByVal input As String) As String
        Dim retString As String = input.ToUpper()
        ' Only these exact whole words are rewritten. Anything else, already uppercased, is passed
        ' back to GetKeyDate for its own parsing.
        Select Case retString

            Case "LASTYEAR"
                retString = "THISYEAR -1"
            Case "LASTMONTH"
                retString = "THISMONTH -1"
            Case "LASTWEEK"
                retString = "THISWEEK -1"
            Case "YESTERDAY"
                retString = "THISDAY -1"
            Case "TODAY"
                retString = "THISDAY"
            Case "LASTFISCALYEAR"
                retString = "THISFISCALYEAR -1"
        End Select
        Return retString
    End Function
	
	''' <summary>
    ''' Get the first date of the week.
    ''' </summary>
    Private Function FirstDayOfTheWeek(ByVal day As DateTime) As DateTime

        ' Weeks run Monday to Sunday: a Wednesday gives the Monday two days earlier.
        Select Case day.DayOfWeek

            Case DayOfWeek.Monday
                FirstDayOfTheWeek = day          'if Monday then first day of week and last of previous week are the same

            Case DayOfWeek.Tuesday                'first of week is last day minus 1 day (Monday)
                FirstDayOfTheWeek = day.AddDays(-1)

            Case DayOfWeek.Wednesday              'first of week is last day minus 2 days (Monday)
                FirstDayOfTheWeek = day.AddDays(-2)

            Case DayOfWeek.Thursday               'first of week is last day minus 3 days (Monday)
                FirstDayOfTheWeek = day.AddDays(-3)

            Case DayOfWeek.Friday                 'first of week is last day minus 4 days (Monday)
                FirstDayOfTheWeek = day.AddDays(-4)

            Case DayOfWeek.Saturday               'first of week is last day minus 5 days (Monday)
                FirstDayOfTheWeek = day.AddDays(-5)

            Case DayOfWeek.Sunday                 'first of the week is last day minus 6 days (Monday)
                FirstDayOfTheWeek = day.AddDays(-6)

        End Select

    End Function
	
	''' <summary>
    ''' Get the last day of the week.
    ''' </summary>
    Private Function LastDayOfTheWeek(ByVal day As DateTime) As DateTime

        ' The matching Sunday: a Wednesday gives the Sunday four days later, so THISWEEK spans
        ' Monday to Sunday.
        Select Case day.DayOfWeek

            Case DayOfWeek.Monday                 'if Monday then last day of week is first day plus 6 days
                LastDayOfTheWeek = day.AddDays(6)

            Case DayOfWeek.Tuesday                'last day of week is first day plus 5 days (Sunday)
                LastDayOfTheWeek = day.AddDays(5)

            Case DayOfWeek.Wednesday              'last day of week is first day plus 4 days (Sunday)
                LastDayOfTheWeek = day.AddDays(4)

            Case DayOfWeek.Thursday               'last day of week is first day plus 3 days (Sunday)
                LastDayOfTheWeek = day.AddDays(3)

            Case DayOfWeek.Friday                 'last day of the week is first day plus 2 (Sunday)
                LastDayOfTheWeek = day.AddDays(2)

            Case DayOfWeek.Saturday               'last day of the week is first day plus 1 (Sunday)
                LastDayOfTheWeek = day.AddDays(1)

            Case DayOfWeek.Sunday
                LastDayOfTheWeek = day      'if Sunday then last day of week and first day of next week are the same

        End Select

    End Function

End Class
