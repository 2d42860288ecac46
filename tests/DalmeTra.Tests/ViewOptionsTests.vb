''' <summary>
''' View > Options (FrmCustomizeView, as the main form's menu shows it): the columns chosen there are kept in the profile's
''' settings and the windows' trees show only them.
''' </summary>
Public Class ViewOptionsTests

    <Fact>
    Public Sub ChosenColumnsAreKeptAndShown()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            ' Setting writes are turned on so that the chosen option is stored and can be read
            ' back at the end.
            App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
            window.Calibration.CalibrazioneCaricata = True
            ' The first child under the tree's root; its columns show the effect of each choice.
            Dim group = CType(App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes(0), DevComponents.AdvTree.Node)
            For Each choice In {"Description_Option", "DisplayID_Option"}
                ' The handler checks the radio button with this name and clicks OK on the same
                ' form, so that the modal dialog closes without a person.
                DialogDriver.WhenShown(Function(c) c.Name = choice,
                                       Sub(c)
                                           CType(c, RadioButton).Checked = True
                                           CType(DialogDriver.AllControls(c.FindForm()).First(Function(b) b.Name = "OK_Button"), Button).PerformClick()
                                       End Sub)
                Using options As New DalmeTra.FrmCustomizeView
                    ' ShowDialog returns only once the handler's OK click has closed the form.
                    options.ShowDialog()
                End Using
                ' Description only hides the identifier column, identifier only the description.
                Assert.Equal(choice = "DisplayID_Option", group.NodesColumns("cname").Visible)
                Assert.Equal(choice = "Description_Option", group.NodesColumns("cdesc").Visible)
            Next
            ' After both choices, the DEFAULT profile's stored ColumnsVisibility is the value left
            ' by the last one, the identifier-only choice.
            Assert.Equal("1", App.Data.StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, "DEFAULT", "Editor", "ColumnsVisibility"))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnWidthIsInReachAndApplied()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
            window.Calibration.CalibrazioneCaricata = True
            Dim group = CType(App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes(0), DevComponents.AdvTree.Node)
            Dim cutOff As New List(Of String)
            ' Before choosing best fit, the handler checks the option's placement in the form.
            DialogDriver.WhenShown(Function(c) c.Name = "ColumnSizeBestFitMode_Option",
                                   Sub(c)
                                       ' The choice and each box around it lie inside the one that holds it.
                                       Dim inner = c
                                       ' The walk goes up one parent at a time until it reaches
                                       ' the form, which has no parent.
                                       While inner.Parent IsNot Nothing
                                           ' A control whose bounds fall outside its parent's
                                           ' client area is recorded by name.
                                           If Not inner.Parent.ClientRectangle.Contains(inner.Bounds) Then cutOff.Add(inner.Name)
                                           inner = inner.Parent
                                       End While
                                       CType(c, RadioButton).Checked = True
                                       CType(DialogDriver.AllControls(c.FindForm()).First(Function(b) b.Name = "OK_Button"), Button).PerformClick()
                                   End Sub)
            Using options As New DalmeTra.FrmCustomizeView
                options.ShowDialog()
            End Using
            ' An empty list means the option and every container around it are fully in view.
            Assert.Empty(cutOff)
            ' Best fit: the columns size themselves to their content.
            Assert.True(group.NodesColumns("cdesc").Width.AutoSize)
        End Using
    End Sub
End Class
