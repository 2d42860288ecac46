''' <summary>
''' The options dialog (DalmeTra.Options, the main form's settings button): a setting changed in its property grid is kept
''' in the profile's settings at once and read back by the editor's start (StartupModule.LoadSettings).
''' </summary>
Public Class OptionsTests

    <Fact>
    Public Sub ChangedOptionIsKeptAndReadBack()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
            App.State.ApplicationState.MaxIterations = 0
            Using options As New DalmeTra.Options
                options.Show()
                Dim grid = options.Controls.OfType(Of DevComponents.DotNetBar.AdvPropertyGrid)().Single()
                Dim shown = grid.SelectedObject
                ComponentModel.TypeDescriptor.GetProperties(shown)("MapAxesSwap").SetValue(shown, True)
                options.Close()
            End Using
            App.State.ApplicationState.MaxIterations = 0
            App.Data.StartupModule.LoadSettings()
            Assert.Equal(1S, App.State.ApplicationState.MaxIterations)
            ' Given back (the other tests' maps keep their axes).
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.PModel, "SwapMapAxes", "Enabled", "0")
            App.State.ApplicationState.MaxIterations = 0
        End Using
    End Sub
End Class
