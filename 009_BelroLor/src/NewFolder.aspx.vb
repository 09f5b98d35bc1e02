' Adds a folder entry to the document library from a popup window. Page_Load first requires a
' logged-in user with library-management rights and redirects to the denied page otherwise. On
' first load it copies the parentid query value into the hidden field hdnParentID. On postback it
' reads that field back, and if a folder name was typed, CreateFolder inserts a tbl_Documents row
' with no file content. CloseWindow closes the popup and refreshes its opener, both after every
' postback and when the first load lacks a numeric parent ID.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Public Class NewFolder
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' strConnect is read once per page instance and is used by CreateFolder. intSiteID is set at
    ''' the start of each Page_Load, before CreateFolder reads it.
    ''' </summary>
    Dim strSQL As String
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
        '----------------------------------------------
        'Validate to make sure user is logged
        '----------------------------------------------
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' This rights check runs after the login check, so a logged-in user without
        ' CanManageLibrary is also sent to the denied page.
        If oSecurityCheck.UserDetails.CanManageLibrary = False Then
            Response.Redirect("../../denied.aspx")
        End If


        '----------------------------------------------
        'Check to see if this is the first time loading
        '----------------------------------------------
        If Page.IsPostBack = False Then
            '-------------------------------------------------------------------
            ' Check querystrings for valid values.
            '-------------------------------------------------------------------

            If IsNumeric(Request.QueryString("parentid")) Then
                ' The implicit conversion rounds a fractional value, so "4.6" becomes parent 5.
                intParentID = Request.QueryString("parentid")
            Else
                '-------------------------------------------------------------------
                ' We need the parentid - if its not there cancel the action
                '-------------------------------------------------------------------
                CloseWindow()
            End If
        Else
            ' intParentID is a local that starts at 0 on every request, so the hidden field is the
            ' only thing that carries the parent across the postback.
            If IsNumeric(hdnParentID.Value) Then
                intParentID = CInt(hdnParentID.Value)
                ' An empty name skips the insert, but the window still closes below.
                If txtFolderName.Text <> "" Then
                    CreateFolder(intParentID, txtFolderName.Text, intUserID)
                End If
            End If
            '-------------------------------------------------------------------
            ' Success close the window
            '-------------------------------------------------------------------
            CloseWindow()
        End If

        ' This is rewritten on every request. After a non-numeric parentid on first load it holds
        ' 0.
        hdnParentID.Value = intParentID.ToString()

        Page.DataBind()

    End Sub

    Public Sub CloseWindow()

        Dim clu As New ClientUtils

        clu.CloseThisWindowRefreshParent(Me)
        Return


    End Sub

    ''' <summary>
    ''' Returns True when the INSERT affects at least one row. The ID comes from SystemTools before
    ''' the insert, not from the database during it.
    ''' </summary>
    Public Function CreateFolder(ByVal intParentID As Integer, ByVal strFolderName As String, ByVal intUserID As Integer) As Boolean

        Dim blnOK As Boolean

        Dim strInsertPart As String
        Dim strValuesPart As String
        Dim strSQL As String = ""
        Dim intNewDocumentID As Integer = 0
        Dim intSysReplication As Integer = 0

        Dim oSystemTools As New SystemTools
        oSystemTools.ConnectionString = strConnect

        intNewDocumentID = oSystemTools.Get_NextDocumentID()

        '----------------------------------------------------------------------------------
        ' Calculate value for SysReplication column when inserting a record
        '----------------------------------------------------------------------------------
        intSysReplication = CInt(2 ^ intSiteID)

        '----------------------------------------------------------------------------------
        ' Insert a row into the tbl_Documents table
        '----------------------------------------------------------------------------------
        strInsertPart = "(DocumentID, ParentID, SiteID, TypeID, Filename, FileSize, FileObject, DateEntered, LastUpdated, EnteredUserID, UpdatedUserID, Version, PrimaryClassificationID, PublishingStatus, SysReplication)"
        ' SysReplication is 2 raised to the site ID, which sets one bit per site: site 0 gives 1
        ' and site 3 gives 8. Site 31 gives 2147483648, which is above Integer's maximum, so CInt
        ' throws. A folder row is TypeID 1 with FileSize 0, a NULL FileObject, Version 1,
        ' PrimaryClassificationID 0 and PublishingStatus 1. Both dates are taken from the web
        ' server clock as text literals.
        strValuesPart = "(" & _
                                intNewDocumentID.ToString() & ", " & _
                                intParentID.ToString() & ", " & _
                                intSiteID.ToString() & ", " & _
                                "1" & ", " & _
                                "@Filename" & ", " & _
                                "0" & ", " & _
                                "NULL" & ", " & _
                            "'" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & _
                            "'" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & _
                                intUserID.ToString() & ", " & _
                                intUserID.ToString() & ", " & _
                                "1" & ", " & _
                                "0" & ", " & _
                                "1" & ", " & _
                                intSysReplication.ToString() & _
                            ")"
        strSQL = "INSERT INTO tbl_Documents " & strInsertPart & " VALUES " & strValuesPart

        Dim db As New SqlDatabase(strConnect)
        Dim folder_dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' The folder name travels only as a parameter. A Nothing name is stored as "".
        db.AddInParameter(folder_dbCommand, "Filename", System.Data.SqlDbType.NVarChar, If(strFolderName, ""))
        ' ExecuteNonQuery returns the number of rows affected, so 0 means nothing was inserted.
        If db.ExecuteNonQuery(folder_dbCommand) > 0 Then
            blnOK = True
        Else
            blnOK = False
        End If

        Return blnOK

    End Function

End Class
