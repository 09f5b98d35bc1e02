' 006: the asset-inventory services answer SOAP calls and store what the agent sends.
Imports System.Text.RegularExpressions

<Collection("web")>
Public Class AssetServiceTests
    Private ReadOnly _f As WebHostFixture

    Public Sub New(f As WebHostFixture)
        _f = f
        Assert.False(f.StartErrors.ContainsKey("006"), If(f.StartErrors.ContainsKey("006"), f.StartErrors("006"), ""))
    End Sub

    ''' <summary>Calls one operation over SOAP 1.1 and returns its result text (a fault fails the test).</summary>
    Private Shared Function Soap(page As String, ns As String, operation As String, args As String) As String
        Dim envelope = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
            "<soap:Body><" & operation & " xmlns=""" & ns & """>" & args & "</" & operation & "></soap:Body></soap:Envelope>"
        Dim r = WebHostFixture.Send(WebHostFixture.Url("006", page), envelope, "text/xml; charset=utf-8", ns & operation)
        Assert.True(r.Status = 200, r.Body)
        Return Regex.Match(r.Body, "<" & operation & "Result>([^<]*)<").Groups(1).Value
    End Function

    <Fact>
    Public Sub SaveHardwareAssetStoresTheAsset()
        Dim ns = "http://tempuri.org/"
        Dim id = CInt(Soap("service.asmx", ns, "Get_NewVersaAsset", ""))
        Dim serial = "SN-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Assert.Equal("true", Soap("service.asmx", ns, "SaveHardwareAsset",
            "<AssetID>" & id & "</AssetID><AssetDisplayID>PC-" & id & "</AssetDisplayID><AssetTypeID>1</AssetTypeID>" &
            "<AssetManufacturerID>2</AssetManufacturerID><SerialNumber>" & serial & "</SerialNumber><Model>OptiPlex 7010</Model>" &
            "<LastLoggedOnUser>jdoe</LastLoggedOnUser><ComputerName>WS-" & id & "</ComputerName>"))
        Assert.Equal(serial, WebHostFixture.Scalar("SELECT SerialNumber FROM tbl_VersaAssets WHERE AssetID = @p0", id))
        Assert.Equal("WS-" & id, WebHostFixture.Scalar("SELECT ComputerName FROM tbl_VersaAssets WHERE AssetID = @p0", id))
        Assert.Equal(id + 1, CInt(Soap("service.asmx", ns, "Get_NewVersaAsset", "")))
    End Sub

    <Fact>
    Public Sub AssetsWebServiceStoresASoftwareAssetThroughTheSameCode()
        Dim ns = "http://www.assetservice.example/"
        Dim id = CInt(Soap("AssetsWebService.asmx", ns, "Get_NewIxvadorAsset", ""))
        Assert.Equal("true", Soap("AssetsWebService.asmx", ns, "SaveSoftwareAsset",
            "<AssetID>" & id & "</AssetID><ProductName>Office Suite 2019</ProductName>"))
        Assert.Equal("Office Suite 2019", WebHostFixture.Scalar("SELECT AssetDisplayID FROM tbl_VersaAssets WHERE AssetID = @p0", id))
        Assert.Equal(33, CInt(WebHostFixture.Scalar("SELECT AssetTypeID FROM tbl_VersaAssets WHERE AssetID = @p0", id)))
    End Sub
End Class
