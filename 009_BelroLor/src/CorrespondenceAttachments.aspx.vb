' Lists, links and removes the file attachments of a correspondence or a template on a Web Forms
' page. On the first request the query string supplies the page mode, an update GUID and a
' template ID, which are kept in hidden fields; mode 3 first copies the template's attachments
' into the temporary attachment table under that GUID. Each postback reads the hidden fields back,
' deletes the row named by hdnSeqNum and rebinds the grid. Show_Attachments picks the source table
' from the template ID and GUID, and CheckAttachment builds each grid row's download link and
' delete handler.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Partial Class CorrespondenceAttachments
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run when the page object is built, so the region and connection string
    ''' are read once per request, before any event.
    ''' </summary>
    Dim oGlobalSettings As New GlobalSettings
    Dim intRegion As Integer = oGlobalSettings.Region
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared SQL buffer; each data method overwrites it before executing, so it carries no meaning
    ''' between calls.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Stays 0 unless set; the code only tests 2 (view mode, empty grid hidden) and 3 (copy
    ''' template attachments on first load).
    ''' </summary>
    Dim intPageMode As Integer = 0

    Public strUpdateGUID As String
    Public strCorrespondenceID As String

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

        ' Both public fields are cleared on every load, so a value assigned through UpdateGUID or
        ' CorrespondenceID before Load does not survive it.
        strCorrespondenceID = ""
        strUpdateGUID = ""

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("pagemode")) Then
                intPageMode = CInt(Request.QueryString("pagemode"))
            End If

            strUpdateGUID = Request.QueryString("UpdateGuid")
            hdnUpdateGuid.Value = strUpdateGUID

            If IsNumeric(Request.QueryString("TemplateID")) Then
                ' Round-tripping through CInt normalises the text, e.g. "007" is stored as "7".
                hdnTemplateID.Value = CStr(CInt(Request.QueryString("TemplateID")))
                If intPageMode = 3 Then
                    ' The rows are copied into the temp table, but because hdnTemplateID is now
                    ' nonzero, Show_Attachments still reads the template table.
                    ApplyTemplateAttachments(CInt(hdnTemplateID.Value), strUpdateGUID)
                End If
            End If

            Show_Attachments(strUpdateGUID)

            hdnPageMode.Value = intPageMode.ToString

            Page.DataBind()

        Else

            ' Page fields start fresh on every request, so mode and GUID come back from the hidden
            ' fields written on the first load.
            If IsNumeric(hdnPageMode.Value) Then
                intPageMode = CInt(hdnPageMode.Value)
            End If
            strUpdateGUID = hdnUpdateGuid.Value

            Dim intSeqNum As Integer
            If IsNumeric(hdnSeqNum.Value) Then
                intSeqNum = CInt(hdnSeqNum.Value)
            Else
                intSeqNum = 0
            End If

            ' A sequence number of 0 means no delete was requested, and without a GUID there is no
            ' row to match.
            If intSeqNum <> 0 And strUpdateGUID <> "" Then
                Delete_Attachment(strUpdateGUID, strCorrespondenceID, intSeqNum)
            End If

            Show_Attachments(strUpdateGUID)

        End If

        Page.DataBind()

    End Sub

    Public Sub ApplyTemplateAttachments(ByVal TemplateID As Integer, ByVal UpdateGUID As String)

        ' SeqNum is copied unchanged, so links and deletes built from the copied rows use the
        ' template's numbers.
        strSQL = "INSERT INTO tbl_VCRMCorrespondenceAttachmentTemp " &
                 "(UpdateGUID, SeqNum, FileName, FileSize, FileObject) " &
                 "SELECT @UpdateGUID, SeqNum, FileName, FileSize, FileObject " &
                 "FROM tbl_VCRMTemplateAttachments " &
                 "WHERE TemplateTypeID = 4 AND TemplateID = " & TemplateID.ToString

        Dim dbProfile As Database = New SqlDatabase(strConnect)
        Dim cmdApply As DbCommand = dbProfile.GetSqlStringCommand(strSQL)
        ' If() turns a missing query-string GUID (Nothing) into an empty string.
        dbProfile.AddInParameter(cmdApply, "@UpdateGUID", DbType.String, If(UpdateGUID, ""))
        dbProfile.ExecuteNonQuery(cmdApply)
    End Sub

    Public Sub Show_Attachments(ByVal UpdateGUID As String)
        Dim dsAttachments As DataSet
        Dim intTemplateID As Integer = 0
        Dim strGuidValue As String = ""

        If IsNumeric(hdnTemplateID.Value) Then
            intTemplateID = CInt(hdnTemplateID.Value)
        End If

        If intTemplateID <> 0 Then
            ' Template ID -99 rows are narrowed further by the page's GUID field, strUpdateGUID,
            ' not by the UpdateGUID argument.
            If intTemplateID = -99 Then
                ' ABS ordering lists sequence numbers -2, 1, 3 as 1, -2, 3.
                strSQL = "SELECT TemplateID, UpdateGUID, SeqNum, FileName, FileSize  " &
                         "FROM tbl_VCRMTemplateAttachments  " &
                         "WHERE TemplateTypeID = 4 AND TemplateID = " & intTemplateID.ToString & " AND UpdateGUID = @UpdateGUID " &
                         "ORDER BY ABS(SeqNum)"
                strGuidValue = strUpdateGUID
            Else
                strSQL = "SELECT TemplateID, UpdateGUID, SeqNum, FileName, FileSize  " &
                         "FROM tbl_VCRMTemplateAttachments  " &
                         "WHERE TemplateTypeID = 4 AND TemplateID = " & intTemplateID.ToString & " " &
                         "ORDER BY ABS(SeqNum)"
            End If
        Else
            If UpdateGUID <> "" Then
                strSQL = "SELECT UpdateGUID, SeqNum, FileName, FileSize  " &
                         "FROM tbl_VCRMCorrespondenceAttachmentTemp  " &
                         "WHERE UpdateGUID = @UpdateGUID " &
                         "Order By ABS(SeqNum)"
                strGuidValue = UpdateGUID
            Else
                ' Matches no row yet returns the same columns, so the grid binds an empty table
                ' instead of failing.
                strSQL = "SELECT UpdateGUID, SeqNum, FileName, FileSize  " &
                         "FROM tbl_VCRMCorrespondenceAttachmentTemp  " &
                         "WHERE 1 = 0"
            End If
        End If

        Dim dbProfile As Database = New SqlDatabase(strConnect)
        Dim cmdAttachments As DbCommand = dbProfile.GetSqlStringCommand(strSQL)
        ' The parameter is added every time; for queries that do not reference it, it holds an
        ' empty string.
        dbProfile.AddInParameter(cmdAttachments, "@UpdateGUID", DbType.String, If(strGuidValue, ""))
        dsAttachments = dbProfile.ExecuteDataSet(cmdAttachments)

        dgAttachments.DataSource = dsAttachments.Tables(0).DefaultView
        dgAttachments.DataBind()

        'Hide attachment grid is view mode and no attachments
        If intPageMode = 2 Then
            ' Only view mode hides an empty grid; other modes show the empty grid.
            If dsAttachments.Tables(0).Rows.Count = 0 Then
                dgAttachments.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the number of rows deleted, or 0 when no statement is built.
    ''' </summary>
    Public Function Delete_Attachment(ByVal UpdateGUID As String, ByVal CorrespondenceID As String, ByVal intSeqNum As Integer) As Integer

        Delete_Attachment = 0
        strSQL = ""
        Dim strGuidValue As String = UpdateGUID
        If UpdateGUID <> "" And intSeqNum <> 0 Then
            strSQL = "DELETE FROM tbl_VCRMCorrespondenceAttachmentTemp  " &
                     "WHERE UpdateGUID = @UpdateGUID AND SeqNum = " & intSeqNum.ToString
        End If

        '' Used for template attachments
        Dim intTemplateID As Integer = 0
        If IsNumeric(hdnTemplateID.Value) Then
            intTemplateID = CInt(hdnTemplateID.Value)
            ' Any nonzero template ID, including -99, replaces the temp-table delete; e.g.
            ' hdnTemplateID 12 and seq 3 delete template 12's row 3 for the page's GUID.
            If intTemplateID <> 0 Then
                strSQL = "DELETE FROM tbl_VCRMTemplateAttachments " &
                         "WHERE TemplateID = " & intTemplateID.ToString & " AND SeqNum = " & intSeqNum.ToString & " AND UpdateGUID = @UpdateGUID"
                strGuidValue = strUpdateGUID
            End If
        End If

        If strSQL <> "" Then
            Dim dbProfile As Database = New SqlDatabase(strConnect)
            Dim cmdDelete As DbCommand = dbProfile.GetSqlStringCommand(strSQL)
            dbProfile.AddInParameter(cmdDelete, "@UpdateGUID", DbType.String, If(strGuidValue, ""))
            Delete_Attachment = dbProfile.ExecuteNonQuery(cmdDelete)
        End If

    End Function

    ''' <summary>
    ''' Acts on tbl_VCRMCorrespondenceAttachments rather than the temp table, removing rows for the
    ''' GUID that have no correspondence or a negative sequence number.
    ''' </summary>
    Public Sub Delete_Null_Attachments(ByVal UpdateGUID As String)
        strSQL = "DELETE FROM tbl_VCRMCorrespondenceAttachments  " &
                 "Where UPDateGUID = @UpdateGUID  " &
                 "AND (CorrespondenceID IS NULL OR SeqNum < 0)"
        Dim dbProfile As Database = New SqlDatabase(strConnect)
        Dim cmdDelete As DbCommand = dbProfile.GetSqlStringCommand(strSQL)
        dbProfile.AddInParameter(cmdDelete, "@UpdateGUID", DbType.String, If(UpdateGUID, ""))
        dbProfile.ExecuteNonQuery(cmdDelete)
    End Sub

    Public Sub CheckAttachment(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Only data rows carry a DataRowView; header, footer and other item types are skipped.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            ' Retrieve the DataRowView from the item's DataItem property.
            '
            Dim drvResults As DataRowView
            drvResults = CType(objArgs.Item.DataItem, DataRowView)

            ' Locate the link button control using FindControl.
            '
            Dim lnkDelete As HtmlAnchor
            lnkDelete = CType(objArgs.Item.FindControl("hypAttach"), HtmlAnchor)

            Dim btnDelete As HtmlInputButton
            btnDelete = CType(objArgs.Item.FindControl("btnDelete"), HtmlInputButton)

            Dim intTemplateID As Integer = 0
            If IsNumeric(hdnTemplateID.Value) Then
                intTemplateID = CInt(hdnTemplateID.Value)
            End If

            Dim objGuid As Guid = Guid.Empty
            ' Page_Load clears strCorrespondenceID before binding, so this branch is taken only if
            ' a GUID-shaped value is assigned between that clear and the bind.
            If Guid.TryParse(strCorrespondenceID, objGuid) Then
                'Edit Mode with modified attachments
                lnkDelete.HRef = "getcrmattachment.aspx?CorrespondenceID=" & strCorrespondenceID & "&updateGUID=" & drvResults("UpdateGUID").ToString & "&SeqNum=" & CStr(drvResults("SeqNum"))
            Else
                ' The > 0 test already excludes -99, so template IDs 0 and -99 both fall through
                ' to the GUID link.
                If intTemplateID > 0 And intTemplateID <> -99 Then
                    lnkDelete.HRef = "getcrmattachment.aspx?TemplateID=" & intTemplateID.ToString & "&SeqNum=" & CStr(drvResults("SeqNum"))
                Else
                    'New Mode, link with updateGUID
                    lnkDelete.HRef = "getcrmattachment.aspx?updateGUID=" & drvResults("UpdateGUID").ToString & "&SeqNum=" & CStr(drvResults("SeqNum"))
                End If
            End If

            ' Text values are JavaScript-encoded and quoted; the template ID is an integer, so it
            ' is emitted bare. The "Filename" lookup matches the FileName column because DataRow
            ' column names are case-insensitive.
            btnDelete.Attributes("onclick") = "cmdDelAttachment('" & HttpUtility.JavaScriptStringEncode(drvResults("UpdateGUID").ToString) & "', " & HttpUtility.JavaScriptStringEncode(CStr(drvResults("SeqNum"))) & ", '" & HttpUtility.JavaScriptStringEncode(CStr(drvResults("Filename"))) & "', " & CStr(intTemplateID) & ");"
        End If

    End Sub

    ''' <summary>
    ''' Reads and writes the same field that Page_Load resets and fills from the query string or
    ''' hidden field.
    ''' </summary>
    Public Property UpdateGUID() As String
        Get
            Return (strUpdateGUID)
        End Get
        Set(ByVal Value As String)
            strUpdateGUID = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs the CorrespondenceID test in CheckAttachment; the value is not used in any SQL here.
    ''' </summary>
    Public Property CorrespondenceID() As String
        Get
            Return (strCorrespondenceID)
        End Get
        Set(ByVal Value As String)
            strCorrespondenceID = Value
        End Set
    End Property


End Class
