Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Hardware of one computer from the SMS hardware inventory (the SMS site tables beside SoftwareProduct
''' and SoftwareInventory, keyed by MachineID = the asset's SMSID): name, memory, sound card and last
''' user from Computer_System_DATA, PC_Memory_DATA and Sound_Devices_DATA; processors, network
''' adapters, disks and video controllers as tables for the asset page's grids. ConnectionString and
''' MachineID must be set before Get_Details.
''' </summary>
Public Class VersaAsset_SMS_PC_Details

    Public Property ConnectionString As String
    Public Property MachineID As Integer

    Public ReadOnly Property ComputerNumber As String = ""
    Public ReadOnly Property LastLoggedOnUsername As String = ""
    Public ReadOnly Property SoundCard As String = ""
    ''' <summary>Total physical memory in MB (SMS records it in KB).</summary>
    Public ReadOnly Property PhysicalMemory As Double
    Public ReadOnly Property ProcessorDetails As DataTable
    Public ReadOnly Property NetworkDetails As DataTable
    Public ReadOnly Property DiskDetails As DataTable
    Public ReadOnly Property VideoDetails As DataTable

    Public Sub Get_Details()
        Dim oDB As New SqlDatabase(ConnectionString)

        Using dr As IDataReader = oDB.ExecuteReader(MachineCommand(oDB, "SELECT Name0, UserName0 FROM Computer_System_DATA WHERE MachineID = @MachineID"))
            If dr.Read Then
                If Not IsDBNull(dr("Name0")) Then _ComputerNumber = CStr(dr("Name0"))
                If Not IsDBNull(dr("UserName0")) Then _LastLoggedOnUsername = CStr(dr("UserName0"))
            End If
        End Using
        Using dr As IDataReader = oDB.ExecuteReader(MachineCommand(oDB, "SELECT TotalPhysicalMemory0 FROM PC_Memory_DATA WHERE MachineID = @MachineID"))
            If dr.Read AndAlso Not IsDBNull(dr("TotalPhysicalMemory0")) Then _PhysicalMemory = CDbl(dr("TotalPhysicalMemory0")) / 1024
        End Using
        Using dr As IDataReader = oDB.ExecuteReader(MachineCommand(oDB, "SELECT Name0 FROM Sound_Devices_DATA WHERE MachineID = @MachineID"))
            If dr.Read AndAlso Not IsDBNull(dr("Name0")) Then _SoundCard = CStr(dr("Name0"))
        End Using

        _ProcessorDetails = ReadTable(oDB, "SELECT DeviceID0 AS DeviceID, Manufacturer0 AS Manufacturer, Name0 AS Name, Version0 AS Version, CurrentClockSpeed0 AS CurrentClockSpeed FROM Processor_DATA WHERE MachineID = @MachineID ORDER BY DeviceID0")
        _NetworkDetails = ReadTable(oDB, "SELECT DefaultIPGateway0 AS DefaultIPGateway, IPAddress0 AS IPAddress, IPSubnet0 AS IPSubnet, MACAddress0 AS MACAddress, DHCPServer0 AS DHCPServer, DHCPEnabled0 AS DHCPEnabled FROM Network_DATA WHERE MachineID = @MachineID AND IPAddress0 IS NOT NULL")
        _DiskDetails = ReadTable(oDB, "SELECT DeviceID0 AS DeviceID, Model0 AS Model, InterfaceType0 AS InterfaceType, Size0 AS Size FROM Disk_DATA WHERE MachineID = @MachineID ORDER BY DeviceID0")
        _VideoDetails = ReadTable(oDB, "SELECT Name0 AS Name, VideoProcessor0 AS VideoProcessor, AdapterRAM0 AS AdapterRAM, CurrentHorizontalResolution0 AS CurrentHorizontalResolution, CurrentVerticalResolution0 AS CurrentVerticalResolution, CurrentRefreshRate0 AS CurrentRefreshRate FROM Video_Controller_DATA WHERE MachineID = @MachineID")
    End Sub

    Private Function MachineCommand(ByVal oDB As SqlDatabase, ByVal strSQL As String) As System.Data.Common.DbCommand
        Dim oCmd As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmd, "@MachineID", DbType.Int32, MachineID)
        Return oCmd
    End Function

    Private Function ReadTable(ByVal oDB As SqlDatabase, ByVal strSQL As String) As DataTable
        Return oDB.ExecuteDataSet(MachineCommand(oDB, strSQL)).Tables(0)
    End Function

End Class
