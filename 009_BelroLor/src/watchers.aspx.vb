' Adds an email address as a watcher of a queue, a queue group, a single record, or new records
' arriving in a queue, and shows a heading that names what is watched. Page_Load reads the numeric
' ids from the query string and passes them, with the address typed into txtEmailAddress, to
' Add_Watcher. Add_Watcher picks the target table from the watcher type and, for types 3 and 4,
' from the record type. It deletes any existing row with the same key and address before
' inserting, so repeated submits leave a single row. The heading is chosen from the same type
' numbers, using labels from GlobalSettings.SysLabels.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data: Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Class Watchers
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' These ids are public, are reset in every Page_Load, and stay 0 when the request has no
    ''' numeric value for them.
    ''' </summary>
    Public intWatcherType As Integer = 0
    Public intQueueID As Integer = 0
    Public intGroupID As Integer = 0
    Public intRecordID As Integer = 0
    Public intRecordTypeID As Integer = 0
    ''' <summary>
    ''' Read when the page object is constructed; only Add_Watcher uses it.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim strEmailAddress As String = ""

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        'Put user code to initialize the page here
        intWatcherType = 0
        intQueueID = 0
        intGroupID = 0
        intRecordID = 0
        intRecordTypeID = 0
        If Not Page.IsPostBack Then
            ' IsNumeric guards the implicit string-to-Integer conversion, so text such as "abc"
            ' leaves the id at 0 instead of throwing.
            If IsNumeric(Request.QueryString("watchertype")) Then
                intWatcherType = Request.QueryString("watchertype")
            End If
            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = Request.QueryString("queueid")
            End If
            If IsNumeric(Request.QueryString("groupid")) Then
                intGroupID = Request.QueryString("groupid")
            End If
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = Request.QueryString("recordid")
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = Request.QueryString("recordtypeid")
            End If
        Else
            ' On a postback, a numeric form field of the same name decides whether each id is
            ' taken, but the value assigned is still read from the query string.
            If IsNumeric(Request.Form("watchertype")) Then
                intWatcherType = Request.QueryString("watchertype")
            End If
            If IsNumeric(Request.Form("queueid")) Then
                intQueueID = Request.QueryString("queueid")
            End If
            If IsNumeric(Request.Form("groupid")) Then
                intGroupID = Request.QueryString("groupid")
            End If
            If IsNumeric(Request.Form("recordid")) Then
                intRecordID = Request.QueryString("recordid")
            End If
            If IsNumeric(Request.Form("recordtypeid")) Then
                intRecordTypeID = Request.QueryString("recordtypeid")
            End If
            strEmailAddress = ""
            strEmailAddress = txtEmailAddress.Text
            ' An empty box adds nothing; afterwards the box is cleared so the page comes back
            ' ready for another address.
            If strEmailAddress <> "" Then
                Add_Watcher(strEmailAddress, intWatcherType, intQueueID, intGroupID, intRecordID, intRecordTypeID)
            End If
            txtEmailAddress.Text = ""
        End If

        ' Types 1 and 2 depend only on the watcher type, while 3 and 4 also need record type 1, 4
        ' or 8; any other combination leaves lblWatcherType unchanged.
        Select Case intWatcherType
            Case 1
                lblWatcherType.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel8")) & " Watchers"
            Case 2
                lblWatcherType.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel9")) & " Watchers"
            Case 3
                Select Case intRecordTypeID
                    Case 1
                        lblWatcherType.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel1")) & " Watchers"
                    Case 4
                        lblWatcherType.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel33")) & " Watchers"
                    Case 8
                        lblWatcherType.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel41")) & " Watchers"
                    Case Else
                        'nothing for now..
                End Select
            Case 4
                Select Case intRecordTypeID
                    Case 1
                        lblWatcherType.Text = "New " & CStr(oGlobalSettings.SysLabels.Item("SysLabel1")) & " Watchers"
                    Case 4
                        lblWatcherType.Text = "New " & CStr(oGlobalSettings.SysLabels.Item("SysLabel33")) & " Watchers"
                    Case 8
                        lblWatcherType.Text = "New " & CStr(oGlobalSettings.SysLabels.Item("SysLabel41")) & " Watchers"
                    Case Else
                        'nothing for now..
                End Select
            Case Else
                'nothing for now..
        End Select

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Builds the delete and insert statements for the chosen watcher table, then runs them in that
    ''' order; it returns True whether or not any row was written.
    ''' </summary>
    Public Function Add_Watcher(ByVal strEmailAddress As String, ByVal intWatcherType As Integer, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim strDelSQL As String = String.Empty
        Dim strValues As String = String.Empty
        Dim DB As New SqlDatabase(strConnect)

        strSQL = ""

        ' Type 1 keys on the queue, type 2 on queue and group, type 3 on the record id, and type 4
        ' on the queue id in the new-record tables. For example, type 4 with record type 4 and
        ' queue 12 deletes from tbl_NewProblemQueueWatchers where QueueID = 12 and Email = @Email,
        ' then inserts (12, @Email).
        Select Case intWatcherType
            Case 1 'Queues
                strValues = "(" & intQueueID.ToString & ", @Email)"
                strSQL = "INSERT INTO tbl_QueueWatchers (QueueID, Email) VALUES " & strValues
                strDelSQL = "DELETE FROM tbl_QueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = @Email"
            Case 2 'Group Queues
                strValues = "(" & intQueueID.ToString & ", " & intGroupID.ToString & ", @Email)"
                strSQL = "INSERT INTO tbl_QueueGroupWatchers (QueueID, GroupID, Email) VALUES " & strValues
                strDelSQL = "DELETE FROM tbl_QueueGroupWatchers WHERE QueueID = " & intQueueID.ToString & " AND GroupID = " & intGroupID.ToString & " AND Email = @Email"
            Case 3 'Specific Record
                Select Case intRecordTypeID
                    Case 1 'Calls
                        strValues = "(" & intRecordID.ToString & ", @Email)"
                        strSQL = "INSERT INTO tbl_CallWatchers (CallID, Email) VALUES " & strValues
                        strDelSQL = "DELETE FROM tbl_CallWatchers WHERE CallID = " & intRecordID.ToString & " AND Email = @Email"
                    Case 4 'Problems
                        strValues = "(" & intRecordID.ToString & ", @Email)"
                        strSQL = "INSERT INTO tbl_ProblemWatchers (ProblemID, Email) VALUES " & strValues
                        strDelSQL = "DELETE FROM tbl_ProblemWatchers WHERE ProblemID = " & intRecordID.ToString & " AND Email = @Email"
                    Case 8 'Change Requests
                        strValues = "(" & intRecordID.ToString & ", @Email)"
                        strSQL = "INSERT INTO tbl_ChangeRequestWatchers (ChangeRequestID, Email) VALUES " & strValues
                        strDelSQL = "DELETE FROM tbl_ChangeRequestWatchers WHERE ChangeRequestID = " & intRecordID.ToString & " AND Email = @Email"
                End Select
            Case 4
                Select Case intRecordTypeID
                    Case 1 'New Call Queue watchers
                        strValues = "(" & intQueueID.ToString & ", @Email)"
                        strSQL = "INSERT INTO tbl_NewCallQueueWatchers (QueueID, Email) VALUES " & strValues
                        strDelSQL = "DELETE FROM tbl_NewCallQueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = @Email"
                    Case 4 'New Problem Queue watchers
                        strValues = "(" & intQueueID.ToString & ", @Email)"
                        strSQL = "INSERT INTO tbl_NewProblemQueueWatchers (QueueID, Email) VALUES " & strValues
                        strDelSQL = "DELETE FROM tbl_NewProblemQueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = @Email"
                    Case 8 'New Change Request Queue watchers
                        strValues = "(" & intQueueID.ToString & ", @Email)"
                        strSQL = "INSERT INTO tbl_NewChangeRequestQueueWatchers (QueueID, Email) VALUES " & strValues
                        strDelSQL = "DELETE FROM tbl_NewChangeRequestQueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = @Email"
                    Case Else
                        'nothing for now
                End Select
            Case Else
                'nothing for now
        End Select

        ' An empty strSQL means the type combination matched no case, so nothing is executed;
        ' otherwise the delete runs first so the insert cannot leave a duplicate entry for the
        ' same key and address.
        If strSQL <> "" Then
            Dim cmdDelete As DbCommand = DB.GetSqlStringCommand(strDelSQL)
            ' Each command needs its own @Email parameter because parameters are attached to a
            ' single command.
            DB.AddInParameter(cmdDelete, "@Email", DbType.String, strEmailAddress)
            DB.ExecuteNonQuery(cmdDelete)
            Dim cmdInsert As DbCommand = DB.GetSqlStringCommand(strSQL)
            DB.AddInParameter(cmdInsert, "@Email", DbType.String, strEmailAddress)
            DB.ExecuteNonQuery(cmdInsert)
        End If

        DB = Nothing

        Return True

    End Function

End Class
