' Exposes asset-inventory operations as SOAP web methods. Each one builds a fresh IxvadorAssets
' object, passes its own arguments through unchanged and returns whatever that object returns. The
' class holds no fields, so nothing carries over between calls, and this layer puts no order on
' them. The parameter names, types and return types form the public contract that clients see in
' the generated WSDL, so they must stay in step with both the callers and the IxvadorAssets
' signatures.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

''' <summary>
''' This namespace URI qualifies every request and response element, so changing it breaks clients
''' built against the current WSDL even when no method changes.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://www.assetservice.example/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class AssetsWebService
    Inherits System.Web.Services.WebService

#Region "Ixvador Assets"

    ''' <summary>
    ''' The serial number is forwarded as given, with no empty or null check here. Whatever
    ''' IxvadorAssets returns for an unknown serial reaches the client unchanged.
    ''' </summary>
    <WebMethod()> _
    Public Function GetAssetID(SerialNumber As String) As Integer
        ' A new IxvadorAssets per call means no instance is shared between concurrent requests
        ' through this class.
        Dim VA As New IxvadorAssets
        Return VA.GetAssetID(SerialNumber)
    End Function

    <WebMethod()> _
    Public Function SaveAgentScans(AssetID As Integer) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveAgentScans(AssetID)
    End Function

    <WebMethod()> _
    Public Function SaveHardwareAsset(AssetID As Integer, AssetDisplayID As String, AssetTypeID As Integer, AssetManufacturerID As Integer, _
      SerialNumber As String, Model As String, LastLoggedOnUser As String, ComputerName As String) As Boolean
        Dim VA As New IxvadorAssets
        ' Arguments are matched by position, and several neighbouring ones are strings, so a
        ' swapped pair would still compile. Keep this order identical to the IxvadorAssets
        ' signature whenever either side changes.
        Return VA.SaveHardwareAsset(AssetID, AssetDisplayID, AssetTypeID, AssetManufacturerID, _
      SerialNumber, Model, LastLoggedOnUser, ComputerName)
    End Function

    <WebMethod()> _
    Public Function SaveSoftwareAsset(AssetID As Integer, ProductName As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveSoftwareAsset(AssetID, ProductName)
    End Function

    ''' <summary>
    ''' SeqNum and Index are separate integers forwarded untouched, and Size arrives as a string. No
    ''' range, uniqueness or format check happens at this layer.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveDisk(AssetID As Integer, SeqNum As Integer, Description As String, DeviceID As String, Index As Integer, _
      InterfaceType As String, Manufacturer As String, MediaType As String, Partitions As Integer, Size As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveDisk(AssetID, SeqNum, Description, DeviceID, Index, _
      InterfaceType, Manufacturer, MediaType, Partitions, Size)
    End Function

    <WebMethod()> _
    Public Function SaveEnclosure(AssetID As Integer, Manufacturer As String, SerialNumber As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveEnclosure(AssetID, Manufacturer, SerialNumber)
    End Function

    <WebMethod()> _
    Public Function SaveMemory(AssetID As Integer, TotalPageFileSpace As String, TotalPhysicalMemory As String, TotalVirtualMemory As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveMemory(AssetID, TotalPageFileSpace, TotalPhysicalMemory, TotalVirtualMemory)
    End Function

    <WebMethod()> _
    Public Function SaveNetwork(AssetID As Integer, SeqNum As Integer, DefaultIPGateway As String, DHCPEnabled As Boolean, _
      Index As Integer, IPAddress As String, IPSubnet As String, MACAddress As String, ServiceName As String, DHCPServer As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveNetwork(AssetID, SeqNum, DefaultIPGateway, DHCPEnabled, _
      Index, IPAddress, IPSubnet, MACAddress, ServiceName, DHCPServer)
    End Function

    ''' <summary>
    ''' Clock speeds, Family, ProcessorType and Revision are typed Integer. A client value outside
    ''' the Int32 range fails during SOAP deserialization, before this method body runs.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveProcessor(AssetID As Integer, SeqNum As Integer, CurrentClockSpeed As Integer, DeviceID As String, Family As Integer, _
      Manufacturer As String, MaxClockSpeed As Integer, Name As String, Version As String, ProcessorID As String, ProcessorType As Integer, Revision As Integer) As Boolean
        Dim VA As New IxvadorAssets
        ' Twelve arguments are forwarded positionally, and the order must match the IxvadorAssets
        ' parameter list exactly.
        Return VA.SaveProcessor(AssetID, SeqNum, CurrentClockSpeed, DeviceID, Family, Manufacturer, MaxClockSpeed, Name, Version, ProcessorID, ProcessorType, Revision)
    End Function

    <WebMethod()> _
    Public Function SaveSystem(AssetID As Integer, Description As String, Domain As String, Model As String, Name As String, Roles As String, UserName As String, _
      Manufacturer As String, NumberOfProcessors As Integer, SystemType As String, OSName As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveSystem(AssetID, Description, Domain, Model, Name, Roles, UserName, Manufacturer, NumberOfProcessors, SystemType, OSName)
    End Function

    ''' <summary>
    ''' The resolution, bit-depth, refresh-rate and AdapterRAM parameters are Integer. DriverDate is
    ''' a String, so no date parsing happens here.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveVideo(AssetID As Integer, SeqNum As Integer, VideoProcessor As String, AdapterRAM As Integer, Name As String, Description As String, DeviceID As String, _
      VideoModeDescription As String, DriverDate As String, DriverVersion As String, InstalledDisplayDrivers As String, CurrentBitsPerPixel As Integer, CurrentHorizontalResolution As Integer, CurrentVerticalResolution As Integer, _
      CurrentRefreshRate As Integer) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveVideo(AssetID, SeqNum, VideoProcessor, AdapterRAM, Name, Description, DeviceID, _
          VideoModeDescription, DriverDate, DriverVersion, InstalledDisplayDrivers, CurrentBitsPerPixel, CurrentHorizontalResolution, CurrentVerticalResolution, _
          CurrentRefreshRate)
    End Function

    <WebMethod()> _
    Public Function SaveSound(AssetID As Integer, SeqNum As Integer, _
      Availability As String, Description As String, DeviceID As String, InstallDate As String, _
      Manufacturer As String, Name As String, PNPDeviceID As String, ProductName As String, Status As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveSound(AssetID, SeqNum, Availability, Description, DeviceID, InstallDate, Manufacturer, Name, PNPDeviceID, ProductName, Status)
    End Function

    ''' <summary>
    ''' The OS name is passed straight through, and the Integer that IxvadorAssets produces for a
    ''' name it does not match goes back to the client as is.
    ''' </summary>
    <WebMethod()> _
    Public Function GetAssetTypeIDByOSName(osName As String) As Integer
        Dim VA As New IxvadorAssets
        Return VA.GetAssetTypeIDByOSName(osName)
    End Function

    <WebMethod()> _
    Public Function GetAssetManufacturerIDByName(manufacturer As String) As Integer
        Dim VA As New IxvadorAssets
        Return VA.GetAssetManufacturerIDByName(manufacturer)
    End Function

    ''' <summary>
    ''' The operation clients see is named Get_NewIxvadorAsset, but it forwards to
    ''' Get_NewVersaAsset. Renaming either method leaves the other unchanged.
    ''' </summary>
    <WebMethod()> _
    Public Function Get_NewIxvadorAsset() As Integer
        Dim VA As New IxvadorAssets
        Return VA.Get_NewVersaAsset()
    End Function

#End Region

#Region "Ixvador Assets - Software Assets"

    ''' <summary>
    ''' Unlike the hardware savers above, this returns an Integer rather than a Boolean, and it is
    ''' passed back exactly as received.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveSoftwareProduct(CompanyName As String, ProductName As String, ProductVersion As String, ProductLanguage As String) As Integer
        Dim VA As New IxvadorAssets
        Return VA.SaveSoftwareProduct(CompanyName, ProductName, ProductVersion, ProductLanguage)
    End Function

    <WebMethod()> _
    Public Function SaveSoftwareFile(FileID As Integer, AssetID As Integer, FileName As String, FileDescription As String, FileVersion As String, FileSize As Integer) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveSoftwareFile(FileID, AssetID, FileName, FileDescription, FileVersion, FileSize)
    End Function

    ''' <summary>
    ''' This is the only method here that takes ClientID. FileModifiedDate is a String, so any date
    ''' format is accepted at this layer.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveSoftwareInventory(ClientID As Integer, AssetID As Integer, FileID As Integer, FileModifiedDate As String) As Boolean
        Dim VA As New IxvadorAssets
        Return VA.SaveSoftwareInventory(ClientID, AssetID, FileID, FileModifiedDate)
    End Function

    ''' <summary>
    ''' Takes the same four product fields, in the same order, as SaveSoftwareProduct and forwards
    ''' them unchanged.
    ''' </summary>
    <WebMethod()> _
    Public Function GetSoftwareAssetID(CompanyName As String, ProductName As String, ProductVersion As String, ProductLanguage As String) As Integer
        Dim VA As New IxvadorAssets
        Return VA.GetSoftwareAssetID(CompanyName, ProductName, ProductVersion, ProductLanguage)
    End Function

#End Region

End Class
