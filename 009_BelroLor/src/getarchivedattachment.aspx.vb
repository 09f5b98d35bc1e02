' Sends one archived attachment of a call or task to the browser. Page_Load reads the record type,
' record ID, action count and sequence number from the query string and checks that the session
' user may see the record. It then asks belroLorArchiveViewerTools for the connection string of
' the archive that holds the record, reads the stored file and writes its bytes. Load_FileTypes
' fills a data set of extensions, MIME types and attachment flags, and Get_FileTypeProperties uses
' it to choose the Content-Type and whether the browser is told to save the file. Refused records
' go to denied.aspx and other errors to SystemError.aspx.
Option Compare Text

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Partial Class getarchivedattachment
    Inherits System.Web.UI.Page

    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Application database, used for the file-type table and handed to the archive tools before
    ''' their lookup.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Private obelroLorArchiveViewerTools As New belroLorArchiveViewerTools
    Public oGlobalSettings As New GlobalSettings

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim strFileName As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim strContentType As String = String.Empty
        Dim blnSendAsAttachment As Boolean = False
        Dim blnGetRecord As Boolean = False
        Dim objFTDataSet As New DataSet

        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        blnGetRecord = False
        blnSendAsAttachment = False

        If Not Page.IsPostBack Then
            Dim intRequestedSiteID As Integer
            ' Each query value falls back to a default when it is missing or not numeric: the
            ' configured site, record type 1, and 0 for the others, which the test below treats as
            ' absent.
            If IsNumeric(Request.QueryString("siteid")) Then
                intRequestedSiteID = CInt(Request.QueryString("siteid"))
            Else
                intRequestedSiteID = intSiteID
            End If

            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            Else
                intRecordID = 0
            End If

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

            ' And evaluates all four tests. Any zero, including a site ID of 0 from the global
            ' settings, skips everything, and the request ends with an empty response.
            If intActionCount <> 0 And intSeqNum <> 0 And intSiteID <> 0 And intRecordID <> 0 Then

                ' If loading fails, the data set comes back without tables, so the extension
                ' lookup below throws and the catch sends the user to SystemError.aspx.
                Load_FileTypes(objFTDataSet)

                ' A record ID of -1 leaves blnGetRecord False, which leads to denied.aspx.
                If intRecordID <> -1 Then
                    blnGetRecord = True
                    Select Case intRecordTypeID
                        Case 1
                            ' OrElse keeps the cast from running when there is no session user. A
                            ' zero from CheckCall means the user may not see this call.
                            If Session("HD_USER") Is Nothing OrElse 0 = oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) Then
                                blnGetRecord = False
                            Else

                                obelroLorArchiveViewerTools.ConnectionString = strConnect
                                ' The archive lookup must succeed before ArchiveConnectionString
                                ' is read below; a False result is handled like a refused check.
                                If Not obelroLorArchiveViewerTools.GetArchiveDetailsByCallID(intRecordID) Then
                                    blnGetRecord = False
                                End If
                            End If
                        Case 2
                            If Session("HD_USER") Is Nothing OrElse 0 = oSecurityCheck.CheckTask(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) Then
                                blnGetRecord = False
                            Else
                                obelroLorArchiveViewerTools.ConnectionString = strConnect
                                If Not obelroLorArchiveViewerTools.GetArchiveDetailsByTaskID(intRecordID) Then
                                    blnGetRecord = False
                                End If
                            End If
                    End Select
                End If

                Dim rdr As SqlDataReader = Nothing
                Try
                    If blnGetRecord Then

                        Dim db As New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)
                        Select Case intRecordTypeID
                            Case 1
                                ' The record ID goes in as the @RecordID parameter; action count
                                ' and sequence number are the integers parsed above. Type 1 reads
                                ' the call attachment table and type 2 the task one.
                                strSQL = "Select FileName, FileSize, FileObject From tbl_CallAuditAttach Where CallID=@RecordID AND ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 2
                                strSQL = "Select FileName, FileSize, FileObject From tbl_ActionAuditAttach Where TaskID=@RecordID AND ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                        End Select

                        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
                        db.AddInParameter(cmd, "@RecordID", DbType.Int32, intRecordID)
                        rdr = db.ExecuteReader(cmd)
                        ' Only the first matching row is sent. With no row, nothing is written and
                        ' the response stays empty.
                        If rdr.Read() Then
                            If Not IsDBNull(rdr.Item("FileName")) Then
                                strFileName = CType(rdr.Item("FileName"), String)
                            End If

                            If Not IsDBNull(rdr.Item("FileSize")) Then
                                intFileSize = CType(rdr.Item("FileSize"), Integer)
                            End If

                            ' The buffer is sized from the stored FileSize: for example, 1024
                            ' gives Byte(1023), which is 1024 elements. A null FileSize leaves 0
                            ' and an empty array, so no bytes are sent. GetBytes copies that many
                            ' bytes from FileObject, column 2.
                            Dim arrFile As Byte() = New Byte(intFileSize - 1) {}
                            rdr.GetBytes(2, 0, arrFile, 0, arrFile.Length)

                            Get_FileTypeProperties(objFTDataSet, strFileName, strContentType, blnSendAsAttachment)

                            Response.Clear()
                            Response.ContentType = strContentType
                            ' With the attachment flag, the browser is told to save the file;
                            ' otherwise it gets only the name and may show the file inline.
                            If blnSendAsAttachment Then
                                Response.AddHeader("Content-Disposition", "attachment;filename=""" & strFileName & """")
                            Else
                                Response.AddHeader("Content-Disposition", "filename=""" & strFileName & """")
                            End If
                            Response.BinaryWrite(arrFile)
                        End If
                        rdr.Close()
                        rdr = Nothing
                        db = Nothing
                    Else
                        Server.Transfer("denied.aspx")
                    End If
                Catch ex As System.Threading.ThreadAbortException
                    ' Server.Transfer ends the response by raising ThreadAbortException, so it is
                    ' rethrown here rather than turned into a system error by the general handler
                    ' below.
                    Throw
                Catch ex As Exception
                    If rdr IsNot Nothing Then rdr.Close()
                    Server.Transfer("~/SystemError.aspx")
                End Try
            End If

        End If
        ' Reached on every path that does not transfer, so the pipeline skips straight to
        ' EndRequest.
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    ''' <summary>
    ''' Reads every file type into objFTDataSet, ordered by FileTypeID, so with duplicate extensions
    ''' the lowest ID is the first match in Get_FileTypeProperties. Returns False on any error and
    ''' leaves the argument as it was passed in.
    ''' </summary>
    Public Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean
        Dim blnReturn As Boolean = True

        Try
            Dim db As New SqlDatabase(strConnect)
            strSQL = "SELECT FileExtension, MimeType, SendAsAttachment FROM tbl_FileTypes Order By FileTypeID"

            objFTDataSet = db.ExecuteDataSet(System.Data.CommandType.Text, strSQL)
            db = Nothing
        Catch ex As Exception
            blnReturn = False
        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Sets strContentType and blnSendAsAttachment from the row whose FileExtension matches the
    ''' file's extension, or leaves them empty and False when the name is empty or no row matches.
    ''' Example: "report.pdf" has its last dot at 7, so Mid starts at 8 and asks for 10 - 7 + 1 = 4
    ''' characters, stops at the end and returns "pdf".
    ''' </summary>
    Public Sub Get_FileTypeProperties(ByVal objFTDataSet As DataSet, ByVal strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)
        Dim strExtension As String = String.Empty

        strContentType = ""
        blnSendAsAttachment = False

        If Len(strFileName) <> 0 Then
            ' A name with no dot keeps an empty extension, which matches only rows whose
            ' FileExtension is empty.
            If InStrRev(strFileName, ".") > 0 Then
                strExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1, strFileName.Length - InStrRev(strFileName, ".") + 1)
            End If
            Dim strSearch As String = ""
            ' Single quotes are doubled because the extension sits inside a quoted literal of a
            ' DataTable.Select filter. That filter is case-insensitive by default, so "PDF" finds
            ' "pdf".
            strSearch = "FileExtension = '" & strExtension.Replace("'", "''") & "'"
            Dim rowFind() As DataRow = objFTDataSet.Tables(0).Select(strSearch)
            Dim row As DataRow
            If rowFind.Length <> 0 Then
                ' Columns are read by position in the SELECT order: 1 is MimeType and 2 is
                ' SendAsAttachment. Null values fall back to the defaults set above.
                row = CType(rowFind.GetValue(0), DataRow)

                If Not IsDBNull(row(1)) Then
                    strContentType = CType(row(1), String)
                Else
                    strContentType = ""
                End If

                If Not IsDBNull(row(2)) Then
                    blnSendAsAttachment = CType(row(2), Boolean)
                Else
                    blnSendAsAttachment = False
                End If
            End If
            row = Nothing
            rowFind = Nothing
        End If
    End Sub

End Class
