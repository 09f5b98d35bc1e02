' Sends one attachment from a stored email to the browser, with the content type and download
' behaviour taken from a file type table. Page_Load reads the same query values as the message
' page plus a 1-based attid, loads the file type table through Load_FileTypes, finds the owning
' record with GetRecordID and runs the permission check for its type. It then reads the raw
' message from the matching attachment table and saves the chosen attachment to memory.
' Get_FileTypeProperties picks the MIME type and whether to force a download, based on the file
' extension. Failures go to the denied or system error page.
Option Compare Text
#Region "Namespaces"
Imports System.IO
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
#End Region

Public Class ShowMessageAttachment
    Inherits System.Web.UI.Page

#Region "Properties"
    ''' <summary>
    ''' Each method sets this just before using it: Load_FileTypes first, then GetRecordID, then
    ''' Page_Load for the blob query.
    ''' </summary>
    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#End Region

#Region "Page_Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intActionCounter As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intAttID As Integer = 0
        Dim strContentType As String = String.Empty
        Dim strName As String = String.Empty
        Dim blnMessage As Boolean = False
        Dim blnSendAsAttachment As Boolean = False

        Dim objFTDataSet As New DataSet

        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        blnMessage = False
        blnSendAsAttachment = False


        'Security checks
        If oSecurityCheck.RunCheck <> True Then
            ' A failed RunCheck returns without writing anything and without reaching
            ' CompleteRequest.
            Exit Sub
        End If

        If Not (Page.IsPostBack) Then

            If IsNumeric(Request.QueryString("siteid")) Then
                Dim dummy As Integer = CInt(Request.QueryString("siteid"))
            End If

            ' Uses the same defaults as the message page: type 1 when missing, 0 for the others.
            ' attid must also be non-zero for anything to be served.
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 1
            End If

            If IsNumeric(Request.QueryString("actioncount")) Then
                intActionCounter = CInt(Request.QueryString("actioncount"))
            Else
                intActionCounter = 0
            End If

            If IsNumeric(Request.QueryString("seqnum")) Then
                intSeqNum = CInt(Request.QueryString("seqnum"))
            Else
                intSeqNum = 0
            End If

            If IsNumeric(Request.QueryString("attid")) Then
                intAttID = CInt(Request.QueryString("attid"))
            Else
                intAttID = 0
            End If

            'Get the message attachments for display
            If ((intRecordTypeID <> 0) And (intActionCounter <> 0) And (intSeqNum <> 0) And (intSiteID <> 0) And (intAttID <> 0)) Then

                ' The file type table is loaded before the permission check; its False result is
                ' not checked.
                Load_FileTypes(objFTDataSet)

                intRecordID = GetRecordID(intActionCounter, intRecordTypeID)

                ' When GetRecordID returns -1, blnMessage stays False and the branch below
                ' transfers to the denied page.
                If intRecordID <> -1 Then

                    blnMessage = True

                    'Additional security checks
                    Select Case intRecordTypeID
                        Case 3 'Call Type
                            'D'ont bother to run it - no permissions anyway
                        Case 1 'Call
                            ' A non-zero result from each check keeps access; zero denies it.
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

                End If

                Try

                    If blnMessage = True Then

                        Dim MyMemoryStream As MemoryStream = Nothing
                        Dim MyBinaryWriter As BinaryWriter = Nothing
                        Dim db As New SqlDatabase(strConnect)

                        Select Case intRecordTypeID
                            Case 1 'Call
                                strSQL = "Select FileName, FileObject From tbl_CallAuditAttach Where ActionCount=" & intActionCounter.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 2 'Task
                                strSQL = "Select FileName, FileObject From tbl_ActionAuditAttach Where ActionCount=" & intActionCounter.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 4 'Problem
                                strSQL = "Select FileName, FileObject From tbl_ProblemAuditAttach Where ActionCount=" & intActionCounter.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 8 'Change Request
                                strSQL = "Select FileName, FileObject From tbl_ChangeRequestAuditAttach Where ActionCount=" & intActionCounter.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 3 'Call Type
                                'Don't bother

                        End Select

                        Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

                        ' The Finally block closes the reader even when reading the blob throws.
                        Try
                            If dr.Read = True Then
                                MyMemoryStream = New MemoryStream()
                                MyBinaryWriter = New BinaryWriter(MyMemoryStream)

                                Dim retval As Long = dr.GetBytes(dr.GetOrdinal("FileObject"), 0, Nothing, 0, 0)
                                ' Inclusive VB bounds make this array one element longer than the
                                ' value; only retval bytes are copied.
                                Dim buffer As Byte() = New [Byte](retval) {}
                                'Read bytes into buffer
                                dr.GetBytes(dr.GetOrdinal("FileObject"), 0, buffer, 0, retval)
                                'Write buffer to memory stream
                                MyBinaryWriter.Write(buffer, 0, retval)
                                MyBinaryWriter.Flush()
                            End If
                        Finally
                            dr.Close()
                        End Try

                        dr = Nothing
                        db = Nothing

                        Try
                            'Parse the memory stream
                            Dim objParser As New Quiksoft.EasyMail.Parse.EmailMessage(MyMemoryStream)

                            'Position the memory stream back to the beginning.
                            MyMemoryStream.Position = 0

                            ' attid is 1-based, as written by AttachmentsList, so attid=1 reads
                            ' Attachments(0). An out-of-range attid throws and ends at the system
                            ' error page.
                            strName = objParser.Attachments(intAttID - 1).GetValidFileName()
                            Dim byteAttach(objParser.Attachments(intAttID - 1).Length - 1) As Byte
                            Dim MyStream As MemoryStream = Nothing
                            MyStream = New MemoryStream()
                            objParser.Attachments(intAttID - 1).Save(MyStream)
                            MyStream.Position = 0

                            ' ToArray copies the whole stream regardless of Position, replacing
                            ' the array declared above.
                            byteAttach = MyStream.ToArray()

                            Get_FileTypeProperties(objFTDataSet, strName, strContentType, blnSendAsAttachment)

                            ' Clearing the response drops any buffered page output, so only the
                            ' attachment bytes are sent.
                            Response.Clear()
                            Response.ContentType = strContentType

                            ' With SendAsAttachment set, the header tells the browser to download
                            ' the file; otherwise only the file name is given.
                            If blnSendAsAttachment Then
                                Response.AddHeader("Content-Disposition", "attachment;filename=" & strName)
                            Else
                                Response.AddHeader("Content-Disposition", "filename=" & strName)
                            End If

                            Response.BinaryWrite(byteAttach)

                            MyStream.Close()
                            MyStream.Dispose()
                            MyStream = Nothing

                        Catch ex As Exception
                            Server.Transfer("~/SystemError.aspx")
                        End Try

                        MyBinaryWriter.Close()
                        MyBinaryWriter.Dispose()
                        MyBinaryWriter = Nothing

                        MyMemoryStream.Close()
                        MyMemoryStream.Dispose()
                        MyMemoryStream = Nothing

                    Else
                        Server.Transfer("../../denied.aspx")
                    End If

                Catch ex As Exception
                    Server.Transfer("~/SystemError.aspx")
                End Try

            End If

        End If

        ' Asks ASP.NET to skip the remaining pipeline events. It is reached on every path except a
        ' failed RunCheck.
        Context.Current.ApplicationInstance.CompleteRequest()

    End Sub
