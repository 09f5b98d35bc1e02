' Shows a paged, sortable audit log of the actions on one change request, and lets the user mark
' entries by flag, read state, review or resend. Page_Load takes its state from the query string
' on the first request and from hidden inputs on postback. It then runs the security checks and
' applies any pending mark through MarkAuditLog, but only after ActionBelongsToChangeRequest
' confirms the entry. Next it loads one page with Show_Audit_By_Page and rebuilds the pager. The
' hidden inputs carry state between requests and are rewritten at the end of every load.
' CheckActionLog formats each grid row, using blnArchived and intRegion set during the load.
Imports System.Web
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class changerequest_action_log
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Used for every data call on this page, while the helper objects get
    ''' oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0 ' also regional setting, but for page itself
    ''' <summary>
    ''' Page count; on postback it is first read back from txtMaxPages to clamp the requested page,
    ''' then recomputed from the record total.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Step added to the selected page number (carried in txtDir); reset to 0 after each load so a
    ''' later postback does not step again.
    ''' </summary>
    Dim intDirection As Integer = 0
    Dim blnArchived As Boolean = False ' record has been archived (status 9)

    ''' <summary>
    ''' Used both for the page-level RunCheck and for the per-request CheckChangeRequest; its UserID
    ''' is also stamped on resent audit entries.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intChangeRequestID As Integer = 0
        Dim intLinkID As Integer = 0
        Dim intALMode As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intMarkAs As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim blnAccess As Boolean = False

        intRegion = oGlobalSettings.Region()
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' Clamps the configured size to 1..200, falling back to 10: a setting of 0 gives 10, 500
        ' gives 200, and a non-numeric setting keeps 10.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then
                intPageSize = 10
            End If
            If intPageSize > 200 Then
                intPageSize = 200
            End If
        End If

        blnAccess = True

        ' test we can access / open check security
        If Not oSecurityCheck.RunCheck Then
            ' Response.Redirect with only a URL ends the response, so nothing below runs for a
            ' failed check.
            Response.Redirect("denied.aspx")
        End If

        ' First request reads the query string; postbacks read the hidden inputs written at the
        ' end of the previous load.
        If Page.IsPostBack = False Then
            ' get some info from the querystring
            If IsNumeric(Trim(Request.QueryString("changerequestid"))) Then
                intChangeRequestID = CInt(Request.QueryString("changerequestid"))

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

                If IsNumeric(Trim(Request.QueryString("orderbyid"))) Then
                    intOrderByID = CInt(Request.QueryString("orderbyid"))
                Else
                    ' Defaults only when changerequestid is numeric; 1 means SortBy 1 with
                    ' SortOrder 0 in Show_Audit_By_Page.
                    intOrderByID = 1
                End If
            End If

        Else
            ' get some info from the form's input

            If IsNumeric(hdnChangeRequestID.Value) Then
                intChangeRequestID = CInt(hdnChangeRequestID.Value)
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

            ' deal with pager below
            intMaxPages = CInt(txtMaxPages.Value)
            ' Requested page is the listed page plus txtDir, clamped to 1..intMaxPages; e.g. page
            ' 3, direction +1 and 3 pages gives 4, clamped back to 3.
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            intPageNum += intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            ' Applied after the lower clamp, so with zero pages the page number ends up 0 and that
            ' is what is sent as CurrentPage.
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

        End If

        ' Security Check
        If oSecurityCheck.CheckChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
            ' A zero result from CheckChangeRequest for the session user denies access, including
            ' when no request ID was supplied and the ID is still 0.
            blnAccess = False
        End If

        ' Read only after CheckChangeRequest has run for this request ID; an archived request
        ' keeps its rows visible but disables the context menu in CheckActionLog.
        If oSecurityCheck.ChangeRequestStatusID = 9 Then
            blnArchived = True
        End If

        If Not blnAccess Then
            ' Server.Transfer ends this page's processing, so no marking or data load happens for
            ' a denied user.
            Server.Transfer("denied.aspx")
        End If

        ' END SECURITY CHECK

        If Page.IsPostBack Then
            ' Mark the audit log
            If Not intChangeRequestID = 0 And Not intActionCount = 0 And Not intMarkAs = 0 Then
                ' The mark runs only when request, action and mark are all nonzero and the posted
                ' action count is confirmed to sit under the request that passed the security
                ' check.
                If ActionBelongsToChangeRequest(intActionCount, intChangeRequestID) Then
                    MarkAuditLog(intActionCount, intMarkAs)
                End If
            End If
        End If

        ' ######################## PAGER
        ' get single page of data
        Show_Audit_By_Page(intChangeRequestID, intALMode, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        lblPageNum.Text = CStr(intPageNum)
        ' VB's / divides as floating point, so 23 records at 10 per page gives Ceiling(2.3) = 3
        ' pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = CStr(intMaxPages)
        lblNumRecords.Text = CStr(intTotalRecords)
        ' set the hidden input sort by (only set when selected from list)
        txtOrderByID.Value = intOrderByID.ToString
        ' --- set the pager buttons and hidden values 
        lstPageNum.Value = CStr(intPageNum)
        txtMaxPages.Value = CStr(intMaxPages)
        ' Resetting the direction means a plain page-list change posts back with step 0.
        txtDir.Value = "0"
        ' populate page list to match number of pages
        SetPaging()
        ' ######################## END PAGER

        ' set page properties
        hdnChangeRequestID.Value = intChangeRequestID.ToString
        ' Action and mark inputs are cleared so a later postback does not apply the same mark
        ' again unless the client sets them anew.
        hdnActionCount.Value = "0"
        hdnLinkID.Value = intLinkID.ToString
        hdnALMode.Value = intALMode.ToString
        hdnMarkAs.Value = "0"

        ' Zero pages means zero records, so the grid and pager are hidden and a message is shown
        ' instead.
        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgActionLog.Visible = False
        End If

        ' Page.DataBind binds every control on the page, including the grid set up in
        ' Show_Audit_By_Page.
        Page.DataBind()

    End Sub

    ' SECTION: MISC FUNCTIONS

    Private Function ActionBelongsToChangeRequest(intActionCount As Integer, intChangeRequestID As Integer) As Boolean
        ' Loads the audit entry by its action count and compares its owning request; an entry that
        ' cannot be loaded counts as not belonging.
        Dim oAction As New ChangeRequestActionDetails
        oAction.ConnectionString = strConnect
        oAction.Region = intRegion
        If Not oAction.Get_ActionDetails(intActionCount) Then
            Return False
        End If
        Return oAction.ChangeRequestID = intChangeRequestID
    End Function

    ''' <summary>
    ''' Rebuilds the page list on every load so it matches the recomputed intMaxPages; items are
    ''' added in order, so page n sits at index n - 1. With no pages a lone "1" entry is added.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim intCounter As Integer = 1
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
    ''' Loads one page through the stored procedure, binds the grid, and builds sortable header
    ''' links. It returns the row total through the ByRef argument and always returns True.
    ''' </summary>
    Function Show_Audit_By_Page(intChangeRequestID As Integer, intALMode As Integer, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim myData As New DataSet()
        Dim arrColSort(10) As Integer
        Dim intcCount As Integer = 0
        Dim intColSort As Integer = 0

        ' Create Instance of Database
        Dim db As Database = New SqlDatabase(strConnect)
        '
        Dim dbCmd As System.Data.Common.DbCommand
        dbCmd = db.GetStoredProcCommand("sp_Get_ChangeRequest_Audit_By_Page")
        db.AddInParameter(dbCmd, "ReqChangeRequestID", SqlDbType.Int, intChangeRequestID)
        db.AddInParameter(dbCmd, "ReqMode", SqlDbType.Int, intALMode)
        ' The sort key is carried as a signed number: its size picks the column and its sign the
        ' direction, so -3 sends SortBy 3 with SortOrder 1, and 3 sends SortOrder 0.
        db.AddInParameter(dbCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        ' optional parameters
        db.AddInParameter(dbCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCmd, "PageSize", SqlDbType.Int, intPageSize)
        db.AddOutParameter(dbCmd, "TotalRecords", SqlDbType.Int, 4)

        ' execute command
        myData = db.ExecuteDataSet(dbCmd)
        ' The output value is read after ExecuteDataSet, once the procedure has run and the
        ' parameter is filled.
        intTotalRecords = CInt(db.GetParameterValue(dbCmd, "TotalRecords"))
        '
        dgActionLog.DataSource = myData.Tables(0).DefaultView
        dgActionLog.DataBind()

        ' Fix column sorting
        For intcCount = 1 To 10
            ' Each header link posts its own column number, except the current sort column, which
            ' posts the negated key so a second click reverses it. With intOrderByID = 2,
            ' arrColSort(2) = -2 and the others stay 1, 3, 4 and so on.
            If intcCount = Math.Abs(intOrderByID) Then
                intColSort = (intOrderByID * -1)
            Else
                intColSort = intcCount
            End If
            arrColSort(intcCount) = intColSort
        Next intcCount

        ' Grid columns 4..11 map to sort keys 1..8; arrColSort(9) and (10) are filled but not used
        ' in any header.
        dgActionLog.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(1).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(4).HeaderText & "</a>")

        dgActionLog.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(2).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(5).HeaderText & "</a>")
        dgActionLog.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(3).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(6).HeaderText & "</a>")
        dgActionLog.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(4).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(7).HeaderText & "</a>")

        dgActionLog.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(5).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(8).HeaderText & "</a>")
        dgActionLog.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(6).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(9).HeaderText & "</a>")
        dgActionLog.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(7).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(10).HeaderText & "</a>")

        dgActionLog.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrColSort(8).ToString & ");' title='Click to sort'>" & dgActionLog.Columns(11).HeaderText & "</a>")

        ' Set column visiblity (for rendered view), 
        Select Case intALMode

            ' Only modes 2 and 3 show the mail columns 8..11; every other mode, including 0 from a
            ' missing query value, hides them.
            Case 2, 3 'render view
                dgActionLog.Columns(8).Visible = True ' Trans From 
                dgActionLog.Columns(9).Visible = True ' Email Address 
                dgActionLog.Columns(10).Visible = True ' Subject
                dgActionLog.Columns(11).Visible = True ' Attachments

            Case Else 'table view
                dgActionLog.Columns(8).Visible = False ' Trans From 
                dgActionLog.Columns(9).Visible = False ' Email Address 
                dgActionLog.Columns(10).Visible = False ' Subject
                dgActionLog.Columns(11).Visible = False ' Attachments

        End Select

        ' The table's view has already been bound to the grid, so the data set and command are
        ' released here.
        dbCmd.Dispose()
        dbCmd = Nothing
        myData.Dispose()
        myData = Nothing
        db = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Styles one grid row from its bound DataRowView; header, footer and pager items are skipped
    ''' by the item-type test.
    ''' </summary>
    Public Sub CheckActionLog(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim oDV As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim dtDate As Date
            Dim strDate As String = String.Empty
            Dim intActionID As Integer = 0

            ' Get ActionID if needed
            intActionID = 0
            ' A null ActionID is treated as 0; the value decides the email icon and is passed to
            ' goContext.
            If Not IsDBNull(oDV("ActionID")) Then
                intActionID = CInt(oDV("ActionID"))
            End If

            ' Set on click
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"

            ' Archived requests get a context menu handler that does nothing, so no mark can be
            ' started from the row.
            If blnArchived Then
                objArgs.Item.Attributes("oncontextmenu") = "javascript:void(0);"
            Else
                objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("ActionCount") & "', " & intActionID.ToString & "); return false;"
            End If

            ' format the action date
            Dim lbl As Label = CType(objArgs.Item.FindControl("lblActionDate"), Label)

            ' Negative regions use a 24-hour clock and positive ones 12-hour with AM/PM; -1 and 1
            ' put the month first, while -2, 2 and any other value put the day first. A null date
            ' leaves the label as it was.
            If Not IsDBNull(oDV("ActionDate")) Then
                dtDate = CDate(oDV("ActionDate"))

                ' Format the date and time  like we were a regional setting
                Select Case intRegion
                    Case -1
                        strDate = Format(dtDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDate = Format(dtDate, "dd/MM/yyyy HH:mm:ss")

                    Case 1
                        strDate = Format(dtDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDate = Format(dtDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDate = Format(dtDate, "dd/MM/yyyy h:mm:ss tt")

                End Select
                lbl.Text = strDate

            End If

            ' Details are never rendered inline; every row shows the same placeholder text.
            lbl = CType(objArgs.Item.FindControl("lblDetails"), Label)
            lbl.Text = "<i>See Details</i>"

            ' SECTION: Configure Email Update Image
            Dim img As Image
            img = CType(objArgs.Item.FindControl("imgEmailUpdate"), Image)
            ' Hidden by default; shown only for the four listed ActionIDs with a non-null
            ' IsUnRead, as email1 when unread and email2 when read (values set by marks 9 and 16).
            img.Visible = False

            If Not IsDBNull(oDV("IsUnRead")) Then
                If intActionID = 19 Or intActionID = 76 Or intActionID = 32 Or intActionID = 265 Then
                    img.Visible = True
                    If CBool(oDV("IsUnRead")) Then
                        img.ImageUrl = "images/email1.png"
                        img.AlternateText = "Email Update"
                    Else
                        img.ImageUrl = "images/email2.png"
                        img.AlternateText = "Email Update"
                    End If
                End If
            End If

            ' SECTION: Configure Attachment Images
            img = CType(objArgs.Item.FindControl("imgAttachment"), Image)

            ' get the no of attachments
            If Not IsDBNull(oDV("NumAtt")) Then
                ' The icon stays visible only for a non-null, nonzero attachment count.
                If CInt(oDV("NumAtt")) <> 0 Then
                    img.ImageUrl = "images/attachments.png"
                    img.AlternateText = "Attachments"
                Else
                    img.Visible = False
                End If
            Else
                img.Visible = False
            End If

            ' SECTION: Configure Flag Images
            img = CType(objArgs.Item.FindControl("imgFlag"), Image)

            If Not IsDBNull(oDV("Flag")) Then

                Dim strImg As String = String.Empty
                Dim strAlt As String = String.Empty

                ' Values 1..7 match the flags MarkAuditLog writes; any other value, including the
                ' 0 written by mark 8, leaves strImg empty and hides the icon.
                Select Case CInt(oDV("Flag"))
                    Case 1
                        strImg = "redflag.png"
                        strAlt = "Red Flag"
                    Case 2
                        strImg = "blueflag.png"
                        strAlt = "Blue Flag"
                    Case 3
                        strImg = "yellowflag.png"
                        strAlt = "Yellow Flag"
                    Case 4
                        strImg = "greenflag.png"
                        strAlt = "Green Flag"
                    Case 5
                        strImg = "orangeflag.png"
                        strAlt = "Orange Flag"
                    Case 6
                        strImg = "purpleflag.png"
                        strAlt = "Purple Flag"
                    Case 7
                        strImg = "completeflag.png"
                        strAlt = "Complete"
                End Select

                If strImg <> "" Then
                    img.ImageUrl = "images/" & strImg
                    img.AlternateText = strAlt
                Else
                    img.Visible = False
                End If
            Else
                img.Visible = False
            End If

            ' SECTION: Configure For Review Images
            img = CType(objArgs.Item.FindControl("imgForReview"), Image)

            ' Shown only when IsForReview is non-null and true.
            If Not IsDBNull(oDV("IsForReview")) Then
                If CBool(oDV("IsForReview")) Then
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

    ' mark the audit log
    Function MarkAuditLog(intActionCount As Integer, intMarkAs As Integer) As Boolean
        ' Local variable hides the page-level strSQL; only the UPDATE built here is run.
        Dim strSQL As String = String.Empty
        Select Case intMarkAs

            ' Marks 1..7 write the mark itself as the flag value, which CheckActionLog shows as
            ' the matching coloured or complete flag.
            Case 1, 2, 3, 4, 5, 6, 7
                strSQL = "UPDATE tbl_ChangeRequestAudit SET Flag = " & intMarkAs.ToString() & " WHERE ActionCount = " & intActionCount.ToString()

            Case 8
                strSQL = "UPDATE tbl_ChangeRequestAudit SET Flag = 0 WHERE ActionCount = " & intActionCount.ToString()

            Case 9
                strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnRead = 1 WHERE ActionCount = " & intActionCount.ToString()

            ' Resend: no SQL here; the entry is reloaded and, for the listed ActionIDs only,
            ' copied as a new audit entry. hdnResent becomes 1 on resend, -1 for other actions,
            ' and is left unchanged if the entry cannot be loaded.
            Case 10
                strSQL = ""
                Dim strFolderName As String = String.Empty
                Dim oAction As New ChangeRequestActionDetails
                oAction.ConnectionString = strConnect
                oAction.Region = intRegion

                If Not oAction.Get_ActionDetails(intActionCount) Then
                    ' exit without doing anything  
                Else
                    If oAction.ActionID = 237 Or oAction.ActionID = 238 Or oAction.ActionID = 243 _
                    Or oAction.ActionID = 244 Or oAction.ActionID = 248 Or oAction.ActionID = 255 Then
                        '
                        strFolderName = oUtils1.GUIDGen()
                        ' The GUID folder links the steps. Attachments are copied into it first,
                        ' then Update_AuditLog returns the new entry's action count into
                        ' intActionCount, so CommitAttachments files them under the new entry, not
                        ' the original.
                        Dim objST As New SystemTools
                        objST.ConnectionString = strConnect
                        ' copy forward the original attachments
                        objST.CopyFowardAttachments(oGlobalSettings.SiteID, oAction.ChangeRequestID, 1, strFolderName, intActionCount)
                        ' Session geolocation is optional; without it an empty string is logged.
                        Dim strGeoLocationFrom As String = String.Empty
                        If Not IsNothing(Session("HD_GEOLOCATION")) Then
                            strGeoLocationFrom = CStr(Session("HD_GEOLOCATION"))
                        End If
                        ' Set the success flag on audit trail
                        intActionCount = oAction.Update_AuditLog(oAction.ChangeRequestID, oAction.LinkID, oGlobalSettings.SiteID, oAction.ActionID, oSecurityCheck.UserID, _
                                                                 "Resend - " & oAction.Description, oAction.MailFrom, _
                                                                 oAction.MailTo, oAction.MailCc, oAction.MailBcc, _
                                                                 oAction.Subject, oAction.Message, "", 0, 0, 1, 1, strGeoLocationFrom)
                        ' Move the files and log the filenames
                        oAction.CommitAttachments(strFolderName, intActionCount, -1)

                        ' SECTION: DISPLAY MESSAGE TO ADVISE RESEND
                        hdnResent.Value = "1"

                    Else
                        hdnResent.Value = "-1"
                    End If

                End If

                oAction = Nothing

            ' Review marking goes through SystemTools rather than a direct UPDATE, so strSQL stays
            ' empty.
            Case 14
                strSQL = ""
                Dim objSystemTools As New SystemTools
                objSystemTools.ConnectionString = strConnect
                objSystemTools.ToggleForReview(intActionCount, 3, 1)

            Case 16
                strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnRead = 0 WHERE ActionCount = " & intActionCount.ToString()
        End Select

        ' Marks 10 and 14 and any unlisted value leave strSQL empty, so no statement is run here.
        If strSQL <> "" Then
            Dim db As Database = New SqlDatabase(strConnect)
            db.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        ' Returns True on every path, including unknown marks and resends that were skipped, so
        ' the result gives no sign of success.
        Return True


    End Function

End Class
