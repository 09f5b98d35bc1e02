' Lists the email addresses that watch a queue, a queue and group pair, a single record, or new
' records in a queue, and removes one address when the page is posted back with an email field.
' Page_Load resets the five selectors on each request and reads them from the request. On a
' postback it deletes the posted address, if any, and then lists the watchers again. Show_Watchers
' and Delete_Watchers use the same mapping from watcher type and record type to a watcher table
' and key column. Both build their statements in the class-level strSQL field.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Data
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

#End Region

Partial Public Class watcherlist
    Inherits System.Web.UI.Page

#Region "Local variables"
    Private strSQL As String
#End Region

    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Reset at the start of each Page_Load and then filled from the request; a selector that is
    ''' missing or non-numeric stays 0.
    ''' </summary>
    Public intWatcherType As Integer = 0
    Public intQueueID As Integer = 0
    Public intGroupID As Integer = 0
    Public intRecordID As Integer = 0
    Public intRecordTypeID As Integer = 0

    ''' <summary>
    ''' Address posted in the email form field; an empty value skips the delete.
    ''' </summary>
    Dim strEmailAddress As String = String.Empty

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both branches end by calling Show_Watchers and then Page.DataBind, so the grid always
    ''' reflects the current selectors after any delete.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        intWatcherType = 0
        intQueueID = 0
        intGroupID = 0
        intRecordID = 0
        intRecordTypeID = 0

        If Not Page.IsPostBack Then 'If this is firstload then list options if not then delete watcher

            ' Get Query string
            If IsNumeric(Request.QueryString("watchertype")) Then
                intWatcherType = CInt(Request.QueryString("watchertype"))
            End If

            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
            End If

            If IsNumeric(Request.QueryString("groupid")) Then
                intGroupID = CInt(Request.QueryString("groupid"))
            End If

            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            End If

            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            End If


            Call Show_Watchers(intWatcherType, intQueueID, intGroupID, intRecordID, intRecordTypeID)

            ' Evaluates the page's remaining data-binding expressions after the grid already has
            ' its rows.
            Call Page.DataBind()

        Else

            ' An email field in the post marks this as a delete request.
            strEmailAddress = Request.Form("email")

            ' Get Query string from form
            If IsNumeric(Request.Form("watchertype")) Then
                intWatcherType = CInt(Request.QueryString("watchertype"))
            End If

            If IsNumeric(Request.Form("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
            End If

            If IsNumeric(Request.Form("groupid")) Then
                intGroupID = CInt(Request.QueryString("groupid"))
            End If

            If IsNumeric(Request.Form("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            End If

            If IsNumeric(Request.Form("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            End If

            ' A postback without an email only reloads the list.
            If strEmailAddress <> "" Then
                Call Delete_Watchers(strEmailAddress, intWatcherType, intQueueID, intGroupID, intRecordID, intRecordTypeID)
            End If

            Call Show_Watchers(intWatcherType, intQueueID, intGroupID, intRecordID, intRecordTypeID)

            Call Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Watcher type 1 reads one queue's watchers, 2 a queue and group pair, 3 the watchers of one
    ''' record and 4 the watchers of new records in a queue. For types 3 and 4, record type 1, 4 or
    ''' 8 picks the call, problem or change request table. For example, watchertype=3,
    ''' recordtypeid=4, recordid=57 reads tbl_ProblemWatchers WHERE ProblemID = 57 ordered by Email.
    ''' </summary>
    Function Show_Watchers(ByVal intWatcherType As Integer, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean

        'This function lists the watchers

        Select Case intWatcherType
            Case 1
                strSQL = "SELECT Email FROM tbl_QueueWatchers WHERE QueueID = " & intQueueID.ToString & " Order By Email"
            Case 2
                strSQL = "SELECT Email FROM tbl_QueueGroupWatchers WHERE QueueID = " & intQueueID.ToString & " AND GroupID = " & intGroupID.ToString & " Order By Email"
            ' Type 3 keys on the record ID, not the queue ID.
            Case 3
                Select Case intRecordTypeID
                    Case 1
                        strSQL = "SELECT Email FROM tbl_CallWatchers WHERE CallID = " & intRecordID.ToString & " Order By Email"
                    Case 4
                        strSQL = "SELECT Email FROM tbl_ProblemWatchers WHERE ProblemID = " & intRecordID.ToString & " Order By Email"
                    Case 8
                        strSQL = "SELECT Email FROM tbl_ChangeRequestWatchers WHERE ChangeRequestID = " & intRecordID.ToString & " Order By Email"
                End Select

            ' Type 4 keys on the queue ID; the record ID is not used.
            Case 4
                Select Case intRecordTypeID
                    Case 1
                        strSQL = "SELECT Email FROM tbl_NewCallQueueWatchers WHERE QueueID = " & intQueueID.ToString & " Order By Email"
                    Case 4
                        strSQL = "SELECT Email FROM tbl_NewProblemQueueWatchers WHERE QueueID = " & intQueueID.ToString & " Order By Email"
                    Case 8
                        strSQL = "SELECT Email FROM tbl_NewChangeRequestQueueWatchers WHERE QueueID = " & intQueueID.ToString & " Order By Email"
                End Select
        End Select


        ' In VB a Nothing string compares equal to "", so on a first load where no case matched,
        ' strSQL is still unset and nothing is queried or bound.
        If strSQL <> "" Then

            Dim db As Database
            db = New SqlDatabase(strConnect)
            Dim ds As DataSet
            ds = New DataSet


            ds = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Binds the first table's default view and disposes the DataSet afterwards.
            dgWatchers.DataSource = ds.Tables(0).DefaultView
            dgWatchers.DataBind()

            ds.Dispose()
            ds = Nothing

        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds a DELETE with the same table and key choice as Show_Watchers plus an Email match.
    ''' Single quotes in the address are doubled so they stay inside the SQL string literal, for
    ''' example O'Neil becomes O''Neil.
    ''' </summary>
    Function Delete_Watchers(ByVal strEmailAddress As String, ByVal intWatcherType As Integer, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean

        'This function deletes a watcher

        strSQL = ""
        ' strSQL was cleared just above, so an unmatched combination leaves it empty and the
        ' delete is skipped.
        Select Case intWatcherType
            Case 1
                strSQL = "DELETE FROM tbl_QueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
            Case 2
                strSQL = "DELETE FROM tbl_QueueGroupWatchers WHERE QueueID = " & intQueueID.ToString & " AND GroupID = " & intGroupID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
            Case 3
                Select Case intRecordTypeID
                    Case 1
                        strSQL = "DELETE FROM tbl_CallWatchers WHERE CallID = " & intRecordID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
                    Case 4
                        strSQL = "DELETE FROM tbl_ProblemWatchers WHERE ProblemID = " & intRecordID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
                    Case 8
                        strSQL = "DELETE FROM tbl_ChangeRequestWatchers WHERE ChangeRequestID = " & intRecordID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
                End Select

            Case 4
                Select Case intRecordTypeID
                    Case 1
                        strSQL = "DELETE FROM tbl_NewCallQueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
                    Case 4
                        strSQL = "DELETE FROM tbl_NewProblemQueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
                    Case 8
                        strSQL = "DELETE FROM tbl_NewChangeRequestQueueWatchers WHERE QueueID = " & intQueueID.ToString & " AND Email = '" & Replace(strEmailAddress, "'", "''") & "'"
                End Select
        End Select


        ' Runs only when a case matched; a database error is not caught and reaches Page_Load.
        If strSQL <> "" Then
            Dim db As Database
            db = New SqlDatabase(strConnect)

            db.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        ' Returns True whether or not any row was removed.
        Return True

    End Function

End Class
