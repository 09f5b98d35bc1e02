' Shows one audited action of a task (an email, judging by the From, To, Cc and Bcc fields it
' fills) as a read-only page, and only on the first request, since postbacks do nothing beyond the
' security check. Page_Load resolves which action to show, either from the actioncount query value
' or, given only a taskid, from the task's unread rows via GetLastUnreadEmail. It then checks the
' user's access to the task, loads the action and fills the flag icons, body, hidden fields,
' address boxes and title. BuildAttachmentLinks turns the rows from GetAttachmentList into a
' single HTML string of download links.
Imports AlreRen.belroLor.Library

Partial Public Class Task_Action_Details
    Inherits System.Web.UI.Page

#Region "Global Variable Declarations"

    Public oTaskActionDetails1 As New TaskActionDetails
    Public oUtils1 As New utils1
    Dim strSQL As String = String.Empty

    ''' <summary>
    ''' Read once from configuration for the task, action and attachment queries, while the security
    ''' and utility objects are given oGlobalSettings.ConnectionString in Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Dim intRegionID As Integer = 0
    Dim blnEmailResolveAndClose As Boolean = False
    Dim intEmailRequestors As Integer = 0
    Dim intSiteID As Integer = 0
    Dim oSecurityCheck As New SecurityCheck

    Public oGlobalSettings As New GlobalSettings
    Public oDateFormatTools As DateFormatTools
    Public oUserDetails As New UserDetails

#End Region

#Region "Page Load"

    ''' <summary>
    ''' Any action that can't be resolved, loaded or opened by the current user ends in a transfer
    ''' to denied.aspx, because blnCanEdit only turns true after both the load and the task check
    ''' succeed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnCanEdit As Boolean = False
        Dim intTaskID As Integer = 0
        Dim intActionCount As Integer = 0

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        oDateFormatTools = New DateFormatTools(strConnect)

        ' A failed check redirects before anything else runs, so the code below can rely on
        ' oUserDetails being taken from the security check.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
        End If

        blnCanEdit = False

        If Not Page.IsPostBack Then

            ' An explicit action count means a single, known action is shown, so the "next email"
            ' button is hidden.
            If IsNumeric(Request.QueryString("actioncount")) Then
                intActionCount = CInt(Request.QueryString("actioncount"))
                navButton.Visible = False
            End If

            If IsNumeric(Request.QueryString("taskid")) Then
                Dim oTaskDetails As New TaskDetails
                oTaskDetails.ConnectionString = strConnect
                oTaskDetails.TaskID = CInt(Request.QueryString("taskid"))
                If oTaskDetails.GetTaskDetails Then

                    '"next email" button
                    Dim intUnreadEmails As Integer = GetLastUnreadEmail(oTaskDetails.TaskID, intActionCount)
                    ' A count of exactly 1 means the shown action is the only unread one, so there
                    ' is nothing to move on to.
                    If intUnreadEmails = 1 Then 'last unread
                        navButton.Visible = False
                    End If
                    hdnTaskID.Value = oTaskDetails.TaskID.ToString

                    ' Still 0 means no actioncount was given and no unread row was found, so -1 is
                    ' used as the "nothing to show" value, which skips the load below and leads to
                    ' the denied page.
                    If intActionCount = 0 Then
                        intActionCount = -1
                        hdnTaskID.Value = ""
                    Else
                        hdnRefreshParent.Value = Request.QueryString("refresh")
                    End If
                End If
            End If

            If intActionCount > 0 Then

                oTaskActionDetails1.Region = intRegionID
                oTaskActionDetails1.ConnectionString = strConnect

                If oTaskActionDetails1.Get_ActionDetails(intActionCount) Then

                    blnCanEdit = True
                    intTaskID = oTaskActionDetails1.TaskID

                    ' Even a loaded action is refused when CheckTask returns 0 for the session
                    ' user's ID on the action's own task.
                    If oSecurityCheck.CheckTask(intTaskID, DirectCast(Session.Item("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                        blnCanEdit = False
                    End If

                End If
            End If

            If blnCanEdit Then

                ' The flag strip always gets three icons in this order (review or blank, colour
                ' flag or blank, then a trailing blank), so its width stays the same whatever the
                ' values are.
                If oTaskActionDetails1.IsForReview = 1 Then
                    divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/review.png"" align=""absmiddle"" alt=""Review"" title=""Review"" hspace=""4"" vspace=""0"" border=""0"" />"
                Else
                    divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End If

                ' Flag values 1 to 7 pick an image. Any other value, including 0, shows a blank.
                Select Case oTaskActionDetails1.Flag
                    Case 1
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/redflag.png"" align=""absmiddle"" alt=""Red"" title=""Red"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 2
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blueflag.png"" align=""absmiddle"" alt=""Blue"" title=""Blue"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 3
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/yellowflag.png"" align=""absmiddle"" alt=""Yellow"" title=""Yellow"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 4
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/greenflag.png"" align=""absmiddle"" alt=""Green"" title=""Green"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 5
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/orangeflag.png"" align=""absmiddle"" alt=""Orange"" title=""Orange"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 6
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/purpleflag.png"" align=""absmiddle"" alt=""Purple"" title=""Purple"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 7
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/completeflag.png"" align=""absmiddle"" alt=""Complete"" title=""Complete"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case Else
                        divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End Select

                ' Opening the action marks it read for this site, so the next GetLastUnreadEmail
                ' on the same task no longer counts it.
                If oTaskActionDetails1.IsUnread = 1 Then
                    oTaskActionDetails1.MarkAsRead(intActionCount, intSiteID)
                End If

                divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"

                ' With the HTML check on, a plain-text body is HTML-encoded and each carriage
                ' return is turned into <br> so line breaks survive. HTML bodies, and every body
                ' when the check is off, go through ClientUtils.CheckForScript instead.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not (oUtils1.HTMLCheck(oTaskActionDetails1.Description)) Then
                        divDescription.InnerHtml = Replace(System.Web.HttpUtility.HtmlEncode(oTaskActionDetails1.Description), Chr(13), "<br>")
                    Else
                        divDescription.InnerHtml = ClientUtils.CheckForScript(oTaskActionDetails1.Description)
                    End If
                Else
                    divDescription.InnerHtml = ClientUtils.CheckForScript(oTaskActionDetails1.Description)
                End If

                ' The message goes into a hidden field. A plain-text message gets the same
                ' encoding and line-break handling as the description, and any other message is
                ' stored unchanged.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not (oUtils1.HTMLCheck(oTaskActionDetails1.Message)) Then
                        hdnMessage.Value = Replace(System.Web.HttpUtility.HtmlEncode(oTaskActionDetails1.Message), Chr(13), "<br>")
                    Else
                        hdnMessage.Value = oTaskActionDetails1.Message
                    End If
                Else
                    hdnMessage.Value = oTaskActionDetails1.Message
                End If

                hdnTaskID.Value = oTaskActionDetails1.TaskID
                hdnActionCount.Value = oTaskActionDetails1.ActionCount
                hdnRecordID.Value = oTaskActionDetails1.RecordID
                hdnRecordTypeID.Value = oTaskActionDetails1.RecordTypeID

                txtFrom.Text = oTaskActionDetails1.MailFrom
                txtTo.Text = oTaskActionDetails1.MailTo
                txtCc.Text = oTaskActionDetails1.MailCc
                txtBcc.Text = oTaskActionDetails1.MailBcc

                ' The action count is passed explicitly, and at this point it is always greater
                ' than 0.
                divAttachments.InnerHtml = BuildAttachmentLinks(intActionCount)

                If oGlobalSettings.UserAccessAudit Then
                    ' The audit entry records the session user and this action count with the
                    ' fixed values 3, 0, 0 and an empty string.
                    oSecurityCheck.SetUserAccessAudit(DirectCast(Session.Item("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID, intActionCount, 3, 0, 0, "")
                End If

                ' Only record types 1, 4 and 8 produce a title naming the linked record. Any other
                ' non-zero type leaves LiteralTitle without a title from this code.
                If oTaskActionDetails1.RecordID <> 0 Then
                    Select Case oTaskActionDetails1.RecordTypeID
                        Case 1
                            LiteralTitle.Text = "Action Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel2")) & " " & oTaskActionDetails1.RecordID.ToString & " | " & CStr(oGlobalSettings.SysLabels("SysLabel40")) & " " & intTaskID.ToString & " ]"
                        Case 4
                            LiteralTitle.Text = "Action Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel34")) & " " & oTaskActionDetails1.RecordID.ToString & " | " & CStr(oGlobalSettings.SysLabels("SysLabel40")) & " " & intTaskID.ToString & " ]"
                        Case 8
                            LiteralTitle.Text = "Action Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel42")) & " " & oTaskActionDetails1.RecordID.ToString & " | " & CStr(oGlobalSettings.SysLabels("SysLabel40")) & " " & intTaskID.ToString & " ]"
                    End Select
                Else
                    LiteralTitle.Text = "Action Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel40")) & " " & intTaskID.ToString & " ]"
                End If

                Page.DataBind()

            Else
                Server.Transfer("denied.aspx")
            End If

        End If

    End Sub

#End Region

#Region "Build Attachment Links"

    ''' <summary>
    ''' Builds the attachment links for one action as a single string of links separated by
    ''' ";&amp;nbsp;", or "No Attachments" when nothing qualifies. The value -1 short-circuits
    ''' straight to "No Attachments" without querying.
    ''' </summary>
    Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String

        Dim ResultString As String = String.Empty
        Dim Counter As Integer = 0
        Dim intActionID As Integer = 0

        Dim intSequenceNo As Integer = 0
        Dim strFilesize As String = String.Empty
        Dim intFilesize As Integer = 0
        Dim strSiteID As String = String.Empty
        Dim intSiteID As Integer = 0

        Dim ds As New Data.DataSet
        Dim i As Integer

        If intActionCount <> -1 Then

            ds.Clear()
            ds = GetAttachmentList(intActionCount)

            For i = 0 To ds.Tables(0).Rows.Count - 1

                If Not (IsDBNull(ds.Tables(0).Rows(i)("TaskID"))) Then
                    intActionID = CInt(ds.Tables(0).Rows(i)("TaskID"))
                End If

                ' A null SeqNum becomes -1, which later excludes the row, because the download
                ' link needs a sequence number.
                If Not (IsDBNull(ds.Tables(0).Rows(i)("SeqNum"))) Then
                    intSequenceNo = CInt(ds.Tables(0).Rows(i)("SeqNum"))
                Else
                    intSequenceNo = -1
                End If

                If Not (IsDBNull(ds.Tables(0).Rows(i)("FileSize"))) Then
                    intFilesize = CInt(ds.Tables(0).Rows(i)("FileSize"))
                Else
                    ' A null size shows as "(0 bytes)".
                    intFilesize = 0
                End If

                strFilesize = ""

                ' Up to 1024 bytes is shown in bytes. Above that, CInt rounds the kilobyte value
                ' to the nearest whole number, with halves going to the even number. For example,
                ' 1025 gives "(1 KB)", 1536 gives "(2 KB)" and 2560 gives "(2 KB)".
                If intFilesize <= 1024 Then
                    strFilesize = "(" & intFilesize.ToString & " bytes)"
                Else
                    strFilesize = "(" & CInt(intFilesize / 1024).ToString & " KB)"
                End If

                If Not (IsDBNull(ds.Tables(0).Rows(i)("SiteID"))) Then
                    intSiteID = CInt(ds.Tables(0).Rows(i)("SiteID"))
                    strSiteID = intSiteID.ToString
                Else
                    ' A null SiteID leaves the siteid parameter empty in the link rather than
                    ' dropping it.
                    strSiteID = ""
                End If

                If intSequenceNo <> -1 Then

                    ' Rows without a filename are skipped entirely, so they add neither a
                    ' separator nor a link.
                    If Not (IsDBNull(ds.Tables(0).Rows(i)("Filename"))) Then
                        If ResultString <> "" Then
                            ResultString = ResultString & ";&nbsp;"
                        End If
                        ' Each link points at getattachment.aspx with record type 2, this action
                        ' count and the row's sequence number. The filename is HTML-encoded before
                        ' it is inserted.
                        ResultString = ResultString & "<a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=2&actioncount=" & intActionCount.ToString & "&seqnum=" & intSequenceNo.ToString & "' target='_blank'>" & "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'>" & System.Web.HttpUtility.HtmlEncode(CStr(ds.Tables(0).Rows(i)("Filename"))) & "&nbsp;" & strFilesize & "</a>"
                        Counter += 1
                    End If

                End If

            Next

        End If

        ds.Dispose()
        ds = Nothing

        If ResultString = "" Then
            ResultString = "No Attachments"
        Else
            ' The links are built with single-quoted attributes and switched to double quotes in
            ' one pass at the end.
            ResultString = Replace(ResultString, "'", Chr(34))
        End If

        Return ResultString

    End Function

    ''' <summary>
    ''' Returns every attachment row for the action in SeqNum order, which is the order the links
    ''' appear in. Callers read only the first table.
    ''' </summary>
    Function GetAttachmentList(ByVal intActionCount As Integer) As Data.DataSet

        Dim strSQL As String
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New Data.DataSet

        strSQL = "SELECT TaskID, SeqNum, FileName, FileSize, SiteID "
        strSQL = strSQL & "FROM tbl_ActionAuditAttach WHERE ActionCount = " & intActionCount.ToString
        strSQL = strSQL & " ORDER BY SeqNum"

        ds = db.ExecuteDataSet(Data.CommandType.Text, strSQL)

        Return ds

    End Function

