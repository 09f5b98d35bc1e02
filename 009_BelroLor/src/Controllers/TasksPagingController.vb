' Supplies the data behind paged task grids: the visible column headers, one page of tasks, a
' task's audit log or its attachments, and the notes of one audit entry. It also runs small
' updates that flag or mark audit entries. Each action validates a security token through
' SecurityCheck, which also yields the user ID, timezone and region kept in the controller's
' fields for that request. Rows are flattened into positional value lists with matching width
' lists, so the order of the adds is what the client reads. Task columns come from the user's
' saved XML or a site XML file, and GetGridColumns and GetRecordsByPage read that source the same
' way.
Imports System.Web.Http
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Web
Imports System.Web.Hosting

Namespace Controllers
    ''' <summary>
    ''' The token arrives as an action argument. The POST actions read the rest of their input from
    ''' posted form fields, not from bound parameters, so renaming a form field breaks the client
    ''' silently.
    ''' </summary>
    Public Class TasksPagingController
        Inherits ApiController

        ''' <summary>
        ''' Read once per controller instance from the application configuration; every SqlDatabase
        ''' and SecurityCheck in this class is given this string.
        ''' </summary>
        Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
        ''' <summary>
        ''' Site-wide settings used throughout: the custom-view switch, page size, region, database
        ''' timezone, site ID and the SysLabels lookup for column titles.
        ''' </summary>
        Private oGlobalSettings As New GlobalSettings
        ''' <summary>
        ''' Set from the validated token by each action and -1 until then. MarkAuditLog declares a
        ''' local of the same name, so that action leaves this field unchanged.
        ''' </summary>
        Private intUserID As Integer = -1
        ''' <summary>
        ''' The caller's timezone and region, copied from the token's user details and handed to
        ''' TimezoneFormatTools so that dates are shown in the caller's zone and culture.
        ''' </summary>
        Private strUserTimezone As String = String.Empty
        Private strUserCulture As String = String.Empty

#Region "Data Retrieval"

        ''' <summary>
        ''' Returns one string per visible column, in the order of the Column nodes. With custom
        ''' views on, the source is the MyTaskColumns part of the user's saved Customisation XML. If
        ''' there is no token, the token is invalid, or the section is empty or missing, it falls
        ''' back to custom_tasks.xml. With custom views off, the source is default_tasks.xml. The
        ''' file-based cases need no valid token.
        ''' </summary>
        <ActionName("GetGridColumns")>
        <HttpGet()>
        Public Function GetGridColumns(ByVal SecurityToken As String) As IHttpActionResult
            Dim arrColumns As New List(Of String)
            Dim strSQL As String = String.Empty
            Dim strCustomAssignmentList As String = String.Empty

            Dim xmlSrc As New XmlDocument
            Dim xmlNodes As XmlNodeList = Nothing
            Dim xmlItem As XmlNode
            Dim strFieldParams As String
            Dim blnUseSysLabel As Boolean
            Dim strPrefix As String = String.Empty
            Dim intTargetSortOrder As Integer = -1

            If oGlobalSettings.EnableCustomViews Then
                If SecurityToken <> "" Then
                    Dim oSec As New SecurityCheck
                    oSec.ConnectionString = strConnect

                    If oSec.CheckSecurityToken(SecurityToken) Then
                        intUserID = oSec.UserID
                        ' Customisation holds the user's saved view settings as XML text. A
                        ' missing row or a NULL leaves the string empty, which leads to the file
                        ' fallback below.
                        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString
                        Dim oDR As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

                        If oDR.Read Then
                            If Not IsDBNull(oDR("Customisation")) Then
                                strCustomAssignmentList = oDR("Customisation")
                            End If
                        End If
                        ' The reader is closed before any XML work so the connection is not held
                        ' while parsing.
                        oDR.Close()
                        oDR = Nothing
                    End If
                    oSec = Nothing
                End If
                ' An empty string is never parsed; LoadXml on empty text would throw.
                If strCustomAssignmentList <> "" Then
                    xmlSrc.LoadXml(strCustomAssignmentList)
                    If xmlSrc.GetElementsByTagName("MyTaskColumns").Count > 0 Then
                        ' The Column entries are expected three levels down: they are the children
                        ' of the first child of the first child of the first MyTaskColumns
                        ' element. If the structure is shallower, ChildNodes(0) returns Nothing
                        ' and the next access throws.
                        xmlNodes = xmlSrc.GetElementsByTagName("MyTaskColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                    End If
                End If
                ' Reached with custom views on whenever no usable per-user list was found.
                If IsNothing(xmlNodes) Then
                    xmlSrc.Load(HostingEnvironment.MapPath("~/custom_tasks.xml"))
                    xmlNodes = xmlSrc.GetElementsByTagName("Column")
                End If
            Else
                ' With custom views off, user settings are ignored and no database call is made.
                xmlSrc.Load(HostingEnvironment.MapPath("~/default_tasks.xml"))
                xmlNodes = xmlSrc.GetElementsByTagName("Column")
            End If

            strFieldParams = String.Empty
            blnUseSysLabel = False
            strPrefix = String.Empty
            intTargetSortOrder = -1

            ' Each Column node supplies the attributes visible, usesystemlabel, prefix and sortid,
            ' and its inner text is the title. A missing attribute makes Attributes(...) return
            ' Nothing, and reading InnerText then throws.
            For Each xmlItem In xmlNodes
                strPrefix = ""
                strFieldParams = ""
                blnUseSysLabel = False
                intTargetSortOrder = -1
                ' CBool accepts text such as "True" or "false"; any other text makes the
                ' conversion throw.
                If CBool(xmlItem.Attributes("visible").InnerText) = True Then
                    strFieldParams = xmlItem.InnerText
                    ' The other attributes are read only for visible nodes, so hidden nodes may
                    ' omit them.
                    blnUseSysLabel = CBool(xmlItem.Attributes("usesystemlabel").InnerText)
                    strPrefix = xmlItem.Attributes("prefix").InnerText
                    ' A non-numeric sortid falls back to 1, so the column gets the case-1 title.
                    ' Example: sortid "x" with usesystemlabel true yields the prefix plus
                    ' SysLabels("SysLabel40"), followed by ",1".
                    intTargetSortOrder = CInt(If(IsNumeric(xmlItem.Attributes("sortid").InnerText), CInt(xmlItem.Attributes("sortid").InnerText), "1"))

                    ' The sort ID decides whether a system label may replace the node text. IDs 1,
                    ' 2 and 13 to 21 use a fixed SysLabels key when usesystemlabel is true. IDs 3
                    ' to 12 always use the prefix plus the node text. An ID outside 1 to 21
                    ' matches no case and keeps the bare node text without its prefix.
                    Select Case intTargetSortOrder
                        Case 1
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel40"), strPrefix & strFieldParams)
                        Case 2
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel32"), strPrefix & strFieldParams)
                        Case 3
                            strFieldParams = strPrefix & strFieldParams
                        Case 4
                            strFieldParams = strPrefix & strFieldParams
                        Case 5
                            strFieldParams = strPrefix & strFieldParams
                        Case 6
                            strFieldParams = strPrefix & strFieldParams
                        Case 7
                            strFieldParams = strPrefix & strFieldParams
                        Case 8
                            strFieldParams = strPrefix & strFieldParams
                        Case 9
                            strFieldParams = strPrefix & strFieldParams
                        Case 10
                            strFieldParams = strPrefix & strFieldParams
                        Case 11
                            strFieldParams = strPrefix & strFieldParams
                        Case 12
                            strFieldParams = strPrefix & strFieldParams
                        Case 13
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel8"), strPrefix & strFieldParams)
                        Case 14
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel9"), strPrefix & strFieldParams)
                        Case 15
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel10"), strPrefix & strFieldParams)
                        Case 16
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel12"), strPrefix & strFieldParams)
                        Case 17
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel13"), strPrefix & strFieldParams)
                        Case 18
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel14"), strPrefix & strFieldParams)
                        Case 19
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel24"), strPrefix & strFieldParams)
                        Case 20
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel25"), strPrefix & strFieldParams)
                        Case 21
                            strFieldParams = If(blnUseSysLabel, strPrefix & oGlobalSettings.SysLabels("SysLabel26"), strPrefix & strFieldParams)
                    End Select
                    'Build up column listing
                    strFieldParams = strFieldParams & "," & intTargetSortOrder.ToString
                    ' Example: prefix "", text "Owner", sortid 7 gives "Owner,7". The sort ID
                    ' always follows the last comma, since a title may itself contain commas.
                    arrColumns.Add(strFieldParams)
                End If
            Next

            If arrColumns Is Nothing Then
                Return NotFound()
            Else
                Return Ok(arrColumns)
            End If

        End Function

        ''' <summary>
        ''' Reads PageNum, OrderByID, ReqEmail, QueueID, GroupID, UserID and StatusIDs from the
        ''' form. After the token check it fetches a page through Get_Tasks_By_Page and fills the
        ''' paging header. It then turns each row into a CustomColumns entry: seven fixed leading
        ''' values followed by one value per visible configured column. Page 1 or 0 also carries the
        ''' status filter list. A failed check returns the object with only a permission message.
        ''' </summary>
        <ActionName("GetRecordsByPage")>
        <HttpPost()>
        Public Function GetRecordsByPage(ByVal SecurityToken As String) As IHttpActionResult
            Dim httpRequest = HttpContext.Current.Request
            ' Non-numeric form values make these CInt calls throw before the token check and
            ' outside any Try, so the request ends with an error response, not a system message.
            Dim intPageNum As Integer = CInt(httpRequest.Form("PageNum"))
            Dim intSortOrder As Integer = CInt(httpRequest.Form("OrderByID"))
            ' Quotes are doubled here. The value itself is only compared with "-1" below and is
            ' otherwise replaced by the caller's own email.
            Dim strReqContactEmail As String = Replace(httpRequest.Form("ReqEmail"), "'", "''", 1, -1, CompareMethod.Text)
            Dim intQueueID As Integer = CInt(httpRequest.Form("QueueID"))
            Dim intGroupID As Integer = CInt(httpRequest.Form("GroupID"))
            Dim intReqUserID As Integer = CInt(httpRequest.Form("UserID"))
            Dim strStatusIDs As String = Replace(httpRequest.Form("StatusIDs"), "'", "''", 1, -1, CompareMethod.Text)
            Dim blnPermission As Boolean = False
            Dim oUtils As New utils1
            Dim strCustomAssignmentList As String = String.Empty
            Dim strSQL As String = String.Empty

            ' One SqlDatabase serves both the customisation read and the filter query further
            ' down.
            Dim oSD As New SqlDatabase(strConnect)
            Dim oDR As SqlDataReader

            If SecurityToken <> "" Then
                Dim oSec As New SecurityCheck
                oSec.ConnectionString = strConnect

                If oSec.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSec.UserID

                    ' A UserID of 0 means the caller's own tasks.
                    If intReqUserID = 0 Then
                        intReqUserID = intUserID
                    End If
                    ' "-1" clears the email filter, which Get_Tasks_By_Page then passes as a
                    ' database NULL. Any other ReqEmail is replaced with the authenticated user's
                    ' email, so only the caller's own address can be used as the filter.
                    If strReqContactEmail = "-1" Then
                        strReqContactEmail = ""
                    Else
                        strReqContactEmail = oSec.UserDetails.Email
                    End If
                    strUserTimezone = oSec.UserDetails.UserTimezone
                    strUserCulture = oSec.UserDetails.UserRegion
                    blnPermission = True
                End If
                oSec = Nothing
            End If

            ' Created in every case so the response always has a header to carry either data or a
            ' message.
            Dim oVPD As New versaPagingData
            If blnPermission Then
                Try
                    Dim intTotalRecords As Integer = 0
                    ' The page size comes from the site settings, not from the client.
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim strSysMsg As String = String.Empty
                    Dim oDS As New DataSet
                    ' Get_Tasks_By_Page returns the page rows in its first table and the total row
                    ' count through the ByRef argument. strSysMsg is passed ByRef, but that
                    ' function never assigns it, so it stays empty.
                    oDS = Get_Tasks_By_Page(strReqContactEmail, intQueueID, intGroupID, intReqUserID, strStatusIDs, intSortOrder, intPageNum, intPageSize, intTotalRecords, strSysMsg)
                    oVPD.versaPagingHeader.TotalRecords = intTotalRecords
                    ' Total pages round up: 45 records at a page size of 20 gives 45 / 20 = 2.25,
                    ' so 3 pages. 0 records gives 0 pages.
                    oVPD.versaPagingHeader.TotalPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
                    oVPD.versaPagingHeader.PageSize = intPageSize
                    oVPD.versaPagingHeader.PageNumber = intPageNum
                    ' Boolean.ToString gives "True" or "False", telling the client which column
                    ' source applied.
                    oVPD.versaPagingHeader.CustomView = oGlobalSettings.EnableCustomViews.ToString
                    oVPD.versaPagingHeader.SystemMessage = strSysMsg

                    ' The formatter converts stored dates from the database timezone to the
                    ' caller's timezone and culture. It is used for the due date in the hover text
                    ' and for every DateTime column.
                    Dim oTzo As New TimezoneFormatTools
                    oTzo.Culture = strUserCulture
                    oTzo.Region = oGlobalSettings.Region
                    oTzo.Timezone = strUserTimezone
                    oTzo.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    ' The column configuration is loaded only when the page has rows, so an empty
                    ' page costs no XML or customisation read.
                    If oDS.Tables(0).Rows.Count > 0 Then
                        'Get visible column list
                        Dim xmlSrc As New XmlDocument
                        Dim xmlNodes As XmlNodeList = Nothing

                        ' Uses the same source selection as GetGridColumns. The two must stay
                        ' identical, or the cells added per row would no longer line up with the
                        ' headers that method returns.
                        If Not oGlobalSettings.EnableCustomViews Then
                            xmlSrc.Load(HostingEnvironment.MapPath("~/default_tasks.xml"))
                            xmlNodes = xmlSrc.GetElementsByTagName("Column")
                        Else
                            strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString
                            oDR = oSD.ExecuteReader(CommandType.Text, strSQL)

                            If oDR.Read Then
                                If Not IsDBNull(oDR("Customisation")) Then
                                    strCustomAssignmentList = oDR("Customisation")
                                End If
                            End If
                            oDR.Close()
                            oDR = Nothing

                            If strCustomAssignmentList <> "" Then
                                xmlSrc.LoadXml(strCustomAssignmentList)
                                If xmlSrc.GetElementsByTagName("MyTaskColumns").Count > 0 Then
                                    xmlNodes = xmlSrc.GetElementsByTagName("MyTaskColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                                End If
                            End If
                            If IsNothing(xmlNodes) Then
                                xmlSrc.Load(HostingEnvironment.MapPath("~/custom_tasks.xml"))
                                xmlNodes = xmlSrc.GetElementsByTagName("Column")
                            End If
                        End If

                        ' Each row becomes one CustomColumns. DisplayValues and ColumnWidths grow
                        ' in step, one width per value, for every add below.
                        For Each oDRX As DataRow In oDS.Tables(0).Rows
                            Dim objCustomColumns As New versaPagingData.CustomColumns
                            Dim xmlColumn As XmlNode
                            Dim strFieldParams As String = String.Empty
                            Dim strColData As String = String.Empty
                            Dim objCounter As Object
                            Dim arrColFields() As String = Nothing
                            Dim intRecordTypeID As Integer = 0

                            ' The leading values are fixed in this order: TaskID, RecordID,
                            ' RecordTypeID (0 when NULL), WorkflowOrder (-1 when NULL), NumEmails,
                            ' NumAtt, then the hover script. The configured columns therefore
                            ' start at the eighth position.
                            If Not IsDBNull(oDRX("RecordTypeID")) Then
                                intRecordTypeID = CInt(oDRX("RecordTypeID"))
                            End If
                            'Always show TaskID!
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("TaskID")))
                            objCustomColumns.ColumnWidths.Add("0")
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("RecordID")))
                            objCustomColumns.ColumnWidths.Add("0")
                            objCustomColumns.DisplayValues.Add(intRecordTypeID.ToString)
                            objCustomColumns.ColumnWidths.Add("20")
                            If Not IsDBNull(oDRX("WorkflowOrder")) Then
                                objCustomColumns.DisplayValues.Add(CInt(oDRX("WorkflowOrder")).ToString())
                                objCustomColumns.ColumnWidths.Add("20")
                            Else
                                objCustomColumns.DisplayValues.Add("-1")
                                objCustomColumns.ColumnWidths.Add("20")
                            End If
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("NumEmails")).ToString())
                            objCustomColumns.ColumnWidths.Add("20")
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("NumAtt")).ToString())
                            objCustomColumns.ColumnWidths.Add("20")

                            Dim strHover As String = String.Empty
                            Dim strTitle As String = String.Empty
                            Dim strReq As String = String.Empty
                            Dim strStatus As String = String.Empty
                            Dim strDueDate As String = String.Empty
                            Dim intRecordID As Integer = 0

                            ' These values feed only the hover text, not the grid columns.
                            If Not IsDBNull(oDRX("RecordSubject")) Then strTitle = oDRX("RecordSubject")
                            If Not IsDBNull(oDRX("CFN")) Then strReq = oDRX("CFN")
                            ' The last name is always added after a space, so a NULL first name
                            ' leaves a leading space. For example, CLN "B" alone gives " B".
                            If Not IsDBNull(oDRX("CLN")) Then strReq = strReq & " " & oDRX("CLN")
                            If Not IsDBNull(oDRX("RecordStatus")) Then strStatus = oDRX("RecordStatus")
                            ' The due date appears in the caller's timezone with the same
                            ' formatting as the grid dates.
                            If Not IsDBNull(oDRX("RecordDueDate")) Then strDueDate = oTzo.DisplayFormat(CDate(oDRX("RecordDueDate")), True)
                            If Not IsDBNull(oDRX("RecordID")) Then intRecordID = CInt(oDRX("RecordID"))

                            ' Builds a JavaScript call string of the form Tip('<table...>', ...)
                            ' for the row tooltip. Subject and requestor are HTML-encoded and then
                            ' JavaScript-string-encoded before they sit inside the single-quoted
                            ' argument. The status only has its single quotes backslash-escaped.
                            strHover = "Tip('<table border=0 cellpadding=2 cellspacing=0 width=230>" &
                                "<tr>" &
                                    "<td align=left valign=top nowrap=nowrap>Subject:</td>" &
                                    "<td width=10 nowrap=nowrap>&nbsp;</td>" &
                                    "<td align=left valign=top width=100%>" & HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(strTitle)) & "</td>" &
                                "</tr>" &
                                "<tr>" &
                                    "<td align=left valign=top nowrap=nowrap>Requestor:</td>" &
                                    "<td width=10 nowrap=nowrap>&nbsp;</td>" &
                                    "<td align=left valign=top width=100%>" & HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(strReq)) & "</td>" &
                                "</tr>" &
                                "<tr>" &
                                    "<td align=left valign=top nowrap=nowrap>Status:</td>" &
                                    "<td width=10 nowrap=nowrap>&nbsp;</td>" &
                                    "<td align=left valign=top width=100%>" & Replace(strStatus, "'", "\'") & "</td>" &
                                "</tr>" &
                                "<tr>" &
                                    "<td align=left valign=top nowrap=nowrap>Due Date:</td>" &
                                    "<td width=10 nowrap=nowrap>&nbsp;</td>" &
                                    "<td align=left valign=top width=100%>" & strDueDate & "</td>" &
                                "</tr>"
                            ' Record types 1, 4 and 8 close the table and append a TITLE argument
                            ' made of "Goto", a type-specific system label and the record ID. For
                            ' example, type 1 with record 512 gives 'Goto ' plus
                            ' SysLabels("SysLabel2") plus ' 512'.
                            Select Case intRecordTypeID
                                Case 1
                                    strHover = strHover & "</table>', TITLE, 'Goto " & oGlobalSettings.SysLabels("SysLabel2") & " " & intRecordID.ToString & "');"
                                Case 4
                                    strHover = strHover & "</table>', TITLE, 'Goto " & oGlobalSettings.SysLabels("SysLabel34") & " " & intRecordID.ToString & "');"
                                Case 8
                                    strHover = strHover & "</table>', TITLE, 'Goto " & oGlobalSettings.SysLabels("SysLabel42") & " " & intRecordID.ToString & "');"
                            End Select

                            ' The hover script is the seventh value, with width "0".
                            objCustomColumns.DisplayValues.Add(strHover)
                            objCustomColumns.ColumnWidths.Add("0") 'Mouseover Title

                            ' Appends one value and one width per visible configured column, in
                            ' node order. Hidden nodes add nothing, so the count per row equals
                            ' the count GetGridColumns returns.
                            For Each xmlColumn In xmlNodes
                                arrColFields = Nothing
                                strFieldParams = ""
                                strColData = ""
                                If CBool(xmlColumn.Attributes("visible").InnerText) Then
                                    ' The datafield attribute may join several field names with
                                    ' "+". The first trimmed name picks how the column is handled,
                                    ' based on the runtime type of its value in this row.
                                    arrColFields = Split(xmlColumn.Attributes("datafield").InnerText, "+")
                                    strColData = xmlColumn.Attributes("width").InnerText
                                    objCustomColumns.ColumnWidths.Add(strColData)
                                    strFieldParams = Trim(arrColFields(0))

                                    ' A NULL value reports System.DBNull as its type, matches none
                                    ' of the named types and ends in Case Else, which adds an
                                    ' empty string. For combined string columns the first field
                                    ' alone decides this, so a NULL first field yields "" even
                                    ' when later fields have values.
                                    Select Case oDRX(strFieldParams).GetType().ToString
                                        Case "System.Int32"
                                            If Not IsDBNull(oDRX(strFieldParams)) Then
                                                objCustomColumns.DisplayValues.Add(CInt(oDRX(strFieldParams)))
                                            Else
                                                objCustomColumns.DisplayValues.Add(0)
                                            End If
                                        Case "System.Int64"
                                            If Not IsDBNull(oDRX(strFieldParams)) Then
                                                objCustomColumns.DisplayValues.Add(CLng(oDRX(strFieldParams)))
                                            Else
                                                objCustomColumns.DisplayValues.Add(0)
                                            End If
                                        ' Joins the values of all named fields with single spaces,
                                        ' skipping blank names, the literal token ' ' and NULL
                                        ' values. Example: datafield "CFN + ' ' + CLN" with values
                                        ' A and B gives "A B"; with CLN NULL it gives "A".
                                        Case "System.String"
                                            strFieldParams = ""
                                            For objCounter = 0 To UBound(arrColFields)
                                                If arrColFields(objCounter).Trim <> "" And arrColFields(objCounter).Trim <> "' '" Then
                                                    If Not IsDBNull(oDRX(arrColFields(objCounter).Trim)) Then
                                                        strFieldParams = strFieldParams & If(strFieldParams <> "", " ", "") & oDRX(arrColFields(objCounter).Trim)
                                                    Else
                                                        strFieldParams = strFieldParams & ""
                                                    End If
                                                End If
                                            Next
                                            objCustomColumns.DisplayValues.Add(strFieldParams)
                                        Case "System.DateTime"
                                            If Not IsDBNull(oDRX(strFieldParams)) Then
                                                ' Only the first space of the formatted date is
                                                ' replaced with a line break, so date and time show
                                                ' on two lines. Any later space, such as one before
                                                ' AM or PM, remains.
                                                objCustomColumns.DisplayValues.Add(Replace(oTzo.DisplayFormat(CDate(oDRX(strFieldParams)), True), " ", "<br />", 1, 1, CompareMethod.Text))
                                            Else
                                                objCustomColumns.DisplayValues.Add(Replace(oTzo.DisplayFormat(#1/1/1900#, True), " ", "<br />", 1, 1, CompareMethod.Text))
                                            End If
                                        Case Else
                                            ' Any other type, such as decimal or boolean, is shown
                                            ' as its CStr text.
                                            If Not IsDBNull(oDRX(strFieldParams)) Then
                                                objCustomColumns.DisplayValues.Add(CStr(oDRX(strFieldParams)))
                                            Else
                                                objCustomColumns.DisplayValues.Add("")
                                            End If
                                    End Select
                                End If
                            Next
                            ' The finished row joins versaData in the order the procedure returned
                            ' the rows.
                            oVPD.versaData.Add(objCustomColumns)
                            objCustomColumns = Nothing
                        Next
                    End If
                    oDS.Dispose()
                    oDS = Nothing
                    oTzo = Nothing
                Catch ex As Exception
                    ' An exception ends row building, but rows already added stay in versaData and
                    ' the header values set earlier are kept. The HTML message goes to
                    ' SystemMessage and includes the stack trace only in debug mode.
                    If AppConfiguration.Debug Then
                        oVPD.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>"
                    Else
                        oVPD.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>"
                    End If
                End Try

                ' Filter choices are sent only with the first page (PageNum 1 or 0), so later
                ' pages arrive without them.
                If intPageNum = 1 Or intPageNum = 0 Then
                    'ActionStatus Filter values
                    strSQL = "SELECT ActionStatusID As Value, ActionStatus As Text FROM tbl_ActionStatus UNION SELECT 100 As Value, 'Current' As Text ORDER BY ActionStatus"
                    ' The list holds every action status plus an extra entry with value 100 titled
                    ' Current. 100 is also the value Get_Tasks_By_Page sends when StatusIDs is
                    ' "0".
                    oDR = oSD.ExecuteReader(CommandType.Text, strSQL)
                    While oDR.Read
                        Dim strFilter As New PagingFilter

                        If Not IsDBNull(oDR("Value")) Then
                            ' A NULL value becomes filter ID "0" and a NULL text becomes an empty
                            ' title.
                            strFilter.FilterID = oDR("Value")
                        Else
                            strFilter.FilterID = "0"
                        End If
                        If Not IsDBNull(oDR("Text")) Then
                            strFilter.FilterTitle = oDR("Text")
                        Else
                            strFilter.FilterTitle = ""
                        End If
                        oVPD.versaPagingFilters.Add(strFilter)
                    End While
                    oDR.Close()
                    oDR = Nothing
                    oSD = Nothing
                End If
            Else
                ' A failed token check returns no rows and no filters, only this message.
                oVPD.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If
            If oVPD Is Nothing Then
                Return NotFound()
            Else
                Return Ok(oVPD)
            End If
        End Function

        ''' <summary>
        ''' Returns one page of a task's audit log, reading PageNum, OrderByID, ReqMode and RecordID
        ''' (the task) from the form. Access needs a valid token, a positive user ID and a nonzero
        ''' CheckTask result for that task. Each row yields, in order: ActionCount, TaskID,
        ''' IsUnRead, NumAtt, Flag, IsForReview, the formatted ActionDate, the actor's name,
        ''' ActionID, ActionName, Subject, the four mail address fields when ReqMode exceeds 1, and
        ''' a notes link.
        ''' </summary>
        <ActionName("GetAuditLogByPage")>
        <HttpPost()>
        Public Function GetAuditLogByPage(ByVal SecurityToken As String) As IHttpActionResult
            Dim httpRequest = HttpContext.Current.Request
            Dim intPageNum As Integer = CInt(httpRequest.Form("PageNum"))
            Dim intSortOrder As Integer = CInt(httpRequest.Form("OrderByID"))
            Dim intReqMode As Integer = CInt(httpRequest.Form("ReqMode"))
            Dim strRecordID As String = CInt(httpRequest.Form("RecordID"))

            Dim blnPermission As Boolean = False
            Dim strSQL As String = String.Empty

            Dim oSD As New SqlDatabase(strConnect)

            If SecurityToken <> "" Then
                Dim oSec As New SecurityCheck
                oSec.ConnectionString = strConnect

                If oSec.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSec.UserID
                    strUserTimezone = oSec.UserDetails.UserTimezone
                    strUserCulture = oSec.UserDetails.UserRegion

                    ' Both conditions must hold. CheckTask returning 0 revokes the permission set
                    ' just above.
                    If intUserID > 0 Then
                        blnPermission = True
                        If oSec.CheckTask(strRecordID, intUserID) = 0 Then
                            blnPermission = False
                        End If
                    End If
                End If
                oSec = Nothing
            End If

            Dim oVPD As New versaPagingData
            If blnPermission Then
                Try
                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim oDS As New DataSet
                    ' ReqMode is passed through to the procedure unchanged. Sorting and paging
                    ' follow the same conventions as the task page.
                    oDS = Get_AuditLog_By_Page(strRecordID, intReqMode, intSortOrder, intPageNum, intPageSize, intTotalRecords)
                    oVPD.versaPagingHeader.TotalRecords = intTotalRecords
                    oVPD.versaPagingHeader.TotalPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
                    oVPD.versaPagingHeader.PageSize = intPageSize
                    oVPD.versaPagingHeader.PageNumber = intPageNum
                    oVPD.versaPagingHeader.SystemMessage = ""

                    Dim oTzo As New TimezoneFormatTools
                    oTzo.Culture = strUserCulture
                    oTzo.Region = oGlobalSettings.Region
                    oTzo.Timezone = strUserTimezone
                    oTzo.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    If oDS.Tables(0).Rows.Count > 0 Then
                        Dim strValue As String = String.Empty

                        For Each oDRX As DataRow In oDS.Tables(0).Rows
                            Dim objCustomColumns As New versaPagingData.CustomColumns

                            ' ActionCount and TaskID lead every row with width "0". The notes link
                            ' below is built from this same pair.
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("ActionCount")))
                            objCustomColumns.ColumnWidths.Add("0")
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("TaskID")))
                            objCustomColumns.ColumnWidths.Add("0")

                            ' NULL flags and counts default to "False" or "0", so every row keeps
                            ' the same number of values.
                            If Not IsDBNull(oDRX("IsUnRead")) Then
                                strValue = CBool(oDRX("IsUnRead")).ToString

                            Else
                                strValue = "False"
                            End If
                            objCustomColumns.DisplayValues.Add(strValue)
                            objCustomColumns.ColumnWidths.Add("20")

                            If Not IsDBNull(oDRX("NumAtt")) Then
                                strValue = CInt(oDRX("NumAtt")).ToString
                            Else
                                strValue = "0"
                            End If
                            objCustomColumns.DisplayValues.Add(strValue)
                            objCustomColumns.ColumnWidths.Add("20")

                            If Not IsDBNull(oDRX("Flag")) Then
                                strValue = CInt(oDRX("Flag")).ToString
                            Else
                                strValue = "0"
                            End If
                            objCustomColumns.DisplayValues.Add(strValue)
                            objCustomColumns.ColumnWidths.Add("20")

                            If Not IsDBNull(oDRX("IsForReview")) Then
                                strValue = CBool(oDRX("IsForReview")).ToString()
                            Else
                                strValue = "False"
                            End If
                            objCustomColumns.DisplayValues.Add(strValue)
                            objCustomColumns.ColumnWidths.Add("20")

                            If Not IsDBNull(oDRX("ActionDate")) Then
                                ' The date is converted to a string and back before formatting.
                                ' The default string form carries whole seconds, so any fraction
                                ' is dropped.
                                objCustomColumns.DisplayValues.Add(oTzo.DisplayFormat(CDate(CDate(oDRX("ActionDate")).ToString), True))
                                objCustomColumns.ColumnWidths.Add("180")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("180")
                            End If

                            ' The actor's name joins first and last name with one space only when
                            ' both exist. For example, ABFN "A" and ABLN "B" give "A B", while
                            ' ABLN alone gives "B".
                            If Not IsDBNull(oDRX("ABFN")) Then
                                strValue = oDRX("ABFN")
                            Else
                                strValue = ""
                            End If
                            If Not IsDBNull(oDRX("ABLN")) Then
                                strValue = strValue & If(strValue <> "", " ", "") & oDRX("ABLN")
                            Else
                                strValue = strValue & If(strValue <> "", " ", "") & ""
                            End If
                            objCustomColumns.DisplayValues.Add(strValue)
                            objCustomColumns.ColumnWidths.Add("200")

                            If Not IsDBNull(oDRX("ActionID")) Then
                                objCustomColumns.DisplayValues.Add(CInt(oDRX("ActionID")).ToString)
                                objCustomColumns.ColumnWidths.Add("0")
                            Else
                                objCustomColumns.DisplayValues.Add("0")
                                objCustomColumns.ColumnWidths.Add("0")
                            End If

                            If Not IsDBNull(oDRX("ActionName")) Then
                                objCustomColumns.DisplayValues.Add(CStr(oDRX("ActionName")))
                                objCustomColumns.ColumnWidths.Add("220")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("220")
                            End If

                            If Not IsDBNull(oDRX("Subject")) Then
                                objCustomColumns.DisplayValues.Add(CStr(oDRX("Subject")))
                                objCustomColumns.ColumnWidths.Add("100%")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("100%")
                            End If

                            ' The four mail fields are added only for ReqMode 2 and above. In
                            ' lower modes every position after Subject moves four places earlier,
                            ' and the notes link becomes the twelfth value.
                            If intReqMode > 1 Then
                                If Not IsDBNull(oDRX("MailFrom")) Then
                                    objCustomColumns.DisplayValues.Add(CStr(oDRX("MailFrom")))
                                    objCustomColumns.ColumnWidths.Add("60")
                                Else
                                    objCustomColumns.DisplayValues.Add("")
                                    objCustomColumns.ColumnWidths.Add("60")
                                End If

                                If Not IsDBNull(oDRX("MailTo")) Then
                                    objCustomColumns.DisplayValues.Add(CStr(oDRX("MailTo")))
                                    objCustomColumns.ColumnWidths.Add("60")
                                Else
                                    objCustomColumns.DisplayValues.Add("")
                                    objCustomColumns.ColumnWidths.Add("60")
                                End If

                                If Not IsDBNull(oDRX("MailCc")) Then
                                    objCustomColumns.DisplayValues.Add(CStr(oDRX("MailCc")))
                                    objCustomColumns.ColumnWidths.Add("60")
                                Else
                                    objCustomColumns.DisplayValues.Add("")
                                    objCustomColumns.ColumnWidths.Add("60")
                                End If

                                If Not IsDBNull(oDRX("MailBcc")) Then
                                    objCustomColumns.DisplayValues.Add(CStr(oDRX("MailBcc")))
                                    objCustomColumns.ColumnWidths.Add("60")
                                Else
                                    objCustomColumns.DisplayValues.Add("")
                                    objCustomColumns.ColumnWidths.Add("60")
                                End If
                            End If

                            If Not IsDBNull(oDRX("Notes")) Then
                                Dim strMsg As String = String.Empty

                                strMsg = oDRX("Notes")
                                ' Notes are converted to plain text only to measure their length.
                                ' The link appears when more than 10 characters remain, and
                                ' GetAuditLogDetails later returns the stored Notes, not this
                                ' plain text.
                                strMsg = New utils1().HTMLToPlainText(strMsg)

                                If strMsg.Length > 10 Then
                                    ' The link passes TaskID and ActionCount, the same pair
                                    ' GetAuditLogDetails filters on.
                                    objCustomColumns.DisplayValues.Add("<span class=""bold1"">[<a href=""javascript:versaGrid.AuditLogDetails(" & CInt(oDRX("TaskID")) & ", " & CInt(oDRX("ActionCount")) & ");"">View Message ...</a>]</span>")
                                Else
                                    objCustomColumns.DisplayValues.Add("")
                                End If
                                objCustomColumns.ColumnWidths.Add("100%")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("100%")
                            End If

                            oVPD.versaData.Add(objCustomColumns)
                            objCustomColumns = Nothing
                        Next
                    End If
                    oDS.Dispose()
                    oDS = Nothing
                    oTzo = Nothing
                Catch ex As Exception
                    If AppConfiguration.Debug Then
                        oVPD.versaPagingHeader.SystemMessage = "<span Class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>"
                    Else
                        oVPD.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>"
                    End If
                End Try
            Else
                oVPD.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            If oVPD Is Nothing Then
                Return NotFound()
            Else
                Return Ok(oVPD)
            End If
        End Function

        ''' <summary>
        ''' Returns one page of attachments for a task. PageNum, OrderByID, ActionCount, RecordID,
        ''' PageMode and UpdateGUID come from the form and together choose the query inside
        ''' Get_Attachments_By_Page. Access rules match GetAuditLogByPage. Each row yields
        ''' ActionCount, SiteID, RecordTypeID, SeqNum, the formatted ActionDate, a "MapIcon" marker
        ''' when file content exists, the icon file, the file name and a formatted size.
        ''' </summary>
        <ActionName("GetAttachmentsByPage")>
        <HttpPost()>
        Public Function GetAttachmentsByPage(ByVal SecurityToken As String) As IHttpActionResult
            Dim httpRequest = HttpContext.Current.Request
            Dim intPageNum As Integer = CInt(httpRequest.Form("PageNum"))
            Dim intSortOrder As Integer = CInt(httpRequest.Form("OrderByID"))
            Dim strReqActionCount As Integer = CInt(httpRequest.Form("ActionCount"))
            Dim strRecordID As Integer = CInt(httpRequest.Form("RecordID"))
            Dim intPageMode As Integer = CInt(httpRequest.Form("PageMode"))
            Dim strUpdateGUID As String = httpRequest.Form("UpdateGUID")
            Dim blnPermission As Boolean = False

            Dim strSQL As String = String.Empty

            Dim oSD As New SqlDatabase(strConnect)

            If SecurityToken <> "" Then
                Dim oSec As New SecurityCheck
                oSec.ConnectionString = strConnect

                If oSec.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSec.UserID
                    strUserTimezone = oSec.UserDetails.UserTimezone
                    strUserCulture = oSec.UserDetails.UserRegion

                    If intUserID > 0 Then
                        blnPermission = True
                        ' RecordID is the task whose attachments are listed, so the task check
                        ' uses it directly.
                        If oSec.CheckTask(strRecordID, intUserID) = 0 Then
                            blnPermission = False
                        End If
                    End If
                End If
                oSec = Nothing
            End If

            Dim oVPD As New versaPagingData
            If blnPermission Then
                Try
                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim oDS As New DataSet
                    Dim strSysMsg As String = String.Empty
                    ' Removes every pair of single quotes, so a GUID sent as two quotes becomes
                    ' empty. Get_Attachments_By_Page treats both forms as "no GUID".
                    strUpdateGUID = Replace(strUpdateGUID, "''", "", 1, -1, CompareMethod.Text)
                    oDS = Get_Attachments_By_Page(strReqActionCount, strRecordID, intPageMode, strUpdateGUID, intSortOrder, intPageNum, intPageSize, intTotalRecords, strSysMsg)
                    oVPD.versaPagingHeader.TotalRecords = intTotalRecords
                    oVPD.versaPagingHeader.TotalPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
                    oVPD.versaPagingHeader.PageSize = intPageSize
                    oVPD.versaPagingHeader.PageNumber = intPageNum
                    oVPD.versaPagingHeader.SystemMessage = strSysMsg

                    Dim oTzo As New TimezoneFormatTools
                    oTzo.Culture = strUserCulture
                    oTzo.Region = oGlobalSettings.Region
                    oTzo.Timezone = strUserTimezone
                    oTzo.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    If oDS.Tables(0).Rows.Count > 0 Then
                        Dim strValue As String = String.Empty

                        For Each oDRX As DataRow In oDS.Tables(0).Rows
                            Dim objCustomColumns As New versaPagingData.CustomColumns

                            ' Four leading values with width "0" identify the attachment:
                            ' ActionCount, SiteID, RecordTypeID and SeqNum.
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("ActionCount")))
                            objCustomColumns.ColumnWidths.Add("0")
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("SiteID")))
                            objCustomColumns.ColumnWidths.Add("0")
                            ' Every attachment query selects the constant 2 as RecordTypeID, so
                            ' this value never varies.
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("RecordTypeID")))
                            objCustomColumns.ColumnWidths.Add("0")
                            objCustomColumns.DisplayValues.Add(CInt(oDRX("SeqNum")))
                            objCustomColumns.ColumnWidths.Add("0")

                            If Not IsDBNull(oDRX("ActionDate")) Then
                                objCustomColumns.DisplayValues.Add(oTzo.DisplayFormat(CDate(CDate(oDRX("ActionDate")).ToString), True))
                                objCustomColumns.ColumnWidths.Add("180")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("180")
                            End If

                            Dim strFilename As String = String.Empty
                            If Not IsDBNull(oDRX("FileName")) Then strFilename = oDRX("FileName")

                            ' Both the "MapIcon" marker and the real size depend on FileObject
                            ' being non-NULL. Without file content the marker is empty and the
                            ' size shows "0".
                            If Not IsDBNull(oDRX("FileObject")) Then
                                objCustomColumns.DisplayValues.Add("MapIcon")
                                objCustomColumns.ColumnWidths.Add("20")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("20")
                            End If
                            If Not IsDBNull(oDRX("IconFile")) Then
                                objCustomColumns.DisplayValues.Add(CStr(oDRX("IconFile")))
                                objCustomColumns.ColumnWidths.Add("20")
                            Else
                                objCustomColumns.DisplayValues.Add("")
                                objCustomColumns.ColumnWidths.Add("20")
                            End If

                            objCustomColumns.DisplayValues.Add(strFilename)
                            objCustomColumns.ColumnWidths.Add("200")

                            If Not IsDBNull(oDRX("FileObject")) Then
                                If Not IsDBNull(oDRX("FileSize")) Then
                                    ' FormatNumber with 0 decimals groups thousands by the current
                                    ' culture. For example, 12345 becomes "12,345" under an
                                    ' English culture.
                                    objCustomColumns.DisplayValues.Add(FormatNumber(CInt(oDRX("FileSize")), 0).ToString)
                                    objCustomColumns.ColumnWidths.Add("90")
                                Else
                                    objCustomColumns.DisplayValues.Add("0")
                                    objCustomColumns.ColumnWidths.Add("90")
                                End If
                            Else
                                objCustomColumns.DisplayValues.Add("0")
                                objCustomColumns.ColumnWidths.Add("90")
                            End If
                            oVPD.versaData.Add(objCustomColumns)
                            objCustomColumns = Nothing
                        Next
                    End If
                    oDS.Dispose()
                    oDS = Nothing
                    oTzo = Nothing
                Catch ex As Exception
                    If AppConfiguration.Debug Then
                        oVPD.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>"
                    Else
                        oVPD.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>"
                    End If
                End Try
            Else
                oVPD.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            If oVPD Is Nothing Then
                Return NotFound()
            Else
                Return Ok(oVPD)
            End If
        End Function

        ''' <summary>
        ''' Applies one action, chosen by the ContextItem number, to a single audit entry identified
        ''' by ActionCount. GeoLocation must be empty, "NULL" or a comma-separated pair; otherwise
        ''' only an error text is returned and no token check runs. The result list ends with the
        ''' affected row count, or -1 when no SQL ran, with "Resend" before it for item 10. On
        ''' failure it holds an error text instead.
        ''' </summary>
        <ActionName("MarkAuditLog")>
        <HttpPost()>
        Public Function MarkAuditLog(ByVal SecurityToken As String) As IHttpActionResult
            Dim objRegion As Object
            Dim blnGeoLocationValid As Boolean = False
            Dim arrResults As New List(Of String)
            Dim httpRequest = HttpContext.Current.Request
            ' These conversions run before the validation and outside any Try, so non-numeric
            ' values end the request with an error response.
            Dim intActionCount As Integer = CInt(httpRequest.Form("ActionCount"))
            Dim intContextItem As Integer = CInt(httpRequest.Form("ContextItem"))
            Dim strGeoLocation As String = httpRequest.Form("GeoLocation")

            ' Example: "51.5,-0.1" passes; "51.5" fails for lack of a comma, and "a,b" fails the
            ' numeric test.
            If strGeoLocation = "" Or strGeoLocation = "NULL" Then
                blnGeoLocationValid = True
            Else
                If strGeoLocation.IndexOf(",") = -1 Then
                    arrResults.Add("Invalid Request. Check your parameters.")
                Else
                    Dim arrCoords() As String
                    ' A comma guarantees at least two parts, so both indexes exist. Only the first
                    ' two parts are tested, so "1,2,3" also passes.
                    arrCoords = strGeoLocation.Split(",")
                    If IsNumeric(arrCoords(0)) And IsNumeric(arrCoords(1)) Then
                        blnGeoLocationValid = True
                    Else
                        arrResults.Add("Invalid Request. Check your parameters.")
                    End If
                End If
            End If

            If blnGeoLocationValid Then
                Dim blnPermission As Boolean = False
                ' This local shadows the class field, so the field keeps its value in this action.
                Dim intUserID As Integer = -1

                If SecurityToken <> "" Then
                    Dim oSec As New SecurityCheck
                    oSec.ConnectionString = strConnect
                    If oSec.CheckSecurityToken(SecurityToken) Then
                        blnPermission = True
                        intUserID = oSec.UserID
                        Dim intTaskID As Integer = 0
                        Dim oTaskSD As New SqlDatabase(strConnect)
                        ' The entry's task is looked up from ActionCount so that CheckTask tests
                        ' the task the entry belongs to. When no entry matches, the task ID stays
                        ' 0 and CheckTask decides on that value.
                        Dim oTaskCmd As DbCommand = oTaskSD.GetSqlStringCommand("SELECT TaskID FROM tbl_ActionAudit WHERE ActionCount = @ActionCount")
                        oTaskSD.AddInParameter(oTaskCmd, "ActionCount", SqlDbType.Int, intActionCount)
                        Dim oTaskDR As SqlDataReader = oTaskSD.ExecuteReader(oTaskCmd)
                        If oTaskDR.Read AndAlso Not IsDBNull(oTaskDR("TaskID")) Then intTaskID = CInt(oTaskDR("TaskID"))
                        oTaskDR.Close()
                        If oSec.CheckTask(intTaskID, intUserID) = 0 Then blnPermission = False
                    End If
                    oSec = Nothing
                End If
                If blnPermission Then
                    Try
                        Dim strSQL As String = String.Empty
                        ' ContextItem values: 1 to 7 store that number in Flag; 8 clears Flag to
                        ' 0; 9 sets IsUnRead to 1; 16 sets it to 0; 10 resends; 14 turns the
                        ' for-review state off. Any other number runs nothing and reports -1.
                        Select Case intContextItem
                            Case 1, 2, 3, 4, 5, 6, 7
                                strSQL = "UPDATE tbl_ActionAudit SET Flag = " & intContextItem.ToString & " WHERE ActionCount = " & intActionCount.ToString
                            Case 8
                                strSQL = "UPDATE tbl_ActionAudit SET Flag = 0 WHERE ActionCount = " & intActionCount.ToString
                            Case 10 '<-- Resend Previous Email
                                Dim strTempGUID As String = String.Empty
                                Dim oUtils As New utils1
                                oUtils.ConnectionString = strConnect

                                Dim oTAD As New TaskActionDetails
                                oTAD.ConnectionString = strConnect
                                oTAD.Region = oGlobalSettings.Region
                                ' The resend happens only when the entry's details load and its
                                ' ActionID is one of the listed values. Otherwise nothing is
                                ' copied or logged, but "Resend" is still added to the result.
                                If oTAD.Get_ActionDetails(intActionCount) AndAlso _
                                (oTAD.ActionID = 86 Or oTAD.ActionID = 87 Or oTAD.ActionID = 74 Or oTAD.ActionID = 262 Or oTAD.ActionID = 266 Or oTAD.ActionID = 269 Or oTAD.ActionID = 270) Then
                                    ' The order of steps matters. A fresh GUID is created and the
                                    ' original entry's attachments are copied under it. Next, the
                                    ' new audit entry is written with "Resend - " before the
                                    ' description and the original mail fields. Only then are the
                                    ' GUID's attachments committed to the new entry ID that
                                    ' Update_AuditLog returned.
                                    strTempGUID = oUtils.GUIDGen

                                    Dim osys As New SystemTools
                                    osys.ConnectionString = strConnect
                                    osys.CopyFowardAttachments(oGlobalSettings.SiteID, oTAD.TaskID, 2, strTempGUID, intActionCount)

                                    Dim intActionAuditID As Integer = oTAD.Update_AuditLog(oTAD.TaskID, oTAD.RecordID, oTAD.RecordTypeID, oGlobalSettings.SiteID, oTAD.ActionID, intUserID, "Resend - " & oTAD.Description, oTAD.MailFrom, oTAD.MailTo, oTAD.MailCc, oTAD.MailBcc, oTAD.Subject, oTAD.Message, "", 0, 0, types.eViewPage.email, types.eViewMode.edit, strGeoLocation)
                                    oTAD.CommitAttachments(strTempGUID, intActionAuditID, -1)
                                End If
                                arrResults.Add("Resend")
                            Case 14
                                Dim oSys As New SystemTools
                                oSys.ConnectionString = strConnect
                                ' No SQL is built for this item, so -1 follows in the result.
                                oSys.ToggleForReview(intActionCount, types.eOnOff.Off, types.eViewPage.email)
                            Case 9
                                strSQL = "UPDATE tbl_ActionAudit SET IsUnRead = 1 WHERE ActionCount = " & intActionCount.ToString
                            Case 16
                                strSQL = "UPDATE tbl_ActionAudit SET IsUnRead = 0 WHERE ActionCount = " & intActionCount.ToString
                        End Select


                        Dim intRecordsAff As Integer = -1
                        ' The count of updated rows is added: 1 when the ActionCount exists, 0
                        ' when it does not.
                        If strSQL <> "" Then intRecordsAff = New SqlDatabase(strConnect).ExecuteNonQuery(CommandType.Text, strSQL)
                        ' The list holds strings, so the integer count is stored as its text.
                        arrResults.Add(intRecordsAff)
                    Catch ex As Exception
                        If AppConfiguration.Debug Then
                            arrResults.Add("<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>")
                        Else
                            arrResults.Add("<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>")
                        End If
                    End Try
                Else
                    arrResults.Add("Permission denied!")
                End If
            End If

            Return Ok(arrResults)
        End Function

        ''' <summary>
        ''' Marks every unread audit entry of a task as read when ContextItem is 14. Any other
        ''' ContextItem passes the same checks and returns "OK" without changing anything.
        ''' GeoLocation rules match MarkAuditLog.
        ''' </summary>
        <ActionName("MarkRecordAs")>
        <HttpPost()>
        Public Function MarkRecordAs(ByVal SecurityToken As String) As IHttpActionResult
            Dim blnGeoLocationValid As Boolean = False
            Dim arrResults As New List(Of String)
            Dim httpRequest = HttpContext.Current.Request
            ' The record ID stays as text. It goes to CheckTask as given and becomes the value of
            ' the Int TaskID parameter below.
            Dim intRecordID As String = Replace(httpRequest.Form("RecordID"), "'", "''", 1, -1, CompareMethod.Text)
            Dim intContextItem As Integer = CInt(httpRequest.Form("ContextItem"))
            Dim strGeoLocation As String = httpRequest.Form("GeoLocation")

            If strGeoLocation = "" Or strGeoLocation = "NULL" Then
                blnGeoLocationValid = True
            Else
                If strGeoLocation.IndexOf(",") = -1 Then
                    arrResults.Add("Invalid Request. Check your parameters.")
                Else
                    Dim arrCoords() As String
                    arrCoords = strGeoLocation.Split(",")
                    If IsNumeric(arrCoords(0)) And IsNumeric(arrCoords(1)) Then
                        blnGeoLocationValid = True
                    Else
                        arrResults.Add("Invalid Request. Check your parameters.")
                    End If
                End If
            End If

            If blnGeoLocationValid Then
                Dim strSQL As String = String.Empty
                Dim oSD As New SqlDatabase(strConnect)
                Dim blnPermission As Boolean = False
                Dim oSec As New SecurityCheck
                oSec.ConnectionString = strConnect

                If SecurityToken <> "" Then
                    If oSec.CheckSecurityToken(SecurityToken) Then
                        intUserID = oSec.UserID
                        strUserTimezone = oSec.UserDetails.UserTimezone
                        strUserCulture = oSec.UserDetails.UserRegion

                        blnPermission = True
                        If oSec.CheckTask(intRecordID, intUserID) = 0 Then blnPermission = False
                    End If
                End If
                If blnPermission Then
                    Try
                        ' The update is parameterised on TaskID, and its IsUnread = 1 filter
                        ' leaves entries that are already read untouched.
                        If intContextItem = 14 Then
                            strSQL = "UPDATE tbl_ActionAudit SET IsUnread = 0 WHERE IsUnread = 1 AND TaskID = @TaskID"
                            Dim oCmd As DbCommand = oSD.GetSqlStringCommand(strSQL)
                            oSD.AddInParameter(oCmd, "TaskID", SqlDbType.Int, intRecordID)
                            oSD.ExecuteNonQuery(oCmd)
                        End If
                        arrResults.Add("OK")
                    Catch ex As Exception
                        If AppConfiguration.Debug Then
                            arrResults.Add("<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>")
                        Else
                            arrResults.Add("<span class=""comp1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>")
                        End If
                    End Try
                Else
                    arrResults.Add("Permission denied!")
                End If
            End If

            Return Ok(arrResults)
        End Function

