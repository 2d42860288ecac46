' Checks the A2L import behind the Channels panel's navigator button. Each test writes a small
' ENGINE.A2L into the device data folder, overwriting whatever an earlier test left there. It then
' queues ChooseFile so the open dialog picks that file, clicks the import button, and checks what
' the import added. The results checked are the channel's fields, the count reported in the
' message, and, for an ELF-bound device, the address-table entry. ChooseFile must run before the
' click, because its handler waits for a dialog that the click opens.
Imports DeviceContext
Imports DeviceEditorControlRegistry

' The Channels tab's completions (expert mode): channels a device lacks taken from an A2L file's
' measurements, the file chosen in the open dialog.
<Collection("Device editor")>
Public Class ChannelSourceTests

    ''' <summary>Chooses the file in the next open dialog.</summary>
    Friend Shared Sub ChooseFile(file As String)
        ' The file box is found as an empty ComboBox on a form whose type name contains Dialog,
        ' and only the first match is handled.
        DialogDriver.WhenShown(Function(c) TypeOf c Is ComboBox AndAlso c.Text = "" AndAlso c.FindForm().GetType().Name.Contains("Dialog"),
                               Sub(c)
                                   c.Text = file
                                   ' The button is found by its caption, so this depends on the
                                   ' dialog showing the text Open.
                                   AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                               End Sub)
    End Sub

    <Fact>
    Public Sub ChannelsAreCompletedFromTheMeasurementsOfAnA2l()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.A2L")
            ' The doubled quotes in the literal are single quotes in the file. Unit degC comes
            ' from the COMPU_METHOD, and UBYTE is one byte, which gives the expected NByte of 1.
            IO.File.WriteAllText(file, "ASAP2_VERSION 1 61
/begin PROJECT P """"
 /begin MODULE M """"
  /begin COMPU_METHOD CM_TEMP """" RAT_FUNC ""%5.1"" ""degC"" COEFFS 0 1 0 0 0 1 /end COMPU_METHOD
  /begin MEASUREMENT oil_temp ""Oil temperature"" UBYTE CM_TEMP 0 0 0 255 ECU_ADDRESS 0x10004 /end MEASUREMENT
 /end MODULE
/end PROJECT
")
            ChooseFile(file)
            ControlRegistry.GetChannels().ChannelsNavigator_ImportFromA2l.PerformClick()
            ' Single fails if the import added no oil_temp channel or added it twice.
            Dim oil = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("FactoryName = 'oil_temp'").Single()
            Assert.Equal("degC", oil("Unit"))
            Assert.Equal(1, CInt(oil("NByte")))
        End Using
    End Sub

    <Fact>
    Public Sub MessageFiftyNineCountsTheChannelsAdded()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.A2L")
            IO.File.WriteAllText(file, "ASAP2_VERSION 1 61
/begin PROJECT P """"
 /begin MODULE M """"
  /begin COMPU_METHOD CM """" RAT_FUNC ""%5.1"" """" COEFFS 0 1 0 0 0 1 /end COMPU_METHOD
  /begin MEASUREMENT oil_temp """" UBYTE CM 0 0 0 255 ECU_ADDRESS 0x10004 /end MEASUREMENT
  /begin MEASUREMENT gear """" UBYTE CM 0 0 0 255 ECU_ADDRESS 0x10005 /end MEASUREMENT
 /end MODULE
/end PROJECT
")
            ChooseFile(file)
            Dim shown As New List(Of String)
            ' The message text goes into shown and the message is answered with OK.
            ImportExportTests.AnswerMessages(shown, "OK")
            ' SlaveMode is off only around the click; Finally sets it back to True even if the
            ' import throws.
            IxdeLio.Generico.SharedVars.SlaveMode = False
            Try
                ControlRegistry.GetChannels().ChannelsNavigator_ImportFromA2l.PerformClick()
            Finally
                IxdeLio.Generico.SharedVars.SlaveMode = True
            End Try
            ' Two measurements, oil_temp and gear, give a count of 2 at the end of the message.
            Assert.EndsWith(" 2", shown.Single())
        End Using
    End Sub

    ' on an ELF device the channels added are numbered after the ones there (their address-table entries)
    <Fact>
    Public Sub ChannelsAddedToAnElfDeviceGetTheirAddressTableEntries()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ' The device is bound to an ELF before the import, which is what makes the
            ' address-table numbering apply.
            ElfBindingTests.BindElf(form)
            Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.A2L")
            IO.File.WriteAllText(file, "ASAP2_VERSION 1 61
/begin PROJECT P """"
 /begin MODULE M """"
  /begin COMPU_METHOD CM """" RAT_FUNC ""%5.1"" """" COEFFS 0 1 0 0 0 1 /end COMPU_METHOD
  /begin MEASUREMENT engine.temp """" SBYTE CM 0 0 -128 127 ECU_ADDRESS 0 /end MEASUREMENT
 /end MODULE
/end PROJECT
")
            ChooseFile(file)
            ' message 57 (read the ELF again) answered No
            ImportExportTests.AnswerMessages(New List(Of String), "No")
            ControlRegistry.GetChannels().ChannelsNavigator_ImportFromA2l.PerformClick()
            Dim channels = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            Dim temp = channels.Select("FactoryName = 'engine.temp'").Single()
            ' The channel's TabAdr equals its row index, so it is numbered after the channels
            ' already there.
            Assert.Equal(channels.Rows.IndexOf(temp), CInt(temp("TabAdr")))
            ' MappaITS holds the measurement name at that same entry.
            Assert.Equal("engine.temp", ActiveDevice.CurrentDevice.MappaITS(CInt(temp("TabAdr"))))
        End Using
    End Sub
End Class
