' Shows a properties panel for one call, task, problem or change request, and lets the user change
' the logged date of a call or a task. On first load, Page_Load checks access and reads the record
' and type IDs from the query string. Get_Properties then fills the labels from a library details
' object plus audit-table queries, and the IDs are kept in hidden fields. On postback those fields
' are read back, and Set_Special reloads the record and passes the parsed date to
' ChangeCallLoggedDate or ChangeTaskLoggedDate, which write the change, add audit entries and set
' the logged status. The page then redirects to itself so the panel is rebuilt from the stored
' values, and Page_Load must fill the region, site and geolocation fields before any helper runs,
' because the date formatting and audit calls read them.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI

Partial Public Class Properties
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Connection string for the raw SQL and every DateFormatTools instance on this page; the
    ''' library detail objects and the security check instead get oGlobalSettings.ConnectionString.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set from oGlobalSettings in Page_Load and assigned as the Region of every DateFormatTools
    ''' instance, so displayed dates and parsed input use the same Region setting; it stays 0 if a
    ''' helper runs before Page_Load.
    ''' </summary>
    Dim intRegionID As Integer = 0
    ''' <summary>
    ''' Site number passed to every audit log entry the two change methods write.
    ''' </summary>
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Copied from the session key HD_GEOLOCATION when present and sent with each audit entry;
    ''' otherwise it stays empty.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Given the global connection string in Page_Load; its UserID becomes the user recorded on
    ''' audit entries.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intParentTypeID As Integer = 0
        Dim intUserID As Integer = 0

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Runs on every request before any record is read; a failed check calls Response.Redirect,
        ' which by default ends the response, so nothing below runs.
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            Response.Redirect("denied.aspx")
        End If

        ' Read on every request so the postback path also has it for the audit entries.
        If IsNothing(Session.Item("HD_GEOLOCATION")) = False Then
            strGeoLocation = CStr(Session.Item("HD_GEOLOCATION"))
        End If

        ' First load: a missing or non-numeric recordtypeid stays 0, which matches no case in
        ' Get_Properties, so it returns False and the request is transferred to denied.aspx.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            End If
            If IsNumeric(Request.QueryString("parenttypeid")) Then
                intParentTypeID = CInt(Request.QueryString("parenttypeid"))
            End If
            ' intParentTypeID is passed ByRef: Get_Properties sets it to the record type, or for a
            ' task to oTD.RecordTypeID, and that value is what goes into hdnParentTypeID for the
            ' postback.
            If Get_Properties(intRecordID, intRecordTypeID, intParentTypeID) = False Then
                ' Server.Transfer renders denied.aspx while the browser keeps the original URL.
                Server.Transfer("denied.aspx")
            Else
                hdnRecordID.Value = intRecordID.ToString
                hdnRecordTypeID.Value = intRecordTypeID.ToString
                hdnParentTypeID.Value = intParentTypeID.ToString
            End If
            Page.DataBind()
        Else
            ' Postback: the IDs come from the hidden fields written on first load, not from the
            ' query string, so the edit targets the record that was displayed.
            If IsNumeric(hdnRecordID.Value) Then
                intRecordID = CInt(hdnRecordID.Value)
            End If
            If IsNumeric(hdnRecordTypeID.Value) Then
                intRecordTypeID = CInt(hdnRecordTypeID.Value)
            End If
            If IsNumeric(hdnParentTypeID.Value) Then
                intParentTypeID = CInt(hdnParentTypeID.Value)
            End If
            ' The Boolean from Set_Special is not checked; the redirect happens either way, and
            ' the fresh GET re-reads the record, so the panel shows what the database holds after
            ' the update.
            Set_Special(intRecordID, intRecordTypeID, intParentTypeID, intUserID)
            Response.Redirect("properties.aspx?recordid=" & intRecordID.ToString & "&recordtypeid=" & intRecordTypeID.ToString & "&parenttypeid=" & intParentTypeID.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Applies the posted logged date. Only two combinations act: record type 1, and record type 2
    ''' with parent type 1; every other combination returns False without writing. The record is
    ''' reloaded first so the change methods compare against stored values. The textbox text must
    ''' pass CorrectFormat and then IsDate, otherwise nothing is written even though True is
    ''' returned because the record loaded.
    ''' </summary>
    Function Set_Special(intRecordID As Integer, intRecordTypeID As Integer, intParentTypeID As Integer, intHDUserID As Integer) As Boolean
        Dim blnGet As Boolean = False
        Dim strOutput As String = String.Empty
        Dim DF As New DateFormatTools(strConnect)
        DF.Region = intRegionID

        Select Case intRecordTypeID
            Case 1
                Dim oCD As New AlreRen.belroLor.Library.CallDetails
                oCD.ConnectionString = oGlobalSettings.ConnectionString
                oCD.CallID = intRecordID
                If oCD.GetCallDetails = True Then
                    blnGet = True
                    ' Text that is still not a date after CorrectFormat is ignored without a
                    ' message.
                    strOutput = DF.CorrectFormat(Trim(txtLoggedDate.Text), True)
                    If IsDate(strOutput) Then
                        Dim datLoggedDate As Date = CDate(strOutput)
                        ChangeCallLoggedDate(oCD, datLoggedDate, intHDUserID)
                    End If
                Else
                    blnGet = False
                End If
                oCD = Nothing
            Case 2
                ' A task is edited only when its parent type is 1; for any other parent type this
                ' Select matches nothing and blnGet stays False.
                Select Case intParentTypeID
                    Case 1
                        Dim oTD As New AlreRen.belroLor.Library.TaskDetails
                        Dim blnTaskNotificationWhenLogged As Boolean = False
                        oTD.ConnectionString = oGlobalSettings.ConnectionString
                        oTD.TaskID = intRecordID
                        ' The posted checkbox state is captured here and written by
                        ' ChangeTaskLoggedDate together with the date.
                        blnTaskNotificationWhenLogged = cboxTaskNotification.Checked
                        If oTD.GetTaskDetails = True Then
                            blnGet = True
                            strOutput = DF.CorrectFormat(Trim(txtLoggedDate.Text), True)
                            If IsDate(strOutput) Then
                                Dim datLoggedDate As Date = CDate(strOutput)
                                ChangeTaskLoggedDate(oTD, datLoggedDate, blnTaskNotificationWhenLogged, intHDUserID)
                            End If
                        Else
                            blnGet = False
                        End If
                        oTD = Nothing
                End Select
        End Select

        DF = Nothing
        Return blnGet
    End Function

    ''' <summary>
    ''' Fills the panel for one record and returns False when the type has no branch or the details
    ''' object fails to load, which Page_Load turns into denied.aspx. Each handled type follows the
    ''' same steps: load the details object; set the icon, title, creator and logged date; then,
    ''' only if loading succeeded, read the entered date and latest change from that type's audit
    ''' table, and show the closed date. intParentTypeID is an output set here.
    ''' </summary>
    Function Get_Properties(intRecordID As Integer, intRecordTypeID As Integer, ByRef intParentTypeID As Integer) As Boolean
        Dim blnGet As Boolean = False
        Dim strSQL As String = String.Empty
        Dim DF As New DateFormatTools(strConnect)
        ' Hidden by default so it appears only for tasks, the one type whose notification flag is
        ' saved.
        cboxTaskNotification.Visible = False
        DF.Region = intRegionID

        ' By default the parent type equals the record's own type; only the task branch replaces
        ' it.
        intParentTypeID = intRecordTypeID

        Select Case intRecordTypeID
            Case 1 '//CALLS
                blnGet = True
                Dim oCD As New AlreRen.belroLor.Library.CallDetails
                oCD.ConnectionString = oGlobalSettings.ConnectionString
                oCD.CallID = intRecordID
                If oCD.GetCallDetails = True Then
                    imgIcon.ImageUrl = "images/call.png"
                    ' Title is a configured system label followed by the ID, e.g. label text L and
                    ' record 42 give "L 42".
                    lblFileName.Text = CStr(oGlobalSettings.SysLabels("SysLabel2")) & " " & intRecordID.ToString
                    lblCreatedBy.Text = oCD.HDUserFullName
                    txtLoggedDate.Text = DF.DisplayFormat(oCD.DateEntered, True)
                Else
                    blnGet = False
                End If

                ' Entered date is the ActionDate of an audit row with ActionID 20; if no such row
                ' exists or its date is null, the label keeps its markup value, and if several
                ' rows match only the first one read is used.
                strSQL = "SELECT ActionDate FROM tbl_CallAudit WHERE ActionID = 20 AND CallID = " & intRecordID.ToString
                If blnGet = True Then
                    Dim db As New SqlDatabase(strConnect)
                    Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("ActionDate")) = False Then
                            lblDateEntered.Text = DF.DisplayFormat(CDate(dr("ActionDate")), True)
                        End If
                    End If
                    dr.Close()

                    ' Groups audit rows by the user's name, takes each group's latest ActionDate,
                    ' then keeps the newest group. Example: user A at 09:00 and 11:00 and user B
                    ' at 10:00 give A=11:00 and B=10:00, so 11:00 by A is shown. Rows with no
                    ' matching user form a group with a null name, and then lblModifiedBy is left
                    ' unchanged.
                    strSQL = "SELECT TOP 1 MAX(dbo.tbl_CallAudit.ActionDate) AS LastUpdated, dbo.tbl_Users.FirstName + ' ' + dbo.tbl_Users.LastName AS LastUpdatedBy " _
                        & "FROM dbo.tbl_CallAudit LEFT OUTER JOIN " _
                        & "dbo.tbl_Users ON dbo.tbl_CallAudit.UserID = dbo.tbl_Users.UserID " _
                        & "WHERE(dbo.tbl_CallAudit.CallID = " & intRecordID.ToString & ") " _
                        & "GROUP BY dbo.tbl_Users.FirstName, dbo.tbl_Users.LastName " _
                        & "ORDER BY LastUpdated DESC"
                    dr = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("LastUpdated")) = False Then
                            lblLastUpdated.Text = DF.DisplayFormat(CDate(dr("LastUpdated")), True)
                        End If
                        If IsDBNull(dr("LastUpdatedBy")) = False Then
                            lblModifiedBy.Text = CStr(dr("LastUpdatedBy"))
                        End If
                    End If
                    dr.Close()
                    dr = Nothing

                    ' The closed date is shown only when the status ID is 3; any other status
                    ' shows N/A.
                    If oCD.CallStatusID = 3 Then
                        lblClosed.Text = DF.DisplayFormat(oCD.Closed, True)
                    Else
                        lblClosed.Text = "N/A"
                    End If

                    oCD = Nothing
                End If
            Case 2 '//TASKS
                cboxTaskNotification.Visible = True
                blnGet = True
                Dim oTD As New AlreRen.belroLor.Library.TaskDetails
                oTD.ConnectionString = oGlobalSettings.ConnectionString
                oTD.TaskID = intRecordID
                If oTD.GetTaskDetails = True Then
                    imgIcon.ImageUrl = "images/task1.png"
                    lblFileName.Text = CStr(oGlobalSettings.SysLabels("SysLabel32")) & " " & intRecordID.ToString
                    lblCreatedBy.Text = oTD.HDUserFullName
                    txtLoggedDate.Text = DF.DisplayFormat(oTD.DateEntered, True)
                    ' For a task the output parent type becomes the type of the record it belongs
                    ' to, and the entered-date query below filters on it.
                    intParentTypeID = oTD.RecordTypeID
                Else
                    blnGet = False
                End If

                ' Built before the load check but run only when the task loaded.
                strSQL = "SELECT ActionDate FROM tbl_ActionAudit WHERE RecordTypeID = " & intParentTypeID.ToString & " AND ActionID = 83 AND TaskID = " & intRecordID.ToString
                If blnGet = True Then
                    Dim db As New SqlDatabase(strConnect)
                    Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("ActionDate")) = False Then
                            lblDateEntered.Text = DF.DisplayFormat(CDate(dr("ActionDate")), True)
                        End If
                    End If
                    dr.Close()

                    ' The checkbox starts from the stored flag, so a postback with no change
                    ' writes the same value back.
                    strSQL = "SELECT NotificationWhenLogged FROM tbl_Actions WHERE TaskID = " & intRecordID.ToString
                    dr = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("NotificationWhenLogged")) = False Then
                            cboxTaskNotification.Checked = CBool(dr("NotificationWhenLogged"))
                        End If
                    End If
                    dr.Close()

                    strSQL = "SELECT TOP 1 MAX(dbo.tbl_ActionAudit.ActionDate) AS LastUpdated, dbo.tbl_Users.FirstName + ' ' + dbo.tbl_Users.LastName AS LastUpdatedBy " _
                        & "FROM dbo.tbl_ActionAudit LEFT OUTER JOIN " _
                        & "dbo.tbl_Users ON dbo.tbl_ActionAudit.UserID = dbo.tbl_Users.UserID " _
                        & "WHERE(dbo.tbl_ActionAudit.TaskID = " & intRecordID.ToString & ") " _
                        & "GROUP BY dbo.tbl_Users.FirstName, dbo.tbl_Users.LastName " _
                        & "ORDER BY LastUpdated DESC"
                    dr = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("LastUpdated")) = False Then
                            lblLastUpdated.Text = DF.DisplayFormat(CDate(dr("LastUpdated")), True)
                        End If
                        If IsDBNull(dr("LastUpdatedBy")) = False Then
                            lblModifiedBy.Text = CStr(dr("LastUpdatedBy"))
                        End If
                    End If

                    dr.Close()
                    dr = Nothing

                    ' Tasks show no closed date: the label is hidden and its text reset.
                    lblClosed.Visible = False
                    lblClosed.Text = "N/A"

                    oTD = Nothing
                End If
            Case 4 '//PROBLEMS
                blnGet = True
                ' Problems follow the same steps as calls, using tbl_ProblemAudit and ActionID 133
                ' for the entered date and ProblemStatusID 3 for the closed date.
                Dim oPD As New AlreRen.belroLor.Library.ProblemDetails
                oPD.ConnectionString = oGlobalSettings.ConnectionString
                oPD.ProblemID = intRecordID
                If oPD.GetProblemDetails = True Then
                    imgIcon.ImageUrl = "images/problem.png"
                    lblFileName.Text = CStr(oGlobalSettings.SysLabels("SysLabel34")) & " " & intRecordID.ToString
                    lblCreatedBy.Text = oPD.HDUserFullName
                    txtLoggedDate.Text = DF.DisplayFormat(oPD.DateEntered, True)
                Else
                    blnGet = False
                End If

                strSQL = "SELECT ActionDate FROM tbl_ProblemAudit WHERE ActionID = 133 AND ProblemID = " & intRecordID.ToString
                If blnGet = True Then
                    Dim db As New SqlDatabase(strConnect)
                    Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("ActionDate")) = False Then
                            lblDateEntered.Text = DF.DisplayFormat(CDate(dr("ActionDate")), True)
                        End If
                    End If
                    dr.Close()

                    strSQL = "SELECT TOP 1 MAX(dbo.tbl_ProblemAudit.ActionDate) AS LastUpdated, dbo.tbl_Users.FirstName + ' ' + dbo.tbl_Users.LastName AS LastUpdatedBy " _
                        & "FROM dbo.tbl_ProblemAudit LEFT OUTER JOIN " _
                        & "dbo.tbl_Users ON dbo.tbl_ProblemAudit.UserID = dbo.tbl_Users.UserID " _
                        & "WHERE(dbo.tbl_ProblemAudit.ProblemID = " & intRecordID.ToString & ") " _
                        & "GROUP BY dbo.tbl_Users.FirstName, dbo.tbl_Users.LastName " _
                        & "ORDER BY LastUpdated DESC"
                    dr = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("LastUpdated")) = False Then
                            lblLastUpdated.Text = DF.DisplayFormat(CDate(dr("LastUpdated")), True)
                        End If
                        If IsDBNull(dr("LastUpdatedBy")) = False Then
                            lblModifiedBy.Text = CStr(dr("LastUpdatedBy"))
                        End If
                    End If
                    dr.Close()
                    dr = Nothing

                    If oPD.ProblemStatusID = 3 Then
                        lblClosed.Text = DF.DisplayFormat(oPD.Closed, True)
                    Else
                        lblClosed.Text = "N/A"
                    End If

                    oPD = Nothing
                End If
            Case 8 '//CHANGE REQUESTS
                blnGet = True
                ' Change requests follow the same steps, using tbl_ChangeRequestAudit and ActionID
                ' 242 for the entered date and ChangeRequestStatusID 3 for the closed date.
                Dim oRD As New AlreRen.belroLor.Library.ChangeRequestDetails
                oRD.ConnectionString = oGlobalSettings.ConnectionString
                oRD.ChangeRequestID = intRecordID
                If oRD.GetChangeRequestDetails = True Then
                    imgIcon.ImageUrl = "images/rfc.png"
                    lblFileName.Text = CStr(oGlobalSettings.SysLabels("SysLabel42")) & " " & intRecordID.ToString
                    lblCreatedBy.Text = oRD.HDUserFullName
                    txtLoggedDate.Text = DF.DisplayFormat(oRD.DateEntered, True)
                Else
                    blnGet = False
                End If

                strSQL = "SELECT ActionDate FROM tbl_ChangeRequestAudit WHERE ActionID = 242 AND ChangeRequestID = " & intRecordID.ToString
                If blnGet = True Then
                    Dim db As New SqlDatabase(strConnect)
                    Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("ActionDate")) = False Then
                            lblDateEntered.Text = DF.DisplayFormat(CDate(dr("ActionDate")), True)
                        End If
                    End If
                    dr.Close()

                    strSQL = "SELECT TOP 1 MAX(dbo.tbl_ChangeRequestAudit.ActionDate) AS LastUpdated, dbo.tbl_Users.FirstName + ' ' + dbo.tbl_Users.LastName AS LastUpdatedBy " _
                        & "FROM dbo.tbl_ChangeRequestAudit LEFT OUTER JOIN " _
                        & "dbo.tbl_Users ON dbo.tbl_ChangeRequestAudit.UserID = dbo.tbl_Users.UserID " _
                        & "WHERE(dbo.tbl_ChangeRequestAudit.ChangeRequestID = " & intRecordID.ToString & ") " _
                        & "GROUP BY dbo.tbl_Users.FirstName, dbo.tbl_Users.LastName " _
                        & "ORDER BY LastUpdated DESC"
                    dr = db.ExecuteReader(CommandType.Text, strSQL)
                    If dr.Read Then
                        If IsDBNull(dr("LastUpdated")) = False Then
                            lblLastUpdated.Text = DF.DisplayFormat(CDate(dr("LastUpdated")), True)
                        End If
                        If IsDBNull(dr("LastUpdatedBy")) = False Then
                            lblModifiedBy.Text = CStr(dr("LastUpdatedBy"))
                        End If
                    End If
                    dr.Close()
                    dr = Nothing

                    If oRD.ChangeRequestStatusID = 3 Then
                        lblClosed.Text = DF.DisplayFormat(oRD.Closed, True)
                    Else
                        lblClosed.Text = "N/A"
                    End If

                    oRD = Nothing
                End If
            ' Notes have an empty branch, so blnGet stays False and the caller sends the user to
            ' denied.aspx.
            Case 3 '//NOTES

        End Select

        DF = Nothing
        Return blnGet
    End Function


    ''' <summary>
    ''' Writes the new logged date and marks the call logged. The UPDATE runs even when the date is
    ''' unchanged, and audit entries follow only when it touched a row. Both audit messages take
    ''' their old values from oCallDetails, which was loaded before the write.
    ''' </summary>
    Sub ChangeCallLoggedDate(ByVal oCallDetails As AlreRen.belroLor.Library.CallDetails, datLoggedDate As Date, intHDUSerID As Integer)
        Dim strSQL As String = String.Empty
        Dim strAudit As String = String.Empty
        Dim oAD As New AlreRen.belroLor.Library.ActionDetails
        Dim DF As New DateFormatTools(strConnect)
        DF.Region = intRegionID
        oAD.ConnectionString = strConnect

        Dim db As New SqlDatabase(strConnect)
        ' The date is written as a text literal in year, month, day order with 24-hour time and
        ' seconds.
        strSQL = "UPDATE tbl_Calls SET DateEntered = '" & Format(datLoggedDate, "yyyy/MM/dd HH:mm:ss") & "' WHERE CallID = " & oCallDetails.CallID.ToString
        If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
            ' Compares the full Date values, including seconds; equal values write no date-change
            ' audit entry.
            If oCallDetails.DateEntered <> datLoggedDate Then
                strAudit = "Date Logged changed from " & DF.DisplayFormat(oCallDetails.DateEntered, True) & " to " & DF.DisplayFormat(datLoggedDate, True)
                oAD.Update_AuditLog(oCallDetails.CallID, 0, intSiteID, 30, intHDUSerID, strAudit, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' The status step depends on the date update succeeding; if that UPDATE affects no
            ' row, the status stays as it was.
            If oCallDetails.CallStatusID <> 8 Then 'CALL LOGGED = 8
                strSQL = "UPDATE tbl_Calls SET CallStatusID = 8 WHERE CallID = " & oCallDetails.CallID.ToString
                If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
                    ' Old status text comes from the loaded object and the new text from
                    ' tbl_CallStatus through Get_CallStatus; if that lookup finds nothing, the
                    ' message ends with "to ".
                    strAudit = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Status changed from " & oCallDetails.CallStatus & " to " & Get_CallStatus(8)
                    oAD.Update_AuditLog(oCallDetails.CallID, 0, intSiteID, 17, intHDUSerID, strAudit, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                End If
            End If

        End If

        oAD = Nothing
        DF = Nothing
        db = Nothing
    End Sub

    ''' <summary>
    ''' Task counterpart of ChangeCallLoggedDate. One UPDATE writes both the date and the
    ''' notification flag, so the flag is saved even when the date is unchanged. Audit entries are
    ''' keyed by the task's RecordID and TaskID.
    ''' </summary>
    Sub ChangeTaskLoggedDate(ByVal oTaskDetails As AlreRen.belroLor.Library.TaskDetails, datLoggedDate As Date, blnTaskNotificationWhenLogged As Boolean, intHDUSerID As Integer)
        Dim strSQL As String = String.Empty
        Dim strAudit As String = String.Empty
        Dim oAD As New AlreRen.belroLor.Library.ActionDetails
        Dim DF As New DateFormatTools(strConnect)
        DF.Region = intRegionID
        oAD.ConnectionString = strConnect

        Dim db As New SqlDatabase(strConnect)
        ' DBBoolean turns the flag into the SQL literal 1 or 0.
        strSQL = "UPDATE tbl_Actions SET DateEntered = '" & Format(datLoggedDate, "yyyy/MM/dd HH:mm:ss") & "', NotificationWhenLogged = " & DBBoolean(blnTaskNotificationWhenLogged) & " WHERE TaskID = " & oTaskDetails.TaskID.ToString
        If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
            If oTaskDetails.DateEntered <> datLoggedDate Then
                strAudit = "Date Logged changed from " & DF.DisplayFormat(oTaskDetails.DateEntered, True) & " to " & DF.DisplayFormat(datLoggedDate, True)
                oAD.Update_AuditLog(oTaskDetails.RecordID, oTaskDetails.TaskID, intSiteID, 91, intHDUSerID, strAudit, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oTaskDetails.ActionStatusID <> 9 Then 'TASK LOGGED = 9
                strSQL = "UPDATE tbl_Actions SET ActionStatusID = 9 WHERE TaskID = " & oTaskDetails.TaskID.ToString
                If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
                    ' The new status text comes from tbl_ActionStatus through Get_TaskStatus and
                    ' is empty when no row matches.
                    strAudit = CStr(oGlobalSettings.SysLabels("SysLabel32")) & " Status changed from " & oTaskDetails.ActionStatus & " to " & Get_TaskStatus(9)
                    oAD.Update_AuditLog(oTaskDetails.RecordID, oTaskDetails.TaskID, intSiteID, 55, intHDUSerID, strAudit, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                End If
            End If

        End If

        oAD = Nothing
        DF = Nothing
        db = Nothing
    End Sub

    ''' <summary>
    ''' Returns the title of a call status, or an empty string when no row matches or the title is
    ''' null; the ByRef parameter is only read.
    ''' </summary>
    Function Get_CallStatus(ByRef intCallStatusID As Integer) As String
        Dim strSQL As String = String.Empty
        Dim strOutput As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        strSQL = "SELECT CallStatusTitle FROM tbl_CallStatus WHERE CallStatusID = " & intCallStatusID.ToString
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read() = True Then
            If IsDBNull(dr("CallStatusTitle")) = False Then
                strOutput = CStr(dr("CallStatusTitle"))
            End If
        End If
        dr.Close()
        dr = Nothing
        Return strOutput
    End Function

    ''' <summary>
    ''' Same lookup for task statuses in tbl_ActionStatus, with the same empty-string result when
    ''' nothing is found.
    ''' </summary>
    Function Get_TaskStatus(ByRef intActionStatusID As Integer) As String
        Dim strSQL As String = String.Empty
        Dim strOutput As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        strSQL = "SELECT ActionStatus FROM tbl_ActionStatus WHERE ActionStatusID = " & intActionStatusID.ToString
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read() = True Then
            If IsDBNull(dr("ActionStatus")) = False Then
                strOutput = CStr(dr("ActionStatus"))
            End If
        End If
        dr.Close()
        dr = Nothing
        Return strOutput
    End Function

    ''' <summary>
    ''' Renders a Boolean as an SQL bit literal, e.g. True gives "1" and False gives "0".
    ''' </summary>
    Private Function DBBoolean(blnIn As Boolean) As String
        If blnIn = True Then
            Return "1"
        Else
            Return "0"
        End If
    End Function
End Class
