' Shows a paged, sortable grid of quotes for one contact, read through a stored procedure, and
' deletes a quote when the client flags one for removal. Each request first passes a security
' check, then reads the contact GUID and a signed sort key from the query string. Paging state
' goes back and forth through hidden fields and the page list. On a postback the direction value
' is added to the selected page and the result is clamped before the grid is reloaded for that
' page. After loading, the record count sets the page total, the page list and the empty-grid
' message.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlDbType
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports BelroLor.Web.Controls
Imports System.Configuration.ConfigurationManager
Imports BelroLor.VCRMAuditTrail
Imports BelroLor.Sales
Imports BelroLor.Popups

Public Class QuoteMain
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnQuoteID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRemoveCheck As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnContactIDGUID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtMaxPages As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDir As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lstPageNum As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnNext As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As Global.System.Web.UI.WebControls.Label
    Protected WithEvents gvQuote As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents ltSysMsg As Global.System.Web.UI.WebControls.Literal

    Dim strSQL As String = Nothing
    ''' <summary>
    ''' Read once per page instance; every database call in this page uses it.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Public oUserDetails As New AlreRen.belroLor.Library.UserDetails

    ''' <summary>
    ''' Per-request paging state: on postback intMaxPages comes back from txtMaxPages and is
    ''' recomputed after the data load, while intTotalRecords is filled from the stored procedure's
    ''' output parameter.
    ''' </summary>
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    Private intDirection As Integer

    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Security Check
        Dim oSecurityCheck As New SecurityCheck
        Dim ContactIDGuid As Guid
        Dim strContactIDGuid As String = String.Empty
        Dim orderbyid As Integer = 0

        oSecurityCheck.ConnectionString = strConnect

        ' If the check fails the user is sent to the denied page; otherwise the user ID is stored
        ' in oUserDetails.
        If oSecurityCheck.RunCheck Then
            oUserDetails.UserID = oSecurityCheck.UserID
        Else
            Response.Redirect("../../crm_denied.aspx")
        End If


        intPageSize = 10

        ' Keeps the page size within 1 to 200; with the fixed value of 10 neither guard changes
        ' it.
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200

        strContactIDGuid = Request.QueryString("ContactIDGUID")

        ' A missing or malformed GUID throws here and becomes Guid.Empty, and in that case the
        ' hidden field is left unset.
        Try
            ContactIDGuid = New Guid(strContactIDGuid)
        Catch ex As Exception
            ContactIDGuid = System.Guid.Empty
        End Try

        If ContactIDGuid <> System.Guid.Empty Then
            hdnContactIDGUID.Value = ContactIDGuid.ToString
        End If

        ' orderbyid is signed: its absolute value picks the sort column and its sign picks the
        ' direction, as DisplayQuoteByPage shows.
        If IsNumeric(Request.QueryString("orderbyid")) Then
            orderbyid = CInt(Request.QueryString("orderbyid"))
        End If

        ' On first load the page list and max pages both start at 1, so the first postback's clamp
        ' has a valid upper bound; hdnQuoteID 0 means no quote is selected.
        If Not Page.IsPostBack Then

            lstPageNum.Value = "1"
            txtMaxPages.Value = "1"

            hdnQuoteID.Value = 0

            'First time page load


        Else 'This is not the first time page loads.
            'Removes Quote
            If hdnRemoveCheck.Value = "True" Then
                ' Removal runs before the reload, so the grid and the counts already exclude the
                ' deleted quote.
                RemoveQuote()
            End If

            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' txtDir holds a step set on the client and is reset to 0 after every render. For
            ' example, page 3 with direction -1 gives page 2, and page 3 with +1 when intMaxPages
            ' is 3 is clamped back to 3.
            intPageNum = intPageNum + intDirection

            'We don't want to display pages beyond the last page
            'or beyond the 1st page.
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
        End If

        ' intTotalRecords is passed ByRef and comes back holding the procedure's total count.
        DisplayQuoteByPage(ContactIDGuid, orderbyid, intPageNum, intPageSize, intTotalRecords)

        lblPageNum.Text = intPageNum.ToString()

        ' Rounds up: 23 records at 10 per page give 3 pages, and zero records give 0 pages.
        intMaxPages = Math.Ceiling(CDbl(intTotalRecords) / CDbl(intPageSize))

        lblNumPages.Text = intMaxPages.ToString()
        lblNumRecords.Text = intTotalRecords.ToString()

        SetPaging()

        ' Writes the clamped page and the page total back to the client so the next postback
        ' starts from them; txtDir returns to 0 so a plain postback stays on the same page.
        lstPageNum.Value = intPageNum.ToString()
        txtMaxPages.Value = intMaxPages.ToString()
        txtDir.Value = "0"

        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;No Records To Display"
            gvQuote.Visible = False
        Else
            ltSysMsg.Text = ""
            gvQuote.Visible = True
        End If

        'txtMaxPages prevents code from generting a Divide by Zero error
        If intTotalRecords = 0 Then
            ' With zero records intMaxPages is 0; storing 1 instead makes the next postback clamp
            ' to page 1 rather than 0.
            txtMaxPages.Value = "1"
        End If


        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Rebuilds the page list with one item per page from 1 to intMaxPages and selects the item
    ''' equal to intPageNum; with no pages it holds a single item "1", so the list is never empty.
    ''' </summary>
    Sub SetPaging()
        'Clear out the dropdownlist and reset the items
        lstPageNum.Items.Clear()
        Dim n As Integer = 1

        If intMaxPages > 0 Then
            'Initialize the page list.
            For n = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(n, n))
                If intPageNum = n Then
                    ' List items are zero-based while page numbers start at 1, hence n - 1.
                    lstPageNum.Items(n - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub
    ''' <summary>
    ''' Runs the paging stored procedure for one page of the contact's quotes, binds the result to
    ''' the grid, returns the total count through intTotalRecords and rebuilds the header sort
    ''' links.
    ''' </summary>
    Sub DisplayQuoteByPage(ContactIDGuid As Guid, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer)
        Dim intCurrentColHeader(10) As Integer
        Dim x As Integer = 0
        Dim y As Integer = 0

        Dim db As SqlDatabase
        Dim oDS As DataSet
        Dim oCmd As DbCommand

        db = New SqlDatabase(strConnect)
        oDS = New DataSet
        oCmd = db.GetStoredProcCommand("sp_Get_VelveRex_Quotes_By_Page")

        db.AddInParameter(oCmd, "ReqContactIDGUID", SqlDbType.VarChar, ContactIDGuid.ToString)

        ' For example, orderbyid 3 sends SortBy 3 with SortOrder 0, -3 sends SortBy 3 with
        ' SortOrder 1, and 0 sends SortBy 0 with SortOrder 1.
        db.AddInParameter(oCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            db.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(oCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(oCmd, "PageSize", SqlDbType.Int, intPageSize)

        db.AddOutParameter(oCmd, "TotalRecords", SqlDbType.Int, 4)

        oDS = db.ExecuteDataSet(oCmd)

        ' The output parameter is read only after execution, because the command fills it while it
        ' runs.
        intTotalRecords = db.GetParameterValue(oCmd, "TotalRecords")

        gvQuote.DataSource = oDS.Tables(0).DefaultView
        gvQuote.DataBind()

        'Column Header Sort Icons
        For x = 1 To 10
            If x = Math.Abs(intOrderByID) Then
                y = intOrderByID * -1
            Else
                y = x
            End If
            intCurrentColHeader(x) = y
        Next

        ' Each header becomes a link that calls the client-side cmdSort with the stored key,
        ' passed through ConvertQuotes.
        gvQuote.Columns(0).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(0).ToString() & ");' title='Click to sort'>Quote No.</a>")
        gvQuote.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(1).ToString() & ");' title='Click to sort'>Name</a>")
        gvQuote.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(2).ToString() & ");' title='Click to sort'>Date Entered</a>")
        gvQuote.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(3).ToString() & ");' title='Click to sort'>Last Updated</a>")
        gvQuote.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(4).ToString() & ");' title='Click to sort'>Status</a>")
        gvQuote.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(5).ToString() & ");' title='Click to sort'>Quote Total</a>")
        gvQuote.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intCurrentColHeader(6).ToString() & ");' title='Click to sort'>Shipping</a>")

        oCmd.Dispose()
        oCmd = Nothing

        oDS.Dispose()
        oDS = Nothing

        db = Nothing
    End Sub
    Protected Sub gvQuote_RowDataBound(sender As Object, e As GridViewRowEventArgs)
        ' Only data rows carry a quote, so only they get handlers: a click passes the row's
        ' QuoteID to setGridValue and a double click passes it to editQuote.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim drv As DataRowView = CType(e.Row.DataItem, DataRowView)
            e.Row.Attributes.Add("onclick", "setGridValue(this, '" & drv("QuoteID") & "')")
            e.Row.Attributes.Add("ondblclick", "editQuote('" & drv("QuoteID") & "')")
        End If
    End Sub

    ''' <summary>
    ''' Deletes the quote named in hdnQuoteID from the quote tables in one text command, then clears
    ''' the removal flag.
    ''' </summary>
    Sub RemoveQuote()

        Dim strSQL As String
        Dim QuoteID As Integer
        ' CInt throws if the hidden field does not hold a number.
        QuoteID = CInt(hdnQuoteID.Value)

        Dim db As Database = New SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_VCRMQuoteItems WHERE QuoteID=" & QuoteID.ToString() & "DELETE FROM tbl_VCRMQuotes WHERE QuoteID=" & QuoteID & "DELETE FROM tbl_VCRMQuoteAddresses WHERE QuoteID=" & QuoteID & "DELETE FROM tbl_VCRMQuoteSettings WHERE QuoteID=" & QuoteID & "DELETE FROM tbl_VCRMQuoteAttachments WHERE QuoteID=" & QuoteID & " AND TypeID=3" & "DELETE FROM tbl_VCRMQuoteAttachments WHERE QuoteID=" & QuoteID & " AND TypeID=4"

        db.ExecuteNonQuery(System.Data.CommandType.Text, strSQL)
        db = Nothing

        ' Clearing the flag keeps the next postback from running the delete again.
        hdnRemoveCheck.Value = "False"

    End Sub

End Class
