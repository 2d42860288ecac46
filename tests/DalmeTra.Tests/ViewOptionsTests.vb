''' <summary>
''' View > Options (FrmCustomizeView, as the main form's menu shows it): the columns chosen there are kept in the profile's
''' settings and the windows' trees show only them.
''' </summary>
Public Class ViewOptionsTests

    <Fact>
    Public Sub ChosenColumnsAreKeptAndShown()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
            window.Calibration.CalibrazioneCaricata = True
            Dim group = CType(App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes(0), DevComponents.AdvTree.Node)
            For Each choice In {"Description_Option", "DisplayID_Option"}
                DialogDriver.WhenShown(Function(c) c.Name = choice,
                                       Sub(c)
                                           CType(c, RadioButton).Checked = True
                                           CType(DialogDriver.AllControls(c.FindForm()).First(Function(b) b.Name = "OK_Button"), Button).PerformClick()
                                       End Sub)
                Using options As New DalmeTra.FrmCustomizeView
                    options.ShowDialog()
                End Using
                ' Description only hides the identifier column, identifier only the description.
                Assert.Equal(choice = "DisplayID_Option", group.NodesColumns("cname").Visible)
                Assert.Equal(choice = "Description_Option", group.NodesColumns("cdesc").Visible)
            Next
            Assert.Equal("1", App.Data.StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, "DEFAULT", "Editor", "ColumnsVisibility"))
        End Using
    End Sub
End Class
