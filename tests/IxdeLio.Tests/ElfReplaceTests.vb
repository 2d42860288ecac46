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
End Class
