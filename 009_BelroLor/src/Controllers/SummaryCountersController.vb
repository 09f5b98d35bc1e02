' Returns the dashboard summary counters for one record type as a serialized counter list. The
' action first validates the security token, which fills the user fields that feed the stored
' procedure parameters. It then picks a stored procedure from RecordTypeID and the
' EnableCustomViews setting and runs it. Each column of the first result row becomes one counter:
' the column name is the label, the cell is the formatted value, and a mode string is chosen from
' PageMode and the column's position. A denied token or a failure is reported through
' SystemMessage as HTML inside a normal OK response, not through an HTTP error status.
Imports System.Collections
Imports System.Data
Imports System.Linq
Imports System.Net.Http
Imports System.Web.Http
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web

Namespace Controllers
    Public Class SummaryCountersController
        Inherits System.Web.Http.ApiController

        ''' <summary>
        ''' Read when the controller is constructed; the same connection string serves both the
        ''' token check and the SqlDatabase that runs the counter procedure.
        ''' </summary>
        Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
        ''' <summary>
        ''' Only EnableCustomViews is read from these settings here; it switches every record type
        ''' between the standard and the custom summary procedure.
        ''' </summary>
        Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
        ''' <summary>
        ''' Stays -1 unless the token check succeeds; it is passed to the procedures as ReqUserID,
        ''' and that call only happens after a successful check.
        ''' </summary>
        Dim intUserID As Integer = -1
        ''' <summary>
        ''' Filled from UserDetails.UserTimezone when the token check succeeds.
        ''' </summary>
        Dim strUserTimezone As String = String.Empty
        ''' <summary>
        ''' Filled from UserDetails.UserRegion when the token check succeeds.
        ''' </summary>
        Dim strUserCulture As String = String.Empty

        ''' <summary>
        ''' Web API binds simple-typed parameters such as these three from the query string by
        ''' default, and the action is selected by this ActionName.
        ''' </summary>
        <ActionName("GetSummaryCounters"), HttpGet()>
        Public Function GetSummaryCounters(ByVal SecurityToken As String, ByVal RecordTypeID As Integer, ByVal PageMode As Integer) As System.Web.Http.IHttpActionResult
            ' Assigned only inside the four Select Case branches below; for any other RecordTypeID
            ' it is still Nothing when ExecuteDataSet runs, and any exception from that goes to
            ' the Catch block.
            Dim cmd As Common.DbCommand
            ' Gates all database work; it becomes True only after CheckSecurityToken returns True.
            Dim blnSecure As Boolean = False
            Dim oUtils As New AlreRen.belroLor.Library.utils1
            ' Only the task list procedure (RecordTypeID 99) receives the email, as ReqUserEmail.
            Dim strUserEmail As String = String.Empty

            ' VB string comparison treats Nothing as equal to "", so a missing token also skips
            ' the check and leads to the Permission Denied message.
            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck()
                oSecurityCheck.ConnectionString = strConnect

                ' The user ID, email, timezone and region are copied only on success, so a failed
                ' check leaves intUserID at -1 and blnSecure False.
                If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = oSecurityCheck.UserID
                    strUserEmail = oSecurityCheck.UserDetails.Email
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    blnSecure = True
                End If

                oSecurityCheck = Nothing
            End If

            ' Created before the security branch so that every path, whether denied, failed or
            ' successful, returns this object through Ok.
            Dim oCounterData As New versaCounterData

            If blnSecure = True Then
                Try
                    Dim strSystemMessage As String = String.Empty
                    ' This is the Enterprise Library SQL Server database wrapper; it builds the
                    ' stored procedure command and executes it into a DataSet.
                    Dim oData As New SqlDatabase(strConnect)
                    Dim i As Integer = 0
                    Dim ds As New DataSet
                    Dim oCounter As versaCounterData.CounterData

                    ' Recognised record types are 1 (calls), 4 (problems), 8 (change requests) and
                    ' 99 (task list); each branch sets ReqPageMode and ReqUserID the same way.
                    Select Case RecordTypeID
                        Case 1
                            ' Get "Call" counts
                            If oGlobalSettings.EnableCustomViews = True Then
                                cmd = oData.GetStoredProcCommand("sp_Get_Custom_Dashboard_Call_Count_Summary")
                            Else
                                cmd = oData.GetStoredProcCommand("sp_Get_Dashboard_Call_Count_Summary")
                            End If
                            oData.AddInParameter(cmd, "ReqPageMode", SqlDbType.Int, PageMode)
                            oData.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)
                        Case 4
                            ' Get "Problem" counts
                            If oGlobalSettings.EnableCustomViews = True Then
                                cmd = oData.GetStoredProcCommand("sp_Get_Custom_Dashboard_Problem_Count_Summary")
                            Else
                                cmd = oData.GetStoredProcCommand("sp_Get_Dashboard_Problem_Count_Summary")
                            End If
                            oData.AddInParameter(cmd, "ReqPageMode", SqlDbType.Int, PageMode)
                            oData.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)
                        Case 8
                            ' Get "Change Request" counts
                            If oGlobalSettings.EnableCustomViews = True Then
                                cmd = oData.GetStoredProcCommand("sp_Get_Custom_Dashboard_ChangeRequest_Count_Summary")
                            Else
                                cmd = oData.GetStoredProcCommand("sp_Get_Dashboard_ChangeRequest_Count_Summary")
                            End If
                            oData.AddInParameter(cmd, "ReqPageMode", SqlDbType.Int, PageMode)
                            oData.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)
                        Case 99
                            ' Get "Task List" counts
                            If oGlobalSettings.EnableCustomViews = True Then
                                cmd = oData.GetStoredProcCommand("sp_Get_Custom_Dashboard_Task_Count_Summary")
                            Else
                                cmd = oData.GetStoredProcCommand("sp_Get_Dashboard_Task_Count_Summary")
                            End If
                            oData.AddInParameter(cmd, "ReqPageMode", SqlDbType.Int, PageMode)
                            oData.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)
                            ' The task list branch is the only one that adds a third parameter,
                            ' the email of the authenticated user.
                            oData.AddInParameter(cmd, "ReqUserEmail", SqlDbType.NVarChar, strUserEmail)
                    End Select

                    i = 0
                    ds = New DataSet()
                    ' The earlier empty DataSet is replaced by the one ExecuteDataSet returns;
                    ' only its first table is read.
                    ds = oData.ExecuteDataSet(cmd)

                    ' Only row 0 is read, and each column is one counter. If the procedure returns
                    ' no rows, the list stays empty, no message is set, and cmd is not disposed.
                    If ds.Tables(0).Rows.Count > 0 Then
                        ' The column index, not the column name, decides which mode string a
                        ' counter gets, so the procedures' column order must match the cases
                        ' below.
                        For i = 0 To ds.Tables(0).Columns.Count - 1
                            ' A NULL cell does not use the mode mapping; the Else branch gives it
                            ' value 0 and mode "-1".
                            If IsDBNull(ds.Tables(0).Rows(0).Item(i)) = False Then
                                oCounter = New versaCounterData.CounterData
                                oCounter.CounterLabel = ds.Tables(0).Columns(i).ColumnName
                                ' CInt rounds to the nearest integer, with halves going to even,
                                ' and FormatNumber then prints it with no decimals and the current
                                ' culture's grouping; for example, 1234.6 becomes 1235, shown as
                                ' "1,235" under an en-US culture.
                                oCounter.CounterValue = FormatNumber(CInt(ds.Tables(0).Rows(0).Item(i)), 0, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                                ' For the task list, PageMode 1 gives "0,<code>", PageMode 2 gives
                                ' "-1", and any other PageMode gives "-1,<code>". The codes are
                                ' 101, 4, 100, 200, 201, 10 and 11 for columns 0 through 6.
                                If RecordTypeID = 99 Then
                                    ' Task List counter assignments
                                    Select Case i
                                        ' Example: column 0 with PageMode 3 falls through both If
                                        ' tests and gets "-1,101". Columns past index 6 match no
                                        ' case and keep whatever CounterMode a new CounterData
                                        ' starts with.
                                        Case 0 ' All Open Tasks
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,101"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,101"
                                                End If
                                            End If
                                        Case 1 ' Assigned To Me
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,4"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,4"
                                                End If
                                            End If
                                        Case 2 ' Watch List
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,100"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,100"
                                                End If
                                            End If
                                        Case 3 ' My Team
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,200"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,200"
                                                End If
                                            End If
                                        Case 4 ' Team Watch List
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,201"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,201"
                                                End If
                                            End If
                                        Case 5 ' All Personal
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,10"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,10"
                                                End If
                                            End If
                                        Case 6 ' Personal Watch List
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,11"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "-1,11"
                                                End If
                                            End If
                                    End Select
                                Else
                                    ' For calls, problems and change requests, PageMode 1 and all
                                    ' other non-2 modes use different code sets, while PageMode 2
                                    ' always yields "-1". For example, column 2 with PageMode 0
                                    ' gets "54" and with PageMode 1 gets "1".
                                    Select Case i
                                        ' Column 0 gets "10,101" in page mode 1 and the single
                                        ' code "53" otherwise.
                                        Case 0 ' All Assigned To
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "10,101"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "53"
                                                End If
                                            End If
                                        ' Columns 1, 5 and 6 follow a "0,x" and "50,x" pattern,
                                        ' with x being 1, 4 and 5.
                                        Case 1 ' My Watch List
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,1"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "50,1"
                                                End If
                                            End If
                                        Case 2 ' As Originator
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "1"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "54"
                                                End If
                                            End If
                                        ' Columns 3 and 4 use single codes: 2 and 3 in page mode
                                        ' 1, and 51 and 52 otherwise.
                                        Case 3 ' My Team
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "2"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "51"
                                                End If
                                            End If
                                        Case 4 ' Team Watch List
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "3"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "52"
                                                End If
                                            End If
                                        Case 5 ' All Personal
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,4"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "50,4"
                                                End If
                                            End If
                                        Case 6 ' Personal Watch List
                                            If PageMode = 1 Then
                                                oCounter.CounterMode = "0,5"
                                            Else
                                                If PageMode = 2 Then
                                                    oCounter.CounterMode = "-1"
                                                Else
                                                    oCounter.CounterMode = "50,5"
                                                End If
                                            End If
                                    End Select
                                End If
                            Else
                                ' The NULL path still emits a counter under the column's name, so
                                ' the list always has one entry per column of a returned row.
                                oCounter = New versaCounterData.CounterData
                                oCounter.CounterLabel = ds.Tables(0).Columns(i).ColumnName
                                oCounter.CounterValue = 0
                                oCounter.CounterMode = "-1"
                            End If

                            ' Counters are appended in column order, so the client receives them
                            ' in the order the procedure returns its columns.
                            oCounterData.versaCounters.Add(oCounter)
                        Next

                        ' Disposal happens only on the path where rows were returned; an exception
                        ' or an empty result skips it.
                        cmd.Dispose()
                        cmd = Nothing
                    End If
                Catch ex As Exception
                    ' When AppConfiguration.Debug is set, the message also includes the stack
                    ' trace; both variants include the exception source and message in the HTML.
                    If AppConfiguration.Debug Then
                        oCounterData.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>"
                    Else
                        oCounterData.SystemMessage = "<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while retreiving the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>"
                    End If
                End Try
            Else
                ' No procedure runs and the counter list stays empty; the client receives this
                ' HTML text in SystemMessage with a successful status.
                oCounterData.SystemMessage = "<span class=""style1"">Permission Denied!<br /><br />If you believe you should have access to this page, please contact your administrator.</span>"
            End If

            If oCounterData Is Nothing Then
                Return NotFound()
            End If

            ' Ok serializes oCounterData with a 200 status, whether it holds counters, an
            ' exception message or the permission message.
            Return Ok(oCounterData)
        End Function

    End Class
End Namespace
