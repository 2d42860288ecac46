' An ELF-bound device opened again from the device list.
<Collection("Device editor")>
Public Class ElfDeviceTests

    ' the ELF-bound device (its firmware's row in the list) asks, when opened, whether to validate it against its ELF
    <Fact>
    Public Sub ElfBoundDeviceOpenedAsksToValidateAgainstItsElf()
        Dim sv = IxdeLio.Generico.SharedVars
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            Assert.True(sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE.ENGINE_FW") >= 0)
        End Using
        ' message 20, the Yes/No question the editor's load asks for such a device, read as its message boxes read their texts
        Dim text = sv.ApplicationMenu.Tables("MsgBox").Select("ID = 'MSG20'").Select(Function(r) CStr(r(sv.Extern_LinguaSel))).ToArray()
        Assert.Equal({"Validate the device against its ELF file (automatic validation)?"}, text)
    End Sub
End Class
