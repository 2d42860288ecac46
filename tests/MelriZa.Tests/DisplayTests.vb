' Drives the displays' main window end to end through the shared DisplaySession fixture. Each test
' opens a display file on the session's page, picks channels of the simulated device ENGINE
' through the channel dialog, and points the ECU's static table at memory it writes. It then pumps
' the message loop until the window shows, logs, charts, saves or mails what the ECU holds. Every
' class joins the "Displays" collection, so xUnit runs them one at a time on one fixture, and
' windows, ECU memory, permission bytes and files left by one test stay for the next. Dialogs are
' answered by WhenShown handlers, which must be registered before the click that opens them.
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports LandaVik

''' <summary>
''' Display windows opened from and closed to files, with no channel in them; the last test calls
''' the title parser directly.
''' </summary>
<Collection("Displays")>
Public Class DisplayTests

    <Fact>
    Public Sub DisplayFileOpensAsAWindowOfTheSelectedPage()
        Dim file = DisplaySession.WriteEmptyDisplay("EMPTY")
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(file)
        ' Only a non-negative index counts as an opened window; the same index w then addresses
        ' the window in FormStates, DisplayForms and ControlCache alike.
        Assert.True(w >= 0)
        Assert.True(DisplayState.FormStates(w).Loaded)
        Assert.Equal("EMPTY", DisplayState.FormStates(w).DatabaseName)
        ' on screen where and as large as the file places it
        Dim form = CType(DisplayState.DisplayForms(w).ChildForm, Form)
        ' The pump lets the form's load and layout messages run before its visibility and bounds
        ' are read.
        DisplaySession.Pump(500)
        Assert.True(form.Visible)
        ' Rectangle takes x, y, width, height: x is the file's Left (20), y its Top (10), and 400
        ' by 300 its Width and Height, as WriteEmptyDisplay wrote them.
        Assert.Equal(New Drawing.Rectangle(20, 10, 400, 300), form.Bounds)
    End Sub

    <Fact>
    Public Sub ClosingAChangedDisplayAsksToSaveItNamingIt()
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("ASKED"))
        DisplaySession.Pump(500)
        ' DataModified is set by hand instead of editing a control, so the close path meets a
        ' changed window.
        DisplayState.DisplayForms(w).DataModified = True
        Dim shown As String = Nothing
        ' Registered before Close, since the question box blocks the close. The handler keeps the
        ' box's text and answers No, so the close goes on without saving.
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "No" AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   Dim box = c.FindForm()
                                   shown = DialogDriver.MessageText(box)
                                   CType(c, Button).PerformClick()
                               End Sub)
        CType(DisplayState.DisplayForms(w).ChildForm, Form).Close()
        DisplaySession.Pump(500)
        ' \S* lets a folder without spaces precede ASKED; ^ and $ make the whole text match.
        Assert.Matches("^Save the changes to the display \(\S*ASKED\)\?$", shown)
        ' Answering No still closes the window: its state slot is left unloaded.
        Assert.False(DisplayState.FormStates(w).Loaded)
    End Sub

    ''' <summary>Select by factory name on a memory window: its name is the title's text after "(", up to ")" or, when the title lacks it, to the end.</summary>
    <Fact>
    Public Sub FactoryNameOfATitleWithoutClosingParenthesisRunsToItsEnd()
        Assert.Equal("rpm", CalibrationWindowLoader.ExtractParenthesizedText("Speed(rpm)"))
        Assert.Equal("rpm", CalibrationWindowLoader.ExtractParenthesizedText("Speed(rpm"))
    End Sub
End Class

''' <summary>
''' Live values read through the ECU's static table, shown in each channel's representation.
''' </summary>
<Collection("Displays")>
Public Class MonitoringTests

    <Fact>
    Public Sub MeasureBoxShowsTheValueTheEcuHolds()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        ' rpm receives, by reference, the measure box OpenRpmDisplay builds, with 1234 already
        ' written at 0x20000 through static table entry 0.
        Dim w = DisplaySession.OpenRpmDisplay("LIVE", 1234UL, rpm)
        Assert.Equal("rpm", rpm.VarAddressAndSize.VarSource.FactoryName)
        ' a device naming no colours: the value in the program's default black on white
        Assert.Equal(0, rpm.CustomValueForecolor)
        ' As RGB integers, &HFFFFFF is white and 0 is black.
        Assert.Equal(&HFFFFFF, rpm.CustomValueBackcolor)
        ' the channel has no format and no representation bits: its value shows in decimal
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "1234", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        ' Only the ECU's memory changes here; the window's polling must pick the new value up
        ' within the 15 seconds.
        DisplaySession.WriteEcu(&H20000UL, 4321UL, 2)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "4321", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        ' the window with its channel stays on screen
        Assert.True(CType(DisplayState.DisplayForms(w).ChildForm, Form).Visible)
    End Sub

    <Fact>
    Public Sub SignedChannelsOfOneAndTwoBytesShowTheirNegativeValues()
        ' The same wait for the first server node that OpenRpmDisplay starts with, since this test
        ' builds its window by hand.
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("SIGNED"))
        Dim window = DisplayState.DisplayForms(w)
        DisplaySession.PickChannel("coolant")
        window.BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        ' entry 6 still says 4 bytes when the box is built: the box follows the table read again below
        DisplaySession.WriteEcu(&H10028UL, 4UL, 1)
        DisplaySession.PickChannel("torque")
        window.BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        ' Looks a box up by its channel's factory name, since the window now holds two boxes and
        ' Single() over the whole cache would fail.
        Dim box = Function(name As String) DisplayState.ControlCache(w).Values.Single(Function(c) c.VarAddressAndSize.VarSource.FactoryName = name)
        ' coolant (1 byte, x - 40) at static table entry 1, torque (2 bytes) at entry 6
        DisplaySession.WriteStaticTableEntry(1, &H20040UL, 1)
        DisplaySession.WriteStaticTableEntry(6, &H20042UL, 2)
        DisplaySession.WriteEcu(&H20040UL, 130UL, 1)
        ' 0xFF38 is 65336; read as a signed 16-bit value it is 65336 - 65536.
        DisplaySession.WriteEcu(&H20042UL, &HFF38UL, 2)
        ' The window reads the device's addresses again, so both boxes follow the entries just
        ' written instead of those read when they were built.
        window.ReactivateDevice("ENGINE", False)
        Dim shown = Function() window.GetValueText(box("coolant")) & " " & window.GetValueText(box("torque"))
        ' 130 is -126, less 40; 0xFF38 is -200
        Assert.True(DisplaySession.PumpUntil(Function() shown() = "-166 -200", 15000), shown())
        ' 45 - 40 = 5 for coolant. 300 has its top bit clear, so the signed and the unsigned
        ' readings agree.
        DisplaySession.WriteEcu(&H20040UL, 45UL, 1)
        DisplaySession.WriteEcu(&H20042UL, 300UL, 2)
        Assert.True(DisplaySession.PumpUntil(Function() shown() = "5 300", 15000), shown())
    End Sub

    <Fact>
    Public Sub EachBoxShowsTheEcusValueInItsChannelsRepresentation()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("FORMATS"))
        Dim window = DisplayState.DisplayForms(w)
        ' One pick and one build per channel, in this order, leaves four boxes in the cache, told
        ' apart by factory name.
        For Each name In {"rpm", "torque", "gear", "flags"}
            DisplaySession.PickChannel(name)
            window.BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        Next
        ' rpm unsigned (entry 0), torque signed (6), gear hexadecimal (7), flags binary (8)
        DisplaySession.WriteStaticTableEntry(0, &H20000UL, 2)
        DisplaySession.WriteStaticTableEntry(6, &H20042UL, 2)
        DisplaySession.WriteStaticTableEntry(7, &H20050UL, 1)
        DisplaySession.WriteStaticTableEntry(8, &H20051UL, 1)
        ' 40000 is above 32767 and shows as 40000 because rpm is unsigned; read as a signed
        ' channel, the same bits would give 40000 - 65536 = -25536.
        DisplaySession.WriteEcu(&H20000UL, 40000UL, 2)
        DisplaySession.WriteEcu(&H20042UL, &HFF38UL, 2)
        ' 0x5A should show in hexadecimal as "0x5A". 0xA5 (165) should show in binary as
        ' 1010.0101b, its two nibbles split by a point.
        DisplaySession.WriteEcu(&H20050UL, &H5AUL, 1)
        DisplaySession.WriteEcu(&H20051UL, &HA5UL, 1)
        window.ReactivateDevice("ENGINE", False)
        Dim shown = Function() String.Join(" ", {"rpm", "torque", "gear", "flags"}.Select(Function(n) window.GetValueText(DisplayState.ControlCache(w).Values.Single(Function(c) c.VarAddressAndSize.VarSource.FactoryName = n))))
        ' The texts are joined in the order of the names, so the expected string fixes each box's
        ' format: unsigned, signed, hex, binary.
        Assert.True(DisplaySession.PumpUntil(Function() shown() = "40000 -200 0x5A 1010.0101b", 15000), shown())
    End Sub
