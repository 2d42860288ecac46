Imports DeviceContext

' The ELF tab: an ELF loaded for the device binds it (its name, date and identification symbol).
<Collection("Device editor")>
Public Class ElfBindingTests

    ''' <summary>Compiles data/ecu.c (gcc, DWARF 3) into the device's ELF folder (or the folder given) as name.ELF.</summary>
    Friend Shared Function CompileElf(name As String, Optional folder As String = Nothing) As String
        folder = If(folder, Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ELF"))
        Directory.CreateDirectory(folder)
        Dim elf = Path.Combine(folder, name & ".ELF")
        Dim source = Path.Combine(Path.GetDirectoryName(GetType(ElfBindingTests).Assembly.Location), "data", "ecu.c")
        Using p = Process.Start(New ProcessStartInfo("gcc", $"-g -gdwarf-3 -O0 -no-pie -o ""{elf}"" ""{source}""") With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Return elf
    End Function

    ''' <summary>The ELF of data/ecu.c chosen in the ELF tab for the open device (its identification
    ''' symbol the first of its symbols, ecu_id[0]), built in the device's ELF folder or the folder given;
    ''' seen is handed the symbol list before its OK; byButton: chosen from the tab's button, which builds the panels again.</summary>
    Friend Shared Sub BindElf(form As CanIdEditor.DeviceEditorForm, Optional folder As String = Nothing, Optional seen As Action(Of Form) = Nothing, Optional byButton As Boolean = False)
        Dim elf = CompileElf("ENGINE_FW", folder)
        ' the ELF chosen in the file dialog, then the identification symbol from its symbols (the first, ecu_id[0])
        DialogDriver.WhenShown(Function(c) TypeOf c Is ComboBox AndAlso c.Text = "" AndAlso c.FindForm() IsNot form AndAlso c.FindForm().GetType().Name.Contains("Dialog"),
                               Sub(c)
                                   c.Text = elf
                                   DialogDriver.WhenShown(Function(g) TypeOf g Is DataGridView AndAlso g.FindForm().Name = "frmListaStringhePlain",
                                                          Sub(g)
                                                              seen?.Invoke(g.FindForm())
                                                              AllControls(g.FindForm()).OfType(Of Button).First(Function(b) b.Name = "ok").PerformClick()
                                                          End Sub)
                                   AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                               End Sub)
        If byButton Then EditorForm.Call(form, "ButtonElfOriented_Click", form.ButtonElfOriented, EventArgs.Empty) Else Assert.True(form.SelectAndValidateElf(True))
    End Sub

    <Fact>
    Public Sub LoadedElfBindsTheDeviceToItsIdentificationSymbol()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            BindElf(form)
            Assert.True(ActiveDevice.CurrentDevice.ElfOriented)
            Assert.Equal("ECU-1.0", form.DescrizioneDiTabCan.Text)
        End Using
        ' the device is written under its name and its ELF's
        Dim saved As New DataSet
        saved.ReadXml(Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ENGINE.ENGINE_FW.XML"))
        Dim elfData = saved.Tables("ELFData").Rows(0)
        Assert.Equal("ENGINE_FW", elfData("ELFName"))
        Assert.Equal("ecu_id[0]", elfData("ELFIDStringName"))
        Assert.Equal("ECU-1.0", elfData("ELFIDStringValue"))
        ' its address as the decimal text the firmware check reads with Val (JalvaNo.DefineSourceRelatedParameters)
        Assert.NotEqual(0.0, Val(elfData("ELFIDStringAddress")))
    End Sub

    ' the bind builds the Groups tab again: a first group added after it is added, and its row reads
    <Fact>
    Public Sub GroupAddedAfterTheBindIsListed()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            BindElf(form, byButton:=True)
            EditorForm.AnswerInputBoxes("GR65")
            DeviceEditorControlRegistry.ControlRegistry.GetGroups().Groups_Navigator_Aggiungi.PerformClick()
            Dim grid = DeviceEditorControlRegistry.ControlRegistry.GetGroups().GROUP_DATAGRID
            Assert.Equal({"GR65"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
        End Using
    End Sub

    ' the bind builds the Formulas page again: greyed while its descriptor has no start symbol; with one, a
    ' formula added from the page on screen is listed there and takes the text typed
    <Fact>
    Public Sub FormulasPageAfterTheBindFollowsItsDescriptor()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            BindElf(form, byButton:=True)
            Dim device = ActiveDevice.CurrentDevice
            FullDevice.NewDescriptor(device, "DES65")
            Assert.False(form.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas").Enabled)
            device.DeviceDataSet.Tables("CalibrationTypes").Select("ID = 'DES65'").Single()("Address") = "table"
            DeviceCalibration.CalibrationImporter.InitializeDeviceEditor()
            Dim shown = form.Formulas_Sfondo.Controls.OfType(Of IxdeLio.FormulasControl)().First()
            EditorForm.AnswerInputBoxes("F1")
            shown.Formulas_Navigator_Aggiungi.PerformClick()
            Assert.Equal(1, shown.Formulas_Navigator.BindingSource.Count)
            ' its formula typed, the box emptied on the way
            For Each typed In {"#B", "", "#B*2+1"}
                shown.FORMULA_CONTENT.Text = typed
            Next
            Assert.Equal("#B*2+1", device.DeviceDataSet.Tables("CalibrationFormulas").Select("ID = 'F1'").Single()("Formula"))
        End Using
    End Sub

    ' the identification-symbol list's buttons and the ELF tab's third row (the identification string's value) read what they do and show
    <Fact>
    Public Sub SymbolListButtonsAndIdentificationValueRowReadWhatTheyAre()
        Dim buttons As String() = Nothing
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            BindElf(form, seen:=Sub(list) buttons = {"ok", "annulla"}.Select(Function(n) AllControls(list).First(Function(b) b.Name = n).Text).ToArray())
            Assert.Equal({"OK", "Cancel"}, buttons)
            Assert.Equal("ECU-1.0", form.ElfIdBox.Text)
            Assert.Equal("ID string value", form.Label4.Text)
        End Using
    End Sub

    ' a later session that does not validate (message 20 answered No) does not read the ELF: saving keeps the
    ' identification symbol's value and address
    <Fact>
    Public Sub SavingWithoutReadingTheElfKeepsTheIdentification()
        Dim file As String
        Dim bound As New DataSet
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            BindElf(form)
            file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ENGINE.ENGINE_FW.XML")
            bound.ReadXml(file)
            IxdeLio.Generico.elfo = Nothing
            IxdeLio.Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = False
            DeviceCalibration.CalibrationImporter.SaveDeviceDatabase()
        End Using
        Dim saved As New DataSet
        saved.ReadXml(file)
        Assert.Equal("ECU-1.0", saved.Tables("ELFData").Rows(0)("ELFIDStringValue"))
        Assert.Equal(bound.Tables("ELFData").Rows(0)("ELFIDStringAddress"), saved.Tables("ELFData").Rows(0)("ELFIDStringAddress"))
    End Sub
End Class
