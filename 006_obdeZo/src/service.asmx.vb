' Exposes SOAP web methods that take asset inventory values from a remote caller and write them to
' SQL Server, either directly or through library objects. Most methods follow one pattern: open a
' new connection from the configured connection string, call one stored procedure with each
' argument bound as a named parameter, then return either the procedure's scalar result or True.
' The component Save methods take an AssetID that they pass straight through, so the caller must
' have an ID before sending component data. The methods in the Assets region instead configure a
' SystemTools or VersaAssetDetails object with a connection string and let it do the work. Calls
' share no state other than the connection string field.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports AlreRen.belroLor
Imports System.Data
''' <summary>
''' With BasicProfile1_1 conformance declared, ASP.NET refuses to expose two web methods that share
''' a message name, so every public method here needs a distinct name unless MessageName is set.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class IxvadorAssets
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read from the "ConnectionString" entry when the instance is built, and ASP.NET builds a new
    ''' service instance for each request. If the entry is missing, ConnectionStrings returns
    ''' Nothing and ToString throws, so every web method fails before its own code runs.
    ''' </summary>
    Private connectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ToString

    <WebMethod()> _
    Public Function GetAssetID(ByVal SerialNumber As String) As Integer
        ' Any failure inside, including a failed connection, a missing procedure or a parse error,
        ' propagates to the caller. ASP.NET returns it as a SOAP fault rather than as a normal
        ' return value.
        Try
            Dim intResponse As Integer
            ' Each call opens its own connection. ADO.NET pooling reuses physical connections that
            ' have the same connection string, so opening one per call stays cheap.
            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                ' Because the command type is StoredProcedure, CommandText holds only the
                ' procedure name and SqlClient binds the parameters by name, not by position.
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_GetAssetIDBySerialNumber"
                ' AddWithValue infers the SQL type from the .NET value, so a String goes as
                ' nvarchar. If SerialNumber arrives as Nothing, the parameter is not sent at all,
                ' and the procedure then needs a default for it.
                cmd.Parameters.AddWithValue("@SerialNumber", SerialNumber)
                cn.Open()
                ' ExecuteScalar returns the first column of the first row. For example, a value of
                ' 42 becomes "42" and parses to 42. If no row comes back, the result is Nothing
                ' and ToString throws NullReferenceException. A database NULL becomes an empty
                ' string, which Integer.Parse rejects with FormatException.
                intResponse = Integer.Parse(cmd.ExecuteScalar.ToString)
                ' End Using disposes the connection again, and a second Dispose on an already
                ' disposed SqlConnection has no further effect.
                cn.Dispose()
                cmd.Dispose()
            End Using
            Return intResponse
        Catch ex As Exception
            ' Rethrowing hands the same exception object to the caller. Because it is rethrown
            ' with Throw ex and not plain Throw, the stack trace restarts at this line.
            Throw ex
        End Try

    End Function

    <WebMethod()> _
    Public Function SaveAgentScans(ByVal AssetID As Integer) As Boolean
        ' Uses the same per-call connection pattern as GetAssetID. The only input is the asset ID,
        ' which is sent as an int parameter.
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveAgentScans"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        ' Reached only when the procedure ran without an exception, so callers never receive
        ' False. Any failure shows up as a fault instead.
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveDisk(ByVal AssetID As Integer, _
                                     ByVal SeqNum As Integer, _
                                     ByVal Description As String, _
                                     ByVal DeviceID As String, _
                                     ByVal Index As Integer, _
                                     ByVal InterfaceType As String, _
                                     ByVal Manufacturer As String, _
                                     ByVal MediaType As String, _
                                     ByVal Partitions As Integer, _
                                     ByVal Size As String) As Boolean
        ' Sends one disk's details to the procedure. AssetID, SeqNum, Index and Partitions go as
        ' int, and the remaining arguments go as nvarchar.
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveDisk"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@SeqNum", SeqNum)
                cmd.Parameters.AddWithValue("@Description", Description)
                cmd.Parameters.AddWithValue("@DeviceID", DeviceID)
                cmd.Parameters.AddWithValue("@Index", Index)
                cmd.Parameters.AddWithValue("@InterfaceType", InterfaceType)
                cmd.Parameters.AddWithValue("@Manufacturer", Manufacturer)
                cmd.Parameters.AddWithValue("@MediaType", MediaType)
                cmd.Parameters.AddWithValue("@Partitions", Partitions)
                ' Size is sent as text, so any numeric conversion or validation of it is left to
                ' the procedure.
                cmd.Parameters.AddWithValue("@Size", Size)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveEnclosure(ByVal AssetID As Integer, _
                                     ByVal Manufacturer As String, _
                                     ByVal SerialNumber As String) As Boolean
        ' Only three values are sent here, and the same True-or-exception contract applies.
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveEnclosure"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@Manufacturer", Manufacturer)
                cmd.Parameters.AddWithValue("@SerialNumber", SerialNumber)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveMemory(ByVal AssetID As Integer, _
                                         ByVal TotalPageFileSpace As String, _
                                         ByVal TotalPhysicalMemory As String, _
                                         ByVal TotalVirtualMemory As String) As Boolean
        ' The three memory totals arrive as strings and are passed as nvarchar without parsing. A
        ' non-numeric value is therefore rejected by the procedure, if at all, and not here.
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveMemory"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@TotalPageFileSpace", TotalPageFileSpace)
                cmd.Parameters.AddWithValue("@TotalPhysicalMemory", TotalPhysicalMemory)
                cmd.Parameters.AddWithValue("@TotalVirtualMemory", TotalVirtualMemory)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function


    <WebMethod()> _
    Public Function SaveNetwork(ByVal AssetID As Integer, _
                                              ByVal SeqNum As Integer, _
                                              ByVal DefaultIPGateway As String, _
                                              ByVal DHCPEnabled As Boolean, _
                                              ByVal Index As Integer, _
                                              ByVal IPAddress As String, _
                                              ByVal IPSubnet As String, _
                                              ByVal MACAddress As String, _
                                              ByVal ServiceName As String, _
                                              ByVal DHCPServer As String) As Boolean
        ' Writes one network adapter's settings. Each argument maps to a parameter of the same
        ' name.
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveNetwork"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@SeqNum", SeqNum)
                cmd.Parameters.AddWithValue("@DefaultIPGateway", DefaultIPGateway)
                ' The Boolean is inferred as a SQL bit, so True is sent as 1 and False as 0.
                cmd.Parameters.AddWithValue("@DHCPEnabled", DHCPEnabled)
                cmd.Parameters.AddWithValue("@Index", Index)
                cmd.Parameters.AddWithValue("@IPAddress", IPAddress)
                cmd.Parameters.AddWithValue("@IPSubnet", IPSubnet)
                cmd.Parameters.AddWithValue("@MACAddress", MACAddress)
                cmd.Parameters.AddWithValue("@ServiceName", ServiceName)
                cmd.Parameters.AddWithValue("@DHCPServer", DHCPServer)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveProcessor(ByVal AssetID As Integer, _
                                     ByVal SeqNum As Integer, _
                                     ByVal CurrentClockSpeed As Integer, _
                                     ByVal DeviceID As String, _
                                     ByVal Family As Integer, _
                                     ByVal Manufacturer As String, _
                                     ByVal MaxClockSpeed As Integer, _
                                     ByVal Name As String, _
                                     ByVal Version As String, _
                                     ByVal ProcessorID As String, _
                                     ByVal ProcessorType As Integer, _
                                     ByVal Revision As Integer) As Boolean
        ' Forwards twelve processor values. The Integer arguments (clock speeds, Family,
        ' ProcessorType, Revision) go as int, and the identifying strings go as nvarchar.
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveProcessor"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@SeqNum", SeqNum)
                cmd.Parameters.AddWithValue("@CurrentClockSpeed", CurrentClockSpeed)
                cmd.Parameters.AddWithValue("@DeviceID", DeviceID)
                cmd.Parameters.AddWithValue("@Family", Family)
                cmd.Parameters.AddWithValue("@Manufacturer", Manufacturer)
                cmd.Parameters.AddWithValue("@MaxClockSpeed", MaxClockSpeed)
                cmd.Parameters.AddWithValue("@Name", Name)
                cmd.Parameters.AddWithValue("@Version", Version)
                cmd.Parameters.AddWithValue("@ProcessorID", ProcessorID)
                cmd.Parameters.AddWithValue("@ProcessorType", ProcessorType)
                cmd.Parameters.AddWithValue("@Revision", Revision)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveSystem(ByVal AssetID As Integer, _
                                          ByVal Description As String, _
                                          ByVal Domain As String, _
                                          ByVal Model As String, _
                                          ByVal Name As String, _
                                          ByVal Roles As String, _
                                          ByVal UserName As String, _
                                          ByVal Manufacturer As String, _
                                          ByVal NumberOfProcessors As Integer, _
                                          ByVal SystemType As String, _
                                          ByVal OSName As String) As Boolean
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                ' The procedure called here is the ComputerSystem one, whose name differs from the
                ' method name. Renaming either side requires changing this string.
                cmd.CommandText = "dbo.sp_versaAssets_SaveComputerSystem"
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@Description", Description)
                cmd.Parameters.AddWithValue("@Domain", Domain)
                cmd.Parameters.AddWithValue("@Model", Model)
                cmd.Parameters.AddWithValue("@Name", Name)
                ' Roles and UserName are single strings, so any list of roles must already be
                ' joined by the caller.
                cmd.Parameters.AddWithValue("@Roles", Roles)
                cmd.Parameters.AddWithValue("@UserName", UserName)
                cmd.Parameters.AddWithValue("@Manufacturer", Manufacturer)
                cmd.Parameters.AddWithValue("@NumberOfProcessors", NumberOfProcessors)
                cmd.Parameters.AddWithValue("@SystemType", SystemType)
                cmd.Parameters.AddWithValue("@OSName", OSName)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveVideo(ByVal AssetID As Integer, _
                                          ByVal SeqNum As Integer, _
                                          ByVal VideoProcessor As String, _
                                          ByVal AdapterRAM As Integer, _
                                          ByVal Name As String, _
                                          ByVal Description As String, _
                                          ByVal DeviceID As String, _
                                          ByVal VideoModeDescription As String, _
                                          ByVal DriverDate As String, _
                                          ByVal DriverVersion As String, _
                                          ByVal InstalledDisplayDrivers As String, _
                                          ByVal CurrentBitsPerPixel As Integer, _
                                          ByVal CurrentHorizontalResolution As Integer, _
                                          ByVal CurrentVerticalResolution As Integer, _
                                          ByVal CurrentRefreshRate As Integer) As Boolean
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveVideo"
                ' The parameters are added in a different order from the method signature. This
                ' has no effect, because SqlClient matches stored procedure parameters by name.
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@SeqNum", SeqNum)
                cmd.Parameters.AddWithValue("@VideoProcessor", VideoProcessor)
                cmd.Parameters.AddWithValue("@AdapterRAM", AdapterRAM)
                cmd.Parameters.AddWithValue("@Description", Description)
                cmd.Parameters.AddWithValue("@DeviceID", DeviceID)
                ' DriverDate stays a string here, unlike SaveSoftwareInventory, which parses its
                ' date argument before sending it.
                cmd.Parameters.AddWithValue("@DriverDate", DriverDate)
                cmd.Parameters.AddWithValue("@DriverVersion", DriverVersion)
                cmd.Parameters.AddWithValue("@InstalledDisplayDrivers", InstalledDisplayDrivers)
                cmd.Parameters.AddWithValue("@Name", Name)
                cmd.Parameters.AddWithValue("@VideoModeDescription", VideoModeDescription)
                cmd.Parameters.AddWithValue("@CurrentBitsPerPixel", CurrentBitsPerPixel)
                cmd.Parameters.AddWithValue("@CurrentHorizontalResolution", CurrentHorizontalResolution)
                cmd.Parameters.AddWithValue("@CurrentVerticalResolution", CurrentVerticalResolution)
                cmd.Parameters.AddWithValue("@CurrentRefreshRate", CurrentRefreshRate)
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function SaveSound(ByVal AssetID As Integer, _
                              ByVal SeqNum As Integer, _
                              ByVal Availability As String, _
                              ByVal Description As String, _
                              ByVal DeviceID As String, _
                              ByVal InstallDate As String, _
                              ByVal Manufacturer As String, _
                              ByVal Name As String, _
                              ByVal PNPDeviceID As String, _
                              ByVal ProductName As String, _
                              ByVal Status As String) As Boolean
        Try

            Using cn As New SqlClient.SqlConnection(connectionString)
                ' Here the command is also wrapped in Using, so it is disposed even when
                ' ExecuteNonQuery throws. The other methods dispose it only on the success path.
                Using cmd As New SqlClient.SqlCommand()
                    cmd.Connection = cn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "dbo.sp_versaAssets_SaveSound"
                    cmd.Parameters.AddWithValue("@AssetID", AssetID)
                    cmd.Parameters.AddWithValue("@SeqNum", SeqNum)
                    cmd.Parameters.AddWithValue("@Availability", Availability)
                    cmd.Parameters.AddWithValue("@Description", Description)
                    cmd.Parameters.AddWithValue("@DeviceID", DeviceID)
                    ' InstallDate is sent as text without parsing.
                    cmd.Parameters.AddWithValue("@InstallDate", InstallDate)
                    cmd.Parameters.AddWithValue("@Manufacturer", Manufacturer)
                    cmd.Parameters.AddWithValue("@Name", Name)
                    cmd.Parameters.AddWithValue("@PNPDeviceID", PNPDeviceID)
                    cmd.Parameters.AddWithValue("@ProductName", ProductName)
                    cmd.Parameters.AddWithValue("@Status", Status)
                    cn.Open()
                    cmd.ExecuteNonQuery()
                    cn.Dispose()
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

