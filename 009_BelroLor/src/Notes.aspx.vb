' Lists the notes attached to one parent record, one page at a time, through a stored procedure,
' with sortable column headers and a delete icon on each row. On the first request, the parent,
' sort and page come from the query string. On a postback they come from hidden fields, and the
' page first applies any pending delete and then moves the page by the posted direction.
' Show_Notes_ByPage binds the grid and sets intTotalRecords. Page_Load uses that total to work out
' the page count before SetPaging rebuilds the page list. Between requests, state is carried only
' in the hidden fields and lstPageNum.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class Notes
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' These fields are re-created on every request, so paging values start from their defaults and
    ''' Page_Load restores them from the posted controls.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Stays 0 when hdnDir is not numeric, which leaves the page number unchanged.
    ''' </summary>
    Dim intDirection As Integer
    Dim objSecurityCheck As New SecurityCheck

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeps the page size between 1 and 200 so the Ceiling divisions below never divide by
        ' zero; a setting of 0 becomes 10.
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect ends the response by default, so a failed check stops the rest of the
        ' page from running.
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        Dim intSortBy As Integer

        If Page.IsPostBack = False Then
            ' The first load needs both a ParentID and a numeric ParentTypeID; missing either one
            ' sends the user to the denied page.
            If Request.QueryString("ParentID") <> "" Then
                hdnParentID.Value = Request.QueryString("ParentID")
                If IsNumeric(Request.QueryString("ParentTypeID")) Then
                    hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                Else
                    objSecurityCheck = Nothing
                    Response.Redirect("crm_denied.aspx")
                End If
            Else
                objSecurityCheck = Nothing
                Response.Redirect("crm_denied.aspx")
            End If

            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If
            If IsNumeric(Request.QueryString("PageNum")) Then
                intPageNum = Request.QueryString("PageNum")
                lstPageNum.Value = intPageNum
            End If

            ' The sort code picks a column from 1 to 3, and its sign picks the order; with no
            ' code, 1 is used, meaning Subject ascending.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = hdnSortBy.Value
            End If

            Show_Notes_ByPage(intSortBy)
        Else
            ' The delete runs before the rebind, so the removed note is already gone from both the
            ' rows and the total count.
            If hdnDeleteNoteID.Value <> "" Then
                DeleteNote()
                hdnDeleteNoteID.Value = ""
            End If

            ' hdnSortBy was written by Show_Notes_ByPage on the previous render.
            intSortBy = hdnSortBy.Value
            intMaxPages = CType(hdnMaxPages.Value, Integer)
            If IsNumeric(hdnDir.Value) Then
                intDirection = CType(hdnDir.Value, Integer)
            End If

            ' For example, page 3 with hdnDir of -1 gives page 2, which is then kept within 1 and
            ' the page count from the previous render.
            intPageNum = CType(lstPageNum.Value, Integer) + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            Show_Notes_ByPage(intSortBy)
            ' A delete can shrink the page count. With a page size of 10, deleting one of 21
            ' records leaves 20, which is 2 pages, so page 3 drops to 2 and the grid is bound
            ' again.
            If intTotalRecords > 0 AndAlso intPageNum > Math.Ceiling(intTotalRecords / intCRMPageSize) Then
                intPageNum = Math.Ceiling(intTotalRecords / intCRMPageSize)
                Show_Notes_ByPage(intSortBy)
            End If

        End If

        lblPageNum.Text = intPageNum.ToString
        ' For example, 21 records at size 10 gives Ceiling(2.1) = 3 pages; with zero records, one
        ' page is still shown.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)
        If intTotalRecords = 0 Then
            intMaxPages = 1
        End If
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        SetPaging()
        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Resetting the direction means a later postback does not move the page again unless the
        ' client sets it.
        hdnDir.Value = "0"
        objSecurityCheck = Nothing
        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Rebuilds the page list from 1 to intMaxPages and selects the current page, so it must run
    ''' after both values are final.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim intCount As Integer = 1

        If intMaxPages > 0 Then

            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCount, intCount))
                If intPageNum = intCount Then
                    lstPageNum.Items(intCount - 1).Selected = True
                End If
            Next

        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' The delete also matches the current parent ID and type, so a NoteID belonging to another
    ''' parent removes no row.
    ''' </summary>
    Sub DeleteNote()
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_VCRMNotes" _
            & " WHERE NoteID = @NoteID" _
            & " AND ParentID = @ParentID" _
            & " AND ParentTypeID = @ParentTypeID"

        Dim cmdDB As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdDB, "NoteID", SqlDbType.NVarChar, hdnDeleteNoteID.Value)
        db.AddInParameter(cmdDB, "ParentID", SqlDbType.NVarChar, hdnParentID.Value)
        db.AddInParameter(cmdDB, "ParentTypeID", SqlDbType.NVarChar, hdnParentTypeID.Value)

        db.ExecuteNonQuery(cmdDB)

        db = Nothing
    End Sub

    ''' <summary>
    ''' Passes the parent filter as text, the absolute sort column, the order sign, the page and the
    ''' page size to the stored procedure. It then reads the TotalRecords output after the dataset
    ''' is filled and rebuilds the header links.
    ''' </summary>
    Overloads Sub Show_Notes_ByPage(ByVal SortBy As Integer)
        ' ----------------------------------------------------------------
        ' Purpose:  Bind the contents of the database table to
        '           the Data Grid
        ' ----------------------------------------------------------------

        Dim strCriteria As String = ""

        If hdnParentID.Value <> "" Then
            ' Single quotes are doubled so the ParentID stays inside the quoted literal.
            strCriteria = " Where ParentID = '" & Replace(hdnParentID.Value, "'", "''") & "' "
        End If
        If IsNumeric(hdnParentTypeID.Value) Then
            strCriteria = strCriteria & " And ParentTypeID = " & hdnParentTypeID.Value.ToString
        End If

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdDB As Common.DbCommand = db.GetStoredProcCommand("sp_Get_Notes_By_Page")
        db.AddInParameter(cmdDB, "ReqCriteria", SqlDbType.NVarChar, strCriteria)
        db.AddInParameter(cmdDB, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' The signed sort code is written back so the next postback sorts the same way.
        hdnSortBy.Value = SortBy
        If SortBy < 1 Then
            db.AddInParameter(cmdDB, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(cmdDB, "SortOrder", SqlDbType.Int, 1)
        End If
        db.AddInParameter(cmdDB, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(cmdDB, "PageSize", SqlDbType.Int, intCRMPageSize)
        db.AddOutParameter(cmdDB, "TotalRecords", SqlDbType.Int, 4)
        Dim dsData As DataSet = db.ExecuteDataSet(cmdDB)
        intTotalRecords = CType(db.GetParameterValue(cmdDB, "TotalRecords"), Integer)

        gvNotes.DataSource = dsData.Tables(0).DefaultView
        gvNotes.DataBind()

        ' With no records the page resets to 1 and the empty-list message is shown.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If
        ' -----------------------------------------------------------------
        ' Reset SortBy Value for Links
        ' -----------------------------------------------------------------
        Dim arrSortValues(3) As String
        Dim intSortValue As Integer
        Dim strImage As String
        Dim arrImageValues(3) As String
        ' The active column's link carries the negated code, so clicking it again flips the order.
        ' For example, SortBy = -2 gives DateEntered the link 2 and a descending arrow, while the
        ' other columns keep 1 and 3. Index 0 of each array is unused.
        For intSortValue = 1 To 3
            If intSortValue = Math.Abs(SortBy) Then
                arrSortValues(intSortValue) = SortBy * -1
                If SortBy < 1 Then
                    strImage = "<img src=""../../images/descending.png"" />"
                Else
                    strImage = "<img src=""../../images/ascending.png"" />"
                End If
            Else
                arrSortValues(intSortValue) = intSortValue
                strImage = ""
            End If
            arrImageValues(intSortValue) = strImage
        Next

        Dim arrColumnName(3) As String
        arrColumnName(1) = "Subject"
        arrColumnName(2) = "DateEntered"
        arrColumnName(3) = "LastUpdated"

        For intSortValue = 1 To 3
            ' Grid columns 0 to 2 match sort codes 1 to 3; the header text is raw markup holding
            ' the link and the arrow.
            gvNotes.Columns(intSortValue - 1).HeaderText = "<a  href=""javascript:CmdSort(" & arrSortValues(intSortValue) & ");"" style=""text-decoration:none;"" title=""Click to sort"">" & arrColumnName(intSortValue) & "</a>&nbsp;" & arrImageValues(intSortValue)
        Next

        Exit Sub
    End Sub

    ''' <summary>
    ''' Runs for each grid row during DataBind, filling the labels and attaching client script to
    ''' the row and its delete icon.
    ''' </summary>
    Sub Bound_Notes(objSender As Object, objArgs As GridViewRowEventArgs) Handles gvNotes.RowDataBound

        If (objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator) Then
            Dim drvDataRow As DataRowView = CType(objArgs.Row.DataItem, DataRowView)

            Dim lblSubject As Label = objArgs.Row.FindControl("lblSubject")
            Dim lblDateEntered As Label = objArgs.Row.FindControl("lblDateEntered")
            Dim lblLastUpdated As Label = objArgs.Row.FindControl("lblLastUpdated")
            Dim imgTrash As Image = objArgs.Row.FindControl("imgTrash")

            Dim oDateFormat As New CRMDateFormatTools

            ' Cursor Style
            objArgs.Row.Attributes.Item("style") = "cursor:'default'"

            ' Added Client Script to the OnClick and OnDblClick Events 
            objArgs.Row.Attributes.Item("ondblclick") = "CmdEditNote('" & System.Web.HttpUtility.JavaScriptStringEncode(drvDataRow("NoteID").ToString()) & "');"
            objArgs.Row.Attributes.Item("onclick") = "CmdRecordClick(this);"

            ' Show Values
            Dim strSubject As String = ""
            ' The label gets the HTML-encoded subject, while the raw text is kept for the delete
            ' prompt below; a null subject leaves both empty.
            If Not IsDBNull(drvDataRow("Subject")) Then
                strSubject = CType(drvDataRow("Subject"), String)
                lblSubject.Text = System.Web.HttpUtility.HtmlEncode(strSubject)
            End If
            If Not IsDBNull(drvDataRow("DateEntered")) Then
                lblDateEntered.Text = oDateFormat.DisplayFormat(CType(drvDataRow("DateEntered"), Date))
            End If
            If Not IsDBNull(drvDataRow("LastUpdated")) Then
                lblLastUpdated.Text = oDateFormat.DisplayFormat(CType(drvDataRow("LastUpdated"), Date))
            End If

            ' NoteID and the subject are JavaScript-string encoded because each is placed inside
            ' single-quoted arguments of CmdDeleteNote.
            imgTrash.Attributes.Item("onclick") = "CmdDeleteNote('" & System.Web.HttpUtility.JavaScriptStringEncode(drvDataRow("NoteID").ToString()) & "', '" & System.Web.HttpUtility.JavaScriptStringEncode(strSubject) & "')"
            imgTrash.Attributes.Item("style") = "cursor: pointer;"

        End If

    End Sub

End Class
