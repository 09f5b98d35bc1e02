' Renders a printable view of one call: it checks access, loads the call and billing details,
' formats dates and durations, and builds HTML blocks for each audit category whose checkbox is
' ticked, each with attachment links. The audit and attachment helpers run their own SQL and
' return markup that Page_Load assigns to labels before Page.DataBind. When exportzip=1 is passed,
' Page_Load first creates a per-user, per-call temp folder, so that every BuildAttachmentLinks
' call in the same request also writes the attachment bytes there. It then fetches its own
' printall view over HTTP, converts that HTML to a PDF in the folder, zips the folder's contents
' and deletes the folder.
Imports AlreRen.belroLor.Library
Imports EvoPdf
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports System.Net
Imports Ionic.Zip
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class printcall
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read straight from configuration and used by the direct SQL helpers and DateFormatTools,
    ''' while the helper objects get oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Region and logo are copied from global settings at the start of Page_Load; intRegion later
    ''' drives how DateFormatTools formats dates.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty

    ''' <summary>
    ''' Display strings filled by Page_Load before Page.DataBind and exposed through the public
    ''' properties below.
    ''' </summary>
    Dim strDateEntered As String = String.Empty
    Dim strDueDate As String = String.Empty
    Dim strEstSolDate As String = String.Empty
    Dim oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Stays empty unless the billing charge type is 1, in which case it becomes "No Charge".
    ''' </summary>
    Dim strChargeType As String = String.Empty
    Dim strEstimate As String = String.Empty
    Dim strCumulative As String = String.Empty
    Dim strCumulativeAudit As String = String.Empty
    ''' <summary>
    ''' Export state: set in Page_Load before any attachment links are built, because
    ''' BuildAttachmentLinks checks these fields to decide whether to write attachment files to
    ''' disk.
    ''' </summary>
    Dim blnExportZip As Boolean = False
    ''' <summary>
    ''' Full path of the per-call export folder; stays empty outside export mode.
    ''' </summary>
    Dim strExportFolder As String = String.Empty

    Public oGlobalSettings As New GlobalSettings
    Public oCallDetails As New CallDetails
    Public oBillingDetails As New BillingDetails1
    ''' <summary>
    ''' Created in Page_Load once the connection string is known, rather than at declaration like
    ''' the other helpers.
    ''' </summary>
    Public oDateFormatTools As DateFormatTools
    Public oUtils As New utils1

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        'NOTE: The following procedure is required by the ASP.NET Web Form Designer
        'Do not modify it using the code editor.
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the ASP.NET Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' These properties only wrap the fields above; their values are meaningful only after
    ''' Page_Load has filled them for a non-zero call id.
    ''' </summary>
    Public Property DateEntered() As String
        Get
            Return strDateEntered
        End Get
        Set(ByVal Value As String)
            strDateEntered = Value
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

    Public Property EstSolDate() As String
        Get
            Return strEstSolDate
        End Get
        Set(ByVal Value As String)
            strEstSolDate = Value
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

    Public Property CumulativeAudit() As String
        Get
            Return strCumulativeAudit
        End Get
        Set(ByVal Value As String)
            strCumulativeAudit = Value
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
    ''' Order matters here: security is checked first, then the call id is resolved, then the
    ''' details and audit sections are built and bound, and only after binding does the optional PDF
    ''' and zip export run.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intAudit As Integer = 0, intCallID As Integer = 0, intCount As Integer = 0

        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1

        oCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        oBillingDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        intCallID = 0

        ' Response.Redirect ends the response by default, so a user who fails the general check
        ' never reaches the call lookup below.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("denied.aspx")
        End If

        oDateFormatTools = New DateFormatTools(strConnect)

        ' On first load the call id comes from the query string; on postback it comes from the
        ' hidden txtCallID field written at the end of the detail block. A non-numeric value
        ' leaves intCallID at 0, which skips the whole detail block.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("callid")) Then
                intCallID = CInt(Request.QueryString("callid"))
                ' CheckCall returning 0 for this user transfers to the denied page before any call
                ' data is loaded.
                intAudit = oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                If intAudit = 0 Then Server.Transfer("denied.aspx")
            End If
            ' Global settings pre-tick these boxes only on first load; on postback the posted
            ' checkbox state is used instead.
            If oGlobalSettings.ShowCallComments = True Then cboxComments.Checked = True
            If oGlobalSettings.ShowCorrespondenceHistory = True Then cboxCorresepondence.Checked = True
            ' The access audit is recorded only on first load, so postbacks that change the
            ' checkboxes do not add entries.
            If oGlobalSettings.UserAccessAudit = True Then oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intCallID, -1, 0, 0, "")
        Else
            If IsNumeric(txtCallID.Value) Then
                intCallID = CInt(txtCallID.Value)
                intAudit = oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                If intAudit = 0 Then Server.Transfer("denied.aspx")
            End If
        End If

        ' For call 42, the title reads "<SysLabel1> Details [ <SysLabel2> 42 ]" using the
        ' configured labels.
        LiteralTitle.Text = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Details [ " & CStr(oGlobalSettings.SysLabels("SysLabel2")) & " " & intCallID.ToString & " ]"
        LiteralTitle.DataBind()

        ' With no logo configured, the image control is disabled instead of given an empty URL.
        If strCorporateLogo1 <> "" Then
            imgCorporateLogo1.ImageUrl = strCorporateLogo1
        Else
            imgCorporateLogo1.Enabled = False
        End If

        If intCallID <> 0 Then
            ' printall=1 forces comments and correspondence on and hides every option and button,
            ' leaving only content. The export step below requests this same page with printall=1
            ' to get the HTML it turns into a PDF.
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

            'Export all Bookmark
            If IsNumeric(Request.QueryString("exportzip")) Then
                ' Export mode must be set here, before the attachment and audit sections below are
                ' built, or no attachment files would reach the folder.
                If CInt(Request.QueryString("exportzip")) = 1 Then
                    blnExportZip = True
                    strExportFolder = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = (Len(oGlobalSettings.TempFolder) - 1), "", "\") & Replace(oSecurityCheck.UserDetails.Username, "\", "_", , , CompareMethod.Text).ToUpper & "-" & intCallID.ToString
                    ' The folder is reused if it already exists; it is removed only after the zip
                    ' is built.
                    If Not Directory.Exists(strExportFolder) Then Directory.CreateDirectory(strExportFolder)
                End If
            End If

            ' Billing details are loaded only when the call itself loads; otherwise the estimate,
            ' cumulative and charge-type strings stay empty.
            oCallDetails.CallID = intCallID
            If oCallDetails.GetCallDetails Then
                oBillingDetails.CallID = intCallID
                oBillingDetails.GetBillingDetails()
                ' Billing times are passed to HHMMSS, which treats them as seconds, giving h:mm:ss
                ' strings.
                strEstimate = HHMMSS(oBillingDetails.EstimatedTime)
                strCumulative = HHMMSS(oBillingDetails.CumulativeTime)
                strCumulativeAudit = HHMMSS(oBillingDetails.CumulativeAuditTime)
                If oBillingDetails.ChargeType = 1 Then strChargeType = "No Charge"
            End If

            ' When body checking is on, description and solution text that is not detected as HTML
            ' is escaped and carriage returns become line breaks. Text already detected as HTML is
            ' left unchanged.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oCallDetails.Description) Then
                    oCallDetails.Description = oUtils.ConvertToSpecialChars(oCallDetails.Description)
                    oCallDetails.Description = Replace(oCallDetails.Description, vbCr, "<br>")
                End If

                If Not oUtils.HTMLCheck(oCallDetails.Solution) Then
                    oCallDetails.Solution = oUtils.ConvertToSpecialChars(oCallDetails.Solution)
                    oCallDetails.Solution = Replace(oCallDetails.Solution, vbCr, "<br>")
                End If
            End If

            oDateFormatTools.Region = intRegion
            strDateEntered = oDateFormatTools.DisplayFormat(oCallDetails.DateEntered, True)
            strDueDate = oDateFormatTools.DisplayFormat(oCallDetails.DueDate, True)

            ' Date.MinValue marks a missing estimated solution date, shown as blank instead of
            ' being formatted.
            If oCallDetails.EstSolDate = Date.MinValue Then
                strEstSolDate = ""
            Else
                strEstSolDate = oDateFormatTools.DisplayFormat(oCallDetails.EstSolDate, True)
            End If

            ' Call-level attachments hang off a single audit action found by GetActionCount. A
            ' result of 0 means no such action, so no attachment lookup is run.
            intCount = GetActionCount(intCallID)
            If intCount <> 0 Then
                ltCallAttachments.Text = BuildAttachmentLinks(intCount)
            Else
                ltCallAttachments.Text = "No Attachments"
            End If


            ' Each ticked checkbox maps to a log type for Get_CallAuditEntries: comments 1,
            ' correspondence 2, confidential comments 3, and tel/meetings 4 and 5 together. An
            ' unticked box only hides its table, so no query runs for it.
            If cboxComments.Checked Then
                lblLabel1.Text = Get_CallAuditEntries(intCallID, 1)
                tblTable1.Visible = True
            Else
                tblTable1.Visible = False
            End If

            If cboxConfComments.Checked Then
                lblLabel3.Text = Get_CallAuditEntries(intCallID, 3)
                tblTable3.Visible = True
            Else
                tblTable3.Visible = False
            End If


            If cboxCorresepondence.Checked Then
                lblLabel2.Text = Get_CallAuditEntries(intCallID, 2)
                tblTable2.Visible = True
            Else
                tblTable2.Visible = False
            End If

            If cboxTelMeetings.Checked Then
                lblLabel4.Text = Get_CallAuditEntries(intCallID, 4)
                lblLabel5.Text = Get_CallAuditEntries(intCallID, 5)
                tblTable4.Visible = True
                tblTable5.Visible = True
            Else
                tblTable4.Visible = False
                tblTable5.Visible = False
            End If

            ' Storing the id in the hidden field lets a postback reload the same call through the
            ' postback branch above.
            txtCallID.Value = intCallID.ToString

        End If

        ' Custom labels are set on every request, including when no call id was found.
        lblCustLabel1.Text = CStr(oGlobalSettings.SysLabels("SysLabel1"))
        lblCustLabel2.Text = CStr(oGlobalSettings.SysLabels("SysLabel2"))
        lblCustLabel3.Text = CStr(oGlobalSettings.SysLabels("SysLabel3"))
        lblCustLabel4.Text = CStr(oGlobalSettings.SysLabels("SysLabel4"))
        lblCustLabel5.Text = CStr(oGlobalSettings.SysLabels("SysLabel5"))
        lblCustLabel6.Text = CStr(oGlobalSettings.SysLabels("SysLabel6"))
        lblCustLabel7.Text = CStr(oGlobalSettings.SysLabels("SysLabel7"))
        lblCustLabel8.Text = CStr(oGlobalSettings.SysLabels("SysLabel8"))
        lblCustLabel9.Text = CStr(oGlobalSettings.SysLabels("SysLabel9"))
        lblCustLabel10.Text = CStr(oGlobalSettings.SysLabels("SysLabel10"))
        lblCustLabel11.Text = CStr(oGlobalSettings.SysLabels("SysLabel11"))
        lblCustLabel12.Text = CStr(oGlobalSettings.SysLabels("SysLabel12"))
        lblCustLabel13.Text = CStr(oGlobalSettings.SysLabels("SysLabel13"))
        lblCustLabel14.Text = CStr(oGlobalSettings.SysLabels("SysLabel14"))
        lblCustLabel15.Text = CStr(oGlobalSettings.SysLabels("SysLabel15"))
        lblCustLabel16.Text = CStr(oGlobalSettings.SysLabels("SysLabel16"))
        lblCustLabel17.Text = CStr(oGlobalSettings.SysLabels("SysLabel17"))
        lblCustLabel18.Text = CStr(oGlobalSettings.SysLabels("SysLabel18"))
        lblCustLabel19.Text = CStr(oGlobalSettings.SysLabels("SysLabel19"))
        lblCustLabel20.Text = CStr(oGlobalSettings.SysLabels("SysLabel15"))
        lblCustLabel21.Text = CStr(oGlobalSettings.SysLabels("SysLabel16"))
        lblCustLabel22.Text = CStr(oGlobalSettings.SysLabels("SysLabel17"))
        lblCustLabel23.Text = CStr(oGlobalSettings.SysLabels("SysLabel18"))
        lblCustLabel24.Text = CStr(oGlobalSettings.SysLabels("SysLabel19"))

        ' DataBind runs after all the fields and label texts above are set, so binding sees their
        ' final values.
        Page.DataBind()

        ' Export runs after the page's own content is built, so any attachments for the rendered
        ' sections are already in the folder.
        If blnExportZip Then
            'DÚpose le zip
            Dim oToPDF As HtmlToPdfConverter = New HtmlToPdfConverter()
            oToPDF.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"

            ' Enable embedding True Type fonts
            oToPDF.PdfDocumentOptions.EmbedFonts = True

            ' Enable live links in the PDF
            oToPDF.PdfDocumentOptions.LiveUrlsEnabled = True

            oToPDF.JavaScriptEnabled = False

            'Set some informations about the result pdf
            oToPDF.PdfDocumentInfo.AuthorName = "AlreRen Pty Ltd"
            oToPDF.PdfDocumentInfo.CreatedDate = CDate(oDateFormatTools.DisplayFormat(Now, True))
            oToPDF.PdfDocumentInfo.Keywords = CStr("belroLor, " & oGlobalSettings.SysLabels("SysLabel2") & intCallID.ToString)
            oToPDF.PdfDocumentInfo.Subject = oCallDetails.Problem
            oToPDF.PdfDocumentInfo.Title = oCallDetails.Problem

            ' Set the PDF page top margin
            oToPDF.PdfDocumentOptions.TopMargin = 20

            ' Set the PDF page right margin
            oToPDF.PdfDocumentOptions.RightMargin = 20

            ' Set the PDF page bottom margin
            oToPDF.PdfDocumentOptions.BottomMargin = 20

            ' Set the PDF page left margin
            oToPDF.PdfDocumentOptions.LeftMargin = 20

            Dim binaryPdf As Byte()                'For providing pdf file data here

            Dim respStr As String = String.Empty
            ' The page's own URL has its query removed and the print-all parameters added. For
            ' example, ".../printcall.aspx?callid=42&exportzip=1" becomes
            ' ".../printcall.aspx?printall=1&callid=42". Because exportzip is not passed on, the
            ' nested request does not export again.
            Dim objRequest As WebRequest = WebRequest.Create((Replace(HttpContext.Current.Request.Url.AbsoluteUri, HttpContext.Current.Request.Url.Query, "", , , CompareMethod.Text)) + "?printall=1&callid=" + intCallID.ToString())
            objRequest.Method = "GET"
            objRequest.PreAuthenticate = True
            ' Under forms authentication the print view is read with the user's sign-in ticket.
            If Request.Cookies(Security.FormsAuthentication.FormsCookieName) IsNot Nothing Then
                ' The forms cookie is scoped to "/" on the current host so the nested request is
                ' sent with it.
                CType(objRequest, HttpWebRequest).CookieContainer = New CookieContainer
                CType(objRequest, HttpWebRequest).CookieContainer.Add(New Cookie(Security.FormsAuthentication.FormsCookieName, Request.Cookies(Security.FormsAuthentication.FormsCookieName).Value, "/", Request.Url.Host))
            End If

            ' A configured service account is used only when both username and password are
            ' non-empty, with the domain added if one is set. Otherwise the application's default
            ' network credentials are sent.
            If oGlobalSettings.SysServiceUserName <> "" And oGlobalSettings.SysServicePassword <> "" Then
                objRequest.UseDefaultCredentials = False
                If oGlobalSettings.SysServiceDomain <> "" Then
                    objRequest.Credentials = New NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword, oGlobalSettings.SysServiceDomain)
                Else
                    objRequest.Credentials = New NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword)
                End If
            Else
                objRequest.UseDefaultCredentials = True
                objRequest.Credentials = CredentialCache.DefaultNetworkCredentials
            End If

            ' The whole print-view response is read into a string; a failing HTTP status surfaces
            ' as an exception from GetResponse.
            Dim objReader As New StreamReader(objRequest.GetResponse().GetResponseStream())

            respStr = objReader.ReadToEnd()
            objReader.Close()


            ' Convert the HTML page given by an URL to a PDF document in a memory buffer
            binaryPdf = oToPDF.ConvertHtml(respStr, HttpContext.Current.Request.Url.AbsoluteUri)

            ' The PDF, the zip and the folder cleanup all depend on the export folder still
            ' existing.
            If strExportFolder <> "" AndAlso Directory.Exists(strExportFolder) Then
                ' The PDF is named from the first system label and the call id, for example
                ' "<SysLabel1> - 42.pdf", inside the export folder.
                Dim path As String = CStr(strExportFolder & "\" & oGlobalSettings.SysLabels("SysLabel1") & " - " & intCallID.ToString & ".pdf")
                'Write the PDF document buffer to disk
                Dim fs As FileStream = New FileStream(path, FileMode.Create, FileAccess.Write)
                Dim binaryWriter As BinaryWriter = New BinaryWriter(fs)
                binaryWriter.Write(binaryPdf, 0, binaryPdf.Length)
                binaryWriter.Flush()
                binaryWriter.Close()
                fs.Close()

                ' The zip goes in the temp folder root, not in the export folder, so it survives
                ' the recursive delete below. The same trailing-backslash rule as the export
                ' folder applies.
                Dim strZipFile As String = CStr(oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = (Len(oGlobalSettings.TempFolder) - 1), "", "\") & oGlobalSettings.SysLabels("SysLabel1") & " - " & intCallID.ToString & ".zip")
                ' An older zip for the same call is deleted first so the archive is built fresh.
                If File.Exists(strZipFile) Then File.Delete(strZipFile)
                Using zip As ZipFile = New ZipFile(strZipFile)

                    Dim iFile As Object

                    ' Only the folder's immediate subdirectories are scanned, one level deep,
                    ' followed by the files at the top level. The archive is saved after each
                    ' added file.
                    Dim strDirectories() As String = Directory.GetDirectories(strExportFolder)
                    For Each iDirectory As Object In strDirectories
                        Dim strFiles() As String = Directory.GetFiles(CStr(iDirectory))

                        For Each iFile In strFiles
                            zip.AddFile(CStr(iFile))
                            zip.Save()
                        Next
                    Next

                    For Each iFile In Directory.GetFiles(strExportFolder)
                        zip.AddFile(CStr(iFile))
                        zip.Save()
                    Next
                End Using

                ' The recursive delete removes the PDF and every exported attachment, leaving the
                ' zip as the only output.
                Directory.Delete(strExportFolder, True)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds one HTML block per audit row of the given log type for the call, newest first, and
    ''' returns them joined. If no row matches, it returns a "No records found" message. Log types 1
    ''' to 5 each select a fixed ActionID filter and CSS class; only type 2 adds mail headers.
    ''' </summary>
    Public Function Get_CallAuditEntries(ByVal intCallID As Integer, ByVal intLogType As Integer) As String

        Dim intNoOfRows As Integer = 0, strSelect As String = String.Empty

        Dim strHTML As String, strHTMLTemp As String, strActionType As String, strAttach As String
        strHTML = String.Empty

        Dim intActionCount As Integer = 0, intTimeWorked As Integer = 0
        Dim strActionBy As String = String.Empty, strActionDate As String = String.Empty, strPerformedDate As String = String.Empty
        Dim strFormat As String = String.Empty, strNotes As String = String.Empty, strFrom As String = String.Empty, strTo As String = String.Empty, strCc As String = String.Empty, strBcc As String = String.Empty, strSubject As String = String.Empty
        Dim strWhere As String = String.Empty

        Dim dsTemp As New DataSet, strDivClass As String = String.Empty
        strHTML = String.Empty

        ' Type 2 is the only multi-action filter; its ActionIDs match the action type captions
        ' assigned further down.
        Select Case intLogType
            Case 1
                strWhere = "ActionID = 14"
                strDivClass = "commentsBody"

            Case 2
                strWhere = "(ActionID IN (15, 16, 18, 19, 21, 22, 26, 80))"
                strDivClass = "correspondenceBody"

            Case 3
                strWhere = "ActionID = 78"
                strDivClass = "commentsBody"

            Case 4
                strWhere = "ActionID = 79"
                strDivClass = "commentsBody"

            Case 5
                strWhere = "ActionID = 89"
                strDivClass = "commentsBody"

        End Select

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        ' The user's full name comes from a correlated subquery, so a missing user yields NULL,
        ' which is shown as an empty "Action By".
        strSelect = "SELECT ActionCount, ActionID, ActionDate, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_CallAudit.UserID) ActionByName, PerformedOn, TimeWorked, Notes, MailFrom, MailTo, MailCc, MailBcc, Subject FROM tbl_CallAudit WHERE " & strWhere & " AND CallID = " & intCallID.ToString & " ORDER BY ActionDate DESC"
        dsTemp = db.ExecuteDataSet(CommandType.Text, strSelect)


        intNoOfRows = 0

        For intCount As Integer = 0 To dsTemp.Tables(0).Rows.Count - 1
            intNoOfRows = intNoOfRows + 1

            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("ActionByName")) Then
                strActionBy = CStr(dsTemp.Tables(0).Rows(intCount)("ActionByName"))
            Else
                strActionBy = ""
            End If

            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("ActionDate")) Then
                strActionDate = oDateFormatTools.DisplayFormat(CDate(dsTemp.Tables(0).Rows(intCount)("ActionDate")), True)
            Else
                strActionDate = ""
            End If

            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("PerformedOn")) Then
                strPerformedDate = oDateFormatTools.DisplayFormat(CDate(dsTemp.Tables(0).Rows(intCount)("PerformedOn")), True)
            Else
                strPerformedDate = ""
            End If

            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("TimeWorked")) Then
                intTimeWorked = CInt(dsTemp.Tables(0).Rows(intCount)("TimeWorked"))
            Else
                intTimeWorked = 0
            End If

            ' A NULL ActionCount becomes -1, which BuildAttachmentLinks treats as having no
            ' attachments to look up.
            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("ActionCount")) Then
                intActionCount = CInt(dsTemp.Tables(0).Rows(intCount)("ActionCount"))
            Else
                intActionCount = -1
            End If

            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("MailFrom")) Then strFrom = CStr(dsTemp.Tables(0).Rows(intCount)("MailFrom")) Else strFrom = ""
            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("MailTo")) Then strTo = CStr(dsTemp.Tables(0).Rows(intCount)("MailTo")) Else strTo = ""
            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("MailCc")) Then strCc = CStr(dsTemp.Tables(0).Rows(intCount)("MailCc")) Else strCc = ""
            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("MailBcc")) Then strBcc = CStr(dsTemp.Tables(0).Rows(intCount)("MailBcc")) Else strBcc = ""
            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("Subject")) Then strSubject = CStr(dsTemp.Tables(0).Rows(intCount)("Subject")) Else strSubject = ""
            If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("Notes")) Then strNotes = CStr(dsTemp.Tables(0).Rows(intCount)("Notes")) Else strNotes = ""

            ' Notes are labelled "Plain Text" only when body checking is on and no HTML is
            ' detected; those notes are escaped and carriage returns become line breaks. All other
            ' notes are labelled "HTML" and passed through ClientUtils.CheckForScript before
            ' output.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(strNotes) Then
                    strFormat = "Plain Text"
                    strNotes = oUtils.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strFormat = "HTML"
                End If
            Else
                strFormat = "HTML"
            End If
            If strFormat = "HTML" Then strNotes = ClientUtils.CheckForScript(strNotes)

            strActionType = ""

            ' Only the correspondence ActionIDs get a caption; other rows keep an empty caption
            ' and skip the heading line.
            Select Case CInt(dsTemp.Tables(0).Rows(intCount)("ActionID"))
                Case 15
                    strActionType = "Response To Requestor(s)"
                Case 16
                    strActionType = "Resolve And Close"
                Case 18
                    strActionType = "Email Update (Opened " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & ")"
                Case 19
                    strActionType = "Email Update"
                Case 21
                    strActionType = "Open Confirmation"
                Case 22
                    strActionType = "Closed Confirmation"
                Case 26
                    strActionType = "Email Sent"
                Case 80
                    strActionType = "Fax Sent"
            End Select

            ' In export mode this call also writes the row's attachments to the export folder.
            strAttach = BuildAttachmentLinks(intActionCount)
            strHTMLTemp = "<div style=""width:100%"" class=""" & strDivClass & """>"

            If strActionType <> "" Then
                strHTMLTemp = strHTMLTemp & "<span class=bold1>" & strActionType & "</span><br /><br />"
            End If

            strHTMLTemp = strHTMLTemp & "<span class=bold1>Date / Time:</span> " & strActionDate & "<br /><span class=bold1>Action By:</span> " & strActionBy & "<br /><span class=bold1>When:</span> " & strPerformedDate & "<br /><span class=bold1>Duration:</span> " & HHMMSS(intTimeWorked) & "<br /><span class=bold1>Format:</span> " & strFormat & "<br /><span class=bold1>Attachments:</span> " & strAttach & "<br />"

            ' Mail headers appear only for correspondence and are HTML-encoded; the subject is
            ' encoded too, while the notes go out as prepared above.
            If intLogType = 2 Then
                strHTMLTemp = strHTMLTemp & "<span class=bold1>From:</span> " & HttpUtility.HtmlEncode(strFrom) & "<br /><span class=bold1>To:</span> " & HttpUtility.HtmlEncode(strTo) & "<br /><span class=bold1>Cc:</span> " & HttpUtility.HtmlEncode(strCc) & "<br /><span class=bold1>Bcc:</span> " & HttpUtility.HtmlEncode(strBcc) & "<br />"
            End If

            strHTMLTemp = strHTMLTemp & "<span class=bold1>Subject:</span> " & HttpUtility.HtmlEncode(strSubject) & "<br /><span class=bold1>Message:</span><br /><br />" & strNotes & "<br /></div><hr />"

            strHTML = strHTML & strHTMLTemp
        Next

        dsTemp.Dispose()
        dsTemp = Nothing
        db = Nothing

        ' intNoOfRows counts the rows looped over, so zero means the query returned nothing.
        If intNoOfRows = 0 Then strHTML = "<br>No records found<br><br>"

        Return strHTML

    End Function

    ''' <summary>
    ''' Returns every attachment row for one audit action, ordered by sequence number, including the
    ''' stored file bytes in FileObject.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet

        Dim strSelect As String = String.Empty
        Dim dsTemp As New DataSet

        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSelect = "SELECT SeqNum, FileName, FileSize, FileObject, SiteID FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
        Return db.ExecuteDataSet(CommandType.Text, strSelect)

    End Function

    ''' <summary>
    ''' Builds the HTML links to getattachment.aspx for one audit action's attachments, or "No
    ''' Attachments" when there are none. In export mode it also writes each attachment's stored
    ''' bytes into the export folder. Rows with a NULL sequence number or file name get neither a
    ''' link nor a file.
    ''' </summary>
    Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String

        Dim strReturn As String = String.Empty, strFileName As String = String.Empty, intNoOfAttach As Integer = 0, intSeqNum As Integer = 0
        Dim strFileSize As String = String.Empty, intFileSize As Integer = 0, intSiteID As Integer = 0, strSiteID As String = String.Empty, intCount As Integer = 0

        Dim dsTemp As New DataSet

        ' -1 is the value callers pass for a missing ActionCount; it skips the query entirely.
        If intActionCount <> -1 Then
            dsTemp.Clear()
            dsTemp = GetAttachmentList(intActionCount)

            Dim strFolderPath As String = String.Empty, strAttachmentPath As String = String.Empty

            For intCount = 0 To dsTemp.Tables(0).Rows.Count - 1
                strAttachmentPath = ""

                If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("SeqNum")) Then intSeqNum = CInt(dsTemp.Tables(0).Rows(intCount)("SeqNum")) Else intSeqNum = -1

                If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("FileSize")) Then
                    intFileSize = CInt(dsTemp.Tables(0).Rows(intCount)("FileSize"))
                Else
                    intFileSize = 0
                End If

                strFileSize = ""

                ' Sizes up to 1024 are shown in bytes and larger ones in KB, rounded by CInt,
                ' which rounds halves to even. For example, 1024 gives "(1024 bytes)", 1536 gives
                ' "(2 KB)" and 2560 also gives "(2 KB)".
                If intFileSize <= 1024 Then
                    strFileSize = "(" & intFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & CInt(intFileSize / 1024).ToString & " KB)"
                End If

                If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("SiteID")) Then
                    intSiteID = CInt(dsTemp.Tables(0).Rows(intCount)("SiteID"))
                    strSiteID = intSiteID.ToString
                Else
                    strSiteID = ""
                End If

                ' The link passes site id, record type 1, action count and sequence number; only
                ' the file name shown in the link is HTML-encoded.
                If intSeqNum <> -1 AndAlso Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("Filename")) Then
                    strFileName = CStr(dsTemp.Tables(0).Rows(intCount)("Filename"))

                    strReturn = strReturn + "<img src=""images/attach1.png"" width=""15"" height=""16"" border=""0"" alt=""Click to view attachment, right-click to save"" hspace=""2"" vspace=""0""/><a href=""getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=1&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & """ target=""_blank"">" & HttpUtility.HtmlEncode(strFileName) & "&nbsp;" & strFileSize & "</a>&nbsp;"

                    intNoOfAttach = intNoOfAttach + 1

                    ' Only rows that actually hold FileObject bytes are written; a row with a link
                    ' but no stored bytes produces no file.
                    If blnExportZip Then
                        strFolderPath = strExportFolder
                        If Not IsDBNull(dsTemp.Tables(0).Rows(intCount)("FileObject")) Then
                            ' Only the final name part of the stored file name is kept, so the
                            ' file is written directly into the export folder.
                            strFileName = System.IO.Path.GetFileName(strFileName)
                            strAttachmentPath = strFolderPath & "\" & strFileName
                            ' Name clashes in the shared folder are resolved in steps. For
                            ' example, "a.txt" is tried first, then "<actionCount>_a.txt", then
                            ' "<actionCount>_<seqNum>_a.txt", which is used without a further
                            ' check.
                            If File.Exists(strAttachmentPath) Then
                                strAttachmentPath = strFolderPath & "\" & intActionCount.ToString & "_" & strFileName
                                If File.Exists(strAttachmentPath) Then
                                    strFileName = strFolderPath & "\" & intActionCount.ToString & "_" & intSeqNum.ToString & "_" & strFileName
                                Else
                                    strFileName = strAttachmentPath
                                End If
                            Else
                                strFileName = strAttachmentPath
                            End If

                            Dim fs As FileStream = New FileStream(strFileName, FileMode.OpenOrCreate, FileAccess.Write)
                            Dim binaryWriter As BinaryWriter = New BinaryWriter(fs)
                            Try

                                Dim iFileSize As Long = intFileSize
                                Dim ByteData As Byte() = CType(dsTemp.Tables(0).Rows(intCount)("FileObject"), Byte())

                                ' The write length comes from the FileSize column, not from the
                                ' byte array, so a NULL FileSize (treated as 0) writes an empty
                                ' file.
                                binaryWriter.Write(ByteData, 0, CInt(iFileSize))

                                binaryWriter.Flush()
                            Finally
                                binaryWriter.Close()
                                fs.Close()
                            End Try
                        End If
                    End If
                End If
            Next
        End If

        dsTemp.Dispose()
        dsTemp = Nothing

        If strReturn = "" Then
            strReturn = "No Attachments"
        Else
            ' Any apostrophes in the assembled link markup are turned into double quotes before it
            ' is returned.
            strReturn = Replace(strReturn, "'", Chr(34))
        End If

        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the ActionCount of the first audit row for the call with ActionID 20, 268 or 271, or
    ''' 0 when there is no such row or its value is NULL. No ordering is set, so if several rows
    ''' match, the one returned is whichever the server reads first.
    ''' </summary>
    Public Function GetActionCount(ByVal intCallID As Integer) As Integer

        Dim strSelect As String = String.Empty
        Dim objReader As SqlDataReader
        Dim intReturn As Integer = 0

        intReturn = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strSelect = "SELECT ActionCount FROM tbl_CallAudit WHERE CallID = " & intCallID.ToString & " AND ActionID IN (20, 268, 271)"
        objReader = CType(db.ExecuteReader(CommandType.Text, strSelect), SqlDataReader)
        If objReader.Read() Then
            If Not IsDBNull(objReader("ActionCount")) Then intReturn = CInt(objReader("ActionCount"))
        End If
        objReader.Close()
        objReader = Nothing

        Return intReturn

    End Function


    ''' <summary>
    ''' Formats a count of seconds as hours:minutes:seconds, with hours unpadded and minutes and
    ''' seconds padded to two digits. For example, 3725 gives 1 hour, 125 seconds left, then 2
    ''' minutes and 5 seconds, so "1:02:05"; 40000 gives "11:06:40".
    ''' </summary>
    Function HHMMSS(ByVal intTime As Integer) As String

        Dim intHours As Integer = 0, intMinutes As Integer = 0, intSeconds As Integer = 0

        intHours = CInt(Math.Floor(intTime / 3600))
        intMinutes = CInt(Math.Floor((intTime - (intHours * 3600)) / 60))
        intSeconds = CInt(intTime - (intHours * 3600) - (intMinutes * 60))

        Return intHours.ToString & ":" & intMinutes.ToString("00") & ":" & intSeconds.ToString("00")

    End Function

End Class
