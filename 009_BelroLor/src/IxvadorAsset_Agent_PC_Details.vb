' Loads one asset's stored hardware inventory from a SQL Server database into a single object,
' through one entry point, Get_Details. The caller sets ConnectionString and AssetID, then calls
' Get_Details, which runs one query per table, every query filtered by that asset ID. Single-value
' facts such as model, serial number, memory and sound card come from the first matching row and
' go into private fields behind read-only properties. Repeating items such as processors, network
' adapters, antivirus products, physical disks, logical disks and video controllers become one
' typed detail object per row, appended in SeqNum order to nested collections derived from
' CollectionBase. Sizes stored in bytes are converted to megabytes on load.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' A fresh instance has empty scalar fields and empty collections. Only Get_Details fills them, and
''' the collections are never cleared, so a second call on the same instance appends the same rows
''' again.
''' </summary>
Public Class IxvadorAsset_Agent_PC_Details
    'Holds all agent assigned PC details

    Private strConnectionString As String

    ''' <summary>
    ''' Concatenated into the WHERE clause of every query in Get_Details; leaving it at 0 queries
    ''' asset 0.
    ''' </summary>
    Private intAssetID As Integer
    Private strComputerNumber As String
    Private strSerialNumber As String
    Private strModel As String
    Private strManufacturer As String
    Private strOSDescription As String
    Private strDomain As String
    Private strSystemType As String

    Private strSystemRoles As String
    Private strChassisType As String

    ''' <summary>
    ''' The fields below, like those above, keep their default value (Nothing or 0) when Get_Details
    ''' finds no row or a NULL column.
    ''' </summary>
    Private strOSName As String
    Private intNumberOfProcessors As Integer
    Private strBiosVersion As String
    Private strMonitorType As String
    Private strMonitorSize As String
    Private strLastLoggedOnUsername As String
    Private strSoundCard As String
    ''' <summary>
    ''' Holds megabytes, not bytes; Get_Details divides the stored total by 1024 twice.
    ''' </summary>
    Private intPhysicalMemory As Int64
    ''' <summary>
    ''' The six collections are created with the instance, exposed through read-only properties and
    ''' appended to by Get_Details.
    ''' </summary>
    Private colProcessorDetails As New ProcessorDetailsCollection
    Private colDiskDetails As New DiskDetailsCollection
    Private colLogicalDiskDetails As New LogicalDiskDetailsCollection
    Private colAntiVirusDetails As New AntiVirusDetailsCollection
    Private colNetworkDetails As New NetworkDetailsCollection
    Private colVideoDetails As New VideoDetailsCollection


    ''' <summary>
    ''' Must be assigned before Get_Details, which passes it to the SqlDatabase constructor.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(value As String)
            strConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' The only writable key besides ConnectionString; changing it after Get_Details does not
    ''' reload or clear the data already loaded.
    ''' </summary>
    Public Property AssetID() As Integer
        Get
            Return intAssetID
        End Get
        Set(value As Integer)
            intAssetID = value
        End Set
    End Property
    ''' <summary>
    ''' This and the read-only properties that follow only return what Get_Details stored, so they
    ''' are Nothing or 0 until it has run and found data.
    ''' </summary>
    Public ReadOnly Property ComputerNumber() As String
        Get
            Return strComputerNumber
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As String
        Get
            Return strSerialNumber
        End Get
    End Property
    Public ReadOnly Property BiosVersion() As String
        Get
            Return strBiosVersion
        End Get
    End Property
    Public ReadOnly Property Model() As String
        Get
            Return strModel
        End Get
    End Property
    Public ReadOnly Property Manufacturer() As String
        Get
            Return strManufacturer
        End Get
    End Property
    Public ReadOnly Property OSDescription() As String
        Get
            Return strOSDescription
        End Get
    End Property
    Public ReadOnly Property Domain() As String
        Get
            Return strDomain
        End Get
    End Property
    Public ReadOnly Property SystemType() As String
        Get
            Return strSystemType
        End Get
    End Property

    Public ReadOnly Property SystemRoles() As String
        Get
            Return strSystemRoles
        End Get
    End Property
    Public ReadOnly Property OSName() As String
        Get
            Return strOSName
        End Get
    End Property
    Public ReadOnly Property ChassisType() As String
        Get
            Return strChassisType
        End Get
    End Property
    Public ReadOnly Property NumberOfProcessors() As Integer
        Get
            Return intNumberOfProcessors
        End Get
    End Property
    ''' <summary>
    ''' Megabytes, rounded to the nearest whole value when loaded; for example 17179869184 bytes is
    ''' returned as 16384.
    ''' </summary>
    Public ReadOnly Property PhysicalMemory() As Int64
        Get
            Return intPhysicalMemory
        End Get
    End Property
    Public ReadOnly Property MonitorType() As String
        Get
            Return strMonitorType
        End Get
    End Property
    Public ReadOnly Property MonitorSize() As String
        Get
            Return strMonitorSize
        End Get
    End Property
    Public ReadOnly Property LastLoggedOnUsername() As String
        Get
            Return strLastLoggedOnUsername
        End Get
    End Property
    Public ReadOnly Property SoundCard() As String
        Get
            Return strSoundCard
        End Get
    End Property
    ''' <summary>
    ''' Returns the instance's own collection rather than a copy, so callers that add, insert or
    ''' remove items change what this object holds.
    ''' </summary>
    Public ReadOnly Property ProcessorDetails() As ProcessorDetailsCollection
        Get
            Return colProcessorDetails
        End Get
    End Property
    Public ReadOnly Property DiskDetails() As DiskDetailsCollection
        Get
            Return colDiskDetails
        End Get
    End Property
    Public ReadOnly Property LogicalDiskDetails() As LogicalDiskDetailsCollection
        Get
            Return colLogicalDiskDetails
        End Get
    End Property
    Public ReadOnly Property AntiVirusDetails() As AntiVirusDetailsCollection
        Get
            Return colAntiVirusDetails
        End Get
    End Property
    Public ReadOnly Property NetworkDetails() As NetworkDetailsCollection
        Get
            Return colNetworkDetails
        End Get
    End Property
    Public ReadOnly Property VideoDetails() As VideoDetailsCollection
        Get
            Return colVideoDetails
        End Get
    End Property
    ''' <summary>
    ''' Reads every table for intAssetID in a fixed sequence, using one reader at a time, each
    ''' closed before the next query. Returns True only if the computer system row exists. The other
    ''' tables are read either way, and a missing row in any of them just leaves its fields or
    ''' collection unchanged. No local error handling is present, so a database or conversion error
    ''' propagates to the caller.
    ''' </summary>
    Public Function Get_Details() As Boolean
        Dim strSQL As String = String.Empty
        Dim blnRetVal As Boolean = False
        ' Enterprise Library's SqlDatabase is built from the stored connection string; every
        ' ExecuteReader below runs through it.
        Dim myDB As New SqlDatabase(strConnectionString)
        Dim dtr As SqlClient.SqlDataReader

        ' Only the first row for the asset is used. Name feeds ComputerNumber, Description feeds
        ' OSDescription and UserName feeds LastLoggedOnUsername.
        strSQL = "SELECT Name, Model, Description, Domain, Manufacturer, UserName, NumberOfProcessors, SystemType, Roles, OSName, " & _
            "ChassisType, BiosVersion " & _
            "FROM tbl_IxvadorAssets_Computer_System_Data " & _
            "WHERE AssetID = " & intAssetID.ToString

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        ' If Read returns False there is no system row: blnRetVal stays False and all the fields
        ' in this block keep their previous values.
        If dtr.Read() Then

            blnRetVal = True

            ' Each column is copied only when it is not DBNull, because assigning DBNull.Value to
            ' a String or Integer field would fail. A NULL leaves the field as it was.
            If Not IsDBNull(dtr("Name")) Then
                strComputerNumber = dtr("Name")
            End If

            If Not IsDBNull(dtr("Model")) Then
                strModel = dtr("Model")
            End If

            If Not IsDBNull(dtr("Description")) Then
                strOSDescription = dtr("Description")
            End If

            If Not IsDBNull(dtr("Domain")) Then
                strDomain = dtr("Domain")
            End If

            If Not IsDBNull(dtr("Manufacturer")) Then
                strManufacturer = dtr("Manufacturer")
            End If

            If Not IsDBNull(dtr("UserName")) Then
                strLastLoggedOnUsername = dtr("UserName")
            End If

            ' The column value is converted implicitly to Integer.
            If Not IsDBNull(dtr("NumberOfProcessors")) Then
                intNumberOfProcessors = dtr("NumberOfProcessors")
            End If


            If Not IsDBNull(dtr("SystemType")) Then
                strSystemType = dtr("SystemType")
            End If

            If Not IsDBNull(dtr("BiosVersion")) Then
                strBiosVersion = dtr("BiosVersion")
            End If

            If Not IsDBNull(dtr("Roles")) Then
                strSystemRoles = dtr("Roles")
            End If

            If Not IsDBNull(dtr("OSName")) Then
                strOSName = dtr("OSName")
            End If

            If Not IsDBNull(dtr("ChassisType")) Then
                strChassisType = dtr("ChassisType")
            End If

        End If

        ' Each reader is closed before dtr is reassigned; otherwise the earlier reader would stay
        ' open with nothing left referencing it to close it.
        dtr.Close()

        ' The serial number comes from a separate enclosure table. Only its first row is read, and
        ' the result does not affect the return value.
        strSQL = "SELECT SerialNumber " & _
            "FROM tbl_IxvadorAssets_Computer_Enclosure_Data " & _
            "WHERE AssetID = " & intAssetID.ToString

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        If dtr.Read() Then

            If Not IsDBNull(dtr("SerialNumber")) Then
                strSerialNumber = dtr("SerialNumber")
            End If

        End If

        dtr.Close()

        ' Total physical memory is read from the memory table in bytes and converted below.
        strSQL = "SELECT TotalPhysicalMemory " & _
            "FROM tbl_IxvadorAssets_Computer_Memory_Data " & _
            "WHERE AssetID = " & intAssetID.ToString

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        If dtr.Read() Then

            If Not IsDBNull(dtr("TotalPhysicalMemory")) Then
                ' The Double result of the two divisions is converted to Int64 with
                ' round-half-to-even. For example, 8589934592 bytes gives 8192 MB, and a value of
                ' exactly 1.5 MB would become 2.
                intPhysicalMemory = CLng(dtr("TotalPhysicalMemory")) / 1024 / 1024
            End If

        End If

        dtr.Close()

        ' The sound card name is the ProductName of the first sound row only; further rows are
        ' ignored.
        strSQL = "SELECT ProductName " & _
           "FROM tbl_IxvadorAssets_Computer_Sound_Data " & _
           "WHERE AssetID = " & intAssetID.ToString

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        If dtr.Read() Then

            If Not IsDBNull(dtr("ProductName")) Then
                strSoundCard = dtr("ProductName")
            End If

        End If

        dtr.Close()

        ' ORDER BY SeqNum makes the collection's index order follow the stored sequence numbers,
        ' so ProcessorDetails(0) is the row with the lowest SeqNum.
        strSQL = "SELECT DeviceID, Manufacturer, Name, Version, CurrentClockSpeed FROM tbl_IxvadorAssets_Computer_Processor_Data " & _
            "WHERE AssetID = " & intAssetID.ToString & " ORDER BY SeqNum"

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        ' Every processor row becomes one entry, and no rows leaves the collection empty. Unlike
        ' the scalar fields, NULL columns here become empty strings, so every detail property is
        ' non-null.
        Do While dtr.Read()
            ' These locals shadow the class fields of the same name (strManufacturer), so the
            ' processor values never overwrite the computer-level Manufacturer.
            Dim strDeviceID, strManufacturer, strName, strVersion, strCurrentClockSpeed As String

            If Not IsDBNull(dtr("DeviceID")) Then
                strDeviceID = dtr("DeviceID")
            Else
                strDeviceID = ""
            End If

            If Not IsDBNull(dtr("Manufacturer")) Then
                strManufacturer = dtr("Manufacturer")
            Else
                strManufacturer = ""
            End If

            If Not IsDBNull(dtr("Name")) Then
                strName = dtr("Name")
            Else
                strName = ""
            End If

            If Not IsDBNull(dtr("Version")) Then
                strVersion = dtr("Version")
            Else
                strVersion = ""
            End If

            If Not IsDBNull(dtr("CurrentClockSpeed")) Then
                ' CurrentClockSpeed is kept as text, whatever the column type, because it is
                ' assigned to a String.
                strCurrentClockSpeed = dtr("CurrentClockSpeed")
            Else
                strCurrentClockSpeed = ""
            End If


            ' Goes through the public property to the shared collection; the public Add overload
            ' builds the ProcessorDetail.
            ProcessorDetails.Add(strDeviceID, strManufacturer, strName, strVersion, strCurrentClockSpeed)

        Loop
        dtr.Close()


        ' Network rows are read in SeqNum order, one NetworkDetail per row.
        strSQL = "SELECT DefaultIPGateway, IPAddress, IPSubnet, MACAddress, DHCPServer, DHCPEnabled FROM tbl_IxvadorAssets_Computer_Network_Data WHERE AssetID = " & intAssetID.ToString & " ORDER BY SeqNum"

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        Do While dtr.Read()

            Dim DefaultIPGateway As String
            Dim IPAddress As String
            Dim IPSubnet As String
            Dim MACAddress As String
            Dim DHCPServer As String
            Dim DHCPEnabled As Integer

            If Not IsDBNull(dtr("DefaultIPGateway")) Then
                DefaultIPGateway = dtr("DefaultIPGateway")
            Else
                DefaultIPGateway = ""
            End If

            If Not IsDBNull(dtr("IPAddress")) Then
                IPAddress = dtr("IPAddress")
            Else
                IPAddress = ""
            End If


            If Not IsDBNull(dtr("IPSubnet")) Then
                IPSubnet = dtr("IPSubnet")
            Else
                IPSubnet = ""
            End If


            If Not IsDBNull(dtr("MACAddress")) Then
                MACAddress = dtr("MACAddress")
            Else
                MACAddress = ""
            End If


            If Not IsDBNull(dtr("DHCPServer")) Then
                DHCPServer = dtr("DHCPServer")
            Else
                DHCPServer = ""
            End If

            ' DHCPEnabled is carried as an Integer, and 0 stands in for NULL, so 0 cannot be told
            ' apart from a missing value.
            If Not IsDBNull(dtr("DHCPEnabled")) Then
                DHCPEnabled = dtr("DHCPEnabled")
            Else
                DHCPEnabled = 0
            End If

            NetworkDetails.Add(DefaultIPGateway, IPAddress, IPSubnet, MACAddress, DHCPServer, DHCPEnabled)

        Loop

        dtr.Close()

        ' Antivirus rows are read in SeqNum order. A NULL flag counts as False and a NULL name as
        ' an empty string.
        strSQL = "SELECT DisplayName, IsEnabled, IsUpToDate FROM tbl_IxvadorAssets_Computer_AntiVirus WHERE AssetID = " & intAssetID.ToString & " ORDER BY SeqNum"

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)
        Do While dtr.Read()

            Dim strDisplayName As String = String.Empty
            Dim blnIsEnabled As Boolean = False
            Dim blnIsUpToDate As Boolean = False

            If Not IsDBNull(dtr("DisplayName")) Then
                strDisplayName = dtr("DisplayName")
            Else
                strDisplayName = ""
            End If

            If Not IsDBNull(dtr("IsEnabled")) Then
                ' The column value is converted implicitly to Boolean; a numeric 0 gives False and
                ' any other number gives True.
                blnIsEnabled = dtr("IsEnabled")
            Else
                blnIsEnabled = False
            End If


            If Not IsDBNull(dtr("IsUpToDate")) Then
                blnIsUpToDate = dtr("IsUpToDate")
            Else
                blnIsUpToDate = False
            End If

            AntiVirusDetails.Add(strDisplayName, blnIsEnabled, blnIsUpToDate)

        Loop

        dtr.Close()

        ' Physical disks in SeqNum order. Size is converted from bytes to MB like memory, and NULL
        ' becomes 0.
        strSQL = "SELECT DeviceID, Model, InterfaceType, Size FROM tbl_IxvadorAssets_Computer_Disk_Data " & _
            "WHERE AssetID = " & intAssetID.ToString & " ORDER BY SeqNum"

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        Do While dtr.Read()

            Dim strDeviceID, strModel, strInterfaceType As String
            Dim intSize As Int64

            If Not IsDBNull(dtr("DeviceID")) Then
                strDeviceID = dtr("DeviceID")
            Else
                strDeviceID = ""
            End If

            If Not IsDBNull(dtr("Model")) Then
                strModel = dtr("Model")
            Else
                strModel = ""
            End If


            If Not IsDBNull(dtr("InterfaceType")) Then
                strInterfaceType = dtr("InterfaceType")
            Else
                strInterfaceType = ""
            End If

            If Not IsDBNull(dtr("Size")) Then
                ' Rounded to the nearest MB; for example 500107862016 bytes gives 476940 MB.
                intSize = CLng(dtr("Size")) / 1024 / 1024
            Else
                intSize = 0
            End If


            DiskDetails.Add(strDeviceID, strModel, strInterfaceType, intSize)

        Loop

        dtr.Close()

        ' Logical disks: Size and FreeSpace are each converted to MB first, and the percentage is
        ' then derived from those rounded values.
        strSQL = "SELECT Name, Size, FreeSpace FROM tbl_IxvadorAssets_Computer_LogicalDisk_Data " & _
            "WHERE AssetID = " & intAssetID.ToString & " ORDER BY SeqNum"

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        Do While dtr.Read()

            Dim strName As String
            Dim intSize, intFreeSpace As Int64
            Dim dblPercentFreeSpace As Double

            If Not IsDBNull(dtr("Name")) Then
                strName = dtr("Name")
            Else
                strName = ""
            End If


            If Not IsDBNull(dtr("Size")) Then
                intSize = CLng(dtr("Size")) / 1024 / 1024
            Else
                intSize = 0
            End If

            If Not IsDBNull(dtr("FreeSpace")) Then
                intFreeSpace = CLng(dtr("FreeSpace")) / 1024 / 1024
            Else
                intFreeSpace = 0
            End If

            ' The guard covers a zero or NULL size, which would otherwise divide by zero and give
            ' Infinity or NaN. Such disks report 0 percent.
            If intSize > 0 Then
                ' Floored, never rounded up. Size 1000 and free 333 gives 33.3, stored as 33; size
                ' 476837 and free 119209 gives 24.99995, stored as 24.
                dblPercentFreeSpace = Math.Floor(intFreeSpace / intSize * 100)
            Else
                dblPercentFreeSpace = 0
            End If

            LogicalDiskDetails.Add(strName, intSize, intFreeSpace, dblPercentFreeSpace)

        Loop

        dtr.Close()


        ' Video controllers in SeqNum order. AdapterRAM is converted from bytes to MB, and the
        ' resolution and refresh values are stored as they are, with NULL as 0.
        strSQL = "SELECT Description, VideoModeDescription, AdapterRAM, CurrentHorizontalResolution, " & _
            "CurrentRefreshRate, CurrentVerticalResolution FROM tbl_IxvadorAssets_Computer_Video_Controller_Data " & _
            "WHERE AssetID = " & intAssetID.ToString & " ORDER BY SeqNum"

        dtr = myDB.ExecuteReader(CommandType.Text, strSQL)

        Do While dtr.Read()
            Dim strDescription As String
            Dim strVideoModeDescription As String
            Dim intAdapterRam As Integer
            Dim intCurrentHorizontalResolution, _
            intCurrentVerticalResolution, intCurrentRefreshRate As Integer

            If Not IsDBNull(dtr("Description")) Then
                strDescription = dtr("Description")
            Else
                strDescription = ""
            End If

            If Not IsDBNull(dtr("VideoModeDescription")) Then
                strVideoModeDescription = dtr("VideoModeDescription")
            Else
                strVideoModeDescription = ""
            End If


            If Not IsDBNull(dtr("AdapterRAM")) Then
                ' Stored as whole megabytes in an Integer; for example 268435456 bytes gives 256.
                intAdapterRam = (CLng(dtr("AdapterRAM")) / 1024 / 1024)
            Else
                intAdapterRam = 0
            End If

            If Not IsDBNull(dtr("CurrentHorizontalResolution")) Then
                intCurrentHorizontalResolution = dtr("CurrentHorizontalResolution")
            Else
                intCurrentHorizontalResolution = 0
            End If

            If Not IsDBNull(dtr("CurrentVerticalResolution")) Then
                intCurrentVerticalResolution = dtr("CurrentVerticalResolution")
            Else
                intCurrentVerticalResolution = 0
            End If

            If Not IsDBNull(dtr("CurrentRefreshRate")) Then
                intCurrentRefreshRate = dtr("CurrentRefreshRate")
            Else
                intCurrentRefreshRate = 0
            End If


            ' Adds one VideoDetail per row, passing values in the order the VideoDetail
            ' constructor expects, horizontal before vertical before refresh rate.
            VideoDetails.Add(strDescription, strVideoModeDescription, intAdapterRam, _
                             intCurrentHorizontalResolution, intCurrentVerticalResolution, intCurrentRefreshRate)

        Loop

        dtr.Close()

        dtr = Nothing
        myDB = Nothing

        ' Reflects only whether the system-data query returned a row, not whether any other table
        ' had data.
        Return blnRetVal

    End Function


    ''' <summary>
    ''' Typed wrapper over CollectionBase's internal list. New items can only be created through the
    ''' public field-based Add; Insert and the Item setter accept prebuilt ProcessorDetail objects.
    ''' </summary>
    Public Class ProcessorDetailsCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Private so that outside code adds by field values. It appends at the end, so the
        ''' position of an item equals the order of Add calls.
        ''' </summary>
        Private Sub Add(ByVal pd As ProcessorDetail)
            List.Add(pd)
        End Sub

        Public Sub Add(ByVal DeviceID As String, ByVal Manufacturer As String, ByVal Name As String, ByVal Version As String, ByVal CurrentClockSpeed As String)

            Add(New ProcessorDetail(DeviceID, Manufacturer, Name, Version, CurrentClockSpeed))

        End Sub

        ''' <summary>
        ''' Valid indexes are 0 to Count-1. With Count = 3, Remove(3) or Remove(-1) throws a plain
        ''' Exception instead of the list's own error.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            'Check to see whether the index is valid.
            If Not (index > Count - 1 Or index < 0) Then
                List.RemoveAt(index)

            Else
                Throw New Exception("Index out of bounds")
            End If

        End Sub

        ''' <summary>
        ''' No local bounds check. CollectionBase's List accepts 0 to Count inclusive, so
        ''' Insert(Count, x) appends and anything else out of range makes the list throw.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal pd As ProcessorDetail)

            List.Insert(index, pd)

        End Sub

        ''' <summary>
        ''' Casts the stored object back to ProcessorDetail. An out-of-range index is rejected by
        ''' the underlying list.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As ProcessorDetail

            Get
                Return CType(List(index), ProcessorDetail)

            End Get
            Set(ByVal value As ProcessorDetail)
                List(index) = value

            End Set
        End Property

    End Class
    ''' <summary>
    ''' Same pattern as ProcessorDetailsCollection, for NetworkDetail items: a private typed Add, a
    ''' public Add by fields, a bounds-checked Remove and an unchecked Insert.
    ''' </summary>
    Public Class NetworkDetailsCollection
        Inherits CollectionBase

        Private Sub Add(ByVal nd As NetworkDetail)
            List.Add(nd)
        End Sub

        ''' <summary>
        ''' Used by Get_Details once per network row; the DHCPEnabled Integer is passed through
        ''' unchanged.
        ''' </summary>
        Public Sub Add(ByVal DefaultIPGateway As String, ByVal IPAddress As String, ByVal IPSubnet As String, ByVal MACAddress As String, ByVal DHCPServer As String, ByVal DHCPEnabled As Integer)

            Add(New NetworkDetail(DefaultIPGateway, IPAddress, IPSubnet, MACAddress, DHCPServer, DHCPEnabled))

        End Sub

        ''' <summary>
        ''' Throws a plain Exception for any index outside 0 to Count-1.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            'Check to see whether the index is valid.
            If Not (index > Count - 1 Or index < 0) Then
                List.RemoveAt(index)

            Else
                Throw New Exception("Index out of bounds")
            End If

        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal nd As NetworkDetail)

            List.Insert(index, nd)

        End Sub

        Default Public Property Item(ByVal index As Integer) As NetworkDetail

            Get
                Return CType(List(index), NetworkDetail)

            End Get
            Set(ByVal value As NetworkDetail)
                List(index) = value

            End Set
        End Property

    End Class
    ''' <summary>
    ''' Same pattern for DiskDetail items; Size is expected in MB, as Get_Details supplies it.
    ''' </summary>
    Public Class DiskDetailsCollection
        Inherits CollectionBase

        Private Sub Add(ByVal dd As DiskDetail)
            List.Add(dd)
        End Sub

        Public Sub Add(ByVal DeviceID As String, ByVal Model As String, ByVal InterfaceType As String, ByVal Size As Int64)

            Add(New DiskDetail(DeviceID, Model, InterfaceType, Size))

        End Sub

        ''' <summary>
        ''' Throws a plain Exception for any index outside 0 to Count-1.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            'Check to see whether the index is valid.
            If Not (index > Count - 1 Or index < 0) Then
                List.RemoveAt(index)

            Else
                Throw New Exception("Index out of bounds")
            End If

        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal dd As DiskDetail)

            List.Insert(index, dd)

        End Sub

        Default Public Property Item(ByVal index As Integer) As DiskDetail

            Get
                Return CType(List(index), DiskDetail)

            End Get
            Set(ByVal value As DiskDetail)
                List(index) = value

            End Set
        End Property

    End Class
    ''' <summary>
    ''' Same pattern for LogicalDiskDetail items. The caller supplies PercentFreeSpace already
    ''' computed; the collection does not derive it from Size and FreeSpace.
    ''' </summary>
    Public Class LogicalDiskDetailsCollection
        Inherits CollectionBase

        Private Sub Add(ByVal dd As LogicalDiskDetail)
            List.Add(dd)
        End Sub

        Public Sub Add(ByVal Name As String, ByVal Size As Int64, ByVal FreeSpace As Int64, ByVal PercentFreeSpace As Double)

            Add(New LogicalDiskDetail(Name, Size, FreeSpace, PercentFreeSpace))

        End Sub

        ''' <summary>
        ''' Throws a plain Exception for any index outside 0 to Count-1.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            'Check to see whether the index is valid.
            If Not (index > Count - 1 Or index < 0) Then
                List.RemoveAt(index)

            Else
                Throw New Exception("Index out of bounds")
            End If

        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal dd As LogicalDiskDetail)

            List.Insert(index, dd)

        End Sub

        Default Public Property Item(ByVal index As Integer) As LogicalDiskDetail

            Get
                Return CType(List(index), LogicalDiskDetail)

            End Get
            Set(ByVal value As LogicalDiskDetail)
                List(index) = value

            End Set
        End Property

    End Class
    ''' <summary>
    ''' Same pattern for AntiVirusDetail items, one per antivirus row.
    ''' </summary>
    Public Class AntiVirusDetailsCollection
        Inherits CollectionBase

        Private Sub Add(ByVal dd As AntiVirusDetail)
            List.Add(dd)
        End Sub

        Public Sub Add(ByVal DisplayName As String, ByVal IsEnabled As Boolean, ByVal IsUpToDate As Boolean)

            Add(New AntiVirusDetail(DisplayName, IsEnabled, IsUpToDate))

        End Sub

        ''' <summary>
        ''' Throws a plain Exception for any index outside 0 to Count-1.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            'Check to see whether the index is valid.
            If Not (index > Count - 1 Or index < 0) Then
                List.RemoveAt(index)

            Else
                Throw New Exception("Index out of bounds")
            End If

        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal avd As AntiVirusDetail)

            List.Insert(index, avd)

        End Sub

        Default Public Property Item(ByVal index As Integer) As AntiVirusDetail

            Get
                Return CType(List(index), AntiVirusDetail)

            End Get
            Set(ByVal value As AntiVirusDetail)
                List(index) = value

            End Set
        End Property

    End Class
    ''' <summary>
    ''' Same pattern for VideoDetail items. AdapterRAM is expected in whole MB.
    ''' </summary>
    Public Class VideoDetailsCollection
        Inherits CollectionBase

        Private Sub Add(ByVal vd As VideoDetail)
            List.Add(vd)
        End Sub

        Public Sub Add(ByVal Description As String, ByVal VideoModeDescription As String, ByVal AdapterRAM As Integer, ByVal CurrentHorizontalResolution As Integer, ByVal CurrentVerticalResolution As Integer, ByVal CurrentRefreshRate As Integer)

            Add(New VideoDetail(Description, VideoModeDescription, AdapterRAM, CurrentHorizontalResolution, _
                                CurrentVerticalResolution, CurrentRefreshRate))

        End Sub

        ''' <summary>
        ''' Throws a plain Exception for any index outside 0 to Count-1.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            'Check to see whether the index is valid.
            If Not (index > Count - 1 Or index < 0) Then
                List.RemoveAt(index)

            Else
                Throw New Exception("Index out of bounds")
            End If

        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal vd As VideoDetail)

            List.Insert(index, vd)

        End Sub

        Default Public Property Item(ByVal index As Integer) As VideoDetail

            Get
                Return CType(List(index), VideoDetail)

            End Get
            Set(ByVal value As VideoDetail)
                List(index) = value

            End Set
        End Property

    End Class

    ''' <summary>
    ''' Plain value holder for one processor row. Every property is read-write, and the constructor
    ''' assigns through the properties.
    ''' </summary>
    Public Class ProcessorDetail
        Private strDeviceID As String
        Private strManufacturer As String
        Private strName As String
        Private strVersion As String
        Private strCurrentClockSpeed As String


        Public Property DeviceID() As String
            Get
                Return strDeviceID
            End Get
            Set(ByVal Value As String)
                strDeviceID = Value
            End Set
        End Property

        Public Property Manufacturer() As String
            Get
                Return strManufacturer
            End Get
            Set(ByVal Value As String)
                strManufacturer = Value
            End Set
        End Property


        Public Property Name() As String
            Get
                Return strName
            End Get
            Set(ByVal Value As String)
                strName = Value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return strVersion
            End Get
            Set(ByVal Value As String)
                strVersion = Value
            End Set
        End Property

        Public Property CurrentClockSpeed() As String
            Get
                Return strCurrentClockSpeed
            End Get
            Set(ByVal Value As String)
                strCurrentClockSpeed = Value
            End Set
        End Property

        'The New methods for the ProcessorDetail class
        Public Sub New(ByVal DeviceID As String, ByVal Manufacturer As String, ByVal Name As String, ByVal Version As String, ByVal CurrentClockSpeed As String)
            Me.DeviceID = DeviceID
            Me.Manufacturer = Manufacturer
            Me.Name = Name
            Me.Version = Version
            Me.CurrentClockSpeed = CurrentClockSpeed

        End Sub


    End Class

    ''' <summary>
    ''' Value holder for one network adapter row. Addresses are kept as the strings read from the
    ''' database, with no parsing.
    ''' </summary>
    Public Class NetworkDetail
        Private strDefaultIPGateway As String
        Private strIPAddress As String
        Private strIPSubnet As String
        Private strMACAddress As String
        Private strDHCPServer As String
        ''' <summary>
        ''' Holds the DHCPEnabled column as read, with 0 where the column was NULL.
        ''' </summary>
        Private intDHCPEnabled As Integer

        Public Property DefaultIPGateway() As String
            Get
                Return strDefaultIPGateway
            End Get
            Set(ByVal Value As String)
                strDefaultIPGateway = Value
            End Set
        End Property


        Public Property IPAddress() As String
            Get
                Return strIPAddress
            End Get
            Set(ByVal Value As String)
                strIPAddress = Value
            End Set
        End Property

        Public Property IPSubnet() As String
            Get
                Return strIPSubnet
            End Get
            Set(ByVal Value As String)
                strIPSubnet = Value
            End Set
        End Property

        Public Property MACAddress() As String
            Get
                Return strMACAddress
            End Get
            Set(ByVal Value As String)
                strMACAddress = Value
            End Set
        End Property

        Public Property DHCPServer() As String
            Get
                Return strDHCPServer
            End Get
            Set(ByVal Value As String)
                strDHCPServer = Value
            End Set
        End Property

        Public Property DHCPEnabled() As Integer
            Get
                Return intDHCPEnabled
            End Get
            Set(ByVal Value As Integer)
                intDHCPEnabled = Value
            End Set
        End Property

        Public Sub New(ByVal DefaultIPGateway As String, ByVal IPAddress As String, ByVal IPSubnet As String, ByVal MACAddress As String, ByVal DHCPServer As String, ByVal DHCPEnabled As Integer)
            Me.DefaultIPGateway = DefaultIPGateway
            Me.IPAddress = IPAddress
            Me.IPSubnet = IPSubnet
            Me.MACAddress = MACAddress
            Me.DHCPServer = DHCPServer
            Me.DHCPEnabled = DHCPEnabled
        End Sub
    End Class

    ''' <summary>
    ''' Value holder for one physical disk row, with Size in megabytes.
    ''' </summary>
    Public Class DiskDetail
        Private strDeviceID As String
        Private strModel As String
        Private strInterfaceType As String
        Private intSize As Int64

        Public Property DeviceID() As String
            Get
                Return strDeviceID
            End Get
            Set(ByVal Value As String)
                strDeviceID = Value
            End Set
        End Property


        Public Property Model() As String
            Get
                Return strModel
            End Get
            Set(ByVal Value As String)
                strModel = Value
            End Set
        End Property

        Public Property InterfaceType() As String
            Get
                Return strInterfaceType
            End Get
            Set(ByVal Value As String)
                strInterfaceType = Value
            End Set
        End Property

        Public Property Size() As Int64
            Get
                Return intSize
            End Get
            Set(ByVal Value As Int64)
                intSize = Value
            End Set
        End Property

        Public Sub New(ByVal DeviceID As String, ByVal Model As String, ByVal InterfaceType As String, ByVal Size As Int64)
            Me.DeviceID = DeviceID
            Me.Model = Model
            Me.InterfaceType = InterfaceType
            Me.Size = Size

        End Sub

    End Class
    ''' <summary>
    ''' Value holder for one logical disk row. PercentFreeSpace is stored as given and is not
    ''' recomputed when Size or FreeSpace is later set.
    ''' </summary>
    Public Class LogicalDiskDetail
        Private strName As String
        Private intSize As Int64
        Private intFreeSpace As Int64
        ''' <summary>
        ''' A whole-number percentage held in a Double, floored by Get_Details, for example 33
        ''' rather than 33.3.
        ''' </summary>
        Private dblPercentFreeSpace As Double

        Public Property Name() As String
            Get
                Return strName
            End Get
            Set(ByVal Value As String)
                strName = Value
            End Set
        End Property

        Public Property Size() As Integer
            Get
                Return intSize
            End Get
            Set(ByVal Value As Integer)
                intSize = Value
            End Set
        End Property

        Public Property FreeSpace() As Integer
            Get
                Return intFreeSpace
            End Get
            Set(ByVal Value As Integer)
                intFreeSpace = Value
            End Set
        End Property

        Public Property PercentFreeSpace() As Double
            Get
                Return dblPercentFreeSpace
            End Get
            Set(ByVal Value As Double)
                dblPercentFreeSpace = Value
            End Set
        End Property

        Public Sub New(ByVal Name As String, ByVal Size As Int64, ByVal FreeSpace As Int64, ByVal PercentFreeSpace As Double)
            Me.Name = Name
            Me.Size = Size
            Me.FreeSpace = FreeSpace
            Me.PercentFreeSpace = PercentFreeSpace


        End Sub

    End Class

    ''' <summary>
    ''' Value holder for one antivirus product. A NULL flag in the source row arrives here as False.
    ''' </summary>
    Public Class AntiVirusDetail
        Private strDisplayName As String
        Private blnIsEnabled As Boolean
        Private blnIsUpToDate As Boolean

        Public Property DisplayName() As String
            Get
                Return strDisplayName
            End Get
            Set(ByVal Value As String)
                strDisplayName = Value
            End Set
        End Property


        Public Property IsEnabled() As Boolean
            Get
                Return blnIsEnabled
            End Get
            Set(ByVal Value As Boolean)
                blnIsEnabled = Value
            End Set
        End Property

        Public Property IsUpToDate() As Boolean
            Get
                Return blnIsUpToDate
            End Get
            Set(ByVal Value As Boolean)
                blnIsUpToDate = Value
            End Set
        End Property

        Public Sub New(ByVal DisplayName As String, ByVal IsEnabled As Boolean, ByVal IsUpToDate As Boolean)
            Me.DisplayName = DisplayName
            Me.IsEnabled = IsEnabled
            Me.IsUpToDate = IsUpToDate


        End Sub

    End Class

    ''' <summary>
    ''' Value holder for one video controller row. The resolutions and refresh rate are copied from
    ''' the database unchanged.
    ''' </summary>
    Public Class VideoDetail
        Private strDescription As String
        Private strVideoModeDescription As String
        ''' <summary>
        ''' Megabytes, already rounded by Get_Details, with 0 where the source column was NULL.
        ''' </summary>
        Private intAdapterRAM As Integer
        Private intCurrentHorizontalResolution As Integer
        Private intCurrentVerticalResolution As Integer
        Private intCurrentRefreshRate As Integer

        Public Property Description() As String
            Get
                Return strDescription
            End Get
            Set(ByVal Value As String)
                strDescription = Value
            End Set
        End Property


        Public Property VideoModeDescription() As String
            Get
                Return strVideoModeDescription
            End Get
            Set(ByVal Value As String)
                strVideoModeDescription = Value
            End Set
        End Property

        Public Property AdapterRAM() As Integer
            Get
                Return intAdapterRAM
            End Get
            Set(ByVal Value As Integer)
                intAdapterRAM = Value
            End Set
        End Property

        Public Property CurrentHorizontalResolution() As Integer
            Get
                Return intCurrentHorizontalResolution
            End Get
            Set(ByVal Value As Integer)
                intCurrentHorizontalResolution = Value
            End Set
        End Property

        Public Property CurrentVerticalResolution() As Integer
            Get
                Return intCurrentVerticalResolution
            End Get
            Set(ByVal Value As Integer)
                intCurrentVerticalResolution = Value
            End Set
        End Property


        Public Property CurrentRefreshRate() As Integer
            Get
                Return intCurrentRefreshRate
            End Get
            Set(ByVal Value As Integer)
                intCurrentRefreshRate = Value
            End Set
        End Property


        Public Sub New(ByVal Description As String, ByVal VideoModeDescription As String, ByVal AdapterRAM As Integer, _
                       ByVal CurrentHorizontalResolution As Integer, ByVal CurrentVerticalResolution As Integer, ByVal CurrentRefreshRate As Integer)

            Me.Description = Description
            Me.VideoModeDescription = VideoModeDescription
            Me.AdapterRAM = AdapterRAM
            Me.CurrentHorizontalResolution = CurrentHorizontalResolution
            Me.CurrentVerticalResolution = CurrentVerticalResolution
            Me.CurrentRefreshRate = CurrentRefreshRate

        End Sub

    End Class


End Class
