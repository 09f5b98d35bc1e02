' Serves Web API report endpoints that each begin by validating a security token through
' SecurityCheck, then either query SQL Server through Enterprise Library's SqlDatabase or edit a
' board layout stored as XML. The two GET actions build flat lists of name/value entries
' (versaColumnValue.ColumnValue), where each result row adds a fixed sequence of entries, so a
' client recovers rows from the order of the entries. UpdateVersaBoard deserializes a posted JSON
' change, loads the board's XML from tbl_versaBoard, edits one page or report element and writes
' the XML back, or inserts a new board when none is stored. SaveVersaBoardDetails passes its JSON
' body to versaBoardDetails for saving. Every action returns through Ok(...), so denials and
' handled errors are reported inside the payload rather than as HTTP status codes.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.Http
Imports System.Net.Http
Imports System.Web

Imports System.Web.Http.Results

Namespace Controllers
#Region "Reports"
    ''' <summary>
    ''' Under Web API's default activation each request gets a new controller instance, so the
    ''' fields below are rebuilt for every request.
    ''' </summary>
    Public Class ReportController
        Inherits ApiController
#Region "Declarations"
        ' declaration of global settings here
        Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
        ''' <summary>
        ''' Field initializers run in declaration order, so oGlobalSettings must stay above this
        ''' line; moved below it, ConnectionString would be read from Nothing and construction would
        ''' throw.
        ''' </summary>
        Private strConnect As String = oGlobalSettings.ConnectionString
#End Region

        ''' <summary>
        ''' Retrieve the company billable time
        ''' </summary>
        <HttpGet(), ActionName("GetCompanyBillableTime")> _
        Public Function GetCompanyBillableTime(ByVal SecurityToken As String, ByVal CompanyGUIDID As String, ByVal RecordTypeID As Integer) As IHttpActionResult
            ' Returns, for one organization, the number of records entered and the summed
            ' TimeWorked divided by 60, for the current calendar month and week, in the record
            ' family chosen by RecordTypeID. oSqlDatabase stays Nothing and is only used to clear
            ' g_oSqlD at the end.
            Dim oSqlDatabase = Nothing
            Dim blnAllowed As Boolean = False

            ' VB string comparison treats Nothing as equal to "", so a missing token is handled
            ' like an empty one: the check is skipped and blnAllowed stays False.
            If SecurityToken <> "" Then
                Dim oSC = New SecurityCheck
                With oSC
                    .ConnectionString = strConnect
                    ' AndAlso makes UserID read only after CheckSecurityToken returns True; access
                    ' needs both the token check and a positive UserID.
                    If .CheckSecurityToken(SecurityToken) AndAlso .UserID > 0 Then
                        blnAllowed = True
                    End If
                End With
            End If


            ' Every outcome, including denial and no data, is returned in this one container, with
            ' entries in the order they are added.
            Dim objvcv = New versaColumnValue
            Dim ocv As versaColumnValue.ColumnValue

            If blnAllowed Then
                Dim strSQL As String = String.Empty
                ' Only three record types get a query; Contact, ConfigurationItem and any
                ' RecordTypeID matching no case (for example 99) leave strSQL empty and fall
                ' through to the NotFound reply below.
                Select Case RecordTypeID
                    Case enumObjectType.Call
                        ' Each subquery is correlated on the outer organization row, and
                        ' CompanyIDGUID is compared with OrganizationID cast to nvarchar(max), so
                        ' the match is a string comparison. The month filter pairs MONTH with YEAR
                        ' so the same month of last year is excluded, and the week filter pairs
                        ' DatePart(week) with YEAR the same way. The minute sums run over the
                        ' inner join with the audit table, so a record with no audit rows adds
                        ' nothing, and a record with three audit rows contributes three joined
                        ' rows to the SUM. When both operands are integers, the division by 60
                        ' truncates: a total of 150 reports 2.
                        strSQL = "SELECT tbl_VCRMOrganization.Name1 As CompanyName, " & _
                            "(SELECT COUNT(CallID) FROM tbl_Calls WITH (NOLOCK) WHERE tbl_Calls.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND MONTH(tbl_Calls.DateEntered) = MONTH(GETDATE()) AND YEAR(tbl_Calls.DateEntered) = YEAR(GETDATE())) As [TotalRecordsMonth], " & _
                            "(SELECT SUM(TimeWorked) / 60 FROM tbl_Calls WITH (NOLOCK) INNER JOIN tbl_CallAudit WITH (NOLOCK) ON tbl_CallAudit.CallID = tbl_Calls.CallID WHERE tbl_Calls.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND MONTH(tbl_Calls.DateEntered) = MONTH(GETDATE()) AND YEAR(tbl_Calls.DateEntered) = YEAR(GETDATE())) As [TotalMinsMonth], " & _
                            "(SELECT COUNT(CallID) FROM tbl_Calls WITH (NOLOCK) WHERE tbl_Calls.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND DatePart(week, tbl_Calls.DateEntered) = DatePart(week, GETDATE()) AND YEAR(tbl_Calls.DateEntered) = YEAR(GETDATE())) As [TotalRecordsWeek], " & _
                            "(SELECT SUM(TimeWorked) / 60 FROM tbl_Calls WITH (NOLOCK) INNER JOIN tbl_CallAudit WITH (NOLOCK) ON tbl_CallAudit.CallID = tbl_Calls.CallID WHERE tbl_Calls.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND DatePart(week, tbl_Calls.DateEntered) = DatePart(week, GETDATE()) AND YEAR(tbl_Calls.DateEntered) = YEAR(GETDATE())) As [TotalMinsWeek] " & _
                            "FROM tbl_VCRMOrganization " & _
                            "WHERE tbl_VCRMOrganization.OrganizationID = @CompanyGUIDID"

                    ' These are the same four subqueries as the call query, run against
                    ' tbl_Problems and tbl_ProblemAudit; the column aliases are identical so the
                    ' mapping code below reads every family by the same names.
                    Case enumObjectType.Problem
                        strSQL = "SELECT tbl_VCRMOrganization.Name1 As CompanyName, " & _
                            "(SELECT COUNT(ProblemID) FROM tbl_Problems WITH (NOLOCK) WHERE tbl_Problems.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND MONTH(tbl_Problems.DateEntered) = MONTH(GETDATE()) AND YEAR(tbl_Problems.DateEntered) = YEAR(GETDATE())) As [TotalRecordsMonth], " & _
                            "(SELECT SUM(TimeWorked) / 60 FROM tbl_Problems WITH (NOLOCK) INNER JOIN tbl_ProblemAudit WITH (NOLOCK) ON tbl_ProblemAudit.ProblemID = tbl_Problems.ProblemID WHERE tbl_Problems.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND MONTH(tbl_Problems.DateEntered) = MONTH(GETDATE()) AND YEAR(tbl_Problems.DateEntered) = YEAR(GETDATE())) As [TotalMinsMonth], " & _
                            "(SELECT COUNT(ProblemID) FROM tbl_Problems WITH (NOLOCK) WHERE tbl_Problems.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND DatePart(week, tbl_Problems.DateEntered) = DatePart(week, GETDATE()) AND YEAR(tbl_Problems.DateEntered) = YEAR(GETDATE())) As [TotalRecordsWeek], " & _
                            "(SELECT SUM(TimeWorked) / 60 FROM tbl_Problems WITH (NOLOCK) INNER JOIN tbl_ProblemAudit WITH (NOLOCK) ON tbl_ProblemAudit.ProblemID = tbl_Problems.ProblemID WHERE tbl_Problems.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND DatePart(week, tbl_Problems.DateEntered) = DatePart(week, GETDATE()) AND YEAR(tbl_Problems.DateEntered) = YEAR(GETDATE())) As [TotalMinsWeek] " & _
                            "FROM tbl_VCRMOrganization " & _
                            "WHERE tbl_VCRMOrganization.OrganizationID = @CompanyGUIDID"

                    ' These are the same four subqueries again, for tbl_ChangeRequests joined to
                    ' tbl_ChangeRequestAudit, with the same aliases.
                    Case enumObjectType.ChangeRequest
                        strSQL = "SELECT tbl_VCRMOrganization.Name1 As CompanyName, " & _
                            "(SELECT COUNT(ChangeRequestID) FROM tbl_ChangeRequests WITH (NOLOCK) WHERE tbl_ChangeRequests.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND MONTH(tbl_ChangeRequests.DateEntered) = MONTH(GETDATE()) AND YEAR(tbl_ChangeRequests.DateEntered) = YEAR(GETDATE())) As [TotalRecordsMonth], " & _
                            "(SELECT SUM(TimeWorked) / 60 FROM tbl_ChangeRequests WITH (NOLOCK) INNER JOIN tbl_ChangeRequestAudit WITH (NOLOCK) ON tbl_ChangeRequestAudit.ChangeRequestID = tbl_ChangeRequests.ChangeRequestID WHERE tbl_ChangeRequests.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND MONTH(tbl_ChangeRequests.DateEntered) = MONTH(GETDATE()) AND YEAR(tbl_ChangeRequests.DateEntered) = YEAR(GETDATE())) As [TotalMinsMonth], " & _
                            "(SELECT COUNT(ChangeRequestID) FROM tbl_ChangeRequests WITH (NOLOCK) WHERE tbl_ChangeRequests.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND DatePart(week, tbl_ChangeRequests.DateEntered) = DatePart(week, GETDATE()) AND YEAR(tbl_ChangeRequests.DateEntered) = YEAR(GETDATE())) As [TotalRecordsWeek], " & _
                            "(SELECT SUM(TimeWorked) / 60 FROM tbl_ChangeRequests WITH (NOLOCK) INNER JOIN tbl_ChangeRequestAudit WITH (NOLOCK) ON tbl_ChangeRequestAudit.ChangeRequestID = tbl_ChangeRequests.ChangeRequestID WHERE tbl_ChangeRequests.CompanyIDGUID = CAST(tbl_VCRMOrganization.OrganizationID As nvarchar(max)) AND DatePart(week, tbl_ChangeRequests.DateEntered) = DatePart(week, GETDATE()) AND YEAR(tbl_ChangeRequests.DateEntered) = YEAR(GETDATE())) As [TotalMinsWeek] " & _
                            "FROM tbl_VCRMOrganization " & _
                            "WHERE tbl_VCRMOrganization.OrganizationID = @CompanyGUIDID"

                    Case enumObjectType.Contact, enumObjectType.ConfigurationItem
                        ' do nothing, as these types are not supported
                End Select

                ' Returns early with a single NotFound entry, before any database connection is
                ' made.
                If String.IsNullOrEmpty(strSQL) Then
                    ocv = New versaColumnValue.ColumnValue
                    ocv.ColumnName = "NotFound"
                    ocv.ColumnData = "No data to display"
                    objvcv.aw.Add(ocv)
                    Return Ok(objvcv)
                End If

                ' A SqlDatabase is built from the connection string on each call; ExecuteDataSet
                ' opens and closes its own connection, so no connection is left open afterwards.
                Dim g_oSqlD As New SqlDatabase(strConnect)
                Dim ds As New DataSet()

                ' @CompanyGUIDID is the only parameter and appears once, in the outer WHERE; the
                ' subqueries reach it through the correlated organization row.
                Dim cmdSQL As DbCommand = g_oSqlD.GetSqlStringCommand(strSQL)
                ' The organization ID is passed as a parameter rather than concatenated into
                ' strSQL; a Nothing CompanyGUIDID is sent as an empty string instead of DBNull.
                g_oSqlD.AddInParameter(cmdSQL, "@CompanyGUIDID", DbType.String, If(CompanyGUIDID, String.Empty))
                ds = g_oSqlD.ExecuteDataSet(cmdSQL)

                ' The query filters on one OrganizationID, so normally zero or one row comes back;
                ' each row still adds a Company entry followed by four count and minute entries,
                ' in that fixed order.
                If ds.Tables(0).Rows.Count > 0 Then
                    For i As Integer = 0 To ds.Tables(0).Rows.Count - 1

                        ocv = New versaColumnValue.ColumnValue
                        ocv.ColumnName = "Company"
                        ' A NULL company name becomes an empty string in the payload rather than
                        ' DBNull.
                        ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("CompanyName")), "", ds.Tables(0).Rows(i)("CompanyName"))
                        objvcv.aw.Add(ocv)

                        ' The record type is checked again here because the captions differ by
                        ' family; the four values are read from the same aliases in every branch.
                        Select Case RecordTypeID
                            Case enumObjectType.Call
                                ocv = New versaColumnValue.ColumnValue
                                ' The caption takes its record noun from the SysLabels entry keyed
                                ' "SysLabel21", so the displayed wording comes from settings; the
                                ' Problem and ChangeRequest branches follow the same pattern with
                                ' other keys.
                                ocv.ColumnName = "# " & oGlobalSettings.SysLabels("SysLabel21") & " This Month"
                                ' COUNT yields 0 rather than NULL, so this fallback matters mainly
                                ' for the minute sums; CInt rounds a non-integer value to the
                                ' nearest integer, with ties to even, so 2.5 becomes 2.
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalRecordsMonth")), "0", CInt(ds.Tables(0).Rows(i)("TotalRecordsMonth")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "This Month (Mins)"
                                ' SUM returns NULL when no joined audit rows exist this month, so
                                ' this entry reports "0" even when the month's record count is
                                ' positive.
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalMinsMonth")), "0", CInt(ds.Tables(0).Rows(i)("TotalMinsMonth")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "# " & oGlobalSettings.SysLabels("SysLabel21") & " This Week"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalRecordsWeek")), "0", CInt(ds.Tables(0).Rows(i)("TotalRecordsWeek")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "This Week (Mins)"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalMinsWeek")), "0", CInt(ds.Tables(0).Rows(i)("TotalMinsWeek")))
                                objvcv.aw.Add(ocv)

                            Case enumObjectType.Problem
                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "# " & oGlobalSettings.SysLabels("SysLabel36") & " This Month"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalRecordsMonth")), "0", CInt(ds.Tables(0).Rows(i)("TotalRecordsMonth")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "This Month (Mins)"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalMinsMonth")), "0", CInt(ds.Tables(0).Rows(i)("TotalMinsMonth")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "# " & oGlobalSettings.SysLabels("SysLabel36") & " This Week"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalRecordsWeek")), "0", CInt(ds.Tables(0).Rows(i)("TotalRecordsWeek")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "This Week (Mins)"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalMinsWeek")), "0", CInt(ds.Tables(0).Rows(i)("TotalMinsWeek")))
                                objvcv.aw.Add(ocv)

                            Case enumObjectType.ChangeRequest
                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "# " & oGlobalSettings.SysLabels("SysLabel44") & " This Month"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalRecordsMonth")), "0", CInt(ds.Tables(0).Rows(i)("TotalRecordsMonth")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "This Month (Mins)"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalMinsMonth")), "0", CInt(ds.Tables(0).Rows(i)("TotalMinsMonth")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "# " & oGlobalSettings.SysLabels("SysLabel44") & " This Week"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalRecordsWeek")), "0", CInt(ds.Tables(0).Rows(i)("TotalRecordsWeek")))
                                objvcv.aw.Add(ocv)

                                ocv = New versaColumnValue.ColumnValue
                                ocv.ColumnName = "This Week (Mins)"
                                ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("TotalMinsWeek")), "0", CInt(ds.Tables(0).Rows(i)("TotalMinsWeek")))
                                objvcv.aw.Add(ocv)

                            ' These types already returned at the empty-strSQL check, so this
                            ' branch adds nothing.
                            Case enumObjectType.Contact, enumObjectType.ConfigurationItem
                                ' do nothing, not supported
                        End Select
                    Next
                Else
                    ' An organization ID with no matching row gets the same NotFound entry as an
                    ' unsupported record type, so the client cannot tell the two apart.
                    ocv = New versaColumnValue.ColumnValue
                    ocv.ColumnName = "NotFound"
                    ocv.ColumnData = "No data to display"
                    objvcv.aw.Add(ocv)
                End If

                ' Disposing releases the DataSet; assigning oSqlDatabase, which is Nothing, to
                ' g_oSqlD only drops the local reference.
                ds.Dispose()
                g_oSqlD = oSqlDatabase
            Else
                ' Denial is reported as an Error entry inside a normal 200 response, not as an
                ' HTTP error status.
                ocv = New versaColumnValue.ColumnValue
                ocv.ColumnName = "Error"
                ocv.ColumnData = "Permission Denied!"
                objvcv.aw.Add(ocv)
            End If

            Return Ok(objvcv)
        End Function

        ''' <summary>
        ''' Retrieve the number of records per user per queue
        ''' </summary>
        <HttpGet(), ActionName("GetQueueWorkLoad")> _
        Public Function GetQueueWorkLoad(ByVal SecurityToken As String, ByVal QueueID As Integer) As IHttpActionResult
            ' Lists each queue member with counts of their calls, problems and change requests
            ' whose status ID is in the fixed set 1, 2, 4, 5, 7, sorted busiest first. A QueueID
            ' of 0 covers all queues, and a positive QueueID is served only to members of that
            ' queue.
            Dim oSqlDatabase = Nothing
            Dim blnAllowed As Boolean = False

            If SecurityToken <> "" Then
                Dim oSC = New SecurityCheck
                With oSC
                    .ConnectionString = strConnect
                    If .CheckSecurityToken(SecurityToken) AndAlso .UserID > 0 Then
                        blnAllowed = True
                        ' Membership is checked only for positive IDs, so QueueID 0 (all queues)
                        ' and negative values pass with just a valid token.
                        If QueueID > 0 Then
                            ' check if user is a member of the queue, if not do not allow 
                            If Not .IsQueueMember(QueueID) Then
                                blnAllowed = False
                            End If
                        End If
                    End If
                End With
            End If


            Dim objvcv = New versaColumnValue
            Dim ocv As versaColumnValue.ColumnValue

            ' Both a missing or invalid token and a failed membership check lead to the same
            ' queue-membership message in the else branch.
            If blnAllowed Then
                Dim strSQL As String = String.Empty

                ' QueueID is an Integer, so only digits and a minus sign reach the SQL text. With
                ' QueueID 5 each filter reads "(QueueID = 5 OR 5 = 0)", which reduces to QueueID =
                ' 5; with 0 the OR term is true and every queue matches. The counts are correlated
                ' only on UserID, so when QueueID is 0 a user in three queues produces three
                ' identical rows, which DISTINCT collapses into one. ORDER BY may use the
                ' NumCalls, NumProbs and NumRFCs aliases with DISTINCT because they are in the
                ' select list.
                strSQL = "SELECT DISTINCT tbl_Users.FirstName + ' ' + tbl_Users.LastName As FullName, " & _
                        "(SELECT COUNT(CallID) FROM tbl_Calls WITH (NOLOCK) WHERE (tbl_Calls.QueueID = " & QueueID & " OR " & QueueID & " = 0) AND tbl_Calls.UserID = tbl_QueueUsers.UserID AND tbl_Calls.CallStatusID IN (1,2,4,5,7)) As NumCalls, " & _
                        "(SELECT COUNT(ProblemID) FROM tbl_Problems WITH (NOLOCK) WHERE (tbl_Problems.QueueID = " & QueueID & " OR " & QueueID & " = 0) AND tbl_Problems.UserID = tbl_QueueUsers.UserID AND tbl_Problems.ProblemStatusID IN (1,2,4,5,7)) As NumProbs, " & _
                        "(SELECT COUNT(ChangeRequestID) FROM tbl_ChangeRequests WITH (NOLOCK) WHERE (tbl_ChangeRequests.QueueID = " & QueueID & " OR " & QueueID & " = 0) AND tbl_ChangeRequests.UserID = tbl_QueueUsers.UserID AND tbl_ChangeRequests.ChangeRequestStatusID IN (1,2,4,5,7)) As NumRFCs " & _
                        " FROM tbl_QueueUsers WITH (NOLOCK) " & _
                        "INNER JOIN tbl_Users WITH (NOLOCK) ON tbl_Users.UserID = tbl_QueueUsers.UserID " & _
                        " WHERE (tbl_QueueUsers.QueueID = " & QueueID & " OR " & QueueID & " = 0) " & _
                        "ORDER BY NumCalls DESC, NumProbs DESC, NumRFCs DESC"

                ' As in the billable-time query, ExecuteDataSet manages its own connection for
                ' this one call.
                Dim g_oSqlD As New SqlDatabase(strConnect)
                Dim ds As New DataSet()

                ' No parameters are needed because the only input is already embedded as a number.
                ds = g_oSqlD.ExecuteDataSet(CommandType.Text, strSQL)

                If ds.Tables(0).Rows.Count > 0 Then
                    ' Each row adds four entries in order: FullName, then the three counts,
                    ' captioned from the SysLabels keys SysLabel21, SysLabel36 and SysLabel44.
                    For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                        ocv = New versaColumnValue.ColumnValue
                        ocv.ColumnName = "FullName"
                        ' In SQL Server, FirstName + ' ' + LastName is NULL when either part is
                        ' NULL under the default null-concatenation setting, and that case shows
                        ' here as an empty name.
                        ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("FullName")), "", ds.Tables(0).Rows(i)("FullName"))
                        objvcv.aw.Add(ocv)

                        ocv = New versaColumnValue.ColumnValue
                        ocv.ColumnName = "# of " & oGlobalSettings.SysLabels("SysLabel21")
                        ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("NumCalls")), "0", CInt(ds.Tables(0).Rows(i)("NumCalls")))
                        objvcv.aw.Add(ocv)

                        ocv = New versaColumnValue.ColumnValue
                        ocv.ColumnName = "# of " & oGlobalSettings.SysLabels("SysLabel36")
                        ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("NumProbs")), "0", CInt(ds.Tables(0).Rows(i)("NumProbs")))
                        objvcv.aw.Add(ocv)

                        ocv = New versaColumnValue.ColumnValue
                        ocv.ColumnName = "# of " & oGlobalSettings.SysLabels("SysLabel44")
                        ocv.ColumnData = If(IsDBNull(ds.Tables(0).Rows(i)("NumRFCs")), "0", ds.Tables(0).Rows(i)("NumRFCs"))
                        objvcv.aw.Add(ocv)
                    Next
                Else
                    ' An empty result comes back when no tbl_QueueUsers row matches the queue
                    ' filter.
                    ocv = New versaColumnValue.ColumnValue
                    ocv.ColumnName = "NotFound"
                    ocv.ColumnData = "No data to display"
                    objvcv.aw.Add(ocv)
                End If

                ds.Dispose()
                g_oSqlD = oSqlDatabase
            Else
                ' The denial message takes its noun from the SysLabels entry keyed "SysLabel8".
                ocv = New versaColumnValue.ColumnValue
                ocv.ColumnName = "Error"
                ocv.ColumnData = "You are not a member of this " & oGlobalSettings.SysLabels("SysLabel8")
                objvcv.aw.Add(ocv)
            End If

            Return Ok(objvcv)
        End Function


        ''' <summary>
        ''' Applies one edit, chosen by ActionType, to the XML layout stored for a board. ADD_PAGE,
        ''' REM_PAGE and UPDATE_PAGE act on the page numbered PageID; ADD_REPORT, MOVE_REPORT and
        ''' REM_REPORT act on a report element of that page; any other action type updates every
        ''' attribute of the matching report. When no layout is stored for BoardID, a new board
        ''' holding one page with the posted report is inserted, whatever the action type. The reply
        ''' list holds "OK", "OK,&lt;new board ID&gt;" or one error message.
        ''' </summary>
        <HttpPost(), ActionName("UpdateVersaBoard")> _
        Public Function UpdateVersaBoard(ByVal SecurityToken As String) As IHttpActionResult
            Dim lstReturn As New List(Of String)
            Dim blnOK As Boolean = False
            Dim intUserID As Integer = 0

            ' check if User is valid, do security checks
            If SecurityToken <> "" Then
                Dim oSC = New SecurityCheck
                With oSC
                    .ConnectionString = strConnect
                    If .CheckSecurityToken(SecurityToken) Then
                        ' intUserID is kept so it can be written as CreatedBy or LastUpdatedBy
                        ' later.
                        intUserID = .UserID
                        If intUserID > 0 Then
                            ' check user permissions
                            If .IsAdministrator() Then
                                blnOK = True
                            Else
                                If .UserDetails.CanRunAdminReports = True Then
                                    blnOK = True
                                End If
                            End If
                        End If
                    End If
                End With
            End If

            If blnOK Then
                ' The payload is read from the form field versaBoardData through
                ' HttpContext.Current rather than from a bound parameter, so it must arrive as a
                ' form post under ASP.NET hosting.
                Dim strJSON As String = System.Web.HttpContext.Current.Request.Form("versaBoardData")
                ' The raw JSON is written to the trace listeners before it is parsed, so malformed
                ' payloads also appear there.
                System.Diagnostics.Trace.WriteLine("jsonReport: " & strJSON)

                ' deserialize the json
                Dim rd As New versaBoardReport.ReportData
                ' Encoding.Unicode yields UTF-16 little-endian bytes for the serializer to read. A
                ' Nothing strJSON (field absent) makes GetBytes throw ArgumentNullException, and
                ' invalid JSON makes ReadObject throw; neither is inside a Try.
                Using ms As New IO.MemoryStream(System.Text.Encoding.Unicode.GetBytes(strJSON))
                    Dim serializer As New Runtime.Serialization.Json.DataContractJsonSerializer(GetType(versaBoardReport.ReportData))
                    rd = serializer.ReadObject(ms)
                End Using

                ' assign values
                Dim strActionType As String = rd.ActionType
                Dim intBoardID As Integer = rd.BoardID
                ' PageID is a 1-based page position within the layout, not a stored identifier, as
                ' the counting loop below shows.
                Dim intPageID As Integer = rd.PageID
                Dim strPageHeader As String = rd.PageHeader
                Dim strPageFooter As String = rd.PageFooter
                Dim intReportID As Integer = rd.ReportID
                ' OldPosition selects which placement of a report is edited, and NewPosition is
                ' the value written to it.
                Dim strOldPosition As String = rd.OldPosition

                Dim strNewPosition As String = rd.NewPosition
                Dim strEnable3D As String = rd.Enable3D
                Dim strBorderStyle As String = rd.BorderStyle
                Dim strChartType As String = rd.ChartType
                Dim strChartWidth As String = rd.ChartWidth
                Dim strChartHeight As String = rd.ChartHeight
                Dim strChartSeriesColours As String = rd.ChartSeriesColours
                Dim strChartSettings As String = rd.ChartSettings
                Dim strShowHeader As String = rd.ShowHeader
                Dim strShowFooter As String = rd.ShowFooter
                Dim strShowTitle As String = rd.ShowTitle
                Dim strShowHeading As String = rd.ShowHeading
                Dim strShowDescription As String = rd.ShowDescription
                Dim strShowTable As String = rd.ShowTable
                Dim strStartDate As String = rd.StartDate
                Dim strEndDate As String = rd.EndDate
                Dim strParameters As String = rd.Parameters

                Dim strReportBoard As String = String.Empty
                Dim strSQL As String = String.Empty
                Dim oSqlDatabase As New SqlDatabase(strConnect)
                Dim oDataReader As SqlDataReader

                ' intBoardID is an Integer, so the concatenated ID is numeric text; of the
                ' selected row only ReportBoard is read.
                strSQL = "SELECT * FROM tbl_versaBoard WITH (NOLOCK) WHERE versaBoardID = " & intBoardID.ToString
                ' Enterprise Library's ExecuteReader opens a connection that stays open until the
                ' reader is closed below.
                oDataReader = oSqlDatabase.ExecuteReader(CommandType.Text, strSQL)

                ' A missing row and a NULL or empty ReportBoard are treated alike: both take the
                ' new-board branch further down.
                If oDataReader.Read() Then
                    If Not IsDBNull(oDataReader("ReportBoard")) Then
                        strReportBoard = oDataReader("ReportBoard")
                    End If
                End If
                ' Closing the reader here releases its connection before the XML work; the later
                ' update opens a connection of its own.
                oDataReader.Close()
                oDataReader = Nothing

                ' On the editing path the stored layout is parsed, one change is applied in
                ' memory, and the document is written back only if the page and report lookups
                ' succeed.
                If Not String.IsNullOrEmpty(strReportBoard) Then
                    ' found versaBoard
                    Dim xd As New Xml.XmlDocument
                    ' LoadXml throws XmlException on malformed stored XML, and nothing here
                    ' catches it, so the request fails.
                    xd.LoadXml(strReportBoard)
                    Dim intTotalPages As Integer = 0
                    Dim intPageNumber As Integer = 0
                    Dim intThisReportID As Integer = 0
                    Dim strThisPosition As String = String.Empty

                    ' find the current page and make modifications
                    Dim objNodeList As System.Xml.XmlNodeList = xd.GetElementsByTagName("Page")
                    ' Pages are found anywhere in the document by tag name and numbered in
                    ' document order starting at 1.
                    intTotalPages = objNodeList.Count
                    ' Only PageIDs that are too large are clamped: with 3 pages, PageID 5 becomes
                    ' 1. Zero or negative PageIDs are left as they are, match no page, and end in
                    ' the PageID error below.
                    If intPageID > intTotalPages Then
                        ' max page count is intTotalPages, thus default to page 1
                        intPageID = 1
                    End If

                    For Each ele As System.Xml.XmlNode In objNodeList
                        ' When the loop exits early, intPageNumber stays at the matched page; when
                        ' nothing matches, it ends equal to the page count. The check after the
                        ' loop relies on this.
                        intPageNumber += 1
                        If intPageNumber = intPageID Then
                            ' Page actions never set intThisReportID, so they must be sent with
                            ' ReportID 0; any other ReportID makes the check after the loop report
                            ' a missing report, and nothing is saved.
                            If strActionType = "ADD_PAGE" Then
                                ' add the new section here
                                Dim ele2 As Xml.XmlNode = xd.CreateElement("Page")
                                Dim attPageHeader As Xml.XmlAttribute = xd.CreateAttribute("header")
                                attPageHeader.InnerXml = ""
                                ele2.Attributes.Append(attPageHeader)

                                Dim attPageFooter As Xml.XmlAttribute = xd.CreateAttribute("footer")
                                attPageFooter.InnerXml = ""
                                ele2.Attributes.Append(attPageFooter)

                                ' add the new page after the currently selected page
                                ele.ParentNode.InsertAfter(ele2, ele)
                                ' The list from GetElementsByTagName reflects later changes to the
                                ' document, so without this exit the page just inserted would be
                                ' visited next.
                                Exit For
                            ElseIf strActionType = "REM_PAGE" Then
                                ' remove the current page
                                xd.ChildNodes(0).RemoveChild(ele)
                                ' The page is removed from the document's first child node, which
                                ' is the root element when the stored XML starts with it directly.
                                Exit For
                            ElseIf strActionType = "UPDATE_PAGE" Then
                                ' update the current page properties
                                If Not IsNothing(ele.Attributes("header")) Then
                                    ' HtmlDecode turns entity text such as "&lt;b&gt;" into "<b>"
                                    ' before storing it, and XmlDocument escapes it again when
                                    ' OuterXml is written. A header or footer attribute missing
                                    ' from an older page is created.
                                    ele.Attributes("header").Value = HttpUtility.HtmlDecode(strPageHeader)
                                Else
                                    Dim attPageHeader As Xml.XmlAttribute = xd.CreateAttribute("header")
                                    attPageHeader.Value = HttpUtility.HtmlDecode(strPageHeader)
                                    ele.Attributes.Append(attPageHeader)
                                End If

                                If Not IsNothing(ele.Attributes("footer")) Then
                                    ele.Attributes("footer").Value = HttpUtility.HtmlDecode(strPageFooter)
                                Else
                                    Dim attPageFooter As Xml.XmlAttribute = xd.CreateAttribute("footer")
                                    attPageFooter.Value = HttpUtility.HtmlDecode(strPageFooter)
                                    ele.Attributes.Append(attPageFooter)
                                End If

                                Exit For

                            Else
                                ' Every action type other than the three page actions lands here
                                ' and is applied to a report element of the matched page.
                                Dim eleReport As Xml.XmlNode
                                Dim attReport As Xml.XmlAttribute

                                If strActionType = "ADD_REPORT" Then
                                    ' add new report to this page
                                    intThisReportID = intReportID
                                    ' ADD_REPORT sets intThisReportID first so the not-found check
                                    ' after the loop passes. The new element is appended as the
                                    ' page's last child, with no check for a report already at the
                                    ' same position.
                                    eleReport = xd.CreateElement("Report")

                                    attReport = xd.CreateAttribute("reportid")
                                    ' Assigning the Integer to Value converts it to decimal text,
                                    ' so 12 becomes "12".
                                    attReport.Value = intReportID
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("position")
                                    attReport.Value = strNewPosition
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("enable3d")
                                    attReport.Value = strEnable3D
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("borderstyle")
                                    attReport.Value = strBorderStyle
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("charttype")
                                    attReport.Value = strChartType
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("chartseriescolours")
                                    attReport.Value = strChartSeriesColours
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("chartsettings")
                                    attReport.Value = strChartSettings
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("chartwidth")
                                    attReport.Value = strChartWidth
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("chartheight")
                                    attReport.Value = strChartHeight
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("startdate")
                                    attReport.Value = strStartDate
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("enddate")
                                    attReport.Value = strEndDate
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("showheader")
                                    attReport.Value = strShowHeader
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("showfooter")
                                    attReport.Value = strShowFooter
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("showtitle")
                                    attReport.Value = strShowTitle
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("showheading")
                                    attReport.Value = strShowHeading
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("showdescription")
                                    attReport.Value = strShowDescription
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("showtable")
                                    attReport.Value = strShowTable
                                    eleReport.Attributes.Append(attReport)

                                    attReport = xd.CreateAttribute("params")
                                    attReport.Value = strParameters
                                    eleReport.Attributes.Append(attReport)

                                    ' append report to page
                                    ele.AppendChild(eleReport)
                                Else
                                    ' if reportid already exists on this page then move it to the new position, if REM_REPORT then remove from page
                                    Dim objReportNodeList = ele.ChildNodes
                                    ' Only the page's direct children are searched, and only
                                    ' elements named Report, compared without regard to case.
                                    For Each eleReport In objReportNodeList
                                        If String.Compare(eleReport.Name, "Report", True) = 0 Then
                                            ' The reportid and position attributes are found by
                                            ' name without regard to case; CInt throws if the
                                            ' reportid text is not numeric.
                                            For Each attReport In eleReport.Attributes
                                                If String.Compare(attReport.Name, "reportid", True) = 0 Then
                                                    intThisReportID = CInt(attReport.InnerXml)
                                                End If

                                                If String.Compare(attReport.Name, "position", True) = 0 Then
                                                    strThisPosition = attReport.InnerXml
                                                End If
                                            Next

                                            ' Both the ID and OldPosition must match, so a report
                                            ' placed twice on a page is addressed by its position:
                                            ' for reportid 7 at positions "A1" and "B2",
                                            ' OldPosition "B2" edits only the second.
                                            If intThisReportID = intReportID And strThisPosition = strOldPosition Then
                                                ' found report, now modify
                                                If strActionType = "MOVE_REPORT" Then
                                                    ' move report to new position
                                                    If Not IsNothing(eleReport.Attributes("position")) Then
                                                        ' MOVE_REPORT changes only the position; every other
                                                        ' stored attribute is kept.
                                                        eleReport.Attributes("position").Value = strNewPosition
                                                    Else
                                                        attReport = xd.CreateAttribute("position")
                                                        attReport.Value = strNewPosition
                                                        eleReport.Attributes.Append(attReport)
                                                    End If
                                                ElseIf strActionType = "REM_REPORT" Then
                                                    ' remove report element
                                                    ele.RemoveChild(eleReport)
                                                Else
                                                    ' update report
                                                    If Not IsNothing(eleReport.Attributes("position")) Then
                                                        ' The update path overwrites every attribute with
                                                        ' the posted value and creates any that are missing,
                                                        ' so the client has to resend every field, not only
                                                        ' the changed ones.
                                                        eleReport.Attributes("position").Value = strNewPosition
                                                    Else
                                                        attReport = xd.CreateAttribute("position")
                                                        attReport.Value = strNewPosition
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("enable3d")) Then
                                                        eleReport.Attributes("enable3d").Value = strEnable3D
                                                    Else
                                                        attReport = xd.CreateAttribute("enable3d")
                                                        attReport.Value = strEnable3D
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("borderstyle")) Then
                                                        eleReport.Attributes("borderstyle").Value = strBorderStyle
                                                    Else
                                                        attReport = xd.CreateAttribute("borderstyle")
                                                        attReport.Value = strBorderStyle
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("charttype")) Then
                                                        eleReport.Attributes("charttype").Value = strChartType
                                                    Else
                                                        attReport = xd.CreateAttribute("charttype")
                                                        attReport.Value = strChartType
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("chartseriescolours")) Then
                                                        eleReport.Attributes("chartseriescolours").Value = strChartSeriesColours
                                                    Else
                                                        attReport = xd.CreateAttribute("chartseriescolours")
                                                        attReport.Value = strChartSeriesColours
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("chartsettings")) Then
                                                        eleReport.Attributes("chartsettings").Value = strChartSettings
                                                    Else
                                                        attReport = xd.CreateAttribute("chartsettings")
                                                        attReport.Value = strChartSettings
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("chartwidth")) Then
                                                        eleReport.Attributes("chartwidth").Value = strChartWidth
                                                    Else
                                                        attReport = xd.CreateAttribute("chartwidth")
                                                        attReport.Value = strChartWidth
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("chartheight")) Then
                                                        eleReport.Attributes("chartheight").Value = strChartHeight
                                                    Else
                                                        attReport = xd.CreateAttribute("chartheight")
                                                        attReport.Value = strChartHeight
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("startdate")) Then
                                                        eleReport.Attributes("startdate").Value = strStartDate
                                                    Else
                                                        attReport = xd.CreateAttribute("startdate")
                                                        attReport.Value = strStartDate
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("enddate")) Then
                                                        eleReport.Attributes("enddate").Value = strEndDate
                                                    Else
                                                        attReport = xd.CreateAttribute("enddate")
                                                        attReport.Value = strEndDate
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("showheader")) Then
                                                        eleReport.Attributes("showheader").Value = strShowHeader
                                                    Else
                                                        attReport = xd.CreateAttribute("showheader")
                                                        attReport.Value = strShowHeader
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("showfooter")) Then
                                                        eleReport.Attributes("showfooter").Value = strShowFooter
                                                    Else
                                                        attReport = xd.CreateAttribute("showfooter")
                                                        attReport.Value = strShowFooter
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("showtitle")) Then
                                                        eleReport.Attributes("showtitle").Value = strShowTitle
                                                    Else
                                                        attReport = xd.CreateAttribute("showtitle")
                                                        attReport.Value = strShowTitle
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("showheading")) Then
                                                        eleReport.Attributes("showheading").Value = strShowHeading
                                                    Else
                                                        attReport = xd.CreateAttribute("showheading")
                                                        attReport.Value = strShowHeading
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("showdescription")) Then
                                                        eleReport.Attributes("showdescription").Value = strShowDescription
                                                    Else
                                                        attReport = xd.CreateAttribute("showdescription")
                                                        attReport.Value = strShowDescription
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("showtable")) Then
                                                        eleReport.Attributes("showtable").Value = strShowTable
                                                    Else
                                                        attReport = xd.CreateAttribute("showtable")
                                                        attReport.Value = strShowTable
                                                        eleReport.Attributes.Append(attReport)
                                                    End If

                                                    If Not IsNothing(eleReport.Attributes("params")) Then
                                                        eleReport.Attributes("params").Value = strParameters
                                                    Else
                                                        attReport = xd.CreateAttribute("params")
                                                        attReport.Value = strParameters
                                                        eleReport.Attributes.Append(attReport)
                                                    End If
                                                End If

                                                ' Leaving the report loop here keeps intThisReportID
                                                ' set, which marks success for the check after the
                                                ' page loop; after REM_REPORT it also stops
                                                ' enumerating the child list that was just changed.
                                                Exit For
                                            End If
                                            ' The reset after each non-matching report means that,
                                            ' if no report matches, intThisReportID ends at 0 and
                                            ' the not-found error is raised.
                                            intThisReportID = 0
                                        End If
                                    Next
                                End If
                                ' Report actions end the page loop after the matched page, whether
                                ' or not a report was found.
                                Exit For
                            End If
                        End If
                    Next

                    ' Reached when no page matched: either PageID was zero or negative, or the
                    ' layout had no pages while PageID was nonzero.
                    If intPageNumber <> intPageID Then
                        ' error page could not be found
                        lstReturn.Add("Unable to find PageID (" & intPageID.ToString & ") in versaBoard")
                    ElseIf intThisReportID = 0 And intReportID <> 0 Then
                        ' With no pages and PageID 0, the first check passes, so ReportID decides:
                        ' a nonzero ID gives this error, and zero saves the layout unchanged.
                        lstReturn.Add("Unable to find ReportID (" & intReportID.ToString & ") for PageID (" & intPageID.ToString & ") in versaBoard")
                    Else
                        ' The whole document is serialized again and saved; the XML is passed as a
                        ' parameter, while the user and board IDs are concatenated as digits.
                        strReportBoard = xd.OuterXml
                        strSQL = "UPDATE tbl_versaBoard SET ReportBoard = @ReportBoard, LastUpdatedBy = " & intUserID.ToString & ",LastUpdated = GETDATE() WHERE versaBoardID = " & intBoardID.ToString
                        Dim cmdUpdate As DbCommand = oSqlDatabase.GetSqlStringCommand(strSQL)
                        oSqlDatabase.AddInParameter(cmdUpdate, "@ReportBoard", DbType.String, strReportBoard)
                        oSqlDatabase.ExecuteNonQuery(cmdUpdate)
                        lstReturn.Add("OK")
                    End If
                Else
                    ' versaBoard is new
                    strReportBoard = "<versaBoard>" & vbCrLf & vbTab & "<Page header=" & Chr(34) & Chr(34) & " footer=" & Chr(34) & Chr(34) & ">" & vbCrLf & vbTab & vbTab
                    ' now add the report xml code on the first page
                    strReportBoard &= "<Report reportid=" & Chr(34) & intReportID & Chr(34) & " position=" & Chr(34) & XmlAttributeText(strNewPosition) & Chr(34)

                    ' Each attribute value is escaped with XmlAttributeText because this XML is
                    ' built as text; reportid is an Integer and needs no escaping.
                    strReportBoard &= " borderstyle=" & Chr(34) & XmlAttributeText(strBorderStyle) & Chr(34)
                    strReportBoard &= " charttype=" & Chr(34) & XmlAttributeText(strChartType) & Chr(34)
                    strReportBoard &= " chartseriescolours=" & Chr(34) & XmlAttributeText(strChartSeriesColours) & Chr(34)
                    strReportBoard &= " chartsettings=" & Chr(34) & XmlAttributeText(strChartSettings) & Chr(34)
                    strReportBoard &= " enable3d=" & Chr(34) & XmlAttributeText(strEnable3D) & Chr(34)
                    strReportBoard &= " chartwidth=" & Chr(34) & XmlAttributeText(strChartWidth) & Chr(34)
                    strReportBoard &= " chartheight=" & Chr(34) & XmlAttributeText(strChartHeight) & Chr(34)
                    strReportBoard &= " showtitle=" & Chr(34) & XmlAttributeText(strShowTitle) & Chr(34)
                    strReportBoard &= " showheading=" & Chr(34) & XmlAttributeText(strShowHeading) & Chr(34)
                    strReportBoard &= " showheader=" & Chr(34) & XmlAttributeText(strShowHeader) & Chr(34)
                    strReportBoard &= " showdescription=" & Chr(34) & XmlAttributeText(strShowDescription) & Chr(34)
                    strReportBoard &= " showtable=" & Chr(34) & XmlAttributeText(strShowTable) & Chr(34)
                    strReportBoard &= " startdate=" & Chr(34) & XmlAttributeText(strStartDate) & Chr(34)
                    strReportBoard &= " enddate=" & Chr(34) & XmlAttributeText(strEndDate) & Chr(34)

                    strReportBoard &= " params=" & Chr(34) & XmlAttributeText(strParameters) & Chr(34)


                    ' The report element is self-closed, then the page and root are closed, giving
                    ' one page that holds one report; PageID and ActionType play no part in this
                    ' branch.
                    strReportBoard &= " />" & vbCrLf
                    strReportBoard &= vbTab & "</Page>" & vbCrLf & "</versaBoard>"


                    ' SELECT @@IDENTITY ... FROM tbl_versaBoard returns the same new ID once for
                    ' every row in the table, so reading the first row is enough; @@IDENTITY is
                    ' the last identity value generated on this connection in any scope.
                    strSQL = "INSERT INTO tbl_versaBoard (ReportBoard, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated, AllowPublic, Status) " & _
                        " Values (@ReportBoard, " & intUserID.ToString & ", " & intUserID.ToString & ", GETDATE(), GETDATE(), 0, 0);SELECT @@IDENTITY As versaBoardID FROM tbl_versaBoard"

                    Dim cmdInsert As DbCommand = oSqlDatabase.GetSqlStringCommand(strSQL)
                    oSqlDatabase.AddInParameter(cmdInsert, "@ReportBoard", DbType.String, strReportBoard)
                    ' The INSERT runs first in the batch, and the reader receives the result set
                    ' of the SELECT that follows it.
                    oDataReader = oSqlDatabase.ExecuteReader(cmdInsert)
                    If oDataReader.Read() Then
                        If Not IsDBNull(oDataReader("versaBoardID")) Then
                            ' If no row is read or the value is NULL, intBoardID keeps the posted
                            ' value, and that value is what the reply carries.
                            intBoardID = CInt(oDataReader("versaBoardID"))
                        End If
                    End If

                    oDataReader.Close()
                    oDataReader = Nothing

                    ' The reply puts the new ID after a comma, for example "OK,42", so the client
                    ' can send later edits to this board.
                    lstReturn.Add("OK," & intBoardID.ToString)
                End If

                Return Ok(lstReturn)
            Else
                ' Denial is a normal Ok response whose list holds an HTML-formatted message.
                lstReturn.Add("Permission Denied<br /><br />You do not have permission to save this report.")
                Return Ok(lstReturn)
            End If
        End Function

        ''' <summary>
        ''' Save the versaBoard details
        ''' </summary>
        <HttpPost(), ActionName("SaveVersaBoardDetails")> _
        Public Function SaveVersaBoardDetails(ByVal SecurityToken As String, ByVal httpReq As HttpRequestMessage) As IHttpActionResult
            ' Uses the same administrator or admin-report permission rule as UpdateVersaBoard,
            ' reads the raw request body as JSON, and passes deserializing and saving to
            ' versaBoardDetails, stamping the caller's user ID as LastUpdatedBy.
            Dim lstReturn As New List(Of String)
            Dim blnOK As Boolean = False
            Dim intUserID As Integer = 0

            ' check if User is valid, do security checks
            If SecurityToken <> "" Then
                Dim oSC = New SecurityCheck
                With oSC
                    .ConnectionString = strConnect
                    If .CheckSecurityToken(SecurityToken) Then
                        intUserID = .UserID
                        If intUserID > 0 Then
                            ' check user permissions
                            If .IsAdministrator() Then
                                blnOK = True
                            Else
                                If .UserDetails.CanRunAdminReports = True Then
                                    blnOK = True
                                End If
                            End If
                        End If
                    End If
                End With
            End If

            If blnOK Then
                ' .Result blocks the request thread until the body has been read; this read is
                ' outside the Try, so a failure here is not turned into a message.
                Dim strJSON As String = httpReq.Content.ReadAsStringAsync().Result()

                Try
                    ' The instance is created only to call DeserializeFromJsonObject, which
                    ' returns the object that is actually saved.
                    Dim objvbd = New versaBoardDetails(strConnect)

                    ' deserialize the json
                    Dim vbd As versaBoardDetails = objvbd.DeserializeFromJsonObject(strJSON)
                    ' Set after deserializing, so the caller's ID replaces any LastUpdatedBy value
                    ' in the JSON.
                    vbd.LastUpdatedBy = intUserID
                    vbd.SetVersaBoardDetails(strConnect)

                    lstReturn.Add("OK")
                Catch ex As Exception
                    ' Any failure while deserializing or saving is caught and returned as text in
                    ' the list, with a 200 status.
                    lstReturn.Add("An error has occurred - " & ex.Message)
                End Try
            Else
                lstReturn.Add("Permission Denied!<br /><br />You do not have rights to save this versaBoard.")
            End If

            Return Ok(lstReturn)
        End Function

        ''' <summary>
        ''' Generate the specific chart for the reporting dashboard
        ''' </summary>
        <HttpPost(), ActionName("GenerateReportingDashboardChart")> _
        Public Function GenerateReportingDashboardChart(ByVal SecurityToken As String, ByVal httpReq As HttpRequestMessage) As IHttpActionResult
            ' Validates the token and reads the user's report permissions, then returns the empty
            ' list whatever the outcome of the checks.
            Dim lstReturn As New List(Of String)
            Dim blnOK As Boolean = False

            If SecurityToken <> "" Then
                Dim oSC = New SecurityCheck
                With oSC
                    .ConnectionString = strConnect
                    If .CheckSecurityToken(SecurityToken) Then
                        If .UserID > 0 Then
                            ' User is valid, check permissions
                            blnOK = True
                            Dim blnAllowReport As Boolean = .UserDetails.CanRunReports
                            Dim blnAllowAdminReport As Boolean = .UserDetails.CanRunAdminReports
                        End If
                    End If
                End With
            End If

            Return Ok(lstReturn)
        End Function

        ''' <summary>
        ''' Escapes text for use inside a quoted XML attribute: SecurityElement.Escape replaces
        ''' &lt;, &gt;, &amp;, " and ' with entities, so a"b becomes a&amp;quot;b, and Nothing
        ''' becomes an empty string instead of throwing.
        ''' </summary>
        Private Shared Function XmlAttributeText(ByVal strValue As String) As String
            Return If(strValue Is Nothing, String.Empty, System.Security.SecurityElement.Escape(strValue))
        End Function

    End Class
#End Region

End Namespace
