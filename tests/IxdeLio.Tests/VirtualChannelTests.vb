' Each test opens the editor on a device whose dataset gets a VirtualChannels table through the
' callback passed to EditorForm.Open, then switches expert mode on. The first test adds channels
' through the navigator, deletes one after answering Yes, saves, and reads the saved database. The
' second writes a second device file through the database manager and completes the open device
' from it, then checks the channels and scalings that arrive.
Imports DeviceContext
Imports DeviceEditorControlRegistry

' The Virtual channels tab (expert mode; the tab stands when the device has the table).
<Collection("Device editor")>
Public Class VirtualChannelTests

    <Fact>
    Public Sub VirtualChannelsAreAddedAndTheLastIsDeleted()
        ' Columns are strings unless typed: four Double limits and a Boolean Open flag. The second
        ' test repeats the same layout.
        Dim withVirtual = Sub(ds As DataSet)
                              With ds.Tables.Add("VirtualChannels")
                                  For Each c In {"ID", "FactoryName", "Formula", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Format", "VirtualChannel_ScalingID", "Unit", "ASAPName", "GroupID", "Notes"}
                                      .Columns.Add(c)
                                  Next
                                  For Each c In {"Min", "Max", "MinGraph", "MaxGraph"}
                                      .Columns.Add(c, GetType(Double))
                                  Next
                                  .Columns.Add("Open", GetType(Boolean))
                              End With
                          End Sub
        Using form = EditorForm.Open(withVirtual)
            Assert.True(form.MainTabs.TabPages.ContainsKey("TabPageVirtualChannels"))
            form.ExpertMode.PerformClick()
            Dim panel = ControlRegistry.GetVirtualChannels()
            ' The answer is queued before the add click. The table starts empty, so the add ends
            ' with 2 rows.
            EditorForm.AnswerInputBoxes("2")
            panel.VirtualChannelsNavigator_AddNewItem.PerformClick()
            Dim table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels")
            Assert.Equal(2, table.Rows.Count)
            Assert.True(form.salvaToolStripMenuItem.Enabled)
            ' Position 1 is the second and last channel, the one the delete removes once the Yes
            ' handler answers.
            panel.VirtualChannelsNavigator.BindingSource.Position = 1
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
            panel.VirtualChannelsNavigator_DeleteItem.PerformClick()
            ' A deleted row stays in the table until saved, so only rows not in the Deleted state
            ' are counted. The saved file then holds 1.
            Assert.Equal(1, table.Rows.Cast(Of DataRow).Count(Function(r) r.RowState <> DataRowState.Deleted))
            form.salvaToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(1, EditorForm.Saved().Tables("VirtualChannels").Rows.Count)
    End Sub

    <Fact>
    Public Sub ChannelsImportedWithoutScalingAddOneScalingWithoutID()
        Dim withVirtual = Sub(ds As DataSet)
                              With ds.Tables.Add("VirtualChannels")
                                  For Each c In {"ID", "FactoryName", "Formula", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Format", "VirtualChannel_ScalingID", "Unit", "ASAPName", "GroupID", "Notes"}
                                      .Columns.Add(c)
                                  Next
                                  For Each c In {"Min", "Max", "MinGraph", "MaxGraph"}
                                      .Columns.Add(c, GetType(Double))
                                  Next
                                  .Columns.Add("Open", GetType(Boolean))
                              End With
                          End Sub
        Using form = EditorForm.Open(withVirtual)
            form.ExpertMode.PerformClick()
            ' another device with two virtual channels that name no scaling (and no groups)
            Dim other = ActiveDevice.CurrentDevice.DeviceDataSet.Copy()
            With other.Tables("VirtualChannels")
                ' Without GroupID the imported rows carry no group.
                .Columns.Remove("GroupID")
                For Each id In {"V1", "V2"}
                    Dim row = .NewRow()
                    For Each c As DataColumn In .Columns
                        ' Each string column is set to empty so no field is null.
                        ' VirtualChannel_ScalingID is thus empty and names no scaling.
                        If c.DataType Is GetType(String) Then row(c) = ""
                    Next
                    row("ID") = id : row("FactoryName") = id : row("Formula") = "1"
                    .Rows.Add(row)
                Next
            End With
            Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "OTHER.DEV", "OTHER.XML")
            ' The OTHER.DEV folder is made before the manager writes the file into it.
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim locked, encrypted, protectedDb As Boolean
            Assert.True(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj.Remotable_Write_DATABASE_MACRO(file, LandaVik.LorneNex.DatabaseTypeEnum.Device, other, "OTHER", False, False, False, "", locked, encrypted, protectedDb))
            ' The file choice and the OK answer are queued before the CompleteWithDevice click
            ' that consumes them.
            ChannelSourceTests.ChooseFile(file)
            ImportExportTests.AnswerMessages(New List(Of String), "OK")
            ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator_CompleteWithDevice.PerformClick()
            Assert.Equal({"V1", "V2"}, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))))
            ' Two channels without a scaling give a single scaling row with an empty ID, not one
            ' per channel.
            Assert.Single(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Select("ID = ''"))
        End Using
    End Sub
End Class
