' Assets: an asset saved through VersaAssetDetails (009's class, built in the library) and read back; linking
' it to a call; a computer's SMS hardware inventory through VersaAsset_SMS_PC_Details.
<Collection("ContentDatabase")>
Public Class AssetTests

    ''' <summary>
    ''' Fills an asset but does not save it. The ID comes from ContentDatabase.NextID for AssetID in
    ''' tbl_VersaAssets, and the apostrophe in Notes checks that quoting survives the round trip.
    ''' </summary>
    Private Function NewAsset(strDisplayID As String) As VersaAssetDetails
        Dim oAsset As New VersaAssetDetails
        oAsset.ConnectionString = ContentDatabase.ConnectionString
        oAsset.AssetID = ContentDatabase.NextID("tbl_VersaAssets", "AssetID")
        oAsset.AssetDisplayID = strDisplayID
        oAsset.SerialNumber = "SN-" & strDisplayID
        oAsset.Model = "Latitude 7490"
        oAsset.ComputerName = "PC-" & strDisplayID
        oAsset.IsComputer = True
        oAsset.Quantity = 1
        oAsset.PurchasePrice = 1234.5D
        oAsset.PurchaseDate = New Date(2024, 3, 1)
        oAsset.Notes = "Bought for O'Neill's desk"
        Return oAsset
    End Function

    <Fact>
    Public Sub SavedAsset_IsReadBack()
        ' Six hex characters from a new Guid keep display IDs, serial numbers and computer names
        ' different on every run.
        Dim oAsset = NewAsset("A" & Guid.NewGuid.ToString("N").Substring(0, 6))
        Assert.True(oAsset.SetAssetDetails())

        Dim oLoaded As New VersaAssetDetails
        oLoaded.ConnectionString = ContentDatabase.ConnectionString
        oLoaded.AssetID = oAsset.AssetID
        Assert.True(oLoaded.GetAssetDetails())
        Assert.Equal(oAsset.AssetDisplayID, oLoaded.AssetDisplayID)
        Assert.Equal(oAsset.SerialNumber, oLoaded.SerialNumber)
        Assert.Equal("Latitude 7490", oLoaded.Model)
        Assert.Equal(oAsset.ComputerName, oLoaded.ComputerName)
        Assert.True(oLoaded.IsComputer)
        ' The decimal price and the date-only purchase date must come back exactly.
        Assert.Equal(1234.5D, oLoaded.PurchasePrice)
        Assert.Equal(New Date(2024, 3, 1), oLoaded.PurchaseDate)
        Assert.Equal("Bought for O'Neill's desk", oLoaded.Notes)
    End Sub

    <Fact>
    Public Sub SavingAgain_UpdatesTheSameAsset()
        Dim oAsset = NewAsset("B" & Guid.NewGuid.ToString("N").Substring(0, 6))
        oAsset.SetAssetDetails()
        oAsset.Model = "Latitude 7500"
        ' This is a second save of the same AssetID; the count below shows that it updated the row
        ' rather than inserting a new one.
        oAsset.SetAssetDetails()

        ' ContentDatabase.Scalar takes plain values that fill @p0, @p1 in order.
        Assert.Equal(1, CInt(ContentDatabase.Scalar("SELECT COUNT(*) FROM tbl_VersaAssets WHERE AssetID = @p0", oAsset.AssetID)))
        Dim oLoaded As New VersaAssetDetails With {.ConnectionString = ContentDatabase.ConnectionString, .AssetID = oAsset.AssetID}
        oLoaded.GetAssetDetails()
        Assert.Equal("Latitude 7500", oLoaded.Model)
    End Sub

    <Fact>
    Public Sub AssetOfNoRow_IsNotFound()
        ' 987654 is assumed to have no asset row, so the load returns False.
        Dim oLoaded As New VersaAssetDetails With {.ConnectionString = ContentDatabase.ConnectionString, .AssetID = 987654}
        Assert.False(oLoaded.GetAssetDetails())
    End Sub

    <Fact>
    Public Sub AssetAddedToACall_IsListedOnItUntilRemoved()
        Dim oAsset = NewAsset("C" & Guid.NewGuid.ToString("N").Substring(0, 6))
        oAsset.SetAssetDetails()
        ' The call ID is derived from the asset ID (asset 12 gives call 700012, for example), so
        ' each run links to its own record; no call row is created for it.
        Dim intCallID As Integer = 700000 + oAsset.AssetID

        ' AddAssetToCall returns 1 for the new link, and the link's Removed flag starts False.
        Assert.Equal(1, oAsset.AddAssetToCall(intCallID, oAsset.AssetID, 1))
        Dim strLinked As String = "SELECT Removed FROM tbl_RecordAssets WHERE RecordID = @p0 AND RecordTypeID = 1 AND AssetID = @p1"
        Assert.False(CBool(ContentDatabase.Scalar(strLinked, intCallID, oAsset.AssetID)))

        ' Removal sets Removed on the link row rather than deleting it, so the same query still
        ' finds the row.
        oAsset.RemoveAssetFromCall(intCallID, oAsset.AssetID, 1)
        Assert.True(CBool(ContentDatabase.Scalar(strLinked, intCallID, oAsset.AssetID)))

        ' added again: the same link row comes back
        oAsset.AddAssetToCall(intCallID, oAsset.AssetID, 1)
        ' Re-adding clears Removed on that row, and the count shows that no second link row was
        ' made.
        Assert.False(CBool(ContentDatabase.Scalar(strLinked, intCallID, oAsset.AssetID)))
        Assert.Equal(1, CInt(ContentDatabase.Scalar("SELECT COUNT(*) FROM tbl_RecordAssets WHERE RecordID = @p0 AND AssetID = @p1", intCallID, oAsset.AssetID)))
    End Sub

    <Fact>
    Public Sub SMSInventory_OfTheMachine_IsRead()
        ' The machine ID comes from NextID, so the inventory rows below belong only to this
        ' machine.
        Dim intMachineID As Integer = ContentDatabase.NextID("Computer_System_DATA", "MachineID")
        ' Scalar is used for these inserts only to run them; its result is ignored.
        ContentDatabase.Scalar("INSERT INTO Computer_System_DATA (MachineID, GroupID, Name0, UserName0) VALUES (@p0, 1, N'WS-0042', N'CORP\jsmith')", intMachineID)
        ContentDatabase.Scalar("INSERT INTO PC_Memory_DATA (MachineID, GroupID, TotalPhysicalMemory0) VALUES (@p0, 1, 8387584)", intMachineID)
        ContentDatabase.Scalar("INSERT INTO Sound_Devices_DATA (MachineID, GroupID, ProductName0) VALUES (@p0, 1, N'High Definition Audio')", intMachineID)
        ' The processor rows go in with CPU1 first; the reader is expected to return CPU0 before
        ' CPU1.
        ContentDatabase.Scalar("INSERT INTO Processor_DATA (MachineID, GroupID, DeviceID0, Name0, CurrentClockSpeed0) VALUES (@p0, 2, N'CPU1', N'Second', 2400)", intMachineID)
        ContentDatabase.Scalar("INSERT INTO Processor_DATA (MachineID, GroupID, DeviceID0, Name0, CurrentClockSpeed0) VALUES (@p0, 1, N'CPU0', N'First', 2400)", intMachineID)
        ContentDatabase.Scalar("INSERT INTO Network_DATA (MachineID, GroupID, IPAddress0, MACAddress0, DHCPEnabled0) VALUES (@p0, 1, N'127.0.0.2', N'00:11:22:33:44:55', 1)", intMachineID)
        ContentDatabase.Scalar("INSERT INTO Disk_DATA (MachineID, GroupID, DeviceID0, Model0, Size0) VALUES (@p0, 1, N'\\.\PHYSICALDRIVE0', N'SSD 512', 488386)", intMachineID)
        ' another machine's rows stay out
        ContentDatabase.Scalar("INSERT INTO Disk_DATA (MachineID, GroupID, DeviceID0, Model0, Size0) VALUES (@p0, 1, N'other', N'other', 1)", intMachineID + 1)

        Dim oPC As New VersaAsset_SMS_PC_Details With {.ConnectionString = ContentDatabase.ConnectionString, .MachineID = intMachineID}
        Assert.True(oPC.Get_Details())
        Assert.Equal("WS-0042", oPC.ComputerNumber)
        Assert.Equal("CORP\jsmith", oPC.LastLoggedOnUsername)
        Assert.Equal("High Definition Audio", oPC.SoundCard)
        ' 8387584 divided by 1024 is 8191, the value expected here.
        Assert.Equal(8191.0, oPC.PhysicalMemory)
        Assert.Equal({"CPU0", "CPU1"}, oPC.ProcessorDetails.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DeviceID"))).ToArray())
        Assert.Equal("00:11:22:33:44:55", CStr(oPC.NetworkDetails.Rows(0)("MACAddress")))
        Assert.Equal(1, oPC.DiskDetails.Rows.Count)
        Assert.Equal("SSD 512", CStr(oPC.DiskDetails.Rows(0)("Model")))
        ' No video rows were inserted, so VideoDetails is an empty table rather than Nothing.
        Assert.Equal(0, oPC.VideoDetails.Rows.Count)
    End Sub

    <Fact>
    Public Sub SMSInventory_OfAnUnknownMachine_IsEmpty()
        Dim oPC As New VersaAsset_SMS_PC_Details With {.ConnectionString = ContentDatabase.ConnectionString, .MachineID = -5}
        ' An unknown machine loads as False, with empty text, zero memory and empty tables that
        ' are not Nothing.
        Assert.False(oPC.Get_Details())
        Assert.Equal("", oPC.ComputerNumber)
        Assert.Equal(0.0, oPC.PhysicalMemory)
        Assert.Equal(0, oPC.ProcessorDetails.Rows.Count)
    End Sub

End Class
