' Shows one problem's action log as a paged, sortable grid and lets the user flag an entry, mark
' it read or unread, resend it or toggle it for review. Page_Load reads the page state from the
' query string on the first request and from hidden fields on postbacks. It then checks access and
' applies any pending mark through MarkAuditLog, but only after ActionBelongsToProblem confirms
' the row. Show_Audit_By_Page then queries one page and rebuilds the grid headers, and
' CheckActionLog decorates each data row. At the end of every load, Page_Load writes the state
' back into the hidden fields, so each postback starts from the last rendered page.
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class Problem_Action_Log
    Inherits System.Web.UI.Page

    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is built; used for the stored procedure call,
    ''' ActionBelongsToProblem and MarkAuditLog.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Chooses the date format in CheckActionLog; it is set in Page_Load before any row is bound.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' On a postback this holds the page count posted back, which is used to clamp the requested
    ''' page; after the query it is recomputed from the record count.
    ''' </summary>
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer = 0
    Private intPageNum As Integer = 1
    ''' <summary>
    ''' Filled through the ByRef parameter of Show_Audit_By_Page.
    ''' </summary>
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted in txtDir and added to the current page, e.g. page 3 with a step of -1
    ''' gives page 2.
    ''' </summary>
    Private intDirection As Integer = 0

    ''' <summary>
    ''' Set when the problem's status ID is 9; CheckActionLog then gives rows no context menu.
    ''' </summary>
    Private blnArchived As Boolean = False
    Dim oSecurityCheck As New SecurityCheck

    Public oUtils1 As New utils1
    Public oGlobalSettings As New GlobalSettings


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intProblemID As Integer = 0
        Dim intLinkID As Integer = 0
        Dim intALMode As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intMarkAs As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim blnGo As Boolean = False

        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        ' The page size defaults to 10 and is clamped to the range 1 to 200, e.g. a setting of 0
        ' gives 10 and a setting of 500 gives 200.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) = True Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If
        blnGo = True
        ' The user check runs before any parameter is read; Response.Redirect with one argument
        ' ends the response.
        If oSecurityCheck.RunCheck() = False Then
            Response.Redirect("denied.aspx")
        End If
        ' On the first request, state comes from the query string. If problemid is not numeric,
        ' the problem ID stays 0 and the problem check below decides access for problem 0.
        If Page.IsPostBack = False Then
            If IsNumeric(Trim(Request.QueryString("problemid"))) = True Then
                intProblemID = Request.QueryString("problemid")
                If IsNumeric(Request.QueryString("linkid")) = True Then
                    intLinkID = Request.QueryString("linkid")
                Else
                    intLinkID = 0
                End If

                If IsNumeric(Trim(Request.QueryString("almode"))) = True Then
                    intALMode = Request.QueryString("almode")
                Else
                    intALMode = 0
                End If
                ' The sign of orderbyid carries the sort direction: positive sorts ascending, and
                ' negative or zero sorts descending (see Show_Audit_By_Page). Without a value, the
                ' sort is ascending by field 1.
                If IsNumeric(Trim(Request.QueryString("orderbyid"))) = True Then
                    intOrderByID = Request.QueryString("orderbyid")
                Else
                    intOrderByID = 1
                End If

            End If
        Else
            ' On a postback, state comes from the hidden fields written at the end of the previous
            ' load.
            If IsNumeric(hdnProblemID.Value) = True Then
                intProblemID = hdnProblemID.Value
            End If
            If IsNumeric(hdnActionCount.Value) = True Then
                intActionCount = hdnActionCount.Value
            End If

            If IsNumeric(hdnLinkID.Value) = True Then
                intLinkID = hdnLinkID.Value
            End If

            If IsNumeric(hdnMarkAs.Value) = True Then
                intMarkAs = hdnMarkAs.Value
            End If

            If IsNumeric(hdnALMode.Value) = True Then
                intALMode = hdnALMode.Value
            End If

            If IsNumeric(txtOrderByID.Value) = True Then
                intOrderByID = txtOrderByID.Value
            End If
            intMaxPages = txtMaxPages.Value
            If IsNumeric(txtPageNum.Value) = True Then
                intPageNum = txtPageNum.Value
            Else
                intPageNum = 1
            End If
            ' The step is applied and the page is clamped to the stored page count, then to 1. For
            ' example, page 5 of 5 with a step of +1 gives 6, clamped to 5. With a page count of 0
            ' the page ends up as 1.
            If IsNumeric(txtDir.Value) = True Then intDirection = txtDir.Value
            intPageNum = intPageNum + intDirection
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            If intPageNum < 1 Then intPageNum = 1
        End If

        ' Access also depends on the problem and the user held in Session("HD_USER"); a result of
        ' 0 denies access. The status is read only after this call.
        If oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
            blnGo = False
        End If

        If oSecurityCheck.ProblemStatusID = 9 Then
            blnArchived = True
        End If

        If blnGo = False Then
            ' Everything below assumes access was granted, so the transfer must stop the page
            ' here.
            Server.Transfer("denied.aspx")
        End If

        If Page.IsPostBack = True Then
            ' A mark is applied only when the problem, the row and the mark code are all non-zero,
            ' and only when the row belongs to this problem. It runs before the query so the
            ' refreshed grid shows the change.
            If intProblemID <> 0 And intActionCount <> 0 And intMarkAs <> 0 Then
                If ActionBelongsToProblem(intActionCount, intProblemID) = True Then
                    MarkAuditLog(intActionCount, intMarkAs)
                End If
            End If
        End If

        Show_Audit_By_Page(intProblemID, intALMode, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        lblPageNum.Text = intPageNum.ToString
        ' The page count is the ceiling of records divided by page size, e.g. 23 records at 10 per
        ' page gives 3 pages.
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        ' The state is stored for the next postback. txtDir is reset to 0 so that a plain postback
        ' stays on the same page, and hdnMarkAs is reset to 0 so that a mark is not applied twice.
        txtOrderByID.Value = intOrderByID.ToString
        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        txtDir.Value = "0"
        hdnProblemID.Value = intProblemID.ToString
        hdnActionCount.Value = "0"  'set to 0 because the row still needs to be selected (only done with row clicks on the grid)
        hdnLinkID.Value = intLinkID.ToString
        hdnALMode.Value = intALMode.ToString
        hdnMarkAs.Value = "0"

        ' A page count of 0 means there are no records, so the grid and the pager are hidden.
        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgActionLog.Visible = False
        End If

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Runs the paged stored procedure, binds the grid, rewrites the sortable headers and shows or
    ''' hides the mail columns. It always returns True; the record total comes back through
    ''' intTotalRecords.
    ''' </summary>
    Function Show_Audit_By_Page(ByVal intProblemID As Integer, ByVal intALMode As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim objData As New DataSet
        Dim intColumn(10) As Integer
        Dim intSort As Integer = 0
        Dim intField As Integer = 0

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetStoredProcCommand("sp_Get_Problem_Audit_By_Page")

        db.AddInParameter(dbCommand, "ReqProblemID", SqlDbType.Int, intProblemID)
        db.AddInParameter(dbCommand, "ReqMode", SqlDbType.Int, intALMode)
        ' The procedure receives the sort field as an absolute value, with SortOrder 0 for a
        ' positive code and 1 for zero or a negative code. For example, -3 becomes SortBy 3 with
        ' SortOrder 1.
        db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
        db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        objData = db.ExecuteDataSet(dbCommand)
        ' The output parameter is read only after ExecuteDataSet has run the command.
        intTotalRecords = db.GetParameterValue(dbCommand, "TotalRecords")
        dgActionLog.DataSource = objData.Tables(0).DefaultView
        dgActionLog.DataBind()

        ' Builds the sort code each header will post. The active column gets its own code negated,
        ' so clicking it again reverses the order; every other column gets its plain index. For
        ' example, with orderbyid 3, field 3 posts -3, and with -3 it posts 3. Only codes 1 to 8
        ' are used below.
        For intField = 1 To 10
            If intField = Math.Abs(intOrderByID) Then
                intSort = intOrderByID * -1
            Else
                intSort = intField
            End If
            intColumn(intField) = intSort
        Next intField

        ' Grid column N uses sort field N-3, e.g. column 4 uses field 1. Each header is wrapped in
        ' a link that calls the client function cmdSort with that code.
        dgActionLog.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(1).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(4).HeaderText & "</a>")  'Date
        dgActionLog.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(2).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(5).HeaderText & "</a>")  'Event
        dgActionLog.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(3).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(6).HeaderText & "</a>")  'Description
        dgActionLog.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(4).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(7).HeaderText & "</a>")  'Performed By
        dgActionLog.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(5).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(8).HeaderText & "</a>")  'Mail From
        dgActionLog.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(6).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(9).HeaderText & "</a>")  'Mail To
        dgActionLog.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(7).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(10).HeaderText & "</a>")  'Mail Cc
        dgActionLog.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(8).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(11).HeaderText & "</a>")  'Subject

        ' The mail columns, 8 to 11, are visible only in modes 2 and 3.
        Select Case intALMode
            Case 2, 3
                dgActionLog.Columns(8).Visible = True 'Mail From
                dgActionLog.Columns(9).Visible = True 'Mail To
                dgActionLog.Columns(10).Visible = True 'Mail Cc
                dgActionLog.Columns(11).Visible = True 'Subject
            Case Else
                dgActionLog.Columns(8).Visible = False 'Mail From
                dgActionLog.Columns(9).Visible = False 'Mail To
                dgActionLog.Columns(10).Visible = False 'Mail Cc
                dgActionLog.Columns(11).Visible = False 'Subject
        End Select

        'Clean up.
        dbCommand.Dispose()
        dbCommand = Nothing
        objData.Dispose()
        objData = Nothing
        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Handles one grid item; only Item and AlternatingItem rows are decorated, so the header,
    ''' footer and other item types are left as they are.
    ''' </summary>
    Sub CheckActionLog(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objDV As DataRowView = objArgs.Item.DataItem
            Dim strDate As String = String.Empty
            Dim datLogged As Date
            Dim lblDate As Label
            Dim imgEU As Image
            Dim imgA As Image
            Dim imgF As Image, strFlag As String = String.Empty, strAltText As String = String.Empty
            Dim imgR As Image
            Dim intActionID As Integer = 0

            intActionID = 0
            ' A null ActionID becomes 0. The value drives the context menu argument and the email
            ' icon below.
            If Not IsDBNull(objDV("ActionID")) Then
                intActionID = CType(objDV("ActionID"), Integer)
            End If

            ' ActionCount is the row key that MarkAuditLog and ActionBelongsToProblem take, and it
            ' is passed to the row's client click handlers.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"
            ' Archived problems get a context menu that does nothing, so the row menu is not
            ' offered for them.
            If blnArchived = False Then
                objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("ActionCount") & "', " & intActionID.ToString & "); return false;"
            Else
                objArgs.Item.Attributes("oncontextmenu") = "javascript:void(0);"
            End If


            lblDate = objArgs.Item.FindControl("lblActionDate")
            If Not IsDBNull(objDV("ActionDate")) Then
                datLogged = CType(objDV("ActionDate"), Date)
                ' Negative region values use a 24-hour clock, and 1 and 2 use a 12-hour clock with
                ' AM/PM. The US formats put the month first. Any other value falls back to the UK
                ' long format.
                Select Case intRegion
                    Case -1 'US Default Format
                        strDate = Format(datLogged, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'UK Default Format
                        strDate = Format(datLogged, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'US Long Format
                        strDate = Format(datLogged, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'UK Long Format
                        strDate = Format(datLogged, "dd/MM/yyyy h:mm:ss tt")
                    Case Else 'UK Long Format (Default)
                        strDate = Format(datLogged, "dd/MM/yyyy h:mm:ss tt")
                End Select

                lblDate.Text = strDate
            End If

            ' The same label variable is reused for the details cell, which always shows fixed
            ' text.
            lblDate = objArgs.Item.FindControl("lblDetails")
            lblDate.Text = "<i>See Details</i>"

            imgEU = objArgs.Item.FindControl("imgEmailUpdate")
            imgEU.Visible = False
            ' The email icon appears only when IsUnRead is not null and the ActionID is one of the
            ' four listed. It uses email1 for unread entries and email2 for read ones.
            If Not IsDBNull(objDV("IsUnRead")) Then
                If (intActionID = 19 Or intActionID = 76 Or intActionID = 32 Or intActionID = 264) Then
                    imgEU.Visible = True
                    If CType(objDV("IsUnRead"), Boolean) = True Then
                        imgEU.ImageUrl = "images/email1.png"
                        imgEU.AlternateText = "Email Update"
                    Else
                        imgEU.ImageUrl = "images/email2.png"
                        imgEU.AlternateText = "Email Update"
                    End If
                End If
            End If

            imgA = objArgs.Item.FindControl("imgAttachment")
            ' The attachment icon is shown only when NumAtt is present and non-zero.
            If Not IsDBNull(objDV("NumAtt")) Then
                If CType(objDV("NumAtt"), Integer) <> 0 Then
                    imgA.ImageUrl = "images/attachments.png"
                    imgA.AlternateText = "Attachments"
                Else
                    imgA.Visible = False
                End If
            Else
                imgA.Visible = False
            End If

            imgF = objArgs.Item.FindControl("imgFlag")
            ' Flag codes 1 to 7 match the codes MarkAuditLog writes. Any other value leaves
            ' strFlag empty and hides the icon, including 0, which is what mark code 8 stores.
            If Not IsDBNull(objDV("Flag")) Then
                Select Case CType(objDV("Flag"), Integer)
                    Case 1
                        strFlag = "redflag.png"
                        strAltText = "Red Flag"
                    Case 2
                        strFlag = "blueflag.png"
                        strAltText = "Blue Flag"
                    Case 3
                        strFlag = "yellowflag.png"
                        strAltText = "Yellow Flag"
                    Case 4
                        strFlag = "greenflag.png"
                        strAltText = "Green Flag"
                    Case 5
                        strFlag = "orangeflag.png"
                        strAltText = "Orange Flag"
                    Case 6
                        strFlag = "purpleflag.png"
                        strAltText = "Purple Flag"
                    Case 7
                        strFlag = "completeflag.png"
                        strAltText = "Complete"
                End Select

                If strFlag <> "" Then
                    imgF.ImageUrl = "images/" & strFlag
                    imgF.AlternateText = strAltText
                Else
                    imgF.Visible = False
                End If

            Else
                imgF.Visible = False
            End If

            imgR = objArgs.Item.FindControl("imgForReview")
            ' The review icon is shown only when IsForReview is present and true.
            If Not IsDBNull(objDV("IsForReview")) Then
                If CType(objDV("IsForReview"), Boolean) = True Then
                    imgR.ImageUrl = "images/review.png"
                    imgR.AlternateText = "For Review"
                Else
                    imgR.Visible = False
                End If
            Else
                imgR.Visible = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the action by its ActionCount and returns True only if it is found and its ProblemID
    ''' equals the current problem. This means a posted row key from another problem changes
    ''' nothing.
    ''' </summary>
    Private Function ActionBelongsToProblem(ByVal intActionCount As Integer, ByVal intProblemID As Integer) As Boolean
        Dim oPAD As New ProblemActionDetails
        oPAD.ConnectionString = strConnect
        oPAD.Region = intRegion
        If oPAD.Get_ActionDetails(intActionCount) = True Then
            Return oPAD.ProblemID = intProblemID
        End If
        Return False
    End Function

    ''' <summary>
    ''' Codes 1 to 7 set Flag to the code itself, and 8 clears it to 0. Code 9 sets IsUnRead to 1
    ''' and 16 sets it to 0. Code 10 resends the entry and 14 toggles review. Any other code does
    ''' nothing, and the function returns True in every case. The SQL is built by concatenating the
    ''' two integer arguments.
    ''' </summary>
    Function MarkAuditLog(ByVal intActionCount As Integer, ByVal intMarkAs As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim oUtils As SystemTools
        Dim strGUID As String = String.Empty
        Dim oPAD As ProblemActionDetails
        Dim strGeoInfo As String = String.Empty

        Select Case intMarkAs
            Case 1, 2, 3, 4, 5, 6, 7
                strSQL = "UPDATE tbl_ProblemAudit SET Flag = " & intMarkAs.ToString & " WHERE ActionCount = " & intActionCount.ToString
            Case 8
                strSQL = "UPDATE tbl_ProblemAudit SET Flag = 0 WHERE ActionCount = " & intActionCount.ToString
            Case 9
                strSQL = "UPDATE tbl_ProblemAudit SET IsUnRead = 1 WHERE ActionCount = " & intActionCount.ToString
            Case 10
                strSQL = ""
                oPAD = New ProblemActionDetails
                With oPAD
                    .ConnectionString = strConnect
                    .Region = intRegion

                    ' A resend happens only for the six listed ActionIDs; other actions set
                    ' hdnResent to -1. If the details are not found, hdnResent is left unchanged.
                    If .Get_ActionDetails(intActionCount) = True Then

                        If .ActionID = 128 Or .ActionID = 129 Or .ActionID = 134 Or .ActionID = 135 Or .ActionID = 139 Or .ActionID = 146 Then
                            ' add the log entry
                            strGUID = oUtils1.GUIDGen
                            oUtils = New SystemTools
                            oUtils.ConnectionString = strConnect
                            oUtils.CopyFowardAttachments(oGlobalSettings.SiteID, .ProblemID, 1, strGUID, intActionCount)

                            strGeoInfo = String.Empty
                            ' The geolocation comes from the session and stays empty when it is
                            ' not set.
                            If Not IsNothing(Session("HD_GEOLOCATION")) Then
                                strGeoInfo = Session("HD_GEOLOCATION")
                            End If
                            ' This reuses intActionCount to hold the new entry's ActionCount and
                            ' prefixes the copied description with "Resend - ".
                            intActionCount = .Update_AuditLog(.ProblemID, .LinkID, oGlobalSettings.SiteID, .ActionID, oSecurityCheck.UserID, "Resend - " & .Description, .MailFrom, .MailTo, .MailCc, .MailBcc, .Subject, .Message, "", 0, 0, 1, 1, strGeoInfo)
                            .CommitAttachments(strGUID, intActionCount, -1)

                            hdnResent.Value = "1"
                        Else
                            hdnResent.Value = "-1"
                        End If
                    End If
                End With
                oPAD = Nothing

            Case 14
                strSQL = ""
                oUtils = New SystemTools
                oUtils.ConnectionString = strConnect
                oUtils.ToggleForReview(intActionCount, 3, 1)

            Case 16
                strSQL = "UPDATE tbl_ProblemAudit SET IsUnRead = 0 WHERE ActionCount = " & intActionCount.ToString
        End Select

        ' Codes 10 and 14 and unknown codes leave strSQL empty, so no statement runs here.
        If strSQL <> "" Then
            Dim db As Database = New SqlDatabase(strConnect)
            db.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        Return True
    End Function

End Class
