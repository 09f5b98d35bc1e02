' 009's asset pages (module 5) over HTTP, signed in as the administrator from the data script. The database has
' no licence key: the pages that check module 5 send the user to LicenseRestriction.aspx, which shows the page
' compiled; the module's own code past that gate is tested through the classes, procedures, pages and services it uses.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class AssetsTests
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
    End Sub

    ' A page of module 5 without a licence key: it compiles and sends the user to LicenseRestriction.aspx naming it.
    Private Shared Sub AssertGate(s As BelroLorSession, strPage As String)
        Dim r = s.Get(strPage)
        Assert.True(r.Status = 302 AndAlso r.Location.Contains("LicenseRestriction.aspx?moduleid=5"), strPage & ": " & r.Status & " " & r.Body)
        Dim gate = s.Follow(r)
        Assert.Equal(200, gate.Status)
        Assert.Contains("The Assets module is not included", gate.Body)
    End Sub

    ' The register's pages reach their gate; an asset is added and edited as manage_asset saves it, listed by
    ' its first letter in asset_list, found by asset_search's procedure, and removed from the list; an unknown
    ' asset is not loaded.
    <Fact>
    Public Sub AssetRegister()
        Dim s = SignedIn()
        Dim strTag = "Z" & DateTime.Now.Ticks.ToString.Substring(10)
        Dim intID1 = AddAsset(strTag & "-1", "Laptop X1")
        Dim intID2 = AddAsset(strTag & "-2", "Desk phone")
        For Each strPage In {"assetmain.aspx", "asset_search.aspx", "manage_asset.aspx?assetid=" & intID1, "Call_Assets.aspx?callid=1"}
            AssertGate(s, strPage)
        Next

        Dim oAsset As New BelroLor.AssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = intID1}
        Assert.True(oAsset.GetAssetDetails())
        oAsset.Model = "Laptop X2"
        Assert.True(oAsset.SetAssetDetails())
        Assert.Equal("Laptop X2", CStr(BelroLorFixture.Scalar("SELECT Model FROM tbl_Assets WHERE AssetID = @p0", intID1)))
        Assert.False(New BelroLor.AssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = -5}.GetAssetDetails())

        Dim r = s.Get("asset_list.aspx?alpha=26&filter=1&orderbyid=-9")
        Assert.Equal(200, r.Status)
        Assert.Contains("cmdRecordClick(this, '" & intID1 & "', '" & strTag & "-1');", Net.WebUtility.HtmlDecode(r.Body))
        Assert.Contains("Laptop X2", r.Body)
        Assert.Contains("Desk phone", r.Body)
        Assert.DoesNotContain("Laptop X2", s.Get("asset_list.aspx?alpha=1&filter=1").Body)
        ' A display ID with a backslash, a quote and a tag stays whole inside the row's script string, and its tag
        ' and the model's show as text in the list.
        Dim intID3 = AddAsset("Z\'s <b>" & strTag, "Hub <i>")
        r = s.Get("asset_list.aspx?alpha=26&filter=1&orderbyid=-9")
        Assert.Contains("cmdRecordClick(this, '" & intID3 & "', 'Z\\\u0027s \u003cb\u003e" & strTag & "');", Net.WebUtility.HtmlDecode(r.Body))
        Assert.Contains("&lt;b&gt;" & strTag, r.Body)
        Assert.Contains("Hub &lt;i&gt;", r.Body)

        Dim ds As DataSet = SearchAssets("tbl_Assets.AssetDisplayID Like '" & strTag & "%'", 101)
        Assert.Equal(2, ds.Tables(0).Rows.Count)
        Assert.Equal("Desk phone", CStr(ds.Tables(0).Rows(0)("Model")))

        r = s.Get("asset_list.aspx?alpha=26&filter=1&del=1&assetid=" & intID2)
        Assert.DoesNotContain(strTag & "-2", r.Body)
        Assert.Contains(strTag & "-1", r.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Assets WHERE AssetID = @p0", intID2)))
    End Sub

    ' The booking calendar's week, Sunday to Saturday, for a signed-in user: seven day headers, named after their
    ' own dates, a page back and a page forward a week apart; without sign-in the sign-in page answers instead.
    <Fact>
    Public Sub BookingSchedule()
        Assert.Equal(302, New BelroLorSession().Get("api/Bookings/GetBookingSchedule/1/0").Status)
        Dim s = SignedIn()
        Dim dteSunday = Date.Today.AddDays(-CInt(Date.Today.DayOfWeek))
        For Each kv In {New With {.Path = "-1/1", .Start = dteSunday.AddDays(-7)}, New With {.Path = "1/0", .Start = dteSunday}, New With {.Path = "1/1", .Start = dteSunday.AddDays(7)}}
            Dim r = s.Get("api/Bookings/GetBookingSchedule/" & kv.Path)
            Assert.Equal(200, r.Status)
            Dim days = Regex.Matches(r.Body, """DateValue"":""([^""]*)"",""DayName"":""([^""]*)""")
            Assert.Equal(7, days.Count)
            For i = 0 To 6
                Assert.Equal(kv.Start.AddDays(i).ToString("MMM dd", Globalization.CultureInfo.CurrentCulture) & " " & kv.Start.AddDays(i).DayOfWeek.ToString, days(i).Groups(1).Value & " " & days(i).Groups(2).Value)
            Next
        Next
    End Sub

    ' Two PCs recorded as 006 records them (IxvadorAssetsDSN): the frame's list page opens on their statuses and
    ' its list keeps to the licence's agent-PC count (none without a key); each opens with its details and its
    ' diagram through ixvadorAssets_service, and both are listed as the PCs of a software product; a file is attached, listed and deleted; both are linked to a call as
    ' Call_IxvadorAssets links them (past its gate) and one removed.
    <Fact>
    Public Sub AgentPCs()
        Dim s = SignedIn()
        Dim strTag = "PC" & DateTime.Now.Ticks.ToString.Substring(10)
        Dim intPC1 = AgentPC(strTag & "A", "Dell 7090"), intPC2 = AgentPC(strTag & "B", "HP 800")
        Dim r = s.Get("IxvadorAssetmain.aspx")
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Contains(">Active</option>", r.Body)
        r = s.Get("IxvadorAsset_list.aspx?alpha=27")
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.DoesNotContain(strTag, r.Body)

        For Each kv In {New With {.ID = intPC1, .Name = strTag & "A", .Model = "Dell 7090"}, New With {.ID = intPC2, .Name = strTag & "B", .Model = "HP 800"}}
            Dim oPC As New BelroLor.IxvadorAsset_Agent_PC_Details With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = kv.ID}
            Assert.True(oPC.Get_Details())
            Assert.Equal(kv.Model, oPC.Model)
            r = s.Send("ixvadorAssets_service.asmx/GetAssetModel", New Dictionary(Of String, String) From {{"AssetID", kv.ID.ToString}})
            Assert.True(r.Status = 200, r.Page & ": " & r.Body)
            Assert.Contains("""key"":""" & kv.Name & """", Net.WebUtility.HtmlDecode(r.Body))
        Next
        Assert.False(New BelroLor.IxvadorAsset_Agent_PC_Details With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = -7}.Get_Details())
        ' An asset that is not there has a diagram without nodes.
        r = s.Send("ixvadorAssets_service.asmx/GetAssetModel", New Dictionary(Of String, String) From {{"AssetID", "-7"}})
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Matches("""nodeDataArray"": \[\s*\]\}", Net.WebUtility.HtmlDecode(r.Body))
        Dim intSoftware = AgentPC(strTag & "SW", "")
        BelroLorFixture.Scalar("INSERT INTO tbl_IxvadorAssets_Agent_Software_Inventory (AssetID, ClientID) SELECT @p0, @p1 UNION ALL SELECT @p0, @p2", intSoftware, intPC1, intPC2)
        r = s.Get("Ixvador_Asset_Agent_PCs_Software_Licenses.aspx?assetid=" & intSoftware)
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Contains(strTag & "A<", r.Body)
        Assert.Contains(strTag & "B<", r.Body)

        Dim data = Text.Encoding.ASCII.GetBytes("scan notes")
        Assert.Equal(200, Upload(s, s.Get("IxvadorAssetAttachmentMgr.aspx?assetid=" & intPC1), "notes.txt", data))
        Assert.Equal(data.Length, CInt(BelroLorFixture.Scalar("SELECT DATALENGTH(FileObject) FROM tbl_IxvadorAssetAttachments WHERE AssetID = @p0", intPC1)))
        r = s.Get("IxvadorAssetAttachments.aspx?pagemode=0&assetid=" & intPC1)
        Assert.Contains("notes.txt", r.Body)
        r = s.PostBack(r, New Dictionary(Of String, String) From {{"hdnDelete", "1"}, {"seqnum", "1"}})
        Assert.DoesNotContain("notes.txt", r.Body)

        Dim oTools As New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}
        Dim intCallID = oTools.Get_NewCall(False)
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, QueueID, CallStatusID, DateEntered, DueDate) VALUES (@p0, @p1, 1, 1, GETDATE(), GETDATE() + 2)", intCallID, strTag)
        AssertGate(s, "Call_IxvadorAssets.aspx?callid=" & intCallID)
        Dim oLink As New AlreRen.belroLor.Library.VersaAssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
        oLink.AddAssetToCall(intCallID, intPC1, 0)
        oLink.AddAssetToCall(intCallID, intPC2, 0)
        Assert.Equal({strTag & "A", strTag & "B"}, CallPCs(intCallID))
        oLink.RemoveAssetFromCall(intCallID, intPC2, 0)
        Assert.Equal({strTag & "A"}, CallPCs(intCallID))
    End Sub

    ' Two VersaAssets (VersaAssetsDSN) saved as manage_VersaAsset saves them, a new number and then an edit that
    ' writes its audit log; its search, form and record pages reach their gate; the second is linked to the first and
    ' unlinked on its links page (not to itself, which the page refuses); the audit log lists the edit; a PC's
    ' software inventory lists its products; a CRM organisation's assets list its PC; the second, a software asset, is
    ' found by the noise filter page and given a filter there.
    <Fact>
    Public Sub VersaAssets()
        Dim s = SignedIn()
        Dim strTag = "VA" & DateTime.Now.Ticks.ToString.Substring(10)
        Dim intA = SaveVersaAsset(0, strTag & "-A", "Switch 24"), intB = SaveVersaAsset(0, strTag & "-B", "Router 1")
        For Each strPage In {"VersaAsset_search.aspx", "manage_VersaAsset.aspx?assetid=" & intA, "Record_VersaAssets.aspx?recordid=1&recordtypeid=1", "RDPConnection.aspx?computername=pc1"}
            AssertGate(s, strPage)
        Next

        SaveVersaAsset(intA, strTag & "-A", "Switch 48")
        Dim r = s.Get("VersaAsset_AuditLogs.aspx?assetid=" & intA)
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Dim intAction = CInt(BelroLorFixture.Scalar("SELECT MAX(AssetActionCount) FROM tbl_VersaAssetAuditLog WHERE AssetID = @p0", intA))
        Assert.Contains("cmdRecordClick(this, '" & intAction & "');", Net.WebUtility.HtmlDecode(r.Body))

        r = s.Get("VersaAsset_links.aspx?assetid=" & intA & "&assetlinkid=" & intA)
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT ISNULL(AssetPID, 0) FROM tbl_VersaAssets WHERE AssetID = @p0", intA)))
        r = s.Get("VersaAsset_links.aspx?assetid=" & intA & "&assetlinkid=" & intB)
        Assert.Contains(strTag & "-B", r.Body)
        Assert.Equal(intA, CInt(BelroLorFixture.Scalar("SELECT AssetPID FROM tbl_VersaAssets WHERE AssetID = @p0", intB)))
        Assert.Contains(strTag & "-A", s.Get("VersaAsset_links.aspx?assetid=" & intB).Body)
        ' A display ID with a backslash and a quote stays whole inside the row's script string.
        SaveVersaAsset(intA, strTag & "-A\'s", "Switch 48")
        Assert.Contains("cmdRecordClick(this, '" & intA & "', '" & strTag & "-A\\\u0027s');", Net.WebUtility.HtmlDecode(s.Get("VersaAsset_links.aspx?assetid=" & intB).Body))
        r = s.Get("VersaAsset_links.aspx?assetid=" & intA & "&assetlinkid=" & intB & "&remove=1")
        Assert.DoesNotContain(strTag & "-B", r.Body)

        BelroLorFixture.Scalar("INSERT INTO tbl_VersaAsset_SMS_Software (AssetID) VALUES (@p0)", intB)
        BelroLorFixture.Scalar("INSERT INTO tbl_VersaAssetNoiseFilterTypes (NoiseFilter) VALUES (@p0)", strTag & " driver")
        Dim intNoise = CInt(BelroLorFixture.Scalar("SELECT NoiseFilterID FROM tbl_VersaAssetNoiseFilterTypes WHERE NoiseFilter = @p0", strTag & " driver"))
        Dim search = Function(strNoise As String) s.PostBack(s.Get("VersaAsset_SMS_Software_Noise_Filter.aspx"), New Dictionary(Of String, String) From {
            {"txtUpdate", "0"}, {"txtKeywords", strTag}, {"lstSearchUsing", "1"}, {"lstSearchWithin", "2"}, {"lstNoiseFilter", strNoise}, {"lstPageNum", "1"}})
        r = search("0")
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Contains(strTag & "-B<", r.Body)
        Assert.DoesNotContain(strTag & "-A<", r.Body)
        Dim strSet = Regex.Match(r.Body, "name=""([^""]*btnSetFilter)""").Groups(1).Value
        Dim strList = Regex.Match(r.Body, "name=""([^""]*lstCurrentNoiseFilter)""").Groups(1).Value
        r = s.PostBack(r, New Dictionary(Of String, String) From {{strSet, "Set"}, {strList, intNoise.ToString}})
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Equal(intNoise, CInt(BelroLorFixture.Scalar("SELECT NoiseFilterID FROM tbl_VersaAsset_SMS_Software_Noise WHERE AssetID = @p0", intB)))
        Assert.Contains(strTag & "-B<", search(intNoise.ToString).Body)
        Assert.DoesNotContain(strTag & "-B<", search("-1").Body)
        ' The list's placeholder set: the assignment is removed, no filter 0 is stored, and the asset is unassigned again.
        r = search(intNoise.ToString)
        r = s.PostBack(r, New Dictionary(Of String, String) From {{Regex.Match(r.Body, "name=""([^""]*btnSetFilter)""").Groups(1).Value, "Set"}, {Regex.Match(r.Body, "name=""([^""]*lstCurrentNoiseFilter)""").Groups(1).Value, ""}})
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VersaAsset_SMS_Software_Noise WHERE AssetID = @p0", intB)))
        Assert.Contains(strTag & "-B<", search("-1").Body)

        Dim intPC = AgentPC(strTag & "PC", "Dell 5000"), intProduct = AgentPC(strTag & "SW", "")
        BelroLorFixture.Scalar("INSERT INTO tbl_IxvadorAssets_Agent_Software_Product (AssetID, ProductName, ProductVersion) VALUES (@p0, @p1, N'2.1')", intProduct, strTag & " Office")
        BelroLorFixture.Scalar("INSERT INTO tbl_IxvadorAssets_Agent_Software_Inventory (AssetID, ClientID) VALUES (@p0, @p1)", intProduct, intPC)
        r = s.Get("VersaAsset_Agent_PC_Software_Inventory.aspx?assetid=" & intPC)
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Contains(strTag & " Office", r.Body)
        Dim strOrg = Guid.NewGuid.ToString
        BelroLorFixture.Scalar("UPDATE tbl_IxvadorAssets SET CompanyIDGUID = @p0 WHERE AssetID = @p1", strOrg, intPC)
        r = s.Get("velverex_assets.aspx?companyidguid=" & strOrg)
        Assert.True(r.Status = 200, r.Page & ": " & r.Body)
        Assert.Contains(strTag & "PC<", r.Body)
        Assert.DoesNotContain(strTag & "SW<", r.Body)
        For Each strPage In {"Inventory_Software_Panels.aspx?clientid=" & intPC, "Inventory_Software.aspx?clientid=" & intPC, "Product_Components_Panels.aspx?productid=" & intProduct, "Product_Components.aspx?clientid=" & intPC & "&productid=" & intProduct, "IxvadorAsset_SMS_PC_Software_Licenses.aspx?assetid=" & intPC & "&productid=" & intProduct}
            r = s.Get(strPage)
            Assert.True(r.Status = 200, strPage & ": " & r.Body)
        Next
    End Sub

    ' The pages that open an asset, PC or product by its number, and the noise filter page, ask the sign-in check, as
    ' the search page does: the sign-in ticket alone (its session gone) of an account since switched off is sent to
    ' denied.aspx; a user without asset rights sees an asset's links but links no asset to it.
    <Fact>
    Public Sub AssetPages_RefuseASwitchedOffAccount_LinksNeedAssetRights()
        Dim strTag = "VL" & DateTime.Now.Ticks.ToString.Substring(10)
        Dim intA = SaveVersaAsset(0, strTag & "-A", "Switch 8"), intB = SaveVersaAsset(0, strTag & "-B", "Router 2")
        Using u As New PagesUser(2)
            Dim r = u.Session.Get("VersaAsset_links.aspx?assetid=" & intA & "&assetlinkid=" & intB)
            Assert.True(r.Status = 200, r.Page & ": " & r.Body)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT ISNULL(AssetPID, 0) FROM tbl_VersaAssets WHERE AssetID = @p0", intB)))

            BelroLorFixture.Scalar("UPDATE tbl_Users SET LogonStatus = 0 WHERE UserID = @p0", u.UserID)
            Dim stale As New BelroLorSession
            stale.Cookies.Add(u.Session.Cookies.GetCookies(New Uri(BelroLorSession.Url("")))(".BELROLORAUTH"))
            For Each strPage In {"VersaAsset_AuditLogs.aspx?assetid=" & intA, "VersaAsset_links.aspx?assetid=" & intA,
                                 "Inventory_Software.aspx?clientid=" & intA, "Product_Components.aspx?clientid=" & intA & "&productid=" & intB,
                                 "VersaAsset_Agent_PC_Software_Inventory.aspx?assetid=" & intA, "Ixvador_Asset_Agent_PCs_Software_Licenses.aspx?assetid=" & intA,
                                 "IxvadorAsset_SMS_PC_Software_Licenses.aspx?assetid=" & intA & "&productid=" & intB, "VersaAsset_SMS_Software_Noise_Filter.aspx"}
                r = stale.Get(strPage)
                Assert.True(r.Status = 302 AndAlso r.Location.Contains("denied.aspx"), strPage & ": " & r.Status & " " & r.Location)
            Next
        End Using
    End Sub

    ' The three import pages open; a column map is saved and loaded through each mapping service and listed by
    ' the pages; an Excel preview goes through OleDb's ACE provider, which is not here: the page reports its error. Mono has
    ' no OleDb, whose half-made connection would throw from its finalizer after a garbage collection (the big sheets bring
    ' them on) and end the site: it outlives three previews a page.
    <Fact>
    Public Sub ExcelImports()
        Dim s = SignedIn()
        Dim strMap = "h40map" & DateTime.Now.Ticks.ToString.Substring(10)
        For Each kv In {New With {.Service = "services/mapping_service.asmx", .Name = strMap & "a", .Columns = "AssetDisplayID,SerialNumber"}, New With {.Service = "services/contacts_mapping_service.asmx", .Name = strMap & "c", .Columns = "FirstName,LastName"}}
            Dim r = s.Send(kv.Service & "/SaveMappingFile", New Dictionary(Of String, String) From {{"Filename", kv.Name}, {"ColumnData", kv.Columns}})
            Assert.True(r.Status = 200 AndAlso r.Body.Contains("Mapping file saved!"), kv.Service & ": " & r.Body)
            r = s.Send(kv.Service & "/LoadMappingFile", New Dictionary(Of String, String) From {{"Filename", kv.Name & ".mp"}})
            Dim strJson = Net.WebUtility.HtmlDecode(r.Body)
            For Each strColumn In kv.Columns.Split(","c)
                Assert.Contains("""name"":""" & strColumn & """", strJson)
            Next
        Next
        For Each strPage In {"versaAssetsImport.aspx", "ixvadorContaxImport.aspx", "keysetImport.aspx"}
            Dim r = s.Get(strPage)
            Assert.True(r.Status = 200, strPage & ": " & r.Body)
            Assert.Contains("CmdRecordClick(this, '" & strMap & "a.mp');", Net.WebUtility.HtmlDecode(r.Body))
        Next
        ' A map whose name holds an apostrophe reaches the row's script with it escaped.
        Assert.Contains("Mapping file saved!", s.Send("services/mapping_service.asmx/SaveMappingFile", New Dictionary(Of String, String) From {{"Filename", strMap & "'s"}, {"ColumnData", "AssetDisplayID"}}).Body)
        For Each strPage In {"versaAssetsImport.aspx", "ixvadorContaxImport.aspx", "keysetImport.aspx"}
            Assert.Contains("CmdRecordClick(this, '" & strMap & "\'s.mp');", Net.WebUtility.HtmlDecode(s.Get(strPage).Body))
        Next
        Assert.Equal(200, s.Get("versaAssetsViewLog.aspx").Status)
        Assert.Equal(200, s.Get("versaContaxViewLog.aspx").Status)

        For intRound = 1 To 3
            For Each strPage In {"versaAssetsImport.aspx", "ixvadorContaxImport.aspx", "keysetImport.aspx"}
                Dim strBody As String = ""
                Assert.Equal(200, Upload(s, s.Get(strPage), "sheet.xlsx", New Byte(6 * 1024 * 1024) {}, New Dictionary(Of String, String) From {{"hdnPreview", "1"}, {"txtSheetName", "Sheet1"}}, strBody))
                Assert.Contains("An error has occurred during loading of Excel file.", Net.WebUtility.HtmlDecode(strBody))
            Next
        Next
        Threading.Thread.Sleep(2000)
        Assert.Equal(200, s.Get("keysetImport.aspx").Status)
        ' A key set preview posted with no file chosen is answered with the page.
        Assert.Equal(200, Upload(s, s.Get("keysetImport.aspx"), "", New Byte() {}, New Dictionary(Of String, String) From {{"hdnPreview", "1"}, {"txtSheetName", "Sheet1"}}))
    End Sub

    ' The CRM contacts import that ixvadorContaxImport runs on a sheet it has read: a contact whose ContactOwner cell
    ' names a profile is owned by it; the next row's contact, with an empty cell, is owned by the default profile.
    <Fact>
    Public Sub ContactsImport_EachRowOwnedByItsOwnContactOwner()
        Dim strTag = "imp" & DateTime.Now.Ticks.ToString.Substring(10)
        Dim intProfileID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_VCRMSecurityProfiles (ProfileName, CanViewRecords, CanEditRecords) VALUES (@p0, 1, 1); SELECT CAST(SCOPE_IDENTITY() AS int)", "Owner " & strTag))
        Dim intDefaultID = New GlobalSettings With {.ConnectionString = BelroLorFixture.ConnectionString}.DefaultCRMSecurityProfileID
        Dim dsSheet As New DataSet, dsFields As New DataSet
        dsSheet.Tables.Add(New DataTable)
        dsFields.Tables.Add(New DataTable)
        dsFields.Tables(0).Columns.Add("FieldName")
        dsFields.Tables(0).Columns.Add("DBFieldName")
        For Each strColumn In {"FirstName", "LastName", "ContactOwner"}
            dsSheet.Tables(0).Columns.Add(strColumn)
            dsFields.Tables(0).Rows.Add(strColumn, strColumn)
        Next
        dsSheet.Tables(0).Rows.Add("Ann", strTag, "Owner " & strTag)
        dsSheet.Tables(0).Rows.Add("Ben", strTag, "")
        Dim oImport As New BelroLor.ContactsImport(False, BelroLorFixture.ConnectionString, Path.Combine(Path.GetTempPath, strTag & ".log"), dsSheet, {"FirstName", "LastName", "ContactOwner"}, dsFields, False, LookupDetailsVia.FirstNameLastName)
        Try
            oImport.ImportCRMContacts()
            For Each kv In {New With {.Name = "Ann", .ProfileID = intProfileID}, New With {.Name = "Ben", .ProfileID = intDefaultID}}
                Assert.Equal(kv.ProfileID, CInt(BelroLorFixture.Scalar("SELECT SecProfileID FROM tbl_VCRMRecordSecurity r JOIN tbl_VCRMContact c ON c.ContactID = r.ParentID WHERE r.ParentTypeID = 2 AND c.FirstName = @p0 AND c.LastName = @p1", kv.Name, strTag)))
            Next
        Finally
            For Each strTable In {"tbl_VCRMRecordSecurity WHERE ParentID", "tbl_VCRMContactOrganization WHERE ContactID", "tbl_VCRMAddresses WHERE ParentID", "tbl_VCRMContact WHERE ContactID"}
                BelroLorFixture.Scalar("DELETE FROM " & strTable & " IN (SELECT ContactID FROM tbl_VCRMContact WHERE LastName = @p0)", strTag)
            Next
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @p0", intProfileID)
        End Try
    End Sub

    ' manage_VersaAsset's save: a new asset gets the next number; an existing one is read back first and its changes
    ' go to its audit log, then it is saved.
    Private Function SaveVersaAsset(intAssetID As Integer, strDisplayID As String, strModel As String) As Integer
        Dim oAsset As New AlreRen.belroLor.Library.VersaAssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
        If intAssetID = 0 Then
            intAssetID = New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}.Get_NewVersaAsset()
        Else
            Dim oOld As New AlreRen.belroLor.Library.VersaAssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = intAssetID}
            Assert.True(oOld.GetAssetDetails())
            oAsset.AssetID = intAssetID
            oAsset.AssetDisplayID = strDisplayID
            oAsset.Model = strModel
            oAsset.GenerateAuditLogs(oOld, oAsset, New AlreRen.belroLor.Library.VersaAsset_AuditLog With {.ConnectionString = BelroLorFixture.ConnectionString}, 0, _intAdminID, New GlobalSettings)
        End If
        oAsset.AssetID = intAssetID
        oAsset.AssetDisplayID = strDisplayID
        oAsset.Model = strModel
        oAsset.SetAssetDetails()
        Return intAssetID
    End Function

    ' A computer as 006's agent service records it: its number by serial number, then its system details.
    Private Shared Function AgentPC(strSerial As String, strModel As String) As Integer
        Using c As New SqlConnection(BelroLorFixture.ConnectionString)
            c.Open()
            Dim cmd As New SqlCommand("sp_versaAssets_GetAssetIDBySerialNumber", c) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddWithValue("@SerialNumber", strSerial)
            Dim intID = CInt(cmd.ExecuteScalar())
            cmd = New SqlCommand("sp_versaAssets_SaveComputerSystem", c) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddWithValue("@AssetID", intID)
            cmd.Parameters.AddWithValue("@Name", strSerial)
            cmd.Parameters.AddWithValue("@Model", strModel)
            cmd.Parameters.AddWithValue("@OSName", "Windows 10")
            cmd.ExecuteNonQuery()
            Return intID
        End Using
    End Function

    ' Call_IxvadorAssets' list: the display IDs sp_Get_IxvadorAssets_For_Call_By_Page gives for the call.
    Private Shared Function CallPCs(intCallID As Integer) As String()
        Using c As New SqlConnection(BelroLorFixture.ConnectionString)
            c.Open()
            Dim cmd As New SqlCommand("sp_Get_IxvadorAssets_For_Call_By_Page", c) With {.CommandType = CommandType.StoredProcedure}
            For Each p In {New SqlParameter("@ReqCallID", intCallID), New SqlParameter("@SortBy", 1), New SqlParameter("@SortOrder", 0), New SqlParameter("@CurrentPage", 1), New SqlParameter("@PageSize", 10)}
                cmd.Parameters.Add(p)
            Next
            cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
            Dim lst As New List(Of String)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    lst.Add(CStr(rd("AssetDisplayID")))
                End While
            End Using
            Return lst.ToArray()
        End Using
    End Function

    ' Posts a page's form as multipart (its hidden fields and one file in txtFilename); gives the reply's status.
    Private Shared Function Upload(s As BelroLorSession, r As BelroLorSession.Reply, strFile As String, data As Byte(), Optional fields As Dictionary(Of String, String) = Nothing, Optional ByRef strBody As String = "") As Integer
        Dim strBoundary = "----b" & Guid.NewGuid.ToString("N")
        Dim ms As New MemoryStream
        Dim write = Sub(t As String)
                    Dim b = Text.Encoding.UTF8.GetBytes(t)
                    ms.Write(b, 0, b.Length)
                End Sub
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*type=""hidden""[^>]*>")
            Dim strName = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If strName <> "" Then form(strName) = Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        If fields IsNot Nothing Then
            For Each kv In fields
                form(kv.Key) = kv.Value
            Next
        End If
        For Each kv In form
            write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
        Next
        write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""txtFilename""; filename=""" & strFile & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        ms.Write(data, 0, data.Length)
        write(vbCrLf & "--" & strBoundary & "--" & vbCrLf)
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(r.Page)), Net.HttpWebRequest)
        req.Method = "POST"
        req.AllowAutoRedirect = False
        req.CookieContainer = s.Cookies
        req.ContentType = "multipart/form-data; boundary=" & strBoundary
        Dim body = ms.ToArray()
        Using st = req.GetRequestStream()
            st.Write(body, 0, body.Length)
        End Using
        Try
            Using resp = CType(req.GetResponse(), Net.HttpWebResponse)
                strBody = New StreamReader(resp.GetResponseStream()).ReadToEnd()
                Return CInt(resp.StatusCode)
            End Using
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            Return CInt(CType(ex.Response, Net.HttpWebResponse).StatusCode)
        End Try
    End Function

    ' An asset saved as manage_asset saves a new one; its ID read back by its display ID.
    Private Shared Function AddAsset(strDisplayID As String, strModel As String) As Integer
        Dim oAsset As New BelroLor.AssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString,
            .AssetDisplayID = strDisplayID, .Model = strModel, .FirstName = "Ann", .Surname = "Lee"}
        Assert.False(oAsset.SetAssetDetails())
        Return CInt(BelroLorFixture.Scalar("SELECT AssetID FROM tbl_Assets WHERE AssetDisplayID = @p0", strDisplayID))
    End Function

    ' asset_search's call of sp_Asset_Search_By_Page: the page's filter, any status, sorted by asset ID descending.
    Private Shared Function SearchAssets(strFilter As String, intStatusID As Integer) As DataSet
        Using c As New SqlConnection(BelroLorFixture.ConnectionString)
            c.Open()
            Using cmd As New SqlCommand("sp_Asset_Search_By_Page", c) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.AddWithValue("@Filter", strFilter)
                cmd.Parameters.AddWithValue("@ReqStatusID", intStatusID)
                cmd.Parameters.AddWithValue("@SortBy", 1)
                cmd.Parameters.AddWithValue("@SortOrder", 1)
                cmd.Parameters.AddWithValue("@CurrentPage", 1)
                cmd.Parameters.AddWithValue("@PageSize", 10)
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                Dim ds As New DataSet
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(ds)
                End Using
                Assert.Equal(2, CInt(cmd.Parameters("@TotalRecords").Value))
                Return ds
            End Using
        End Using
    End Function
End Class
