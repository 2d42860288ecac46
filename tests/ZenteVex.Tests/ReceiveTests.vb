' Receives maps from the simulated device through DownloadCalibration after ProgramMain has put a
' seeded 256-byte main map into it. Dialogs are answered by handlers armed before the call that
' shows them, and results are read back from the written files. The notes test also drives an
' outside editor window through xdotool and direct Xlib calls.
Imports GallaNor
Imports LandaVik
Imports CalibrationTransfer

''' <summary>Receiving maps online: the file name and date written into the map's name field, the MD5 check against a reference file.</summary>
<Collection("memory interface")>
Public Class ReceiveTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    ''' <summary>
    ''' Programs the map as the main map under the name MAIN.ECF and expects 0 from RunOmniProgram.
    ''' The same seed gives the same bytes, and the map is returned so that tests can compare or
    ''' alter it.
    ''' </summary>
    Private Function ProgramMain(seed As Integer) As Byte()
        Dim map(255) As Byte
        Call New Random(seed).NextBytes(map)
        Dim changedId, newId As Boolean
        Assert.Equal(0, DeviceTools.DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New HybridData(map), "MAIN.ECF", LorneNex.SoftwareCategory.Main, 0, session.DeviceFile, "",
                                                                       New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId))
        Return map
    End Function

    Private Function Folder(name As String) As String
        Dim f = Path.Combine(session.DataFolder, name)
        Directory.CreateDirectory(f)
        Return f
    End Function

    ' Presses OK on the next message box and hands back its text.
    Friend Shared Function NextMessage() As Func(Of String)
        ' Must be called before the action that opens the box, since the handler fills shown only
        ' when a box appears. The returned function reads shown later and gives Nothing if no box
        ' came.
        Dim shown As String = Nothing
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   Dim box = c.FindForm()
                                   shown = DialogDriver.MessageText(box)
                                   CType(c, Button).PerformClick()
                               End Sub)
        Return Function() shown
    End Function

    <Fact>
    Public Sub ReceivedMainMapTakesTheFileNameAndDateInItsNameField()
        Dim map = ProgramMain(71)
        Dim target = Folder("named")
        AppSession.DeviceSetupModule.NameAndDateChangeEnabled = 1
        AppSession.DeviceSetupModule.NameAndDateChangeConfirmation = 0
        ' the new checksum is asked for (message 92) and answered Yes
        FileChooser.Choose("Save", Path.Combine(target, "NEWNAME.BIN"),
                           Sub() DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick()))
        Assert.Equal(0, CalibrationTransferModule.DownloadCalibration("", False, 1, LorneNex.SoftwareCategory.Main, 1, "MAPCS", "", session.DeviceFile, Nothing, target, ""))

        Dim saved = File.ReadAllBytes(Path.Combine(target, "NEWNAME.BIN"))
        ' the name, padded, and the date and time right-aligned in the 32 bytes of the name field
        Dim field = Text.Encoding.ASCII.GetString(saved, 0, 32)
        Assert.StartsWith("NEWNAME ", field)
        Assert.Matches("^NEWNAME +" & Text.RegularExpressions.Regex.Escape(StringModule.DataMeseGiornoAnno()) & " +\d{1,2}:\d\d$", field)
        ' Bytes 32 to 253 (222 bytes) must keep their programmed values; with the 32-byte field
        ' and 2 checksum bytes this covers all 256.
        Assert.Equal(map.Skip(32).Take(222), saved.Skip(32).Take(222))
        ' the checksum is computed over the map with its new name
        Dim sum = saved.Take(254).Sum(Function(b) CInt(b)) Mod 65536
        Assert.Equal({CByte(sum And &HFF), CByte(sum >> 8)}, saved.Skip(254).ToArray())
    End Sub

    <Fact>
    Public Sub ReceivePageOpenedFromTheMenuShowsItsTitle()
        Dim form = Global.My.MyProject.Forms.frmMDI
        MenuNavigation.MenuController.ClearMainPanel()
        Try
            Assert.True(MenuNavigation.MenuController.LoadMenuPage("receivemainmapmenu"))
            Assert.Equal(MenuData.MenuItems.MainMenuData.Tables("frmMainMenu").Select("ID='receivemainmapmenu'")(0)(AppSession.DeviceSetupModule.LanguageCode), form.Title.Text)
        Finally
            MenuNavigation.MenuController.CloseOpenPages(False)
            MenuNavigation.MenuController.ClearMainPanel()
        End Try
    End Sub

    <Fact>
    Public Sub Md5CheckOfAChangedFileFails()
        Dim map = ProgramMain(73)
        ' The reference digest is taken from a copy with bit 0 of byte 100 flipped, so it cannot
        ' match the digest of what the device holds.
        map(100) = CByte(map(100) Xor 1)
        Dim reference = Path.Combine(Folder("md5"), "CHANGED.MD5")
        File.WriteAllText(reference, String.Concat(Security.Cryptography.MD5.Create().ComputeHash(map).Select(Function(b) b.ToString("x2"))))

        FileChooser.Choose("Open", reference)
        Dim message = NextMessage()
        Assert.Equal(0, CalibrationTransferModule.DownloadCalibration("", True, 1, LorneNex.SoftwareCategory.Main, 1, "", "", session.DeviceFile, Nothing, "", ""))
        ' message 187: the digests differ
        Assert.Equal(MenuData.MenuItems.MainMenuData.Tables("MsgBox").Select("ID='MSG187'")(0)(AppSession.DeviceSetupModule.LanguageCode), message())
    End Sub

    ' The notes editor (install/Bin/ECTRTFEditor.exe, its stand-in) as a person uses it: once its window shows, the text is
    ' typed into it (xdotool) and the window closed (the close request a window manager sends, WM_DELETE_WINDOW).
    Private Shared Sub TypeIntoEditorAndClose(typed As String)
        ' Runs on a background task because the test thread is inside DownloadCalibration while
        ' the editor is open. "search --sync" blocks until a window of that name exists, and the
        ' first id in its newline-separated output is used.
        Threading.Tasks.Task.Run(
            Sub()
                Dim window = XDoTool("search --sync --name ECTRTFEditor").Split({vbLf(0)}, StringSplitOptions.RemoveEmptyEntries).First()
                Threading.Thread.Sleep(1000)
                XDoTool("windowfocus " & window)
                XDoTool($"type --delay 20 ""{typed}""")
                Dim display = XOpenDisplay(IntPtr.Zero)
                Dim message(23) As Long
                ' The array follows Xlib's XEvent as 24 longs, one slot per client-message field.
                ' Slot 3 holds the display, 4 the window, 5 the WM_PROTOCOLS atom as message type,
                ' 6 the format and 7 the WM_DELETE_WINDOW atom as first data word.
                message(0) = 33 : message(2) = 1 : message(3) = display.ToInt64() : message(4) = CLng(window) : message(6) = 32
                message(5) = XInternAtom(display, "WM_PROTOCOLS", False).ToInt64() : message(7) = XInternAtom(display, "WM_DELETE_WINDOW", False).ToInt64()
                ' With an event mask of zero, Xlib delivers the event to the client that created
                ' the window, which is the editor.
                XSendEvent(display, New IntPtr(CLng(window)), False, IntPtr.Zero, message)
                XCloseDisplay(display)
            End Sub)
    End Sub

    Private Shared Function XDoTool(arguments As String) As String
        ' Standard output is read to its end before WaitForExit, so a full pipe cannot stall
        ' xdotool while the test waits for it to exit.
        Using p = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    ''' <summary>
    ''' Ansi marshals the atom name as a single-byte C string; passing onlyIfExists as False lets
    ''' the server create the atom when it is not yet interned.
    ''' </summary>
    Private Declare Ansi Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (display As IntPtr, window As IntPtr, propagate As Boolean, mask As IntPtr, message As Long()) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer

    <Fact>
    Public Sub NotesTypedAfterAReceiveAreSavedIntoTheReceivedFile()
        ProgramMain(75)
        Dim target = Folder("notes")
        FileChooser.Choose("Save", Path.Combine(target, "NOTED.TABX"))
        ' the notes question (message 230, No by default) answered Yes; the notes editor then typed into and closed
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   ' Typing is started before Yes is clicked, so the task is
                                   ' already waiting for the editor window when the receive opens
                                   ' it.
                                   TypeIntoEditorAndClose("Run-in map, 2 laps")
                                   CType(c, Button).PerformClick()
                               End Sub)
        Assert.Equal(0, CalibrationTransferModule.DownloadCalibration("", False, 1, LorneNex.SoftwareCategory.Main, 1, "", "", session.DeviceFile, Nothing, target, ""))

        ' the notes are kept in the file as Base64 of their UTF-8 text
        Dim saved As New DataSet
        saved.ReadXml(Path.Combine(target, "NOTED.TABX"))
        Assert.Equal("Run-in map, 2 laps", Text.Encoding.UTF8.GetString(Convert.FromBase64String(CStr(saved.Tables("CDFA").Rows(0)("Notes")))))
    End Sub

    <Fact>
    Public Sub ReceiveFromADeviceWhoseFileCannotBeReadFails()
        ' the device's file no longer in its folder
        Dim gone = Path.Combine(session.DataFolder, "GONE.DEVX")
        Assert.NotEqual(0, CalibrationTransferModule.DownloadCalibration("", False, 1, LorneNex.SoftwareCategory.Main, 1, "", "", gone, Nothing, Folder("gone"), ""))
    End Sub
End Class
