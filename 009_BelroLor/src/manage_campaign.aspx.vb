' Serves an administrator-only page that lists saved campaigns, runs ad hoc reports and saves a
' report's settings as a campaign. Each request first passes the security check. Then it either
' seeds the date pickers (first load) or reads the report definition the client left in hidden
' fields (postback). On postback a hidden save flag chooses between SaveReport, which writes the
' settings as XML into tbl_ixvadorCampaigns, and RunReport, which turns the field and filter
' strings into a SELECT whose filter values and date range are passed as parameters and binds the
' rows to the results grid. The campaign listing and the menu are rebuilt on every request after
' that, and hidden fields carry the campaign ID and active tab between postbacks.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Security
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class manage_campaign
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New GlobalSettings()
    Private oSecurityCheck As New SecurityCheck()
    ''' <summary>
    ''' Initialized from oGlobalSettings, which works because field initializers run in declaration
    ''' order; moving this above oGlobalSettings would make it read from Nothing.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString()

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The check needs the connection string before RunCheck; a failed check or a
        ' non-administrator is sent to the denied page two folders up.
        oSecurityCheck.ConnectionString = strConnect
        If Not oSecurityCheck.RunCheck() Then
            Response.Redirect("../../denied.aspx")
        ElseIf Not oSecurityCheck.IsAdministrator() Then
            Response.Redirect("../../denied.aspx")
        End If

        Dim intTemplateID As Integer = 0
        Dim strBaseTable As String = String.Empty
        Dim strReportCategory As String = String.Empty
        Dim strReportChart As String = String.Empty
        Dim strReportFields As String = String.Empty
        Dim strAppliedFilters As String = String.Empty
        Dim strDateField As String = String.Empty
        Dim strStartDate As String = String.Empty
        Dim strEndDate As String = String.Empty
        Dim intShowTop As Integer = 0
        Dim intYear As Integer = 0
        Dim intMonth As Integer = 0
        Dim intDay As Integer = 0
        ' On first load the start pickers default to the same day one month back and the end
        ' pickers to today, e.g. on the 15th of a month the range starts on the 15th of the
        ' previous month. DateAdd clamps month ends, so on 31 March the start is 28 or 29
        ' February, which Set_Date then finds in its day list.
        If Not Page.IsPostBack Then
            'build default date values (last month)
            intYear = Year(DateAdd(DateInterval.Month, -1, Now))
            intMonth = Month(DateAdd(DateInterval.Month, -1, Now))
            intDay = Day(DateAdd(DateInterval.Month, -1, Now))
            Set_Date(1, intDay, intMonth, intYear)

            intYear = Year(Now)
            intMonth = Month(Now)
            intDay = Day(Now)
            Set_Date(2, intDay, intMonth, intYear)

            'load campaign if exists
            If IsNumeric(Request.QueryString("campaignid")) Then
                hdnCampaignID.Value = Request.QueryString("campaignid")
            End If
        Else
            'retrieve values
            intTemplateID = CInt(hdnReportTemplateID.Value)
            strBaseTable = hdnBaseTable.Value
            strReportCategory = hdnReportCategory.Value
            strReportChart = hdnReportChart.Value
            strReportFields = hdnReportFields.Value
            strAppliedFilters = hdnAppliedFilters.Value
            strDateField = hdnDateField.Value
            strStartDate = startDate.Value
            strEndDate = endDate.Value
            ' A non-numeric or empty show-top choice leaves intShowTop at 0, which RunReport reads
            ' as no TOP limit.
            If IsNumeric(lstShow.Value) Then
                intShowTop = CInt(lstShow.Value)
            End If

            ' hdnSave "1" marks a save request; resetting it to "-1" keeps the next postback from
            ' saving again, and hdnTabID tells the client which tab to show (1 after a save, 2
            ' after a report run).
            If hdnSave.Value = "1" Then
                SaveReport(intTemplateID, strReportCategory, strReportChart, strAppliedFilters, strReportFields, intShowTop, strDateField, strStartDate, strEndDate)
                hdnTabID.Value = "1"
                hdnSave.Value = "-1"
            Else
                RunReport(strBaseTable, strAppliedFilters, strReportFields, intShowTop, strDateField, strStartDate, strEndDate)
                hdnTabID.Value = "2"
            End If
        End If

        ' Runs after SaveReport so a campaign inserted or renamed on this postback already appears
        ' in the listing.
        Show_Campaign_Listing()

        'build menu
        Call BuildMenu()

        ' Data bind
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the menu user control, hands it the menu XML and places it in plc1; it is rebuilt on
    ''' every request because dynamically added controls are not kept across postbacks.
    ''' </summary>
    Sub BuildMenu()
        Dim ctlMenu As UserControl
        ctlMenu = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        ctlMenu.ID = "VRBM1"

        Dim strPath As String = Request.PhysicalPath
        Dim xmlDoc As New XmlDocument
        ' The menu file path is the page's physical folder (everything up to the last backslash of
        ' Request.PhysicalPath) plus modules\ixvadorReportBuilder\menu.xml, e.g.
        ' C:\site\admin\manage_campaign.aspx gives
        ' C:\site\admin\modules\ixvadorReportBuilder\menu.xml.
        xmlDoc.Load(Left(strPath, InStrRev(strPath, "\")) & "modules\ixvadorReportBuilder\menu.xml")
        Dim myNodeList As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")
        ' The control receives the XML as text through its xmlDoc property; a loaded control of
        ' any other type would make CType raise.
        CType(ctlMenu, AlreRen.versaMenuDN2.versaMenuControl).xmlDoc = xmlDoc.OuterXml
        ctlMenu.Visible = True

        plc1.Controls.Add(ctlMenu)
    End Sub

    ''' <summary>
    ''' Queries every campaign together with its creator's name, sorted by campaign name, and binds
    ''' them to gvCampaignListing; the row count goes to lblNumRecords.
    ''' </summary>
    Sub Show_Campaign_Listing()
        Dim strSQL As String = String.Empty

        'get database instance
        Dim db As New SqlDatabase(strConnect)

        strSQL = "SELECT CampaignID, CampaignTypeID, CampaignName, "
        ' The correlated subquery formats the creator as "LastName, FirstName"; a creator missing
        ' from tbl_Users yields NULL for CreatedByName rather than dropping the campaign row.
        strSQL = strSQL & "(SELECT LastName + ', ' + FirstName FROM tbl_Users WHERE tbl_Users.UserID = tbl_ixvadorCampaigns.CreatedBy) As CreatedByName, "
        strSQL = strSQL & "LastUpdated "
        strSQL = strSQL & "FROM tbl_ixvadorCampaigns "
        strSQL = strSQL & "ORDER BY CampaignName "

        Dim dsTemplateCategories As New DataSet
        dsTemplateCategories = db.ExecuteDataSet(CommandType.Text, strSQL)
        gvCampaignListing.DataSource = dsTemplateCategories.Tables(0).DefaultView
        gvCampaignListing.DataBind()

        Dim intCount As Integer = 0
        intCount = dsTemplateCategories.Tables(0).Rows.Count
        ' lblSysMsg is only hidden here and never shown, so its markup visibility decides what
        ' appears when there are no campaigns.
        If intCount > 0 Then
            'templates present
            lblSysMsg.Visible = False
        End If

        lblNumRecords.Text = intCount
    End Sub

    ''' <summary>
    ''' Wires each data row to client-side handlers: a click passes the row's CampaignID to
    ''' CmdRowSelected, and a double-click calls CmdEditRecord. Header and footer rows are skipped
    ''' because they carry no DataItem.
    ''' </summary>
    Protected Sub gvCampaignListing_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvCampaignListing.RowDataBound
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            Dim intCampaignID As Integer = 0
            intCampaignID = CInt(CType(e.Row.DataItem, System.Data.DataRowView)("CampaignID"))
            e.Row.Attributes("onclick") = "CmdRecordClick(this); CmdRowSelected(" + intCampaignID.ToString + ");"
            e.Row.Attributes("ondblclick") = "CmdEditRecord();"
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless hdnCampaignID is numeric. A value above 0 updates that campaign;
    ''' anything else inserts a new one and stores the new identity back in hdnCampaignID so later
    ''' saves update it. Template, chart, top count, table flag, date filter, filters and fields are
    ''' packed into one CampaignData XML string.
    ''' </summary>
    Private Sub SaveReport(TemplateID As Integer, strReportCategory As String, strReportChart As String, strAppliedFilters As String, strReportFields As String, intTop As Integer, strDateField As String, strStartDate As String, strEndDate As String)
        Dim strName As String = hdnCampaignName.Value
        Dim strCampaignData As String = String.Empty
        Dim strSQL As String = String.Empty
        If IsNumeric(hdnCampaignID.Value) Then
            ' Text values go through SecurityElement.Escape so characters such as < and & in the
            ' filter and field strings stay element text; cboxShowTable.Checked is written as True
            ' or False.
            strCampaignData = "<CampaignData><TemplateID>" & TemplateID.ToString & "</TemplateID>" &
                    "<ReportCategory>" & SecurityElement.Escape(strReportCategory) & "</ReportCategory>" &
                    "<ReportChart>" & SecurityElement.Escape(strReportChart) & "</ReportChart>" &
                    "<ShowTop>" & intTop.ToString & "</ShowTop>" &
                    "<ShowTable>" & cboxShowTable.Checked & "</ShowTable>" &
                    "<DateFilter><DateField>" & SecurityElement.Escape(strDateField) & "</DateField><StartDate>" & SecurityElement.Escape(strStartDate) & "</StartDate><EndDate>" & SecurityElement.Escape(strEndDate) & "</EndDate></DateFilter>" &
                    "<Filters>" & SecurityElement.Escape(strAppliedFilters) & "</Filters>" &
                    "<Fields>" & SecurityElement.Escape(strReportFields) & "</Fields>" &
                    "</CampaignData>"

            'get database instance
            Dim db As New SqlDatabase(strConnect)

            If CInt(hdnCampaignID.Value) > 0 Then
                ' Name and XML are passed as parameters; CampaignTypeID is fixed at 1 and
                ' Description at an empty Unicode string on both update and insert.
                strSQL = "UPDATE tbl_ixvadorCampaigns SET CampaignName = @CampaignName, CampaignTypeID = 1, Description = N'', CampaignData = @CampaignData, LastUpdatedBy = " &
                        oSecurityCheck.UserID & ", LastUpdated = GETDATE() WHERE CampaignID = " & hdnCampaignID.Value
                Dim cmdUpdate As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmdUpdate, "@CampaignName", DbType.String, strName)
                db.AddInParameter(cmdUpdate, "@CampaignData", DbType.String, strCampaignData)
                db.ExecuteNonQuery(cmdUpdate)
            Else
                Dim strInsertFields As String = String.Empty
                Dim strInsertValues As String = String.Empty
                strInsertFields = "(CampaignName, CampaignTypeID, Description, CampaignData, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated)"
                strInsertValues = "(@CampaignName, 1, N'', @CampaignData, " & oSecurityCheck.UserID & ", " & oSecurityCheck.UserID & ", GETDATE(), GETDATE())"
                ' The batch returns the new key in a column named Identity, which the reader below
                ' reads from the first row.
                strSQL = "INSERT INTO tbl_ixvadorCampaigns " & strInsertFields & " VALUES " & strInsertValues & "; " & "SELECT @@IDENTITY As 'Identity' FROM tbl_ixvadorCampaigns"

                Dim cmdInsert As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmdInsert, "@CampaignName", DbType.String, strName)
                db.AddInParameter(cmdInsert, "@CampaignData", DbType.String, strCampaignData)
                Dim dr As SqlDataReader = db.ExecuteReader(cmdInsert)
                ' If no row or a NULL comes back, hdnCampaignID keeps its previous value.
                If dr.Read Then
                    If Not IsDBNull(dr("Identity")) Then
                        hdnCampaignID.Value = CStr(dr("Identity"))
                    End If
                End If
                dr.Close()
                dr = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds and runs the report query from the encoded field and filter strings and binds the
    ''' result to gvReportResults. Nothing runs when strReportFields is empty, and the function
    ''' returns True whenever it completes. Query errors are caught and reported in lblReportError
    ''' in place of the grid.
    ''' </summary>
    Private Function RunReport(strBaseTable As String, strAppliedFilters As String, strReportFields As String, intTop As Integer, strDateField As String, strStartDate As String, strEndDate As String) As Boolean
        Dim intCnt As Integer = 0, strOptions As String = String.Empty, strSQL As String = String.Empty
        Dim row() As String
        Dim strField As String = String.Empty, strFieldAlias As String = String.Empty, strFieldCast As String = String.Empty, strWhere As String = String.Empty, strOrder As String = String.Empty, strLimit As String = String.Empty
        Dim strFilterField As String = String.Empty, strFilterOperator As String = String.Empty, strFilterOperatorValue As String = String.Empty, strFilterValue As String = String.Empty
        Dim lstFilterValues As New List(Of String)

        'retrieve selected fields (the table and its fields as [table].[field] names, ] doubled)
        strBaseTable = "[" & strBaseTable.Replace("]", "]]").Replace(".", "].[") & "]"
        If strReportFields <> "" Then
            ' Fields are separated by ";" and each entry needs exactly four comma-separated parts:
            ' the second is the table.field column and the third the alias. Other entries are
            ' skipped. E.g. "a,tbl_Sales.Amount,Total,1;b,tbl_Sales.Region,Region,0" with intTop
            ' 10 gives SELECT TOP 10 [tbl_Sales].[Amount] AS [Total], [tbl_Sales].[Region] AS
            ' [Region].
            row = Split(strReportFields, ";")

            If intTop > 0 Then
                strOptions = "SELECT TOP " & intTop.ToString
            Else
                strOptions = "SELECT"
            End If

            For intCnt = 0 To row.Length - 1
                Dim strFDetail() As String = Split(row(intCnt), ",")
                If strFDetail.Length = 4 Then
                    Dim strFName As String = strFDetail(0)
                    strField = "[" & strFDetail(1).Replace("]", "]]").Replace(".", "].[") & "]"
                    strFieldAlias = strFDetail(2).Replace("]", "]]")
                    If IsNumeric(strFDetail(3)) Then
                        Dim intFCast As Integer = CInt(strFDetail(3))
                    End If

                    If intCnt = 0 Then
                        strOptions = strOptions & " " & strField & " AS [" & strFieldAlias & "]"
                    Else
                        strOptions = strOptions & ", " & strField & " AS [" & strFieldAlias & "]"
                    End If

                    ' The first field becomes the sort column, so results come back ordered by it
                    ' ascending.
                    If intCnt = 0 Then
                        strOrder = " ORDER BY " & strField
                    End If
                End If
                strFDetail = Nothing
            Next
            row = Nothing

            strSQL = strOptions & " FROM " & strBaseTable
        End If

        'retrieve existing filters
        If strAppliedFilters <> "" Then
            ' Filters are separated by ":" and each has four comma-separated parts: the second is
            ' the column, the third the operator code (1 =, 2 <>, 3 >, 4 <) and the fourth the
            ' value. A filter with a different number of parts, any other code or a non-numeric
            ' code is dropped.
            Dim rowF() As String = Split(strAppliedFilters, ":")

            For intCnt = 0 To rowF.Length - 1
                strFilterField = ""
                strFilterOperator = ""
                strFilterValue = ""

                Dim strFIdx() As String = Split(rowF(intCnt), ",")
                If strFIdx.Length = 4 Then
                    Dim strFIdx1 As String = strFIdx(0)
                    strFilterField = strFIdx(1)
                    If IsNumeric(strFIdx(2)) Then
                        Select Case CInt(strFIdx(2))
                            Case 1
                                strFilterOperator = " = "
                            Case 2
                                strFilterOperator = " <> "
                            Case 3
                                strFilterOperator = " > "
                            Case 4
                                strFilterOperator = " < "
                            Case Else
                        End Select
                    Else
                        strFilterOperator = ""
                    End If
                    strFilterValue = strFIdx(3)
                    ' A value wrapped in single quotes is unwrapped and its doubled quotes
                    ' collapsed, so 'O''Neil' becomes O'Neil; the value then goes in as a string
                    ' parameter rather than into the SQL text.
                    If strFilterValue.Length >= 2 AndAlso strFilterValue.StartsWith("'") AndAlso strFilterValue.EndsWith("'") Then
                        strFilterValue = strFilterValue.Substring(1, strFilterValue.Length - 2).Replace("''", "'")
                    End If
                End If

                If strFilterField <> "" And strFilterOperator <> "" Then
                    If strWhere = "" Then
                        strWhere = " WHERE "
                    Else
                        strWhere = strWhere & " AND "
                    End If
                    ' Parameter names follow the list count before the value is added, so the
                    ' first filter is @FilterValue0 and the second @FilterValue1, matching the
                    ' order they are added to the command later. E.g. two filters give " WHERE
                    ' [Region] = @FilterValue0 AND [Amount] > @FilterValue1".
                    strWhere = strWhere & "[" & strFilterField.Replace("]", "]]").Replace(".", "].[") & "]" & strFilterOperator & "@FilterValue" & lstFilterValues.Count.ToString
                    lstFilterValues.Add(strFilterValue)
                End If
            Next
        End If

        If strSQL <> "" Then
            If strWhere <> "" Then
                strSQL = strSQL & strWhere
            End If

            'add date filter
            If strDateField <> "0" Then
                If strWhere <> "" Then
                    strSQL = strSQL & " AND "
                Else
                    strSQL = strSQL & " WHERE "
                End If
                strSQL = strSQL & "(" & strBaseTable & ".[" & strDateField.Replace("]", "]]") & "] BETWEEN @StartDate AND @EndDate)"
            End If

            If strOrder <> "" Then
                strSQL = strSQL & strOrder
            End If

            'execute query
            Dim db As New SqlDatabase(strConnect)
            Dim ds As New DataSet
            Try
                Dim cmdReport As DbCommand = db.GetSqlStringCommand(strSQL)
                For intCnt = 0 To lstFilterValues.Count - 1
                    db.AddInParameter(cmdReport, "@FilterValue" & intCnt.ToString, DbType.String, lstFilterValues(intCnt))
                Next
                If strDateField <> "0" Then
                    ' The start gets " 0:00:00" and the end " 23:59:59" appended, so BETWEEN
                    ' covers both whole days: an end date d is compared up to the last second of
                    ' d.
                    db.AddInParameter(cmdReport, "@StartDate", DbType.String, strStartDate & " 0:00:00")
                    db.AddInParameter(cmdReport, "@EndDate", DbType.String, strEndDate & " 23:59:59")
                End If
                ds = db.ExecuteDataSet(cmdReport)
                gvReportResults.DataSource = ds.Tables(0).DefaultView
                gvReportResults.DataBind()
                gvReportResults.Visible = True
                lblReportError.Visible = False
                lblReportError.CssClass = "style1"
                lblReportError.Text = ""
            Catch ex As Exception
                ' On any error the grid is hidden, and the label, styled comp1, shows the
                ' exception source, message and the generated query.
                lblReportError.Text = "Error: " & ex.Source & " - " & ex.Message & " SQL Query: " & strSQL
                lblReportError.CssClass = "comp1"
                gvReportResults.Visible = False
                lblReportError.Visible = True
            End Try
            ds.Dispose()
            ds = Nothing
            db = Nothing
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gives every header cell of the results grid the datagridHeader class and a fixed height with
    ''' no wrapping; data rows keep the grid's own styling.
    ''' </summary>
    Protected Sub gvReportResults_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvReportResults.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            Dim intCtl As Integer = 0
            Dim intCurrentCellIdx As Integer = 0

            intCtl = e.Row.Cells.Count
            intCurrentCellIdx = 0
            For intCurrentCellIdx = 0 To intCtl - 1
                e.Row.Cells(intCurrentCellIdx).Attributes("class") = "datagridHeader"
                e.Row.Cells(intCurrentCellIdx).Attributes("style") = "height: 19px; border-top: 1px solid #fff; white-space: nowrap;"
            Next
        End If
    End Sub

    ''' <summary>
    ''' The sort direction is kept in ViewState so it survives postbacks; a first read with nothing
    ''' stored records and returns Ascending.
    ''' </summary>
    Public Property GridViewSortDirection() As SortDirection
        Get
            If Me.ViewState("sortDirection") Is Nothing Then
                Me.ViewState("sortDirection") = SortDirection.Ascending
            End If
            Return CType(Me.ViewState("sortDirection"), SortDirection)
        End Get
        Set(ByVal value As SortDirection)
            Me.ViewState("sortDirection") = value
        End Set
    End Property

    ''' <summary>
    ''' Each sort click flips the stored direction and passes the new one as "1" for descending or
    ''' "0" for ascending, so the first click on a column requests descending.
    ''' </summary>
    Protected Sub gvReportResults_Sorting(sender As Object, e As GridViewSortEventArgs) Handles gvReportResults.Sorting
        Dim sortExpression As String = e.SortExpression
        If GridViewSortDirection = SortDirection.Ascending Then
            GridViewSortDirection = SortDirection.Descending
            SortGridView(sortExpression, "1")
        Else
            GridViewSortDirection = SortDirection.Ascending
            SortGridView(sortExpression, "0")
        End If
    End Sub

    Private Sub SortGridView(ByVal sortExpression As String, ByVal direction As String)
    End Sub

    ''' <summary>
    ''' Fills one date picker's three drop-downs: mode 1 fills field2, field3 and field4 (day, month
    ''' and year of the start date), and mode 2 fills field5, field6 and field7 for the end date.
    ''' Any other mode changes nothing. Each list is cleared first so repeated calls do not
    ''' duplicate items, and the function always returns True.
    ''' </summary>
    Function Set_Date(intMode As Integer, intTheDay As Integer, intTheMonth As Integer, intTheYear As Integer) As Boolean
        Dim intCnt As Integer = 0
        Dim strItem As String = String.Empty
        Dim intLastDay As Integer = 0
        ' Indexed 1 to 12 by month number, with index 0 left unused; February's 28 is replaced
        ' below by the year rule.
        Dim intMonthDay(12) As Integer
        Dim strTheDay As String = String.Empty
        Dim strTheMonth As String = String.Empty
        Dim strTheYear As String = String.Empty

        ' Values are padded to two digits to match the list item values, e.g. day 5 becomes "05".
        strTheDay = intTheDay.ToString("00")
        strTheMonth = intTheMonth.ToString("00")
        strTheYear = intTheYear.ToString

        intMonthDay(1) = 31
        intMonthDay(2) = 28
        intMonthDay(3) = 31
        intMonthDay(4) = 30
        intMonthDay(5) = 31
        intMonthDay(6) = 30
        intMonthDay(7) = 31
        intMonthDay(8) = 31
        intMonthDay(9) = 30
        intMonthDay(10) = 31
        intMonthDay(11) = 30
        intMonthDay(12) = 31

        Select Case intMode
            Case 1  'start date
                field2.Items.Clear()
                field3.Items.Clear()
                field4.Items.Clear()

                ' February gets 29 days when the year divides evenly by 4: 2024 / 4 = 506 gives
                ' 29, while 2023 / 4 = 505.75 gives 28.
                If intTheMonth = 2 Then
                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intLastDay = 29
                    Else
                        intLastDay = 28
                    End If
                Else
                    intLastDay = intMonthDay(intTheMonth)
                End If


                For intCnt = 1 To intLastDay
                    strItem = intCnt.ToString("00")
                    field2.Items.Add(New ListItem(strItem, strItem))
                Next
                field2.DataBind()
                ' FindByValue returns Nothing when the value is absent, IndexOf then gives -1, and
                ' the list keeps its default selection.
                intCnt = field2.Items.IndexOf(field2.Items.FindByValue(strTheDay))
                If intCnt <> -1 Then
                    field2.SelectedIndex = intCnt
                End If

                For intCnt = 1 To 12
                    strItem = intCnt.ToString("00")
                    field3.Items.Add(New ListItem(strItem, strItem))
                Next
                field3.DataBind()
                intCnt = field3.Items.IndexOf(field3.Items.FindByValue(strTheMonth))
                If intCnt <> -1 Then
                    field3.SelectedIndex = intCnt
                End If


                ' Years run from 2000 to the later of 2020 and the current year, so a year outside
                ' that range is left unselected.
                For intCnt = 2000 To Math.Max(2020, Year(Now))
                    strItem = intCnt.ToString
                    field4.Items.Add(New ListItem(strItem, strItem))
                Next
                field4.DataBind()
                intCnt = field4.Items.IndexOf(field4.Items.FindByValue(strTheYear))
                If intCnt <> -1 Then
                    field4.SelectedIndex = intCnt
                End If
            Case 2  'end date
                field5.Items.Clear()
                field6.Items.Clear()
                field7.Items.Clear()

                ' Applies the same day-count rule as the start date, this time to the end-date
                ' lists.
                If intTheMonth = 2 Then
                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intLastDay = 29
                    Else
                        intLastDay = 28
                    End If
                Else
                    intLastDay = intMonthDay(intTheMonth)
                End If

                For intCnt = 1 To intLastDay
                    strItem = intCnt.ToString("00")
                    field5.Items.Add(New ListItem(strItem, strItem))
                Next
                field5.DataBind()
                intCnt = field5.Items.IndexOf(field5.Items.FindByValue(strTheDay))
                If intCnt <> -1 Then
                    field5.SelectedIndex = intCnt
                End If

                For intCnt = 1 To 12
                    strItem = intCnt.ToString("00")
                    field6.Items.Add(New ListItem(strItem, strItem))
                Next
                field6.DataBind()
                intCnt = field6.Items.IndexOf(field6.Items.FindByValue(strTheMonth))
                If intCnt <> -1 Then
                    field6.SelectedIndex = intCnt
                End If

                For intCnt = 2000 To Math.Max(2020, Year(Now))
                    strItem = intCnt.ToString
                    field7.Items.Add(New ListItem(strItem, strItem))
                Next
                field7.DataBind()
                intCnt = field7.Items.IndexOf(field7.Items.FindByValue(strTheYear))
                If intCnt <> -1 Then
                    field7.SelectedIndex = intCnt
                End If
            Case Else
        End Select

        Return True
    End Function

End Class
