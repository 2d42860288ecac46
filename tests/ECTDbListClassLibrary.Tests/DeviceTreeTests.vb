' WriteDevice stores a minimal device dataset as XML through the database server. The dataset has
' a TabCan description, empty Channels, a CAN_Id row and, on request, an empty TabDatalogger
' table. The test finds the install folder, points the registry and a fresh data folder at it, and
' obtains the server. It then writes ENGINE with a data logger and GEARBOX without one and loads
' the device list into a JalvaNo. Finally it fills a TreeGridView through
' CaricaListDeviceInExpandableDataGridView with a filter, and checks the node that remains against
' the loaded list.
Imports System.Data
Imports System.Windows.Forms
Imports AdvancedDataGridView
Imports ECTDbClassLibrary
Imports ECTDbListClassLibrary
Imports LandaVik
Imports Microsoft.Win32
Imports RemoteDeviceManagementInterface

' The device tree of the memory interface, filled from the device folders of a data folder made for
' the test, with the database manager 006 hosts in process.
Public Class DeviceTreeTests

    Private Shared Sub WriteDevice(ByVal server As IRemoteDeviceManagementInterface, ByVal name As String, ByVal withDatalogger As Boolean)
        Dim ds As New DataSet(name)
        ' The TabCan description, "<name> unit", is what the tree shows in DescriptionColumn.
        ds.Tables.Add("TabCan").Columns.Add("Descrizione")
        ds.Tables("TabCan").Rows.Add(name & " unit")
        ds.Tables.Add("Channels").Columns.Add("FactoryName")
        ds.Tables.Add("CAN_Id").Columns.Add("ToEcu_App_CAN_Id")
        ds.Tables("CAN_Id").Rows.Add("0x7e0")
        ' Only whether this table exists distinguishes the two devices; it has no columns or rows.
        If withDatalogger Then ds.Tables.Add("TabDatalogger")
        Dim folder = Path.Combine(Folders.GET_Directory_Data_ECT("DEVICE"), name & ".DEV")
        Directory.CreateDirectory(folder)
        Dim locked, encrypted, protectedDb As Boolean
        ' The locked, encrypted and protected results are not checked; only the write's success is
        ' asserted.
        Assert.True(server.Remotable_Write_DATABASE_MACRO(Path.Combine(folder, name & ".XML"), LorneNex.DatabaseTypeEnum.Device, ds, name, False, False, False, "", locked, encrypted, protectedDb))
    End Sub

    <Fact>
    Public Sub TreeListsTheDevicesLeftByTheRefusalFilter()
        Dim dir = Path.GetDirectoryName(GetType(DeviceTreeTests).Assembly.Location)
        ' Walks up from the test assembly's folder until it finds one containing
        ' install/Templates. Trimming a trailing "/" lets GetDirectoryName move up one level. If
        ' no folder up to the root matches, GetDirectoryName returns Nothing and Path.Combine
        ' throws.
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        ' The GUID in "N" format is 32 hex digits without hyphens, so each run gets its own empty
        ' data folder.
        Dim data = Path.Combine(Path.GetTempPath(), "ectlist" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(data, "DEVICE"))
        Folders.SET_Directory_Data_ECT(data)
        Dim starter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass = Nothing
        Dim server As IRemoteDeviceManagementInterface = Nothing
        ' starter and server are filled by reference, and this server is used for every write and
        ' read below.
        Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, starter, server))
        WriteDevice(server, "ENGINE", True)
        WriteDevice(server, "GEARBOX", False)

        ' the tool has the device list loaded before it fills the tree
        Dim jalvano As New JalvaNo
        jalvano.LoadDeviceListDataTableFromFileAndAddMultiDevice(server, Nothing, LorneNex.AlterDeviceEnum.DO_NOT_ALTER_DEVICE, "Tests", False, False, False)
        Dim tree As New TreeGridView With {.Dock = DockStyle.Fill}
        Dim form As New Form
        form.Controls.Add(tree)
        form.Show()
        ' The last two arrays pair filter names with values by position: Datalogger with False.
        ECTDeviceListModule.CaricaListDeviceInExpandableDataGridView(form, server, Nothing, jalvano, LorneNex.AlterDeviceEnum.DO_NOT_ALTER_DEVICE, "Tests", tree, 1,
                                                                    "Name", "Display", "Description", "Encrypted", {"Datalogger"}, {CObj(False)}, False)
        ' the device without a data logger is refused
        Assert.Equal(1, tree.Nodes.Count)
        Dim engine = tree.Nodes(0)
        Assert.Equal("ENGINE", engine.Cells(tree.Columns("ValueColumn").Index).Value)
        Assert.Equal("ENGINE unit", engine.Cells(tree.Columns("DescriptionColumn").Index).Value)
        ' The tree's hidden device index must equal the one JalvaNo resolves for ENGINE, tying the
        ' node to the loaded list.
        Assert.Equal(jalvano.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE"), CInt(engine.Cells(tree.Columns("DeviceIndexColumn").Index).Value))
        ' The first grid row must map back to the very node found above.
        Assert.Same(engine, tree.GetNodeForRow(tree.Rows(0)))
        form.Close()
    End Sub

End Class
