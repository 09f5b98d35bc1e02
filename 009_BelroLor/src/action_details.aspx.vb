' Shows a single action record of a call and, on first load only, decides which action to show,
' checks the user may see it, then fills the page from it. The action comes from the actioncount
' query value, or from the callid value through GetLastUnreadEmail, which counts the call's unread
' email actions and can supply an action number by reference. Page_Load copies global settings
' into the class fields first, and the later display steps read those fields. Attachment links
' come from BuildAttachmentLinks, which reads its rows through GetAttachmentList. An unread action
' is marked read once shown, and an access audit entry is written when the global option is on.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports versaCaptcha
Imports AlreRen.belroLor.Library

Public Class action_details
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled by Get_ActionDetails in Page_Load, and every display field is then read from it.
    ''' </summary>
    Public oActionDetails1 As New ActionDetails
    Public oUtils1 As New utils1
    ''' <summary>
    ''' Holds the SQL text built in GetLastUnreadEmail.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read from AppConfiguration when the page object is built and used by the data calls here,
    ''' while oSecurityCheck and oUtils1 are given oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' These four fields are set from oGlobalSettings at the start of Page_Load, so they hold
    ''' defaults until then.
    ''' </summary>
    Dim intRegionID As Integer = 0
    Dim blnEmailResolveAndClose As Boolean = False
    Dim intEmailRequestors As Integer = 0
    Dim intSiteID As Integer = 0

    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings
    Public oDateFormatTools As DateFormatTools
    Public oUserDetails As New UserDetails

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

    ''' <summary>
    ''' Runs the security check on every request, but loads and renders only when the request is not
    ''' a postback, so a postback keeps whatever the controls already hold.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim blnValid As Boolean = True
        Dim blnShowErrorMsg As Boolean = False
        Dim intCallID As Integer = 0
        Dim intActionCount As Integer = 0


        intRegionID = oGlobalSettings.Region
        ' Any nonzero setting counts as true.
        blnEmailResolveAndClose = oGlobalSettings.EmailResolveAndClose <> 0
        intEmailRequestors = oGlobalSettings.EmailRequestors
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString


        'Check module security - has to be done on every page!!!!!
        oDateFormatTools = New DateFormatTools(strConnect)

        ' Response.Redirect with only a URL ends the response, so a failed check never reaches the
        ' loading code below.
        If oSecurityCheck.RunCheck() = False Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails()
        End If

        ' Stays false unless an action is loaded and the call check passes, and that single flag
        ' picks between rendering and the denied or empty branch.
        blnValid = False


        If Page.IsPostBack = False Then

            ' ACTIONCOUNT or ACTIONID is being sent
            If IsNumeric(Request.QueryString("actioncount")) = True Then
                ' A direct action number hides the navigation button, and the callid branch below
                ' will then leave this number unchanged.
                intActionCount = CInt(Request.QueryString("actioncount"))
                navButton.Visible = False
            End If


            ' CALLID is being sent
            If IsNumeric(Request.QueryString("callid")) = True Then
                Dim oCallDetails As New CallDetails
                oCallDetails.ConnectionString = strConnect
                ' Request.QueryString lookups ignore case, so "CallID" reads the same value tested
                ' as "callid" above.
                oCallDetails.CallID = CInt(Request.QueryString("CallID"))


                If oCallDetails.GetCallDetails() = True Then


                    ' Sets intActionCount only if it is still 0, and hides navigation when exactly
                    ' one unread email exists for the call.
                    If GetLastUnreadEmail(oCallDetails.CallID, intActionCount) = 1 Then
                        navButton.Visible = False
                    End If

                    hdnCallID.Value = oCallDetails.CallID.ToString

                    ' No action number came in and the call has no unread email, so -1 marks that
                    ' case; it later shows "No more unread emails" instead of denying, and
                    ' BuildAttachmentLinks skips it.
                    If intActionCount = 0 Then
                        intActionCount = -1
                        hdnCallID.Value = ""
                    Else
                        hdnRefreshParent.Value = Request.QueryString("refresh")
                    End If
                End If

                oCallDetails = Nothing
            End If

            ' Zero and -1 both skip loading, which leaves blnValid false.
            If intActionCount > 0 Then

                oActionDetails1.Region = intRegionID
                oActionDetails1.ConnectionString = strConnect

                If oActionDetails1.Get_ActionDetails(intActionCount) = True Then

                    blnValid = True
                    intCallID = oActionDetails1.CallID
                    hdnActionCount.Value = intActionCount.ToString

                    ' A result of 0 means the user may not see the call this action belongs to,
                    ' which sends the request to the denied page.
                    If oSecurityCheck.CheckCall(intCallID, oUserDetails.UserID) = 0 Then
                        blnValid = False
                    End If

                End If
            End If

            If blnValid = True Then

                ' Each branch adds exactly one image, as does the flag Select and the line after
                ' MarkAsRead, so the div always gains three images in a fixed order.
                If oActionDetails1.IsForReview = 1 Then
                    divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/review.png"" align=""absmiddle"" alt=""Review"" title=""Review"" hspace=""4"" vspace=""0"" border=""0"" />"
                Else
                    divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End If

                ' Flag values 1 to 7 pick a coloured or complete image, and any other value, 0
                ' included, gets the blank image.
                Select Case oActionDetails1.Flag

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

                ' Mark As Read
                If oActionDetails1.IsUnread = 1 Then
                    ' Uses the site setting read at the start of Page_Load, and runs after the
                    ' values above were already loaded, so the page still shows the record as it
                    ' was read.
                    oActionDetails1.MarkAsRead(intActionCount, intSiteID)
                End If

                divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"

                ' When the check is on and the body is not judged to be HTML, it is encoded and
                ' carriage returns become breaks, so "a<b" + vbCr + vbLf + "c" shows as "a&lt;b<br
                ' />" + vbLf + "c"; otherwise the body goes through ClientUtils.CheckForScript.
                If AppConfiguration.CheckBodyForHTML = True Then
                    If oUtils1.HTMLCheck(oActionDetails1.Description) = False Then
                        divDescription.InnerHtml = Replace(Server.HtmlEncode(oActionDetails1.Description), vbCr, "<br />")
                    Else
                        divDescription.InnerHtml = ClientUtils.CheckForScript(oActionDetails1.Description)
                    End If
                Else
                    divDescription.InnerHtml = ClientUtils.CheckForScript(oActionDetails1.Description)
                End If

                ' Same plain-text conversion as the description, but a body judged to be HTML, or
                ' any body when the check is off, is stored unchanged in the hidden field.
                If AppConfiguration.CheckBodyForHTML = True Then
                    If oUtils1.HTMLCheck(oActionDetails1.Message) = False Then
                        hdnMessage.Value = Replace(Server.HtmlEncode(oActionDetails1.Message), vbCr, "<br />")
                    Else
                        hdnMessage.Value = oActionDetails1.Message
                    End If
                Else
                    hdnMessage.Value = oActionDetails1.Message
                End If

                txtFrom.Text = oActionDetails1.MailFrom

                ' Only these action types get requestor placeholders, and an intEmailRequestors
                ' value outside 1 to 3 leaves the To box unset for them.
                Select Case oActionDetails1.ActionID
                    Case 15, 21, 22, 31

                        Select Case intEmailRequestors
                            Case 1
                                txtTo.Text = "<Primary Requestor>; " & oActionDetails1.MailTo
                            Case 2
                                txtTo.Text = "<Secondary Requestor>; " & oActionDetails1.MailTo
                            Case 3
                                txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oActionDetails1.MailTo
                        End Select

                    Case 16

                        ' Action 16 gets placeholders only when the resolve-and-close email
                        ' setting is on; otherwise the To box is left unset.
                        Select Case blnEmailResolveAndClose
                            Case True
                                Select Case intEmailRequestors
                                    Case 1
                                        txtTo.Text = "<Primary Requestor>; " & oActionDetails1.MailTo
                                    Case 2
                                        txtTo.Text = "<Secondary Requestor>; " & oActionDetails1.MailTo
                                    Case 3
                                        txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oActionDetails1.MailTo
                                End Select
                        End Select

                    Case 26
                        txtTo.Text = oActionDetails1.MailTo

                    Case Else
                        txtTo.Text = oActionDetails1.MailTo
                End Select

                txtCc.Text = oActionDetails1.MailCc
                txtBcc.Text = oActionDetails1.MailBcc
                ' intActionCount is always positive here, because this branch needs a loaded
                ' action.
                divAttachments.InnerHtml = BuildAttachmentLinks(intActionCount)

                ' Check Global Options
                If oGlobalSettings.UserAccessAudit = True Then
                    ' The user id comes from the HD_USER session object, not from oUserDetails set
                    ' earlier in this method.
                    oSecurityCheck.SetUserAccessAudit(DirectCast(Session("HD_USER"), UserDetails).UserID, intActionCount, 3, 0, 0, "")
                End If

                ' A LinkID of 0 leaves the task number out of the title.
                If oActionDetails1.LinkID = 0 Then
                    LiteralTitle.Text = "Action Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel2")) & " " & intCallID.ToString & " ]"
                Else
                    LiteralTitle.Text = "Action Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel2")) & " " & intCallID.ToString & " | Task Number " & oActionDetails1.LinkID.ToString & " ]"
                End If

                LiteralTitle.DataBind()
                Page.DataBind()

            Else

                ' Invalid Action or User does not have permission.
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

#Region " ActionDetails Only - Build Attachments "

    ''' <summary>
    ''' Builds one HTML link per attachment row that has both a SeqNum and a Filename, joined by
    ''' ";&amp;nbsp;", and returns "No Attachments" when none qualify or the action number is -1.
    ''' </summary>
    Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String

        Dim strAttachLinks As String = ""
        Dim intAttachCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim strFileSize As String = ""
        Dim intFileSize As Integer = 0
        Dim intAuditSiteID As Integer = 0
        Dim strAuditSiteID As String = ""
        Dim i As Integer = 0

        Dim dsAttachments As New DataSet
        Dim intRows As Integer = 0

        If intActionCount <> -1 Then

            dsAttachments.Clear()
            dsAttachments = GetAttachmentList(intActionCount)
            ' With no rows this is -1, so the loop body never runs.
            intRows = dsAttachments.Tables(0).Rows.Count - 1

            For i = 0 To intRows

                If IsDBNull(dsAttachments.Tables(0).Rows(i).Item("SeqNum")) = False Then
                    intSeqNum = CInt(dsAttachments.Tables(0).Rows(i).Item("SeqNum"))
                Else
                    intSeqNum = -1
                End If

                If IsDBNull(dsAttachments.Tables(0).Rows(i).Item("FileSize")) = False Then
                    intFileSize = CInt(dsAttachments.Tables(0).Rows(i).Item("FileSize"))
                Else
                    intFileSize = 0
                End If

                strFileSize = ""
                ' Sizes up to 1024 are shown in bytes; larger ones are divided by 1024 and rounded
                ' by CInt, so 1025 shows "(1 KB)" and 1536 shows "(2 KB)".
                If intFileSize <= 1024 Then
                    strFileSize = "(" & intFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & CInt(intFileSize / 1024).ToString & " KB)"
                End If


                ' A null SiteID leaves the siteid query value empty in the link.
                If IsDBNull(dsAttachments.Tables(0).Rows(i).Item("SiteID")) = False Then
                    intAuditSiteID = CInt(dsAttachments.Tables(0).Rows(i).Item("SiteID"))
                    strAuditSiteID = intAuditSiteID.ToString
                Else
                    strAuditSiteID = ""
                End If

                If intSeqNum <> -1 Then
                    If IsDBNull(dsAttachments.Tables(0).Rows(i).Item("Filename")) = False Then

                        ' The separator goes in only before the second and later links.
                        If strAttachLinks <> "" Then
                            strAttachLinks = strAttachLinks & ";&nbsp;"
                        End If

                        ' Each link points at getattachment.aspx with record type 1 and this
                        ' action and sequence number, and opens in a new window; the file name is
                        ' HTML-encoded before it goes into the link text.
                        strAttachLinks = strAttachLinks &
                                         "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/><a href='getattachment.aspx?siteid=" & strAuditSiteID & "&recordtypeid=1&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "' target='_blank'>" &
                                         Server.HtmlEncode(CStr(dsAttachments.Tables(0).Rows(i).Item("Filename"))) & "&nbsp;" & strFileSize & "</a>"
                        intAttachCount = intAttachCount + 1

                    End If
                End If
            Next

        End If
        dsAttachments.Dispose()
        dsAttachments = Nothing

        If strAttachLinks = "" Then
            strAttachLinks = "No Attachments"
        Else
            ' Attributes are written with single quotes while building, and every single quote in
            ' the finished string is then swapped for a double quote.
            strAttachLinks = Replace(strAttachLinks, Chr(39), """")
        End If

        Return strAttachLinks

    End Function


#End Region


    ''' <summary>
    ''' Returns every attachment row of one action ordered by SeqNum, using a bound parameter and
    ''' the configured command timeout, as a DataSet whose first table BuildAttachmentLinks reads.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet

        Dim dsResults As New DataSet

        Dim dbDB As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand
        Dim strAttachSQL As String = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_CallAuditAttach WHERE ActionCount = @ActionCount ORDER BY SeqNum"
        dbCommand = dbDB.GetSqlStringCommand(strAttachSQL)
        dbDB.AddInParameter(dbCommand, "@ActionCount", DbType.Int32, intActionCount)
        dbCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsResults = dbDB.ExecuteDataSet(dbCommand)
        dbCommand.Dispose()

        Return dsResults

    End Function


    ''' <summary>
    ''' Counts every unread action of the listed types for the call and returns that count. If
    ''' intActionCount is 0 on entry, it is set to the ActionCount of the first row read that has
    ''' one; for example, three unread emails give a return of 3 and the first row's number. A
    ''' nonzero value passed in is never changed.
    ''' </summary>
    Public Function GetLastUnreadEmail(ByVal intCallID As Integer, ByRef intActionCount As Integer) As Integer

        Dim intUnreadEmails As Integer = 0

        ' fetch all unread emails for the selected call
        ' unread - email in = 19
        ' unread - call logged via email = 76
        ' unread - email in raised exception = 263
        strSQL = "SELECT ActionCount FROM tbl_CallAudit " &
                 "WHERE ActionID IN (19, 32, 76, 263) AND IsUnread = 1 AND CallID = @CallID"

        Dim dbDB As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand
        dbCommand = dbDB.GetSqlStringCommand(strSQL)
        dbDB.AddInParameter(dbCommand, "@CallID", DbType.Int32, intCallID)
        dbCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        ' The cast needs the enterprise library to hand back a SqlDataReader for a SqlDatabase,
        ' and reading stops at the first Read that returns false.
        Dim dbResults As SqlClient.SqlDataReader = CType(dbDB.ExecuteReader(dbCommand), SqlClient.SqlDataReader)

        Do While dbResults.Read()
            intUnreadEmails = intUnreadEmails + 1
            ' Once a row has set intActionCount, later rows only add to the count.
            If intActionCount = 0 Then
                If IsDBNull(dbResults("ActionCount")) = False Then
                    intActionCount = CInt(dbResults("ActionCount"))
                End If
            End If
        Loop

        ' The reader is closed here after the loop, so its connection stays open until then.
        dbResults.Close()
        dbResults = Nothing
        dbCommand.Dispose()

        Return intUnreadEmails

    End Function

End Class
