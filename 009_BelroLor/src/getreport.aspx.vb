' Streams one stored attachment back to the browser as a file. Page_Load reads the audit entry
' (actioncount), the sequence number and the record type from the query string, and uses
' GetRecordID to map the audit entry to its parent record. The matching SecurityCheck method then
' decides whether the session user may see that record. Load_FileTypes fills the extension-to-MIME
' table that SetContentType consults, so it must run before any lookup. The page-level strSQL
' field is overwritten by each query, and each query method opens its own database object from
' strConnect.
Option Compare Text

Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Text

Public Class getstream
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Keys are upper-cased file extensions without the dot, and values are MIME types. Hashtable
    ''' keys compare case-sensitively, which is why both filling and lookup apply UCase.
    ''' </summary>
    Dim hshFileTypes As New Hashtable
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer
        Dim strFilename As String = String.Empty
        Dim intSize As Integer = 0
        Dim strMimeType As String = String.Empty
        Dim blnValidCheck As Boolean = False

        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        blnValidCheck = False
        ' RunCheck gates the whole page. When it fails, nothing below runs and no file is written.
        If oSecurityCheck.RunCheck() Then
            If Not Page.IsPostBack Then
                ' IsNumeric accepts values such as "2.5", which the implicit conversion rounds to
                ' an Integer. A number beyond Integer range throws here, outside the Try.
                If IsNumeric(Request.QueryString.Item("actioncount")) Then
                    intActionCount = Request.QueryString.Item("actioncount")
                Else
                    intActionCount = 0
                End If
                If IsNumeric(Request.QueryString.Item("recordtypeid")) Then
                    intRecordTypeID = Request.QueryString.Item("recordtypeid")
                Else
                    ' The queries below map the type codes to tables: 1 calls, 2 tasks, 4
                    ' problems, 8 change requests, and 3 global attachments.
                    intRecordTypeID = 1 'CALL
                End If
                If IsNumeric(Request.QueryString.Item("seqnum")) Then
                    intSeqNum = Request.QueryString.Item("seqnum")
                Else
                    intSeqNum = 0
                End If
                ' Both the audit entry and the sequence number are required, and a zero or missing
                ' value leaves the page doing nothing.
                If intActionCount <> 0 And intSeqNum <> 0 Then
                    Load_FileTypes()
                    intRecordID = GetRecordID(intActionCount, intRecordTypeID)
                    ' A result of -1 means there is no audit row or its parent ID is null.
                    ' blnValidCheck then stays False and the download is blocked.
                    If intRecordID <> -1 Then
                        blnValidCheck = True
                        Select Case intRecordTypeID
                            Case 1
                                ' Each check returns 0 when the user may not see the parent
                                ' record, and any other value keeps access granted.
                                If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                    blnValidCheck = False
                                End If
                            Case 2
                                If oSecurityCheck.CheckTask(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                    blnValidCheck = False
                                End If
                            Case 4
                                If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                    blnValidCheck = False
                                End If
                            Case 8
                                If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                    blnValidCheck = False
                                End If
                            Case 3
                                ' Global Attach - no checks required
                        End Select
                    End If
                    Try
                        If blnValidCheck Then
                            Dim db As SqlDatabase = New SqlDatabase(strConnect)
                            Select Case intRecordTypeID
                                Case 1
                                    ' An attachment is identified by its audit entry plus its
                                    ' sequence number within that entry. Only the first matching
                                    ' row is read.
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_CallAuditAttach Where ActionCount=" + intActionCount.ToString + " AND SeqNum=" + intSeqNum.ToString
                                Case 2
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_ActionAuditAttach Where ActionCount=" + intActionCount.ToString + " AND SeqNum=" + intSeqNum.ToString
                                Case 4
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_ProblemAuditAttach Where ActionCount=" + intActionCount.ToString + " AND SeqNum=" + intSeqNum.ToString
                                Case 8
                                    strSQL = "Select FileName, FileSize, FileObject From tbl_ChangeRequestAuditAttach Where ActionCount=" + intActionCount.ToString + " AND SeqNum=" + intSeqNum.ToString
                                Case 3
                            End Select
                            Dim drRecord As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
                            Try
                                If drRecord.Read Then
                                    If Not IsDBNull(drRecord.Item("FileName")) Then strFilename = drRecord.Item("FileName")
                                    If Not IsDBNull(drRecord.Item("FileSize")) Then intSize = drRecord.Item("FileSize")
                                    ' FileSize sizes the buffer: a size of 2048 gives indices 0 to
                                    ' 2047, while a null or zero size gives an empty array, so
                                    ' nothing is copied. GetBytes copies at most the array's
                                    ' length from the start of FileObject.
                                    Dim imageBytes(Math.Max(intSize, 0) - 1) As Byte
                                    drRecord.GetBytes(drRecord.GetOrdinal("FileObject"), 0, imageBytes, 0, imageBytes.Length)
                                    strMimeType = SetContentType(strFilename)
                                    Response.Clear()
                                    ' With buffering off, the bytes go to the client as they are
                                    ' written rather than after the page finishes.
                                    Response.Buffer = False
                                    Response.ContentType = strMimeType
                                    ' The header carries only a filename, with no inline or
                                    ' attachment type. An unknown extension still sends an empty
                                    ' content type.
                                    Response.AddHeader("Content-Disposition", "filename=""" & strFilename & """")
                                    Response.BinaryWrite(imageBytes)

                                End If
                            Finally
                                ' Closes the reader even when writing fails, before the outer
                                ' Catch moves to the error page.
                                drRecord.Close()
                            End Try
                            drRecord = Nothing
                            db = Nothing
                        End If
                    Catch ex As Exception
                        ' Any database or write failure hands the request to the shared error
                        ' page.
                        Server.Transfer("~/SystemError.aspx")
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the text after the last dot and looks it up upper-cased. For "report.pdf" the dot is
    ''' at position 7, so Mid starts at 8 with length 10-7+1=4; Mid clamps this to the 3 remaining
    ''' characters, giving "pdf" and the key "PDF". An empty name or an unlisted extension returns
    ''' an empty string, and a name with no dot looks up an empty extension.
    ''' </summary>
    Public Function SetContentType(strFileName As String) As String
        Dim strMimeType As String = String.Empty, strFileExtension As String = String.Empty
        If Len(strFileName) Then
            If InStrRev(strFileName, ".") > 0 Then
                strFileExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1, strFileName.Length - InStrRev(strFileName, ".") + 1)
            End If
            If hshFileTypes.ContainsKey(UCase(strFileExtension)) Then
                strMimeType = hshFileTypes.Item(UCase(strFileExtension))
            End If
        End If
        Return strMimeType
    End Function

    ''' <summary>
    ''' Maps an audit entry to the ID of the record it belongs to, using the audit table for the
    ''' given record type. It reads only the first row and returns -1 when no row matches or the ID
    ''' is null.
    ''' </summary>
    Public Function GetRecordID(intActionCount As Integer, intRecordTypeID As Integer) As Integer
        GetRecordID = 0
        GetRecordID = -1
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Select Case intRecordTypeID
            Case 1
                strSQL = "SELECT CallID AS RecordID FROM tbl_CallAudit WHERE ActionCount = " & intActionCount.ToString
            Case 2
                strSQL = "SELECT TaskID AS RecordID FROM tbl_ActionAudit WHERE ActionCount = " & intActionCount.ToString
            Case 4
                strSQL = "SELECT ProblemID AS RecordID FROM tbl_ProblemAudit WHERE ActionCount = " & intActionCount.ToString
            Case 8
                strSQL = "SELECT ChangeRequestID AS RecordID FROM tbl_ChangeRequestAudit WHERE ActionCount = " & intActionCount.ToString
            Case 3
                ' no ActionCount for attachments, changed when it is force to use the audit table also.
        End Select
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read() Then
            If Not IsDBNull(dr.Item("RecordID")) Then GetRecordID = CInt(dr.Item("RecordID"))
        End If
        dr.Close()
        dr = Nothing
        db = Nothing
    End Function

    ''' <summary>
    ''' Reads every extension and MIME pair, skipping rows with a null in either column.
    ''' Hashtable.Add throws on a repeated key, so two extensions that match after upper-casing make
    ''' the load fail. The return value is always True, and Page_Load ignores it.
    ''' </summary>
    Public Function Load_FileTypes() As Boolean
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT FileExtension, MimeType FROM tbl_FileTypes"
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        While dr.Read()
            If Not IsDBNull(dr.Item("FileExtension")) Then
                If Not IsDBNull(dr.Item("MimeType")) Then
                    hshFileTypes.Add(UCase(dr.Item("FileExtension")), dr.Item("MimeType"))
                End If
            End If
        End While
        dr.Close()
        dr = Nothing
        Return True
    End Function

End Class
