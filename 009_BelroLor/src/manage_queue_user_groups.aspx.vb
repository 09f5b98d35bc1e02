' Lets an administrator pick a user of one queue and set which of that queue's skill groups the
' user belongs to and which security profile the user holds there. The first request reads the
' queue ID from the query string, shows the queue name and fills the user list. It then writes the
' ID into a hidden form field so later postbacks can read it from the form. Choosing a user
' (ControlUpdate) loads the profile list and both group lists. Saving (Update_Click) deletes the
' user's group rows before inserting the posted ones, replaces the profile row, and may write
' audit messages around the delete and insert.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.Mail
Imports System.Web.Configuration

Imports AlreRen.belroLor.Library

''' <summary>
''' Queue management: assign skill groups and security profiles to queue users.
''' </summary>
Partial Public Class manage_queue_user_groups
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Page-level query text reused by most methods; each one overwrites it before running, and the
    ''' two Assign_ methods shadow it with a local of the same name.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Read once per page instance when the page object is built; every SqlDatabase in this page is
    ''' created from it.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Filled by Update_Click from the comma-separated "memlist" form value and handed to
    ''' Assign_QueueUserSkillGroups.
    ''' </summary>
    Dim MemList As System.Array
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Runs on every request before the control event handlers, so the queue ID and hidden field
    ''' are in place when Update_Click or ControlUpdate reads them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intQueueID As Integer

        '++ Set Global Connection String.

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        '++ Set page title.  
        ltPageTitle.Text = "Manage " & oGlobalSettings.SysLabels("SysLabel8") & " / " & oGlobalSettings.SysLabels("SysLabel10") & " - " & oGlobalSettings.SysLabels("SysLabel23")


        '++ Check for QueueID.
        If Not Page.IsPostBack Then
            ' Only the first request carries the queue ID in the query string; postbacks read it
            ' from the hidden field written below.
            intQueueID = Request.QueryString("queueid")
            ' Set_QueueName returns the name, an empty string for a null name, or an error text
            ' when no queue row matches.
            lblQueueName.Text = Set_QueueName(intQueueID)
            lblQueueName.DataBind()

            '++ If a Queue is selected, create a list of available users for the queue.
            Set_QueueUsers(intQueueID)
        Else
            ' Postbacks recover the ID from the hidden input emitted by Literal1 on the previous
            ' response.
            intQueueID = Request.Form("queueid")
        End If

        '++ Write to Form Field to keep the queue ID alive.
        If Not IsNumeric(intQueueID) Then
            intQueueID = 0
        End If

        ' Re-emitted on every request so the queue ID survives each round trip, since lstUsers
        ' keeps its items through postbacks but the ID is not kept anywhere else.
        Literal1.Text = "<input type=""hidden"" name=""queueid"" value=""" & intQueueID & """>"
        Literal1.DataBind()

        ' Binds the page and all its child controls after the list contents above have been set.
        Page.DataBind()
    End Sub


    ''' <summary>
    ''' Handles both the Apply and OK buttons; hdnMode decides whether the page reloads or closes
    ''' after saving.
    ''' </summary>
    Public Sub Update_Click(ByVal objSender As Object, ByVal objArgs As EventArgs)
        Dim intUserID, intQueueID, intSecProfileID As Integer
        Dim CurrentMemList As String

        '++ Form Data.
        intQueueID = Request.Form("queueid")
        ' The "{ Select Below }" placeholder carries value "0", so choosing it yields 0 and the
        ' save block is skipped.
        intUserID = lstUsers.SelectedItem.Value
        intSecProfileID = lstSecProfiles.SelectedItem.Value
        ' Comma-separated group IDs posted under the field name "memlist", for example "3,7"; an
        ' empty value means the user keeps no groups.
        CurrentMemList = Request.Form("memlist")

        '++ Save settings if a Queue & User is selected.
        If intQueueID <> 0 And intUserID <> 0 Then

            ' Both checks must return True or nothing is written; the redirect below still happens
            ' either way.
            If Me.oSecurityCheck.RunCheck AndAlso Me.oSecurityCheck.IsAdministrator Then

                '++ Delete current User - Queue Skill Group assignments to move forward.
                Me.Delete_QueueGroupUsers(intQueueID, intUserID)

                '++ Create New List.
                If CurrentMemList <> "" Then
                    ' Split turns "3,7" into {"3", "7"}, and each element becomes one insert in
                    ' Assign_QueueUserSkillGroups.
                    MemList = Split(CurrentMemList, ",")

                    '++ Write Queue-Skill Groups to the Database.
                    Me.Assign_QueueUserSkillGroups(intQueueID, intUserID, MemList)
                End If

                '++ Assign User Security Profile.
                Me.Assign_SecurityProfile(intQueueID, intUserID)

            End If
        End If

        '++ Mode.
        If IsNumeric(hdnMode.Value) Then
            ' Mode 1 reloads this page for the same queue, so the user can keep editing; any other
            ' number, or a non-numeric value, goes to close.htm.
            If CInt(hdnMode.Value) = 1 Then
                ' The queue ID goes back into the query string because the reload is a fresh,
                ' non-postback request.
                Response.Redirect("manage_queue_user_groups.aspx?queueid=" & intQueueID.ToString)
                Exit Sub
            Else
                '++ Close.
                Response.Redirect("close.htm")
                Exit Sub
            End If
        Else
            Response.Redirect("close.htm")
        End If
    End Sub


    ''' <summary>
    ''' Event handler shared by the page's list controls; only a change on lstUsers does any work.
    ''' </summary>
    Public Sub ControlUpdate(ByVal objSender As Object, ByVal objArgs As EventArgs)
        ' Late-bound read of the sender's id, so it compares the control's ID string and not the
        ' object itself.
        If objSender.id = "lstUsers" Then
            Dim intUserID, intQueueID, intSecProfileID As Integer
            Dim Index As Integer

            '++ Form Data.
            intUserID = lstUsers.SelectedItem.Value
            intQueueID = Request.Form("queueid")

            ' When either ID is 0, for example the placeholder user is chosen, the profile list,
            ' both group lists and the buttons are disabled so nothing can be saved.
            If intUserID <> 0 And intQueueID <> 0 Then

                '++ Update Security Profile Selection.
                intSecProfileID = Get_SecProfileID(intQueueID, intUserID)
                ' Rebinding the list also re-inserts the "0" placeholder and re-enables the list,
                ' which the else branch below may have disabled.
                Set_SecurityProfiles(intSecProfileID)

                ' FindByValue returns Nothing when no item has that value, and IndexOf then gives
                ' -1. A profile ID of 0, which Get_SecProfileID returns when no row exists,
                ' matches the placeholder at index 0.
                Index = lstSecProfiles.Items.IndexOf(lstSecProfiles.Items.FindByValue(CStr(intSecProfileID)))

                If Index <> -1 Then
                    lstSecProfiles.SelectedIndex = Index
                End If

                '++ Update Available and Current Group Lists.
                Set_QueueSkillGroups(intQueueID)
                ' lstAvailable gets every group linked to the queue and lstCurrent only the ones
                ' this user already has, so a group can show in both lists.
                Set_QueueUserSkillGroups(intQueueID, intUserID)
                btnOK.Disabled = False
                btnApply.Disabled = False
                lstAvailable.Disabled = False
                lstCurrent.Disabled = False

            Else
                lstSecProfiles.Enabled = False
                lstAvailable.Disabled = True
                lstCurrent.Disabled = True
                btnOK.Disabled = True
                btnApply.Disabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills lstCurrent with the user's current groups in this queue, ordered by name, with GroupID
    ''' as each item's value.
    ''' </summary>
    Public Function Set_QueueUserSkillGroups(ByVal intQueueID As Integer, ByVal intUserID As Integer) As Boolean
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "SELECT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Groups.GroupName " & _
                 "FROM tbl_QueueGroupUsers Inner Join tbl_Groups " & _
                 "On tbl_QueueGroupUsers.GroupID = tbl_Groups.GroupID " & _
                 "Where QueueID = " & intQueueID.ToString & " And UserID = " & intUserID.ToString & " ORDER BY GroupName"
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstCurrent.DataSource = ds.Tables(0).DefaultView
        lstCurrent.DataValueField = "GroupID"
        lstCurrent.DataTextField = "GroupName"
        lstCurrent.DataBind()

        ds.Dispose()
        ds = Nothing
        db = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Fills lstAvailable from the queue-to-group links. The query does not remove groups the user
    ''' already holds.
    ''' </summary>
    Public Function Set_QueueSkillGroups(ByVal intQueueID As Integer) As Boolean
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "SELECT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName " & _
                 "FROM tbl_QueueGroups Inner Join tbl_Groups " & _
                 "On tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                 "Where QueueID = " & intQueueID.ToString & " ORDER BY GroupName"
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstAvailable.DataSource = ds.Tables(0).DefaultView
        lstAvailable.DataValueField = "GroupID"
        lstAvailable.DataTextField = "GroupName"
        lstAvailable.DataBind()

        ds.Dispose()
        ds = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Returns the SecProfileID of the first tbl_QueueUsers row for this queue and user, or 0 when
    ''' there is none. The 0 lines up with the placeholder item's value.
    ''' </summary>
    Public Function Get_SecProfileID(ByVal intQueueID As Integer, ByVal intUserID As Integer) As Integer
        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        Dim Exists As Boolean = False
        Dim intSecProfileID As Integer

        strSQL = "SELECT SecProfileID From tbl_QueueUsers " & _
                    "Where QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read Then
            Exists = True
            intSecProfileID = dr.Item("SecProfileID")
        End If
        dr.Close()
        dr = Nothing

        If Exists Then
            Return intSecProfileID
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' The profile ID argument is not read here; ControlUpdate selects the matching item itself
    ''' after this returns.
    ''' </summary>
    Public Function Set_SecurityProfiles(ByVal intProfileID As Integer) As Boolean
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "SELECT SecProfileID, ProfileName FROM tbl_SecurityProfiles ORDER BY ProfileName"
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstSecProfiles.DataSource = ds.Tables(0).DefaultView
        lstSecProfiles.DataValueField = "SecProfileID"
        lstSecProfiles.DataTextField = "ProfileName"
        lstSecProfiles.DataBind()
        ' Inserted after DataBind because binding a new data source replaces the existing items
        ' and would drop the placeholder.
        lstSecProfiles.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        ds.Dispose()
        ds = Nothing

        lstSecProfiles.Enabled = True

        Return True
    End Function

    ''' <summary>
    ''' Adds one item per queue user, sorted by last name, then the placeholder at index 0. The list
    ''' is filled only on the first request and relies on view state after that.
    ''' </summary>
    Public Function Set_QueueUsers(ByVal intQueueID As Integer) As Boolean
        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        Dim strName As String
        strSQL = "Select tbl_QueueUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName " & _
                    "From tbl_QueueUsers Inner Join tbl_Users On tbl_QueueUsers.UserID = tbl_Users.UserID " & _
                    "Where QueueID = " & intQueueID.ToString & " Order By LastName"
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        Do While dr.Read
            strName = ""
            ' Display text is "First Last". A null first name leaves a leading space (" Smith"),
            ' and a null last name leaves just the first name.
            If Not IsDBNull(dr.Item("FirstName")) Then strName = dr.Item("FirstName")
            If Not IsDBNull(dr.Item("LastName")) Then strName = strName & " " & dr.Item("LastName")

            lstUsers.Items.Add(New ListItem(strName, dr.Item("UserID")))
        Loop
        lstUsers.DataBind()
        lstUsers.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dr.Close()
        dr = Nothing

        Return True
    End Function

    ''' <summary>
    ''' The function name doubles as the return variable; the reader is closed before the function
    ''' returns.
    ''' </summary>
    Public Function Set_QueueName(ByVal intQueueID As Integer) As String
        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        strSQL = "Select QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read Then
            If Not IsDBNull(dr.Item("QueueName")) Then
                Set_QueueName = dr.Item("QueueName")
            Else
                Set_QueueName = ""
            End If
        Else
            Set_QueueName = "Error - Queue Does Not Exist"
        End If
        dr.Close()
        dr = Nothing
    End Function


    ''' <summary>
    ''' When auditing is on, the current assignments must be read and logged before the DELETE runs,
    ''' because afterwards there would be nothing left to describe.
    ''' </summary>
    Public Function Delete_QueueGroupUsers(ByVal intQueueID As Integer, ByVal intUserID As Integer) As Boolean
        Dim strAuditSQL, intCount
        Dim db As New SqlDatabase(strConnect)

        Dim ds As DataSet
        Dim strMessage, strQueueName, strFirstLastName, strUsername As String

        '++ Audit Logging.
        If oGlobalSettings.UserAccessAudit Then

            '++ Get Data for Logging
            strAuditSQL = "SELECT QueueName, GroupName, FirstName, LastName, Username " & _
                     "FROM tbl_QueueGroupUsers " & _
                     "INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueGroupUsers.QueueID " & _
                     "INNER JOIN tbl_Groups ON tbl_Groups.GroupID = tbl_QueueGroupUsers.GroupID " & _
                     "INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_QueueGroupUsers.UserID " & _
                     "WHERE tbl_QueueGroupUsers.QueueID = " & intQueueID.ToString & " AND tbl_QueueGroupUsers.UserID = " & intUserID.ToString
            ds = New DataSet
            ds = db.ExecuteDataSet(CommandType.Text, strAuditSQL)

            strMessage = String.Empty
            ' The template gets one line per removed group appended below the header; the
            ' [QUEUENAME], [USERFULLNAME] and [USERNAME] markers are filled in after the loop.
            strMessage = "The following " & oGlobalSettings.SysLabels("SysLabel23") & " for " & oGlobalSettings.SysLabels("SysLabel8") & ": ""[QUEUENAME]"" were removed from user [USERFULLNAME] ([USERNAME])" & vbCr & vbCr
            strQueueName = String.Empty
            strFirstLastName = String.Empty
            strUsername = String.Empty

            ' Every row shares the same queue and user, so the name fields keep the values from
            ' the last row. For rows "Billing" and "Sales", the message ends with "Billing" and
            ' "Sales" on separate lines.
            For intCount = 0 To ds.Tables(0).Rows.Count - 1
                strFirstLastName = ""
                strUsername = ""
                If Not IsDBNull(ds.Tables(0).Rows(intCount).Item("QueueName")) Then
                    strQueueName = ds.Tables(0).Rows(intCount).Item("QueueName")
                End If

                If Not IsDBNull(ds.Tables(0).Rows(intCount).Item("Firstname")) Then
                    strFirstLastName = ds.Tables(0).Rows(intCount).Item("FirstName")
                End If
                If Not IsDBNull(ds.Tables(0).Rows(intCount).Item("LastName")) Then
                    strFirstLastName = strFirstLastName & " " & ds.Tables(0).Rows(intCount).Item("LastName")
                End If

                If Not IsDBNull(ds.Tables(0).Rows(intCount).Item("Username")) Then
                    strUsername = ds.Tables(0).Rows(intCount).Item("Username")
                End If

                If Not IsDBNull(ds.Tables(0).Rows(intCount).Item("GroupName")) Then
                    strMessage = strMessage & ds.Tables(0).Rows(intCount).Item("GroupName")
                End If

                strMessage = strMessage & vbCr
            Next

            ' An audit entry is written only when the user had at least one group in the queue.
            ' With zero rows, the unfilled template is discarded.
            If ds.Tables(0).Rows.Count > 0 Then

                ' Start 1 and count -1 replace every occurrence, and CompareMethod.Text matches
                ' the markers without regard to case.
                strMessage = Replace(strMessage, "[QUEUENAME]", strQueueName, 1, -1, CompareMethod.Text)
                strMessage = Replace(strMessage, "[USERFULLNAME]", strFirstLastName, 1, -1, CompareMethod.Text)
                strMessage = Replace(strMessage, "[USERNAME]", strUsername, 1, -1, CompareMethod.Text)

                oSecurityCheck.SetUserAccessAudit(oSecurityCheck.UserID, -1, AuditType.UserMaintenance, 0, 0, strMessage)
            End If

            ds.Dispose()
        End If

        ' Removes every group link for this queue and user, which lets Assign_QueueUserSkillGroups
        ' rebuild the set from the posted list.
        strSQL = "DELETE FROM tbl_QueueGroupUsers " & _
                 "WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing


        Return True
    End Function

    ''' <summary>
    ''' Reads the profile from lstSecProfiles itself rather than from an argument, so it depends on
    ''' the list's posted selection.
    ''' </summary>
    Public Function Assign_SecurityProfile(ByVal intQueueID As Integer, ByVal intUserID As Integer) As Boolean
        Dim intCount, intSecProfileID As Integer
        Dim strFields, strValues, strSQL As String
        intSecProfileID = lstSecProfiles.SelectedItem.Value
        Dim db As New SqlDatabase(strConnect)

        '++ Delete Current Security Profile.
        strSQL = "DELETE FROM tbl_QueueUsers " & _
                 "WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
        ' Removing the old row first, then inserting, means this method leaves one row for the
        ' queue and user. With the placeholder selected, the new row gets profile 0.
        intCount = db.ExecuteNonQuery(CommandType.Text, strSQL)

        '++ Assign Security Profile.
        strFields = "(QueueID, UserID, SecProfileID)"
        strValues = "(" & intQueueID.ToString & ", " & intUserID.ToString & ", " & intSecProfileID.ToString & ")"
        strSQL = "INSERT INTO tbl_QueueUsers " & strFields & " VALUES " & strValues
        intCount = intCount + db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Called only after Delete_QueueGroupUsers, so every row the audit query reads afterwards was
    ''' inserted by this call.
    ''' </summary>
    Public Function Assign_QueueUserSkillGroups(ByVal intQueueID As Integer, ByVal intUserID As Integer, ByVal MemList As System.Array) As Boolean
        Dim intCount As Integer
        Dim strFields, strValues, strSQL As String
        Dim db As New SqlDatabase(strConnect)
        strFields = "(QueueID, GroupID, UserID)"
        Dim intRow As Integer

        '++ Write to Members for the Queue.
        For intRow = 0 To MemList.Length - 1
            ' CInt throws on a non-numeric element, which stops the loop with the earlier inserts
            ' already written. A repeated ID is inserted again as given.
            strValues = "(" & intQueueID.ToString & ", " & CInt(MemList(intRow)).ToString & ", " & intUserID.ToString & ")"
            strSQL = "INSERT INTO tbl_QueueGroupUsers " & strFields & " VALUES " & strValues
            intCount = intCount + db.ExecuteNonQuery(CommandType.Text, strSQL)
        Next

        ' Same message pattern as Delete_QueueGroupUsers, but the data is read after the inserts,
        ' so it lists the groups that were just added.
        If oGlobalSettings.UserAccessAudit Then

            '++ Get Data for Logging
            strSQL = "SELECT QueueName, GroupName, FirstName, LastName, Username " & _
                     "FROM tbl_QueueGroupUsers " & _
                     "INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueGroupUsers.QueueID " & _
                     "INNER JOIN tbl_Groups ON tbl_Groups.GroupID = tbl_QueueGroupUsers.GroupID " & _
                     "INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_QueueGroupUsers.UserID " & _
                     "WHERE tbl_QueueGroupUsers.QueueID = " & intQueueID.ToString & " AND tbl_QueueGroupUsers.UserID = " & intUserID.ToString
            Dim ds As New DataSet
            ds = db.ExecuteDataSet(CommandType.Text, strSQL)

            Dim strMessage As String = String.Empty
            strMessage = "The following " & oGlobalSettings.SysLabels("SysLabel23") & " for " & oGlobalSettings.SysLabels("SysLabel8") & ": ""[QUEUENAME]"" were added for user [USERFULLNAME] ([USERNAME])" & vbCr & vbCr

            Dim strQueueName As String = String.Empty
            Dim strFirstLastName As String = String.Empty
            Dim strUsername As String = String.Empty

            For intRow = 0 To ds.Tables(0).Rows.Count - 1
                strFirstLastName = ""
                strUsername = ""
                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("QueueName")) Then
                    strQueueName = ds.Tables(0).Rows(intRow).Item("QueueName")
                End If

                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("Firstname")) Then
                    strFirstLastName = ds.Tables(0).Rows(intRow).Item("FirstName")
                End If
                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("LastName")) Then
                    strFirstLastName = strFirstLastName & " " & ds.Tables(0).Rows(intRow).Item("LastName")
                End If

                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("Username")) Then
                    strUsername = ds.Tables(0).Rows(intRow).Item("Username")
                End If

                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("GroupName")) Then
                    strMessage = strMessage & ds.Tables(0).Rows(intRow).Item("GroupName")
                End If

                strMessage = strMessage & vbCr
            Next

            ' With an empty member list this method is not reached, so any audit written here
            ' names at least one added group.
            If ds.Tables(0).Rows.Count > 0 Then

                strMessage = Replace(strMessage, "[QUEUENAME]", strQueueName, 1, -1, CompareMethod.Text)
                strMessage = Replace(strMessage, "[USERFULLNAME]", strFirstLastName, 1, -1, CompareMethod.Text)
                strMessage = Replace(strMessage, "[USERNAME]", strUsername, 1, -1, CompareMethod.Text)

                oSecurityCheck.SetUserAccessAudit(oSecurityCheck.UserID, -1, AuditType.UserMaintenance, 0, 0, strMessage)
            End If

            ds.Dispose()
        End If

        db = Nothing

        Return True
    End Function

End Class
