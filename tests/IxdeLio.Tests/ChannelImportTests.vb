Imports ECTDbClassLibrary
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
            Dim headers As String() = Nothing
            EditorForm.AnswerInputBoxes("1")
            DialogDriver.WhenShown(Function(c) c.Name = "aggiungi_selezione_variabili_elf" AndAlso c.Visible,
                Sub(add)
                    DialogDriver.WhenShown(Function(g) TypeOf g Is DataGridView AndAlso g.FindForm().Name = "FrmListaOggettiELF",
                        Sub(g)
                            Dim grid = CType(g, DataGridView)
                            headers = grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.HeaderText).ToArray()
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
            ' the list's first show: only the columns it leaves visible, worded
            Assert.Equal({"Used", "Name", "Address", "Size"}, headers)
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

    ' the Channels tab's "ELF variables": in the symbol check, the current channel (rpm) renamed after an ELF
    ' symbol and "Update database" takes that symbol's address and size
    <Fact>
    Public Sub UpdateDatabaseTakesTheElfSymbolFound()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            IxdeLio.Generico.ApplicationLevelSettingsObj = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
            Dim failure As Exception = Nothing
            DialogDriver.WhenShown(Function(c) c.Name = "UpdateDatabase" AndAlso c.FindForm().Visible,
                Sub(update)
                    Dim check = CType(update.FindForm(), IxdeLio.FrmELFSymbolsCheck)
                    check.NewName.Text = "engine.rpm"
                    GetType(IxdeLio.FrmELFSymbolsCheck).GetMethod("HandleNewNameKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(check, {check.NewName, New KeyEventArgs(Keys.Enter)})
                    ImportExportTests.AnswerMessages(New List(Of String), "Yes")
                    Try
                        CType(update, Button).PerformClick()
                    Catch ex As Exception
                        failure = ex
                    End Try
                    check.Close()
                End Sub)
            ControlRegistry.GetChannels().ChannelsNavigator_GestioneVariabiliELF.PerformClick()
            Assert.Null(failure)
            Dim rpm = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(0)
            Assert.Equal("engine.rpm", rpm("FactoryName"))
            Assert.StartsWith("0x004", CStr(rpm("Address")))
            Assert.Equal(2, CInt(rpm("NByte")))
        End Using
    End Sub

    ' the symbol check's current database: each row as high as its text needs (Mono draws no text in a lower one)
    <Fact>
    Public Sub ElfVariablesRowsAreHighEnoughForTheirText()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            IxdeLio.Generico.ApplicationLevelSettingsObj = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
            Dim rows As New List(Of String)
            DialogDriver.WhenShown(Function(c) c.Name = "UpdateDatabase" AndAlso c.FindForm().Visible,
                Sub(update)
                    Dim check = CType(update.FindForm(), IxdeLio.FrmELFSymbolsCheck)
                    For Each r As DataGridViewRow In check.CurrentTableGrid.Rows
                        rows.Add($"{r.Cells("FactoryName").Value} {r.Height >= r.GetPreferredHeight(r.Index, DataGridViewAutoSizeRowMode.AllCells, True)}")
                    Next
                    check.Close()
                End Sub)
            ControlRegistry.GetChannels().ChannelsNavigator_GestioneVariabiliELF.PerformClick()
            Assert.Equal({"rpm True", "coolant True"}, rows)
        End Using
    End Sub

    ''' <summary>The symbol check the Channels tab's "ELF variables" opens on the ELF-bound device, handed to seen
    ''' once shown, then closed.</summary>
    Private Shared Sub InSymbolCheck(seen As Action(Of IxdeLio.FrmELFSymbolsCheck))
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            IxdeLio.Generico.ApplicationLevelSettingsObj = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
            DialogDriver.WhenShown(Function(c) c.Name = "UpdateDatabase" AndAlso c.FindForm().Visible,
                Sub(update)
                    Dim check = CType(update.FindForm(), IxdeLio.FrmELFSymbolsCheck)
                    seen(check)
                    check.Close()
                End Sub)
            ControlRegistry.GetChannels().ChannelsNavigator_GestioneVariabiliELF.PerformClick()
        End Using
    End Sub

    ''' <summary>The name typed in the check and Return pressed: the symbols found listed.</summary>
    Private Shared Sub Search(check As IxdeLio.FrmELFSymbolsCheck, name As String)
        check.NewName.Text = name
        GetType(IxdeLio.FrmELFSymbolsCheck).GetMethod("HandleNewNameKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(check, {check.NewName, New KeyEventArgs(Keys.Enter)})
    End Sub

    Private Shared Function FoundLists(check As IxdeLio.FrmELFSymbolsCheck) As IEnumerable(Of DataGridView)
        Return AllControls(check).OfType(Of DataGridView).Where(Function(g) g.Name = "ListaElfa")
    End Function

    ' the symbol check's lists of the ELF's symbols (Structured, Complete) at the window's first show: their headings worded
    <Fact>
    Public Sub FoundSymbolsListsShowWordedHeadings()
        Dim headings As New List(Of String)
        InSymbolCheck(Sub(check)
                          For Each list In FoundLists(check)
                              headings.Add(String.Join(" ", list.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.HeaderText)))
                          Next
                      End Sub)
        Assert.Equal({"Used Name Address Size Elements Last element", ""}, headings)
    End Sub

    ' the symbol check's lists of the ELF's symbols found for the name typed (Structured, Complete): rows as high as their text needs
    <Fact>
    Public Sub FoundSymbolsRowsAreHighEnoughForTheirText()
        Dim rows As New List(Of String)
        InSymbolCheck(Sub(check)
                          Search(check, "engine.rpm")
                          For Each list In FoundLists(check)
                              For Each r As DataGridViewRow In list.Rows
                                  rows.Add($"{r.Cells("FactoryName").Value} {r.Height >= r.GetPreferredHeight(r.Index, DataGridViewAutoSizeRowMode.AllCells, True)}")
                              Next
                          Next
                      End Sub)
        Assert.Equal({"engine.rpm True"}, rows)
    End Sub

    ' an array's first element typed (table[0] of uint16_t table[3]): the size offered spans its three elements
    <Fact>
    Public Sub TypedArrayElementOffersTheWholeArraySize()
        Dim size As String = Nothing
        InSymbolCheck(Sub(check)
                          Search(check, "table[0]")
                          size = check.SizeLab.Text
                      End Sub)
        Assert.Equal("6", size)
    End Sub

    ' the same lists after their searches (Structured two, then Complete one): each column as wide as its heading and its cells' text
    <Fact>
    Public Sub FoundSymbolsColumnsFitTheirCells()
        Dim cut As New List(Of String)
        InSymbolCheck(Sub(check)
                          Search(check, "engine")
                          Search(check, "table")
                          check.ListsTabControl.SelectedIndex = 1
                          Search(check, "table")
                          For Each list In FoundLists(check)
                              For Each c In list.Columns.Cast(Of DataGridViewColumn).Where(Function(x) x.Visible)
                                  If list.Rows.Cast(Of DataGridViewRow).Any(Function(r) TextRenderer.MeasureText(CStr(r.Cells(c.Index).FormattedValue), list.Font).Width > c.Width) Then cut.Add(c.Name)
                                  If c.HeaderCell.PreferredSize.Width > c.Width Then cut.Add(c.HeaderText)
                              Next
                          Next
                      End Sub)
        Assert.Empty(cut)
    End Sub

    <Fact>
    Public Sub ChannelsAreCompletedFromAnotherDevice()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ' another device: ENGINE's channels with rpm and a new one, oil
            Dim other = ActiveDevice.CurrentDevice.DeviceDataSet.Copy()
            With other.Tables("Channels")
                While .Rows.Count > 1
                    .Rows.RemoveAt(1)
                End While
                Dim oil = .NewRow()
                oil.ItemArray = .Rows(0).ItemArray
                oil("FactoryName") = "oil" : oil("VarNameL1") = "Oil temperature" : oil("Address") = "0x10004" : oil("TabAdr") = 1
                .Rows.Add(oil)
            End With
            Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "OTHER.DEV", "OTHER.XML")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim locked, encrypted, protectedDb As Boolean
            Assert.True(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj.Remotable_Write_DATABASE_MACRO(file, LandaVik.LorneNex.DatabaseTypeEnum.Device, other, "OTHER", False, False, False, "", locked, encrypted, protectedDb))
            ' the editor is hidden and shown again: shown here for the first time, its Load (the start) is not run again
            RemoveHandler form.Load, CType([Delegate].CreateDelegate(GetType(EventHandler), form, "HandleFormLoad"), EventHandler)
            ChannelSourceTests.ChooseFile(file)
            ControlRegistry.GetChannels().ChannelsNavigator_CompleteWithDevice.PerformClick()
            Dim channels = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            Assert.Equal({"rpm", "coolant", "oil"}, channels.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FactoryName"))))
            Assert.Equal("0x10004", channels.Rows(2)("Address"))
            Assert.True(form.Visible AndAlso form.Enabled)
        End Using
    End Sub
End Class
