' Lists, uploads and deletes files kept in one folder per update under the configured upload path,
' and shows them in a grid. The folder is named from an update GUID and a call ID. Page_Load reads
' those two values from the query string on first load and from posted form fields on postback. On
' postback, a hidden page-mode value of -1 deletes the file named in a hidden field; otherwise a
' posted file is saved. Every folder path is checked by IsInsideUploadPath before use, and each
' request ends by rebuilding the grid through Show_Attachments.
Imports System.IO
Imports System.Configuration
Imports System.Web.UI.WebControls

Public Class attachments
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents pgBody As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnPageMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelFilename As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents dgAttachments As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ltAttachmentList As System.Web.UI.WebControls.Literal

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Read once per page instance; Page_Load adds a trailing backslash so that folder names can be
    ''' appended directly.
    ''' </summary>
    Dim strUploadPath As String = ConfigurationManager.AppSettings("UploadPath")
    Dim intSiteID As Integer = ConfigurationManager.AppSettings("SiteID")
    Dim intMode As Integer = 0
    ''' <summary>
    ''' -1 asks for a delete on postback; any other value leads to upload handling. The value
    ''' travels between requests in hdnPageMode.
    ''' </summary>
    Dim intPageMode As Integer = 0

    Public _strUpdateGUID As String = ""
    Public _intCallID As Integer = 0
    Public _strJSFileName As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strfilename As String = ""

        ' Reset on every request; both values are read again below from the query string or the
        ' posted form.
        _intCallID = 0
        _strUpdateGUID = ""

        ' Len of an empty or missing setting is 0, so the path stays empty and IsInsideUploadPath
        ' resolves it against the current directory. Example: "C:\Uploads" becomes "C:\Uploads\".
        If Len(strUploadPath) Then
            If Not Mid(strUploadPath, Len(strUploadPath), 1) = "\" Then
                strUploadPath = strUploadPath & "\"
            End If
        End If


        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("pagemode")) Then
                intPageMode = Request.QueryString("pagemode")
            End If

            ' A missing or non-numeric callid leaves the call ID at 0, so the folder becomes
            ' "<guid>_0".
            If IsNumeric(Request.QueryString("callid")) Then
                _intCallID = Request.QueryString("callid")
            End If
            _strUpdateGUID = Request.QueryString("updateguid")
            Show_Attachments(_intCallID, _strUpdateGUID)
            pgBody.Attributes.Add("topmargin", "0")
            pgBody.Attributes.Add("leftmargin", "0")
            hdnDelFilename.Value = ""
            ' Starting in mode 0 means a later postback uploads unless client script sets the
            ' hidden field to -1.
            hdnPageMode.Value = 0
            Page.DataBind()

        Else

            If IsNumeric(hdnPageMode.Value) Then
                intPageMode = hdnPageMode.Value
            End If

            ' On postback the IDs come from form fields named updateguid and callid, not from the
            ' query string.
            _strUpdateGUID = Request.Form("updateguid")
            If IsNumeric(Request.Form("callid")) Then
                _intCallID = Request.Form("callid")
            Else
                _intCallID = 0
            End If

            ' After the delete both hidden fields are cleared, so the next postback does not
            ' repeat it.
            If intPageMode = -1 Then
                strfilename = hdnDelFilename.Value
                If strfilename <> "" Then
                    If Not Delete_Attachment(_strUpdateGUID, _intCallID, strfilename) Then
                        ltAttachmentList.Text = "The attachment could not be deleted."
                    End If
                End If
                hdnDelFilename.Value = ""
                hdnPageMode.Value = 0
            ElseIf Request.Files.Count > 0 AndAlso Request.Files(0).FileName <> "" Then
                ' A file chosen in the page's file box is staged in the update folder.
                Add_Attachment(_strUpdateGUID, _intCallID, Request.Files(0))
            End If

            ' The grid is rebuilt after the delete or upload so that it shows the folder as it is
            ' now.
            Show_Attachments(_intCallID, _strUpdateGUID)
            Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Builds a table with one row per file in the folder, holding the name and the size in bytes
    ''' as a string, and binds it to dgAttachments. A missing or rejected folder gives an empty
    ''' grid; the result is True in every case.
    ''' </summary>
    Public Function Show_Attachments(ByVal _intCallID As Integer, ByVal _strUpdateGUID As String) As Boolean

        Dim strFolderpath As String = ""
        Dim dsCT As DataSet
        Dim dtCT As DataTable
        Dim row As DataRow
        Dim objColumn As DataColumn

        dsCT = New DataSet
        dsCT.DataSetName = "Attachments"
        dtCT = New DataTable
        dtCT.TableName = "Attachments"
        objColumn = New DataColumn
        objColumn.DataType = System.Type.GetType("System.String")
        objColumn.ColumnName = "FileName"
        dtCT.Columns.Add(objColumn)
        objColumn = New DataColumn
        objColumn.DataType = System.Type.GetType("System.String")
        objColumn.ColumnName = "FileSize"
        dtCT.Columns.Add(objColumn)
        dsCT.Tables.Add(dtCT)

        Dim objInfo As FileInfo
        Dim MyDir() As String
        Dim myFile As String

        ' Example: upload path "C:\Uploads\", GUID "abc" and call 12 give "C:\Uploads\abc_12\".
        strFolderpath = strUploadPath & String.Concat(_strUpdateGUID, "_", _intCallID.ToString, "\")
        If IsInsideUploadPath(strFolderpath) AndAlso Directory.Exists(strFolderPath) Then
            MyDir = Directory.GetFiles(strFolderPath)
            myFile = ""
            For Each myFile In MyDir
                objInfo = New FileInfo(myFile)
                row = dtCT.NewRow
                row("FileName") = objInfo.Name
                row("FileSize") = objInfo.Length.ToString
                dtCT.Rows.Add(row)
                objInfo = Nothing
            Next
        End If
        dgAttachments.DataSource = dsCT.Tables("Attachments").DefaultView
        dgAttachments.DataBind()
        dtCT.Dispose()
        dtCT = Nothing
        dsCT.Dispose()
        dsCT = Nothing
        Return True
    End Function

    Public Function Delete_Attachment(ByVal _strUpdateGUID As String, ByVal _intCallID As Integer, ByVal strFileName As String) As Boolean

        Dim strFolderpath As String = ""
        Dim ex As Exception
        strFolderpath = strUploadPath & String.Concat(_strUpdateGUID, "_", _intCallID.ToString, "\")
        Try
            If IsInsideUploadPath(strFolderpath) Then
                ' Path.GetFileName removes any directory part of the posted name, so only a file
                ' directly inside the folder can be deleted.
                strFileName = strFolderpath & Path.GetFileName(strFileName)
                File.Delete(strFileName)
            End If
        Catch ex
            Return False
        End Try
        ' Returns True even when the path check fails; False when the delete throws.
        Return True
    End Function

    Public Function Add_Attachment(ByVal _strUpdateGUID As String, ByVal _intCallID As Integer, ByVal objFile As HttpPostedFile) As Boolean
        Dim strFolderpath As String = strUploadPath & String.Concat(_strUpdateGUID, "_", _intCallID.ToString, "\")
        ' CreateDirectory does nothing if the folder already exists, so repeated uploads reuse it.
        If Not IsInsideUploadPath(strFolderpath) Then Return False
        Directory.CreateDirectory(strFolderpath)
        ' Some browsers send the client's full path: only its last segment is kept.
        objFile.SaveAs(strFolderpath & Path.GetFileName(Replace(objFile.FileName, "\", "/")))
        Return True
    End Function

    ''' <summary>
    ''' Resolves the upload path and the folder to absolute paths, so ".." segments in the GUID are
    ''' applied first. It then requires the folder to lie below the base, compared without regard to
    ''' case. Example: base "C:\Uploads\" with "C:\Uploads\..\x_0\" resolves to "C:\x_0\" and is
    ''' rejected. Invalid path characters make GetFullPath throw, which returns False.
    ''' </summary>
    Private Function IsInsideUploadPath(ByVal strFolderpath As String) As Boolean
        Try
            Dim strSep As String = Path.DirectorySeparatorChar.ToString
            Dim strBase As String = strUploadPath
            If strBase = "" Then strBase = "."
            strBase = Path.GetFullPath(strBase)
            If Not strBase.EndsWith(strSep) Then strBase = strBase & strSep
            Dim strFull As String = Path.GetFullPath(strFolderpath)
            ' Requiring a longer path rejects the base folder itself.
            Return strFull.Length > strBase.Length AndAlso strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only data rows get the client click and double-click handlers; header, footer and other item
    ''' types are left unchanged.
    ''' </summary>
    Sub CheckAttachment(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)
        Dim objrow As DataRowView
        If (objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            objrow = objArgs.Item.DataItem()
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this);"
        End If

    End Sub


    ''' <summary>
    ''' Page_Load overwrites this value and CallID on every request, so anything set before Load is
    ''' replaced.
    ''' </summary>
    Public Property UpdateGUID() As String
        Get
            Return _strUpdateGUID
        End Get
        Set(ByVal Value As String)
            _strUpdateGUID = Value
        End Set
    End Property

    Public Property CallID() As Integer
        Get
            Return _intCallID
        End Get
        Set(ByVal Value As Integer)
            _intCallID = Value
        End Set
    End Property

    Public Property JSFileName() As String
        Get
            Return _strJSFileName
        End Get
        Set(ByVal Value As String)
            _strJSFileName = Value
        End Set
    End Property

End Class
