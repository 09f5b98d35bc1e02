' Shows a single audit action of a problem, with its flag images, sender and recipient fields,
' message body and attachment links, once the user passes the security check. Page_Load picks the
' action from the actioncount query value or, when only problemid is given, from
' GetLastUnreadEmail, which returns the newest unread email action through its ByRef argument. The
' action is loaded into oProblemActionDetails1 and its problem is checked against the session
' user. If it passes, an unread action is marked read and the page is filled. BuildAttachmentLinks
' turns the rows that GetAttachmentList returns into links for the attachments.
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.Security.AntiXss
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data
Imports AlreRen.belroLor.Library

Partial Class Problem_Action_Details
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the loaded action for the whole request. Page_Load sets its Region and
    ''' ConnectionString before Get_ActionDetails, then reads its properties while it renders the
    ''' page.
    ''' </summary>
    Public oProblemActionDetails1 As New ProblemActionDetails
    Public oUtils1 As New utils1

    ''' <summary>
    ''' Shared SQL text. GetLastUnreadEmail overwrites it on each call.
    ''' </summary>
    Dim strSQL As String = String.Empty

    ''' <summary>
    ''' Comes from AppConfiguration when the page object is built. The security and utility objects
    ''' instead get their connection string from oGlobalSettings in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Dim intRegionID As Integer = 0
    Dim blnEmailResolveAndClose As Boolean = False
    Dim intEmailRequestors As Integer = 0
    Dim intSiteID As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings
    Public oDateFormatTools As DateFormatTools

    Public oUserDetails As New UserDetails

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnOkay As Boolean = True
        Dim blnCheck As Boolean = False
        Dim intProblemID As Integer = 0
        Dim intActionCount As Integer = 0

        ' These settings are copied into fields so that the recipient logic and MarkAsRead can
        ' read them later in the same request.
        intRegionID = oGlobalSettings.Region

        blnEmailResolveAndClose = oGlobalSettings.EmailResolveAndClose
        intEmailRequestors = oGlobalSettings.EmailRequestors
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oDateFormatTools = New DateFormatTools(strConnect)

        ' Response.Redirect with only a URL ends the response, so nothing after it runs for a user
        ' who fails the check.
        If oSecurityCheck.RunCheck = False Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
        End If

        blnCheck = False

        If Not Page.IsPostBack Then

            ' An explicit actioncount hides the navigation button. It also keeps
            ' GetLastUnreadEmail from replacing the value, because that method only fills a zero.
            If IsNumeric(Request.QueryString("actioncount")) Then
                intActionCount = CInt(Request.QueryString("actioncount"))
                navButton.Visible = False
            End If

            If IsNumeric(Request.QueryString("problemid")) Then
                Dim oProblemDetails As New ProblemDetails
                oProblemDetails.ConnectionString = strConnect
                oProblemDetails.ProblemID = CInt(Request.QueryString("problemid"))
                If oProblemDetails.GetProblemDetails Then

                    ' GetLastUnreadEmail counts all unread email actions of the problem. A count
                    ' of exactly 1 means the shown email is the last one, so there is nothing to
                    ' step to.
                    If GetLastUnreadEmail(oProblemDetails.ProblemID, intActionCount) = 1 Then
                        navButton.Visible = False
                    End If

                    hdnProblemID.Value = oProblemDetails.ProblemID.ToString
                    ' Zero here means no actioncount was given and no unread email was found.
                    ' Setting -1 makes the later branch show "No more unread emails" instead of
                    ' denying access.
                    If intActionCount = 0 Then
                        intActionCount = -1
                        hdnProblemID.Value = ""
                    Else
                        hdnRefreshParent.Value = Request.QueryString("refresh")
                    End If
                End If
                ' If problemid is missing or GetProblemDetails fails, intActionCount keeps its
                ' query value, or 0, and the page falls through to the denied transfer.
                oProblemDetails = Nothing
            End If

            If intActionCount > 0 Then
                'Get complete details for the requested action
                oProblemActionDetails1.Region = intRegionID
                oProblemActionDetails1.ConnectionString = strConnect
                ' blnCheck becomes True only when the action loads and CheckProblem returns a
                ' nonzero value for the session user. Any other outcome leads to the else branch
                ' further down.
                If oProblemActionDetails1.Get_ActionDetails(intActionCount) Then
                    blnCheck = True
                    intProblemID = oProblemActionDetails1.ProblemID
                    hdnActionCount.Value = intActionCount.ToString
                    ' Casts Session("HD_USER") to UserDetails directly rather than using
                    ' oUserDetails from the security check.
                    If oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                        blnCheck = False
                    End If
                End If
            End If

            If blnCheck Then
                'Add audit flags
                If oProblemActionDetails1.IsForReview = 1 Then
                    divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/review.png"" align=""absmiddle"" alt=""Review"" title=""Review"" hspace=""4"" vspace=""0"" border=""0"" />"
                Else
                    divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End If

                ' Flags 1 to 7 map to colour images. Any other value, including 0, gets a blank
                ' image of the same layout.
                Select Case oProblemActionDetails1.Flag
                    Case 1 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/redflag.png"" align=""absmiddle"" alt=""Red"" title=""Red"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 2 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blueflag.png"" align=""absmiddle"" alt=""Blue"" title=""Blue"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 3 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/yellowflag.png"" align=""absmiddle"" alt=""Yellow"" title=""Yellow"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 4 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/greenflag.png"" align=""absmiddle"" alt=""Green"" title=""Green"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 5 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/orangeflag.png"" align=""absmiddle"" alt=""Orange"" title=""Orange"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 6 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/purpleflag.png"" align=""absmiddle"" alt=""Purple"" title=""Purple"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case 7 : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/completeflag.png"" align=""absmiddle"" alt=""Complete"" title=""Complete"" hspace=""4"" vspace=""0"" border=""0"" />"
                    Case Else : divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"
                End Select

                ' Only unread actions are updated. GetLastUnreadEmail only selects rows with
                ' IsUnread = 1.
                If oProblemActionDetails1.IsUnread = 1 Then
                    oProblemActionDetails1.MarkAsRead(intActionCount, intSiteID)
                End If

                divAuditFlags.InnerHtml = divAuditFlags.InnerHtml & "<img src=""images/blank.png"" align=""absmiddle"" alt="""" title="""" hspace=""4"" vspace=""0"" border=""0"" />"

                ' When the HTML check is on and the text is judged not to be HTML, it is encoded
                ' and each carriage return becomes a <br>. Otherwise the text goes through
                ' ClientUtils.CheckForScript and is shown as HTML.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(oProblemActionDetails1.Description) Then
                        divDescription.InnerHtml = Replace(HttpUtility.HtmlEncode(oProblemActionDetails1.Description), Chr(13), "<br>")
                    Else
                        divDescription.InnerHtml = ClientUtils.CheckForScript(oProblemActionDetails1.Description)
                    End If
                Else
                    divDescription.InnerHtml = ClientUtils.CheckForScript(oProblemActionDetails1.Description)
                End If

                ' Follows the same rule as the description, but the HTML case stores the raw
                ' message in the hidden field without CheckForScript.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(oProblemActionDetails1.Message) Then
                        hdnMessage.Value = Replace(HttpUtility.HtmlEncode(oProblemActionDetails1.Message), Chr(13), "<br>")
                    Else
                        hdnMessage.Value = oProblemActionDetails1.Message
                    End If
                Else
                    hdnMessage.Value = oProblemActionDetails1.Message
                End If

                txtFrom.Text = oProblemActionDetails1.MailFrom

                ' For these action IDs the To line is prefixed with requestor placeholders chosen
                ' by intEmailRequestors: 1 for primary, 2 for secondary, 3 for both. Any other
                ' value shows MailTo alone.
                Select Case oProblemActionDetails1.ActionID

                    Case 128, 134, 135, 142

                        Select Case intEmailRequestors
                            Case 1 : txtTo.Text = "<Primary Requestor>; " & oProblemActionDetails1.MailTo
                            Case 2 : txtTo.Text = "<Secondary Requestor>; " & oProblemActionDetails1.MailTo
                            Case 3 : txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oProblemActionDetails1.MailTo
                            Case Else : txtTo.Text = oProblemActionDetails1.MailTo
                        End Select
                    ' Action 129 uses the same placeholder rule, but only when
                    ' EmailResolveAndClose is set. When it is not set, txtTo is left as it was.
                    Case 129
                        Select Case blnEmailResolveAndClose
                            Case True

                                Select Case intEmailRequestors
                                    Case 1 : txtTo.Text = "<Primary Requestor>; " & oProblemActionDetails1.MailTo
                                    Case 2 : txtTo.Text = "<Secondary Requestor>; " & oProblemActionDetails1.MailTo
                                    Case 3 : txtTo.Text = "<Primary Requestor>; <Secondary Requestor>; " & oProblemActionDetails1.MailTo
                                    Case Else : txtTo.Text = oProblemActionDetails1.MailTo
                                End Select

                        End Select
                    Case 139
                        txtTo.Text = oProblemActionDetails1.MailTo
                    Case Else
                        txtTo.Text = oProblemActionDetails1.MailTo
                End Select
                txtCc.Text = oProblemActionDetails1.MailCc
                txtBcc.Text = oProblemActionDetails1.MailBcc

                divAttachments.InnerHtml = BuildAttachmentLinks(intActionCount)

                ' Records the view with code 3 against this action for the session user.
                If oGlobalSettings.UserAccessAudit Then
                    oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intActionCount, 3, 0, 0, "")
                End If

                If oProblemActionDetails1.LinkID = 0 Then
                    ' Without a LinkID the title shows only the label and the problem number.
                    ' Otherwise it also appends the task number.
                    LiteralTitle.Text = "Action Details [ " & CType(oGlobalSettings.SysLabels("SysLabel34"), String) & " " & intProblemID.ToString & " ]"
                Else
                    LiteralTitle.Text = "Action Details [ " & CType(oGlobalSettings.SysLabels("SysLabel34"), String) & " " & intProblemID.ToString & " | Task Number " & oProblemActionDetails1.LinkID.ToString & " ]"
                End If

                Page.DataBind()

            Else

                ' -1 comes only from the problemid path finding no unread email. Every other
                ' failure is sent to denied.aspx.
                If intActionCount = -1 Then
                    navButton.Visible = False
                    lblSysMsg.Text = "No more unread emails"
                    divContent.Visible = False
                Else
                    Server.Transfer("denied.aspx")
                End If
                Return

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds HTML links for the attachments of one action, separated by ";&amp;nbsp;". Returns "No
    ''' Attachments" when -1 is passed or when no row gives a link.
    ''' </summary>
    Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String
        Dim strOut As String = String.Empty
        Dim intFileCount As Integer = 0
        Dim intNum As Integer = 0
        Dim strFileSize As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty

        Dim rsRecords As New DataSet
        Dim Rows As Integer = 0

        If intActionCount <> -1 Then
            rsRecords.Clear()
            rsRecords = GetAttachmentList(intActionCount)

            For Rows = 0 To rsRecords.Tables(0).Rows.Count - 1

                ' A null SeqNum becomes -1, which drops that row below, because the download link
                ' needs a sequence number.
                If Not IsDBNull(rsRecords.Tables(0).Rows(Rows).Item("SeqNum")) Then
                    intNum = CInt(rsRecords.Tables(0).Rows(Rows).Item("SeqNum"))
                Else
                    intNum = -1
                End If

                If Not IsDBNull(rsRecords.Tables(0).Rows(Rows).Item("FileSize")) Then
                    intFileSize = CInt(rsRecords.Tables(0).Rows(Rows).Item("FileSize"))
                Else
                    intFileSize = 0
                End If

                strFileSize = ""
                ' Sizes up to 1024 are shown in bytes. Larger sizes are divided by 1024 and
                ' rounded by CInt, which rounds halves to even: 1536 bytes gives 1.5, shown as 2
                ' KB, and 2560 bytes gives 2.5, also shown as 2 KB.
                If intFileSize <= 1024 Then
                    strFileSize = "(" & intFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & CInt(intFileSize / 1024).ToString & " KB)"
                End If

                ' A null SiteID leaves the siteid query value empty in the link.
                If Not IsDBNull(rsRecords.Tables(0).Rows(Rows).Item("SiteID")) Then
                    intSiteID = CInt(rsRecords.Tables(0).Rows(Rows).Item("SiteID"))
                    strSiteID = intSiteID.ToString
                Else
                    strSiteID = ""
                End If

                If intNum <> -1 Then
                    If Not IsDBNull(rsRecords.Tables(0).Rows(Rows).Item("Filename")) Then
                        If strOut <> "" Then
                            strOut = strOut & ";&nbsp;"
                        End If
                        ' The link carries siteid, recordtypeid=4, actioncount and seqnum to
                        ' getattachment.aspx. The file name is HTML-encoded before it goes into
                        ' the markup.
                        strOut = strOut & "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/><a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=4&actioncount=" & intActionCount.ToString & "&seqnum=" & intNum.ToString & "' target='_blank'>" & HttpUtility.HtmlEncode(CType(rsRecords.Tables(0).Rows(Rows).Item("Filename"), String)) & "&nbsp;" & strFileSize & "</a>"
                        intFileCount += 1
                    End If
                End If

            Next
        End If

        rsRecords.Dispose()
        rsRecords = Nothing

        If strOut = "" Then
            strOut = "No Attachments"
        Else
            ' The markup is written with single-quoted attributes, and every single quote in the
            ' result is then turned into a double quote.
            strOut = Replace(strOut, "'", Chr(34))
        End If

        Return strOut
    End Function

    ''' <summary>
    ''' Returns every attachment row of the action ordered by SeqNum, in the first table that
    ''' BuildAttachmentLinks reads.
    ''' </summary>
    Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet
        Dim rs1 As New DataSet
        Dim db As Database = New SqlDatabase(strConnect)
        Dim strSQL1 As String = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ProblemAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
        rs1 = db.ExecuteDataSet(CommandType.Text, strSQL1)
        Return rs1
    End Function

    ''' <summary>
    ''' Returns how many unread actions with ActionID 132 or 264 the problem has. If intActionCount
    ''' comes in as 0, it is set to the first non-null ActionCount in descending order, which is the
    ''' newest one. For example, unread rows 57 and 42 give a result of 2 and set intActionCount to
    ''' 57.
    ''' </summary>
    Public Function GetLastUnreadEmail(ByVal intProblemID As Integer, ByRef intActionCount As Integer) As Integer
        Dim intOut As Integer = 0
        strSQL = "SELECT ActionCount FROM tbl_ProblemAudit " &
            "WHERE ActionID IN (132, 264) AND IsUnread = 1 AND ProblemID = " & intProblemID.ToString & " ORDER BY ActionCount DESC"
        Dim oReader As SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        oReader = db.ExecuteReader(CommandType.Text, strSQL)

        ' The loop reads every row so that the count is complete, even after intActionCount has
        ' been filled.
        While oReader.Read = True
            intOut += 1
            If intActionCount = 0 Then
                If Not IsDBNull(oReader.Item("ActionCount")) Then
                    intActionCount = CInt(oReader.Item("ActionCount"))
                End If
            End If
        End While

        ' The reader is closed here after the loop, so an exception inside the loop would skip
        ' this close.
        oReader.Close()
        oReader = Nothing

        Return intOut
    End Function

End Class