#Region "Assets"
    <WebMethod()> _
    Public Function GetAssetTypeIDByOSName(osName As String) As Integer
        ' A new SystemTools object is created for each call. It is given a connection string read
        ' again from configuration rather than the field, although both come from the same
        ' "ConnectionString" entry.
        Dim asset As New AlreRen.belroLor.Library.SystemTools
        asset.ConnectionString = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ToString()
        ' The returned Integer and its behavior for an unknown name come from
        ' SystemTools.GetAssetTypeIDByOSName. This method adds no handling of its own.
        Return asset.GetAssetTypeIDByOSName(osName)
    End Function

    <WebMethod()> _
    Public Function GetAssetManufacturerIDByName(manufacturer As String) As Integer
        Dim asset As New AlreRen.belroLor.Library.SystemTools
        asset.ConnectionString = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ToString()
        ' Works the same way as GetAssetTypeIDByOSName, but looks up by manufacturer name.
        Return asset.GetAssetManufacturerIDByName(manufacturer)
    End Function

    <WebMethod()> _
    Public Function Get_NewVersaAsset() As Integer
        Dim asset As New AlreRen.belroLor.Library.SystemTools
        asset.ConnectionString = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ToString()
        ' Takes no input and returns whatever Integer SystemTools.Get_NewVersaAsset produces.
        Return asset.Get_NewVersaAsset()
    End Function

    <WebMethod()> _
    Public Function SaveHardwareAsset(ByVal AssetID As Integer, _
                                          ByVal AssetDisplayID As String, _
                                          ByVal AssetTypeID As Integer, _
                                          ByVal AssetManufacturerID As Integer, _
                                          ByVal SerialNumber As String, _
                                          ByVal Model As String, _
                                          ByVal LastLoggedOnUser As String, _
                                          ByVal ComputerName As String) As Boolean
        ' Unlike the procedure-based methods, this one fills a VersaAssetDetails object property
        ' by property and lets SetAssetDetails perform the save.
        Dim SRSAssetDetails As New AlreRen.belroLor.Library.VersaAssetDetails
        ' The field's connection string is assigned before the other properties, so the object has
        ' it when SetAssetDetails runs.
        SRSAssetDetails.ConnectionString = connectionString
        SRSAssetDetails.AssetID = AssetID
        SRSAssetDetails.AssetDisplayID = AssetDisplayID
        SRSAssetDetails.AssetTypeID = AssetTypeID
        SRSAssetDetails.AssetManufacturerID = AssetManufacturerID
        SRSAssetDetails.SerialNumber = SerialNumber
        SRSAssetDetails.Model = Model
        SRSAssetDetails.LastLoggedOnUser = LastLoggedOnUser
        SRSAssetDetails.ComputerName = ComputerName

        'Default Asset Values
        SRSAssetDetails.AssetStatusID = 1
        ' AssetStatusID and Quantity are both fixed at 1 for every hardware asset saved this way,
        ' whatever the caller sends.
        SRSAssetDetails.Quantity = 1

        ' This is the only Boolean method that can return False without throwing, because the
        ' value comes straight from SetAssetDetails.
        Return SRSAssetDetails.SetAssetDetails()
    End Function

    <WebMethod()> _
    Public Function SaveSoftwareAsset(ByVal AssetID As Integer, _
                                          ByVal ProductName As String) As Boolean
        Dim SRSAssetDetails As New AlreRen.belroLor.Library.VersaAssetDetails
        SRSAssetDetails.ConnectionString = connectionString
        SRSAssetDetails.AssetID = AssetID
        ' The product name doubles as the display ID, so two products with the same name get the
        ' same display ID.
        SRSAssetDetails.AssetDisplayID = ProductName

        'Default Asset Values
        SRSAssetDetails.AssetTypeID = 33
        SRSAssetDetails.IsComputer = False
        SRSAssetDetails.AssetStatusID = 1
        SRSAssetDetails.Quantity = 1
        ' Date.Now is read twice, so DateEntered and LastUpdated hold server local time and can
        ' differ by a few ticks.
        SRSAssetDetails.DateEntered = Date.Now
        SRSAssetDetails.LastUpdated = Date.Now

        Return SRSAssetDetails.SetAssetDetails()

    End Function

