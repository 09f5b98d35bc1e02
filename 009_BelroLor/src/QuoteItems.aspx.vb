' Shows the line items of one quote in a grid, lets the user remove an item, and keeps the quote's
' tax, subtotal, shipping and total in hidden fields on the page. Each load runs a security check,
' deletes an item if the remove flag was posted, reads the quote ID from the query string on the
' first request, and rebinds the grid. For a nonzero quote it then fills shipping and totals. The
' quote ID is carried between postbacks in hdnQuoteID, and the sort direction is kept in view
' state. PostTotals writes the amounts back to the quote record, so PostShipping must run before
' it.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class QuoteItems
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnQuoteItemID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnQuoteID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRemoveCheck As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSubTotal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTax As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnShipping As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTotal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents gvQuoteItems As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Shared by the query methods; each one overwrites it, so it holds only the most recent
    ''' statement.
    ''' </summary>
    Private strSQL As String = String.Empty
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set in Page_Load from the hidden field and read by PostShipping and PostTotals, so those
    ''' methods rely on Page_Load having run first.
    ''' </summary>
    Private quoteID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (New SecurityCheck() With {.ConnectionString = strConnect}).RunCheck() Then
            Response.Redirect("../../crm_denied.aspx")
        End If

        ' Removal runs before the grid is bound and the totals are computed, so neither still
        ' includes the deleted item.
        If hdnRemoveCheck.Value = "True" Then
            RemoveItem()
        End If

        If IsPostBack = False Then
            If IsNumeric(Request.QueryString("quoteID")) = True Then
                ' Going through CInt and back to text normalises the value; for example "42.0" is
                ' stored as "42".
                hdnQuoteID.Value = CStr(CInt(Request.QueryString("quoteID")))
            End If

            ' Kept exactly as given. If it is absent or not numeric, PostShipping loads the cost
            ' from the quote record instead.
            If IsNumeric(Request.QueryString("shipping")) = True Then
                hdnShipping.Value = Request.QueryString("shipping")
            End If

            ' Starting empty means the first read of sortOrder returns "desc".
            ViewState("sortOrder") = ""
        End If

        quoteID = CInt(hdnQuoteID.Value)

        ' The grid is always bound unsorted here. A Sorting event later in the same request binds
        ' it again with the chosen order.
        Call DisplayQuote(quoteID, "", "")

        If quoteID <> 0 Then
            Call PostShipping()
            Call PostTotals()
        End If

    End Sub

    ''' <summary>
    ''' Binds every item of the quote. LineTotal is computed in SQL as Quantity * UnitPrice, so 3
    ''' units at 12.50 show 37.50. An empty sortExp keeps the database's order.
    ''' </summary>
    Public Sub DisplayQuote(quoteID As Integer, sortExp As String, sortDir As String)
        strSQL = "SELECT QuoteItemID, QuoteID, Quantity, Code, Description, UnitCost, PriceModifier, TaxRate, UnitPrice, Quantity * UnitPrice AS [LineTotal] FROM tbl_VCRMQuoteItems WHERE QuoteID =" & quoteID

        ' Stored Procedure Connection and SQL Execute
        Dim sStore As Microsoft.Practices.EnterpriseLibrary.Data.Database = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim sDs As New DataSet
        sDs = sStore.ExecuteDataSet(CommandType.Text, strSQL)

        ' creating a DataView object from the ds variable, which holds a populated DataSet object
        Dim sdv As New DataView
        sdv = sDs.Tables(0).DefaultView

        ' setting the DataView's sort property
        If Not String.IsNullOrEmpty(sortExp) Then
            ' This produces a sort string such as "Code desc".
            sdv.Sort = String.Format("{0} {1}", sortExp, sortDir)
        End If

        gvQuoteItems.DataSource = sdv
        gvQuoteItems.DataBind()

        ' DataBind has already read the rows, so the DataSet is no longer needed.
        sDs.Dispose()
    End Sub

    Protected Sub gvQuoteItems_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            Dim rowView As DataRowView = CType(e.Row.DataItem, DataRowView)
            ' Every data row becomes clickable and passes its QuoteItemID to the client-side
            ' functions CmdRecordClick and setGridValue.
            e.Row.Attributes.Add("onclick", "CmdRecordClick(this); setGridValue(this, '" & CStr(rowView("QuoteItemID")) & "')")
        End If
    End Sub

    Public Sub PostShipping()
        Dim sReader As SqlDataReader
        Dim sStore As Microsoft.Practices.EnterpriseLibrary.Data.Database

        ' The database is queried only when no numeric shipping value is already present. A null
        ' cost becomes "0.00", and a cost of 15.5 is stored as "15.50".
        If IsNumeric(hdnShipping.Value) = False Then
            strSQL = "SELECT ShippingCost FROM tbl_VCRMQuotes WHERE QuoteID=" & quoteID

            sStore = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            sReader = CType(sStore.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            While sReader.Read()
                ' Cost
                If sReader("ShippingCost") IsNot System.DBNull.Value Then
                    Dim dblShipping As Double = CDbl(sReader("ShippingCost"))
                    hdnShipping.Value = FormatNumber(CDbl(sReader("ShippingCost")), 2)
                Else
                    Dim dblShipping As Double = CDbl("0.00")
                    hdnShipping.Value = FormatNumber(CDbl("0.00"), 2)
                End If
            End While

            sReader.Close()
            sReader = Nothing
        End If
    End Sub

    Public Sub PostTotals()
        Dim sReader As SqlDataReader
        Dim sStore As Microsoft.Practices.EnterpriseLibrary.Data.Database

        Dim dblQuoteTotal As Double = 0.00

        ' Tax per line is UnitPrice * Quantity / 100 * TaxRate, so TaxRate is a percentage. For
        ' example, 2 units at 50 with a rate of 20 give a subtotal of 100, tax of 20 and a total
        ' of 120.
        strSQL = "SELECT SUM(((UnitPrice * Quantity) / 100) * TaxRate) As [Tax], SUM(UnitPrice * Quantity) As [SubTotal], SUM((Quantity * UnitPrice) + (((UnitPrice * Quantity) / 100) * TaxRate)) AS [Total] FROM tbl_VCRMQuoteItems WHERE QuoteID=" & quoteID

        sStore = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        sReader = CType(sStore.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' An aggregate without GROUP BY returns one row. When the quote has no items, each SUM is
        ' NULL and the Else branches below apply.
        If sReader.Read() Then
            ' Tax
            If sReader("Tax") IsNot System.DBNull.Value Then
                hdnTax.Value = FormatNumber(CDbl(sReader("Tax")), 2)
            Else
                hdnTax.Value = FormatNumber(CDbl("0.00"), 2)
            End If

            ' SubTotal
            If sReader("SubTotal") IsNot System.DBNull.Value Then
                hdnSubTotal.Value = FormatNumber(CDbl(sReader("SubTotal")), 2)
            Else
                hdnSubTotal.Value = FormatNumber(CDbl("0.00"), 2)
            End If

            ' Quote Total
            If sReader("Total") IsNot System.DBNull.Value Then
                dblQuoteTotal = CDbl(sReader("SubTotal"))
                ' Shipping is added after the SQL total, so the example above with 15 shipping
                ' shows 135.00.
                hdnTotal.Value = FormatNumber(CDbl(sReader("Total")) + CDbl(hdnShipping.Value), 2)
            Else
                dblQuoteTotal = CDbl("0.00")
                ' With no items, the total is the shipping alone.
                hdnTotal.Value = FormatNumber(CDbl(hdnShipping.Value), 2)
            End If
        End If

        sReader.Close()
        sReader = Nothing

        ' Update Quote total in database
        If IsNumeric(hdnShipping.Value) = True Then
            strSQL = "UPDATE tbl_VCRMQuotes SET QuoteTotal =@QuoteTotal, ShippingCost=@ShippingCost WHERE QuoteID=" & quoteID

            ' Reuses the database object that the read above created.
            Dim cmd As System.Data.Common.DbCommand = sStore.GetSqlStringCommand(strSQL)
            sStore.AddInParameter(cmd, "@QuoteTotal", DbType.Double, dblQuoteTotal)
            sStore.AddInParameter(cmd, "@ShippingCost", DbType.Double, CDbl(hdnShipping.Value))
            sStore.ExecuteNonQuery(cmd)
        End If
        sStore = Nothing

    End Sub

    ''' <summary>
    ''' Deletes the selected item and stamps the quote's LastUpdated as "yyyy-MM-dd HH:mm:ss" text,
    ''' in one batch of two statements.
    ''' </summary>
    Public Sub RemoveItem()
        Dim quoteItemID As Integer
        Dim objDB As Database

        Dim strDeleteSQL As String

        quoteItemID = CInt(hdnQuoteItemID.Value)
        objDB = New SqlDatabase(strConnect)

        strDeleteSQL = "DELETE FROM tbl_VCRMQuoteItems WHERE QuoteItemID=@QuoteItemID;UPDATE tbl_VCRMQuotes SET LastUpdated=@LastUpdated WHERE QuoteID=@QuoteID"

        Dim cmd As System.Data.Common.DbCommand = objDB.GetSqlStringCommand(strDeleteSQL)
        objDB.AddInParameter(cmd, "@QuoteItemID", DbType.Int32, quoteItemID)
        objDB.AddInParameter(cmd, "@LastUpdated", DbType.String, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        objDB.AddInParameter(cmd, "@QuoteID", DbType.String, hdnQuoteID.Value)
        objDB.ExecuteNonQuery(cmd)

        ' Clearing the flag and the item ID stops the next postback from repeating the delete.
        hdnRemoveCheck.Value = "False"
        hdnQuoteItemID.Value = CStr(0)
    End Sub

    Protected Sub gvQuoteItems_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gvQuoteItems.Sorting
        Dim intQuoteID As Integer = CInt(hdnQuoteID.Value)
        ' Reading sortOrder flips the stored direction, so successive clicks alternate desc, asc,
        ' desc.
        Call DisplayQuote(intQuoteID, e.SortExpression, sortOrder)
    End Sub

    ''' <summary>
    ''' The getter changes state: each read toggles the view-state value between "desc" and "asc".
    ''' Reading it twice in one request therefore restores the earlier value.
    ''' </summary>
    Public Property sortOrder() As String
        Get
            If ViewState("sortOrder").ToString = "desc" Then
                ViewState("sortOrder") = "asc"
            Else
                ViewState("sortOrder") = "desc"
            End If

            Return ViewState("sortOrder").ToString
        End Get
        Set(ByVal Value As String)
            ViewState("sortOrder") = Value
        End Set
    End Property


End Class
