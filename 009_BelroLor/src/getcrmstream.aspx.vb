' Streams a correspondence attachment's bytes to the browser with an extension-based MIME type and
' no Content-Disposition header. Page_Load requires a numeric, nonzero SeqNum and otherwise
' transfers to crm_denied.aspx. It selects the row by updateGuid when given, or else by
' CorrespondenceID. Load_FileTypes must run before SetContentType, because it fills the
' hshFileTypes table that SetContentType reads. Response buffering is turned off, so the bytes go
' to the client as they are written.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class getcrmstream
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Must stay declared before strConnect, because field initializers run in order and strConnect
    ''' reads CRMDSN from this instance.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strSQL As String

    Dim strConnect As String = oGlobalSettings.CRMDSN


    ''' <summary>
    ''' Upper-cased extension to MIME type, filled per page instance by Load_FileTypes.
    ''' </summary>
    Dim hshFileTypes As New Hashtable

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim intSeqNum As Integer = 0
        Dim strCorrespondenceID As String = ""
        Dim strUpdateGuid As String = ""
        Dim strFileName As String = ""
        Dim intFileSize As Integer = 0


        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("SeqNum")) Then
                intSeqNum = CType(Request.QueryString("SeqNum"), Integer)
            End If

            If Request.QueryString("CorrespondenceID") <> "" Then
                strCorrespondenceID = Request.QueryString("CorrespondenceID")
            End If

            If Request.QueryString("updateGuid") <> "" Then
                strUpdateGuid = Request.QueryString("updateGuid")
            End If

            If intSeqNum <> 0 Then
                Load_FileTypes()

                Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                Dim objCommand As System.Data.Common.DbCommand

                ' A present updateGuid wins, and CorrespondenceID is then ignored.
                If strUpdateGuid <> "" Then

                    strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMCorrespondenceAttachments Where UpdateGUID = @UpdateGUID And SeqNum = " & intSeqNum.ToString
                    objCommand = objDB.GetSqlStringCommand(strSQL)
                    objDB.AddInParameter(objCommand, "@UpdateGUID", DbType.String, strUpdateGuid)

                Else
                    strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMCorrespondenceAttachments Where CorrespondenceID = @CorrespondenceID And SeqNum = " & intSeqNum.ToString
                    objCommand = objDB.GetSqlStringCommand(strSQL)
                    objDB.AddInParameter(objCommand, "@CorrespondenceID", DbType.String, strCorrespondenceID)

                End If

                Dim objReader As SqlDataReader = CType(objDB.ExecuteReader(objCommand), SqlDataReader)

                Try
                    If objReader.Read Then
                        If Not IsDBNull(objReader("FileName")) Then
                            strFileName = CType(objReader("FileName"), String)
                        End If

                        If Not IsDBNull(objReader("FileSize")) Then
                            intFileSize = CType(objReader("FileSize"), Integer)
                        End If

                        ' A null FileSize leaves 0, so the array is empty and an empty body is
                        ' sent.
                        Dim fData(intFileSize - 1) As Byte

                        'Retrieve the actual binary data
                        objReader.GetBytes(2, 0, fData, 0, fData.Length)

                        Response.Clear()
                        Response.ContentType = SetContentType(strFileName)
                        ' Buffering is off, so BinaryWrite sends data straight to the client
                        ' rather than holding the whole file in the response buffer.
                        Response.Buffer = False
                        Response.BinaryWrite(fData)

                    End If

                Finally
                    objReader.Close()
                End Try

                objReader = Nothing

            Else
                Server.Transfer("crm_denied.aspx")
            End If

        End If



    End Sub

    Function SetContentType(ByVal strFileName As String) As String

        Dim strExt As String = ""
        SetContentType = ""
        If Len(strFileName) Then
            ' Takes everything after the last dot, and the whole name when there is no dot,
            ' because InStrRev then returns 0. For 'notes.TXT' the key is 'TXT'; an unknown key or
            ' an empty name gives an empty type.
            strExt = Mid(strFileName, InStrRev(strFileName, ".") + 1)
            'Look up mime data based on
            'file extension
            If hshFileTypes.ContainsKey(UCase(strExt)) Then
                SetContentType = CType(hshFileTypes.Item(UCase(strExt)), String)
            End If

        End If

    End Function

    Sub Load_FileTypes()

        strSQL = "SELECT FileExtension, MimeType FROM tbl_FileTypes"

        Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim TypesReader As SqlDataReader = CType(objDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' Rows with a null extension or MIME type are skipped.
        While TypesReader.Read
            If Not IsDBNull(TypesReader("FileExtension")) Then
                If Not IsDBNull(TypesReader("MimeType")) Then
                    ' Hashtable.Add throws on a duplicate key, so two rows whose extensions match
                    ' after upper-casing make this load fail.
                    hshFileTypes.Add(UCase(CType(TypesReader("FileExtension"), String)), CType(TypesReader("MimeType"), String))
                End If
            End If

        End While


        TypesReader.Close()

        TypesReader = Nothing


    End Sub


End Class
