' Drives the program's own main menu bar and its window-message handler. Menu clicks and
' RunMenuCommand calls check language switching and tool launching, while Send and SendEditPacket
' push messages straight into the handler's WndProc, as the tools do, to check their notifications
' and calibration-edit packets. The tests share the default form instance, registry values and
' static state such as MainMenuStartup and CalibrationEditRegistry.ChangeBatches. Each test
' therefore clears or restores what the next one reads, and the "Main menu" collection keeps these
' tests from running in parallel with the others in it.
Imports System.Runtime.InteropServices
Imports EcuMainMenuApp
Imports Microsoft.Win32

' The main menu bar (its default instance, as the program shows it) and the window-message handler
' the tools talk to.
<Collection("Main menu")>
Public Class MenuTests

    ''' <summary>
    ''' Returns the My.Forms default instance, the one the running program uses, so state one test
    ''' leaves on the bar is seen by the next.
    ''' </summary>
    Private Shared ReadOnly Property Menu As MainMenu.MainMenuForm
        Get
            Return Global.My.MyProject.Forms.MainMenuForm
        End Get
    End Property

    <Fact>
    Public Sub LanguageChosenInTheMenuIsStoredAndRetextsTheBar()
        ' Choosing Language_1_T both stores the choice (code "L1", registry value "1") and
        ' re-texts the bar; switching back to Language_0_t must change the same item's text and
        ' move the check mark.
        Menu.Language_1_T.PerformClick()
        Assert.Equal("L1", MainMenuStartup.LanguageCode)
        Assert.Equal("1", CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Default Language", "")))
        Assert.Equal("&Devices", Menu.deviceT.Text)
        Menu.Language_0_t.PerformClick()
        Assert.Equal("&Dispositivi", Menu.deviceT.Text)
        Assert.True(Menu.Language_0_t.Checked)
    End Sub

    <Fact>
    Public Sub ToolButtonStartsTheToolFromBinWithItsArgumentsOnce()
        ' Builds a fake install folder: a shell script named IxdeLio.exe in Bin appends its
        ' arguments to args.txt and then sleeps 3 s, so it is still running when the second
        ' command arrives.
        Dim install = Path.Combine(MenuSession.Data, "tools")
        Directory.CreateDirectory(Path.Combine(install, "Bin"))
        Dim args = Path.Combine(install, "Bin", "args.txt")
        File.WriteAllText(Path.Combine(install, "Bin", "IxdeLio.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & args & """" & vbLf & "sleep 3" & vbLf)
        ' Waiting for chmod keeps the launch from racing the permission change.
        Process.Start("chmod", "+x " & Path.Combine(install, "Bin", "IxdeLio.exe")).WaitForExit()
        ' Points the settings' Path value at the fake install so the menu looks for tools there;
        ' the Finally puts the real install back.
        Registry.SetValue(MenuSession.SettingsKey, "Path", install)
        Try
            ' Both strings start with a space; the command line is split into arguments, so echo
            ' "$@" writes "/ONLINE /LA" with single spaces.
            MainMenuStartup.OnlineArgument = " /ONLINE"
            MainMenuStartup.FreezeRayName = " /LA"
            ' Sent twice while the first instance still sleeps: args.txt holding exactly one line
            ' shows the tool was started once.
            Menu.RunMenuCommand(87)
            Menu.RunMenuCommand(87)
            Dim watch = Stopwatch.StartNew()
            ' The process starts asynchronously; poll every 100 ms, for up to 5 s, until the
            ' script has written something.
            While (Not File.Exists(args) OrElse New FileInfo(args).Length = 0) AndAlso watch.ElapsedMilliseconds < 5000
                Threading.Thread.Sleep(100)
            End While
            Assert.Equal({"/ONLINE /LA"}, File.ReadAllLines(args))
            ' A tool that is not in Bin is not started.
            Menu.RunMenuCommand(92)
            Assert.False(MainMenuStartup.IsDataLoggingEnabled)
        Finally
            Registry.SetValue(MenuSession.SettingsKey, "Path", MenuSession.Install)
            MainMenuStartup.IsMaximumVoltageActive = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Message for the handler's window and calls its non-public WndProc through
    ''' reflection, so the message is handled synchronously on this thread without a message loop.
    ''' </summary>
    Private Shared Sub Send(handler As ECTMainMenu.ClsWindowMessaging, msg As Integer, wParam As Integer, lParam As IntPtr)
        Dim m = Message.Create(handler.Handle, msg, New IntPtr(wParam), lParam)
        GetType(ECTMainMenu.ClsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(handler, New Object() {m})
    End Sub

    ' A tool's WM_COPYDATA: the editing header, then offset (4 bytes), value before and after of each changed byte.
    Private Shared Sub SendEditPacket(handler As ECTMainMenu.ClsWindowMessaging, wParam As Integer, changes As Byte())
        Dim header As New GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione With {.FullDeviceNameWithMultiIDAndElf = "ENGINE".ToCharArray(),
            .CalibrationDescriptor = "MAP1".ToCharArray(), .CalibrationExtensionWithoutStartingDot = "ECF".ToCharArray(), .ECTObjectGUID = "G1".ToCharArray()}
        ' The payload is the header's bytes followed directly by the change records.
        Dim payload = header.ToByteArray().Concat(changes).ToArray()
        ' Unmanaged copies of the payload and of the COPYDATASTRUCT are what a real sender passes;
        ' both are freed only after Send returns, because WndProc has finished with them by then.
        Dim data = Marshal.AllocHGlobal(payload.Length)
        Marshal.Copy(payload, 0, data, payload.Length)
        Dim cds As New GallaNor.MessageModule.COPYDATASTRUCT With {.cbData = payload.Length, .lpData = data}
        Dim pointer = Marshal.AllocHGlobal(Marshal.SizeOf(cds))
        Marshal.StructureToPtr(cds, pointer, False)
        ' 74 is WM_COPYDATA (0x4A); wParam tells the handler which kind of packet this is.
        Send(handler, 74, wParam, pointer)
        Marshal.FreeHGlobal(pointer)
        Marshal.FreeHGlobal(data)
    End Sub

    <Fact>
    Public Sub ToolNotificationsAndEditPacketsReachTheMenu()
        Dim handler As New ECTMainMenu.ClsWindowMessaging
        Try
            ' The calibration editor reports it is running: its button is disabled and the bar places it.
            MainMenuStartup.IsAutoSaveEnabled = True
            ' lParam 1 reports the calibration manager as running.
            Send(handler, LandaVik.LorneNex.WM_ECTDN_NOTIFY, ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_CALIBRATION_MSG_MANAGER, New IntPtr(1))
            Assert.False(MainMenuStartup.IsAutoSaveEnabled)
            Assert.False(Menu.mapeditorT.Enabled)
            Assert.True(MainMenuStartup.IsUnitMetric)

            ' ChangeBatches is shared static state; it is cleared so only this test's packets are
            ' counted.
            CalibrationEditing.CalibrationEditRegistry.ChangeBatches.Clear()
            SendEditPacket(handler, 1002, {})
            ' One change record: offset 16 as 4 bytes in the machine's byte order, then value
            ' before 5 and after 9, which GetModifiedBytes must read back as (16, 5, 9).
            SendEditPacket(handler, 1303, BitConverter.GetBytes(16).Concat({CByte(5), CByte(9)}).ToArray())
            Dim batches = CalibrationEditing.CalibrationEditRegistry.ChangeBatches
            ' Batches keep arrival order: wParam 1002 gave RegisterEdit, 1303 gave RecordEdit.
            Assert.Equal({CalibrationEditing.CalibrationEditRegistry.PacketKind.RegisterEdit, CalibrationEditing.CalibrationEditRegistry.PacketKind.RecordEdit}, batches.Select(Function(b) b.Kind).ToArray())
            Assert.Equal("MAP1", New String(batches(1).EditData.CalibrationDescriptor).Trim())
            Dim changed = batches(1).GetModifiedBytes().Single()
            Assert.Equal({16, 5, 9}, {changed.offset, CInt(changed.valueBefore), CInt(changed.valueAfter)})
        Finally
            CalibrationEditing.CalibrationEditRegistry.ChangeBatches.Clear()
            handler.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub EditPacketWithoutChangedBytesStillReachesTheMenu()
        Dim handler As New ECTMainMenu.ClsWindowMessaging
        Try
            CalibrationEditing.CalibrationEditRegistry.ChangeBatches.Clear()
            ' A RecordEdit packet holding only the header must still be stored as a batch carrying
            ' its descriptor.
            SendEditPacket(handler, 1303, {})
            Dim batch = CalibrationEditing.CalibrationEditRegistry.ChangeBatches.Single()
            Assert.Equal(CalibrationEditing.CalibrationEditRegistry.PacketKind.RecordEdit, batch.Kind)
            Assert.Equal("MAP1", New String(batch.EditData.CalibrationDescriptor).Trim())
        Finally
            CalibrationEditing.CalibrationEditRegistry.ChangeBatches.Clear()
            handler.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BarSpansTheWidthOfItsScreen()
        ' A fresh instance, not the default one, so the shared bar is not resized.
        Using bar As New MainMenu.MainMenuForm
            bar.Show()
            ' DoEvents lets the load and layout messages run so the width has settled before it is
            ' measured.
            For i = 1 To 20
                Application.DoEvents()
            Next
            Assert.Equal(Screen.FromControl(bar).WorkingArea.Width, bar.Width)
        End Using
    End Sub

End Class
