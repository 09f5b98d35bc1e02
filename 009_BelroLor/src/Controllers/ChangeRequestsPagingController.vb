' Serves the Web API actions behind a paged change-request grid, its per-record audit log and its
' attachment lists, plus flag, read-mark and bulk status updates. Actions resolve the caller from
' a security token through SecurityCheck, most keep the user id, timezone and culture in instance
' fields, and they test access to the requested queue, user or record before reading or writing.
' Paging actions call a Get_*_By_Page helper that returns a DataSet and reports the total through
' a ByRef argument. Each row then becomes a CustomColumns list whose cell order must match the
' grid. Caught exceptions come back as HTML text inside an OK result.
#Region "Imports"
Imports System.Configuration
Imports System.Net.Http
Imports System.Web.Http
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.Http.Description
Imports System.Web
Imports System.Xml
Imports AlreRen.belroLor.Library
#End Region

Namespace Controllers
    Public Class ChangeRequestsPagingController
        Inherits System.Web.Http.ApiController

#Region "Variable Declarations"
        ''' <summary>
        ''' Connection string for every database call here, read from the application configuration
        ''' when the controller is created. SecurityCheck, VisualAlerts and the library helpers are
        ''' handed the same string, so all work runs against one database.
        ''' </summary>
        Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
        ''' <summary>
        ''' Shared settings read throughout. EnableCustomViews picks the column configuration source
        ''' and the stored procedure, PageSize sets every page length, and Region, DatabaseTimezone,
        ''' SiteID, SysLabels and SysChangeRequestStatus feed date formatting, audit writes and
        ''' header text.
        ''' </summary>
        Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
        ''' <summary>
        ''' Caller's user id, -1 until a token is checked. Actions overwrite it from
        ''' SecurityCheck.UserID, and later steps compare it with lock owners and requested owners,
        ''' so it must be set before row formatting tests for "Locked By Me".
        ''' </summary>
        Dim intUserID As Integer = -1
        ''' <summary>
        ''' Timezone and culture are filled from the token's user details by the paging and marking
        ''' actions and passed to TimezoneFormatTools and MarkBulkDead, so dates show in the
        ''' caller's zone. They stay empty when no token has been checked.
        ''' </summary>
        Dim strUserTimezone As String = String.Empty
        Dim strUserCulture As String = String.Empty
#End Region

#Region "GET"
        ''' <summary>
        ''' Returns the visible grid columns as "header,sortid" strings. With custom views on, the
        ''' caller's own column set from tbl_Users.Customisation is tried first, falling back to the
        ''' shared custom file. With custom views off, the default file is used and no token is
        ''' looked at. An empty or invalid token is not refused; it only skips the per-user lookup.
        ''' </summary>
        <System.Web.Http.ActionName("GetGridColumns"), System.Web.Http.HttpGet()> _
        Public Function GetGridColumns(ByVal SecurityToken As String) As IHttpActionResult

            Dim arrColumns As New List(Of String)

            Dim strSQL As String = String.Empty
            Dim strCustomisation As String = String.Empty
            Dim objColumnConfig As New XmlDocument
            Dim nodeList As XmlNodeList = Nothing

            If oGlobalSettings.EnableCustomViews = True Then

                If SecurityToken <> "" Then
                    Dim SecCheck As New SecurityCheck
                    SecCheck.ConnectionString = strConnect
                    If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                        intUserID = SecCheck.UserID
                        ' Only the first row's Customisation value is read. A NULL leaves the
                        ' string empty, so the file fallback below applies.
                        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " + intUserID.ToString
                        Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                        Dim dr As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
                        If dr.Read Then
                            If Not IsDBNull(dr("Customisation")) Then
                                strCustomisation = dr("Customisation")
                            End If
                        End If
                        dr.Close()
                        dr = Nothing
                    End If
                    SecCheck = Nothing
                End If

                If strCustomisation <> "" Then
                    ' Customisation must be well-formed XML. LoadXml throws on anything else, and
                    ' with no Try around this action the whole request then fails.
                    objColumnConfig.LoadXml(strCustomisation)
                    If objColumnConfig.GetElementsByTagName("MyChangeRequestColumns").Count > 0 Then
                        ' Column elements sit three levels down: take the first
                        ' MyChangeRequestColumns element, its first child, that child's first
                        ' child, and then all children of that node. A shallower structure makes a
                        ' ChildNodes(0) lookup return Nothing, and the next member access throws.
                        nodeList = objColumnConfig.GetElementsByTagName("MyChangeRequestColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                    End If
                End If

                ' Reached when custom views are on but there is no valid token, no Customisation
                ' or no MyChangeRequestColumns element. Every Column element anywhere in the
                ' shared file is then taken, in document order.
                If IsNothing(nodeList) = True Then
                    objColumnConfig.Load(System.Web.Hosting.HostingEnvironment.MapPath("~/custom_changerequests.xml"))
                    nodeList = objColumnConfig.GetElementsByTagName("Column")
                End If

            Else
                ' With custom views off, only the default file decides the columns.
                ' GetRecordsByPage loads the same file under the same condition, which keeps
                ' header order and cell order in step.
                objColumnConfig.Load(System.Web.Hosting.HostingEnvironment.MapPath("~/default_changerequests.xml"))
                nodeList = objColumnConfig.GetElementsByTagName("Column")
            End If

            Dim strColumnHeader As String = String.Empty
            Dim blnIsSystemFieldHeader As Boolean = False
            Dim strSystemFieldHeaderPrefix As String = String.Empty
            Dim intSortID As Integer = -1

            ' Each node must carry visible, usesystemlabel, prefix and sortid attributes. A
            ' missing one makes Attributes return Nothing, and reading InnerText throws. Hidden
            ' columns are skipped, so the list holds only visible columns, in configuration order.
            For Each node As XmlNode In nodeList
                ' The working values are reset on every pass, so nothing from the previous node
                ' carries into the next one.
                strSystemFieldHeaderPrefix = ""
                strColumnHeader = ""
                blnIsSystemFieldHeader = False
                intSortID = -1
                If CBool(node.Attributes("visible").InnerText) = True Then
                    strColumnHeader = node.InnerText
                    blnIsSystemFieldHeader = CBool(node.Attributes("usesystemlabel").InnerText)
                    strSystemFieldHeaderPrefix = node.Attributes("prefix").InnerText
                    ' A non-numeric sortid, including an empty attribute, falls back to 1. Such a
                    ' column follows the sort-id-1 header rule below and reports ",1".
                    intSortID = CInt(If(IsNumeric(node.Attributes("sortid").InnerText) = True, CInt(node.Attributes("sortid").InnerText), "1"))
                    ' Sort ids 2, 4, 5, 9, 10, 16, 17 and 18 always use prefix plus node text. The
                    ' other ids from 1 to 34 swap in a SysLabels entry when usesystemlabel is
                    ' true. An id outside 1–34 keeps the bare node text with no prefix. Example:
                    ' sortid 3, usesystemlabel true and prefix "My " give "My " followed by
                    ' SysLabels("SysLabel11").
                    Select Case intSortID
                        Case 1
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel42")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 2
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 3
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel11")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 4
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 5
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 6
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel3")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 7
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel20")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 8
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel9")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 9
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 10
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 11
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel8")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 12
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel12")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 13
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel13")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 14
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel14")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 15
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel43")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 16
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 17
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 18
                            strColumnHeader = strSystemFieldHeaderPrefix + strColumnHeader
                        Case 19
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel46")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 20
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel47")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 21
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel48")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 22
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel49")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 23
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel50")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 24
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel51")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 25
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel15")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 26
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel16")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 27
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel17")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 28
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel18")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 29
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel19")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 30
                            ' Sort ids 30 to 34 read the same label keys as 25 to 29. With system
                            ' labels on, both ranges therefore show the same header text, and only
                            ' the sort id tells them apart.
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel15")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 31
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel16")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 32
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel17")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 33
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel18")), strSystemFieldHeaderPrefix + strColumnHeader)
                        Case 34
                            strColumnHeader = If(blnIsSystemFieldHeader = True, strSystemFieldHeaderPrefix + CStr(oGlobalSettings.SysLabels("SysLabel19")), strSystemFieldHeaderPrefix + strColumnHeader)
                    End Select
                    ' The sort id is appended after a comma: node text "Subject", an empty prefix
                    ' and sortid 2 yield "Subject,2". If the header itself contains a comma, the
                    ' last comma, not the first, is the separator.
                    strColumnHeader = strColumnHeader + "," + intSortID.ToString
                    arrColumns.Add(strColumnHeader)
                End If
            Next

            If arrColumns Is Nothing Then
                Return NotFound()
            End If

            ' Ok wraps the list in an HTTP 200 response. When no column is visible, the list is
            ' simply empty.
            Return Ok(arrColumns)

        End Function
        ''' <summary>
        ''' Returns one page of change requests for a queue, group or user. Each row's cells are
        ''' built from fixed columns plus the configured visible columns. Form fields carry the
        ''' filters, and the token decides who is asking. A refused request still returns 200, with
        ''' only a permission message in the header. Page 0 or 1 also carries the status filter
        ''' list.
        ''' </summary>
        <System.Web.Http.ActionName("GetRecordsByPage"), System.Web.Http.HttpPost()> _
        Public Function GetRecordsByPage(ByVal SecurityToken As String) As IHttpActionResult
            Dim objRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
            ' Form values reach Integer variables by implicit conversion. An absent field becomes
            ' 0, while non-numeric text throws before the token is checked, outside any Try.
            Dim intPageNum As Integer = objRequest.Form("PageNum")
            Dim intOrderByID As Integer = objRequest.Form("OrderByID")
            Dim intCustomMode As Integer = objRequest.Form("CustomMode")
            ' Single quotes are doubled here, so "ab'c" becomes "ab''c". That doubled text is what
            ' Get_ChangeRequests_By_Page sends as the ReqContactEmail parameter, and StatusIDs is
            ' treated the same way below.
            Dim strReqContactEmail As String = Replace(objRequest.Form("ReqEmail"), "'", "''")
            Dim intQueueID As Integer = CInt(objRequest.Form("QueueID"))
            Dim intGroupID As Integer = CInt(objRequest.Form("GroupID"))
            Dim intReqUserID As Integer = CInt(objRequest.Form("UserID"))
            Dim intKey1ID As Integer = CInt(objRequest.Form("Key1ID"))
            Dim intKey2ID As Integer = CInt(objRequest.Form("Key2ID"))
            Dim intKey3ID As Integer = CInt(objRequest.Form("Key3ID"))
            Dim strStatusIDs As String = Replace(objRequest.Form("StatusIDs"), "'", "''")

            Dim blnOK As Boolean = False
            Dim strCustomisation As String = String.Empty
            Dim strSQL As String = String.Empty
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim dr As SqlDataReader
            Dim oVDR As versaPagingData

            If SecurityToken <> "" Then
                Dim SecCheck As New SecurityCheck
                SecCheck.ConnectionString = strConnect
                If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = SecCheck.UserID
                    strUserTimezone = SecCheck.UserDetails.UserTimezone
                    strUserCulture = SecCheck.UserDetails.UserRegion
                    ' A token that resolves to a user id of 0 or less leaves blnOK False, so that
                    ' caller is refused whatever filters were posted.
                    If intUserID > 0 Then
                        blnOK = True
                        ' check user has access to the record;
                        ' 1. is the record own by a queue that the user is in ? queue id > 0 & not group or user id
                        ' 2. is the userid associated with the record the same as the user checking the record ?
                        If intQueueID > 0 Then
                            ' When a queue id is given, only membership of that queue decides
                            ' access. The posted UserID is left as sent and goes to the stored
                            ' procedure unchanged.
                            If SecCheck.IsQueueMember(intQueueID) = False Then
                                blnOK = False
                            End If
                        Else
                            ' Without a queue, a negative UserID is replaced by the caller's own
                            ' id, so -1 lists the caller's records. Any other value must equal the
                            ' caller: caller 42 asking for 42 passes, while asking for 7 or for 0
                            ' is refused.
                            If intReqUserID < 0 Then
                                intReqUserID = intUserID
                            Else
                                ' is this user related to the ticket he is trying to access
                                If intUserID <> intReqUserID Then
                                    blnOK = False
                                End If
                            End If
                        End If
                    End If
                End If
                SecCheck = Nothing
            End If

            ' The result object is created before the access decision, so the refused branch can
            ' still put its message in versaPagingHeader and return the same shape.
            oVDR = New versaPagingData

            If blnOK = True Then

                Try
                    Dim blnUseSystemAlerts As Boolean = True
                    ' Set SysVisualAlerts
                    Dim SysVisualAlerts As New VisualAlerts
                    ' Rows 1–10 hold the alert levels: column 1 is the threshold as text and
                    ' column 2 the colour. Index 0 in both dimensions is never filled. Entries
                    ' left Nothing fail the IsNumeric test in the colour loop and are ignored.
                    Dim arrCustomAlerts(10, 2) As String

                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim objDataSet As New DataSet
                    Dim strSysMsg As String = String.Empty

                    ' intTotalRecords comes back through ByRef with the full count for the filter,
                    ' not the rows on this page. strSysMsg returns the same way and is copied into
                    ' the header.
                    objDataSet = Get_ChangeRequests_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intReqUserID, intKey1ID, intKey2ID, intKey3ID, strStatusIDs, intOrderByID, intPageNum, intPageSize, intTotalRecords, strSysMsg)

                    ' setup the paging information object
                    oVDR.versaPagingHeader.TotalRecords = intTotalRecords
                    ' Real division before Ceiling keeps a partial last page. 45 records at page
                    ' size 20 give 2.25, so 3 pages; 0 records give 0 pages.
                    oVDR.versaPagingHeader.TotalPages = System.Math.Ceiling(intTotalRecords / intPageSize)
                    oVDR.versaPagingHeader.PageSize = intPageSize
                    oVDR.versaPagingHeader.PageNumber = intPageNum
                    ' Sent as the text "True" or "False", so the client can tell which column
                    ' configuration the rows follow.
                    oVDR.versaPagingHeader.CustomView = oGlobalSettings.EnableCustomViews.ToString
                    oVDR.versaPagingHeader.SystemMessage = strSysMsg


                    ' setup the custom fields for each row
                    Dim objTZConverter As New AlreRen.belroLor.Library.TimezoneFormatTools
                    ' The converter gets the caller's culture and timezone plus the site region
                    ' and database timezone. It formats every date cell, so stored times appear in
                    ' the caller's zone.
                    objTZConverter.Culture = strUserCulture
                    objTZConverter.Region = oGlobalSettings.Region
                    objTZConverter.Timezone = strUserTimezone
                    objTZConverter.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    ' With a queue filter, every row belongs to that queue, so its alert levels
                    ' are loaded once here and blnUseSystemAlerts is turned off. Rows then reuse
                    ' these values, and the per-row reload and clearing below are skipped. If
                    ' GetVisualAlerts returns False, the array stays empty and rows fall back to
                    ' white.
                    If intQueueID > 0 Then
                        blnUseSystemAlerts = False

                        SysVisualAlerts.QueueID = intQueueID
                        SysVisualAlerts.ConnectionString = strConnect

                        If SysVisualAlerts.GetVisualAlerts = True Then
                            arrCustomAlerts(1, 1) = SysVisualAlerts.Alert1.ToString
                            arrCustomAlerts(1, 2) = SysVisualAlerts.Alert1Colour

                            arrCustomAlerts(2, 1) = SysVisualAlerts.Alert2.ToString
                            arrCustomAlerts(2, 2) = SysVisualAlerts.Alert2Colour

                            arrCustomAlerts(3, 1) = SysVisualAlerts.Alert3.ToString
                            arrCustomAlerts(3, 2) = SysVisualAlerts.Alert3Colour

                            arrCustomAlerts(4, 1) = SysVisualAlerts.Alert4.ToString
                            arrCustomAlerts(4, 2) = SysVisualAlerts.Alert4Colour

                            arrCustomAlerts(5, 1) = SysVisualAlerts.Alert5.ToString
                            arrCustomAlerts(5, 2) = SysVisualAlerts.Alert5Colour

                            arrCustomAlerts(6, 1) = SysVisualAlerts.Alert6.ToString
                            arrCustomAlerts(6, 2) = SysVisualAlerts.Alert6Colour

                            arrCustomAlerts(7, 1) = SysVisualAlerts.Alert7.ToString
                            arrCustomAlerts(7, 2) = SysVisualAlerts.Alert7Colour

                            arrCustomAlerts(8, 1) = SysVisualAlerts.Alert8.ToString
                            arrCustomAlerts(8, 2) = SysVisualAlerts.Alert8Colour

                            arrCustomAlerts(9, 1) = SysVisualAlerts.Alert9.ToString
                            arrCustomAlerts(9, 2) = SysVisualAlerts.Alert9Colour

                            arrCustomAlerts(10, 1) = SysVisualAlerts.Alert10.ToString
                            arrCustomAlerts(10, 2) = SysVisualAlerts.Alert10Colour
                        End If
                    End If

                    ' The column configuration and row loop run only when the first table has
                    ' rows. An empty page returns just the header and, on page 0 or 1, the
                    ' filters.
                    If objDataSet.Tables(0).Rows.Count > 0 Then

                        Dim intQueue As Integer = 0
                        Dim intStatus As Integer = 0
                        Dim strStatus As String = String.Empty
                        Dim dtDueDate As DateTime = Nothing
                        Dim dtEntered As DateTime = Nothing

                        ' Set SysVisualAlerts Settings
                        Dim intAlertIndex As Object
                        Dim intAlertThreshold As Object
                        Dim intDueMinutes As Object
                        Dim intElapsedMinutes As Object
                        Dim intElapsedPercent As Object
                        Dim intIndex As Object
                        Dim intAlertSetting As Object
                        Dim objColumnConfig As New XmlDocument
                        Dim nodeListConfig As XmlNodeList = Nothing

                        ' The column source is chosen again with the same rules as GetGridColumns,
                        ' so cells come out in the same order as the headers. Changing one side
                        ' without the other misaligns the grid.
                        If oGlobalSettings.EnableCustomViews = False Then
                            objColumnConfig.Load(System.Web.Hosting.HostingEnvironment.MapPath("~/default_changerequests.xml"))
                            nodeListConfig = objColumnConfig.GetElementsByTagName("Column")
                        Else
                            ' Unlike in GetGridColumns, this lookup runs whenever custom views are
                            ' on, using the caller already confirmed by the token.
                            strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " + intUserID.ToString
                            dr = objDB.ExecuteReader(CommandType.Text, strSQL)
                            If dr.Read Then
                                If Not IsDBNull(dr("Customisation")) Then
                                    strCustomisation = dr("Customisation")
                                End If
                            End If
                            dr.Close()
                            dr = Nothing
                            If strCustomisation <> "" Then
                                objColumnConfig.LoadXml(strCustomisation)
                                If objColumnConfig.GetElementsByTagName("MyChangeRequestColumns").Count > 0 Then
                                    nodeListConfig = objColumnConfig.GetElementsByTagName("MyChangeRequestColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                                End If
                            End If
                            If IsNothing(nodeListConfig) = True Then
                                objColumnConfig.Load(System.Web.Hosting.HostingEnvironment.MapPath("~/custom_changerequests.xml"))
                                nodeListConfig = objColumnConfig.GetElementsByTagName("Column")
                            End If
                        End If

                        Dim objCustCol As versaPagingData.CustomColumns
                        Dim objCustomFields As XmlNode
                        Dim arrFields() As String = Nothing
                        Dim strFieldName As String = String.Empty
                        Dim strCustomField As String = String.Empty

                        ' Each row becomes one CustomColumns entry. Its cells are, in order:
                        ' hidden ChangeRequestID, alert colour, lock name, five count cells, then
                        ' one cell per visible configured column. ColumnWidths grows in step, so
                        ' both lists stay the same length.
                        For Each dr1 As DataRow In objDataSet.Tables(0).Rows
                            objCustCol = New versaPagingData.CustomColumns

                            ' A NULL queue or status becomes 0, a NULL title an empty string and
                            ' NULL dates Nothing, so the later checks compare plain values. A
                            ' status of 0 is not among the excluded statuses, so such rows still
                            ' get alert colouring.
                            If IsDBNull(dr1("QueueID")) = False Then
                                intQueue = CInt(dr1("QueueID"))
                            Else
                                intQueue = 0
                            End If
                            If IsDBNull(dr1("ChangeRequestStatusID")) = False Then
                                intStatus = CInt(dr1("ChangeRequestStatusID"))
                            Else
                                intStatus = 0
                            End If
                            If IsDBNull(dr1("ChangeRequestStatusTitle")) = False Then
                                strStatus = CStr(dr1("ChangeRequestStatusTitle"))
                            Else
                                strStatus = ""
                            End If
                            If IsDBNull(dr1("DateEntered")) = False Then
                                dtEntered = CDate(dr1("DateEntered"))
                            Else
                                dtEntered = Nothing
                            End If

                            If IsDBNull(dr1("DueDate")) = False Then
                                dtDueDate = CDate(dr1("DueDate"))
                            Else
                                dtDueDate = Nothing
                            End If

                            'Add ChangeRequestID Column not visible - always add the first column
                            objCustCol.DisplayValues.Add(CInt(dr1("ChangeRequestID")))
                            objCustCol.ColumnWidths.Add("0")
                            ' Display Due Date 
                            Dim gridDueDate As String = String.Empty
                            ' The due-date text is built even when no DueDate column is
                            ' configured. The alert colour also needs a non-null DueDate; without
                            ' one the row is white.
                            If IsDBNull(dr1("DueDate")) = False Then
                                ' Only the first space is swapped (start 1, count 1), so a
                                ' formatted "DATE TIME" becomes "DATE<br />TIME" and the cell
                                ' shows the date over the time.
                                gridDueDate = Replace(objTZConverter.DisplayFormat(dtDueDate, True), " ", "<br />", 1, 1)
                                ' setup background color
                                intAlertIndex = 0
                                ' Rows with status 3, 6 or 8 always get white instead of an alert
                                ' colour.
                                If intStatus <> 3 And intStatus <> 6 And intStatus <> 8 Then
                                    ' Without a queue filter, each row's queue can differ, so that
                                    ' queue's alert levels are fetched for every row. A NULL queue
                                    ' asks for queue 0.
                                    If blnUseSystemAlerts = True Then
                                        SysVisualAlerts.QueueID = intQueue
                                        SysVisualAlerts.ConnectionString = strConnect

                                        If SysVisualAlerts.GetVisualAlerts = True Then
                                            arrCustomAlerts(1, 1) = SysVisualAlerts.Alert1.ToString
                                            arrCustomAlerts(1, 2) = SysVisualAlerts.Alert1Colour

                                            arrCustomAlerts(2, 1) = SysVisualAlerts.Alert2.ToString
                                            arrCustomAlerts(2, 2) = SysVisualAlerts.Alert2Colour

                                            arrCustomAlerts(3, 1) = SysVisualAlerts.Alert3.ToString
                                            arrCustomAlerts(3, 2) = SysVisualAlerts.Alert3Colour

                                            arrCustomAlerts(4, 1) = SysVisualAlerts.Alert4.ToString
                                            arrCustomAlerts(4, 2) = SysVisualAlerts.Alert4Colour

                                            arrCustomAlerts(5, 1) = SysVisualAlerts.Alert5.ToString
                                            arrCustomAlerts(5, 2) = SysVisualAlerts.Alert5Colour

                                            arrCustomAlerts(6, 1) = SysVisualAlerts.Alert6.ToString
                                            arrCustomAlerts(6, 2) = SysVisualAlerts.Alert6Colour

                                            arrCustomAlerts(7, 1) = SysVisualAlerts.Alert7.ToString
                                            arrCustomAlerts(7, 2) = SysVisualAlerts.Alert7Colour

                                            arrCustomAlerts(8, 1) = SysVisualAlerts.Alert8.ToString
                                            arrCustomAlerts(8, 2) = SysVisualAlerts.Alert8Colour

                                            arrCustomAlerts(9, 1) = SysVisualAlerts.Alert9.ToString
                                            arrCustomAlerts(9, 2) = SysVisualAlerts.Alert9Colour

                                            arrCustomAlerts(10, 1) = SysVisualAlerts.Alert10.ToString
                                            arrCustomAlerts(10, 2) = SysVisualAlerts.Alert10Colour
                                        End If
                                    End If

                                    ' Counting down from 10 to 1 means the last match written is
                                    ' the lowest-numbered level. Example: 20 minutes left, level 1
                                    ' threshold 120 and level 2 threshold 30. Index 2 matches,
                                    ' then index 1 also matches, so the level 1 colour is used.
                                    ' Levels without a numeric threshold or a colour are skipped.
                                    For intIndex = 10 To 1 Step -1
                                        If IsNumeric(arrCustomAlerts(intIndex, 1)) = True And arrCustomAlerts(intIndex, 2) <> "" Then
                                            intAlertThreshold = CInt(arrCustomAlerts(intIndex, 1))
                                            ' Case 0 compares the minutes from now until the due
                                            ' date with the threshold. A past due date gives a
                                            ' negative count, which is below every threshold of 0
                                            ' or more. Case 1 compares the percentage of the
                                            ' entered-to-due span already elapsed.
                                            Select Case intAlertSetting
                                                Case 0
                                                    If DateDiff(DateInterval.Minute, Now, dtDueDate) < intAlertThreshold Then
                                                        intAlertIndex = intIndex
                                                    End If
                                                Case 1
                                                    intDueMinutes = DateDiff(DateInterval.Minute, dtEntered, dtDueDate)
                                                    intElapsedMinutes = DateDiff(DateInterval.Minute, dtEntered, Now)
                                                    intElapsedPercent = 0
                                                    If intDueMinutes <> 0 Then
                                                        ' Example: an entered-to-due span of 200 minutes
                                                        ' with 150 elapsed gives 75, which exceeds a
                                                        ' threshold of 50. A zero span leaves the percentage
                                                        ' at 0 and avoids the division. Abs makes the figure
                                                        ' positive whenever the ratio is negative.
                                                        intElapsedPercent = CInt(Math.Abs((intElapsedMinutes / intDueMinutes) * 100))
                                                    End If
                                                    If intElapsedPercent > intAlertThreshold Then
                                                        intAlertIndex = intIndex
                                                    End If
                                            End Select
                                        End If
                                    Next

                                    ' Index 0 means no level matched, so the cell becomes white.
                                    ' The colour cell always has width 0 and never shows as a
                                    ' column.
                                    If intAlertIndex <> 0 Then
                                        objCustCol.DisplayValues.Add(arrCustomAlerts(intAlertIndex, 2))
                                        objCustCol.ColumnWidths.Add("0")
                                    Else
                                        objCustCol.DisplayValues.Add("#ffffff")
                                        objCustCol.ColumnWidths.Add("0")
                                    End If
                                    ' The array is shared across rows, so per-queue values are
                                    ' blanked after use. Otherwise a later row whose queue load
                                    ' fails would inherit the previous row's thresholds. With a
                                    ' fixed queue the values must survive, hence the flag test.
                                    If blnUseSystemAlerts = True Then
                                        arrCustomAlerts(1, 1) = ""
                                        arrCustomAlerts(1, 2) = ""

                                        arrCustomAlerts(2, 1) = ""
                                        arrCustomAlerts(2, 2) = ""

                                        arrCustomAlerts(3, 1) = ""
                                        arrCustomAlerts(3, 2) = ""

                                        arrCustomAlerts(4, 1) = ""
                                        arrCustomAlerts(4, 2) = ""

                                        arrCustomAlerts(5, 1) = ""
                                        arrCustomAlerts(5, 2) = ""

                                        arrCustomAlerts(6, 1) = ""
                                        arrCustomAlerts(6, 2) = ""

                                        arrCustomAlerts(7, 1) = ""
                                        arrCustomAlerts(7, 2) = ""

                                        arrCustomAlerts(8, 1) = ""
                                        arrCustomAlerts(8, 2) = ""

                                        arrCustomAlerts(9, 1) = ""
                                        arrCustomAlerts(9, 2) = ""

                                        arrCustomAlerts(10, 1) = ""
                                        arrCustomAlerts(10, 2) = ""
                                    End If
                                Else
                                    objCustCol.DisplayValues.Add("#ffffff")
                                    objCustCol.ColumnWidths.Add("0")
                                End If
                            Else
                                objCustCol.DisplayValues.Add("#ffffff")
                                objCustCol.ColumnWidths.Add("0")
                            End If

                            ' The lock owner's first and last names are joined with a space and
                            ' then trimmed, so a row with only a last name has no leading space.
                            ' No name at all gives an empty cell.
                            Dim strName As String = String.Empty
                            ' locked by name
                            If (IsDBNull(dr1("LOCKFN"))) = False Then
                                strName = dr1("LOCKFN")
                            End If
                            If (IsDBNull(dr1("LOCKLN"))) = False Then
                                strName = strName + " " + CStr(dr1("LOCKLN"))
                            End If
                            ' check if this record is currently locked by the current user
                            If (IsDBNull(dr1("ChangeRequestLocked"))) = False Then
                                ' When the lock holder is the caller, the name is replaced by the
                                ' fixed text "Locked By Me". This is why intUserID must already
                                ' hold the token's user.
                                If CInt(dr1("ChangeRequestLocked")) = intUserID Then
                                    strName = "Locked By Me"
                                End If
                            End If
                            objCustCol.DisplayValues.Add(Trim(strName))
                            objCustCol.ColumnWidths.Add("20")
                            ' The count cells read NumEmails, NumChildChangeRequests,
                            ' NumLinkChangeRequests, NumActions with ActiveActions, and NumAtt
                            ' directly. CInt on a NULL throws, which the surrounding Try turns
                            ' into the header message.
                            objCustCol.DisplayValues.Add(CInt(dr1("NumEmails")).ToString)
                            objCustCol.ColumnWidths.Add("20")
                            objCustCol.DisplayValues.Add(CInt(dr1("NumChildChangeRequests")).ToString)
                            objCustCol.ColumnWidths.Add("20")
                            objCustCol.DisplayValues.Add(CInt(dr1("NumLinkChangeRequests")).ToString)
                            objCustCol.ColumnWidths.Add("20")
                            ' Two counts share one cell, separated by a bar: 5 actions with 2
                            ' active give "5|2".
                            objCustCol.DisplayValues.Add(CInt(dr1("NumActions")).ToString + "|" + CInt(dr1("ActiveActions")).ToString)
                            objCustCol.ColumnWidths.Add("20")
                            objCustCol.DisplayValues.Add(CInt(dr1("NumAtt")).ToString)
                            objCustCol.ColumnWidths.Add("20")

                            ' Visible configured columns are appended in configuration order. Each
                            ' adds its width from the width attribute and exactly one display
                            ' value, so every visible column maps to one cell.
                            For Each objCustomFields In nodeListConfig
                                arrFields = Nothing
                                strFieldName = ""
                                strCustomField = ""
                                If CBool(objCustomFields.Attributes("visible").InnerText) = True Then
                                    ' split into value(s) +
                                    arrFields = Split(objCustomFields.Attributes("datafield").InnerText, "+")
                                    strCustomField = objCustomFields.Attributes("width").InnerText
                                    objCustCol.ColumnWidths.Add(strCustomField)
                                    strFieldName = Trim(arrFields(0))
                                    ' The .NET type of the first part's value picks the branch. A
                                    ' NULL value has type DBNull, which matches none of the named
                                    ' types, so it goes to Case Else and gives an empty cell. A
                                    ' first part that is not a column of the row throws.
                                    Select Case dr1(strFieldName).GetType.ToString
                                        Case "System.Int32"
                                            If IsDBNull(dr1(strFieldName)) = False Then
                                                objCustCol.DisplayValues.Add(CInt(dr1(strFieldName)))
                                            Else
                                                objCustCol.DisplayValues.Add(0)
                                            End If
                                        Case "System.Int64"
                                            If IsDBNull(dr1(strFieldName)) = False Then
                                                objCustCol.DisplayValues.Add(CLng(dr1(strFieldName)))
                                            Else
                                                objCustCol.DisplayValues.Add(0)
                                            End If
                                        ' Parts are joined with single spaces and blank names are
                                        ' skipped: datafield "Subject+Category" with values "A"
                                        ' and "B" gives "A B". A NULL part adds nothing, not even
                                        ' a space.
                                        Case "System.String"
                                            strFieldName = ""
                                            For intIndex = 0 To UBound(arrFields)
                                                If arrFields(intIndex).Trim <> "" Then
                                                    Try
                                                        If IsDBNull(dr1(arrFields(intIndex).Trim)) = False Then
                                                            ' The status title is wrapped in bold only when the
                                                            ' row's status id is 1.
                                                            If arrFields(intIndex).Trim = "ChangeRequestStatusTitle" And intStatus = 1 Then
                                                                strFieldName = strFieldName + If(strFieldName <> "", " ", "") + "<b>" + CStr(dr1(arrFields(intIndex).Trim)) + "</b>"
                                                            Else
                                                                strFieldName = strFieldName + If(strFieldName <> "", " ", "") + CStr(dr1(arrFields(intIndex).Trim))
                                                            End If
                                                        Else
                                                            strFieldName = strFieldName + "" ' there was a null present
                                                        End If
                                                    Catch
                                                        ' A part that is not a row column makes the indexer
                                                        ' throw. The part is then added as literal text,
                                                        ' with its single quotes removed and no leading
                                                        ' space. So "Key1+':'+Key2" with values "A" and "B"
                                                        ' gives "A: B".
                                                        strFieldName = strFieldName + Replace(arrFields(intIndex).Trim, "'", "")
                                                    End Try

                                                End If
                                            Next
                                            objCustCol.DisplayValues.Add(strFieldName)
                                        Case "System.DateTime"
                                            If IsDBNull(dr1(strFieldName)) = False Then
                                                ' A DueDate column reuses the text built earlier for
                                                ' the row, so the date and its markup both come from
                                                ' dtDueDate rather than a fresh read of the field.
                                                If strFieldName = "DueDate" Then
                                                    ' Overdue means fewer than 0 minutes remain and the
                                                    ' status is not 3, 5 or 6. Such rows get a red
                                                    ' "Overdue" line under the date.
                                                    If DateDiff(DateInterval.Minute, Now, dtDueDate) < 0 And (intStatus <> 3 And intStatus <> 5 And intStatus <> 6) Then
                                                        gridDueDate = gridDueDate + "<br /><b><font color=""#FF0000"">Overdue</font></b>"
                                                    Else
                                                        ' Every status-5 row reaches this branch, because
                                                        ' status 5 is excluded from the overdue test. Its
                                                        ' date is shown struck through, with the status
                                                        ' title in blue underneath; other statuses keep the
                                                        ' plain date.
                                                        If intStatus = 5 Then
                                                            gridDueDate = "<s>" + gridDueDate + "</s><br /><b><font color=""#0000FF"">" + strStatus + "</font></b>"
                                                        End If
                                                    End If
                                                    objCustCol.DisplayValues.Add(gridDueDate)
                                                Else
                                                    ' Other date columns get the same
                                                    ' first-space-to-line-break treatment as the due
                                                    ' date.
                                                    objCustCol.DisplayValues.Add(Replace(objTZConverter.DisplayFormat(CDate(dr1(strFieldName)), True), " ", "<br />", 1, 1))
                                                End If
                                            Else
                                                objCustCol.DisplayValues.Add(Replace(objTZConverter.DisplayFormat(New DateTime(1900, 1, 1), True), " ", "<br />", 1, 1))
                                            End If
                                        ' Covers every remaining type, including DBNull, using its
                                        ' string form.
                                        Case Else
                                            If IsDBNull(dr1(strFieldName)) = False Then
                                                objCustCol.DisplayValues.Add(CStr(dr1(strFieldName)))
                                            Else
                                                objCustCol.DisplayValues.Add("")
                                            End If
                                    End Select
                                End If
                            Next

                            ' The row is added to versaData in the order the stored procedure
                            ' returned it.
                            oVDR.versaData.Add(objCustCol)
                            objCustCol = Nothing
                        Next
                    End If

                    objDataSet.Dispose()
                    objDataSet = Nothing
                    objTZConverter = Nothing

                Catch ex As Exception
                    ' Debug mode adds the stack trace to the message. Either way the request still
                    ' returns 200, with whatever rows were added before the failure.
                    If AppConfiguration.Debug = True Then
                        oVDR.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br />Stack Trace: " + ex.StackTrace + "<br /></div></span>"
                    Else
                        oVDR.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br /></div></span>"
                    End If
                End Try

                ' populate status dropdown
                If intPageNum = 1 Or intPageNum = 0 Then
                    ' Only page 0 or 1 carries the status list, so later pages skip this query.
                    ' The UNION adds an entry with value 100 titled 'Current', sorted in with the
                    ' real titles. Get_ChangeRequests_By_Page passes a StatusIDs value of 100
                    ' through unchanged.
                    strSQL = "SELECT ChangeRequestStatusID As Value, ChangeRequestStatusTitle As Text FROM tbl_ChangeRequestStatus UNION SELECT 100 As Value, 'Current' As Text ORDER BY ChangeRequestStatusTitle"
                    dr = objDB.ExecuteReader(CommandType.Text, strSQL)
                    Dim oPagingFilter As PagingFilter

                    While dr.Read
                        oPagingFilter = New PagingFilter
                        If IsDBNull(dr("Value")) = False Then
                            ' NULL values become "0" and NULL titles empty, so every filter has an
                            ' id and a title string.
                            oPagingFilter.FilterID = CStr(dr("Value"))
                        Else
                            oPagingFilter.FilterID = "0"
                        End If
                        If IsDBNull(dr("Text")) = False Then
                            oPagingFilter.FilterTitle = CStr(dr("Text"))
                        Else
                            oPagingFilter.FilterTitle = ""
                        End If
                        oVDR.versaPagingFilters.Add(oPagingFilter)
                    End While
                    dr.Close()
                    dr = Nothing
                    objDB = Nothing
                End If

                If oVDR Is Nothing Then
                    Return NotFound()
                End If

            Else
                ' A refused request gets only this message. The paging header and data stay at
                ' their defaults, and the result is still 200.
                oVDR.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=""padding: 4px;"">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            ' The action always returns Ok, so callers tell failure from success by the
            ' SystemMessage text and an empty data list.
            Return Ok(oVDR)

        End Function
        ''' <summary>
        ''' Returns one page of audit entries for a single change request. Access requires
        ''' CheckChangeRequest to return non-zero for the record and the caller. ReqMode goes to the
        ''' stored procedure and also decides whether four mail columns are added to each row.
        ''' </summary>
        <System.Web.Http.ActionName("GetAuditLogByPage"), System.Web.Http.HttpPost()> _
        Public Function GetAuditLogByPage(ByVal SecurityToken As String) As IHttpActionResult

            Dim objRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
            Dim intPageNum As Integer = objRequest.Form("PageNum")
            Dim intOrderByID As Integer = objRequest.Form("OrderByID")
            Dim intReqMode As Integer = objRequest.Form("ReqMode")
            ' An absent RecordID becomes 0 through CInt; non-numeric text throws before any check.
            Dim intRecordID As Integer = CInt(objRequest.Form("RecordID"))
            Dim blnOK As Boolean = False
            Dim strSQL As String = String.Empty
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim oVDR As versaPagingData

            If SecurityToken <> "" Then
                Dim SecCheck As New SecurityCheck
                SecCheck.ConnectionString = strConnect
                If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = SecCheck.UserID
                    strUserTimezone = SecCheck.UserDetails.UserTimezone
                    strUserCulture = SecCheck.UserDetails.UserRegion
                    If intUserID > 0 Then
                        blnOK = True
                        ' check user has access to the record;
                        ' 1. is the record own by a queue that the user is in ? queue id > 0 & not group or user id
                        ' 2. is the userid associated with the record the same as the user checking the record ?

                        If SecCheck.CheckChangeRequest(intRecordID, intUserID) = 0 Then
                            ' A zero result from CheckChangeRequest refuses access even for a
                            ' valid user.
                            blnOK = False
                        End If
                    End If
                End If
                SecCheck = Nothing
            End If

            oVDR = New versaPagingData

            If blnOK = True Then

                Try

                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim objDataSet As New DataSet

                    ' The total comes back through ByRef as for the change-request grid. OrderByID
                    ' is split into sort column and direction inside the helper.
                    objDataSet = Get_AuditLog_By_Page(intRecordID, intReqMode, intOrderByID, intPageNum, intPageSize, intTotalRecords)

                    ' setup the paging information object
                    oVDR.versaPagingHeader.TotalRecords = intTotalRecords
                    oVDR.versaPagingHeader.TotalPages = System.Math.Ceiling(intTotalRecords / intPageSize)
                    oVDR.versaPagingHeader.PageSize = intPageSize
                    oVDR.versaPagingHeader.PageNumber = intPageNum
                    oVDR.versaPagingHeader.SystemMessage = ""

                    ' setup the custom fields for each row
                    Dim objTZConverter As New AlreRen.belroLor.Library.TimezoneFormatTools
                    objTZConverter.Culture = strUserCulture
                    objTZConverter.Region = oGlobalSettings.Region
                    objTZConverter.Timezone = strUserTimezone
                    objTZConverter.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    If objDataSet.Tables(0).Rows.Count > 0 Then

                        Dim strColData As String = String.Empty
                        Dim objCustCol As versaPagingData.CustomColumns
                        ' Cell order per entry: hidden ActionCount and ChangeRequestID; IsUnRead,
                        ' NumAtt, Flag and IsForReview at width 20; action date at 180; author
                        ' name at 130; hidden ActionID; action name at 100; subject at 100%; four
                        ' mail columns when ReqMode is above 1; and a notes link last. That gives
                        ' 12 cells, or 16 with the mail columns.
                        For Each dr1 As DataRow In objDataSet.Tables(0).Rows
                            objCustCol = New versaPagingData.CustomColumns
                            ' ActionCount and ChangeRequestID are read without a NULL test, so a
                            ' NULL in either throws and ends the page with the exception message.
                            objCustCol.DisplayValues.Add(CInt(dr1("ActionCount")))
                            objCustCol.ColumnWidths.Add("0")
                            objCustCol.DisplayValues.Add(CInt(dr1("ChangeRequestID")))
                            objCustCol.ColumnWidths.Add("0")

                            ' NULL flags and counts default to "False" or "0", so the client
                            ' always gets parseable text.
                            If IsDBNull(dr1("IsUnRead")) = False Then
                                strColData = CBool(dr1("IsUnRead")).ToString
                            Else
                                strColData = "False"
                            End If
                            objCustCol.DisplayValues.Add(strColData)
                            objCustCol.ColumnWidths.Add("20")

                            If IsDBNull(dr1("NumAtt")) = False Then
                                strColData = CInt(dr1("NumAtt")).ToString
                            Else
                                strColData = "0"
                            End If
                            objCustCol.DisplayValues.Add(strColData)
                            objCustCol.ColumnWidths.Add("20")

                            If IsDBNull(dr1("Flag")) = False Then
                                strColData = CInt(dr1("Flag")).ToString
                            Else
                                strColData = "0"
                            End If
                            objCustCol.DisplayValues.Add(strColData)
                            objCustCol.ColumnWidths.Add("20")

                            If IsDBNull(dr1("IsForReview")) = False Then
                                strColData = CBool(dr1("IsForReview")).ToString
                            Else
                                strColData = "False"
                            End If
                            objCustCol.DisplayValues.Add(strColData)
                            objCustCol.ColumnWidths.Add("20")

                            If IsDBNull(dr1("ActionDate")) = False Then
                                ' The date is formatted in the caller's timezone and culture. A
                                ' NULL date still adds an empty cell of width 180, so later cell
                                ' positions do not shift.
                                objCustCol.DisplayValues.Add(objTZConverter.DisplayFormat(CDate(CDate(dr1("ActionDate")).ToString), True))
                                objCustCol.ColumnWidths.Add("180")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("180")
                            End If
                            ' First and last names are joined with a space only when both exist:
                            ' "A" with NULL gives "A", and NULL with "B" gives "B".
                            If IsDBNull(dr1("ABFN")) = False Then
                                strColData = CStr(dr1("ABFN"))
                            Else
                                strColData = ""
                            End If
                            If IsDBNull(dr1("ABLN")) = False Then
                                strColData = strColData + If(strColData <> "", " ", "") + CStr(dr1("ABLN"))
                            Else
                                strColData = strColData + If(strColData <> "", " ", "") + ""
                            End If
                            objCustCol.DisplayValues.Add(strColData)
                            objCustCol.ColumnWidths.Add("130")

                            If IsDBNull(dr1("ActionID")) = False Then
                                objCustCol.DisplayValues.Add(CInt(dr1("ActionID")).ToString)
                                objCustCol.ColumnWidths.Add("0")
                            Else
                                objCustCol.DisplayValues.Add("0")
                                objCustCol.ColumnWidths.Add("0")
                            End If

                            If IsDBNull(dr1("ActionName")) = False Then
                                objCustCol.DisplayValues.Add(CStr(dr1("ActionName")))
                                objCustCol.ColumnWidths.Add("100")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("100")
                            End If

                            If IsDBNull(dr1("Subject")) = False Then
                                objCustCol.DisplayValues.Add(CStr(dr1("Subject")))
                                objCustCol.ColumnWidths.Add("100%")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("100%")
                            End If
                            ' Mail columns are added only when ReqMode is above 1, which makes
                            ' rows 16 cells long in that mode instead of 12.
                            If intReqMode > 1 Then
                                If IsDBNull(dr1("MailFrom")) = False Then
                                    objCustCol.DisplayValues.Add(CStr(dr1("MailFrom")))
                                    objCustCol.ColumnWidths.Add("60")
                                Else
                                    objCustCol.DisplayValues.Add("")
                                    objCustCol.ColumnWidths.Add("60")
                                End If

                                If IsDBNull(dr1("MailTo")) = False Then
                                    objCustCol.DisplayValues.Add(CStr(dr1("MailTo")))
                                    objCustCol.ColumnWidths.Add("60")
                                Else
                                    objCustCol.DisplayValues.Add("")
                                    objCustCol.ColumnWidths.Add("60")
                                End If

                                If IsDBNull(dr1("MailCc")) = False Then
                                    objCustCol.DisplayValues.Add(CStr(dr1("MailCc")))
                                    objCustCol.ColumnWidths.Add("60")
                                Else
                                    objCustCol.DisplayValues.Add("")
                                    objCustCol.ColumnWidths.Add("60")
                                End If

                                If IsDBNull(dr1("MailBcc")) = False Then
                                    objCustCol.DisplayValues.Add(CStr(dr1("MailBcc")))
                                    objCustCol.ColumnWidths.Add("60")
                                Else
                                    objCustCol.DisplayValues.Add("")
                                    objCustCol.ColumnWidths.Add("60")
                                End If
                            End If

                            If IsDBNull(dr1("Notes")) = False Then
                                Dim strMessage As String = String.Empty
                                strMessage = CStr(dr1("Notes"))

                                Dim objUtils As New AlreRen.belroLor.Library.utils1
                                ' Notes are turned into plain text only to measure them. The link
                                ' appears when more than 10 characters remain, so short or
                                ' markup-only notes show no link.
                                strMessage = objUtils.HTMLToPlainText(strMessage)
                                If strMessage.Length > 10 Then
                                    ' The link calls versaGrid.AuditLogDetails with the record id
                                    ' and ActionCount, the same pair of values that
                                    ' GetAuditLogDetails takes to return the full notes.
                                    objCustCol.DisplayValues.Add("<span class=""bold1"">[<a href=""javascript:versaGrid.AuditLogDetails(" + CInt(dr1("ChangeRequestID")).ToString + ", " + CInt(dr1("ActionCount")).ToString + ");"">View Message ...</a>]</span>")
                                Else
                                    objCustCol.DisplayValues.Add("")
                                End If
                                objCustCol.ColumnWidths.Add("100%")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("100%")
                            End If
                            oVDR.versaData.Add(objCustCol)
                            objCustCol = Nothing
                        Next
                    End If
                    objDataSet.Dispose()
                    objDataSet = Nothing
                    objTZConverter = Nothing

                Catch ex As Exception
                    If AppConfiguration.Debug = True Then
                        oVDR.versaPagingHeader.SystemMessage = "<span Class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br />Stack Trace: " + ex.StackTrace + "<br /></div></span>"
                    Else
                        oVDR.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br /></div></span>"
                    End If
                End Try

                If oVDR Is Nothing Then
                    Return NotFound()
                End If

            Else
                oVDR.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=""padding: 4px;"">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            Return Ok(oVDR)
        End Function
        ''' <summary>
        ''' Returns one page of attachments: for one audit action, for uploads staged under an
        ''' UpdateGUID, or for all actions of a record. Get_Attachments_By_Page chooses among these
        ''' from ActionCount, PageMode and UpdateGUID. Access uses the same CheckChangeRequest test
        ''' as the audit log.
        ''' </summary>
        <System.Web.Http.ActionName("GetAttachmentsByPage"), System.Web.Http.HttpPost()> _
        Public Function GetAttachmentsByPage(ByVal SecurityToken As String) As IHttpActionResult

            Dim objRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
            Dim intPageNum As Integer = objRequest.Form("PageNum")
            Dim intOrderByID As Integer = objRequest.Form("OrderByID")
            Dim intActionCount As Integer = objRequest.Form("ActionCount")
            ' RecordID is converted implicitly like the other fields. An absent value gives 0, and
            ' that 0 is what CheckChangeRequest receives.
            Dim intRecordID As Integer = objRequest.Form("RecordID")
            Dim intPageMode As Integer = objRequest.Form("PageMode")
            ' UpdateGUID stays a string and is Nothing when not posted. The helper turns Nothing
            ' into an empty string before binding it.
            Dim strUpdateGUID As String = objRequest.Form("UpdateGUID")

            Dim blnOK As Boolean = False
            Dim strSQL As String = String.Empty
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim oVDR As versaPagingData

            If SecurityToken <> "" Then
                Dim SecCheck As New SecurityCheck
                SecCheck.ConnectionString = strConnect
                If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = SecCheck.UserID
                    strUserTimezone = SecCheck.UserDetails.UserTimezone
                    strUserCulture = SecCheck.UserDetails.UserRegion
                    If intUserID > 0 Then
                        blnOK = True
                        ' check user has access to the record;
                        ' 1. is the record own by a queue that the user is in ? queue id > 0 & not group or user id
                        ' 2. is the userid associated with the record the same as the user checking the record ?

                        If SecCheck.CheckChangeRequest(intRecordID, intUserID) = 0 Then
                            blnOK = False
                        End If
                    End If
                End If
                SecCheck = Nothing
            End If

            oVDR = New versaPagingData

            If blnOK = True Then

                Try

                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize As Integer = oGlobalSettings.PageSize
                    Dim objDataSet As New DataSet
                    Dim strSysMsg As String = String.Empty
                    ' Every pair of single quotes is removed, so a posted '' becomes empty and is
                    ' treated as no GUID.
                    strUpdateGUID = Replace(strUpdateGUID, "''", "")

                    ' The total comes back through ByRef from a separate COUNT query, which runs
                    ' before the data query.
                    objDataSet = Get_Attachments_By_Page(intActionCount, intRecordID, intPageMode, strUpdateGUID, intOrderByID, intPageNum, intPageSize, intTotalRecords, strSysMsg)

                    ' setup the paging information object
                    oVDR.versaPagingHeader.TotalRecords = intTotalRecords
                    oVDR.versaPagingHeader.TotalPages = System.Math.Ceiling(intTotalRecords / intPageSize)
                    oVDR.versaPagingHeader.PageSize = intPageSize
                    oVDR.versaPagingHeader.PageNumber = intPageNum

                    oVDR.versaPagingHeader.SystemMessage = strSysMsg
                    ' setup the custom fields for each row
                    Dim objTZConverter As New AlreRen.belroLor.Library.TimezoneFormatTools
                    objTZConverter.Culture = strUserCulture
                    objTZConverter.Region = oGlobalSettings.Region
                    objTZConverter.Timezone = strUserTimezone
                    objTZConverter.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    If objDataSet.Tables(0).Rows.Count > 0 Then

                        Dim strFileName As String = String.Empty
                        Dim objCustCol As versaPagingData.CustomColumns
                        For Each dr1 As DataRow In objDataSet.Tables(0).Rows
                            objCustCol = New versaPagingData.CustomColumns
                            ' Four hidden cells identify the attachment: ActionCount, SiteID,
                            ' RecordTypeID (always 8 from the query) and SeqNum. All four are read
                            ' without NULL tests.
                            objCustCol.DisplayValues.Add(CInt(dr1("ActionCount")))
                            objCustCol.ColumnWidths.Add("0")

                            objCustCol.DisplayValues.Add(CInt(dr1("SiteID")))
                            objCustCol.ColumnWidths.Add("0")

                            objCustCol.DisplayValues.Add(CInt(dr1("RecordTypeID")))
                            objCustCol.ColumnWidths.Add("0")

                            objCustCol.DisplayValues.Add(CInt(dr1("SeqNum")))
                            objCustCol.ColumnWidths.Add("0")

                            If IsDBNull(dr1("ActionDate")) = False Then
                                objCustCol.DisplayValues.Add(objTZConverter.DisplayFormat(CDate(CDate(dr1("ActionDate")).ToString), True))
                                objCustCol.ColumnWidths.Add("180")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("180")
                            End If
                            Dim strFile As String = String.Empty


                            If IsDBNull(dr1("FileName")) = False Then
                                strFile = CStr(dr1("FileName"))
                            End If
                            ' The "MapIcon" marker appears only when stored file content exists.
                            ' Rows without content get an empty cell here and a size of "0" below.
                            If IsDBNull(dr1("FileObject")) = False Then
                                objCustCol.DisplayValues.Add("MapIcon")
                                objCustCol.ColumnWidths.Add("20")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("20")
                            End If

                            If IsDBNull(dr1("IconFile")) = False Then
                                objCustCol.DisplayValues.Add(CStr(dr1("IconFile")))
                                objCustCol.ColumnWidths.Add("20")
                            Else
                                objCustCol.DisplayValues.Add("")
                                objCustCol.ColumnWidths.Add("20")
                            End If

                            objCustCol.DisplayValues.Add(strFile)
                            objCustCol.ColumnWidths.Add("200")

                            If IsDBNull(dr1("FileObject")) = False Then
                                If IsDBNull(dr1("FileSize")) = False Then
                                    ' FileSize is shown with digit grouping and no decimals in the
                                    ' current culture, e.g. 1234567 as "1,234,567" under an
                                    ' English culture.
                                    objCustCol.DisplayValues.Add(FormatNumber(CInt(dr1("FileSize")), 0).ToString)
                                    objCustCol.ColumnWidths.Add("90")
                                Else
                                    objCustCol.DisplayValues.Add("0")
                                    objCustCol.ColumnWidths.Add("90")
                                End If
                            Else
                                objCustCol.DisplayValues.Add("0")
                                objCustCol.ColumnWidths.Add("90")
                            End If
                            oVDR.versaData.Add(objCustCol)
                            objCustCol = Nothing
                        Next
                    End If
                    objDataSet.Dispose()
                    objDataSet = Nothing
                    objTZConverter = Nothing

                Catch ex As Exception
                    If AppConfiguration.Debug = True Then
                        oVDR.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br />Stack Trace: " + ex.StackTrace + "<br /></div></span>"
                    Else
                        oVDR.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br /></div></span>"
                    End If
                End Try

                If oVDR Is Nothing Then
                    Return NotFound()
                End If

            Else
                oVDR.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=""padding: 4px;"">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            Return Ok(oVDR)

        End Function
#End Region

#Region "POST"
        ''' <summary>
        ''' Applies one action, chosen by ContextItem, to a single audit entry identified by
        ''' ActionCount. GeoLocation is validated first, then access is derived from the change
        ''' request that owns the entry. The response list holds the outcome, usually the affected
        ''' row count, or a message.
        ''' </summary>
        <System.Web.Http.ActionName("MarkAuditLog"), System.Web.Http.HttpPost()> _
        Public Function MarkAuditLog(ByVal SecurityToken As String) As IHttpActionResult

            Dim blnOk As Boolean = False
            Dim arrResponse As New List(Of String)

            Dim objRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
            Dim intActionCount As Integer = objRequest.Form("ActionCount")
            Dim intContextItem As Integer = objRequest.Form("ContextItem")
            Dim strGeoLocation As String = objRequest.Form("GeoLocation")

            ' GeoLocation must be empty, "NULL", or two comma-separated numbers. "51.5,-0.1"
            ' passes, while "abc" or "51.5" is refused before any token check. Only the first two
            ' parts are tested, so "1,2,x" also passes.
            If strGeoLocation = "" Or strGeoLocation = "NULL" Then
                blnOk = True
            Else
                If strGeoLocation.IndexOf(",") <> -1 Then
                    Dim arrGeoLocation() As String = strGeoLocation.Split(",")
                    If IsNumeric(arrGeoLocation(0)) = True And IsNumeric(arrGeoLocation(1)) = True Then
                        blnOk = True
                    Else
                        arrResponse.Add("Invalid Request. Check your parameters.")
                    End If
                Else
                    arrResponse.Add("Invalid Request. Check your parameters.")
                End If
            End If

            If blnOk = True Then
                Dim blnTokenOK As Boolean = False
                ' A local intUserID hides the class field here, so the field keeps -1 throughout
                ' this action.
                Dim intUserID As Integer = -1

                If SecurityToken <> "" Then
                    Dim SecCheck As New SecurityCheck
                    SecCheck.ConnectionString = strConnect
                    If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                        intUserID = SecCheck.UserID
                        Dim intAuditRecordID As Integer = 0
                        Dim objAuditDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                        ' The owning change request is found from the audit row with a
                        ' parameterised query. If no row exists, the record id stays 0 and that 0
                        ' goes to the access check.
                        Dim cmdAudit As DbCommand = objAuditDB.GetSqlStringCommand("SELECT ChangeRequestID FROM tbl_ChangeRequestAudit WHERE ActionCount = @ActionCount")
                        objAuditDB.AddInParameter(cmdAudit, "ActionCount", SqlDbType.Int, intActionCount)
                        Dim drAudit As SqlDataReader = objAuditDB.ExecuteReader(cmdAudit)
                        If drAudit.Read AndAlso IsDBNull(drAudit("ChangeRequestID")) = False Then intAuditRecordID = CInt(drAudit("ChangeRequestID"))
                        drAudit.Close()
                        ' Access is granted when CheckChangeRequest returns any non-zero value for
                        ' the owning record and the caller.
                        If SecCheck.CheckChangeRequest(intAuditRecordID, intUserID) <> 0 Then
                            blnTokenOK = True
                        End If
                    End If
                    SecCheck = Nothing
                End If

                If blnTokenOK = True Then
                    Try
                        Dim strSQL As String = String.Empty
                        Dim intResponse As Integer
                        Select Case intContextItem
                            ' Items 1 to 7 store the item number itself as the Flag, so item 3
                            ' writes Flag = 3; item 8 writes 0.
                            Case 1, 2, 3, 4, 5, 6, 7 ' flag
                                strSQL = "UPDATE tbl_ChangeRequestAudit SET Flag = " + intContextItem.ToString + " WHERE ActionCount = " + intActionCount.ToString
                            Case 8 ' remove flag
                                strSQL = "UPDATE tbl_ChangeRequestAudit SET Flag = 0 WHERE ActionCount = " + intActionCount.ToString
                            ' Resend loads the action's details. For the listed action ids, it
                            ' copies the attachments under a new GUID, writes a new audit entry
                            ' with "Resend - " before the old description, and commits the copies
                            ' against the value Update_AuditLog returns. Other action ids change
                            ' nothing, but "Resend" is still reported.
                            Case 10
                                Dim strNewGUID As String = String.Empty
                                Dim objUtils As New AlreRen.belroLor.Library.utils1
                                objUtils.ConnectionString = strConnect
                                Dim objClass As New AlreRen.belroLor.Library.ChangeRequestActionDetails
                                objClass.ConnectionString = strConnect
                                objClass.Region = oGlobalSettings.Region
                                If objClass.Get_ActionDetails(intActionCount) = True Then
                                    If objClass.ActionID = 237 Or objClass.ActionID = 238 Or objClass.ActionID = 243 Or objClass.ActionID = 244 Or objClass.ActionID = 248 Or objClass.ActionID = 255 Then
                                        ' clone attachments if any
                                        strNewGUID = objUtils.GUIDGen()
                                        Dim clsSysTools As New AlreRen.belroLor.Library.SystemTools
                                        clsSysTools.ConnectionString = strConnect
                                        ' The order matters: CommitAttachments receives the GUID
                                        ' filled by this copy and the value returned by
                                        ' Update_AuditLog, so neither call can move ahead of the
                                        ' one that feeds it.
                                        clsSysTools.CopyFowardAttachments(oGlobalSettings.SiteID, objClass.ChangeRequestID, 8, strNewGUID, intActionCount)
                                        intResponse = objClass.Update_AuditLog(objClass.ChangeRequestID, objClass.LinkID, oGlobalSettings.SiteID, objClass.ActionID, intUserID, "Resend - " + objClass.Description, objClass.MailFrom, objClass.MailTo, objClass.MailCc,
                                                                            objClass.MailBcc, objClass.Subject, objClass.Message, "", 0, 0, 1, 1, strGeoLocation)
                                        objClass.CommitAttachments(strNewGUID, intResponse, -1)
                                    End If
                                End If
                                arrResponse.Add("Resend")
                            Case 14 ' for review
                                ' Item 14 goes through SystemTools.ToggleForReview with the fixed
                                ' arguments 13 and 1, and builds no SQL.
                                Call (New SystemTools With {.ConnectionString = strConnect}).ToggleForReview(intActionCount, 13, 1)
                            Case 9 ' mark as unread
                                strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnRead = 1 WHERE ActionCount = " + intActionCount.ToString
                            Case 16 ' mark as read
                                strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnRead = 0 WHERE ActionCount = " + intActionCount.ToString
                        End Select

                        ' intResponse is reset after the Select. Items 10 and 14, and any unlisted
                        ' item, therefore add "-1" (after "Resend" for item 10). SQL items report
                        ' the number of rows changed.
                        intResponse = -1
                        If strSQL <> "" Then
                            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                            intResponse = objDB.ExecuteNonQuery(CommandType.Text, strSQL)
                            objDB = Nothing
                        End If

                        arrResponse.Add(CStr(intResponse))

                    Catch ex As Exception
                        If AppConfiguration.Debug = True Then
                            arrResponse.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br />Stack Trace: " + ex.StackTrace + "<br /></div></span>")
                        Else
                            arrResponse.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br /></div></span>")
                        End If
                    End Try
                Else
                    ' Reached on an empty or invalid token or a zero access result. An invalid
                    ' GeoLocation never gets this far.
                    arrResponse.Add("Permission denied!")
                End If
            End If

            Return Ok(arrResponse)
        End Function
        ''' <summary>
        ''' Applies a record-level action to one change request or a comma-separated list. Item 14
        ''' clears the unread mark on all the record's audit entries. Item 16 changes status:
        ''' through MarkBulkDead for a single id, or directly for each id in a list. After the
        ''' GeoLocation and token checks, per-record access is tested inside each branch.
        ''' </summary>
        <System.Web.Http.ActionName("MarkRecordAs"), System.Web.Http.HttpPost()> _
        Public Function MarkRecordAs(ByVal SecurityToken As String) As IHttpActionResult

            Dim blnOK As Boolean = False
            Dim arrResponse As New List(Of String)

            Dim objRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
            ' Quotes are doubled, and the value is then parsed as an integer or split on commas,
            ' so digit-only ids pass through unchanged.
            Dim strRecordID As String = Replace(objRequest.Form("RecordID"), "'", "''")
            Dim intContextItem As Integer = objRequest.Form("ContextItem")
            Dim strGeoLocation As String = objRequest.Form("GeoLocation")

            If strGeoLocation = "" Or strGeoLocation = "NULL" Then
                blnOK = True
            Else
                If strGeoLocation.IndexOf(",") <> -1 Then
                    Dim arrGeoLocation() As String = strGeoLocation.Split(",")
                    If IsNumeric(arrGeoLocation(0)) = True And IsNumeric(arrGeoLocation(1)) = True Then
                        blnOK = True
                    Else
                        arrResponse.Add("Invalid Request. Check your parameters.")
                    End If
                Else
                    arrResponse.Add("Invalid Request. Check your parameters.")
                End If
            End If

            If blnOK = True Then
                Dim strSQL As String = String.Empty
                Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                Dim blnOK2 As Boolean = False
                ' SecCheck is created outside the token test and kept alive, because each branch
                ' below calls CheckChangeRequest on it for every record id.
                Dim SecCheck As New SecurityCheck
                SecCheck.ConnectionString = strConnect

                If SecurityToken <> "" Then
                    If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                        intUserID = SecCheck.UserID
                        strUserTimezone = SecCheck.UserDetails.UserTimezone
                        strUserCulture = SecCheck.UserDetails.UserRegion
                        ' blnOK2 only records that the token is valid. A user id of 0 or less is
                        ' not refused at this point; the per-record checks decide.
                        blnOK2 = True
                    End If

                End If

                If blnOK2 = True Then
                    Try
                        Select Case intContextItem
                            Case 14
                                ' Integer.Parse throws on a list or a non-numeric id for item 14.
                                ' The exception is caught and reported as the error message
                                ' instead of "OK".
                                If SecCheck.CheckChangeRequest(Integer.Parse(strRecordID), intUserID) <> 0 Then
                                    ' Only entries still unread are touched; already read entries
                                    ' are left alone.
                                    strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnread = 0 WHERE IsUnread = 1 AND ChangeRequestID = @ChangeRequestID"
                                    Dim cmdUpdate As DbCommand = objDB.GetSqlStringCommand(strSQL)
                                    objDB.AddInParameter(cmdUpdate, "ChangeRequestID", SqlDbType.Int, Integer.Parse(strRecordID))
                                    objDB.ExecuteNonQuery(cmdUpdate)
                                End If
                            Case 16
                                Dim intI As Integer = 0
                                ' An id without a comma goes to MarkBulkDead with its lock and
                                ' parent tests. A comma switches to the per-id update below, which
                                ' sets status 6 directly without those tests.
                                If InStr(strRecordID, ",") = 0 Then
                                    Dim strSysMsg As String = String.Empty
                                    If SecCheck.CheckChangeRequest(CInt(strRecordID), intUserID) <> 0 Then
                                        ' MarkBulkDead returns its HTML summary or refusal reason
                                        ' through strSysMsg, which is added before "OK". Without
                                        ' access nothing runs and only "OK" is returned.
                                        Call MarkBulkDead(CInt(strRecordID), intUserID, strUserTimezone, strUserCulture, strSysMsg, strGeoLocation)
                                    End If
                                    If strSysMsg <> "" Then
                                        arrResponse.Add(strSysMsg)
                                    End If
                                Else
                                    ' UBound gives the last index, so "12,abc,15" yields indexes 0
                                    ' to 2. "abc" fails IsNumeric and is skipped, while 12 and 15
                                    ' are each checked and updated on their own.
                                    Dim arrCRIDs() As String = Split(strRecordID, ",")
                                    Dim intNumCRs As Integer = UBound(arrCRIDs)
                                    Dim intChangeRequestID As Integer = 0
                                    Dim intSiteID As Integer = 0
                                    Dim strPartExclude As String = String.Empty

                                    intI = 0
                                    Do While intI <= intNumCRs
                                        If IsNumeric(arrCRIDs(intI)) = True Then
                                            intChangeRequestID = CInt(arrCRIDs(intI))
                                            strPartExclude = String.Empty
                                            intSiteID = oGlobalSettings.SiteID

                                            If SecCheck.CheckChangeRequest(intChangeRequestID, intUserID) <> 0 Then

                                                ' Get the ChangeRequest details
                                                Dim objChangeRequest As New AlreRen.belroLor.Library.ChangeRequestDetails
                                                objChangeRequest.ConnectionString = strConnect
                                                objChangeRequest.ChangeRequestID = intChangeRequestID
                                                ' Details must load first, because the audit text
                                                ' names the status the record had before this
                                                ' change.
                                                If objChangeRequest.GetChangeRequestDetails = True Then

                                                    ' The audit entry is written before the status
                                                    ' update, so it records the status just read.
                                                    ' SysLabels("SysLabel45") starts the text and
                                                    ' SysChangeRequestStatus(6) names the new status.
                                                    Dim strAuditMessage As String = CStr(oGlobalSettings.SysLabels("SysLabel45")) + " Status changed from " + objChangeRequest.ChangeRequestStatus + " to " + CStr(oGlobalSettings.SysChangeRequestStatus(6))
                                                    Call (New AlreRen.belroLor.Library.ChangeRequestActionDetails With {.ConnectionString = strConnect}).Update_AuditLog(intChangeRequestID, 0, intSiteID, 239, intUserID, strAuditMessage, "", "", "", "", objChangeRequest.ChangeRequest, "", "", 0, 0, 1, 1, strGeoLocation)
                                                    ' Status 6 and a fresh LastUpdated are set only for
                                                    ' records whose details loaded.
                                                    strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestStatusID = 6, LastUpdated = GETDATE() WHERE ChangeRequestID = " + intChangeRequestID.ToString
                                                    objDB.ExecuteNonQuery(CommandType.Text, strSQL)
                                                End If
                                                objChangeRequest = Nothing
                                            End If


                                        End If
                                        intI = intI + 1
                                    Loop

                                End If

                        End Select
                        ' "OK" is added after any branch, including unlisted items and ids refused
                        ' by the access check, so it means only that no exception occurred.
                        arrResponse.Add("OK")
                    Catch ex As Exception
                        If AppConfiguration.Debug = True Then
                            arrResponse.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br />Stack Trace: " + ex.StackTrace + "<br /></div></span>")
                        Else
                            arrResponse.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating records. <br /><br />Source: " + ex.Source + "<br />Error: " + ex.Message + "<br /></div></span>")
                        End If
                    End Try
                Else
                    arrResponse.Add("Permission denied!")
                End If
            End If
            Return Ok(arrResponse)
        End Function
#End Region


#Region "GET"
        ''' <summary>
        ''' Returns the full Notes of one audit entry as a single-item list, matched on both
        ''' RecordID and ActionCount, after the same CheckChangeRequest test. No matching entry
        ''' gives an empty list; NULL notes give an empty string.
        ''' </summary>
        <System.Web.Http.ActionName("GetAuditLogDetails"), System.Web.Http.HttpGet()> _
        Public Function GetAuditLogDetails(ByVal SecurityToken As String, ByVal RecordID As Integer, ByVal ActionCount As Integer) As IHttpActionResult

            Dim arrRecordDetail As New List(Of String)

            Dim blnOK As Boolean = False
            If SecurityToken <> "" Then
                Dim SecCheck As New SecurityCheck
                SecCheck.ConnectionString = strConnect
                If SecCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = SecCheck.UserID
                    If intUserID > 0 Then
                        blnOK = True
                        ' check user has access to the record;
                        ' 1. is the record own by a queue that the user is in ? queue id > 0 & not group or user id
                        ' 2. is the userid associated with the record the same as the user checking the record ?

                        If SecCheck.CheckChangeRequest(RecordID, intUserID) = 0 Then
                            blnOK = False
                        End If
                    End If
                End If
                SecCheck = Nothing
            End If

            If blnOK = True Then
                ' read in record
                Dim strSQL As String = String.Empty
                ' Matching on both ids keeps the entry tied to the record the access check was run
                ' for, so an ActionCount belonging to another record returns nothing.
                strSQL = "SELECT Notes FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = " + RecordID.ToString + " AND ActionCount = " + ActionCount.ToString

                Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                Dim dr As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

                If dr.Read = True Then
                    If IsDBNull(dr("Notes")) = False Then
                        arrRecordDetail.Add(CStr(dr("Notes")))
                    Else
                        arrRecordDetail.Add("")
                    End If
                End If
                dr.Close()
                dr = Nothing
            Else
                arrRecordDetail.Add("<span class=""style1""><div style=""padding: 4px;"">Permission Denied!<br /><br />If you believe you should have access to the information, please contact your administrator.</div></span>")
            End If
            Return Ok(arrRecordDetail)
        End Function
#End Region

#Region "Partial Paging SQL"

        ''' <summary>
        ''' Runs the paging stored procedure for the change-request grid and returns its DataSet.
        ''' The total row count comes back in intTotalRecords through the TotalRecords output
        ''' parameter. intUserID here is the requested user passed in, and it hides the class field
        ''' of the same name.
        ''' </summary>
        Public Function Get_ChangeRequests_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, _
ByVal intKey3ID As Integer, ByVal strStatusIDs As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As DataSet

            ' define variables
            Dim arrSysAlertValues(10) As Integer
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim objDS As New DataSet
            Dim cmd As DbCommand
            ' get paging SP based on config
            If oGlobalSettings.EnableCustomViews = True Then
                ' Custom views call a different procedure. Either way, the configured datafield
                ' names must exist among its result columns, because row building indexes each
                ' DataRow by them.
                cmd = objDB.GetStoredProcCommand("sp_Get_Custom_ChangeRequests_By_Page")
            Else
                cmd = objDB.GetStoredProcCommand("sp_Get_ChangeRequests_By_Page")
            End If
            ' define the paging variables
            If strReqContactEmail = "" Then
                ' An empty email is sent as a database NULL. A non-empty one is sent as given and
                ' forces CustomMode to 1000, replacing the posted mode.
                objDB.AddInParameter(cmd, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
            Else
                objDB.AddInParameter(cmd, "ReqContactEmail", SqlDbType.NVarChar, strReqContactEmail)
                intCustomMode = 1000
            End If
            objDB.AddInParameter(cmd, "ReqQueueID", SqlDbType.Int, intQueueID) ' user
            objDB.AddInParameter(cmd, "ReqGroupID", SqlDbType.Int, intGroupID) ' user
            ' Receives ReqUserID after the access step, so when no queue was given, -1 has already
            ' been turned into the caller's id.
            objDB.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)
            objDB.AddInParameter(cmd, "ReqKey1ID", SqlDbType.Int, intKey1ID) ' form paging
            objDB.AddInParameter(cmd, "ReqKey2ID", SqlDbType.Int, intKey2ID) ' form paging
            objDB.AddInParameter(cmd, "ReqKey3ID", SqlDbType.Int, intKey3ID) ' form paging
            ' "-1" becomes "101", and "100" (the 'Current' entry of the status filter list) passes
            ' as is. Any other list has its bars turned into commas, e.g. "7|8" becomes "7,8".
            If strStatusIDs = "-1" Then
                objDB.AddInParameter(cmd, "ReqStatusIDs", SqlDbType.NVarChar, "101") ' all but deleted
            Else
                If strStatusIDs = "100" Then
                    objDB.AddInParameter(cmd, "ReqStatusIDs", SqlDbType.NVarChar, "100")
                Else
                    objDB.AddInParameter(cmd, "ReqStatusIDs", SqlDbType.NVarChar, Replace(strStatusIDs, "|", ",")) ' "+7,8"
                End If
            End If

            objDB.AddInParameter(cmd, "CustomMode", SqlDbType.Int, intCustomMode)

            ' OrderByID carries column and direction together. 3 sorts by column 3 with SortOrder
            ' 0, and -3 sorts by column 3 with SortOrder 1. Zero gives SortBy 0 and SortOrder 1.
            objDB.AddInParameter(cmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                objDB.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 0)
            Else
                objDB.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 1)
            End If

            ' Page 0 is sent as page 1, so the first page can be requested either way.
            objDB.AddInParameter(cmd, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))

            objDB.AddInParameter(cmd, "PageSize", SqlDbType.Int, intPageSize)

            objDB.AddOutParameter(cmd, "TotalRecords", SqlDbType.Int, 4)

            objDS = objDB.ExecuteDataSet(cmd)
            ' The output value is read only after ExecuteDataSet has run the command. A NULL
            ' output would make CInt throw.
            intTotalRecords = CInt(objDB.GetParameterValue(cmd, "TotalRecords"))
            cmd.Dispose()
            cmd = Nothing
            objDB = Nothing
            Return objDS
        End Function
        ''' <summary>
        ''' Follows the same pattern for the audit log: record id and ReqMode, a split sort, the
        ''' page fallback to 1, and a TotalRecords output parameter read after execution.
        ''' </summary>
        Public Function Get_AuditLog_By_Page(ByVal intRecordID As Integer, ByVal intReqMode As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As DataSet

            ' define variables
            Dim objDS As New DataSet
            Dim arrSysAlertValues(10) As Integer
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim cmd As DbCommand
            cmd = objDB.GetStoredProcCommand("sp_Get_ChangeRequest_Audit_By_Page")
            objDB.AddInParameter(cmd, "ReqChangeRequestID", SqlDbType.Int, intRecordID)
            objDB.AddInParameter(cmd, "ReqMode", SqlDbType.Int, intReqMode)
            objDB.AddInParameter(cmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                objDB.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 0)
            Else
                objDB.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 1)
            End If

            objDB.AddInParameter(cmd, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))

            objDB.AddInParameter(cmd, "PageSize", SqlDbType.Int, intPageSize)

            objDB.AddOutParameter(cmd, "TotalRecords", SqlDbType.Int, 4)

            objDS = objDB.ExecuteDataSet(cmd)
            intTotalRecords = CInt(objDB.GetParameterValue(cmd, "TotalRecords"))
            cmd.Dispose()
            cmd = Nothing
            objDB = Nothing

            Return objDS
        End Function
        ''' <summary>
        ''' Builds and runs two text queries for attachments: a COUNT for the total and a data query
        ''' for one page. PageMode, ActionCount, UpdateGUID and RecordID choose the filter. The SQL
        ''' version chooses between a ROW_NUMBER CTE and OFFSET/FETCH paging.
        ''' </summary>
        Public Function Get_Attachments_By_Page(ByVal intActionCount As Integer, ByVal intRecordID As Integer, ByVal intPageMode As Integer, ByVal strUpdateGUID As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As DataSet

            Dim strDataSQL As String
            Dim intPageStart As Integer = 0
            ' Rows skipped before this page: page 3 at size 20 gives 40. Page 0 is treated as page
            ' 1, giving 0.
            intPageStart = (If(intPageNum = 0, 1, intPageNum) - 1) * intPageSize

            ' Version values from 0 to 2011 use the CTE form; -1 and values of 2012 or above use
            ' OFFSET/FETCH.
            Dim intSQLVersion As Integer = AppConfiguration.SQLVersion

            Dim strSQL As String = String.Empty

            If intPageMode = 0 Then

                ' Mode 0 with a non-zero ActionCount lists that action's attachments within the
                ' record. ActionDate comes from a subquery on the audit table.
                If intActionCount <> 0 Then
                    strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ChangeRequestAuditAttach WHERE ActionCount = " + intActionCount.ToString + " AND ChangeRequestID = @ChangeRequestID"
                    If intSQLVersion > -1 And intSQLVersion < 2012 Then
                        ' [ROWNUMBER] is a placeholder, replaced later with ROW_NUMBER() once the
                        ' ORDER BY is known. File types join on the last three or four characters
                        ' of the file name, so "a.pdf" can match a type stored as "pdf" or ".pdf".
                        strDataSQL = "WITH AUDIT_CTE As (SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID As RecordID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ChangeRequestAudit WHERE ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate," +
                            " [ROWNUMBER] FROM tbl_ChangeRequestAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                            " WHERE tbl_ChangeRequestAuditAttach.ActionCount = " + intActionCount.ToString + " AND tbl_ChangeRequestAuditAttach.ChangeRequestID = @ChangeRequestID)"
                    Else
                        strDataSQL = "SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID As RecordID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ChangeRequestAudit WHERE ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate" +
                            " FROM tbl_ChangeRequestAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                            " WHERE tbl_ChangeRequestAuditAttach.ActionCount = " + intActionCount.ToString + " AND tbl_ChangeRequestAuditAttach.ChangeRequestID = @ChangeRequestID"
                    End If
                Else
                    ' Without an ActionCount, a GUID other than empty or '' selects the
                    ' attachments staged under that UpdateGUID for the record, bound as a
                    ' parameter.
                    If strUpdateGUID <> "" And strUpdateGUID <> "''" Then
                        strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ChangeRequestAuditAttach WHERE UpdateGUID = @UpdateGUID AND ChangeRequestID = @ChangeRequestID"
                        If intSQLVersion > -1 And intSQLVersion < 2012 Then
                            strDataSQL = "WITH AUDIT_CTE As (SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID As RecordID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, tbl_ChangeRequestAudit.ActionDate," +
                                " [ROWNUMBER] FROM tbl_ChangeRequestAuditAttach LEFT OUTER JOIN tbl_ChangeRequestAudit ON tbl_ChangeRequestAudit.ActionCount = tbl_ChangeRequestAuditAttach.ActionCount LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                                " WHERE tbl_ChangeRequestAuditAttach.UpdateGUID = @UpdateGUID AND tbl_ChangeRequestAuditAttach.ChangeRequestID = @ChangeRequestID)"
                        Else
                            strDataSQL = "SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID As RecordID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ChangeRequestAudit WHERE ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate" +
                                " FROM tbl_ChangeRequestAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                                " WHERE tbl_ChangeRequestAuditAttach.UpdateGUID = @UpdateGUID AND tbl_ChangeRequestAuditAttach.ChangeRequestID = @ChangeRequestID"
                        End If
                    End If

                    ' With no GUID and a non-zero record id, all of the record's attachments tied
                    ' to an audit action (ActionCount above 0) are listed. The CTE form
                    ' inner-joins the audit table for ActionDate.
                    If (strUpdateGUID = "" Or strUpdateGUID = "''") And intRecordID <> 0 Then
                        strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ChangeRequestAuditAttach WHERE ChangeRequestID = " + intRecordID.ToString + " AND ActionCount > 0"
                        If intSQLVersion > -1 And intSQLVersion < 2012 Then
                            strDataSQL = "WITH AUDIT_CTE As (SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID As RecordID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, tbl_ChangeRequestAudit.ActionDate," +
                                " [ROWNUMBER] FROM tbl_ChangeRequestAuditAttach INNER JOIN tbl_ChangeRequestAudit ON tbl_ChangeRequestAudit.ActionCount = tbl_ChangeRequestAuditAttach.ActionCount LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                                " WHERE tbl_ChangeRequestAuditAttach.ChangeRequestID = " + intRecordID.ToString + " And tbl_ChangeRequestAuditAttach.ActionCount > 0)"
                        Else
                            strDataSQL = "SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID As RecordID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ChangeRequestAudit where ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate" +
                                " FROM tbl_ChangeRequestAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                                " WHERE ChangeRequestID = " + intRecordID.ToString + " And ActionCount > 0"
                        End If
                    End If
                End If
            End If

            ' Mode 1 lists the record's attachments with ActionCount above 0, whatever the
            ' ActionCount or GUID. It names the id column ChangeRequestID instead of RecordID.
            If intPageMode = 1 Then
                strSQL = "SELECT COUNT(ActionCount) As TotalRecs FROM tbl_ChangeRequestAuditAttach WHERE ChangeRequestID = " + intRecordID.ToString + " And ActionCount > 0"
                If intSQLVersion > -1 And intSQLVersion < 2012 Then
                    strDataSQL = "WITH AUDIT_CTE As (SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, tbl_ChangeRequestAudit.ActionDate," +
                        " [ROWNUMBER] FROM tbl_ChangeRequestAuditAttach INNER JOIN tbl_ChangeRequestAudit ON tbl_ChangeRequestAudit.ActionCount = tbl_ChangeRequestAuditAttach.ActionCount LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                        " WHERE tbl_ChangeRequestAuditAttach.ChangeRequestID = " + intRecordID.ToString + " And tbl_ChangeRequestAuditAttach.ActionCount > 0)"
                Else
                    strDataSQL = "SELECT tbl_ChangeRequestAuditAttach.SiteID, tbl_ChangeRequestAuditAttach.ChangeRequestID, 8 AS RecordTypeID, tbl_ChangeRequestAuditAttach.ActionCount, tbl_ChangeRequestAuditAttach.SeqNum, tbl_FileTypes.FileExtension, tbl_FileTypes.IconFile, tbl_ChangeRequestAuditAttach.FileName, tbl_ChangeRequestAuditAttach.FileSize, tbl_ChangeRequestAuditAttach.FileObject, (SELECT ActionDate FROM tbl_ChangeRequestAudit where ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate" +
                        " FROM tbl_ChangeRequestAuditAttach LEFT OUTER JOIN tbl_FileTypes On (tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 3) Or tbl_FileTypes.FileExtension = RIGHT(tbl_ChangeRequestAuditAttach.Filename, 4))" +
                        " WHERE ChangeRequestID = " + intRecordID.ToString + " And ActionCount > 0"
                End If
            End If

            If strDataSQL <> "" Then
                Dim strOrderBy As String = String.Empty
                Dim strInner As String = String.Empty
                ' Sorting by column applies only when no ActionCount is given: 1 is file
                ' extension, 2 action date, 3 file name, 4 size. Negative ids sort descending,
                ' with SeqNum as the tie-breaker. Example: -2 gives " ORDER BY ActionDate  DESC,
                ' SeqNum ". One action's attachments are always in SeqNum order.
                If intActionCount = 0 Then
                    Select Case Math.Abs(intOrderByID)
                        Case 1
                            strOrderBy = strOrderBy + " ORDER BY FileExtension "
                            If intOrderByID < 0 Then
                                strOrderBy = strOrderBy + " DESC"
                            End If
                            strOrderBy = strOrderBy + ", SeqNum "
                        Case 2
                            strOrderBy = " ORDER BY ActionDate "
                            If intOrderByID < 0 Then
                                strOrderBy = strOrderBy + " DESC"
                            End If
                            strOrderBy = strOrderBy + ", SeqNum "
                        Case 3
                            strOrderBy = strOrderBy + " ORDER BY FileName "
                            If intOrderByID < 0 Then
                                strOrderBy = strOrderBy + " DESC"
                            End If
                            strOrderBy = strOrderBy + ", SeqNum "
                        Case 4
                            strOrderBy = strOrderBy + " ORDER BY FileSize "
                            If intOrderByID < 0 Then
                                strOrderBy = strOrderBy + " DESC"
                            End If
                            strOrderBy = strOrderBy + ", SeqNum "
                    End Select
                Else
                    strOrderBy = strOrderBy + " ORDER BY SeqNum "
                End If
                If intSQLVersion > -1 And intSQLVersion < 2012 Then
                    ' The CTE form numbers rows within the chosen order and then filters them.
                    ' Page 3 at size 20 keeps RowNum 41 to 60, through "> 40" and "<= 60".
                    strDataSQL = Replace(strDataSQL, "[ROWNUMBER]", "ROW_NUMBER() OVER (" + strOrderBy + ") As RowNum")
                    strDataSQL = strDataSQL + "SELECT * FROM AUDIT_CTE" +
                        " WHERE RowNum > " + intPageStart.ToString +
                        " And RowNum <= " + (intPageStart + intPageSize).ToString
                Else
                    ' The newer form appends the ORDER BY and then, for the same page, OFFSET 40
                    ' ROWS FETCH NEXT 20 ROWS ONLY.
                    strDataSQL = strDataSQL + strOrderBy
                    strDataSQL = strDataSQL + " OFFSET " + (intPageStart).ToString + " ROWS FETCH NEXT " + intPageSize.ToString + " ROWS ONLY "
                End If
            End If
            ' execute flat SQL
            ' get total records
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            ' The count runs first, into intTotalRecords. A NULL count leaves the caller's value
            ' unchanged.
            Dim cmdCount As DbCommand = objDB.GetSqlStringCommand(strSQL)
            ' Both commands get both parameters whatever variant was chosen, so one binding serves
            ' every query text. A Nothing GUID is sent as an empty string.
            objDB.AddInParameter(cmdCount, "UpdateGUID", SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))
            objDB.AddInParameter(cmdCount, "ChangeRequestID", SqlDbType.Int, intRecordID)
            Dim dr As SqlDataReader = objDB.ExecuteReader(cmdCount)
            If dr.Read Then
                If IsDBNull(dr("TotalRecs")) = False Then
                    intTotalRecords = CInt(dr("TotalRecs"))
                End If
            End If
            dr.Close()
            dr = Nothing
            ' get data
            Dim cmdData As DbCommand = objDB.GetSqlStringCommand(strDataSQL)
            objDB.AddInParameter(cmdData, "UpdateGUID", SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))
            objDB.AddInParameter(cmdData, "ChangeRequestID", SqlDbType.Int, intRecordID)
            ' The DataSet is returned directly, and GetAttachmentsByPage walks its first table.
            Return objDB.ExecuteDataSet(cmdData)
        End Function
#End Region

#Region "Additional Methods"
        ''' <summary>
        ''' Sets a parent-free change request, and other parent-free records matching it on status,
        ''' entry date, subject, requestor name and email, to status 6. It refuses when the record
        ''' is locked or has a parent. Otherwise strSysMsg reports which records were updated and
        ''' which were left because they are part of a parent-child chain. Each update writes an
        ''' audit entry with the value 239.
        ''' </summary>
        Public Sub MarkBulkDead(ByVal intChangeRequestID As Integer, ByVal intHDUserID As Integer, ByVal strUserTimezone As String, ByVal strUserCulture As String, ByRef strSysMsg As String, ByVal strGeoLocation As String)
            Dim intChangeRequestPID As Integer = 0
            Dim strSQL As String = String.Empty
            Dim intStatusID As Integer = 0
            Dim strStatus As String = String.Empty
            Dim strSubject As String = String.Empty
            Dim strEntered As String = String.Empty
            Dim strRequestor As String = String.Empty
            Dim strRequest As String = String.Empty
            Dim intLockedBy As Integer = 0
            Dim strLockedBy As String = String.Empty
            Dim dr As SqlDataReader
            Dim objDB As Microsoft.Practices.EnterpriseLibrary.Data.Database
            ' The converter uses the caller's timezone and culture. It formats the entry date both
            ' for the search and for the summary text.
            Dim objTZConverter As New AlreRen.belroLor.Library.TimezoneFormatTools
            objTZConverter.Region = oGlobalSettings.Region
            objTZConverter.Timezone = strUserTimezone
            objTZConverter.Culture = strUserCulture
            objTZConverter.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

            If intChangeRequestID <> 0 Then

                ' Check if ChangeRequest is locked by another user
                strSQL = "SELECT tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestPID, tbl_ChangeRequests.ChangeRequestStatusID, ChangeRequestStatusTitle, tbl_ChangeRequests.Subject, DateEntered," +
                    " CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail," +
                    " (SELECT CONVERT(nvarchar(MAX), tbl_Users.FirstName + ' ' + tbl_Users.LastName) FROM tbl_Users WHERE tbl_Users.UserID = tbl_ChangeRequests.ChangeRequestLocked) As RecordLockedBy, ChangeRequestLocked As RecordLocked" +
                    " FROM tbl_ChangeRequests with (NOLOCK) INNER JOIN tbl_ChangeRequestStatus ON tbl_ChangeRequestStatus.ChangeRequestStatusID = tbl_ChangeRequests.ChangeRequestStatusID " +
                    " WHERE tbl_ChangeRequests.ChangeRequestID = " + intChangeRequestID.ToString

                ' One read loads the parent id, status, subject, entry date, requestor name and
                ' email, and lock owner. A missing record leaves all of these at their defaults.
                objDB = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                dr = objDB.ExecuteReader(CommandType.Text, strSQL)
                If dr.Read Then
                    If IsDBNull(dr("ChangeRequestPID")) = False Then
                        intChangeRequestPID = CInt(dr("ChangeRequestPID"))
                    End If
                    If IsDBNull(dr("ChangeRequestStatusID")) = False Then
                        intStatusID = CInt(dr("ChangeRequestStatusID"))
                    End If
                    If IsDBNull(dr("ChangeRequestStatusTitle")) = False Then
                        strStatus = CStr(dr("ChangeRequestStatusTitle"))
                    End If
                    If IsDBNull(dr("Subject")) = False Then
                        strSubject = CStr(dr("Subject"))
                    End If
                    If IsDBNull(dr("DateEntered")) = False Then
                        strEntered = objTZConverter.DisplayShortFormat(CDate(dr("DateEntered")), True)
                    End If
                    If IsDBNull(dr("PRequestorName")) = False Then
                        strRequestor = CStr(dr("PRequestorName"))
                    End If
                    If IsDBNull(dr("PRequestorEmail")) = False Then
                        strRequest = CStr(dr("PRequestorEmail"))
                    End If
                    If IsDBNull(dr("RecordLockedBy")) = False Then
                        strLockedBy = CStr(dr("RecordLockedBy"))
                    End If
                    If IsDBNull(dr("RecordLocked")) = False Then
                        intLockedBy = CInt(dr("RecordLocked"))
                    End If
                End If
                dr.Close()
                dr = Nothing

                ' Any lock blocks the whole action, even the caller's own. The message says
                ' whether the caller or a named user holds the lock.
                If intLockedBy <> 0 Then
                    If intLockedBy = intHDUserID Then
                        strSysMsg = "<span class=""style1"">Action cannot be performed. Record is currently locked by you.</span>"
                    Else
                        strSysMsg = "<span class=""style1"">Action cannot be performed. Record is currently locked by '" + strLockedBy + "'.</span>"
                    End If
                Else
                    ' Only a record without a parent starts the bulk change; a child gets just the
                    ' message at the end.
                    If intChangeRequestPID = 0 Then
                        Dim objCRDetails As New AlreRen.belroLor.Library.ChangeRequestActionDetails
                        objCRDetails.ConnectionString = strConnect
                        Dim strSQL2 As String = String.Empty
                        Dim strSearched As String = String.Empty
                        Dim intSiteID As Integer = oGlobalSettings.SiteID
                        Dim intSysReplication As Integer
                        ' The replication mask is 2 to the power of the site id: site 3 gives 8,
                        ' site 0 gives 1.
                        intSysReplication = CInt(2 ^ intSiteID)
                        ' The search matches the same status and the same entry day as yyyy/mm/dd
                        ' text (style 111). The subject must contain this subject, and requestor
                        ' name and email must match. The date from CorrectFormat must have that
                        ' shape once dashes become slashes. Ordering by parent id descending puts
                        ' children before parent-free rows, since NULL sorts last.
                        strSQL = "SELECT tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestPID, tbl_ChangeRequests.Subject, tbl_ChangeRequests.DateEntered" +
                                    " FROM tbl_ChangeRequests with (NOLOCK)  WHERE tbl_ChangeRequests.ChangeRequestStatusID = " +
                                    intStatusID.ToString + " And CONVERT(nvarchar(10), tbl_ChangeRequests.DateEntered, 111) = '" + Replace(objTZConverter.CorrectFormat(strEntered, True), "-", "/") +
                                    "'  AND tbl_ChangeRequests.Subject LIKE '%' + @Subject + '%'" +
                                    " AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @Requestor AND Email LIKE @Email" +
                                    " ORDER BY ChangeRequestPID DESC"

                        Dim cmdSearch As DbCommand = objDB.GetSqlStringCommand(strSQL)
                        ' Requestor and email get no wildcards, so LIKE compares them whole,
                        ' though any % or _ inside them still acts as a wildcard. The subject is
                        ' wrapped in % for a contains test.
                        objDB.AddInParameter(cmdSearch, "Subject", DbType.String, strSubject)
                        objDB.AddInParameter(cmdSearch, "Requestor", DbType.String, strRequestor)
                        objDB.AddInParameter(cmdSearch, "Email", DbType.String, strRequest)
                        dr = objDB.ExecuteReader(cmdSearch)
                        ' Rows are handled in query order, and each one is either updated or
                        ' recorded in strSearched; the skip test below depends on that order.
                        While dr.Read
                            intChangeRequestID = CInt(dr("ChangeRequestID"))

                            If IsDBNull(dr("ChangeRequestPID")) = False Then
                                intChangeRequestPID = CInt(dr("ChangeRequestPID"))
                            Else
                                intChangeRequestPID = 0
                            End If

                            strSubject = CStr(dr("Subject"))
                            ' The entry date is reformatted in full form for the summary,
                            ' replacing the short form used in the search.
                            strEntered = objTZConverter.DisplayFormat(CDate(dr("DateEntered")), True)

                            ' strSearched is a semicolon-terminated id list, and the leading ";"
                            ' makes only whole ids match. With "15;12;", the text ";15;12;"
                            ' contains ";12;", so 12 is skipped, while ";2;" is not found. A root
                            ' already listed because a child named it as parent is therefore not
                            ' updated.
                            If intChangeRequestPID = 0 And InStr(";" + strSearched, ";" + intChangeRequestID.ToString + ";", CompareMethod.Text) = 0 Then

                                ' Status 6, the replication mask and the current server time in
                                ' yyyy/MM/dd HH:mm:ss are written in one statement per record.
                                strSQL2 = "UPDATE tbl_ChangeRequests Set SysReplication = " + intSysReplication.ToString + ", ChangeRequestStatusID = 6, PerformedOn = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "' WHERE ChangeRequestID = " + intChangeRequestID.ToString
                                objDB.ExecuteNonQuery(CommandType.Text, strSQL2)

                                ' The audit text uses the status from the first read, which the
                                ' search guarantees every matched record shares.
                                Dim strAuditMessage As String = CStr(oGlobalSettings.SysLabels("SysLabel45")) + " Status changed from " + strStatus + " to " + CStr(oGlobalSettings.SysChangeRequestStatus(6)) + " via Bulk " + CStr(oGlobalSettings.SysChangeRequestStatus(6)) + "."

                                ' One audit entry per updated record, written after its update,
                                ' with the caller as user and the record's subject.
                                objCRDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, 239, intHDUserID, strAuditMessage, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)

                                ' Each updated record adds its id, status, HTML-encoded subject
                                ' and entry date to the summary.
                                strSysMsg = strSysMsg + CStr(oGlobalSettings.SysLabels("SysLabel42")) + ": " + intChangeRequestID.ToString + "<br />Status: " + strStatus + "<br />Subject: " + HttpUtility.HtmlEncode(strSubject) + "<br />Logged Date: " + strEntered + "<br /><br />"
                            Else
                                ' A child adds its own id and its parent's id to the skip list.
                                ' Ids of 0 or less are never added, and existing entries are not
                                ' repeated.
                                If InStr(";" + strSearched, ";" + intChangeRequestID.ToString + ";", CompareMethod.Text) = 0 And intChangeRequestID > 0 Then
                                    strSearched = strSearched + intChangeRequestID.ToString + ";"
                                End If
                                If InStr(";" + strSearched, ";" + intChangeRequestPID.ToString + ";", CompareMethod.Text) = 0 And intChangeRequestPID > 0 Then
                                    strSearched = strSearched + intChangeRequestPID.ToString + ";"
                                End If
                            End If
                        End While
                        dr.Close()
                        dr = Nothing

                        ' The heading is prepended only when something was updated or skipped. If
                        ' neither happened, strSysMsg stays empty and MarkRecordAs adds no
                        ' message. Skipped ids follow, one per line, after the dependency note.
                        If strSysMsg <> "" Or strSearched <> "" Then
                            strSysMsg = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel44")).ToLower + " below have successfully been updated as " + CStr(oGlobalSettings.SysChangeRequestStatus(6)) + "</b><br /><br />" + strSysMsg
                            If strSearched <> "" Then
                                strSysMsg = strSysMsg + "<br /><br />The " + CStr(oGlobalSettings.SysLabels("SysLabel42")).ToLower + " below cannot be updated, as they have dependency records. You must update them individually.<br />" + Replace(strSearched, ";", "<br />") + "<br />"
                            End If
                        End If


                    Else
                        ' A record that has a parent is left unchanged, and the message says it
                        ' can only be updated individually.
                        strSysMsg = CStr(oGlobalSettings.SysLabels("SysLabel42")) + " " + intChangeRequestID.ToString + " has dependency records. Can only be updated individually."
                    End If
                End If

            End If


        End Sub
#End Region

    End Class
End Namespace