End Class

''' <summary>
''' Opening the value editor depends on the simulated interface's permission bytes.
''' </summary>
<Collection("Displays")>
Public Class WritingTests

    <Fact>
    Public Sub ValueEditorOpensOnlyWithTheInterfacesWriteRight()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("WRITE", 100UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "100", 15000), window.GetValueText(rpm))
        Try
            ' the simulated interface grants nothing: no value editor opens
            DisplaySession.SetInterfaceRights(0)
            ' With no rights, EditMeasureValue leaves ValueWriters without an entry under the
            ' box's MyKeyInCollection.
            window.EditMeasureValue(rpm)
            Assert.False(window.ValueWriters.ContainsKey(rpm.MyKeyInCollection))
            ' granted by the test: the measure box gets its value editor
            DisplaySession.SetInterfaceRights(&HFF)
            window.EditMeasureValue(rpm)
            ' With every permission byte at 0xFF, the editor exists under the same key and is
            ' enabled.
            Assert.True(window.ValueWriters(rpm.MyKeyInCollection).Enabled)
        Finally
            ' Rights go back to zero whatever fails, since the interface's state file is shared
            ' with the later tests in the collection.
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class

''' <summary>
''' Values typed into a measure box's editor are written to the ECU and read back.
''' </summary>
<Collection("Displays")>
Public Class ValueWriteTests

    <Fact>
    Public Sub ValueTypedIntoTheEditorReachesTheEcu()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("TYPED", 100UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "100", 15000), window.GetValueText(rpm))
        Try
            DisplaySession.SetInterfaceRights(&HFF)
            window.EditMeasureValue(rpm)
            ' EditFreedomTextBox is the editor's text box; its Tag tells KeyAction_FormulaEditor
            ' which editor the key belongs to.
            Dim editor = window.ValueWriters(rpm.MyKeyInCollection).EditFreedomTextBox
            ' typed as a decimal number and confirmed with Return: written to the ECU
            editor.Text = "777"
            ' Key code 13 is Return. No pump runs between this call and the read below, so the
            ' write reaches the ECU during the call.
            window.KeyAction_FormulaEditor(CStr(editor.Tag), 13, False)
            Assert.Equal(777UL, DisplaySession.ReadEcu(&H20000UL, 2))
            ' the measure box reads the written value back
            Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "777", 15000), window.GetValueText(rpm))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class

