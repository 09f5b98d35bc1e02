' Shows a read-only view of an archived call. Page_Load checks access, takes the call id from the
' query string on first load or from the hidden txtCallID field on postback, and loads the archive
' details. It then reads the call from the archive connection, makes the description and solution
' ready for display and formats the dates. It also builds the attachment links, fills the audit
' sections chosen by the checkboxes and shows the billing module. GetArchiveDetailsByCallID must
' succeed before Get_CallAuditEntries, GetAttachmentList and GetActionCount run, because all three
' read obelroLorArchiveViewerTools.ArchiveConnectionString. The date strings are kept in fields
' and read back through the properties when Page.DataBind runs.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Web.Mail

Imports MailBee
Imports MailBee.Mime
Imports MailBee.ImapMail
Imports MailBee.SmtpMail

Imports Microsoft.VisualBasic
Imports belroLor.belroLorArchive
Imports System.Security.Principal

Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.SqlGeneral

Partial Class viewArchivedCall
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The helper functions read ArchiveConnectionString from this instance, so they belong in the
    ''' request only after Page_Load has loaded the archive details for the call.
    ''' </summary>
    Dim obelroLorArchiveViewerTools As New belroLorArchiveViewerTools

    ''' <summary>
    ''' This configured connection string goes to the archive viewer tools and to DateFormatTools.
    ''' Call details, audit rows, attachments and billing use the archive connection string instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty
    ''' <summary>
    ''' Page_Load fills these display strings and the DateEntered, DueDate and EstSolDate properties
    ''' expose them. They stay Nothing when the call id is 0.
    ''' </summary>
    Dim strDateEntered, strDueDate, strEstSolDate As String

    Dim oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' These are public fields, so binding expressions on the page can reach the settings, call
    ''' details, date formatter and utilities.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Public oCallDetails As New AlreRen.belroLor.Library.CallDetails
    Public oDateFormat As DateFormatTools
    Public oUtils As New utils1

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
    ''' Order matters here: security, then the call id, then the archive lookup, then the call
    ''' details and audit HTML, then labels, and DataBind last so that every bound value is set
    ''' before binding.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intCallID As Integer = 0
        Dim intAuthCheck As Integer = 0
        Dim intAttachCount As Integer = 0
        Dim intUserID As Integer

        intRegion = oGlobalSettings.Region
        ' The logo path is relative to a page two folders below the site root. Because "../../" is
        ' always prefixed, the test at 110 is never false here.
        strCorporateLogo1 = "../../" & oGlobalSettings.CorporateLogo1

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        intAuthCheck = 0

        ' If RunCheck fails, Response.Redirect(url) ends the current request, so nothing below
        ' runs for a user who fails it.
        If oSecurityCheck.RunCheck() Then
            intUserID = oSecurityCheck.UserID
        Else
            Response.Redirect("../../denied.aspx")
        End If

        oDateFormat = New DateFormatTools(strConnect)

        ' On first load the id comes from the query string and the comment and correspondence
        ' boxes take their defaults from the global settings. A non-numeric or missing id leaves
        ' intCallID at 0.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("callid")) Then
                intCallID = CInt(Request.QueryString("callid"))
            End If

            If oGlobalSettings.ShowCallComments Then
                cboxComments.Checked = True
            End If

            If oGlobalSettings.ShowCorrespondenceHistory Then
                cboxCorresepondence.Checked = True
            End If
        Else
            ' On postback the id is read back from the hidden field written at the end of the
            ' intCallID <> 0 branch. This lets the checkbox postbacks redraw the same call.
            If IsNumeric(txtCallID.Value) Then
                intCallID = CInt(txtCallID.Value)
            End If
        End If

        'Security check
        If oSecurityCheck.CheckCall(intCallID, CType(Session.Item("HD_USER"), UserDetails).UserID) = 0 Then
            ' If CheckCall returns 0 for this call and the session user, the request is
            ' transferred away from this page.
            Server.Transfer("denied.aspx")
        End If

        obelroLorArchiveViewerTools.ConnectionString = strConnect
        ' If no archive details are found for the call, the request goes to the message page
        ' instead of rendering empty data.
        If Not obelroLorArchiveViewerTools.GetArchiveDetailsByCallID(intCallID) Then
            Server.Transfer("SystemMsg.aspx?msgmode=100")
        End If

        ' The title uses the configurable labels. For example, call 42 shows "<SysLabel1> Details
        ' [ <SysLabel2> 42 ]".
        LiteralTitle.Text = oGlobalSettings.SysLabels("SysLabel1") & " Details [ " & oGlobalSettings.SysLabels("SysLabel2") & " " & intCallID.ToString & " ]"
        LiteralTitle.DataBind()

        'See if corporate logo is set
        If strCorporateLogo1 <> "" Then
            ' The logo image is disabled when no path is set.
            imgCorporateLogo1.ImageUrl = strCorporateLogo1
        Else
            imgCorporateLogo1.Enabled = False
        End If

        ' With id 0 the call sections are skipped, but the labels and DataBind still run.
        If intCallID <> 0 Then
            'Populate oCallDetails object
            oCallDetails.ConnectionString = obelroLorArchiveViewerTools.ArchiveConnectionString
            ' The call details come from the archive database, not the live one.
            oCallDetails.CallID = intCallID
            oCallDetails.GetCallDetails()

            ' With body checking on, text that is not HTML is escaped and each carriage return
            ' becomes a break so line layout survives. Line feeds are left as they are.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oCallDetails.Description) Then
                    oCallDetails.Description = oUtils.ConvertToSpecialChars(oCallDetails.Description)
                    oCallDetails.Description = Replace(oCallDetails.Description, Chr(13), "<br>")
                End If
            End If
            ' Inline stream links are pointed at the archived stream page for every match, with
            ' case ignored. For example, "getstream.aspx?id=5" on call 42 becomes
            ' "getarchivedstream.aspx?recordid=42&id=5".
            oCallDetails.Description = Replace(oCallDetails.Description, "getstream.aspx?", "getarchivedstream.aspx?recordid=" & intCallID.ToString & "&", 1, -1, CompareMethod.Text)

            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oCallDetails.Solution) Then
                    oCallDetails.Solution = oUtils.ConvertToSpecialChars(oCallDetails.Solution)
                    oCallDetails.Solution = Replace(oCallDetails.Solution, Chr(13), "<br>")
                End If
            End If
            ' The description and solution both go through CheckForScript whether or not they were
            ' treated as plain text above.
            oCallDetails.Description = ClientUtils.CheckForScript(oCallDetails.Description)
            oCallDetails.Solution = ClientUtils.CheckForScript(oCallDetails.Solution)

            oDateFormat.Region = intRegion
            strDateEntered = oDateFormat.DisplayFormat(oCallDetails.DateEntered, True)
            strDueDate = oDateFormat.DisplayFormat(oCallDetails.DueDate, True)

            ' Date.MinValue marks an unset estimated solution date and is shown as blank rather
            ' than formatted.
            If oCallDetails.EstSolDate = Date.MinValue Then
                strEstSolDate = ""
            Else
                strEstSolDate = oDateFormat.DisplayFormat(oCallDetails.EstSolDate, True)
            End If

            ' GetActionCount gives the ActionCount of the call's ActionID 20 audit row, or 0 if
            ' there is none. A nonzero value leads to its attachments being listed.
            intAttachCount = GetActionCount(intCallID)

            If intAttachCount <> 0 Then
                ltCallAttachments.Text = BuildAttachmentLinks(intAttachCount)
            Else
                ltCallAttachments.Text = "No Attachments"
            End If

            ' Each checkbox controls one audit section, and its table is hidden when the box is
            ' clear. The log type numbers match the cases in Get_CallAuditEntries.
            If cboxComments.Checked = True Then
                lblLabel1.Text = Get_CallAuditEntries(intCallID, 1)
                tblTable1.Visible = True
            Else
                tblTable1.Visible = False
            End If

            If cboxConfComments.Checked = True Then
                lblLabel3.Text = Get_CallAuditEntries(intCallID, 3)
                tblTable3.Visible = True
            Else
                tblTable3.Visible = False
            End If

            If cboxCorresepondence.Checked = True Then
                lblLabel2.Text = Get_CallAuditEntries(intCallID, 2)
                tblTable2.Visible = True
            Else
                tblTable2.Visible = False
            End If

            ' One checkbox controls two sections, log types 4 and 5.
            If cboxTelMeetings.Checked = True Then
                lblLabel4.Text = Get_CallAuditEntries(intCallID, 4)
                lblLabel5.Text = Get_CallAuditEntries(intCallID, 5)
                tblTable4.Visible = True
                tblTable5.Visible = True
            Else
                tblTable4.Visible = False
                tblTable5.Visible = False
            End If

            'Show Billing
            txtCallID.Value = intCallID.ToString
            ' The billing module gets the same call id and the archive connection before it is
            ' asked to render.
            vBillingModule.CallID = oCallDetails.CallID
            vBillingModule.ConnectionString = obelroLorArchiveViewerTools.ArchiveConnectionString
            vBillingModule.DisplayBillingDetails()
        End If

        ' The custom field captions come from the configurable system labels.
        lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel1")
        lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel2")
        lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel3")
        lblCustLabel4.Text = oGlobalSettings.SysLabels("SysLabel4")
        lblCustLabel5.Text = oGlobalSettings.SysLabels("SysLabel5")
        lblCustLabel6.Text = oGlobalSettings.SysLabels("SysLabel6")
        lblCustLabel7.Text = oGlobalSettings.SysLabels("SysLabel7")
        lblCustLabel8.Text = oGlobalSettings.SysLabels("SysLabel8")
        lblCustLabel9.Text = oGlobalSettings.SysLabels("SysLabel9")
        lblCustLabel10.Text = oGlobalSettings.SysLabels("SysLabel10")
        lblCustLabel11.Text = oGlobalSettings.SysLabels("SysLabel11")
        lblCustLabel12.Text = oGlobalSettings.SysLabels("SysLabel12")
        lblCustLabel13.Text = oGlobalSettings.SysLabels("SysLabel13")
        lblCustLabel14.Text = oGlobalSettings.SysLabels("SysLabel14")
        lblCustLabel15.Text = oGlobalSettings.SysLabels("SysLabel15")
        lblCustLabel16.Text = oGlobalSettings.SysLabels("SysLabel16")
        lblCustLabel17.Text = oGlobalSettings.SysLabels("SysLabel17")
        lblCustLabel18.Text = oGlobalSettings.SysLabels("SysLabel18")
        lblCustLabel19.Text = oGlobalSettings.SysLabels("SysLabel19")
        lblCustLabel20.Text = oGlobalSettings.SysLabels("SysLabel15")
        lblCustLabel21.Text = oGlobalSettings.SysLabels("SysLabel16")
        lblCustLabel22.Text = oGlobalSettings.SysLabels("SysLabel17")
        lblCustLabel23.Text = oGlobalSettings.SysLabels("SysLabel18")
        lblCustLabel24.Text = oGlobalSettings.SysLabels("SysLabel19")

        ' Binding happens last, so expressions on the page see the date strings and labels set
        ' above.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Builds the HTML for one audit section. The log type sets a filter and a CSS class, the
    ''' matching tbl_CallAudit rows for the call are read newest first, and each row becomes a div
    ''' followed by a rule. If no rows match, a "No records found" message is returned.
    ''' </summary>
    Function Get_CallAuditEntries(ByVal intCallID As Integer, ByVal intLogType As Integer) As String
        Dim i As Integer = 0
        Dim strResult, strSQL, strTitle As String
        Dim intRows As Integer = 0
        Dim intActionCount As Integer
        Dim strActionDate As String
        Dim strAttachments As String = String.Empty
        Dim strFrom As String = String.Empty
        Dim strTo As String = String.Empty
        Dim strCc As String = String.Empty
        Dim strBcc As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim strDataType As String = String.Empty

        Dim SqlWhere As String = String.Empty

        Dim ods As New DataSet
        Dim oCurrentDiv As String = String.Empty

        strResult = ""

        ' Types 1, 3, 4 and 5 each filter on one ActionID and share the comments style. Type 2
        ' takes the set of correspondence actions and uses its own style.
        Select Case (intLogType)
            Case 1
                SqlWhere = "ActionID = 14"
                oCurrentDiv = "commentsBody"
            Case 2
                SqlWhere = "(ActionID IN (15, 16, 18, 19, 21, 22, 26, 80, 263))"
                oCurrentDiv = "correspondenceBody"
            Case 3
                SqlWhere = "ActionID = 78"
                oCurrentDiv = "commentsBody"
            Case 4
                SqlWhere = "ActionID = 79"
                oCurrentDiv = "commentsBody"
            Case 5
                SqlWhere = "ActionID = 89"
                oCurrentDiv = "commentsBody"
        End Select

        Dim db As SqlDatabase
        db = New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)

        ' The call id is an Integer, so only digits are added to the SQL text.
        strSQL = "SELECT ActionCount, ActionID, ActionDate, Notes, MailFrom, MailTo, MailCc, MailBcc, Subject FROM tbl_CallAudit WHERE " & SqlWhere & " AND CallID = " & intCallID.ToString & " ORDER BY ActionDate DESC"

        ods = db.ExecuteDataSet(CommandType.Text, strSQL)

        intRows = 0
        For i = 0 To ods.Tables(0).Rows.Count - 1
            intRows = intRows + 1

            'Get rest of details
            If Not IsDBNull(ods.Tables(0).Rows(i).Item("ActionDate")) Then
                ' A missing date shows as blank.
                strActionDate = oDateFormat.DisplayFormat(ods.Tables(0).Rows(i).Item("ActionDate"), True)
            Else
                strActionDate = ""
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("ActionCount")) Then
                intActionCount = ods.Tables(0).Rows(i).Item("ActionCount")
            Else
                ' -1 tells BuildAttachmentLinks to skip the lookup and return "No Attachments".
                intActionCount = -1
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("MailFrom")) Then
                strFrom = ods.Tables(0).Rows(i).Item("MailFrom")
            Else
                strFrom = ""
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("MailTo")) Then
                strTo = ods.Tables(0).Rows(i).Item("MailTo")
            Else
                strTo = ""
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("MailCc")) Then
                strCc = ods.Tables(0).Rows(i).Item("MailCc")
            Else
                strCc = ""
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("MailBcc")) Then
                strBcc = ods.Tables(0).Rows(i).Item("MailBcc")
            Else
                strBcc = ""
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("Subject")) Then
                strSubject = ods.Tables(0).Rows(i).Item("Subject")
            Else
                strSubject = ""
            End If

            If Not IsDBNull(ods.Tables(0).Rows(i).Item("Notes")) Then
                strNotes = ods.Tables(0).Rows(i).Item("Notes")
            Else
                strNotes = ""
            End If

            'Replace links with appropriate code
            strNotes = Replace(strNotes, "getstream.aspx?", "getarchivedstream.aspx?recordid=" & intCallID.ToString & "&", 1, -1, CompareMethod.Text)

            'Check for html body or plain text
            strDataType = "HTML"
            ' The format starts as HTML. Only when body checking is on and the text fails the HTML
            ' check is it escaped and marked "Plain Text". Only HTML text goes through
            ' CheckForScript, because escaped text has no live markup left.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(strNotes) Then
                    strDataType = "Plain Text"
                    strNotes = oUtils.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strDataType = "HTML"
                End If
            End If
            If strDataType = "HTML" Then strNotes = ClientUtils.CheckForScript(strNotes)

            strTitle = ""
            ' Only the listed correspondence actions get a title. ActionIDs 17, 20 and 23 to 25,
            ' the single-action log types and any other value give an empty title.
            Select Case CInt(ods.Tables(0).Rows(i).Item("ActionID"))
                Case 15
                    strTitle = "Response To Requestor(s)"
                Case 16
                    strTitle = "Resolve And Close"
                Case 18
                    strTitle = "Email Update (Opened " & oGlobalSettings.SysLabels("SysLabel1") & ")"
                Case 19
                    strTitle = "Email Update"
                Case 21
                    strTitle = "Open Confirmation"
                Case 22
                    strTitle = "Closed Confirmation"
                Case 26
                    strTitle = "Email Sent"
                Case 80
                    strTitle = "Fax Sent"
                Case 17
                Case 20
                Case 23
                Case 24
                Case 25
            End Select

            ' Each audit row lists only its own attachments, looked up by its ActionCount.
            strAttachments = BuildAttachmentLinks(intActionCount)

            strResult = strResult & "<div style=""" & "width:100%" & """ class=""" & oCurrentDiv & """>" & "<span class=bold1>" & strTitle & "</span><br /><br />" & "<span class=bold1>Date / Time:</span> " & strActionDate & "<br />" & "<span class=bold1>Format:</span> " & strDataType & "<br />"
            strResult = strResult & "<span class=bold1>Attachments:</span> " & strAttachments & "<br />"

            ' Addresses are shown only for correspondence. All header values are HTML-encoded,
            ' while the notes were processed above.
            If intLogType = 2 Then
                strResult = strResult & "<span class=bold1>From:</span> " & Server.HtmlEncode(strFrom) & "<br />" & "<span class=bold1>To:</span> " & Server.HtmlEncode(strTo) & "<br />" & "<span class=bold1>Cc:</span> " & Server.HtmlEncode(strCc) & "<br />" & "<span class=bold1>Bcc:</span> " & Server.HtmlEncode(strBcc) & "<br />"
            End If

            strResult = strResult & "<span class=bold1>Subject:</span> " & Server.HtmlEncode(strSubject) & "<br />" & "<span class=bold1>Message:</span><br /><br />" & strNotes & "<br />" & "</div>" & "<hr />"


        Next

        ods.Dispose()
        ods = Nothing

        db = Nothing

        ' intRows counts the loop passes, so zero means the query returned no rows.
        If intRows = 0 Then
            strResult = "<br>No records found<br><br>"
        End If

        Get_CallAuditEntries = strResult

    End Function

    ''' <summary>
    ''' Returns the attachment rows for one audit action in sequence order, read from the archive
    ''' database.
    ''' </summary>
    Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet
        Dim strSQL As String = String.Empty
        Dim db As SqlDatabase

        db = New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)

        strSQL = "SELECT CallID, SeqNum, FileName, FileSize, SiteID FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"

        Return db.ExecuteDataSet(CommandType.Text, strSQL)
    End Function

    ''' <summary>
    ''' Turns one action's attachments into links to the archived attachment page. Each link carries
    ''' the site, call, action count and sequence number. The result is "No Attachments" when no
    ''' link was built.
    ''' </summary>
    Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String
        Dim i, intAttachCount, intCallID, intPosition, intFileSize, intSiteID As Integer
        Dim strResult As String = String.Empty
        Dim strFileSize As String = String.Empty
        Dim strRecordID As String = String.Empty

        Dim ods As New DataSet

        ' The -1 sentinel for a null ActionCount skips the query entirely.
        If intActionCount <> -1 Then
            ods.Clear()

            ods = GetAttachmentList(intActionCount)

            For i = 0 To ods.Tables(0).Rows.Count - 1
                If Not IsDBNull(ods.Tables(0).Rows(i).Item("CallID")) Then
                    intCallID = ods.Tables(0).Rows(i).Item("CallID")
                Else
                    intCallID = -1
                End If

                If Not IsDBNull(ods.Tables(0).Rows(i).Item("SeqNum")) Then
                    intPosition = ods.Tables(0).Rows(i).Item("SeqNum")
                Else
                    intPosition = -1
                End If

                If Not IsDBNull(ods.Tables(0).Rows(i).Item("FileSize")) Then
                    intFileSize = ods.Tables(0).Rows(i).Item("FileSize")
                Else
                    intFileSize = 0
                End If

                strFileSize = ""
                ' Sizes up to 1024 bytes show in bytes. Larger sizes are divided by 1024 and
                ' rounded by CInt, which rounds halves to even: 1536 bytes shows as 2 KB and 2560
                ' bytes also shows as 2 KB.
                If intFileSize <= 1024 Then
                    strFileSize = "(" & intFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & CInt(intFileSize / 1024).ToString & " KB)"
                End If

                ' A null SiteID leaves the siteid parameter empty in the link.
                If Not IsDBNull(ods.Tables(0).Rows(i).Item("SiteID")) Then
                    intSiteID = ods.Tables(0).Rows(i).Item("SiteID")
                    strRecordID = intSiteID.ToString
                Else
                    strRecordID = ""
                End If

                ' A link is built only when the row has both a sequence number and a file name.
                ' The file name is HTML-encoded before it goes into the link text.
                If intPosition <> -1 Then
                    If IsDBNull(ods.Tables(0).Rows(i).Item("Filename")) = False Then
                        strResult = strResult & "<a href='getarchivedattachment.aspx?siteid=" & strRecordID & "&recordtypeid=1" & "&recordid=" & intCallID.ToString & "&actioncount=" & intActionCount.ToString & "&seqnum=" & intPosition.ToString & "' target='_blank'>" & "<img src='../../images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'>" & Server.HtmlEncode(Convert.ToString(ods.Tables(0).Rows(i).Item("Filename"))) & "&nbsp;" & strFileSize & "</a>&nbsp;"

                        intAttachCount = intAttachCount + 1
                    End If
                End If
            Next
        End If

        ods.Dispose()
        ods = Nothing

        If strResult = "" Then
            strResult = "No Attachments"
        Else
            ' The links are built with apostrophe-quoted attributes, and here every apostrophe in
            ' the result is turned into a double quote.
            strResult = Replace(strResult, "'", """")
        End If

        BuildAttachmentLinks = strResult

    End Function

    ''' <summary>
    ''' Returns the ActionCount from the first audit row with ActionID 20 for the call. It returns 0
    ''' when there is no such row or the value is null, and Page_Load treats 0 as having no
    ''' attachments.
    ''' </summary>
    Function GetActionCount(ByVal intCallID As Integer) As Integer
        Dim strSQL As String
        Dim intRows As Integer = 0
        GetActionCount = 0

        Dim db As SqlDatabase
        db = New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)
        strSQL = "SELECT ActionCount FROM tbl_CallAudit WHERE CallID = " & intCallID.ToString & " AND ActionID = 20"

        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        If dr.Read Then
            If Not IsDBNull(dr.Item("ActionCount")) Then
                intRows = dr.Item("ActionCount")
            End If
        End If

        ' The reader is closed once the single row has been read, which frees its connection.
        dr.Close()
        dr = Nothing

        GetActionCount = intRows

    End Function

    ''' <summary>
    ''' The formatted entry date set in Page_Load, read when the page binds.
    ''' </summary>
    Public Property DateEntered() As String
        Get
            Return strDateEntered
        End Get
        Set(ByVal Value As String)
            strDateEntered = Value
        End Set
    End Property

    ''' <summary>
    ''' The formatted due date set in Page_Load.
    ''' </summary>
    Public Property DueDate() As String
        Get
            Return strDueDate
        End Get
        Set(ByVal Value As String)
            strDueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The formatted estimated solution date. It is an empty string when the stored date is unset.
    ''' </summary>
    Public Property EstSolDate() As String
        Get
            Return strEstSolDate
        End Get
        Set(ByVal Value As String)
            strEstSolDate = Value
        End Set
    End Property
End Class
