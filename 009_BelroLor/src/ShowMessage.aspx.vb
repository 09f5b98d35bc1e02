' Renders a stored email that belongs to an audit entry of a call, task, problem or change request
' as a web page, but only after checking that the signed-in user may see the owning record.
' Page_Load reads the record type, action count and sequence number from the query string. It
' calls GetRecordID to find the record that owns the action count, runs the permission check for
' that type, then loads the raw message bytes from the matching attachment table and parses them.
' Header fields go into labels, the links built by AttachmentsList go into a literal, and either
' the HTML or the plain-text body goes into the body container. A failed gate sends the request to
' the denied page.
#Region "Namespaces"
Imports System.IO
Imports System.Web.UI
Imports Quiksoft.EasyMail.Parse
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
#End Region

Public Class ShowMessage
    Inherits System.Web.UI.Page

#Region "Properties"
    ''' <summary>
    ''' Shared by Page_Load and GetRecordID. GetRecordID treats an empty value on entry as an
    ''' unsupported record type, so nothing may set it before that call. Fields are recreated for
    ''' each request, so it starts empty every time.
    ''' </summary>
    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Copied from oGlobalSettings on each load; a value of 0 blocks display of the message.
    ''' </summary>
    Private intSiteID As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#End Region

#Region "Page_Load"
    ''' <summary>
    ''' All work happens on the first load. On a postback the body container is still cleared, but
    ''' nothing is refilled and no denied transfer is made.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strMessage As String = String.Empty
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim blnMessage As Boolean = False

        Me.MessageBody.Controls.Clear()

        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        blnMessage = False


        'Security checks
        If oSecurityCheck.RunCheck() = False Then
            ' Response.Redirect with one argument ends the response, so none of the query-string
            ' handling below runs for a failed RunCheck.
            Response.Redirect("../../denied.aspx")
        End If

        If Not (Page.IsPostBack) Then

            If IsNumeric(Request.QueryString("siteid")) Then
                Dim dummy As Integer = CInt(Request.QueryString("siteid"))
            End If

            ' A missing or non-numeric recordtypeid falls back to 1 (Call). A missing action count
            ' or sequence number becomes 0, which stops the lookup below.
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 1
            End If

            If IsNumeric(Request.QueryString("actioncount")) Then
                intActionCount = CInt(Request.QueryString("actioncount"))
            Else
                intActionCount = 0
            End If

            If IsNumeric(Request.QueryString("seqnum")) Then
                intSeqNum = CInt(Request.QueryString("seqnum"))
            Else
                intSeqNum = 0
            End If

            'Get the message for display
            If ((intRecordTypeID <> 0) And (intActionCount <> 0) And (intSeqNum <> 0) And (intSiteID <> 0)) Then

                ' Only reached when all four values are non-zero. For example, a URL with only
                ' recordtypeid=2 leaves actioncount at 0, skips this block and ends at the denied
                ' transfer.
                intRecordID = GetRecordID(intActionCount, intRecordTypeID)

                ' GetRecordID returns -1 when no audit row matches, when the id is null, or when
                ' the type is not 1, 2, 4 or 8. Types 3 and others therefore never get past this
                ' test.
                If intRecordID <> -1 Then

                    ' Permission starts as granted, and the check for each supported type can
                    ' revoke it.
                    blnMessage = True

                    'Additional security checks
                    Select Case intRecordTypeID
                        Case 3 'Call Type
                            'D'ont bother to run it - no permissions anyway
                        Case 1 'Call
                            ' Each check gets the owning record id and the UserID of the HD_USER
                            ' object in session. A non-zero result keeps access; zero denies it.
                            If (oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) <> 0) Then
                            Else
                                blnMessage = False
                            End If
                        Case 2 'Task
                            If (oSecurityCheck.CheckTask(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) <> 0) Then
                            Else
                                blnMessage = False
                            End If
                        Case 4 'Problem
                            If (oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) <> 0) Then
                            Else
                                blnMessage = False
                            End If
                        Case 8 'Change Request
                            If (oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) <> 0) Then
                            Else
                                blnMessage = False
                            End If
                        Case Else
                            'Don't bother to run it - no permissions anyway  
                    End Select

                    If blnMessage = True Then

                        Dim MyMemoryStream As MemoryStream = Nothing
                        Dim MyBinaryWriter As BinaryWriter = Nothing
                        ' The attachment table is chosen by record type, and the row by action
                        ' count plus sequence number. Only the first row returned is read.
                        Dim db As New SqlDatabase(strConnect)

                        Select Case intRecordTypeID
                            Case 1 'Call
                                strSQL = "Select FileName, FileObject From tbl_CallAuditAttach Where ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 2 'Task
                                strSQL = "Select FileName, FileObject From tbl_ActionAuditAttach Where ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 4 'Problem
                                strSQL = "Select FileName, FileObject From tbl_ProblemAuditAttach Where ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 8 'ChangeRequest
                                strSQL = "Select FileName, FileObject From tbl_ChangeRequestAuditAttach Where ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 3 'Call Type
                                'Don't Bother
                        End Select

                        Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

                        ' If no row matches, the stream stays Nothing and nothing is parsed.
                        ' blnMessage is still True, so the page renders with empty fields instead
                        ' of going to the denied page.
                        If dr.Read = True Then
                            MyMemoryStream = New MemoryStream()
                            MyBinaryWriter = New BinaryWriter(MyMemoryStream)

                            ' GetBytes with a null buffer returns the full length of the
                            ' FileObject value, which then sizes the array.
                            Dim retval As Long = dr.GetBytes(dr.GetOrdinal("FileObject"), 0, Nothing, 0, 0)
                            ' VB array bounds are inclusive, so a 1000-byte value gives a
                            ' 1001-element array; only the first 1000 bytes are read and written.
                            Dim buffer As Byte() = New [Byte](retval) {}
                            'Read bytes into buffer
                            dr.GetBytes(dr.GetOrdinal("FileObject"), 0, buffer, 0, retval)
                            'Write buffer to memory stream
                            MyBinaryWriter.Write(buffer, 0, retval)
                            MyBinaryWriter.Flush()
                        End If

                        ' The blob is already copied into memory at this point, so the reader can
                        ' be closed before parsing starts.
                        dr.Close()
                        dr = Nothing
                        db = Nothing

                        If Not MyMemoryStream Is Nothing Then
                            Try
                                'Parse the memory stream
                                Dim objParser As New Quiksoft.EasyMail.Parse.EmailMessage(MyMemoryStream)

                                'Position the memory stream back to the beginning.
                                MyMemoryStream.Position = 0
                                Dim strSubject As String = objParser.Subject
                                Dim strTo As String = String.Empty
                                Dim strFrom As String = String.Empty
                                Dim strHeader As String = objParser.Header
                                ' Header, subject, To and From are HTML-encoded before going into
                                ' labels. The date is shown as a long date without its time.
                                Me.lblHeader.Text = Server.HtmlEncode(strHeader)

                                strSubject = objParser.Subject
                                Me.Title = strSubject
                                Me.lblSubject.Text = Server.HtmlEncode(strSubject)
                                Me.lblTo.Text = Server.HtmlEncode(objParser.To.ToString())
                                Me.lblFrom.Text = Server.HtmlEncode(objParser.From.ToString())
                                Me.lblDate.Text = objParser.[Date].Date.ToLongDateString()

                                Dim strAttachments As String = String.Empty

                                ' AttachmentsList returns ready-made HTML, so its result is
                                ' assigned without encoding.
                                strAttachments = AttachmentsList(objParser, intRecordTypeID, intActionCount, intSeqNum)
                                Me.ltAttachments.Text = strAttachments

                                ' When a message has both an HTML and a plain-text part, the HTML
                                ' part is used.
                                If objParser.BodyParts.GetBodyPart(BodyPartFormat.HTML) IsNot Nothing Then
                                    Dim strBaseURL As String = String.Empty

                                    ' Keeps everything up to the last "/" of the current URL. For
                                    ' example, .../mail/ShowMessage.aspx?recordtypeid=1 gives
                                    ' .../mail, which becomes the prefix
                                    ' .../mail/ShowMessageStream.aspx?index= passed to
                                    ' HTMLStreamView.
                                    strBaseURL = Request.Url.AbsoluteUri.Substring(0, Request.Url.AbsoluteUri.LastIndexOf("/"))

                                    Dim objHTMLView As New HTMLStreamView(objParser, strBaseURL + "/" + "ShowMessageStream.aspx?index=")

                                    objHTMLView.Streams.Length.ToString()

                                    ' The view is kept in session under EmbeddedStreams, and a
                                    ' view from an earlier message is disposed first, so a session
                                    ' holds one view at a time.
                                    If Session("EmbeddedStreams") IsNot Nothing Then
                                        Session("EmbeddedStreams").Dispose()
                                    End If
                                    Session("EmbeddedStreams") = objHTMLView

                                    Dim strBody As New String(objHTMLView.Body)

                                    ' The HTML body goes through ClientUtils.CheckForScript before
                                    ' it is added as a literal.
                                    Me.MessageBody.Controls.Add(New LiteralControl(ClientUtils.CheckForScript(strBody)))

                                ElseIf objParser.BodyParts.GetBodyPart(BodyPartFormat.Plain) IsNot Nothing Then
                                    ' The plain text is encoded first, and then each CRLF becomes
                                    ' a <br /> tag so that its line breaks show in HTML.
                                    Me.MessageBody.Controls.Add(New LiteralControl(Server.HtmlEncode(objParser.BodyParts.GetBodyPart(BodyPartFormat.Plain).BodyText).Replace(vbCrLf, "<br />")))
                                End If

                                MyBinaryWriter.Close()
                                MyMemoryStream.Close()
                                MyBinaryWriter.Dispose()
                                MyMemoryStream.Dispose()
                                objParser = Nothing
                            Catch parseEx As Exception
                                ' VB has no backslash escapes, so "\r\n" here is four literal
                                ' characters. HtmlEncode leaves them unchanged, and Replace turns
                                ' them into breaks after the encoded prefix.
                                Me.MessageBody.Controls.Add(New LiteralControl(Server.HtmlEncode(("There was an error parsing the message.\r\n\r\n" & parseEx.ToString())).Replace("\r\n", "<br />")))
                            End Try
                        End If

                        MyBinaryWriter = Nothing
                        MyMemoryStream = Nothing
                    End If
                End If
            End If

            ' Reached when a query value was zero, when no owning record was found, or when the
            ' permission check failed. Server.Transfer ends processing of this page.
            If blnMessage = False Then
                Server.Transfer("../../denied.aspx")
            End If
        End If

    End Sub
#End Region

#Region "AttachmentsList"
    ''' <summary>
    ''' Builds an HTML fragment with one icon-plus-link per attachment, joined by "; ". Each link
    ''' repeats the record type, action count and sequence number and adds a 1-based attid, which
    ''' ShowMessageAttachment turns back into a 0-based index. For example, two attachments give
    ''' attid=1 and attid=2 for items 0 and 1. An attachment whose name or link throws is left out
    ''' silently, and a message with no attachments yields an empty string.
    ''' </summary>
    Public Function AttachmentsList(ByVal objMail As EmailMessage, ByVal intRecordTypeID As Integer, ByVal intActionCount As Integer, ByVal intSeqNum As Integer) As String

        Dim i As Integer = 0
        Dim strAttachmentURL As String = String.Empty
        Dim strAttachments As String = String.Empty
        Dim strResults As String = String.Empty
        Dim strUnparsed As String = "<img src=""../../images/attachments.png"" />"

        i = 0
        strAttachments = String.Empty
        Dim guidMsgid As Guid = objMail.MessageID

        If objMail.Attachments.Count > 0 Then
            ' List attachment details
            Dim intCount As Integer = objMail.Attachments.Count
            Dim j As Integer
            ' i counts from 1 for the URL; j is the matching 0-based index into the collection.
            For i = 1 To intCount Step 1

                j = i - 1
                Dim objAttach As Attachment = objMail.Attachments(j)
                Dim strURL As String = String.Empty

                Dim strName As String = String.Empty

                Try

                    strName = objAttach.GetValidFileName()

                    strURL = "ShowMessageAttachment.aspx?recordtypeid=" & intRecordTypeID.ToString & "&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "&attid=" & i.ToString
                    strName = strUnparsed & " <a href=""" & strURL & """>" & Server.HtmlEncode(strName) & "</a>"

                    If strResults = "" Then
                        strResults = strName
                    Else
                        strResults = strResults & "; " & strName
                    End If

                Catch ex As Exception

                End Try
            Next i
        End If

        Return strResults
    End Function
#End Region

#Region "GetRecordID"
    ''' <summary>
    ''' Finds the call, task, problem or change request id that owns the audit action count, reading
    ''' only the first row. Returns -1 when the type has no query, when no row matches, or when the
    ''' id is null.
    ''' </summary>
    Function GetRecordID(ByVal intActionCount As Integer, intRecordTypeID As Integer) As Integer

        Dim intRecordID As Integer = 0
        intRecordID = -1

        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader

        Select Case intRecordTypeID
            Case 1 'Call
                strSQL = "SELECT CallID AS RecordID FROM tbl_CallAudit WHERE ActionCount = " & intActionCount.ToString
            Case 2 'Task
                strSQL = "SELECT TaskID AS RecordID FROM tbl_ActionAudit WHERE ActionCount = " & intActionCount.ToString
            Case 4 'Problem
                strSQL = "SELECT ProblemID AS RecordID FROM tbl_ProblemAudit WHERE ActionCount = " & intActionCount.ToString
            Case 8 'Change Request
                strSQL = "SELECT ChangeRequestID AS RecordID FROM tbl_ChangeRequestAudit WHERE ActionCount = " & intActionCount.ToString
            Case 3 'Call Type
                'Don't bother

        End Select

        ' The type cases above are the only places that set strSQL here, so an empty value means
        ' the type was 3 or unknown.
        If strSQL = String.Empty Then
            Return intRecordID
        End If

        dr = db.ExecuteReader(CommandType.Text, strSQL)

        If dr.Read Then
            If Not IsDBNull(dr.Item("RecordID")) Then
                intRecordID = CType(dr.Item("RecordID"), Integer)
            End If
        End If

        dr.Close()
        dr = Nothing
        db = Nothing

        Return intRecordID

    End Function
#End Region

End Class