''' <summary>
''' General and scaled logs started from the main window's F3 command, checked through the files
''' they leave.
''' </summary>
<Collection("Displays")>
Public Class LoggingTests

    <Fact>
    Public Sub GeneralLogWritesTheLiveValuesToFilesTheChartingToolReads()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("LOGGED", 1234UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "1234", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        ' this window alone is logged (the others' logging switched off)
        For i = 0 To UBound(DisplayState.FormStates)
            If i <> w AndAlso DisplayState.FormStates(i).Loaded Then DisplayState.DisplayForms(i).DisableLogging()
        Next
        ' the log dialog (F3): text, binary and MDF files into the user's folder, started with OK
        DialogDriver.WhenShown(Function(c) c.Name = "OK_Button" AndAlso c.FindForm().Name = "frmLog_generale",
                               Sub(c)
                                   For Each box In {"ETL", "EBL", "MDF"}
                                       CType(c.FindForm().Controls.Find(box, True)(0), CheckBox).Checked = True
                                   Next
                                   CType(c, Button).PerformClick()
                               End Sub)
        Dim main = Global.My.MyProject.Forms.frmMDI
        ' LogF3Command toggles: this click opens the dialog answered above and starts the log.
        main.LogF3Command.PerformClick()
        Assert.True(DisplayLogging.LogManager.GeneralLogActive)
        ' About a second of samples at 1234, then the ECU changes and another second at 4321, so
        ' the first and last samples differ.
        DisplaySession.Pump(1000)
        DisplaySession.WriteEcu(&H20000UL, 4321UL, 2)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "4321", 15000))
        DisplaySession.Pump(1000)
        ' F3 again ends the log and saves its files
        main.LogF3Command.PerformClick()
        Assert.False(DisplayLogging.LogManager.GeneralLogActive)
        Dim folder = Path.Combine(DisplaySession.Data, "USER", "DEFAULT.USR")
        ' LOG* files are found by pattern, so exactly one per extension may exist in the profile
        ' folder.
        Dim logFile = Function(ext As String) Directory.GetFiles(folder, "LOG*." & ext).Single()
        ' the text file: the channel's title, then one row per sample, time ; rpm ; marker
        Dim rows = File.ReadAllLines(logFile("ETL"))
        Assert.Contains("Time ; Engine speed ;  MARKER ;", rows)
        ' Sample rows end with the marker field "; 0 ;". The second ';'-separated field is the rpm
        ' text: "t ; 1234 ; 0 ;" gives "1234".
        Dim values = rows.Where(Function(r) r.Trim().EndsWith("; 0 ;")).Select(Function(r) r.Split(";"c)(1).Trim()).ToList()
        Assert.Equal("1234", values.First())
        Assert.Equal("4321", values.Last())
        ' the binary and the MDF file, read back as the charting tool opens them
        ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ElneTix.Tests")
        ElneTix.LanguageAndUIStaticClass.IndividuaLingua(0)
        ElneTix.LanguageAndUIStaticClass.InizializzaDizionario("ECTChartingTool")
        ' Ticking MDF produced a .DAT file. Both it and the EBL file must load as one session of
        ' one part.
        For Each ext In {"EBL", "DAT"}
            Dim file = logFile(ext)
            Dim sessions As New List(Of ElneTix.SessionClass)
            Dim code As Integer, message As String = Nothing
            Assert.True(ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts(main, New ProgressBar(), False, 0, True, New List(Of Integer), file, sessions, code, message), ext & " " & message)
            Dim part = sessions.Single().parti.Single()
            ' The channel's row index in the part's Channels table also indexes
            ' CoordinatePuntiCanale, the part's points per channel.
            Dim i = part.Channels.Rows.Cast(Of DataRow).ToList().FindIndex(Function(r) CStr(r("Name")) = "rpm")
            Assert.True(i >= 0, ext & ": " & String.Join(", ", part.Channels.Rows.Cast(Of DataRow).Select(Function(r) r("Name"))))
            Dim read As Double() = {}
            part.CoordinatePuntiCanale(i).GetValues(read)
            ' The first and last points match the two values the ECU held while the log ran.
            Assert.Equal(1234.0, read.First())
            Assert.Equal(4321.0, read.Last())
        Next
    End Sub

    <Fact>
    Public Sub ThirdScalingStageWithGainAloneIsWrittenToTheTextLog()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SCALED3", 1234UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "1234", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        For i = 0 To UBound(DisplayState.FormStates)
            If i <> w AndAlso DisplayState.FormStates(i).Loaded Then DisplayState.DisplayForms(i).DisableLogging()
        Next
        ' the channel's custom scaling: a third stage with gain 2 and offset 0
        Dim sc = rpm.CustomScaling
        ' ScaleConverter takes G1, O1, G2 and O2 from the current scaling, then the third stage's
        ' gain 2 and offset 0.
        rpm.CustomScaling = New GallaNor.ScaleConverter(sc.G1, sc.O1, sc.G2, sc.O2, 2, 0)
        Dim folder = Path.Combine(DisplaySession.Data, "USER", "DEFAULT.USR")
        ' The files already present are noted, so only those this run makes are read and then
        ' deleted.
        Dim before = Directory.GetFiles(folder, "LOG*")
        DialogDriver.WhenShown(Function(c) c.Name = "OK_Button" AndAlso c.FindForm().Name = "frmLog_generale",
                               Sub(c)
                                   For Each box In {"ETL", "EBL", "MDF"}
                                       ' Only the text log is ticked; the assertion reads the .ETL
                                       ' file alone.
                                       CType(c.FindForm().Controls.Find(box, True)(0), CheckBox).Checked = (box = "ETL")
                                   Next
                                   CType(c, Button).PerformClick()
                               End Sub)
        Dim main = Global.My.MyProject.Forms.frmMDI
        main.LogF3Command.PerformClick()
        Assert.True(DisplayLogging.LogManager.GeneralLogActive)
        DisplaySession.Pump(1000)
        main.LogF3Command.PerformClick()
        Assert.False(DisplayLogging.LogManager.GeneralLogActive)
        Dim made = Directory.GetFiles(folder, "LOG*").Except(before).ToList()
        Try
            ' the scaling line: name; G1, O1, G2, O2, kind, size, min, max, format, device, id, title, G3, O3
            Dim line = IO.File.ReadAllLines(made.Single(Function(f) f.EndsWith(".ETL"))).First(Function(r) r.StartsWith("rpm;"))
            ' Field 1 after the name holds the comma list. With G1 at index 0 and title at 11,
            ' indexes 12 and 13 are G3 and O3, expected "2" and "0".
            Dim fields = line.Split(";"c)(1).Split(","c).Select(Function(f) f.Trim()).ToArray()
            ' More than 13 fields means index 13 exists; otherwise the line itself is printed.
            Assert.True(fields.Length > 13, line)
            Assert.Equal("2", fields(12))
            Assert.Equal("0", fields(13))
        Finally
            ' the general log test finds its files by their name alone
            made.ForEach(Sub(f) IO.File.Delete(f))
        End Try
    End Sub
