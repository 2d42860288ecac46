' Three device folders are written with the same old-layout dataset, and a SuperGrid on a shown
' form is filled from them by MacroAggiornaListaDevice. SearchDevice then narrows the visible
' rows, and an empty search restores all of them. EnsureOneRowIsSelected and
' GetIndiceDeviceCorrente tie the selected row back to a device index.
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTDbClassLibrary
Imports LandaVik

' The device list shown in a SuperGrid: filled from the device folders, searched, one row selected.
<Collection("Device database")>
Public Class DeviceGridTests

    <Fact>
    Public Sub DeviceGridIsFilledSearchedWithWildcardsAndKeepsOneRowSelected()
        Dim sv = DeviceDatabaseTests.NewSession()
        ' Two of the three names start with GEAR, so the search for "gear" should leave exactly
        ' two rows.
        For Each name In {"ENGINE", "GEARBOX", "GEARBOX2"}
            DeviceDatabaseTests.WriteDevice(sv, name, DeviceDatabaseTests.OldLayoutDevice())
        Next
        Dim grid As New SuperGridControl With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Dim form As New System.Windows.Forms.Form
        form.Controls.Add(grid)
        form.Show()
        ' The column list names ValueColumn and DescriptionColumn, the second of which the
        ' assertion below reads by name.
        sv.JalvaNoObj.MacroAggiornaListaDevice("ECTDbClassLibrary.Tests", grid, sv.MyRemotableDatabaseManagementInterfaceObj, sv.MyRemotable32AgentInterfaceObj,
                                               New System.Data.DataSet, "L0", False, "", New List(Of String) From {"ValueColumn", "DescriptionColumn"},
                                               LorneNex.AlterDeviceEnum.DeviceMfcEdit, System.Windows.Forms.Cursors.Default, True, True, True,
                                               LorneNex.SoftwareCategory.NotACalibration, New VersionModule.ECTVersion(0, 0, 0, 0))
        Assert.Equal(3, sv.JalvaNoObj.VisibleRowCount(grid))
        Assert.Equal("Engine ECU", CType(grid.PrimaryGrid.Rows(0), GridRow).Cells("DescriptionColumn").Value)

        sv.JalvaNoObj.SearchDevice(grid, "gear")
        Assert.Equal(2, sv.JalvaNoObj.VisibleRowCount(grid))
        sv.JalvaNoObj.EnsureOneRowIsSelected(grid)
        Dim selected = sv.JalvaNoObj.GetIndiceDeviceCorrente(grid)
        ' The expected selection is GEARBOX, the first of the two rows the search leaves visible.
        Assert.Equal("GEARBOX", sv.JalvaNoObj.GetDevice_BaseName_FromDeviceIndex(selected))

        ' An empty search string drops the filter, so all three rows should show again.
        sv.JalvaNoObj.SearchDevice(grid, "")
        Assert.Equal(3, sv.JalvaNoObj.VisibleRowCount(grid))
        form.Close()
    End Sub

End Class
