Imports DeviceContext
Imports DeviceEditorControlRegistry

' Channels of an ELF device taken from its ELF's symbols: the symbol check the Channels tab opens
' after an add, its "Add the selection" listing the ELF's symbols.
<Collection("Device editor")>
Public Class ChannelImportTests

    <Fact>
    Public Sub ElfSymbolsPickedBecomeChannelsWithTheirAddressesAndSizes()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            IxdeLio.Generico.ApplicationLevelSettingsObj = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
            ' one channel added; in the check the ELF's symbols listed, engine.rpm and engine.temp picked
            Dim picked As New Dictionary(Of String, DataRow)
            EditorForm.AnswerInputBoxes("1")
            DialogDriver.WhenShown(Function(c) c.Name = "aggiungi_selezione_variabili_elf" AndAlso c.Visible,
                Sub(add)
                    DialogDriver.WhenShown(Function(g) TypeOf g Is DataGridView AndAlso g.FindForm().Name = "FrmListaOggettiELF",
                        Sub(g)
                            Dim grid = CType(g, DataGridView)
                            grid.ClearSelection()
                            For Each r As DataGridViewRow In grid.Rows
                                Dim symbol = CType(r.DataBoundItem, DataRowView).Row
                                If {"engine.rpm", "engine.temp"}.Contains(CStr(symbol("FullName"))) Then
                                    r.Selected = True
                                    picked(CStr(symbol("FullName"))) = symbol
                                End If
                            Next
                            AllControls(g.FindForm()).OfType(Of Button).First(Function(b) b.Name = "_cmd_0").PerformClick()
                        End Sub)
                    CType(add, Button).PerformClick()
                    add.FindForm().Close()
                End Sub)
            ControlRegistry.GetChannels().ChannelsNavigator_AddNewItem.PerformClick()
            Assert.Equal(2, picked.Count)
            Dim channels = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            For Each symbol In picked.Values
                Dim channel = channels.Select($"FactoryName = '{symbol("FullName")}'").Single()
                Assert.Equal(CStr(symbol("Address")), CStr(channel("Address")))
                Assert.Equal(CInt(symbol("Size")), CInt(channel("NByte")))
            Next
            Assert.Equal(2, CInt(channels.Select("FactoryName = 'engine.rpm'").Single()("NByte")))
        End Using
    End Sub
End Class
