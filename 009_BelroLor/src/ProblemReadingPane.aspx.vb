' Shows one problem record read-only, with its audit history. Page_Load finds the problem ID,
' checks access, loads the details and formats dates and attachment links, then data-binds the
' page. On the first request the ID comes from the query string; on a postback it comes from the
' hidden field that the previous load wrote. GetActionCount supplies the key that
' BuildAttachmentLinks passes to GetAttachmentList. Get_ProblemAuditEntries and the three date
' properties rely on state that Page_Load sets, so they give meaningful results only after it has
' run.
Imports Microsoft
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class ProblemReadingPane
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The direct SqlDatabase queries and DateFormatTools use this configured string, while the
    ''' library objects receive oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Copied from the global settings on each load and handed to oDateFormat before any date is
    ''' formatted.
    ''' </summary>
    Private intRegion As Integer = 0
    Private strCorporateLogo1 As String = String.Empty

    ''' <summary>
    ''' Backing fields for the DateEntered, DueDate and EstSolDate properties; they stay empty when
    ''' no problem ID is resolved.
    ''' </summary>
    Private strDateEntered As String = String.Empty
    Private strDueDate As String = String.Empty
    Private strEstSolDate As String = String.Empty

    Dim oSecurityCheck As New SecurityCheck

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()
    Public oProblemDetails As New AlreRen.belroLor.Library.ProblemDetails()
    ''' <summary>
    ''' Not created at declaration; Page_Load builds it, so Get_ProblemAuditEntries fails on rows
    ''' with an ActionDate if called before Page_Load.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    Public oUtils As New AlreRen.belroLor.Library.utils1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intProblemID As Integer = 0
        Dim intActionCount As Integer = 0

        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1

        oProblemDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        oDateFormat = New DateFormatTools(strConnect)

        ' Left at 0 when no numeric ID is found, which skips the access check and the detail block
        ' so that only the labels are filled.
        intProblemID = 0

        ' A non-numeric ID source leaves the ID at 0. A CheckProblem result of 0 sends the user to
        ' denied.aspx, and Server.Transfer ends this page's execution, so nothing below runs for
        ' them.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("problemid")) Then
                intProblemID = CType(Request.QueryString("problemid"), Integer)
                ' Requires a UserDetails object in Session("HD_USER"); without one, reading UserID
                ' raises a null reference error.
                If oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                    Server.Transfer("denied.aspx")
                End If
            End If
        Else
            If IsNumeric(hdnProblemID.Value) Then
                intProblemID = CType(hdnProblemID.Value, Integer)
                If oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                    Server.Transfer("denied.aspx")
                End If
            End If
        End If

        ' Runs whether or not an ID was resolved, so an audit entry with problem ID 0 can be
        ' written.
        If oGlobalSettings.UserAccessAudit Then
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intProblemID, -6, 0, 0, "")
        End If

        If intProblemID <> 0 Then

            oProblemDetails.ProblemID = intProblemID
            oProblemDetails.GetProblemDetails()

            ' Text that HTMLCheck does not flag as HTML is escaped and its carriage returns become
            ' <br>. For example, "a" CR LF "b" becomes "a<br>" LF "b", because only Chr(13) is
            ' replaced. Text already detected as HTML is left unchanged.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oProblemDetails.Description) Then
                    oProblemDetails.Description = oUtils.ConvertToSpecialChars(oProblemDetails.Description)
                    oProblemDetails.Description = Replace(oProblemDetails.Description, Chr(13), "<br>")
                End If
                If Not oUtils.HTMLCheck(oProblemDetails.Solution) Then
                    oProblemDetails.Solution = oUtils.ConvertToSpecialChars(oProblemDetails.Solution)
                    oProblemDetails.Solution = Replace(oProblemDetails.Solution, Chr(13), "<br>")
                End If
            End If

            oDateFormat.Region = intRegion

            strDateEntered = oDateFormat.DisplayFormat(oProblemDetails.DateEntered, True)
            strDueDate = oDateFormat.DisplayFormat(oProblemDetails.DueDate, True)
            ' Date.MinValue means no estimate and shows as blank; DateEntered and DueDate are
            ' formatted unconditionally.
            If oProblemDetails.EstSolDate = Date.MinValue Then
                strEstSolDate = ""
            Else
                strEstSolDate = oDateFormat.DisplayFormat(oProblemDetails.EstSolDate, True)
            End If

            ' 0 means no matching audit row was found. BuildAttachmentLinks would also return "No
            ' Attachments" for a key that has no files.
            intActionCount = GetActionCount(intProblemID)
            If intActionCount <> 0 Then
                ltProblemAttachments.Text = BuildAttachmentLinks(intActionCount)
            Else
                ltProblemAttachments.Text = "No Attachments"
            End If

            ' Lets the next postback resolve the same problem without the query string.
            hdnProblemID.Value = intProblemID.ToString()

        End If


        ' Filled on every request, including postbacks and loads without a problem. lblCustLabel20
        ' to lblCustLabel24 reuse SysLabel15 to SysLabel19, so they show the same text as
        ' lblCustLabel15 to lblCustLabel19.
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
        lblCustLabel20.Text = oGlobalSettings.SysLabels("SysLabel15")
        lblCustLabel21.Text = oGlobalSettings.SysLabels("SysLabel16")
        lblCustLabel22.Text = oGlobalSettings.SysLabels("SysLabel17")
        lblCustLabel23.Text = oGlobalSettings.SysLabels("SysLabel18")
        lblCustLabel24.Text = oGlobalSettings.SysLabels("SysLabel19")

        ' Must come last, because binding expressions read the fields and properties set above.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Returns audit rows of one kind as a single HTML string, newest first. Each row becomes a
    ''' block with a title, date, format, attachment links, subject and message, followed by
    ''' &lt;HR&gt;. Log type 1 filters to one action ID and log type 2 to a list of seven.
    ''' </summary>
    Function Get_ProblemAuditEntries(ByVal intProblemID As Integer, ByVal intLogType As Integer) As String
        Dim i As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strReturn As String = String.Empty
        Dim strActionType As String = String.Empty
        Dim intRecordCount As Integer = 0
        Dim intActionCount As Integer = 0
        Dim strLinkHTML As String = String.Empty
        Dim strActionDate As String = String.Empty
        Dim strFormatType As String = String.Empty
        Dim strAttachmentHTML As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim strActionIDList As String = String.Empty

        Dim objDataset As New DataSet
        Dim db As SqlDatabase

        strReturn = ""

        ' Only log types 1 and 2 assign a filter.
        Select Case intLogType
            Case 1
                strActionIDList = "ActionID = 127"
            Case 2
                strActionIDList = "(ActionID IN (128, 129, 131, 132, 134, 135, 139))"
        End Select


        db = New SqlDatabase(strConnect)
        strSQL = "SELECT ActionCount, ActionID, ActionDate, Notes, Subject FROM tbl_ProblemAudit WHERE " & strActionIDList & " AND ProblemID = " & intProblemID.ToString() & "ORDER BY ActionDate DESC"

        objDataset = db.ExecuteDataSet(CommandType.Text, strSQL)

        intRecordCount = 0

        ' intRecordCount ends equal to the row count and decides the "No records found" fallback.
        For i = 0 To objDataset.Tables(0).Rows.Count - 1

            intRecordCount += 1

            If Not IsDBNull(objDataset.Tables(0).Rows(i)("ActionDate")) Then
                strActionDate = oDateFormat.DisplayFormat(CType(objDataset.Tables(0).Rows(i)("ActionDate"), Date), True)
            Else
                strActionDate = ""
            End If

            ' A null ActionCount becomes -1, which BuildAttachmentLinks treats as "skip the
            ' lookup", so that row shows "No Attachments".
            If Not IsDBNull(objDataset.Tables(0).Rows(i)("ActionCount")) Then
                intActionCount = CType(objDataset.Tables(0).Rows(i)("ActionCount"), Integer)
            Else
                intActionCount = -1
            End If

            If Not IsDBNull(objDataset.Tables(0).Rows(i)("Subject")) Then
                ' Subject is HTML-encoded. Notes are not encoded, and instead pass through either
                ' the plain-text conversion or ClientUtils.CheckForScript below.
                strSubject = Server.HtmlEncode(CStr(objDataset.Tables(0).Rows(i)("Subject")))
            Else
                strSubject = ""
            End If

            If Not IsDBNull(objDataset.Tables(0).Rows(i)("Notes")) Then
                strNotes = CStr(objDataset.Tables(0).Rows(i)("Notes"))
            Else
                strNotes = ""
            End If

            ' With the check on, notes that HTMLCheck does not flag are escaped, get <br> for
            ' carriage returns and are labelled "Plain Text"; flagged notes go through
            ' CheckForScript. With the check off, every note is treated as HTML.
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(strNotes) Then
                    strFormatType = "Plain Text"
                    strNotes = oUtils.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br>")
                Else
                    strFormatType = "HTML"
                    strNotes = ClientUtils.CheckForScript(strNotes)
                End If
            Else
                strFormatType = "HTML"
                strNotes = ClientUtils.CheckForScript(strNotes)
            End If

            strLinkHTML = ""

            ' Only the seven IDs used by log type 2 get a title, so log type 1 rows render with an
            ' empty title span.
            Select Case CInt(objDataset.Tables(0).Rows(i)("ActionID"))
                Case 128
                    strLinkHTML = "Response To Requestor(s)"
                Case 129
                    strLinkHTML = "Resolve And Close"
                Case 131
                    strLinkHTML = "Email Update (Opened Problem)"
                Case 132
                    strLinkHTML = "Email Update"
                Case 134
                    strLinkHTML = "Open Confirmation"
                Case 135
                    strLinkHTML = "Closed Confirmation"
                Case 139
                    strLinkHTML = "Email Sent"
            End Select

            strAttachmentHTML = BuildAttachmentLinks(intActionCount)

            strReturn = strReturn & "<span class=bold1>" & strLinkHTML & "</span><br><br><span class=bold1>Date / Time:</span> " & strActionDate & "<br><span class=bold1>Format:</span> " & strFormatType & "<br><span class=bold1>Attachments:</span> " & strAttachmentHTML & "<br><span class=bold1>Subject:</span> " & strSubject & "<br><span class=bold1>Message:</span><br><br>" & strNotes & "<br><HR>"
        Next

        objDataset.Dispose()
        objDataset = Nothing

        db = Nothing

        If intRecordCount = 0 Then
            strReturn = "<br>No records found<br><br>"
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the attachment rows for one action count, ordered by SeqNum; the caller disposes the
    ''' DataSet.
    ''' </summary>
    Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet
        Dim strSQL As String = String.Empty
        Dim objDataset As New DataSet
        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)
        strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ProblemAuditAttach WHERE ActionCount = " & intActionCount.ToString() & " ORDER BY SeqNum"
        objDataset = db.ExecuteDataSet(CommandType.Text, strSQL)
        Return objDataset
    End Function


    ''' <summary>
    ''' Builds an icon and link to getattachment.aspx for each attachment row that has both SeqNum
    ''' and Filename, passing siteid, recordtypeid=4, actioncount and seqnum. An action count of -1
    ''' skips the query entirely.
    ''' </summary>
    Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String
        Dim strReturn As String = String.Empty
        Dim intAttachmentCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intFileSize As Integer = 0
        Dim strFileSize As String = String.Empty
        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty
        Dim i As Integer = 0

        Dim objDataset As New DataSet

        If Not intActionCount = -1 Then
            objDataset.Clear()
            objDataset = GetAttachmentList(intActionCount)
            For i = 0 To objDataset.Tables(0).Rows.Count - 1
                If Not IsDBNull(objDataset.Tables(0).Rows(i)("SeqNum")) Then
                    intSeqNum = CType(objDataset.Tables(0).Rows(i)("SeqNum"), Integer)
                Else
                    intSeqNum = -1
                End If
                If Not IsDBNull(objDataset.Tables(0).Rows(i)("FileSize")) Then
                    intFileSize = CType(objDataset.Tables(0).Rows(i)("FileSize"), Integer)
                Else
                    ' A null size is displayed as "(0 bytes)".
                    intFileSize = 0
                End If
                strFileSize = ""
                ' Sizes up to 1024 are shown in bytes; larger sizes are divided by 1024 and
                ' rounded by CInt, which rounds halves to even. So 1536 bytes (1.5) shows as 2 KB
                ' and 2560 bytes (2.5) also shows as 2 KB.
                If intFileSize <= 1024 Then
                    strFileSize = "(" & intFileSize.ToString() & " bytes)"
                Else
                    strFileSize = "(" & CInt(intFileSize / 1024).ToString() & " KB)"
                End If
                ' A null SiteID leaves siteid empty in the link.
                If Not IsDBNull(objDataset.Tables(0).Rows(i)("SiteID")) Then
                    intSiteID = CType(objDataset.Tables(0).Rows(i)("SiteID"), Integer)
                    strSiteID = intSiteID.ToString()
                Else
                    strSiteID = ""
                End If
                ' Rows with a null SeqNum or Filename produce no link.
                If Not intSeqNum = -1 Then
                    If Not IsDBNull(objDataset.Tables(0).Rows(i)("Filename")) Then
                        strReturn = strReturn & "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/>" &
                            "<a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=4&actioncount=" & intActionCount.ToString() & "&seqnum=" & intSeqNum.ToString() & "' target='_blank'>" & Server.HtmlEncode(CStr(objDataset.Tables(0).Rows(i)("Filename"))) & "&nbsp;" & strFileSize & "</a>&nbsp;"
                        intAttachmentCount += 1
                    End If
                End If
            Next
        End If
        objDataset.Dispose()
        objDataset = Nothing
        ' An empty result becomes "No Attachments". Otherwise every single quote in the built
        ' HTML, including the attribute quotes, is turned into a double quote.
        If strReturn = "" Then
            strReturn = "No Attachments"
        Else
            strReturn = Replace(strReturn, "'", Chr(34))
        End If
        Return strReturn
    End Function


    ''' <summary>
    ''' These three properties return the display strings Page_Load formats; they hold their values
    ''' only for the current request.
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

    ''' <summary>
    ''' Reads only the first row for the problem with action ID 133 and returns its ActionCount. It
    ''' returns 0 when there is no row or the value is null. The reader is closed before returning.
    ''' </summary>
    Function GetActionCount(ByVal intProblemID As Integer) As Integer

        Dim strSQL As String = String.Empty
        Dim intReturn As Integer = 0
        Dim db As SqlDatabase
        Dim dr As SqlClient.SqlDataReader

        intReturn = 0

        db = New SqlDatabase(strConnect)
        strSQL = "SELECT ActionCount FROM tbl_ProblemAudit WHERE ProblemID = " & intProblemID.ToString() & " AND ActionID = 133"
        dr = db.ExecuteReader(CommandType.Text, strSQL)

        If dr.Read Then
            If Not IsDBNull(dr("ActionCount")) Then
                intReturn = CType(dr("ActionCount"), Integer)
            End If
        End If

        dr.Close()
        dr = Nothing

        Return intReturn

    End Function

End Class