End Class

''' <summary>
''' The manual log, started from the tool bar and recorded from the status bar.
''' </summary>
<Collection("Displays")>
Public Class ManualLogTests

    <Fact>
    Public Sub ManualLogStartedFromItsDialogWritesItsFile()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("MANUAL", 2468UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "2468", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        For i = 0 To UBound(DisplayState.FormStates)
            If i <> w AndAlso DisplayState.FormStates(i).Loaded Then DisplayState.DisplayForms(i).DisableLogging()
        Next
        ' the tool bar's manual log button: its dialog's OK lies on the dialog, and starts the log
        Dim okOnDialog As String = Nothing
        DialogDriver.WhenShown(Function(c) c.Name = "OK_Button" AndAlso c.FindForm().Name = "frmLog_manuale",
                               Sub(c)
                                   Dim f = c.FindForm()
                                   CType(f.Controls.Find("ETL", True)(0), CheckBox).Checked = True
                                   ' RectangleToScreen then RectangleToClient maps the button into
                                   ' the dialog's client coordinates. The kept text starts with
                                   ' "True" only when that rectangle lies wholly inside the client
                                   ' area.
                                   Dim ok = f.RectangleToClient(c.RectangleToScreen(c.ClientRectangle))
                                   okOnDialog = f.ClientRectangle.Contains(ok) & " " & ok.ToString() & " in " & f.ClientSize.ToString()
                                   CType(c, Button).PerformClick()
                               End Sub)
        Dim main = Global.My.MyProject.Forms.frmMDI
        main.LogManMainCommand.PerformClick()
        Assert.StartsWith("True", okOnDialog)
        Assert.True(DisplayLogging.LogManager.ManualLogActive)
        ' the status bar's record label stores a row
        Assert.True(DisplaySession.PumpUntil(Function() main.SBL_LogManRec.Enabled, 5000))
        main.SBL_LogManRec.PerformClick()
        DisplaySession.Pump(1000)
        ' the button again ends the log and saves its file
        main.LogManMainCommand.PerformClick()
        Assert.False(DisplayLogging.LogManager.ManualLogActive)
        ' Manual logs are named STORE*, apart from the general log's LOG* files.
        Dim rows = File.ReadAllLines(Directory.GetFiles(Path.Combine(DisplaySession.Data, "USER", "DEFAULT.USR"), "STORE*.ETL").Single())
        ' The stored row carries the live value 2468 as a ';'-separated field.
        Assert.Contains(rows, Function(r) r.Contains("; 2468 ;"))
    End Sub
End Class

''' <summary>
''' Workspaces saved on the main menu's window message and restored by LoadWorkspaceAndStart.
''' </summary>
<Collection("Displays")>
Public Class WorkspaceTests

    ''' <summary>
    ''' Opens the display name kept in the user's folder as the program saves one
    ''' (&lt;profile&gt;.USR\name.WIN\name.WDBX), saves the workspace on the main menu's request (its
    ''' window message reaching the displays' message window), closes the window and hands the
    ''' saved workspace back as the main menu does before a start with /LOADWORKSPACE (~Import_Display).
    ''' </summary>
    Private Shared Function SaveWorkspaceWith(name As String) As String
        ' the other tests' windows are frozen displays (loading a workspace closes them without asking to save)
        For i = 0 To UBound(DisplayState.FormStates)
            ' Every loaded window is frozen, earlier ones from this class included, before the new
            ' one opens.
            If DisplayState.FormStates(i).Loaded Then DisplayState.FormStates(i).Frozen = True
        Next
        ' The file lands in DEFAULT.USR\name.WIN; CreateDirectory returns the folder whether or
        ' not it already exists.
        Dim file = DisplaySession.WriteEmptyDisplay(name, Directory.CreateDirectory(Path.Combine(DisplaySession.Data, "USER", "DEFAULT.USR", name & ".WIN")).FullName)
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(file)
        DisplaySession.Pump(500)
        Dim folder = Folders.GetWorkspaceDirectory("")
        Dim export = Path.Combine(folder, "~Export_Display")
        ' Any ~Export_Display left by an earlier save is removed, so the read below sees only this
        ' request's output.
        If IO.File.Exists(export) Then IO.File.Delete(export)
        Dim handler = GetType(ZenmeRix.MainModule).GetField("WindowMessaging", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        ' The message window is a private shared field of MainModule and WndProc is not public, so
        ' reflection fetches the instance. WndProc is then called with a WM_ECTDN_SAVE_WORKSPACE
        ' message addressed to the window's own handle, and the export is written before Invoke
        ' returns.
        GetType(MelriZa.ClsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(handler, {Message.Create(CType(handler, NativeWindow).Handle, LorneNex.WM_ECTDN_SAVE_WORKSPACE, IntPtr.Zero, IntPtr.Zero)})
        Dim saved As New DataSet
        saved.ReadXml(export)
        Assert.Contains(saved.Tables("DisplayContents").Rows.Cast(Of DataRow), Function(r) CStr(r("DisplayName")) = name)
        CType(DisplayState.DisplayForms(w).ChildForm, Form).Close()
        DisplaySession.Pump(500)
        ' No loaded slot still holds the name, so a restore must open the window anew.
        Assert.False(DisplayState.FormStates.Any(Function(s) s.Loaded AndAlso s.DatabaseName = name))
        ' handed back holding this window alone (the other tests' windows are not in the user's folder)
        For Each r In saved.Tables("DisplayContents").Rows.Cast(Of DataRow).Where(Function(x) CStr(x("DisplayName")) <> name).ToArray()
            r.Delete()
        Next
        saved.WriteXml(Path.Combine(folder, "~Import_Display"), XmlWriteMode.WriteSchema)
        Return file
    End Function

    <Fact>
    Public Sub WorkspaceSavedOnTheMainMenusRequestIsRestoredByLoadWorkspace()
        ' SaveWorkspaceWith leaves ~Import_Display holding KEPT alone; LoadWorkspaceAndStart reads
        ' it and opens its windows.
        SaveWorkspaceWith("KEPT")
        DisplayWorkspace.DisplayWorkspaceModule.LoadWorkspaceAndStart()
        DisplaySession.Pump(500)
        Dim back = Array.FindIndex(DisplayState.FormStates, Function(s) s.Loaded AndAlso s.DatabaseName = "KEPT")
        Assert.True(back >= 0)
        Assert.True(CType(DisplayState.DisplayForms(back).ChildForm, Form).Visible)
    End Sub

    <Fact>
    Public Sub DisplayTheWorkspaceNamesButNoLongerExistsGetsItsMessage()
        ' The display file is deleted after the workspace has named it, so the load meets a
        ' missing file.
        IO.File.Delete(SaveWorkspaceWith("GONE"))
        Dim shown As String = Nothing
        ' Any button of a message box is pressed once its text has been kept.
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   Dim box = c.FindForm()
                                   shown = DialogDriver.MessageText(box)
                                   CType(c, Button).PerformClick()
                               End Sub)
        DisplayWorkspace.DisplayWorkspaceModule.LoadWorkspaceAndStart()
        Assert.StartsWith("The display file ", shown)
        ' "GONE.WDB" is also the start of "GONE.WDBX", so Contains holds for either extension.
        Assert.Contains("GONE.WDB", shown)
        Assert.EndsWith(" does not exist.", shown)
        Assert.False(DisplayState.FormStates.Any(Function(s) s.Loaded AndAlso s.DatabaseName = "GONE"))
    End Sub
End Class

''' <summary>
''' Displays saved with RelocateDatabase, closed and opened again from their files.
''' </summary>
<Collection("Displays")>
Public Class SavedDisplayTests

    <Fact>
    Public Sub SavedDisplayOpensAgainWithItsMeasureBoxShowingTheLiveValue()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SAVED", 2345UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "2345", 15000))
        Dim back = SaveAndReopen(w, "SAVED")
        Dim box = DisplayState.ControlCache(back).Values.Single()
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(back).GetValueText(box) = "2345", 15000), DisplayState.DisplayForms(back).GetValueText(box))
        ' ControlsByKey maps the box's key to the control placed on the form.
        Assert.True(CType(DisplayState.DisplayForms(back).ControlsByKey.Item(box.MyKeyInCollection), Control).Visible)
    End Sub

    <Fact>
    Public Sub SavedStaticTableChannelReopensAsAStaticTableChannel()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("STATIC", 55UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "55", 15000))
        Dim back = SaveAndReopen(w, "STATIC")
        ' saved by its table index, not by an address and a factory name
        Dim saved As New DataSet
        ' The display file written by SaveAndReopen, read as a plain DataSet.
        saved.ReadXml(Path.Combine(DisplaySession.Data, "USER", "STATIC.WDBX"))
        ' "*0" names static table entry 0, the same notation as the device's engine on/off
        ' addresses "*1" and "*2".
        Assert.Equal("*0", CStr(saved.Tables("Value").Rows(0)("Address")))
        Assert.Equal("", CStr(saved.Tables("Value").Rows(0)("FactoryName")))
        Dim box = DisplayState.ControlCache(back).Values.Single()
        Assert.Equal(LorneNex.AddressType.StaticTable, box.VarAddressAndSize.VarSource.Type)
        ' the table's entry moves the variable: the box follows it and shows the live value
        DisplaySession.WriteStaticTableEntry(0, &H20010UL, 2)
        DisplaySession.WriteEcu(&H20010UL, 66UL, 2)
        DisplayState.DisplayForms(back).ReactivateDevice("ENGINE", False)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(back).GetValueText(box) = "66", 15000), DisplayState.DisplayForms(back).GetValueText(box))
        ' Entry 0 points back at 0x20000, where OpenRpmDisplay puts rpm.
        DisplaySession.WriteStaticTableEntry(0, &H20000UL, 2)
    End Sub

    <Fact>
    Public Sub ValueTypedIntoAReopenedDisplaysBoxReachesTheEcu()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("REOPENED", 100UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "100", 15000))
        Dim back = SaveAndReopen(w, "REOPENED")
        Dim window = DisplayState.DisplayForms(back)
        Dim box = DisplayState.ControlCache(back).Values.Single()
        ' the box loaded from the file takes the channel's limits from the device
        Assert.Equal(65535.0, box.DtbLimMaximum_ING_scaled)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(box) = "100", 15000), window.GetValueText(box))
        Try
            DisplaySession.SetInterfaceRights(&HFF)
            window.EditMeasureValue(box)
            Dim editor = window.ValueWriters(box.MyKeyInCollection).EditFreedomTextBox
            editor.Text = "888"
            window.KeyAction_FormulaEditor(CStr(editor.Tag), 13, False)
            Assert.Equal(888UL, DisplaySession.ReadEcu(&H20000UL, 2))
            Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(box) = "888", 15000), window.GetValueText(box))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub

    <Fact>
    Public Sub ZoomedDisplayReopensAtItsZoomWithTheZoomRatioShown()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("ZOOMED", 7UL, rpm)
        ' "Zoom all" of the editor's context menu: the box stretched to the window
        DisplayState.DisplayForms(w).ZoomToBoundary()
        ' ZoomToBoundary moves the ratio away from 1, so the check below tells a kept zoom from a
        ' reset one.
        Dim ratio = DisplayState.FormStates(w).BackGroungControls_Ratio
        Assert.NotEqual(1.0F, ratio)
        Dim back = SaveAndReopen(w, "ZOOMED")
        DisplaySession.Pump(500)
        Assert.Equal(ratio, DisplayState.FormStates(back).BackGroungControls_Ratio)
        ' The "info" status strip of the content panel must show its ZOOMRATIOLABEL after the
        ' reopen.
        Assert.True(CType(DisplayState.DisplayForms(back).ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIOLABEL").Visible)
    End Sub

    ' The window saved (as its own file in USER), closed and opened again from that file.
    Private Shared Function SaveAndReopen(w As Integer, name As String) As Integer
        ' RelocateDatabase writes the window to USER\name.WDBX, the file the open below reads.
        ControlConfiguration.CalibrationWindowLoader.RelocateDatabase(CShort(w))
        CType(DisplayState.DisplayForms(w).ChildForm, Form).Close()
        ' Closing and pumping unload the old window before its file is opened again.
        DisplaySession.Pump(500)
        Dim back = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(Path.Combine(DisplaySession.Data, "USER", name & ".WDBX"))
        Assert.True(back >= 0)
        Return back
    End Function
End Class

''' <summary>
''' A snapshot of the page's live values written to a text file through a save dialog.
''' </summary>
<Collection("Displays")>
Public Class SnapshotTests

    <Fact>
    Public Sub InstantSnapshotWritesTheLiveValueToATextFile()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SNAP", 3456UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "3456", 15000))
        Dim file = Path.Combine(DisplaySession.Data, "USER", "DEFAULT.USR", "SNAP.PRT")
        ' the save dialog answered with the file's name
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Save",
                               Sub(c)
                                   ' The file name combo box is recognised by its proposed .PRT
                                   ' name and overwritten with the full path.
                                   DialogDriver.AllControls(c.FindForm()).OfType(Of ComboBox).First(Function(x) x.Text.EndsWith(".PRT")).Text = file
                                   ' the dialog asks whether to create the new file: yes
                                   DialogDriver.WhenShown(Function(y) TypeOf y Is Button AndAlso y.Text.Replace("&", "") = "Yes" AndAlso y.FindForm().GetType().Name = "MessageBoxForm", Sub(y) CType(y, Button).PerformClick())
                                   ' The Yes handler is registered inside this one, before Save is
                                   ' pressed, so it waits for the confirmation box that Save
                                   ' brings up.
                                   CType(c, Button).PerformClick()
                               End Sub)
        ' The command runs the whole dialog sequence before it returns, so the file can be read at
        ' once.
        Global.My.MyProject.Forms.frmMDI.WriteReadablePageCommand.PerformClick()
        Dim text = IO.File.ReadAllText(file)
        Assert.Contains("3456", text)
    End Sub
