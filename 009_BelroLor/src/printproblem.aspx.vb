' Renders a printable view of one problem record. When called with exportzip=1, it also packages
' that view as a PDF, together with the problem's attachment files, into a zip in the temp folder.
' Page_Load checks the user's security, the licence and access to the problem. It takes the
' problem ID from the query string on first load, or from hdnProblemID on postback, then loads the
' details and billing and fills the labels and the optional audit sections.
' Get_ProblemAuditEntries builds each section's HTML and calls BuildAttachmentLinks for every
' entry; that method reads rows through GetAttachmentList and, while blnExportZip is set, also
' writes each stored file into strExportFolder. The PDF comes from fetching this same page with
' printall=1 and converting the returned HTML; the PDF is then zipped with the attachments and the
' folder is deleted.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Imports EvoPdf
Imports Ionic.Zip

Public Class printproblem
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read straight from AppConfiguration. The helper objects are instead given
    ''' oGlobalSettings.ConnectionString in Page_Load, so the raw SQL in this class and those
    ''' objects may point at different sources if the two settings differ.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty
    Dim strDateEntered As String = String.Empty
    Dim strDueDate As String = String.Empty
    Dim strEstSolDate As String = String.Empty
    Dim oSecurityCheck As New SecurityCheck
    Dim strChargeType As String = String.Empty
    Dim strEstimate As String = String.Empty
    Dim strCumulative As String = String.Empty
    Dim strCumulativeAudit As String = String.Empty
    ''' <summary>
    ''' Set only in Page_Load from exportzip=1. It must be set before any BuildAttachmentLinks call,
    ''' because that method decides from this flag whether to write attachment files to disk.
    ''' </summary>
    Dim blnExportZip As Boolean = False
    ''' <summary>
    ''' Per-user, per-problem working folder that collects the attachments and the PDF before
    ''' zipping; empty unless exporting.
    ''' </summary>
    Dim strExportFolder As String = String.Empty

    Public oGlobalSettings As New GlobalSettings
    Public oProblemDetails As New ProblemDetails
    Public oBillingDetails As New ProblemBillingDetails
    ''' <summary>
    ''' Created in Page_Load once strConnect is available and given the region before any date is
    ''' formatted; Get_ProblemAuditEntries also depends on it, so it must not be called before
    ''' Page_Load has run.
    ''' </summary>
    Public oDateFormatTools As DateFormatTools
    Public oUtils As New utils1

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
      Set(value As String)
        strEstimate = value
      End Set
    End Property

    Public Property Cumulative() As String
      Get
        Return strCumulative
      End Get
      Set(value As String)
        strCumulative = value
      End Set
    End Property

    Public Property CumulativeAudit() As String
      Get
        Return strCumulativeAudit
      End Get
      Set(value As String)
        strCumulativeAudit = value
      End Set
    End Property

    Public Property ChargeType() As String
      Get
        Return strChargeType
      End Get
      Set(value As String)
        strChargeType = value
      End Set
    End Property

    ''' <summary>
    ''' Runs the whole page: access gates first, then data loading, then label text and DataBind,
    ''' and finally the optional PDF/zip export. Each later step relies on fields filled by an
    ''' earlier one.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

      Dim intProblemID As Integer = 0
      Dim intActionCount As Integer = 0


      intRegion = oGlobalSettings.Region
      strCorporateLogo1 = oGlobalSettings.CorporateLogo1

      oProblemDetails.ConnectionString = oGlobalSettings.ConnectionString
      oBillingDetails.ConnectionString = oGlobalSettings.ConnectionString
      oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
      oUtils.ConnectionString = oGlobalSettings.ConnectionString

      intProblemID = 0

      ' Response.Redirect ends the response by default, so no later step runs for a user who fails
      ' the general security check.
      If Not oSecurityCheck.RunCheck Then
        Response.Redirect("denied.aspx")
      End If

      Dim blnModuleLicensed As Boolean = False

      Dim oApplicationLicense As New ApplicationLicense
      oApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
      ' The module check is reached only when the licence key itself validates; otherwise
      ' blnModuleLicensed stays False and the user is redirected.
      If oApplicationLicense.CheckLicenseKey("") Then
        blnModuleLicensed = oApplicationLicense.CheckModule(12)
      End If
      oApplicationLicense = Nothing

      If Not blnModuleLicensed Then
        Response.Redirect("LicenseRestriction.aspx?moduleid=12")
      End If

      oDateFormatTools = New DateFormatTools(strConnect)



      ' On first load the ID comes from the query string; on postback it comes from hdnProblemID,
      ' which is written at the end of a successful load. A non-numeric value leaves intProblemID
      ' at 0, which skips all problem-specific work below.
      If Not (Page.IsPostBack) Then
        If IsNumeric(Request.QueryString("problemid")) Then
          intProblemID = CInt(Request.QueryString("problemid"))
          ' A zero result from CheckProblem means this user may not see the problem;
          ' Server.Transfer hands the request to the denied page without a new round trip.
          If oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
            Server.Transfer("denied.aspx")
          End If
        End If

        ' The default ticks for comments and correspondence apply only on first load; on postback
        ' the checkboxes keep whatever the user chose.
        If oGlobalSettings.ShowCallComments Then
          cboxComments.Checked = True
        End If

        If oGlobalSettings.ShowCorrespondenceHistory Then
          cboxCorresepondence.Checked = True
        End If
        If oGlobalSettings.UserAccessAudit Then
          ' Records that the user opened this print view, using the fixed codes shown, and only
          ' when access auditing is switched on.
          oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intProblemID, -5, 0, 0, "")
        End If
      Else
        If IsNumeric(hdnProblemID.Value) Then
          intProblemID = CInt(hdnProblemID.Value)
          If oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
            Server.Transfer("denied.aspx")
          End If
        End If
      End If

      ' For example, with labels "Call" and "Ref" and ID 42, the title starts "Call Details [ Ref
      ' 42 ]", followed by the markup's own title.
      Me.Title = CStr(oGlobalSettings.SysLabels("SysLabel33")) & " Details " & "[ " & CStr(oGlobalSettings.SysLabels("SysLabel34")) & " " & intProblemID.ToString & " ]" & Me.Title

      ' With no logo configured, the image control is disabled instead of being pointed at an
      ' empty URL.
      If strCorporateLogo1 <> "" Then
        imgCorporateLogo1.ImageUrl = strCorporateLogo1
      Else
        imgCorporateLogo1.Enabled = False
      End If

      If Not intProblemID = 0 Then
        ' printall=1 is the form of the URL that the export step fetches. It forces comments and
        ' correspondence on and hides every checkbox and button, so the captured HTML shows only
        ' content.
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

        ' Must run before GetActionCount and the audit sections below, because they call
        ' BuildAttachmentLinks, which writes files only once blnExportZip and strExportFolder are
        ' set.
        If IsNumeric(Request.QueryString("exportzip")) Then
          If CInt(Request.QueryString("exportzip")) = 1 Then
            blnExportZip = True

            strExportFolder = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") & Replace(oSecurityCheck.UserDetails.Username, "\", "_", 1, -1, CompareMethod.Text).ToUpper & "-" & intProblemID.ToString

            If Not Directory.Exists(strExportFolder) Then
              Directory.CreateDirectory(strExportFolder)
            End If

          End If
        End If

        ' Billing is loaded only when the problem itself loads; otherwise the estimate, cumulative
        ' and charge-type fields keep their empty defaults.
        oProblemDetails.ProblemID = intProblemID
        If oProblemDetails.GetProblemDetails Then
          oBillingDetails.ProblemID = intProblemID
          oBillingDetails.GetBillingDetails()

          ' Billing times are treated as seconds and shown as H:MM:SS via HHMMSS.
          strEstimate = HHMMSS(oBillingDetails.EstimatedTime)

          strCumulative = HHMMSS(oBillingDetails.CumulativeTime)

          strCumulativeAudit = HHMMSS(oBillingDetails.CumulativeAuditTime)

          ' Only charge type 1 gets a label; any other value leaves ChargeType empty.
          If oBillingDetails.ChargeType = 1 Then
            strChargeType = "No Charge"
          End If
        End If

        ' Plain-text description and solution are escaped and carriage returns turned into <br>.
        ' Text that HTMLCheck accepts as HTML is left as stored.
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils.HTMLCheck(oProblemDetails.Description) Then
            oProblemDetails.Description = oUtils.ConvertToSpecialChars(oProblemDetails.Description)
            oProblemDetails.Description = Replace(oProblemDetails.Description, Chr(13), "<br>")
          End If
        End If

        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils.HTMLCheck(oProblemDetails.Solution) Then
            oProblemDetails.Solution = oUtils.ConvertToSpecialChars(oProblemDetails.Solution)
            oProblemDetails.Solution = Replace(oProblemDetails.Solution, Chr(13), "<br>")
          End If
        End If

        ' Region must be set before DisplayFormat is called, both here and later in the audit
        ' sections and the PDF metadata.
        oDateFormatTools.Region = intRegion
        strDateEntered = oDateFormatTools.DisplayFormat(oProblemDetails.DateEntered, True)
        strDueDate = oDateFormatTools.DisplayFormat(oProblemDetails.DueDate, True)

        ' The literal is the default date at midnight, which the code treats as "no estimated
        ' solution date" and shows as blank.
        If oProblemDetails.EstSolDate = #12:00:00 AM# Then
          strEstSolDate = ""
        Else
          strEstSolDate = oDateFormatTools.DisplayFormat(oProblemDetails.EstSolDate, True)
        End If

        ' GetActionCount returns 0 when no matching audit row exists, which is shown as "No
        ' Attachments" rather than queried.
        intActionCount = GetActionCount(intProblemID)
        If Not (intActionCount = 0) Then
          ltProblemAttachments.Text = BuildAttachmentLinks(intActionCount)
        Else
          ltProblemAttachments.Text = "No Attachments"
        End If

        ' Each ticked checkbox runs one audit query and shows its table. Telephone meetings also
        ' pull log type 5, so one checkbox controls two sections.
        If cboxComments.Checked Then
          lblLabel1.Text = Get_ProblemAuditEntries(intProblemID, 1)
          tblTable1.Visible = True
        Else
          tblTable1.Visible = False
        End If

        If cboxConfComments.Checked Then
          lblLabel3.Text = Get_ProblemAuditEntries(intProblemID, 3)
          tblTable3.Visible = True
        Else
          tblTable3.Visible = False
        End If

        If cboxCorresepondence.Checked Then
          lblLabel2.Text = Get_ProblemAuditEntries(intProblemID, 2)
          tblTable2.Visible = True
        Else
          tblTable2.Visible = False
        End If

        If cboxTelMeetings.Checked Then
          lblLabel4.Text = Get_ProblemAuditEntries(intProblemID, 4)
          lblLabel5.Text = Get_ProblemAuditEntries(intProblemID, 5)
          tblTable4.Visible = True
          tblTable5.Visible = True
        Else
          tblTable4.Visible = False
          tblTable5.Visible = False
        End If
        ' Stored so a postback can recover the ID when the query string is no longer read.
        hdnProblemID.Value = intProblemID.ToString
      End If

      ' Label text is set even when no problem was loaded, so the page frame still renders with
      ' the system's own terms.
      lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel33")
      lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel34")
      lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel33")
      lblCustLabel4.Text = oGlobalSettings.SysLabels("SysLabel35")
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

      ' Labels 20 to 24 reuse system labels 15 to 19, repeating the same captions in a second
      ' place on the page.
      lblCustLabel20.Text = oGlobalSettings.SysLabels("SysLabel15")
      lblCustLabel21.Text = oGlobalSettings.SysLabels("SysLabel16")
      lblCustLabel22.Text = oGlobalSettings.SysLabels("SysLabel17")
      lblCustLabel23.Text = oGlobalSettings.SysLabels("SysLabel18")
      lblCustLabel24.Text = oGlobalSettings.SysLabels("SysLabel19")

      ' Runs after every field behind the public properties has been filled, so any binding
      ' expression reading them sees the final values.
      Page.DataBind()

      ' Export runs after the normal page build. By then BuildAttachmentLinks has already written
      ' the attachment files into strExportFolder.
      If blnExportZip Then

        Dim oHtmlToPdfConverter As New EvoPdf.HtmlToPdfConverter()
        'set EvoPdf license key
        oHtmlToPdfConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"
        oHtmlToPdfConverter.PdfDocumentOptions.EmbedFonts = True
        oHtmlToPdfConverter.PdfDocumentOptions.LiveUrlsEnabled = True
        ' JavaScript is disabled, so the PDF reflects only the server-rendered HTML fetched below.
        oHtmlToPdfConverter.JavaScriptEnabled = False

        oHtmlToPdfConverter.PdfDocumentInfo.AuthorName = "Example Software Company"
        ' The created date is the formatted text of the current time, in the same regional format
        ' used elsewhere on the page.
        oHtmlToPdfConverter.PdfDocumentInfo.CreatedDate = oDateFormatTools.DisplayFormat(Now(), True)
        oHtmlToPdfConverter.PdfDocumentInfo.Keywords = "belroLor, " & oGlobalSettings.SysLabels("SysLabel34") & intProblemID.ToString
        oHtmlToPdfConverter.PdfDocumentInfo.Subject = oProblemDetails.Problem
        oHtmlToPdfConverter.PdfDocumentInfo.Title = oProblemDetails.Problem

        oHtmlToPdfConverter.PdfDocumentOptions.TopMargin = 20
        oHtmlToPdfConverter.PdfDocumentOptions.RightMargin = 20
        oHtmlToPdfConverter.PdfDocumentOptions.BottomMargin = 20
        oHtmlToPdfConverter.PdfDocumentOptions.LeftMargin = 20

        Dim pdfBytes As Byte()

        Dim strHtml As String = String.Empty
        ' Strips the current query string and requests this page again with printall=1 and the
        ' problem ID. Because exportzip is absent from that URL, the nested request renders
        ' plainly and does not export again.
        Dim objRequest As WebRequest = WebRequest.Create(Replace(HttpContext.Current.Request.Url.AbsoluteUri, HttpContext.Current.Request.Url.Query, "", 1, -1, CompareMethod.Text) & "?printall=1&problemid=" & intProblemID.ToString)
        objRequest.Method = "GET"
        objRequest.PreAuthenticate = True

        ' A configured service account is used only when both user name and password are set; the
        ' domain is optional. Otherwise the request goes out under the process's default network
        ' credentials.
        If oGlobalSettings.SysServiceUserName <> "" And oGlobalSettings.SysServicePassword <> "" Then
          objRequest.UseDefaultCredentials = False
          If oGlobalSettings.SysServiceDomain <> "" Then
            objRequest.Credentials = New NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword, oGlobalSettings.SysServiceDomain)
          Else
            objRequest.Credentials = New NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword)
          End If
        Else
          'if no credentials, use the default credentials
          objRequest.UseDefaultCredentials = True
          objRequest.Credentials = CredentialCache.DefaultNetworkCredentials
        End If

        ' Reads the whole response body as text; the response object itself is not closed here,
        ' only the reader.
        Dim objStreamReader As StreamReader = New StreamReader(objRequest.GetResponse.GetResponseStream())
        strHtml = objStreamReader.ReadToEnd()
        objStreamReader.Close()

        ' Passing the current absolute URI as the base URL lets relative image and stylesheet
        ' paths in the fetched HTML resolve during conversion.
        pdfBytes = oHtmlToPdfConverter.ConvertHtml(strHtml, HttpContext.Current.Request.Url.AbsoluteUri)

        ' The PDF is saved only if the export folder was created earlier; otherwise the converted
        ' bytes are discarded.
        If strExportFolder <> "" Then
          If Directory.Exists(strExportFolder) Then
            Dim fileName As String = strExportFolder & "\" & oGlobalSettings.SysLabels("SysLabel33") & " - " & intProblemID.ToString & ".pdf"
            Dim oStream As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            Dim oWriter As New BinaryWriter(oStream)
            oWriter.Write(pdfBytes, 0, pdfBytes.Length)
            oWriter.Flush()
            oWriter.Close()
            oStream.Close()

            ' The zip goes in TempFolder itself, not the per-user folder, and is named from the
            ' label and ID, e.g. "Call - 42.zip". The same backslash rule as strExportFolder
            ' applies.
            Dim zipFileName As String = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") & oGlobalSettings.SysLabels("SysLabel33") & " - " & intProblemID.ToString & ".zip"
            ' Deleting first ensures an earlier export for this problem is replaced, not appended
            ' to.
            If File.Exists(zipFileName) Then
              File.Delete(zipFileName)
            End If
            Using oZip As New ZipFile(zipFileName)

              ' Takes files from the export folder's immediate subfolders and then from the folder
              ' itself; deeper levels are not walked. Save runs after each AddFile, so the archive
              ' is rewritten once per file.
              For Each counter As Object In Directory.GetDirectories(strExportFolder)
                For Each f As Object In Directory.GetFiles(counter)
                  oZip.AddFile(f)
                  oZip.Save()
                Next
              Next

              For Each f As Object In Directory.GetFiles(strExportFolder)
                oZip.AddFile(f)
                oZip.Save()
              Next

            End Using

            ' Removes the working folder and everything in it once zipped, leaving only the zip in
            ' TempFolder.
            Directory.Delete(strExportFolder, True)
          End If
        End If

      End If
    End Sub

    ''' <summary>
    ''' Builds the HTML for one audit section of a problem, newest entry first. intLogType selects
    ''' the ActionID filter and div class: 1 comments, 2 correspondence, 3 confidential, 4 telephone
    ''' meetings, 5 video conference. The result is assigned straight to a label's Text, so it is
    ''' raw markup.
    ''' </summary>
    Public Function Get_ProblemAuditEntries(ByVal intProblemID As Integer, intLogType As Integer) As String

      Dim y As Integer = 0
      Dim strSQL As String = String.Empty
      Dim strContent As String = String.Empty
      Dim strAction As String = String.Empty

      Dim intActionCount As Integer = 0
      Dim intAuditActionCount As Integer = 0
      Dim intTimeWorked As Integer = 0


      Dim strUser As String = String.Empty
      Dim strActionDate As String = String.Empty
      Dim strPerformedOn As String = String.Empty
      Dim strContentFormat As String = String.Empty
      Dim strMailFrom As String = String.Empty
      Dim strMailTo As String = String.Empty
      Dim strMailCc As String = String.Empty
      Dim strMailBcc As String = String.Empty
      Dim strAttachments As String = String.Empty
      Dim strSubject As String = String.Empty
      Dim strNotes As String = String.Empty
      Dim strContentFilter As String = String.Empty
      Dim strDivClass As String = String.Empty

      Dim oDataSet As New DataSet
      Dim oDatabase As SqlDatabase

      strContent = String.Empty

      ' Only these five values set strContentFilter; Page_Load passes only 1 to 5.
      Select Case intLogType
        Case 1
          'standard
          strContentFilter = "ActionID = 127"
          strDivClass = "commentsBody"
        Case 2
          'correspondence
          strContentFilter = "(ActionID IN (128, 129, 131, 132, 134, 135, 139, 146))"
          strDivClass = "correspondenceBody"
        Case 3
          'confidential
          strContentFilter = "ActionID = 144"
          strDivClass = "commentsBody"
        Case 4
          'tel meetings
          strContentFilter = "ActionID = 145"
          strDivClass = "commentsBody"

        Case 5
          'Video Conference
          strContentFilter = "ActionID = 149"
          strDivClass = "commentsBody"

      End Select

      ' The user's display name comes from a subquery on tbl_Users. If that query yields NULL, the
      ' row shows an empty "Action By".
      oDatabase = New SqlDatabase(strConnect)
      strSQL = "SELECT ActionCount, ActionID, ActionDate, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_ProblemAudit.UserID) ActionByName, " _
            & "PerformedOn, TimeWorked, Notes, MailFrom, MailTo, MailCc, MailBcc, Subject FROM tbl_ProblemAudit WHERE " & strContentFilter _
            & " AND ProblemID = " & intProblemID.ToString & " ORDER BY ActionDate DESC"
      oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

      intActionCount = 0

      ' intActionCount counts rendered rows here, separate from the per-row ActionCount; zero rows
      ' triggers the "No records found" text.
      For y = 0 To oDataSet.Tables(0).Rows.Count - 1
        intActionCount = intActionCount + 1

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("ActionByName")) Then
          strUser = oDataSet.Tables(0).Rows(y).Item("ActionByName")
        Else
          strUser = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("ActionDate")) Then
          strActionDate = oDateFormatTools.DisplayFormat(oDataSet.Tables(0).Rows(y).Item("ActionDate"), True)
        Else
          strActionDate = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("PerformedOn")) Then
          strPerformedOn = oDateFormatTools.DisplayFormat(oDataSet.Tables(0).Rows(y).Item("PerformedOn"), True)
        Else
          strPerformedOn = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("TimeWorked")) Then
          intTimeWorked = CInt(oDataSet.Tables(0).Rows(y).Item("TimeWorked"))
        Else
          intTimeWorked = 0
        End If

        ' A missing ActionCount becomes -1, which BuildAttachmentLinks treats as "no attachments"
        ' without querying.
        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("ActionCount")) Then
          intAuditActionCount = CInt(oDataSet.Tables(0).Rows(y).Item("ActionCount"))
        Else
          intAuditActionCount = -1
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("MailFrom")) Then
          strMailFrom = oDataSet.Tables(0).Rows(y).Item("MailFrom")
        Else
          strMailFrom = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("MailTo")) Then
          strMailTo = oDataSet.Tables(0).Rows(y).Item("MailTo")
        Else
          strMailTo = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("MailCc")) Then
          strMailCc = oDataSet.Tables(0).Rows(y).Item("MailCc")
        Else
          strMailCc = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("MailBcc")) Then
          strMailBcc = oDataSet.Tables(0).Rows(y).Item("MailBcc")
        Else
          strMailBcc = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("Subject")) Then
          strSubject = oDataSet.Tables(0).Rows(y).Item("Subject")
        Else
          strSubject = ""
        End If

        If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("Notes")) Then
          strNotes = oDataSet.Tables(0).Rows(y).Item("Notes")
        Else
          strNotes = ""
        End If

        ' With the HTML check on, plain-text notes are escaped and line breaks kept as <br />.
        ' Notes already in HTML, or every note when the check is off, are labelled HTML and passed
        ' through ClientUtils.CheckForScript before output.
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils.HTMLCheck(strNotes) Then
            strContentFormat = "Plain Text"
            strNotes = oUtils.ConvertToSpecialChars(strNotes)
            strNotes = Replace(strNotes, Chr(13), "<br />")
          Else
            strContentFormat = "HTML"
          End If
        Else
          strContentFormat = "HTML"
        End If
        If strContentFormat = "HTML" Then strNotes = ClientUtils.CheckForScript(strNotes)

        ' Only the correspondence ActionIDs get a heading; comment, confidential and meeting rows
        ' leave strAction empty, so no heading line is written.
        strAction = ""
        Select Case CInt(oDataSet.Tables(0).Rows(y).Item("ActionID"))
          Case 128
            strAction = "Response To Requestor(s)"
          Case 129
            strAction = "Resolve And Close"
          Case 131
            strAction = "Email Update (Opened " & CStr(oGlobalSettings.SysLabels("SysLabel33")) & ")"
          Case 132
            strAction = "Email Update"
          Case 134
            strAction = "Open Confirmation"
          Case 135
            strAction = "Closed Confirmation"
          Case 139
            strAction = "Email Sent"
          Case 146
            strAction = "Fax Sent"
        End Select

        ' Runs for every entry. During an export this also writes that entry's stored files into
        ' the export folder.
        strAttachments = BuildAttachmentLinks(intAuditActionCount)

        strContent = strContent & "<div style=""width:100%"" class=""" & strDivClass & """>"

        If Not strAction = "" Then
          strContent = strContent & "<span class=bold1>" & strAction & "</span><br /><br />"
        End If

        strContent = strContent _
          & "<span class=bold1>Date / Time:</span> " & strActionDate _
          & "<br /><span class=bold1>Action By:</span> " & strUser _
          & "<br /><span class=bold1>When:</span> " & strPerformedOn _
          & "<br /><span class=bold1>Duration:</span> " & HHMMSS(intTimeWorked) _
          & "<br /><span class=bold1>Format:</span> " & strContentFormat _
          & "<br /><span class=bold1>Attachments:</span> " & strAttachments & "<br />"

        ' Mail headers appear only in the correspondence section and are HTML-encoded, unlike the
        ' notes, which were handled above.
        If intLogType = 2 Then
          strContent = strContent _
            & "<span class=bold1>From:</span> " & HttpUtility.HtmlEncode(strMailFrom) _
            & "<br /><span class=bold1>To:</span> " & HttpUtility.HtmlEncode(strMailTo) _
            & "<br /><span class=bold1>Cc:</span> " & HttpUtility.HtmlEncode(strMailCc) _
            & "<br /><span class=bold1>Bcc:</span> " & HttpUtility.HtmlEncode(strMailBcc) & "<br />"
        End If

        strContent = strContent _
          & "<span class=bold1>Subject:</span> " & HttpUtility.HtmlEncode(strSubject) _
          & "<br /><span class=bold1>Message:</span><br /><br />" & strNotes & "<br /></div><hr />"
      Next

      oDataSet.Dispose()
      oDataSet = Nothing
      oDatabase = Nothing

      ' Replaces any built content only when no row was read, so an empty section still shows a
      ' message.
      If intActionCount = 0 Then
        strContent = "<br>No records found<br><br>"
      End If

      Return strContent

    End Function

    ''' <summary>
    ''' Returns every attachment row for one audit entry in SeqNum order, including the stored bytes
    ''' in FileObject; the caller disposes the DataSet.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet

      Dim strSQL As String = String.Empty

      Dim oDatabase As New SqlDatabase(strConnect)

      ' The ID is an Integer, so only digits and a sign can reach the SQL text.
      strSQL = "SELECT SeqNum, FileName, FileSize, FileObject, SiteID FROM tbl_ProblemAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
      Return oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

    End Function

    ''' <summary>
    ''' Builds the link list for one audit entry. It returns "No Attachments" for -1 or when no
    ''' usable row exists. When blnExportZip is set, it also copies each stored file into
    ''' strExportFolder.
    ''' </summary>
    Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String
      Dim strContent As String = String.Empty
      Dim intAttachmentCount As Integer = 0
      Dim intSeqNum As Integer = 0
      Dim strFilename As String = String.Empty
      Dim strFileSize As String = String.Empty
      Dim intFileSize As Integer = 0
      Dim intSiteID As Integer = 0
      Dim strSiteID As String = String.Empty
      Dim y As Integer = 0

      Dim oDataSet As New DataSet

      ' -1 marks an entry with no ActionCount, so no query is run and the result falls through to
      ' "No Attachments".
      If Not intActionCount = -1 Then

        oDataSet.Clear()

        oDataSet = GetAttachmentList(intActionCount)

        Dim strPath As String = String.Empty
        Dim fileName As String = String.Empty

        For y = 0 To oDataSet.Tables(0).Rows.Count - 1
          fileName = ""

          If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("SeqNum")) Then
            intSeqNum = CInt(oDataSet.Tables(0).Rows(y).Item("SeqNum"))
          Else
            intSeqNum = -1
          End If

          If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("FileSize")) Then
            intFileSize = CInt(oDataSet.Tables(0).Rows(y).Item("FileSize"))
          Else
            intFileSize = 0
          End If

          ' Sizes up to 1024 show in bytes. Larger sizes are divided by 1024 and rounded by CInt,
          ' which rounds halves to even: 1536 gives "(2 KB)", 2560 gives "(2 KB)".
          strFileSize = ""
          If (intFileSize <= 1024) Then
            strFileSize = "(" & intFileSize.ToString & " bytes)"
          Else
            strFileSize = "(" & CInt(intFileSize / 1024).ToString & " KB)"
          End If

          If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("SiteID")) Then
            intSiteID = CInt(oDataSet.Tables(0).Rows(y).Item("SiteID"))
            strSiteID = intSiteID.ToString
          Else
            strSiteID = ""
          End If

          ' Rows without a sequence number or file name get no link and no exported file.
          If Not intSeqNum = -1 Then
            If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("Filename")) Then
              strFilename = oDataSet.Tables(0).Rows(y).Item("Filename")
              ' The link passes site ID, record type 4, the entry's ActionCount and the sequence
              ' number to getattachment.aspx; the file name is HTML-encoded.
              strContent = strContent & "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/><a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=4&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "' target='_blank'>" & HttpUtility.HtmlEncode(strFilename) & "&nbsp;" & strFileSize & "</a>&nbsp;"
              intAttachmentCount = intAttachmentCount + 1

              If blnExportZip = True Then

                strPath = strExportFolder

                If Not IsDBNull(oDataSet.Tables(0).Rows(y).Item("FileObject")) Then
                  ' Avoids overwriting a file of the same name from another entry. For entry 57,
                  ' "report.txt" becomes "57_report.txt" if taken, then "57_3_report.txt" for
                  ' sequence 3; that last name is not checked again.
                  fileName = strPath & "\" & strFilename

                  If System.IO.File.Exists(fileName) Then
                    fileName = strPath & "\" & intActionCount.ToString & "_" & strFilename
                    If System.IO.File.Exists(fileName) Then
                      strFilename = strPath & "\" & intActionCount.ToString & "_" & intSeqNum.ToString & "_" & strFilename
                    Else
                      strFilename = fileName
                    End If
                  Else
                    strFilename = fileName
                  End If

                  ' The writer and stream are closed in Finally so the file handle is released
                  ' even if the byte copy throws.
                  Dim oStream As New FileStream(strFilename, FileMode.OpenOrCreate, FileAccess.Write)
                  Dim oWriter As New BinaryWriter(oStream)
                  Try

                    ' Writes FileSize bytes from the stored array, so the length recorded in
                    ' FileSize governs how much is copied.
                    Dim intLength As Int64 = intFileSize
                    Dim arrayImage() As Byte = CType(oDataSet.Tables(0).Rows(y).Item("FileObject"), Byte())

                    oWriter.Write(arrayImage, 0, CInt(intLength))
                    oWriter.Flush()
                  Finally
                    oWriter.Close()
                    oStream.Close()
                  End Try
                End If
              End If

            End If
          End If
        Next
      End If

      oDataSet.Dispose()
      oDataSet = Nothing

      ' All single quotes in the built markup, including the attribute delimiters, are turned into
      ' double quotes before returning.
      If strContent = "" Then
        strContent = "No Attachments"
      Else
        strContent = Replace(strContent, "'", """")
      End If

      Return strContent

    End Function

    ''' <summary>
    ''' Finds the ActionCount of the problem's audit row with ActionID 133. Page_Load passes it to
    ''' BuildAttachmentLinks for the problem-level attachments. It returns 0 if no such row exists
    ''' or its value is NULL.
    ''' </summary>
    Public Function GetActionCount(ByVal intProblemID As Integer) As Integer

      Dim strSQL As String = String.Empty
      Dim oDatabase As SqlDatabase
      Dim oDataReader As SqlDataReader
      Dim intReturnCode As Integer = 0

      intReturnCode = 0

      oDatabase = New SqlDatabase(strConnect)
      strSQL = "SELECT ActionCount FROM tbl_ProblemAudit WHERE ProblemID = " & intProblemID.ToString & " AND ActionID = 133"
      oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

      ' Only the first row read is used, so if several rows match, the one returned depends on the
      ' database's row order.
      If oDataReader.Read Then
        If Not IsDBNull(oDataReader("ActionCount")) Then
          intReturnCode = CInt(oDataReader("ActionCount"))
        End If
      End If

      oDataReader.Close()
      oDataReader = Nothing

      Return intReturnCode

    End Function

    ''' <summary>
    ''' Formats a count of seconds as H:MM:SS, with hours not padded or capped. For example, 3725
    ''' gives 1 hour (3725/3600 floored), 2 minutes (125/60 floored) and 5 seconds, so "1:02:05".
    ''' </summary>
    Function HHMMSS(ByVal intTime As Integer) As String

      Dim intHH As Integer = 0
      Dim intMM As Integer = 0
      Dim intSS As Integer = 0

      ' Math.Floor returns a Double, which is converted back to Integer on assignment; flooring
      ' before the next step keeps the remainder arithmetic exact.
      intHH = Math.Floor(intTime / 3600)
      intMM = Math.Floor((intTime - (intHH * 3600)) / 60)
      intSS = intTime - ((intHH * 3600) + (intMM * 60))

      Return intHH.ToString & ":" & intMM.ToString("00") & ":" & intSS.ToString("00")

    End Function

  End Class
