' Lists the forms stored in tbl_VFCTForms a page at a time for administrators, and lets them
' delete or clone a form from the grid. Page_Load checks access, then decides what this request
' does: a first visit shows page one, a clone postback copies the form and reloads the page, and
' any other postback may delete a form before moving by a page offset. Show_Form_By_Page fills the
' grid and sets the record total that Page_Load then turns into the page count. Bound_Forms
' attaches client script to each row, and the hidden fields it feeds come back on the next
' postback. CloneForm copies the form row and then each of its questions.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Class CreatedForms
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page state for one request; intTotalRecords is set by Show_Form_By_Page and read back in
    ''' Page_Load to work out intMaxPages.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim strConnect As String = ""
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer
    ''' <summary>
    ''' Created in Page_Load before any grid binding, because Bound_Forms uses it to format every
    ''' date cell.
    ''' </summary>
    Dim objDateFormat As DateFormatTools
    Public oGlobalSettings As New GlobalSettings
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

        strConnect = oGlobalSettings.FCTDSN
        intRegion = oGlobalSettings.Region
        Dim objSecurity As New SecurityCheck
        objSecurity.ConnectionString = oGlobalSettings.ConnectionString
        ' Both a failed check and a non-administrator go to the denied page, and Response.Redirect
        ' with one argument ends the request, so nothing below runs for them.
        If objSecurity.RunCheck = True Then

            If objSecurity.IsAdministrator = False Then
                Response.Redirect("../../denied.aspx")
            End If

        Else
            Response.Redirect("../../denied.aspx")
        End If

        objDateFormat = New DateFormatTools(strConnect)
        objDateFormat.Region = intRegion
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize

        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200


        ' The clone request is checked first and ends with a redirect, so a postback that clones
        ' never also deletes or pages; the redirect comes back as a fresh GET on page one.
        If Page.IsPostBack = False Then
            Show_Form_By_Page()
        ElseIf IsNumeric(hdnClone.Value) Then
            If CInt(hdnClone.Value) = 1 Then
                Call CloneForm()
            End If
            hdnClone.Value = ""
            Response.Redirect("CreatedForms.aspx")
        Else
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then
                    Call Delete_Form()
                End If
            End If

            intMaxPages = hdnMaxPages.Value
            If IsNumeric(txtPageNum.Value) Then intPageNum = txtPageNum.Value
            If IsNumeric(hdnDir.Value) = True Then intDirection = hdnDir.Value
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            Show_Form_By_Page()
        End If
        lblPageNum.Text = intPageNum.ToString
        ' Rounds up so a partial last page counts, e.g. 23 records at 10 per page gives 3 pages;
        ' zero records gives 0 pages, which hides the pager below.
        intMaxPages = Math.Ceiling(CDbl(intTotalRecords) / intPageSize)
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Resets the direction so that a later postback which sets no direction stays on the same
        ' page.
        hdnDir.Value = "0"
        tblSysMsg.Visible = False
        If intMaxPages = 0 Then
            tblSysMsg.Visible = True
            lblSysMsg.Text = "&nbsp;No Records To Display"
            tblPager.Visible = False
        End If

    End Sub


    Sub Delete_Form()

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objCommand As Data.Common.DbCommand
        strSQL = "Delete From tbl_VFCTForms Where FormID = @FormID;Delete From tbl_VFCTQuestions  Where FormID = @FormID;Delete From tbl_VFCTResponses Where FormID = @FormID;Delete From tbl_VFCTResponsesGUID Where FormID = @FormID"
        objCommand = objDatabase.GetSqlStringCommand(strSQL)
        objDatabase.AddInParameter(objCommand, "@FormID", SqlDbType.Int, CInt(hdnFormID.Value))
        objDatabase.ExecuteNonQuery(objCommand)
        objCommand.Dispose()
        objCommand = Nothing
        objDatabase = Nothing
        ' Clears the delete flag so the value posted back later does not delete again.
        hdnDelete.Value = "0"
    End Sub

    ''' <summary>
    ''' Asks the stored procedure for one page of forms, with an empty criteria string, sort 1 and
    ''' order 0, using the current intPageNum and intPageSize.
    ''' </summary>
    Sub Show_Form_By_Page()
        Dim objDatabase As New SqlDatabase(strConnect)

        Dim objCommand As Data.Common.DbCommand
        Dim objDataset As Data.DataSet
        objCommand = objDatabase.GetStoredProcCommand("sp_Get_Forms_By_Page")
        objDatabase.AddInParameter(objCommand, "ReqCriteria", SqlDbType.NVarChar, "")
        objDatabase.AddInParameter(objCommand, "SortBy", SqlDbType.Int, 1)
        objDatabase.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 0)
        objDatabase.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objDatabase.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)
        objDatabase.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)
        objDataset = objDatabase.ExecuteDataSet(objCommand)
        intTotalRecords = objDatabase.GetParameterValue(objCommand, "TotalRecords")
        dgCreatedForms.DataSource = objDataset.Tables(0).DefaultView
        dgCreatedForms.DataBind()

        objDataset.Dispose()
        objDataset = Nothing
        objCommand.Dispose()
        objCommand = Nothing
        objDatabase = Nothing

    End Sub

    ''' <summary>
    ''' Runs for each grid row as it binds; header and footer rows have no DataItem, so only item
    ''' and alternating rows are handled.
    ''' </summary>
    Sub Bound_Forms(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            'Grab data row for the current row in the ItemDataBound Event
            Dim objDataRow As DataRowView = objArgs.Item.DataItem
            Dim imgEdit As Web.UI.WebControls.Image
            imgEdit = objArgs.Item.FindControl("Image1")
            imgEdit.Attributes.Add("onClick", "cmdEditForm(" & CInt((objDataRow("FormID"))) & ")")
            imgEdit.Attributes.Add("onmouseover", "this.style.cursor='hand';")
            Dim imgClone As Web.UI.WebControls.Image
            imgClone = objArgs.Item.FindControl("Image2")
            ' FormName is passed through JavaScriptStringEncode so that a quote in a name cannot
            ' end the single-quoted script argument.
            imgClone.Attributes.Add("onClick", "cmdClone(" & CInt((objDataRow("FormID"))) & ", '" & HttpUtility.JavaScriptStringEncode(CStr(objDataRow("FormName"))) & "')")
            imgClone.Attributes.Add("onmouseover", "this.style.cursor='hand';")
            Dim lblCreated As Web.UI.WebControls.Label = objArgs.Item.FindControl("lblCreatedDate")
            Dim lblLastUpdated As Web.UI.WebControls.Label = objArgs.Item.FindControl("lblLastUpdated")
            Dim btnDelete As Web.UI.HtmlControls.HtmlInputButton
            btnDelete = objArgs.Item.FindControl("btnDelete")
            Dim imgPublish As Web.UI.WebControls.Image
            imgPublish = objArgs.Item.FindControl("imgPublish")

            ' The Publish flag chooses between the true and false icons.
            If CBool(objDataRow("Publish")) = True Then
                imgPublish.ImageUrl = "images/true1.png"
            Else
                imgPublish.ImageUrl = "images/false1.png"
            End If
            lblCreated.Text = objDateFormat.DisplayFormat(CDate(objDataRow("DateEntered")), True)
            lblLastUpdated.Text = objDateFormat.DisplayFormat(CDate(objDataRow("LastUpdated")), True)
            btnDelete.Attributes("onclick") = "cmdDeleteForm(" & CInt((objDataRow("FormID"))) & ", '" & HttpUtility.JavaScriptStringEncode(CStr(objDataRow("FormName"))) & "');"

            ' A single click on the row calls CmdRecordClick and a double click calls cmdViewForm,
            ' each with the row's FormID.
            objArgs.Item.Attributes("title") = "click to view response, double click to view form."
            objArgs.Item.Attributes("onDblClick") = "cmdViewForm(" & CInt(objDataRow("FormID")) & ");"
            objArgs.Item.Attributes("onMouseOver") = "this.style.cursor='default'"
            objArgs.Item.Attributes("onClick") = "CmdRecordClick(this, " & CInt(objDataRow("FormID")) & ");"

        End If
    End Sub

    ''' <summary>
    ''' Copies the form in hdnFormID as a new form with fresh dates, then copies its questions to
    ''' the new FormID; this version always returns True.
    ''' </summary>
    Function CloneForm() As Boolean
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDataset As New DataSet
        Dim intColumns As Integer
        strSQL = "Select * From tbl_VFCTForms Where FormID = " & CInt(hdnFormID.Value)
        ' Rows(0) is read below, so hdnFormID must name an existing form.
        objDataset = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        intColumns = objDataset.Tables(0).Columns.Count
        Dim objCommand As Data.Common.DbCommand
        Dim strColumns As String = "(FormName, FormDescription, DateEntered, LastUpdated, CreatedBy, UpdatedBy, ShowUser, MultipleResponse, Publish)"
        Dim strValues As String = "(@FormName, @FormDescription, @DateEntered, @LastUpdated, @CreatedBy, @UpdatedBy, @ShowUser, @MultipleResponse, @Publish)"
        strSQL = "INSERT INTO tbl_VFCTForms " & strColumns & " Values " & strValues & "; Select FormID From tbl_VFCTForms WHERE FormID = @@IDENTITY"
        objCommand = objDatabase.GetSqlStringCommand(strSQL)
        Dim intIndex As Integer
        Dim strCName As String
        ' Column 0 is skipped and every other column becomes a parameter named "@" plus its column
        ' name. Each name in strValues must match a column from index 1 on, or the insert lacks a
        ' value for it.
        For intIndex = 1 To intColumns - 1
            strCName = objDataset.Tables(0).Columns(intIndex).ColumnName
            ' The two date columns get the current time instead of the source values, so the copy
            ' shows when it was made.
            If strCName = "DateEntered" Then
                objDatabase.AddInParameter(objCommand, "@DateEntered", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            ElseIf strCName = "LastUpdated" Then
                objDatabase.AddInParameter(objCommand, "@LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            Else
                ' Null source values are passed as DBNull so that the column stays null in the
                ' copy.
                If IsDBNull(objDataset.Tables(0).Rows(0)(strCName)) = False Then
                    objDatabase.AddInParameter(objCommand, "@" & strCName, SetDBType(objDataset.Tables(0).Columns(intIndex).DataType), objDataset.Tables(0).Rows(0)(strCName))
                Else
                    objDatabase.AddInParameter(objCommand, "@" & strCName, SetDBType(objDataset.Tables(0).Columns(intIndex).DataType), DBNull.Value)
                End If

            End If
        Next
        objDataset = Nothing
        Dim dr As SqlDataReader
        Dim NewFormID As Integer
        ' The batch inserts the row and then selects it by @@IDENTITY, which gives the new key;
        ' NewFormID stays 0 if no row comes back.
        dr = objDatabase.ExecuteReader(objCommand)
        If dr.Read = True Then
            NewFormID = dr("FormID")
        End If
        dr.Close()
        dr = Nothing
        objCommand.Parameters.Clear()
        ' The admin flag is passed as True to the question query before the questions are copied.
        objCommand = objDatabase.GetStoredProcCommand("sp_GetFormQuestions")
        objDatabase.AddInParameter(objCommand, "FormID", SqlDbType.Int, CInt(hdnFormID.Value))
        objDatabase.AddInParameter(objCommand, "Admin", SqlDbType.Bit, True)
        objDataset = objDatabase.ExecuteDataSet(objCommand)
        If objDataset.Tables(0).Rows.Count > 0 Then
            Dim intRecords, intFields As Integer
            Dim intQCount As Integer
            intQCount = objDataset.Tables(0).Rows.Count
            ' Columns 1 to 20 of each question row are copied into positions 0 to 19, so the
            ' result set must have at least 21 columns in the same order as the AddQuestionToForm
            ' arguments.
            intFields = 20
            Dim strQuestions(intFields - 1) As String
            For intRecords = 0 To intQCount - 1
                For intIndex = 1 To intFields
                    strCName = objDataset.Tables(0).Columns(intIndex).ColumnName
                    If IsDBNull(objDataset.Tables(0).Rows(intRecords)(strCName)) = False Then
                        strQuestions(intIndex - 1) = objDataset.Tables(0).Rows(intRecords)(strCName)
                    Else
                        ' A null field becomes an empty string, or "0" for a number or flag column,
                        ' before the conversions below.
                        strQuestions(intIndex - 1) = If(objDataset.Tables(0).Columns(intIndex).DataType Is GetType(String), "", "0")
                    End If
                Next
                Dim objQuestion As New FormServices
                ' Each string is converted back to the type the argument needs; this is why null
                ' number and flag fields were set to "0", since an empty string would fail CInt,
                ' CDbl and CBool.
                objQuestion.AddQuestionToForm(NewFormID, CInt(strQuestions(0)), strQuestions(1), CInt(strQuestions(2)), CBool(strQuestions(3)), CDbl(strQuestions(4)), CDbl(strQuestions(5)), CInt(strQuestions(6)), CBool(strQuestions(7)), CInt(strQuestions(8)), strQuestions(9), strQuestions(10), CBool(strQuestions(11)), strQuestions(12), CBool(strQuestions(13)), strQuestions(14), CBool(strQuestions(15)), CInt(strQuestions(16)), strQuestions(17), CInt(strQuestions(18)), CInt(strQuestions(19)))
            Next
        End If

        objDataset.Dispose()
        objDataset = Nothing
        objCommand.Dispose()
        objCommand = Nothing
        objDatabase = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Maps a column's CLR type to a DbType for the clone parameters; Type objects are unique for
    ''' each runtime type, so the Is comparisons work, and any type not listed, such as Byte, falls
    ''' back to AnsiString.
    ''' </summary>
    Function SetDBType(ByVal dt As System.Type) As Data.DbType

        If dt Is System.Type.GetType("System.Boolean", False, True) Then
            Return DbType.Boolean
        ElseIf dt Is System.Type.GetType("System.DateTime", False, True) Then
            Return DbType.DateTime
        ElseIf dt Is System.Type.GetType("System.Decimal", False, True) Then
            Return DbType.Decimal
        ElseIf dt Is System.Type.GetType("System.Double", False, True) Then
            Return DbType.Double
        ElseIf dt Is System.Type.GetType("System.Guid", False, True) Then
            Return DbType.Guid
        ElseIf dt Is System.Type.GetType("System.Int16", False, True) Then
            Return DbType.Int16
        ElseIf dt Is System.Type.GetType("System.Int32", False, True) Then
            Return DbType.Int32
        ElseIf dt Is System.Type.GetType("System.Int64", False, True) Then
            Return DbType.Int64
        ElseIf dt Is System.Type.GetType("System.Object", False, True) Then
            Return DbType.Object
        ElseIf dt Is System.Type.GetType("System.Single", False, True) Then
            Return DbType.Single
        ElseIf dt Is System.Type.GetType("System.String", False, True) Then
            Return DbType.String
        Else
            Return DbType.AnsiString
        End If

    End Function
End Class
