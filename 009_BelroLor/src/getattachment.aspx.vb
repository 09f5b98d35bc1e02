' Sends a stored attachment of a call, task, problem or change request back to the browser, after
' checking that the session user may see the record that owns it. Page_Load reads the query string
' and loads the file-type table through Load_FileTypes. It resolves the owning record with
' GetRecordID and asks SecurityCheck about it for each record type. It then reads the attachment
' row, and Get_FileTypeProperties picks the content type and disposition from the file extension.
' Message files are redirected to the message viewer and everything else is written as bytes.
' strSQL and strConnect are fields shared by all three helpers, so each query overwrites the
' previous one.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class getattachment : Inherits System.Web.UI.Page
    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set from GlobalSettings on each load. When True, attachments whose type maps to
    ''' message/rfc822 go to ShowMessage instead of being downloaded, unless saveas=1 was given.
    ''' </summary>
    Private blnRenderEmlAttachments As Boolean = False
    ''' <summary>
    ''' Filled from GlobalSettings. While it is 0 the attachment lookup never runs, because
    ''' Page_Load requires it to be non-zero.
    ''' </summary>
    Private intSiteID As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
    ''' All work happens only when RunCheck passes and only on the first request. Each query-string
    ''' value is optional: a missing or non-numeric one falls back to the site setting, the Calls
    ''' record type, 0, or saveas off.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim strFileName As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim strContentType As String = String.Empty
        Dim blnAuth As Boolean = False
        Dim blnSendAsAttachment As Boolean = False
        Dim blnSaveAs As Boolean = False
        Dim objFTDataSet As New DataSet
        Dim intQuerySiteID As Integer

        intSiteID = oGlobalSettings.SiteID
        blnRenderEmlAttachments = oGlobalSettings.RenderEMLAttachments
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        blnAuth = False
        blnSendAsAttachment = False
        If oSecurityCheck.RunCheck Then
            'run page code
            If Not Page.IsPostBack Then
                If IsNumeric(Request.QueryString("siteid")) Then
                    intQuerySiteID = CInt(Request.QueryString("siteid"))
                Else
                    intQuerySiteID = intSiteID
                End If
                ' Without recordtypeid, the attachment is looked up as a call.
                If IsNumeric(Request.QueryString("recordtypeid")) Then
                    intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
                Else
                    intRecordTypeID = RecordTypeEnum.Calls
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

                ' Only saveas=1 sets blnSaveAs. Any other number, such as 2, or a missing value
                ' leaves it off.
                If IsNumeric(Request.QueryString("saveas")) Then
                    If CInt(Request.QueryString("saveas")) = 1 Then
                        blnSaveAs = True
                    Else
                        blnSaveAs = False
                    End If
                Else
                    blnSaveAs = False
                End If

                ' actioncount and seqnum must both be given and non-zero. If either is missing,
                ' nothing is looked up and the request just completes.
                If intActionCount <> 0 And intSeqNum <> 0 And intSiteID <> 0 Then
                    'Get list of accepted file types and content types
                    Load_FileTypes(objFTDataSet)

                    ' GetRecordID returns -1 for Requests, for unknown types, and when no audit
                    ' row matches. blnAuth then stays False and the request is transferred to
                    ' denied.aspx below.
                    intRecordID = GetRecordID(intActionCount, intRecordTypeID)
                    If intRecordID <> -1 Then
                        blnAuth = True
                        ' Access starts as granted, and each type's check can only revoke it.
                        ' Requests has no check, but GetRecordID already returns -1 for that type,
                        ' so only the four checked types arrive here.
                        Select Case intRecordTypeID
                            Case RecordTypeEnum.Requests
                                'requests
                            Case RecordTypeEnum.Calls
                                'call
                                If oSecurityCheck.CheckCall(intRecordID, (CType(Session("HD_USER"), UserDetails)).UserID) Then
                                    'allowed
                                Else
                                    'not allowed
                                    blnAuth = False
                                End If
                            Case RecordTypeEnum.Tasks
                                'task
                                If oSecurityCheck.CheckTask(intRecordID, (CType(Session("HD_USER"), UserDetails)).UserID) Then
                                    'allowed
                                Else
                                    'not allowed
                                    blnAuth = False
                                End If
                            Case RecordTypeEnum.Problems
                                'problem
                                If oSecurityCheck.CheckProblem(intRecordID, (CType(Session("HD_USER"), UserDetails)).UserID) Then
                                    'allowed
                                Else
                                    'not allowed
                                    blnAuth = False
                                End If
                            Case RecordTypeEnum.ChangeRequests
                                'change request
                                If oSecurityCheck.CheckChangeRequest(intRecordID, (CType(Session("HD_USER"), UserDetails)).UserID) Then
                                    'allowed
                                Else
                                    'not allowed
                                    blnAuth = False
                                End If
                        End Select
                    End If

                    ' Declared outside Try so that the general catch can close it if a later step
                    ' fails.
                    Dim myReader As SqlClient.SqlDataReader = Nothing
                    Try
                        If blnAuth = True Then
                            Dim oDatabase As Database
                            oDatabase = New SqlDatabase(strConnect)
                            ' The table is chosen by record type, and the row is keyed by the same
                            ' ActionCount and SeqNum. Requests leaves strSQL unchanged, but that
                            ' type has already been turned away by GetRecordID.
                            Select Case intRecordTypeID
                                Case RecordTypeEnum.Calls
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_CallAuditAttach" _
                                    & " Where ActionCount=" & intActionCount.ToString _
                                    & " AND SeqNum=" & intSeqNum.ToString
                                Case RecordTypeEnum.Tasks
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_ActionAuditAttach" _
                                    & " Where ActionCount=" & intActionCount.ToString _
                                    & " AND SeqNum=" & intSeqNum.ToString
                                Case RecordTypeEnum.Problems
                                    'problem
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_ProblemAuditAttach" _
                                    & " Where ActionCount=" & intActionCount.ToString _
                                    & " AND SeqNum=" & intSeqNum.ToString
                                Case RecordTypeEnum.ChangeRequests
                                    'change request
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_ChangeRequestAuditAttach" _
                                    & " Where ActionCount=" & intActionCount.ToString _
                                    & " AND SeqNum=" & intSeqNum.ToString
                                Case RecordTypeEnum.Requests
                                    'requests
                            End Select
                            ' Only the first matching row is used. With no row, nothing is written
                            ' and the request just completes.
                            myReader = CType(oDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
                            If myReader.Read() Then
                                If Not IsDBNull(myReader.Item("FileName")) Then
                                    strFileName = CStr(myReader.Item("FileName"))
                                End If
                                If Not IsDBNull(myReader.Item("FileSize")) Then
                                    intFileSize = CInt(myReader.Item("FileSize"))
                                End If

                                'Check for response type
                                Get_FileTypeProperties(objFTDataSet, strFileName, strContentType, blnSendAsAttachment)
                                ' Message files are handed to ShowMessage with the same keys only
                                ' when rendering is enabled and saveas=1 was not asked for. The
                                ' reader is closed first because Response.Redirect ends the
                                ' request with a ThreadAbortException, which the first catch
                                ' rethrows.
                                If blnRenderEmlAttachments = True And strContentType = "message/rfc822" And blnSaveAs = False Then
                                    myReader.Close()
                                    myReader = Nothing
                                    oDatabase = Nothing
                                    Response.Redirect("modules/ShowMessage/ShowMessage.aspx?siteid=" & CStr(oGlobalSettings.SiteID) & "&recordtypeid=" & intRecordTypeID.ToString & "&actioncount=" & intActionCount.ToString _
                                & "&seqnum=" & intSeqNum.ToString)
                                Else
                                    ' The buffer is sized from the stored FileSize column, not
                                    ' from the blob itself. For example, FileSize 2048 gives
                                    ' indexes 0 to 2047, and GetBytes copies up to that many
                                    ' bytes. A null FileSize leaves intFileSize at 0, which gives
                                    ' an empty buffer and an empty body.
                                    Dim blob(intFileSize - 1) As Byte
                                    myReader.GetBytes(myReader.GetOrdinal("FileObject"), 0, blob, 0, blob.Length)
                                    Response.Clear()
                                    Response.ContentType = strContentType
                                    ' With SendAsAttachment the browser is told to download the
                                    ' file. Otherwise only the file name is sent, and the browser
                                    ' may show the file inline.
                                    If blnSendAsAttachment = True Then
                                        Response.AddHeader("Content-Disposition", "attachment;filename=""" & strFileName & """")
                                    Else
                                        Response.AddHeader("Content-Disposition", "filename=""" & strFileName & """")
                                    End If

                                    Response.BinaryWrite(blob)
                                End If
                            End If
                            myReader.Close()
                            myReader = Nothing
                            oDatabase = Nothing
                        Else
                            ' Records that are unauthorised or unresolved go to denied.aspx.
                            ' Server.Transfer also ends the request with a ThreadAbortException,
                            ' which is why that exception is rethrown above rather than handled as
                            ' an error.
                            Server.Transfer("denied.aspx")
                        End If
                    Catch ex As System.Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        If myReader IsNot Nothing Then myReader.Close()
                        ' Any other failure closes the reader if it is open and shows the generic
                        ' error page without details.
                        Server.Transfer("~/SystemError.aspx")
                    End Try
                End If
            End If
            ' Marks the request complete so that ASP.NET skips the remaining pipeline events.
            System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
        Else
            'failed security check
        End If
    End Sub
    ''' <summary>
    ''' Finds the id of the call, task, problem or change request that owns an action count by
    ''' reading the matching audit table, and takes RecordID from the first row. It returns -1 for
    ''' Requests, for unknown types, when there is no row, and when the id is null; Page_Load treats
    ''' -1 as not authorised. Query errors are not caught here, and since Page_Load calls this
    ''' before its Try, they leave Page_Load unhandled.
    ''' </summary>
    Function GetRecordID(ByVal intActionCount As Integer, ByVal intRecordTypeID As Integer) As Integer
        Dim intRecordID As Integer = 0

        intRecordID = -1

        Dim oDatabase As Database
        oDatabase = New SqlDatabase(strConnect)
        Dim myReader As SqlClient.SqlDataReader
        Select Case intRecordTypeID
            Case RecordTypeEnum.Calls
                'call
                strSQL = "SELECT CallID AS RecordID" _
                & " FROM tbl_CallAudit WHERE ActionCount = " & intActionCount.ToString
            Case RecordTypeEnum.Tasks
                'task
                strSQL = "SELECT TaskID AS RecordID" _
            & " FROM tbl_ActionAudit WHERE ActionCount = " & intActionCount.ToString

            Case RecordTypeEnum.Problems
                'problem - 7.0 upgrade
                strSQL = "SELECT ProblemID AS RecordID" _
            & " FROM tbl_ProblemAudit WHERE ActionCount = " & intActionCount.ToString

            Case RecordTypeEnum.ChangeRequests
                'change request - 7.0 upgrade
                strSQL = "SELECT ChangeRequestID AS RecordID" _
            & " FROM tbl_ChangeRequestAudit WHERE ActionCount = " & intActionCount.ToString
            ' Requests have no audit table here, so they return -1 before any query runs.
            Case RecordTypeEnum.Requests
                'requests
                Return intRecordID
            Case Else
                Return intRecordID
        End Select
        myReader = CType(oDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        If myReader.Read() Then
            If Not IsDBNull(myReader.Item("RecordID")) Then
                intRecordID = CInt(myReader.Item("RecordID"))
            End If
        End If
        myReader.Close()
        myReader = Nothing
        oDatabase = Nothing
        Return intRecordID
    End Function
    ''' <summary>
    ''' Fills the caller's DataSet with every row of tbl_FileTypes, in FileTypeID order, and returns
    ''' False on any error. Page_Load ignores the result. After a failure the DataSet stays empty,
    ''' so the later Tables(0) lookup throws inside Page_Load's Try and the request ends on
    ''' SystemError.aspx.
    ''' </summary>
    Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean
        Dim blnSuccess As Boolean = True

        Try

            Dim oDatabase As Database
            oDatabase = New SqlDatabase(strConnect)

            strSQL = "SELECT FileExtension, MimeType, SendAsAttachment" _
            & " FROM tbl_FileTypes Order By FileTypeID"
            objFTDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
            oDatabase = Nothing
        Catch ex As Exception
            blnSuccess = False
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Resets both ByRef outputs, takes the text after the last dot as the extension, and looks
    ''' that extension up in the first table of the file-type set. The first matching row supplies
    ''' MimeType (column 1) and SendAsAttachment (column 2); a null in either falls back to an empty
    ''' string or False. An empty name, a name without a dot, or an unlisted extension leaves the
    ''' outputs as an empty string and False.
    ''' </summary>
    Sub Get_FileTypeProperties(ByVal objFTDataSet As DataSet, ByVal strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)
        'Compare to allowed types (7.1 - get acceptable types from siteparms)
        Dim strExt As String = String.Empty

        strContentType = ""
        blnSendAsAttachment = False

        ' Len gives 0 for Nothing as well as for an empty string, so both skip the lookup.
        If Len(strFileName) Then
            If InStrRev(strFileName, ".", -1, CompareMethod.Text) > 0 Then
                ' For example, in "notes.v2.txt" the last dot is at position 9, so Mid starts at
                ' 10 and yields "txt" without the dot. The length argument, 12-9+1=4, is one more
                ' than needed, and Mid clips it.
                strExt = Mid(strFileName, InStrRev(strFileName, ".", -1, CompareMethod.Text) + 1, strFileName.Length - InStrRev(strFileName, ".", -1, CompareMethod.Text) + 1)
            End If

            Dim strSearchString As String
            Dim foundrows() As DataRow
            Dim MyRow As DataRow
            strSearchString = ""
            ' Single quotes are doubled, as the DataTable filter syntax requires for a quote
            ' inside a string literal.
            strSearchString = "FileExtension = '" & strExt.Replace("'", "''") & "'"
            foundrows = objFTDataSet.Tables(0).Select(strSearchString)
            If foundrows.Length Then
                MyRow = CType(foundrows.GetValue(0), DataRow)
                If Not IsDBNull(MyRow(1)) Then
                    strContentType = CStr(MyRow(1))
                Else
                    strContentType = ""
                End If
                If Not IsDBNull(MyRow(2)) Then
                    blnSendAsAttachment = CBool(MyRow(2))
                Else
                    blnSendAsAttachment = False
                End If
            End If
            MyRow = Nothing
            foundrows = Nothing
        End If
    End Sub
End Class
