Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' The hardware of one computer as Microsoft SMS inventoried it (asset module 1, VersaAsset_SMS_PC):
''' the SMS hardware inventory tables (Computer_System_DATA, PC_Memory_DATA, Sound_Devices_DATA,
''' Processor_DATA, Network_DATA, Disk_DATA, Video_Controller_DATA) read for the SMS machine MachineID
''' (the asset's SMSID), through the same connection as the SMS software inventory (SoftwareProduct,
''' SoftwareInventory). The agent-scanned computers' counterpart is IxvadorAsset_Agent_PC_Details.
''' The lists are tables for the asset page's grids, one row per device in the order SMS numbered them.
''' </summary>
Public Class VersaAsset_SMS_PC_Details

    Private strConnectionString As String
    Private intMachineID As Integer
    Private strComputerNumber As String = ""
    Private strLastLoggedOnUsername As String = ""
    Private strSoundCard As String = ""
    Private dblPhysicalMemory As Double
    Private dtProcessorDetails As New DataTable("Processors")
    Private dtNetworkDetails As New DataTable("Network")
    Private dtDiskDetails As New DataTable("Disks")
    Private dtVideoDetails As New DataTable("Video")

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal value As String)
            strConnectionString = value
        End Set
    End Property

    ''' <summary>The SMS machine (ResourceID / ClientId) whose inventory Get_Details reads.</summary>
    Public Property MachineID() As Integer
        Get
            Return intMachineID
        End Get
        Set(ByVal value As Integer)
            intMachineID = value
        End Set
    End Property

    Public ReadOnly Property ComputerNumber() As String
        Get
            Return strComputerNumber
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

    ''' <summary>In megabytes (SMS keeps the total physical memory in kilobytes).</summary>
    Public ReadOnly Property PhysicalMemory() As Double
        Get
            Return dblPhysicalMemory
        End Get
    End Property

    ''' <summary>DeviceID, Manufacturer, Name, Version, CurrentClockSpeed.</summary>
    Public ReadOnly Property ProcessorDetails() As DataTable
        Get
            Return dtProcessorDetails
        End Get
    End Property

    ''' <summary>DefaultIPGateway, IPAddress, IPSubnet, MACAddress, DHCPServer, DHCPEnabled.</summary>
    Public ReadOnly Property NetworkDetails() As DataTable
        Get
            Return dtNetworkDetails
        End Get
    End Property

    ''' <summary>DeviceID, Model, InterfaceType, Size (megabytes).</summary>
    Public ReadOnly Property DiskDetails() As DataTable
        Get
            Return dtDiskDetails
        End Get
    End Property

    ''' <summary>Description, VideoModeDescription, AdapterRAM, CurrentHorizontalResolution, CurrentVerticalResolution, CurrentRefreshRate.</summary>
    Public ReadOnly Property VideoDetails() As DataTable
        Get
            Return dtVideoDetails
        End Get
    End Property

    ''' <summary>
    ''' Reads the machine's inventory. True when SMS holds a computer system row for MachineID; the
    ''' lists are read afresh either way (empty for a machine SMS does not know).
    ''' </summary>
    Public Function Get_Details() As Boolean
        Dim blnRetVal As Boolean = False
        Dim myDB As New SqlDatabase(strConnectionString)

        Using dtr As IDataReader = myDB.ExecuteReader(MachineCommand(myDB, "SELECT Name0, UserName0 FROM Computer_System_DATA WHERE MachineID = @MachineID"))
            If dtr.Read() Then
                blnRetVal = True
                If Not IsDBNull(dtr("Name0")) Then strComputerNumber = CStr(dtr("Name0"))
                If Not IsDBNull(dtr("UserName0")) Then strLastLoggedOnUsername = CStr(dtr("UserName0"))
            End If
        End Using

        Using dtr As IDataReader = myDB.ExecuteReader(MachineCommand(myDB, "SELECT TotalPhysicalMemory0 FROM PC_Memory_DATA WHERE MachineID = @MachineID"))
            If dtr.Read() AndAlso Not IsDBNull(dtr("TotalPhysicalMemory0")) Then
                dblPhysicalMemory = CDbl(dtr("TotalPhysicalMemory0")) / 1024
            End If
        End Using

        Using dtr As IDataReader = myDB.ExecuteReader(MachineCommand(myDB, "SELECT ProductName0 FROM Sound_Devices_DATA WHERE MachineID = @MachineID ORDER BY GroupID"))
            If dtr.Read() AndAlso Not IsDBNull(dtr("ProductName0")) Then strSoundCard = CStr(dtr("ProductName0"))
        End Using

        dtProcessorDetails = ReadList(myDB, "SELECT DeviceID0 AS DeviceID, Manufacturer0 AS Manufacturer, Name0 AS Name, Version0 AS Version, CurrentClockSpeed0 AS CurrentClockSpeed " & _
            "FROM Processor_DATA WHERE MachineID = @MachineID ORDER BY GroupID", "Processors")
        dtNetworkDetails = ReadList(myDB, "SELECT DefaultIPGateway0 AS DefaultIPGateway, IPAddress0 AS IPAddress, IPSubnet0 AS IPSubnet, MACAddress0 AS MACAddress, DHCPServer0 AS DHCPServer, DHCPEnabled0 AS DHCPEnabled " & _
            "FROM Network_DATA WHERE MachineID = @MachineID ORDER BY GroupID", "Network")
        dtDiskDetails = ReadList(myDB, "SELECT DeviceID0 AS DeviceID, Model0 AS Model, InterfaceType0 AS InterfaceType, Size0 AS Size " & _
            "FROM Disk_DATA WHERE MachineID = @MachineID ORDER BY GroupID", "Disks")
        dtVideoDetails = ReadList(myDB, "SELECT Description0 AS Description, VideoModeDescription0 AS VideoModeDescription, AdapterRAM0 AS AdapterRAM, " & _
            "CurrentHorizontalResolution0 AS CurrentHorizontalResolution, CurrentVerticalResolution0 AS CurrentVerticalResolution, CurrentRefreshRate0 AS CurrentRefreshRate " & _
            "FROM Video_Controller_DATA WHERE MachineID = @MachineID ORDER BY GroupID", "Video")

        Return blnRetVal
    End Function

    Private Function MachineCommand(ByVal myDB As SqlDatabase, ByVal strSQL As String) As DbCommand
        Dim oCmd As DbCommand = myDB.GetSqlStringCommand(strSQL)
        myDB.AddInParameter(oCmd, "@MachineID", DbType.Int32, intMachineID)
        Return oCmd
    End Function

    Private Function ReadList(ByVal myDB As SqlDatabase, ByVal strSQL As String, ByVal strTableName As String) As DataTable
        Dim dt As DataTable = myDB.ExecuteDataSet(MachineCommand(myDB, strSQL)).Tables(0)
        dt.TableName = strTableName
        Return dt
    End Function

End Class
