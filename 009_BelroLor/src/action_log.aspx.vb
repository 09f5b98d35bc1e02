' Shows one call's action log as a paged, sortable grid and lets the user mark single entries
' (flag, read state, review, resend) through postbacks. Page_Load checks access, then reads the
' record and view state either from the query string (first request) or from hidden fields
' (postback). On a postback it may apply a pending mark through MarkAuditLog before
' Show_Audit_By_Page fetches the current page, so the grid shows the change. After the fetch it
' writes the paging, sort and record state back into the hidden fields for the next postback and
' rebuilds the page list with SetPaging. CheckActionLog takes each bound grid row and sets its
' click handlers, formatted date, details text and status icons.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Web.UI.HtmlControls

Public Class action_log
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Used for the data calls made in this page (grid fetch, date formatting, action details,
    ''' direct SQL), while the security checker and oUtils1 are given
    ''' oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Paging state: on postback intMaxPages comes from txtMaxPages and is used to clamp the
    ''' requested page, then is recomputed from the fresh record total after the fetch.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Offset from txtDir added to the page chosen in lstPageNum, so a postback can move one page
    ''' without changing the dropdown.
    ''' </summary>
    Dim intDirection As Integer = 0
    ''' <summary>
    ''' Set when the call's status is 9; CheckActionLog then gives rows a no-op context menu.
    ''' </summary>
    Dim blnArchived As Boolean = False
    Dim oSecurityCheck As New SecurityCheck     'Process security checking functions.
    ''' <summary>
    ''' Taken from the security checker after the call check and passed as the acting user when an
    ''' email is resent.
    ''' </summary>
    Dim intUserID As Integer = 0
    Dim oDateFormatTools As DateFormatTools

    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnRecordID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRecordTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnActionCount As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdngActionCount As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnLinkID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnALMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMarkAs As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Written by MarkAuditLog after a resend request: "1" when a copy was logged, "-1" when the
    ''' entry's action type cannot be resent.
    ''' </summary>
    Protected WithEvents hdnResent As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the signed sort key: the absolute value picks the column and the sign gives the
    ''' direction (see Show_Audit_By_Page).
    ''' </summary>
    Protected WithEvents txtOrderByID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lstPageNum As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents dgActionLog As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ltSysMsg As System.Web.UI.WebControls.Literal

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters: security check, parse the inputs, check access to the call, apply any
    ''' mark, fetch the page, then store state for the next postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intLinkID As Integer = 0
        Dim intALMode As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intMarkAs As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim blnCallOK As Boolean = False

        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        ' Page size is clamped to 1..200, falling back to 10: a setting of 0 gives 10, 500 gives
        ' 200, 25 stays 25.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) = True Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then
                intPageSize = 10
            End If
            If intPageSize > 200 Then
                intPageSize = 200
            End If
        End If

        ' Starts true so that only a failed CheckCall can deny access to this record.
        blnCallOK = True
        If oSecurityCheck.RunCheck() = False Then
            Response.Redirect("denied.aspx")
        End If

        oDateFormatTools = New DateFormatTools(strConnect)

        ' On the first request both recordid and recordtypeid must be numeric; otherwise every
        ' value stays 0, including intOrderByID, which gets its default of 1 only inside this
        ' branch.
        If Not Page.IsPostBack Then
            If IsNumeric(Trim(Request.QueryString("recordid"))) And IsNumeric(Trim(Request.QueryString("recordtypeid"))) Then
                intRecordID = CInt(Request.QueryString("recordid"))
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))

                If IsNumeric(Request.QueryString("linkid")) Then
                    intLinkID = CInt(Request.QueryString("linkid"))
                Else
                    intLinkID = 0
                End If

                If IsNumeric(Trim(Request.QueryString("almode"))) Then
                    intALMode = CInt(Request.QueryString("almode"))
                Else
                    intALMode = 0
                End If

                ' A missing sort key defaults to 1, the first sortable column in ascending order.
                If IsNumeric(Trim(Request.QueryString("orderbyid"))) Then
                    intOrderByID = CInt(Request.QueryString("orderbyid"))
                Else
                    intOrderByID = 1
                End If
            End If
        Else
            ' On postback the values come from the hidden fields written at the end of the
            ' previous request; a non-numeric field leaves its variable at 0.
            If IsNumeric(hdnRecordID.Value) Then
                intRecordID = CInt(hdnRecordID.Value)
            End If
            If IsNumeric(hdnRecordTypeID.Value) Then
                intRecordTypeID = CInt(hdnRecordTypeID.Value)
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
            If IsNumeric(hdnALMode.Value) Then
                intALMode = CInt(hdnALMode.Value)
            End If
            If IsNumeric(txtOrderByID.Value) Then
                intOrderByID = CInt(txtOrderByID.Value)
            End If

            intMaxPages = CInt(txtMaxPages.Value)
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If
            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' Example: page 3 selected with txtDir -1 gives page 2. The result is clamped to
            ' 1..intMaxPages, and because the upper clamp runs second, a total of 0 pages leaves
            ' the page number at 0.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

        End If

        ' CheckCall returning 0 for this record and the session user means the user may not see
        ' this call.
        If oSecurityCheck.CheckCall(intRecordID, DirectCast(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
            blnCallOK = False
        End If

        ' Status 9 marks the call as archived. The page stays viewable, but row context menus are
        ' turned off.
        If oSecurityCheck.CallStatusID = 9 Then
            blnArchived = True
        End If

        If blnCallOK = False Then
            ' Server.Transfer ends processing of this page, so nothing below runs for a denied
            ' call.
            Server.Transfer("denied.aspx")
        End If

        intUserID = oSecurityCheck.UserID

        ' A mark is applied only when a record, an entry and a mark code were all posted. These
        ' fields are reset to "0" below, so a later postback without a new selection does not
        ' repeat the mark.
        If Page.IsPostBack Then
            If intRecordID <> 0 And intActionCount <> 0 And intMarkAs <> 0 Then
                MarkAuditLog(intActionCount, intMarkAs)
            End If
        End If
        ' intTotalRecords is filled ByRef from the stored procedure's output parameter.
        Show_Audit_By_Page(intRecordID, intLinkID, intALMode, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        lblPageNum.Text = intPageNum.ToString
        ' Example: 25 records at 10 per page gives 2.5, rounded up to 3 pages; 0 records gives 0
        ' pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtOrderByID.Value = intOrderByID.ToString
        ' SetPaging rebuilds the dropdown items and marks the selected one itself, so it must run
        ' after intMaxPages and intPageNum are final.
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' The step is reset so that the next postback stays on the selected page unless a
        ' navigation control sets it again.
        txtDir.Value = "0"
        SetPaging()
        hdnRecordID.Value = intRecordID.ToString
        hdnRecordTypeID.Value = intRecordTypeID.ToString
        hdnActionCount.Value = "0"
        hdnLinkID.Value = intLinkID.ToString
        hdnALMode.Value = intALMode.ToString
        hdnMarkAs.Value = "0"
        ' With no records, the pager and grid are hidden and a message is shown in their place.
        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgActionLog.Visible = False
        End If
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the page dropdown with values 1..intMaxPages and selects intPageNum; item index is
    ''' intCounter - 1 because list items are zero-based. With no pages it still offers a single "1"
    ''' so the list is never empty.
    ''' </summary>
    Public Sub SetPaging()
        Dim intCounter As Integer = 1

        lstPageNum.Items.Clear()
        If intMaxPages > 0 Then
            For intCounter = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(intCounter), CStr(intCounter)))
                If intPageNum = intCounter Then
                    lstPageNum.Items(intCounter - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Runs the paged stored procedure, binds the rows, then rewrites the sortable header links and
    ''' column visibility. The sort key is split by sign: for example -3 sends SortBy 3 with
    ''' SortOrder 1, and 3 sends SortBy 3 with SortOrder 0. It returns True whenever it completes.
    ''' </summary>
    Public Function Show_Audit_By_Page(ByVal intRecordID As Integer, ByVal intLinkID As Integer, ByVal intALMode As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim oDS As New DataSet
        Dim arrSort(10) As Integer
        Dim x As Integer = 0
        Dim intCalcCurrSort As Integer = 0
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As DbCommand

        oCmd = oDB.GetStoredProcCommand("sp_Get_Audit_By_Page")
        oDB.AddInParameter(oCmd, "ReqCallID", SqlDbType.Int, intRecordID)
        oDB.AddInParameter(oCmd, "ReqMode", SqlDbType.Int, intALMode)
        oDB.AddInParameter(oCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            oDB.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            oDB.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, 1)
        End If
        oDB.AddInParameter(oCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        oDB.AddInParameter(oCmd, "PageSize", SqlDbType.Int, intPageSize)
        oDB.AddOutParameter(oCmd, "TotalRecords", SqlDbType.Int, 4)
        oDS = oDB.ExecuteDataSet(oCmd)
        ' The output value can only be read after the command has executed.
        intTotalRecords = CInt(oDB.GetParameterValue(oCmd, "TotalRecords"))
        dgActionLog.DataSource = oDS.Tables(0).DefaultView
        dgActionLog.DataBind()

        'Sort Processing/icons on header
        For x = 1 To 10
            ' Builds the key each header link will send. The currently sorted column gets its key
            ' negated so that a click reverses the direction, and every other column gets its
            ' positive key. Example: intOrderByID 2 gives 1, -2, 3, ...; intOrderByID -2 gives 1,
            ' 2, 3, ...
            If x = Math.Abs(intOrderByID) Then
                intCalcCurrSort = intOrderByID * (-1)
            Else
                intCalcCurrSort = x
            End If
            arrSort(x) = intCalcCurrSort
        Next
        ' Grid columns 4 to 11 map to sort keys 1 to 8; each header text is wrapped in a link that
        ' calls cmdSort with that key.
        dgActionLog.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(1).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(4).HeaderText & "</a>")
        dgActionLog.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(2).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(5).HeaderText & "</a>")
        dgActionLog.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(3).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(6).HeaderText & "</a>")
        dgActionLog.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(4).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(7).HeaderText & "</a>")
        dgActionLog.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(5).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(8).HeaderText & "</a>")
        dgActionLog.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(6).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(9).HeaderText & "</a>")
        dgActionLog.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(7).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(10).HeaderText & "</a>")
        dgActionLog.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrSort(8).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(11).HeaderText & "</a>")

        ' Columns 8 to 11 are shown only in modes 2 and 3; every other mode hides them.
        Select Case intALMode
            Case 2, 3
                dgActionLog.Columns(8).Visible = True
                dgActionLog.Columns(9).Visible = True
                dgActionLog.Columns(10).Visible = True
                dgActionLog.Columns(11).Visible = True
            Case Else
                dgActionLog.Columns(8).Visible = False
                dgActionLog.Columns(9).Visible = False
                dgActionLog.Columns(10).Visible = False
                dgActionLog.Columns(11).Visible = False
        End Select

        oCmd.Dispose()
        oCmd = Nothing
        oDS.Dispose()
        oDS = Nothing
        oDB = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Only data rows (Item and AlternatingItem) are handled; header, footer and other row types
    ''' pass through untouched. A null ActionID is treated as 0, which falls into none of the
    ''' special cases below.
    ''' </summary>
    Public Sub CheckActionLog(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim oDRV As DataRowView
        Dim strBuffer As String
        Dim intActionID As Integer
        Dim lbl As Label
        Dim img As Image
        Dim strImageUrl, strAlt As String

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            oDRV = CType(objArgs.Item.DataItem, DataRowView)
            strBuffer = String.Empty
            intActionID = 0

            intActionID = 0
            If Not IsDBNull(oDRV.Item("ActionID")) Then
                intActionID = CInt(oDRV.Item("ActionID"))
            End If

            'Set the onclick attributes for these rows....
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"
            ' Archived calls get a context menu that does nothing, so the mark menu is not
            ' offered; otherwise goContext gets the entry's ActionCount and ActionID.
            If blnArchived = True Then
                objArgs.Item.Attributes("oncontextmenu") = "javascript:void(0);"
            Else
                objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("ActionCount") & "', " & intActionID.ToString & "); return false;"
            End If

            'Show the formatted action date
            lbl = CType(objArgs.Item.FindControl("lblActionDate"), Label)
            ' A null date leaves the label unchanged.
            If Not IsDBNull(oDRV.Item("ActionDate")) Then
                strBuffer = oDateFormatTools.DisplayFormat(CDate(oDRV.Item("ActionDate")), True)
                lbl.Text = strBuffer
            End If

            lbl = CType(objArgs.Item.FindControl("lblDetails"), Label)
            ' Action IDs in these ranges show a "See Details" placeholder instead of their
            ' description: for example 55 shows the placeholder, while 17 shows the description.
            Select Case intActionID
                Case 11 To 16, 18 To 22, 26 To 31, 50 To 80, 84 To 88
                    lbl.Text = "<i>See Details</i>"
                Case Else
                    lbl.Text = "" & objArgs.Item.DataItem("Description")
            End Select

            ' The email icon is hidden by default and shown only for action IDs 19, 32, 76 and 263
            ' with a non-null IsUnRead; email1 marks unread, email2 marks read.
            img = CType(objArgs.Item.FindControl("imgEmailUpdate"), Image)
            img.Visible = False
            If Not IsDBNull(oDRV.Item("IsUnRead")) Then
                If intActionID = 19 Or intActionID = 76 Or intActionID = 32 Or intActionID = 263 Then
                    img.Visible = True
                    If CBool(oDRV.Item("IsUnRead")) = True Then
                        img.ImageUrl = "images/email1.png"
                        img.AlternateText = "Email Update"
                    Else
                        img.ImageUrl = "images/email2.png"
                        img.AlternateText = "Email Update"
                    End If
                End If
            End If

            img = CType(objArgs.Item.FindControl("imgAttachment"), Image)
            ' The attachment icon stays visible only when NumAtt is present and non-zero.
            If Not IsDBNull(oDRV.Item("NumAtt")) Then
                If CInt(oDRV.Item("NumAtt")) <> 0 Then
                    img.ImageUrl = "images/attachments.png"
                    img.AlternateText = "Attachments"
                Else
                    img.Visible = False
                End If
            Else
                img.Visible = False
            End If

            img = CType(objArgs.Item.FindControl("imgFlag"), Image)
            If Not IsDBNull(oDRV.Item("Flag")) Then
                ' Flag values 1 to 7 match the mark codes 1 to 7 in MarkAuditLog. Any other value,
                ' including the 0 written by mark 8, leaves strImageUrl as Nothing, which compares
                ' equal to "" in Visual Basic, so the icon is hidden.
                Select Case CInt(oDRV.Item("Flag"))
                    Case 1
                        strImageUrl = "redflag.png"
                        strAlt = "Red Flag"
                    Case 2
                        strImageUrl = "blueflag.png"
                        strAlt = "Blue Flag"
                    Case 3
                        strImageUrl = "yellowflag.png"
                        strAlt = "Yellow Flag"
                    Case 4
                        strImageUrl = "greenflag.png"
                        strAlt = "Green Flag"
                    Case 5
                        strImageUrl = "orangeflag.png"
                        strAlt = "Orange Flag"
                    Case 6
                        strImageUrl = "purpleflag.png"
                        strAlt = "Purple Flag"
                    Case 7
                        strImageUrl = "completeflag.png"
                        strAlt = "Complete"
                End Select
                If strImageUrl = "" Then
                    img.Visible = False
                Else
                    img.ImageUrl = "images/" & strImageUrl
                    img.AlternateText = strAlt
                End If
            Else
                img.Visible = False
            End If

            img = CType(objArgs.Item.FindControl("imgForReview"), Image)
            ' The review icon shows only when IsForReview is present and true.
            If Not IsDBNull(oDRV.Item("IsForReview")) Then
                If CBool(oDRV.Item("IsForReview")) = True Then
                    img.ImageUrl = "images/review.png"
                    img.AlternateText = "For Review"
                Else
                    img.Visible = False
                End If
            Else
                img.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies one mark to the entry identified by intActionCount. It returns False when the entry
    ''' cannot be loaded or its call is not accessible to the session user, and True otherwise,
    ''' including for mark codes it does not recognise.
    ''' </summary>
    Public Function MarkAuditLog(ByVal intActionCount As Integer, ByVal intMarkAs As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim oDB As Database
        Dim oEntryDetails As New AlreRen.belroLor.Library.ActionDetails

        'Only act on entries that belong to a call this user may access.
        oEntryDetails.ConnectionString = strConnect
        oEntryDetails.Region = intRegion
        If oEntryDetails.Get_ActionDetails(intActionCount) = False Then
            Return False
        End If
        If oSecurityCheck.CheckCall(oEntryDetails.CallID, DirectCast(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
            Return False
        End If
        oEntryDetails = Nothing

        ' Mark codes: 1 to 7 set that flag, 8 clears the flag, 9 marks unread, 16 marks read, 10
        ' resends the email and 14 toggles review. Codes 10 and 14 do their own work and leave
        ' strSQL empty.
        Select Case intMarkAs
            Case 1, 2, 3, 4, 5, 6, 7
                strSQL = "UPDATE tbl_CallAudit SET Flag = " & intMarkAs.ToString & " WHERE ActionCount = " & intActionCount.ToString
            Case 8
                strSQL = "UPDATE tbl_CallAudit SET Flag = 0 WHERE ActionCount = " & intActionCount.ToString
            Case 9
                strSQL = "UPDATE tbl_CallAudit SET IsUnRead = 1 WHERE ActionCount = " & intActionCount.ToString
            Case 10
                strSQL = ""
                'RESEND EMAIL
                Dim strAttKey As String = String.Empty
                Dim oActionDetails As New AlreRen.belroLor.Library.ActionDetails

                oActionDetails.ConnectionString = strConnect
                oActionDetails.Region = intRegion

                If oActionDetails.Get_ActionDetails(intActionCount) = True Then

                    ' Only entries with action IDs 15, 16, 21, 22, 26 or 80 can be resent. If the
                    ' entry cannot be loaded at all, hdnResent is left unchanged.
                    If oActionDetails.ActionID = 15 Or oActionDetails.ActionID = 16 Or oActionDetails.ActionID = 21 Or oActionDetails.ActionID = 22 Or oActionDetails.ActionID = 26 Or oActionDetails.ActionID = 80 Then
                        ' A fresh key groups the copied attachments. They are copied first, then a
                        ' new log entry is written, and the copies are committed to the new
                        ' entry's ActionCount that Update_AuditLog returns. The commit needs that
                        ' number, so the order cannot change.
                        strAttKey = oUtils1.GUIDGen
                        Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                        oSystemTools.ConnectionString = strConnect
                        oSystemTools.CopyFowardAttachments(oGlobalSettings.SiteID, oActionDetails.CallID, 1, strAttKey, intActionCount)
                        Dim strGeoLocation As String = String.Empty
                        ' The geolocation is stored with the new entry when the session holds one;
                        ' otherwise it is empty.
                        If Not IsNothing(Session("HD_GEOLOCATION")) Then
                            strGeoLocation = CStr(Session("HD_GEOLOCATION"))
                        End If
                        intActionCount = oActionDetails.Update_AuditLog(oActionDetails.CallID, oActionDetails.LinkID, oGlobalSettings.SiteID, oActionDetails.ActionID, intUserID, "Resend - " & oActionDetails.Description, oActionDetails.MailFrom, oActionDetails.MailTo, oActionDetails.MailCc, oActionDetails.MailBcc, oActionDetails.Subject, oActionDetails.Message, "", 0, 0, 1, 1, strGeoLocation)
                        oActionDetails.CommitAttachments(strAttKey, intActionCount, -1)
                        hdnResent.Value = "1"
                    Else
                        hdnResent.Value = "-1"
                    End If

                End If
                oActionDetails = Nothing
            Case 14
                strSQL = ""
                Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                oSystemTools.ConnectionString = strConnect
                oSystemTools.ToggleForReview(intActionCount, 3, 1)
            Case 16
                strSQL = "UPDATE tbl_CallAudit SET IsUnRead = 0 WHERE ActionCount = " & intActionCount.ToString
        End Select

        'Process SQL...
        If strSQL <> "" Then
            oDB = New SqlDatabase(strConnect)
            oDB.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        Return True
    End Function

End Class
