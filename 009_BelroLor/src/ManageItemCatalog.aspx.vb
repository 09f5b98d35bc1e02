' Lets a user edit one line item of a quote, or add a new one. On first load, Page_Load copies the
' Edit, QuoteID and QuoteItemID query values into hidden fields, and when editing it calls
' SetQuoteItem to fill the form from the stored row. btnUpdate_Click reads those same hidden
' fields back on postback to choose between an insert and an update. Each save also stamps the
' parent quote's LastUpdated time in the same command batch.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Public Class ManageItem
    Inherits System.Web.UI.Page
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oUserDetails As New UserDetails
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The security check runs before anything else, and a failed check redirects to the denied
        ' page.
        If Not (New SecurityCheck() With {.ConnectionString = strConnect}).RunCheck() Then
            Response.Redirect("../../crm_denied.aspx")
        End If
        Dim gContactIDGUID As New Guid
        Dim strContactIDGUID As String = String.Empty
        strContactIDGUID = Request.QueryString("ContactIDGUID")
        ' A missing or malformed ContactIDGUID becomes Guid.Empty instead of raising an error,
        ' which skips the user and contact setup below.
        Try
            gContactIDGUID = New Guid(strContactIDGUID)
        Catch ex As Exception
            gContactIDGUID = Guid.Empty
        End Try
        If gContactIDGUID <> Guid.Empty Then
            oUserDetails.ConnectionString = strConnect
            If Not (IsNothing(Session("HD_USER"))) Then
                ' The user ID is copied only when the session holds a user whose UserID is
                ' numeric.
                If IsNumeric(DirectCast(Session("HD_USER"), UserDetails).UserID) Then
                    oUserDetails.UserID = DirectCast(Session("HD_User"), UserDetails).UserID
                End If
            End If
            hdnContactIDGUID.Value = gContactIDGUID.ToString
        End If
        ' The hidden fields are set only on the first request, so postbacks keep the values
        ' captured from the original query string.
        If Not (Page.IsPostBack) Then
            hdnEditCheck.Value = Request.QueryString("Edit")
            hdnQuoteID.Value = CInt(Request.QueryString("QuoteID")).ToString
            hdnQuoteItemID.Value = CInt(Request.QueryString("QuoteItemID")).ToString
            ' The comparison is case-sensitive, so only the exact text "True" loads the existing
            ' item.
            If hdnEditCheck.Value.ToString = "True" Then
                SetQuoteItem()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the form from the row matching the hidden QuoteID and QuoteItemID. If several rows
    ''' match, the last one read wins, and if none match the fields keep their current values.
    ''' </summary>
    Sub SetQuoteItem()
        Dim strSelect As String = String.Empty
        Dim drQuoteItem As SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        strSelect = "SELECT Quantity, Code, Description, UnitCost, PriceModifier, TaxRate, UnitPrice FROM tbl_VCRMQuoteItems WHERE QuoteID=" & hdnQuoteID.Value & " AND QuoteItemID=" & hdnQuoteItemID.Value
        drQuoteItem = db.ExecuteReader(CommandType.Text, strSelect)
        Try
            While drQuoteItem.Read
                txtQuantity.Value = CInt(drQuoteItem("Quantity")).ToString
                txtCode.Value = CStr(drQuoteItem("Code"))
                txtDescription.Value = CStr(drQuoteItem("Description"))
                ' FormatNumber with 2 gives two decimal places, so a stored 12.5 shows as "12.50".
                txtUnitCost.Value = FormatNumber(CDbl(drQuoteItem("UnitCost")), 2)
                txtPriceModifier.Value = FormatNumber(CDbl(drQuoteItem("PriceModifier")), 2)
                txtTaxRate.Value = FormatNumber(CDbl(drQuoteItem("TaxRate")), 2)
                txtUnitPrice.Value = FormatNumber(CDbl(drQuoteItem("UnitPrice")), 2)
            End While
        Finally
            ' The reader is closed in Finally so the connection is released even if a conversion
            ' throws.
            drQuoteItem.Close()
        End Try
        drQuoteItem = Nothing
    End Sub
    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim sql As String = String.Empty
        Dim strInsertCols As String = String.Empty
        Dim strTable As String = String.Empty
        Dim strInsertEntries As String = String.Empty
        Dim db As Database = New SqlDatabase(strConnect)
        strInsertCols = "(QuoteID, Quantity, Code, Description, UnitCost, PriceModifier, TaxRate, UnitPrice)"
        strTable = "tbl_VCRMQuoteItems"
        strInsertEntries = "(@QuoteID, @Quantity, @Code, @Description, @UnitCost, @PriceModifier, @TaxRate, @UnitPrice)"
        ' CDbl throws on non-numeric text, so invalid costs stop the save before any database
        ' call.
        Dim dblUnitCost As Double = CDbl(txtUnitCost.Value)
        Dim dblUnitPrice As Double = CDbl(txtUnitPrice.Value)
        If IsNumeric(hdnQuoteItemID.Value) Then
            ' A QuoteItemID of 0 means the item is new and gets an INSERT; any other value updates
            ' that item. Either batch also sets LastUpdated on the parent quote.
            If CInt(hdnQuoteItemID.Value) = 0 Then
                sql = "INSERT INTO " & strTable & " " & strInsertCols & "  VALUES " & strInsertEntries & " UPDATE tbl_VCRMQuotes SET LastUpdated='" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "' WHERE QuoteID=@QuoteID"
            Else
                sql = "UPDATE tbl_VCRMQuoteItems SET Quantity=@Quantity, Code=@Code, Description=@Description, UnitCost=@UnitCost, PriceModifier=@PriceModifier, TaxRate=@TaxRate, UnitPrice=@UnitPrice WHERE QuoteItemID=@QuoteItemID UPDATE tbl_VCRMQuotes SET LastUpdated='" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "' WHERE QuoteID=@QuoteID"
            End If
        End If
        Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
        ' Every parameter is always added, even though the INSERT batch never references
        ' @QuoteItemID.
        db.AddInParameter(cmd, "@QuoteID", DbType.String, hdnQuoteID.Value)
        db.AddInParameter(cmd, "@QuoteItemID", DbType.String, hdnQuoteItemID.Value)
        db.AddInParameter(cmd, "@Quantity", DbType.String, txtQuantity.Value)
        db.AddInParameter(cmd, "@Code", DbType.String, txtCode.Value)
        db.AddInParameter(cmd, "@Description", DbType.String, txtDescription.Value)
        db.AddInParameter(cmd, "@UnitCost", DbType.Double, dblUnitCost)
        db.AddInParameter(cmd, "@PriceModifier", DbType.String, txtPriceModifier.Value)
        db.AddInParameter(cmd, "@TaxRate", DbType.String, txtTaxRate.Value)
        db.AddInParameter(cmd, "@UnitPrice", DbType.Double, dblUnitPrice)
        db.ExecuteNonQuery(cmd)
        ' Setting hdnClose to "1" marks that the save completed.
        hdnClose.Value = "1"
        Page.DataBind()
    End Sub
End Class
