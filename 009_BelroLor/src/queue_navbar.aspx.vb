' Builds a navigation pane for a queue-based call list. After a credential check, it reads queueid
' and recordtypeid from the query string. It then shows either the signed-in user's own root, with
' a tree of their active queues and groups, or one queue's header with call and email counts and a
' tree of its groups and members. Each tree is emitted as JavaScript text (Category objects and
' addSubCategory calls) into Literal2, with the category count in Literal1. The chosen IDs are
' echoed into hidden fields, and the record type list is filled last because it reads one of them.
Option Compare Text

Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class queue_navbar
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared by Get_SecProfile, Get_QueueName and both navbar builders; each overwrites it before
    ''' running, so it only ever holds the statement last built.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Connection string for every SqlDatabase this page creates, read once per page instance.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New GlobalSettings
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Filled by Get_SecProfile only when the user has a membership row for the requested queue.
    ''' </summary>
    Public oSecurityProfile As New SecurityProfile

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Chooses between the root view and the queue view from the queue ID, fills the header
    ''' literals for that view, builds one of the two trees, then sets the hidden fields and record
    ''' type list.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intRecordTypeID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intUserID As Integer = 0

        Dim intEmailUpdates As Integer = 0
        Dim intCurrentCalls As Integer = 0
        Dim intUnassignedCalls As Integer = 0

        Dim strTemp As String = String.Empty
        Dim strUserDetails As String = String.Empty

        'Set the connection strings for the security check and profile.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Both objects get their connection string before RunCheck or Get_Profile is called on
        ' them.
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        'Check the current user's credentials.
        If oSecurityCheck.RunCheck = True Then
            'Passed
            intUserID = oSecurityCheck.UserID
        Else
            'Failed
            intUserID = -1
            ' Response.Redirect with only a URL ends the response, so the rest of Page_Load does
            ' not run after a failed check.
            Response.Redirect("denied.aspx")
        End If

        ' When queueid is missing or not numeric, this whole block is skipped, no tree is built,
        ' and both hidden fields get 0.
        If IsNumeric(Request.QueryString("queueid")) Then
            intQueueID = CInt(Request.QueryString("queueid"))

            If IsNumeric(Request.QueryString("recordtypeid")) Then
                ' A missing or non-numeric recordtypeid falls back to 0, which matches no Case in
                ' the Select below.
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 0
            End If
            'Check if we are in the user root.
            If intQueueID = -1 Or intQueueID = -4 Or intQueueID = -8 Or intQueueID = -3 Then
                'Root
                imgRoot.ImageUrl = "images/people3.png"
                'Display the user's navbar.
                txtDisplayMode.Value = "1"
                'Get the current user's details to display as the root.
                strUserDetails = CType(Session("HD_USER"), UserDetails).UserFirstName & " " & CType(Session("HD_USER"), UserDetails).UserLastName
                ' The user's name from the HD_USER session entry becomes the root link text;
                ' clicking it calls the client subcatupdate function with '0', '0', '-1'.
                literal4.Text = "<span class=bold1>&nbsp;<A HREF=" & Chr(34) & "JavaScript:subcatupdate('0', '0', '-1');" & Chr(34) & ">" & strUserDetails & "</A></span>"
                literal4.DataBind()
                'Initialise the user navbar.
                Set_UserNavbar(intUserID)
                ' Literal3 echoes the requested queue ID, including the negative root values.
                Literal3.Text = intQueueID.ToString
                Literal3.DataBind()
            Else
                ' Every other queue ID takes the queue view, including 0 or an ID with no matching
                ' queue row.
                imgRoot.ImageUrl = "images/queue1.png"
                txtDisplayMode.Value = "2"
                ' Get_QueueName returns an empty string when no row matches, leaving only the
                ' three counts as link text.
                strTemp = Get_QueueName(intQueueID)

                'Get the number of current calls.
                intCurrentCalls = Get_CallCount(intQueueID, 1)
                'Get the number of unassigned calls.
                intUnassignedCalls = Get_CallCount(intQueueID, 2)
                'Get the number of unread email updates.
                intEmailUpdates = Get_UnreadEmailUpdates(intQueueID)

                'Set the label.
                strTemp = strTemp & "&nbsp;<span class=style1d>(" & intCurrentCalls.ToString & ")</span>" & "&nbsp;<span class=style1b>(" & intUnassignedCalls.ToString & ")</span>" & "&nbsp;<span class=style1e>(" & intEmailUpdates.ToString & ")</span>"


                Dim strTooltip As String = String.Empty
                ' With 5 current, 2 unassigned and 0 unread updates, the tooltip reads "Current:
                ' 5, Unassigned: 2, Unread Email Updates: 0" while the label shows (5) (2) (0) in
                ' three styled spans.
                strTooltip = "Current: " + intCurrentCalls.ToString + ", Unassigned: " + intUnassignedCalls.ToString + ", Unread Email Updates: " + intEmailUpdates.ToString

                literal4.Text = "<span class=bold1>&nbsp;<a href=" & Chr(34) & "javascript:subcatupdate('0', '-1', '-1');" & Chr(34) & " title=" & Chr(34) & strTooltip & Chr(34) & ">" & strTemp & "</a></span>"
                literal4.DataBind()

                ' The group tree is built only when the user has a tbl_QueueUsers row for this
                ' queue; otherwise Literal1 and Literal2 are not set by this page load.
                If Get_SecProfile(intQueueID, intUserID) = True Then
                    Set_QueueNavbar(intQueueID)
                End If
                Literal3.Text = intQueueID.ToString
                Literal3.DataBind()
            End If

            ' Only record types 1, 4 and 8 set Literal6; 0 and 99 leave it as it was.
            Select Case intRecordTypeID
                Case 1
                    Literal6.Text = oGlobalSettings.SysLabels.Item("SysLabel21")
                Case 4
                    Literal6.Text = oGlobalSettings.SysLabels.Item("SysLabel36")
                Case 8
                    Literal6.Text = oGlobalSettings.SysLabels.Item("SysLabel44")
            End Select

            Literal7.Text = oGlobalSettings.SysLabels.Item("SysLabel8")
        End If
        ' These hidden fields are set before Setup_RecordTypes, which reads hdnRecordTypeID to
        ' preselect the list.
        hdnRecordTypeID.Value = intRecordTypeID.ToString
        hdnQueueID.Value = intQueueID.ToString

        Setup_RecordTypes(intQueueID)

        ' Binds the whole page again, after the bind already done inside whichever navbar builder
        ' ran.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Counts current calls for one queue, group and user through the same stored procedure as
    ''' Get_CallCount, with ReqMode 0 as for the Current criterion. Set_UserNavbar calls it once per
    ''' group when CurrentUserCalls is on.
    ''' </summary>
    Function Get_CurrentJobs(ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer) As Integer
        'Get the number of calls assigned to this user.
        Dim cmdGetCallDetails As DbCommand 'SqlStringCommand
        Dim intCurrentCalls As Integer = 0

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        cmdGetCallDetails = db.GetStoredProcCommand("sp_Get_Number_Of_Current_Calls")
        db.AddInParameter(cmdGetCallDetails, "ReqQueueID", SqlDbType.Int, intQueueID)
        db.AddInParameter(cmdGetCallDetails, "ReqGroupID", SqlDbType.Int, intGroupID)
        db.AddInParameter(cmdGetCallDetails, "ReqUserID", SqlDbType.Int, intUserID)
        db.AddInParameter(cmdGetCallDetails, "ReqMode", SqlDbType.Int, 0)
        db.AddOutParameter(cmdGetCallDetails, "CurrentCalls", SqlDbType.Int, 4)
        db.ExecuteNonQuery(cmdGetCallDetails)
        ' The output value is read only after ExecuteNonQuery, and the Object it returns is
        ' converted implicitly to Integer.
        intCurrentCalls = db.GetParameterValue(cmdGetCallDetails, "CurrentCalls")
        ' Only the command is disposed; the SqlDatabase instance is simply dropped when the
        ' function returns.
        cmdGetCallDetails.Dispose()
        cmdGetCallDetails = Nothing

        Return intCurrentCalls
    End Function

    ''' <summary>
    ''' Returns True when the user has a membership row for the queue, loading that row's security
    ''' profile into the shared oSecurityProfile. Only the first row is read, so any further row for
    ''' the same pair is ignored.
    ''' </summary>
    Function Get_SecProfile(ByVal intQueueID As Integer, ByVal intUserID As Integer) As Boolean
        Dim intCount As Integer = 0
        Dim intSecProfileID As Integer = 0

        ' Assigning to the function name sets the result, which stays False when no row is found.
        Get_SecProfile = False

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_QueueUsers.SecProfileID FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString

        Dim dtrSecProfile As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        intCount = 0

        If dtrSecProfile.Read() Then
            intCount = intCount + 1
            intSecProfileID = dtrSecProfile("SecProfileID")

            'Get the security profile.
            oSecurityProfile.SecProfileID = intSecProfileID
            ' The profile is loaded only on a match, so a False result leaves oSecurityProfile
            ' untouched by this call.
            oSecurityProfile.Get_Profile()
            Get_SecProfile = True
        End If
        dtrSecProfile.Close()

        dtrSecProfile = Nothing
    End Function
    ''' <summary>
    ''' Returns the first matching queue name, or an empty string when the queue ID has no row.
    ''' </summary>
    Function Get_QueueName(ByVal intQueueID As Integer) As String
        Dim intCount As Integer = 0
        Dim strQueueName As String = String.Empty

        'Get the remaining data.

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_Queues.QueueName FROM tbl_Queues Where QueueID = " & intQueueID.ToString

        Dim dtrGroup As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        intCount = 0

        If dtrGroup.Read() Then
            intCount = intCount + 1
            strQueueName = dtrGroup("QueueName")
        End If
        dtrGroup.Close()

        dtrGroup = Nothing
        Get_QueueName = strQueueName
    End Function

    ''' <summary>
    ''' Builds the queue tree in two passes: first one Category per group, then, per group, one
    ''' addSubCategory line per member plus an unassigned entry. Optional per-user call counts are
    ''' shown as styled spans. It always returns True, and Page_Load ignores the result.
    ''' </summary>
    Function Set_QueueNavbar(ByVal intQueueID As Integer) As Boolean
        Dim intCount As Integer = 0

        Dim lstGroups As New ArrayList()

        Dim lstUsers As New ArrayList()
        Dim lstUserNames As New ArrayList()
        Dim lstNumCurrentCalls As New ArrayList()

        Dim strGroupName As String = String.Empty
        Dim intGroupID As Integer = 0
        Dim strUsername As String = String.Empty
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim intUserID As Integer
        Dim strJavaScript As String = String.Empty
        Dim i As Integer
        Dim j As Integer

        Dim intNumCurrentCalls As Integer = 0

        Dim strTemp As String = String.Empty

        Dim isExpandGroups As String = String.Empty

        ' The setting becomes the JavaScript literal true or false, passed as the fourth Category
        ' argument.
        If oGlobalSettings.ExpandGroups = True Then
            isExpandGroups = "true"
        Else
            isExpandGroups = "false"
        End If

        Dim isCurrentUserCalls As Boolean

        isCurrentUserCalls = False

        ' Controls both whether member counts are fetched from vew_CurrentCallCount and whether
        ' count spans are shown.
        If oGlobalSettings.CurrentUserCalls = True Then
            isCurrentUserCalls = True
        End If

        'Get a list of the groups in this queue.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        ' Groups of the queue, limited to active queues, plus one synthetic row with GroupID 0.
        ' That row's name is "*Unassigned " followed by the SysLabel9 label. UNION drops duplicate
        ' rows, and the combined result is ordered by GroupName.
        strSQL = "SELECT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName FROM tbl_QueueGroups INNER JOIN tbl_Groups On tbl_QueueGroups.GroupID = tbl_Groups.GroupID INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueGroups.QueueID AND tbl_Queues.QueueStatus = 1 WHERE tbl_QueueGroups.QueueID = " & intQueueID.ToString & "UNION SELECT " & intQueueID.ToString & " As QueueID, 0 As GroupID, @UnassignedGroupName As GroupName  ORDER BY GroupName"

        Dim cmdQueueGroups As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The unassigned group name is supplied as the @UnassignedGroupName parameter instead of
        ' being joined into the statement text.
        db.AddInParameter(cmdQueueGroups, "UnassignedGroupName", SqlDbType.NVarChar, "*Unassigned " & CStr(oGlobalSettings.SysLabels.Item("SysLabel9")))

        Dim dtrQueueGroup As SqlDataReader = db.ExecuteReader(cmdQueueGroups)
        intCount = 0

        While dtrQueueGroup.Read
            intCount = intCount + 1

            strGroupName = dtrQueueGroup("GroupName")
            intGroupID = dtrQueueGroup("GroupID")

            'Escape single quotes.
            strGroupName = Replace(strGroupName, "'", "\'")

            lstGroups.Add(intGroupID)
            ' Each group row becomes catN, with N counting from 1 in read order. For example, the
            ' second row named Help Desk with ID 7 and expand off gives cat2 = new Category('2',
            ' 'Help Desk', '7', false);
            strJavaScript = strJavaScript & "cat" & intCount.ToString & " = new Category('" & intCount.ToString & "', '" & strGroupName & "', '" & intGroupID.ToString & "', " & isExpandGroups & ");" & vbCrLf
        End While
        dtrQueueGroup.Close()

        Dim intEnd As Integer = lstGroups.Count - 1

        'Loop through each group and get a list of users in each category.
        i = 1
        ' The loop starts at index 1, so the first group row read gets a Category but no
        ' addSubCategory lines. Index i maps to cat(i+1) because catN numbering starts at 1.
        While i <= intEnd
            strSQL = "SELECT tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName "

            If isCurrentUserCalls = True Then
                ' A correlated subquery gives each member's count, and it yields NULL when the
                ' view has no matching row.
                strSQL = strSQL + ", (select NumCalls from vew_CurrentCallCount where QueueID = tbl_QueueGroupUsers.QueueID AND GroupID = tbl_QueueGroupUsers.GroupID AND UserID = tbl_QueueGroupUsers.UserID) AS NumCurrentCalls "
            Else
                strSQL = strSQL + ", 0 AS NumCurrentCalls "
            End If

            ' Returns the group's members in active queues, plus one extra row whose IDs and names
            ' are NULL and whose LastName is a single space. That row counts calls in the group
            ' with UserID 0 and the listed statuses. COUNT without GROUP BY always yields that
            ' row, even with zero calls.
            strSQL = strSQL + "FROM tbl_QueueGroupUsers INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueGroupUsers.QueueID AND tbl_Queues.QueueStatus = 1 WHERE tbl_QueueGroupUsers.QueueID = " & intQueueID.ToString & " AND GroupID = " & lstGroups.Item(i) & " UNION SELECT DISTINCT NULL As UserID, NULL As Username, NULL As FirstName, ' ' As LastName, COUNT(CallID) As NumCurrentCalls FROM tbl_Calls WHERE QueueID = " & intQueueID.ToString & " AND GroupID = " & lstGroups.Item(i) & " AND UserID = 0 AND CallStatusID IN (1, 2, 4, 7) ORDER BY LastName, FirstName"

            dtrQueueGroup = db.ExecuteReader(CommandType.Text, strSQL)

            ' The three lists are reused for each group, so they are emptied before its rows are
            ' read.
            lstUsers.Clear()
            lstUserNames.Clear()
            lstNumCurrentCalls.Clear()

            While dtrQueueGroup.Read()
                If (IsDBNull(dtrQueueGroup("UserID")) = False) Then
                    intUserID = dtrQueueGroup("UserID")
                Else
                    ' The extra count row maps to user ID 0, and through the FirstName branch
                    ' below to the name "*Unassigned".
                    intUserID = 0
                End If

                If (IsDBNull(dtrQueueGroup("Username")) = False) Then
                    strUsername = dtrQueueGroup("Username")
                End If

                If (IsDBNull(dtrQueueGroup("FirstName")) = False) Then
                    strFirstName = dtrQueueGroup("FirstName")
                Else
                    strFirstName = "*Unassigned"
                End If

                If (IsDBNull(dtrQueueGroup("LastName")) = False) Then
                    strLastName = dtrQueueGroup("LastName")
                Else
                    strLastName = ""
                End If

                lstUsers.Add(intUserID)
                ' Names are first and last joined by a space; the extra row gives "*Unassigned"
                ' followed by two spaces.
                lstUserNames.Add(strFirstName & " " & strLastName)


                'Get the current number of Current Calls.
                If isCurrentUserCalls = True Then
                    ' A NULL from the subquery, meaning a member with no view row, is stored as 0.
                    If (IsDBNull(dtrQueueGroup("NumCurrentCalls")) = False) Then
                        lstNumCurrentCalls.Add(dtrQueueGroup("NumCurrentCalls"))
                    Else
                        lstNumCurrentCalls.Add(0)
                    End If
                Else
                    ' With counts off, every entry including the unassigned row is 0, so no count
                    ' span is added anywhere.
                    lstNumCurrentCalls.Add(0)
                End If


            End While
            dtrQueueGroup.Close()

            Dim intEnd2 As Integer = lstUsers.Count - 1

            j = 0

            While j <= intEnd2
                intGroupID = lstGroups.Item(i)
                intUserID = lstUsers.Item(j)
                intNumCurrentCalls = 0
                strTemp = ""

                If isCurrentUserCalls = True Then
                    intNumCurrentCalls = lstNumCurrentCalls.Item(j)

                    If intNumCurrentCalls <> 0 Then
                        ' A count of 3 appends " <span class=style1c>(3)</span>" after the name; a
                        ' zero count appends nothing.
                        strTemp = " <span class=style1c>(" & intNumCurrentCalls.ToString & ")</span>"
                    Else
                        strTemp = ""
                    End If
                End If

                'Encode for the tree's HTML and the script string.
                lstUserNames.Item(j) = System.Web.HttpUtility.JavaScriptStringEncode(Server.HtmlEncode(lstUserNames.Item(j)))

                ' The name is HTML-encoded and then JavaScript-string-encoded, but the count span
                ' is appended after encoding so its markup stays live. The second argument is the
                ' member's user ID, 0 for the unassigned entry.
                strJavaScript = strJavaScript & "cat" & (i + 1).ToString & ".addSubCategory('" & lstUserNames.Item(j) & strTemp & "', '" & lstUsers.Item(j) & "');" & vbCrLf

                j = j + 1
            End While
            i = i + 1
        End While

        dtrQueueGroup = Nothing
        db = Nothing

        ' Literal1 receives the number of categories created, which includes the synthetic
        ' unassigned group.
        Literal1.Text = intCount.ToString
        Literal1.DataBind()

        Literal2.Text = strJavaScript
        Literal2.DataBind()

        Page.DataBind()

        Return True
    End Function

    ''' <summary>
    ''' Builds the root tree for one user: one Category per active queue they belong to, then one
    ''' addSubCategory line per group they are in within that queue. Counts are optional and fetched
    ''' per group. It always returns True.
    ''' </summary>
    Function Set_UserNavbar(ByVal intUserID As Integer) As Boolean
        Dim intCount As Integer = 0

        Dim lstQueues As New ArrayList()

        Dim lstGroups As New ArrayList()
        Dim lstGroupNames As New ArrayList()

        Dim strGroupName As String = String.Empty
        Dim intGroupID As Integer = 0
        Dim strQueueName As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strJavaScript As String = String.Empty
        Dim i As Integer
        Dim j As Integer

        Dim isExpandGroups As String = String.Empty

        Dim intNumCurrentCalls As Integer = 0

        Dim strTemp As String = String.Empty

        If oGlobalSettings.ExpandGroups = True Then
            isExpandGroups = "true"
        Else
            isExpandGroups = "false"
        End If

        Dim isCurrentUserCalls As Boolean

        isCurrentUserCalls = False

        If oGlobalSettings.CurrentUserCalls = True Then
            isCurrentUserCalls = True
        End If

        'Get a list of the queues for the current user.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        ' Only queues with QueueStatus 1 are listed, sorted by name, and each becomes catN
        ' numbered from 1 in that order.
        strSQL = "SELECT tbl_QueueUsers.QueueID, tbl_QueueUsers.UserID, tbl_Queues.QueueName FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueUsers.QueueID AND tbl_Queues.QueueStatus = 1 Where UserID = " & intUserID.ToString & " ORDER BY tbl_Queues.QueueName"

        Dim dtrQueueGroup As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        intCount = 0

        While dtrQueueGroup.Read
            intCount = intCount + 1

            strQueueName = dtrQueueGroup("QueueName")
            intQueueID = dtrQueueGroup("QueueID")

            'Escape single quotes.
            strQueueName = Replace(strQueueName, "'", "\'")

            lstQueues.Add(intQueueID)
            strJavaScript = strJavaScript & "cat" & intCount.ToString & " = new Category('" & intCount.ToString & "', '" & strQueueName & "', '" & intQueueID.ToString & "', " & isExpandGroups & ");" & vbCrLf
        End While
        dtrQueueGroup.Close()

        Dim intEnd As Integer = lstQueues.Count - 1

        'Loop through each queue and get a list of groups.
        i = 0
        ' Here indexing starts at 0, so the groups of queue i attach to cat(i+1), matching the
        ' catN numbering above.
        While i <= intEnd

            ' Selects only the groups this user belongs to within the queue, limited again to
            ' active queues and sorted by group name.
            strSQL = "SELECT tbl_QueueGroupUsers.GroupID, tbl_Groups.GroupName FROM tbl_QueueGroupUsers Inner Join tbl_Groups ON tbl_QueueGroupUsers.GroupID = tbl_Groups.GroupID INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueGroupUsers.QueueID AND tbl_Queues.QueueStatus = 1 WHERE tbl_QueueGroupUsers.QueueID = " & lstQueues.Item(i) & " AND UserID = " & intUserID.ToString & " Order By GroupName"

            dtrQueueGroup = db.ExecuteReader(CommandType.Text, strSQL)

            lstGroups.Clear()
            lstGroupNames.Clear()

            While dtrQueueGroup.Read()
                If (IsDBNull(dtrQueueGroup("GroupName")) = False) Then
                    strGroupName = dtrQueueGroup("GroupName")
                Else
                    ' A NULL group name becomes an empty string, so the list entry still exists
                    ' and lines up with its group ID.
                    strGroupName = ""
                End If

                intGroupID = dtrQueueGroup("GroupID")

                lstGroupNames.Add(strGroupName)
                lstGroups.Add(intGroupID)
            End While
            dtrQueueGroup.Close()

            Dim intEnd2 As Integer = lstGroupNames.Count - 1

            j = 0

            While j <= intEnd2
                intQueueID = lstQueues.Item(i)
                intGroupID = lstGroups.Item(j)

                'Get the number of Current Calls if required.
                If isCurrentUserCalls = True Then
                    ' One stored procedure call per group when counts are on; with counts off, no
                    ' count span is shown.
                    intNumCurrentCalls = Get_CurrentJobs(intQueueID, intGroupID, intUserID)
                Else
                    intNumCurrentCalls = 0
                End If

                If intNumCurrentCalls <> 0 Then
                    strTemp = " <span class=style1c>(" & intNumCurrentCalls.ToString & ")</span>"
                Else
                    strTemp = ""
                End If


                'Escape single quotes.
                lstGroupNames.Item(j) = Replace(lstGroupNames.Item(j), "'", "\'")

                ' Group names get only single quotes escaped before being placed in the script,
                ' and the second argument is the group ID.
                strJavaScript = strJavaScript & "cat" & (i + 1).ToString & ".addSubCategory('" & lstGroupNames.Item(j) & strTemp & "', '" & lstGroups.Item(j) & "');" & vbCrLf

                j = j + 1
            End While
            i = i + 1
        End While

        dtrQueueGroup = Nothing
        db = Nothing

        ' Writes the same literals as Set_QueueNavbar; Page_Load calls only one of the two per
        ' request.
        Literal1.Text = intCount.ToString
        Literal1.DataBind()

        Literal2.Text = strJavaScript
        Literal2.DataBind()

        Page.DataBind()

        Return True
    End Function

    ''' <summary>
    ''' Maps criteria 1 to ReqMode 0 (current) and criteria 2 to ReqMode 1 (unassigned), both with
    ''' group and user 0. Any other criteria value adds no ReqMode parameter at all.
    ''' </summary>
    Function Get_CallCount(ByVal intQueueID As Integer, ByVal intCriteriaID As Integer) As Integer
        'Calculate calls in tbl_calls.
        Dim intCallCount As Integer = 0

        'Initialise the SQL helper object.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        'USE SP TO CALC NUMBER OF CALLS.
        Dim cmdGetCallDetails As DbCommand 'SqlStringCommand

        cmdGetCallDetails = db.GetStoredProcCommand("sp_Get_Number_Of_Current_Calls")
        db.AddInParameter(cmdGetCallDetails, "ReqQueueID", SqlDbType.Int, intQueueID)
        ' Group and user are passed as 0 for the queue-level counts shown in the header.
        db.AddInParameter(cmdGetCallDetails, "ReqGroupID", SqlDbType.Int, 0)
        db.AddInParameter(cmdGetCallDetails, "ReqUserID", SqlDbType.Int, 0)

        Select Case intCriteriaID
            Case 1
                'Current.
                db.AddInParameter(cmdGetCallDetails, "ReqMode", SqlDbType.Int, 0)
            Case 2
                'Unassigned.
                db.AddInParameter(cmdGetCallDetails, "ReqMode", SqlDbType.Int, 1)
        End Select
        db.AddOutParameter(cmdGetCallDetails, "CurrentCalls", SqlDbType.Int, 4)
        db.ExecuteNonQuery(cmdGetCallDetails)
        intCallCount = db.GetParameterValue(cmdGetCallDetails, "CurrentCalls")
        cmdGetCallDetails.Dispose()
        cmdGetCallDetails = Nothing
        db = Nothing

        Return intCallCount
    End Function

    ''' <summary>
    ''' Returns the NumUpdates output of the stored procedure for the queue, read after
    ''' ExecuteNonQuery.
    ''' </summary>
    Function Get_UnreadEmailUpdates(ByVal intQueueID As Integer) As Integer
        Dim intCallCount As Integer = 0

        'Get the number of unread email updates for this queue.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdGetCallDetails As DbCommand

        'Call the stored procedure to count unread email updates.
        cmdGetCallDetails = db.GetStoredProcCommand("sp_Get_Number_Of_Unread_Email_Updates")
        db.AddInParameter(cmdGetCallDetails, "ReqQueueID", SqlDbType.Int, intQueueID)
        db.AddOutParameter(cmdGetCallDetails, "NumUpdates", SqlDbType.Int, 4)
        db.ExecuteNonQuery(cmdGetCallDetails)
        intCallCount = db.GetParameterValue(cmdGetCallDetails, "NumUpdates")
        cmdGetCallDetails.Dispose()
        cmdGetCallDetails = Nothing

        Return intCallCount
    End Function

    ''' <summary>
    ''' Negative queue IDs get a single disabled entry with value 0 labelled by SysLabel22. Other
    ''' IDs get four entries: SysLabel21 as 1, Tasks as 99, SysLabel36 as 4 and SysLabel44 as 8. The
    ''' entry to select comes from hdnRecordTypeID.
    ''' </summary>
    Public Sub Setup_RecordTypes(ByVal QueueID As Integer)
        ' Cleared first so that calling this again does not stack duplicate entries.
        lstRecordType.Items.Clear()

        If QueueID < 0 Then
            lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel22"), "0"))
            lstRecordType.Value = 0
            lstRecordType.Disabled = True
        Else
            lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel21"), "1"))
            lstRecordType.Items.Add(New ListItem("Tasks", "99"))
            lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel36"), "4"))
            lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel44"), "8"))
            ' Uses the record type parsed in Page_Load, which is 0 when none was given and so
            ' matches none of the four values.
            lstRecordType.Value = CInt(hdnRecordTypeID.Value)
            lstRecordType.Disabled = False
        End If
    End Sub

End Class
