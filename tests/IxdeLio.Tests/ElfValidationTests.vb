Imports DeviceContext

' The ELF tab's Validate (validaIstantaneo): the device checked again against its ELF, each object found by its name.
<Collection("Device editor")>
Public Class ElfValidationTests

    <Fact>
    Public Sub ValidateTakesAddressesAndSizesFromTheElfAndClearsNamesItLacks()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            Dim channels = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            ' rpm now names the ELF's engine.rpm, at a wrong address and size; coolant is no symbol of it
            Dim rpm = channels.Select("FactoryName = 'rpm'").Single()
            rpm("FactoryName") = "engine.rpm" : rpm("Address") = "0x10000" : rpm("NByte") = 1
            Dim coolant = channels.Select("FactoryName = 'coolant'").Single()
            coolant("Address") = "0x10002"
            form.validaIstantaneo.PerformClick()
            Assert.StartsWith("0x", CStr(rpm("Address")))
            Assert.NotEqual("0x10000", CStr(rpm("Address")))
            Assert.Equal(2, CInt(rpm("NByte")))
            Assert.Equal("", CStr(coolant("Address")))
            Assert.Equal(0, CInt(coolant("NByte")))
        End Using
    End Sub
End Class