End Class

''' <summary>
''' A display window switched to a strip chart and back, and a second channel added to the chart.
''' </summary>
<Collection("Displays")>
Public Class StripChartTests

    <Fact>
    Public Sub SendToChartTurnsTheWindowIntoAStripChartOfTheLiveValueAndBack()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("CHART", 1234UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "1234", 15000), window.GetValueText(rpm))
        ' the window's context menu (as a right click builds it, in the suite's language): send to chart
        window.PrepareContextMenu()
        Assert.Equal("Strip chart", window.ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Text)
        ' The same item toggles: this click enters strip chart mode, and the second click below
        ' returns to the display.
        window.ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").PerformClick()
        Assert.Equal("Exit", window.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Text)
        Assert.Equal(MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DisplayState.FormStates(w).Sottomodalita_comunicazione)
        ' The chart control is found by its type anywhere in the child form's control tree.
        Dim chart = DialogDriver.AllControls(CType(window.ChildForm, Form)).OfType(Of Nevron.Chart.WinForm.NChartControl).Single()
        Dim series = Function() CType(chart.Charts(0).Series(0), Nevron.Chart.NLineSeries)
        DisplaySession.WriteEcu(&H20000UL, 4321UL, 2)
        ' Series 0 plots rpm; if 4321 never arrives, the message lists the points received.
        Assert.True(DisplaySession.PumpUntil(Function() series().Values.Count > 0 AndAlso series().Values.Last() = 4321.0, 15000), "points: " & String.Join(",", series().Values))
        Assert.True(chart.Visible, "chart hidden")
        ' While charting, the measure box's control is hidden behind the chart.
        Assert.False(CType(window.ControlsByKey.Item(rpm.MyKeyInCollection), Control).Visible)
        ' again: back to the display with its measure box
        window.PrepareContextMenu()
        window.ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").PerformClick()
        Assert.Equal(MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, DisplayState.FormStates(w).Sottomodalita_comunicazione)
        Assert.True(CType(window.ControlsByKey.Item(rpm.MyKeyInCollection), Control).Visible)
    End Sub

    <Fact>
    Public Sub ASecondChannelAddedFromThePropertiesIsPlottedBesideTheFirst()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("CHART2", 1234UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "1234", 15000), window.GetValueText(rpm))
        window.PrepareContextMenu()
        window.ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").PerformClick()
        ' the properties dialog: "Measure box", coolant picked, then ok once its list shows both
        Dim props = Global.My.MyProject.Forms.FrmStripChartProp2
        DialogDriver.WhenShown(Function(c) c.Name = "ElementiGrid" AndAlso c.Visible,
                               Sub(c)
                                   ' PickChannel waits for the channel dialog the add button
                                   ' opens; AddMeasure is pressed right after the handler for it
                                   ' is registered.
                                   DisplaySession.PickChannel("coolant")
                                   props.AddMeasure.PerformClick()
                                   ' The inner wait matches the same grid once it has two rows
                                   ' (rpm and coolant) and the dialog is enabled again, then
                                   ' confirms with OK.
                                   DialogDriver.WhenShown(Function(g) g Is c AndAlso CType(g, DataGridView).Rows.Count = 2 AndAlso props.Enabled, Sub(g) props.Ok_button.PerformClick())
                               End Sub)
        ' what a repaint of the chart behind the dialog throws (the program ended on it); a window an
        ' earlier test left can throw a NullReferenceException on its own repaint, not counted here
        Dim thrown As Exception = Nothing
        ' Only the first ArgumentOutOfRangeException is kept; If(thrown, ...) leaves an earlier
        ' one in place.
        Dim onThrown As Threading.ThreadExceptionEventHandler = Sub(s, e) If TypeOf e.Exception Is ArgumentOutOfRangeException Then thrown = If(thrown, e.Exception)
        AddHandler Application.ThreadException, onThrown
        Try
            ' RaiseClick opens the properties dialog, which the handlers above answer before the
            ' call returns; the exception handler is removed in Finally either way.
            window.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.RaiseClick()
        Finally
            RemoveHandler Application.ThreadException, onThrown
        End Try
        Assert.Null(thrown)
        ' coolant: entry 1 of the ECU's static table, 1 byte at 0x20002 (raw 100: 60 degC)
        DisplaySession.WriteStaticTableEntry(1, &H20002UL, 1)
        DisplaySession.WriteEcu(&H20002UL, 100UL, 1)
        window.ReactivateDevice("ENGINE", False)
        Dim chart = DialogDriver.AllControls(CType(window.ChildForm, Form)).OfType(Of Nevron.Chart.WinForm.NChartControl).Single()
        ' The second series appears only after OK, and raw 100 under coolant's (x - 40) / 1 gives
        ' 60.
        Assert.True(DisplaySession.PumpUntil(Function() chart.Charts(0).Series.Count = 2 AndAlso CType(chart.Charts(0).Series(1), Nevron.Chart.NLineSeries).Values.LastOrDefault() = 60.0, 15000), "series: " & chart.Charts(0).Series.Count)
    End Sub
End Class

''' <summary>
''' Alarms over a live channel, their mail, and the alarm dialog's effect on other windows.
''' </summary>
<Collection("Displays")>
Public Class AlarmTests

    ''' <summary>A mail server of this machine for the test: takes every message and keeps its text.</summary>
    Private Class SmtpListener
        ''' <summary>
        ''' Filled on the listener's thread and read by the test thread, hence a concurrent queue.
        ''' </summary>
        Public ReadOnly Messages As New Concurrent.ConcurrentQueue(Of String)
        Public ReadOnly Port As Integer
        ''' <summary>
        ''' Port 0 lets the system choose a free loopback port, which the constructor reads back
        ''' after Start.
        ''' </summary>
        Private ReadOnly listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)

        Public Sub New()
            listener.Start()
            Port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
            Dim t As New Threading.Thread(Sub()
                                              Try
                                                  While True
                                                      ' Clients are served one at a time. Stop makes
                                                      ' AcceptTcpClient throw, which ends the thread
                                                      ' through the empty Catch.
                                                      Serve(listener.AcceptTcpClient())
                                                  End While
                                              Catch ex As Exception
                                              End Try
                                          End Sub) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Sub Serve(client As Net.Sockets.TcpClient)
            Using s = client.GetStream(), r As New StreamReader(s), w As New StreamWriter(s)
                w.AutoFlush = True : w.NewLine = vbCrLf
                ' Replies follow SMTP's codes: 220 greeting, 354 after DATA, 221 on QUIT, and 250
                ' for every other command, so any client's conversation is accepted.
                w.WriteLine("220 localhost")
                Dim line = r.ReadLine()
                While line IsNot Nothing
                    Dim verb = line.Split(" "c)(0).ToUpperInvariant()
                    If verb = "DATA" Then
                        w.WriteLine("354 go on")
                        Dim text As New Text.StringBuilder
                        line = r.ReadLine()
                        ' The message ends at a lone "." line. Headers and body are kept together,
                        ' so tests search the whole text for the Subject.
                        While line <> "."
                            text.AppendLine(line)
                            line = r.ReadLine()
                        End While
                        Messages.Enqueue(text.ToString())
                        w.WriteLine("250 ok")
                    ElseIf verb = "QUIT" Then
                        w.WriteLine("221 bye")
                        Exit While
                    Else
                        w.WriteLine("250 ok")
                    End If
                    line = r.ReadLine()
                End While
            End Using
        End Sub

        Public Sub [Stop]()
            listener.Stop()
        End Sub
    End Class

    <Fact>
    Public Sub AlarmConditionOverALiveChannelSendsItsMailToTheServerTheSettingsName()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("ALARM", 1234UL, rpm)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "1234", 15000))
        Dim smtp As New SmtpListener()
        Dim main = Global.My.MyProject.Forms.frmMDI
        Try
            ' the alarm dialog: condition over the engine's rpm, the mail server of this machine
            DialogDriver.WhenShown(Function(c) c.Name = "OK_Button" AndAlso c.FindForm().Name = "FrmAlarm",
                                   Sub(c)
                                       Dim f = c.FindForm()
                                       Dim field = Function(name As String) f.Controls.Find(name, True)(0)
                                       ' The formula names device and channel in braces; 1234 >
                                       ' 1000 holds from the channel's first reading.
                                       field("Formula").Text = "{ENGINE,rpm} > 1000"
                                       field("MailSubject").Text = "engine"
                                       field("MailServerHost").Text = "localhost"
                                       CType(field("MailServerPort"), NumericUpDown).Value = smtp.Port
                                       field("Recipients").Text = "bench@localhost"
                                       CType(field("StatusCheckInterval"), NumericUpDown).Value = 1
                                       Assert.True(c.Enabled)
                                       CType(c, Button).PerformClick()
                                   End Sub)
            ' AlarmCommand opens FrmAlarm; the handler above fills it in and confirms, and the
            ' check starts.
            main.AlarmCommand.PerformClick()
            Assert.True(MdiController.AlarmManager.AlarmCheckIsRunning)
            ' (a check before the channel's first reading finds the condition false: "monitoring in progress")
            Assert.True(DisplaySession.PumpUntil(Function() smtp.Messages.Any(Function(m) m.Contains("Subject: ALARM! engine")), 20000), String.Join("|", smtp.Messages))
            ' The mail shows the condition with the live value in place of the channel: 1234 >
            ' 1000.
            Assert.Contains("1234 > 1000", smtp.Messages.First(Function(m) m.Contains("Subject: ALARM! engine")))
        Finally
            ' The command toggles, so it is clicked again only while the check runs; the assertion
            ' after Finally proves it stopped.
            If MdiController.AlarmManager.AlarmCheckIsRunning Then main.AlarmCommand.PerformClick()
            smtp.Stop()
        End Try
        Assert.False(MdiController.AlarmManager.AlarmCheckIsRunning)
    End Sub

    <Fact>
    Public Sub AlarmDialogConfirmedAgainKeepsTheMailServersPassword()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        DisplaySession.OpenRpmDisplay("ALARMPW", 1234UL, rpm)
        Dim smtp As New SmtpListener()
        Dim main = Global.My.MyProject.Forms.frmMDI
        ' the mail server as set before, with its user and password
        Dim server = MdiController.AlarmManager.OutgoingMailServer
        server.Host = "localhost" : server.Port = smtp.Port : server.User = "bench" : server.Password = "bench-pw"
        MdiController.AlarmManager.OutgoingMailServer = server
        Try
            ' the dialog opened again: the condition and the subject changed, the password box left alone
            DialogDriver.WhenShown(Function(c) c.Name = "OK_Button" AndAlso c.FindForm().Name = "FrmAlarm",
                                   Sub(c)
                                       Dim f = c.FindForm()
                                       Dim field = Function(name As String) f.Controls.Find(name, True)(0)
                                       field("Formula").Text = "{ENGINE,rpm} > 5000"
                                       field("MailSubject").Text = "engine again"
                                       field("Recipients").Text = "bench@localhost"
                                       CType(c, Button).PerformClick()
                                   End Sub)
            main.AlarmCommand.PerformClick()
            Assert.Equal("engine again", MdiController.AlarmManager.Title)
            ' The password box was left alone in the dialog, and confirming must keep the stored
            ' password.
            Assert.Equal("bench-pw", MdiController.AlarmManager.OutgoingMailServer.Password)
        Finally
            If MdiController.AlarmManager.AlarmCheckIsRunning Then main.AlarmCommand.PerformClick()
            smtp.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ToolBarButtonEndsThePropertiesEditorAndLeavesTheWindowsShown()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("TOOLBAR", 100UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        ' editing needs the interface's manager right (granted by the test)
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            ' WINEDITOR_POPUP_ENABLE toggles editing: it is switched on here and off again in
            ' Finally.
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            ' Clicking the box in edit mode selects it, so PROPERTIES opens the properties form
            ' for it.
            window.HandleControlClick(rpm)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            Assert.True(MdiController.PropertiesForm.Visible)
            ' the alarm button, its dialog cancelled
            DialogDriver.WhenShown(Function(c) c.Name = "Cancel_Button" AndAlso c.FindForm().Name = "FrmAlarm", Sub(c) CType(c, Button).PerformClick())
            Global.My.MyProject.Forms.frmMDI.AlarmCommand.PerformClick()
            ' Opening the alarm dialog, even when it is cancelled, ends the properties editor.
            Assert.False(MdiController.PropertiesForm.Visible)
            Assert.True(CType(window.ChildForm, Form).Visible)
        Finally
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class

''' <summary>
''' A calibration map picked in the channel dialog and shown as a grid of the ECU's cells.
''' </summary>
<Collection("Displays")>
Public Class CalibrationTableTests

    <Fact>
    Public Sub CalibrationMapPickedInTheChannelDialogShowsTheEcusTable()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        ' the ECU's map (calibration T from 4000, FUEL_MAP from its byte 6): rpm 10, 20, 30; load 40, 50; cells 1 to 6
        Dim bytes As Byte() = {10, 20, 30, 40, 50, 1, 2, 3, 4, 5, 6}
        For i = 0 To bytes.Length - 1
            DisplaySession.WriteEcu(4006UL + CULng(i), bytes(i), 1)
        Next
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("MAP"))
        ' the map chosen in the channel dialog (calibration mode: descriptor T of the device ENGINE)
        DisplaySession.PickChannel("FUEL_MAP")
        DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum._CALIBMAP)
        Dim map = DisplayState.ControlCache(w).Values.Single()
        ' tipo holds the control kind as a Short, hence the CShort of the enum.
        Assert.Equal(CShort(MelriZa.CtrlTypeEnum._CALIBMAP), map.tipo)
        ' its grid: 2 load rows by 3 rpm columns of the ECU's cells
        Dim table = CType(DisplayState.DisplayForms(w).ControlsByKey.Item(map.MyKeyInCollection), Control)
        Dim grid = DialogDriver.AllControls(table).OfType(Of DataGridView).Single(Function(g) g.Name = "Grid_New")
        Dim cells = Function() String.Join(" | ", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))))
        ' Cells are read row by row through FormattedValue, giving "1,2,3" then "4,5,6".
        Assert.True(DisplaySession.PumpUntil(Function() cells() = "1,2,3 | 4,5,6", 15000), cells())
    End Sub
End Class

''' <summary>
''' The main window's variable search and the selection it makes in a display.
''' </summary>
<Collection("Displays")>
Public Class SearchTests

    <Fact>
    Public Sub SearchBoxSelectsTheControlOfTheVariableItNames()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("FIND"))
        DisplaySession.PickChannel("coolant")
        DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        Dim coolant = DisplayState.ControlCache(w).Values.Single()
        ' The selection is cleared first, so Selected afterwards can only come from the search.
        DisplayState.DisplayForms(w).ClearSelection()
        ' the main window's search box: a pattern and Enter
        Dim found As Boolean
        ' found is passed by reference and set by the search; the pattern "cool*" matches the
        ' coolant box's variable.
        ZenmeRix.MainModule.SearchVariableOnEnter("cool*", New KeyEventArgs(Keys.Enter), found)
        Assert.True(found)
        Assert.True(coolant.Selected)
        ' a name no control has: nothing found
        ZenmeRix.MainModule.SearchVariableOnEnter("no such variable", New KeyEventArgs(Keys.Enter), found)
        Assert.False(found)
    End Sub
End Class
