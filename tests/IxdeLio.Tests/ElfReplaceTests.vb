Imports DeviceContext

' The ELF tab on a device bound to an ELF: another ELF chosen replaces it (the device written and listed under the new firmware).
<Collection("Device editor")>
Public Class ElfReplaceTests

    <Fact>
    Public Sub AnotherElfChosenRebindsTheDeviceUnderItsName()
        Dim sv = IxdeLio.Generico.SharedVars
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            ' the new ELF chosen in the file dialog (the identification symbol stays: it is not asked again)
            Dim elf = ElfBindingTests.CompileElf("ENGINE_FW2")
            DialogDriver.WhenShown(Function(c) TypeOf c Is ComboBox AndAlso c.Text = "" AndAlso c.FindForm().GetType().Name.Contains("Dialog"),
                                   Sub(c)
                                       c.Text = elf
                                       AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                   End Sub)
            Assert.True(form.SelectAndValidateElf(True))
            Assert.Equal("ENGINE_FW2", ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFName"))
            ' the open device is the new firmware's row of the device list
            Assert.Equal(sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE.ENGINE_FW2"), ActiveDevice.CurrentDevice.IndiceDevice)
            Assert.False(ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag)
        End Using
        Dim saved As New DataSet
        saved.ReadXml(Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ENGINE.ENGINE_FW2.XML"))
        Assert.Equal("ENGINE_FW2", saved.Tables("ELFData").Rows(0)("ELFName"))
        Assert.Equal("ECU-1.0", saved.Tables("ELFData").Rows(0)("ELFIDStringValue"))
    End Sub
    <Fact>
    Public Sub AnElfAnotherFirmwareOfTheDeviceUsesIsRefused()
        Dim sv = IxdeLio.Generico.SharedVars
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            Dim elf = ElfBindingTests.CompileElf("ENGINE_FW2")
            ' the device list holds another firmware of ENGINE bound to ENGINE_FW2
            Dim devices = sv.JalvaNoObj.deviceListDataSet.Tables("Devices")
            Dim other = devices.NewRow()
            other.ItemArray = devices.Rows(ActiveDevice.CurrentDevice.IndiceDevice).ItemArray
            other("ID") = devices.Rows.Count : other("ELFName") = "ENGINE_FW2" : other("ChildrenCount") = -1
            devices.Rows.Add(other)
            DialogDriver.WhenShown(Function(c) TypeOf c Is ComboBox AndAlso c.Text = "" AndAlso c.FindForm().GetType().Name.Contains("Dialog"),
                                   Sub(c)
                                       c.Text = elf
                                       AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                   End Sub)
            Dim shown As New List(Of String)
            ImportExportTests.AnswerMessages(shown, "OK")
            Assert.False(form.SelectAndValidateElf(True))
            Assert.Equal({"The ELF is already used by another firmware of this device."}, shown)
            Assert.Equal("ENGINE_FW", ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFName"))
        End Using
    End Sub
End Class
