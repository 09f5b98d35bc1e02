' Sends one stored knowledge base attachment to the browser as a file. The article id and sequence
' number come from the query string. When KBSearchModule is 3, the user must be signed in and
' allowed to see the article. The code then loads the file type table and reads the attachment's
' name, size and bytes. It looks up the MIME type and whether to force a download by the file's
' extension, and writes the bytes as the response. Load_FileTypes must fill the DataSet before
' Get_FileTypeProperties reads its first table.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class kb_getattachment
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0

    ''' <summary>
    ''' Uses the global settings connection string, while the knowledge base object gets strConnect
    ''' in Page_Load.
    ''' </summary>
    Private oSecurityCheck As New SecurityCheck
    Private oKnowledgeBase As New AlreRen.belroLor.Library.KnowledgeBase

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intUserID As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intArticleID As Integer = 0
        Dim strFileName As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim strContentType As String = String.Empty
        Dim blnSendAsAttachment As Boolean = False
        Dim objFTDataSet As New DataSet

        strContentType = ""
        strFileName = ""
        intFileSize = 0

        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oKnowledgeBase.ConnectionString = strConnect
        blnSendAsAttachment = False                         'Set to nothing.
        If (Not Page.IsPostBack) Then

            If (IsNumeric(Request.QueryString("siteid"))) Then
                Dim intRequestedSiteID As Integer = CInt(Request.QueryString("siteid"))
            End If

            If (IsNumeric(Request.QueryString("articleid"))) Then
                intArticleID = CInt(Request.QueryString("articleid"))
            Else
                intArticleID = 0
            End If

            If (IsNumeric(Request.QueryString("seqnum"))) Then
                intSeqNum = CInt(Request.QueryString("seqnum"))
            Else
                intSeqNum = 0
            End If

            'Validate access using new security module
            If (oGlobalSettings.KBSearchModule = 3) Then
                Dim blnAccessGranted As Boolean = False
                If (oSecurityCheck.RunCheck()) Then
                    intUserID = oSecurityCheck.UserID
                Else
                    'User not logged on
                    Response.Redirect("../../denied.aspx")
                End If
                'Verify use has access to that department that the article is posted
                blnAccessGranted = oKnowledgeBase.IsUserAllowed(intArticleID, intUserID)
                ' Response.Redirect ends the request, so nothing below runs for a denied user.
                ' This check sits outside the Try, so that end is not caught as an error.
                If Not blnAccessGranted Then
                    Response.Redirect("../../denied.aspx")
                End If
            End If
            'END new security module


            If (((intArticleID <> 0) And (intSeqNum <> 0)) And (intSiteID <> 0)) Then

                ' If loading fails, objFTDataSet stays the empty DataSet created above. The later
                ' lookup on its first table then throws, and the Catch sends the user to the error
                ' page.
                Call Load_FileTypes(objFTDataSet)

                Dim objDR As SqlClient.SqlDataReader = Nothing
                Try
                    Dim db As New SqlDatabase(strConnect)
                    'First, get the filename and the filesize.
                    strSQL = "Select FileName, FileSize, FileObject From tbl_kbarticlesattach Where ArticleID=" + intArticleID.ToString + " AND SeqNum=" + intSeqNum.ToString
                    objDR = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
                    ' No matching row means nothing is written.
                    If (objDR.Read()) Then
                        If (Not IsDBNull(objDR("FileName"))) Then
                            strFileName = CStr(objDR("FileName"))
                        End If
                        If (Not IsDBNull(objDR("FileSize"))) Then
                            intFileSize = CInt(objDR("FileSize"))
                        End If
                        ' The buffer is sized from the stored FileSize, so a size of 0 gives an
                        ' empty array and no bytes are sent.
                        Dim bytFileData(intFileSize - 1) As Byte
                        ' Column ordinal 2 is FileObject in the SELECT above.
                        Dim lngNumBytes As Long = CLng(objDR.GetBytes(2, 0, bytFileData, 0, bytFileData.Length))

                        Call Get_FileTypeProperties(objFTDataSet, strFileName, strContentType, blnSendAsAttachment)
                        ' Clearing first keeps any buffered page output from being mixed into the
                        ' file bytes.
                        Response.Clear() 'Remove all content from the response buffer.
                        Response.ContentType = strContentType  'Set the content type on the response stream.

                        If (blnSendAsAttachment) Then
                            ' An "attachment" disposition asks the browser to download. The bare
                            ' filename form lets it show the file inline when it can.
                            Response.AddHeader("Content-Disposition", "attachment;filename=""" + strFileName + """")
                        Else
                            Response.AddHeader("Content-Disposition", "filename=""" + strFileName + """")
                        End If
                        Response.BinaryWrite(bytFileData)
                    End If
                    objDR.Close()
                    objDR = Nothing
                Catch exAny As Exception
                    ' Any failure while reading or writing sends the user to the system error
                    ' page.
                    Server.Transfer("~/SystemError.aspx")
                Finally
                    If (objDR IsNot Nothing) Then
                        objDR.Close()
                    End If
                End Try
            End If
        End If
        ' Asks ASP.NET to skip the remaining application pipeline events, whether or not a file
        ' was sent.
        System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    ''' <summary>
    ''' Returns False on a database error and leaves the caller's DataSet as it was.
    ''' </summary>
    Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean
        Dim blnReturn As Boolean = True

        Try
            Dim db As New SqlDatabase(strConnect)
            strSQL = "SELECT FileExtension, MimeType, SendAsAttachment FROM tbl_FileTypes Order By FileTypeID"
            objFTDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            db = Nothing
        Catch exAny As Exception
            blnReturn = False
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Both outputs are reset first, so an unknown extension yields an empty content type and an
    ''' inline response.
    ''' </summary>
    Sub Get_FileTypeProperties(ByVal objFTDataSet As DataSet, ByVal strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)
        Dim strFileExt As String = ""

        strContentType = ""
        blnSendAsAttachment = False

        If (Len(strFileName) <> 0) Then
            If (InStrRev(strFileName, ".", -1, CompareMethod.Text) > 0) Then
                ' Takes the text after the last dot. For "report.pdf" the dot is at 7, so Mid
                ' starts at 8 with length 4 and returns "pdf", since Mid stops at the end of the
                ' string. A name without a dot leaves the extension empty.
                strFileExt = Mid(strFileName, InStrRev(strFileName, ".", -1, CompareMethod.Text) + 1, strFileName.Length - InStrRev(strFileName, ".", -1, CompareMethod.Text) + 1)
            End If

            Dim strFTSearch As String = ""
            ' Single quotes are doubled so a quote in the extension cannot break the DataTable
            ' filter expression.
            strFTSearch = ("FileExtension = '" & Replace(strFileExt, "'", "''") & "'")
            Dim arrFTRows() As DataRow = objFTDataSet.Tables(0).Select(strFTSearch)
            Dim objFTInfo As DataRow

            If (arrFTRows.Length <> 0) Then
                ' Only the first match is used, so duplicate extensions resolve to the lowest
                ' FileTypeID. Columns 1 and 2 are MimeType and SendAsAttachment in the query's
                ' order.
                objFTInfo = CType(arrFTRows.GetValue(0), DataRow)
                If (Not IsDBNull(objFTInfo.Item(1))) Then
                    strContentType = CStr(objFTInfo.Item(1))
                Else
                    strContentType = ""
                End If
                If (Not IsDBNull(objFTInfo.Item(2))) Then
                    blnSendAsAttachment = CBool(objFTInfo.Item(2))
                Else
                    blnSendAsAttachment = False
                End If
            End If
            objFTInfo = Nothing
            arrFTRows = Nothing
        End If
    End Sub

End Class
