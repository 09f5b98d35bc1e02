' Serves a problem-tracking grid over Web API: column headers, pages of problem rows, a problem's
' audit log and attachments, the notes of one audit entry, and updates that flag, read-mark,
' resend or close records. The public actions check the SecurityToken through SecurityCheck, which
' fills the per-request fields intUserID, strUserTimezone and strUserCulture that later steps
' read. Page actions call a Get_*_By_Page helper that returns a DataSet plus a total count, then
' flatten each row into a versaPagingData.CustomColumns whose DisplayValues and ColumnWidths lists
' grow in step, one width per value. The column layout comes from the caller's Customisation XML
' or from default_problems.xml or custom_problems.xml, chosen by EnableCustomViews, and
' GetGridColumns and GetRecordsByPage choose it the same way so headers and data line up.
' Exceptions and denied access come back as HTML text inside an Ok result.
Imports System
Imports System.Collections.Generic
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.Http
Imports BelroLor.Models
Imports System.Linq
Imports BelroLor.Controllers
Imports System.Configuration
Imports System.Xml
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient

Namespace Controllers
    ''' <summary>
    ''' Web API controller whose actions take SecurityToken, and for GetAuditLogDetails also
    ''' RecordID and ActionCount, from the query string, and read everything else from posted form
    ''' fields through HttpContext.Current.Request. The instance fields below are written by the
    ''' token checks and read by later steps and helpers in the same call, so code that uses
    ''' intUserID, strUserTimezone or strUserCulture has to run after the check that sets them.
    ''' </summary>
    Public Class ProblemsPagingController
        Inherits System.Web.Http.ApiController

        ''' <summary>
        ''' Connection string read once when the controller is built. Every SqlDatabase,
        ''' SecurityCheck and library helper in this class is pointed at it, so changing it
        ''' redirects all reads and writes together.
        ''' </summary>
        Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
        ''' <summary>
        ''' Settings object used throughout: EnableCustomViews picks the column source and the
        ''' stored procedure, PageSize sizes every page, SysLabels and SysProblemStatus supply
        ''' display text, and Region, DatabaseTimezone and SiteID feed date formatting and audit
        ''' writes.
        ''' </summary>
        Dim oGlobalSettings As New GlobalSettings
        ''' <summary>
        ''' Holds -1 until a successful token check copies SecurityCheck.UserID into it.
        ''' GetRecordsByPage compares it with the requested user, the lock column compares it with
        ''' ProblemLocked, and the profile queries use it to find the caller's Customisation XML.
        ''' </summary>
        Dim intUserID As Integer = -1
        ''' <summary>
        ''' Timezone and region of the caller, copied from SecurityCheck.UserDetails after a good
        ''' token and handed to TimezoneFormatTools so dates appear in the user's zone and format.
        ''' Both stay empty when the token is missing or fails.
        ''' </summary>
        Dim strUserTimezone As String = String.Empty
        Dim strUserCulture As String = String.Empty

        ''' <summary>
        ''' Returns the visible grid headers as strings of the form label,sortid. With custom views
        ''' off, the list comes straight from default_problems.xml. With them on, a valid token lets
        ''' the caller's Customisation XML supply the columns, and custom_problems.xml is used when
        ''' there is no token, the token fails, the profile is empty or it lacks a MyProblemColumns
        ''' element.
        ''' </summary>
        <HttpGet>
        <ActionName("GetGridColumns")>
        Function GetGridColumns(SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim oColumns As New List(Of String)
            Dim qryProfile As String = String.Empty
            Dim strCustomColumns As String = String.Empty
            Dim xmlDoc As New XmlDocument
            Dim xmlColumns As XmlNodeList = Nothing

            ' This flag has to agree with the one GetRecordsByPage reads, because both methods
            ' pick the same XML source from it and each header is paired with the data value in
            ' the same position.
            If oGlobalSettings.EnableCustomViews Then
                'Request for custom columns
                If SecurityToken <> "" Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '' Check Request Header
                    '' Extract User Details From Security Token
                    ''
                    Dim oSecurityCheck As New SecurityCheck
                    oSecurityCheck.ConnectionString = strConnect
                    ' A failed check leaves strCustomColumns empty, which is not treated as an
                    ' error: the code below then falls through to the shared custom_problems.xml
                    ' layout.
                    If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                        intUserID = oSecurityCheck.UserID
                        qryProfile = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString
                        Dim sdr As SqlDataReader
                        Dim db As SqlDatabase = New SqlDatabase(strConnect)
                        ' The reader is closed right after its single Read, so it does not stay
                        ' open during the XML work; the Customisation field holds the caller's
                        ' whole column profile as XML text.
                        sdr = db.ExecuteReader(CommandType.Text, qryProfile)
                        If sdr.Read Then
                            ' A NULL Customisation value keeps strCustomColumns empty, and a user
                            ' id with no row gives the same result because Read returns False.
                            If Not IsDBNull(sdr("Customisation")) Then strCustomColumns = sdr("Customisation")
                        End If
                        sdr.Close()
                        sdr = Nothing
                    End If
                    oSecurityCheck = Nothing
                End If

                If strCustomColumns <> "" Then
                    ' Malformed profile text makes LoadXml throw XmlException, which ends this
                    ' call before the custom_problems.xml fallback is reached.
                    xmlDoc.LoadXml(strCustomColumns)
                    ' The column nodes sit three levels under the first MyProblemColumns element:
                    ' its first child, that node's first child, then that node's children. A
                    ' MyProblemColumns element without those first children makes ChildNodes(0)
                    ' return Nothing and the chained call throw.
                    If xmlDoc.GetElementsByTagName("MyProblemColumns").Count > 0 Then xmlColumns = xmlDoc.GetElementsByTagName("MyProblemColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                End If

                ' xmlColumns is still Nothing when no profile was read or the profile has no
                ' MyProblemColumns element; custom_problems.xml then supplies its Column elements
                ' in document order.
                If IsNothing(xmlColumns) Then
                    xmlDoc.Load(HostingEnvironment.MapPath("~/custom_problems.xml"))
                    xmlColumns = xmlDoc.GetElementsByTagName("Column")
                End If
            Else
                'Request for default columns
                xmlDoc.Load(HostingEnvironment.MapPath("~/default_problems.xml"))
                ' GetElementsByTagName gathers Column elements from anywhere in the file in
                ' document order, so the element order in default_problems.xml is the header order
                ' returned.
                xmlColumns = xmlDoc.GetElementsByTagName("Column")
            End If

            Dim strColumn As String = String.Empty
            Dim sysLabelUsed As Boolean = False
            Dim sysLabelPrefix As String = String.Empty
            Dim sortID As Integer = -1

            ' Each node supplies its visible, usesystemlabel, prefix and sortid attributes and its
            ' text. The working values are reset at the top of the loop so a hidden node cannot
            ' carry a label or sort id over into the next one.
            For Each tmpNode As XmlNode In xmlColumns
                sysLabelPrefix = ""
                strColumn = ""
                sysLabelUsed = False
                sortID = -1
                ' Hidden columns are dropped from the list, and GetRecordsByPage applies the same
                ' visible test so data values stay aligned with headers. A node without a visible
                ' attribute makes Attributes return Nothing and InnerText throw; visible nodes
                ' need the other three attributes in the same way. CBool accepts text such as True
                ' or False.
                If CBool(tmpNode.Attributes("visible").InnerText) = True Then
                    strColumn = tmpNode.InnerText
                    sysLabelUsed = CBool(tmpNode.Attributes("usesystemlabel").InnerText)
                    sysLabelPrefix = tmpNode.Attributes("prefix").InnerText
                    ' A sortid that is not numeric is treated as 1, which also selects the first
                    ' label case below; sortid text of abc therefore ends the output in ,1.
                    sortID = If(IsNumeric(tmpNode.Attributes("sortid").InnerText), CInt(tmpNode.Attributes("sortid").InnerText), "1")
                    ' The sort id picks which SysLabels key replaces the node text when
                    ' usesystemlabel is True. Ids 2, 4, 5, 9, 10 and 16 to 18 ignore that flag and
                    ' keep the node text, and ids 25 to 29 use the same keys as 30 to 34 pairwise.
                    ' An id outside 1 to 34 matches no case, so the node text is kept without the
                    ' prefix. Example: sortid 6, empty prefix and usesystemlabel True give the
                    ' text of SysLabels(SysLabel3).
                    Select Case sortID
                        Case 1
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel34"), sysLabelPrefix & strColumn)
                        Case 2
                            strColumn = sysLabelPrefix & strColumn
                        Case 3
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel11"), sysLabelPrefix & strColumn)
                        Case 4
                            strColumn = sysLabelPrefix & strColumn
                        Case 5
                            strColumn = sysLabelPrefix & strColumn
                        Case 6
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel3"), sysLabelPrefix & strColumn)
                        Case 7
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel20"), sysLabelPrefix & strColumn)
                        Case 8
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel9"), sysLabelPrefix & strColumn)
                        Case 9
                            strColumn = sysLabelPrefix & strColumn
                        Case 10
                            strColumn = sysLabelPrefix & strColumn
                        Case 11
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel8"), sysLabelPrefix & strColumn)
                        Case 12
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel12"), sysLabelPrefix & strColumn)
                        Case 13
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel13"), sysLabelPrefix & strColumn)
                        Case 14
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel14"), sysLabelPrefix & strColumn)
                        Case 15
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel35"), sysLabelPrefix & strColumn)
                        Case 16
                            strColumn = sysLabelPrefix & strColumn
                        Case 17
                            strColumn = sysLabelPrefix & strColumn
                        Case 18
                            strColumn = sysLabelPrefix & strColumn
                        Case 19
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel46"), sysLabelPrefix & strColumn)
                        Case 20
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel47"), sysLabelPrefix & strColumn)
                        Case 21
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel48"), sysLabelPrefix & strColumn)
                        Case 22
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel49"), sysLabelPrefix & strColumn)
                        Case 23
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel50"), sysLabelPrefix & strColumn)
                        Case 24
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel51"), sysLabelPrefix & strColumn)
                        Case 25
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel15"), sysLabelPrefix & strColumn)
                        Case 26
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel16"), sysLabelPrefix & strColumn)
                        Case 27
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel17"), sysLabelPrefix & strColumn)
                        Case 28
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel18"), sysLabelPrefix & strColumn)
                        Case 29
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel19"), sysLabelPrefix & strColumn)
                        Case 30
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel15"), sysLabelPrefix & strColumn)
                        Case 31
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel16"), sysLabelPrefix & strColumn)
                        Case 32
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel17"), sysLabelPrefix & strColumn)
                        Case 33
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel18"), sysLabelPrefix & strColumn)
                        Case 34
                            strColumn = If(sysLabelUsed, sysLabelPrefix & oGlobalSettings.SysLabels("SysLabel19"), sysLabelPrefix & strColumn)
                    End Select
                    ' The sort id follows a comma, so empty prefix, text Subject and sortid 2
                    ' produce Subject,2. A label that itself contains a comma yields one more
                    ' comma-separated field.
                    strColumn = strColumn + "," + sortID.ToString
                    oColumns.Add(strColumn)
                End If
            Next

            If oColumns Is Nothing Then
                Return NotFound()
            End If
            ' The list is returned even when empty, for instance when every column node is hidden.
            Return Ok(oColumns)
        End Function

        ''' <summary>
        ''' Builds one page of problem rows from posted filters. Access needs a valid token for a
        ''' positive user id; a queue request also needs queue membership, while a request without a
        ''' queue may only name the caller's own user id or a negative id, which is replaced by the
        ''' caller's id. Denied callers receive only a SystemMessage; rows, colours and status
        ''' filters are filled only when access is granted.
        ''' </summary>
        <HttpPost>
        <ActionName("GetRecordsByPage")>
        Function GetRecordsByPage(SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim req As HttpRequest = HttpContext.Current.Request
            ' Form values arrive as text and are converted implicitly: a missing field converts to
            ' 0, while non-numeric text throws here, before the Try block below, so it is not
            ' turned into a SystemMessage.
            Dim intPageNum As Integer = req.Form("PageNum")
            Dim intOrderByID As Integer = req.Form("OrderByID")
            Dim intCustomMode As Integer = req.Form("CustomMode")
            ' Single quotes are doubled in the email and status text. Replace returns Nothing for
            ' missing or empty input, and Nothing compares equal to an empty string in Visual
            ' Basic, so Get_Problems_By_Page treats that as no email filter.
            Dim strReqEmail As String = Replace(req.Form("ReqEmail"), "'", "''", Compare:=CompareMethod.Text)
            Dim intQueueID As Integer = req.Form("QueueID")
            Dim intGroupID As Integer = req.Form("GroupID")
            Dim intReqUserID As Integer = req.Form("UserID")
            Dim intKey1ID As Integer = req.Form("Key1ID")
            Dim intKey2ID As Integer = req.Form("Key2ID")
            Dim intKey3ID As Integer = req.Form("Key3ID")
            Dim strStatusIDs As String = Replace(req.Form("StatusIDs"), "'", "''", Compare:=CompareMethod.Text)

            Dim blnProceed As Boolean = False
            Dim strUserProfile As String = String.Empty
            Dim qryProfile As String = String.Empty
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim sdr As SqlDataReader

            If SecurityToken <> "" Then
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' Check Request Header
                '' Extract User Details From Security Token
                ''
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                ' UserTimezone and UserRegion are copied only after a successful check; the region
                ' becomes the formatter's Culture further down.
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSecurityCheck.UserID
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    ' Worked cases: caller 7 asking for queue 3 proceeds only if IsQueueMember(3)
                    ' is True; caller 7 with no queue and UserID -1 proceeds as user 7; caller 7
                    ' with UserID 7 proceeds; caller 7 with UserID 9, or with a missing UserID
                    ' field that converted to 0, is denied.
                    If intUserID > 0 Then
                        blnProceed = True
                        If intQueueID > 0 Then
                            If Not oSecurityCheck.IsQueueMember(intQueueID) Then
                                blnProceed = False
                            End If
                        Else
                            If intReqUserID < 0 Then
                                intReqUserID = intUserID
                            Else
                                If intUserID <> intReqUserID Then
                                    blnProceed = False
                                End If
                            End If
                        End If
                    End If
                End If
                oSecurityCheck = Nothing
            End If

            ' Created before the access decision so the denied branch can still return a header
            ' carrying the Permission Denied message.
            Dim versaPagingData As New versaPagingData

            If blnProceed Then
                Try
                    Dim blnCurrent As Boolean = True
                    Dim oVisualAlerts As New VisualAlerts
                    ' Alert table indexed 1 to 10, row 0 unused: column 1 holds a threshold as
                    ' text and column 2 its colour. Slots stay empty when alerts cannot be loaded,
                    ' and the colour scan skips empty slots.
                    Dim strAlerts(10, 2) As String
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim intTotalRecords As Integer = 0
                    Dim ds As New DataSet
                    Dim strSysMsg As String = String.Empty

                    ' The helper returns the page as a DataSet and writes the full match count
                    ' into intTotalRecords by reference; strSysMsg is passed by reference too and
                    ' is copied into the header below.
                    ds = Get_Problems_By_Page(intCustomMode, strReqEmail, intQueueID, intGroupID, intReqUserID, intKey1ID, intKey2ID, intKey3ID, strStatusIDs, intOrderByID, intPageNum, intPageSize, intTotalRecords, strSysMsg)

                    versaPagingData.versaPagingHeader.TotalRecords = intTotalRecords
                    ' Pages are rounded up: 45 matching rows at a page size of 20 give 45 / 20 =
                    ' 2.25, so TotalPages is 3.
                    versaPagingData.versaPagingHeader.TotalPages = Math.Ceiling(intTotalRecords / intPageSize)
                    versaPagingData.versaPagingHeader.PageSize = intPageSize
                    versaPagingData.versaPagingHeader.PageNumber = intPageNum
                    ' CustomView is sent as the text True or False so the client can tell which
                    ' column source the row values follow.
                    versaPagingData.versaPagingHeader.CustomView = oGlobalSettings.EnableCustomViews.ToString
                    versaPagingData.versaPagingHeader.SystemMessage = strSysMsg

                    ' One formatter is set up per request from the caller's culture and timezone
                    ' plus the site's region and database timezone, and it is reused for every
                    ' date cell on the page.
                    Dim objtzFormat As New AlreRen.belroLor.Library.TimezoneFormatTools

                    objtzFormat.Culture = strUserCulture
                    objtzFormat.Region = oGlobalSettings.Region
                    objtzFormat.Timezone = strUserTimezone
                    objtzFormat.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    ' In a queue view all rows share one queue, so its alerts are fetched once
                    ' here and blnCurrent becomes False; without a queue the rows may come from
                    ' different queues, so alerts are fetched per row further down instead.
                    If intQueueID > 0 Then
                        blnCurrent = False
                        oVisualAlerts.QueueID = intQueueID
                        oVisualAlerts.ConnectionString = strConnect
                        If oVisualAlerts.GetVisualAlerts Then
                            strAlerts(1, 1) = oVisualAlerts.Alert1.ToString
                            strAlerts(1, 2) = oVisualAlerts.Alert1Colour
                            strAlerts(2, 1) = oVisualAlerts.Alert2.ToString
                            strAlerts(2, 2) = oVisualAlerts.Alert2Colour
                            strAlerts(3, 1) = oVisualAlerts.Alert3.ToString
                            strAlerts(3, 2) = oVisualAlerts.Alert3Colour
                            strAlerts(4, 1) = oVisualAlerts.Alert4.ToString
                            strAlerts(4, 2) = oVisualAlerts.Alert4Colour
                            strAlerts(5, 1) = oVisualAlerts.Alert5.ToString
                            strAlerts(5, 2) = oVisualAlerts.Alert5Colour
                            strAlerts(6, 1) = oVisualAlerts.Alert6.ToString
                            strAlerts(6, 2) = oVisualAlerts.Alert6Colour
                            strAlerts(7, 1) = oVisualAlerts.Alert7.ToString
                            strAlerts(7, 2) = oVisualAlerts.Alert7Colour
                            strAlerts(8, 1) = oVisualAlerts.Alert8.ToString
                            strAlerts(8, 2) = oVisualAlerts.Alert8Colour
                            strAlerts(9, 1) = oVisualAlerts.Alert9.ToString
                            strAlerts(9, 2) = oVisualAlerts.Alert9Colour
                            strAlerts(10, 1) = oVisualAlerts.Alert10.ToString
                            strAlerts(10, 2) = oVisualAlerts.Alert10Colour
                        End If
                    End If

                    ' An empty page skips the column and row work, so the response then holds only
                    ' the header and, on the first page, the status filters.
                    If ds.Tables(0).Rows.Count > 0 Then

                        Dim intRowQueueID As Integer = 0
                        Dim intStatusID As Integer = 0
                        Dim strStatusTitle As String = String.Empty : Dim dtDueDate As DateTime = DateTime.MinValue
                        Dim dtDateEntered As DateTime = DateTime.MinValue

                        'Use default columns 
                        Dim xmlDoc As New XmlDocument
                        Dim xmlColumns As XmlNodeList = Nothing

                        ' The column source is chosen exactly as in GetGridColumns, so the
                        ' trailing values of each row come in the same order as the headers it
                        ' returned. The profile is queried again because this call shares no state
                        ' with GetGridColumns.
                        If Not oGlobalSettings.EnableCustomViews Then
                            xmlDoc.Load(HostingEnvironment.MapPath("~/default_problems.xml"))
                            xmlColumns = xmlDoc.GetElementsByTagName("Column")
                        Else

                            qryProfile = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString
                            sdr = db.ExecuteReader(CommandType.Text, qryProfile)
                            If sdr.Read Then
                                If Not IsDBNull(sdr("Customisation")) Then strUserProfile = sdr("Customisation")
                            End If
                            sdr.Close()
                            sdr = Nothing

                            ' As in GetGridColumns, an empty or NULL Customisation, or one without
                            ' MyProblemColumns, leaves xmlColumns Nothing and custom_problems.xml
                            ' is loaded instead.
                            If strUserProfile <> "" Then
                                xmlDoc.LoadXml(strUserProfile)
                                If xmlDoc.GetElementsByTagName("MyProblemColumns").Count > 0 Then xmlColumns = xmlDoc.GetElementsByTagName("MyProblemColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                            End If

                            If IsNothing(xmlColumns) Then
                                xmlDoc.Load(HostingEnvironment.MapPath("~/custom_problems.xml"))
                                xmlColumns = xmlDoc.GetElementsByTagName("Column")
                            End If
                        End If


                        ' Each result row becomes one CustomColumns whose DisplayValues and
                        ' ColumnWidths are appended in lock step. The first eight values are
                        ' fixed: ProblemID, row colour, lock text, email count, child count, link
                        ' count, action counts and attachment count; the visible XML columns
                        ' follow in header order.
                        For Each tmpRow As DataRow In ds.Tables(0).Rows
                            Dim tmpDataRow As New versaPagingData.CustomColumns
                            ' NULL fields fall back to 0, empty text or DateTime.MinValue. These
                            ' values drive the colour, overdue and bold rules below and are
                            ' overwritten for each row, so no row inherits another row's values.
                            If Not IsDBNull(tmpRow("QueueID")) Then intRowQueueID = CInt(tmpRow("QueueID")) Else intRowQueueID = 0
                            If Not IsDBNull(tmpRow("ProblemStatusID")) Then intStatusID = CInt(tmpRow("ProblemStatusID")) Else intStatusID = 0
                            If Not IsDBNull(tmpRow("ProblemStatusTitle")) Then strStatusTitle = tmpRow("ProblemStatusTitle") Else strStatusTitle = ""
                            If Not IsDBNull(tmpRow("DateEntered")) Then dtDateEntered = CDate(tmpRow("DateEntered")) Else dtDateEntered = DateTime.MinValue
                            If Not IsDBNull(tmpRow("DueDate")) Then dtDueDate = CDate(tmpRow("DueDate")) Else dtDueDate = DateTime.MinValue

                            'Primary Key Value
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("ProblemID")))
                            ' Fixed value 1 of 8 is ProblemID with width 0; it is read without a
                            ' NULL check.
                            tmpDataRow.ColumnWidths.Add("0")

                            '----------------------------------------------------------------------------------
                            '' Conditional formatting for due date
                            Dim strDueDate As String = String.Empty
                            ' intCFID holds the chosen alert slot for this row, with 0 meaning
                            ' that no slot matched.
                            Dim intCFID As Integer = 0

                            If IsDate(dtDueDate) Then

                                ' The Replace is limited to the first space (start 1, count 1), so
                                ' a formatted value made of a date, a space and a time is split
                                ' over two lines while any later spaces stay. strDueDate is kept
                                ' for the DueDate column further down.
                                strDueDate = Replace(objtzFormat.DisplayFormat(dtDueDate, True), " ", "<br />", 1, 1, CompareMethod.Text)
                                intCFID = 0

                                ' Rows whose status id is 3, 6 or 8 skip the alert scan and get
                                ' white. Status 6 is also the value MarkBulkDead and MarkRecordAs
                                ' write when they close problems.
                                If intStatusID <> 3 And intStatusID <> 6 And intStatusID <> 8 Then
                                    ' Without a queue filter, alerts are fetched for the row's own
                                    ' QueueID each time; in a queue view the table loaded once
                                    ' above is reused.
                                    If blnCurrent = True Then
                                        'Get alerts by queue
                                        oVisualAlerts.QueueID = intRowQueueID
                                        oVisualAlerts.ConnectionString = strConnect
                                        If oVisualAlerts.GetVisualAlerts Then
                                            strAlerts(1, 1) = oVisualAlerts.Alert1.ToString
                                            strAlerts(1, 2) = oVisualAlerts.Alert1Colour
                                            strAlerts(2, 1) = oVisualAlerts.Alert2.ToString
                                            strAlerts(2, 2) = oVisualAlerts.Alert2Colour
                                            strAlerts(3, 1) = oVisualAlerts.Alert3.ToString
                                            strAlerts(3, 2) = oVisualAlerts.Alert3Colour
                                            strAlerts(4, 1) = oVisualAlerts.Alert4.ToString
                                            strAlerts(4, 2) = oVisualAlerts.Alert4Colour
                                            strAlerts(5, 1) = oVisualAlerts.Alert5.ToString
                                            strAlerts(5, 2) = oVisualAlerts.Alert5Colour
                                            strAlerts(6, 1) = oVisualAlerts.Alert6.ToString
                                            strAlerts(6, 2) = oVisualAlerts.Alert6Colour
                                            strAlerts(7, 1) = oVisualAlerts.Alert7.ToString
                                            strAlerts(7, 2) = oVisualAlerts.Alert7Colour
                                            strAlerts(8, 1) = oVisualAlerts.Alert8.ToString
                                            strAlerts(8, 2) = oVisualAlerts.Alert8Colour
                                            strAlerts(9, 1) = oVisualAlerts.Alert9.ToString
                                            strAlerts(9, 2) = oVisualAlerts.Alert9Colour
                                            strAlerts(10, 1) = oVisualAlerts.Alert10.ToString
                                            strAlerts(10, 2) = oVisualAlerts.Alert10Colour
                                        End If
                                    End If

                                    Dim intIndex As Integer : Dim intAlertThreshold As Integer
                                    Dim intAlertMode As Integer
                                    Dim intPercentage As Long

                                    ' The scan runs from slot 10 down to slot 1 and every match
                                    ' overwrites intCFID, so the lowest matching slot wins.
                                    ' Example in the past-due test: slot 1 threshold 60 and slot 2
                                    ' threshold 0 with the due time 10 minutes gone give -10 < 0,
                                    ' setting 2, then -10 < 60, setting 1, so slot 1's colour is
                                    ' used.
                                    For intIndex = 10 To 1 Step -1
                                        ' A slot takes part only when its threshold text is
                                        ' numeric and it has a non-empty colour.
                                        If IsNumeric(strAlerts(intIndex, 1)) And strAlerts(intIndex, 2) <> "" Then
                                            intAlertThreshold = CInt(strAlerts(intIndex, 1))
                                            Select Case intAlertMode
                                                Case 0 'Past Due
                                                    ' Past-due mode compares the minutes left until the
                                                    ' due time with the threshold: due in 30 minutes
                                                    ' against a threshold of 45 gives 30 < 45, a match;
                                                    ' once the due time has passed the difference is
                                                    ' negative.
                                                    If DateDiff(DateInterval.Minute, Date.Now, dtDueDate) < intAlertThreshold Then intCFID = intIndex
                                                Case 1
                                                    Dim intDueMinutes, intElapsedMinutes, intElapsedPercent
                                                    ' Percentage mode measures how much of the span from
                                                    ' entry to due time has elapsed: 200 minutes from
                                                    ' entry to due and 150 minutes since entry give
                                                    ' Abs(150 / 200 * 100) = 75, which exceeds a
                                                    ' threshold of 50.
                                                    intDueMinutes = DateDiff(DateInterval.Minute, dtDateEntered, dtDueDate)
                                                    intElapsedMinutes = DateDiff(DateInterval.Minute, dtDateEntered, DateTime.Now)
                                                    intElapsedPercent = 0
                                                    ' A due time equal to the entry time makes the span
                                                    ' 0; the guard then keeps the percentage at 0
                                                    ' instead of dividing by zero.
                                                    If intDueMinutes <> 0 Then intElapsedPercent = CInt(Math.Abs(intElapsedMinutes / intDueMinutes * 100))
                                                    If intElapsedPercent > intAlertThreshold Then intCFID = intIndex
                                            End Select
                                        End If
                                    Next

                                    ' The matching slot's colour text becomes fixed value 2; with
                                    ' no match the row gets #ffffff, the same white used for
                                    ' excluded statuses, so value 2 exists in every row.
                                    If intCFID <> 0 Then
                                        tmpDataRow.DisplayValues.Add(strAlerts(intCFID, 2))
                                        tmpDataRow.ColumnWidths.Add("0")
                                    Else
                                        tmpDataRow.DisplayValues.Add("#ffffff")
                                        tmpDataRow.ColumnWidths.Add("0")
                                    End If

                                    ' In per-row mode the table is emptied after use, so a row
                                    ' whose queue yields no alerts cannot reuse the previous row's
                                    ' thresholds and colours.
                                    If blnCurrent = True Then
                                        strAlerts(1, 1) = "" : strAlerts(1, 2) = ""
                                        strAlerts(2, 1) = "" : strAlerts(2, 2) = ""
                                        strAlerts(3, 1) = "" : strAlerts(3, 2) = ""
                                        strAlerts(4, 1) = "" : strAlerts(4, 2) = ""
                                        strAlerts(5, 1) = "" : strAlerts(5, 2) = ""
                                        strAlerts(6, 1) = "" : strAlerts(6, 2) = ""
                                        strAlerts(7, 1) = "" : strAlerts(7, 2) = ""
                                        strAlerts(8, 1) = "" : strAlerts(8, 2) = ""
                                        strAlerts(9, 1) = "" : strAlerts(9, 2) = ""
                                        strAlerts(10, 1) = "" : strAlerts(10, 2) = ""
                                    End If
                                Else
                                    tmpDataRow.DisplayValues.Add("#ffffff")
                                    tmpDataRow.ColumnWidths.Add("0")
                                End If
                            Else
                                tmpDataRow.DisplayValues.Add("#ffffff")
                                tmpDataRow.ColumnWidths.Add("0")
                            End If

                            '-------------------------------------------------------------------------------------------------------
                            'Get lock record;------------------------------------------------------------
                            Dim strLockedBy As String = String.Empty
                            ' The lock cell joins the locker's first and last name with a space,
                            ' and Trim below removes the space when only the last name is present.
                            If Not IsDBNull(tmpRow("LOCKFN")) Then strLockedBy = tmpRow("LOCKFN")
                            If Not IsDBNull(tmpRow("LOCKLN")) Then strLockedBy = strLockedBy + " " + tmpRow("LOCKLN")
                            ' When ProblemLocked equals the caller's id, the names are replaced by
                            ' Locked By Me.
                            If Not IsDBNull(tmpRow("ProblemLocked")) Then If CInt(tmpRow("ProblemLocked")) = intUserID Then strLockedBy = "Locked By Me"
                            tmpDataRow.DisplayValues.Add(Trim(strLockedBy))
                            tmpDataRow.ColumnWidths.Add("20")
                            '-------------------------------------------------------------------------------------------------------

                            '-------------------------------------------------------------------------------------------------------
                            'Email Count;------------------------------------------------------------
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("NumEmails")).ToString)
                            ' This count and the ones below are converted with CInt without a NULL
                            ' check, so a NULL count in the result set throws and the whole page
                            ' ends in the Catch block.
                            tmpDataRow.ColumnWidths.Add("20")
                            '-------------------------------------------------------------------------------------------------------

                            '-------------------------------------------------------------------------------------------------------
                            'Child Records;------------------------------------------------------------
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("NumChildProblems")).ToString)
                            tmpDataRow.ColumnWidths.Add("20")
                            '-------------------------------------------------------------------------------------------------------

                            '-------------------------------------------------------------------------------------------------------
                            'Link Records;------------------------------------------------------------
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("NumLinkProblems")).ToString)
                            ' The following action cell packs two counts into one string,
                            ' NumActions then ActiveActions joined by a pipe, so 12 actions with 3
                            ' active become 12|3.
                            tmpDataRow.ColumnWidths.Add("20")
                            '-------------------------------------------------------------------------------------------------------

                            '-------------------------------------------------------------------------------------------------------
                            'Total Action Count;------------------------------------------------------------
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("NumActions")).ToString + "|" + CInt(tmpRow("ActiveActions")).ToString)
                            tmpDataRow.ColumnWidths.Add("20")
                            '-------------------------------------------------------------------------------------------------------

                            '-------------------------------------------------------------------------------------------------------
                            'Attachment Count;------------------------------------------------------------
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("NumAtt")).ToString)
                            tmpDataRow.ColumnWidths.Add("20")
                            '-------------------------------------------------------------------------------------------------------

                            For Each tmpNode As XmlNode In xmlColumns
                                ' For each visible XML column one width and one display value are
                                ' added. The datafield attribute may join several field names or
                                ' quoted literals with plus signs, and its first part decides the
                                ' formatting branch.
                                Dim arrValue() As String = Nothing
                                Dim strComboValue As String = "" : Dim strComboWidth As String = ""
                                If CBool(tmpNode.Attributes("visible").InnerText) = True Then
                                    ' Example: a datafield of FirstName + LastName splits into the
                                    ' parts FirstName and LastName, trimmed later; the first part
                                    ' is looked up in the row to choose the branch.
                                    arrValue = Split(tmpNode.Attributes("datafield").InnerText, "+")
                                    strComboWidth = tmpNode.Attributes("width").InnerText
                                    tmpDataRow.ColumnWidths.Add(strComboWidth)
                                    strComboValue = Trim(arrValue(0))

                                    ' The branch follows the runtime type of the first field's
                                    ' value. A NULL value has type System.DBNull and lands in Case
                                    ' Else, which outputs empty text; a first part that is not a
                                    ' column of the result makes tmpRow throw and sends the page
                                    ' to the Catch block.
                                    Select Case tmpRow(strComboValue).GetType().ToString

                                        Case "System.Int32"
                                            If Not IsDBNull(tmpRow(strComboValue)) Then
                                                tmpDataRow.DisplayValues.Add(CInt(tmpRow(strComboValue)))
                                            Else
                                                tmpDataRow.DisplayValues.Add(0)
                                            End If

                                        Case "System.Int64"
                                            If Not IsDBNull(tmpRow(strComboValue)) Then
                                                tmpDataRow.DisplayValues.Add(CLng(tmpRow(strComboValue)))
                                            Else
                                                tmpDataRow.DisplayValues.Add(0)
                                            End If
                                        Case "System.String"
                                            ' String columns are rebuilt from every part: field
                                            ' values are joined with single spaces, while a part
                                            ' that is not a column throws inside the inner Try and
                                            ' is appended as literal text with single quotes
                                            ' removed and no separating space. Example: Subject +
                                            ' ' - ' + Details gives the subject, then the literal
                                            ' - , then a space and the details.
                                            strComboValue = ""
                                            For rr As Integer = 0 To UBound(arrValue)
                                                If arrValue(rr).Trim <> "" Then
                                                    Try
                                                        If Not IsDBNull(tmpRow(arrValue(rr).Trim)) Then
                                                            ' ProblemStatusTitle is wrapped in bold tags when
                                                            ' the row's status id is 1.
                                                            If arrValue(rr).Trim = "ProblemStatusTitle" And intStatusID = 1 Then
                                                                strComboValue += If(strComboValue <> "", " ", "") & "<b>" & CStr(tmpRow(arrValue(rr).Trim)) & "</b>"
                                                            Else
                                                                strComboValue += If(strComboValue <> "", " ", "") & CStr(tmpRow(arrValue(rr).Trim))
                                                            End If
                                                        Else
                                                            strComboValue += ""
                                                        End If
                                                    Catch ex As Exception
                                                        strComboValue += Replace(arrValue(rr).Trim, "'", "", Compare:=CompareMethod.Text)
                                                    End Try
                                                End If
                                            Next
                                            tmpDataRow.DisplayValues.Add(strComboValue)
                                        Case "System.DateTime"
                                            If Not IsDBNull(tmpRow(strComboValue)) Then
                                                ' The DueDate column reuses strDueDate built for the
                                                ' colour step, so it carries the same line break
                                                ' after the first space.
                                                If strComboValue = "DueDate" Then
                                                    ' Overdue in red is appended when the due time has
                                                    ' passed and the status is not 3, 5 or 6. Status 5
                                                    ' instead strikes the date through and adds the
                                                    ' status title in blue; any other case shows the
                                                    ' plain date.
                                                    If DateDiff(DateInterval.Minute, DateTime.Now, dtDueDate) < 0 And intStatusID <> 3 And intStatusID <> 5 And intStatusID <> 6 Then
                                                        strDueDate += "<br /><b><font color=" & Chr(34) & "#FF0000" & Chr(34) & ">Overdue</font></b>"
                                                    ElseIf intStatusID = 5 Then
                                                        strDueDate = "<s>" & strDueDate & "</s>" & "<br /><b><font color=" & Chr(34) & "#0000FF" & Chr(34) & ">" & strStatusTitle & "</font></b>"
                                                    End If
                                                    tmpDataRow.DisplayValues.Add(strDueDate)
                                                Else
                                                    ' Other date columns go through the same formatter,
                                                    ' with the first space turned into a line break.
                                                    tmpDataRow.DisplayValues.Add(Replace(objtzFormat.DisplayFormat(CDate(tmpRow(strComboValue)), True), " ", "<br />", 1, 1, CompareMethod.Text))
                                                End If
                                            Else
                                                tmpDataRow.DisplayValues.Add(Replace(objtzFormat.DisplayFormat(New Date(1900, 1, 1), True), " ", "<br />", 1, 1, CompareMethod.Text))
                                            End If
                                        Case Else
                                            ' Types other than Int32, Int64, String and DateTime,
                                            ' such as decimals or booleans, are sent as text here,
                                            ' and NULL values become empty text.
                                            If Not IsDBNull(tmpRow(strComboValue)) Then
                                                tmpDataRow.DisplayValues.Add(CStr(tmpRow(strComboValue)))
                                            Else
                                                tmpDataRow.DisplayValues.Add("")
                                            End If

                                    End Select
                                End If
                            Next

                            ' Rows are appended in result-set order, which is the order the stored
                            ' procedure applied from SortBy and SortOrder.
                            versaPagingData.versaData.Add(tmpDataRow)
                            tmpDataRow = Nothing
                        Next
                    End If

                    ds.Dispose()
                    ds = Nothing
                    objtzFormat = Nothing

                Catch ex As Exception
                    ' Any exception while building the page becomes an HTML SystemMessage rather
                    ' than an HTTP error; rows added before the failure stay in versaData. With
                    ' AppConfiguration.Debug on, the stack trace is included too.
                    If AppConfiguration.Debug Then
                        versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & ">Stack Trace: " + ex.StackTrace + "<br " & "/" & "></div></span>"
                    Else
                        versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & "></div></span>"
                    End If
                End Try

                ' Status filters are added only when the page number is 0 or 1, so other pages
                ' return no filter entries. This step sits after the Try block, so a failure while
                ' building rows still sends the filters.
                If (intPageNum = 1 Or intPageNum = 0) Then
                    'Status Filter
                    qryProfile = "SELECT ProblemStatusID As Value, ProblemStatusTitle As Text FROM tbl_ProblemStatus UNION SELECT 100 As Value, 'Current' As Text ORDER BY ProblemStatusTitle"
                    ' The UNION adds an extra entry with value 100 titled Current, and
                    ' Get_Problems_By_Page passes a status filter of 100 through unchanged; ORDER
                    ' BY sorts all entries by title, so Current lands among the real statuses
                    ' alphabetically.
                    sdr = db.ExecuteReader(CommandType.Text, qryProfile)
                    While sdr.Read
                        Dim pFilter As New PagingFilter
                        ' A NULL value becomes filter id 0 and a NULL title becomes empty text.
                        If Not IsDBNull(sdr("Value")) Then pFilter.FilterID = sdr("Value") Else pFilter.FilterID = "0"
                        If Not IsDBNull(sdr("Text")) Then pFilter.FilterTitle = sdr("Text") Else pFilter.FilterTitle = ""
                        versaPagingData.versaPagingFilters.Add(pFilter)
                    End While
                    sdr.Close()
                    sdr = Nothing
                    db = Nothing
                End If


                If versaPagingData Is Nothing Then
                    Return NotFound()
                End If
            Else
                ' Denied requests, including a missing or failed token, get this HTML message in
                ' an otherwise empty result, still returned with an Ok status.
                versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "style1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br " & "/" & "><br " & "/" & ">If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            Return Ok(versaPagingData)

        End Function

        ''' <summary>
        ''' Returns one page of a problem's audit entries. The caller needs a valid token for a
        ''' positive user id and a non-zero CheckProblem result for RecordID; rows come from
        ''' Get_AuditLog_By_Page and are flattened into positional cells whose count depends on
        ''' ReqMode.
        ''' </summary>
        <HttpPost>
        <ActionName("GetAuditLogByPage")>
        Function GetAuditLogByPage(SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim req As HttpRequest = HttpContext.Current.Request
            Dim intPageNum As Integer = req.Form("PageNum")
            Dim intOrderById As Integer = req.Form("OrderByID")
            Dim intReqMode As Integer = req.Form("ReqMode")
            ' RecordID is converted with an explicit CInt, the neighbours implicitly; both give 0
            ' for a missing field and throw on non-numeric text before any check runs.
            Dim intRecordID As Integer = CInt(req.Form("RecordID"))
            Dim blnProceed As Boolean = False
            Dim strUserProfile As String = String.Empty
            Dim db As SqlDatabase = New SqlDatabase(strConnect)

            If SecurityToken <> "" Then
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' Check Request Header
                '' Extract User Details From Security Token
                ''
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSecurityCheck.UserID
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    If intUserID > 0 Then
                        blnProceed = True
                        ' A CheckProblem result of 0 denies access; GetAttachmentsByPage and
                        ' GetAuditLogDetails apply the same rule.
                        If oSecurityCheck.CheckProblem(intRecordID, intUserID) = 0 Then
                            blnProceed = False
                        End If
                    End If
                End If
                oSecurityCheck = Nothing
            End If

            Dim versaPagingData As New versaPagingData

            If blnProceed Then
                Try
                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim ds As New DataSet
                    ' ReqMode goes to the stored procedure and also decides below whether the four
                    ' mail address cells are added.
                    ds = Get_AuditLog_By_Page(intRecordID, intReqMode, intOrderById, intPageNum, intPageSize, intTotalRecords)
                    versaPagingData.versaPagingHeader.TotalRecords = intTotalRecords
                    versaPagingData.versaPagingHeader.TotalPages = Math.Ceiling(intTotalRecords / intPageSize)
                    versaPagingData.versaPagingHeader.PageSize = intPageSize
                    versaPagingData.versaPagingHeader.PageNumber = intPageNum
                    ' A successful audit page carries an empty SystemMessage; only the Catch block
                    ' fills it.
                    versaPagingData.versaPagingHeader.SystemMessage = ""

                    Dim objtzFormat As New AlreRen.belroLor.Library.TimezoneFormatTools

                    objtzFormat.Culture = strUserCulture
                    objtzFormat.Region = oGlobalSettings.Region
                    objtzFormat.Timezone = strUserTimezone
                    objtzFormat.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    ' Cell order per row: ActionCount, ProblemID, IsUnRead, NumAtt, Flag,
                    ' IsForReview, ActionDate, author name, ActionID, ActionName, Subject, then
                    ' MailFrom, MailTo, MailCc and MailBcc when ReqMode exceeds 1, and last the
                    ' notes link. That is 12 cells, or 16 with the mail cells, identified by
                    ' position only.
                    If ds.Tables(0).Rows.Count > 0 Then
                        Dim strData As String = String.Empty
                        For Each tmpRow As DataRow In ds.Tables(0).Rows
                            Dim tmpDataRow As New versaPagingData.CustomColumns

                            ' ActionCount and ProblemID are read without NULL checks and given
                            ' width 0; the notes link below reuses both.
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("ActionCount")))
                            tmpDataRow.ColumnWidths.Add("0")

                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("ProblemID")))
                            tmpDataRow.ColumnWidths.Add("0")

                            ' Booleans are sent as the text True or False with NULL read as False;
                            ' NULL counts and flags below become 0.
                            If Not IsDBNull(tmpRow("IsUnRead")) Then strData = CBool(tmpRow("IsUnRead")).ToString Else strData = "False"
                            tmpDataRow.DisplayValues.Add(strData)
                            tmpDataRow.ColumnWidths.Add("20")

                            If Not IsDBNull(tmpRow("NumAtt")) Then strData = CInt(tmpRow("NumAtt")).ToString Else strData = "0"
                            tmpDataRow.DisplayValues.Add(strData)
                            tmpDataRow.ColumnWidths.Add("20")

                            If Not IsDBNull(tmpRow("Flag")) Then strData = CInt(tmpRow("Flag")).ToString Else strData = "0"
                            tmpDataRow.DisplayValues.Add(strData)
                            tmpDataRow.ColumnWidths.Add("20")

                            If Not IsDBNull(tmpRow("IsForReview")) Then strData = CBool(tmpRow("IsForReview")).ToString Else strData = "False"
                            tmpDataRow.DisplayValues.Add(strData)
                            tmpDataRow.ColumnWidths.Add("20")

                            If Not IsDBNull(tmpRow("ActionDate")) Then
                                ' The date is turned into text and parsed back with CDate before
                                ' formatting, a round trip through the server culture's general
                                ' pattern that drops any fraction of a second.
                                tmpDataRow.DisplayValues.Add(objtzFormat.DisplayFormat(CDate(CDate(tmpRow("ActionDate")).ToString), True))
                                tmpDataRow.ColumnWidths.Add("180")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("180")
                            End If

                            If Not IsDBNull(tmpRow("ABFN")) Then strData = tmpRow("ABFN") Else strData = ""
                            ' The author cell adds a space only when both names are present: first
                            ' name only gives the first name, last name only gives the last name,
                            ' and neither gives empty text.
                            If Not IsDBNull(tmpRow("ABLN")) Then strData = strData + If(strData <> "", " ", "") + CStr(tmpRow("ABLN")) Else strData = strData + If(strData <> "", " ", "") + ""

                            tmpDataRow.DisplayValues.Add(strData)
                            tmpDataRow.ColumnWidths.Add("130")

                            If Not IsDBNull(tmpRow("ActionID")) Then
                                tmpDataRow.DisplayValues.Add(CInt(tmpRow("ActionID")).ToString)
                                tmpDataRow.ColumnWidths.Add("0")
                            Else
                                tmpDataRow.DisplayValues.Add("0")
                                tmpDataRow.ColumnWidths.Add("0")
                            End If

                            If Not IsDBNull(tmpRow("ActionName")) Then
                                tmpDataRow.DisplayValues.Add(CStr(tmpRow("ActionName")))
                                tmpDataRow.ColumnWidths.Add("100")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("100")
                            End If

                            If Not IsDBNull(tmpRow("Subject")) Then
                                tmpDataRow.DisplayValues.Add(CStr(tmpRow("Subject")))
                                tmpDataRow.ColumnWidths.Add("100%")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("100%")
                            End If

                            ' ReqMode 2 and above add four mail address cells of width 60; lower
                            ' modes omit them, which moves the notes cell from position 16 to
                            ' position 12.
                            If intReqMode > 1 Then
                                If Not IsDBNull(tmpRow("MailFrom")) Then
                                    tmpDataRow.DisplayValues.Add(CStr(tmpRow("MailFrom")))
                                    tmpDataRow.ColumnWidths.Add("60")
                                Else
                                    tmpDataRow.DisplayValues.Add("")
                                    tmpDataRow.ColumnWidths.Add("60")
                                End If

                                If Not IsDBNull(tmpRow("MailTo")) Then
                                    tmpDataRow.DisplayValues.Add(CStr(tmpRow("MailTo")))
                                    tmpDataRow.ColumnWidths.Add("60")
                                Else
                                    tmpDataRow.DisplayValues.Add("")
                                    tmpDataRow.ColumnWidths.Add("60")
                                End If

                                If Not IsDBNull(tmpRow("MailCc")) Then
                                    tmpDataRow.DisplayValues.Add(CStr(tmpRow("MailCc")))
                                    tmpDataRow.ColumnWidths.Add("60")
                                Else
                                    tmpDataRow.DisplayValues.Add("")
                                    tmpDataRow.ColumnWidths.Add("60")
                                End If

                                If Not IsDBNull(tmpRow("MailBcc")) Then
                                    tmpDataRow.DisplayValues.Add(CStr(tmpRow("MailBcc")))
                                    tmpDataRow.ColumnWidths.Add("60")
                                Else
                                    tmpDataRow.DisplayValues.Add("")
                                    tmpDataRow.ColumnWidths.Add("60")
                                End If
                            End If

                            If Not IsDBNull(tmpRow("Notes")) Then

                                Dim retStr As String = String.Empty
                                retStr = tmpRow("Notes")
                                Dim oConv As New AlreRen.belroLor.Library.utils1
                                ' Notes are converted from HTML to plain text only to measure
                                ' them. More than 10 characters produce a View Message link
                                ' calling versaGrid.AuditLogDetails with ProblemID and
                                ' ActionCount, the pair GetAuditLogDetails expects; notes that
                                ' reduce to 8 characters give an empty cell.
                                retStr = oConv.HTMLToPlainText(retStr)

                                If retStr.Length > 10 Then
                                    tmpDataRow.DisplayValues.Add("<span class=" & Chr(34) & "bold1" & Chr(34) & ">[<a href=" & Chr(34) & "javascript:versaGrid.AuditLogDetails(" + CInt(tmpRow("ProblemID")).ToString + ", " + CInt(tmpRow("ActionCount")).ToString + ");" & Chr(34) & ">View Message ...</a>]</span>")
                                Else
                                    tmpDataRow.DisplayValues.Add("")
                                End If
                                tmpDataRow.ColumnWidths.Add("100%")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("100%")
                            End If

                            versaPagingData.versaData.Add(tmpDataRow)
                            tmpDataRow = Nothing
                        Next
                    End If

                    ds.Dispose()
                    ds = Nothing
                    objtzFormat = Nothing

                Catch ex As Exception
                    If AppConfiguration.Debug Then
                        versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & ">Stack Trace: " + ex.StackTrace + "<br " & "/" & "></div></span>"
                    Else
                        versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & "></div></span>"
                    End If
                End Try

                If versaPagingData Is Nothing Then
                    Return NotFound()
                End If
            Else
                versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "style1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br " & "/" & "><br " & "/" & ">If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            Return Ok(versaPagingData)

        End Function

        ''' <summary>
        ''' Returns one page of a problem's attachments, with access checked as in
        ''' GetAuditLogByPage. PageMode, ActionCount, UpdateGUID and RecordID decide which
        ''' attachments Get_Attachments_By_Page selects, and each row becomes nine cells:
        ''' ActionCount, SiteID, RecordTypeID, SeqNum, ActionDate, file marker, icon, file name and
        ''' formatted size.
        ''' </summary>
        <HttpPost>
        <ActionName("GetAttachmentsByPage")>
        Function GetAttachmentsByPage(SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim req As HttpRequest = HttpContext.Current.Request
            Dim intPageNum As Integer = req.Form("PageNum")
            Dim intOrderByID As Integer = req.Form("OrderByID")
            Dim intActionCount As Integer = req.Form("ActionCount")
            Dim intRecordID As Integer = req.Form("RecordID")
            Dim intPageMode As Integer = req.Form("PageMode")
            ' UpdateGUID is read without quote handling; a missing field yields Nothing, which the
            ' helper binds as empty text through If(strUpdateGUID, String.Empty).
            Dim strUpdateGUID As String = req.Form("UpdateGUID")
            Dim blnProceed As Boolean = False
            Dim strUserProfile As String = String.Empty
            Dim db As SqlDatabase = New SqlDatabase(strConnect)

            If SecurityToken <> "" Then
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' Check Request Header
                '' Extract User Details From Security Token
                ''
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSecurityCheck.UserID
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    If intUserID > 0 Then
                        blnProceed = True
                        If oSecurityCheck.CheckProblem(intRecordID, intUserID) = 0 Then
                            blnProceed = False
                        End If
                    End If
                End If
                oSecurityCheck = Nothing
            End If

            Dim versaPagingData As New versaPagingData

            If blnProceed Then
                Try
                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim ds As New DataSet
                    Dim strSysMsg As String = String.Empty
                    ' Every pair of single quotes is removed, so a value posted as two quote
                    ' characters becomes empty text; Get_Attachments_By_Page treats both empty
                    ' text and that quoted pair as no GUID.
                    strUpdateGUID = Replace(strUpdateGUID, "''", "", Compare:=CompareMethod.Text)
                    ds = Get_Attachments_By_Page(intActionCount, intRecordID, intPageMode, strUpdateGUID, intOrderByID, intPageNum, intPageSize, intTotalRecords, strSysMsg)

                    versaPagingData.versaPagingHeader.TotalRecords = intTotalRecords
                    versaPagingData.versaPagingHeader.TotalPages = Math.Ceiling(intTotalRecords / intPageSize)
                    versaPagingData.versaPagingHeader.PageSize = intPageSize
                    versaPagingData.versaPagingHeader.PageNumber = intPageNum
                    versaPagingData.versaPagingHeader.SystemMessage = strSysMsg

                    Dim objtzFormat As New AlreRen.belroLor.Library.TimezoneFormatTools

                    objtzFormat.Culture = strUserCulture
                    objtzFormat.Region = oGlobalSettings.Region
                    objtzFormat.Timezone = strUserTimezone
                    objtzFormat.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    If ds.Tables(0).Rows.Count > 0 Then
                        Dim strData As String = String.Empty
                        Dim strFileName As String = String.Empty

                        For Each tmpRow As DataRow In ds.Tables(0).Rows
                            Dim tmpDataRow As New versaPagingData.CustomColumns

                            ' ActionCount, SiteID, RecordTypeID and SeqNum are read without NULL
                            ' checks and sent with width 0; RecordTypeID is the constant 4
                            ' selected by the query.
                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("ActionCount")))
                            tmpDataRow.ColumnWidths.Add("0")

                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("SiteID")))
                            tmpDataRow.ColumnWidths.Add("0")

                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("RecordTypeID")))
                            tmpDataRow.ColumnWidths.Add("0")

                            tmpDataRow.DisplayValues.Add(CInt(tmpRow("SeqNum")))
                            tmpDataRow.ColumnWidths.Add("0")

                            If Not IsDBNull(tmpRow("ActionDate")) Then
                                tmpDataRow.DisplayValues.Add(objtzFormat.DisplayFormat(CDate(CDate(tmpRow("ActionDate")).ToString), True))
                                tmpDataRow.ColumnWidths.Add("180")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("180")
                            End If

                            strFileName = String.Empty
                            If Not IsDBNull(tmpRow("FileName")) Then strFileName = tmpRow("FileName")
                            ' Rows with stored file content get the marker text MapIcon in a
                            ' 20-wide cell; rows without it get an empty cell, and their size cell
                            ' below is forced to 0.
                            If Not IsDBNull(tmpRow("FileObject")) Then
                                tmpDataRow.DisplayValues.Add("MapIcon")
                                tmpDataRow.ColumnWidths.Add("20")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("20")
                            End If

                            If Not IsDBNull(tmpRow("IconFile")) Then
                                tmpDataRow.DisplayValues.Add(CStr(tmpRow("IconFile")))
                                tmpDataRow.ColumnWidths.Add("20")
                            Else
                                tmpDataRow.DisplayValues.Add("")
                                tmpDataRow.ColumnWidths.Add("20")
                            End If

                            tmpDataRow.DisplayValues.Add(strFileName)
                            tmpDataRow.ColumnWidths.Add("200")

                            If Not IsDBNull(tmpRow("FileObject")) Then
                                If Not IsDBNull(tmpRow("FileSize")) Then
                                    ' FormatNumber with zero decimals applies the current
                                    ' culture's digit grouping, so 1234567 bytes show as 1,234,567
                                    ' under a culture that groups with commas; CInt limits the
                                    ' size to the Integer range and throws beyond it.
                                    tmpDataRow.DisplayValues.Add(FormatNumber(CInt(tmpRow("FileSize")), 0).ToString)
                                    tmpDataRow.ColumnWidths.Add("90")
                                Else
                                    tmpDataRow.DisplayValues.Add("0")
                                    tmpDataRow.ColumnWidths.Add("90")
                                End If
                            Else
                                tmpDataRow.DisplayValues.Add("0")
                                tmpDataRow.ColumnWidths.Add("90")
                            End If

                            versaPagingData.versaData.Add(tmpDataRow)
                            tmpDataRow = Nothing
                        Next
                    End If

                    ds.Dispose()
                    ds = Nothing
                    objtzFormat = Nothing

                Catch ex As Exception
                    If AppConfiguration.Debug Then
                        versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & ">Stack Trace: " + ex.StackTrace + "<br " & "/" & "></div></span>"
                    Else
                        versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while retreiving the records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & "></div></span>"
                    End If
                End Try

                If versaPagingData Is Nothing Then
                    Return NotFound()
                End If
            Else
                versaPagingData.versaPagingHeader.SystemMessage = "<span class=" & Chr(34) & "style1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br " & "/" & "><br " & "/" & ">If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            Return Ok(versaPagingData)

        End Function

        ''' <summary>
        ''' Applies one action, chosen by ContextItem, to a single audit entry identified by
        ''' ActionCount. GeoLocation is validated first, then the token, then whether the caller may
        ''' access the problem that owns the entry; the result list holds a validation or permission
        ''' message, or the outcome of the action.
        ''' </summary>
        <HttpPost>
        <ActionName("MarkAuditLog")>
        Function MarkAuditLog(SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim req As HttpRequest = HttpContext.Current.Request
            Dim blnProceed As Boolean = False
            Dim strResults As New List(Of String)
            Dim intActionCount As Integer = req.Form("ActionCount")
            Dim reqContextItem As Integer = req.Form("ContextItem")
            Dim strGeoLocation As String = req.Form("GeoLocation")
            Dim strArray() As String

            '-------------------------------------------------------------------------------------
            'Check if GeoLocation Data is in proper format;-------------------------------------
            'Example: -32.900000, 77.543100 
            'Only 2 items as per above example, is acceptable.
            If strGeoLocation = "" Or strGeoLocation = "NULL" Then
                blnProceed = True
            Else
                ' Empty text, a missing field or the literal NULL skips this check. Otherwise a
                ' comma is required and the first two comma-separated parts must be numeric: 12
                ' and 1.5,abc are rejected, while 1,2,3 passes because only the first two parts
                ' are tested.
                If strGeoLocation.IndexOf(",") = -1 Then
                    strResults.Add("Invalid Request. Check your parameters.")
                Else
                    strArray = strGeoLocation.Split(",")
                    If IsNumeric(strArray(0)) And IsNumeric(strArray(1)) Then
                        blnProceed = True
                    Else
                        strResults.Add("Invalid Request. Check your parameters.")
                    End If
                End If
            End If
            '-------------------------------------------------------------------------------------

            If blnProceed = True Then
                ' permProceed stays False when the token is missing or fails, which produces the
                ' Permission denied! result.
                Dim permProceed As Boolean = False
                Dim intHDUserID As Integer = -1

                If SecurityToken <> "" Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '' Check Request Header
                    '' Extract User Details From Security Token
                    ''
                    Dim oSecurityCheck As New SecurityCheck
                    oSecurityCheck.ConnectionString = strConnect
                    If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                        intHDUserID = oSecurityCheck.UserID
                        Dim intAuditProblemID As Integer = 0
                        Dim auditDB As New SqlDatabase(strConnect)
                        ' The owning problem is looked up with a parameterised query; when no
                        ' audit row matches, intAuditProblemID stays 0 and CheckProblem is asked
                        ' about problem 0.
                        Dim auditCommand As System.Data.Common.DbCommand = auditDB.GetSqlStringCommand("SELECT ProblemID FROM tbl_ProblemAudit WHERE ActionCount = @ActionCount")
                        auditDB.AddInParameter(auditCommand, "ActionCount", SqlDbType.Int, intActionCount)
                        Dim auditReader As System.Data.SqlClient.SqlDataReader = auditDB.ExecuteReader(auditCommand)
                        If auditReader.Read AndAlso Not IsDBNull(auditReader("ProblemID")) Then intAuditProblemID = CInt(auditReader("ProblemID"))
                        auditReader.Close()
                        If oSecurityCheck.CheckProblem(intAuditProblemID, intHDUserID) <> 0 Then permProceed = True
                    End If
                    oSecurityCheck = Nothing
                End If

                If permProceed Then
                    Try
                        Dim strQry As String = String.Empty
                        ' ContextItem mapping: 1 to 7 store that number in Flag, 8 resets Flag to
                        ' 0, 9 sets IsUnRead to 1, 16 sets it to 0, 10 resends the entry, and 14
                        ' toggles review through SystemTools. Any other value builds no query and
                        ' changes nothing.
                        Select Case reqContextItem
                            Case 1, 2, 3, 4, 5, 6, 7
                                strQry = "UPDATE tbl_ProblemAudit SET Flag = " + reqContextItem.ToString + " WHERE ActionCount = " + intActionCount.ToString
                            Case 8 'Clear Flag
                                strQry = "UPDATE tbl_ProblemAudit SET Flag = 0 WHERE ActionCount = " + intActionCount.ToString
                            Case 10
                                'Resend Email;
                                Dim strUpdate As String = String.Empty
                                Dim utils As New AlreRen.belroLor.Library.utils1
                                utils.ConnectionString = strConnect
                                Dim oProblemDetails As New AlreRen.belroLor.Library.ProblemActionDetails
                                oProblemDetails.ConnectionString = strConnect
                                oProblemDetails.Region = 0
                                If oProblemDetails.Get_ActionDetails(intActionCount) Then
                                    ' Only entries whose ActionID is 128, 129, 134, 135, 139 or
                                    ' 146 are resent. A new GUID tags copies of the original
                                    ' attachments, Update_AuditLog writes a new entry whose
                                    ' description starts with Resend -, and CommitAttachments then
                                    ' binds the tagged copies to the ActionCount it returned, so
                                    ' the commit has to follow the log write.
                                    If oProblemDetails.ActionID = 128 Or oProblemDetails.ActionID = 129 Or oProblemDetails.ActionID = 134 Or oProblemDetails.ActionID = 135 Or oProblemDetails.ActionID = 139 Or oProblemDetails.ActionID = 146 Then
                                        strUpdate = utils.GUIDGen()
                                        Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                                        oSystemTools.ConnectionString = strConnect
                                        oSystemTools.CopyFowardAttachments(oGlobalSettings.SiteID, oProblemDetails.ProblemID, 4, strUpdate, intActionCount)
                                        Dim intCommittedActionCount As Integer = oProblemDetails.Update_AuditLog(oProblemDetails.ProblemID, oProblemDetails.LinkID, oGlobalSettings.SiteID, oProblemDetails.ActionID, intHDUserID, "Resend - " + oProblemDetails.Description, oProblemDetails.MailFrom, oProblemDetails.MailTo, oProblemDetails.MailCc, oProblemDetails.MailBcc, oProblemDetails.Subject, oProblemDetails.Message, "", 0, 0, 1, 1, strGeoLocation)
                                        oProblemDetails.CommitAttachments(strUpdate, intCommittedActionCount, -1)
                                    End If
                                End If
                                oProblemDetails = Nothing
                                ' Resend is reported whenever item 10 is chosen, even when the
                                ' entry's ActionID is not one of the listed values or its details
                                ' cannot be loaded.
                                strResults.Add("Resend")
                            Case 14
                                Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                                oSystemTools.ConnectionString = strConnect
                                oSystemTools.ToggleForReview(intActionCount, 5, 1)
                            Case 9
                                'Mark as unread;
                                strQry = "UPDATE tbl_ProblemAudit SET IsUnRead = 1 WHERE ActionCount = " + intActionCount.ToString
                            Case 16
                                strQry = "UPDATE tbl_ProblemAudit SET IsUnRead = 0 WHERE ActionCount = " + intActionCount.ToString
                        End Select

                        ' -1 is reported when no UPDATE ran, as for items 10, 14 and unknown
                        ' values; otherwise it is the number of affected rows. The Integer is
                        ' added to the string list as its text.
                        Dim intNumRows As Integer = -1
                        If strQry <> "" Then
                            Dim db As SqlDatabase = New SqlDatabase(strConnect)
                            intNumRows = db.ExecuteNonQuery(CommandType.Text, strQry)
                            db = Nothing
                        End If
                        strResults.Add(intNumRows)
                    Catch ex As Exception
                        If AppConfiguration.Debug Then
                            strResults.Add("<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & ">Stack Trace: " + ex.StackTrace + "<br " & "/" & "></div></span>")
                        Else
                            strResults.Add("<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & "></div></span>")
                        End If
                    End Try
                Else
                    strResults.Add("Permission denied!")
                End If
            End If
            Return Ok(strResults)
        End Function

        <HttpPost>
        <ActionName("MarkRecordAs")>
        Function MarkRecordAs(SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim req As HttpRequest = HttpContext.Current.Request
            Dim blnProceed As Boolean = False
            Dim strResults As New List(Of String)

            ' RecordID may be a single id or a comma-separated list such as 12,15, so it is kept
            ' as a String with single quotes doubled and converted with CInt only where one id is
            ' used.
            Dim intRecordID As String = Replace(req.Form("RecordID"), "'", "''", Compare:=CompareMethod.Text)
            Dim reqContextItem As Integer = req.Form("ContextItem")
            Dim strGeoLocation As String = req.Form("GeoLocation")

            Dim strArray() As String

            '-------------------------------------------------------------------------------------
            'Check if GeoLocation Data is in proper format;-------------------------------------
            'Example: -32.900000, 77.543100 
            'Only 2 items as per above example, is acceptable.
            If strGeoLocation = "" Or strGeoLocation = "NULL" Then
                blnProceed = True
            Else
                If strGeoLocation.IndexOf(",") = -1 Then
                    strResults.Add("Invalid Request. Check your parameters.")
                Else
                    strArray = strGeoLocation.Split(",")
                    If IsNumeric(strArray(0)) And IsNumeric(strArray(1)) Then
                        blnProceed = True
                    Else
                        strResults.Add("Invalid Request. Check your parameters.")
                    End If
                End If
            End If
            '-------------------------------------------------------------------------------------

            If blnProceed = True Then

                Dim strUpdate As String = String.Empty
                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                Dim blnPermProceed As Boolean = False

                ' The SecurityCheck object is kept for the whole call because CheckProblem is
                ' consulted again for every record in a list.
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If SecurityToken <> "" Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '' Check Request Header
                    '' Extract User Details From Security Token
                    ''
                    If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                        intUserID = oSecurityCheck.UserID
                        strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                        strUserCulture = oSecurityCheck.UserDetails.UserRegion
                        ' No positive-id test is made at this point; access to each record is
                        ' decided by CheckProblem inside the cases below.
                        blnPermProceed = True
                    End If
                End If

                If blnPermProceed Then
                    Try
                        Select Case reqContextItem
                            Case 14 'Unread
                                ' Case 14 converts RecordID with CInt as a single id and clears
                                ' IsUnread only on that problem's entries currently marked 1.
                                If oSecurityCheck.CheckProblem(CInt(intRecordID), intUserID) <> 0 Then
                                    strUpdate = "UPDATE tbl_ProblemAudit SET IsUnread = 0 WHERE IsUnread = 1 AND ProblemID = @ProblemID"
                                    Dim unreadCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strUpdate)
                                    db.AddInParameter(unreadCommand, "ProblemID", SqlDbType.NVarChar, If(intRecordID, String.Empty))
                                    db.ExecuteNonQuery(unreadCommand)
                                End If
                            Case 16 'Read
                                Dim intRec As Integer = 0
                                ' A RecordID without a comma goes to MarkBulkDead, which also
                                ' closes matching sibling problems and returns an HTML summary, a
                                ' lock message or a dependency message in strMsg.
                                If InStr(intRecordID, ",") = 0 Then
                                    Dim strMsg As String = String.Empty
                                    If oSecurityCheck.CheckProblem(CInt(intRecordID), intUserID) <> 0 Then MarkBulkDead(intRecordID, intUserID, strUserTimezone, strUserCulture, strMsg, strGeoLocation)
                                    If strMsg <> "" Then strResults.Add(strMsg)
                                Else
                                    ' For a list, each numeric part is handled on its own and
                                    ' others are skipped, so 12,abc,15 processes 12 and 15. A
                                    ' non-zero CheckProblem result lets a record through. This
                                    ' path checks neither locks nor matching records.
                                    Dim arrRecords As String() = Split(intRecordID, ",")
                                    Dim UBRecords As Integer = UBound(arrRecords)
                                    intRec = 0
                                    Do While intRec <= UBRecords
                                        ' Check if record is numeric;
                                        If IsNumeric(arrRecords(intRec)) Then
                                            Dim intRecID As Integer = CInt(arrRecords(intRec))
                                            Dim strSysMsg As String = String.Empty
                                            Dim intSiteID As Integer = oGlobalSettings.SiteID
                                            If oSecurityCheck.CheckProblem(intRecID, intUserID) Then
                                                Dim oProblemDetails As New AlreRen.belroLor.Library.ProblemDetails
                                                oProblemDetails.ConnectionString = strConnect
                                                oProblemDetails.ProblemID = intRecID

                                                If oProblemDetails.GetProblemDetails Then
                                                    Dim strNOT1 As String
                                                    ' The audit note joins SysLabel33, the current
                                                    ' status text from ProblemDetails and the text of
                                                    ' SysProblemStatus(6), so it records the old and new
                                                    ' status.
                                                    strNOT1 = oGlobalSettings.SysLabels("SysLabel33") + " Status changed from "
                                                    strNOT1 = strNOT1 & oProblemDetails.ProblemStatus & " to "
                                                    strNOT1 = strNOT1 & oGlobalSettings.SysProblemStatus(6)

                                                    Dim pdaction As New AlreRen.belroLor.Library.ProblemActionDetails
                                                    pdaction.ConnectionString = strConnect
                                                    ' The audit entry with action 130 is written before
                                                    ' the status change, with the problem's own text as
                                                    ' subject; the UPDATE then sets status 6 and stamps
                                                    ' LastUpdated with the database time.
                                                    Dim intActionLogged As Integer = pdaction.Update_AuditLog(intRecID, 0, intSiteID, 130, intUserID, strNOT1, "", "", "", "", oProblemDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)

                                                    strUpdate = "UPDATE tbl_Problems SET ProblemStatusID = 6, LastUpdated = GETDATE() WHERE ProblemID = " & intRecID.ToString
                                                    db.ExecuteNonQuery(CommandType.Text, strUpdate)
                                                End If
                                                oProblemDetails = Nothing
                                            End If
                                        End If
                                        intRec += 1
                                    Loop
                                End If
                        End Select
                        ' When no exception occurs, OK is appended for any ContextItem, including
                        ' unknown values and lists where no record qualified; for a single id in
                        ' case 16, MarkBulkDead's message comes first.
                        strResults.Add("OK")
                    Catch ex As Exception

                        If AppConfiguration.Debug Then
                            strResults.Add("<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & ">Stack Trace: " + ex.StackTrace + "<br " & "/" & "></div></span>")
                        Else
                            strResults.Add("<span class=" & Chr(34) & "comp1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">An exception occurred while updating records. <br " & "/" & "><br " & "/" & ">Source: " & ex.Source + "<br " & "/" & ">Error: " + ex.Message + "<br " & "/" & "></div></span>")
                        End If
                    End Try
                Else
                    strResults.Add("Permission denied!")
                End If
            End If

            Return Ok(strResults)

        End Function


        ''' <summary>
        ''' Returns the stored Notes of one audit entry for the View Message link built by
        ''' GetAuditLogByPage. RecordID and ActionCount are bound as integers from the query string
        ''' and must both match the same row; access follows the token and CheckProblem rule of the
        ''' page actions.
        ''' </summary>
        <HttpGet>
        <ActionName("GetAuditLogDetails")>
        Function GetAuditLogDetails(SecurityToken As String, RecordID As Integer, ActionCount As Integer) As System.Web.Http.IHttpActionResult
            Dim results As New List(Of String)

            Dim blnProceed As Boolean = False

            If SecurityToken <> "" Then
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' Check Request Header
                '' Extract User Details From Security Token
                ''
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSecurityCheck.UserID
                    If intUserID > 0 Then
                        blnProceed = True
                        If oSecurityCheck.CheckProblem(RecordID, intUserID) = 0 Then
                            blnProceed = False
                        End If
                    End If
                End If
                oSecurityCheck = Nothing
            End If

            If blnProceed Then
                Dim strQry As String = String.Empty
                strQry = "SELECT Notes FROM tbl_ProblemAudit WHERE ProblemID = " + RecordID.ToString + " AND ActionCount = " + ActionCount.ToString
                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                Dim sdr As SqlDataReader
                sdr = db.ExecuteReader(CommandType.Text, strQry)
                ' When no row matches, the list is returned empty; a NULL Notes value gives one
                ' empty string. Notes are returned as stored, HTML included.
                If sdr.Read Then
                    If Not IsDBNull(sdr("Notes")) Then
                        results.Add(sdr("Notes"))
                    Else
                        results.Add("")
                    End If
                End If
                sdr.Close()
                sdr = Nothing
            Else
                results.Add("<span class=" & Chr(34) & "style1" & Chr(34) & "><div style=" & Chr(34) & "padding: 4px;" & Chr(34) & ">Permission Denied!<br " & "/" & "><br " & "/" & ">If you believe you should have access to the information, please contact your administrator.</div></span>")
            End If

            Return Ok(results)
        End Function

        ''' <summary>
        ''' Runs the problem paging stored procedure and returns its result set, writing the total
        ''' match count into intTotalRecords. The procedure name follows EnableCustomViews, and its
        ''' columns must cover the fixed fields GetRecordsByPage reads plus every datafield named by
        ''' the active column XML. strSysMsg is accepted but not written.
        ''' </summary>
        Function Get_Problems_By_Page(intCustomMode As Integer, strReqContactEmail As String, intQueueID As Integer, intGroupID As Integer, intUserID As Integer, intKey1ID As Integer, intKey2ID As Integer, intKey3ID As Integer, strStatusIDs As String, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As System.Data.DataSet
            Dim values(10) As Integer
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand

            If oGlobalSettings.EnableCustomViews Then
                dbCommand = db.GetStoredProcCommand("sp_Get_Custom_Problems_By_Page")
            Else
                dbCommand = db.GetStoredProcCommand("sp_Get_Problems_By_Page")
            End If

            ' An empty or missing email is sent as NULL; any email switches CustomMode to 1000,
            ' overriding the posted mode.
            If strReqContactEmail = "" Then
                db.AddInParameter(dbCommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
            Else
                db.AddInParameter(dbCommand, "ReqContactEmail", SqlDbType.NVarChar, strReqContactEmail)
                intCustomMode = 1000
            End If

            db.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
            db.AddInParameter(dbCommand, "ReqGroupID", SqlDbType.Int, intGroupID)
            db.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, intUserID)
            db.AddInParameter(dbCommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
            db.AddInParameter(dbCommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
            db.AddInParameter(dbCommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)
            ' Status filter translation: -1 becomes 101, 100 is passed as is, and any other value
            ' has its pipe separators turned into commas, so 2|5|7 becomes 2,5,7.
            If strStatusIDs = "-1" Then
                db.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.NVarChar, "101")
            ElseIf strStatusIDs = "100" Then
                db.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.NVarChar, "100")
            Else
                db.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.NVarChar, Replace(strStatusIDs, "|", ",", Compare:=CompareMethod.Text))
            End If

            db.AddInParameter(dbCommand, "CustomMode", SqlDbType.Int, intCustomMode)
            ' The sign of OrderByID carries the direction: 3 gives SortBy 3 with SortOrder 0, -3
            ' gives SortBy 3 with SortOrder 1, and 0 gives SortBy 0 with SortOrder 1.
            db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
            Else
                db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
            End If
            ' Page 0 is requested as page 1, although GetRecordsByPage still reports PageNumber 0
            ' in its header.
            db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
            db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
            db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
            ds = db.ExecuteDataSet(dbCommand)
            ' The output parameter is read only after ExecuteDataSet has finished the command,
            ' which is when its value is available.
            intTotalRecords = db.GetParameterValue(dbCommand, "TotalRecords")
            dbCommand.Dispose()
            dbCommand = Nothing
            db = Nothing
            Return ds
        End Function

        ''' <summary>
        ''' Same paging contract as Get_Problems_By_Page, applied to the audit procedure: the signed
        ''' OrderByID becomes SortBy and SortOrder, page 0 becomes page 1, and TotalRecords returns
        ''' through an output parameter.
        ''' </summary>
        Function Get_AuditLog_By_Page(intRecordID As Integer, intReqMode As Integer, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer) As System.Data.DataSet
            Dim ds As New DataSet
            Dim values(10) As Integer
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim dbCommand As System.Data.Common.DbCommand
            dbCommand = db.GetStoredProcCommand("sp_Get_Problem_Audit_By_Page")
            db.AddInParameter(dbCommand, "ReqProblemID", SqlDbType.Int, intRecordID)
            db.AddInParameter(dbCommand, "ReqMode", SqlDbType.Int, intReqMode)
            db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
            Else
                db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
            End If
            db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
            db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
            db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
            ds = db.ExecuteDataSet(dbCommand)
            intTotalRecords = db.GetParameterValue(dbCommand, "TotalRecords")
            dbCommand.Dispose()
            dbCommand = Nothing
            db = Nothing
            Return ds
        End Function

        ''' <summary>
        ''' Builds attachment SQL text instead of calling a stored procedure, runs a COUNT query and
        ''' then the page query, and returns the page. The selection depends on PageMode,
        ''' ActionCount, UpdateGUID and RecordID, and the paging syntax on
        ''' AppConfiguration.SQLVersion; strSysMsg is not written.
        ''' </summary>
        Function Get_Attachments_By_Page(intActionCount As Integer, intRecordID As Integer, intPageMode As Integer, strUpdateGUID As String, intOrderById As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As System.Data.DataSet
            Dim strSQL As Object
            Dim strPaging As Object
            Dim intPage As Integer = 0
            ' Rows to skip before the page: page 3 with a page size of 20 skips (3 - 1) * 20 = 40
            ' rows and returns rows 41 to 60. Page 0 is not mapped to 1 here, so it gives -20.
            intPage = (intPageNum - 1) * intPageSize
            Dim SQLVersion As Integer = AppConfiguration.SQLVersion
            Dim strCountQry As String = String.Empty
            ' PageMode 0 has three selections: a non-zero ActionCount lists that action's
            ' attachments; otherwise a GUID lists the attachments tagged with it; otherwise a
            ' non-zero RecordID lists the problem's attachments with ActionCount above 0. PageMode
            ' 1 lists the problem's attachments with ActionCount above 0.
            If intPageMode = 0 Then
                If intActionCount <> 0 Then
                    strCountQry = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ProblemAuditAttach WHERE ActionCount = " + intActionCount.ToString + " AND ProblemID = @ProblemID"
                    ' SQLVersion from 0 to 2011 selects a ROW_NUMBER common table expression whose
                    ' [ROWNUMBER] token is filled in later; other values, negatives included, use
                    ' OFFSET and FETCH, which SQL Server accepts only after an ORDER BY.
                    If SQLVersion > -1 And SQLVersion < 2012 Then
                        strSQL = "WITH AUDIT_CTE As (SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID As RecordID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ProblemAudit WHERE ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate, [ROWNUMBER] FROM tbl_ProblemAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE tbl_ProblemAuditAttach.ActionCount = " + intActionCount.ToString + " AND tbl_ProblemAuditAttach.ProblemID = @ProblemID)"
                    Else
                        ' The file type is found by comparing FileExtension with the last three or
                        ' last four characters of the file name, so both short and long extensions
                        ' can match; the outer join leaves IconFile NULL when none does.
                        strSQL = "SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID As RecordID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ProblemAudit WHERE ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate FROM tbl_ProblemAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE ActionCount = " + intActionCount.ToString + " AND ProblemID = @ProblemID"
                    End If
                Else
                    If strUpdateGUID <> "" And strUpdateGUID <> "''" Then
                        strCountQry = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ProblemAuditAttach WHERE UpdateGUID = @UpdateGUID AND ProblemID = @ProblemID"
                        If SQLVersion > -1 And SQLVersion < 2012 Then
                            strSQL = "WITH AUDIT_CTE As (SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID As RecordID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, tbl_ProblemAudit.ActionDate, [ROWNUMBER] FROM tbl_ProblemAuditAttach LEFT OUTER JOIN tbl_ProblemAudit ON tbl_ProblemAudit.ActionCount = tbl_ProblemAuditAttach.ActionCount LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE tbl_ProblemAuditAttach.UpdateGUID = @UpdateGUID AND tbl_ProblemAuditAttach.ProblemID = @ProblemID)"
                        Else
                            strSQL = "SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID As RecordID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ProblemAudit WHERE ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate FROM tbl_ProblemAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE UpdateGUID = @UpdateGUID AND ProblemID = @ProblemID"
                        End If
                    End If
                    ' Used only when no GUID was given; the quoted-pair test mirrors the cleanup
                    ' in GetAttachmentsByPage.
                    If (strUpdateGUID = "" Or strUpdateGUID = "''") And intRecordID <> 0 Then
                        strCountQry = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ProblemAuditAttach WHERE ProblemID = " + intRecordID.ToString + " AND ActionCount > 0"
                        If SQLVersion > -1 And SQLVersion < 2012 Then
                            strSQL = "WITH AUDIT_CTE As (SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID As RecordID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, tbl_ProblemAudit.ActionDate, [ROWNUMBER] FROM tbl_ProblemAuditAttach INNER JOIN tbl_ProblemAudit ON tbl_ProblemAudit.ActionCount = tbl_ProblemAuditAttach.ActionCount LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE tbl_ProblemAuditAttach.ProblemID = " + intRecordID.ToString + " And tbl_ProblemAuditAttach.ActionCount > 0)"
                        Else
                            strSQL = "SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID As RecordID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ProblemAudit WHERE ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate FROM tbl_ProblemAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE ProblemID = " + intRecordID.ToString + " And ActionCount > 0"
                        End If
                    End If
                End If
            End If
            If intPageMode = 1 Then
                strCountQry = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ProblemAuditAttach WHERE ProblemID = " & intRecordID.ToString & " And ActionCount > 0"
                If SQLVersion > -1 And SQLVersion < 2012 Then
                    strSQL = "WITH AUDIT_CTE As (SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, tbl_ProblemAudit.ActionDate, [ROWNUMBER] FROM tbl_ProblemAuditAttach INNER JOIN tbl_ProblemAudit ON tbl_ProblemAudit.ActionCount = tbl_ProblemAuditAttach.ActionCount LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE tbl_ProblemAuditAttach.ProblemID = " & intRecordID.ToString & " And tbl_ProblemAuditAttach.ActionCount > 0)"
                Else
                    strSQL = "SELECT tbl_ProblemAuditAttach.SiteID, tbl_ProblemAuditAttach.ProblemID, 4 AS RecordTypeID, tbl_ProblemAuditAttach.ActionCount, tbl_ProblemAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ProblemAuditAttach.FileName, tbl_ProblemAuditAttach.FileSize, tbl_ProblemAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ProblemAudit WHERE ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate FROM tbl_ProblemAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ProblemAuditAttach.Filename, 4)) WHERE ProblemID = " & intRecordID.ToString & " And ActionCount > 0"
                End If
            End If

            '----------------------------------------------------
            'Get Total Record Count;------------------------------------------
            Dim sdr As SqlDataReader
            If strSQL <> "" Then
                Dim strPageOBY As String = String.Empty
                ' With an ActionCount, rows follow SeqNum. Without one, OrderById 1 to 4 sorts by
                ' extension, action date, file name or size, a negative value adds DESC, and
                ' SeqNum breaks ties: -3 gives ORDER BY FileName DESC, SeqNum. Other values leave
                ' the ordering text empty.
                If intActionCount = 0 Then
                    Select Case Math.Abs(intOrderById)
                        Case 1
                            strPageOBY = strPageOBY & " ORDER BY FileExtension "
                            If intOrderById < 0 Then strPageOBY = strPageOBY & " DESC"
                            strPageOBY = strPageOBY & ", SeqNum "
                        Case 2
                            strPageOBY = " ORDER BY ActionDate "
                            If intOrderById < 0 Then strPageOBY = strPageOBY & " DESC"
                            strPageOBY = strPageOBY & ", SeqNum "
                        Case 3
                            strPageOBY = strPageOBY & " ORDER BY FileName "
                            If intOrderById < 0 Then strPageOBY = strPageOBY & " DESC"
                            strPageOBY = strPageOBY & ", SeqNum "
                        Case 4
                            strPageOBY = strPageOBY & " ORDER BY FileSize "
                            If intOrderById < 0 Then strPageOBY = strPageOBY & " DESC"
                            strPageOBY = strPageOBY & ", SeqNum "
                        Case Else
                    End Select
                Else
                    strPageOBY = strPageOBY + " ORDER BY SeqNum "
                End If

                If SQLVersion > -1 And SQLVersion < 2012 Then
                    ' In the CTE form the ordering goes inside ROW_NUMBER and the outer SELECT
                    ' keeps RowNum above intPage up to intPage plus the page size; page 3 of 20
                    ' gives RowNum 41 to 60.
                    strSQL = Replace(strSQL, "[ROWNUMBER]", " ROW_NUMBER() OVER (" + strPageOBY + ") As RowNum ", Compare:=CompareMethod.Text)
                    strSQL = strSQL & " SELECT * FROM AUDIT_CTE WHERE RowNum > " & intPage.ToString & " And RowNum <= " & (intPage + intPageSize)
                Else
                    ' In the OFFSET form the ordering is appended and the window becomes OFFSET
                    ' intPage ROWS FETCH NEXT page size ROWS ONLY, for example OFFSET 40 ROWS
                    ' FETCH NEXT 20 ROWS ONLY.
                    strSQL = strSQL & strPageOBY
                    strSQL = strSQL & " OFFSET " & intPage.ToString & " ROWS FETCH NEXT " & intPageSize.ToString & " ROWS ONLY "
                End If

            End If

            Dim db As SqlDatabase = New SqlDatabase(strConnect)

            ' UpdateGUID and ProblemID are bound on both the count and the data command whether or
            ' not the SQL text names them, so one binding serves every selection.
            Dim countCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strCountQry)
            db.AddInParameter(countCommand, "UpdateGUID", SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))
            db.AddInParameter(countCommand, "ProblemID", SqlDbType.Int, intRecordID)
            sdr = db.ExecuteReader(countCommand)
            If sdr.Read Then
                If Not IsDBNull(sdr("TotalRecs")) Then
                    ' A NULL count leaves intTotalRecords at the caller's value, which
                    ' GetAttachmentsByPage sets to 0.
                    intTotalRecords = sdr("TotalRecs")
                End If
            End If
            sdr.Close()
            sdr = Nothing
            '----------------------------------------------------------------------
            Dim ds As New DataSet
            Dim dataCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(CStr(strSQL))
            db.AddInParameter(dataCommand, "UpdateGUID", SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))
            db.AddInParameter(dataCommand, "ProblemID", SqlDbType.Int, intRecordID)
            ' The DataSet comes straight from ExecuteDataSet; GetAttachmentsByPage reads its first
            ' table.
            Return db.ExecuteDataSet(dataCommand)
        End Function

        ''' <summary>
        ''' Closes a problem together with matching siblings by setting status 6. It reads the
        ''' problem, refuses when it is locked or has a parent, and otherwise finds problems with
        ''' the same status, the same entry day, a subject containing this subject and the same
        ''' originator name and email. Masters without dependants are closed and logged, problems in
        ''' parent-child links are listed for individual handling, and the HTML summary returns
        ''' through strSysMsg.
        ''' </summary>
        Sub MarkBulkDead(ByVal intProblemID As Integer, ByVal intHDUserID As Integer, ByVal strUserTimezone As String, ByVal strUserCulture As String, ByRef strSysMsg As String, strGeoLocation As String)
            Dim intPProblemID As Integer = 0
            Dim intStatusID As Integer = 0
            Dim strStatusTitle As String = String.Empty
            Dim strSubject As String = String.Empty
            Dim strDateEntered As String = String.Empty
            Dim intSiteID As Integer = 0
            Dim strOriginator As String = String.Empty
            Dim strOriginatorEmail As String = String.Empty
            Dim intRecLocked As Integer = 0
            Dim strRecLockedBy As String = String.Empty

            ' The formatter uses the caller's region, zone and culture; it produces the entry date
            ' used for matching and the dates shown in the summary.
            Dim objtzFormat As New AlreRen.belroLor.Library.TimezoneFormatTools
            objtzFormat.Region = oGlobalSettings.Region
            objtzFormat.Timezone = strUserTimezone
            objtzFormat.Culture = strUserCulture
            objtzFormat.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

            ' A problem id of 0 does nothing and leaves strSysMsg unchanged.
            If intProblemID <> 0 Then
                ' WITH (NOLOCK) reads without waiting for locks held by other transactions. The
                ' originator name and email come from FirstName, LastName and Email on the problem
                ' row, and RecordLockedBy is the name of the user whose id is in ProblemLocked.
                Dim strDataQuery As String = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.ProblemStatusID, ProblemStatusTitle, tbl_Problems.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail, (SELECT CONVERT(nvarchar(MAX), tbl_Users.FirstName + ' ' + tbl_Users.LastName) FROM tbl_Users WHERE tbl_Users.UserID = tbl_Problems.ProblemLocked) As RecordLockedBy, ProblemLocked As RecordLocked FROM tbl_Problems with (NOLOCK) INNER JOIN tbl_ProblemStatus ON tbl_ProblemStatus.ProblemStatusID = tbl_Problems.ProblemStatusID  WHERE tbl_Problems.ProblemID = " + intProblemID.ToString
                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                Dim sdr As SqlDataReader
                sdr = db.ExecuteReader(CommandType.Text, strDataQuery)
                If sdr.Read Then
                    If Not IsDBNull(sdr("ProblemPID")) Then intPProblemID = CInt(sdr("ProblemPID"))
                    If Not IsDBNull(sdr("ProblemStatusID")) Then intStatusID = CInt(sdr("ProblemStatusID"))
                    If Not IsDBNull(sdr("ProblemStatusTitle")) Then strStatusTitle = sdr("ProblemStatusTitle")
                    If Not IsDBNull(sdr("Subject")) Then strSubject = sdr("Subject")
                    If Not IsDBNull(sdr("DateEntered")) Then strDateEntered = objtzFormat.DisplayShortFormat(CDate(sdr("DateEntered")), True)
                    If Not IsDBNull(sdr("PRequestorName")) Then strOriginator = sdr("PRequestorName")
                    If Not IsDBNull(sdr("PRequestorEmail")) Then strOriginatorEmail = sdr("PRequestorEmail")
                    If Not IsDBNull(sdr("RecordLockedBy")) Then strRecLockedBy = sdr("RecordLockedBy")
                    If Not IsDBNull(sdr("RecordLocked")) Then intRecLocked = CInt(sdr("RecordLocked"))
                End If
                sdr.Close()
                sdr = Nothing

                ' A locked problem is refused with a message saying whether the caller or another
                ' named user holds the lock; nothing is updated.
                If intRecLocked <> 0 Then
                    If intRecLocked = intHDUserID Then
                        strSysMsg = "<span class=" & Chr(34) & "style1" & Chr(34) & ">Action cannot be performed. Record is currently locked by you.</span>"
                    Else
                        strSysMsg = "<span class=" & Chr(34) & "style1" & Chr(34) & ">Action cannot be performed. Record is currently locked by '" + strRecLockedBy + "'.</span>"
                    End If
                Else
                    ' Only a problem whose ProblemPID is 0 starts the bulk close; one with a
                    ' parent gets the dependency message at the end instead.
                    If intPProblemID = 0 Then
                        Dim oProblmeActionDetails As New AlreRen.belroLor.Library.ProblemActionDetails
                        oProblmeActionDetails.ConnectionString = strConnect
                        Dim strUpdateMaster As String = String.Empty
                        Dim strProcessedMaster As String = String.Empty
                        Dim intSysReplication As Integer = 0
                        ' SysReplication receives 2 raised to intSiteID; with intSiteID still at
                        ' its initial 0 that is 1.
                        intSysReplication = 2 ^ intSiteID

                        ' The entry date is reformatted and its dashes are replaced by slashes
                        ' below, so it can equal CONVERT style 111 output, which is yyyy/mm/dd
                        ' text.
                        Dim strClosedDate As String = objtzFormat.CorrectFormat(strDateEntered, True)

                        ' Status must equal the original's status and the subject is wrapped in
                        ' percent signs for a contains match, while the originator name and email
                        ' get no added wildcards, so they match as whole values unless they
                        ' contain wildcard characters. The requested problem normally matches its
                        ' own criteria and is handled in the loop like any other row.
                        strDataQuery = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.Subject, tbl_Problems.DateEntered FROM tbl_Problems with (NOLOCK)  WHERE tbl_Problems.ProblemStatusID = " + intStatusID.ToString + " And CONVERT(nvarchar(10), tbl_Problems.DateEntered, 111) = @ClosedDate  AND tbl_Problems.Subject LIKE '%' + @Subject + '%' AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @Originator AND Email LIKE @OriginatorEmail ORDER BY ProblemPID DESC"
                        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strDataQuery)
                        db.AddInParameter(dbCommand, "ClosedDate", SqlDbType.NVarChar, If(Replace(strClosedDate, "-", "/", Compare:=CompareMethod.Text), String.Empty))
                        db.AddInParameter(dbCommand, "Subject", SqlDbType.NVarChar, If(strSubject, String.Empty))
                        db.AddInParameter(dbCommand, "Originator", SqlDbType.NVarChar, If(strOriginator, String.Empty))
                        db.AddInParameter(dbCommand, "OriginatorEmail", SqlDbType.NVarChar, If(strOriginatorEmail, String.Empty))
                        sdr = db.ExecuteReader(dbCommand)
                        ' ORDER BY ProblemPID DESC puts children, with a non-zero parent id,
                        ' before masters, whose parent id is 0 or NULL, since SQL Server sorts
                        ' NULL lowest. A child records its own id and its parent's id before the
                        ' parent row is reached, so that parent is skipped. Example: child 15 with
                        ' parent 12, then master 12: row 15 adds 15; and 12;, and row 12 is then
                        ' found in the list and left open.
                        Do While sdr.Read
                            intProblemID = CInt(sdr("ProblemID"))
                            If Not IsDBNull(sdr("ProblemPID")) Then
                                intPProblemID = CInt(sdr("ProblemPID"))
                            Else
                                intPProblemID = 0
                            End If
                            strSubject = sdr("Subject")
                            ' strDateEntered is reused as the display date in the summary, now in
                            ' full format.
                            strDateEntered = objtzFormat.DisplayFormat(CDate(sdr("DateEntered")), True)

                            If intPProblemID = 0 And InStr(strProcessedMaster, intProblemID.ToString, CompareMethod.Text) = 0 Then
                                ' PerformedOn is written as text from the web server's clock in
                                ' yyyy/MM/dd HH:mm:ss form, whereas the list path in MarkRecordAs
                                ' stamps LastUpdated with the database clock.
                                strUpdateMaster = "UPDATE tbl_Problems Set SysReplication = " & intSysReplication.ToString & ", ProblemStatusID = 6, PerformedOn = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "' WHERE ProblemID = " + intProblemID.ToString
                                db.ExecuteNonQuery(CommandType.Text, strUpdateMaster)

                                Dim strNotes As String = String.Empty
                                strNotes = oGlobalSettings.SysLabels("SysLabel33") & " Status changed from " & strStatusTitle & " to " & oGlobalSettings.SysProblemStatus(6) & " via bulk " & oGlobalSettings.SysProblemStatus(6) & "."
                                ' Each closed master gets audit action 130 with a note naming the
                                ' old and new status and the word bulk, and its id, status,
                                ' HTML-encoded subject and entry date are appended to the summary.
                                oProblmeActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, 130, intHDUserID, strNotes, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)
                                strSysMsg = strSysMsg & oGlobalSettings.SysLabels("SysLabel34") & ": " & intProblemID.ToString & "<br />" & "Status: " & strStatusTitle & "<br />" & "Subject: " & HttpUtility.HtmlEncode(strSubject) & "<br />" & "Logged Date: " & strDateEntered & "<br />" + "<br />"
                            Else
                                ' Children, and masters already present in strProcessedMaster,
                                ' only add ids to that semicolon-separated text; an id already
                                ' found in it is not added again.
                                If InStr(strProcessedMaster, intProblemID.ToString, CompareMethod.Text) = 0 And intProblemID > 0 Then strProcessedMaster = strProcessedMaster & intProblemID.ToString & ";"
                                If InStr(strProcessedMaster, intPProblemID.ToString, CompareMethod.Text) = 0 And intPProblemID > 0 Then strProcessedMaster = strProcessedMaster & intPProblemID.ToString & ";"
                            End If
                        Loop

                        ' When something was closed or listed, a bold heading goes in front of the
                        ' summary, and the listed ids follow with semicolons turned into line
                        ' breaks under a note that they have dependency records.
                        If strSysMsg <> "" Or strProcessedMaster <> "" Then
                            strSysMsg = "<b>The " + oGlobalSettings.SysLabels("SysLabel33").ToLower + " below have successfully been updated as " + oGlobalSettings.SysCallStatus(6) + "</b>" + "<br />" + "<br />" + strSysMsg
                            If strProcessedMaster <> "" Then strSysMsg = strSysMsg & "<br />" & "<br />" & "The " + oGlobalSettings.SysLabels("SysLabel34").ToLower + " below cannot be updated, as they have dependency records. You must update them individually." + "<br />" + Replace(strProcessedMaster, ";", "<br />", Compare:=CompareMethod.Text) + "<br />"
                        End If
                    Else
                        ' Reached when the requested problem has a parent; nothing is updated.
                        strSysMsg = oGlobalSettings.SysLabels("SysLabel34") + " " & intProblemID.ToString & " has dependency records. Can only be updated individually."
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
