' Maintains the rows of tbl_VCRMCategorySets, each pairing a primary and a secondary category
' under a parent type, and lists them in a grid. Page_Load sets strConnect first. It then either
' handles a posted form (add/update or delete, then a redirect back to the list) or, on a plain
' request, queries and binds the grid. Add_CategorySet, Delete_CategorySet and Show_CategorySets
' all open their database on strConnect, so they depend on Page_Load having set it. Bound_Template
' runs for each grid row during binding and hands that row's IDs to client-side click handlers.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class categorysets
    Inherits System.Web.UI.Page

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

    ''' <summary>
    ''' Shared by Show_CategorySets and Add_CategorySet; each overwrites it before use.
    ''' </summary>
    Dim strSQL As String
    Dim strConnect As String
    Dim oGlobalSettings As New GlobalSettings()

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intParentTypeID As Integer
        Dim intCategorySetID As Integer
        Dim intCategory1ID As Integer
        Dim intCategory2ID As Integer
        Dim blnDelete As Boolean = False
        ' Must be set before any data method runs, since each one builds its SqlDatabase from this
        ' field.
        strConnect = oGlobalSettings.CRMDSN

        ' A non-empty request body is handled as a form post; an empty one as a plain display
        ' request.
        If Request.TotalBytes <> 0 Then

            intParentTypeID = CType(Request.Form("ParentTypeID"), Integer)
            intCategory1ID = CType(Request.Form("Category1"), Integer)
            intCategory2ID = CType(Request.Form("Category2"), Integer)

            ' Only a numeric delmode equal to 1 deletes; a missing or other value falls through to
            ' add or update.
            If IsNumeric(Request.Form("delmode")) Then
                If CType(Request.Form("delmode"), Integer) = 1 Then blnDelete = True
            End If

            ' A missing or non-numeric CategorySetID becomes 0, which Add_CategorySet reads as no
            ' existing set chosen and Delete_CategorySet uses as the ID to delete.
            If IsNumeric(Request.Form("CategorySetID")) Then
                intCategorySetID = CType(Request.Form("CategorySetID"), Integer)
            Else
                intCategorySetID = 0
            End If

            If Not blnDelete Then
                Add_CategorySet(intParentTypeID, intCategorySetID, intCategory1ID, intCategory2ID)
            Else
                Delete_CategorySet(intCategorySetID)
            End If

            ' Sends the browser back to a GET of the list for the same parent type, so the grid
            ' shows the change and a refresh does not resend the form.
            Response.Redirect("categorysets.aspx?ParentTypeID=" & intParentTypeID)
        Else

            intParentTypeID = CType(Request.QueryString("ParentTypeID"), Integer)

            Dim strErrMsg As String = Trim(Request.QueryString("categoryerror"))
            Show_CategorySets(intParentTypeID)
            Page.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Removes the single row whose CategorySetID matches; an ID with no row changes nothing.
    ''' </summary>
    Sub Delete_CategorySet(ByVal intCategorySetID As Integer)
        Dim strSQL As String

        strSQL = "DELETE FROM tbl_VCRMCategorySets WHERE CategorySetID = " & intCategorySetID.ToString
        Dim oData As New SqlDatabase(strConnect)
        oData.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub

    ''' <summary>
    ''' Parent type 1 joins the organization category tables. Any other value joins the contact
    ''' tables and filters on ParentTypeID = 2, so a value of 3 shows the type 2 sets. The left
    ''' outer joins keep sets whose category IDs have no matching name row, and their name columns
    ''' come back null.
    ''' </summary>
    Sub Show_CategorySets(ByVal intParentTypeID As Integer)
        Dim dsSession As DataSet

        If intParentTypeID = 1 Then
            strSQL = "SELECT tbl_VCRMCategorySets.ParentTypeID, tbl_VCRMCategorySets.CategorySetID, " & _
                    "tbl_VCRMCategorySets.PrimaryCategoryID, tbl_VCRMCategorySets.SecondaryCategoryID, " & _
                    "tbl_VCRMOrganizationPrimaryCategory.PrimaryCategory, " & _
                    "tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory " & _
                    "FROM tbl_VCRMCategorySets " & _
                    "LEFT OUTER JOIN tbl_VCRMOrganizationPrimaryCategory " & _
                            "ON tbl_VCRMOrganizationPrimaryCategory.PrimaryCategoryID = " & _
                            "tbl_VCRMCategorySets.PrimaryCategoryID " & _
                    "LEFT OUTER JOIN tbl_VCRMOrganizationSecondaryCategory " & _
                            "ON tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID = " & _
                            "tbl_VCRMCategorySets.SecondaryCategoryID " & _
                    "WHERE ParentTypeID = 1"
        Else
            strSQL = "SELECT tbl_VCRMCategorySets.ParentTypeID, tbl_VCRMCategorySets.CategorySetID, " & _
                    "tbl_VCRMCategorySets.PrimaryCategoryID, tbl_VCRMCategorySets.SecondaryCategoryID, " & _
                    "tbl_VCRMContactPrimaryCategory.PrimaryCategory, " & _
                    "tbl_VCRMContactSecondaryCategory.SecondaryCategory " & _
                    "FROM tbl_VCRMCategorySets " & _
                    "LEFT OUTER JOIN tbl_VCRMContactPrimaryCategory " & _
                            "ON tbl_VCRMContactPrimaryCategory.PrimaryCategoryID = " & _
                            "tbl_VCRMCategorySets.PrimaryCategoryID " & _
                    "LEFT OUTER JOIN tbl_VCRMContactSecondaryCategory " & _
                            "ON tbl_VCRMContactSecondaryCategory.SecondaryCategoryID = " & _
                            "tbl_VCRMCategorySets.SecondaryCategoryID " & _
                    "WHERE ParentTypeID = 2"
        End If

        Dim db As New SqlDatabase(strConnect)
        dsSession = db.ExecuteDataSet(CommandType.Text, strSQL)
        gvCategorySets.DataSource = dsSession.Tables(0).DefaultView
        gvCategorySets.DataBind()
    End Sub

    ''' <summary>
    ''' Chooses between insert and update in three cases. First it looks for a row with the same
    ''' parent type and both category IDs; if one is found, that row is updated with the values it
    ''' already holds. If none is found and a nonzero CategorySetID was posted, that set is updated
    ''' to the new pair: set 7 posted with categories 3 and 5 becomes 3 and 5, and the function
    ''' returns True. With CategorySetID 0 and no match, a new row (1, 3, 5) is inserted and it
    ''' returns False. The result is True whenever an update ran.
    ''' </summary>
    Function Add_CategorySet(ByVal intParentTypeID As Integer, ByVal CategorySetID As Integer, ByVal intPrimaryCategoryID As Integer,
                             ByVal intSecondaryCategoryID As Integer) As Boolean

        Dim strFields As String
        Dim strValues As String
        Dim strCommand As String = String.Empty
        Dim intReturnCategorySetID As Integer
        Dim blnExists As Boolean = False

        strSQL = "SELECT CategorySetID FROM tbl_VCRMCategorySets " &
            "WHERE (ParentTypeID = " & intParentTypeID.ToString &
            " AND PrimaryCategoryID = " & intPrimaryCategoryID.ToString &
            " AND SecondaryCategoryID = " & intSecondaryCategoryID.ToString & ")"

        Dim db As New SqlDatabase(strConnect)
        Dim dtr As SqlClient.SqlDataReader
        dtr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        If dtr.Read Then
            blnExists = True
            intReturnCategorySetID = CType(dtr.Item("CategorySetID"), Integer)
        End If

        ' Closes the reader before the insert or update runs through the same database object.
        dtr.Close()

        If Not blnExists Then
            If CategorySetID <> 0 Then
                blnExists = True
                intReturnCategorySetID = CategorySetID
            Else
                strFields = "(ParentTypeID, " &
                        "PrimaryCategoryID, " &
                        "SecondaryCategoryID)"

                strValues = "(" & intParentTypeID.ToString & ", " &
                        intPrimaryCategoryID.ToString & ", " &
                        intSecondaryCategoryID.ToString & " )"
                strCommand = "INSERT INTO tbl_VCRMCategorySets " & strFields & " VALUES " & strValues
            End If

        End If

        If blnExists Then
            strCommand = "UPDATE tbl_VCRMCategorySets " &
                    "Set PrimaryCategoryID = " & intPrimaryCategoryID.ToString & ", " &
                    "SecondaryCategoryID = " & intSecondaryCategoryID.ToString &
                    " WHERE CategorySetID = " & intReturnCategorySetID.ToString

        End If

        If strCommand <> "" Then
            db.ExecuteNonQuery(CommandType.Text, strCommand)
        End If

        Return blnExists
    End Function

    ''' <summary>
    ''' Runs once for each row as gvCategorySets binds, for data and separator rows only.
    ''' </summary>
    Sub Bound_Template(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvCategorySets.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then

            Dim rowView As DataRowView = CType(objArgs.Row.DataItem, DataRowView)

            Dim intCategorySetID As Integer = 0
            Dim intParentTypeID As Integer = 0
            Dim intPrimaryCategoryID As Integer = 0
            Dim intSecondaryCategoryID As Integer = 0

            ' Null columns stay 0, so the client script always receives four numeric arguments.
            If Not (IsDBNull(rowView("CategorySetID"))) Then
                intCategorySetID = CType(rowView("CategorySetID"), Integer)
            End If
            If Not (IsDBNull(rowView("ParentTypeID"))) Then
                intParentTypeID = CType(rowView("ParentTypeID"), Integer)
            End If
            If Not (IsDBNull(rowView("PrimaryCategoryID"))) Then
                intPrimaryCategoryID = CType(rowView("PrimaryCategoryID"), Integer)
            End If
            If Not (IsDBNull(rowView("SecondaryCategoryID"))) Then
                intSecondaryCategoryID = CType(rowView("SecondaryCategoryID"), Integer)
            End If

            ' A single click calls CmdRecordClick with the row. A double click passes parent type,
            ' set ID, primary and secondary category IDs, in that order, to cmdRecordDblClick.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Row.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intParentTypeID.ToString & "', '" &
                       CType(intCategorySetID, String) & "', '" & intPrimaryCategoryID.ToString & "', '" & intSecondaryCategoryID.ToString & "');"

        End If

    End Sub
End Class