#End Region

#Region "GetRecordID"
    ''' <summary>
    ''' Works like the message page's lookup, but returns -1 straight away for type 3 and unknown
    ''' types instead of testing strSQL. It also returns -1 when no row matches or the id is null.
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
                Return intRecordID
            Case Else
                Return intRecordID
        End Select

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

#Region "Load_FileTypes"
    ''' <summary>
    ''' Replaces the caller's DataSet with every file type row in FileTypeID order. Its columns are
    ''' extension, MIME type and send-as-attachment, which Get_FileTypeProperties reads by position.
    ''' Returns False if the query throws, leaving the DataSet as it was passed in.
    ''' </summary>
    Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean

        Dim returnStatus As Boolean = True

        Try
            Dim db As New SqlDatabase(strConnect)

            strSQL = "SELECT FileExtension, MimeType, SendAsAttachment FROM tbl_FileTypes Order By FileTypeID"
            objFTDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

            db = Nothing
        Catch ex As Exception
            returnStatus = False
        End Try

        Return returnStatus

    End Function
#End Region

#Region "Get_FileTypeProperties"
    ''' <summary>
    ''' Starts from an empty content type and no forced download, and overwrites both from the first
    ''' file type row whose extension matches the file name.
    ''' </summary>
    Sub Get_FileTypeProperties(objFTDataSet As System.Data.DataSet, strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)

        Dim strExt As String = String.Empty
        strContentType = ""
        blnSendAsAttachment = False

        If Len(strFileName) <> 0 Then

            If InStrRev(strFileName, ".") > 0 Then
                ' Example: for "report.pdf" the last dot is at 7, so Mid starts at 8 and asks for
                ' 10 - 7 + 1 = 4 characters. Mid stops at the end of the string and yields "pdf".
                ' A name without a dot leaves the extension empty.
                strExt = Mid(strFileName, (InStrRev(strFileName, ".") + 1), (strFileName.Length - InStrRev(strFileName, ".") + 1))
            End If

            Dim strSelect As String = ""
            ' Single quotes are doubled so that the extension is a valid DataTable.Select string
            ' literal. Select compares text case-insensitively by default, so "PDF" matches "pdf".
            strSelect = "FileExtension = '" & strExt.Replace("'", "''") & "'"
            Dim objFTRows() As DataRow = objFTDataSet.Tables(0).Select(strSelect)
            Dim objFTRow As System.Data.DataRow

            If objFTRows.Length <> 0 Then

                ' Rows come back in FileTypeID order, so the lowest FileTypeID wins when an
                ' extension is listed more than once.
                objFTRow = CType(objFTRows.GetValue(0), DataRow)

                ' A null MIME type or flag falls back to an empty type and no forced download.
                If Not IsDBNull(objFTRow.Item(1)) Then
                    strContentType = CType(objFTRow.Item(1), String)
                Else
                    strContentType = ""
                End If

                If Not IsDBNull(objFTRow.Item(2)) Then
                    blnSendAsAttachment = CType(objFTRow.Item(2), Boolean)
                Else
                    blnSendAsAttachment = False
                End If

            End If

            objFTRow = Nothing
            objFTRows = Nothing

        End If

    End Sub
#End Region

End Class
