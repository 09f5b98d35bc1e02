' Shows a read-only view of an archived task. Page_Load checks the user and takes the task ID from
' the query string on the first visit or from a hidden field on postback. It loads the task
' through TaskDetails, confirms archive access, then cleans and formats the text and date fields.
' Get_TaskAuditEntries builds each optional history section as one HTML string from the archive
' database and calls BuildAttachmentLinks for every row; BuildAttachmentLinks gets its rows from
' GetAttachmentList. Every archive query reads ArchiveConnectionString from
' obelroLorArchiveViewerTools, so GetArchiveDetailsByTaskID must run first, and Page.DataBind runs
' last so that bound values are final.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class viewArchivedTask
    Inherits System.Web.UI.Page

#Region "Global Variables"
    ''' <summary>
    ''' Holds the archive lookup for the current task. Get_TaskAuditEntries, GetAttachmentList,
    ''' GetActionCount and the billing module all take their connection string from it, so it must
    ''' be set up in Page_Load before any of them run.
    ''' </summary>
    Dim obelroLorArchiveViewerTools As New belroLorArchiveViewerTools
    ''' <summary>
    ''' Read when the page instance is created. It is used for TaskDetails and the date formatter,
    ''' while the audit and attachment tables are read through the archive connection string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Copied from GlobalSettings in Page_Load and handed to the date formatter before any date is
    ''' formatted; it stays 0 until then.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty
    ''' <summary>
    ''' The date and trigger display strings are filled only when Page_Load has a non-zero task ID.
    ''' Otherwise they keep their empty defaults, and the matching properties below return empty
    ''' strings.
    ''' </summary>
    Dim strDateEntered As String = String.Empty
    Dim strLastUpdated As String = String.Empty
    Dim strDateStarted As String = String.Empty
    Dim strDueDate As String = String.Empty
    Dim strDateCompleted As String = String.Empty
    Dim strTrigger1 As String = String.Empty
    Dim strTrigger2 As String = String.Empty
    Dim strTrigger3 As String = String.Empty
    Dim strTrigger4 As String = String.Empty
    Dim strTrigger5 As String = String.Empty
    ''' <summary>
    ''' Its ConnectionString is set in Page_Load before RunCheck or CheckTask is called.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
#End Region

