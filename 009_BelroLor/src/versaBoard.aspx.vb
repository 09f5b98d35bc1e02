' Renders a dashboard page that places saved report widgets on a chosen board page and fills two
' toolbox panels, one listing boards and one listing reports. Page_Load checks security on every
' request. On a first load it copies the board and page numbers from the query string into hidden
' fields, builds the page with BuildReportControls, and fills the toolboxes with AvailableBoards
' and AvailableReports. A postback renders nothing: it applies an optional board deletion, stores
' the designer flag in session and redirects to a plain GET of the same board and page. Designer
' mode adds drag, edit and remove handlers and per-widget JSON, and it needs both administrator
' rights and the session flag.
Imports AlreRen.belroLor.Library
Imports versaBoardReport
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

Partial Public Class versaBoard
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read once per page instance and shared by the security check, every query in this class and
    ''' the helper objects built from it.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Shared across the request: Page_Load runs the check, AvailableBoards later reads its UserID,
    ''' and Page_Load sets it to Nothing only after both toolbox methods have run.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Set only when the security check reports an administrator; it gates deletion, the toolbar
    ''' and every designer-mode branch in BuildReportControls.
    ''' </summary>
    Dim blnIsAdmin As Boolean = False

    ''' <summary>
    ''' Public fields for the signed-in user's token and ID; they keep these defaults (empty and -1)
    ''' unless the security check passes.
    ''' </summary>
    Public gSecurityToken As String = String.Empty
    Public gUserID As Integer = -1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The checker must receive the connection string before RunCheck is called.
        oSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with a single argument ends the response, so a failed check sends the
        ' user to the denied page and nothing below runs.
        If Not oSecurityCheck.RunCheck() Then
            Response.Redirect("../../denied.aspx")
        Else
            gUserID = oSecurityCheck.UserID
            gSecurityToken = oSecurityCheck.UserDetails.AuthenticationToken
            If oSecurityCheck.IsAdministrator Then
                blnIsAdmin = True
            End If
        End If

        ' Rendering happens only on a GET; a postback records changes and redirects in the Else
        ' branch, so the page is always rebuilt from stored data.
        If Not Page.IsPostBack Then


            ' Restores the designer flag that an earlier postback put in session, so the hidden
            ' field carries it across the redirect; a non-numeric session value is ignored and the
            ' field keeps its markup value.
            If Not IsNothing(Session("HDBOARD_DESIGNER")) AndAlso IsNumeric(Session("HDBOARD_DESIGNER")) Then
                hdnDesigner.Value = CInt(Session("HDBOARD_DESIGNER"))
            End If

            ' Both values come straight from the query string. The keys are matched without regard
            ' to case, so the versaBoardID key written by the redirects below is found here.
            hdnBoardID.Value = Request.QueryString("versaboardid")
            hdnPageID.Value = Request.QueryString("pageid")

            ' Defaults apply only when both parameters are absent: board -1, page 1. If only one
            ' is missing, for example ?versaboardid=5, the empty page ID fails IsNumeric below and
            ' the invalid message is shown.
            If hdnBoardID.Value = "" And hdnPageID.Value = "" Then
                hdnBoardID.Value = "-1"
                hdnPageID.Value = "1"
            End If

            ' Non-numeric values never reach BuildReportControls, which converts both fields with
            ' CDec and CInt.
            If IsNumeric(hdnBoardID.Value) And IsNumeric(hdnPageID.Value) Then
                BuildReportControls()
            Else
                Dim objDiv As System.Web.UI.HtmlControls.HtmlGenericControl
                objDiv = New HtmlGenericControl()
                objDiv.TagName = "DIV"
                ' A fresh GUID gives this message div an ID that cannot clash with other control
                ' IDs on the page.
                objDiv.ID = System.Guid.NewGuid().ToString
                objDiv.Attributes("class") = "comp1"
                objDiv.InnerHtml = "Invalid versaBoard or PageID"
                Me.form1.Controls.Add(objDiv)
            End If

            ' AvailableBoards must run before oSecurityCheck is set to Nothing further down,
            ' because it reads the checker's UserID for each board it lists.
            AvailableBoards()
            AvailableReports()

        Else

            ' Deletion needs three conditions: an administrator, a numeric board ID in the posted
            ' hidden field, and a delete flag of "1". After deleting, the user is sent to board 1,
            ' page 1, and the lines below do not run.
            If blnIsAdmin AndAlso IsNumeric(hdnBoardID.Value) AndAlso hdnDelete.Value = "1" Then
                DeleteVersaBoard(CInt(hdnBoardID.Value))
                Response.Redirect("versaBoard.aspx?versaBoardID=1&pageid=1")
            End If

            ' The designer flag goes through session because the redirect below drops the posted
            ' form. Setting it to Nothing turns designer mode off for later loads.
            If hdnDesigner.Value = "1" Then
                Session("HDBOARD_DESIGNER") = "1"
            Else
                Session("HDBOARD_DESIGNER") = Nothing
            End If

            ' The browser is sent back to a GET of the current board and page, so the first-load
            ' branch rebuilds everything.
            Response.Redirect("versaBoard.aspx?versaBoardID=" & hdnBoardID.Value & "&pageid=" & hdnPageID.Value)

        End If

        ' The toolbar stays visible only for an administrator with the designer flag in session. A
        ' missing flag or a non-administrator hides it.
        If IsNothing(Session("HDBOARD_DESIGNER")) Or Not blnIsAdmin Then
            divToolbarItems.Visible = False
        End If

        ' Released only after AvailableBoards has used it. Any later use of oSecurityCheck in this
        ' request would find Nothing.
        oSecurityCheck = Nothing
        ' Runs after the public user fields are assigned, so binding expressions that read them
        ' get the checked values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the boards toolbox. It writes the queue list as JSON into hdnQueueList, adds a fixed
    ''' "New versaBoard" entry, then adds one entry per tbl_versaBoard row in ID order, each with
    ''' that board's details as JSON in a hidden input.
    ''' </summary>
    Public Sub AvailableBoards()
        Dim oQueueList As versaQueueList
        oQueueList = New versaQueueList(strConnect)
        oQueueList.GetQueueList()
        hdnQueueList.Value = oQueueList.SerializeToJsonString(oQueueList.QueueCollection)
        ' Only the serialized JSON string is kept; the queue list object is released right after.
        oQueueList = Nothing

        Dim strSQL As String = String.Empty

        strSQL = "SELECT versaBoardID, BoardName, Status FROM tbl_versaBoard  ORDER BY versaBoardID"

        Dim oDB As New SqlDatabase(strConnect)
        Dim dtrReader As SqlDataReader = oDB.ExecuteReader(CommandType.Text, strSQL)

        Dim objDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim objHidden As System.Web.UI.HtmlControls.HtmlInputHidden

        ' Fixed first entry with ID divBoard_0 that calls EditBoard(-1); it is added whether or
        ' not any boards exist. Each real board gets a divBoard_<ID> entry.
        objDiv = New HtmlGenericControl()
        objDiv.TagName = "DIV"
        objDiv.ID = "divBoard_0"
        objDiv.Attributes("class") = "toolboxItem"
        objDiv.Attributes("onclick") = "versaBoard.EditBoard(-1);"
        objDiv.Attributes("onmouseover") = "this.className='toolboxItemOver'"
        objDiv.Attributes("onmouseout") = "this.className='toolboxItem'"
        objDiv.InnerHtml = "<img src=""../../images/newdoc.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>New versaBoard</div>"
        divAvailableBoards.Controls.Add(objDiv)

        Dim intBoardID As Integer = 0
        Do While dtrReader.Read
            intBoardID = CInt(dtrReader("versaBoardID"))
            objDiv = New HtmlGenericControl()
            objDiv.TagName = "DIV"
            objDiv.ID = "divBoard_" & intBoardID.ToString
            objDiv.Attributes("class") = "toolboxItem"
            objDiv.Attributes("onclick") = "versaBoard.EditBoard(" & intBoardID.ToString & ");"
            objDiv.Attributes("onmouseover") = "this.className='toolboxItemOver'"
            objDiv.Attributes("onmouseout") = "this.className='toolboxItem'"


            ' A non-empty BoardName is HTML-encoded and shown; a NULL or empty name falls back to
            ' "versaBoard - <ID>". Boards with a negative ID get only the edit icon, and the rest
            ' also get a delete icon. For example, ID 7 with a NULL name shows "versaBoard - 7"
            ' with edit and delete, while ID -2 named Sales shows "Sales" with edit only.
            If Not IsDBNull(dtrReader("BoardName")) Then

                If CStr(dtrReader("BoardName")) <> "" Then
                    If intBoardID < 0 Then

                        objDiv.InnerHtml = "<div style=""float: left; width: 192px; overflow: hidden; text-overflow: ellipsis; display: inline;"">" & Server.HtmlEncode(CStr(dtrReader("BoardName"))) & "</div><img src=""../../images/editor1.png"" alt=""Edit versaBoard"" title=""Edit versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.BoardEditMode(this, " & intBoardID.ToString & ");"" />"
                    Else
                        objDiv.InnerHtml = "<div style=""float: left; width: 192px; overflow: hidden; text-overflow: ellipsis; display: inline;"">" & Server.HtmlEncode(CStr(dtrReader("BoardName"))) & "</div><img src=""../../images/editor1.png"" alt=""Edit versaBoard"" title=""Edit versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.BoardEditMode(this, " & intBoardID.ToString & ");"" /><img src=""../../images/trash1.png"" alt=""Delete versaBoard"" title=""Delete versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.RemoveBoard(" & intBoardID.ToString & ");"" />"
                    End If
                Else
                    If intBoardID < 0 Then
                        objDiv.InnerHtml = "<div style=""float: left; width: 192px; overflow: hidden; text-overflow: ellipsis; display: inline;"">versaBoard - " & intBoardID.ToString & "</div><img src=""../../images/editor1.png"" alt=""Edit versaBoard"" title=""Edit versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.BoardEditMode(this, " & intBoardID.ToString & ");"" />"
                    Else
                        objDiv.InnerHtml = "<div style=""float: left; width: 192px; overflow: hidden; text-overflow: ellipsis; display: inline;"">versaBoard - " & intBoardID.ToString & "</div><img src=""../../images/editor1.png"" alt=""Edit versaBoard"" title=""Edit versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.BoardEditMode(this, " & intBoardID.ToString & ");"" /><img src=""../../images/trash1.png"" alt=""Delete versaBoard"" title=""Delete versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.RemoveBoard(" & intBoardID.ToString & ");"" />"
                    End If

                End If

            Else
                If intBoardID < 0 Then
                    objDiv.InnerHtml = "<div style=""float: left; width: 192px; overflow: hidden; text-overflow: ellipsis; display: inline;"">versaBoard - " & intBoardID.ToString & "</div><img src=""../../images/editor1.png"" alt=""Edit versaBoard"" title=""Edit versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.BoardEditMode(this, " & intBoardID.ToString & ");"" />"
                Else
                    objDiv.InnerHtml = "<div style=""float: left; width: 192px; overflow: hidden; text-overflow: ellipsis; display: inline;"">versaBoard - " & intBoardID.ToString & "</div><img src=""../../images/editor1.png"" alt=""Edit versaBoard"" title=""Edit versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.BoardEditMode(this, " & intBoardID.ToString & ");"" /><img src=""../../images/trash1.png"" alt=""Delete versaBoard"" title=""Delete versaBoard"" style=""float: right; cursor: pointer;"" hspace=""4"" vspace=""3"" border=""0"" align=""absmiddle"" onclick=""versaBoard.RemoveBoard(" & intBoardID.ToString & ");"" />"
                End If
            End If

            divAvailableBoards.Controls.Add(objDiv)

            ' Details come from a separate lookup for each board. A board whose details do not
            ' load still appears in the list, but has no hdnBoardData_ input.
            Dim oVersaBoardDetails As New versaBoardDetails(strConnect)
            If oVersaBoardDetails.GetVersaBoardDetails(intBoardID) Then
                ' LastUpdatedBy is set to the current user before serialization, so the JSON
                ' written to the page already names the signed-in user as updater.
                oVersaBoardDetails.LastUpdatedBy = oSecurityCheck.UserID

                objHidden = New HtmlInputHidden()
                objHidden.ID = "hdnBoardData_" & intBoardID.ToString
                objHidden.Value = oVersaBoardDetails.SerializeToJsonString(oVersaBoardDetails)
                objDiv.Controls.Add(objHidden)
            End If

        Loop

        ' The reader is closed only after every board row, and each row's detail lookup, has been
        ' processed.
        dtrReader.Close()
        dtrReader = Nothing

    End Sub

    ''' <summary>
    ''' Fills the reports toolbox from tbl_Reports in two groups, each sorted by name: negative IDs
    ''' under a Standard heading and positive IDs under a Custom heading. A report with ID 0 matches
    ''' neither query and is never listed.
    ''' </summary>
    Public Sub AvailableReports()
        Dim objDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim strSQL As String = String.Empty
        Dim dbVB As SqlDatabase

        ' HasChart is 1 when the stored Report text contains "<ChartData" anywhere; that selects
        ' the chart icon instead of the table icon.
        strSQL = "SELECT ReportID, ReportName, (CASE WHEN CHARINDEX('<ChartData', Report) > 0 THEN 1 ELSE 0 END) As HasChart FROM tbl_Reports WHERE ReportID < 0 ORDER BY ReportName"

        dbVB = New SqlDatabase(strConnect)

        Dim drReader As SqlDataReader = dbVB.ExecuteReader(CommandType.Text, strSQL)
        ' The first Read both tests for rows and moves to the first one. The heading is therefore
        ' added only when the group has at least one report, and the Do...Loop While processes
        ' that row before reading the next.
        If drReader.Read Then

            objDiv = New HtmlGenericControl()
            objDiv.TagName = "DIV"
            objDiv.Attributes("id") = "StandardHeader"
            objDiv.Attributes("class") = "versaBoardSubHeading"
            objDiv.InnerHtml = "<a name=""#Standard"">Standard</a>"
            divAvilableReports.Controls.Add(objDiv)

            Do

                objDiv = New HtmlGenericControl()
                objDiv.TagName = "DIV"
                objDiv.ID = "divReport_" & CStr(drReader("ReportID"))
                objDiv.Attributes("class") = "toolboxItem"
                ' Each item starts a drag on mouse down. For report -3 the div ID is divReport_-3
                ' and the handler is versaBoard.StartItemMove(event, 'divReport_-3', -3).
                objDiv.Attributes("onmousedown") = "versaBoard.StartItemMove(event, '" & objDiv.ID & "', " & CStr(drReader("ReportID")) & ");"
                objDiv.Attributes("onmouseup") = "versaBoard.StopItemMove();"
                objDiv.Attributes("onmouseover") = "this.className='toolboxItemOver'"
                objDiv.Attributes("onmouseout") = "this.className='toolboxItem'"


                ' A NULL HasChart is treated like 0 and gets the table icon.
                If Not IsDBNull(drReader("HasChart")) Then
                    If CBool(drReader("HasChart")) Then
                        objDiv.InnerHtml = "<img src=""../../images/chart.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>" & CStr(drReader("ReportName")) & "</div>"
                    Else
                        objDiv.InnerHtml = "<img src=""../../images/table.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>" & CStr(drReader("ReportName")) & "</div>"
                    End If
                Else
                    objDiv.InnerHtml = "<img src=""../../images/table.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>" & CStr(drReader("ReportName")) & "</div>"
                End If

                divAvilableReports.Controls.Add(objDiv)

            Loop While drReader.Read
        End If

        drReader.Close()
        drReader = Nothing

        ' Same query as above with the sign of the filter reversed. The SqlDatabase object is
        ' reused for the second reader after the first is closed.
        strSQL = "SELECT ReportID, ReportName, (CASE WHEN CHARINDEX('<ChartData', Report) > 0 THEN 1 ELSE 0 END) As HasChart FROM tbl_Reports WHERE ReportID > 0 ORDER BY ReportName"

        drReader = dbVB.ExecuteReader(CommandType.Text, strSQL)
        ' The Custom heading is added only when at least one positive-ID report exists, using the
        ' same read-then-loop pattern as the Standard group.
        If drReader.Read Then

            objDiv = New HtmlGenericControl()
            objDiv.TagName = "DIV"
            objDiv.Attributes("id") = "CustomHeader"
            objDiv.Attributes("class") = "versaBoardSubHeading"
            objDiv.InnerHtml = "<a name=""#Custom"">Custom</a>"
            divAvilableReports.Controls.Add(objDiv)

            Do

                objDiv = New HtmlGenericControl()
                objDiv.TagName = "DIV"
                objDiv.ID = "divReport_" & CStr(drReader("ReportID"))
                objDiv.Attributes("class") = "toolboxItem"
                objDiv.Attributes("onmousedown") = "versaBoard.StartItemMove(event, '" & objDiv.ID & "', " & CStr(drReader("ReportID")) & ");"
                objDiv.Attributes("onmouseup") = "versaBoard.StopItemMove();"
                objDiv.Attributes("onmouseover") = "this.className='toolboxItemOver'"
                objDiv.Attributes("onmouseout") = "this.className='toolboxItem'"

                If Not IsDBNull(drReader("HasChart")) Then
                    If CBool(drReader("HasChart")) Then
                        objDiv.InnerHtml = "<img src=""../../images/chart.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>" & CStr(drReader("ReportName")) & "</div>"
                    Else
                        objDiv.InnerHtml = "<img src=""../../images/table.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>" & CStr(drReader("ReportName")) & "</div>"
                    End If
                Else
                    objDiv.InnerHtml = "<img src=""../../images/table.png"" hspace=""8"" vspace=""3"" border=""0"" align=""absmiddle"" /><div>" & CStr(drReader("ReportName")) & "</div>"
                End If

                divAvilableReports.Controls.Add(objDiv)

            Loop While drReader.Read
        End If

        drReader.Close()
        drReader = Nothing

    End Sub

    ''' <summary>
    ''' Renders one page of the board named by hdnBoardID. It reads the board's XML, picks the Page
    ''' element whose 1-based position equals hdnPageID, adds header and footer divs, then adds one
    ''' positioned div per Report child, each holding a ReportingDashboardChart control. A missing
    ''' board, an empty page or an unknown page each produce a message div instead.
    ''' </summary>
    Public Sub BuildReportControls()
        Dim strReport As String = String.Empty
        Dim strSQL As String = String.Empty
        strSQL = "SELECT * FROM tbl_versaBoard WHERE versaBoardID = @versaBoardID"

        Dim oDB As New SqlDatabase(strConnect)
        Dim cmdBoard As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)
        ' Bound as a parameter. Page_Load calls this method only after IsNumeric has passed on the
        ' board ID, so CDec gets a numeric string.
        oDB.AddInParameter(cmdBoard, "@versaBoardID", DbType.Decimal, CDec(hdnBoardID.Value))
        Dim dtrReader As SqlDataReader = oDB.ExecuteReader(cmdBoard)
        ' Only the first matching row is read. A NULL ReportBoard leaves strReport empty, which is
        ' handled the same as a missing row.
        If dtrReader.Read Then
            If Not IsDBNull(dtrReader("ReportBoard")) Then
                strReport = dtrReader("ReportBoard")
            End If
        End If
        dtrReader.Close()
        dtrReader = Nothing

        If Not String.IsNullOrEmpty(strReport) Then
            Dim xmlDoc = New System.Xml.XmlDocument()
            ' With no resolver set, LoadXml does not fetch external DTDs or entities that the
            ' stored XML refers to.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(strReport)

            Dim objPage As System.Xml.XmlNode
            ' GetElementsByTagName searches the whole document, so Page elements at any depth are
            ' counted, in document order.
            Dim objPages As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("Page")
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim intPages As Integer = objPages.Count

            ' With 3 pages, pageid 5 becomes 1 and pageid -1 becomes 3, the last page. A pageid of
            ' 0 is left alone, matches no page and ends in the "Cannot find" message below. With
            ' no pages at all, every pageid also ends there.
            If CInt(hdnPageID.Value) > intPages Then
                hdnPageID.Value = "1"
            End If

            If CInt(hdnPageID.Value) < 0 Then
                hdnPageID.Value = CStr(intPages)
            End If

            ' j counts pages from 1, and the loop leaves at the page whose position equals
            ' hdnPageID. Afterwards j equals hdnPageID only if that page was reached.
            For Each objPage In objPages
                j = j + 1
                If j = CInt(hdnPageID.Value) Then

                    Dim objAttribute As System.Xml.XmlAttribute
                    Dim objAttributes As System.Xml.XmlAttributeCollection = objPage.Attributes
                    Dim strPageHeader As String = String.Empty
                    Dim strPageFooter As String = String.Empty

                    For Each objAttribute In objAttributes
                        ' String.Compare is case-sensitive here, so only attributes named exactly
                        ' header and footer are read.
                        If String.Compare(objAttribute.Name, "header") = 0 Then
                            strPageHeader = objAttribute.InnerXml
                        End If
                        If String.Compare(objAttribute.Name, "footer") = 0 Then
                            strPageFooter = objAttribute.InnerXml
                        End If
                    Next

                    ' An attribute's InnerXml returns its value with markup characters escaped.
                    ' Turning &lt; and &gt; back into < and > (in any letter case, because of
                    ' CompareMethod.Text) lets stored HTML render as tags. Other entities such as
                    ' &amp; stay as they are.
                    strPageHeader = Replace(strPageHeader, "&lt;", "<", , , CompareMethod.Text)
                    strPageHeader = Replace(strPageHeader, "&gt;", ">", , , CompareMethod.Text)

                    strPageFooter = Replace(strPageFooter, "&lt;", "<", , , CompareMethod.Text)
                    strPageFooter = Replace(strPageFooter, "&gt;", ">", , , CompareMethod.Text)

                    Dim objDiv As System.Web.UI.HtmlControls.HtmlGenericControl


                    objDiv = New HtmlGenericControl()
                    objDiv.TagName = "DIV"
                    objDiv.Attributes.Add("class", "versaBoardHeader")
                    ' Designer view needs the session flag, administrator rights and a flag value
                    ' of "1". It adds a double-click hook to EditHTML, an empty hdnPageHeader
                    ' input that EditHTML receives by ID, a placeholder when no header is stored,
                    ' and the versaBoardHeaderDesign class. In every other case the stored header
                    ' is shown as is.
                    If Not IsNothing(Session("HDBOARD_DESIGNER")) Then
                        If blnIsAdmin And Session("HDBOARD_DESIGNER") = "1" Then
                            objDiv.Attributes.Add("ondblclick", "versaBoard.EditHTML('hdnPageHeader', 'divPageHeader')")

                            If strPageHeader <> "" Then
                                objDiv.InnerHtml = "<input type=""hidden"" id=""hdnPageHeader"" name=""hdnPageHeader"" value=""""/><div id=""divPageHeader"" title=""Double Click to Customise Page Header"">" & strPageHeader & "</div>"
                            Else
                                objDiv.InnerHtml = "<input type=""hidden"" id=""hdnPageHeader"" name=""hdnPageHeader"" value=""""/><div id=""divPageHeader"" title=""Double Click to Customise Page Header""><center><p class=""heading4"">Double Click to Customise Page Header</center></div>"
                            End If
                            objDiv.Attributes("class") = "versaBoardHeaderDesign"
                        Else
                            objDiv.InnerHtml = "<div id=""divPageHeader"">" & strPageHeader & "</div>"
                        End If
                    Else
                        objDiv.InnerHtml = "<div id=""divPageHeader"">" & strPageHeader & "</div>"
                    End If

                    versaBoard.Controls.Add(objDiv)

                    objDiv = New HtmlGenericControl()
                    objDiv.TagName = "DIV"
                    objDiv.Attributes.Add("class", "versaBoardFooter")

                    ' Same designer rules as the header, applied to the footer with hdnPageFooter,
                    ' divPageFooter and the versaBoardFooterDesign class.
                    If Not IsNothing(Session("HDBOARD_DESIGNER")) Then
                        If blnIsAdmin And Session("HDBOARD_DESIGNER") = "1" Then
                            objDiv.Attributes.Add("ondblclick", "versaBoard.EditHTML('hdnPageFooter', 'divPageFooter')")

                            If strPageFooter <> "" Then
                                objDiv.InnerHtml = "<input type=""hidden"" id=""hdnPageFooter"" name=""hdnPageFooter"" value=""""/><div id=""divPageFooter"" title=""Double Click to Customise Page Footer"">" & strPageFooter & "</div>"
                            Else
                                objDiv.InnerHtml = "<input type=""hidden"" id=""hdnPageFooter"" name=""hdnPageFooter"" value=""""/><div id=""divPageFooter"" title=""Double Click to Customise Page Footer""><center><p class=""heading4"">Double Click to Customise Page Footer</center></div>"
                            End If
                            objDiv.Attributes("class") = "versaBoardFooterDesign"
                        Else
                            objDiv.InnerHtml = "<div id=""divPageHeader"">" & strPageFooter & "</div>"
                        End If
                    Else
                        objDiv.InnerHtml = "<div id=""divPageHeader"">" & strPageFooter & "</div>"
                    End If

                    versaBoard.Controls.Add(objDiv)

                    Dim objNode As System.Xml.XmlNode
                    Dim objChildNodes As System.Xml.XmlNodeList = objPage.ChildNodes
                    ' A page with no child nodes gets a prompt naming the board ID. Exit For then
                    ' leaves the page loop with j still equal to hdnPageID, so the not-found
                    ' message below is skipped.
                    If objChildNodes.Count = 0 Then
                        objDiv = New HtmlGenericControl()
                        objDiv.TagName = "DIV"
                        objDiv.ID = "divNewBoard"
                        objDiv.InnerHtml = "<center><p class=""heading3"">New Page for versaBoard (" & hdnBoardID.Value & ")<br /></p><div class=""versaBoardReportHighlight""><p class=""heading4"">Click and drag reports from ""Toolbox"" panel to add reports to page.</p></div></center>"

                        versaBoard.Controls.Add(objDiv)
                        Exit For
                    End If

                    For Each objNode In objChildNodes

                        ' Only Report elements are rendered, matched without regard to case. i
                        ' counts every Report element on the page, including ones later skipped,
                        ' and becomes the div's z-index, so later reports sit above earlier ones.
                        If objNode.Name.ToUpper = "REPORT" Then
                            i = i + 1

                            Dim intReportID As Integer = 0
                            Dim strReportStartDate As String = String.Empty
                            Dim strReportEndDate As String = String.Empty
                            Dim strReportBorderStyle As String = String.Empty
                            Dim strChartType As String = String.Empty
                            Dim strChartSeriesColours As String = String.Empty
                            Dim strChartSettings As String = String.Empty
                            Dim strEnable3D As String = String.Empty
                            Dim strShowTable As String = String.Empty
                            Dim strShowHeader As String = String.Empty
                            Dim strShowFooter As String = String.Empty
                            Dim strShowTitle As String = String.Empty
                            Dim strShowHeading As String = String.Empty
                            Dim strShowDescription As String = String.Empty
                            Dim strParameters As String = String.Empty
                            Dim strChartWidth As String = "300"
                            Dim strChartHeight As String = "200"

                            ' A missing reportid attribute leaves the ID at 0, and an ID of 0
                            ' skips the element entirely.
                            If Not IsNothing(objNode.Attributes("reportid")) Then
                                intReportID = CInt(objNode.Attributes("reportid").InnerText)
                            End If

                            If intReportID <> 0 Then

                                Dim strPosition() As String

                                Dim oReportDetails As New ReportDetails
                                oReportDetails.ConnectionString = strConnect
                                oReportDetails.ID = intReportID

                                ' Nothing is rendered for a report whose details do not load. Each
                                ' absent attribute gets a default: no border style, width 300,
                                ' height 300, no chart type, colours or settings, 3D off, dates
                                ' THISMONTH-3 to TODAY, table "none", header and footer hidden,
                                ' title and heading shown, description hidden, params "1".
                                If oReportDetails.GetReportDetails Then
                                    If Not IsNothing(objNode.Attributes("borderstyle")) Then
                                        strReportBorderStyle = objNode.Attributes("borderstyle").InnerText
                                    Else
                                        strReportBorderStyle = ""
                                    End If

                                    If Not IsNothing(objNode.Attributes("chartwidth")) Then
                                        strChartWidth = objNode.Attributes("chartwidth").InnerText
                                    Else
                                        strChartWidth = "300"
                                    End If

                                    If Not IsNothing(objNode.Attributes("chartheight")) Then
                                        strChartHeight = objNode.Attributes("chartheight").InnerText
                                    Else
                                        strChartHeight = "300"
                                    End If

                                    If Not IsNothing(objNode.Attributes("charttype")) Then
                                        strChartType = objNode.Attributes("charttype").InnerText
                                    Else
                                        strChartType = ""
                                    End If

                                    If Not IsNothing(objNode.Attributes("chartseriescolours")) Then
                                        strChartSeriesColours = objNode.Attributes("chartseriescolours").InnerText
                                    Else
                                        strChartSeriesColours = ""
                                    End If

                                    If Not IsNothing(objNode.Attributes("chartsettings")) Then
                                        strChartSettings = objNode.Attributes("chartsettings").InnerText
                                    Else
                                        strChartSettings = ""
                                    End If

                                    If Not IsNothing(objNode.Attributes("enable3d")) Then
                                        strEnable3D = objNode.Attributes("enable3d").InnerText
                                    Else
                                        strEnable3D = "false"
                                    End If

                                    If Not IsNothing(objNode.Attributes("startdate")) Then
                                        strReportStartDate = objNode.Attributes("startdate").InnerText
                                    Else
                                        strReportStartDate = "THISMONTH-3"
                                    End If

                                    If Not IsNothing(objNode.Attributes("enddate")) Then
                                        strReportEndDate = objNode.Attributes("enddate").InnerText
                                    Else
                                        strReportEndDate = "TODAY"
                                    End If


                                    If Not IsNothing(objNode.Attributes("showtable")) Then
                                        strShowTable = objNode.Attributes("showtable").InnerText
                                    Else
                                        strShowTable = "none"
                                    End If

                                    If Not IsNothing(objNode.Attributes("showheader")) Then
                                        strShowHeader = objNode.Attributes("showheader").InnerText
                                    Else
                                        strShowHeader = "false"
                                    End If

                                    If Not IsNothing(objNode.Attributes("showfooter")) Then
                                        strShowFooter = objNode.Attributes("showfooter").InnerText
                                    Else
                                        strShowFooter = "false"
                                    End If

                                    If Not IsNothing(objNode.Attributes("showtitle")) Then
                                        strShowTitle = objNode.Attributes("showtitle").InnerText
                                    Else
                                        strShowTitle = "true"
                                    End If

                                    If Not IsNothing(objNode.Attributes("showheading")) Then
                                        strShowHeading = objNode.Attributes("showheading").InnerText
                                    Else
                                        strShowHeading = "true"
                                    End If

                                    If Not IsNothing(objNode.Attributes("showdescription")) Then
                                        strShowDescription = objNode.Attributes("showdescription").InnerText
                                    Else
                                        strShowDescription = "false"
                                    End If

                                    If Not IsNothing(objNode.Attributes("params")) Then
                                        strParameters = objNode.Attributes("params").InnerText
                                    Else
                                        strParameters = "1"
                                    End If

                                    ' position holds "left,top", for example "120,40" or "10%,5".
                                    ' Without the attribute, both become 0. The code expects at
                                    ' least two comma-separated parts.
                                    If Not IsNothing(objNode.Attributes("position")) Then
                                        strPosition = Split(objNode.Attributes("position").InnerText, ",")
                                    Else
                                        strPosition = New String() {0, 0}
                                    End If

                                    ' When no chart type is stored, the report's own XML decides
                                    ' it. The first ChartData element whose text is TRUE, in any
                                    ' case, sets the type to "report" and, if it has an engine
                                    ' attribute, sets the engine number. Otherwise the engine
                                    ' stays 2; it is passed on only in the designer data.
                                    Dim intChartEngine As Integer = 2
                                    If strChartType = "" Then
                                        Try
                                            Dim strReportXML As String = oReportDetails.Report
                                            Dim xmlReportDoc = New System.Xml.XmlDocument()
                                            xmlReportDoc.XmlResolver = Nothing
                                            xmlReportDoc.LoadXml(strReportXML)
                                            Dim nodList As System.Xml.XmlElement = Nothing
                                            Dim nodLists As System.Xml.XmlNodeList = xmlReportDoc.GetElementsByTagName("ChartData")
                                            For Each nodList In nodLists
                                                If nodList.InnerText.ToUpper = "TRUE" Then
                                                    If nodList.HasAttribute("engine") Then
                                                        intChartEngine = CInt(nodList.GetAttribute("engine"))
                                                    End If
                                                    strChartType = "report"
                                                    Exit For
                                                End If
                                            Next
                                        Catch ex As Exception
                                            ' Any failure while parsing the report XML or reading
                                            ' the engine leaves the chart type empty instead of
                                            ' stopping the page.
                                            strChartType = ""
                                        End Try
                                    End If

                                    Dim objRepChart As New ReportingDashboardChart
                                    ' LoadControl builds the control from its .ascx file, so its
                                    ' markup and child controls exist. Every setting below is
                                    ' copied onto it as a string before it is added to the page.
                                    objRepChart = LoadControl("~/Controls/ReportingDashboard/ReportingDashboardChart.ascx")
                                    objRepChart.ReportID = intReportID
                                    objRepChart.StartDate = strReportStartDate
                                    objRepChart.EndDate = strReportEndDate
                                    objRepChart.ChartType = strChartType
                                    objRepChart.ChartSeriesColours = strChartSeriesColours
                                    objRepChart.ChartSettings = strChartSettings
                                    objRepChart.Enable3D = strEnable3D
                                    objRepChart.ShowTable = strShowTable
                                    objRepChart.ShowHeader = strShowHeader
                                    objRepChart.ShowFooter = strShowFooter
                                    objRepChart.ShowTitle = strShowTitle
                                    objRepChart.ShowHeading = strShowHeading
                                    objRepChart.ShowDescription = strShowDescription
                                    objRepChart.ChartWidth = strChartWidth
                                    objRepChart.ChartHeight = strChartHeight
                                    objRepChart.Params = strParameters

                                    objDiv = New HtmlGenericControl()
                                    objDiv.TagName = "DIV"
                                    objDiv.ID = System.Guid.NewGuid().ToString
                                    ' A stored border style is combined with
                                    ' versaBoardReportBorder-Default. Without one, the plain
                                    ' versaBoardReport class applies.
                                    If strReportBorderStyle <> "" Then
                                        objDiv.Attributes("class") = strReportBorderStyle & " versaBoardReportBorder-Default "
                                    Else
                                        objDiv.Attributes("class") = "versaBoardReport"
                                    End If

                                    ' Sizes without % end with exactly one px suffix: "300" and
                                    ' "300px" both become "300px", while "50%" is kept. These
                                    ' normalized values are also what the designer JSON receives.
                                    If strChartWidth.IndexOf("%") = -1 Then
                                        strChartWidth = Replace(strChartWidth, "px", "") & "px"
                                    End If

                                    If strChartHeight.IndexOf("%") = -1 Then
                                        strChartHeight = Replace(strChartHeight, "px", "") & "px"
                                    End If

                                    ' Left and top follow the same rule: position "10,20%" gives
                                    ' "left: 10px; top: 20%". The third Report element on the page
                                    ' gets z-index 3.
                                    objDiv.Attributes("style") = "z-index: " & i.ToString & "; width: " & strChartWidth & "; height: " & strChartHeight & "; left: " & If(strPosition(0).IndexOf("%") <> -1, strPosition(0), strPosition(0) & "px") & "; top: " & If(strPosition(1).IndexOf("%") <> -1, strPosition(1), strPosition(1) & "px") & ";"
                                    ' In designer view the class and style are rebuilt. Pixel
                                    ' width and height are dropped, and only percentage sizes are
                                    ' appended after the position.
                                    If Not IsNothing(Session("HDBOARD_DESIGNER")) AndAlso (blnIsAdmin And Session("HDBOARD_DESIGNER") = "1") Then

                                        objDiv.Attributes("class") = "versaBoardDesign"
                                        objDiv.Attributes("style") = "z-index: " & i.ToString & "; left: " & If(strPosition(0).IndexOf("%") <> -1, strPosition(0), strPosition(0) & "px") & "; top: " & If(strPosition(1).IndexOf("%") <> -1, strPosition(1), strPosition(1) & "px") & "; "
                                        If strChartWidth.IndexOf("%") <> -1 Then
                                            objDiv.Attributes("style") &= "width: " & strChartWidth
                                        End If

                                        If strChartHeight.IndexOf("%") <> -1 Then
                                            objDiv.Attributes("style") &= "height: " & strChartHeight
                                        End If

                                        ' The widget's full settings go into a hidden input with
                                        ' ID hdnReportData_<div GUID>, so each copy of a report on
                                        ' the page has its own data. OldPosition and NewPosition
                                        ' both start as the stored position, and ActionType starts
                                        ' empty.
                                        Dim oReportData As New versaBoardReport.ReportData
                                        oReportData.BoardID = CInt(hdnBoardID.Value)
                                        oReportData.PageID = j
                                        oReportData.ReportID = intReportID
                                        oReportData.OldPosition = Join(strPosition, ",")
                                        oReportData.NewPosition = Join(strPosition, ",")
                                        oReportData.Enable3D = strEnable3D
                                        oReportData.ChartEngine = intChartEngine
                                        oReportData.ChartType = strChartType
                                        oReportData.ChartSeriesColours = strChartSeriesColours
                                        oReportData.ChartSettings = strChartSettings
                                        oReportData.ChartWidth = strChartWidth
                                        oReportData.ChartHeight = strChartHeight
                                        oReportData.StartDate = strReportStartDate
                                        oReportData.EndDate = strReportEndDate
                                        oReportData.ShowTable = strShowTable
                                        oReportData.ShowHeader = strShowHeader
                                        oReportData.ShowFooter = strShowFooter
                                        oReportData.ShowTitle = strShowTitle
                                        oReportData.ShowHeading = strShowHeading
                                        oReportData.ShowDescription = strShowDescription
                                        oReportData.Parameters = strParameters
                                        oReportData.ActionType = ""

                                        Dim objReportData As New System.Web.UI.HtmlControls.HtmlInputHidden
                                        objReportData.ID = "hdnReportData_" & objDiv.ID
                                        Using ms As New System.IO.MemoryStream()
                                            Dim serializer As New Runtime.Serialization.Json.DataContractJsonSerializer(oReportData.GetType())
                                            serializer.WriteObject(ms, oReportData)
                                            ' The stream is rewound to 0 after writing, so the
                                            ' reader returns the whole JSON text.
                                            ms.Position = 0
                                            Using sr As New System.IO.StreamReader(ms)
                                                objReportData.Value = sr.ReadToEnd()
                                            End Using
                                        End Using

                                        objDiv.Controls.Add(objReportData)

                                        ' Mouse down and up drive moving the widget. Two 22px
                                        ' buttons floated right call EditMode and Remove, each
                                        ' passing the div ID and report ID.
                                        objDiv.Attributes("onmouseover") = "versaBoard.MouseOver(this);"
                                        objDiv.Attributes("onmouseout") = "versaBoard.MouseOut(this);"
                                        objDiv.Attributes("onmousedown") = "versaBoard.StartMove(event, '" & objDiv.ID & "', " & intReportID.ToString & ");"
                                        objDiv.Attributes("onmouseup") = "versaBoard.StopMove();"

                                        Dim objDiv2 As New System.Web.UI.HtmlControls.HtmlGenericControl()

                                        objDiv2.TagName = "DIV"
                                        objDiv2.Attributes("title") = "Edit"
                                        objDiv2.Attributes("style") = "cursor: pointer; width: 22px; height: 22px; float: right;"
                                        objDiv2.Attributes("onclick") = "versaBoard.EditMode('" & objDiv.ID & "', " & intReportID.ToString & ");"
                                        objDiv2.InnerHtml = "<img src=""../../images/editor1.png"" width=""16"" hspace=""4"" vspace=""4"" border=""0"" align=""absmiddle"" />"
                                        objDiv.Controls.Add(objDiv2)

                                        objDiv2 = New HtmlGenericControl()
                                        objDiv2.TagName = "DIV"
                                        objDiv2.Attributes("title") = "Remove"
                                        objDiv2.Attributes("style") = "cursor: pointer; width: 22px; height: 22px; float: Right;"
                                        objDiv2.Attributes("onclick") = "versaBoard.Remove('" & objDiv.ID & "', " & intReportID.ToString & ");"
                                        objDiv2.InnerHtml = "<img src=""../../images/trash.png"" width=""16"" hspace=""4"" vspace=""4"" border=""0"" align=""absmiddle"" />"
                                        objDiv.Controls.Add(objDiv2)

                                    End If


                                    ' The chart control goes in last, after any hidden data and
                                    ' buttons, and the div is then appended to the board.
                                    objDiv.Controls.Add(objRepChart)
                                    versaBoard.Controls.Add(objDiv)

                                End If
                                oReportDetails = Nothing
                            End If
                        End If
                    Next

                    ' Leaves the page loop once the requested page is rendered, keeping j equal to
                    ' hdnPageID.
                    Exit For
                End If
            Next

            ' j differs from hdnPageID only when no Page element sits at that position, for
            ' example pageid 0 or a board with no pages.
            If j <> CInt(hdnPageID.Value) Then
                Dim objDiv As New System.Web.UI.HtmlControls.HtmlGenericControl()
                objDiv.TagName = "DIV"
                objDiv.InnerHtml = "<center><p class=""heading4"">Cannot find versaBoard with PageID " & hdnPageID.Value & "</p></center>"
                versaBoard.Controls.Add(objDiv)
            End If

        Else
            ' With no stored board XML, board 0 shows the new-board prompt. Any other ID,
            ' including the default -1 when no row exists for it, shows the not-found message.
            If hdnBoardID.Value = "0" Then

                Dim objDiv As System.Web.UI.HtmlControls.HtmlGenericControl
                objDiv = New HtmlGenericControl()
                objDiv.TagName = "DIV"
                objDiv.ID = "divNewBoard"
                objDiv.InnerHtml = "<center><p class=""heading3"">New versaBoard<br /></p><div class=""versaBoardReportHighlight""><p class=""heading4"">Click and drag reports from ""Toolbox"" panel to add reports to Board.</p></div></center>"

                versaBoard.Controls.Add(objDiv)
            Else
                Dim objDiv As New System.Web.UI.HtmlControls.HtmlGenericControl()
                objDiv.TagName = "DIV"
                objDiv.InnerHtml = "<center><p class=""heading4"">Cannot find versaBoard with ID " & hdnBoardID.Value & "</p></center>"
                versaBoard.Controls.Add(objDiv)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the board row and then its queue rows, both keyed on the board ID; board 0 is never
    ''' deleted. Page_Load calls it only for administrators and then redirects to board 1.
    ''' </summary>
    Public Sub DeleteVersaBoard(ByVal intBoardID As Integer)
        If intBoardID = 0 Then
            Exit Sub
        End If

        Dim strSQL As String = String.Empty

        strSQL = "DELETE FROM tbl_versaBoard WHERE versaBoardID = " & intBoardID.ToString
        Dim dbVB As New SqlDatabase(strConnect)
        dbVB.ExecuteNonQuery(CommandType.Text, strSQL)

        ' The second statement reuses the same SqlDatabase and runs only if the first one
        ' completed without an exception.
        strSQL = "DELETE FROM tbl_versaBoardQueues WHERE versaBoardID = " & intBoardID.ToString
        dbVB.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub

End Class
