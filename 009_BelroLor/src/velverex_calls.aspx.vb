' Lists a company's or contact's calls in a paged, sortable grid, with drop-downs for queue and
' status. Page_Load loads the settings and runs the security check. It takes the filters from the
' query string on first load, or from hidden fields on postback, then applies paging, an optional
' unlock and an optional mark-as-read. It writes the filters back to the hidden fields so the next
' postback can read them. It fills both drop-downs and calls Show_Calls_By_Page only when a
' company or contact GUID was given. That method binds one page from a stored procedure and
' returns the total count, which sizes the pager. CheckCall takes a DataGridItemEventArgs and
' dresses each data row with icons, formatted dates and an alert colour.
Imports BelroLor.AppConfiguration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BelroLor.AppSecurity
Imports System.Configuration
Imports System.Web
Imports AlreRen
Imports AlreRen.belroLor.Library


Partial Class velverex_calls
  Inherits System.Web.UI.Page

  ''' <summary>
  ''' Shared SQL text buffer; each database helper overwrites it before building its own command.
  ''' </summary>
  Dim strSQL As String
  ''' <summary>
  ''' Read once when the page instance is created; every helper opens its own SqlDatabase from this
  ''' string.
  ''' </summary>
  Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
  ''' <summary>
  ''' Chooses the date layout in CheckCall: -1 and 1 put the month first, -2, 2 and any other value
  ''' put the day first; negative values use a 24-hour clock and the rest a 12-hour clock with
  ''' AM/PM.
  ''' </summary>
  Dim intRegion As Integer = 0
  ''' <summary>
  ''' In CheckCall, with 1 the alert thresholds are compared with the percentage of time elapsed
  ''' toward the due date rather than with a number of hours; any value other than 0 or 1 never sets
  ''' an alert level.
  ''' </summary>
  Dim intAlertUnits As Integer = 0  ' 0 = MINS  1 = HOURS
  ''' <summary>
  ''' Decides whether rows get a Dead button and whether grid column 16 stays visible.
  ''' </summary>
  Dim blnEnableDead As Boolean = False

  ''' <summary>
  ''' On postback, holds the previous request's page count, used to clamp the requested page;
  ''' afterwards it is recomputed from the total record count.
  ''' </summary>
  Dim intMaxPages As Integer = 0
  Dim intPageSize As Integer
  Dim intPageNum As Integer = 1
  ''' <summary>
  ''' Filled ByRef by Show_Calls_By_Page; stays 0 when no GUID filter is given, which yields zero
  ''' pages and the no-records message.
  ''' </summary>
  Dim intTotalRecords As Integer = 0
  ''' <summary>
  ''' Page offset posted back in txtDir and added to the current page; txtDir is reset to "0" at the
  ''' end of every request so the offset is applied only once.
  ''' </summary>
  Dim intDirection As Integer
  Dim blnShowCallTools As Boolean
  Dim blnShowPriorityLabel As Boolean

  Public oUtils1 As New AlreRen.belroLor.Library.utils1                             ' Library Class
  Public oVisualAlerts As New AlreRen.belroLor.Library.VisualAlerts                 ' Library Class
  ''' <summary>
  ''' Alert table for levels 1 to 5 (index 0 unused): column 1 holds the threshold and column 2 the
  ''' colour. It is refilled or cleared for every row in CheckCall.
  ''' </summary>
  Dim strAlerts(5, 2) As String
  Dim oSecurityCheck As New SecurityCheck
  Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Order matters: settings and security come first, then filters and paging, then actions, then
  ''' the hidden fields are rewritten, and only then are the lists and grid bound and the pager
  ''' labels set.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim intReqUserID As Integer = 0
    Dim blnCallOpen As Boolean = False
    Dim intUnlockCallID As Integer = 0
    Dim intMarkAsRead As Integer = 0
    Dim strReqCompanyIDGUID As String = ""
    Dim strReqContactIDGUID As String = ""
    Dim intReqQueueID As Integer = -1
    Dim intReqKey1ID As Integer = 0
    Dim intReqKey2ID As Integer = 0
    Dim intReqKey3ID As Integer = 0
    Dim intReqCallStatusID As Integer = 0
    Dim intReqOrderByID As Integer = 1
    'Assign SysSettings Variables
    intRegion = oGlobalSettings.Region
    ' Settings are copied into page fields so CheckCall, which runs once per row, can read them
    ' without going back to the settings object.
    intAlertUnits = oGlobalSettings.AlertUnits
    blnEnableDead = oGlobalSettings.EnableDead
    oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
    oUtils1.ConnectionString = oGlobalSettings.ConnectionString
    oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString
    'RUN SECURITY CHECK
    If oSecurityCheck.RunCheck = True Then
      'SUCESSFUL SECURITY CHECK
      intReqUserID = oSecurityCheck.UserID
    Else
      'FAILED SECURITY CHECK
      intReqUserID = -1
      ' The single-argument Response.Redirect ends the response, so the rest of Page_Load does not
      ' run after a failed check.
      Response.Redirect("../../denied.aspx")
    End If
    'SHOW PAGE SIZE
    intPageSize = 10
    ' The configured page size is clamped to the range 1 to 200; for example, 0 becomes 10 and 500
    ' becomes 200.
    intPageSize = oGlobalSettings.PageSize
    If intPageSize < 1 Then
      intPageSize = 10
    End If
    If intPageSize > 200 Then
      intPageSize = 200
    End If
    'Show Call Tools Icons
    blnShowCallTools = True
    If oGlobalSettings.ShowCallTools = False Then
      blnShowCallTools = False
    End If
    'Show Priority Label
    blnShowPriorityLabel = False
    ' The setting is compared with the integer 1; any other value shows only the priority number
    ' in each row.
    If oGlobalSettings.ShowPriorityLabel = 1 Then
      blnShowPriorityLabel = True
    End If
    'Retrieve Filters
    strReqCompanyIDGUID = ""
    strReqContactIDGUID = ""
    intReqQueueID = -1
    intReqKey1ID = 0
    intReqKey2ID = 0
    intReqKey3ID = 0
    intReqCallStatusID = 0
    intReqOrderByID = 1
    intDirection = 0
    intUnlockCallID = 0
    intMarkAsRead = 0
    ' On first load, missing or non-numeric query values keep their defaults: queue -1 (nothing
    ' preselected), keys 0, status 0 ("Current") and order 1 (sort key 1 ascending).
    If Page.IsPostBack = False Then
      'PAGE LOAD
      strReqCompanyIDGUID = Request.QueryString("companyidguid")
      strReqContactIDGUID = Request.QueryString("contactidguid")
      ' "NA" marks an absent GUID; the grid query runs only when at least one of the two GUIDs is
      ' not "NA".
      If strReqCompanyIDGUID = "" Then
        strReqCompanyIDGUID = "NA"
      End If
      If strReqContactIDGUID = "" Then
        strReqContactIDGUID = "NA"
      End If
      If IsNumeric(Request.QueryString("queueid")) Then
        intReqQueueID = CInt(Request.QueryString("queueid"))
      End If
      If IsNumeric(Request.QueryString("key1")) Then
        intReqKey1ID = CInt(Request.QueryString("key1"))
      End If
      If IsNumeric(Request.QueryString("key2")) Then
        intReqKey2ID = CInt(Request.QueryString("key2"))
      End If
      If IsNumeric(Request.QueryString("key3")) Then
        intReqKey3ID = CInt(Request.QueryString("key3"))
      End If
      If IsNumeric(Request.QueryString("callstatusid")) Then
        intReqCallStatusID = CInt(Request.QueryString("callstatusid"))
      End If
      If IsNumeric(Request.QueryString("orderbyid")) Then
        intReqOrderByID = CInt(Request.QueryString("orderbyid"))
      End If
    Else
      'PAGE POST BACK
      strReqCompanyIDGUID = txtCompanyIDGUID.Value
      strReqContactIDGUID = txtContactIDGUID.Value
      ' These hidden fields are expected to hold the integers this method wrote at the end of the
      ' previous request.
      intReqQueueID = CInt(txtQueueID.Value)
      intReqKey1ID = CInt(txtKey1ID.Value)
      intReqKey2ID = CInt(txtKey2ID.Value)
      intReqKey3ID = CInt(txtKey3ID.Value)
      intReqCallStatusID = CInt(txtCallStatusID.Value)
      intReqOrderByID = CInt(txtOrderByID.Value)
      intMaxPages = CInt(txtMaxPages.Value)
      If IsNumeric(txtPageNum.Value) Then
        intPageNum = CInt(txtPageNum.Value)
      Else
        intPageNum = 1
      End If
      If IsNumeric(txtDir.Value) Then
        intDirection = CInt(txtDir.Value)
      End If
      ' Example: page 3 with direction 1 and 5 pages gives 4, and page 5 with direction 1 clamps
      ' back to 5. The upper clamp runs first, so with 0 pages the result is 0 and the lower clamp
      ' raises it to 1.
      intPageNum = intPageNum + intDirection
      If intPageNum > intMaxPages Then
        intPageNum = intMaxPages
      End If
      If intPageNum < 1 Then
        intPageNum = 1
      End If
      'NOW WORK OUT IF WE WANT TO UNLOCK A CALL
      If IsNumeric(txtUnlockCallID.Value) Then
        intUnlockCallID = CInt(txtUnlockCallID.Value)
        ' A nonzero integer counts as True here. CallLocked holds the locking user's ID, so the
        ' lock is cleared with 0 only when the current user set it.
        If intUnlockCallID Then
          'NOW FIND OUT WHO HAS LOCKED THIS RECORD
          If Lock_Lookup(intUnlockCallID) = intReqUserID Then
            'Yes This User Originally Locked The Record
            Lock_Unlock_Call(intUnlockCallID, 0)
          End If
        End If
        ' Resetting the value means the hidden field written back below does not repeat the unlock
        ' on the next postback.
        intUnlockCallID = 0
      End If
    End If
    'Set Hidden Variables
    txtCompanyIDGUID.Value = strReqCompanyIDGUID
    txtContactIDGUID.Value = strReqContactIDGUID
    txtQueueID.Value = intReqQueueID.ToString
    txtKey1ID.Value = intReqKey1ID.ToString
    txtKey2ID.Value = intReqKey2ID.ToString
    txtKey3ID.Value = intReqKey3ID.ToString
    txtCallStatusID.Value = intReqCallStatusID.ToString
    txtOrderByID.Value = intReqOrderByID.ToString
    txtUnlockCallID.Value = intUnlockCallID.ToString
    'NOW WORK IF WE NEED TO MARK EMAIL UPDATE AS READ
    If IsNumeric(txtMarkAsRead.Value) Then
      intMarkAsRead = CInt(txtMarkAsRead.Value)
      If intMarkAsRead <> 0 AndAlso oSecurityCheck.CheckCall(intMarkAsRead, intReqUserID) <> 0 Then
        MarkEmailsAsRead(intMarkAsRead)
        txtMarkAsRead.Value = "0"
      End If
    End If
    ' Page-level binding runs before the lists and the grid receive their data sources below.
    Page.DataBind()
    Call Set_Queue(intReqUserID, intReqQueueID)
    Call Set_Status(intReqCallStatusID)
    If strReqCompanyIDGUID <> "NA" Or strReqContactIDGUID <> "NA" Then
      Call Show_Calls_By_Page(intReqUserID, strReqCompanyIDGUID, strReqContactIDGUID, intReqQueueID, intReqKey1ID, intReqKey2ID, intReqKey3ID, intReqCallStatusID, intReqOrderByID, intPageNum, intPageSize, intTotalRecords)
    End If
    lblPageNum.Text = intPageNum.ToString
    ' Example: 23 records with page size 10 gives 2.3, which rounds up to 3 pages; 0 records gives
    ' 0 pages, which triggers the message below even though the page label shows 1.
    intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
    lblNumPages.Text = intMaxPages.ToString
    lblNumRecords.Text = intTotalRecords.ToString
    txtPageNum.Value = intPageNum.ToString
    txtMaxPages.Value = intMaxPages.ToString
    txtDir.Value = "0"
    'CHECK FOR NO RECORDS
    If intMaxPages = 0 Then
      ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
      dgCalls.Visible = False
    Else
      ltSysMsg.Text = ""
      dgCalls.Visible = True
      ' Column 0 is hidden when call tools are switched off in the settings.
      If blnShowCallTools = False Then
        dgCalls.Columns(0).Visible = False
      End If

    End If
  End Sub

  ''' <summary>
  ''' Sends all filters to the stored procedure, which returns one page of rows in its first table
  ''' and the full match count in the TotalRecords output parameter. The sign of intOrderByID
  ''' encodes direction (positive ascending, negative descending) and its absolute value selects
  ''' sort key 1 to 10. After binding, it rewrites the sortable headers and column visibility and
  ''' binds the grid again.
  ''' </summary>
  Public Function Show_Calls_By_Page(ByVal intReqUserID As Integer, ByVal strCompanyIDGUID As String, ByVal strContactIDGUID As String, ByVal intQueueID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intCallStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
    Dim intCounter As Integer
    Dim intNewOrderBy As Integer
    Dim intOrderBy(10) As Integer
    Dim db As SqlDatabase = New SqlDatabase(strConnect)
    Dim ds As New DataSet
    Dim dbCommand As DbCommand = db.GetStoredProcCommand("sp_Get_VelveRex_Calls_By_Page")
    db.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, intReqUserID)
    db.AddInParameter(dbCommand, "ReqCompanyIDGUID", SqlDbType.VarChar, strCompanyIDGUID)
    db.AddInParameter(dbCommand, "ReqContactIDGUID", SqlDbType.VarChar, strContactIDGUID)
    db.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
    db.AddInParameter(dbCommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
    db.AddInParameter(dbCommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
    db.AddInParameter(dbCommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)
    'CHECK IF WE NEED TO SHOW ALL CALLS
    If intCallStatusID <> 0 Then
      db.AddInParameter(dbCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
    Else
      ' Status 0 comes from the "Current" list entry and is sent to the procedure as 100 instead.
      db.AddInParameter(dbCommand, "ReqStatusID", SqlDbType.Int, 100)
    End If
    ' Example: an order of -4 sends SortBy 4 and SortOrder 1.
    db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
    If intOrderByID > 0 Then
      db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0) 'ASC
    Else
      db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1) 'DESC
    End If
    db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
    db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
    db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
    ds = db.ExecuteDataSet(dbCommand)
    ' The output value can be read only after the command has run, so this line must follow
    ' ExecuteDataSet.
    intTotalRecords = CInt(db.GetParameterValue(dbCommand, "TotalRecords"))
    dgCalls.DataSource = ds.Tables(0).DefaultView
    dgCalls.DataBind()
    dbCommand.Dispose()
    dbCommand = Nothing
    ds.Dispose()
    ds = Nothing
    db = Nothing
    '*************************************************
    '*************************************************
    'SORT BY CODE
    '*************************************************
    '*************************************************
    'SET SORT COLUMN TO DESC IF ALREADY ASC
    For intCounter = 1 To 10
      If intCounter = Math.Abs(intOrderByID) Then
        intNewOrderBy = intOrderByID * -1
      Else
        intNewOrderBy = intCounter
      End If
      intOrderBy(intCounter) = intNewOrderBy
    Next
    ' Columns 6 to 15 map in order to sort keys 1 to 10; several header captions come from the
    ' configurable SysLabels instead of fixed text.
    dgCalls.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(1).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel2")) & "</a>") ' ReqShortName

    dgCalls.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(2).ToString & ");' title='Click to sort'>Status</a>") ' Status

    dgCalls.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(3).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel11")) & "</a>") 'Request Type

    dgCalls.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(4).ToString & ");' title='Click to sort'>Due Date</a>") ' Due Date

    dgCalls.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(5).ToString & ");' title='Click to sort'>Requestor(s)</a>") 'Requestor(s)

    dgCalls.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(6).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel3")) & "</a>") 'Assigned

    dgCalls.Columns(12).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(7).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel20")) & "</a>") 'Queue

    dgCalls.Columns(13).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel9")) & "</a>") 'Product/Service

    dgCalls.Columns(14).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(9).ToString & ");' title='Click to sort'>Logged By</a>") 'Logged By

    dgCalls.Columns(15).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(10).ToString & ");' title='Click to sort'>Logged</a>") 'Logged

    ' Column 16 is hidden when the dead feature is off or the status filter is 6, the same status
    ' for which CheckCall adds no Dead button.
    If blnEnableDead = False Or intCallStatusID = 6 Then
      dgCalls.Columns(16).Visible = False
    End If

    ' The grid is bound again after its header texts and column visibility have changed.
    dgCalls.DataBind()


    Return True
  End Function

  ''' <summary>
  ''' Clears the unread flag on every audit row of the given call in one parameterised update.
  ''' </summary>
  Public Sub MarkEmailsAsRead(ByVal intCallID As Integer)
    Dim db As SqlDatabase = New SqlDatabase(strConnect)
    strSQL = "UPDATE tbl_CallAudit SET IsUnread = 0 WHERE CallID = @CallID"
    Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
    db.AddInParameter(dbCommand, "CallID", SqlDbType.Int, intCallID)
    db.ExecuteNonQuery(dbCommand)
    dbCommand.Dispose()
  End Sub


  ''' <summary>
  ''' Writes intStatus into the call's CallLocked column; Page_Load passes only 0, which releases
  ''' the lock. It returns True in every case.
  ''' </summary>
  Public Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean

    Dim db As SqlDatabase = New SqlDatabase(strConnect)
    strSQL = "UPDATE tbl_Calls SET CallLocked = @CallLocked WHERE CallID = @CallID"
    Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
    db.AddInParameter(dbCommand, "CallLocked", SqlDbType.Int, intStatus)
    db.AddInParameter(dbCommand, "CallID", SqlDbType.Int, intCallID)
    db.ExecuteNonQuery(dbCommand)
    dbCommand.Dispose()
    Return True

  End Function

  ''' <summary>
  ''' Returns the call's CallLocked value, which Page_Load compares with the current user's ID. It
  ''' returns 0 when the call does not exist or the column is NULL.
  ''' </summary>
  Public Function Lock_Lookup(ByVal intCallID As Integer) As Integer
    Dim intResponse As Integer = 0
    Dim db As SqlDatabase = New SqlDatabase(strConnect)
    strSQL = "SELECT CallLocked FROM tbl_Calls WHERE CallID = @CallID"
    Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
    db.AddInParameter(dbCommand, "CallID", SqlDbType.Int, intCallID)
    Dim drCheck As SqlDataReader = CType(db.ExecuteReader(dbCommand), SqlDataReader)
    If drCheck.Read Then
      If Not IsDBNull(drCheck("CallLocked")) Then
        intResponse = CInt(drCheck("CallLocked"))
      End If
    End If
    drCheck.Close()
    drCheck = Nothing
    Return intResponse
  End Function

  ''' <summary>
  ''' Acts only on Item and AlternatingItem rows, so header, footer and pager rows pass through
  ''' untouched. Each icon image is hidden unless its count or flag column is non-NULL and nonzero.
  ''' </summary>
  Public Sub CheckCall(ByVal objSender As System.Object, _
      ByVal objArgs As DataGridItemEventArgs)
    Dim dtDueDate As Date
    Dim dtDateEntered As Date
    'Check The Item Type.
    If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
      'Retrieve The Underlying Data Item.
      Dim drwView As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
      'Retrieve The Called Status Column Value.
      Dim strDueDate As String = ""
      Dim strDateEntered As String = ""
      Dim strSubject As String = ""
      Dim strDescription As String = ""
      Dim intMaxLength As Integer = 0
      Dim intCounter As Integer = 0
      Dim intPriorityID As Integer = 0
      Dim intAlertLevel As Integer = 0
      Dim intQueueID As Integer = 0
      Dim intElapsed As Integer = 0
      Dim intTotal As Integer = 0
      Dim intPercent As Integer = 0
      Dim blnIsChild As Boolean = False
      Dim intNumChildCalls As Integer = 0
      Dim intReqCallStatusID As Integer = 0
      Dim strCallStatus As String = ""
      Dim imgIcon As Image
      Dim intActiveActions As Integer = 0
      Dim strPriorityID As String = ""
      Dim strPriorityLabel As String = ""

      'Check For Highlight
      objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("CallID") & "');"
      objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("CallID") & "');"
      'Check For Context Menu
      objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("CallID") & "'); return false;"
      'Extract Some Variables
      strSubject = ""
      strDescription = ""
      'SHOW CALL LOCK IMAGE
      imgIcon = CType(objArgs.Item.FindControl("imgLocked"), Image)
      ' A nonzero CallLocked shows the lock icon; clicking it calls cmdUnlockCall, and its
      ' alternate text is built from the locker's first and last names, each added only when
      ' present.
      If IsDBNull(drwView("CallLocked")) = False Then
        If CInt(drwView("CallLocked")) Then
          imgIcon.ImageUrl = "../../images/lock1.png"
          imgIcon.Attributes.Add("onclick", "cmdUnlockCall('" & objArgs.Item.DataItem("CallID") & "');")
          If IsDBNull(drwView("LOCKFN")) = False Then
            imgIcon.AlternateText = CStr(drwView("LOCKFN"))
          End If
          If IsDBNull(drwView("LOCKLN")) = False Then
            imgIcon.AlternateText = imgIcon.AlternateText + " " + CStr(drwView("LOCKLN"))
          End If
        Else
          imgIcon.Visible = False
        End If
      Else
        imgIcon.Visible = False
      End If
      'SHOW EMAIL UPDATE IMAGE
      imgIcon = CType(objArgs.Item.FindControl("imgEmailUpdate"), Image)
      If IsDBNull(drwView("NumEmails")) = False Then
        If CInt(drwView("NumEmails")) Then
          imgIcon.ImageUrl = "../../images/email1.png"
          imgIcon.AlternateText = "Email Update"
        Else
          imgIcon.Visible = False
        End If
      Else
        imgIcon.Visible = False
      End If
      'SHOW CHILD IMAGE
      imgIcon = CType(objArgs.Item.FindControl("imgChildCalls"), Image)
      blnIsChild = False
      intNumChildCalls = 0
      ' The child icon appears when the call has a parent (nonzero CallPID) or has children of its
      ' own. Only a positive NumChildCalls produces a count, so a child call with no children of
      ' its own reads "No Children".
      If IsDBNull(drwView("CallPID")) = False Then
        If CInt(drwView("CallPID")) Then
          blnIsChild = True
        End If
      End If
      If IsDBNull(drwView("NumChildCalls")) = False Then
        If CInt(drwView("NumChildCalls")) Then
          blnIsChild = True
          intNumChildCalls = CInt(drwView("NumChildCalls"))
        End If
      End If
      If IsDBNull(drwView("CallStatusID")) = False Then
        intReqCallStatusID = CInt(drwView("CallStatusID"))
      Else
        intReqCallStatusID = 0
      End If
      If IsDBNull(drwView("CallStatusTitle")) = False Then
        strCallStatus = CStr(drwView("CallStatusTitle"))
      Else
        strCallStatus = ""
      End If
      If blnIsChild Then
        imgIcon.ImageUrl = "../../images/pchild.png"
        If intNumChildCalls > 0 Then
          imgIcon.AlternateText = "Child Links (" & drwView("NumChildCalls").ToString & ")"
        Else
          imgIcon.AlternateText = "No Children"
        End If
      Else
        imgIcon.Visible = False
      End If
      'SHOW ACTION IMAGE
      intActiveActions = 0
      ' The active-action count picks the task icon: task2 when none are active, task1 otherwise.
      If IsDBNull(drwView("ActiveActions")) = False Then
        intActiveActions = CInt(drwView("ActiveActions"))
      End If
      imgIcon = CType(objArgs.Item.FindControl("imgActions"), Image)
      If IsDBNull(drwView("NumActions")) = False Then
        If CInt(drwView("NumActions")) Then
          If intActiveActions = 0 Then
            imgIcon.ImageUrl = "../../images/task2.png"
          Else
            imgIcon.ImageUrl = "../../images/task1.png"
          End If
          imgIcon.AlternateText = "Tasks (" & CStr(drwView("NumActions")) & ")"
          imgIcon.Attributes.Add("title", "Tasks (" & CStr(drwView("NumActions")) & ")")
        Else
          imgIcon.Visible = False
        End If
      Else
        imgIcon.Visible = False
      End If
      'SHOW ATTACHMENT IMAGE
      imgIcon = CType(objArgs.Item.FindControl("imgAttachment"), Image)
      If IsDBNull(drwView("NumAtt")) = False Then
        If CInt(drwView("NumAtt")) Then
          imgIcon.ImageUrl = "../../images/attachments.png"
          imgIcon.AlternateText = "Attachments"
        Else
          imgIcon.Visible = False
        End If
      Else
        imgIcon.Visible = False
      End If
      'SHOW PRIORIRY LABEL
      strPriorityID = ""
      strPriorityLabel = ""
      Dim lblPriority As Label = CType(objArgs.Item.FindControl("priority"), Label)
      ' With a NULL PriorityID the label stays empty. A nonblank PriorityLabel is always set as
      ' the tooltip, but is appended to the number only when the setting enables it.
      If IsDBNull(drwView("PriorityID")) = False Then
        intPriorityID = CInt(drwView("PriorityID"))
        strPriorityID = intPriorityID.ToString
        If IsDBNull(drwView("PriorityLabel")) = False Then
          If CStr(drwView("PriorityLabel")).Trim <> "" Then
            strPriorityLabel = CStr(drwView("PriorityLabel"))
          End If
        End If
      End If
      If strPriorityLabel <> "" Then
        If blnShowPriorityLabel = True Then
          lblPriority.Text = strPriorityID + " " + strPriorityLabel
        Else
          lblPriority.Text = strPriorityID
        End If
        lblPriority.ToolTip = strPriorityLabel
      Else
        lblPriority.Text = strPriorityID
      End If
      'Retrieve The Query Column Value.
      Dim lblColumn As Label = CType(objArgs.Item.FindControl("callDesc"), Label)
      If IsDBNull(drwView("Subject")) = False Then
        strSubject = CStr(drwView("Subject"))
      End If
      intMaxLength = 500

      If Len(strDescription) > intMaxLength Then
        Do Until Len(strDescription) > intMaxLength OrElse Mid(strDescription, intMaxLength, 1) = " "
          intMaxLength = intMaxLength + 1
        Loop
        strDescription = Mid(strDescription, 1, intMaxLength) + vbCrLf & vbCrLf + "more..."
      End If
      ' The subject is HTML-encoded, while the date and status labels set below carry <br> and
      ' other markup on purpose.
      lblColumn.Text = HttpUtility.HtmlEncode(strSubject)
      'Format The Called Status Column.
      lblColumn = CType(objArgs.Item.FindControl("dateEntered"), Label)
      ' Example: region -2 shows the day first and a 24-hour time on a second line; region 1 shows
      ' the month first and a time with AM or PM.
      If IsDBNull(drwView("DateEntered")) = False Then
        dtDateEntered = CDate(drwView("DateEntered"))
        Select Case intRegion
          Case -1
            strDateEntered = Format(dtDateEntered, "MM/dd/yyyy") & "<br>" & Format(dtDateEntered, "HH:mm:ss")
          Case -2
            strDateEntered = Format(dtDateEntered, "dd/MM/yyyy") & "<br>" & Format(dtDateEntered, "HH:mm:ss")
          Case 1
            strDateEntered = Format(dtDateEntered, "MM/dd/yyyy") & "<br>" & Format(dtDateEntered, "h:mm:ss tt")
          Case 2
            strDateEntered = Format(dtDateEntered, "dd/MM/yyyy") & "<br>" & Format(dtDateEntered, "h:mm:ss tt")
          Case Else
            strDateEntered = Format(dtDateEntered, "dd/MM/yyyy") & "<br>" & Format(dtDateEntered, "h:mm:ss tt")
        End Select
        lblColumn.Text = strDateEntered
      End If
      'Retrieve The Due Date Column Value.
      lblColumn = CType(objArgs.Item.FindControl("alert"), Label)
      If IsDBNull(drwView("DueDate")) = False Then
        dtDueDate = CDate(drwView("DueDate"))
        Select Case intRegion
          Case -1
            strDueDate = Format(dtDueDate, "MM/dd/yyyy") & "<br>" & Format(dtDueDate, "HH:mm:ss")
          Case -2
            strDueDate = Format(dtDueDate, "dd/MM/yyyy") & "<br>" & Format(dtDueDate, "HH:mm:ss")
          Case 1
            strDueDate = Format(dtDueDate, "MM/dd/yyyy") & "<br>" & Format(dtDueDate, "h:mm:ss tt")
          Case 2
            strDueDate = Format(dtDueDate, "dd/MM/yyyy") & "<br>" & Format(dtDueDate, "h:mm:ss tt")
          Case Else
            strDueDate = Format(dtDueDate, "dd/MM/yyyy") & "<br>" & Format(dtDueDate, "h:mm:ss tt")
        End Select
        intAlertLevel = 0
        ''IF STATUS IS NOT DEAD / COMPLETED / CANCELLED WORK OUT ALERT LEVEL BACK COLOR
        If intReqCallStatusID <> 3 And intReqCallStatusID <> 6 And intReqCallStatusID <> 8 Then
          ''THE ALERT LEVELS AND COLOURS OF THE CALL'S QUEUE
          oVisualAlerts.QueueID = 0
          If IsDBNull(drwView("QueueID")) = False Then
            oVisualAlerts.QueueID = CInt(drwView("QueueID"))
          End If
          If oVisualAlerts.GetVisualAlerts Then
            strAlerts(1, 1) = oVisualAlerts.Alert1.ToString
            strAlerts(1, 2) = oVisualAlerts.Alert1Colour
            strAlerts(2, 1) = oVisualAlerts.Alert2.ToString
            strAlerts(2, 2) = oVisualAlerts.Alert2Colour
            strAlerts(3, 1) = oVisualAlerts.Alert3.ToString
            strAlerts(3, 2) = oVisualAlerts.Alert3Colour
            strAlerts(4, 1) = oVisualAlerts.Alert4.ToString
            strAlerts(4, 2) = oVisualAlerts.Alert4Colour
            strAlerts(5, 1) = oVisualAlerts.Alert5.ToString
            strAlerts(5, 2) = oVisualAlerts.Alert5Colour
          Else
            Array.Clear(strAlerts, 0, strAlerts.Length)
          End If
          ' The loop runs from level 5 down to 1 and every match overwrites the previous one, so
          ' the lowest-numbered matching level wins. Example in minutes mode: with level 1 at 120
          ' and level 2 at 30, a call due in 20 minutes matches both and ends on level 1.
          For intCounter = 5 To 1 Step -1
            If IsNumeric(strAlerts(intCounter, 1)) And strAlerts(intCounter, 2) <> "" Then
              ' intQueueID is reused here to hold the numeric threshold, not a queue ID.
              intQueueID = CInt(strAlerts(intCounter, 1))
              If intAlertUnits = 0 Then
                'MINUTES
                If DateDiff(DateInterval.Minute, Now, dtDueDate) < intQueueID Then
                  intAlertLevel = intCounter
                End If
              ElseIf intAlertUnits = 1 Then
                'HOURS
                ''GET TOTAL TIME FROM DATEENTERED TO DUEDATE
                intTotal = CInt(DateDiff(DateInterval.Minute, dtDateEntered, dtDueDate))
                intElapsed = CInt(DateDiff(DateInterval.Minute, dtDateEntered, Now))
                intPercent = 0
                If intTotal <> 0 Then
                  intPercent = CInt(Math.Abs((intElapsed / intTotal) * 100))
                End If
                If intPercent > intQueueID Then
                  intAlertLevel = intCounter
                End If
              End If
            End If
          Next
          ' A nonzero level appends its colour to any existing row style.
          If intAlertLevel Then
            objArgs.Item.Attributes.Item("style") = objArgs.Item.Attributes.Item("style") & ";background-color: " & strAlerts(intAlertLevel, 2) & ";"
          End If
        End If
        ' "Overdue" appears in red once the due time has passed, unless the status is 3, 5 or 6.
        ' Status 5 instead shows its title in blue under the date.
        If DateDiff(DateInterval.Minute, Now, dtDueDate) < 0 And intReqCallStatusID <> 3 And intReqCallStatusID <> 5 And intReqCallStatusID <> 6 Then
          lblColumn.Text = strDueDate & "<br>" & "<b><font color=""#FF0000"">" & "Overdue" & "</font></b>"
        Else
          If intReqCallStatusID = 5 Then
            lblColumn.Text = strDueDate & "<br>" & "<b><font color=""#0000FF"">" & strCallStatus & "</font></b>"
          Else
            lblColumn.Text = strDueDate
          End If
        End If
      End If
      'BOLD CALL STATUS IF WAITING
      lblColumn = CType(objArgs.Item.FindControl("callStatus"), Label)
      If intReqCallStatusID = 1 Then
        lblColumn.Text = "<b>" & strCallStatus & "</b>"
      Else
        lblColumn.Text = strCallStatus
      End If
      'DEAD BUTTON
      If blnEnableDead = True And intReqCallStatusID <> 6 Then
        Dim btnDead As Button = CType(objArgs.Item.FindControl("btnDead"), Button)
        btnDead.Text = "Dead"
        btnDead.Attributes.Add("onclick", "cmdMarkAsDead('" & objArgs.Item.DataItem("CallID") & "');")
      End If


    End If

  End Sub

  ''' <summary>
  ''' Binds the active queues (QueueStatus 1) the user belongs to, sorted by name, under an "All …"
  ''' entry with value 0. It preselects intListValue unless that value is -1 or not in the list, in
  ''' which case the selection is left unchanged.
  ''' </summary>
  Public Function Set_Queue(ByVal intUserID As Integer, ByVal intListValue As Integer) As Boolean
    Dim db As SqlDatabase
    Dim ds As New DataSet
    Dim intItem As Integer
    ' Display the list of categories.
    db = New SqlDatabase(strConnect)
    strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, " & _
                "tbl_Queues.QueueStatus FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                "WHERE UserID = @UserID AND QueueStatus = 1 " & _
                "ORDER BY QueueName"
    Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
    db.AddInParameter(dbCommand, "UserID", SqlDbType.Int, intUserID)
    ds = db.ExecuteDataSet(dbCommand)
    dbCommand.Dispose()
    lstQueue.DataSource = ds.Tables(0).DefaultView
    lstQueue.DataValueField = "QID"
    lstQueue.DataTextField = "QueueName"
    lstQueue.DataBind()
    lstQueue.Items.Insert(0, New ListItem("All " & CStr(oGlobalSettings.SysLabels("SysLabel22")), "0"))
    'Search And Select The Item.
    If intListValue <> -1 Then
      intItem = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
      If intItem <> -1 Then
        lstQueue.SelectedIndex = intItem
      End If
    End If
    ds.Dispose()
    ds = Nothing

    Return True

  End Function

  ''' <summary>
  ''' Binds every call status by ID under a "Current" entry with value 0. A value of 0 therefore
  ''' needs no search, and a value not in the list leaves the selection unchanged.
  ''' </summary>
  Public Function Set_Status(ByVal intListValue As Integer) As Boolean
    Dim db As SqlDatabase
    Dim ds As New DataSet
    Dim intItem As Integer

    ' Display the list of categories.
    db = New SqlDatabase(strConnect)
    strSQL = "SELECT CallStatusID, CallStatusTitle " & _
                "From tbl_CallStatus Order By CallStatusID"

    ds = db.ExecuteDataSet(CommandType.Text, strSQL)
    lstStatus.DataSource = ds.Tables(0).DefaultView
    lstStatus.DataValueField = "CallStatusID"
    lstStatus.DataTextField = "CallStatusTitle"
    lstStatus.DataBind()
    lstStatus.Items.Insert(0, New ListItem("Current", "0"))
    'Search And Select The Item.
    If intListValue <> 0 Then
      intItem = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
      If intItem <> -1 Then
        lstStatus.SelectedIndex = intItem
      End If
    End If


    ds.Dispose()
    ds = Nothing
    Return True
  End Function

End Class
