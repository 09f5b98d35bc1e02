' Renders a printable view of one task: its details, billing times, formatted dates, task
' attachments and optional audit sections for comments, confidential comments, correspondence, and
' telephone/meeting and research entries. Page_Load loads the task, checks the user's access, and
' fills labels and the data-bound fields. Get_TaskAuditEntries, BuildAttachmentLinks and
' GetActionCount build the section HTML. With exportzip=1, the fields blnExportZip and
' strExportFolder make BuildAttachmentLinks write each attachment into a per-user folder.
' Page_Load then fetches this page again with printall=1, converts that HTML to a PDF in the same
' folder, zips the folder's files into the temp folder and deletes the folder.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Ionic.Zip
Imports AlreRen.belroLor.Library


Public Class printaction
    Inherits System.Web.UI.Page

    Protected WithEvents LiteralTitle As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnTaskID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgCorporateLogo1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents cboxComments As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboxConfComments As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboxCorresepondence As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboxTelMeetings As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSubmit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnShowAll As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblCustLabel1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ltActionAttachments As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents lblCustLabel15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel18 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel19 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tblTable1 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLabel1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tblTable3 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLabel3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tblTable4 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLabel4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tblTable5 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLabel5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tblTable2 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLabel2 As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Task details and the direct SQL queries in this page use this connection string. Billing,
    ''' security and utility objects are given oGlobalSettings.ConnectionString in Page_Load
    ''' instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty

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

    Dim oSecurityCheck As SecurityCheck = New SecurityCheck
    Dim strChargeType As String = String.Empty
    Dim strEstimate As String = String.Empty
    Dim strCumulative As String = String.Empty
    ''' <summary>
    ''' Shared between Page_Load and BuildAttachmentLinks. Both are set before any attachment links
    ''' are built, so the attachment files land in the export folder before the PDF and zip steps
    ''' run.
    ''' </summary>
    Dim blnExportZip As Boolean = False
    Dim strExportFolder As String = String.Empty
    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings
    Public oTaskDetails As TaskDetails = New AlreRen.belroLor.Library.TaskDetails
    Public oTaskBillingDetails As AlreRen.belroLor.Library.TaskBillingDetails = New AlreRen.belroLor.Library.TaskBillingDetails
    Public oDateFormatTools As DateFormatTools
    Public oUtils As AlreRen.belroLor.Library.utils1 = New AlreRen.belroLor.Library.utils1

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
    ''' These public properties wrap the formatted date, trigger, estimate, cumulative and
    ''' charge-type strings. Page_Load fills the fields before it calls Me.Page.DataBind.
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

    Public Property Estimate() As String

        Get
            Return strEstimate
        End Get
        Set(ByVal Value As String)
            strEstimate = Value
        End Set
    End Property

    Public Property Cumulative() As String

        Get
            Return strCumulative
        End Get
        Set(ByVal Value As String)
            strCumulative = Value
        End Set
    End Property

    Public Property ChargeType() As String
        Get
            Return strChargeType
        End Get
        Set(ByVal Value As String)
            strChargeType = Value
        End Set
    End Property

    ''' <summary>
    ''' The task ID comes from the taskid query string on the first request and from hdnTaskID on
    ''' postbacks. Each request writes the ID back to hdnTaskID. When the ID is 0, no task data is
    ''' loaded and no sections are built.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strFileName As Object

        Dim intRecordID, intRecordTypeID As Integer

        Dim intTaskID As Integer = 0
        Dim intTotalCount As Integer = 0

        ' Region must be read here because oDateFormatTools.Region is set from it before any date
        ' is formatted.
        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1

        oTaskBillingDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check redirects through DenyUser. Response.Redirect ends the request, so
        ' nothing below runs for that user.
        If oSecurityCheck.RunCheck Then
            Dim intUserID As Integer = oSecurityCheck.UserID
        Else
            Call DenyUser()
        End If

        ' Get_TaskAuditEntries also uses this instance, so it must exist before any section is
        ' built.
        oDateFormatTools = New DateFormatTools(strConnect)

        ' On the first load, the comment and correspondence checkboxes default from global
        ' settings. On postbacks, their posted states decide which sections are rebuilt.
        If False = Me.Page.IsPostBack Then

            If IsNumeric(Request.QueryString("taskid")) Then
                intTaskID = CInt(Request.QueryString("taskid"))
            End If

            If oGlobalSettings.ShowCallComments Then
                cboxComments.Checked = True
            End If

            If oGlobalSettings.ShowCorrespondenceHistory Then
                cboxCorresepondence.Checked = True
            End If

            If oGlobalSettings.UserAccessAudit Then
                ' The access audit is written only on the first load, not on each postback.
                oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intTaskID, -2, 0, 0, "")
            End If
        Else
            ' A non-numeric hidden value leaves intTaskID at 0, which skips all task loading
            ' below.
            If IsNumeric(hdnTaskID.Value) Then
                intTaskID = CInt(hdnTaskID.Value)
            End If
        End If

        ' With no logo configured, the image control is disabled rather than given an empty URL.
        If strCorporateLogo1 <> "" Then
            imgCorporateLogo1.ImageUrl = strCorporateLogo1
        Else
            imgCorporateLogo1.Enabled = False
        End If

        ' When printall=1, comments and correspondence are forced on, and every checkbox and
        ' button is hidden, giving a print-only page. The export step below requests the page in
        ' this form.
        If intTaskID <> 0 Then

            If IsNumeric(Request.QueryString("printall")) Then
                If CInt(Request.QueryString("printall")) = 1 Then
                    cboxComments.Checked = True
                    cboxCorresepondence.Checked = True
                    cboxComments.Visible = False
                    cboxConfComments.Visible = False
                    cboxCorresepondence.Visible = False
                    cboxTelMeetings.Visible = False
                    btnSubmit.Visible = False
                    btnPrint.Visible = False
                    btnShowAll.Visible = False
                End If
            End If

            If IsNumeric(Request.QueryString("exportzip")) Then
                If CInt(Request.QueryString("exportzip")) = 1 Then
                    blnExportZip = True
                    strExportFolder = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") & Replace(oSecurityCheck.UserDetails.Username, "\", "_", 1, -1, CompareMethod.Text).ToUpper & "-" & intTaskID.ToString
                    If Not Directory.Exists(strExportFolder) Then
                        Directory.CreateDirectory(strExportFolder)
                    End If
                End If
            End If

            ' RecordID and RecordTypeID, used below for the title, come from this load. The access
            ' check follows it.
            oTaskDetails.ConnectionString = strConnect
            oTaskDetails.TaskID = intTaskID
            oTaskDetails.GetTaskDetails()
            oTaskDetails.GetTaskEscalations()
            intRecordID = oTaskDetails.RecordID

            ' Check this user has access to this task
            If oSecurityCheck.CheckTask(intTaskID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                ' A return value of 0 from CheckTask means no access, and the redirect stops the
                ' page before billing or audit data is read.
                Call DenyUser()
            End If

            oTaskBillingDetails.TaskID = intTaskID
            oTaskBillingDetails.GetBillingDetails()
            ' Billing times go through HHMMSS, so a stored 3725 shows as "1:02:05". Only the
            ' no-charge type sets strChargeType; otherwise it stays empty.
            strEstimate = HHMMSS(oTaskBillingDetails.EstimatedTime)
            strCumulative = HHMMSS(oTaskBillingDetails.CumulativeTime)
            If oTaskBillingDetails.ChargeType = ChargeTypeList.ctlNoCharge Then
                strChargeType = "No Charge"
            End If

            ' Each of the three body fields is checked on its own. Text that HTMLCheck does not
            ' see as HTML is escaped and has carriage returns turned into <br>. Line feeds stay
            ' and render as whitespace.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oTaskDetails.ActionDescription) Then
                    oTaskDetails.ActionDescription = oUtils.ConvertToSpecialChars(oTaskDetails.ActionDescription)
                    oTaskDetails.ActionDescription = Replace(oTaskDetails.ActionDescription, Chr(13), "<br>")
                End If
            End If

            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oTaskDetails.Notes) Then
                    oTaskDetails.Notes = oUtils.ConvertToSpecialChars(oTaskDetails.Notes)
                    oTaskDetails.Notes = Replace(oTaskDetails.Notes, Chr(13), "<br>")
                End If
            End If

            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oTaskDetails.Resolution) Then
                    oTaskDetails.Resolution = oUtils.ConvertToSpecialChars(oTaskDetails.Resolution)
                    oTaskDetails.Resolution = Replace(oTaskDetails.Resolution, Chr(13), "<br>")
                End If
            End If

            ' Every DisplayFormat call below formats with the region set here, which is why the
            ' assignment comes first.
            oDateFormatTools.Region = intRegion
            strDateEntered = oDateFormatTools.DisplayFormat(oTaskDetails.DateEntered, True)
            strLastUpdated = oDateFormatTools.DisplayFormat(oTaskDetails.LastUpdated, True)
            strDateStarted = oDateFormatTools.DisplayFormat(oTaskDetails.DateStarted, True)
            strDueDate = oDateFormatTools.DisplayFormat(oTaskDetails.DueDate, True)
            strDateCompleted = oDateFormatTools.DisplayFormat(oTaskDetails.DateCompleted, True)
            strTrigger1 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger1, True)
            strTrigger2 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger2, True)
            strTrigger3 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger3, True)
            strTrigger4 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger4, True)
            strTrigger5 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger5, True)

            ' Get Attachments
            intTotalCount = GetActionCount(intTaskID)
            ' GetActionCount returns 0 when the task has no matching audit row. In that case,
            ' BuildAttachmentLinks is not called at all.
            If intTotalCount <> 0 Then
                ltActionAttachments.Text = BuildAttachmentLinks(intTotalCount)
            Else
                ltActionAttachments.Text = "No Attachments"
            End If

            ' Each checked box fills its label with section HTML and shows its table. An unchecked
            ' box hides the table, and its audit query is not run.
            If cboxComments.Checked Then
                lblLabel1.Text = Get_TaskAuditEntries(intTaskID, 1)
                tblTable1.Visible = True
            Else
                tblTable1.Visible = False
            End If

            If cboxConfComments.Checked Then
                lblLabel3.Text = Get_TaskAuditEntries(intTaskID, 3)
                tblTable3.Visible = True
            Else
                tblTable3.Visible = False
            End If

            If cboxCorresepondence.Checked Then
                lblLabel2.Text = Get_TaskAuditEntries(intTaskID, 2)
                tblTable2.Visible = True
            Else
                tblTable2.Visible = False
            End If

            ' One checkbox drives two sections, telephone/meetings and research, each queried with
            ' its own activity subtype value.
            If cboxTelMeetings.Checked Then
                lblLabel4.Text = Get_TaskAuditEntries(intTaskID, ActivitySubTypeList.astTelMeetings)
                lblLabel5.Text = Get_TaskAuditEntries(intTaskID, ActivitySubTypeList.astResearch)
                tblTable4.Visible = True
                tblTable5.Visible = True
            Else
                tblTable4.Visible = False
                tblTable5.Visible = False
            End If

        End If

        ' When no task was loaded, RecordTypeID is whatever TaskDetails holds by default. If it
        ' matches none of the three cases, the title is left unset.
        intRecordTypeID = oTaskDetails.RecordTypeID

        Select Case intRecordTypeID
            Case RecordTypeList.rtlTask
                LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels.Item("SysLabel2") & " " & oTaskDetails.RecordID.ToString & " - " & oGlobalSettings.SysLabels.Item("SysLabel40") & " " & intTaskID.ToString & "]"
                lblCustLabel1.Text = oGlobalSettings.SysLabels.Item("SysLabel2")
            Case RecordTypeList.rtlProject
                LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels.Item("SysLabel34") & " " & oTaskDetails.RecordID.ToString & " - " & oGlobalSettings.SysLabels.Item("SysLabel40") & " " & intTaskID.ToString & "]"
                lblCustLabel1.Text = oGlobalSettings.SysLabels.Item("SysLabel34")
            Case RecordTypeList.rtlFault
                LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels.Item("SysLabel42") & " " & oTaskDetails.RecordID.ToString & " - " & oGlobalSettings.SysLabels.Item("SysLabel40") & " " & intTaskID.ToString & "]"
                lblCustLabel1.Text = oGlobalSettings.SysLabels.Item("SysLabel42")
        End Select
        LiteralTitle.DataBind()
        ' Storing the ID here is what lets a postback find the task without the query string.
        hdnTaskID.Value = intTaskID.ToString

        lblCustLabel2.Text = oGlobalSettings.SysLabels.Item("SysLabel24")
        lblCustLabel3.Text = oGlobalSettings.SysLabels.Item("SysLabel25")
        lblCustLabel4.Text = oGlobalSettings.SysLabels.Item("SysLabel26")
        lblCustLabel5.Text = oGlobalSettings.SysLabels.Item("SysLabel27")
        lblCustLabel15.Text = oGlobalSettings.SysLabels.Item("SysLabel15")
        lblCustLabel16.Text = oGlobalSettings.SysLabels.Item("SysLabel16")
        lblCustLabel17.Text = oGlobalSettings.SysLabels.Item("SysLabel17")
        lblCustLabel18.Text = oGlobalSettings.SysLabels.Item("SysLabel18")
        lblCustLabel19.Text = oGlobalSettings.SysLabels.Item("SysLabel19")

        ' DataBind runs after every field and label is filled, so binding expressions see the
        ' final values.
        Me.Page.DataBind()

        ' At this point the attachment files have already been written into strExportFolder by
        ' BuildAttachmentLinks during the page build above.
        If blnExportZip Then

            Dim oConverter As New EvoPdf.HtmlToPdfConverter

            oConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"


            oConverter.PdfDocumentOptions.EmbedFonts = True
            ' JavaScript is off, so the PDF shows only the server-rendered HTML of the print view.
            ' Links in it stay clickable.
            oConverter.PdfDocumentOptions.LiveUrlsEnabled = True

            oConverter.JavaScriptEnabled = False

            oConverter.PdfDocumentInfo.AuthorName = "AlreRen Pty Ltd"
            oConverter.PdfDocumentInfo.CreatedDate = oDateFormatTools.DisplayFormat(Now(), True)
            oConverter.PdfDocumentInfo.Keywords = "belroLor" & ", Task Number " & intTaskID.ToString
            oConverter.PdfDocumentInfo.Subject = oTaskDetails.ActionTitle
            oConverter.PdfDocumentInfo.Title = oTaskDetails.ActionTitle

            oConverter.PdfDocumentOptions.TopMargin = 20
            oConverter.PdfDocumentOptions.RightMargin = 20
            oConverter.PdfDocumentOptions.BottomMargin = 20
            oConverter.PdfDocumentOptions.LeftMargin = 20

            Dim pdfBytes() As Byte

            Dim strWebpageHtml As String = String.Empty
            ' The query string is removed from the current URL and replaced. For example,
            ' ".../printaction.aspx?taskid=42&exportzip=1" becomes
            ' ".../printaction.aspx?printall=1&taskid=42". The fetched page has no exportzip flag,
            ' so it does not start another export.
            Dim strPrintURL As String = Replace(HttpContext.Current.Request.Url.AbsoluteUri, HttpContext.Current.Request.Url.Query, "", 1, -1, CompareMethod.Text) & "?printall=1&taskid=" & intTaskID.ToString
            Dim oPrintRequest As System.Net.WebRequest = System.Net.WebRequest.Create(strPrintURL)

            oPrintRequest.Method = "GET"
            oPrintRequest.PreAuthenticate = True

            ' The service account is used only when both the user name and the password are set;
            ' the domain is optional. Otherwise the process's default network credentials are
            ' sent.
            If oGlobalSettings.SysServiceUserName <> "" And oGlobalSettings.SysServicePassword <> "" Then
                oPrintRequest.UseDefaultCredentials = False

                If oGlobalSettings.SysServiceDomain <> "" Then
                    oPrintRequest.Credentials = New System.Net.NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword, oGlobalSettings.SysServiceDomain)
                Else
                    oPrintRequest.Credentials = New System.Net.NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword)

                End If
            Else
                oPrintRequest.UseDefaultCredentials = True
                oPrintRequest.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            End If
            Dim oPrintSR As System.IO.StreamReader
            ' The whole response is read as one string before conversion. A failed request throws
            ' here, so no PDF or zip is written.
            oPrintSR = New System.IO.StreamReader(oPrintRequest.GetResponse.GetResponseStream())
            strWebpageHtml = oPrintSR.ReadToEnd()

            oPrintSR.Close()

            ' The current page URL is the base, so relative image and stylesheet links in the
            ' fetched HTML resolve against this application.
            pdfBytes = oConverter.ConvertHtml(strWebpageHtml, HttpContext.Current.Request.Url.AbsoluteUri)

            ' The PDF goes into the same folder as the attachments, named like "Task - 42.pdf", so
            ' the zip step picks it up with them.
            If strExportFolder <> "" Then
                If Directory.Exists(strExportFolder) Then
                    Dim strPDFFile As String = strExportFolder & "\Task - " & intTaskID.ToString & ".pdf"
                    Dim oFileStream As FileStream = New FileStream(strPDFFile, FileMode.Create, FileAccess.Write)
                    Dim oBinaryWriter As BinaryWriter = New BinaryWriter(oFileStream)
                    oBinaryWriter.Write(pdfBytes, 0, pdfBytes.Length)
                    oBinaryWriter.Flush()
                    oBinaryWriter.Close()
                    oFileStream.Close()

                    ' The zip sits directly in the temp folder, named like "Task - 42.zip". It is
                    ' outside the export folder, which is deleted afterwards.
                    Dim strZipFileName As String = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") & "Task - " & intTaskID.ToString & ".zip"
                    ' An older zip for the same task is removed first, so files from a previous
                    ' export do not stay in the new archive.
                    If File.Exists(strZipFileName) Then File.Delete(strZipFileName)
                    Using zipper As New ZipFile(strZipFileName)

                        ' Only files one level down in subfolders are added, not deeper ones. The
                        ' archive is saved after every added file.
                        Dim strAllDirectories As String() = Directory.GetDirectories(strExportFolder)
                        For Each strDirectory As Object In strAllDirectories
                            Dim strFiles As String() = Directory.GetFiles(CStr(strDirectory))
                            For Each strFileName In strFiles
                                zipper.AddFile(strFileName)
                                zipper.Save()
                            Next
                        Next

                        ' Top-level files are added after the subfolder files; these include the
                        ' PDF and the attachments written by BuildAttachmentLinks.
                        Dim strDirFiles As String() = Directory.GetFiles(strExportFolder)
                        For Each strFileName In strDirFiles
                            zipper.AddFile(strFileName)
                            zipper.Save()
                        Next

                    End Using

                    ' The working folder and everything in it are removed recursively once the zip
                    ' is complete.
                    Directory.Delete(strExportFolder, True)

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns HTML for one audit section of a task, newest first. The log type picks the ActionID
    ''' filter and the div class. Each row gives one div with date, author, when, duration, format,
    ''' attachments, subject and message. Mail headers are added only for type 2.
    ''' </summary>
    Public Function Get_TaskAuditEntries(ByVal intTaskID As Integer, ByVal intLogType As Integer) As String

        Dim i As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strOutput As String = String.Empty
        Dim strActivityDetails As String = String.Empty

        Dim intActionCount As Integer = 0
        Dim strActionDate As String = String.Empty
        Dim strActionByName As String = String.Empty

        Dim intTimeWorked As Integer = 0
        Dim strPerformedOn As String = String.Empty
        Dim strMailFrom As String = String.Empty
        Dim strMailTo As String = String.Empty
        Dim strMailCc As String = String.Empty
        Dim strMailBcc As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim strLogDesc As String = String.Empty
        Dim strHTML As String = String.Empty
        Dim strActions As String = String.Empty

        Dim ds As DataSet = New DataSet
        Dim strDivClass As String = String.Empty
        strOutput = String.Empty

        ' Types 4 and 5 are reached through the ActivitySubTypeList values passed in Page_Load.
        Select Case intLogType

            Case 1
                strActions = "ActionID = 84" 'TaskComment for showing only comments
                strDivClass = "commentsBody"
            Case 2
                strActions = "(ActionID IN (74, 75, 76, 86, 87, 262, 266))" 'TaskEmail for showing only emails
                strDivClass = "correspondenceBody"
            Case 3
                strActions = "ActionID = 85" 'TaskConf
                strDivClass = "commentsBody"
            Case 4
                strActions = "ActionID = 88" 'TaskTel
                strDivClass = "commentsBody"
            Case 5
                strActions = "ActionID = 90" 'TaskResearch
                strDivClass = "commentsBody"
            Case Else
        End Select

        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)
        ' The author name comes from a subquery on tbl_Users. Rows with no matching user come back
        ' null and display as an empty name.
        strSQL = "SELECT ActionCount, ActionID, ActionDate, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_ActionAudit.UserID) ActionByName, PerformedOn, TimeWorked, Notes, MailFrom, MailTo, MailCc, MailBcc, Subject FROM tbl_ActionAudit WHERE " & strActions & " AND TaskID = " & intTaskID.ToString & " ORDER BY ActionDate DESC"
        ds = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        Dim intRecordCount As Integer = 0
        ' Null columns become empty strings or 0, except ActionCount, which becomes -1 so that
        ' BuildAttachmentLinks skips its query.
        For i = 0 To ds.Tables(0).Rows.Count - 1
            intRecordCount += 1

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("ActionByName")) Then
                strActionByName = ds.Tables(0).Rows(i).Item("ActionByName")
            Else
                strActionByName = ""
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i).Item("ActionDate")) Then
                strActionDate = oDateFormatTools.DisplayFormat(ds.Tables(0).Rows(i).Item("ActionDate"), True)
            Else
                strActionDate = ""
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i).Item("PerformedOn")) Then
                strPerformedOn = oDateFormatTools.DisplayFormat(ds.Tables(0).Rows(i).Item("PerformedOn"), True)
            Else
                strPerformedOn = ""
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i).Item("TimeWorked")) Then
                intTimeWorked = ds.Tables(0).Rows(i).Item("TimeWorked")
            Else
                intTimeWorked = 0
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i).Item("ActionCount")) Then
                intActionCount = ds.Tables(0).Rows(i).Item("ActionCount")
            Else
                intActionCount = -1
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("MailFrom")) Then
                strMailFrom = ds.Tables(0).Rows(i).Item("MailFrom")
            Else
                strMailFrom = ""
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("MailTo")) Then
                strMailTo = ds.Tables(0).Rows(i).Item("MailTo")
            Else
                strMailTo = ""
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("MailCc")) Then
                strMailCc = ds.Tables(0).Rows(i).Item("MailCc")
            Else
                strMailCc = ""
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("MailBcc")) Then
                strMailBcc = ds.Tables(0).Rows(i).Item("MailBcc")
            Else
                strMailBcc = ""
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("Subject")) Then
                strSubject = ds.Tables(0).Rows(i).Item("Subject")
            Else
                strSubject = ""
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i).Item("Notes")) Then
                strNotes = ds.Tables(0).Rows(i).Item("Notes")
            Else
                strNotes = ""
            End If

            ' With HTML checking on, bodies that are not HTML are escaped and carriage returns
            ' become <br />, and the row is labelled "Plain Text". In every other case, the body
            ' is treated as HTML and goes through ClientUtils.CheckForScript.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(strNotes) Then
                    strHTML = "Plain Text"
                    strNotes = oUtils.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strHTML = "HTML"
                End If
            Else
                strHTML = "HTML"
            End If
            If strHTML = "HTML" Then strNotes = ClientUtils.CheckForScript(strNotes)

            strLogDesc = ""
            ' Only the correspondence ActionIDs get a heading; every other ID leaves strLogDesc
            ' empty, and the heading span is left out.
            Select Case CInt(ds.Tables(0).Rows(i).Item("ActionID"))
                Case 74
                    strLogDesc = "Task Notification"
                Case 75
                    strLogDesc = "Task Escalation Notification"
                Case 76
                    strLogDesc = "Task Email Update"
                Case 86
                    strLogDesc = "Email Sent"
                Case 87
                    strLogDesc = "Fax Sent"
                Case 262
                    strLogDesc = "Task Update Parent"
                Case 266
                    strLogDesc = "Task Response To Owner"
                Case Else

            End Select

            ' A row whose ActionCount was null passes -1 here and shows "No Attachments". If
            ' blnExportZip is set, this call also writes that row's attachment files into the
            ' export folder.
            strActivityDetails = BuildAttachmentLinks(intActionCount)

            strOutput &= "<div style=""width:100%"" class=""" & strDivClass & """>"

            If strLogDesc <> "" Then
                strOutput &= "<span class=bold1>" & strLogDesc & "</span><br /><br />"
            End If

            strOutput &= "<span class=bold1>Date / Time:</span> " & strActionDate & "<br />" & _
                "<span class=bold1>Action By:</span> " & strActionByName & "<br />" & _
                "<span class=bold1>When:</span> " & strPerformedOn & "<br />" & _
                "<span class=bold1>Duration:</span> " & HHMMSS(intTimeWorked) & "<br />" & _
                "<span class=bold1>Format:</span> " & strHTML & "<br />" & _
                "<span class=bold1>Attachments:</span> " & strActivityDetails & "<br />"

            ' Mail addresses and the subject are HTML-encoded. The message body is not, because it
            ' was handled by the format step above.
            If intLogType = 2 Then
                strOutput &= "<span class=bold1>From:</span> " & HttpUtility.HtmlEncode(strMailFrom) & "<br />" & _
                    "<span class=bold1>To:</span> " & HttpUtility.HtmlEncode(strMailTo) & "<br />" & _
                    "<span class=bold1>Cc:</span> " & HttpUtility.HtmlEncode(strMailCc) & "<br />" & _
                    "<span class=bold1>Bcc:</span> " & HttpUtility.HtmlEncode(strMailBcc) & "<br />"
            End If

            strOutput &= "<span class=bold1>Subject:</span> " & HttpUtility.HtmlEncode(strSubject) & "<br />" & _
                "<span class=bold1>Message:</span><br /><br />" & strNotes & "<br />" & _
                "</div>" & _
                "<hr />"

        Next

        ds.Dispose()
        ds = Nothing
        oDB = Nothing

        ' An empty result replaces the whole section with a short message instead of returning an
        ' empty string.
        If intRecordCount = 0 Then
            strOutput = "<br>No records found<br><br>"
        End If

        Get_TaskAuditEntries = strOutput

    End Function

    ''' <summary>
    ''' Rows come in SeqNum order and include the FileObject content. The caller disposes the
    ''' DataSet.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet
        Dim strSQL As String = String.Empty

        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT TaskID, SeqNum, FileName, FileSize, FileObject, SiteID FROM tbl_ActionAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"

        Return oDB.ExecuteDataSet(CommandType.Text, strSQL)

    End Function

    ''' <summary>
    ''' Returns anchor HTML for every attachment of one action count, or "No Attachments". When
    ''' blnExportZip is set, it also writes each attachment's content into strExportFolder. Passing
    ''' -1 skips the query entirely.
    ''' </summary>
    Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String

        Dim strOutput As String = String.Empty
        Dim intTotalCount As Integer = 0
        Dim intTaskID As Integer = 0
        Dim i As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim strFileName As String = String.Empty
        Dim strFileSize As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty

        Dim ds As DataSet = New DataSet

        If intActionCount <> -1 Then

            ds.Clear()
            ds = GetAttachmentList(intActionCount)

            Dim strAttachmentFolder As String = String.Empty
            Dim strFullFileName As String = String.Empty
            For i = 0 To ds.Tables(0).Rows.Count - 1
                strFullFileName = ""
                If Not IsDBNull(ds.Tables(0).Rows(i).Item("TaskID")) Then
                    intTaskID = ds.Tables(0).Rows(i).Item("TaskID")
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i).Item("SeqNum")) Then
                    intSeqNum = CInt(ds.Tables(0).Rows(i).Item("SeqNum"))
                Else
                    intSeqNum = -1
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i).Item("FileSize")) Then
                    intFileSize = CInt(ds.Tables(0).Rows(i).Item("FileSize"))
                Else
                    intFileSize = 0
                End If
                strFileSize = ""
                ' For example, 1024 bytes shows "(1024 bytes)", and 1536 shows "(2 KB)", because
                ' CInt rounds 1.5 to the even number 2.
                If intFileSize <= 1024 Then
                    strFileSize = "(" & _
                        intFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & _
                        CInt(intFileSize / 1024).ToString & " KB)"
                End If

                If Not IsDBNull(ds.Tables(0).Rows(i).Item("SiteID")) Then
                    intSiteID = ds.Tables(0).Rows(i).Item("SiteID")
                    strSiteID = intSiteID.ToString
                Else
                    strSiteID = ""
                End If

                ' Rows with a null SeqNum or a null file name are skipped, since the link needs
                ' both.
                If intSeqNum <> -1 Then
                    If Not IsDBNull(ds.Tables(0).Rows(i).Item("Filename")) Then
                        strFileName = CStr(ds.Tables(0).Rows(i).Item("Filename"))
                        ' Apostrophes in the file name are turned into &#39; here, so the final
                        ' quote swap at the end only changes the markup's own attribute quotes.
                        strOutput &= ("<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/><a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=2&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "' target='_blank'>" & HttpUtility.HtmlEncode(strFileName).Replace("'", "&#39;") & "&nbsp;" & strFileSize & "</a>&nbsp;")
                        intTotalCount += 1

                        If blnExportZip Then
                            strAttachmentFolder = strExportFolder

                            If Not IsDBNull(ds.Tables(0).Rows(i).Item("FileObject")) Then
                                ' Only the name part of the stored file name is kept. Clashes in
                                ' the shared folder are resolved by prefixes. For "report.pdf"
                                ' with action count 500 and sequence 2, the name tries
                                ' "report.pdf", then "500_report.pdf", then "500_2_report.pdf".
                                strFileName = Path.GetFileName(strFileName)
                                strFullFileName = strAttachmentFolder & "\" & strFileName
                                If File.Exists(strFullFileName) Then
                                    strFullFileName = strAttachmentFolder & "\" & intActionCount.ToString & "_" & strFileName
                                    If File.Exists(strFullFileName) Then
                                        strFileName = strAttachmentFolder & "\" & intActionCount.ToString & "_" & intSeqNum.ToString & "_" & strFileName
                                    Else
                                        strFileName = strFullFileName
                                    End If
                                Else
                                    strFileName = strFullFileName
                                End If

                                ' The writer writes FileSize bytes from the start of the stored
                                ' content. The Finally block closes the writer and stream even
                                ' when the write throws.
                                Dim oFileStream As FileStream = New FileStream(strFileName, FileMode.OpenOrCreate, FileAccess.Write)
                                Dim oBinaryWriter As BinaryWriter = New BinaryWriter(oFileStream)
                                Try
                                    Dim longFileSize As Long
                                    longFileSize = intFileSize
                                    Dim strTempBuff() As Byte
                                    strTempBuff = ds.Tables(0).Rows(i).Item("FileObject")
                                    oBinaryWriter.Write(strTempBuff, 0, longFileSize)
                                    oBinaryWriter.Flush()
                                Finally
                                    oBinaryWriter.Close()
                                    oFileStream.Close()
                                End Try
                            End If
                        End If
                    End If
                End If
            Next

        End If

        ds.Dispose()
        ds = Nothing

        If strOutput = "" Then
            strOutput = "No Attachments"
        Else
            ' Every single quote in the markup becomes a double quote, so the attributes end up
            ' double-quoted.
            strOutput = Replace(strOutput, "'", """")
        End If

        Return strOutput

    End Function

    ''' <summary>
    ''' Returns the ActionCount of the row the server returns first among rows with ActionID 83 for
    ''' the task. The query has no ORDER BY. The result is 0 when there is no such row or the value
    ''' is null. Page_Load treats 0 as having no attachments.
    ''' </summary>
    Public Function GetActionCount(ByVal intTaskID As Integer) As Integer

        Dim strSQL As String = String.Empty
        Dim intActionCount As Integer = 0
        intActionCount = 0

        Dim oDB As New SqlDatabase(strConnect)
        strSQL = "SELECT ActionCount FROM tbl_ActionAudit WHERE TaskID = " & intTaskID.ToString & " AND ActionID = 83"

        Dim dr As SqlDataReader
        dr = CType(oDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If dr.Read Then
            If Not IsDBNull(dr.Item("ActionCount")) Then
                intActionCount = CInt(dr.Item("ActionCount"))
            End If
        End If

        dr.Close()
        dr = Nothing


        GetActionCount = intActionCount

    End Function

    ''' <summary>
    ''' Response.Redirect ends the current request, so callers rely on no code after the call
    ''' running.
    ''' </summary>
    Public Sub DenyUser()
        Response.Redirect("denied.aspx")
    End Sub


    ''' <summary>
    ''' Formats a number of seconds as hours, minutes and seconds. Minutes and seconds are padded to
    ''' two digits; hours are not padded, so 36000 gives "10:00:00" and 59 gives "0:00:59".
    ''' </summary>
    Public Function HHMMSS(ByVal intTime As Integer) As String

        Dim intHours As Integer = 0
        Dim intMinutes As Integer = 0
        Dim intSeconds As Integer = 0
        ' Floor makes each unit take only whole parts. For 3725, the hours are 1, the minutes are
        ' floor(125 / 60) = 2 and the seconds are 5.
        intHours = Math.Floor(intTime / 3600)
        intMinutes = Math.Floor((intTime - (intHours * 3600)) / 60)
        intSeconds = intTime - (intHours * 3600) - (intMinutes * 60)

        HHMMSS = intHours.ToString & ":" & intMinutes.ToString("00") & ":" & intSeconds.ToString("00")

    End Function

End Class