#End Region

#Region "Get Last Unread Email"

    ''' <summary>
    ''' Counts every unread row with ActionID 76 on the task. The query has no ORDER BY, so which
    ''' row supplies the action count is left to the database.
    ''' </summary>
    Function GetLastUnreadEmail(ByVal intTaskID As Integer, ByRef intActionCount As Integer) As Integer

        Dim intUnreadEmails As Integer = 0
        Dim oDB As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim oDBCommand As Data.Common.DbCommand
        Dim oDataReader As SqlClient.SqlDataReader

        strSQL = "SELECT ActionCount FROM tbl_ActionAudit WHERE ActionID IN (76) AND IsUnread = 1 AND TaskID = " & intTaskID.ToString

        oDB = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        oDBCommand = oDB.GetSqlStringCommand(strSQL)
        ' The timeout comes from the global settings rather than the provider default.
        oDBCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        oDataReader = DirectCast(oDB.ExecuteReader(oDBCommand), SqlClient.SqlDataReader)

        Do While oDataReader.Read
            intUnreadEmails += 1
            ' Only the first usable row can set the action count, and a caller-supplied count is
            ' never overwritten. A row with a null ActionCount is still counted but leaves the
            ' value at 0, so a later row can fill it.
            If intActionCount = 0 Then
                If Not (IsDBNull(oDataReader("ActionCount"))) Then intActionCount = CInt(oDataReader("ActionCount"))
            End If
        Loop

        ' The reader is closed after the loop so its connection is released before the page
        ' continues.
        oDataReader.Close()
        oDataReader = Nothing
        oDBCommand.Dispose()

        Return intUnreadEmails

    End Function

#End Region

End Class
