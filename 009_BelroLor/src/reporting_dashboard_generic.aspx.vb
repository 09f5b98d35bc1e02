' Checks that the viewer may run reports, then builds a report page from an XML definition and
' renders its SQL results as HTML tables and optional charts. The definition is either loaded by
' the numeric reportid in the query string or posted back in txtReport. Page_Load decides where
' the definition and the date range come from and calls Custom_Query. Custom_Query fills in
' placeholders and repeats the Report elements once per row of an optional parameters query; for
' each one it calls Add_Report_Table, then SetColumns, then builds a chart. Add_Report_Table
' leaves the chosen chart columns in the page-level arraylists, so it must run before the chart
' for the same result set is drawn. The page-level blnPrint flag, set before Custom_Query runs,
' sends every generated control to plcReport2 instead of plcReport1, and Page_Load may then send
' only plcReport2 as a Word or Excel download.
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library

Partial Class reporting_dashboard_generic

   Inherits System.Web.UI.Page
   Public oUtils1 As New AlreRen.belroLor.Library.utils1
   Dim strSQL As String = String.Empty
   ''' <summary>
   ''' Read once per page instance from the application configuration. It opens every SqlDatabase in
   ''' Custom_Query and GetQueryParameters, while the helper objects get
   ''' oGlobalSettings.ConnectionString in Page_Load instead.
   ''' </summary>
   Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
   Dim intRegion As Integer = 0
   Dim strChartBaseURL As String = String.Empty
   ''' <summary>
   ''' Per-Report switches, reset at the start of each Report element in Custom_Query and then set
   ''' from its Table and ChartData children. Tabular output defaults to shown and charts to hidden.
   ''' </summary>
   Dim blnChartData As Boolean = False
   Dim blnTabularData As Boolean = True
   ''' <summary>
   ''' Set in Page_Load before Custom_Query runs. When True, every control Custom_Query creates goes
   ''' into plcReport2, and Page_Load may then stream that placeholder alone as the response.
   ''' </summary>
   Dim blnPrint As Boolean = False
   Dim oSecurityCheck As New SecurityCheck
   Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
   ''' <summary>
   ''' Chart columns gathered by Add_Report_Table, one string per result row for each configured
   ''' column (an empty string for a null cell), and read by the chart code in Custom_Query.
   ''' Add_Report_Table clears all four first, so they only ever hold the rows of the most recent
   ''' result set.
   ''' </summary>
   Dim arrChartXData As ArrayList = New ArrayList
   Dim arrChartYData As ArrayList = New ArrayList
   Dim arrChartYData2 As ArrayList = New ArrayList
   Dim arrChartYData3 As ArrayList = New ArrayList
   ''' <summary>
   ''' Number of data rows Add_Report_Table walked on its last call; it is reset to 0 at the start
   ''' of each call.
   ''' </summary>
   Dim intNumData As Integer = 0
   ''' <summary>
   ''' Set in Custom_Query for each chart: 1 builds an image URL on strChartBaseURL, 2 builds a
   ''' DataVisualization Chart control, and any other value draws no chart.
   ''' </summary>
   Dim intChartEngine As Integer = 0
   ''' <summary>
   ''' Nineteen slots, indexes 0 to 18, handed to Custom_Query as its strParam argument.
   ''' </summary>
   Dim strParam(18) As String

   'This call is required by the Web Form Designer.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

   End Sub

   Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

      ' CODEGEN: This method call is required by the Web Form Designer
      ' Do not modify it using the code editor.
      InitializeComponent()

   End Sub
   ''' <summary>
   ''' Runs the access check, then takes one of two paths. With an empty request body it loads a
   ''' stored definition by reportid, or else just presets the date dropdowns. On a post it rebuilds
   ''' the report from the posted free text, dates and definition. Both report paths end in
   ''' Custom_Query, whose False result shows "Invalid Report". Afterwards the print/export block
   ''' may replace the whole response.
   ''' </summary>
   Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
      Dim intReportID As Integer = 0
      Dim intYear As Integer = 0
      Dim intMonth As Integer = 0
      Dim intDay As Integer = 0
      Dim strReportTitle As String = String.Empty
      Dim strReport As String = String.Empty
      Dim strFreeText As String = String.Empty
      Dim strStartDate As String = String.Empty
      Dim strEndDate As String = String.Empty
      Dim blnLoadPage As Boolean = False

      Dim oUserDetails As New AlreRen.belroLor.Library.UserDetails
      Dim blnAccess As Boolean = False

      intRegion = oGlobalSettings.Region
      strChartBaseURL = oGlobalSettings.ChartBaseURL
      oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
      oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
      oUtils1.ConnectionString = oGlobalSettings.ConnectionString


      'test the viewers rights
      blnAccess = False
      ' Access needs RunCheck to pass and the session user to hold either report right. The
      ' session "HD_USER" entry must then hold a UserDetails, because its UserID is read without a
      ' check.
      If oSecurityCheck.RunCheck Then
         oUserDetails.UserID = CType(Session("HD_USER"), UserDetails).UserID
         oUserDetails.GetUserDetails()
         If oUserDetails.CanRunReports Then blnAccess = True
         If oUserDetails.CanRunAdminReports Then blnAccess = True
         ' The readonly attribute only affects the browser; the server-side rule for posted
         ' definitions is applied separately in the postback branch.
         If Not oSecurityCheck.IsAdministrator Then
            Me.txtReport.Attributes.Add("readonly", "true")
         End If
      End If
      ' Server.Transfer ends processing of this page, so nothing below runs for a viewer without
      ' rights.
      If Not blnAccess Then
         Server.Transfer("denied.aspx")
      End If

      '-------------------------------------------------------
      'set defaults for the date drop down controls
      '-------------------------------------------------------
      If Request.TotalBytes = 0 Then
         ' An empty request body, not IsPostBack, marks the first visit: a plain GET carries its
         ' reportid in the query string and has zero body bytes. A missing or non-numeric reportid
         ' skips the lookup, leaving blnLoadPage False so only the date defaults are set. A found
         ' report switches on print mode and stores "1" in txtPrint, so later posts from that page
         ' keep rendering into plcReport2.
         If IsNumeric(Request.QueryString("reportid")) Then
            intReportID = CInt(Request.QueryString("reportid"))
            Dim oReportDetails As New ReportDetails
            oReportDetails.ConnectionString = oGlobalSettings.ConnectionString
            oReportDetails.ID = intReportID
            If oReportDetails.GetReportDetails() Then
               strReport = oReportDetails.Report
               blnPrint = True
               blnLoadPage = True
               Me.txtPrint.Value = "1"
            End If
            oReportDetails = Nothing
         End If
         If blnLoadPage Then
            ' strFreeText and both dates are still empty here, so [FREETEXT1] becomes empty and
            ' the date tokens stay in the text as they are. intReportID is passed only for the
            ' audit record.
            If Not Custom_Query(intReportID, strFreeText, strStartDate, strEndDate, strParam, strReport) Then
               Me.ltSysMsg.Text = "Invalid Report"
            Else
               Me.ltSysMsg.Text = ""
            End If
            ' Binds the whole page after the report controls are built, so data-binding
            ' expressions in the markup are evaluated on this path; the postback path does not
            ' call it.
            Me.Page.DataBind()
         Else
            ' set the start date to the beginning of this calendar day, last month.
            intYear = CInt(DateAndTime.Year(DateAdd(DateInterval.Month, -1, Now)))
            intMonth = CInt(DateAndTime.Month(DateAdd(DateInterval.Month, -1, Now)))
            intDay = CInt(DateAndTime.Day(DateAdd(DateInterval.Month, -1, Now)))
            ' DateAdd keeps the day of the month but clamps it to the shorter month, so from the
            ' 31st of a month whose predecessor has 30 days the start day becomes 30. Mode 1 fills
            ' the start dropdowns; mode 2 below fills the end ones.
            Me.Set_Date(1, intDay, intMonth, intYear)
            ' set the end date to the current date
            intYear = CInt(DateAndTime.Year(Now))
            intMonth = CInt(DateAndTime.Month(Now))
            intDay = CInt(DateAndTime.Day(Now))
            Me.Set_Date(2, intDay, intMonth, intYear)

         End If
      Else
         ' "IT IS A POSTBACK
         If IsNumeric(Request.Form("txtPrint")) Then
            ' The hidden txtPrint carries print mode across posts; any other number, or a
            ' non-numeric value, leaves blnPrint False.
            If CInt(Request.Form("txtPrint")) = 1 Then
               blnPrint = True
               Me.txtPrint.Value = "1"
            End If
         End If
         'retrieve the  data
         strFreeText = Request.Form("txtFreeText")
         ' Each posted value is written back to its control, so the rebuilt form shows what was
         ' submitted.
         Me.txtFreeText.Value = strFreeText
         'retrieve the date from the form
         strStartDate = Request.Form("startDate")
         Me.startDate.Value = strStartDate
         strEndDate = Request.Form("endDate")
         Me.endDate.Value = strEndDate
         ' retain any date values passed through to display back on the pages dropdowns
         If IsDate(strStartDate) Then
            ' Only text that parses as a date re-selects the dropdowns. Custom_Query applies the
            ' same IsDate test before putting the text in place of [STARTDATE1] and [ENDDATE1].
            intYear = CInt(DateAndTime.Year(CDate(strStartDate)))
            intMonth = CInt(DateAndTime.Month(CDate(strStartDate)))
            intDay = CInt(DateAndTime.Day(CDate(strStartDate)))
            Me.Set_Date(1, intDay, intMonth, intYear)
         End If
         If IsDate(strEndDate) Then
            intYear = CInt(DateAndTime.Year(CDate(strEndDate)))
            intMonth = CInt(DateAndTime.Month(CDate(strEndDate)))
            intDay = CInt(DateAndTime.Day(CDate(strEndDate)))
            Me.Set_Date(2, intDay, intMonth, intYear)
         End If
         'print the report to the screen
         strReport = Request.Form("txtReport")
         ' the definition is read-only but for administrators: no one else runs a posted one
         If Not oSecurityCheck.IsAdministrator Then strReport = String.Empty
         Me.txtReport.Value = strReport

         ' intReportID is still 0 on this path because the query-string id is read only on the
         ' first visit, so the audit entry for a posted report carries 0.
         If Not Custom_Query(intReportID, strFreeText, strStartDate, strEndDate, strParam, strReport) Then
            Me.ltSysMsg.Text = "Invalid Report"
            Me.ltSysMsg.Visible = True

         Else
            Me.ltSysMsg.Text = ""
            Me.ltSysMsg.Visible = False
         End If


      End If
      ' In print mode the normal form section is hidden. Unless rbExport1 is checked, plcReport2
      ' is rendered on its own and sent as the entire response: rbExport2 labels it as a Word file
      ' and rbExport3 as an Excel file, both named Report. With neither of those checked, the
      ' content type is left as it was.
      If blnPrint Then
         Me.pnlSection1.Visible = False
         If Me.rbExport1.Checked = False Then

            If Me.rbExport2.Checked Then
               Response.ContentType = "application/msword"
               Response.AddHeader("Content-Disposition", "filename=Report.doc")
            End If
            If Me.rbExport3.Checked Then
               Response.ContentType = "application/vnd.ms-excel"
               Response.AddHeader("Content-Disposition", "filename=Report.xls")
            End If
            Response.Charset = ""
            Me.EnableViewState = False
            Dim oStringWrite As New System.IO.StringWriter
            Dim oHtmlTextWriter As New System.Web.UI.HtmlTextWriter(oStringWrite)
            ' RenderControl writes the placeholder's HTML into the StringWriter outside the normal
            ' page render. Response.End then stops the request, so no page markup follows the
            ' exported content.
            Me.plcReport2.RenderControl(oHtmlTextWriter)
            Response.Write(oStringWrite.ToString)
            Response.End()
         End If

      End If

   End Sub

   ''' <summary>
   ''' Rebuilds one set of three dropdowns from scratch and selects the given day, month and year.
   ''' Mode 1 targets field2 to field4 (start), mode 2 targets field5 to field7 (end), and any other
   ''' mode changes nothing. The length of the day list follows the given month, so the method must
   ''' run again whenever the month changes. The result is always True.
   ''' </summary>
   Public Function Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer) As Boolean
      'intmode = 1 then set for the start date time, 2 for the end date time
      Dim intNumDaysInMonth As Integer = 0
      ' Thirteen slots, so months index directly from 1 to 12. Slot 0 stays 0, so a month of 0
      ' would produce an empty day list.
      Dim DaysInMonth(12) As Integer
      Dim strTheDay As String = String.Empty
      Dim strTheMonth As String = String.Empty
      Dim strTheYear As String = String.Empty
      Dim C As Integer = 0
      Dim G As String = String.Empty


      ' Two-digit padding matches the list item values built below; for example, day 7 becomes
      ' "07" and is found by FindByValue.
      strTheDay = intTheDay.ToString("00")
      strTheMonth = intTheMonth.ToString("00")
      strTheYear = intTheYear.ToString
      DaysInMonth(1) = 31 : DaysInMonth(2) = 28 : DaysInMonth(3) = 31 : DaysInMonth(4) = 30 : DaysInMonth(5) = 31 : DaysInMonth(6) = 30 : DaysInMonth(7) = 31
      DaysInMonth(8) = 31 : DaysInMonth(9) = 30 : DaysInMonth(10) = 31 : DaysInMonth(11) = 30 : DaysInMonth(12) = 31

      Select Case intMode
         Case 1

            Me.field2.Items.Clear()
            Me.field3.Items.Clear()
            Me.field4.Items.Clear()

            'Put the Days in
            If intTheMonth <> 2 Then
               intNumDaysInMonth = DaysInMonth(intTheMonth)
            ElseIf (intTheYear / 4) = Int(intTheYear / 4) Then
               ' Reached for February when the year divided by 4 as a Double equals its Int, which
               ' happens only for multiples of 4. A year leaving a remainder gives a fractional
               ' quotient and falls to 28 days.
               intNumDaysInMonth = 29
            Else
               intNumDaysInMonth = 28
            End If

            For C = 1 To intNumDaysInMonth
               G = C.ToString("00")
               Me.field2.Items.Add(New ListItem(Text:=G, Value:=G))
            Next
            Me.field2.DataBind()
            ' When the value is not in the list, FindByValue yields no item and IndexOf gives -1,
            ' so the selection stays at the list's default.
            C = Me.field2.Items.IndexOf(Me.field2.Items.FindByValue(strTheDay))
            If C <> -1 Then
               Me.field2.SelectedIndex = C
            End If

            'Put the months in
            For C = 1 To 12
               G = C.ToString("00")
               Me.field3.Items.Add(New ListItem(Text:=G, Value:=G))
            Next
            Me.field3.DataBind()
            C = Me.field3.Items.IndexOf(Me.field3.Items.FindByValue(strTheMonth))
            If C <> -1 Then
               Me.field3.SelectedIndex = C
            End If

            'Put the Years in
            For C = 2000 To DateAndTime.Year(Now)
               G = C.ToString
               Me.field4.Items.Add(New ListItem(Text:=G, Value:=G))
            Next
            Me.field4.DataBind()
            ' Years run from 2000 through the current year, so a year outside that range is not
            ' found and stays unselected.
            C = Me.field4.Items.IndexOf(Me.field4.Items.FindByValue(strTheYear))
            If C <> -1 Then
               Me.field4.SelectedIndex = C
            End If

         ' Same steps as mode 1, applied to the end-date controls.
         Case 2

            Me.field5.Items.Clear()
            Me.field6.Items.Clear()
            Me.field7.Items.Clear()

            'Put the Days in
            If intTheMonth <> 2 Then
               intNumDaysInMonth = DaysInMonth(intTheMonth)
            ElseIf (intTheYear / 4) = Int(intTheYear / 4) Then
               intNumDaysInMonth = 29
            Else
               intNumDaysInMonth = 28
            End If

            For C = 1 To intNumDaysInMonth
               G = C.ToString("00")
               Me.field5.Items.Add(New ListItem(Text:=G, Value:=G))
            Next
            Me.field5.DataBind()
            C = Me.field5.Items.IndexOf(Me.field5.Items.FindByValue(strTheDay))
            If C <> -1 Then
               Me.field5.SelectedIndex = C
            End If

            'Put the months in
            For C = 1 To 12
               G = C.ToString("00")
               Me.field6.Items.Add(New ListItem(Text:=G, Value:=G))
            Next
            Me.field6.DataBind()
            C = Me.field6.Items.IndexOf(Me.field6.Items.FindByValue(strTheMonth))
            If C <> -1 Then
               Me.field6.SelectedIndex = C
            End If

            'Put the Years in
            For C = 2000 To DateAndTime.Year(Now)
               G = C.ToString
               Me.field7.Items.Add(New ListItem(Text:=G, Value:=G))
            Next
            Me.field7.DataBind()
            C = Me.field7.Items.IndexOf(Me.field7.Items.FindByValue(strTheYear))
            If C <> -1 Then
               Me.field7.SelectedIndex = C
            End If

      End Select
      Return True
   End Function
   ''' <summary>
   ''' Turns the definition text into page controls. It returns False, which the caller shows as
   ''' "Invalid Report", when the XML does not parse, when QueryCheck rejects any query, or when a
   ''' query fails to execute. It substitutes the free-text, date and user tokens and reads the
   ''' optional title, header, footer and parameters query. Then, for every parameters-query row, it
   ''' walks each Report element: it reads the settings, runs the SQL, and adds a title label, the
   ''' table from Add_Report_Table styled by SetColumns, and a chart built from the arraylists that
   ''' table filled. Controls added before a failure stay in the placeholder.
   ''' </summary>
   Public Function Custom_Query(ByVal intReportID As Integer, ByVal strFreeText As String, ByVal strStartDate1 As String, ByVal strEndDate1 As String, ByVal strParam() As String, ByVal strReport As String) As Boolean
      Dim blnQueryRun As Boolean = False
      Dim intT As Integer = 0
      Dim intNumColumns As Integer = 0
      Dim intNumRows As Integer = 0
      Dim strReportTitle As String = String.Empty

      'Chart Data
      Dim intXCol As Integer = -1
      Dim intYCol1 As Integer = -1
      Dim intYCol2 As Integer = -1
      Dim intYCol3 As Integer = -1
      Dim intChartWidth As Integer = -1
      Dim intChartHeight As Integer = -1
      Dim intPiePerimeter As Integer = -1
      Dim strChartType As String = String.Empty


      Dim blnTotals As Boolean = False
      Dim blnCustomColumns As Boolean = False
      Dim blnAggregateQueries As Boolean = False
      Dim oReport As New System.Xml.XmlDocument
      Dim strReportXML As String = String.Empty
      Dim strHeader As String = String.Empty
      Dim strFooter As String = String.Empty
      Dim strParamQuery As String = String.Empty
      Dim strReportTitle1 As String = String.Empty
      Dim objQueryParameters As New DataSet
      Dim ColumnsNodes As System.Xml.XmlNodeList = Nothing

      Dim myHt As New Hashtable
      Dim strQuery As String = String.Empty


      blnQueryRun = True
      strReportXML = strReport


      '----------------------
      '    replace html codes with real characters
      '----------------------
      strReportXML = Replace(strReportXML, "&gt;", ">")
      ' Turns entity-encoded markup back into characters so a definition posted from the textbox
      ' parses as XML; "&amp;" is left as it is.
      strReportXML = Replace(strReportXML, "&lt;", "<")
      strReportXML = Replace(strReportXML, "&quot;", Chr(34))

      ' The free text has its quotes doubled for SQL and is then XML-escaped so it cannot break
      ' the document. Reading a Query through InnerText undoes the XML escaping, so the SQL
      ' receives the text with only the quotes doubled; for example, it's arrives as it''s.
      strReportXML = Replace(strReportXML, "[FREETEXT1]", System.Security.SecurityElement.Escape(Replace(strFreeText, "'", "''")))
      If IsDate(strStartDate1) Then
         strReportXML = Replace(strReportXML, "[STARTDATE1]", strStartDate1)
      End If
      If IsDate(strEndDate1) Then
         strReportXML = Replace(strReportXML, "[ENDDATE1]", strEndDate1)
      End If
      ' With no session user, [SYSUSERID] becomes -1.
      If Not IsNothing(Session("HD_USER")) Then
         strReportXML = Replace(strReportXML, "[SYSUSERID]", CType(Session("HD_USER"), UserDetails).UserID)
      Else
         strReportXML = Replace(strReportXML, "[SYSUSERID]", "-1")
      End If

      ' The audit record stores the definition after every token substitution above, before it is
      ' parsed.
      If oGlobalSettings.UserAccessAudit Then
         oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intReportID, 6, 0, 0, strReportXML)
      End If

      ' Any parse error ends the report with False before any control has been added.
      Try
         oReport.LoadXml(strReportXML)
      Catch ex As Exception
         blnQueryRun = False
         Return blnQueryRun
      End Try

      'Include the full page with the xml returned ?
      Try
         ' Each optional section reads only the first element with its name. A missing element
         ' gives no item, the resulting exception is caught, and the section becomes empty.
         ' InnerXml keeps nested markup, so a title, header or footer may carry HTML.
         strReportTitle = oReport.GetElementsByTagName("ReportTitle").Item(0).InnerXml
      Catch
         strReportTitle = ""
      End Try


      Try
         strHeader = oReport.GetElementsByTagName("ReportHeader").Item(0).InnerXml
      Catch
         strHeader = ""
      End Try

      Try
         strFooter = oReport.GetElementsByTagName("ReportFooter").Item(0).InnerXml
      Catch
         strFooter = ""
      End Try

      Try
         strParamQuery = oReport.GetElementsByTagName("ParametersQuery").Item(0).InnerXml
      Catch
         strParamQuery = ""
      End Try

      'run the parameters query to find out how many times to loop

      Dim blnAvailableParametersQuery As Boolean = False
      Dim intNumReports As Integer = 1
      intNumReports = 1
      blnAvailableParametersQuery = False

      ' Each row of the parameters query produces one full pass over all Report elements. For
      ' example, three rows give three passes, with [QPARAMn] filled from rows 0, 1 and 2. With no
      ' rows there is still one pass, and the tokens stay unreplaced.
      If strParamQuery <> "" Then
         If QueryCheck(strParamQuery) Then
            blnQueryRun = False
            Return blnQueryRun
         End If
         objQueryParameters = GetQueryParameters(strParamQuery)
         intNumReports = objQueryParameters.Tables(0).Rows.Count
         If intNumReports = 0 Then
            intNumReports = 1
         Else
            blnAvailableParametersQuery = True
         End If
      End If

      ' The report title and header go in once, above all passes; the footer is added after the
      ' last pass.
      If strReportTitle <> "" Then
         Dim lblReportTitle As New Label
         lblReportTitle.Text = strReportTitle & "<br><br>"
         lblReportTitle.Attributes.Add("class", "heading2")
         If Not blnPrint Then
            Me.plcReport1.Controls.Add(lblReportTitle)
         Else
            Me.plcReport2.Controls.Add(lblReportTitle)
         End If
      End If

      If strHeader <> "" Then
         Dim ltHeader As New Literal
         ltHeader.Text = strHeader
         If Not blnPrint Then
            Me.plcReport1.Controls.Add(ltHeader)
         Else
            Me.plcReport2.Controls.Add(ltHeader)
         End If
      End If

      ' Outer loop: one pass per parameters row, using i - 1 as the row index. intT numbers the
      ' Report elements within a pass and restarts at 0 each pass, so table ids such as
      ' "tblResults_2_0" stay distinct across passes.
      For i As Integer = 1 To intNumReports

         Dim xml_ResultNodes As System.Xml.XmlNodeList = oReport.GetElementsByTagName("Report")

         intT = 0
         For Each xml_Node As System.Xml.XmlNode In xml_ResultNodes

            ' Flags are reset per Report element (tabular output on, chart off, no totals, no
            ' custom columns, single query, BAR type) until the element's children say otherwise.
            blnCustomColumns = False
            blnTabularData = True
            blnChartData = False
            blnTotals = False
            blnAggregateQueries = False
            strChartType = "BAR"

            ' Children are matched by exact, case-sensitive element name, and unknown children are
            ' ignored.
            For Each xml_ReportNode As System.Xml.XmlNode In xml_Node.ChildNodes
               If String.Compare(xml_ReportNode.Name, "Title") = 0 Then
                  ' make the heading for the table AND chart (if so required)
                  strReportTitle1 = xml_ReportNode.InnerXml
                  ' Titles take [QPARAMn] values without quote doubling, since they are displayed,
                  ' not executed.
                  strReportTitle1 = ReplaceQueryParameters(blnAvailableParametersQuery, objQueryParameters, i - 1, strReportTitle1)
               End If

               If String.Compare(xml_ReportNode.Name, "Table") = 0 Then
                  ' show the tabular data or not
                  If xml_ReportNode.InnerText.ToUpper = "TRUE" Then
                     blnTabularData = True
                  Else
                     blnTabularData = False
                  End If
               End If

               If String.Compare(xml_ReportNode.Name, "Query") = 0 Then
                  'Get the SQL Query String
                  strQuery = xml_ReportNode.InnerText
                  ' A rejected query ends the whole report with False at once, before any SQL of
                  ' this Report element runs.
                  If QueryCheck(strQuery) Then
                     blnQueryRun = False
                     Return blnQueryRun
                  End If
               End If

               'AggregateQuery
               If String.Compare(xml_ReportNode.Name, "AggregateQuery") = 0 Then
                  'Get the SQL Query String(s)
                  Dim AggregateQueryNodes As System.Xml.XmlNodeList = xml_Node("AggregateQuery").ChildNodes
                  ' Only the first AggregateQuery child of the Report element is read. Each
                  ' non-empty child of it becomes one query, and every one must pass QueryCheck.
                  ' With no non-empty child, the element falls back to the single Query text.
                  blnAggregateQueries = True
                  myHt.Clear()
                  myHt = Get_AggregateQueries(AggregateQueryNodes)
                  If myHt.Count = 0 Then
                     blnAggregateQueries = False
                  Else
                     For y As Integer = 0 To myHt.Count - 1
                        strQuery = CStr(myHt.Item(y))
                        If QueryCheck(strQuery) Then
                           blnQueryRun = False
                           Return blnQueryRun
                        End If
                     Next
                  End If

               End If

               If String.Compare(xml_ReportNode.Name, "Totals") = 0 Then
                  If xml_ReportNode.InnerText.ToUpper = "TRUE" Then
                     blnTotals = True
                  Else
                     blnTotals = False
                  End If
               End If

               ' SetColumns applies the Columns children by position, the first child to the first
               ' table column. DisplayColumnTotal and GetColumnName instead look children up by
               ' their id attribute.
               If String.Compare(xml_ReportNode.Name, "Columns") = 0 Then
                  ColumnsNodes = xml_Node("Columns").ChildNodes
                  blnCustomColumns = True
               End If

               ' ChartData's text switches the chart on when it reads TRUE in any case. Its
               ' attributes give 1-based result column numbers and sizes, with -1 meaning unset;
               ' for example, xcol="1" ycol="2" type="PIE" plots the first column as labels
               ' against the second as values. Non-numeric values are ignored, and "ycol" and
               ' "ycol1" name the same setting.
               If String.Compare(xml_ReportNode.Name, "ChartData") = 0 Then
                  intXCol = -1
                  intYCol1 = -1
                  intYCol2 = -1
                  intYCol3 = -1

                  intChartWidth = -1
                  intChartHeight = -1
                  intPiePerimeter = -1
                  If xml_ReportNode.InnerText.ToUpper = "TRUE" Then
                     blnChartData = True
                  Else
                     blnChartData = False
                  End If
                  Dim chartColumns As System.Xml.XmlAttributeCollection = xml_ReportNode.Attributes
                  For Each ColAtt As System.Xml.XmlAttribute In chartColumns
                     If String.Compare(ColAtt.Name, "xcol") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intXCol = CInt(ColAtt.InnerXml.ToString)
                     End If
                     If String.Compare(ColAtt.Name, "ycol") = 0 Or String.Compare(ColAtt.Name, "ycol1") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intYCol1 = CInt(ColAtt.InnerXml.ToString)
                     End If
                     If String.Compare(ColAtt.Name, "ycol2") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intYCol2 = CInt(ColAtt.InnerXml.ToString)
                     End If
                     If String.Compare(ColAtt.Name, "ycol3") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intYCol3 = CInt(ColAtt.InnerXml.ToString)
                     End If
                     If String.Compare(ColAtt.Name, "width") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intChartWidth = CInt(ColAtt.InnerXml.ToString)
                     End If
                     If String.Compare(ColAtt.Name, "height") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intChartHeight = CInt(ColAtt.InnerXml.ToString)
                     End If

                     If String.Compare(ColAtt.Name, "perimeter") = 0 Then
                        If IsNumeric(ColAtt.InnerXml.ToString) Then intPiePerimeter = CInt(ColAtt.InnerXml.ToString)
                     End If

                     If String.Compare(ColAtt.Name, "type") = 0 Then
                        strChartType = ColAtt.InnerXml.ToString
                     End If
                  Next

               End If

            Next
            ' End of Report Parameters. Start of the code

            Dim objSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(Me.strConnect)
            Dim objResultsDataSet As New DataSet
            objResultsDataSet.Clear()

            Try

               ' Only replace the parameters here as long as the last item is still the action query
               If Not blnAggregateQueries Then
                  ' With blnSQL set, parameter values have their quotes doubled before going into
                  ' the query text.
                  strQuery = ReplaceQueryParameters(blnAvailableParametersQuery, objQueryParameters, i - 1, strQuery, True)
                  objResultsDataSet = objSqlDatabase.ExecuteDataSet(Data.CommandType.Text, strQuery)
               Else
                  ' Aggregate queries run one after another in key order. Each result replaces the
                  ' previous DataSet, so only the last query's first table is displayed and
                  ' charted.
                  For x As Integer = 0 To myHt.Count - 1
                     strQuery = CStr(myHt.Item(x))
                     strQuery = ReplaceQueryParameters(blnAvailableParametersQuery, objQueryParameters, i - 1, strQuery, True)
                     objResultsDataSet = objSqlDatabase.ExecuteDataSet(Data.CommandType.Text, strQuery)
                  Next

               End If

            Catch ex As Exception
               ' Any execution error ends the report with False; the title label for this element
               ' has not been added yet.
               blnQueryRun = False
               Return blnQueryRun
            End Try
            Dim txtTableTitle As Label = New Label
            txtTableTitle.Text = "<br /><br />" & strReportTitle1 & "<br /><br />"
            txtTableTitle.Attributes.Add("class", "bold1")
            If Not blnPrint Then
               Me.plcReport1.Controls.Add(txtTableTitle)
            Else
               Me.plcReport2.Controls.Add(txtTableTitle)
            End If

            Dim strID As String = String.Empty

            Dim objCustomHTMLTable As New HtmlTable
            ' Only the first result table is used; further result sets from the same query are
            ' ignored.
            intNumColumns = objResultsDataSet.Tables(0).Columns.Count
            intNumRows = objResultsDataSet.Tables(0).Rows.Count
            strID = i.ToString & "_" & intT.ToString


            ' intNumRows is passed ByRef and comes back one larger when a totals row is appended.
            ' SetColumns' loops over rows 0 to intNumRows therefore cover the header, every data
            ' row and the totals row; for example, 5 data rows give 6, and rows 0 to 6 are styled.
            objCustomHTMLTable = Me.Add_Report_Table(objResultsDataSet, intNumRows, intNumColumns, strID, blnTotals, blnCustomColumns, ColumnsNodes, intXCol, intYCol1, intYCol2, intYCol3, intChartWidth, intChartHeight, intPiePerimeter)
            Me.SetColumns(intNumRows, intNumColumns, blnCustomColumns, ColumnsNodes, objCustomHTMLTable)

            ' The table is always built, even when it is not shown, because building it is what
            ' fills the chart arraylists.
            If blnTabularData Then
               If Not blnPrint Then
                  Me.plcReport1.Controls.Add(objCustomHTMLTable)
               Else
                  Me.plcReport2.Controls.Add(objCustomHTMLTable)
               End If

            End If

            ' The chart uses the arraylists just filled by Add_Report_Table for this result set.
            If blnChartData Then

               intChartEngine = 2  ' chart control engine. vchart no longer in use
               Dim intRowCount As Integer = 0
               Dim intNumDataPoints As Integer = 0

               intNumDataPoints = arrChartXData.Count

               Select Case intChartEngine
                  Case 1  ' vchart

                     Dim strx As String = ""
                     Dim strXValues As String = ""
                     Dim strYValues As String = ""

                     If intNumDataPoints > 29 Then intNumDataPoints = 29
                     For intRowCount = 0 To intNumDataPoints - 1
                        If intRowCount <> intNumDataPoints - 1 Then
                           strXValues &= CStr(arrChartXData(intRowCount)) & "|"
                           strYValues &= CStr(arrChartYData(intRowCount)) & "|"

                        Else
                           strXValues &= CStr(arrChartXData(intRowCount))
                           strYValues &= CStr(arrChartYData(intRowCount))
                        End If
                     Next

                     strx = Me.strChartBaseURL & "?xValues=" & strXValues & "&yValues=" & strYValues & "&ChartType=" & strChartType.ToLower
                     If intChartWidth <> -1 Then strx &= "&ChartWidth=" & intChartWidth.ToString
                     If intChartHeight <> -1 Then strx &= "&ChartHeight=" & intChartHeight.ToString
                     If intPiePerimeter <> -1 Then strx &= "&PiePerimeter=" & intPiePerimeter.ToString
                     strx &= "&Print=False"

                     Dim imgReportChart As New HtmlImage
                     imgReportChart.Src = strx
                     imgReportChart.Attributes.Add("style", "border-width:0px;")
                     imgReportChart.Visible = True
                     If Not blnPrint Then
                        Me.plcReport1.Controls.Add(imgReportChart)
                     Else
                        Me.plcReport2.Controls.Add(imgReportChart)
                     End If

                  Case 2  ' chart control
                     Dim imgReportChart As New System.Web.UI.DataVisualization.Charting.Chart
                     ' The chart ID and the legend, series and chart-area names carry intT, so
                     ' they differ between Report elements of one pass.
                     imgReportChart.ID = "chart_" & intT.ToString
                     ' A width or height of -1 (not given) leaves the chart's default size.
                     If intChartHeight >= 0 Then imgReportChart.Height = System.Web.UI.WebControls.Unit.Pixel(intChartHeight)
                     If intChartWidth >= 0 Then imgReportChart.Width = System.Web.UI.WebControls.Unit.Pixel(intChartWidth)

                     ' set path to store temporary image file
                     imgReportChart.ImageLocation = "~/TempImages/ChartPic_#SEQ(300,3)_" & intT.ToString
                     ' The rendered chart is written as a PNG under TempImages, with intT in the
                     ' file name.
                     imgReportChart.ImageType = Web.UI.DataVisualization.Charting.ChartImageType.Png
                     With imgReportChart
                        ' apply some styling to the chart
                        .BorderSkin.SkinStyle = Web.UI.DataVisualization.Charting.BorderSkinStyle.Emboss
                        .BorderlineDashStyle = Web.UI.DataVisualization.Charting.ChartDashStyle.Solid
                        .BackSecondaryColor = Color.White
                        .BackGradientStyle = Web.UI.DataVisualization.Charting.GradientStyle.TopBottom
                        .BorderlineWidth = 2
                        .BackColor = System.Drawing.ColorTranslator.FromHtml("#CBD9EE")
                        .ToolTip = strReportTitle1
                        .IsSoftShadows = True

                        ' apply some styling
                        .CssClass = "imgReportChart"

                     End With

                     ' this Legend code allows us to turn legends ON
                     Dim aLegend As New System.Web.UI.DataVisualization.Charting.Legend
                     aLegend.IsTextAutoFit = True
                     aLegend.Name = "Default_" & intT.ToString
                     aLegend.BackColor = Color.Transparent
                     aLegend.Font = New Font("Trebuchet MS", 8.25, FontStyle.Bold)
                     aLegend.Title = strReportTitle1

                     ' add the legend
                     imgReportChart.Legends.Add(aLegend)
                     imgReportChart.Legends(0).Enabled = True


                     ' create the first Series manually to customize it
                     Dim aSeries As New System.Web.UI.DataVisualization.Charting.Series
                     aSeries.Name = "Series1_" & intT.ToString

                     ' The type is matched case-insensitively; an unrecognised type leaves the
                     ' series' default chart type.
                     Select Case strChartType.ToUpper
                        Case "BAR"
                           aSeries.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Bar
                        Case "COLUMN"
                           aSeries.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Column
                        Case "PIE"
                           aSeries.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Pie
                        Case "LINE"
                           aSeries.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Line
                     End Select
                     ' The series is named after the result column header. With custom columns it
                     ' takes the Columns label with the same id, falling back to the header when
                     ' none matches. ycol is 1-based, so a chart needs it set to an existing
                     ' column; -1 would index column -2.
                     If Not blnCustomColumns Then
                        aSeries.Name = objResultsDataSet.Tables(0).Columns((intYCol1 - 1)).ColumnName
                     Else

                        aSeries.Name = GetColumnName(intYCol1, intNumRows, ColumnsNodes)
                        If String.IsNullOrEmpty(aSeries.Name) Then aSeries.Name = objResultsDataSet.Tables(0).Columns((intYCol1 - 1)).ColumnName
                     End If


                     aSeries.BorderWidth = 3
                     aSeries.ShadowOffset = 2
                     ' Each row gives one point pairing its X label with its Y value, and the
                     ' point count follows the X list. Every row adds exactly one entry to each
                     ' configured list, so the lists line up row by row.
                     For intRowCount = 0 To intNumDataPoints - 1
                        aSeries.Points.AddXY((arrChartXData(intRowCount)), arrChartYData(intRowCount))
                     Next

                     ' The styling below addresses series by position, so Series(0) is this first
                     ' series.
                     imgReportChart.Series.Add(aSeries)

                     ' apply a custom style to the bar
                     imgReportChart.Series(0)("PointWidth") = "0.6"
                     imgReportChart.Series(0).IsValueShownAsLabel = True
                     imgReportChart.Series(0)("BarLabelStyle") = "Center"
                     imgReportChart.Series(0)("DrawingStyle") = "Cylinder"

                     ' A second and third series appear only when ycol2 and ycol3 are given. They
                     ' reuse the same X labels and are styled the same way at positions 1 and 2.
                     If intYCol2 <> -1 Then
                        ' add another Series but create it manually to customize
                        Dim aSeries2 As New System.Web.UI.DataVisualization.Charting.Series
                        aSeries2.Name = "Series2_" & intT.ToString

                        Select Case strChartType.ToUpper
                           Case "BAR"
                              aSeries2.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Bar
                           Case "COLUMN"
                              aSeries2.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Column
                           Case "PIE"
                              aSeries2.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Pie
                           Case "LINE"
                              aSeries2.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Line
                        End Select
                        If Not blnCustomColumns Then
                           aSeries2.Name = objResultsDataSet.Tables(0).Columns((intYCol2 - 1)).ColumnName
                        Else
                           aSeries2.Name = GetColumnName(intYCol2, intNumRows, ColumnsNodes)
                           If String.IsNullOrEmpty(aSeries2.Name) Then aSeries2.Name = objResultsDataSet.Tables(0).Columns((intYCol2 - 1)).ColumnName
                        End If


                        aSeries2.BorderWidth = 3
                        aSeries2.ShadowOffset = 2
                        For intRowCount = 0 To intNumDataPoints - 1
                           aSeries2.Points.AddXY((arrChartXData(intRowCount)), arrChartYData2(intRowCount))
                        Next

                        imgReportChart.Series.Add(aSeries2)

                        ' apply a custom style to the bar
                        imgReportChart.Series(1)("PointWidth") = "0.6"
                        imgReportChart.Series(1).IsValueShownAsLabel = True
                        imgReportChart.Series(1)("BarLabelStyle") = "Center"
                        imgReportChart.Series(1)("DrawingStyle") = "Cylinder"

                     End If

                     If intYCol3 <> -1 Then
                        ' add another Series but create it manually to customize
                        Dim aSeries3 As New System.Web.UI.DataVisualization.Charting.Series
                        aSeries3.Name = "Series3_" & intT.ToString

                        Select Case strChartType.ToUpper
                           Case "BAR"
                              aSeries3.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Bar
                           Case "COLUMN"
                              aSeries3.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Column
                           Case "PIE"
                              aSeries3.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Pie
                           Case "LINE"
                              aSeries3.ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Line
                        End Select
                        If Not blnCustomColumns Then
                           aSeries3.Name = objResultsDataSet.Tables(0).Columns((intYCol3 - 1)).ColumnName
                        Else

                           aSeries3.Name = GetColumnName(intYCol3, intNumRows, ColumnsNodes)
                           If String.IsNullOrEmpty(aSeries3.Name) Then aSeries3.Name = objResultsDataSet.Tables(0).Columns((intYCol3 - 1)).ColumnName
                        End If


                        aSeries3.BorderWidth = 3
                        aSeries3.ShadowOffset = 2
                        For intRowCount = 0 To intNumDataPoints - 1
                           aSeries3.Points.AddXY((arrChartXData(intRowCount)), arrChartYData3(intRowCount))
                        Next

                        imgReportChart.Series.Add(aSeries3)

                        ' apply a custom style to the bar
                        imgReportChart.Series(2)("PointWidth") = "0.6"
                        imgReportChart.Series(2).IsValueShownAsLabel = True
                        imgReportChart.Series(2)("BarLabelStyle") = "Center"
                        imgReportChart.Series(2)("DrawingStyle") = "Cylinder"

                     End If

                     ' ChartArea
                     Dim objChartArea As New System.Web.UI.DataVisualization.Charting.ChartArea(), strAreaName As String = "ChartArea_" & intT.ToString
                     objChartArea.Name = strAreaName
                     objChartArea.BorderColor = System.Drawing.Color.Black
                     objChartArea.BorderDashStyle = Web.UI.DataVisualization.Charting.ChartDashStyle.Solid
                     objChartArea.BackSecondaryColor = Color.White
                     objChartArea.BackColor = System.Drawing.Color.Beige
                     objChartArea.ShadowColor = Color.Transparent
                     objChartArea.BackGradientStyle = Web.UI.DataVisualization.Charting.GradientStyle.TopBottom
                     imgReportChart.ChartAreas.Add(objChartArea)
                     If Not blnPrint Then
                        Me.plcReport1.Controls.Add(imgReportChart)
                     Else
                        Me.plcReport2.Controls.Add(imgReportChart)
                     End If

                  Case Else

               End Select


            End If

            objResultsDataSet = Nothing
            objSqlDatabase = Nothing


            ' Moves on to the next Report element within this pass.
            intT += 1

         Next

      Next

      If strFooter <> "" Then
         Dim ltFooter As New Literal
         ltFooter.Text = strFooter
         If Not blnPrint Then
            Me.plcReport1.Controls.Add(ltFooter)
         Else
            Me.plcReport2.Controls.Add(ltFooter)
         End If
      End If

      objQueryParameters.Dispose()
      objQueryParameters = Nothing

      ' True only if no step above returned False; the parameters DataSet has just been released.
      Return blnQueryRun

   End Function
   ''' <summary>
   ''' Builds the results table: a header row of result column names, one row per data row with
   ''' alternating colours, and optionally a totals row. As it walks the cells, it copies the values
   ''' of the xcol, ycol1, ycol2 and ycol3 columns into the page-level arraylists for the chart.
   ''' intNumRows is ByRef and grows by one when a totals row is added.
   ''' </summary>
   Public Function Add_Report_Table(ByVal objResultsDataSet As DataSet, ByRef intNumRows As Integer, ByVal intNumColumns As Integer, ByVal id As String, ByVal blnTotalsRow As Boolean, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As System.Xml.XmlNodeList, ByVal intXCol As Integer, ByVal intYCol1 As Integer, ByVal intYCol2 As Integer, ByVal intYCol3 As Integer, ByVal intChartWidth As Integer, ByVal intChartHeight As Integer, ByVal intPiePerimeter As Integer) As HtmlTable
      Dim intC As Integer = 0
      Dim intR As Integer = 0
      Dim objCustomHTMLTable As New HtmlTable
      Dim blnCreateTableHeadings As Boolean = True
      Dim objCustomHTMLRow As HtmlTableRow
      Dim objCustomHTMLCell As HtmlTableCell
      Dim strValue As String = String.Empty
      ' Clearing first ties the arraylists to this result set only.
      intNumData = 0
      Me.arrChartXData.Clear()
      Me.arrChartYData.Clear()
      Me.arrChartYData2.Clear()
      Me.arrChartYData3.Clear()

      ' blnCreateTableHeadings is True here, so row 0 is always the header row, which SetColumns
      ' relies on when it relabels Rows(0).
      If blnCreateTableHeadings Then
         objCustomHTMLTable.ID = "tblResults_" & id
         objCustomHTMLTable.Border = 1
         objCustomHTMLTable.CellSpacing = 0
         objCustomHTMLTable.CellPadding = 2
         objCustomHTMLTable.Width = "100%"
         objCustomHTMLTable.Attributes.Add("style", "background-color:White;width:100%;border-collapse:collapse;")
         objCustomHTMLRow = New HtmlTableRow
         objCustomHTMLRow.BgColor = "#cccccc"
         objCustomHTMLRow.BorderColor = "#cccccc"
         objCustomHTMLRow.Attributes.Add("class", "style1")
         For intC = 1 To intNumColumns
            objCustomHTMLCell = New HtmlTableCell
            objCustomHTMLCell.Align = "left"
            objCustomHTMLCell.VAlign = "top"
            objCustomHTMLCell.InnerHtml = objResultsDataSet.Tables(0).Columns((intC - 1)).ColumnName
            objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
         Next
         objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
      End If


      For intR = 1 To intNumRows
         intNumData += 1
         objCustomHTMLRow = New HtmlTableRow
         ' Every data row calls the client-side cmdSelect function when clicked.
         objCustomHTMLRow.Attributes.Add("onclick", "cmdSelect(this);")

         ' Odd-numbered data rows (first, third and so on) get the grey background, and even ones
         ' white.
         If intR Mod 2 <> 0 Then
            objCustomHTMLRow.BgColor = "#eeeeee"
            objCustomHTMLRow.BorderColor = "#cccccc"
         Else
            objCustomHTMLRow.BgColor = "#ffffff"
            objCustomHTMLRow.BorderColor = "#cccccc"
         End If
         objCustomHTMLRow.Attributes.Add("class", "style1")

         For intC = 1 To intNumColumns
            objCustomHTMLCell = New HtmlTableCell
            objCustomHTMLCell.Align = "left"
            objCustomHTMLCell.VAlign = "top"

            If Not IsDBNull(objResultsDataSet.Tables(0).Rows((intR - 1)).Item(intC - 1)) Then
               ' The cell value is converted to text implicitly. html and body tags are then
               ' stripped before ClientUtils.CheckForScript supplies the cell's HTML.
               strValue = objResultsDataSet.Tables(0).Rows((intR - 1)).Item(intC - 1)
               strValue = RemoveUnwantedTags(strValue)

               objCustomHTMLCell.InnerHtml = ClientUtils.CheckForScript(strValue)
            Else
               strValue = ""
            End If


            ' The chart capture below runs for every cell, null or not, so a null cell adds an
            ' empty string and the lists stay aligned with the rows. Chart column numbers are
            ' 1-based, matching intC.
            objCustomHTMLRow.Cells.Add(objCustomHTMLCell)

            'Chart Data
            If intXCol <> -1 Then
               'Add XValue to ChartXData arraylist
               If intC = intXCol Then
                  Me.arrChartXData.Add(strValue)
               End If
            End If

            If intYCol1 <> -1 Then
               'Add YValue to ChartYData arraylist
               If intC = intYCol1 Then
                  Me.arrChartYData.Add(strValue)
               End If
            End If

            If intYCol2 <> -1 Then
               'Add YValue to ChartYData2 arraylist
               If intC = intYCol2 Then
                  Me.arrChartYData2.Add(strValue)
               End If
            End If

            If intYCol3 <> -1 Then
               'Add YValue to ChartYData3 arraylist
               If intC = intYCol3 Then
                  Me.arrChartYData3.Add(strValue)
               End If
            End If


         Next
         objCustomHTMLTable.Rows.Add(objCustomHTMLRow)

      Next

      ' The totals row repeats the table settings used for the header and sums each column over
      ' all data rows.
      If blnTotalsRow Then
         objCustomHTMLTable.ID = "tblResults_" & id
         objCustomHTMLTable.Border = 1
         objCustomHTMLTable.CellSpacing = 0
         objCustomHTMLTable.CellPadding = 2
         objCustomHTMLTable.Width = "100%"
         objCustomHTMLTable.Attributes.Add("style", "background-color:White;width:100%;border-collapse:collapse;")
         objCustomHTMLRow = New HtmlTableRow
         objCustomHTMLRow.BgColor = "#cccccc"
         objCustomHTMLRow.BorderColor = "#cccccc"
         objCustomHTMLRow.Attributes.Add("class", "style1")
         Dim dblTotal As Double = 0
         Dim intRowCnt As Integer = 0

         For intC = 1 To intNumColumns
            objCustomHTMLCell = New HtmlTableCell
            objCustomHTMLCell.Align = "left"
            objCustomHTMLCell.VAlign = "top"
            dblTotal = 0
            For intRowCnt = 1 To intNumRows
               ' Only values that IsNumeric accepts are added; nulls and text add nothing, so a
               ' text column totals 0.
               If IsNumeric(objResultsDataSet.Tables(0).Rows((intRowCnt - 1)).Item(intC - 1)) Then
                  dblTotal = dblTotal + CDbl(objResultsDataSet.Tables(0).Rows((intRowCnt - 1)).Item(intC - 1))
               End If
            Next
            ' Without a Columns list, DisplayColumnTotal is False for every column, so Totals
            ' alone gives an empty grey row. FormatNumber with 0 decimals rounds; for example,
            ' 10.4 + 3.3 shows as 14.
            If DisplayColumnTotal(intC, blnCustomColumns, ColumnsNodes) Then
               objCustomHTMLCell.InnerHtml = FormatNumber(dblTotal, 0).ToString
            Else
               objCustomHTMLCell.InnerHtml = ""
            End If
            objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
         Next
         objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
         ' Counts the totals row so the caller's later row loops include it.
         intNumRows += 1
      End If

      Return objCustomHTMLTable

   End Function
   ''' <summary>
   ''' True only when a Columns child has a total attribute of TRUE in any case while C, the last id
   ''' attribute read, equals intColumn. Attributes are read in document order and C keeps the last
   ''' id across children, so the id must come before total on the element. For example, id="3"
   ''' total="true" marks column 3, while total="true" id="3" tests the id seen before it.
   ''' </summary>
   Public Function DisplayColumnTotal(ByVal intColumn As Integer, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As System.Xml.XmlNodeList) As Boolean
      Dim blnDisplayColumnTotal As Boolean = False
      ' loops through custom columns returns true or false
      Dim C As Integer = 0
      If blnCustomColumns Then
         For Each xml_Node As System.Xml.XmlNode In ColumnsNodes
            Dim CustomAttributes As System.Xml.XmlAttributeCollection = xml_Node.Attributes
            For Each CAtt As System.Xml.XmlAttribute In CustomAttributes
               If String.Compare(CAtt.Name, "id") = 0 Then
                  If IsNumeric(CAtt.InnerXml.ToString) Then C = CInt(CAtt.InnerXml.ToString)
               End If
               If String.Compare(CAtt.Name, "total") = 0 Then
                  If CAtt.InnerXml.ToUpper = "TRUE" Then
                     If C = intColumn Then
                        blnDisplayColumnTotal = True
                     End If
                  End If
               End If
            Next
         Next
      End If
      Return blnDisplayColumnTotal
   End Function
   ''' <summary>
   ''' This function will parse the multiple aggregate queries and store
   ''' them in a hashtable, keyed 0, 1, 2 ... for each query
   ''' </summary>
   Public Function Get_AggregateQueries(ByVal AggregateQueryNodes As System.Xml.XmlNodeList) As Hashtable
      Dim C As Integer = 0
      Dim myHt As New Hashtable
      myHt.Clear()
      ' loop through the aggregatenodes and add them to the hashtable
      C = 0
      For Each aggregatequerynode As System.Xml.XmlNode In AggregateQueryNodes
         ' Empty children are skipped without using a key, so keys stay contiguous from 0, and
         ' callers read them with Item(y) for y = 0 to Count - 1. With three children and an empty
         ' middle one, the keys are 0 and 1.
         If aggregatequerynode.InnerText <> "" Then
            myHt.Add(C, aggregatequerynode.InnerText)
            C += 1
         End If
      Next
      Return myHt
   End Function
   ''' <summary>
   ''' Returns the text of the Columns child whose id attribute equals intColumnID written in plain
   ''' digits, so id="03" never matches 3. It returns "" when none matches, which callers treat as
   ''' "use the result header". strName keeps the last non-empty text, so a matched child with no
   ''' text returns the label of an earlier child.
   ''' </summary>
   Public Function GetColumnName(ByVal intColumnID As Integer, ByVal intNumRows As Integer, ByVal ColumnsNodes As System.Xml.XmlNodeList) As String
      Dim strColumnName As String = String.Empty

      Dim strName As String = String.Empty
      For Each xml_Node As System.Xml.XmlNode In ColumnsNodes
         If xml_Node.InnerText <> "" Then
            strName = xml_Node.InnerText
         End If
         Dim CustomAttributes As System.Xml.XmlAttributeCollection = xml_Node.Attributes
         For Each CAtt As System.Xml.XmlAttribute In CustomAttributes
            If String.Compare(CAtt.Name, "id") = 0 Then
               If CAtt.InnerXml.ToUpper = intColumnID.ToString Then
                  strColumnName = strName
               End If
            End If

         Next
      Next
      Return strColumnName

   End Function
   ''' <summary>
   ''' Applies the Columns children by position, child n to table column n, after Add_Report_Table
   ''' has built the table. A child's text relabels the header. visible="false", width and align
   ''' change every row from the header through intNumRows, while prefix, suffix and href change
   ''' only rows 1 to intNumRows. The table needs at least as many columns as there are Columns
   ''' children, since each child indexes Cells(intC). Attributes are applied in document order, and
   ''' the method always returns True.
   ''' </summary>
   Public Function SetColumns(ByVal intNumRows As Integer, ByVal intNumColumns As Integer, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As System.Xml.XmlNodeList, ByRef objCustomHTMLTable As HtmlTable) As Boolean
      Dim i As Integer = 0
      Dim intC As Integer = 0
      If blnCustomColumns Then
         For Each xml_Node As System.Xml.XmlNode In ColumnsNodes
            If xml_Node.InnerText <> "" Then
               ' InnerText sets the label as plain text, so markup in the label is shown
               ' literally.
               objCustomHTMLTable.Rows(0).Cells(intC).InnerText = xml_Node.InnerText
            End If
            Dim CustomAttributes As System.Xml.XmlAttributeCollection = xml_Node.Attributes
            For Each CAtt As System.Xml.XmlAttribute In CustomAttributes
               If String.Compare(CAtt.Name, "visible") = 0 Then
                  If CAtt.InnerXml.ToUpper = "FALSE" Then
                     For i = 0 To intNumRows
                        objCustomHTMLTable.Rows(i).Cells(intC).Visible = False
                     Next
                  End If
               End If
               If String.Compare(CAtt.Name, "width") = 0 Then
                  If IsNumeric(CAtt.InnerXml) Then
                     For i = 0 To intNumRows
                        objCustomHTMLTable.Rows(i).Cells(intC).Width = CAtt.InnerXml.ToString
                     Next
                  End If
               End If
               If String.Compare(CAtt.Name, "align") = 0 Then
                  If CAtt.InnerXml.ToUpper = "LEFT" Or CAtt.InnerXml.ToUpper = "RIGHT" Or CAtt.InnerXml.ToUpper = "CENTER" Then
                     For i = 0 To intNumRows
                        objCustomHTMLTable.Rows(i).Cells(intC).Align = CAtt.InnerXml.ToString
                     Next
                  End If
               End If
               If String.Compare(CAtt.Name, "prefix") = 0 Then
                  If CAtt.InnerXml.ToUpper <> "" Then
                     If intNumRows > 0 Then
                        For i = 1 To intNumRows
                           objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml = CAtt.InnerXml.ToString & objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml
                        Next
                     End If
                  End If
               End If
               If String.Compare(CAtt.Name, "suffix") = 0 Then
                  If CAtt.InnerXml.ToUpper <> "" Then
                     If intNumRows > 0 Then
                        For i = 1 To intNumRows
                           objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml = objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml & CAtt.InnerXml.ToString
                        Next
                     End If
                  End If
               End If
               ' The link wraps the cell's current HTML. An href containing "javascript:" opens in
               ' the same window; all others get target _blank.
               If String.Compare(CAtt.Name, "href") = 0 Then
                  If CAtt.InnerXml.ToUpper <> "" Then
                     Dim r As Integer = 0
                     If intNumRows > 0 Then
                        For i = 1 To intNumRows
                           ' wrap the cell content in a link
                           If InStr(CAtt.InnerXml.ToString, "javascript:", CompareMethod.Text) > 0 Then
                              objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml = "<a href=" & Chr(34) & CAtt.InnerXml.ToString & Chr(34) & ">" & objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml & "</a>"
                           Else
                              objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml = "<a href=" & Chr(34) & CAtt.InnerXml.ToString & Chr(34) & " target=" & Chr(34) & "_blank" & Chr(34) & ">" & objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml & "</a>"
                           End If

                           ' [DATAn] tokens, now inside the link, are replaced case-insensitively
                           ' with the current HTML of column n in the same row. For example,
                           ' [DATA1] takes the first cell's HTML, including any prefix or link
                           ' already applied to it.
                           For r = 1 To intNumColumns
                              objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml = Replace(objCustomHTMLTable.Rows(i).Cells(intC).InnerHtml, "[DATA" & r.ToString & "]", objCustomHTMLTable.Rows(i).Cells(r - 1).InnerHtml, 1, -1, CompareMethod.Text)
                           Next

                        Next
                     End If
                  End If
               End If
            Next
            intC += 1
         Next
      End If

      Return True

   End Function
   ''' <summary>
   ''' Returns True, meaning reject, when the text contains any listed keyword followed by a space,
   ''' matched case-insensitively anywhere in the string. Every whitespace character is first turned
   ''' into a space, so "exec" followed by a tab or newline matches too. Nothing is treated as empty
   ''' and returns False. The match is a plain substring test, so a keyword that ends a longer word
   ''' and is followed by a space also matches.
   ''' </summary>
   Public Shared Function QueryCheck(ByVal strQuery As String) As Boolean
      Dim strReserved As String = String.Empty
      Dim blnFail As Boolean = False
      strReserved = System.Text.RegularExpressions.Regex.Replace(If(strQuery, ""), "\s", " ")
      If InStr(strReserved, "DELETE ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "UPDATE ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "INSERT ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "APPEND ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "DROP ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "TRUNCATE ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "EXEC ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "EXECUTE ", CompareMethod.Text) <> 0 Then blnFail = True
      If InStr(strReserved, "MERGE ", CompareMethod.Text) <> 0 Then blnFail = True
      Return blnFail
   End Function
   ''' <summary>
   ''' Runs the parameters query as plain text on a new database object and returns every result
   ''' set; Custom_Query reads only the first table.
   ''' </summary>
   Public Function GetQueryParameters(ByVal strParametersQuery As String) As DataSet
      Dim objSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(Me.strConnect)

      Return objSqlDatabase.ExecuteDataSet(Data.CommandType.Text, strParametersQuery)

   End Function
   ''' <summary>
   ''' Replaces [QPARAMn] tokens, case-insensitively, with column n - 1 of row intQueryItem of the
   ''' parameters result. For example, a row ("North", 5) turns [QPARAM1] into North and [qparam2]
   ''' into 5. Tokens for null columns, and all tokens when there is no parameters query, are left
   ''' unchanged. intQueryItem must be a row index that exists.
   ''' </summary>
   Public Function ReplaceQueryParameters(ByVal blnAvailableParametersQuery As Boolean, ByVal objQueryParameters As DataSet, ByVal intQueryItem As Integer, ByVal strSourceString As String, Optional ByVal blnSQL As Boolean = False) As String
      ' In a query (blnSQL) the value's quotes are doubled, as [FREETEXT1]'s are, so it stays inside the query's quoted text.
      Dim i As Integer = 0
      Dim strSearchString As String = String.Empty
      Dim strReplacementValue As String = String.Empty
      strReplacementValue = strSourceString

      If blnAvailableParametersQuery Then
         For i = 0 To objQueryParameters.Tables(0).Columns.Count - 1
            If Not IsDBNull(objQueryParameters.Tables(0).Rows(intQueryItem).Item(i)) Then
               strSearchString = "[QPARAM" & (i + 1).ToString & "]"
               ' The value is converted to text implicitly, so numbers and dates take the server
               ' culture's format.
               strReplacementValue = objQueryParameters.Tables(0).Rows(intQueryItem).Item(i)
               If blnSQL Then strReplacementValue = Replace(strReplacementValue, "'", "''")
               strSourceString = Replace(strSourceString, strSearchString, strReplacementValue, 1, -1, CompareMethod.Text)
            End If
         Next
      End If

      Return strSourceString

   End Function
   ''' <summary>
   ''' Removes only the exact tags &lt;html&gt;, &lt;/html&gt;, &lt;body&gt; and &lt;/body&gt;, in
   ''' any letter case. A tag with attributes, such as a body tag with a class, is left in place.
   ''' </summary>
   Public Function RemoveUnwantedTags(ByVal strSourceData As String) As String
      Dim strTempReturnData As String = String.Empty

      'remove HTML and BODY tags
      strTempReturnData = Replace(strSourceData, "<html>", "", 1, -1, CompareMethod.Text)
      strTempReturnData = Replace(strTempReturnData, "</html>", "", 1, -1, CompareMethod.Text)
      strTempReturnData = Replace(strTempReturnData, "<body>", "", 1, -1, CompareMethod.Text)
      strTempReturnData = Replace(strTempReturnData, "</body>", "", 1, -1, CompareMethod.Text)


      Return strTempReturnData
   End Function
End Class
