' Lets a user rename an existing folder record in tbl_VCRMDocuments or insert a new one under a
' parent folder. The first request copies documentid, parentid, ContactID and OrganizationID from
' the query string into hidden fields, and GetFolderName fills the name box when a document is
' given. On postback the page reads those hidden fields back and calls CreateFolder, which updates
' when hdnDocumentID holds a number and inserts otherwise. hdnClose is set to "1" after a postback
' or when parentid is missing.
Imports AlreRen.BelroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Public Class crm_ManageFolder
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Form Objects "

#End Region

#Region " Local Variables "
    Dim objSecurityCheck As New SecurityCheck
    Private oGlobalSettings As New AlreRen.BelroLor.Library.GlobalSettings()

    Private strConnect As String = ""

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intCategoryID As Integer = 0
        Dim intUserID As Integer = 0

        ' The connection string is read on every request before the security check, because both
        ' the check and the data methods use it.
        strConnect = oGlobalSettings.CRMDSN

        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = True Then
            Dim oUser As UserDetails = Session("HD_USER")
            intUserID = oUser.UserID
        Else
            intUserID = -1
            objSecurityCheck = Nothing
            Response.Redirect("../../crm_denied.aspx")
        End If

        If Not Page.IsPostBack Then
            'Retrieve the document and parent folder from the query string
            If IsNumeric(Request.QueryString("documentid")) Then
                hdnDocumentID.Value = Request.QueryString("documentid")
                GetFolderName()
            End If
            If IsNumeric(Request.QueryString("parentid")) Then
                intCategoryID = Request.QueryString("parentid")
                hdnContactID.Value = Request.QueryString("ContactID")
                hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            Else
                ' Without a numeric parentid, intCategoryID stays 0 and is stored below as the
                ' parent.
                hdnClose.Value = "1"
            End If

        Else
            'Create a new folder
            If IsNumeric(hdnParentID.Value) Then
                ' The parent comes from the value saved at the end of the previous request. A
                ' first load with parentid=5 stores "5", and this postback reads 5. A first load
                ' without parentid stores "0", which is still numeric, so a folder would be
                ' created under parent 0.
                intCategoryID = CInt(hdnParentID.Value)
                If txtFolderName.Text <> "" Then
                    CreateFolder(intCategoryID, txtFolderName.Text, intUserID)
                End If
            End If
            hdnClose.Value = "1"
        End If

        'keep the parent folder id
        hdnParentID.Value = intCategoryID.ToString()
        oGlobalSettings = Nothing
        objSecurityCheck = Nothing
        Me.Page.DataBind()
    End Sub

    Public Sub GetFolderName()
        Dim strSQL As String = ""
        strSQL = "SELECT Title FROM tbl_VCRMDocuments WHERE DocumentID = @DocumentID"
        Dim objDB As New SqlDatabase(strConnect)
        Dim objDBCommand As Common.DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(objDBCommand, "DocumentID", SqlDbType.Decimal, CDec(hdnDocumentID.Value))
        Dim drReader As SqlClient.SqlDataReader = objDB.ExecuteReader(objDBCommand)

        If drReader.Read Then
            If Not IsDBNull(drReader("Title")) Then
                txtFolderName.Text = drReader("Title")
            End If
        Else
            ' Clearing the ID when no row matches makes a later postback insert a new folder
            ' instead of updating a missing one.
            hdnDocumentID.Value = ""
        End If

        drReader.Close()
        drReader = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when at least one row was affected; Page_Load does not use the result.
    ''' </summary>
    Public Function CreateFolder(ByVal intParentID As Integer, ByVal strFolderName As String, ByVal intUserID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim objDB As New SqlDatabase(strConnect)
        Dim objDBCommand As Common.DbCommand

        ' A numeric hdnDocumentID selects the rename path, which changes only Title and the
        ' last-update audit fields.
        If IsNumeric(hdnDocumentID.Value) Then
            strSQL = "UPDATE tbl_VCRMDocuments SET Title = @Title, LastUpdated = @LastUpdated, LastUpdatedBy = @LastUpdatedBy WHERE DocumentID = @DocumentID"
            objDBCommand = objDB.GetSqlStringCommand(strSQL)
            objDB.AddInParameter(objDBCommand, "Title", SqlDbType.NVarChar, strFolderName)
            ' The time is formatted to whole seconds before being passed as a DateTime parameter,
            ' so a time of 14:05:09.750 is stored as 14:05:09.
            objDB.AddInParameter(objDBCommand, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            objDB.AddInParameter(objDBCommand, "LastUpdatedBy", SqlDbType.Int, intUserID)
            objDB.AddInParameter(objDBCommand, "DocumentID", SqlDbType.Decimal, CDec(hdnDocumentID.Value))
        Else
            Dim strFields As String = "(Version, ParentID, TypeID, OrganizationID, ContactID, Title, Filename, FileSize, FileObject, DateEntered, " & _
                                      "LastUpdated, CreatedBy, LastUpdatedBy, PublishStatus, IsPrivate, Archive)"
            ' Each @ name sits in the same position as its column in strFields. The AddInParameter
            ' calls below bind by name, so their order does not matter.
            Dim strValues As String = "(@Version, @ParentID, @TypeID, @OrganizationID, @ContactID, @Title, @Filename, @FileSize, @FileObject, " & _
                                      "@DateEntered, @LastUpdated, @CreatedBy, @LastUpdatedBy, @PublishStatus, @IsPrivate, @Archive)"
            strSQL = "Insert Into tbl_VCRMDocuments " & strFields & " Values " & strValues
            objDBCommand = objDB.GetSqlStringCommand(strSQL)
            objDB.AddInParameter(objDBCommand, "Version", SqlDbType.Int, System.DBNull.Value)
            objDB.AddInParameter(objDBCommand, "ParentID", SqlDbType.Int, intParentID)
            ' A new folder is a row with TypeID 1, an empty Filename, FileSize 0 and a null
            ' FileObject, published, not private and not archived.
            objDB.AddInParameter(objDBCommand, "TypeID", SqlDbType.Int, 1)
            If hdnOrganizationID.Value = "" Then
                objDB.AddInParameter(objDBCommand, "OrganizationID", SqlDbType.UniqueIdentifier, System.DBNull.Value)
            Else
                ' A non-empty hidden value must parse as a Guid, otherwise the Guid constructor
                ' throws before any insert runs.
                objDB.AddInParameter(objDBCommand, "OrganizationID", SqlDbType.UniqueIdentifier, New Guid(hdnOrganizationID.Value))
            End If
            If hdnContactID.Value = "" Then
                objDB.AddInParameter(objDBCommand, "ContactID", SqlDbType.UniqueIdentifier, System.DBNull.Value)
            Else
                objDB.AddInParameter(objDBCommand, "ContactID", SqlDbType.UniqueIdentifier, New Guid(hdnContactID.Value))
            End If
            objDB.AddInParameter(objDBCommand, "Title", SqlDbType.NVarChar, strFolderName)
            objDB.AddInParameter(objDBCommand, "Filename", SqlDbType.NVarChar, "")
            objDB.AddInParameter(objDBCommand, "FileSize", SqlDbType.Int, 0)
            objDB.AddInParameter(objDBCommand, "FileObject", SqlDbType.VarBinary, System.DBNull.Value)
            objDB.AddInParameter(objDBCommand, "DateEntered", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            objDB.AddInParameter(objDBCommand, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            objDB.AddInParameter(objDBCommand, "CreatedBy", SqlDbType.Int, intUserID)
            objDB.AddInParameter(objDBCommand, "LastUpdatedBy", SqlDbType.Int, intUserID)
            objDB.AddInParameter(objDBCommand, "PublishStatus", SqlDbType.Bit, True)
            objDB.AddInParameter(objDBCommand, "IsPrivate", SqlDbType.Bit, False)
            objDB.AddInParameter(objDBCommand, "Archive", SqlDbType.Bit, False)
        End If
        Dim intRecordsAffected As Integer = objDB.ExecuteNonQuery(objDBCommand)
        objDBCommand.Dispose()
        objDBCommand = Nothing
        objDB = Nothing
        If intRecordsAffected > 0 Then
            CreateFolder = True
        Else
            CreateFolder = False
        End If
    End Function
End Class
