' Creates or edits a document record tied to a CRM organization or contact, and stores the
' uploaded file's bytes in tbl_VCRMDocuments. On the first request it reads the document and owner
' IDs from the query string into hidden fields, fills the form from the database, checks the
' user's rights against the owning record, and loads the release and category lists. Every
' postback is treated as a save: the hidden fields restore the document and parent IDs, ownership
' is read again, rights are checked again, and SaveDocument updates or inserts the row. Integer
' fields are rebuilt on each request, so values that must survive a postback are kept in hidden
' fields.
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class crm_UploadDocument
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The connection string on the next line is read from these settings when the page is
    ''' constructed, so every query in this page uses CRMDSN.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Page_Load sets this profile's connection string and user, and CheckSecurityProfile then uses
    ''' it for the group-membership and CanManageDocuments tests.
    ''' </summary>
    Dim objSecurityProfile As New AlreRen.belroLor.Library.CRMSecurityProfile
    Dim objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' A ContactID in the query string sets this to 2 and an OrganizationID sets it to 1. The
    ''' organization check runs second, so it wins when both are given.
    ''' </summary>
    Dim intParentTypeID As Integer = 0
    Dim intParentID As Integer = 0
    Dim intUserID As Integer = 0
    ''' <summary>
    ''' GetDocumentInfo fills these two from the stored row, and Setup_Releases and Setup_Categories
    ''' compare against them to preselect list items, so GetDocumentInfo must run before the list
    ''' setup.
    ''' </summary>
    Dim intReleaseID As Integer = 0
    Dim intCategoryID As Integer = 0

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
        ' The security check needs its connection string before RunCheck is called.
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck() Then
            ' The user ID comes from the session's UserDetails object, and the profile is given
            ' the same ID so that later permission calls apply to this user.
            intUserID = CType(Session("HD_USER"), UserDetails).UserID
            objSecurityProfile.ConnectionString = strConnect
            objSecurityProfile.UserID = intUserID
        Else
            objSecurityCheck = Nothing
            ' Response.Redirect with a single argument ends the response, so none of the page
            ' logic below runs for a denied user.
            Response.Redirect("../../crm_denied.aspx")
        End If

        If Not Page.IsPostBack Then
            ' A missing or non-numeric documentid leaves the hidden field empty, which makes the
            ' page create a new record on save.
            If IsNumeric(Request.QueryString("documentid")) Then
                hdnDocumentID.Value = Request.QueryString("documentid")
                GetDocumentInfo()
            End If
            ' This runs after GetDocumentInfo, so a numeric parentid in the query string overrides
            ' the ParentID loaded from the stored document.
            If IsNumeric(Request.QueryString("parentid")) Then
                intParentID = Request.QueryString("parentid")
            End If
            If Request.QueryString("ContactID") <> "" Then
                hdnContactID.Value = Request.QueryString("ContactID")
                intParentTypeID = 2
            End If
            If Request.QueryString("OrganizationID") <> "" Then
                hdnOrganizationID.Value = Request.QueryString("OrganizationID")
                intParentTypeID = 1
            End If
            ' For an existing document, the owner IDs are reloaded from the table and replace any
            ' ContactID or OrganizationID values taken from the query string, so the permission
            ' check uses the stored owner.
            If IsNumeric(hdnDocumentID.Value) Then
                LoadDocumentOwner()
            End If
            ' The check must come after the owner hidden fields are final, because it reads them
            ' to pick the record whose security groups apply.
            CheckSecurityProfile()
            ' The parent ID is kept in a hidden field because intParentID starts at 0 again on the
            ' postback.
            hdnparentid.Value = intParentID.ToString
            Setup_Releases()
            Setup_Categories()
        Else
            ' Postback path: the hidden fields restore the state the first request established.
            If IsNumeric(hdnparentid.Value) Then
                intParentID = hdnparentid.Value
            End If
            If IsNumeric(hdnDocumentID.Value) Then
                LoadDocumentOwner()
            End If
            CheckSecurityProfile()
            ' hdnClose is set only after SaveDocument returns, so an exception during the save
            ' leaves it unset.
            SaveDocument()
            hdnClose.Value = "1"
        End If

        objSecurityCheck = Nothing
        objSecurityProfile = Nothing
        ' DataBind runs last so that any binding expressions in the markup see the final control
        ' values.
        Page.DataBind()
    End Sub

    Public Sub CheckSecurityProfile()
        Dim strSecurityGroups As String = ""
        If hdnOrganizationID.Value <> "" Then
            ' An organization owner takes precedence over a contact owner. New Guid throws
            ' FormatException if the hidden field does not hold GUID text.
            strSecurityGroups = objSecurityProfile.GetCRMRecordSecurityProfiles(CRMLibrary.RecordTypeEnum.Organizations, New Guid(hdnOrganizationID.Value))
        ElseIf hdnContactID.Value <> "" Then
            strSecurityGroups = objSecurityProfile.GetCRMRecordSecurityProfiles(CRMLibrary.RecordTypeEnum.Contacts, New Guid(hdnContactID.Value))
        End If

        ' Administrators skip both tests. Other users must belong to one of the owning record's
        ' security groups and also have CanManageDocuments.
        If objSecurityCheck.IsAdministrator() = False Then
            If objSecurityProfile.UserInSecurityGroup(strSecurityGroups) = False Then
                Response.Redirect("../../crm_denied.aspx")
            ElseIf objSecurityProfile.CanManageDocuments = False Then
                Response.Redirect("../../crm_denied.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads only the owner GUIDs for the current document, and turns a NULL column into an empty
    ''' hidden field. If no row matches, hdnDocumentID is cleared, so a later save on this request
    ''' inserts a new row instead of updating.
    ''' </summary>
    Private Sub LoadDocumentOwner()
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As Common.DbCommand = db.GetSqlStringCommand("SELECT ContactID, OrganizationID FROM tbl_VCRMDocuments WHERE DocumentID = @DocumentID")
        ' Callers invoke this only after IsNumeric has passed on the hidden field, which CInt
        ' relies on.
        db.AddInParameter(dbCommand, "DocumentID", SqlDbType.Int, CInt(hdnDocumentID.Value))

        Dim dr As SqlClient.SqlDataReader = CType(db.ExecuteReader(dbCommand), SqlClient.SqlDataReader)
        If dr.Read() Then
            hdnContactID.Value = If(IsDBNull(dr("ContactID")), "", CType(dr("ContactID"), Guid).ToString)
            hdnOrganizationID.Value = If(IsDBNull(dr("OrganizationID")), "", CType(dr("OrganizationID"), Guid).ToString)
        Else
            hdnDocumentID.Value = ""
        End If

        ' The reader is closed explicitly to release its connection before the method returns.
        dr.Close()
        dr = Nothing
        dbCommand.Dispose()
        dbCommand = Nothing
        db = Nothing
    End Sub

    ''' <summary>
    ''' Loads one document row into the form. The creator and updater names are built by subqueries
    ''' on tbl_Users that join FirstName and LastName with a space.
    ''' </summary>
    Public Sub GetDocumentInfo()
        ' Dates are shown in the extended format for the region set in the global settings.
        Dim oDateFormatTools As New DateFormatTools(strConnect)
        oDateFormatTools.Region = oGlobalSettings.Region

        Dim strSQL As String = ""
        strSQL = "SELECT ParentID, Version, ReleaseID, CategoryID, Title, ContactID, OrganizationID, PublishStatus, IsPrivate, Archive, " _
            & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMDocuments.CreatedBy) As CreatedByName, DateEntered, " _
            & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMDocuments.LastUpdatedBy) As UpdatedByName, " _
            & "LastUpdated FROM tbl_VCRMDocuments WHERE DocumentID = @DocumentID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "DocumentID", SqlDbType.Int, CInt(hdnDocumentID.Value))

        Dim dr As SqlClient.SqlDataReader = CType(db.ExecuteReader(dbCommand), SqlClient.SqlDataReader)
        If dr.Read() Then
            ' ParentID, ReleaseID and CategoryID go into page fields rather than controls, for
            ' Page_Load and the list setup methods to use afterwards.
            If IsDBNull(dr("ParentID")) = False Then intParentID = dr("ParentID")
            If IsDBNull(dr("PublishStatus")) = False Then chkPublish.Checked = dr("PublishStatus")
            If IsDBNull(dr("IsPrivate")) = False Then chkIsPrivate.Checked = dr("IsPrivate")
            If IsDBNull(dr("Archive")) = False Then chkArchive.Checked = dr("Archive")

            If IsDBNull(dr("Version")) = False Then txtVersion.Value = dr("Version")
            If IsDBNull(dr("ReleaseID")) = False Then intReleaseID = dr("ReleaseID")
            If IsDBNull(dr("CategoryID")) = False Then intCategoryID = dr("CategoryID")
            If IsDBNull(dr("Title")) = False Then txtTitle.Value = dr("Title")
            ' The owner fields set here are set again by LoadDocumentOwner, which Page_Load calls
            ' right after this method.
            If IsDBNull(dr("ContactID")) = False Then hdnContactID.Value = CType(dr("ContactID"), Guid).ToString
            If IsDBNull(dr("OrganizationID")) = False Then hdnOrganizationID.Value = CType(dr("OrganizationID"), Guid).ToString

            ' Each audit row is made visible only when its value is not NULL.
            If IsDBNull(dr("CreatedByName")) = False Then
                trCreatedByName.Visible = True
                lblCreatedBy.Text = dr("CreatedByName")
            End If
            If IsDBNull(dr("DateEntered")) = False Then
                trCreatedByDate.Visible = True
                lblCreatedDate.Text = oDateFormatTools.DisplayExtendedFormat(CType(dr("DateEntered"), DateTime), True)
            End If
            If IsDBNull(dr("UpdatedByName")) = False Then
                trUpdatedByName.Visible = True
                lblUpdatedBy.Text = dr("UpdatedByName")
            End If
            If IsDBNull(dr("LastUpdated")) = False Then
                trUpdatedByDate.Visible = True
                lblUpdatedDate.Text = oDateFormatTools.DisplayExtendedFormat(CType(dr("LastUpdated"), DateTime), True)
            End If
        Else
            ' No matching row clears the ID, so the page behaves as if a new document were being
            ' entered.
            hdnDocumentID.Value = ""
        End If

        dr.Close()
        dr = Nothing
        oDateFormatTools = Nothing
    End Sub

    ''' <summary>
    ''' Always takes the first posted file. An edit with no file chosen gives an empty file name,
    ''' which selects the update that leaves the stored file alone.
    ''' </summary>
    Public Sub SaveDocument()
        Dim oFile As HttpPostedFile = Request.Files(0)
        Dim intFileSize As Integer = oFile.ContentLength
        Dim strFileName As String
        ' The array is sized to ContentLength. With no file, ContentLength is 0, giving an upper
        ' bound of -1, which is an empty array.
        Dim yData(intFileSize - 1) As Byte
        Dim intLen As Integer
        Dim intPos As Integer

        ' Strips any client path from the name. For example, "C:\docs\a.pdf" has length 13 and its
        ' last backslash is at 8, so Mid starts at 9 for 5 characters and yields "a.pdf". A name
        ' with no backslash gives 0 and is kept whole.
        strFileName = oFile.FileName
        intLen = Len(strFileName)
        intPos = InStrRev(strFileName, "\")
        strFileName = Mid(strFileName, intPos + 1, intLen - intPos)

        'Retrieve the file itself and place it into a byte array
        oFile.InputStream.Read(yData, 0, intFileSize)

        Dim ds As New DataSet
        Dim strSQL As String = ""
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As Common.DbCommand = Nothing

        ' A numeric hidden document ID means update the existing row. Otherwise a new row is
        ' inserted.
        If IsNumeric(hdnDocumentID.Value) Then
            'If they are looking at an existing DocumentID and are now looking to 
            ' save the information, then...

            'UPDATE: No file has been submitted in the update, so exclude it
            ' because we only want to update the other info
            If strFileName = "" Then
                ' The file columns (Filename, FileSize, FileObject) are left out here, so the
                ' stored file stays as it was.
                strSQL = "UPDATE tbl_VCRMDocuments SET " _
                    & "Version = @Version, " _
                    & "ReleaseID = @ReleaseID, " _
                    & "CategoryID = @CategoryID, " _
                    & "ParentID = @ParentID, " _
                    & "Title = @Title, " _
                    & "LastUpdated = @LastUpdated, " _
                    & "LastUpdatedBy = @LastUpdatedBy, " _
                    & "PublishStatus = @PublishStatus, " _
                    & "IsPrivate = @IsPrivate, " _
                    & "Archive = @Archive " _
                    & "WHERE DocumentID = @DocumentID"

                dbCommand = db.GetSqlStringCommand(strSQL)

                db.AddInParameter(dbCommand, "Version", SqlDbType.NVarChar, txtVersion.Value)
                ' The list values are integer strings, and "0" is the placeholder item added at
                ' index 0 by the setup methods.
                db.AddInParameter(dbCommand, "ReleaseID", SqlDbType.Int, CInt(selRelease.Value))
                db.AddInParameter(dbCommand, "CategoryID", SqlDbType.Int, CInt(selCategory.Value))
                ' On a postback, intParentID comes from hdnparentid, which Page_Load restored
                ' before calling this method.
                db.AddInParameter(dbCommand, "ParentID", SqlDbType.Int, intParentID)
                db.AddInParameter(dbCommand, "Title", SqlDbType.NVarChar, txtTitle.Value)
                ' LastUpdated is the web server's local time, passed as formatted text for the
                ' DateTime parameter.
                db.AddInParameter(dbCommand, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(dbCommand, "LastUpdatedBy", SqlDbType.Int, intUserID)
                db.AddInParameter(dbCommand, "PublishStatus", SqlDbType.Bit, chkPublish.Checked)
                db.AddInParameter(dbCommand, "IsPrivate", SqlDbType.Bit, chkIsPrivate.Checked)
                db.AddInParameter(dbCommand, "Archive", SqlDbType.Bit, chkArchive.Checked)
                ' The owner columns are not in either UPDATE, so an edited document stays attached
                ' to its original organization or contact.
                db.AddInParameter(dbCommand, "DocumentID", SqlDbType.Int, CInt(hdnDocumentID.Value))
            Else
                'UPDATE: A file is being submitted on this update, so include
                ' the filename and its properties in the update
                strSQL = "UPDATE tbl_VCRMDocuments SET " _
                    & "Version = @Version, " _
                    & "ReleaseID = @ReleaseID, " _
                    & "CategoryID = @CategoryID, " _
                    & "ParentID = @ParentID, " _
                    & "Title = @Title, " _
                    & "Filename = @Filename, " _
                    & "FileSize = @FileSize, " _
                    & "FileObject = @FileObject, " _
                    & "LastUpdated = @LastUpdated, " _
                    & "LastUpdatedBy = @LastUpdatedBy, " _
                    & "PublishStatus = @PublishStatus, " _
                    & "IsPrivate = @IsPrivate, " _
                    & "Archive = @Archive " _
                    & "WHERE DocumentID = @DocumentID"

                ' This variant also replaces the file name, size and bytes with the newly posted
                ' file.
                dbCommand = db.GetSqlStringCommand(strSQL)

                db.AddInParameter(dbCommand, "Version", SqlDbType.NVarChar, txtVersion.Value)
                db.AddInParameter(dbCommand, "ReleaseID", SqlDbType.Int, CInt(selRelease.Value))
                db.AddInParameter(dbCommand, "CategoryID", SqlDbType.Int, CInt(selCategory.Value))
                db.AddInParameter(dbCommand, "ParentID", SqlDbType.Int, intParentID)
                db.AddInParameter(dbCommand, "Title", SqlDbType.NVarChar, txtTitle.Value)
                db.AddInParameter(dbCommand, "Filename", SqlDbType.NVarChar, strFileName)
                db.AddInParameter(dbCommand, "FileSize", SqlDbType.Int, intFileSize)
                db.AddInParameter(dbCommand, "FileObject", SqlDbType.VarBinary, yData)
                db.AddInParameter(dbCommand, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(dbCommand, "LastUpdatedBy", SqlDbType.Int, intUserID)
                db.AddInParameter(dbCommand, "PublishStatus", SqlDbType.Bit, chkPublish.Checked)
                db.AddInParameter(dbCommand, "IsPrivate", SqlDbType.Bit, chkIsPrivate.Checked)
                db.AddInParameter(dbCommand, "Archive", SqlDbType.Bit, chkArchive.Checked)
                db.AddInParameter(dbCommand, "DocumentID", SqlDbType.Int, CInt(hdnDocumentID.Value))
            End If
            db.ExecuteNonQuery(dbCommand)
        Else
            ' Insert path: the field list and value list must stay in the same order, 18 entries
            ' each.
            Dim strFields As String = "(Version, ReleaseID, CategoryID, ParentID, TypeID, OrganizationID, ContactID, Title, Filename, FileSize, FileObject, DateEntered, LastUpdated, CreatedBy, LastUpdatedBy, PublishStatus, IsPrivate, Archive)"
            Dim strValues As String = "(@Version, @ReleaseID, @CategoryID, @ParentID, @TypeID, @OrganizationID, @ContactID, @Title, @Filename, @FileSize, @FileObject, @DateEntered, @LastUpdated, @CreatedBy, @LastUpdatedBy, @PublishStatus, @IsPrivate, @Archive)"

            strSQL = "Insert Into tbl_VCRMDocuments " _
                & strFields _
                & " Values " _
                & strValues

            dbCommand = db.GetSqlStringCommand(strSQL)

            db.AddInParameter(dbCommand, "Version", SqlDbType.NVarChar, txtVersion.Value)
            db.AddInParameter(dbCommand, "ReleaseID", SqlDbType.Int, CInt(selRelease.Value))
            db.AddInParameter(dbCommand, "CategoryID", SqlDbType.Int, CInt(selCategory.Value))
            db.AddInParameter(dbCommand, "ParentID", SqlDbType.Int, intParentID)
            ' TypeID is always 2 for rows inserted by this page.
            db.AddInParameter(dbCommand, "TypeID", SqlDbType.Int, 2)
            ' An empty owner field is stored as NULL rather than parsed as a GUID.
            If hdnOrganizationID.Value = "" Then
                db.AddInParameter(dbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, DBNull.Value)
            Else
                db.AddInParameter(dbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, New Guid(hdnOrganizationID.Value))
            End If
            If hdnContactID.Value = "" Then
                db.AddInParameter(dbCommand, "ContactID", SqlDbType.UniqueIdentifier, DBNull.Value)
            Else
                db.AddInParameter(dbCommand, "ContactID", SqlDbType.UniqueIdentifier, New Guid(hdnContactID.Value))
            End If
            db.AddInParameter(dbCommand, "Title", SqlDbType.NVarChar, txtTitle.Value)
            db.AddInParameter(dbCommand, "Filename", SqlDbType.NVarChar, strFileName)
            db.AddInParameter(dbCommand, "FileSize", SqlDbType.Int, intFileSize)
            db.AddInParameter(dbCommand, "FileObject", SqlDbType.VarBinary, yData)
            ' DateEntered and LastUpdated each call Now separately, so they can differ if the
            ' clock ticks between the two calls.
            db.AddInParameter(dbCommand, "DateEntered", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            db.AddInParameter(dbCommand, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            ' The current user is recorded as both creator and last updater of a new row.
            db.AddInParameter(dbCommand, "CreatedBy", SqlDbType.Int, intUserID)
            db.AddInParameter(dbCommand, "LastUpdatedBy", SqlDbType.Int, intUserID)
            db.AddInParameter(dbCommand, "PublishStatus", SqlDbType.Bit, chkPublish.Checked)
            db.AddInParameter(dbCommand, "IsPrivate", SqlDbType.Bit, chkIsPrivate.Checked)
            db.AddInParameter(dbCommand, "Archive", SqlDbType.Bit, chkArchive.Checked)
            db.ExecuteNonQuery(dbCommand)
        End If

        ' Every branch above assigns dbCommand, so it is set when Dispose is reached.
        dbCommand.Dispose()
        dbCommand = Nothing
        db = Nothing
    End Sub

    ''' <summary>
    ''' Fills the release list in name order. intCounter tracks the index of the item just added,
    ''' because items are appended in the reader's order. When no ReleaseID equals intReleaseID, no
    ''' item is preselected.
    ''' </summary>
    Public Sub Setup_Releases()
        Dim intCounter As Integer = 0
        Dim strSQL As String = ""
        strSQL = "SELECT ReleaseID, ReleaseName FROM tbl_VCRMDocumentRelease ORDER BY ReleaseName"

        Dim dr As SqlClient.SqlDataReader = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        Do While dr.Read
            ' Each item's value is the ID converted to an integer string, so CInt in SaveDocument
            ' can read it back.
            selRelease.Items.Add(New WebControls.ListItem(dr("ReleaseName"), CStr(CInt(dr("ReleaseID")))))
            If CInt(dr("ReleaseID")) = intReleaseID Then
                selRelease.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        dr.Close()
        dr = Nothing
        ' The placeholder is inserted after the loop so the counter indexes match during it.
        ' Inserting it shifts the other items down one place, and the Selected flag moves with its
        ' item.
        selRelease.Items.Insert(0, New WebControls.ListItem("{ Select Below }", "0"))
    End Sub

    ''' <summary>
    ''' Same pattern as Setup_Releases, applied to the categories and intCategoryID.
    ''' </summary>
    Public Sub Setup_Categories()
        Dim intCounter As Integer = 0
        Dim strSQL As String = ""
        strSQL = "SELECT CategoryID, CategoryName FROM tbl_VCRMDocumentCategory ORDER BY CategoryName"

        Dim dr As SqlClient.SqlDataReader = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        Do While dr.Read
            selCategory.Items.Add(New WebControls.ListItem(dr("CategoryName"), CStr(CInt(dr("CategoryID")))))
            ' A new document leaves intCategoryID at 0, so a category is preselected only if one
            ' has that ID.
            If CInt(dr("CategoryID")) = intCategoryID Then
                selCategory.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        dr.Close()
        dr = Nothing
        ' The placeholder's value "0" is what SaveDocument stores when no category is chosen.
        selCategory.Items.Insert(0, New WebControls.ListItem("{ Select Below }", "0"))
    End Sub
End Class
