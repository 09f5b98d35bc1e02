' Builds asset-diagram data for a GoJS GraphLinksModel. The two web methods query the asset tables
' through the Enterprise Library SqlDatabase and turn each row into a GOJSAssetDetails object.
' Each object gets an X/Y position, and the nodes and links are then written out as JSON text by
' string concatenation. GetAssetModel draws one asset with its related assets and, for computer
' types, its hardware components; GetServersAndPCsModel draws every server and PC in the allowed
' statuses. The layout methods share the instance fields XLength, HBarStart and HBarSize. The
' asset list and its locations must therefore be built before a model method reads those fields to
' emit the horizontal bar node, key "1", that the links point to.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.Mail
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Management
Imports Microsoft.Win32
Imports System.Guid
Imports System.String
Imports System.Net.NetworkInformation
Imports AlreRen.belroLor.Library

''' <summary>
''' ScriptService lets page script call these methods; each method returns a string that already
''' holds JSON, so the client must parse that text itself.
''' </summary>
<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
<ScriptService()> _
Public Class ixvadorAssets_service
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Horizontal span in diagram units that the layout methods divide among nodes. It stays 900
    ''' unless GetServersAndPCs widens it for crowded diagrams.
    ''' </summary>
    Private XLength As Integer = 900
    Private Const YUnit = 65
    ''' <summary>
    ''' Leftmost X and rightmost X of the bar node, updated as a side effect of each location call.
    ''' HBarStart starts at XLength's initial value (900), so any node placed further left moves it.
    ''' </summary>
    Private HBarStart As Integer = XLength
    Private HBarSize As Integer = 1

    Private oGlobalSettings As New GlobalSettings()
    ''' <summary>
    ''' Read once when the service instance is built; every query in this class opens its
    ''' SqlDatabase with this string.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString

    ''' <summary>
    ''' Returns a GoJS model for one asset. Nodes are the asset, its related assets and its
    ''' components; links join the asset and its direct children to the bar node.
    ''' </summary>
    <WebMethod()> _
    Public Function GetAssetModel(ByVal AssetID As String) As String
        Dim strModel As String = "{ ""class"": ""go.GraphLinksModel"", ""linkFromPortIdProperty"": ""fromPort"",""linkToPortIdProperty"": ""toPort"",""nodeDataArray"": [ " & System.Environment.NewLine
        Dim strNodes As String = ""
        Dim strLinks As String = ""

        ' CInt throws on text that is not numeric. GetAssets puts the requested asset at index 0
        ' when it exists, which the link loop below relies on.
        Dim mylist As List(Of GOJSAssetDetails) = GetAssets(CInt(AssetID))
        Dim i As Integer = 0
        For Each asset As GOJSAssetDetails In mylist
            If i > 0 Then
                strNodes = strNodes & "," & System.Environment.NewLine
            End If
            ' Text fields pass through JsonText so quotes and the vbLf line breaks inside names
            ' stay valid JSON; numeric fields are concatenated as they are. The name doubles as
            ' the node key, and links refer to nodes by that key. Location is "X Y" separated by a
            ' space.
            strNodes = strNodes & "{""key"":""" & JsonText(asset.Name) & """, ""category"":""" & JsonText(asset.Category) & _
            """, ""icon"":""" & JsonText(asset.IconFile) & """, ""clickFunc"":""" & JsonText(asset.ClickFunc) & _
            """, ""diskUsedPercent"":""" & asset.DiskUsedPercent & "%  "", ""diskUsedWidth"":""" & asset.DiskUsedPercent & _
            """, ""diskUsedColor"":""" & JsonText(asset.DiskUsedColor) & _
            """, ""ID"":""" & asset.ID & """, ""PID"":""" & asset.PID & _
            """, ""statusID"":""" & asset.StatusID & _
            """, ""statusText"":""" & JsonText(asset.StatusText) & _
            """, ""location"":""" & asset.loc.XLoc.ToString & " " & asset.loc.YLoc.ToString & """}"
            i = i + 1
        Next

        ' The bar node is added only when there are at least two nodes. For example, an asset with
        ' two children gives three asset nodes plus the bar, while a lone asset gets no bar.
        If i > 1 Then
            Dim HBarStartLoc As String = HBarStart.ToString & " 0"
            strNodes = strNodes & System.Environment.NewLine & ",{""key"":""1"", ""category"":""HBar"", ""location"":""" & HBarStartLoc & """, ""size"":""" & HBarSize.ToString & """}" & System.Environment.NewLine
        End If

        strNodes = strNodes & "]"
        'JSON for links
        Dim j As Integer = 0
        ' With no rows the node array is closed and returned without any linkDataArray, so the
        ' result is still a complete JSON object.
        If mylist.Count = 0 Then
            Return (strModel & strNodes & "}")
        End If
        ' The first link always joins mylist(0), normally the requested asset, to the bar. It is
        ' kept only if at least one child link follows.
        strLinks = strLinks & ",  ""linkDataArray"": [" & _
        "{""from"":""" & JsonText(mylist(0).Name) & """, ""to"":""1""}," & System.Environment.NewLine
        For k = 1 To mylist.Count - 1
            ' Only items whose PID equals the first item's ID get a link. Components carry the
            ' requested AssetID as PID, so they qualify whenever the requested asset sits at index
            ' 0.
            If mylist(k).PID = mylist(0).ID Then
                If j > 0 Then
                    strLinks = strLinks & "," & System.Environment.NewLine
                End If
                strLinks = strLinks & "{""from"":""" & JsonText(mylist(k).Name) & """, ""to"":""1""}"
                j = j + 1
            End If
        Next
        ' When no child matched, the whole link text is discarded, including the first link. For
        ' example, an asset with one related row and no components yields nodes but no
        ' linkDataArray.
        If j = 0 Then
            strLinks = ""
        Else
            strLinks = strLinks & "]"
        End If
        Return (strModel & strNodes & strLinks & "}")
    End Function

    ''' <summary>
    ''' Returns a GoJS model of all servers and PCs, each linked to the shared bar node. ClientWidth
    ''' is the client's available width and is passed on to size the layout.
    ''' </summary>
    <WebMethod()> _
    Public Function GetServersAndPCsModel(ByVal ClientWidth As String) As String
        Dim strModel As String = "{ ""class"": ""go.GraphLinksModel"", ""linkFromPortIdProperty"": ""fromPort"",""linkToPortIdProperty"": ""toPort"",""nodeDataArray"": [ "
        Dim strNodes As String = ""
        Dim strLinks As String = ""

        ' GetServersAndPCs must run before HBarStart and HBarSize are read, because it sets them
        ' while computing locations.
        Dim mylist As List(Of GOJSAssetDetails) = GetServersAndPCs(ClientWidth)
        Dim i As Integer = 0
        For Each asset As GOJSAssetDetails In mylist
            If i > 0 Then
                strNodes = strNodes & "," & System.Environment.NewLine
            End If
            strNodes = strNodes & "{""key"":""" & JsonText(asset.Name) & """, ""category"":""" & JsonText(asset.Category) & _
            """, ""icon"":""" & JsonText(asset.IconFile) & """, ""clickFunc"":""" & JsonText(asset.ClickFunc) & _
            """, ""diskUsedPercent"":""" & asset.DiskUsedPercent & "%  "", ""diskUsedWidth"":""" & asset.DiskUsedPercent & _
            """, ""diskUsedColor"":""" & JsonText(asset.DiskUsedColor) & _
            """, ""ID"":""" & asset.ID & _
            """, ""statusID"":""" & asset.StatusID & _
            """, ""statusText"":""" & JsonText(asset.StatusText) & _
            """, ""location"":""" & asset.loc.XLoc.ToString & " " & asset.loc.YLoc.ToString & """}"
            i = i + 1
        Next
        ' As in GetAssetModel, a single node gets no bar node, and its link below then points at
        ' key "1", which the model does not contain.
        If i > 1 Then
            Dim HBarStartLoc As String = HBarStart.ToString & " 0"
            strNodes = strNodes & System.Environment.NewLine & ",{""key"":""1"", ""category"":""HBar"", ""location"":""" & HBarStartLoc & """, ""size"":""" & HBarSize.ToString & """}"
        End If
        strNodes = strNodes & "]"
        Dim j As Integer = 0
        ' Unlike GetAssetModel, every node, servers and PCs alike, gets a link to the bar. Two
        ' servers and three PCs give five links.
        strLinks = strLinks & System.Environment.NewLine & ", ""linkDataArray"": [" & System.Environment.NewLine
        For k = 0 To mylist.Count - 1
            If j > 0 Then
                strLinks = strLinks & "," & System.Environment.NewLine
            End If
            strLinks = strLinks & "{""from"":""" & JsonText(mylist(k).Name) & """, ""to"":""1""}"
            j = j + 1
        Next
        ' j is zero only for an empty list; the result is then the node array "[]" with no
        ' linkDataArray.
        If j = 0 Then
            strLinks = ""
        Else
            strLinks = strLinks & "]"
        End If
        Return (strModel & strNodes & strLinks & "}")
    End Function

    ''' <summary>
    ''' Loads the requested asset and its related assets, appends hardware components for computer
    ''' types, orders them with the requested asset first, and assigns locations. Rows from the
    ''' query come first in the returned list and components come after them.
    ''' </summary>
    Public Function GetAssets(ByVal AssetID As Integer) As List(Of GOJSAssetDetails)
        Dim assets As New List(Of GOJSAssetDetails)
        Dim assetList As New List(Of GOJSAssetDetails)
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        ' The first half of the UNION returns the asset itself and rows whose AssetPID is the
        ' requested ID. The second half returns clients listed in the software inventory for this
        ' ID and forces their AssetPID to the requested ID, so GetAssetModel links them as
        ' children. UNION removes rows that appear in both halves.
        Dim strQuery As String = String.Empty

        'Check if it's server or PC or software or asset inside
        strQuery = "SELECT AssetID, AssetDisplayID, AssetPID, vAssetTypes.AssetType, " & _
                    " (SELECT ChassisType FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As ChassisType, " & _
                    " (SELECT Roles FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As SystemRoles, " & _
                    " (SELECT Model FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As Model, " & _
                    " vAssetTypes.AssetTypeID, vAssetTypes.IconFile, tbl_ixvadorAssets.AssetStatusID, AssetStatus " & _
                    "FROM tbl_ixvadorAssets " & _
                    "INNER JOIN tbl_ixvadorAssetTypes As vAssetTypes ON vAssetTypes.AssetTypeID = tbl_ixvadorAssets.AssetTypeID " & _
                    "INNER JOIN tbl_ixvadorAssetStatus As vAssetStatus " & _
                    "ON vAssetStatus.AssetStatusID = tbl_ixvadorAssets.AssetStatusID " & _
                    " WHERE (AssetID = " & AssetID.ToString & " OR AssetPID = " & AssetID.ToString & ") " & _
                    "UNION " & _
                    " SELECT tbl_ixvadorAssets.AssetID, AssetDisplayID, " & AssetID.ToString & " As AssetPID, vAssetTypes.AssetType, " & _
                    " (SELECT ChassisType FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As ChassisType, " & _
                    " (SELECT Roles FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As SystemRoles, " & _
                    " (SELECT Model FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As Model, " & _
                    " vAssetTypes.AssetTypeID, vAssetTypes.IconFile, tbl_ixvadorAssets.AssetStatusID, AssetStatus " & _
                    "FROM tbl_ixvadorAssets " & _
                    "INNER JOIN tbl_ixvadorAssetTypes As vAssetTypes " & _
                    "ON vAssetTypes.AssetTypeID = tbl_ixvadorAssets.AssetTypeID " & _
                    "INNER JOIN tbl_ixvadorAssetStatus As vAssetStatus " & _
                    "ON vAssetStatus.AssetStatusID = tbl_ixvadorAssets.AssetStatusID " & _
                    " INNER JOIN tbl_IxvadorAssets_Agent_Software_Inventory vAssetSoftware ON vAssetSoftware.ClientID = tbl_ixvadorAssets.AssetID " & _
                    " WHERE vAssetSoftware.AssetID = " & AssetID.ToString
        ' The Using block disposes the reader even if a Get call or a cast throws part way
        ' through.
        Using dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strQuery), SqlDataReader)
            Dim asset As GOJSAssetDetails
            Dim AssetDisplayID As String = ""
            Dim AssetPID As Integer = 0
            Dim AssetType As String = ""
            Dim SystemRoles As String = ""
            Dim strModel As String = ""
            Dim strIconFile As String = ""
            Dim IsDC As Boolean = False
            Dim AssetComponentsCount As Integer = 0
            ' Counts query rows only. Later loops use it as the boundary between ordinary assets
            ' and the components appended after them.
            Dim RecordCount = 0
            Dim isComputer As Boolean = False

            While dr.Read
                RecordCount = RecordCount + 1
                ' The display name comes from column 1 (AssetDisplayID). A null or empty value
                ' falls back to the numeric AssetID converted to text.
                If Not (IsDBNull(dr(1))) Then
                    strModel = dr.GetString(1)
                    If strModel = "" Then
                        strModel = dr.GetInt32(0)
                    End If
                Else
                    strModel = dr.GetInt32(0)
                End If
                ' Columns are read by position. Column 4 (ChassisType) goes to AssetDisplayID,
                ' which GetCategory later receives as its chassis argument. Column 5 (SystemRoles)
                ' goes to AssetType for the domain-controller test, and column 6 (Model) goes to
                ' SystemRoles for the virtual-machine test.
                If Not (IsDBNull(dr(4))) Then
                    AssetDisplayID = dr.GetString(4)
                Else
                    AssetDisplayID = ""
                End If
                If Not (IsDBNull(dr(5))) Then
                    AssetType = dr.GetString(5)
                Else
                    AssetType = ""
                End If

                If Not (IsDBNull(dr(6))) Then
                    SystemRoles = dr.GetString(6)
                Else
                    SystemRoles = ""
                End If


                ' Column 7 of this query is vAssetTypes.AssetTypeID. Only the requested asset's row
                ' decides whether the hardware components are loaded below.
                If Not (IsDBNull(dr(7))) Then
                    AssetPID = dr.GetInt32(7)
                Else
                    AssetPID = 0
                End If
                ' A type with no icon file uses "unknown.png"; the category and VM rules below may
                ' still replace it.
                If Not (IsDBNull(dr(8))) Then
                    strIconFile = dr.GetString(8)
                Else
                    strIconFile = "unknown.png"
                End If

                asset = New GOJSAssetDetails()
                asset.ID = dr.GetInt32(0)
                asset.PID = dr.GetInt32(2)
                asset.StatusID = dr.GetInt32(9)
                asset.StatusText = dr.GetString(10)
                asset.PCComponents = False
                asset.IconFile = strIconFile
                asset.ClickFunc = "cmdGotoAsset"
                ' Domain-controller roles force the Server category and append a second line to
                ' the name through vbLf. JsonText later turns that line break into \n.
                If InStr(AssetType, "Primary_Domain_Controller") > 0 Then
                    IsDC = True
                    strModel = strModel & vbLf & " (Primary Domain Controller)"
                    asset.Category = "Server"
                ElseIf InStr(AssetType, "Secondary_Domain_Controller") > 0 Then
                    IsDC = True
                    strModel = strModel & vbLf & " (Secondar Domain Controller)"
                    asset.Category = "Server"
                Else
                    IsDC = False
                    strModel = strModel
                    ' Column 3 is the asset type name. GetCategory maps it to Server, PC, Laptop,
                    ' Software or the name itself, and the chassis text decides Laptop.
                    asset.Category = GetCategory(dr.GetString(3), AssetDisplayID)
                    If asset.Category = "Laptop" Then
                        asset.IconFile = "laptop.png"
                    End If
                End If

                'Change Icon for VM
                If InStr(SystemRoles, "Virtual Machine") > 0 Then
                    ' The VM icon depends on the category before " (Virtual)" is appended. A later
                    ' "Server (Virtual)" still counts as a server wherever InStr is used.
                    If asset.Category = "Server" Then
                        asset.IconFile = "vm_server.png"
                    Else
                        asset.IconFile = "vm_pc.png"
                    End If
                    asset.Category = asset.Category & " (Virtual)"
                End If

                asset.Name = strModel
                asset.IsDomainController = IsDC
                assets.Add(asset)
                ' Components are loaded only when the requested asset's own row has AssetTypeID
                ' -31 or -32. A child row with that type does not trigger it.
                If asset.ID = AssetID AndAlso (AssetPID = -31 Or AssetPID = -32) Then
                    isComputer = True
                End If

            End While
            If isComputer Then
                ' Components are appended to the same assets list through ByRef, each marked
                ' PCComponents = True with PID set to the requested ID.
                AssetComponentsCount = GetAssetComponents(AssetID, assets)
            End If

            'Put the asset in the first spot in the list at index 0
            assetList = OrderAssetList(AssetID, assets)

            ' The first RecordCount entries after ordering are the query rows. Each gets a
            ' position across the top area, with the requested asset at index 0.
            For i As Integer = 0 To RecordCount - 1
                If assetList(i).PCComponents = False Then
                    assetList(i).loc = GetAssetChildLocation(i, RecordCount, assetList(i).IsDomainController)
                End If
            Next
            ' Entries after the query rows are components. They are numbered from 0 and spread
            ' over the count minus one, so the first sits at X 0 and the last at XLength.
            For i As Integer = RecordCount To assetList.Count - 1
                If assetList(i).PCComponents = True Then
                    assetList(i).loc = GetPCComponentsLocations(i - RecordCount, assetList.Count - RecordCount - 1)
                End If
            Next

            dr.Close()
            db = Nothing
            ' With more than one row, the requested asset is moved to the bar's left end, which is
            ' the smallest X that the location calls recorded.
            If RecordCount > 1 Then
                assetList(0).loc.XLoc = HBarStart
            End If
        End Using
        Return assetList
    End Function

    ''' <summary>
    ''' Appends one node per hardware or software component of a computer asset to initialList, then
    ''' adds a final "Software" node. It returns the number of rows read plus that node, including
    ''' rows that were skipped.
    ''' </summary>
    Public Function GetAssetComponents(ByVal AssetID As Integer, ByRef initialList As List(Of GOJSAssetDetails)) As Integer
        Dim strQuery As String = String.Empty
        ' Each UNION branch tags its rows with an OrderIndex so that the ORDER BY groups them by
        ' kind: OS, processor, memory, video, logical disk, network, sound, antivirus, SQL Server,
        ' physical disk. Size and FreeSpace are bytes, and FreeSpace -1 marks rows without
        ' free-space data. In SQL Server, a NULL in any concatenated part makes the whole display
        ' text NULL, which is read as an empty name.
        strQuery = "SELECT 0 As SeqNum, 1 As OrderIndex, AssetID, 0 As Size, -1 As FreeSpace, OSName As AssetDisplayID, 'Operating System' As AssetType, 'software.png' As IconFile FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 5 As OrderIndex, AssetID, Size, FreeSpace, Name + CHAR(10) + '(Size: ' + CAST(CAST(Size / 1024.0 / 1024.0 / 1024.0 As decimal(10,2)) As varchar) + ' GB)' + CHAR(10) + '(Free: ' + CAST(CAST(FreeSpace / 1024.0 / 1024.0 /1024.0 As decimal(10,2)) As varchar) + ' GB)' + CHAR(10) + CHAR(10) As AssetDisplayID, 'Logical Disk' As AssetType, 'hard_disk.png' As IconFile FROM tbl_IxvadorAssets_Computer_LogicalDisk_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 10 As OrderIndex, AssetID, Size, -1 As FreeSpace, (CASE WHEN Model IS NULL THEN MediaType ELSE Model END) + CHAR(10) + DeviceID + CHAR(10) + '(Size: ' + CAST(CAST(Size / 1024.0 / 1024.0 / 1024.0 As decimal(10,2)) As varchar) + ' GB)' As AssetDisplayID, InterfaceType + ' Drive' As AssetType, 'hard_disk.png' As IconFile FROM tbl_IxvadorAssets_Computer_Disk_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT 0 As SeqNum, 3 As OrderIndex, AssetID, TotalPhysicalMemory As Size, -1 As FreeSpace, 'RAM (' + CAST(CAST(TotalPhysicalMemory / 1024.0 / 1024.0 / 1024.0 As decimal(10,2)) As varchar) + ' GB)' As AssetDisplayID, 'Memory' As AssetType, 'ram.png' As IconFile FROM tbl_IxvadorAssets_Computer_Memory_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 2 As OrderIndex, AssetID, 0 As Size, -1 As FreeSpace, REPLACE(Name, '  ', '') As AssetDisplayID, 'Processor' As AssetType, 'processor.png' As IconFile FROM tbl_IxvadorAssets_Computer_Processor_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 7 As OrderIndex, AssetID, 0 As Size, -1 As FreeSpace, Name + ' (' + CAST(SeqNum As varchar) + ')' As AssetDisplayID, 'Sound' As AssetType, 'sound.png' As IconFile FROM tbl_IxvadorAssets_Computer_Sound_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 4 As OrderIndex, AssetID, AdapterRAM As Size, -1 As FreeSpace, Name + CHAR(10) + '(' + CAST(CAST(AdapterRAM / 1024.0 / 1024.0 As decimal(10,0)) As varchar) + ' MB)' As AssetDisplayID, 'Video' As AssetType, 'videocard.png' As IconFile FROM tbl_IxvadorAssets_Computer_Video_Controller_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 8 As OrderIndex, AssetID, 0 As Size, -1 As FreeSpace, DisplayName + CHAR(10) + (CASE WHEN IsEnabled = 1 THEN '(Enabled)' ELSE '(Disabled)' END) As AssetDisplayID, 'Anti Virus' As AssetType, 'antivirus.png' As IconFile FROM tbl_IxvadorAssets_Computer_AntiVirus WHERE CHARINDEX('Cannot be determined', DisplayName) <= 0 AND AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT SeqNum, 6 As OrderIndex, AssetID, 0 As Size, -1 As FreeSpace, 'Gateway: ' + REPLACE(DefaultIPGateway, '-', '') + CHAR(10) + 'IP Address: ' + REPLACE(IPAddress, '-', CHAR(10)) As AssetDisplayID, 'Network' As AssetType, 'network.png' As IconFile FROM tbl_IxvadorAssets_Computer_Network_Data WHERE AssetID = " & AssetID.ToString & " " & _
                    "UNION " & _
                    "SELECT 0 As SeqNum, 9 As OrderIndex, " & AssetID.ToString & " As AssetID, 0 As Size, -1 As FreeSpace, Roles As AssetDisplayID, 'SQL Server' As AssetType, 'sqlserver.png' As IconFile FROM tbl_IxvadorAssets_Computer_System_Data WHERE CHARINDEX('SQL', Roles) > 0 AND AssetID = " & AssetID.ToString & " " & _
                    "ORDER BY OrderIndex, SeqNum"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strQuery), SqlDataReader)
        Dim ComponentsCount As Integer = 0
        Dim asset As GOJSAssetDetails
        Dim AssetDisplayID As String = ""
        Dim AssetType As String = ""
        Dim strIconFile As String = ""
        Dim lngDriveSizeGB As Int64 = 0
        Dim lngDriveFreeSpaceGB As Int64 = 0
        Dim driveUsedPercent As Integer = 0
        Dim driveUsedColor As String = ""
        While dr.Read
            ComponentsCount = ComponentsCount + 1
            ' The usage percent and color are reset on every row so that a non-disk row never
            ' inherits the previous disk's values.
            driveUsedPercent = 0
            driveUsedColor = "#26A0DA"

            If Not (IsDBNull(dr("AssetDisplayID"))) Then
                AssetDisplayID = dr("AssetDisplayID")
            Else
                AssetDisplayID = ""
            End If
            If Not (IsDBNull(dr("AssetType"))) Then
                AssetType = dr("AssetType")
            Else
                AssetType = ""
            End If
            If Not (IsDBNull(dr("Size"))) Then
                ' VB "/" gives a Double, and CType to Int64 rounds to the nearest whole GB. A 0.4
                ' GB size becomes 0 and then gets no usage percent.
                lngDriveSizeGB = CType(CLng(dr("Size")) / 1024 / 1024 / 1024, Int64)
            Else
                lngDriveSizeGB = 0
            End If
            If Not (IsDBNull(dr("FreeSpace"))) Then
                lngDriveFreeSpaceGB = CType(CLng(dr("FreeSpace")) / 1024 / 1024 / 1024, Int64)
                ' The -1 marker would round to 0 GB, so it is restored explicitly; the percent
                ' calculation below tests for it.
                If CLng(dr("FreeSpace")) = -1 Then
                    lngDriveFreeSpaceGB = -1
                End If
            Else
                lngDriveFreeSpaceGB = 0
            End If
            'Calculate percent Used
            If lngDriveSizeGB > 0 And lngDriveFreeSpaceGB <> -1 Then
                ' A 500 GB disk with 100 GB free gives 100 − 20 = 80 percent used. Both values are
                ' rounded GB, so small drives are approximate.
                driveUsedPercent = 100 - CType((lngDriveFreeSpaceGB / lngDriveSizeGB) * 100, Integer)
            End If
            ' Below 75 percent the bar stays blue, from 75 it turns orange, and from 90 it turns
            ' red; the second test overrides the first.
            If driveUsedPercent >= 75 Then
                driveUsedColor = "#ef8615"
            End If
            If driveUsedPercent >= 90 Then
                driveUsedColor = "#ff0000"
            End If
            If Not (IsDBNull(dr("IconFile"))) Then
                strIconFile = dr("IconFile")
            Else
                strIconFile = "unknown.png"
            End If
            ' Text after the first "|" is dropped. For example, "Name|rest" becomes "Name".
            If InStr(AssetDisplayID, "|", CompareMethod.Text) > 0 Then
                AssetDisplayID = Mid(AssetDisplayID, 1, InStr(AssetDisplayID, "|", CompareMethod.Text) - 1)
            End If
            ' The tests run in order, and each match overwrites the previous icon. A name
            ' containing both "Linux" and "Android" therefore ends with the Android icon.
            If AssetType = "Operating System" Then
                If InStr(AssetDisplayID, "Windows", CompareMethod.Text) > 0 Then
                    strIconFile = "windows_os.png"
                End If
                If InStr(AssetDisplayID, "Mac OS", CompareMethod.Text) > 0 Then
                    strIconFile = "mac_os.png"
                End If
                If InStr(AssetDisplayID, "Linux", CompareMethod.Text) > 0 Then
                    strIconFile = "linux_os.png"
                End If
                If InStr(AssetDisplayID, "Chrome", CompareMethod.Text) > 0 Then
                    strIconFile = "chrome_os.png"
                End If
                If InStr(AssetDisplayID, "Android", CompareMethod.Text) > 0 Then
                    strIconFile = "android_os.png"
                End If
            End If

            ' A SQL Server row whose Roles text is null clears AssetType, so the check below skips
            ' it. Otherwise the long roles text is replaced by the label "SQL Server".
            If AssetType = "SQL Server" Then
                If Not (IsDBNull(dr("AssetDisplayID"))) Then
                    AssetDisplayID = "SQL Server"
                Else
                    AssetType = ""
                End If
            End If
            ' A drive whose interface type contains USB becomes a USB drive. Sizes from 1 to 64
            ' rounded GB become a flash drive, and "card" in the name wins over both as an SD
            ' card.
            If InStr(AssetType, "USB", CompareMethod.Text) > 0 Then
                AssetType = "USB Drive"
                strIconFile = "usb-drive.png"
                If lngDriveSizeGB > 0 And lngDriveSizeGB <= 64 Then
                    AssetType = "USB Flash"
                    strIconFile = "usb-flash.png"
                End If
                If InStr(AssetDisplayID, "card", CompareMethod.Text) > 0 Then
                    AssetType = "SD Card"
                    strIconFile = "sd-card.png"
                End If
            End If
            ' Rows with an empty type are not added, but ComponentsCount has already counted them.
            ' Component IDs can therefore skip numbers; they are sequence numbers, not database
            ' IDs.
            If AssetType <> "" Then
                asset = New GOJSAssetDetails()
                asset.ID = ComponentsCount
                asset.PID = AssetID
                asset.Name = AssetDisplayID
                asset.Category = AssetType
                asset.PCComponents = True
                asset.IconFile = strIconFile
                asset.ClickFunc = ""
                asset.DiskUsedPercent = driveUsedPercent
                asset.DiskUsedColor = driveUsedColor

                initialList.Add(asset)
            End If
        End While
        dr.Close()
        dr = Nothing

        ' The Software node is always added, even when the query returned nothing. Its click
        ' function differs from the other components, which have none.
        ComponentsCount = ComponentsCount + 1
        asset = New GOJSAssetDetails()
        asset.ID = ComponentsCount
        asset.PID = AssetID
        asset.Name = "Software"
        asset.Category = "Software"
        asset.IconFile = "software.png"
        asset.PCComponents = True
        asset.ClickFunc = "cmdGotoSoftware"
        initialList.Add(asset)
        Return ComponentsCount
    End Function

    ''' <summary>
    ''' Loads every server and PC, sorts servers before the other categories, widens XLength when
    ''' nodes would be too crowded, and assigns each node a location.
    ''' </summary>
    Public Function GetServersAndPCs(ByVal ClientWidth As String) As List(Of GOJSAssetDetails)
        Dim assets As New List(Of GOJSAssetDetails)
        Dim ServerCount As Integer = 0
        Dim PCCount As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim strQuery As String = String.Empty
        ' Only the listed AssetTypeID and AssetStatusID values are returned. The column order
        ' differs from the GetAssets query: here column 2 is AssetTypeID and column 3 is the type
        ' name.
        strQuery = "SELECT DISTINCT tbl_ixvadorAssets.AssetID, AssetDisplayID, vAssetTypes.AssetTypeID," & _
                    " vAssetTypes.AssetType, " & _
                    "(SELECT ChassisType FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As ChassisType, " & _
                    "(SELECT Roles FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As SystemRoles, " & _
                    "(SELECT Model FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = tbl_ixvadorAssets.AssetID) As Model, " & _
                    " vAssetTypes.IconFile, tbl_ixvadorAssets.AssetStatusID, AssetStatus " & _
                    "FROM tbl_ixvadorAssets " & _
                    "INNER JOIN tbl_ixvadorAssetTypes As vAssetTypes " & _
                    "ON vAssetTypes.AssetTypeID = tbl_ixvadorAssets.AssetTypeID " & _
                    "INNER JOIN tbl_ixvadorAssetStatus As vAssetStatus " & _
                    "ON vAssetStatus.AssetStatusID = tbl_ixvadorAssets.AssetStatusID " & _
                    " WHERE tbl_ixvadorAssets.AssetTypeID IN  (-9, -16, -21, -23, -24, -31, -32) " & _
                    "AND tbl_ixvadorAssets.AssetStatusID IN (-2, 1) "

        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strQuery), SqlDataReader)
        Dim asset As GOJSAssetDetails
        Dim AssetDisplayID As String = ""
        Dim strModel As String = ""
        Dim ChassisType As String = ""
        Dim systemRoles As String = ""
        Dim strIconFile As String = ""
        Dim IsDC As Boolean = False
        While dr.Read
            IsDC = False

            ' As in GetAssets, the name is AssetDisplayID, falling back to the numeric AssetID
            ' when null or empty.
            If Not (IsDBNull(dr(1))) Then
                strModel = dr.GetString(1)
                If strModel = "" Then
                    strModel = dr.GetInt32(0)
                End If
            Else
                strModel = dr.GetInt32(0)
            End If
            ' Column 4 (ChassisType) feeds GetCategory's chassis argument and column 5 the roles.
            ' Column 6 (Model) is stored in ChassisType and is only tested for "Virtual Machine".
            If Not (IsDBNull(dr(4))) Then
                AssetDisplayID = dr.GetString(4)
            Else
                AssetDisplayID = ""
            End If
            If Not (IsDBNull(dr(5))) Then
                systemRoles = dr.GetString(5)
            Else
                systemRoles = ""
            End If
            If Not (IsDBNull(dr(6))) Then
                ChassisType = dr.GetString(6)
            Else
                ChassisType = ""
            End If
            If Not (IsDBNull(dr(7))) Then
                strIconFile = dr.GetString(7)
            Else
                strIconFile = "unknown.png"
            End If

            asset = New GOJSAssetDetails()
            asset.ID = dr.GetInt32(0)
            asset.StatusID = dr.GetInt32(8)
            asset.StatusText = dr.GetString(9)
            asset.IconFile = strIconFile
            asset.ClickFunc = "cmdGotoAsset"
            ' Type IDs -21 and -32 are always servers and increase ServerCount. The
            ' domain-controller tests run only here, and both can append a line. All other types
            ' use GetCategory and count as PCs.
            Select Case dr.GetInt32(2)
                Case -21, -32
                    asset.Category = "Server"
                    ServerCount = ServerCount + 1
                    If InStr(systemRoles, "Primary_Domain_Controller") > 0 Then
                        strModel = strModel & vbLf & "(Primary Domain Controller)"
                        IsDC = True
                    End If
                    If InStr(systemRoles, "Secondary_Domain_Controller") > 0 Then
                        strModel = strModel & vbLf & "(Secondary Domain Controller)"
                        IsDC = True
                    End If
                Case Else
                    asset.Category = GetCategory(dr.GetString(3), AssetDisplayID)
                    PCCount = PCCount + 1
                    If asset.Category = "Laptop" Then
                        asset.IconFile = "laptop.png"
                    End If
            End Select

            'Change Icon for VM
            If InStr(ChassisType, "Virtual Machine") > 0 Then
                ' The Server test runs before " (Virtual)" is appended, which keeps virtual
                ' servers sorted with the servers.
                If asset.Category = "Server" Then
                    asset.IconFile = "vm_server.png"
                Else
                    asset.IconFile = "vm_pc.png"
                End If
                asset.Category = asset.Category & " (Virtual)"
            End If

            asset.Name = strModel
            asset.IsDomainController = IsDC

            assets.Add(asset)
        End While
        'Put Servers on the left and PCs on the right
        assets = OrderAssetListByCategory(assets)
        ' A non-numeric or missing ClientWidth leaves the default of 900.
        Dim iClientWidth As Integer = 900
        If IsNumeric(ClientWidth) Then
            iClientWidth = CType(ClientWidth, Integer)
        End If
        ' Each node is given at least 45 units. At width 900 with 30 assets, 900/30 = 30 is below
        ' 45, so XLength becomes 30 × 45 = 1350. Otherwise the layout uses the client width.
        If assets.Count > 0 AndAlso CType(iClientWidth / assets.Count, Integer) < 45 Then
            XLength = assets.Count * 45
        Else
            XLength = iClientWidth
        End If
        ' Locations are assigned after sorting, because GetServersAndPCsLocations treats indexes
        ' below ServerCount as servers and rebases PC indexes by subtracting it.
        For i As Integer = 0 To assets.Count - 1
            assets(i).loc = GetServersAndPCsLocations(i, assets(i).Category, ServerCount, PCCount, assets(i).IsDomainController)
        Next
        dr.Close()
        Return assets
    End Function
    ''' <summary>
    ''' Builds a new list with the first entry whose ID equals AssetID, then the other non-component
    ''' entries, then the components, keeping their order. If no entry matches, the list simply
    ''' starts with the other assets.
    ''' </summary>
    Public Function OrderAssetList(ByVal AssetID As Integer, ByVal assetList As List(Of GOJSAssetDetails)) As List(Of GOJSAssetDetails)
        Dim mylist As New List(Of GOJSAssetDetails)
        For i As Integer = 0 To assetList.Count - 1
            If assetList(i).ID = AssetID Then
                mylist.Add(assetList(i))
                Exit For
            End If
        Next
        For i As Integer = 0 To assetList.Count - 1
            If assetList(i).PCComponents = False And assetList(i).ID <> AssetID Then
                mylist.Add(assetList(i))
            End If
        Next
        For i As Integer = 0 To assetList.Count - 1
            If assetList(i).PCComponents = True And assetList(i).ID <> AssetID Then
                mylist.Add(assetList(i))
            End If
        Next
        Return mylist
    End Function
    ''' <summary>
    ''' A stable partition: categories containing "Server", including "Server (Virtual)", come first
    ''' and everything else follows, each group in its original order.
    ''' </summary>
    Public Function OrderAssetListByCategory(ByVal assetList As List(Of GOJSAssetDetails)) As List(Of GOJSAssetDetails)
        Dim mylist As New List(Of GOJSAssetDetails)
        For i As Integer = 0 To assetList.Count - 1
            If InStr(assetList(i).Category, "Server") > 0 Then
                mylist.Add(assetList(i))

            End If
        Next
        For i As Integer = 0 To assetList.Count - 1
            If InStr(assetList(i).Category, "Server") = 0 Then
                mylist.Add(assetList(i))
            End If
        Next
        Return mylist
    End Function
    ''' <summary>
    ''' Places query rows in the top half (negative Y). Index 0 is the requested asset, and the
    ''' others are spread evenly to its right. Each call also widens the bar through HBarStart and
    ''' HBarSize.
    ''' </summary>
    Public Function GetAssetChildLocation(ByVal assetNumber As Integer, ByVal NumberOfAssets As Integer, Optional IsDomainController As Boolean = False) As XYLoc
        Dim xUnit As Integer
        Dim aLocation As New XYLoc
        ' A zero count would divide by zero, so the whole width becomes one unit.
        If NumberOfAssets = 0 Then
            xUnit = XLength
        Else
            xUnit = CType(XLength / NumberOfAssets, Integer)
        End If
        ' With XLength 900 and three assets, xUnit is 300. Index 0 goes to (300, −162), index 1 to
        ' (600, −49) and index 2 to (900, −65). A single asset is centered at X 450.
        If (assetNumber = 0) Then
            If NumberOfAssets = 1 Then
                aLocation.XLoc = CType(XLength / 2, Integer)
            Else
                aLocation.XLoc = xUnit
            End If
            aLocation.YLoc = -162
        Else
            If IsDomainController Then
                aLocation.YLoc = -195
            Else
                ' Y cycles through three rows by index so that neighbouring labels do not overlap.
                ' Domain controllers sit higher at −195.
                If assetNumber Mod 3 = 0 Then
                    aLocation.YLoc = -32
                ElseIf assetNumber Mod 3 = 1 Then
                    aLocation.YLoc = -49
                Else
                    aLocation.YLoc = -65
                End If
            End If
            aLocation.XLoc = (assetNumber + 1) * xUnit

        End If
        ' HBarStart keeps the smallest X seen. HBarSize takes the latest X, which is the largest
        ' because X grows with the index.
        If HBarStart > aLocation.XLoc Then
            HBarStart = aLocation.XLoc
        End If
        HBarSize = aLocation.XLoc
        Return aLocation
    End Function
    ''' <summary>
    ''' Places components below the bar (positive Y). NumberofPCs is the last component index, so
    ''' five components with XLength 900 give PcxUnit 225 and X values 0, 225, 450, 675 and 900.
    ''' </summary>
    Public Function GetPCComponentsLocations(ByVal AssetNumber As Integer, ByVal NumberofPCs As Integer) As XYLoc
        Dim PcxUnit As Integer
        Dim dLoc As New XYLoc
        ' One component is passed as 0, which avoids dividing by zero and puts it at X 0.
        If NumberofPCs = 0 Then
            PcxUnit = XLength
        Else
            PcxUnit = CType(XLength / NumberofPCs, Integer)
        End If

        ' Y cycles through four rows, 130 to 325 in steps of 65, so labels of adjacent components
        ' are staggered.
        If AssetNumber Mod 4 = 0 Then
            dLoc.YLoc = 130
        ElseIf AssetNumber Mod 4 = 1 Then
            dLoc.YLoc = 195
        ElseIf AssetNumber Mod 4 = 2 Then
            dLoc.YLoc = 260
        Else
            dLoc.YLoc = 325
        End If
        dLoc.XLoc = AssetNumber * PcxUnit
        ' The first component sits at X 0, so once any component exists the bar starts at 0.
        ' HBarSize keeps the maximum X.
        If HBarStart > dLoc.XLoc Then
            HBarStart = dLoc.XLoc
        End If
        If dLoc.XLoc > HBarSize Then
            HBarSize = dLoc.XLoc
        End If
        Return dLoc
    End Function
    ''' <summary>
    ''' Places servers above the bar and PCs below it, each group spread over XLength independently.
    ''' The indexes must list servers first, and NumberOfServers must equal the number of server
    ''' entries, for the PC indexes to rebase to 0.
    ''' </summary>
    Public Function GetServersAndPCsLocations(ByVal AssetNumber As Integer, ByVal AssetCategory As String, ByVal NumberOfServers As Integer, ByVal NumberofPCs As Integer, Optional IsDomainController As Boolean = False) As XYLoc
        Dim xUnit As Integer
        Dim PcxUnit As Integer

        Dim dLoc As New XYLoc
        If NumberOfServers = 0 Then
            xUnit = XLength
        Else
            xUnit = CType(XLength / NumberOfServers, Integer)
        End If
        If NumberofPCs = 0 Then
            PcxUnit = XLength
        Else
            PcxUnit = CType(XLength / NumberofPCs, Integer)
        End If

        ' Server Y cycles −65, −130, −195 by index, and domain controllers go to −260. X is (index
        ' + 1) × xUnit, so two servers on 900 sit at 450 and 900.
        If InStr(AssetCategory, "Server") > 0 Then
            If IsDomainController Then
                dLoc.YLoc = -260
            Else
                If AssetNumber Mod 3 = 0 Then
                    dLoc.YLoc = -65
                ElseIf AssetNumber Mod 3 = 1 Then
                    dLoc.YLoc = -130
                Else
                    dLoc.YLoc = -195
                End If
            End If
            dLoc.XLoc = (AssetNumber + 1) * xUnit
            ' The first server resets HBarStart outright rather than taking a minimum, which
            ' discards any value left by an earlier call on this instance.
            If AssetNumber = 0 Then
                HBarStart = dLoc.XLoc
            End If
            HBarSize = dLoc.XLoc
        Else
            If AssetNumber Mod 3 = 0 Then
                dLoc.YLoc = 130
            ElseIf AssetNumber Mod 3 = 1 Then
                dLoc.YLoc = 195
            Else
                dLoc.YLoc = 260
            End If
            ' The PC row pattern uses the original index, taken before this rebasing. With 2
            ' servers and 3 PCs, PcxUnit is 300 and the PCs sit at 300, 600 and 900; the first PC
            ' pulls HBarStart from 450 down to 300.
            AssetNumber = AssetNumber - NumberOfServers
            dLoc.XLoc = (AssetNumber + 1) * PcxUnit
            If AssetNumber = 0 And dLoc.XLoc < HBarStart Then
                HBarStart = dLoc.XLoc
            End If
            HBarSize = dLoc.XLoc
        End If
        Return dLoc
    End Function
    ''' <summary>
    ''' Maps an asset type name to a diagram category. The chassis text matters only for
    ''' agent-reported workstations.
    ''' </summary>
    Public Function GetCategory(ByVal AssetType As String, ByVal ChassisType As String) As String
        Dim assetCategory As String = "Other"
        Select Case AssetType
            Case "Server (ixvadorAssets Agent)", "Server (SMS Managed)"
                assetCategory = "Server"
            Case "Workstation (ixvadorAssets Agent)"
                ' Laptop, Notebook and Portable must match exactly, including case; any other
                ' chassis text gives PC.
                Select Case ChassisType
                    Case "Laptop", "Notebook", "Portable"
                        assetCategory = "Laptop"
                    Case Else
                        assetCategory = "PC"
                End Select
            Case "Workstation (SMS Managed)", "PC (SMS Managed)", "PC (Unmanaged)"
                assetCategory = "PC"
            Case "Software (ixvadorAssets Agent)", "Software (SMS Managed)", "Software (Group)", "Software (Unmanaged)"
                assetCategory = "Software"
            ' Any type name not listed is returned unchanged as its own category.
            Case Else
                assetCategory = AssetType
        End Select
        Return assetCategory
    End Function

    ''' <summary>
    ''' Escapes quotes, backslashes and control characters such as vbLf for a JSON string body. It
    ''' does not add the surrounding quotes, which the callers write themselves.
    ''' </summary>
    Private Shared Function JsonText(ByVal value As String) As String
        Return HttpUtility.JavaScriptStringEncode(value)
    End Function
End Class
