' Accepts one uploaded file from a popup and stores it as a document row under a parent folder.
' Page_Load applies the same login and CanManageLibrary checks as the folder page. On first load
' it keeps the parentid query value in hdnparentid. On postback it reads the first posted file
' into a byte array and strips any client path from its name. It then inserts a fully
' parameterised tbl_Documents row and calls CloseWindow to close the popup and refresh its opener.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Public Class UploadDocument
    Inherits System.Web.UI.Page

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSiteID As Integer = 0

    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        Dim intParentID As Integer = 0
        Dim intUserID As Integer = 0

        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' On a failed check the user ID is set to -1 just before the redirect ends the response.
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("../../denied.aspx")
        End If

        If oSecurityCheck.UserDetails.CanManageLibrary = False Then
            Response.Redirect("../../denied.aspx")
        End If

        ' On first load a missing or non-numeric parentid leaves the parent at 0, and 0 is what
        ' the hidden field then carries.
        If Page.IsPostBack = False Then

            '-------------------------------------------------------------------
            ' Check querystrings for valid values.
            '-------------------------------------------------------------------
            If IsNumeric(Request.QueryString("parentid")) Then
                intParentID = Request.QueryString("parentid")
            End If

            hdnparentid.Value = intParentID.ToString()

            '-----------------------------------------
            ' Prepare Insert SQL
            '-----------------------------------------
        Else


            ' SystemTools is created here only to supply the next DocumentID for the insert.
            Dim oSystemTools As New SystemTools
            oSystemTools.ConnectionString = strConnect

            If IsNumeric(hdnparentid.Value) Then
                intParentID = CInt(hdnparentid.Value)
            End If

            Dim objFile As System.Web.HttpPostedFile
            ' Only the first posted file is used, so the form must post at least one file input.
            objFile = Request.Files(0)

            Dim intFilesize As Integer = 0
            Dim strFilename As String = ""

            ' This one-byte array is only a placeholder. It is resized from ContentLength, and a
            ' zero-length upload leaves an empty array.
            Dim bytes(0) As Byte
            Dim t As Byte

            ' Determine bytes to read.
            intFilesize = CInt(objFile.ContentLength)
            ' Allocate the array.
            ReDim bytes(intFilesize - 1)

            ' Get the name of the file that is being uploaded.
            strFilename = objFile.FileName

            ' Get just the basename of the file
            ' Eg. if client uploads c:\images\james.jpg, then
            ' basename = james.jpg, withoughtpath = c:\images
            Dim intLength, intLastPointer, intNewLen As Integer
            ' When the name has no backslash, InStrRev returns 0, so "notes.txt" (length 9) gives
            ' Mid(name, 1, 9), the whole name.
            intLength = Len(strFilename)
            intLastPointer = InStrRev(strFilename, "\")
            intNewLen = intLength - intLastPointer
            strFilename = Mid(strFilename, intLastPointer + 1, intNewLen)

            ' Read the file data into the array.
            Dim objStream As System.IO.Stream
            objStream = objFile.InputStream
            ' A single Read call copies ContentLength bytes from the upload stream into the array.
            objStream.Read(bytes, 0, intFilesize)

            Dim ds As New DataSet
            Dim strSQL As String = ""

            '----------------------------------------------------------------------------------
            ' Calculate value for SysReplication column when inserting a record
            '----------------------------------------------------------------------------------
            Dim intSysReplication As Integer = 0
            ' SysReplication uses the same bit formula as CreateFolder: site 2 gives 4. A site ID
            ' of 31 or more overflows CInt.
            intSysReplication = CInt(2 ^ intSiteID)

            '--------------------------------------------------------------
            ' Insert into tbl_Documents
            '--------------------------------------------------------------

            Dim db = New SqlDatabase(strConnect)

            Dim doc_dbCommand As System.Data.Common.DbCommand
            Dim strInsertPart As String
            Dim strValuesPart As String

            strInsertPart = "(DocumentID, ParentID, SiteID, TypeID, Filename, FileSize, FileObject, DateEntered, LastUpdated, EnteredUserID, UpdatedUserID, Version, PrimaryClassificationID, PublishingStatus, SysReplication)"
            ' Every value is a parameter placeholder, so the file name and the bytes never become
            ' part of the SQL text.
            strValuesPart = "(@DocumentID, @ParentID, @SiteID, @TypeID, @Filename, @FileSize, @FileObject, @DateEntered, @LastUpdated, @EnteredUserID, @UpdatedUserID, @Version, @PrimaryClassificationID, @PublishingStatus, @SysReplication)"

            strSQL = "Insert Into tbl_Documents " & _
                    strInsertPart & " " & _
                    "Values " & _
                    strValuesPart

            doc_dbCommand = db.GetSqlStringCommand(strSQL)

            ' The next DocumentID is fetched from SystemTools at the moment the parameter is
            ' built.
            db.AddInParameter(doc_dbCommand, "DocumentID", System.Data.SqlDbType.Int, oSystemTools.Get_NextDocumentID())
            db.AddInParameter(doc_dbCommand, "ParentID", System.Data.SqlDbType.Int, intParentID)
            db.AddInParameter(doc_dbCommand, "SiteID", System.Data.SqlDbType.Int, intSiteID)
            ' Uploaded files are stored with TypeID 2, while CreateFolder writes folders as TypeID
            ' 1.
            db.AddInParameter(doc_dbCommand, "TypeID", System.Data.SqlDbType.Int, 2)

            db.AddInParameter(doc_dbCommand, "Filename", System.Data.SqlDbType.NVarChar, strFilename)
            db.AddInParameter(doc_dbCommand, "FileSize", System.Data.SqlDbType.Int, intFilesize)
            ' FileSize comes from ContentLength. GetDocument later sizes its read buffer from this
            ' column, so it must match the number of stored bytes.
            db.AddInParameter(doc_dbCommand, "FileObject", System.Data.SqlDbType.VarBinary, bytes)

            ' DateEntered and LastUpdated come from two separate Now() calls, so they can differ
            ' by a few milliseconds.
            db.AddInParameter(doc_dbCommand, "DateEntered", System.Data.SqlDbType.DateTime, Now())
            db.AddInParameter(doc_dbCommand, "LastUpdated", System.Data.SqlDbType.DateTime, Now())
            db.AddInParameter(doc_dbCommand, "EnteredUserID", System.Data.SqlDbType.Int, intUserID)
            db.AddInParameter(doc_dbCommand, "UpdatedUserID", System.Data.SqlDbType.Int, intUserID)

            db.AddInParameter(doc_dbCommand, "Version", System.Data.SqlDbType.Int, 1)
            db.AddInParameter(doc_dbCommand, "PrimaryClassificationID", System.Data.SqlDbType.Int, 0)
            db.AddInParameter(doc_dbCommand, "PublishingStatus", System.Data.SqlDbType.Int, 1)

            db.AddInParameter(doc_dbCommand, "SysReplication", System.Data.SqlDbType.Int, intSysReplication)

            ' The returned row count is not read. An exception from the insert propagates out of
            ' Page_Load.
            db.ExecuteNonQuery(doc_dbCommand)
            doc_dbCommand.Dispose()
            doc_dbCommand = Nothing

            oSystemTools = Nothing

            ' The popup closes only after the insert has run.
            CloseWindow()


        End If

        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Closing is delegated to ClientUtils, which receives this page so that it can close the popup
    ''' and refresh the window that opened it.
    ''' </summary>
    Public Sub CloseWindow()
        Dim clu As New AlreRen.belroLor.Library.ClientUtils
        clu.CloseThisWindowRefreshParent(Me)
    End Sub

End Class
