' The rest of BrowserTests: the asset pages' scripts in Chromium (an agent PC's files, the software noise filter,
' an Excel import's saved column map); their confirm and alert boxes answered by the test's own functions.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    <Fact>
    Public Sub Assets_PCFileDeleted_NoiseFilterSet_ImportMapSaved()
        SignInTyped()
        Dim strTag = "BR" & DateTime.Now.Ticks.ToString.Substring(10)

        ' A PC's file, deleted with its row's button (confirmed).
        BelroLorFixture.Scalar("INSERT INTO tbl_IxvadorAssets (AssetDisplayID, AssetPID, AssetTypeID, AssetStatusID) VALUES (@p0, 0, 1, 1)", strTag)
        Dim intPC = Int("SELECT AssetID FROM tbl_IxvadorAssets WHERE AssetDisplayID = @p0", strTag)
        BelroLorFixture.Scalar("INSERT INTO tbl_IxvadorAssetAttachments (AssetID, SeqNum, Filename, FileSize, DateEntered) VALUES (@p0, 1, N'scan.txt', 4, GETDATE())", intPC)
        Go("IxvadorAssetAttachments.aspx?pagemode=0&assetid=" & intPC)
        Assert.Contains("scan.txt", _driver.PageSource)
        _driver.ExecuteScript("window.confirm = function () { return true; };")
        Post(Sub() Find("input[value='Delete']").Click())
        Assert.DoesNotContain("scan.txt", _driver.PageSource)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_IxvadorAssetAttachments WHERE AssetID = @p0", intPC))
        NoScriptErrors()

        ' A software asset found by its asset ID and given a noise filter with its row's Set.
        Dim intAsset = Int("SELECT ISNULL(MAX(AssetID), 0) + 1 FROM tbl_VersaAssets")
        BelroLorFixture.Scalar("INSERT INTO tbl_VersaAssets (AssetID, AssetDisplayID) VALUES (@p0, @p1)", intAsset, strTag & "-SW")
        BelroLorFixture.Scalar("INSERT INTO tbl_VersaAsset_SMS_Software (AssetID) VALUES (@p0)", intAsset)
        BelroLorFixture.Scalar("INSERT INTO tbl_VersaAssetNoiseFilterTypes (NoiseFilter) VALUES (@p0)", strTag & " noise")
        Dim intNoise = Int("SELECT NoiseFilterID FROM tbl_VersaAssetNoiseFilterTypes WHERE NoiseFilter = @p0", strTag & " noise")
        Go("VersaAsset_SMS_Software_Noise_Filter.aspx")
        Type("txtKeywords", strTag)
        Find("#lstSearchWithin option[value='2']").Click()
        Post(Sub() Find("input[value='Search']").Click())
        Assert.Contains(strTag & "-SW", _driver.PageSource)
        Find("select[name$='lstCurrentNoiseFilter'] option[value='" & intNoise & "']").Click()
        Post(Sub() Find("input[value='Set']").Click())
        Assert.Equal(intNoise, Int("SELECT NoiseFilterID FROM tbl_VersaAsset_SMS_Software_Noise WHERE AssetID = @p0", intAsset))
        NoScriptErrors()

        ' An import's column map saved under a name through its mapping service.
        Go("versaAssetsImport.aspx")
        Type("txtMapFilename", strTag)
        _driver.ExecuteScript("window.alert = function (t) { window.lastAlert = t; };")
        Find("#btnSaveMapping").Click()
        WaitFor(Function() CStr(_driver.ExecuteScript("return window.lastAlert || '';")) = "Mapping file saved!", "the mapping service's answer")
        Go("versaAssetsImport.aspx")
        Assert.Contains(strTag & ".mp", _driver.PageSource)
        NoScriptErrors()
    End Sub
End Class
