' Checks the Edit button end to end: GEARBOX is written beside ENGINE, the editor is replaced by a
' shell script that records its arguments, and the registry's install path points at the script's
' folder for the click only. The script must get /EDIT with GEARBOX's index from a freshly loaded
' list, and the grid must show the file's description again.
Imports ECTDbClassLibrary
Imports LandaVik
Imports Microsoft.Win32

' The device list (IxdeLio.exe) the main menu's Devices button starts: Edit starts the device editor
' IxdeLio2.exe on the device chosen, and the list is read again when the editor has ended.
<Collection("Device editor")>
Public Class DeviceListTests

    ''' <summary>
    ''' Writes a minimal device through the database manager as name.DEV\name.XML, and the list
    ''' shows its TabCan description, the name plus " unit"; a failed write fails the test.
    ''' </summary>
    Private Shared Sub WriteDevice(folder As String, name As String)
        Dim ds As New DataSet(name)
        ds.Tables.Add("TabCan").Columns.Add("Descrizione")
        ds.Tables("TabCan").Rows.Add(name & " unit")
        ds.Tables.Add("Channels").Columns.Add("FactoryName")
        ds.Tables.Add("CAN_Id").Columns.Add("ToEcu_App_CAN_Id")
        ds.Tables("CAN_Id").Rows.Add("0x7e0")
        Directory.CreateDirectory(Path.Combine(folder, name & ".DEV"))
        Dim locked, encrypted, protectedDb As Boolean
        Assert.True(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj.Remotable_Write_DATABASE_MACRO(Path.Combine(folder, name & ".DEV", name & ".XML"), LorneNex.DatabaseTypeEnum.Device, ds, name, False, False, False, "", locked, encrypted, protectedDb))
    End Sub

    <Fact>
    Public Sub EditStartsTheEditorOnTheChosenDeviceAndTheListIsReadAgainWhenItEnds()
        EditorSession.OpenEngine()
        Dim devices = Folders.GET_Directory_Data_ECT("DEVICE")
        WriteDevice(devices, "GEARBOX")
        ' the editor stands in a Bin of its own: it writes its command line
        Dim install = Path.Combine(Path.GetTempPath(), "ixdelio" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(install, "Bin"))
        Dim editor = Path.Combine(install, "Bin", "IxdeLio2.exe")
        Dim args = Path.Combine(install, "args.txt")
        ' The script writes its arguments on one line to args.txt, and chmod makes it runnable
        ' before Edit starts it.
        File.WriteAllText(editor, $"#!/bin/sh{vbLf}echo ""$@"" > ""{args}""{vbLf}")
        Process.Start("chmod", $"+x ""{editor}""").WaitForExit()

        Using list As New EctDeviceList.DeviceListForm
            list.Show()
            Assert.Equal({"ENGINE", "GEARBOX"}, list.ListaDevice.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ValueColumn").Value)))
            ' the index the editor reads: the device's row of the device list
            Dim listed As New JalvaNo
            listed.LoadDeviceListDataTableFromFileAndAddMultiDevice(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Nothing, LorneNex.AlterDeviceEnum.DeviceMfcEdit, "Tests", False, True, False)
            Dim gearbox = listed.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("GEARBOX")
            list.ListaDevice.CurrentCell = list.ListaDevice.Rows(1).Cells("ValueColumn")
            ' Spoiled so that "GEARBOX unit" comes back only if the list is read again after the
            ' editor ends.
            list.ListaDevice.Rows(1).Cells("DescriptionColumn").Value = "not read again"
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", install)
            Try
                list.EditCommand.PerformClick()
            Finally
                ' Restored even if the click throws, so later tests run against the real install.
                Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", EditorSession.Install())
            End Try
            ' Trim drops the newline that echo appends.
            Assert.Equal("/EDIT " & gearbox, File.ReadAllText(args).Trim())
            Assert.Equal("GEARBOX unit", list.ListaDevice.Rows(1).Cells("DescriptionColumn").Value)
            list.Close()
        End Using
    End Sub
End Class
