' Shows one audit action of a change request: its review and flag icons, description, message,
' sender and recipients, and attachment links. Page_Load copies global settings into fields and
' runs the security check. On first load it picks the action either from the "actioncount"
' querystring or, for a "changerequestid", from the newest unread email found by
' GetLastUnreadEmail. It then loads the action, confirms the user may see the owning change
' request, marks the action read and renders it, with BuildAttachmentLinks calling
' GetAttachmentList for the files. When no unread email remains a message replaces the content,
' and any other failure transfers to denied.aspx.
Imports AlreRen.belroLor.Library
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Class changerequest_action_details
    Inherits Page

    ''' <summary>
    ''' Holds the action loaded in Page_Load; every rendered field, the read marking and the title
    ''' come from its properties after Get_ActionDetails succeeds.
    ''' </summary>
    Public oChangeRequestActionDetails1 As New ChangeRequestActionDetails
    Public oUtils1 As New utils1
    ''' <summary>
    ''' Shared query text, assigned inside GetLastUnreadEmail before use.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Connection string for the data objects and queries on this page, while the security check
    ''' and oUtils1 get theirs from oGlobalSettings instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' These four values are refreshed from oGlobalSettings on every load, postbacks included.
    ''' </summary>
    Private intRegionID As Integer = 0
    Private blnEmailResolveAndClose As Boolean = False
    Private intEmailRequestors As Integer = 0
    Private intSiteID As Integer = 0

    Public oGlobalSettings As New GlobalSettings
    Public oDateFormatTools As DateFormatTools
    Public oUserDetails As New UserDetails

    Private oSecurityCheck As New SecurityCheck

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim blnSecuritySet As Boolean = True
        Dim blnIsActionExists As Boolean = False
        Dim intChangeRequestID As Integer = 0
        Dim intActionCount As Integer = 0

        ' Settings are copied first because the recipient and read-marking logic below reads these
        ' fields rather than oGlobalSettings.
        intRegionID = oGlobalSettings.Region
        blnEmailResolveAndClose = oGlobalSettings.EmailResolveAndClose
        intEmailRequestors = oGlobalSettings.EmailRequestors
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        oDateFormatTools = New DateFormatTools(strConnect)

        ' Response.Redirect with one argument ends the response, so a failed check never reaches
        ' the action loading below.
        If Not oSecurityCheck.RunCheck() Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
        End If

        ' Stays False unless the action loads and the access check on its change request passes;
        ' False later selects the "no more" or denied branch.
        blnIsActionExists = False

        ' Postbacks skip all loading, so the controls keep whatever view state holds.
        If Not Page.IsPostBack Then

            'If action count was passed in the querystring, hide the prev/next nav buttons
            If IsNumeric(Request.QueryString("actioncount")) Then
                ' An explicit action count means a single action is shown, so prev/next navigation
                ' has nothing to step through.
                intActionCount = CInt(Request.QueryString("actioncount"))
                navButton.Visible = False
            End If

            'Get the latest unread action for the change request, if it was passed in the querystring
            If IsNumeric(Request.QueryString("changerequestid")) Then
                'Get the change request first, to validate site access and retrieve the site id
                Dim oChangeRequestDetails As New ChangeRequestDetails()
                oChangeRequestDetails.ConnectionString = strConnect
                oChangeRequestDetails.ChangeRequestID = CInt(Request.QueryString("changerequestid"))

                ' Nothing further happens for this change request unless its details can be
                ' fetched.
                If oChangeRequestDetails.GetChangeRequestDetails Then
                    ' GetLastUnreadEmail fills intActionCount only while it is still 0, so an
                    ' explicit actioncount wins. A result of 1 means this is the only unread
                    ' email, so navigation is hidden; with three unread, it returns 3, picks the
                    ' highest ActionCount and navigation stays.
                    If Me.GetLastUnreadEmail(oChangeRequestDetails.ChangeRequestID, intActionCount) = 1 Then navButton.Visible = False
                    hdnChangeRequestID.Value = oChangeRequestDetails.ChangeRequestID.ToString()
                    ' Still 0 means no unread email exists; -1 marks that case for the "No more
                    ' unread emails" branch, and the hidden ID is cleared to match.
                    If intActionCount = 0 Then
                        intActionCount = -1
                        hdnChangeRequestID.Value = ""
                    Else
                        ' Passed through to the client only when an unread email was actually
                        ' found.
                        hdnRefreshParent.Value = Request.QueryString("refresh")
                    End If
                End If
                oChangeRequestDetails = Nothing
            End If

            ' Only a positive count is looked up; 0 and -1 fall straight to the else branch below.
            If intActionCount > 0 Then
                oChangeRequestActionDetails1.Region = intRegionID
                oChangeRequestActionDetails1.ConnectionString = strConnect
                If oChangeRequestActionDetails1.Get_ActionDetails(intActionCount) Then
                    blnIsActionExists = True
                    intChangeRequestID = oChangeRequestActionDetails1.ChangeRequestID
                    hdnActionCount.Value = intActionCount.ToString
                    ' A 0 from CheckChangeRequest for the session user counts as no access, which
                    ' sends the request to denied.aspx even though the action exists.
                    If oSecurityCheck.CheckChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                        blnIsActionExists = False
                    End If
                End If
            End If

            If blnIsActionExists Then

                ' A blank image stands in when there is no review mark or no known flag, so the
                ' icon row keeps the same width.
                If oChangeRequestActionDetails1.IsForReview = 1 Then
                    divAuditFlags.InnerHtml &= "<img src=""images/review.png"" align=""absmiddle"" alt=""Review"" title=""Review"" hspace=""4"" vspace=""0"" border=""0"" />"
                Else
                    divAuditFlags.InnerHtml &= "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End If

                Select Case oChangeRequestActionDetails1.Flag
                    Case NewEmailFlagID.Red
                        divAuditFlags.InnerHtml &= "<img src=""images/redflag.png"" align=""absmiddle"" alt=""Red"" title=""Red"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case NewEmailFlagID.Blue
                        divAuditFlags.InnerHtml &= "<img src=""images/blueflag.png"" align=""absmiddle"" alt=""Blue"" title=""Blue"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case NewEmailFlagID.Yellow
                        divAuditFlags.InnerHtml &= "<img src=""images/yellowflag.png"" align=""absmiddle"" alt=""Yellow"" title=""Yellow"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case NewEmailFlagID.Green
                        divAuditFlags.InnerHtml &= "<img src=""images/greenflag.png"" align=""absmiddle"" alt=""Green"" title=""Green"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case NewEmailFlagID.Orange
                        divAuditFlags.InnerHtml &= "<img src=""images/orangeflag.png"" align=""absmiddle"" alt=""Orange"" title=""Orange"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case NewEmailFlagID.Purple
                        divAuditFlags.InnerHtml &= "<img src=""images/purpleflag.png"" align=""absmiddle"" alt=""Purple"" title=""Purple"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case NewEmailFlagID.Complete
                        divAuditFlags.InnerHtml &= "<img src=""images/completeflag.png"" align=""absmiddle"" alt=""Complete"" title=""Complete"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case Else
                        divAuditFlags.InnerHtml &= "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End Select

                ' IsUnread was already read into the object, so marking it here does not change
                ' what this page shows, but the next GetLastUnreadEmail call will no longer return
                ' this action.
                If oChangeRequestActionDetails1.IsUnread = 1 Then
                    oChangeRequestActionDetails1.MarkAsRead(intActionCount, intSiteID)
                End If

                divAuditFlags.InnerHtml &= "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"

                ' With CheckBodyForHTML on, plain text is HTML-encoded and carriage returns become
                ' <br>, so "a<b" + CR + LF + "c" renders as "a&lt;b<br>" then LF then "c". HTML
                ' bodies, or any body when the setting is off, go through
                ' ClientUtils.CheckForScript instead.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(oChangeRequestActionDetails1.Description) Then
                        divDescription.InnerHtml = Replace(Server.HtmlEncode(oChangeRequestActionDetails1.Description), Chr(13), "<br>")
                    Else
                        divDescription.InnerHtml = ClientUtils.CheckForScript(oChangeRequestActionDetails1.Description)
                    End If
                Else
                    divDescription.InnerHtml = ClientUtils.CheckForScript(oChangeRequestActionDetails1.Description)
                End If

                ' Same plain-text test as the description, but HTML messages are stored in the
                ' hidden field unchanged.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(oChangeRequestActionDetails1.Message) Then
                        hdnMessage.Value = Replace(Server.HtmlEncode(oChangeRequestActionDetails1.Message), Chr(13), "<br>")
                    Else
                        hdnMessage.Value = oChangeRequestActionDetails1.Message
                    End If
                Else
                    hdnMessage.Value = oChangeRequestActionDetails1.Message
                End If

                txtFrom.Text = oChangeRequestActionDetails1.MailFrom

                ' For requestor email actions, placeholders are prefixed by intEmailRequestors: 1
                ' adds the primary requestor, 2 the secondary, 3 both, any other value none.
                Select Case oChangeRequestActionDetails1.ActionID
                    Case ActionID.EmailOpenRequestor

                        Select Case intEmailRequestors
                            Case 1
                                txtTo.Text = "<Primary Requestor>; " & oChangeRequestActionDetails1.MailTo
                            Case 2
                                txtTo.Text = "<Secondary Requestor>; " & oChangeRequestActionDetails1.MailTo
                            Case 3
                                txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oChangeRequestActionDetails1.MailTo
                            Case Else
                                txtTo.Text = oChangeRequestActionDetails1.MailTo
                        End Select

                    ' When blnEmailResolveAndClose is False, txtTo is not set at all for this
                    ' action type.
                    Case ActionID.EmailResolveAndClose
                        If blnEmailResolveAndClose = True Then
                            Select Case intEmailRequestors
                                Case 1
                                    txtTo.Text = "<Primary Requestor>; " & oChangeRequestActionDetails1.MailTo
                                Case 2
                                    txtTo.Text = "<Secondary Requestor>; " & oChangeRequestActionDetails1.MailTo
                                Case 3
                                    txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oChangeRequestActionDetails1.MailTo
                                Case Else
                                    txtTo.Text = oChangeRequestActionDetails1.MailTo
                            End Select
                        End If

                    Case ActionID.EmailClosed, ActionID.EmailFollowUp, ActionID.EmailInWorkflow
                        Select Case intEmailRequestors
                            Case 1
                                txtTo.Text = "<Primary Requestor>; " & oChangeRequestActionDetails1.MailTo
                            Case 2
                                txtTo.Text = "<Secondary Requestor>; " & oChangeRequestActionDetails1.MailTo
                            Case 3
                                txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oChangeRequestActionDetails1.MailTo
                            Case Else
                                txtTo.Text = oChangeRequestActionDetails1.MailTo
                        End Select
                    Case Else
                        txtTo.Text = oChangeRequestActionDetails1.MailTo
                End Select

                txtCc.Text = oChangeRequestActionDetails1.MailCc
                txtBcc.Text = oChangeRequestActionDetails1.MailBcc
                ' Uses the action count rather than the loaded object, so attachments come from
                ' their own query.
                divAttachments.InnerHtml = Me.BuildAttachmentLinks(intActionCount)

                ' The access audit row is written only when the global setting enables it.
                If oGlobalSettings.UserAccessAudit Then oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intActionCount, ActionAccessType.DetailsView, 0, 0, "")

                ' A nonzero LinkID adds a task number, e.g. change request 12 with LinkID 3 gives
                ' "... 12 | Task Number 3 ]".
                If oChangeRequestActionDetails1.LinkID = 0 Then
                    LiteralTitle.Text = "Action Details [ " & oGlobalSettings.SysLabels("SysLabel42") & " " & intChangeRequestID.ToString & " ]"
                Else
                    LiteralTitle.Text = "Action Details [ " & oGlobalSettings.SysLabels("SysLabel42") & " " & intChangeRequestID.ToString & " | Task Number " & oChangeRequestActionDetails1.LinkID.ToString & " ]"
                End If

                ' Runs after every control value above is set, so any binding expressions in the
                ' markup see the loaded action.
                Page.DataBind()
            Else
                ' -1 is only set when the change request had no unread email, so this shows an
                ' end-of-list message rather than denying access.
                If intActionCount = -1 Then
                    navButton.Visible = False
                    lblSysMsg.Text = "No more unread emails"
                    divContent.Visible = False
                Else
                    Server.Transfer("denied.aspx")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns HTML links joined by ";&amp;nbsp;", or "No Attachments" when no row yields a link.
    ''' </summary>
    Function BuildAttachmentLinks(intActionCount As Integer) As String
        BuildAttachmentLinks = String.Empty
        Dim intCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim strFileSize As String = String.Empty
        Dim lngFileSize As Integer = 0
        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty
        Dim intRow As Integer = 0
        Dim ds As New DataSet

        ' -1 means no action was chosen, so no query is run and the result is "No Attachments".
        If intActionCount <> -1 Then
            ds.Clear()
            ds = GetAttachmentList(intActionCount)
            ' Only the first table of the result is read.
            For intRow = 0 To ds.Tables(0).Rows.Count - 1
                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("SeqNum")) Then
                    intSeqNum = CInt(ds.Tables(0).Rows(intRow).Item("SeqNum"))
                Else
                    ' A null SeqNum becomes -1, which later skips the row because no link can
                    ' address it.
                    intSeqNum = -1
                End If
                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("FileSize")) Then
                    lngFileSize = CInt(ds.Tables(0).Rows(intRow).Item("FileSize"))
                Else
                    lngFileSize = 0
                End If
                strFileSize = ""
                ' Up to 1024 bytes the size is shown in bytes; above that it is divided by 1024
                ' and CInt rounds to even, so 1536 shows "2 KB" and 2560 shows "2 KB".
                If lngFileSize <= 1024 Then
                    strFileSize = "(" & lngFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & CInt(lngFileSize / 1024).ToString & " KB)"
                End If
                ' A null SiteID leaves the siteid parameter empty in the link.
                If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("SiteID")) Then
                    intSiteID = CInt(ds.Tables(0).Rows(intRow).Item("SiteID"))
                    strSiteID = intSiteID.ToString
                Else
                    strSiteID = ""
                End If
                If intSeqNum <> -1 Then
                    If Not IsDBNull(ds.Tables(0).Rows(intRow).Item("Filename")) Then
                        ' The separator is added only before the second and later links, so no
                        ' trailing separator appears.
                        If BuildAttachmentLinks <> "" Then BuildAttachmentLinks = BuildAttachmentLinks & ";&nbsp;"
                        BuildAttachmentLinks = BuildAttachmentLinks & "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/><a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=8&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "' target='_blank'>" & Server.HtmlEncode(CStr(ds.Tables(0).Rows(intRow).Item("Filename"))) & "&nbsp;" & strFileSize & "</a>"
                        intCount = intCount + 1
                    End If
                End If
            Next
        End If

        ds.Dispose()
        ds = Nothing

        If BuildAttachmentLinks = "" Then
            BuildAttachmentLinks = "No Attachments"
        Else
            ' The link markup is built with single-quoted attributes, and this swaps every single
            ' quote in the finished string for a double quote.
            BuildAttachmentLinks = Replace(BuildAttachmentLinks, "'", """")
        End If
    End Function

    ''' <summary>
    ''' Parameterized query on ActionCount, ordered by SeqNum, so links appear in sequence order.
    ''' </summary>
    Function GetAttachmentList(intActionCount As Integer) As DataSet
        Dim SQL = String.Empty
        GetAttachmentList = New DataSet
        Dim db As Database = New SqlDatabase(strConnect)

        SQL = "SELECT SeqNum, FileName, FileSize, SiteID" &
              " FROM tbl_ChangeRequestAuditAttach" &
              " WHERE ActionCount = @ActionCount" &
              " ORDER BY SeqNum"
        Dim cmd As DbCommand = db.GetSqlStringCommand(SQL)
        db.AddInParameter(cmd, "@ActionCount", DbType.Int32, intActionCount)
        GetAttachmentList = db.ExecuteDataSet(cmd)
    End Function

    ''' <summary>
    ''' Counts unread audit rows with ActionID 241 or 265 for the change request and returns that
    ''' count. The ByRef intActionCount receives the first non-null ActionCount, which is the
    ''' highest because of the descending order, but only if it was 0 on entry.
    ''' </summary>
    Function GetLastUnreadEmail(intChangeRequestID As Integer, ByRef intActionCount As Integer) As Integer

        Dim intCount As Integer = 0

        strSQL = "SELECT ActionCount FROM tbl_ChangeRequestAudit WHERE ActionID IN (241, 265) AND IsUnread = 1 AND ChangeRequestID = @ChangeRequestID ORDER BY ActionCount DESC"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ChangeRequestID", DbType.Int32, intChangeRequestID)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)

        ' Every row is read so the count covers all unread matches, not just the one chosen.
        While dr.Read()
            intCount = intCount + 1
            ' Once intActionCount is nonzero, later rows only add to the count; a null first value
            ' leaves it 0 so the next row can fill it.
            If intActionCount = 0 Then
                If Not IsDBNull(dr.Item("ActionCount")) Then
                    intActionCount = CInt(dr.Item("ActionCount"))
                End If
            End If
        End While

        ' The reader is closed once all rows are counted.
        dr.Close()
        dr = Nothing

        GetLastUnreadEmail = intCount

    End Function

End Class
