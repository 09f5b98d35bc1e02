' Builds a report page from an XML report definition. First the definition text has its
' placeholder tokens filled from the posted parameters, the session user and the global settings,
' and then it is parsed as XML. For each Report element, the SQL is run and the result is rendered
' as an HTML table, with an optional chart drawn by one of three engines. An optional
' ParametersQuery returns rows that drive repeated passes over the Report elements, and each pass
' substitutes that row's values. Output goes into plcReport1 or plcReport2 depending on blnPrint.
' Client-side chart definitions build up as JSON in hdnClientChartData, which is cleared before
' the passes and closed after them.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.Threading
Imports System.Xml
Imports System.Drawing.Color
Imports System.Data.Common
Imports System.Web.UI.DataVisualization.Charting
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports AlreRen.belroLor.Library

Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page

#Region "Custom Query Generator"

    ''' <summary>
    ''' Returns True when the report was built. It returns False when the user is not in the queue
    ''' named by strParam(1) (SysMsg is set), when the definition is not well-formed XML (SysMsg is
    ''' left unchanged), when QueryCheck flags a query, when a [QPARAM] token is left unresolved, or
    ''' when running a query throws. strParam is read at indexes 1 to 18, so it needs at least 19
    ''' elements. On return, strReportName holds the processed Title text of the last Report whose
    ''' query ran.
    ''' </summary>
    Public Function Custom_Query(intReportID As Integer, strFreeText As String, strStartDate1 As String, strEndDate1 As String, strParam() As String, strReport As String, ByRef strReportName As String, ByRef SysMsg As String) As Boolean

        Dim i
        Dim blnQueryStatus As Boolean = False
        Dim strSQLString As String = String.Empty
        Dim intParamPosition As Integer = 0
        Dim intReportCounter As Integer = 0
        Dim intColumnCounter As Integer = 0
        Dim intQueryParamCount As Integer = 0
        Dim intTotalRows As Integer = 0
        Dim strChartType As String = String.Empty
        Dim intSeriesCounter As Integer = 0
        Dim intChartXColumn As Integer = -1
        ' Ten Y-axis column slots, indexes 0 to 9. They map to the ycol1 to ycol10 chart
        ' attributes, and -1 means the slot is unset.
        Dim intChartYColumn(9) As Integer
        Dim intChartWidth As Integer = -1
        Dim intChartHeight As Integer = -1
        Dim intPiePerimeter As Integer = -1
        Dim strReportHeader As String = String.Empty
        Dim strReportFooter As String = String.Empty
        Dim strReportTitle As String = String.Empty
        Dim strSubReportQuery As String = String.Empty
        Dim strReportSeq As String = String.Empty
        Dim strChartTitleX As String = String.Empty
        Dim strChartTitleY As String = String.Empty
        Dim strRowHeading As String = String.Empty
        Dim strColumnHeading As String = String.Empty
        Dim blnTotalRows As Boolean = False
        Dim blnTotalColumns As Boolean = False
        Dim blnCustomColumns As Boolean = False
        Dim blnAggregateQuery As Boolean = False
        Dim xmlReportSQL As New XmlDocument
        Dim strDateFormat As String = String.Empty
        Dim blnSubReports As Boolean = False
        Dim blnForce3D As Boolean = False
        Dim dsParameters As New DataSet
        Dim blnUseParamsQuery As Boolean = False
        Dim hshParams As New Hashtable
        Dim blnParamQuery As Boolean = False
        Dim objDateFormatTools As New DateFormatTools(strConnect)

        objDateFormatTools.Region = oGlobalSettings.Region
        blnQueryStatus = True
        Dim blnTotalsRequired
        Dim intQueryCount As Integer = 0

        'Do basic filtering of invalid syntax
        strReport = Replace(strReport, "&gt;", ">")
        strReport = Replace(strReport, "&lt;", "<")
        strReport = Replace(strReport, "&quot;", """")

        ' The HTML entity decoding above runs before CheckForScript, so CheckForScript sees real
        ' angle brackets and quotes rather than their escaped forms.
        strFreeText = ClientUtils.CheckForScript(strFreeText)

        strReport = ClientUtils.CheckForScript(strReport)
        ' The aliased versaScript tags become real script tags only after CheckForScript has
        ' processed the text. The first two replacements are case-sensitive. The third is
        ' case-insensitive (vbTextCompare, starting at 1, count -1 meaning all), so "VersaScript:"
        ' becomes "JavaScript:" while "<VersaScript" is left as it is.
        strReport = Replace(strReport, "<versaScript", "<script")
        strReport = Replace(strReport, "</versaScript>", "</script>")
        strReport = Replace(strReport, "versaScript:", "JavaScript:", 1, -1, vbTextCompare)

        ' The free text is placed inside SQL string literals and inside XML that is parsed later,
        ' so quotes are doubled first and then XML-escaped. For example, "O'Brien & Co" becomes
        ' "O''Brien & Co" and then "O&apos;&apos;Brien &amp; Co"; after parsing, InnerText reads
        ' it back as "O''Brien & Co".
        strReport = Replace(strReport, "[FREETEXT1]", System.Security.SecurityElement.Escape(Replace(strFreeText, "'", "''")))

        ' Access gate: parameter 1 names the queue, and no token substitution happens unless the
        ' current user belongs to it.
        If IsUserMemberOfQueue(strParam(1)) = True Then

            intParamPosition = 1
            ' Each pass replaces "[PARAMn]" with strParam(n) and "[PARAMTEXTn]" with the posted
            ' field hdnParamTextn passed through XMLSafe. The closing bracket is part of each
            ' token, so replacing "[PARAM1]" leaves "[PARAM10]" to "[PARAM18]" untouched.
            For intParamPosition = 1 To 18
                ' Parameter 5 gets special handling. The first of the tags <CallStatus>,
                ' <ProblemStatus> and <ChangeRequestStatus> found in the definition (matched
                ' case-insensitively, in that order) picks the table. For that table, the values
                ' "100" and "0" are swapped for a subquery over its ID column; any other value is
                ' substituted unchanged.
                If intParamPosition = 5 Then
                    If InStr(strReport, "<CallStatus>", CompareMethod.Text) > 0 Then
                        If strParam(5) = "100" Then
                            strParam(5) = "SELECT tbl_CallStatus.CallStatusID FROM tbl_CallStatus WHERE tbl_CallStatus.CallStatusID IN (1,2,4,7) OR tbl_CallStatus.CallStatusID BETWEEN -100 AND 0"
                        End If
                        If strParam(5) = "0" Then
                            strParam(5) = "SELECT tbl_CallStatus.CallStatusID FROM tbl_CallStatus"
                        End If
                    ElseIf InStr(strReport, "<ProblemStatus>", CompareMethod.Text) > 0 Then
                        If strParam(5) = "100" Then
                            strParam(5) = "SELECT tbl_ProblemStatus.ProblemStatusID FROM tbl_ProblemStatus WHERE tbl_ProblemStatus.ProblemStatusID IN (1,2,4,7) OR tbl_ProblemStatus.ProblemStatusID BETWEEN -100 AND 0"
                        End If
                        If strParam(5) = "0" Then
                            strParam(5) = "SELECT tbl_ProblemStatus.ProblemStatusID FROM tbl_ProblemStatus"
                        End If
                    ElseIf InStr(strReport, "<ChangeRequestStatus>", CompareMethod.Text) > 0 Then
                        If strParam(5) = "100" Then
                            strParam(5) = "SELECT tbl_ChangeRequestStatus.ChangeRequestStatusID FROM tbl_ChangeRequestStatus WHERE tbl_ChangeRequestStatus.ChangeRequestStatusID IN (1,2,4,7) OR tbl_ChangeRequestStatus.ChangeRequestStatusID BETWEEN -100 AND 0"
                        End If
                        If strParam(5) = "0" Then
                            strParam(5) = "SELECT tbl_ChangeRequestStatus.ChangeRequestStatusID FROM tbl_ChangeRequestStatus"
                        End If
                    End If
                End If
                strReport = Replace(strReport, "[PARAM" & intParamPosition.ToString & "]", strParam(intParamPosition))
                strReport = Replace(strReport, "[PARAMTEXT" & intParamPosition.ToString & "]", XMLSafe(Request.Form("hdnParamText" & intParamPosition.ToString)))
            Next
        Else
            SysMsg = "<p class=""heading2"">Permission Denied!<br /><br /></p><p class=""style1"">You are not a member of selected " & CStr(oGlobalSettings.SysLabels.Item("SysLabel8")) & ".<br /></p>"
            Return False
        End If

        '------------------------------------------------

        If Not IsNothing(Session("HD_USER")) Then
            ' With a session user, the user ID is inserted as is, while email and region go
            ' through XMLSafe. Only the email token is matched case-insensitively in this branch.
            strReport = Replace(strReport, "[SYSUSERID]", CType(Session("HD_USER"), UserDetails).UserID)
            strReport = Replace(strReport, "[SYSUSEREMAIL]", XMLSafe(CType(Session("HD_USER"), UserDetails).Email), , , vbTextCompare)
            strReport = Replace(strReport, "[SYSUSERCULTURE]", XMLSafe(CType(Session("HD_USER"), UserDetails).UserRegion))
        Else
            ' Without a session user, the ID token becomes -1, the email token becomes empty, and
            ' the culture token takes the current thread's UI culture name.
            strReport = Replace(strReport, "[SYSUSERID]", -1, , , vbTextCompare)
            strReport = Replace(strReport, "[SYSUSEREMAIL]", "", , , vbTextCompare)
            strReport = Replace(strReport, "[SYSUSERCULTURE]", XMLSafe(Thread.CurrentThread.CurrentUICulture.Name))
        End If

        ReplaceCRMTags(strReport)
        ' [BASEURL] is matched case-insensitively, and the base URL is XML-escaped before
        ' insertion.
        strReport = Replace(strReport, "[BASEURL]", XMLSafe(oGlobalSettings.belroLorURL), , , CompareMethod.Text)
        ReplaceSystemLabels(strReport)


        'CUSTOM ACCESS AUDIT WRITE
        If oGlobalSettings.UserAccessAudit = True Then
            ' The audit entry records the fully substituted definition before it is parsed. When
            ' UserAccessAudit is on, Session("HD_USER") must hold a user, because its UserID is
            ' read directly here.
            oSecurityCheck.SetUserAccessAudit((CType(Session("HD_USER"), UserDetails).UserID), intReportID, 6, 0, 0, strReport)
        End If

        Try
            ' Any parse failure ends the method with False and no SysMsg. Everything below depends
            ' on xmlReportSQL being loaded.
            xmlReportSQL.LoadXml(strReport)
        Catch ex As Exception
            blnQueryStatus = False
            Return blnQueryStatus
        End Try


        Try
            ' If there is no DateFormat element, Item(0) is Nothing and reading InnerXml throws,
            ' so the catch falls back to the current UI culture's short date pattern.
            strDateFormat = xmlReportSQL.GetElementsByTagName("DateFormat").Item(0).InnerXml
        Catch
            strDateFormat = Thread.CurrentThread.CurrentUICulture.DateTimeFormat.ShortDatePattern
        End Try

        'Read Report Header

        Try
            ' If any step throws, the whole header is discarded rather than shown partly
            ' substituted. The literal "<[CDATA[" and "]]>" sequences are removed from the markup
            ' before the tokens are replaced.
            strReportHeader = xmlReportSQL.GetElementsByTagName("ReportHeader").Item(0).InnerXml
            strReportHeader = Replace(strReportHeader, "<[CDATA[", "", , , vbTextCompare)
            strReportHeader = Replace(strReportHeader, "]]>", "", , , vbTextCompare)

            strReportHeader = Replace(strReportHeader, "[NOW]", Format(Now, strDateFormat))
            ' [TODAY] uses only the part of the date format before the first space. For example,
            ' "dd/MM/yyyy HH:mm" gives "dd/MM/yyyy", so the time is left out.
            strReportHeader = Replace(strReportHeader, "[TODAY]", Format(Now, strDateFormat.Split(" ")(0)))

            If IsDate(strStartDate1) Then
                ' The date is rebuilt from its year, month and day, so any time part is dropped
                ' before formatting. If strStartDate1 is not a valid date, the token stays in the
                ' text.
                strReportHeader = Replace(strReportHeader, "[STARTDATE1]", Format(New Date(Year(CDate(strStartDate1)), Month(CDate(strStartDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strStartDate1))), strDateFormat))
            End If
            If IsDate(strEndDate1) Then
                strReportHeader = Replace(strReportHeader, "[ENDDATE1]", Format(New Date(Year(CDate(strEndDate1)), Month(CDate(strEndDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strEndDate1))), strDateFormat))
            End If
        Catch
            strReportHeader = ""
        End Try

        Try
            ' The report title gets the same CDATA stripping and date-token treatment as the
            ' header. Any failure leaves the title empty.
            strReportTitle = xmlReportSQL.GetElementsByTagName("ReportTitle").Item(0).InnerXml
            strReportTitle = Replace(strReportTitle, "<[CDATA[", "", , , vbTextCompare)
            strReportTitle = Replace(strReportTitle, "]]>", "", , , vbTextCompare)

            strReportTitle = Replace(strReportTitle, "[NOW]", Format(Now, strDateFormat))
            strReportTitle = Replace(strReportTitle, "[TODAY]", Format(Now, strDateFormat.Split(" ")(0)))

            If IsDate(strStartDate1) Then
                strReportTitle = Replace(strReportTitle, "[STARTDATE1]", Format(New Date(Year(CDate(strStartDate1)), Month(CDate(strStartDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strStartDate1))), strDateFormat))
            End If
            If IsDate(strEndDate1) Then
                strReportTitle = Replace(strReportTitle, "[ENDDATE1]", Format(New Date(Year(CDate(strEndDate1)), Month(CDate(strEndDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strEndDate1))), strDateFormat))
            End If
        Catch
            strReportTitle = ""
        End Try

        'Read Report Footer

        Try
            ' The footer is processed like the header and title, and it is emitted only after all
            ' passes are done.
            strReportFooter = xmlReportSQL.GetElementsByTagName("ReportFooter").Item(0).InnerXml
            strReportFooter = Replace(strReportFooter, "<[CDATA[", "", , , vbTextCompare)
            strReportFooter = Replace(strReportFooter, "]]>", "", , , vbTextCompare)

            strReportFooter = Replace(strReportFooter, "[NOW]", Format(Now, strDateFormat))
            strReportFooter = Replace(strReportFooter, "[TODAY]", Format(Now, strDateFormat.Split(" ")(0)))

            If IsDate(strStartDate1) Then
                strReportFooter = Replace(strReportFooter, "[STARTDATE1]", Format(New Date(Year(CDate(strStartDate1)), Month(CDate(strStartDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strStartDate1))), strDateFormat))
            End If
            If IsDate(strEndDate1) Then
                strReportFooter = Replace(strReportFooter, "[ENDDATE1]", Format(New Date(Year(CDate(strEndDate1)), Month(CDate(strEndDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strEndDate1))), strDateFormat))
            End If
        Catch
            strReportFooter = ""
        End Try

        'Read Parameters Query

        Try
            ' The parameters query uses InnerText, so markup is dropped. Its date tokens use fixed
            ' "yyyy-MM-dd" formats rather than the display format, because the text is SQL. Start
            ' and end dates are inserted as received.
            strSubReportQuery = xmlReportSQL.GetElementsByTagName("ParametersQuery").Item(0).InnerText

            strSubReportQuery = Replace(strSubReportQuery, "[NOW]", Format(Now, "yyyy-MM-dd HH:mm:ss"))
            strSubReportQuery = Replace(strSubReportQuery, "[TODAY]", Format(Now, "yyyy-MM-dd"))

            If IsDate(strStartDate1) Then
                strSubReportQuery = Replace(strSubReportQuery, "[STARTDATE1]", strStartDate1)
            End If
            If IsDate(strEndDate1) Then
                strSubReportQuery = Replace(strSubReportQuery, "[ENDDATE1]", strEndDate1)
            End If
        Catch
            strSubReportQuery = ""
        End Try

        '---------------------

        intQueryCount = 1
        blnParamQuery = False

        ' The parameters query decides how many passes run. For example, 3 rows give 3 passes, and
        ' each pass can render the Report elements again with that row's values. No rows, or no
        ' query at all, gives one pass with blnParamQuery left False. A flagged query fails the
        ' whole report.
        If Not strSubReportQuery = "" Then
            If QueryCheck(strSubReportQuery) = True Then
                blnQueryStatus = False
                Return blnQueryStatus
            End If
            dsParameters = GetQueryParameters(strSubReportQuery)
            intQueryCount = dsParameters.Tables(0).Rows.Count
            If intQueryCount = 0 Then
                intQueryCount = 1
            Else
                blnParamQuery = True
            End If
        End If

        ' The header is added as a Literal, so its markup is written to the page unchanged.
        If Not strReportHeader = "" Then
            Dim objReportHeadLiteral As New Literal
            objReportHeadLiteral.Text = strReportHeader
            If blnPrint = False Then
                plcReport1.Controls.Add(objReportHeadLiteral)
            Else
                plcReport2.Controls.Add(objReportHeadLiteral)
            End If
        End If

        If Not String.IsNullOrWhiteSpace(strReportTitle) Then
            ' A title that already contains a closing div is emitted as raw markup. Otherwise it
            ' is wrapped in a div with the reportTitle class.
            If strReportTitle.ToLower.IndexOf("</div>") <> -1 Then
                Dim objReportTitleLiteral As New Literal
                objReportTitleLiteral.Text = strReportTitle
                If blnPrint = False Then
                    plcReport1.Controls.Add(objReportTitleLiteral)
                Else
                    plcReport2.Controls.Add(objReportTitleLiteral)
                End If
            Else
                Dim objReportTitleDiv As New System.Web.UI.HtmlControls.HtmlGenericControl
                With objReportTitleDiv
                    .TagName = "DIV"
                    .Attributes.Add("class", "reportTitle")
                    .InnerHtml = strReportTitle
                End With
                If blnPrint = False Then
                    plcReport1.Controls.Add(objReportTitleDiv)
                Else
                    plcReport2.Controls.Add(objReportTitleDiv)
                End If
            End If
        End If

        ' Cleared before the passes, so each call builds the client chart JSON from scratch. The
        ' first chart opens the wrapper object, and the end of the method closes it.
        hdnClientChartData.Value = ""

        ' In Visual Basic, the For bound is evaluated once when the loop starts. Reassigning
        ' intQueryCount later, in the aggregate loops, does not change how many passes run.
        For intQueryCounter = 1 To intQueryCount

            Dim xnList As XmlNodeList
            ' GetElementsByTagName matches Report elements at any depth, in document order.
            ' intReportCounter restarts at 0 on each pass, so together with the pass number it
            ' identifies each rendered report.
            xnList = xmlReportSQL.GetElementsByTagName("Report")
            intReportCounter = 0

            For Each xn As XmlNode In xnList

                Dim objReportHead As New System.Web.UI.HtmlControls.HtmlGenericControl
                With objReportHead
                    .TagName = "DIV"
                    .Attributes.Add("class", "reportPanel")
                End With

                ' Per-Report defaults: the table is shown, there is no chart, no totals, no custom
                ' columns and no sub reports. The chart type is BAR and the engine is 2, which the
                ' engine switch further down routes to the server-side Chart control branch.
                blnCustomColumns = False
                blnSubReports = False
                blnTabularData = True
                blnChartData = False
                blnTotalRows = False
                blnTotalColumns = False
                blnAggregateQuery = False
                blnUseParamsQuery = False

                strChartType = "BAR"
                intChartEngine = 2

                Dim SubReportQueryList As XmlNodeList = Nothing
                Dim TableAttribs As XmlAttributeCollection = Nothing
                Dim ColumnsList As XmlNodeList = Nothing
                Dim ColumnsSubList As XmlNodeList = Nothing
                Dim ReportChildNodes As XmlNodeList
                ReportChildNodes = xn.ChildNodes

                ' Child element names are compared case-sensitively, so only the exact names below
                ' take effect. Properties are applied in document order as each child node is
                ' read.
                For Each Prop As XmlNode In ReportChildNodes

                    'Check to see if Params Query will be used
                    If String.Compare(Prop.Name, "UseParametersQuery") = 0 Then
                        If Prop.InnerText.ToUpper = "TRUE" Then
                            blnUseParamsQuery = True
                        Else
                            blnUseParamsQuery = False
                        End If
                    End If

                    'Get Report Title and Heading

                    If String.Compare(Prop.Name, "Title") = 0 Then
                        ' i holds this Report's title for the current pass. Query-parameter values
                        ' for row intQueryCounter - 1 are substituted first, and then the date
                        ' tokens are formatted with the display date format.
                        i = Prop.InnerXml
                        i = Replace(i, "<[CDATA[", "", , , vbTextCompare)
                        i = Replace(i, "]]>", "", , , vbTextCompare)

                        i = ReplaceQueryParameters(blnParamQuery, dsParameters, intQueryCounter - 1, i)

                        i = Replace(i, "[NOW]", Format(Now, strDateFormat))
                        i = Replace(i, "[TODAY]", Format(Now, strDateFormat.Split(" ")(0)))

                        If IsDate(strStartDate1) Then
                            i = Replace(i, "[STARTDATE1]", Format(New Date(Year(CDate(strStartDate1)), Month(CDate(strStartDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strStartDate1))), strDateFormat))
                        End If
                        If IsDate(strEndDate1) Then
                            i = Replace(i, "[ENDDATE1]", Format(New Date(Year(CDate(strEndDate1)), Month(CDate(strEndDate1)), Microsoft.VisualBasic.DateAndTime.Day(CDate(strEndDate1))), strDateFormat))
                        End If

                    End If

                    'Show tabular data?

                    If String.Compare(Prop.Name, "Table") = 0 Then
                        If Prop.InnerText.ToUpper = "TRUE" Then
                            blnTabularData = True

                            ' The position attribute sets where the table sits relative to the
                            ' chart. If it is missing and no order has been set yet, the default
                            ' is ABOVE.
                            TableAttribs = xn("Table").Attributes
                            For Each TableAttrib As XmlAttribute In TableAttribs
                                If String.Compare(TableAttrib.Name, "position") = 0 Then
                                    strTabularOrder = TableAttrib.InnerText
                                End If
                            Next
                            If strTabularOrder = "" Then
                                strTabularOrder = "ABOVE"
                            End If

                        Else
                            blnTabularData = False
                        End If
                    End If

                    'Get Report SQL

                    If String.Compare(Prop.Name, "Query") = 0 Then
                        ' A query that QueryCheck flags stops the whole report with False, even if
                        ' earlier Reports have already been rendered.
                        strSQLString = Prop.InnerText
                        If QueryCheck(strSQLString) = True Then
                            blnQueryStatus = False
                            Return blnQueryStatus
                        End If

                    End If

                    'Get Aggregate Report SQL
                    If String.Compare(Prop.Name, "AggregateQuery") = 0 Then
                        ' The aggregate queries come back in a Hashtable that is read with keys 0
                        ' to Count - 1. If there are none, the Report falls back to the
                        ' single-query path; otherwise every aggregate query must pass QueryCheck.
                        SubReportQueryList = xn("AggregateQuery").ChildNodes
                        blnAggregateQuery = True
                        hshParams.Clear()
                        hshParams = Get_AggregateQueries(SubReportQueryList)
                        If hshParams.Count = 0 Then
                            blnAggregateQuery = False
                        Else
                            For intQueryCount = 0 To hshParams.Count - 1
                                strSQLString = hshParams.Item(intQueryCount)
                                If QueryCheck(strSQLString) = True Then
                                    blnQueryStatus = False
                                    SysMsg = "Invalid Aggregate Query"
                                    Return blnQueryStatus
                                End If
                            Next
                        End If
                    End If

                    'Totals

                    If String.Compare(Prop.Name, "Totals") = 0 Then
                        ' The Totals attribute names and the value "visible" must match exactly.
                        ' Headings are kept even when the rows and columns attributes are absent.
                        If Prop.InnerText.ToUpper = "TRUE" Then
                            Dim SubListAttribs = Prop.Attributes
                            For Each SubListAttrib As XmlAttribute In SubListAttribs

                                If String.Compare(SubListAttrib.Name, "rowheading") = 0 Then
                                    strRowHeading = SubListAttrib.InnerText
                                End If
                                If String.Compare(SubListAttrib.Name, "columnheading") = 0 Then
                                    strColumnHeading = SubListAttrib.InnerText
                                End If

                                If String.Compare(SubListAttrib.Name, "rows") = 0 Then
                                    If String.Compare(SubListAttrib.InnerText, "visible") = 0 Then
                                        blnTotalRows = True
                                    End If
                                End If
                                If String.Compare(SubListAttrib.Name, "columns") = 0 Then
                                    If String.Compare(SubListAttrib.InnerText, "visible") = 0 Then
                                        blnTotalColumns = True
                                    End If
                                End If
                            Next
                        Else
                            blnTotalRows = False
                            blnTotalColumns = False
                        End If
                    End If

                    'Custom Columns

                    If String.Compare(Prop.Name, "Columns") = 0 Then

                        ' Custom column definitions are kept as the child nodes of Columns and
                        ' later passed to SetColumns, SetTotals and AddSeries.
                        ColumnsList = xn("Columns").ChildNodes

                        blnCustomColumns = True
                    End If

                    'Sub Reports

                    If String.Compare(Prop.Name, "SubReport") = 0 Then

                        ' The child nodes of SubReport are passed to GetSubReport after the table
                        ' is built.
                        ColumnsSubList = xn("SubReport").ChildNodes

                        blnSubReports = True
                    End If

                    'Chart Data Setting

                    If String.Compare(Prop.Name, "ChartData") = 0 Then

                        ' Every ChartData element resets all chart settings to -1 or empty first,
                        ' so values from an earlier Report do not carry over. A table with no
                        ' order set yet is placed BELOW the chart.
                        intChartXColumn = -1
                        For intYAxis = 0 To 9
                            intChartYColumn(intYAxis) = -1
                        Next
                        intChartWidth = -1
                        intChartHeight = -1
                        intPiePerimeter = -1
                        strChartTitleX = ""
                        strChartTitleY = ""
                        blnForce3D = False

                        If Prop.InnerText.ToUpper = "TRUE" Then
                            blnChartData = True
                            If strTabularOrder = "" Then
                                strTabularOrder = "BELOW"
                            End If
                        Else
                            blnChartData = False
                        End If

                        Dim ChartAttribs = Prop.Attributes
                        Dim ChartAttrib As XmlAttribute
                        For Each ChartAttrib In ChartAttribs
                            ' Names such as engine, xcol and width are matched case-sensitively.
                            ' enable3d, xaxislabel and yaxislabel are lowercased and trimmed
                            ' first, so "Enable3D" is accepted but "XCol" is not. Numeric values
                            ' must pass IsNumeric, and CType rounds fractional input, so "3.5"
                            ' becomes 4.
                            If String.Compare(ChartAttrib.Name, "engine") = 0 Then
                                If IsNumeric(ChartAttrib.InnerText) Then
                                    intChartEngine = CType(ChartAttrib.InnerText, Integer)
                                End If
                            End If
                            If String.Compare(ChartAttrib.Name, "stacked") = 0 Then
                                If String.Compare(ChartAttrib.InnerText.ToLower.Trim, "true") = 0 Then
                                    blnStackChart = True
                                End If
                            End If
                            If String.Compare(ChartAttrib.Name.ToLower.Trim, "enable3d") = 0 Then
                                If String.Compare(ChartAttrib.InnerText.ToLower.Trim, "true") = 0 Then
                                    blnForce3D = True
                                End If
                            End If
                            If String.Compare(ChartAttrib.Name.ToLower.Trim, "xaxislabel") = 0 Then
                                strChartTitleX = ChartAttrib.InnerText.Trim
                            End If
                            If String.Compare(ChartAttrib.Name.ToLower.Trim, "yaxislabel") = 0 Then
                                strChartTitleY = ChartAttrib.InnerText.Trim
                            End If
                            If String.Compare(ChartAttrib.Name, "xcol") = 0 Then
                                If IsNumeric(ChartAttrib.InnerText) Then
                                    intChartXColumn = CType(ChartAttrib.InnerText, Integer)
                                End If
                            End If
                            ' Both "ycol" and "ycol1" fill slot 0, and "ycolN" for N from 2 to 10
                            ' fills slot N - 1. For example, ycol3="4" sets intChartYColumn(2) to
                            ' 4.
                            If (String.Compare(ChartAttrib.Name, "ycol") = 0) Or (String.Compare(ChartAttrib.Name, "ycol1") = 0) Then
                                If IsNumeric(ChartAttrib.InnerText) Then
                                    intChartYColumn(0) = CType(ChartAttrib.InnerText, Integer)
                                End If
                            End If
                            For x = 2 To 10
                                If String.Compare(ChartAttrib.Name, "ycol" & x.ToString) = 0 Then
                                    If IsNumeric(ChartAttrib.InnerText) Then
                                        intChartYColumn(x - 1) = CType(ChartAttrib.InnerText, Integer)
                                    End If
                                End If
                            Next
                            If String.Compare(ChartAttrib.Name, "width") = 0 Then
                                If IsNumeric(ChartAttrib.InnerText) Then
                                    intChartWidth = CType(ChartAttrib.InnerText, Integer)
                                End If
                            End If
                            If String.Compare(ChartAttrib.Name, "height") = 0 Then
                                If IsNumeric(ChartAttrib.InnerText) Then
                                    intChartHeight = CType(ChartAttrib.InnerText, Integer)
                                End If
                            End If
                            If String.Compare(ChartAttrib.Name, "perimeter") = 0 Then
                                If IsNumeric(ChartAttrib.InnerText) Then
                                    intPiePerimeter = CType(ChartAttrib.InnerText, Integer)
                                End If
                            End If
                            If String.Compare(ChartAttrib.Name, "type") = 0 Then
                                strChartType = ChartAttrib.InnerText
                            End If

                        Next

                        ' Each engine has its own list of allowed types, and anything else becomes
                        ' BAR. Engine 1 always uses BAR. For example, "DONUT" is kept on engine 3
                        ' but becomes BAR on engine 2, and "FUNNEL" is allowed only on the Case
                        ' Else engines.
                        Select Case intChartEngine
                            Case 1

                                strChartType = "BAR"

                            Case 3

                                If strChartType.ToUpper <> "BAR" _
                                    And strChartType.ToUpper <> "PIE" _
                                    And strChartType.ToUpper <> "DONUT" _
                                    And strChartType.ToUpper <> "COLUMN" _
                                    And strChartType.ToUpper <> "AREA" _
                                    And strChartType.ToUpper <> "LINE" _
                                    And strChartType.ToUpper <> "SCATTER" _
                                    And strChartType.ToUpper <> "SPARKLINE" Then
                                    strChartType = "BAR"
                                End If

                            Case Else
                                If strChartType.ToUpper <> "BAR" _
                                    And strChartType.ToUpper <> "PIE" _
                                    And strChartType.ToUpper <> "COLUMN" _
                                    And strChartType.ToUpper <> "LINE" _
                                    And strChartType.ToUpper <> "FUNNEL" Then
                                    strChartType = "BAR"
                                End If

                        End Select

                    End If

                    ' On passes after the first, this check runs after each child node. A Report
                    ' is repeated only if its first child is UseParametersQuery set to TRUE;
                    ' otherwise the SQL is cleared and the Report renders nothing in that pass.
                    If blnUseParamsQuery = False And intQueryCounter > 1 Then
                        strSQLString = ""
                        Exit For
                    End If

                Next


                ' Nothing is rendered for a Report unless it has SQL to run. The panel is still
                ' checked below, but it stays empty.
                If Not strSQLString = "" Then

                    Dim dynamicQuery As New SqlDatabase(strConnect)
                    Dim AuditReader As System.Data.Common.DbCommand
                    Dim rowsData As New DataSet
                    Dim objReportBodyDiv As System.Web.UI.HtmlControls.HtmlGenericControl
                    Dim objReportTable As System.Web.UI.HtmlControls.HtmlTable

                    rowsData.Clear()

                    Try

                        ' Query-parameter tokens are replaced before the date tokens. Any
                        ' "[QPARAM" text left after the replacement means the current parameter
                        ' row could not supply a value, so the report stops rather than running
                        ' partial SQL.
                        If Not blnAggregateQuery Then
                            strSQLString = ReplaceQueryParameters(blnParamQuery, dsParameters, intQueryCounter - 1, strSQLString, True)

                            If InStr(strSQLString, "[QPARAM", CompareMethod.Text) <> 0 Then
                                blnQueryStatus = False
                                SysMsg = "Parameter query returned no results.<br /><br />Report cannot be executed without [QPARAM] data.<br />"
                                Return blnQueryStatus
                            End If

                            ' The SQL date tokens use fixed ISO-style formats. The start and end
                            ' dates are substituted only when they parse as dates; otherwise their
                            ' tokens stay in the SQL.
                            strSQLString = Replace(strSQLString, "[NOW]", Format(Now, "yyyy-MM-dd HH:mm:ss"))
                            strSQLString = Replace(strSQLString, "[TODAY]", Format(Now, "yyyy-MM-dd"))

                            If IsDate(strStartDate1) Then
                                strSQLString = Replace(strSQLString, "[STARTDATE1]", strStartDate1)
                            End If
                            If IsDate(strEndDate1) Then
                                strSQLString = Replace(strSQLString, "[ENDDATE1]", strEndDate1)
                            End If

                            ' The command timeout comes from the global settings, and
                            ' ExecuteDataSet returns the result in a new DataSet.
                            AuditReader = dynamicQuery.GetSqlStringCommand(strSQLString)
                            AuditReader.CommandTimeout = oGlobalSettings.SQLCommandTimeout
                            rowsData = dynamicQuery.ExecuteDataSet(AuditReader)
                        Else

                            ' Each aggregate query gets the same substitutions and checks as a
                            ' single query and then runs in key order. Every execution replaces
                            ' rowsData, so the table is built from the result of the last query.
                            For intQueryCount = 0 To hshParams.Count - 1
                                strSQLString = hshParams.Item(intQueryCount)
                                strSQLString = ReplaceQueryParameters(blnParamQuery, dsParameters, intQueryCounter - 1, strSQLString, True)

                                If InStr(strSQLString, "[QPARAM", CompareMethod.Text) = 0 Then
                                    strSQLString = Replace(strSQLString, "[NOW]", Format(Now, "yyyy-MM-dd HH:mm:ss"))
                                    strSQLString = Replace(strSQLString, "[TODAY]", Format(Now, "yyyy-MM-dd"))

                                    If IsDate(strStartDate1) Then
                                        strSQLString = Replace(strSQLString, "[STARTDATE1]", strStartDate1)
                                    End If
                                    If IsDate(strEndDate1) Then
                                        strSQLString = Replace(strSQLString, "[ENDDATE1]", strEndDate1)
                                    End If

                                    AuditReader = dynamicQuery.GetSqlStringCommand(strSQLString)
                                    AuditReader.CommandTimeout = oGlobalSettings.SQLCommandTimeout
                                    rowsData = dynamicQuery.ExecuteDataSet(AuditReader)
                                Else
                                    blnQueryStatus = False
                                    SysMsg = "Parameter query returned no results.<br /><br />Report cannot be executed without [QPARAM] data.<br />"
                                    Return blnQueryStatus
                                End If
                            Next

                        End If

                    Catch ex As Exception
                        ' Any failure while preparing or running a query ends the method, and
                        ' SysMsg reports the exception's source and message.
                        blnQueryStatus = False
                        SysMsg = ex.Source & " - " & ex.Message
                        Return blnQueryStatus
                    End Try

                    ' The processed title becomes a reportHeading div inside this Report's panel,
                    ' and only when it is not blank.
                    If Not String.IsNullOrWhiteSpace(i) Then
                        Dim objReportHeading As New System.Web.UI.HtmlControls.HtmlGenericControl
                        With objReportHeading
                            .TagName = "DIV"
                            .Attributes.Add("class", "reportHeading")
                            .InnerHtml = i
                        End With
                        objReportHead.Controls.Add(objReportHeading)
                    End If

                    ' Reassigned for every Report that runs, so the caller receives the last one.
                    strReportName = i

                    'BUILD REPORT
                    objReportBodyDiv = New System.Web.UI.HtmlControls.HtmlGenericControl
                    With objReportBodyDiv
                        .TagName = "DIV"
                        .Attributes.Add("class", "reportBody")
                    End With

                    'Add new table to page
                    objReportTable = New System.Web.UI.HtmlControls.HtmlTable

                    intColumnCounter = 0
                    intQueryParamCount = rowsData.Tables(0).Columns.Count
                    intTotalRows = rowsData.Tables(0).Rows.Count

                    ' Identifies this rendering by pass and Report position. For example, the
                    ' first Report on the second pass gives "2_0". The sequence is used when
                    ' naming generated tables and chart containers.
                    strReportSeq = intQueryCounter.ToString & "_" & intReportCounter.ToString
                    blnNoRecords = False
                    ' Add_Report_Table builds the HTML table from the first result table, given
                    ' its row and column counts and the chart column settings. The columns and
                    ' totals are then adjusted on the returned table.
                    objReportTable = Add_Report_Table(rowsData, intTotalRows, intQueryParamCount, strReportSeq, blnTabularData, TableAttribs, intChartXColumn, intChartYColumn, intChartWidth, intChartHeight, intPiePerimeter)

                    SetColumns(intTotalRows, intQueryParamCount, blnTotalRows, blnCustomColumns, ColumnsList, objReportTable)
                    SetTotals(blnTotalRows, blnTotalColumns, strRowHeading, strColumnHeading, blnCustomColumns, ColumnsList, objReportTable)

                    ' After totals are added, the row and column counts include the totals row and
                    ' column, so GetSubReport works with the table as it will be displayed.
                    If blnTotalRows = True Then intTotalRows += 1
                    If blnTotalColumns = True Then intQueryParamCount += 1

                    'Are there sub reports?
                    If blnSubReports = True Then
                        Dim Selectionbutton As System.Web.UI.HtmlControls.HtmlTableCell

                        ' A 20-pixel cell is inserted at the start of every table row, with the
                        ' header style on row 0. This column is where GetSubReport places its
                        ' controls.
                        For intReportCounter = 0 To objReportTable.Rows.Count - 1
                            Selectionbutton = New System.Web.UI.HtmlControls.HtmlTableCell
                            Selectionbutton.Align = "center"
                            Selectionbutton.VAlign = "top"
                            Selectionbutton.Width = "20"
                            If intReportCounter = 0 Then
                                Selectionbutton.Attributes.Add("class", "datagridHeader")
                            End If
                            Selectionbutton.Attributes.Add("style", "width: 20px;")
                            objReportTable.Rows(intReportCounter).Cells.Insert(0, Selectionbutton)
                        Next

                        GetSubReport(intTotalRows, intQueryParamCount, ColumnsSubList, objReportTable, strReportSeq, intColumnCounter, SysMsg)
                    End If

                    If blnChartData = True Then
                        Dim i2 As Integer = 0
                        Dim intTotalChartRows As Integer = 0
                        ' The chart draws as many points as there are entries in arrChartXData.
                        ' arrChartYData is read at the same indexes.
                        intTotalChartRows = arrChartXData.Count
                        Select Case intChartEngine
                            Case 1

                                Dim strURL As String = ""
                                Dim strXURL As String = ""
                                Dim strYURL As String = ""

                                ' Engine 1 passes its data in the image URL, so at most 29 points
                                ' are sent.
                                If intTotalChartRows > 29 Then
                                    intTotalChartRows = 29
                                End If

                                ' The points are joined with pipes, and the separator is left off
                                ' after the last one. For example, X values A, B, C with Y values
                                ' 5, 7, 2 give xValues=A|B|C and yValues=5|7|2.
                                For i2 = 0 To intTotalChartRows - 1
                                    If Not i2 = intTotalChartRows - 1 Then
                                        strXURL &= arrChartXData.Item(i2) & "|"
                                        strYURL &= arrChartYData.Item(i2) & "|"
                                    Else
                                        strXURL &= arrChartXData.Item(i2)
                                        strYURL &= arrChartYData.Item(i2)
                                    End If
                                Next

                                ' The chart type is sent in lowercase. Width, height and perimeter
                                ' are appended only when the definition set them, meaning they are
                                ' not the -1 default.
                                strURL = strChartBaseURL & "?xValues=" & strXURL & "&yValues=" & strYURL & "&ChartType=" & strChartType.ToLower

                                If Not intChartWidth = -1 Then
                                    strURL = strURL & "&ChartWidth=" & intChartWidth.ToString
                                End If
                                If Not intChartHeight = -1 Then
                                    strURL = strURL & "&ChartHeight=" & intChartHeight.ToString
                                End If
                                If Not intPiePerimeter = -1 Then
                                    strURL = strURL & "&PiePerimeter=" & intPiePerimeter.ToString
                                End If

                                strURL = strURL & "&Print=False"

                                Dim objReportImage As System.Web.UI.HtmlControls.HtmlImage
                                Dim objSeparator As System.Web.UI.HtmlControls.HtmlGenericControl

                                objReportImage = New System.Web.UI.HtmlControls.HtmlImage
                                objReportImage.Src = strURL
                                objReportImage.Attributes.Add("style", "border-width: 0px;")
                                objReportImage.Visible = True

                                ' With a table, the table and the chart image are separated by a
                                ' controlDivider div and ordered by strTabularOrder. Without a
                                ' table, only the chart is added.
                                If blnTabularData Then
                                    objSeparator = New System.Web.UI.HtmlControls.HtmlGenericControl
                                    With objSeparator
                                        .TagName = "DIV"
                                        .Attributes.Add("class", "controlDivider")
                                    End With
                                    If strTabularOrder = "ABOVE" Then
                                        objReportBodyDiv.Controls.Add(objReportTable)
                                        objReportBodyDiv.Controls.Add(objSeparator)
                                        objReportBodyDiv.Controls.Add(objReportImage)
                                    Else
                                        objReportBodyDiv.Controls.Add(objReportImage)
                                        objReportBodyDiv.Controls.Add(objSeparator)
                                        objReportBodyDiv.Controls.Add(objReportTable)
                                    End If
                                Else
                                    objReportBodyDiv.Controls.Add(objReportImage)
                                End If

                            Case 3

                                Dim chtContainer As New System.Web.UI.HtmlControls.HtmlGenericControl
                                With chtContainer
                                    .TagName = "DIV"
                                    ' The container ID includes the report sequence, so each chart
                                    ' gets its own element. Its ClientID is written into the JSON
                                    ' so that client script can locate the element.
                                    .ID = "chrtResults_" & strReportSeq
                                End With

                                If blnTabularData Then
                                    Dim objSeparator As System.Web.UI.HtmlControls.HtmlGenericControl
                                    objSeparator = New System.Web.UI.HtmlControls.HtmlGenericControl
                                    With objSeparator
                                        .TagName = "DIV"
                                        .Attributes.Add("class", "controlDivider")
                                    End With
                                    If strTabularOrder = "ABOVE" Then
                                        objReportBodyDiv.Controls.Add(objReportTable)
                                        objReportBodyDiv.Controls.Add(objSeparator)
                                        objReportBodyDiv.Controls.Add(chtContainer)
                                    Else
                                        objReportBodyDiv.Controls.Add(chtContainer)
                                        objReportBodyDiv.Controls.Add(objSeparator)
                                        objReportBodyDiv.Controls.Add(objReportTable)
                                    End If
                                Else
                                    objReportBodyDiv.Controls.Add(chtContainer)
                                End If

                                Dim ChartData As String = String.Empty
                                Dim ChartStyles As String = String.Empty

                                ' Series 1 is always built from slot 0. Further series are added
                                ' only for slots that are not -1. AddSeries writes the text into
                                ' ChartData and ChartStyles.
                                AddSeries(intChartEngine, 1, Nothing, strChartType, ChartData, ChartStyles, blnCustomColumns, rowsData, intChartYColumn(0), intTotalRows, intTotalChartRows, 1, ColumnsList)

                                For x = 1 To 9
                                    If Not intChartYColumn(x) = -1 Then
                                        AddSeries(intChartEngine, x + 1, Nothing, strChartType, ChartData, ChartStyles, blnCustomColumns, rowsData, intChartYColumn(x), intTotalRows, intTotalChartRows, x + 1, ColumnsList)
                                    End If
                                Next

                                If Not ChartData = "" Then

                                    ' For these series-based types, a closing bracket is appended
                                    ' to the series data. Pie and donut data are left as they are.
                                    Select Case strChartType.ToUpper
                                        Case "COLUMN", "BAR", "AREA", "LINE", "SCATTER", "SPARKLINE"
                                            ChartData &= "]"
                                    End Select

                                    ' The first chart opens {"RDReportChart":[ and each later
                                    ' chart adds a comma before its object. For example, two
                                    ' charts produce {"RDReportChart":[{...}, {...}]} once the end
                                    ' of the method appends "]}".
                                    If hdnClientChartData.Value = "" Then
                                        hdnClientChartData.Value = "{""RDReportChart"":["
                                    Else
                                        hdnClientChartData.Value &= ", "
                                    End If

                                    ' The chart object carries its type, the stacking flag, its
                                    ' size (-1 when unset), the container ClientID, the title and
                                    ' the series data. It is closed either after the styles, when
                                    ' there are any, or straight away.
                                    hdnClientChartData.Value &= "{""RDChartType"":""" & strChartType.ToLower & """, ""RDEnableStack"":""" & blnStackChart.ToString.ToLower & """, ""RDChartWidth"":""" & intChartWidth.ToString & """, ""RDChartHeight"":""" & intChartHeight.ToString & """, ""RDChartContainer"":""" & chtContainer.ClientID & """ , ""RDChartHeading"":""" & If(i <> "", i, "") & """, ""RDChartData"":" & ChartData

                                    If Not ChartStyles = "" Then
                                        Select Case strChartType.ToUpper
                                            Case "COLUMN", "BAR", "AREA", "LINE", "SCATTER", "SPARKLINE"
                                                ChartStyles &= "]"
                                        End Select
                                        hdnClientChartData.Value &= ", ""RDChartStyles"":" & ChartStyles & "}"
                                    Else
                                        hdnClientChartData.Value &= "}"
                                    End If
                                End If

                            Case Else

                                'CREATE BASIC CHART CONTROL
                                Dim objChart As New System.Web.UI.DataVisualization.Charting.Chart
                                objChart.ID = "chart_" & intQueryCounter.ToString & "_" & intReportCounter.ToString
                                ' Width and height are reduced by four times the configured
                                ' ImagePadding. For example, width 600 with padding 5 gives a
                                ' 580-pixel chart. A negative size keeps the control's default.
                                If intChartWidth >= 0 Then objChart.Width = intChartWidth - (CInt(GetValue(xmlChartSettings, "Chart", "ImagePadding", 0)) * 4)
                                If intChartHeight >= 0 Then objChart.Height = intChartHeight - (CInt(GetValue(xmlChartSettings, "Chart", "ImagePadding", 0)) * 4)
                                ' The image is written under Charting/Temp. The #SEQ token makes
                                ' the Chart control generate sequenced file names instead of one
                                ' fixed name.
                                objChart.ImageLocation = "~/Charting/Temp/ChartPic_#SEQ(300,3)"
                                objChart.ImageStorageMode = ImageStorageMode.UseImageLocation
                                objChart.ImageType = GetValue(xmlChartSettings, "Chart", "ImageType", 1)
                                With objChart
                                    .BorderSkin.SkinStyle = GetValue(xmlChartSettings, "Chart", "BorderSkinStyle", 2)
                                    .BorderlineColor = GetColour(xmlChartSettings, "Chart", "BorderColor")
                                    .BorderlineDashStyle = GetValue(xmlChartSettings, "Chart", "BorderDashStyle", 3)
                                    .BackSecondaryColor = GetColour(xmlChartSettings, "Chart", "BackSecondaryColor")
                                    .BackGradientStyle = GetValue(xmlChartSettings, "Chart", "BackGradientStyle", 4)
                                    .BorderlineWidth = GetValue(xmlChartSettings, "Chart", "BorderWidth", 5)
                                    .BackColor = GetColour(xmlChartSettings, "Chart", "BackColor")
                                    .ToolTip = i
                                    .IsSoftShadows = True
                                    .CssClass = "imgReportChart"
                                End With


                                ' The chart title uses the processed Report title and is added
                                ' only when that title is not empty. Its styling comes from
                                ' xmlChartSettings.
                                If i <> "" Then
                                    Dim objChartTitle As New System.Web.UI.DataVisualization.Charting.Title
                                    With objChartTitle
                                        .Text = i
                                        .Font = GetFont(xmlChartSettings, "ChartTitle", "Font")
                                        .ForeColor = GetColour(xmlChartSettings, "ChartTitle", "ForeColor")
                                        .Docking = GetValue(xmlChartSettings, "ChartTitle", "Docking", 6)
                                        .Alignment = GetValue(xmlChartSettings, "ChartTitle", "Alignment", 7)
                                        .Visible = GetBoolean(xmlChartSettings, "ChartTitle", "Visible")
                                    End With
                                    objChart.Titles.Add(objChartTitle)
                                End If

                                'BUILD LEGEND CONTROL
                                Dim objChartLegend As New System.Web.UI.DataVisualization.Charting.Legend
                                With objChartLegend
                                    .IsTextAutoFit = GetBoolean(xmlChartSettings, "Legend", "IsTextAutoFit")
                                    ' The legend and chart area names include the report counter,
                                    ' so each chart in a pass gets its own names.
                                    .Name = "ChartLegend" & intReportCounter.ToString
                                    .TitleFont = GetFont(xmlChartSettings, "Legend", "TitleFont")
                                    .TitleForeColor = GetColour(xmlChartSettings, "Legend", "TitleForeColor")
                                    .ForeColor = GetColour(xmlChartSettings, "Legend", "ForeColor")
                                    .BackColor = GetColour(xmlChartSettings, "Legend", "BackColor")
                                    .Font = GetFont(xmlChartSettings, "Legend", "Font")
                                    .Title = ""
                                    .Docking = GetValue(xmlChartSettings, "Legend", "Docking", 6)
                                    .Enabled = GetBoolean(xmlChartSettings, "Legend", "Enabled")
                                End With
                                objChart.Legends.Add(objChartLegend)

                                'BUILD CHART SERIES AND SET PROPERTIES
                                Dim objChartSeries As New System.Web.UI.DataVisualization.Charting.Series

                                intSeriesCounter = 1

                                ' The first series takes its custom properties from the Series1
                                ' settings. Each extra series below reads the settings section
                                ' matching its number, such as Series2 for slot 1.
                                AddSeries(intChartEngine, 1, objChartSeries, strChartType, "", "", blnCustomColumns, rowsData, intChartYColumn(0), intTotalRows, intTotalChartRows, intSeriesCounter, ColumnsList)

                                objChart.Series.Add(objChartSeries)
                                objChart.Series(0)("PointWidth") = GetValue(xmlChartSettings, "Series1", "CustomProperties", 8) 'changing default property
                                objChart.Series(0)("BarLabelStyle") = GetValue(xmlChartSettings, "Series1", "CustomProperties", 9) 'changing default property
                                objChart.Series(0)("DrawingStyle") = GetValue(xmlChartSettings, "Series1", "CustomProperties", 10) 'changing default property

                                'Add sub series if specified in the Report XML
                                For x = 1 To 9
                                    If Not intChartYColumn(x) = -1 Then
                                        Dim objChartSubSeries As New System.Web.UI.DataVisualization.Charting.Series
                                        intSeriesCounter = x + 1
                                        AddSeries(intChartEngine, x + 1, objChartSubSeries, strChartType, "", "", blnCustomColumns, rowsData, intChartYColumn(x), intTotalRows, intTotalChartRows, intSeriesCounter, ColumnsList)
                                        objChart.Series.Add(objChartSubSeries)
                                        objChart.Series(x)("PointWidth") = GetValue(xmlChartSettings, "Series" & (x + 1).ToString, "CustomProperties", 8) 'changing default property
                                        objChart.Series(x)("BarLabelStyle") = GetValue(xmlChartSettings, "Series" & (x + 1).ToString, "CustomProperties", 9) 'changing default property
                                        objChart.Series(x)("DrawingStyle") = GetValue(xmlChartSettings, "Series" & (x + 1).ToString, "CustomProperties", 10) 'changing default property
                                    End If
                                Next

                                'CONFIGURE CHART AREA
                                Dim objChartArea As New System.Web.UI.DataVisualization.Charting.ChartArea

                                With objChartArea
                                    .Name = "ChartArea_" & intReportCounter.ToString
                                    .BorderColor = GetColour(xmlChartSettings, "ChartArea", "BorderColor")
                                    .BorderDashStyle = GetValue(xmlChartSettings, "ChartArea", "BorderDashStyle", 3)
                                    .BackSecondaryColor = GetColour(xmlChartSettings, "ChartArea", "BackSecondaryColor")
                                    .BackColor = GetColour(xmlChartSettings, "ChartArea", "BackColor")
                                    .ShadowColor = GetColour(xmlChartSettings, "ChartArea", "ShadowColor")
                                    .BackGradientStyle = GetValue(xmlChartSettings, "ChartArea", "BackGradientStyle", 4)
                                    'SET X AXIS PROPERTIES
                                    With .AxisX
                                        .LineColor = GetColour(xmlChartSettings, "AxisX", "LineColor")
                                    End With
                                    With .AxisX2
                                        ' The secondary X and Y axes are drawn in white.
                                        .LineColor = System.Drawing.ColorTranslator.FromHtml("#ffffff")
                                    End With

                                    With .AxisX.LabelStyle
                                        .ForeColor = GetColour(xmlChartSettings, "/Chart/AxisProperties/AxisX/LabelStyle", "ForeColor")
                                        .Font = GetFont(xmlChartSettings, "/Chart/AxisProperties/AxisX/LabelStyle", "Font")
                                    End With
                                    With .AxisX.MajorGrid
                                        .LineColor = GetColour(xmlChartSettings, "/Chart/AxisProperties/AxisX/MajorGrid", "LineColor")
                                    End With
                                    With .AxisX.MajorTickMark
                                        .LineColor = GetColour(xmlChartSettings, "/Chart/AxisProperties/AxisX/MajorTickMark", "LineColor")
                                    End With
                                    .AxisX.Title = strChartTitleX
                                    .AxisX.TitleFont = GetFont(xmlChartSettings, "AxisX", "TitleFont")
                                    .AxisX.TitleForeColor = GetColour(xmlChartSettings, "AxisX", "TitleForeColor")
                                    .AxisX.Interval = GetValue(xmlChartSettings, "/Chart/AxisProperties/AxisX", "Interval", 0)

                                    With .AxisY
                                        .LineColor = GetColour(xmlChartSettings, "AxisY", "LineColor")
                                    End With
                                    With .AxisY2
                                        .LineColor = System.Drawing.ColorTranslator.FromHtml("#ffffff")
                                    End With
                                    With .AxisY.LabelStyle
                                        .ForeColor = GetColour(xmlChartSettings, "/Chart/AxisProperties/AxisY/LabelStyle", "ForeColor")
                                        .Font = GetFont(xmlChartSettings, "/Chart/AxisProperties/AxisY/LabelStyle", "Font")
                                    End With
                                    With .AxisY.MajorGrid
                                        .LineColor = GetColour(xmlChartSettings, "/Chart/AxisProperties/AxisY/MajorGrid", "LineColor")
                                    End With
                                    With .AxisY.MajorTickMark
                                        .LineColor = GetColour(xmlChartSettings, "/Chart/AxisProperties/AxisY/MajorTickMark", "LineColor")
                                    End With
                                    .AxisY.Title = strChartTitleY
                                    .AxisY.TitleFont = GetFont(xmlChartSettings, "AxisY", "TitleFont")
                                    .AxisY.TitleForeColor = GetColour(xmlChartSettings, "AxisY", "TitleForeColor")
                                    .AxisY.Interval = GetValue(xmlChartSettings, "/Chart/AxisProperties/AxisX", "Interval", 0)
                                End With

                                objChart.ChartAreas.Add(objChartArea)
                                ' 3D is switched on only when the ChartData element had
                                ' enable3d="true".
                                objChart.ChartAreas(0).Area3DStyle.Enable3D = blnForce3D

                                If blnTabularData Then
                                    Dim objSeparator As System.Web.UI.HtmlControls.HtmlGenericControl
                                    objSeparator = New System.Web.UI.HtmlControls.HtmlGenericControl
                                    With objSeparator
                                        .TagName = "DIV"
                                        .Attributes.Add("class", "controlDivider")
                                    End With
                                    If strTabularOrder = "ABOVE" Then
                                        objReportBodyDiv.Controls.Add(objReportTable)
                                        objReportBodyDiv.Controls.Add(objSeparator)
                                        objReportBodyDiv.Controls.Add(objChart)
                                    Else
                                        objReportBodyDiv.Controls.Add(objChart)
                                        objReportBodyDiv.Controls.Add(objSeparator)
                                        objReportBodyDiv.Controls.Add(objReportTable)
                                    End If
                                Else
                                    objReportBodyDiv.Controls.Add(objChart)
                                End If


                        End Select

                    Else

                        ' Without chart data, the table is added only when the Table element did
                        ' not turn it off.
                        If blnTabularData Then objReportBodyDiv.Controls.Add(objReportTable)

                    End If

                    rowsData = Nothing
                    dynamicQuery = Nothing
                    ' The body is attached only when something was added to it. A reportFooter div
                    ' follows only when blnTotalsRequired is True.
                    If objReportBodyDiv.Controls.Count > 0 Then
                        objReportHead.Controls.Add(objReportBodyDiv)
                        If blnTotalsRequired = True Then

                            'Create report footer
                            Dim objReportFooter As New System.Web.UI.HtmlControls.HtmlGenericControl
                            With objReportFooter
                                .TagName = "DIV"
                                .Attributes.Add("class", "reportFooter")
                            End With
                            objReportHead.Controls.Add(objReportFooter)

                        End If
                    End If
                End If

                ' Advanced for every Report element, including ones skipped in this pass, so
                ' positions stay aligned with the document order.
                intReportCounter += 1

                ' A panel is added to the page only when it holds a heading or a body. Reports
                ' skipped on later passes therefore leave no empty panel.
                If objReportHead.Controls.Count > 0 Then
                    If blnPrint = False Then
                        plcReport1.Controls.Add(objReportHead)
                    Else
                        plcReport2.Controls.Add(objReportHead)
                    End If
                End If

            Next

        Next

        ' The footer appears once, after all passes.
        If Not strReportFooter = "" Then
            Dim objReportFootLiteral As New Literal
            objReportFootLiteral.Text = strReportFooter
            If blnPrint = False Then
                plcReport1.Controls.Add(objReportFootLiteral)
            Else
                plcReport2.Controls.Add(objReportFootLiteral)
            End If
        End If

        ' Closes the array and wrapper object opened by the first engine 3 chart. When no chart
        ' was built, the field stays empty.
        If Not hdnClientChartData.Value = "" Then
            hdnClientChartData.Value &= "]}"
            hdnClientChartData.DataBind()
        End If

        dsParameters.Dispose()
        dsParameters = Nothing

        ' Reaching this point means every query ran, so the value is True.
        Return blnQueryStatus

    End Function

#End Region

End Class
