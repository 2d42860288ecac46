' Both tests write a device in the old layout and bring it to the current one with
' CheckDeviceDatabaseStructure before touching its tables. The first test adds groups whose IDs
' clash or are empty, and expects EliminoGruppiDuplicati to keep one of each and log the change.
' It then creates two scalings, references only one of them from a calibration value, and expects
' EliminaScalatureInutilizzate to drop the other. The second test converts a raw value through the
' identity scaling.
Imports System.Data
Imports ECTDbClassLibrary

' Database maintenance (ZenbeDor) on a device database brought to the current layout.
<Collection("Device database")>
Public Class MaintenanceTests

    <Fact>
    Public Sub DuplicateGroupsAndUnusedScalingsAreRemoved()
        Dim sv = DeviceDatabaseTests.NewSession()
        DeviceDatabaseTests.WriteDevice(sv, "ENGINE", DeviceDatabaseTests.OldLayoutDevice())
        Dim device = DeviceDatabaseTests.OpenDevice(sv, "ENGINE")
        device.CheckDeviceDatabaseStructure(sv.MyRemotable32AgentInterfaceObj, 1)
        Dim ds = device.DeviceDataSet
        ' "engine" differs from "ENGINE" only in case and "" is empty. Only ENGINE and GEARS, in
        ' that order, are expected to remain.
        For Each id In {"ENGINE", "engine", "", "GEARS"}
            Dim group = ds.Tables("Groups").NewRow()
            group("ID") = id
            ds.Tables("Groups").Rows.Add(group)
        Next
        ds.AcceptChanges()
        ZenbeDor.EliminoGruppiDuplicati(device)
        Assert.Equal({"ENGINE", "GEARS"}, ds.Tables("Groups").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToArray())
        Assert.Contains("duplicate record Groups", device.ModificaInizialeContenuto_string)

        ' The two calls differ in their factor-like arguments (0.5 and -40 against 2 and 0),
        ' giving one scaling that will be referenced and one that will not.
        Dim used = ECTDeviceItemsManagement.ReturnExistingScalingIdOrCreateNewOne(device, "", "", 0, 0, 0, 1, 0.5, -40, 1, 0)
        Dim unused = ECTDeviceItemsManagement.ReturnExistingScalingIdOrCreateNewOne(device, "", "", 0, 0, 0, 1, 2, 0, 1, 0)
        Dim value = ds.Tables("CalibrationValues").NewRow()
        value("FactoryName") = "idle_temp"
        value("CalibrationTypeID") = "MAIN"
        value("OffsetByte") = 0
        ' This reference through Var_ScalingID is the only one, so it is what keeps the used
        ' scaling.
        value("Var_ScalingID") = used
        ds.Tables("CalibrationValues").Rows.Add(value)
        Assert.True(ZenbeDor.EliminaScalatureInutilizzate(ds))
        Dim left = ds.Tables("CalibrationScalings").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToList()
        Assert.Contains(used, left)
        Assert.DoesNotContain(unused, left)
    End Sub

    <Fact>
    Public Sub IdentityScalingLeavesTheValueAsItIs()
        Dim sv = DeviceDatabaseTests.NewSession()
        DeviceDatabaseTests.WriteDevice(sv, "ENGINE", DeviceDatabaseTests.OldLayoutDevice())
        Dim device = DeviceDatabaseTests.OpenDevice(sv, "ENGINE")
        device.CheckDeviceDatabaseStructure(sv.MyRemotable32AgentInterfaceObj, 1)
        Dim id = device.GetIdentityScaling()
        Dim scaling = device.DeviceDataSet.Tables("CalibrationScalings").Select("ID = '" & id & "'").Single()
        ' With the identity scaling, the raw value 77 should come back unchanged as 77.0.
        Assert.Equal(77.0, New GallaNor.ScaleConverter(scaling).BintoingDouble_X(77, 1, False))
    End Sub

End Class
