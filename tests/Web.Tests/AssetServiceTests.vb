' 006: the asset-inventory services answer SOAP calls and store what the agent sends.
Imports System.Text.RegularExpressions

<Collection("web")>
Public Class AssetServiceTests
    Private ReadOnly _f As WebHostFixture

    Public Sub New(f As WebHostFixture)
        _f = f
        ' Fails every test in the class with the script output when the fixture recorded a start
        ' failure for this part; the If is needed because the message argument is evaluated even
        ' when the assertion passes, and indexing a missing key would throw.
        Assert.False(f.StartErrors.ContainsKey("006"), If(f.StartErrors.ContainsKey("006"), f.StartErrors("006"), ""))
    End Sub

    ''' <summary>Calls one operation over SOAP 1.1 and returns its result text (a fault fails the test).</summary>
    Private Shared Function Soap(page As String, ns As String, operation As String, args As String) As String
        ' The args text goes verbatim inside the operation element, which carries the service
        ' namespace as its default, so callers pass ready-made child elements named after the
        ' operation's parameters.
        Dim envelope = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
            "<soap:Body><" & operation & " xmlns=""" & ns & """>" & args & "</" & operation & "></soap:Body></soap:Envelope>"
        ' The SOAPAction is the namespace string directly followed by the operation name; both
        ' namespaces used here end in a slash, so the name follows it with no separator. Send adds
        ' the quotes.
        Dim r = WebHostFixture.Send(WebHostFixture.Url("006", page), envelope, "text/xml; charset=utf-8", ns & operation)
        ' Send returns error replies instead of throwing, so a fault arrives here as a non-200
        ' status and its body becomes the failure message.
        Assert.True(r.Status = 200, r.Body)
        ' Takes the text of the first element named after the operation plus Result, e.g.
        ' SaveHardwareAssetResult. [^<]* stops at the next tag, and if the element is absent the
        ' match fails and the result is empty, so the CInt calls in the tests throw.
        Return Regex.Match(r.Body, "<" & operation & "Result>([^<]*)<").Groups(1).Value
    End Function

    <Fact>
    Public Sub SaveHardwareAssetStoresTheAsset()
        Dim ns = "http://tempuri.org/"
        ' The reply text is converted with CInt, so a non-numeric reply fails the test here.
        Dim id = CInt(Soap("service.asmx", ns, "Get_NewVersaAsset", ""))
        ' A random eight-hex-digit suffix makes the serial differ on each run, so the value read
        ' back is the one this test sent.
        Dim serial = "SN-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The boolean result is serialized as lowercase true. Display and computer names are
        ' derived from the ID, e.g. ID 41 gives PC-41 and WS-41.
        Assert.Equal("true", Soap("service.asmx", ns, "SaveHardwareAsset",
            "<AssetID>" & id & "</AssetID><AssetDisplayID>PC-" & id & "</AssetDisplayID><AssetTypeID>1</AssetTypeID>" &
            "<AssetManufacturerID>2</AssetManufacturerID><SerialNumber>" & serial & "</SerialNumber><Model>OptiPlex 7010</Model>" &
            "<LastLoggedOnUser>jdoe</LastLoggedOnUser><ComputerName>WS-" & id & "</ComputerName>"))
        Assert.Equal(serial, WebHostFixture.Scalar("SELECT SerialNumber FROM tbl_VersaAssets WHERE AssetID = @p0", id))
        Assert.Equal("WS-" & id, WebHostFixture.Scalar("SELECT ComputerName FROM tbl_VersaAssets WHERE AssetID = @p0", id))
        ' IDs are handed out in sequence, so the next allocation must be exactly one higher; this
        ' relies on no other allocation in between, and tests in one xUnit collection run one at a
        ' time.
        Assert.Equal(id + 1, CInt(Soap("service.asmx", ns, "Get_NewVersaAsset", "")))
    End Sub

    <Fact>
    Public Sub AssetsWebServiceStoresASoftwareAssetThroughTheSameCode()
        Dim ns = "http://www.assetservice.example/"
        ' The second service has its own page and namespace, yet the reads below find its asset in
        ' the same table as the hardware asset.
        Dim id = CInt(Soap("AssetsWebService.asmx", ns, "Get_NewIxvadorAsset", ""))
        Assert.Equal("true", Soap("AssetsWebService.asmx", ns, "SaveSoftwareAsset",
            "<AssetID>" & id & "</AssetID><ProductName>Office Suite 2019</ProductName>"))
        ' The product name ends up in the display-ID column of the shared asset table.
        Assert.Equal("Office Suite 2019", WebHostFixture.Scalar("SELECT AssetDisplayID FROM tbl_VersaAssets WHERE AssetID = @p0", id))
        ' No type was sent, so the service sets it itself; the test pins the stored value at 33.
        Assert.Equal(33, CInt(WebHostFixture.Scalar("SELECT AssetTypeID FROM tbl_VersaAssets WHERE AssetID = @p0", id)))
    End Sub

    ''' <summary>The agent's scan of one computer: each operation stores its part against the asset
    ''' that GetAssetID gives for a new serial number.</summary>
    <Theory>
    <InlineData("SaveAgentScans", "", "SELECT COUNT(*) FROM tbl_IxvadorAssets WHERE AssetID = @p0 AND LastUpdated IS NOT NULL", "1")>
    <InlineData("SaveDisk", "<SeqNum>1</SeqNum><Description>Disk drive</Description><DeviceID>\\.\PHYSICALDRIVE0</DeviceID><Index>0</Index><InterfaceType>SCSI</InterfaceType><Manufacturer>Std</Manufacturer><MediaType>Fixed</MediaType><Partitions>2</Partitions><Size>500105249280</Size>",
        "SELECT DeviceID FROM tbl_IxvadorAssets_Computer_Disk_Data WHERE AssetID = @p0 AND SeqNum = 1", "\\.\PHYSICALDRIVE0")>
    <InlineData("SaveEnclosure", "<Manufacturer>Dell</Manufacturer><SerialNumber>ENC-77</SerialNumber>",
        "SELECT SerialNumber FROM tbl_IxvadorAssets_Computer_Enclosure_Data WHERE AssetID = @p0", "ENC-77")>
    <InlineData("SaveMemory", "<TotalPageFileSpace>1</TotalPageFileSpace><TotalPhysicalMemory>8589934592</TotalPhysicalMemory><TotalVirtualMemory>3</TotalVirtualMemory>",
        "SELECT COUNT(*) FROM tbl_IxvadorAssets_Computer_Memory_Data WHERE AssetID = @p0", "1")>
    <InlineData("SaveNetwork", "<SeqNum>1</SeqNum><DefaultIPGateway>10.0.0.1</DefaultIPGateway><DHCPEnabled>true</DHCPEnabled><Index>1</Index><IPAddress>10.0.0.5</IPAddress><IPSubnet>255.0.0.0</IPSubnet><MACAddress>00:11:22:33:44:55</MACAddress><ServiceName>e1000</ServiceName><DHCPServer>10.0.0.1</DHCPServer>",
        "SELECT MACAddress FROM tbl_IxvadorAssets_Computer_Network_Data WHERE AssetID = @p0 AND SeqNum = 1", "00:11:22:33:44:55")>
    <InlineData("SaveProcessor", "<SeqNum>1</SeqNum><CurrentClockSpeed>2400</CurrentClockSpeed><DeviceID>CPU0</DeviceID><Family>2</Family><Manufacturer>Intel</Manufacturer><MaxClockSpeed>3000</MaxClockSpeed><Name>Core i5</Name><Version>x</Version><ProcessorID>BFEB</ProcessorID><ProcessorType>3</ProcessorType><Revision>1</Revision>",
        "SELECT Name FROM tbl_IxvadorAssets_Computer_Processor_Data WHERE AssetID = @p0 AND SeqNum = 1", "Core i5")>
    <InlineData("SaveSystem", "<Description>AT/AT</Description><Domain>CORP</Domain><Model>OptiPlex</Model><Name>WS01</Name><Roles>LM_Workstation</Roles><UserName>jdoe</UserName><Manufacturer>Dell</Manufacturer><NumberOfProcessors>1</NumberOfProcessors><SystemType>x64-based PC</SystemType><OSName>Windows 10 Pro</OSName>",
        "SELECT SystemType FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = @p0", "x64-based PC")>
    <InlineData("SaveVideo", "<SeqNum>1</SeqNum><VideoProcessor>Intel HD</VideoProcessor><AdapterRAM>1073741824</AdapterRAM><Name>Intel HD 630</Name><Description>d</Description><DeviceID>VC0</DeviceID><VideoModeDescription>1920 x 1080</VideoModeDescription><DriverDate>2020-01-01</DriverDate><DriverVersion>26.1</DriverVersion><InstalledDisplayDrivers>igd</InstalledDisplayDrivers><CurrentBitsPerPixel>32</CurrentBitsPerPixel><CurrentHorizontalResolution>1920</CurrentHorizontalResolution><CurrentVerticalResolution>1080</CurrentVerticalResolution><CurrentRefreshRate>60</CurrentRefreshRate>",
        "SELECT VideoModeDescription FROM tbl_IxvadorAssets_Computer_Video_Controller_Data WHERE AssetID = @p0 AND SeqNum = 1", "1920 x 1080")>
    <InlineData("SaveSound", "<SeqNum>1</SeqNum><Availability>3</Availability><Description>HD Audio</Description><DeviceID>HDAUDIO</DeviceID><InstallDate></InstallDate><Manufacturer>Realtek</Manufacturer><Name>Realtek HD</Name><PNPDeviceID>PNP1</PNPDeviceID><ProductName>Realtek HD Audio</ProductName><Status>OK</Status>",
        "SELECT ProductName FROM tbl_IxvadorAssets_Computer_Sound_Data WHERE AssetID = @p0", "Realtek HD Audio")>
    Public Sub ScanPartIsStored(operation As String, args As String, checkSql As String, expected As String)
        Dim ns = "http://tempuri.org/"
        ' A random ten-hex-digit serial makes GetAssetID give an asset for a new serial number, so
        ' each theory case stores against its own asset.
        Dim id = CInt(Soap("service.asmx", ns, "GetAssetID", "<SerialNumber>SN-" & Guid.NewGuid.ToString("N").Substring(0, 10) & "</SerialNumber>"))
        Assert.True(id > 0)
        ' AssetID always comes first, then the case's arguments, e.g. SaveDisk gets AssetID, then
        ' SeqNum 1 and the disk fields.
        Assert.Equal("true", Soap("service.asmx", ns, operation, "<AssetID>" & id & "</AssetID>" & args))
        ' Convert.ToString lets one string comparison cover both text columns and COUNT(*)
        ' results, e.g. a count of 1 becomes "1".
        Assert.Equal(expected, Convert.ToString(WebHostFixture.Scalar(checkSql, id)))
    End Sub

    <Fact>
    Public Sub SoftwareProductFileAndInventoryAreStored()
        Dim ns = "http://tempuri.org/"
        ' A random product name means the lookup below starts from an unknown product. The same
        ' XML is reused for lookup and save, so both see identical fields.
        Dim product = "<CompanyName>Acme</CompanyName><ProductName>Editor " & Guid.NewGuid.ToString("N").Substring(0, 8) & "</ProductName><ProductVersion>1.2</ProductVersion><ProductLanguage>en</ProductLanguage>"
        ' This computer asset becomes the ClientID of the inventory row.
        Dim computer = CInt(Soap("service.asmx", ns, "GetAssetID", "<SerialNumber>SN-" & Guid.NewGuid.ToString("N").Substring(0, 10) & "</SerialNumber>"))
        ' An unknown product is reported as 0, not as a fault.
        Assert.Equal("0", Soap("service.asmx", ns, "GetSoftwareAssetID", product))
        ' The new product ID then serves as the AssetID for the file and inventory rows.
        Dim id = CInt(Soap("service.asmx", ns, "SaveSoftwareProduct", product))
        Assert.Equal(id.ToString, Soap("service.asmx", ns, "GetSoftwareAssetID", product))
        Assert.Equal("true", Soap("service.asmx", ns, "SaveSoftwareFile", "<FileID>7</FileID><AssetID>" & id & "</AssetID><FileName>editor.exe</FileName><FileDescription>Editor</FileDescription><FileVersion>1.2.0.0</FileVersion><FileSize>1024</FileSize>"))
        ' Joins the computer ID, the product ID and the FileID 7 used in the file row above.
        Assert.Equal("true", Soap("service.asmx", ns, "SaveSoftwareInventory", "<ClientID>" & computer & "</ClientID><AssetID>" & id & "</AssetID><FileID>7</FileID><FileModifiedDate>2024-05-01T10:00:00</FileModifiedDate>"))
        Assert.Equal("editor.exe", WebHostFixture.Scalar("SELECT FileName FROM tbl_IxvadorAssets_Agent_Software_File WHERE AssetID = @p0 AND FileID = 7", id))
        Assert.Equal(1, CInt(WebHostFixture.Scalar("SELECT COUNT(*) FROM tbl_IxvadorAssets_Agent_Software_Inventory WHERE ClientID = @p0 AND AssetID = @p1 AND FileId = 7", computer, id)))
    End Sub

    <Fact>
    Public Sub AssetTypeAndManufacturerAreLookedUpByName()
        Dim ns = "http://www.assetservice.example/"
        Dim os = "OS " & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' Seeds a type and a manufacturer with the same random name. Scalar runs the INSERT
        ' although no value comes back.
        WebHostFixture.Scalar("INSERT INTO tbl_VersaAssetTypes (AssetType) VALUES (@p0)", os)
        WebHostFixture.Scalar("INSERT INTO tbl_VersaAssetManufacturer (AssetManufacturer) VALUES (@p0)", os)
        ' Each lookup must return, as text, the ID the database assigned to the seeded name.
        Assert.Equal(WebHostFixture.Scalar("SELECT AssetTypeID FROM tbl_VersaAssetTypes WHERE AssetType = @p0", os).ToString,
                     Soap("AssetsWebService.asmx", ns, "GetAssetTypeIDByOSName", "<osName>" & os & "</osName>"))
        Assert.Equal(WebHostFixture.Scalar("SELECT AssetManufacturerID FROM tbl_VersaAssetManufacturer WHERE AssetManufacturer = @p0", os).ToString,
                     Soap("AssetsWebService.asmx", ns, "GetAssetManufacturerIDByName", "<manufacturer>" & os & "</manufacturer>"))
        ' A name with no match yields 0 rather than a fault.
        Assert.Equal("0", Soap("AssetsWebService.asmx", ns, "GetAssetTypeIDByOSName", "<osName>no such system</osName>"))
    End Sub
End Class
