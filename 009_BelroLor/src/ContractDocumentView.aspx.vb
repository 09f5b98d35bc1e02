' Sends one stored attachment back to the browser as the response body. On the first request,
' SeqNum and RecordID are read from the query string. When SeqNum is not zero, the page loads the
' map from file extension to MIME type, fetches the row, and writes its bytes with a content type
' chosen from the file name. Load_FileTypes must run before SetContentType, because the map starts
' out empty on each request. Postbacks are sent to the denied page.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ContractDocumentView
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strSQL As String
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private objSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Keys are upper-case extensions and values are MIME types, filled on each request by
    ''' Load_FileTypes.
    ''' </summary>
    Dim hshFileTypes As New Hashtable

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim sqlRet As SqlDataReader

        Dim intSeqNum As Integer
        Dim intRecordID As Integer
        Dim varFileObject As Object
        Dim strFileName As String
        Dim intFileSize As Integer

        Dim strContentType As String

        intSeqNum = 0
        intRecordID = 0
        varFileObject = Nothing
        strFileName = ""
        strContentType = ""

        objSecurityCheck.ConnectionString = strConnect

        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString.Get("SeqNum")) Then
                intSeqNum = CInt(Request.QueryString.Get("SeqNum"))
            End If

            If IsNumeric(Request.QueryString.Get("RecordID")) Then
                intRecordID = CInt(Request.QueryString.Get("RecordID"))
            End If

            ' A SeqNum of zero, or one that is missing or not numeric, skips the lookup, so no
            ' file is written.
            If intSeqNum <> 0 Then

                Call Load_FileTypes()

                ' Both values are integers taken from query strings that passed IsNumeric, and
                ' each is 0 when its value was absent.
                strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMAttachments Where RecordID = " & CStr(intRecordID) & " And SeqNum = " & CStr(intSeqNum)

            Dim db As Database
            db = New SqlDatabase(strConnect)
            sqlRet = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

            If sqlRet.Read Then

                If IsDBNull(sqlRet("FileName")) = False Then
                    strFileName = CStr(sqlRet("FileName"))
                End If

                If IsDBNull(sqlRet("FileSize")) = False Then
                    intFileSize = CInt(sqlRet("FileSize"))
                End If

                If IsDBNull(sqlRet("FileObject")) = False Then
                    varFileObject = sqlRet("FileObject")
                End If

                ' An extension with no entry in the map gives an empty content type.
                strContentType = SetContentType(strFileName)

                ' Clear throws away any output buffered so far, so only the file bytes are sent.
                Response.Clear()
                Response.ContentType = strContentType
                Response.AddHeader("Content-Disposition", "filename=" & strFileName)
                Response.BinaryWrite(CType(varFileObject, Byte()))

            End If

            sqlRet.Close()
            db = Nothing
            sqlRet = Nothing

            End If

        Else
            ' Postbacks are never served a file.
            Server.Transfer("crm_denied.aspx")
        End If

        ' CompleteRequest skips the rest of the application pipeline events for this request.
        System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()

    End Sub
    Public Function SetContentType(ByVal strFileName As String) As String

        Dim strExtension As String
        Dim strTemp As String

        strTemp = ""
        strExtension = ""

        If Len(strFileName) <> 0 Then

            ' For "report.final.PDF", InStrRev finds the last dot and the extension is "PDF". A
            ' name with no dot returns 0, so the whole name is used as the extension.
            strExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1)

            ' Upper-casing the extension here and in Load_FileTypes makes the match ignore case.
            If hshFileTypes.ContainsKey(UCase(strExtension)) Then
                strTemp = CStr(hshFileTypes(UCase(strExtension)))
            End If

        End If

        Return strTemp

    End Function
    Public Sub Load_FileTypes()

        Dim sqlRet As SqlDataReader

        strSQL = "SELECT FileExtension, MimeType FROM tbl_FileTypes"

        Dim db As Database
        db = New SqlDatabase(strConnect)
        sqlRet = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        While sqlRet.Read

            If IsDBNull(sqlRet("FileExtension")) = False AndAlso IsDBNull(sqlRet("MimeType")) = False Then
                ' Hashtable.Add throws on a duplicate key, so two rows whose extensions differ
                ' only in case would raise an error here.
                hshFileTypes.Add(UCase(CStr(sqlRet("FileExtension"))), CStr(sqlRet("MimeType")))
            End If

        End While

        sqlRet.Close()
        db = Nothing
        sqlRet = Nothing

    End Sub

End Class
