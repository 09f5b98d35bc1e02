' Lets an administrator choose which skill groups belong to a queue, using two list boxes:
' lstAvailable holds every group and lstCurrent holds the groups already linked to the queue in
' tbl_QueueGroups. On first load the queue ID comes from the query string and is stored in a
' hidden field so the postback can read it back. On postback the page replaces the queue's whole
' group set. Delete_QueueSkillGroups first removes every link, then Assign_QueueSkillGroups
' inserts one row per ID in the comma-separated memlist form field, so the delete must run before
' the inserts. Saving and the enabled OK button both depend on the same security check.
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Partial Class manage_queue_groups
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by several methods, each of which overwrites it with its own query before running it.
    ''' </summary>
    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Holds the group ID strings split from the posted memlist value.
    ''' </summary>
    Dim MemList As Array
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

        ' The security check needs its connection string before RunCheck or IsAdministrator is
        ' called, both below and in the postback branch.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not Page.IsPostBack Then

            ' Converts the query-string text to Int32 at this assignment, so text that is not a
            ' number raises an exception here.
            Dim intQueueID As Int32 = Request.QueryString("queueid")

            ' Shows the queue's name; an ID with no tbl_Queues row shows the error text returned
            ' by Set_QueueName instead of failing.
            lblQueueName.Text = Set_QueueName(intQueueID)
            lblQueueName.DataBind()

            'Get available skill groups for queues
            Set_SystemSkillGroups()

            'Set Skill Groups for Queue
            If IsNumeric(intQueueID) Then
                Set_QueueSkillGroups(intQueueID)
            Else
                intQueueID = 0 'Set to zero for new queue
            End If

            ' The OK button starts disabled and is enabled only when RunCheck passes and the user
            ' is an administrator, the same test the postback applies before saving.
            btnOK.Disabled = True
            '   OK if not a demo user. Set up?
            If oSecurityCheck.RunCheck Then
                If oSecurityCheck.IsAdministrator() Then
                    btnOK.Disabled = False
                End If
            End If
            ' Kept in a hidden input so the postback branch can recover which queue is being
            ' edited.
            txtQueueID.Value = intQueueID.ToString

            ltPageTitle.Text = "Manage " & oGlobalSettings.SysLabels("SysLabel8") & " " & oGlobalSettings.SysLabels("SysLabel23")

        Else
            'Hidden Input Controls Values do not survive Post Backs
            'So we need to Capture Them on Each Round Trip
            Dim intQueueID As Int32 = CInt(txtQueueID.Value)
            ' memlist is read as a comma-separated list of group IDs, e.g. "3,7,12"; an empty
            ' value leaves the queue with no groups once the delete below has run.
            Dim strList As String = Request.Form("memlist")

            ' Nothing is saved unless the user passes the security check, but the redirect below
            ' happens either way.
            If IsNumeric(intQueueID) AndAlso oSecurityCheck.RunCheck AndAlso oSecurityCheck.IsAdministrator() Then
                'Delete any exisiting 
                '   team staff records for this 
                '   queue id
                Delete_QueueSkillGroups(intQueueID)
                'Assign Staff to Queue
                If strList <> "" Then
                    ' For "3,7,12" Split gives three strings, and Assign_QueueSkillGroups inserts
                    ' the rows (queue, 3), (queue, 7) and (queue, 12).
                    MemList = Split(strList, ",")
                    Assign_QueueSkillGroups(intQueueID, MemList)
                End If
            End If

            'Lastly - close the window
            Response.Redirect("close.htm")

        End If

        ' Response.Redirect ends the response by default, so this binding is reached only on the
        ' first load.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Inserts one tbl_QueueGroups row per MemList entry, one statement at a time. Each entry goes
    ''' through CInt, so a non-numeric entry raises an exception and stops the loop, leaving the
    ''' rows before it inserted. Returns True whenever the loop finishes.
    ''' </summary>
    Public Function Assign_QueueSkillGroups(ByVal intQueueID As Int32, ByVal MemList As Array) As Boolean
        Dim rowcount As integer

        Dim strFields, strValues, strSQL As String
        Dim varCount As Int32
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strFields = "(QueueID, GroupID)"

        For varCount = 0 To memlist.Length - 1
            strValues = "(" & intQueueID.ToString & ", " & CInt(memlist(varCount)).ToString & ")"
            strSQL = "INSERT INTO tbl_QueueGroups " & strFields & " VALUES " & strValues
            rowcount = rowcount + db.ExecuteNonQuery(CommandType.Text, strSQL)

        Next

        'Release Resources
        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Removes every group link for the queue so that the inserts that follow define the complete
    ''' set; returns True once the statement has run.
    ''' </summary>
    Public Function Delete_QueueSkillGroups(ByVal intQueueID As Int32) As Boolean
        'Delete Skill Groups for this Queue
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim strSQL As String = "DELETE FROM tbl_QueueGroups WHERE QueueID = " & intQueueID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    ''' <summary>
    ''' Returns the queue's name, an empty string when the stored name is NULL, or an error message
    ''' when no tbl_Queues row has that ID.
    ''' </summary>
    Public Function Set_QueueName(ByVal intQueueID As Int32) As String
        Dim strReturn As String

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "Select QueueName From tbl_Queues Where QueueID = " & intQueueID

        Dim drQueue As SqlDataReader
        drQueue = db.ExecuteReader(CommandType.Text, strSQL)
        If drQueue.Read Then
            If Not IsDBNull(drQueue("QueueName")) Then
                strReturn = CStr(drQueue("QueueName"))
            Else
                strReturn = ""
            End If
        Else
            strReturn = "Error - Queue Does Not Exist"
        End If

        'Release Resources
        drQueue.Close()
        drQueue = Nothing

        Return strReturn

    End Function


    ''' <summary>
    ''' Fills lstAvailable with every group from tbl_Groups, sorted by name, with GroupID as each
    ''' item's value.
    ''' </summary>
    Public Function Set_SystemSkillGroups() As Boolean

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "Select GroupID, GroupName From tbl_Groups Order By GroupName"
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstAvailable.DataSource = ds.Tables(0).DefaultView
        lstAvailable.DataValueField = "GroupID"
        lstAvailable.DataTextField = "GroupName"
        lstAvailable.DataBind()


        'Release Resources
        ds.Dispose()
        ds = Nothing

        Return True

    End Function


    ''' <summary>
    ''' Fills lstCurrent with only the groups linked to this queue, joining tbl_QueueGroups to
    ''' tbl_Groups for the names; a queue with no links gives an empty list.
    ''' </summary>
    Public Function Set_QueueSkillGroups(ByVal intQueueID As Int32) As Boolean
        'Repopulate Available Skill Group With Data from Database
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "SELECT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName " & _
                "FROM tbl_QueueGroups Inner Join tbl_Groups On tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                "Where QueueID = " & intQueueID & " " & _
                "ORDER BY GroupName"
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstCurrent.DataSource = ds.Tables(0).DefaultView
        lstCurrent.DataValueField = "GroupID"
        lstCurrent.DataTextField = "GroupName"
        lstCurrent.DataBind()

        'Release Resources
        ds.Dispose()
        ds = Nothing

        Return True

    End Function
End Class
