' Shows a paged, sortable grid of action log entries for a company and/or contact, filtered by
' queue, action, three keys and call status, and applies row-level mark commands. Page_Load checks
' access, reads the filters from the query string on the first request or from hidden form fields
' on postback, and writes them back into those fields so the next postback carries them. It then
' fills the three drop-down lists, runs MarkAuditLog when a command was posted, and calls
' Show_ActionLog_By_Page to fetch one page and bind dgCalls. CheckActionLog handles each bound
' grid row, wiring client-side handlers and choosing status icons. The page fields intRegion and
' intTotalRecords carry values between these methods within one request.
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data 'data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql 'data.sql
Public Class velverex_action_log
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by Set_Queue, Set_Status and Set_CallActions; MarkAuditLog declares its own local of
    ''' the same name, so it never touches this one.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is created; every SqlDatabase in this page uses it, while the
    ''' helper objects get their connection string from oGlobalSettings instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Chosen in Page_Load before any grid binding, then read by CheckActionLog to pick the date
    ''' format for each row.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' On postback this holds the page count written on the previous render and is used to clamp
    ''' the requested page; it is recomputed after the query.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' Stays 1 on a first request; only a postback moves it.
    ''' </summary>
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled by reference by Show_ActionLog_By_Page; it stays 0 when no search runs, which yields
    ''' zero pages and the empty message.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Step added to the current page on postback, read from txtDir.
    ''' </summary>
    Dim intDirection As Integer = 0

    Public oUtils1 As New utils1
    Public oVisualAlerts As New VisualAlerts

    Dim strAlerts(5, 2) As String
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Order matters: filters are resolved and written back first, the lists are rebuilt, the mark
    ''' command is applied, and only then is the grid queried, so the fetched rows already show the
    ''' change.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'call variables
        Dim intCallID As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intLinkID As Integer = 0
        Dim intMarkAs As Integer = 0
        Dim intUserID As Integer = 0
        Dim strCompanyIDGUID As String = String.Empty
        Dim strContactIDGUID As String = String.Empty
        Dim intKey1ID As Integer = 0
        Dim intKey2ID As Integer = 0
        Dim intKey3ID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intActionID As Integer = 0
        Dim intUnlockCallID As Integer = 0

        'Start Global Settings Items
        intRegion = oGlobalSettings.Region
        ' Each helper gets the connection string before any of its calls, since RunCheck below
        ' needs it.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString()
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString()
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString()

        'PERFORM SECURITY CHECK HERE

        If oSecurityCheck.RunCheck() = True Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            ' The one-argument Response.Redirect ends the response by throwing
            ' ThreadAbortException, so the rest of Page_Load does not run for a failed check.
            Response.Redirect("../../denied.aspx")
        End If

        'GET PAGE SIZE
        intPageSize = 10
        ' The configured size is clamped to 1..200: 0 becomes 10 and 500 becomes 200, which also
        ' keeps the page-count division below from dividing by zero.
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If

        'Setup Defaults
        strCompanyIDGUID = ""
        strContactIDGUID = ""
        ' -1 means no queue was chosen; Set_Queue then leaves its "All" entry selected.
        intQueueID = -1 'Display All Queues
        intKey1ID = 0
        intKey2ID = 0
        intKey3ID = 0
        intCallStatusID = 0
        intActionID = 0
        intOrderByID = 1
        intDirection = 0
        intUnlockCallID = 0

        'IF NOT POSTBACK CHECK FOR PARAMETERS
        If Not Page.IsPostBack = True Then
            ' A missing parameter returns Nothing, and in VB Nothing compares equal to "", so both
            ' missing and empty values become "NA" below.
            strCompanyIDGUID = Request.QueryString("companyidguid")
            strContactIDGUID = Request.QueryString("contactidguid")

            If strCompanyIDGUID = "" Then
                strCompanyIDGUID = "NA"
            End If
            If strContactIDGUID = "" Then
                strContactIDGUID = "NA"
            End If

            'Get QueueID
            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
            End If

            'Get ActionID
            If IsNumeric(Request.QueryString("actionid")) Then
                intActionID = CInt(Request.QueryString("actionid"))
            End If

            'Get Keys
            If IsNumeric(Request.QueryString("key1")) Then
                intKey1ID = CInt(Request.QueryString("key1"))
            End If
            If IsNumeric(Request.QueryString("key2")) Then
                intKey2ID = CInt(Request.QueryString("key2"))
            End If
            If IsNumeric(Request.QueryString("key3")) Then
                intKey3ID = CInt(Request.QueryString("key3"))
            End If

            'Get callstatusid
            If IsNumeric(Request.QueryString("callstatusid")) Then
                intCallStatusID = CInt(Request.QueryString("callstatusid"))
            End If

            'Get orderbyid
            If IsNumeric(Request.QueryString("orderbyid")) Then
                ' The sign encodes direction and the magnitude the column: 2 sorts column 2
                ' ascending, -2 sorts it descending.
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If

        Else

            'GO THROUGH ALL FORM POSTINGS TO GET INFORMATION WHICH MATTERS
            If IsNumeric(hdnCallID.Value) Then
                intCallID = CInt(hdnCallID.Value)
            End If

            If IsNumeric(hdnActionCount.Value) Then
                intActionCount = CInt(hdnActionCount.Value)
            End If

            If IsNumeric(hdnLinkID.Value) Then
                intLinkID = CInt(hdnLinkID.Value)
            End If

            If IsNumeric(hdnMarkAs.Value) Then
                intMarkAs = CInt(hdnMarkAs.Value)
            End If

            strCompanyIDGUID = txtCompanyIDGUID.Value
            strContactIDGUID = txtContactIDGUID.Value

            ' Unlike the fields above these are converted without an IsNumeric check; they rely on
            ' the numeric text this page wrote into them on its previous render.
            intQueueID = CInt(txtQueueID.Value)
            intActionID = CInt(txtActionID.Value)
            intKey1ID = CInt(txtKey1ID.Value)
            intKey2ID = CInt(txtKey2ID.Value)
            intKey3ID = CInt(txtKey3ID.Value)
            intCallStatusID = CInt(txtCallStatusID.Value)
            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtPageNum.Value) Then
                intPageNum = CInt(txtPageNum.Value)
            Else
                'reset to 1, fail
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' Example: page 3 with direction +1 and 3 pages gives 4, clamped to 3; page 1 with -1
            ' gives 0, raised to 1. With 0 pages the first clamp gives 0 and the second lifts it
            ' to 1.
            intPageNum = intPageNum + intDirection

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If
            If intPageNum < 1 Then
                intPageNum = 1
            End If

        End If

        ' Writing the filters back is what preserves them, because the query string is read only
        ' on the first request.
        txtCompanyIDGUID.Value = strCompanyIDGUID
        txtContactIDGUID.Value = strContactIDGUID
        txtQueueID.Value = intQueueID.ToString
        txtActionID.Value = intActionID.ToString
        txtKey1ID.Value = intKey1ID.ToString
        txtKey2ID.Value = intKey2ID.ToString
        txtKey3ID.Value = intKey3ID.ToString
        txtCallStatusID.Value = intCallStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString
        ' Always written as 0 by this page.
        txtUnlockCallID.Value = intUnlockCallID.ToString

        Me.Page.DataBind()

        'SET FIELDS + OPTION
        Call Set_Queue(intUserID, intQueueID)
        Call Set_Status(intCallStatusID)
        Call Set_CallActions(intActionID)

        '--------------------------------------------------------
        '   MARK AS COMMANDS
        '--------------------------------------------------------
        If Me.Page.IsPostBack = True AndAlso (intCallID <> 0 And intActionCount <> 0 And intMarkAs <> 0) Then
            Call MarkAuditLog(intActionCount, intMarkAs)
        End If

        ' With both identifiers "NA" no query runs and intTotalRecords stays 0, so the page shows
        ' the empty message.
        If strCompanyIDGUID = "NA" And strContactIDGUID = "NA" Then
            'do nothing
        Else
            Call Show_ActionLog_By_Page(intUserID, strCompanyIDGUID, strContactIDGUID, intQueueID, intActionID, intKey1ID, intKey2ID, intKey3ID, intCallStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        'PROCESS PAGE INFORMATION
        'This sp gets only 1 record set, the total records for this query
        lblPageNum.Text = intPageNum.ToString
        ' "/" is floating-point division here, so Ceiling rounds partial pages up: 23 records at
        ' 10 per page gives 2.3, so 3 pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Reset so that a postback which does not set a direction, such as a filter change, stays
        ' on the same page.
        txtDir.Value = "0"

        ' Zero pages hides both the pager row and the grid.
        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            trPager.Visible = False
            dgCalls.Visible = False
        Else
            ltSysMsg.Text = ""
            trPager.Visible = True
            dgCalls.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Passes every filter, the page number and the page size to the stored procedure, which
    ''' returns that page's rows plus the overall count through an output parameter copied into the
    ''' ByRef argument. It binds dgCalls, rewrites three column headers as sort links and binds
    ''' again. It returns True whenever it completes.
    ''' </summary>
    Public Function Show_ActionLog_By_Page(ByVal intReqUserID As Integer, ByVal strCompanyIDGUID As String, ByVal strContactIDGUID As String, ByVal intQueueID As Integer, ByVal intActionID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intCallStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim x As Integer = 0
        Dim intOrder As Integer = 0
        ' Holds indexes 0..10; the loop fills 1..10, and only 1..3 are read for headers.
        Dim intHold() As Integer = New Integer(10) {}
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet
        Dim oCommand As Common.DbCommand

        oCommand = oDB.GetStoredProcCommand("sp_Get_VelveRex_ActionLog_By_Page")
        oDB.AddInParameter(oCommand, "ReqUserID", SqlDbType.Int, intReqUserID)
        oDB.AddInParameter(oCommand, "ReqCompanyIDGUID", SqlDbType.VarChar, strCompanyIDGUID)
        oDB.AddInParameter(oCommand, "ReqContactIDGUID", SqlDbType.VarChar, strContactIDGUID)
        oDB.AddInParameter(oCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
        oDB.AddInParameter(oCommand, "ReqActionID", SqlDbType.Int, intActionID)
        oDB.AddInParameter(oCommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        oDB.AddInParameter(oCommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        oDB.AddInParameter(oCommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)

        ' Status 0, shown as "Current" in lstStatus, is sent to the procedure as 100.
        If Not intCallStatusID = 0 Then
            oDB.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        Else
            oDB.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        ' SortBy gets the column number and SortOrder the direction: a positive value sends 0,
        ' ascending; zero or negative sends 1, descending.
        oDB.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDB.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0) 'ASC Order
        Else
            oDB.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1) 'DESC Order
        End If

        oDB.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDB.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)
        oDB.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)
        oDataSet = oDB.ExecuteDataSet(oCommand)

        ' Read after ExecuteDataSet, since the output parameter is only filled once the command
        ' has run.
        intTotalRecords = CInt(oDB.GetParameterValue(oCommand, "TotalRecords"))

        'Define grid
        dgCalls.DataSource = oDataSet.Tables(0).DefaultView
        dgCalls.DataBind()

        'Destroy Objects
        oCommand.Dispose()
        oCommand = Nothing
        oDataSet.Dispose()
        oDataSet = Nothing
        oDB = Nothing

        'Build sort order for column headers

        For x = 1 To 10
            If x = Math.Abs(intOrderByID) Then
                intOrder = intOrderByID * -1
            Else
                intOrder = x
            End If
            intHold(x) = intOrder
        Next

        ' Column 4 takes its label from SysLabels each time, while columns 5 and 6 keep their
        ' original header text in ViewState from the first call, so later requests wrap that
        ' original text rather than the link built earlier.
        dgCalls.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHold(1).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel2")) & "</a>")
        If ViewState("HeaderText5") Is Nothing Then
            ViewState("HeaderText5") = dgCalls.Columns(5).HeaderText
            ViewState("HeaderText6") = dgCalls.Columns(6).HeaderText
        End If
        dgCalls.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHold(2).ToString & ");' title='Click to sort'>" & CStr(ViewState("HeaderText5")) & "</a>")
        dgCalls.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHold(3).ToString & ");' title='Click to sort'>" & CStr(ViewState("HeaderText6")) & "</a>")

        ' Binds again so the new header text is rendered.
        dgCalls.DataBind()

        Return True

    End Function

    ''' <summary>
    ''' Acts only on data rows (Item and AlternatingItem), skipping header, footer and others. Each
    ''' row gets click, double-click and context-menu handlers carrying its CallID, ActionCount and
    ''' LinkID, then the date label and the email, attachment, flag and review icons are set from
    ''' the row's columns.
    ''' </summary>
    Public Sub CheckActionLog(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item _
        Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            'Load values into Text Boxes
            Dim oRow As DataRowView = objArgs.Item.DataItem
            Dim oLabel As Label
            Dim oImage As Image

            Dim datDate As Date
            Dim strDateString As String = String.Empty
            Dim intActionID As Integer = 0
            Dim intLinkID As Integer = 0

            Dim strImage As String
            Dim strAlt As String

            'Get LinkID and ActionID
            intLinkID = 0
            intActionID = 0
            ' A null LinkID is passed to the browser as 0.
            If Not IsDBNull(objArgs.Item.DataItem("LinkID")) Then
                intLinkID = CInt(objArgs.Item.DataItem("LinkID"))
            Else
                intLinkID = 0
            End If

            'Setup onClick Procedures
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("CallID") & "', '" & objArgs.Item.DataItem("ActionCount") & "', '" & intLinkID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("CallID") & "', '" & objArgs.Item.DataItem("ActionCount") & "', '" & intLinkID.ToString & "');"
            ' Returning false keeps the browser's own context menu from opening.
            objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("CallID") & "', '" & objArgs.Item.DataItem("ActionCount") & "', '" & intLinkID.ToString & "'); return false;"

            'Show Status
            oLabel = objArgs.Item.FindControl("lblActionDate")
            If Not IsDBNull(oRow("ActionDate")) Then
                datDate = CDate(oRow("ActionDate"))
                ' Negative region values use 24-hour time and positive ones 12-hour time with
                ' AM/PM; 1 and -1 put the month first, while 2, -2 and any other value put the day
                ' first.
                Select Case intRegion
                    Case -1
                        'mm-dd-yyyy
                        strDateString = Format(datDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        'dd-mm-yyyy
                        strDateString = Format(datDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        'mm-dd-yyyy
                        strDateString = Format(datDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        'dd-mm-yyyy
                        strDateString = Format(datDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        'dd-mm-yyyy h:mm:ss tt
                        strDateString = Format(datDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                ' A null ActionDate leaves the label as it was in the template.
                oLabel.Text = strDateString
            End If

            'Get Action Items
            oLabel = objArgs.Item.FindControl("lblDetails")
            intActionID = 0
            If Not IsDBNull(oRow("ActionID")) Then
                intActionID = CInt(oRow("ActionID"))
            End If

            'Show any email updates?
            oImage = objArgs.Item.FindControl("imgEmailUpdate")
            oImage.Visible = False 'defaulted to non-appearance
            If Not IsDBNull(oRow("IsUnRead")) Then
                ' The email icon appears only for action IDs 19, 76 and 32 with a non-null
                ' IsUnRead; unread rows get email1.png and read rows email2.png.
                If intActionID = 19 Or intActionID = 76 Or intActionID = 32 Then
                    oImage.Visible = True 'do we have this record displaying on there?
                    If CBool(oRow("IsUnRead")) Then
                        oImage.ImageUrl = "../../images/email1.png"
                        oImage.AlternateText = "Email Update"
                    Else
                        oImage.ImageUrl = "../../images/email2.png"
                        oImage.AlternateText = "Email Update"
                    End If
                End If
            End If

            'Process attachments
            oImage = objArgs.Item.FindControl("imgAttachment")
            ' The attachment icon stays visible only when NumAtt is non-null and nonzero.
            If Not IsDBNull(oRow("NumAtt")) Then
                If CInt(oRow("NumAtt")) <> 0 Then
                    oImage.ImageUrl = "../../images/attachments.png"
                    oImage.AlternateText = "Attachments"
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            'Process Flags
            oImage = objArgs.Item.FindControl("imgFlag")
            If Not IsDBNull(oRow("Flag")) Then
                'flag setup for current flag number
                Select Case CInt(oRow("Flag"))
                    Case 1
                        strImage = "redflag.png"
                        strAlt = "Red Flag"
                    Case 2
                        strImage = "blueflag.png"
                        strAlt = "Blue Flag"
                    Case 3
                        strImage = "yellowflag.png"
                        strAlt = "Yellow Flag"
                    Case 4
                        strImage = "greenflag.png"
                        strAlt = "Green Flag"
                    Case 5
                        strImage = "orangeflag.png"
                        strAlt = "Orange Flag"
                    Case 6
                        strImage = "purpleflag.png"
                        strAlt = "Purple Flag"
                    Case 7
                        strImage = "completeflag.png"
                        strAlt = "Complete"
                End Select
                If Not strImage = "" Then
                    oImage.ImageUrl = "../../images/" & strImage
                    oImage.AlternateText = strAlt
                Else
                    oImage.Visible = False 'no flag, do not allow to show, use end record action to close out
                End If
            Else
                oImage.Visible = False
            End If

            'Process for review?
            oImage = objArgs.Item.FindControl("imgForReview")
            ' The review icon is shown only when IsForReview is true; false or null hides it.
            If Not IsDBNull(oRow("IsForReview")) Then
                If CBool(oRow("IsForReview")) Then
                    oImage.ImageUrl = "../../images/review.png"
                    oImage.AlternateText = "For Review"
                Else
                    'has own review process ID for saving flags now
                    oImage.Visible = False 'do not allow reset from here, not palce to put reset for review
                End If
            Else
                oImage.Visible = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Lists the active queues (QueueStatus = 1) that the user belongs to and puts an "All" entry
    ''' with value 0 first. If the value is -1 or matches no queue, the first entry stays selected.
    ''' It returns True whenever it completes.
    ''' </summary>
    Public Function Set_Queue(ByVal intUserID As Integer, ByVal intListValue As Integer) As Boolean

        Dim x As Integer
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet

        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus" & _
                 " FROM tbl_QueueUsers INNER JOIN" & _
                 " tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID" & _
                 " WHERE UserID = " & intUserID.ToString & _
                 " AND QueueStatus = 1"

        oDataSet = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstQueue.DataSource = oDataSet.Tables(0).DefaultView
        lstQueue.DataValueField = "QID"
        lstQueue.DataTextField = "QueueName"
        lstQueue.DataBind()
        lstQueue.Items.Insert(0, New ListItem("All " & CStr(oGlobalSettings.SysLabels("SysLabel22")), "0"))

        If Not intListValue = -1 Then
            x = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If Not x = -1 Then
                lstQueue.SelectedIndex = x
            End If
        End If

        'Destroy Objects
        oDataSet.Dispose()
        oDataSet = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Lists every call status by ID with "Current" (value 0) first. A value of 0 or an unmatched
    ''' ID leaves "Current" selected, matching the 0-to-100 substitution in Show_ActionLog_By_Page.
    ''' </summary>
    Public Function Set_Status(ByVal intListValue As Integer) As Boolean

        Dim x As Integer
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet

        strSQL = "SELECT CallStatusID, CallStatusTitle From tbl_CallStatus Order By CallStatusID"

        oDataSet = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = oDataSet.Tables(0).DefaultView
        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))

        If Not intListValue = 0 Then
            x = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
            If Not x = -1 Then
                lstStatus.SelectedIndex = x
            End If
        End If

        'Destroy Objects
        oDataSet.Dispose()
        oDataSet = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Lists every system action by name with "All" (value 0) first; 0 or an unmatched ID leaves
    ''' "All" selected.
    ''' </summary>
    Public Function Set_CallActions(ByVal intListValue As Integer) As Boolean

        Dim x As Integer
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet

        strSQL = "SELECT ActionID, ActionName From tbl_SystemActions Order By ActionName"

        oDataSet = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstCallActions.DataSource = oDataSet.Tables(0).DefaultView
        lstCallActions.DataValueField = "ActionID"
        lstCallActions.DataTextField = "ActionName"
        lstCallActions.DataBind()
        lstCallActions.Items.Insert(0, New ListItem("All", "0"))

        If Not intListValue = 0 Then
            x = lstCallActions.Items.IndexOf(lstCallActions.Items.FindByValue(intListValue.ToString))
            If Not x = -1 Then
                lstCallActions.SelectedIndex = x
            End If
        End If

        'Destroy Objects
        oDataSet.Dispose()
        oDataSet = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Maps the posted mark code to one change on the audit row identified by ActionCount. Codes
    ''' 1..7 set that flag number, 8 clears the flag, 9 marks the row unread, 16 marks it read, and
    ''' 10 sets SendMail. Code 14 toggles review through SystemTools with review type 3. Any other
    ''' code changes nothing. It returns True whenever it completes.
    ''' </summary>
    Public Function MarkAuditLog(ByVal intActionCount As Integer, ByVal intMarkAs As Integer) As Boolean

        Dim strSQL As String = String.Empty

        Select Case intMarkAs
            Case 1, 2, 3, 4, 5, 6, 7 'FLAGS
                strSQL = "UPDATE tbl_CallAudit SET Flag = " & intMarkAs.ToString & " WHERE ActionCount = " & intActionCount.ToString
            Case 8
                strSQL = "UPDATE tbl_CallAudit SET Flag = 0 WHERE ActionCount = " & intActionCount.ToString
            Case 9
                strSQL = "UPDATE tbl_CallAudit SET IsUnRead = 1 WHERE ActionCount = " & intActionCount.ToString
            Case 10
                strSQL = "UPDATE tbl_CallAudit SET SendMail = 1 WHERE ActionCount = " & intActionCount.ToString
            Case 14
                strSQL = "" 'was changing the color, now doing identifier not checkbox type
                Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                oSystemTools.ConnectionString = strConnect
                oSystemTools.ToggleForReview(intActionCount, 3, 1) 'Must include review type 3
            Case 16
                strSQL = "UPDATE tbl_CallAudit SET IsUnRead = 0 WHERE ActionCount = " & intActionCount.ToString
        End Select

        ' Code 14 and unmatched codes leave strSQL empty, so no database call is made here.
        If Not strSQL = "" Then
            Dim oDB As New SqlDatabase(strConnect)
            oDB.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        Return True

    End Function

End Class
