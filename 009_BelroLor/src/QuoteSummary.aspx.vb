' Renders a read-only preview of one saved quote. A security check gates the page, and the quote
' id is read from the query string on first load and then carried across postbacks in a hidden
' field. For a positive id, the page reads the per-quote settings into hidden fields, binds the
' item grid, copies the header, address and total values from a summary object into literals, and
' then picks the footer text. All methods share the quoteID field and reuse the strSQL field.
' SetFooterText reads the footer status that EnableCustomSettings writes, so the order of these
' calls matters. For any other id, every flag is forced off and a message says the quote must be
' saved first.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class QuoteSummary
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnQuoteId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFooterStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnHideAddress As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnConvertToInvoice As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnHeaderImageStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSetDefaultHeaderImage As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFooterImageStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSetDefaultFooterImage As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnQuoteItemRowCheck As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblErrorMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents SetQuoteID As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetCurrentDate As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetCurrency As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetValidFor As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetOrganisationNumber As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetPhone As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetEmail As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromAddressName As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromName As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromAddress As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromAddress2 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromCity As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromState As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromZip As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetFromCountry As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetAddressName As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetName As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetAddress As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetAddress2 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetCity As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetState As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetZip As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetCountry As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents gvQuoteItems As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents SetSubTotal As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetTax As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetShipping As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents SetTotal As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents btnExport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents SetFooter As Global.System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' Starts at -1, so a missing or non-numeric query string on first load falls into the "must be
    ''' saved" branch of Page_Load.
    ''' </summary>
    Dim quoteID As Integer = -1
    ''' <summary>
    ''' Shared SQL text: each data method assigns it just before running its query.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once for each page instance, when its fields are set up; every query and the security
    ''' check use it.
    ''' </summary>
    Dim strConnect As String = AlreRen.belroLor.Library.AppConfiguration.ConnectionStringSettings.ConnectionString

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oSecurityCheck As SecurityCheck = New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect

        ' The one-argument Response.Redirect ends the response, so nothing below runs for a failed
        ' check.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../crm_denied.aspx")
        End If

        If Not Page.IsPostBack Then
            ' Only a value that IsNumeric accepts is taken, and it is converted implicitly to
            ' Integer (for example "12" gives 12); anything else leaves -1.
            If IsNumeric(Request.QueryString("QuoteID")) Then quoteID = Request.QueryString("QuoteID")
            ' Postbacks don't reread the query string, so the id (even -1) is kept here for them.
            hdnQuoteId.Value = quoteID.ToString
        Else
            ' On postback an empty or non-numeric hidden value gives 0, which also takes the
            ' unsaved branch.
            If IsNumeric(hdnQuoteId.Value) Then quoteID = hdnQuoteId.Value Else quoteID = 0
        End If

        ' EnableCustomSettings must run before SetFooterText, because it sets hdnFooterStatus,
        ' which SetFooterText uses to choose its query.
        If quoteID > 0 Then
            EnableCustomSettings()
            DisplayQuote(quoteID)
            LoadData()
            SetFooterText()
            lblErrorMsg.Visible = False
            lblErrorMsg.Text = ""
        Else
            ' With no saved quote, the header and footer image flags are all turned off, and so is
            ' the default-image flag.
            hdnHeaderImageStatus.Value = "disabled"
            hdnSetDefaultHeaderImage.Value = "false"
            hdnFooterImageStatus.Value = "disabled"
            hdnSetDefaultFooterImage.Value = "false"
            hdnFooterStatus.Value = "disabled"
            lblErrorMsg.Visible = True
            lblErrorMsg.Text = "<p style=""padding: 20px;"">Quote must be saved before you can preview</p>"
        End If

        ' Runs the page's data-binding expressions after every field and hidden value above has
        ' been set.
        Page.DataBind()
    End Sub

    Sub DisplayQuote(ByVal quoteID As Integer)
        ' LineTotal is worked out in SQL, so a row with Quantity 3 and UnitPrice 12.50 yields
        ' 37.50; UnitCost and TaxRate are returned too.
        strSQL = "SELECT Quantity, Code, Description, UnitCost, TaxRate, UnitPrice, Quantity * UnitPrice AS [LineTotal] FROM tbl_VCRMQuoteItems " & _
                 "WHERE QuoteID =" & quoteID

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim tmpDataSet As DataSet = New DataSet
        ' The returned DataSet replaces the empty one created on the line above.
        tmpDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

        'Get Quote Items
        gvQuoteItems.DataSource = tmpDataSet
        gvQuoteItems.DataBind()

        ' The bound row count is stored as the text "True" or "False" to record whether the quote
        ' has any items.
        If gvQuoteItems.Rows.Count = 0 Then
            hdnQuoteItemRowCheck.Value = "False"
        Else
            hdnQuoteItemRowCheck.Value = "True"
        End If

        ' From here on the gvQuoteItems field is Nothing, so later code in this request must not
        ' use it through this field.
        gvQuoteItems.Dispose()
        gvQuoteItems = Nothing
    End Sub

    Public Sub LoadData()

        ' Each Set/Get call below is passed the quote id as a string; all the property reads come
        ' after all six of them.
        Dim QuoteSummary As New BelroLor.QuoteSummaryClass

        With QuoteSummary
            'Quote Summary Class Call
            .SetTax(quoteID.ToString)
            .GetGlossaryItem(quoteID.ToString)
            .SetSubTotal(quoteID.ToString)
            .SetAddress(quoteID.ToString)
            .SetFromAddress(quoteID.ToString)
            .SetExtraFields(quoteID.ToString)

            'Quote Details
            SetCurrentDate.Text = .CurrentDate.ToString("d")
            ' Literal controls output their Text as it is, so each stored value is HTML-encoded
            ' before it is shown.
            SetQuoteID.Text = Server.HtmlEncode(.QuoteID)
            SetCurrency.Text = Server.HtmlEncode(.CurrencyCode)
            SetValidFor.Text = Server.HtmlEncode(.ValidFor)
            SetOrganisationNumber.Text = Server.HtmlEncode(.OrganisationNumber)
            SetPhone.Text = Server.HtmlEncode(.Phone)
            SetEmail.Text = Server.HtmlEncode(.Email)

            'Customer Details
            SetAddressName.Text = Server.HtmlEncode(.AddressName)
            ' The "Attn: " prefix is added only when a name exists, so an empty name leaves the
            ' literal blank.
            If .Name.Length > 0 Then SetName.Text = "Attn: " & Server.HtmlEncode(.Name)
            SetAddress.Text = Server.HtmlEncode(.Address)
            SetAddress2.Text = Server.HtmlEncode(.Address2)
            ' The trailing comma is added only with a non-empty city, for example "Springfield,";
            ' State on the line below follows the same rule.
            If .City.Length > 0 Then SetCity.Text = Server.HtmlEncode(.City) & ","
            SetCountry.Text = Server.HtmlEncode(.Country)
            If .State.Length > 0 Then SetState.Text = Server.HtmlEncode(.State) & ","
            SetZip.Text = Server.HtmlEncode(.Zip)

            'From
            SetFromAddressName.Text = Server.HtmlEncode(.FromAddressName)
            ' Same rule as the customer block: the "From: " prefix and the trailing commas appear
            ' only with non-empty values.
            If .FromName.Length > 0 Then SetFromName.Text = "From: " & Server.HtmlEncode(.FromName)
            SetFromAddress.Text = Server.HtmlEncode(.FromAddress)
            SetFromAddress2.Text = Server.HtmlEncode(.FromAddress2)
            If .FromCity.Length > 0 Then SetFromCity.Text = Server.HtmlEncode(.FromCity) & ","
            SetFromCountry.Text = Server.HtmlEncode(.FromCountry)
            If .FromState.Length > 0 Then SetFromState.Text = Server.HtmlEncode(.FromState) & ","
            SetFromZip.Text = Server.HtmlEncode(.FromZip)

            ' FormatNumber with 2 gives two decimals with culture grouping, so 1234.5 becomes
            ' "1,234.50" under en-US; these numbers aren't HTML-encoded.
            SetSubTotal.Text = FormatNumber(.SubTotal, 2)
            SetTax.Text = FormatNumber(.Tax, 2)
            SetShipping.Text = FormatNumber(.Shipping, 2)
            SetTotal.Text = FormatNumber(.Total, 2)

        End With
    End Sub

    Public Sub EnableCustomSettings()
        ' Each flag defaults to 0, so a quote with no settings row, or with NULL columns, gets the
        ' defaults below.
        Dim setCustomHeaderImage As Integer = 0
        Dim setCustomFooterImage As Integer = 0
        Dim setCustomFooterText As Integer = 0
        Dim hideAddress As Integer = 0
        Dim setConvertToInvoice As Integer = 0

        strSQL = "SELECT CustomHeaderImage, CustomFooterImage, CustomFooterText, HideAddress, ConvertToInvoice FROM tbl_VCRMQuoteSettings WHERE QuoteID=" & quoteID

        Dim dr As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)
        ' If several settings rows match, the last non-null value in each column wins.
        Do While dr.Read
            If Not IsDBNull(dr("CustomHeaderImage")) Then setCustomHeaderImage = dr("CustomHeaderImage")
            If Not IsDBNull(dr("CustomFooterImage")) Then setCustomFooterImage = dr("CustomFooterImage")
            If Not IsDBNull(dr("CustomFooterText")) Then setCustomFooterText = dr("CustomFooterText")
            If Not IsDBNull(dr("HideAddress")) Then hideAddress = dr("HideAddress")
            If Not IsDBNull(dr("ConvertToInvoice")) Then setConvertToInvoice = dr("ConvertToInvoice")
        Loop

        'Custom Header Image
        If setCustomHeaderImage = 1 Then
            hdnHeaderImageStatus.Value = "enabled"
            hdnSetDefaultHeaderImage.Value = "false"
        Else
            hdnHeaderImageStatus.Value = "disabled"
            hdnSetDefaultHeaderImage.Value = "true"
        End If

        'Custom Footer Image
        If setCustomFooterImage = 1 Then
            hdnFooterImageStatus.Value = "enabled"
            hdnSetDefaultFooterImage.Value = "false"
        Else
            hdnFooterImageStatus.Value = "disabled"
            hdnSetDefaultFooterImage.Value = "true"
        End If

        'Custom Footer Text
        If setCustomFooterText = 1 Then
            hdnFooterStatus.Value = "enabled"
        Else
            hdnFooterStatus.Value = "disabled"
        End If

        'Hide Address
        If hideAddress = 1 Then
            hdnHideAddress.Value = "enabled"
        Else
            hdnHideAddress.Value = "0"
        End If

        'Convert To Invoice
        If setConvertToInvoice = 1 Then
            hdnConvertToInvoice.Value = "enabled"
        Else
            hdnConvertToInvoice.Value = "0"
        End If

        ' The reader is closed only after the flags are set, and it stays open during the loop.
        dr.Close()
        dr = Nothing
    End Sub

    Public Sub SetFooterText()
        ' "enabled" reads this quote's own FooterText; "disabled" falls back to the settings row
        ' stored under QuoteID 0.
        If hdnFooterStatus.Value = "enabled" Then
            strSQL = "SELECT FooterText FROM tbl_VCRMQuoteSettings WHERE QuoteID = " & quoteID
        ElseIf hdnFooterStatus.Value = "disabled" Then
            strSQL = "SELECT FooterText FROM tbl_VCRMQuoteSettings WHERE QuoteID = 0"
        End If

        Dim dr As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)
        ' If several rows match, the last non-null text wins; with no rows, or only NULL ones,
        ' SetFooter keeps the text it already has.
        Do While dr.Read
            If Not IsDBNull(dr("FooterText")) Then
                SetFooter.Text = Server.HtmlEncode(dr("FooterText").ToString)
            End If
        Loop

        dr.Close()
        dr = Nothing
    End Sub
End Class
