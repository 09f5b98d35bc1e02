' Fills a quote document template with one quote's data by replacing #Name# tokens in a template
' string. The private function has four QuoteSummaryClass loaders run for the same quote ID and
' then reads that object's properties, so those calls come first.
Imports System
Imports System.Web.UI


Public Class GenerateDocument

    Public Sub New()

    End Sub

    Public Sub GenerateWord(ByVal quoteID As String)

    End Sub

    ''' <summary>
    ''' Returns the changed copy of the template; each Replace swaps every occurrence of its token,
    ''' and a token missing from the template leaves the text unchanged.
    ''' </summary>
    Private Function ReplacePlaceHoldersInTemplate(ByVal templateBody As String, ByVal quoteID As String) As String
        Dim quoteSummaryObj As New QuoteSummaryClass

        quoteSummaryObj.GetGlossaryItem(quoteID)
        quoteSummaryObj.SetSubTotal(quoteID)
        quoteSummaryObj.SetTax(quoteID)
        quoteSummaryObj.SetAddress(quoteID)

        templateBody = templateBody.Replace("#Quantity#", quoteSummaryObj.Quantity)
        templateBody = templateBody.Replace("#Code#", quoteSummaryObj.Code)
        templateBody = templateBody.Replace("#Description#", quoteSummaryObj.Description)
        ' Money fields go through FormatNumber with two decimal places, so 1234.5 shows as
        ' "1,234.50" where the culture groups digits with commas.
        templateBody = templateBody.Replace("#UnitPrice#", FormatNumber(quoteSummaryObj.UnitPrice, 2))
        templateBody = templateBody.Replace("#LineTotal#", FormatNumber(quoteSummaryObj.LineTotal, 2))
        templateBody = templateBody.Replace("#SubTotal#", FormatNumber(quoteSummaryObj.SubTotal, 2))
        templateBody = templateBody.Replace("#Tax#", FormatNumber(quoteSummaryObj.Tax, 2))
        templateBody = templateBody.Replace("#Total#", FormatNumber(quoteSummaryObj.Total, 2))
        templateBody = templateBody.Replace("#Shipping#", FormatNumber(quoteSummaryObj.Shipping, 2))
        ' The date uses ToString with no format, so its layout follows the current culture.
        templateBody = templateBody.Replace("#Date#", quoteSummaryObj.CurrentDate.ToString)
        templateBody = templateBody.Replace("#QuoteID#", quoteSummaryObj.QuoteID)

        templateBody = templateBody.Replace("#AddressName#", quoteSummaryObj.AddressName)
        templateBody = templateBody.Replace("#Address#", quoteSummaryObj.Address)
        templateBody = templateBody.Replace("#Country#", quoteSummaryObj.Country)
        templateBody = templateBody.Replace("#City#", quoteSummaryObj.City)
        templateBody = templateBody.Replace("#State#", quoteSummaryObj.State)
        templateBody = templateBody.Replace("#Zip#", quoteSummaryObj.Zip)

        Return templateBody
    End Function
End Class
