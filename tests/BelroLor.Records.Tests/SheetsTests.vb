' 009's sheets (module 11) over HTTP: sheetmain, sheettemplatelist and Record_Sheets stop at the licence gate with
' no key; the sheet's own data path past it, ixvadorSheetWebService.asmx, is tested on two calls' sheets.
Imports System.Text.RegularExpressions

Partial Public Class RecordsTests

    Private Shared Function SheetService(s As BelroLorSession, strMethod As String, fields As Dictionary(Of String, String)) As String
        Dim r = s.Send("ixvadorSheetWebService.asmx/" & strMethod, fields)
        Assert.True(r.Status = 200, r.Body)
        Return Net.WebUtility.HtmlDecode(Regex.Match(r.Body, "<string[^>]*>(.*)</string>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    <Fact>
    Public Sub Sheets_TemplateSavedThenFilledOnTwoCalls()
        Dim s = SignedIn()
        For Each strPage In {"sheetmain.aspx?reqtemplateid=0", "sheettemplatelist.aspx?alpha=27", "Record_Sheets.aspx?recordtypeid=1&recordid=1"}
            AssertGate(s, strPage, "VERSAsheet")
        Next
        ' A template saved as new, then under its number.
        Dim strName = Unique("Site survey")
        Dim strID = SheetService(s, "SaveSheetTemplateXML", New Dictionary(Of String, String) From {
            {"SheetTemplateID", "0"}, {"UserID", _intAdminID.ToString}, {"SheetTemplateName", strName}, {"XMLData", "<sheet><row><c>Room</c></row></sheet>"}})
        Dim intTemplateID = CInt(strID)
        Assert.True(intTemplateID > 0)
        Assert.Equal(strID, SheetService(s, "SaveSheetTemplateXML", New Dictionary(Of String, String) From {
            {"SheetTemplateID", strID}, {"UserID", _intAdminID.ToString}, {"SheetTemplateName", strName}, {"XMLData", "<sheet><row><c>Room</c><c>Sockets</c></row></sheet>"}}))
        Assert.Equal("<sheet><row><c>Room</c><c>Sockets</c></row></sheet>", SheetService(s, "GetSheetTemplateXML", New Dictionary(Of String, String) From {{"SheetTemplateID", strID}}))

        For Each strRoom In {"Server room", "Print room"}
            Dim intCallID = LogCall(s, Unique(strRoom), _intAdminID)
            ' The sheet on the call, as Record_Sheets adds it from the template.
            Dim oSheet As New versaSheetDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
            oSheet.Add_Sheet(intCallID, 1, intTemplateID, 0, _intAdminID, 0)
            Dim sheet As New Dictionary(Of String, String) From {{"RecordID", intCallID.ToString}, {"RecordTypeID", "1"}, {"OrganizationID", ""}, {"ContactID", ""}, {"SheetID", strID}, {"InstanceID", "1"}}
            Assert.Contains("Sockets", SheetService(s, "GetSheetXML", sheet))
            Dim save As New Dictionary(Of String, String)(sheet) From {{"UserID", _intAdminID.ToString}, {"SheetName", strRoom}, {"XMLData", "<sheet><row><c>" & strRoom & "</c><c>12</c></row></sheet>"}}
            Assert.Equal("1", SheetService(s, "SaveSheetXML", save))
            Assert.Equal("<sheet><row><c>" & strRoom & "</c><c>12</c></row></sheet>", SheetService(s, "GetSheetXML", sheet))
            ' A sheet that is not on the call is not saved.
            save("InstanceID") = "2"
            Assert.Equal("0", SheetService(s, "SaveSheetXML", save))
        Next
    End Sub

End Class