#End Region

#Region "Software Settings"
    <WebMethod()> _
    Public Function SaveSoftwareProduct(ByVal CompanyName As String, _
                                                ByVal ProductName As String, _
                                                ByVal ProductVersion As String, _
                                                ByVal ProductLanguage As String) As Integer
        ' Registers a software product from four text values and returns the Integer produced by
        ' the procedure.
        Try
            Dim intAssetID As Integer
            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveSoftwareProduct"
                cmd.Parameters.AddWithValue("@CompanyName", CompanyName)
                cmd.Parameters.AddWithValue("@ProductName", ProductName)
                cmd.Parameters.AddWithValue("@ProductVersion", ProductVersion)
                cmd.Parameters.AddWithValue("@ProductLanguage", ProductLanguage)

                cn.Open()
                ' CInt converts the scalar. If no row is returned, the scalar is Nothing and CInt
                ' yields 0. A database NULL comes back as DBNull, and CInt throws
                ' InvalidCastException.
                intAssetID = CInt(cmd.ExecuteScalar())
                cn.Dispose()
            End Using
            ' The return sits inside the Try, so a caller gets either the ID or a fault, never a
            ' partly built result.
            Return intAssetID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function SaveSoftwareFile(ByVal FileID As Integer, _
                                     ByVal AssetID As Integer, _
                                               ByVal FileName As String, _
                                               ByVal FileDescription As String, _
                                               ByVal FileVersion As String, _
                                               ByVal FileSize As Integer) As Boolean
        ' Sends one file record's values. FileSize is an Integer, so a file larger than
        ' Integer.MaxValue bytes cannot be passed.
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveSoftwareFile"
                cmd.Parameters.AddWithValue("@FileID", FileID)
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@FileName", FileName)
                cmd.Parameters.AddWithValue("@FileDescription", FileDescription)
                cmd.Parameters.AddWithValue("@FileVersion", FileVersion)
                cmd.Parameters.AddWithValue("@FileSize", FileSize)
                cn.Open()
                ' ExecuteScalar runs the procedure and returns the first column of its first row.
                ' Its result is assigned to the AssetID parameter.
                AssetID = CInt(cmd.ExecuteScalar())
                cn.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns True whenever the procedure call did not throw.
        Return True
    End Function
    <WebMethod()> _
    Public Function SaveSoftwareInventory(ByVal ClientID As Integer, _
                                     ByVal AssetID As Integer, _
                                               ByVal FileID As Integer,
                                               ByVal FileModifiedDate As String) As Boolean
        ' ClientID, AssetID and FileID are sent as int. The modified date is converted to a
        ' DateTime before the connection opens.
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_SaveSoftwareInventory"
                cmd.Parameters.AddWithValue("@ClientID", ClientID)
                cmd.Parameters.AddWithValue("@AssetID", AssetID)
                cmd.Parameters.AddWithValue("@FileID", FileID)
                ' Date.Parse uses the server's current culture. A string it cannot read as a date
                ' throws FormatException here, before any database work, and an ambiguous
                ' day/month order is resolved by that culture.
                cmd.Parameters.AddWithValue("@FileModifiedDate", Date.Parse(FileModifiedDate))

                cn.Open()
                ' As in SaveSoftwareFile, the scalar result is assigned to the AssetID parameter.
                ' CInt throws if the procedure returns a database NULL.
                AssetID = CInt(cmd.ExecuteScalar())
                cn.Dispose()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function

    <WebMethod()> _
    Public Function GetSoftwareAssetID(ByVal CompanyName As String, _
                                    ByVal ProductName As String, _
                                    ByVal ProductVersion As String, _
                                    ByVal ProductLanguage As String) As Integer
        ' Takes the same four text values as SaveSoftwareProduct and calls a lookup procedure
        ' instead of the save procedure.
        Try
            Dim intAssetID As Integer
            Using cn As New SqlClient.SqlConnection(connectionString)
                Dim cmd As New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "dbo.sp_versaAssets_GetSoftwareAssetID"
                cmd.Parameters.AddWithValue("@CompanyName", CompanyName)
                cmd.Parameters.AddWithValue("@ProductName", ProductName)
                cmd.Parameters.AddWithValue("@ProductVersion", ProductVersion)
                ' The language parameter name is spelled with a lowercase l here. Since parameters
                ' are bound by name, this string must match the procedure's declared name.
                cmd.Parameters.AddWithValue("@Productlanguage", ProductLanguage)

                cn.Open()
                ' No matching row gives Nothing, which CInt turns into 0, so callers get 0 rather
                ' than a fault when no ID is found.
                intAssetID = CInt(cmd.ExecuteScalar())
                cn.Dispose()
            End Using
            Return intAssetID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
