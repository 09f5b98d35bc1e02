' Serves a paged, filtered list of correspondence records and changes the flag, read or send
' status of one record, through two POST actions that take a security token and read their inputs
' from the posted form. GetRecordsByPage checks the token, builds a SQL WHERE fragment through
' Get_SearchCriteria and GetKeywords, and passes it to a stored procedure through
' Get_Correspondence_By_Page. It then turns each returned row into a list of display values with a
' parallel list of column widths. Get_SearchCriteria and GetKeywords read tbl_VCRMSearchableFields
' to map numeric field IDs to column names before splicing those names into the SQL text. The
' timezone helper must be configured in GetRecordsByPage before Get_SearchCriteria uses it to
' reformat dates. Failures and denied access come back inside an OK response as HTML message text,
' not as HTTP error codes.
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Web.Http
Imports AlreRen.belroLor.Library
Imports System.Net.Http.Headers
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports BelroLor.VCRM.Correspondence

Namespace Controllers
    Public Class CorrespondencePagingController
        Inherits System.Web.Http.ApiController

        Dim oGlobalSettings As New GlobalSettings
        Dim strConnect As String = oGlobalSettings.CRMDSN
        ''' <summary>
        ''' Shared by GetRecordsByPage and Get_SearchCriteria; its culture, region and timezone are
        ''' set in GetRecordsByPage before any date is formatted, so Get_SearchCriteria relies on
        ''' that setup having run first.
        ''' </summary>
        Dim oTimezoneFormatTools As New TimezoneFormatTools

        ''' <summary>
        ''' Stays -1 until a token check in GetRecordsByPage succeeds, and is only passed to the
        ''' stored procedure on that path.
        ''' </summary>
        Dim intUserID As Integer = -1
        Dim strUserTimezone As String = String.Empty
        Dim strUserCulture As String = String.Empty

        <ActionName("GetRecordsByPage"), HttpPost()> _
        Public Function GetRecordsByPage(ByVal SecurityToken As String) As IHttpActionResult
            Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
            Dim request As System.Web.HttpRequest = context.Request

            ' These conversions run before the Try block, so a missing or non-numeric PageNum or
            ' OrderByID raises its exception outside the code that turns errors into a
            ' SystemMessage.
            Dim intPageNum As Integer = CType(request.Form("PageNum"), Integer)
            Dim intOrderByID As Integer = CType(request.Form("OrderByID"), Integer)

            ' Doubles every single quote so the value could sit inside a quoted SQL literal; here
            ' it is only compared with "MailIn" and "MailOut".
            Dim strRecordType As String = Replace(request.Form("RecordType"), "'", "''", 1, -1, CompareMethod.Text)

            Dim strKeywords As String = request.Form("Keywords")
            Dim MySearchCriteria As String = ""

            Dim strSearchWithin As String = Replace(request.Form("SearchWithin"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strCustomField As String = ""

            ' SearchWithin may arrive as "using|field", for example "0|5", which gives
            ' strCustomField "0" (the keyword mode passed to Get_SearchCriteria as strUsing) and
            ' strSearchWithin "5". Without a pipe, strCustomField stays empty and only the
            ' record-type filter is applied.
            Dim strSearchWithinArr As String() = Split(strSearchWithin, "|")
            If strSearchWithinArr.Length > 1 Then
                strCustomField = strSearchWithinArr(0)
                strSearchWithin = strSearchWithinArr(1)
            End If

            Dim strDateField As String = Replace(request.Form("DateField"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strStartDate As String = Replace(request.Form("StartDate"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strEndDate As String = Replace(request.Form("EndDate"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strPrimaryCategory As String = Replace(request.Form("PrimaryCategory"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strSecondaryCategory As Object

            Dim blnAllowAccess As Boolean = False
            Dim oUtils1 As New utils1
            Dim intPageSize As Integer
            Dim strWhereClause As String = String.Empty
            Dim strFromClause As String = String.Empty
            Dim oSqlDatabase As New SqlDatabase(strConnect)

            ' An empty token skips the check entirely, leaving blnAllowAccess False and the user
            ' fields at their defaults.
            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect

                ' On success, the user ID, timezone and culture fields are copied from the check
                ' so the later query and date formatting use this user's settings.
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSecurityCheck.UserID
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    blnAllowAccess = True
                End If
                oSecurityCheck = Nothing
            End If

            Dim oVersaPagingData As New versaPagingData
            If blnAllowAccess Then

                Try

                    Dim intTotalRecords As Integer = 0
                    Dim intPageSize1 As Integer = oGlobalSettings.CRMPageSize
                    Dim dsCorrespondenceItems As New DataSet
                    Dim strCusMessage As String = String.Empty

                    ' This setup must come before Get_SearchCriteria, which calls CorrectFormat on
                    ' the start and end dates, and before the row loop, which calls DisplayFormat.
                    oTimezoneFormatTools.Culture = strUserCulture
                    oTimezoneFormatTools.Region = oGlobalSettings.Region
                    oTimezoneFormatTools.Timezone = strUserTimezone
                    oTimezoneFormatTools.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    ' Keyword, date and category filters are only built when SearchWithin carried
                    ' a "using|field" pair.
                    If strCustomField <> "" Then
                        MySearchCriteria = Get_SearchCriteria(strKeywords, strCustomField, strSearchWithin, strDateField, strStartDate, strEndDate, strPrimaryCategory, CStr(strSecondaryCategory))
                    End If
                    ' Any non-empty result from Get_SearchCriteria already starts with " WHERE",
                    ' so the record-type test is joined with AND; otherwise it opens its own
                    ' WHERE. MailIn keeps ActionID 2, MailOut keeps 1, 3 and 4, and any other
                    ' RecordType adds no action filter.
                    If MySearchCriteria = "" Then
                        If strRecordType = "MailIn" Then
                            MySearchCriteria = " WHERE (tbl_VCRMCorrespondence.ActionID = 2)"
                        ElseIf strRecordType = "MailOut" Then
                            MySearchCriteria = " WHERE (tbl_VCRMCorrespondence.ActionID IN (1,3,4))"
                        End If
                    Else
                        If strRecordType = "MailIn" Then
                            MySearchCriteria = MySearchCriteria & " AND (tbl_VCRMCorrespondence.ActionID = 2)"
                        ElseIf strRecordType = "MailOut" Then
                            MySearchCriteria = MySearchCriteria & " AND (tbl_VCRMCorrespondence.ActionID IN (1,3,4))"
                        End If
                    End If

                    ' intTotalRecords is passed ByRef and receives the total match count from the
                    ' procedure's output parameter, not the number of rows on this page.
                    dsCorrespondenceItems = Get_Correspondence_By_Page(MySearchCriteria, intUserID, intOrderByID, intPageNum, intPageSize1, intTotalRecords, strCusMessage)


                    oVersaPagingData.versaPagingHeader.TotalRecords = intTotalRecords
                    ' The count is divided as a Double before rounding up: 45 records at page size
                    ' 20 gives 2.25, which becomes 3 pages, and 0 records gives 0 pages.
                    oVersaPagingData.versaPagingHeader.TotalPages = CInt(Math.Ceiling(intTotalRecords / intPageSize1))
                    oVersaPagingData.versaPagingHeader.PageSize = intPageSize1
                    oVersaPagingData.versaPagingHeader.PageNumber = intPageNum
                    ' The setting goes through its string form, so it converts only if that text
                    ' parses as a Boolean, such as "True" or "False".
                    oVersaPagingData.versaPagingHeader.CustomView = CType(oGlobalSettings.EnableCustomViews.ToString, Boolean)
                    oVersaPagingData.versaPagingHeader.SystemMessage = strCusMessage

                    If dsCorrespondenceItems.Tables(0).Rows.Count > 0 Then
                        Dim strResult As String = String.Empty


                        ' Each row becomes one CustomColumns entry. Every branch below adds
                        ' exactly one display value and one width, so position i of both lists
                        ' describes the same column. The order is: ID, contact, organization,
                        ' flag, attachments, icon, subject, name, organization name, action,
                        ' category, last updated. Reordering or skipping an Add shifts every later
                        ' column.
                        For Each r As DataRow In dsCorrespondenceItems.Tables(0).Rows
                            Dim oCustomColumns As New versaPagingData.CustomColumns
                            ' The three ID columns get width "0"; null contact or organization IDs
                            ' become empty strings so the column count stays fixed.
                            oCustomColumns.DisplayValues.Add(CType(r("CorrespondenceID"), Guid).ToString)
                            oCustomColumns.ColumnWidths.Add("0")

                            If Not IsDBNull(r("ContactID")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("ContactID"), Guid).ToString)
                                oCustomColumns.ColumnWidths.Add("0")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("0")
                            End If

                            If Not IsDBNull(r("OrganizationID")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("OrganizationID"), Guid).ToString)
                                oCustomColumns.ColumnWidths.Add("0")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("0")
                            End If

                            ' A null flag or attachment count is shown as "0" rather than left
                            ' empty.
                            If Not IsDBNull(r("Flag")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("Flag"), Integer))
                                oCustomColumns.ColumnWidths.Add("20")
                            Else
                                oCustomColumns.DisplayValues.Add("0")
                                oCustomColumns.ColumnWidths.Add("20")
                            End If

                            If Not IsDBNull(r("NumAttachments")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("NumAttachments"), Integer))
                                oCustomColumns.ColumnWidths.Add("20")
                            Else
                                oCustomColumns.DisplayValues.Add("0")
                                oCustomColumns.ColumnWidths.Add("20")
                            End If

                            ' The icon is chosen as follows. ActionID 2 gives email1 when unread,
                            ' email2 when read, and blank when IsUnread is null. ActionID 1 gives
                            ' sendemail when SendMail is True and sentemail when it is False. Any
                            ' other action, or a null ActionID, gives blank.
                            If Not IsDBNull(r("ActionID")) Then
                                If CType(r("ActionID"), Integer) = 2 Then
                                    If Not IsDBNull(r("IsUnread")) Then
                                        If CType(r("IsUnread"), Boolean) Then
                                            oCustomColumns.DisplayValues.Add("images/email1.png")
                                            oCustomColumns.ColumnWidths.Add("20")
                                        Else
                                            oCustomColumns.DisplayValues.Add("images/email2.png")
                                            oCustomColumns.ColumnWidths.Add("20")
                                        End If
                                    Else
                                        oCustomColumns.DisplayValues.Add("")
                                        oCustomColumns.ColumnWidths.Add("20")
                                    End If
                                ElseIf CType(r("ActionID"), Integer) = 1 And CType(r("SendMail"), Boolean) Then
                                    oCustomColumns.DisplayValues.Add("images/sendemail.png")
                                    oCustomColumns.ColumnWidths.Add("20")
                                ElseIf CType(r("ActionID"), Integer) = 1 And Not CType(r("SendMail"), Boolean) Then
                                    oCustomColumns.DisplayValues.Add("images/sentemail.png")
                                    oCustomColumns.ColumnWidths.Add("20")
                                Else
                                    oCustomColumns.DisplayValues.Add("")
                                    oCustomColumns.ColumnWidths.Add("20")
                                End If
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("20")
                            End If

                            ' Subject takes the "100%" width so it absorbs the space left over by
                            ' the fixed-width columns.
                            If Not IsDBNull(r("Subject")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("Subject"), String))
                                oCustomColumns.ColumnWidths.Add("100%")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("100%")
                            End If

                            If Not IsDBNull(r("FullName")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("FullName"), String))
                                oCustomColumns.ColumnWidths.Add("200")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("200")
                            End If

                            If Not IsDBNull(r("OrgName")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("OrgName"), String))
                                oCustomColumns.ColumnWidths.Add("200")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("200")
                            End If

                            If Not IsDBNull(r("ActionName")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("ActionName"), String))
                                oCustomColumns.ColumnWidths.Add("130")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("130")
                            End If

                            If Not IsDBNull(r("CorrespondenceCategory")) Then
                                oCustomColumns.DisplayValues.Add(CType(r("CorrespondenceCategory"), String))
                                oCustomColumns.ColumnWidths.Add("130")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("130")
                            End If

                            If Not IsDBNull(r("LastUpdated")) Then
                                ' The date goes to a string and back before DisplayFormat applies
                                ' the user timezone set above. The round trip drops fractions of a
                                ' second, because the default Date string has none.
                                oCustomColumns.DisplayValues.Add(oTimezoneFormatTools.DisplayFormat(CType(CType(r("LastUpdated"), Date).ToString, Date), True))
                                oCustomColumns.ColumnWidths.Add("180")
                            Else
                                oCustomColumns.DisplayValues.Add("")
                                oCustomColumns.ColumnWidths.Add("180")
                            End If

                            oVersaPagingData.versaData.Add(oCustomColumns)
                            oCustomColumns = Nothing
                        Next
                    End If

                    ' The helper is released here, so it cannot be used after this point in the
                    ' same request.
                    dsCorrespondenceItems.Dispose()
                    dsCorrespondenceItems = Nothing
                    oTimezoneFormatTools = Nothing

                Catch ex As Exception
                    If AppConfiguration.Debug Then
                        oVersaPagingData.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px"">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>"
                    Else
                        oVersaPagingData.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px"">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>"
                    End If

                End Try
                If oVersaPagingData Is Nothing Then
                    Return NotFound()
                Else
                    Return Ok(Of versaPagingData)(oVersaPagingData)
                End If
            Else
                ' A denied request still returns 200 OK, with empty data and only this message in
                ' the header.
                oVersaPagingData.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=""padding: 4px;"">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</div></span>"

                Return Ok(Of versaPagingData)(oVersaPagingData)
            End If
        End Function


        ''' <summary>
        ''' Returns a one-item list holding "1" on success, an HTML error message if an exception is
        ''' caught, or "Permission denied!" when the token fails.
        ''' </summary>
        <ActionName("MarkRecordAs"), HttpPost()> _
        Public Function MarkRecordAs(ByVal SecurityToken As String) As IHttpActionResult
            Dim result As List(Of String) = New List(Of String)()

            Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
            Dim request As System.Web.HttpRequest = context.Request

            Dim strRecordID As String = Replace(request.Form("RecordID"), "'", "''", 1, -1, CompareMethod.Text)
            ' Maps ContextItem to an action. 1 to 7 store that same number as the flag, 8 stores
            ' flag 0, 9 marks the record unread, 16 marks it read, and 10 sets SendMail True. Any
            ' other value matches no case and still reports "1".
            Dim intContextItem As Integer = CType(request.Form("ContextItem"), Integer)
            Dim blnTicketOpen As Boolean = False

            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect

                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    blnTicketOpen = True
                    Dim UserID As Integer = oSecurityCheck.UserID
                End If
                oSecurityCheck = Nothing
            End If

            If blnTicketOpen Then
                Try
                    Dim strCusMessage As String = String.Empty

                    '1 Priority_Essential 2 Priority_High 3 Priority_Low 4 Priority_Medium 5 Priority_None 6 Priority_Tagged 7 Priority_Intermediate 8 None

                    Select Case intContextItem
                        Case 1, 2, 3, 4, 5, 6, 7
                            ' New Guid throws a FormatException for text that is not a GUID; the
                            ' Catch below turns that into the returned message.
                            Dim oClsCorrespondenceDetails As New AlreRen.belroLor.Library.CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceID = New Guid(strRecordID)}
                            oClsCorrespondenceDetails.SetCorrespondenceFlag(intContextItem)
                            oClsCorrespondenceDetails = Nothing
                        Case 8
                            Dim oClsCorrespondenceDetails As New AlreRen.belroLor.Library.CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceID = New Guid(strRecordID)}
                            oClsCorrespondenceDetails.SetCorrespondenceFlag(0)
                            oClsCorrespondenceDetails = Nothing
                        Case 10
                            Dim oClsCorrespondenceDetails As New AlreRen.belroLor.Library.CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceID = New Guid(strRecordID), .SendMail = True}
                            oClsCorrespondenceDetails.SetCorrespondenceSendStatus()
                            oClsCorrespondenceDetails = Nothing
                        Case 9
                            Dim oClsCorrespondenceDetails As New AlreRen.belroLor.Library.CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceID = New Guid(strRecordID), .IsUnread = True}
                            oClsCorrespondenceDetails.SetCorrespondenceReadStatus()
                            oClsCorrespondenceDetails = Nothing
                        Case 16
                            Dim oClsCorrespondenceDetails As New AlreRen.belroLor.Library.CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceID = New Guid(strRecordID), .IsUnread = False}
                            oClsCorrespondenceDetails.SetCorrespondenceReadStatus()
                            oClsCorrespondenceDetails = Nothing
                    End Select
                    ' Reached after any Select outcome, including a ContextItem that matched no
                    ' case.
                    result.Add("1")
                Catch ex As Exception
                    If AppConfiguration.Debug Then
                        result.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>")
                    Else
                        result.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>")
                    End If
                End Try
            Else
                result.Add("Permission denied!")
            End If

            Return Ok(Of List(Of String))(result)

        End Function


        ''' <summary>
        ''' Runs sp_Get_Correspondences_By_Page with the WHERE fragment, user, sort and paging
        ''' values, and returns its result set. The total match count comes back through the ByRef
        ''' intTotalRecords.
        ''' </summary>
        Public Function Get_Correspondence_By_Page(ByVal strSearchCriteria As String, ByVal intUserID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As DataSet
            Dim oSqlDatabase As New SqlDatabase(strConnect)
            Dim ReturnDataSet As New DataSet
            Dim cmdDB As System.Data.Common.DbCommand

            Dim intSortByID As Integer

            cmdDB = oSqlDatabase.GetStoredProcCommand("sp_Get_Correspondences_By_Page")
            ' An empty criteria string is sent as DBNull rather than as an empty NVarChar.
            If strSearchCriteria = "" Then
                oSqlDatabase.AddInParameter(cmdDB, "ReqCriteria", SqlDbType.NVarChar, DBNull.Value)
            Else
                oSqlDatabase.AddInParameter(cmdDB, "ReqCriteria", SqlDbType.NVarChar, strSearchCriteria)
            End If
            oSqlDatabase.AddInParameter(cmdDB, "UserID", SqlDbType.Int, intUserID)

            ' The sign of intOrderByID carries the direction. 3 gives SortBy 3 with SortOrder 0,
            ' and -3 gives SortBy 3 with SortOrder 1. 0 gives SortBy 0 with SortOrder 1, because
            ' only values above zero select order 0.
            intSortByID = Math.Abs(intOrderByID)
            oSqlDatabase.AddInParameter(cmdDB, "SortBy", SqlDbType.Int, intSortByID)
            If intOrderByID > 0 Then
                oSqlDatabase.AddInParameter(cmdDB, "SortOrder", SqlDbType.Int, 0)
            Else
                oSqlDatabase.AddInParameter(cmdDB, "SortOrder", SqlDbType.Int, 1)
            End If
            ' Page 0 is sent as page 1; other values, including negatives, pass through unchanged.
            oSqlDatabase.AddInParameter(cmdDB, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
            oSqlDatabase.AddInParameter(cmdDB, "PageSize", SqlDbType.Int, intPageSize)

            oSqlDatabase.AddOutParameter(cmdDB, "TotalRecords", SqlDbType.Int, 4)

            ReturnDataSet = oSqlDatabase.ExecuteDataSet(cmdDB)

            ' Output parameter values are only filled once the command has executed, so this read
            ' must follow ExecuteDataSet.
            intTotalRecords = CInt(oSqlDatabase.GetParameterValue(cmdDB, "TotalRecords"))
            cmdDB.Dispose()
            cmdDB = Nothing
            oSqlDatabase = Nothing

            Return ReturnDataSet
        End Function

        ''' <summary>
        ''' Returns "" unless strUsing is numeric. Otherwise it builds a fragment starting with "
        ''' WHERE", from a date range, then a category, then keywords, each later part joined with
        ''' AND. strSecondaryCategory is accepted but not read.
        ''' </summary>
        Public Function Get_SearchCriteria(ByVal strKeywords As String, ByVal strUsing As String, ByVal strSearchWithin As String, ByVal strDateField As String, ByVal strStartDate As String, ByVal strEndDate As String, ByVal strPrimaryCategory As String, ByVal strSecondaryCategory As String) As String
            Dim strSQL As Object
            Dim strSearchString As String = ""

            If IsNumeric(strUsing) Then
                'Date Field
                If IsNumeric(strDateField) Then
                    ' A positive date field ID selects a date column name from
                    ' tbl_VCRMSearchableFields (ParentTypeID 4, FieldTypeID 2). The IsNumeric
                    ' check above means only numeric text is spliced into this query.
                    If CType(strDateField, Integer) > 0 Then
                        Dim oSqlDatabase As New SqlDatabase(strConnect)
                        Dim taskDB As SqlDataReader

                        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 4 AND FieldTypeID = 2  AND SearchWithinID = " & strDateField & " Order By SearchWithinID"

                        taskDB = oSqlDatabase.ExecuteReader(CommandType.Text, CStr(strSQL))
                        Try
                            ' If no row matches the ID, no date filter is added and the later
                            ' parts start their own WHERE.
                            If taskDB.Read Then
                                ' DateDiff in days makes both bounds inclusive by calendar day: a
                                ' non-negative difference from the start and a non-positive
                                ' difference from the end keep records on the end day itself. Only
                                ' the bound that was supplied is applied.
                                If strStartDate <> "" And strEndDate <> "" Then
                                    strStartDate = oTimezoneFormatTools.CorrectFormat(strStartDate, True)
                                    strEndDate = oTimezoneFormatTools.CorrectFormat(strEndDate, True)
                                    strSearchString = " WHERE (DateDiff(d, '" & strStartDate & "', " & CType(taskDB("FieldName"), String) & ") >=0 AND DateDiff(d, '" & strEndDate & "', " & CType(taskDB("FieldName"), String) & ") <=0 ) "

                                ElseIf strStartDate <> "" Then
                                    strStartDate = oTimezoneFormatTools.CorrectFormat(strStartDate, True)
                                    strSearchString = " WHERE (DateDiff(d, '" & strStartDate & "', " & CType(taskDB("FieldName"), String) & ") >=0) "

                                ElseIf strEndDate <> "" Then
                                    strEndDate = oTimezoneFormatTools.CorrectFormat(strEndDate, True)
                                    strSearchString = " WHERE (DateDiff(d, '" & strEndDate & "', " & CType(taskDB("FieldName"), String) & ") <=0 ) "

                                End If
                            End If
                        Finally
                            ' The Finally block closes the reader even when CorrectFormat or a
                            ' field read throws.
                            taskDB.Close()
                        End Try
                        taskDB = Nothing
                        oSqlDatabase = Nothing
                    End If

                End If

                If IsNumeric(strPrimaryCategory) Then
                    If strSearchString <> "" Then
                        ' The category text is converted to Integer before splicing, so the SQL
                        ' only ever holds a whole number; IsNumeric also accepts text like "4.0",
                        ' which becomes 4.
                        strSearchString = strSearchString & " AND (tbl_VCRMCorrespondence.CorrespondenceCategoryID = " & CType(strPrimaryCategory, Integer) & ")"
                    Else
                        strSearchString = " WHERE (tbl_VCRMCorrespondence.CorrespondenceCategoryID = " & CType(strPrimaryCategory, Integer) & ")"
                    End If
                End If

                If strKeywords <> "" Then
                    If strSearchString <> "" Then
                        ' GetKeywords always returns a parenthesized condition, so it can be
                        ' joined with AND or follow WHERE directly.
                        strSearchString = strSearchString & " AND " & GetKeywords(strKeywords, strUsing, strSearchWithin)
                    Else
                        strSearchString = " WHERE " & GetKeywords(strKeywords, strUsing, strSearchWithin)
                    End If
                End If
            End If

            Return strSearchString
        End Function

        ''' <summary>
        ''' Builds a parenthesized OR/AND condition from the keywords and the searchable text fields
        ''' (FieldTypeID 1 or 3). strUsing 0 matches each word with surrounding % wildcards; any
        ''' other value matches the whole keyword string as one LIKE pattern. strSearchWithin 0
        ''' searches every listed field; any other value keeps only fields whose SearchWithinID
        ''' equals it.
        ''' </summary>
        Public Function GetKeywords(ByVal Keywords As String, ByVal strUsing As String, ByVal strSearchWithin As String) As String

            Dim strSQL As String
            Dim intDim As Integer = 0
            Dim strKeyWord As String
            Dim strKeywords As String = Replace(Keywords, "'", "''")
            ' Splitting on spaces and dropping empty pieces means "a  b" gives two words. Input
            ' with no words becomes one empty word, which produces LIKE '%%' conditions in the
            ' word modes.
            Dim str_Split() As String = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If str_Split.Length = 0 Then str_Split = New String() {""}
            Dim strSearchText As Object = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 4 AND FieldTypeID IN (1,3) ORDER BY SearchWithinID, SearchOrder"
            Dim oSqlDatabase As New SqlDatabase(strConnect)
            Dim FieldsDB As DataSet
            ' Rows come sorted by SearchWithinID, then SearchOrder. The grouping logic in the
            ' specific-field branch depends on rows of one field ID arriving in SearchOrder
            ' sequence.
            FieldsDB = oSqlDatabase.ExecuteDataSet(CommandType.Text, CStr(strSearchText))
            Dim intCount As Integer = FieldsDB.Tables(0).Rows.Count
            intDim = UBound(str_Split)
            Dim intColumnID As Integer
            Dim strFieldName As String
            Dim intSearchOrder As Integer = 1
            Dim intOldSearchOrder As Integer = 1

            If intCount > 0 Then

                If CType(strUsing, Integer) = 0 Then 'All Words

                    If CType(strSearchWithin, Integer) = 0 Then ' All Fields
                        ' Every word of every field is joined with Or. With fields A and B and
                        ' keywords "x y", the result is A Like '%x%' Or A Like '%y%' Or B Like
                        ' '%x%' Or B Like '%y%'.
                        For k = 0 To intCount - 1
                            strFieldName = FieldsDB.Tables(0).Rows(k)("FieldName")

                            For j = 0 To intDim
                                strSQL = strSQL & strFieldName & " Like '%" & str_Split(j) & "%' "
                                ' Or is placed between words but not after the last word; when
                                ' there is only one word (intDim 0) no Or is added.
                                If Not j = intDim And Not intDim = 0 Then
                                    strSQL = strSQL & " Or "
                                End If
                            Next

                            If k < intCount - 1 Then
                                strSQL = strSQL & " Or "
                            End If
                        Next

                    Else 'Specific field
                        Dim strCustFields As String = ""
                        ' A "/" splits the keywords into two groups. Words before the slash apply
                        ' to SearchOrder 1 fields, and words after it to later SearchOrder fields.
                        ' The words here are split from the keywords as given, so empty pieces can
                        ' occur; the loops skip them.
                        Dim strCustomField() As String = Split(strKeywords, "/")
                        str_Split = Split(strCustomField(0), " ")
                        intDim = UBound(str_Split)

                        For k = 0 To intCount - 1
                            intColumnID = FieldsDB.Tables(0).Rows(k)("SearchWithinID")
                            strFieldName = FieldsDB.Tables(0).Rows(k)("FieldName")
                            intSearchOrder = FieldsDB.Tables(0).Rows(k)("SearchOrder")

                            If CInt(FieldsDB.Tables(0).Rows(k)("FieldTypeID")) = 3 Then
                                If CType(strSearchWithin, Integer) = intColumnID Then
                                    ' For FieldTypeID 3, a change in SearchOrder closes the
                                    ' current group with ") AND" and switches to the words after
                                    ' the slash. Keywords "x/y", with field F1 at order 1 and F2
                                    ' at order 2, give F1 Like '%x%' ) AND (F2 Like '%y%', which
                                    ' the final wrapping balances.
                                    If intSearchOrder <> intOldSearchOrder Then
                                        strCustFields = strCustFields & ") AND"

                                        If strCustomField.Length > 1 Then
                                            str_Split = Split(strCustomField(1), " ")
                                            intDim = UBound(str_Split)
                                        End If
                                    End If

                                    For j = 0 To intDim
                                        If str_Split(j) <> "" Then
                                            If strCustFields = "" Then
                                                strCustFields = strFieldName & " Like '%" & str_Split(j) & "%' "
                                            Else
                                                ' A fragment ending in "AND" means a new group has
                                                ' just been opened, so the next word starts with "("
                                                ' instead of Or.
                                                If String.Compare(Right(strCustFields, 3), "AND", False) = 0 Then
                                                    strCustFields = strCustFields & " (" & strFieldName & " Like '%" & str_Split(j) & "%' "
                                                Else
                                                    strCustFields = strCustFields & " Or " & strFieldName & " Like '%" & str_Split(j) & "%' "
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Remembering the last SearchOrder makes only a change of
                                    ' order open a new group; several fields with the same order
                                    ' stay OR-joined inside one group.
                                    intOldSearchOrder = intSearchOrder
                                End If
                            Else
                                ' FieldTypeID 1 fields with the chosen ID are OR-joined across all
                                ' words from the part before the slash.
                                If CType(strSearchWithin, Integer) = intColumnID Then
                                    For j = 0 To intDim
                                        If str_Split(j) <> "" Then
                                            If strCustFields = "" Then
                                                strCustFields = strFieldName & " Like '%" & str_Split(j) & "%' "
                                            Else
                                                strCustFields = strCustFields & " Or " & strFieldName & " Like '%" & str_Split(j) & "%' "
                                            End If
                                        End If
                                    Next
                                End If
                            End If


                        Next
                        strSQL = strSQL & strCustFields
                    End If
                Else ' Complete Keyword Search

                    If CType(strSearchWithin, Integer) = 0 Then
                        For k = 0 To intCount - 1
                            strFieldName = FieldsDB.Tables(0).Rows(k)("FieldName")

                            ' No wildcards are added here, so each field must match the whole
                            ' keyword string as a LIKE pattern; only % or _ typed by the user
                            ' widen it.
                            strSQL = strSQL & strFieldName & " LIKE '" & strKeywords & "' "

                            If k < intCount - 1 Then
                                strSQL = strSQL & " Or "
                            End If
                        Next
                    Else 'Specific field
                        Dim strCustFields As String = ""

                        For k = 0 To intCount - 1
                            intColumnID = FieldsDB.Tables(0).Rows(k)("SearchWithinID")
                            strFieldName = FieldsDB.Tables(0).Rows(k)("FieldName")
                            If CType(strSearchWithin, Integer) = intColumnID Then
                                If strCustFields = "" Then
                                    strCustFields = strFieldName & " LIKE '" & strKeywords & "' "
                                Else
                                    strCustFields = strCustFields & " Or "
                                    strCustFields = strCustFields & strFieldName & " LIKE '" & strKeywords & "' "
                                End If
                            End If
                        Next
                        strSQL = strSQL & strCustFields
                    End If
                End If
            End If
            FieldsDB = Nothing
            oSqlDatabase = Nothing

            ' In VB an unassigned String compares equal to "", so both an empty result and one
            ' never built become "1=0", which matches no rows. This happens when no searchable
            ' fields exist or none has the chosen ID.
            If strSQL = "" Then
                strSQL = "1=0"
            End If
            strSQL = "(" & strSQL & ") "

            GetKeywords = strSQL
        End Function
    End Class
End Namespace