#End Region

#Region "Details Retrieval"

        ''' <summary>
        ''' Returns the stored Notes of one audit entry, matched by task and ActionCount, as a
        ''' one-item list. A NULL Notes gives "", no matching entry gives an empty list, and a
        ''' failed check gives the permission message. Notes are returned as stored, not as the
        ''' plain text used for the length test in GetAuditLogByPage.
        ''' </summary>
        <ActionName("GetAuditLogDetails")>
        <HttpGet()>
        Public Function GetAuditLogDetails(ByVal SecurityToken As String, ByVal RecordID As Integer, ByVal ActionCount As Integer) As IHttpActionResult
            Dim arrResults As New List(Of String)
            Dim blnPermission As Boolean = False

            If SecurityToken <> "" Then
                Dim oSec As New SecurityCheck
                oSec.ConnectionString = strConnect

                If oSec.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSec.UserID

                    If intUserID > 0 Then
                        blnPermission = True
                        If oSec.CheckTask(RecordID, intUserID) = 0 Then
                            blnPermission = False
                        End If
                    End If
                End If
                oSec = Nothing
            End If

            If blnPermission Then
                Dim strSQL As String = String.Empty
                strSQL = "SELECT Notes FROM tbl_ActionAudit WHERE TaskID = " & RecordID.ToString & " AND ActionCount = " & ActionCount.ToString
                Dim oDR As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

                ' Only the first matching row is read; task and ActionCount are expected to
                ' identify one entry.
                If oDR.Read Then
                    If Not IsDBNull(oDR("Notes")) Then
                        arrResults.Add(oDR("Notes"))
                    Else
                        arrResults.Add("")
                    End If
                End If
                oDR.Close()
                oDR = Nothing
            Else
                arrResults.Add("<span class=""style1""><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br /><br />If you believe you should have access to the information, please contact your administrator.</div></span>")
            End If

            Return Ok(arrResults)
        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Runs the task paging stored procedure and returns its result set, with the total row
        ''' count in intTotalRecords. The procedure depends on the custom-view setting, and the
        ''' standard one also receives NULL Keywords and SearchUsing. strSysMsg is accepted but not
        ''' assigned.
        ''' </summary>
        Public Function Get_Tasks_By_Page(ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, _
                                          ByVal strStatusIDs As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, _
                                          ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As DataSet
            Dim oSD As New SqlDatabase(strConnect)
            Dim oDSet As New DataSet
            Dim oDX As DbCommand

            If oGlobalSettings.EnableCustomViews Then
                oDX = oSD.GetStoredProcCommand("sp_Get_Custom_Actions_By_Page")
            Else
                oDX = oSD.GetStoredProcCommand("sp_Get_Actions_By_Page")
                oSD.AddInParameter(oDX, "Keywords", SqlDbType.NVarChar, DBNull.Value)
                oSD.AddInParameter(oDX, "SearchUsing", SqlDbType.Int, DBNull.Value)
            End If

            ' An empty email is sent as NULL. Otherwise single quotes are doubled in the parameter
            ' value.
            If strReqContactEmail = "" Then
                oSD.AddInParameter(oDX, "ReqUserEmail", SqlDbType.NVarChar, DBNull.Value)
            Else
                oSD.AddInParameter(oDX, "ReqUserEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
            End If
            oSD.AddInParameter(oDX, "ReqQueueID", SqlDbType.Int, intQueueID)
            oSD.AddInParameter(oDX, "ReqGroupID", SqlDbType.Int, intGroupID)
            oSD.AddInParameter(oDX, "ReqUserID", SqlDbType.Int, intUserID)

            ' Any StatusIDs value besides "-1" and "0" has its pipes turned into commas. For
            ' example, "2|5|7" becomes "2,5,7".
            If strStatusIDs = "-1" Then 'No status
                oSD.AddInParameter(oDX, "ReqStatusIDs", SqlDbType.NVarChar, "101")
            ElseIf strStatusIDs <> "0" Then
                oSD.AddInParameter(oDX, "ReqStatusIDs", SqlDbType.NVarChar, Replace(strStatusIDs, "|", ",", 1, -1, CompareMethod.Text))
            Else 'All
                oSD.AddInParameter(oDX, "ReqStatusIDs", SqlDbType.NVarChar, "100")
            End If

            ' The sign of OrderByID gives the direction and its magnitude the sort column. 3 sends
            ' SortBy 3 and SortOrder 0; -3 sends SortBy 3 and SortOrder 1; 0 sends SortBy 0 and
            ' SortOrder 1.
            oSD.AddInParameter(oDX, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                oSD.AddInParameter(oDX, "SortOrder", SqlDbType.Int, 0)
            Else
                oSD.AddInParameter(oDX, "SortOrder", SqlDbType.Int, 1)
            End If
            ' Page 0 is treated as page 1.
            oSD.AddInParameter(oDX, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
            oSD.AddInParameter(oDX, "PageSize", SqlDbType.Int, intPageSize)
            ' An Int output of size 4. Its value is read only after ExecuteDataSet has run the
            ' command, so that order must be kept.
            oSD.AddOutParameter(oDX, "TotalRecords", SqlDbType.Int, 4)

            oDSet = oSD.ExecuteDataSet(oDX)
            intTotalRecords = CInt(oSD.GetParameterValue(oDX, "TotalRecords"))

            oDX.Dispose()
            oDX = Nothing
            oSD = Nothing

            Return oDSet
        End Function

        ''' <summary>
        ''' Uses the same sort sign, page 0 and output-count conventions as Get_Tasks_By_Page, for
        ''' the task audit procedure, with ReqMode passed through.
        ''' </summary>
        Public Function Get_AuditLog_By_Page(ByVal intRecordID As Integer, ByVal intReqMode As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, _
                                              ByRef intTotalRecords As Integer) As DataSet
            Dim oDSet As New DataSet
            Dim intHiddenFields(10) As Integer
            Dim oSD As New SqlDatabase(strConnect)
            Dim oDX As DbCommand = oSD.GetStoredProcCommand("sp_Get_Task_Audit_By_Page")

            oSD.AddInParameter(oDX, "ReqTaskID", SqlDbType.Int, intRecordID)
            oSD.AddInParameter(oDX, "ReqMode", SqlDbType.Int, intReqMode)
            oSD.AddInParameter(oDX, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                oSD.AddInParameter(oDX, "SortOrder", SqlDbType.Int, 0)
            Else
                oSD.AddInParameter(oDX, "SortOrder", SqlDbType.Int, 1)
            End If
            oSD.AddInParameter(oDX, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
            oSD.AddInParameter(oDX, "PageSize", SqlDbType.Int, intPageSize)
            oSD.AddOutParameter(oDX, "TotalRecords", SqlDbType.Int, 4)

            oDSet = oSD.ExecuteDataSet(oDX)
            intTotalRecords = CInt(oSD.GetParameterValue(oDX, "TotalRecords"))

            oDX.Dispose()
            oDX = Nothing
            oSD = Nothing

            Return oDSet
        End Function

        Public Function Get_Attachments_By_Page(ByVal intActionCount As Integer, ByVal intRecordID As Integer, ByVal intPageMode As Integer, _
        ByVal strUpdateGUID As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, _
                                                ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As DataSet
            Dim intStartRowIndex As Integer = 0
            ' Counts the rows to skip. Page 3 at size 20 gives (3 - 1) * 20 = 40; page 0 counts as
            ' page 1 and gives 0.
            intStartRowIndex = CInt((If(intPageNum = 0, 1, intPageNum) - 1) * intPageSize)
            Dim intSQLVer As Integer = AppConfiguration.SQLVersion
            Dim strSQL, strSQL1 As String
            strSQL = String.Empty
            strSQL1 = String.Empty
            ' Single quotes are doubled because the GUID is placed inside a quoted SQL literal.
            Dim strSafeGUID As String = Replace(strUpdateGUID, "'", "''")

            ' PageMode 0 uses the most specific key available. A nonzero ActionCount selects that
            ' entry's attachments. Otherwise a GUID selects attachments tagged with that
            ' UpdateGUID. Otherwise a nonzero RecordID selects the task's attachments with
            ' ActionCount > 0. With all three empty or zero, no query text is built.
            If intPageMode = 0 Then
                If intActionCount <> 0 Then
                    'If an ActionCount is specified
                    strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ActionAuditAttach WHERE ActionCount = " & intActionCount.ToString & " AND TaskID = @TaskID"

                    ' The CTE form carries a [ROWNUMBER] placeholder, replaced later by a
                    ' ROW_NUMBER() expression that uses the chosen ORDER BY.
                    If (intSQLVer > -1) And (intSQLVer < 2012) Then
                        strSQL1 = "WITH AUDIT_CTE As (" &
                                    "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID As RecordID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                    "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                    "tbl_ActionAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ActionAudit WHERE ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate, [ROWNUMBER] " &
                                    "FROM tbl_ActionAuditAttach " &
                                    "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                    "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                    "WHERE tbl_ActionAuditAttach.ActionCount = " & intActionCount.ToString & " AND tbl_ActionAuditAttach.TaskID = @TaskID)"
                    Else
                        ' File types match on the last three or four characters of the file name.
                        ' For example, "notes.docx" compares both "ocx" and "docx" with
                        ' FileExtension. The LEFT join keeps files without a match, leaving
                        ' IconFile NULL.
                        strSQL1 = "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID As RecordID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                    "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                    "tbl_ActionAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ActionAudit WHERE ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate " &
                                    "FROM tbl_ActionAuditAttach " &
                                    "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                    "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                    "WHERE ActionCount = " & intActionCount.ToString & " AND TaskID = @TaskID"
                    End If
                Else
                    ' A GUID of two single quotes is treated as absent, the same as an empty one.
                    If strUpdateGUID <> "" And strUpdateGUID <> "''" Then
                        'If an ActionCount is not yet known
                        strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ActionAuditAttach WHERE UpdateGUID = '" & strSafeGUID & "' AND TaskID = @TaskID"

                        If (intSQLVer > -1) And (intSQLVer < 2012) Then
                            strSQL1 = "WITH AUDIT_CTE As (" &
                                    "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID As RecordID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                        "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                        "tbl_ActionAuditAttach.FileObject, tbl_ActionAudit.ActionDate, [ROWNUMBER] " &
                                    "FROM tbl_ActionAuditAttach " &
                                    "LEFT OUTER JOIN tbl_ActionAudit ON tbl_ActionAudit.ActionCount = tbl_ActionAuditAttach.ActionCount " &
                                    "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                        "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                    "WHERE tbl_ActionAuditAttach.UpdateGUID = '" & strSafeGUID & "' AND tbl_ActionAuditAttach.TaskID = @TaskID)"
                        Else
                            strSQL1 = "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID As RecordID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                        "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                        "tbl_ActionAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ActionAudit WHERE ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate " &
                                    "FROM tbl_ActionAuditAttach " &
                                    "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                        "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                    "WHERE UpdateGUID = '" & strSafeGUID & "' AND TaskID = @TaskID"
                        End If
                    End If

                    ' Only rows with ActionCount > 0 are listed, so attachments not yet tied to an
                    ' audit entry are left out of the task-wide list.
                    If (strUpdateGUID = "" Or strUpdateGUID = "''") And intRecordID <> 0 Then
                        'If UpdateGUID is unknown, use RecordID and 0 < ActionCount
                        strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ActionAuditAttach WHERE TaskID = " & intRecordID.ToString & " AND ActionCount > 0"

                        If (intSQLVer > -1) And (intSQLVer < 2012) Then
                            strSQL1 = "WITH AUDIT_CTE As (" &
                                        "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID As RecordID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                            "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                            "tbl_ActionAuditAttach.FileObject, tbl_ActionAudit.ActionDate, [ROWNUMBER] " &
                                        "FROM tbl_ActionAuditAttach " &
                                        "INNER JOIN tbl_ActionAudit ON tbl_ActionAudit.ActionCount = tbl_ActionAuditAttach.ActionCount " &
                                        "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                            "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                        "WHERE tbl_ActionAuditAttach.TaskID = " & intRecordID.ToString & " And tbl_ActionAuditAttach.ActionCount > 0)"
                        Else
                            strSQL1 = "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID As RecordID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                              "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                              "tbl_ActionAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ActionAudit WHERE ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate " &
                                        "FROM tbl_ActionAuditAttach " &
                                        "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                            "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                        "WHERE TaskID = " & intRecordID.ToString & " AND ActionCount > 0"
                        End If
                    End If
                End If
            End If

            ' PageMode 1 lists every attachment of the task that is tied to an audit entry,
            ' ignoring the GUID. PageModes other than 0 and 1 build no query text.
            If intPageMode = 1 Then
                'Email Attachments
                strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ActionAuditAttach WHERE TaskID = " & intRecordID.ToString & " AND ActionCount > 0"

                If (intSQLVer > -1) And (intSQLVer < 2012) Then
                    strSQL1 = "WITH AUDIT_CTE As (" &
                                "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                    "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                    "tbl_ActionAuditAttach.FileObject, tbl_ActionAudit.ActionDate, [ROWNUMBER] " &
                                "FROM tbl_ActionAuditAttach " &
                                "INNER JOIN tbl_ActionAudit ON tbl_ActionAudit.ActionCount = tbl_ActionAuditAttach.ActionCount " &
                                "LEFT OUTER JOIN tbl_FileTypes On (" &
                                    "tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                    "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                "WHERE tbl_ActionAuditAttach.TaskID = " & intRecordID.ToString & " And tbl_ActionAuditAttach.ActionCount > 0)"
                Else
                    strSQL1 = "SELECT tbl_ActionAuditAttach.SiteID, tbl_ActionAuditAttach.TaskID, 2 AS RecordTypeID, tbl_ActionAuditAttach.ActionCount, " &
                                     "tbl_ActionAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ActionAuditAttach.FileName, tbl_ActionAuditAttach.FileSize, " &
                                     "tbl_ActionAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ActionAudit WHERE ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate " &
                                "FROM tbl_ActionAuditAttach " &
                                "LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 3) " &
                                    "Or tbl_FileTypes.FileExtension = RIGHT(tbl_ActionAuditAttach.Filename, 4)) " &
                                "WHERE TaskID = " & intRecordID.ToString & " AND ActionCount > 0"
                End If
            End If

            If strSQL1 <> "" Then
                Dim strOrderBy As String = String.Empty
                ' The requested sort applies only when no ActionCount is given; a single entry's
                ' attachments are always in SeqNum order. SeqNum is the second key, so rows with
                ' equal values keep one order across pages. Example: OrderByID -4 gives " ORDER BY
                ' FileSize  DESC, SeqNum ".
                If intActionCount = 0 Then
                    Select Case Math.Abs(intOrderByID)
                        Case 1 'File Extension
                            strOrderBy = strOrderBy & " ORDER BY FileExtension "
                            If intOrderByID < 0 Then strOrderBy = strOrderBy & " DESC"
                            strOrderBy = strOrderBy & ", SeqNum "
                        Case 2 'ActionDate
                            strOrderBy = " ORDER BY ActionDate "
                            If intOrderByID < 0 Then strOrderBy = strOrderBy & " DESC"
                            strOrderBy = strOrderBy & ", SeqNum "
                        Case 3 'Filename
                            strOrderBy = strOrderBy & " ORDER BY FileName "
                            If intOrderByID < 0 Then strOrderBy = strOrderBy & " DESC"
                            strOrderBy = strOrderBy & ", SeqNum "
                        Case 4 'File Size
                            strOrderBy = strOrderBy & " ORDER BY FileSize "
                            If intOrderByID < 0 Then strOrderBy = strOrderBy & " DESC"
                            strOrderBy = strOrderBy & ", SeqNum "
                        Case Else
                            strOrderBy = " ORDER BY SeqNum "
                    End Select
                Else
                    strOrderBy = strOrderBy & " ORDER BY SeqNum "
                End If

                ' The CTE form keeps row numbers start+1 through start+size, for example 41 to 60
                ' for page 3 at size 20. The OFFSET form needs an ORDER BY in SQL Server, which
                ' strOrderBy supplies in every branch.
                If (intSQLVer > -1) And (intSQLVer < 2012) Then
                    strSQL1 = Replace(strSQL1, "[ROWNUMBER]", "ROW_NUMBER() OVER (" & strOrderBy & ") As RowNum", 1, -1, CompareMethod.Text)
                    strSQL1 = strSQL1 & "SELECT * FROM AUDIT_CTE WHERE RowNum > " & intStartRowIndex.ToString & " And RowNum <= " & (intStartRowIndex + intPageSize).ToString
                Else
                    strSQL1 = strSQL1 & strOrderBy
                    strSQL1 = strSQL1 & " OFFSET " & intStartRowIndex.ToString & " ROWS FETCH NEXT " & intPageSize.ToString & " ROWS ONLY "
                End If
            End If

            Dim oDR As SqlDataReader
            Dim oSD As New SqlDatabase(strConnect)

            ' The count query runs first. A missing row or a NULL count leaves intTotalRecords at
            ' the value the caller passed.
            Dim oCmdCount As DbCommand = oSD.GetSqlStringCommand(strSQL)
            oSD.AddInParameter(oCmdCount, "TaskID", SqlDbType.Int, intRecordID)
            oDR = oSD.ExecuteReader(oCmdCount)
            If oDR.Read Then
                If Not IsDBNull(oDR("TotalRecs")) Then intTotalRecords = CInt(oDR("TotalRecs"))
            End If
            oDR.Close()
            oDR = Nothing

            Dim oDSet As New DataSet
            ' Both commands get @TaskID from intRecordID, which the ActionCount and GUID queries
            ' reference in their WHERE clauses.
            Dim oCmdData As DbCommand = oSD.GetSqlStringCommand(strSQL1)
            oSD.AddInParameter(oCmdData, "TaskID", SqlDbType.Int, intRecordID)
            oDSet = oSD.ExecuteDataSet(oCmdData)

            ' Callers read the page rows from Tables(0) of this set.
            Return oDSet
        End Function

#End Region

    End Class
End Namespace
