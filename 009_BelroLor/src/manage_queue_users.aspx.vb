' A web page for editing which users belong to a queue. On first load it shows the queue name and
' fills the available list with users who are not archived. It also fills the current list with
' the queue's members, enables OK only for administrators, and writes the queue id into a hidden
' field. On postback, if the caller is an administrator and the posted id is numeric, it reads
' each submitted member's existing security profile, deletes every membership for the queue,
' reinserts the submitted members with those profiles and reloads the current list. Get_SecProfile
' must run before Delete_QueueUsers, because the profiles live in the rows that the delete
' removes.
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Class manage_queue_users
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by Page_Load's helpers Get_SecProfile, Set_QueueName, Set_SystemUsers and
    ''' Set_QueueUsers, while Assign_QueueUsers and Delete_QueueUsers declare their own local strSQL
    ''' that hides this field.
    ''' </summary>
    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' MemList holds the submitted user ids, and SecList receives one profile id per MemList entry
    ''' in the same order, so the two are paired by index when rows are inserted.
    ''' </summary>
    Dim MemList As Array
    Dim SecList As New ArrayList
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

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
        Dim intQueueID As Integer

        ' Set before RunCheck below and before any helper calls SetUserAccessAudit, since both go
        ' through this object.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        LiteralTitle.Text = "Manage " & oGlobalSettings.SysLabels("SysLabel8") & " Users"

        If Not Page.IsPostBack Then

            'if this is the initial load of the page then we need
            'to first get the current queue name, then get the system
            'users that are available to be assigned to this queue

            intQueueID = Request.QueryString("queueid")
            ' An id with no matching queue row still renders, showing the error text returned by
            ' Set_QueueName instead of a name.
            lblQueueName.Text = Set_QueueName(intQueueID)
            lblQueueName.DataBind()

            ' Lists every non-archived user, including users already in the queue.
            Set_SystemUsers()

            If IsNumeric(intQueueID) Then

                Set_QueueUsers(intQueueID)

            Else

                intQueueID = 0

            End If

            ' OK starts disabled and is enabled only when RunCheck succeeds and the user is an
            ' administrator; the postback branch repeats the check on the server.
            btnOK.Disabled = True

            If oSecurityCheck.RunCheck Then
                If oSecurityCheck.IsAdministrator Then
                    btnOK.Disabled = False
                End If
            End If

            ' The hidden field carries the queue id into the postback, where it is read from
            ' Request.Form instead of the query string.
            Literal1.Text = "<input type=""hidden"" name=""queueid"" value=""" & intQueueID & """>"
            Literal1.DataBind()


        Else

            intQueueID = Request.Form("queueid")
            ' Expected to be a comma-separated list of user ids, for example "12,7,30", which
            ' Split turns into three entries.
            Dim lstCurrent As String = Request.Form("memlist")

            ' AndAlso short-circuits, so the security check only runs for a numeric id; if any
            ' test fails, nothing is changed and the current list is not reloaded.
            If IsNumeric(intQueueID) AndAlso oSecurityCheck.RunCheck AndAlso oSecurityCheck.IsAdministrator Then

                If lstCurrent <> "" Then
                    MemList = Split(lstCurrent, ",")

                    ' Profiles are read before the delete because the delete removes the rows
                    ' holding them; for "12,7", where 12 had profile 3 and 7 was not a member,
                    ' SecList becomes {3, 0}.
                    Get_SecProfile(intQueueID, MemList, SecList)
                    Delete_QueueUsers(intQueueID)

                    Assign_QueueUsers(intQueueID, MemList, SecList)
                Else
                    ' With an empty member list every membership is removed, and Assign_QueueUsers
                    ' inserts nothing but still runs its audit and optional workbasket cleanup.
                    Delete_QueueUsers(intQueueID)
                    Assign_QueueUsers(intQueueID, New String() {}, SecList)
                End If

                ' Reloads the current list from the database so it shows what was actually stored.
                Set_QueueUsers(intQueueID)

            End If

        End If

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Runs one query per submitted id and appends the stored SecProfileID for that user in this
    ''' queue, or 0 when the user has no row, so SecList ends up with exactly one entry per MemList
    ''' element. Each reader is closed inside the loop before the next query opens one. Always
    ''' returns True.
    ''' </summary>
    Function Get_SecProfile(ByVal intQueueID As Integer, ByVal MemList As Array, ByVal SecList As ArrayList) As Boolean

        Dim strTemp As String
        Dim intCounter As Integer

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sdrTemp As SqlDataReader

        For intCounter = 0 To MemList.Length - 1
            strTemp = MemList(intCounter)
            strSQL = "Select SecProfileID From tbl_QueueUsers Where QueueID = " & intQueueID.ToString & " AND UserID = @UserID"
            Dim cmdTemp As DbCommand = db.GetSqlStringCommand(strSQL)
            ' The id text from the form is passed as an Int32 parameter, so it is converted when
            ' the command is built.
            db.AddInParameter(cmdTemp, "@UserID", DbType.Int32, strTemp)
            sdrTemp = db.ExecuteReader(cmdTemp)
            If sdrTemp.Read Then
                SecList.Add(sdrTemp("SecProfileID"))
            Else
                SecList.Add(0)
            End If
            sdrTemp.Close()
        Next

        sdrTemp = Nothing
        db = Nothing

        Return True

    End Function


    ''' <summary>
    ''' Inserts one tbl_QueueUsers row per member, pairing MemList(i) with SecList(i), so SecList
    ''' must hold at least as many entries as MemList. It then optionally audits the result and,
    ''' when hdnRemove is "2", removes departed users from the queue's group rows. Returns True.
    ''' </summary>
    Function Assign_QueueUsers(ByVal intQueueID As Integer, ByVal MemList As Array, ByVal SecList As ArrayList) As Boolean

        Dim strFields As String
        Dim strValues As String
        Dim strSQL As String
        Dim i As Integer
        Dim intTotal As Integer

        Dim db As Database = New SqlDatabase(strConnect)


        strFields = "(QueueID, UserID, SecProfileID)"

        For i = 0 To MemList.Length - 1
            strValues = "(" & intQueueID & ", @UserID, " & SecList.Item(i) & ")"
            strSQL = "INSERT INTO tbl_QueueUsers " & strFields & " VALUES " & strValues
            Dim cmdInsert As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdInsert, "@UserID", DbType.Int32, MemList(i))
            intTotal += db.ExecuteNonQuery(cmdInsert)
        Next

        ' The query selects every row now in the queue after the inserts, so the audit lists all
        ' current members.
        If oGlobalSettings.UserAccessAudit = True Then
            'audit log changes
            strSQL = "SELECT QueueName, FirstName, LastName, Username FROM tbl_QueueUsers " &
                     "INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueUsers.QueueID " &
                     "INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_QueueUsers.UserID " &
                     "WHERE tbl_QueueUsers.QueueID = " & intQueueID.ToString

            Dim dsTemp As New DataSet
            dsTemp = db.ExecuteDataSet(CommandType.Text, strSQL)

            Dim strTempDetails As String = String.Empty
            ' The queue name is only known from the query rows, so a placeholder is written now
            ' and replaced after the loop with the last non-null name read.
            strTempDetails = "The following users have been added to " & oGlobalSettings.SysLabels("SysLabel8") & ": ""[QUEUENAME]""" & vbCr & vbCr
            Dim strQueueName As String = String.Empty
            For i = 0 To dsTemp.Tables(0).Rows.Count - 1

                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("QueueName"))) Then
                    strQueueName = dsTemp.Tables(0).Rows(i).Item("QueueName")
                End If

                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("Firstname"))) Then
                    strTempDetails &= dsTemp.Tables(0).Rows(i).Item("FirstName")
                End If
                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("LastName"))) Then
                    strTempDetails &= " " & dsTemp.Tables(0).Rows(i).Item("LastName")
                End If
                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("Username"))) Then
                    strTempDetails &= " (" & dsTemp.Tables(0).Rows(i).Item("Username") & ")"
                End If
                strTempDetails &= vbCr

            Next

            ' When the query returns no rows the message is discarded and no audit entry is
            ' written.
            If dsTemp.Tables(0).Rows.Count > 0 Then
                'logging
                strTempDetails = Replace(strTempDetails, "[QUEUENAME]", strQueueName, 1, -1, CompareMethod.Text)
                oSecurityCheck.SetUserAccessAudit(oSecurityCheck.UserID, -1, AuditType.UserMaintenance, 0, 0, strTempDetails)
            End If
            dsTemp.Dispose()
        End If

        ' hdnRemove is a hidden field on the page; it is set back to "0" after the cleanup, so the
        ' removal is not repeated on a later postback unless the value is set to "2" again.
        If hdnRemove.Value = "2" Then
            'user has indicated that the selected users should removed completely from 
            'the workbaskets in which they should not exist any longer (i.e. once removed
            'from the queue they should also be removed from all workbaskets in that queue
            '
            'step one - get user information 
            'step two - delete user from all workbaskets in that queue

            If oGlobalSettings.UserAccessAudit = True Then
                'audit log changes
                strSQL = "SELECT QueueName, FirstName, LastName, Username FROM tbl_QueueGroupUsers " &
                         " INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueGroupUsers.QueueID " &
                         " INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_QueueGroupUsers.UserID " &
                         " WHERE tbl_QueueGroupUsers.QueueID = " & intQueueID.ToString & " AND tbl_QueueGroupUsers.UserID NOT IN (SELECT UserID FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString & ")"

                ' This audit must come before the DELETE below because it selects the same rows
                ' that the DELETE removes.
                Dim dsTemp2 As New DataSet
                dsTemp2 = db.ExecuteDataSet(CommandType.Text, strSQL)

                Dim strTempDetails As String = String.Empty
                strTempDetails = "The following users have been removed from all " & oGlobalSettings.SysLabels("SysLabel9") & " in " & oGlobalSettings.SysLabels("SysLabel8") & ": [QUEUENAME]" & vbCr & vbCr
                Dim strQueueName As String = String.Empty
                For i = 0 To dsTemp2.Tables(0).Rows.Count - 1

                    If (Not IsDBNull(dsTemp2.Tables(0).Rows(i).Item("QueueName"))) Then
                        strQueueName = dsTemp2.Tables(0).Rows(i).Item("QueueName")
                    End If

                    If (Not IsDBNull(dsTemp2.Tables(0).Rows(i).Item("Firstname"))) Then
                        strTempDetails &= dsTemp2.Tables(0).Rows(i).Item("FirstName")
                    End If
                    If (Not IsDBNull(dsTemp2.Tables(0).Rows(i).Item("LastName"))) Then
                        strTempDetails &= " " & dsTemp2.Tables(0).Rows(i).Item("LastName")
                    End If
                    If (Not IsDBNull(dsTemp2.Tables(0).Rows(i).Item("Username"))) Then
                        strTempDetails &= " (" & dsTemp2.Tables(0).Rows(i).Item("Username") & ")"
                    End If
                    strTempDetails &= vbCr

                Next

                If dsTemp2.Tables(0).Rows.Count > 0 Then
                    'logging
                    strTempDetails = Replace(strTempDetails, "[QUEUENAME]", strQueueName, 1, -1, CompareMethod.Text)
                    oSecurityCheck.SetUserAccessAudit(oSecurityCheck.UserID, -1, AuditType.UserMaintenance, 0, 0, strTempDetails)
                End If
                dsTemp2.Dispose()
            End If

            ' The NOT IN subquery reads tbl_QueueUsers after the inserts above, so only users
            ' absent from the newly saved membership lose their group rows in this queue.
            strSQL = "DELETE FROM tbl_QueueGroupUsers WHERE QueueID = " & intQueueID.ToString & " AND UserID NOT IN (SELECT UserID FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString & ")"
            intTotal = db.ExecuteNonQuery(CommandType.Text, strSQL)

            hdnRemove.Value = "0"

        End If

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Removes every membership row for the queue. When auditing is on, it first lists those
    ''' members in one audit entry, which has to happen before the DELETE because the rows are gone
    ''' afterwards. Returns True.
    ''' </summary>
    Function Delete_QueueUsers(ByVal intQueueID As Integer) As Boolean

        Dim strSQL As String = ""

        Dim db As Database = New SqlDatabase(strConnect)

        If oGlobalSettings.UserAccessAudit = True Then
            'audit log changes
            strSQL = "SELECT QueueName, FirstName, LastName, Username FROM tbl_QueueUsers " &
                     "INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueUsers.QueueID " &
                     "INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_QueueUsers.UserID " &
                     "WHERE tbl_QueueUsers.QueueID = " & intQueueID.ToString

            Dim dsTemp As New DataSet
            dsTemp = db.ExecuteDataSet(CommandType.Text, strSQL)

            Dim strTempDetails As String = String.Empty
            strTempDetails = "The following users have been deleted from " & oGlobalSettings.SysLabels("SysLabel8") & ": ""[QUEUENAME]""" & vbCr & vbCr
            Dim strQueueName As String = String.Empty
            Dim i As Integer = 0
            For i = 0 To dsTemp.Tables(0).Rows.Count - 1

                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("QueueName"))) Then
                    strQueueName = dsTemp.Tables(0).Rows(i).Item("QueueName")
                End If

                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("Firstname"))) Then
                    strTempDetails &= dsTemp.Tables(0).Rows(i).Item("FirstName")
                End If
                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("LastName"))) Then
                    strTempDetails &= " " & dsTemp.Tables(0).Rows(i).Item("LastName")
                End If
                If (Not IsDBNull(dsTemp.Tables(0).Rows(i).Item("Username"))) Then
                    strTempDetails &= " (" & dsTemp.Tables(0).Rows(i).Item("Username") & ")"
                End If
                strTempDetails &= vbCr

            Next

            If dsTemp.Tables(0).Rows.Count > 0 Then
                'logging
                strTempDetails = Replace(strTempDetails, "[QUEUENAME]", strQueueName, 1, -1, CompareMethod.Text)
                oSecurityCheck.SetUserAccessAudit(oSecurityCheck.UserID, -1, AuditType.UserMaintenance, 0, 0, strTempDetails)
            End If
            dsTemp.Dispose()
        End If

        strSQL = "DELETE FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns the queue's name, an empty string when the name is null, or a fixed error text when
    ''' no queue has that id.
    ''' </summary>
    Function Set_QueueName(ByVal intQueueID As Integer) As String

        Dim strTemp As String
        Dim db As Database = New SqlDatabase(strConnect)

        strSQL = "Select QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString

        Dim sdTemp As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        If sdTemp.Read Then
            If Not IsDBNull(sdTemp("QueueName")) Then
                strTemp = sdTemp("QueueName")
            Else
                strTemp = ""
            End If

        Else

            strTemp = "Error - Queue Does Not Exist"

        End If

        sdTemp.Close()
        sdTemp = Nothing

        Return strTemp

    End Function

    ''' <summary>
    ''' Adds one item per non-archived user, treating a null Archived as not archived. The item text
    ''' is "First Last" and its value is the UserID. A user with only a last name gets a leading
    ''' space. Items are appended without clearing the list, so this is only called on the initial
    ''' load.
    ''' </summary>
    Function Set_SystemUsers() As Boolean

        Dim strTemp As String
        Dim db As Database = New SqlDatabase(strConnect)

        strSQL = "SELECT UserID, FirstName, LastName FROM tbl_Users " &
                 " WHERE (Archived = 0 OR Archived IS NULL) ORDER BY LastName"

        Dim sdTemp As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        Do While sdTemp.Read

            strTemp = ""

            If (Not IsDBNull(sdTemp("FirstName"))) Then strTemp = sdTemp("FirstName")
            If (Not IsDBNull(sdTemp("LastName"))) Then strTemp = strTemp & " " & sdTemp("LastName")

            lstAvailable.Items.Add(New ListItem(strTemp, sdTemp("UserID")))

        Loop

        lstAvailable.DataBind()

        sdTemp.Close()
        sdTemp = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Clears lstCurrent first, so calling this again after a save replaces the list instead of
    ''' duplicating it. It then adds one item per member, ordered by last name, with the UserID as
    ''' the item value.
    ''' </summary>
    Function Set_QueueUsers(ByVal intQueueID As Integer) As Boolean

        Dim strTemp As String
        lstCurrent.Items.Clear()
        Dim db As Database = New SqlDatabase(strConnect)

        strSQL = "SELECT tbl_QueueUsers.QueueID, tbl_QueueUsers.UserID, tbl_Users.FirstName, tbl_Users.LastName FROM tbl_QueueUsers " &
                 "Inner Join tbl_Users On tbl_QueueUsers.UserID = tbl_Users.UserID " &
                 "Where QueueID = " & intQueueID.ToString & " ORDER BY LastName"

        Dim sdTemp As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        Do While sdTemp.Read

            strTemp = ""

            If (Not IsDBNull(sdTemp("FirstName"))) Then strTemp = sdTemp("FirstName")
            If (Not IsDBNull(sdTemp("LastName"))) Then strTemp = strTemp & " " & sdTemp("LastName")

            lstCurrent.Items.Add(New ListItem(strTemp, sdTemp("UserID")))

        Loop

        lstCurrent.DataBind()

        sdTemp.Close()
        sdTemp = Nothing

        Return True

    End Function

End Class
