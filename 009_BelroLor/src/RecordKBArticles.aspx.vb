' Maintains the links between knowledge-base articles and calls, tasks or other articles for one
' parent record, and shows them in a grid. Page_Load reads the parent type and ID from the query
' string on first load and from hidden fields on postback. On postback, hidden add and delete
' values trigger a check through IsCallValid, IsTaskValid or IsKBValid, and then ManageRecord
' writes tbl_RecordKBArticles. Every request then resets those values, rebuilds the link-type list
' with Set_LinkTypes and calls DisplayGrid, whose query depends on the parent type. DisplayGrid
' stores that type in a field before binding, so that CheckRecord, run for each grid row, can
' label record types and format dates by the region setting.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Public Class RecordKBArticles
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Read once when the page instance is built; every query and every validation object on this
    ''' page uses this connection string.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Written by DisplayGrid just before the grid binds and read by CheckRecord during that bind.
    ''' With 0, each row is labelled by its own RecordTypeID; with any other value, every row is
    ''' labelled as an article.
    ''' </summary>
    Private intGlobalPatentTypeID As Integer = 0     'RecordType of the Linked Records (Call/Task/Article)

    ' === sysLabels ===
    Public oGlobalSettings As New GlobalSettings
    ' === sysLabels ===

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Parent type values handled below are 0 (root view, where the parent ID is an article
        ' that other records point to), 1 (a call), 2 (a task) and 9 (an article, for which no
        ' grid is built here).
        Dim intParentTypeID As Integer = 0
        Dim intParentLinkTypeID As Integer = 0
        Dim intParentID As Integer = 0
        Dim intAddRecordID As Integer = 0
        Dim intRemoveRecordID As Integer = 0
        Dim strMessage As String = String.Empty

        ' On first load a missing or non-numeric query-string value leaves the default 0, so the
        ' page falls back to root mode with parent ID 0.
        If Not Page.IsPostBack Then
            'Page in initial Load Mode

            If IsNumeric(Request.QueryString("parenttypeid")) Then
                intParentTypeID = CInt(Request.QueryString("parenttypeid"))
            End If
            If IsNumeric(Request.QueryString("parentid")) Then
                intParentID = CInt(Request.QueryString("parentid"))
            End If
        Else
            'Page in Postback Mode

            intParentTypeID = CInt(hdnParentTypeID.Value)
            ' On postback the parent type and ID come back from the hidden fields written at the
            ' end of the previous request, and the root-mode link type comes from
            ' hdnParentLinkTypeID. CInt throws if any of these holds a non-numeric value.
            intParentLinkTypeID = CInt(hdnParentLinkTypeID.Value)
            intParentID = CInt(hdnParentID.Value)

            ' Only a failed lookup or a self-link clears this flag, and the link is written only
            ' while it stays True.
            Dim blnProceed As Boolean = True
            Dim intParentType As Integer = 0
            Dim intParentRecordID As Integer = 0
            Dim intLinkedRecordID As Integer = 0

            ' An add happens only when hdnAdd is exactly 1 and txtAdd holds a positive number,
            ' which is the ID of the record to link.
            If IsNumeric(hdnAdd.Value) Then
                If CInt(hdnAdd.Value) = 1 Then

                    'Adding a Record

                    If IsNumeric(txtAdd.Value) Then

                        intAddRecordID = CInt(txtAdd.Value)

                        If intAddRecordID > 0 Then

                            ' In root mode the record being added becomes RecordID, with its type
                            ' taken from the chosen link type, and the parent article becomes
                            ' ArticleID. For example, parent article 5 with link type 1 and added
                            ' ID 42 stores RecordID 42, RecordTypeID 1, ArticleID 5.
                            Select Case intParentTypeID
                                Case 0
                                    '    ******    CALL LINK PAGE ALLOWS FOR LINKING:
                                    '   0: Note:    calls to calls and calls to tasks and tasks to tasks

                                    intParentType = intParentLinkTypeID
                                    intParentRecordID = intAddRecordID
                                    intLinkedRecordID = intParentID

                                    'determine child record type
                                    Select Case intParentLinkTypeID
                                        ' Each target type is checked by loading it through its
                                        ' library class; a failed load blocks the link.
                                        Case 1      'linking to calls (at a root level)
                                            If IsCallValid(intParentRecordID) = False Then
                                                'call is invalid, do not link it
                                                blnProceed = False
                                            End If
                                        Case 2      'linking to tasks (at a root level)
                                            If IsTaskValid(intParentRecordID) = False Then
                                                'task is invalid, do not link it
                                                blnProceed = False
                                            End If
                                        Case 9      'linking to articles (at a root level)
                                            ' Comparing the added ID with the parent article stops
                                            ' a row whose RecordID and ArticleID are the same
                                            ' article.
                                            If intParentRecordID = intLinkedRecordID Then
                                                'article cannot be linked to itself, do not link it
                                                blnProceed = False
                                            Else
                                                If IsKBValid(intParentRecordID) = False Then
                                                    'article is invalid, do not link it
                                                    blnProceed = False
                                                End If
                                            End If
                                    End Select


                                ' In call mode the call is the RecordID and the added article is
                                ' the ArticleID. For call 7 and added ID 3 the stored row is
                                ' RecordID 7, RecordTypeID 1, ArticleID 3.
                                Case 1      'CALL Child linking mode
                                    intParentType = intParentTypeID
                                    intParentRecordID = intParentID
                                    intLinkedRecordID = intAddRecordID
                                    If IsKBValid(intLinkedRecordID) = False Then
                                        'article is invalid, do not link it
                                        blnProceed = False
                                    End If

                                ' Task mode uses the same mapping as call mode, with RecordTypeID
                                ' 2.
                                Case 2      'TASK Child linking mode
                                    intParentType = intParentTypeID
                                    intParentRecordID = intParentID
                                    intLinkedRecordID = intAddRecordID
                                    If IsKBValid(intLinkedRecordID) = False Then
                                        'article is invalid, do not link it
                                        blnProceed = False
                                    End If

                            End Select

                            ' ManageRecord with mode 0 first deletes any matching row and then
                            ' inserts it, so adding an existing link leaves exactly one row.
                            If blnProceed = True Then
                                ManageRecord(0, intParentType, intParentRecordID, intLinkedRecordID)
                            End If

                        End If
                    End If

                End If
            End If

            ' Unlike hdnAdd, hdnDelete carries the ID of the record to unlink, and 0 means no
            ' removal.
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) > 0 Then
                    'Removing a Record
                    intRemoveRecordID = CInt(hdnDelete.Value)
                    If intRemoveRecordID > 0 Then
                        'either pass Root LINKED RECORD or CHILD LINKED RECORD
                        Select Case intParentTypeID
                            ' The delete mapping mirrors the add mapping for each mode, so it
                            ' targets the same row that an add would have created.
                            Case 0
                                'ROOT Record Mode
                                intParentType = intParentLinkTypeID
                                intParentRecordID = intRemoveRecordID
                                intLinkedRecordID = intParentID

                            Case 1
                                'CALL Record Mode
                                intParentType = intParentTypeID
                                intParentRecordID = intParentID
                                intLinkedRecordID = intRemoveRecordID

                            Case 2
                                'TASK Record Mode
                                intParentType = intParentTypeID
                                intParentRecordID = intParentID
                                intLinkedRecordID = intRemoveRecordID

                        End Select

                        ' Mode 1 makes ManageRecord run only its delete statements, with no
                        ' insert.
                        ManageRecord(1, intParentType, intParentRecordID, intLinkedRecordID)

                    End If

                End If
            End If
        End If

        ' Call and task parents can only link articles, so type 9 is preselected and the list is
        ' locked. Root and article parents get an editable list with no value forced.
        Dim intType As Integer = 0
        Dim blnType As Boolean = False
        Select Case intParentTypeID
            Case 0
                intType = 0
                blnType = False

            Case 1
                intType = 9
                blnType = True

            Case 2
                intType = 9
                blnType = True

            Case 9
                intType = 0
                blnType = False

        End Select

        ' Passing 0 makes Set_LinkTypes skip preselection.
        Set_LinkTypes(intType)
        If blnType = True Then
            lstLinkType.Disabled = True
        Else
            lstLinkType.Disabled = False
        End If
        ' Saving the parent type and ID in hidden fields is what lets the next postback recover
        ' them.
        hdnParentTypeID.Value = intParentTypeID.ToString
        hdnParentID.Value = intParentID.ToString

        ' Clearing the add and delete values stops a later postback from repeating the same add or
        ' remove.
        txtAdd.Value = ""
        hdnAdd.Value = "0"
        hdnDelete.Value = "0"

        ' DisplayGrid sets the grid's source and the type field that CheckRecord reads;
        ' Page.DataBind then binds the page's controls.
        DisplayGrid(intParentTypeID, intParentID)
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' intMode 0 means add (delete, then insert) and any other value means delete only. The parent
    ''' values fill RecordID and RecordTypeID, and intReqArticleID fills ArticleID.
    ''' </summary>
    Public Function ManageRecord(ByVal intMode As Integer, ByVal intReqParentTypeID As Integer, ByVal intReqParentID As Integer, ByVal intReqArticleID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        Dim cmdRecord As DbCommand

        ' Deleting first serves both modes: a remove needs nothing else, and an add cannot create
        ' a duplicate row.
        strSQL = "DELETE FROM tbl_RecordKBArticles WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND ArticleID = @ArticleID"
        cmdRecord = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdRecord, "@RecordID", DbType.Int32, intReqParentID)
        db.AddInParameter(cmdRecord, "@RecordTypeID", DbType.Int32, intReqParentTypeID)
        db.AddInParameter(cmdRecord, "@ArticleID", DbType.Int32, intReqArticleID)
        db.ExecuteNonQuery(cmdRecord)
        ' An article-to-article link may have been stored in either direction. For articles 5 and
        ' 8, both (RecordID 5, ArticleID 8) and (RecordID 8, ArticleID 5) are removed before any
        ' re-insert.
        If intReqParentTypeID = 9 Then     'KNOWLEDGEBASE QUERY
            strSQL = "DELETE FROM tbl_RecordKBArticles WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND ArticleID = @ArticleID"
            cmdRecord = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdRecord, "@RecordID", DbType.Int32, intReqArticleID)
            db.AddInParameter(cmdRecord, "@RecordTypeID", DbType.Int32, intReqParentTypeID)
            db.AddInParameter(cmdRecord, "@ArticleID", DbType.Int32, intReqParentID)
            db.ExecuteNonQuery(cmdRecord)
        End If

        If intMode = 0 Then
            'ADD New Record
            strSQL = "INSERT INTO tbl_RecordKBArticles (RecordID, RecordTypeID, ArticleID) VALUES (@RecordID, @RecordTypeID, @ArticleID)"
            cmdRecord = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdRecord, "@RecordID", DbType.Int32, intReqParentID)
            db.AddInParameter(cmdRecord, "@RecordTypeID", DbType.Int32, intReqParentTypeID)
            db.AddInParameter(cmdRecord, "@ArticleID", DbType.Int32, intReqArticleID)
            db.ExecuteNonQuery(cmdRecord)
        End If

        db = Nothing

        ' Always returns True; a database error from ExecuteNonQuery surfaces as an exception.
        Return True
    End Function

    ''' <summary>
    ''' Picks one query per parent type, binds its first result table to dgRecords, and records the
    ''' parent type for CheckRecord.
    ''' </summary>
    Public Function DisplayGrid(ByVal intParentTypeID As Integer, ByVal intParentID As Integer) As Boolean
        Dim strSQL As String = String.Empty

        intGlobalPatentTypeID = intParentTypeID
        Select Case intParentTypeID

            ' The four unioned selects cover calls, tasks and articles that point to this article,
            ' plus articles this article points to. In the last select RecID and RecordID are
            ' swapped, so RecID always holds the ID of the other side of the link. UNION also
            ' drops duplicate rows.
            Case 0
                'ROOT VIEWING MODE, DO UNIONS
                strSQL = "SELECT dbo.tbl_RecordKBArticles.RecordID AS RecID, dbo.tbl_RecordKBArticles.RecordTypeID, " & _
                                "dbo.tbl_RecordKBArticles.ArticleID AS RecordID, dbo.tbl_Calls.Subject AS Title, " & _
                                "dbo.tbl_Calls.DateEntered AS DateCreated " & _
                         "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN " & _
                                "dbo.tbl_Calls ON dbo.tbl_RecordKBArticles.RecordID = dbo.tbl_Calls.CallID " & _
                         "WHERE (dbo.tbl_RecordKBArticles.ArticleID = @ParentID) AND (dbo.tbl_RecordKBArticles.RecordTypeID = 1) " & _
                         "UNION " & _
                                "SELECT dbo.tbl_RecordKBArticles.RecordID AS RecID, dbo.tbl_RecordKBArticles.RecordTypeID, dbo.tbl_RecordKBArticles.ArticleID AS RecordID, " & _
                                       "dbo.tbl_Actions.ActionTitle AS Title, " & _
                                       "dbo.tbl_Actions.DateEntered AS DateCreated " & _
                                "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN " & _
                                       "dbo.tbl_Actions ON dbo.tbl_RecordKBArticles.RecordID = dbo.tbl_Actions.TaskID " & _
                          "WHERE (dbo.tbl_RecordKBArticles.ArticleID = @ParentID) AND (dbo.tbl_RecordKBArticles.RecordTypeID = 2) " & _
                         "UNION " & _
                                "SELECT dbo.tbl_RecordKBArticles.RecordID AS RecID, dbo.tbl_RecordKBArticles.RecordTypeID, " & _
                                       "dbo.tbl_RecordKBArticles.ArticleID AS RecordID, dbo.tbl_kbarticles.ArticleTitle AS Title, " & _
                                       "dbo.tbl_kbarticles.ArticleDate AS DateCreated " & _
                                "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN " & _
                                       "dbo.tbl_kbarticles ON dbo.tbl_RecordKBArticles.RecordID = dbo.tbl_kbarticles.ArticleID " & _
                                "WHERE (dbo.tbl_RecordKBArticles.ArticleID = @ParentID) AND (dbo.tbl_RecordKBArticles.RecordTypeID = 9) " & _
                         "UNION " & _
                                "SELECT dbo.tbl_RecordKBArticles.ArticleID AS RecID, dbo.tbl_RecordKBArticles.RecordTypeID, " & _
                                       "dbo.tbl_RecordKBArticles.RecordID AS RecordID, dbo.tbl_kbarticles.ArticleTitle AS Title, " & _
                                       "dbo.tbl_kbarticles.ArticleDate AS DateCreated " & _
                                "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN " & _
                                       "dbo.tbl_kbarticles ON dbo.tbl_RecordKBArticles.ArticleID = dbo.tbl_kbarticles.ArticleID " & _
                                "WHERE (dbo.tbl_RecordKBArticles.RecordID = @ParentID) AND (dbo.tbl_RecordKBArticles.RecordTypeID = 9) " & _
                         "ORDER BY tbl_RecordKBArticles.RecordID"

            ' Lists the articles linked to one call; RecID is the article ID, which the row click
            ' handlers pass on. A LEFT OUTER JOIN keeps links whose article row is gone, with a
            ' null title and date.
            Case 1
                'SINGLE RECORD GRID VIEWING MODE
                strSQL = "SELECT dbo.tbl_RecordKBArticles.RecordID, dbo.tbl_RecordKBArticles.RecordTypeID, dbo.tbl_RecordKBArticles.ArticleID AS RecID, " & _
                                "dbo.tbl_kbarticles.ArticleTitle AS Title, " & _
                                "dbo.tbl_kbarticles.ArticleDate AS DateCreated " & _
                         "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN " & _
                                "dbo.tbl_kbarticles ON dbo.tbl_RecordKBArticles.ArticleID = dbo.tbl_kbarticles.ArticleID " & _
                         "WHERE (dbo.tbl_RecordKBArticles.RecordID = @ParentID) AND (dbo.tbl_RecordKBArticles.RecordTypeID = 1) " & _
                         "ORDER BY tbl_RecordKBArticles.ArticleID"

            Case 2
                'SINGLE RECORD GRID VIEWING MODE
                strSQL = "SELECT dbo.tbl_RecordKBArticles.RecordID, dbo.tbl_RecordKBArticles.RecordTypeID, dbo.tbl_RecordKBArticles.ArticleID AS RecID, " & _
                                "dbo.tbl_kbarticles.ArticleTitle AS Title, " & _
                                "dbo.tbl_kbarticles.ArticleDate AS DateCreated " & _
                         "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN " & _
                                "dbo.tbl_kbarticles ON dbo.tbl_RecordKBArticles.ArticleID = dbo.tbl_kbarticles.ArticleID " & _
                         "WHERE (dbo.tbl_RecordKBArticles.RecordID = @ParentID) AND (dbo.tbl_RecordKBArticles.RecordTypeID = 2) " & _
                         "ORDER BY tbl_RecordKBArticles.ArticleID"

            ' Case 9 leaves strSQL at its initial String.Empty, so the block below is skipped and
            ' the grid is not rebound.
            Case 9
                'ARTICLE VIEWING AND EDITING IS DONE ON A DIFFERENT PAGE

        End Select

        If strSQL IsNot String.Empty Then
            Dim db As New SqlDatabase(strConnect)
            Dim dsRecords As New DataSet
            Dim cmdRecords As DbCommand = db.GetSqlStringCommand(strSQL)
            ' Every query uses the single @ParentID parameter, including all four parts of the
            ' root union.
            db.AddInParameter(cmdRecords, "@ParentID", DbType.Int32, intParentID)
            dsRecords = db.ExecuteDataSet(cmdRecords)

            ' Binding the default view fires the row event handled by CheckRecord for each row.
            dgRecords.DataSource = dsRecords.Tables(0).DefaultView
            dgRecords.DataBind()

            dsRecords.Dispose()
            dsRecords = Nothing
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs as each grid row is bound, and only for item and alternating-item rows, not headers or
    ''' footers. It wires the client click handlers, formats the date and fills the record-type
    ''' label.
    ''' </summary>
    Public Sub CheckRecord(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvRow As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            'Bind CallEntered Date
            Dim lblDate As Label = CType(objArgs.Item.FindControl("lblEntered"), Label)
            ' The single and double click handlers both receive the row's RecID and RecordTypeID,
            ' as quoted string arguments.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecID") & "', '" & objArgs.Item.DataItem("RecordTypeID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("RecID") & "', '" & objArgs.Item.DataItem("RecordTypeID") & "');"
            ' A null date, as from a left join with no matching target, leaves the date label
            ' empty.
            If IsDBNull(drvRow("DateCreated")) = False Then
                Dim dtmDate As Date
                Dim strDate As String

                dtmDate = CDate(drvRow("DateCreated"))

                ' A negative region selects a 24-hour clock and a positive one a 12-hour clock; 1
                ' and -1 put the month first. For a time of 14:05:09, region -1 shows 14:05:09 and
                ' region 1 shows 2:05:09 PM. Unknown regions fall back to day-first with a 12-hour
                ' clock.
                Select Case oGlobalSettings.Region

                    Case -1
                        strDate = Format(dtmDate, "MM/dd/yyyy") & "<br />" & Format(dtmDate, "HH:mm:ss")

                    Case -2
                        strDate = Format(dtmDate, "dd/MM/yyyy") & "<br />" & Format(dtmDate, "HH:mm:ss")

                    Case 1
                        strDate = Format(dtmDate, "MM/dd/yyyy") & "<br />" & Format(dtmDate, "h:mm:ss tt")

                    Case 2
                        strDate = Format(dtmDate, "dd/MM/yyyy") & "<br />" & Format(dtmDate, "h:mm:ss tt")

                    Case Else
                        'Default The System to UK Settings
                        strDate = Format(dtmDate, "dd/MM/yyyy") & "<br />" & Format(dtmDate, "h:mm:ss tt")

                End Select

                lblDate.Text = strDate
            End If

            'Bind RecordType    = Call, Task, KB Article
            lblDate = CType(objArgs.Item.FindControl("lblRecordType"), Label)
            ' Only the root view mixes record types. In the call and task views every row is an
            ' article, so the label is fixed.
            If intGlobalPatentTypeID = 0 Then
                If Not IsDBNull(drvRow("RecordTypeID")) Then
                    Select Case CInt(drvRow("RecordTypeID"))
                        Case 1
                            ' The label for calls comes from the configurable system label instead
                            ' of fixed text.
                            lblDate.Text = CStr(oGlobalSettings.SysLabels("SysLabel1"))
                        Case 2
                            lblDate.Text = "Task"
                        Case 9
                            lblDate.Text = "KB Article"
                    End Select
                End If
            Else
                ' Display Link To this point as "KB-Article"
                lblDate.Text = "KB Article"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch on every request with two entries, values 1 and 9, and then
    ''' selects intListValue if it matches one of them.
    ''' </summary>
    Public Function Set_LinkTypes(ByVal intListValue As Integer) As Boolean
        Dim intListIdx As Integer = 0

        ' === sysLabels ===
        lstLinkType.Items.Clear()
        lstLinkType.Items.Add(New ListItem("Link " & CStr(oGlobalSettings.SysLabels("SysLabel1")), "1"))
        lstLinkType.Items.Add(New ListItem("Link KB Article", "9"))
        ' === sysLabels ===
        lstLinkType.DataBind()

        ' For an Integer, Nothing equals 0, so 0 skips selection. A value with no matching item
        ' gives index -1 and leaves the selection unchanged.
        If intListValue <> Nothing Then
            intListIdx = lstLinkType.Items.IndexOf(lstLinkType.Items.FindByValue(intListValue.ToString))
            If intListIdx <> -1 Then
                lstLinkType.SelectedIndex = intListIdx
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' A call counts as valid exactly when CallDetails.GetCallDetails returns True for its ID.
    ''' </summary>
    Public Function IsCallValid(ByVal intCallID As Integer) As Boolean
        Dim blnIsValid As Boolean = False
        Dim oCalls As New AlreRen.belroLor.Library.CallDetails

        oCalls.ConnectionString = strConnect
        oCalls.CallID = intCallID
        If oCalls.GetCallDetails = True Then
            blnIsValid = True
        End If

        oCalls = Nothing

        Return blnIsValid
    End Function

    ''' <summary>
    ''' A task counts as valid exactly when TaskDetails.GetTaskDetails returns True for its ID.
    ''' </summary>
    Public Function IsTaskValid(ByVal intTaskID As Integer) As Boolean
        Dim blnIsValid As Boolean = False
        Dim oTasks As New AlreRen.belroLor.Library.TaskDetails

        oTasks.ConnectionString = strConnect
        oTasks.TaskID = intTaskID
        If oTasks.GetTaskDetails = True Then
            blnIsValid = True
        End If

        oTasks = Nothing

        Return blnIsValid
    End Function

    ''' <summary>
    ''' An article counts as valid exactly when KnowledgeBase.GetKnowledgeBaseArticle returns True
    ''' for its ID. Both child modes and root article links rely on this check.
    ''' </summary>
    Public Function IsKBValid(ByVal intKBID As Integer) As Boolean
        Dim blnIsValid As Boolean = False
        Dim oKnowledge As New AlreRen.belroLor.Library.KnowledgeBase

        oKnowledge.ConnectionString = strConnect
        oKnowledge.ArticleID = intKBID

        If oKnowledge.GetKnowledgeBaseArticle = True Then
            blnIsValid = True
        End If

        oKnowledge = Nothing
        Return blnIsValid
    End Function

End Class