#Region "Public Variables"
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Public oTaskDetails As New AlreRen.belroLor.Library.TaskDetails
    ''' <summary>
    ''' Stays Nothing until Page_Load creates it. Get_TaskAuditEntries formats dates through it, so
    ''' that function may only be called after this object exists.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    Public oUtils As New AlreRen.belroLor.Library.utils1
#End Region

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Page_Load"
    ''' <summary>
    ''' Runs the whole page flow on every request: security check, task ID resolution, loading and
    ''' cleaning the task, the optional history sections, the title and labels, and finally data
    ''' binding.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'These variables are only used locally
        Dim intTaskID As Integer = 0
        Dim intActionCount As Integer = 0
        Dim strCurrentUserID As String = String.Empty

        'From Global Settings class
        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = "../../" + oGlobalSettings.CorporateLogo1

        'set connection string for the security check
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Set connection string for utils access policy
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        ' DenyUser calls Response.Redirect, which by default ends the response, so the rest of the
        ' load does not run for a user who fails the check.
        If Not oSecurityCheck.RunCheck() Then
            DenyUser()
        Else
            'Get currently logged-in user ID
            strCurrentUserID = oSecurityCheck.UserID
        End If

        ' Created before the task branch because both the date fields below and every
        ' Get_TaskAuditEntries call use it.
        oDateFormat = New DateFormatTools(strConnect)

        'Check for first visit
        If Not Page.IsPostBack Then
            'Get TaskID from the query string
            If IsNumeric(Request.QueryString("taskid")) Then
                ' A missing or non-numeric value leaves the ID at 0, which skips all task loading
                ' below. IsNumeric also accepts a value such as "12.0", which CType turns into 12.
                intTaskID = CType(Request.QueryString("taskid"), Integer)
            End If

            ' The checkbox defaults are applied only on the first visit, so on a postback the
            ' boxes keep the state the user chose.
            If oGlobalSettings.ShowCallComments Then cboxComments.Checked = True
            If oGlobalSettings.ShowCorrespondenceHistory Then cboxCorresepondence.Checked = True

        Else
            'This is a postback obtain parameters from hidden form fields
            If IsNumeric(hdnTaskID.Value) Then
                ' On a postback the ID comes from the hidden field that the end of the previous
                ' load wrote.
                intTaskID = CType(hdnTaskID.Value, Integer)
            End If

        End If

        'Set values for bound fields from global search and cases
        If strCorporateLogo1 <> "" Then
            imgCorporateLogo1.ImageUrl = strCorporateLogo1
        Else
            imgCorporateLogo1.Enabled = False
        End If

        ' With an ID of 0 nothing is loaded, but the title, hidden field and labels below are
        ' still set and bound.
        If intTaskID <> 0 Then
            oTaskDetails.ConnectionString = strConnect
            oTaskDetails.TaskID = intTaskID
            oTaskDetails.GetTaskDetails()
            oTaskDetails.GetTaskEscalations()

            'Check to see if this user is allowed to access the requested task by calling oSecurityCheck.CheckTask
            If oSecurityCheck.CheckTask(intTaskID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                ' The task is denied when CheckTask returns 0 for this task and the session user.
                DenyUser()
            End If

            obelroLorArchiveViewerTools.ConnectionString = strConnect
            ' If the archive lookup fails, Server.Transfer hands the request to the message page
            ' and the current page stops. This keeps the archive connection string from being used
            ' unset further down.
            If Not obelroLorArchiveViewerTools.GetArchiveDetailsByTaskID(intTaskID) Then
                'do not allow access, redirect to error page
                Server.Transfer("SystemMsg.aspx?msgmode=100")
            End If

            'Does the action description contain HTML?
            'Is the action description stored in the database as special chars?
            'yes, then convert to plain text the string
            If AppConfiguration.CheckBodyForHTML Then
                ' Text that HTMLCheck does not treat as HTML is passed through
                ' ConvertToSpecialChars, and each carriage return becomes a line break so the
                ' lines still show when rendered as HTML.
                If oUtils.HTMLCheck(oTaskDetails.ActionDescription) = False Then
                    oTaskDetails.ActionDescription = oUtils.ConvertToSpecialChars(oTaskDetails.ActionDescription)
                    oTaskDetails.ActionDescription = Replace(oTaskDetails.ActionDescription, Chr(13), "<br>")
                End If
            End If

            'replace all occurences of the embedded target filename with the full embedded image streaming code
            oTaskDetails.ActionDescription = Replace(oTaskDetails.ActionDescription, "getstream.aspx?", "getarchivedstream.aspx?recordid=" & intTaskID.ToString & "&", 1, -1, CompareMethod.Text)

            'Does the note field contain HTML?
            'Is the note field stored in the database as special chars?
            'yes, then convert to plain text the string
            If AppConfiguration.CheckBodyForHTML Then
                If oUtils.HTMLCheck(oTaskDetails.Notes) = False Then
                    oTaskDetails.Notes = oUtils.ConvertToSpecialChars(oTaskDetails.Notes)
                    oTaskDetails.Notes = Replace(oTaskDetails.Notes, Chr(13), "<br>")
                End If
            End If

            'Does the resolution field contain HTML?
            'Is the resolution field stored in the database as special chars?
            'yes, then convert to plain text the string
            If AppConfiguration.CheckBodyForHTML Then
                If oUtils.HTMLCheck(oTaskDetails.Resolution) = False Then
                    oTaskDetails.Resolution = oUtils.ConvertToSpecialChars(oTaskDetails.Resolution)
                    oTaskDetails.Resolution = Replace(oTaskDetails.Resolution, Chr(13), "<br>")
                End If
            End If
            ' The script filter is applied to all three fields whether or not the HTML check
            ' setting is on, and it runs after any plain-text conversion.
            oTaskDetails.ActionDescription = ClientUtils.CheckForScript(oTaskDetails.ActionDescription)
            oTaskDetails.Notes = ClientUtils.CheckForScript(oTaskDetails.Notes)
            oTaskDetails.Resolution = ClientUtils.CheckForScript(oTaskDetails.Resolution)

            ' The region must be set before the DisplayFormat calls so that every date uses the
            ' configured format.
            oDateFormat.Region = intRegion
            strDateEntered = oDateFormat.DisplayFormat(oTaskDetails.DateEntered, True)
            strLastUpdated = oDateFormat.DisplayFormat(oTaskDetails.LastUpdated, True)
            strDateStarted = oDateFormat.DisplayFormat(oTaskDetails.DateStarted, True)
            strDueDate = oDateFormat.DisplayFormat(oTaskDetails.DueDate, True)
            strDateCompleted = oDateFormat.DisplayFormat(oTaskDetails.DateCompleted, True)
            strTrigger1 = oDateFormat.DisplayFormat(oTaskDetails.Trigger1, True)
            strTrigger2 = oDateFormat.DisplayFormat(oTaskDetails.Trigger2, True)
            strTrigger3 = oDateFormat.DisplayFormat(oTaskDetails.Trigger3, True)
            strTrigger4 = oDateFormat.DisplayFormat(oTaskDetails.Trigger4, True)
            strTrigger5 = oDateFormat.DisplayFormat(oTaskDetails.Trigger5, True)

            ' Returns the ActionCount of the task's audit row with ActionID 83, or 0 if there is
            ' none. That value is the key used to find the task's attachment rows.
            intActionCount = GetActionCount(intTaskID)

            If intActionCount <> 0 Then
                ' BuildAttachmentLinks returns "No Attachments" by itself when the lookup finds no
                ' usable rows, so both branches can show the same text.
                ltActionAttachments.Text = BuildAttachmentLinks(intActionCount)
            Else
                ltActionAttachments.Text = "No Attachments"
            End If
            ' this is a standard Risk Logger comments (ID NO.84) 
            If cboxComments.Checked = True Then
                ' Each history section is queried only when its checkbox is ticked. The second
                ' argument selects the ActionID filter in Get_TaskAuditEntries.
                lblLabel1.Text = Me.Get_TaskAuditEntries(intTaskID, 1)
                tblTable1.Visible = True
            Else
                tblTable1.Visible = False
            End If

            'Show Manager/Supervisor Comments
            If cboxConfComments.Checked = True Then
                lblLabel3.Text = Me.Get_TaskAuditEntries(intTaskID, 3)
                tblTable3.Visible = True
            Else
                tblTable3.Visible = False
            End If

            'See if correspondence history should be displayed
            If cboxCorresepondence.Checked = True Then
                lblLabel2.Text = Me.Get_TaskAuditEntries(intTaskID, 2)
                tblTable2.Visible = True
            Else
                tblTable2.Visible = False
            End If
            'Show "System Locked - Details" for Risk Logger only (ID NO. #88, "Risk Logger Details" means "System Submitted -Details")
            'Show "System Unlocked - Details" for Risk Logger (ID NO. #90)
            If cboxTelMeetings.Checked = True Then
                ' One checkbox controls two sections, log types 4 and 5, and each gets its own
                ' query.
                lblLabel4.Text = Me.Get_TaskAuditEntries(intTaskID, 4)
                lblLabel5.Text = Me.Get_TaskAuditEntries(intTaskID, 5)
                tblTable4.Visible = True
                tblTable5.Visible = True
            Else
                tblTable4.Visible = False
                tblTable5.Visible = False
            End If

            vBillingModule.TaskID = oTaskDetails.TaskID
            ' The billing module reads from the archive database, not from strConnect.
            vBillingModule.ConnectionString = obelroLorArchiveViewerTools.ArchiveConnectionString
            vBillingModule.DisplayBillingDetails()


        End If

        'Set title case
        Select Case oTaskDetails.RecordTypeID
            ' Only record type 1 sets a title. For any other type, LiteralTitle keeps whatever
            ' text it already had.
            Case 1
                LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels("SysLabel2") & " " & oTaskDetails.RecordID.ToString & " - " & oGlobalSettings.SysLabels("SysLabel40") & " " & intTaskID.ToString & "]"
        End Select
        LiteralTitle.DataBind()
        'Store ID for future
        hdnTaskID.Value = intTaskID.ToString

        'Set Page Metadata
        lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel2")
        lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel24")
        lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel25")
        lblCustLabel4.Text = oGlobalSettings.SysLabels("SysLabel26")
        lblCustLabel5.Text = oGlobalSettings.SysLabels("SysLabel27")
        lblCustLabel15.Text = oGlobalSettings.SysLabels("SysLabel15")
        lblCustLabel16.Text = oGlobalSettings.SysLabels("SysLabel16")
        lblCustLabel17.Text = oGlobalSettings.SysLabels("SysLabel17")
        lblCustLabel18.Text = oGlobalSettings.SysLabels("SysLabel18")
        lblCustLabel19.Text = oGlobalSettings.SysLabels("SysLabel19")

        ' Runs after all fields, properties and labels are set, so the bound expressions see their
        ' final values.
        Page.DataBind()

    End Sub
#End Region

#Region "Get_TaskAuditEntries"
    ''' <summary>
    ''' Builds one HTML block per audit row of the chosen log type, newest first, joined into one
    ''' string. It returns a "No records found" fragment when there are no rows. It depends on
    ''' oDateFormat and the archive tools having been prepared by Page_Load.
    ''' </summary>
    Function Get_TaskAuditEntries(ByVal intTaskID As Integer, ByVal intLogType As Integer) As String
        Dim i As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strTotalNotes As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim intActionCount As Integer = 0
        Dim intAttachmentCount As Integer = 0
        Dim strAttachmentList As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strContentType As String = String.Empty
        Dim oEmailFrom As String = String.Empty
        Dim oEmailTo As String = String.Empty
        Dim oEmailCc As String = String.Empty
        Dim oEmailBcc As String = String.Empty
        Dim oEmailSubject As String = String.Empty
        Dim tmpLogsSQL As String = String.Empty
        Dim tmpGridType As String = String.Empty

        Dim oDataSet As New DataSet

        Dim oSQLDatabase As SqlDatabase
        Dim strField As String = String.Empty

        strTotalNotes = ""

        ' Maps the log type to an ActionID filter and a CSS class; type 2 is the only one that
        ' uses the correspondence class.
        Select Case intLogType
            Case 1 ' ID NO.84,"User Comments", for "Risk Logger" HD1829748
                tmpLogsSQL = "ActionID = 84"
                tmpGridType = "commentsBody"
            Case 2 ' CORRESPONDENCE FOR ALL APPs
                tmpLogsSQL = "(ActionID IN (74, 75, 76, 86, 87, 262, 266))"
                tmpGridType = "correspondenceBody"
            Case 3 ' ID NO.85,"Confidential Comments", for "Risk Logger" HD1829748
                tmpLogsSQL = "ActionID = 85"
                tmpGridType = "commentsBody"
            Case 4 ' ID NO.88,"Risk Logger Details", for "Risk Logger" HD1829748
                tmpLogsSQL = "ActionID = 88"
                tmpGridType = "commentsBody"
            Case 5 ' ID NO.90,"Task Details - Taskbox Unlocked", for "Risk Logger" HD1829748
                tmpLogsSQL = "ActionID = 90"
                tmpGridType = "commentsBody"
        End Select

        oSQLDatabase = New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)

        ' For example, log type 3 and task 42 give "... WHERE ActionID = 85 AND TaskID = 42 ORDER
        ' BY ActionDate DESC".
        strSQL = "SELECT ActionCount, ActionID, ActionDate, Notes, MailFrom, MailTo, MailCc, MailBcc, Subject FROM tbl_ActionAudit WHERE " & tmpLogsSQL & " AND TaskID = " & intTaskID.ToString() & " ORDER BY ActionDate DESC"
        oDataSet = oSQLDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        ' Here intActionCount counts the rows shown. It is not the ActionCount column, which is
        ' read into intAttachmentCount.
        intActionCount = 0 'Initialize to zero count

        For i = 0 To oDataSet.Tables(0).Rows.Count - 1

            intActionCount = intActionCount + 1

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("ActionDate")) Then
                strDateEntered = oDateFormat.DisplayFormat(CType(oDataSet.Tables(0).Rows(i)("ActionDate"), DateTime), True)
            Else
                strDateEntered = ""
            End If


            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("ActionCount")) Then
                ' The row's ActionCount is the key into the attachment table. A null becomes -1,
                ' which BuildAttachmentLinks treats as "skip the attachment query".
                intAttachmentCount = CType(oDataSet.Tables(0).Rows(i)("ActionCount"), Integer)
            Else
                intAttachmentCount = -1
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("MailFrom")) Then
                oEmailFrom = CType(oDataSet.Tables(0).Rows(i)("MailFrom"), String)
            Else
                oEmailFrom = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("MailTo")) Then
                oEmailTo = CType(oDataSet.Tables(0).Rows(i)("MailTo"), String)
            Else
                oEmailTo = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("MailCc")) Then
                oEmailCc = CType(oDataSet.Tables(0).Rows(i)("MailCc"), String)
            Else
                oEmailCc = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("MailBcc")) Then
                oEmailBcc = CType(oDataSet.Tables(0).Rows(i)("MailBcc"), String)
            Else
                oEmailBcc = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("Subject")) Then
                oEmailSubject = CType(oDataSet.Tables(0).Rows(i)("Subject"), String)
            Else
                oEmailSubject = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(i)("Notes")) Then
                strNotes = CType(oDataSet.Tables(0).Rows(i)("Notes"), String)
            Else
                strNotes = ""
            End If

            'replace all occurences of the embedded target filename with the full embedded image streaming code
            ' HD1435
            strNotes = Replace(strNotes, "getstream.aspx?", "getarchivedstream.aspx?recordid=" & intTaskID.ToString & "&", 1, -1, CompareMethod.Text)

            'Is the note field stored in the database as special chars?
            'yes, then convert to plain text the string
            strContentType = "HTML"
            ' strContentType starts as "HTML", so when the setting is off every note is treated as
            ' HTML. Unlike Page_Load, line breaks here are written as "<br />".
            If AppConfiguration.CheckBodyForHTML Then
                If oUtils.HTMLCheck(strNotes) = False Then
                    strContentType = "Plain Text"
                    strNotes = oUtils.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strContentType = "HTML"
                End If
            End If
            ' Only HTML notes go through the script filter. Plain-text notes have already been
            ' converted by ConvertToSpecialChars.
            If strContentType = "HTML" Then strNotes = ClientUtils.CheckForScript(strNotes)

            strField = ""
            ' Only the correspondence ActionIDs get a label. For the other log types strField
            ' stays empty, and the heading span renders blank.
            Select Case CType(oDataSet.Tables(0).Rows(i)("ActionID"), Integer)
                Case 74
                    strField = "Task Notification"
                Case 75
                    strField = "Task Escalation Notification"
                Case 76
                    strField = "Task Email Update"
                Case 86
                    strField = "Email Sent"
                Case 87
                    strField = "Fax Sent"
                Case 262
                    strField = "Task Update Parent"
                Case 266
                    strField = "Task Response To Owner"
            End Select

            ' Each row runs its own attachment query, so n audit rows cost n further database
            ' calls.
            strAttachmentList = BuildAttachmentLinks(intAttachmentCount)
            'For each note display note here in htmltable1

            strTotalNotes = strTotalNotes & "<div style=""width:100%"" class=""" & tmpGridType & """>"

            strTotalNotes = strTotalNotes & "<span class=bold1>" & strField & "</span><br /><br />"

            strTotalNotes = strTotalNotes & "<span class=bold1>" & "Date / Time:" & "</span> " & strDateEntered
            strTotalNotes = strTotalNotes & "<br /><span class=bold1>" & "Format:" & "</span> " & strContentType
            strTotalNotes = strTotalNotes & "<br /><span class=bold1>" & "Attachments:" & "</span> " & strAttachmentList & "<br />"

            ' The From, To, Cc and Bcc lines appear only for correspondence, while Subject is
            ' shown for every type. These header values are HTML-encoded; the notes are not,
            ' because they are meant to render as HTML.
            If intLogType = 2 Then
                strTotalNotes = strTotalNotes & "<span class=bold1>" & "From:" & "</span> " & Server.HtmlEncode(oEmailFrom) & "<br />"
                strTotalNotes = strTotalNotes & "<span class=bold1>" & "To:" & "</span> " & Server.HtmlEncode(oEmailTo) & "<br />"
                strTotalNotes = strTotalNotes & "<span class=bold1>" & "Cc:" & "</span> " & Server.HtmlEncode(oEmailCc) & "<br />"
                strTotalNotes = strTotalNotes & "<span class=bold1>" & "Bcc:" & "</span> " & Server.HtmlEncode(oEmailBcc) & "<br />"
            End If

            strTotalNotes = strTotalNotes & "<span class=bold1>" & "Subject:" & "</span> " & Server.HtmlEncode(oEmailSubject) & "<br />"
            strTotalNotes = strTotalNotes & "<span class=bold1>" & "Message:" & "</span>"
            ' Each entry closes its own div and adds a horizontal rule, so the entries are stacked
            ' one after another.
            strTotalNotes = strTotalNotes & "<br /><br />" & strNotes & "<br /></div><hr />"


        Next

        oDataSet.Dispose()
        oDataSet = Nothing
        oSQLDatabase = Nothing

        ' When there are no rows, the accumulated string, which is then empty, is replaced by the
        ' message.
        If intActionCount = 0 Then
            'No corresponence so put a No Correspondence message in the text
            strTotalNotes = "<br>No records found<br><br>"
        End If

        Return strTotalNotes

    End Function
#End Region

#Region "Pull Attachment List"
    ''' <summary>
    ''' Returns every attachment row for one ActionCount key, ordered by SeqNum, from the archive
    ''' database; the caller reads Tables(0) and disposes the DataSet.
    ''' </summary>
    Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet

        Dim strSQL As String = String.Empty
        Dim oSQLDatabase As SqlDatabase

        oSQLDatabase = New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)

        strSQL = "SELECT TaskID, SeqNum, FileName, FileSize, SiteID FROM tbl_ActionAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"

        Return oSQLDatabase.ExecuteDataSet(CommandType.Text, strSQL)


    End Function
    ' Build attachment links including the SiteID
    Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String
        ' Turns the attachment rows for one ActionCount into a single string of links, or "No
        ' Attachments" when no row gives a link.
        Dim strList As String = String.Empty
        Dim intUseCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intTaskID As Integer = -1
        Dim intFileSize As Integer = 0
        Dim strFileSizeBracket As String = String.Empty
        Dim i As Integer = 0

        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty

        Dim oDataSet As New DataSet

        ' Only -1, the null marker from Get_TaskAuditEntries, skips the lookup; 0 is still queried
        ' as an ordinary key.
        If Not intActionCount = -1 Then

            oDataSet.Clear()
            'pull back attachment list
            oDataSet = GetAttachmentList(intActionCount)

            For i = 0 To oDataSet.Tables(0).Rows.Count - 1

                If Not IsDBNull(oDataSet.Tables(0).Rows(i)("TaskID")) Then
                    intTaskID = CType(oDataSet.Tables(0).Rows(i)("TaskID"), Integer)
                Else
                    intTaskID = -1
                End If

                If Not IsDBNull(oDataSet.Tables(0).Rows(i)("SeqNum")) Then
                    intSeqNum = CType(oDataSet.Tables(0).Rows(i)("SeqNum"), Integer)

                Else
                    intSeqNum = -1
                End If

                If Not IsDBNull(oDataSet.Tables(0).Rows(i)("FileSize")) Then
                    intFileSize = CType(oDataSet.Tables(0).Rows(i)("FileSize"), Integer)
                Else
                    intFileSize = 0
                End If

                strFileSizeBracket = ""
                ' Sizes up to and including 1024 are shown in bytes, so 1024 gives "(1024 bytes)".
                ' Larger sizes are divided by 1024 and rounded by CInt, which rounds halves to
                ' even: 1536 gives 1.5 and "(2 KB)", and 2560 gives 2.5 and "(2 KB)". A null size
                ' shows as "(0 bytes)".
                If intFileSize <= 1024 Then
                    strFileSizeBracket = "(" & intFileSize.ToString & " bytes)"
                Else
                    strFileSizeBracket = "(" & CInt(intFileSize / 1024).ToString & " KB)"
                End If

                If Not IsDBNull(oDataSet.Tables(0).Rows(i)("SiteID")) Then
                    intSiteID = CType(oDataSet.Tables(0).Rows(i)("SiteID"), Integer)
                    strSiteID = intSiteID.ToString
                Else
                    ' A null SiteID leaves the siteid parameter empty in the link.
                    strSiteID = ""
                End If

                ' Rows with no SeqNum or no file name are skipped. A null TaskID still produces a
                ' link, with recordid -1.
                If Not intSeqNum = -1 Then
                    ' The link always passes recordtypeid=2 and uses the row's TaskID, the
                    ' ActionCount key and SeqNum. The file name is HTML-encoded, and attributes
                    ' are written in single quotes, which are swapped below.
                    If Not IsDBNull(oDataSet.Tables(0).Rows(i)("Filename")) Then
                        '"../.." is applied to achieve the absolute path just like other apps in the /secure directory
                        strList = strList & "<a href='getarchivedattachment.aspx?siteid=" & strSiteID & "&recordtypeid=2&recordid=" & intTaskID.ToString & "&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "' target='_blank'><img src='../../images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'>" & Server.HtmlEncode(oDataSet.Tables(0).Rows(i)("Filename").ToString()) & "&nbsp;" & strFileSizeBracket & "</a>&nbsp;"
                        intUseCount = intUseCount + 1

                    End If
                End If
            Next
        End If
        oDataSet.Dispose()
        oDataSet = Nothing

        If strList = "" Then
            strList = "No Attachments"
        Else
            ' Every single quote in the finished list becomes a double quote, so the attributes
            ' are emitted double-quoted.
            strList = Replace(strList, "'", Chr(34))
        End If

        Return strList 'Links to attachments
    End Function
#End Region

#Region "Get Action Count"
    ''' <summary>
    ''' Returns the ActionCount of the first row the reader returns for this task with ActionID 83.
    ''' With no row or a null value it returns 0, which Page_Load treats as no attachments. The
    ''' query has no ORDER BY, so which row comes first is not fixed when there are several.
    ''' </summary>
    Function GetActionCount(ByVal intTaskID As Integer) As Integer
        Dim strSQL As String = String.Empty
        Dim oSQLReader As SqlDataReader
        Dim oSQLDatabase As SqlDatabase
        Dim intActionCount As Integer = 0

        intActionCount = 0

        oSQLDatabase = New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)

        strSQL = "SELECT ActionCount FROM tbl_ActionAudit WHERE TaskID = " & intTaskID.ToString & " AND ActionID = 83"
        oSQLReader = oSQLDatabase.ExecuteReader(CommandType.Text, strSQL)

        If oSQLReader.Read() Then
            If Not IsDBNull(oSQLReader("ActionCount")) Then
                intActionCount = CType(oSQLReader("ActionCount"), Integer)
            End If
        End If

        ' Closed before the value is returned so the reader is not left open after this call.
        oSQLReader.Close()
        oSQLReader = Nothing

        Return intActionCount

    End Function
#End Region

#Region "Deny"
    ''' <summary>
    ''' Response.Redirect ends the current response by default, so code after a DenyUser call does
    ''' not run.
    ''' </summary>
    Sub DenyUser()
        Response.Redirect("denied.aspx")
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' These properties expose the formatted date strings that Page_Load sets. The setters let
    ''' other code replace a value before Page.DataBind runs.
    ''' </summary>
    Public Property DateEntered() As String
        Get
            Return strDateEntered
        End Get
        Set(ByVal Value As String)
            strDateEntered = Value
        End Set
    End Property
    Public Property LastUpdated() As String
        Get
            Return strLastUpdated
        End Get
        Set(ByVal Value As String)
            strLastUpdated = Value
        End Set
    End Property
    Public Property DateStarted() As String
        Get
            Return strDateStarted
        End Get
        Set(ByVal Value As String)
            strDateStarted = Value
        End Set
    End Property
    Public Property DueDate() As String
        Get
            Return strDueDate
        End Get
        Set(ByVal Value As String)
            strDueDate = Value
        End Set
    End Property
    Public Property DateCompleted() As String
        Get
            Return strDateCompleted
        End Get
        Set(ByVal Value As String)
            strDateCompleted = Value
        End Set
    End Property
    ''' <summary>
    ''' The trigger properties work the same way and are filled from TaskDetails.Trigger1 through
    ''' Trigger5.
    ''' </summary>
    Public Property Trigger1() As String
        Get
            Return strTrigger1
        End Get
        Set(ByVal Value As String)
            strTrigger1 = Value
        End Set
    End Property
    Public Property Trigger2() As String
        Get
            Return strTrigger2
        End Get
        Set(ByVal Value As String)
            strTrigger2 = Value
        End Set
    End Property
    Public Property Trigger3() As String
        Get
            Return strTrigger3
        End Get
        Set(ByVal Value As String)
            strTrigger3 = Value
        End Set
    End Property
    Public Property Trigger4() As String
        Get
            Return strTrigger4
        End Get
        Set(ByVal Value As String)
            strTrigger4 = Value
        End Set
    End Property
    Public Property Trigger5() As String
        Get
            Return strTrigger5
        End Get
        Set(ByVal Value As String)
            strTrigger5 = Value
        End Set
    End Property


#End Region


End Class
