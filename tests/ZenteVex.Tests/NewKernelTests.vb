' Flashes a firmware image through the new-kernel path. ExportHdr turns raw bytes into an HDR
' aimed at the firmware device by running a script. One test sends that HDR from the page's grid
' and transmit button; the other sends it with Flash, which passes no device and no calibration.
' Each test then reads 200 bytes back from &H20000 and compares them with the image. A
' MessageCatcher presses OK on any message box during a send, so the send does not block. Both
' tests make NK.HDR in the shared DataFolder, and neither leaves it there.
Imports GallaNor
Imports LandaVik

''' <summary>New-kernel flashing as its page sends a file (no device: the HDR names its target), against the simulated ECU.</summary>
<Collection("memory interface")>
Public Class NewKernelTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    ' The page's call: the file alone, no device, no calibration.
    Private Shared Function Flash(file As String) As Integer
        Dim direct, eeprom As Boolean
        ' An empty device file and category None leave the target to the HDR's header; frmMDI is
        ' passed as the owner.
        Return DeviceTools.DeviceGridSelection.RunOmniProgram(Global.My.MyProject.Forms.frmMDI, False, file, "", 0, "", 0, Nothing, "", LorneNex.SoftwareCategory.None, 0, "", "",
                                                              New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 1, "", "0", direct, eeprom)
    End Function

    ' An HDR of the firmware device, as its export writes it (the scripted firmware export).
    Private Function ExportHdr(image() As Byte) As String
        Dim firmware = Path.Combine(session.DataFolder, "NK.FW")
        File.WriteAllBytes(firmware, image)
        Dim hdr = Path.Combine(session.DataFolder, "NK.HDR")
        Dim ds As New DataSet("Script")
        Dim t = ds.Tables.Add("Assignments")
        t.Columns.Add("Type") : t.Columns.Add("Parameters")
        ' The script has three assignments: the source firmware, the target device file and the
        ' output HDR path.
        t.Rows.Add("setFile", firmware) : t.Rows.Add("setTargetDeviceName", session.FirmwareDeviceFile) : t.Rows.Add("setOutputFileName", hdr)
        Dim script = Path.Combine(session.DataFolder, "nk.xml")
        ds.WriteXml(script)
        Dim result As New ProgrammingScripts.ScriptRunner.OperationResult
        ProgrammingScripts.ScriptRunner.RunScript(Nothing, script, "", False, result)
        ' RunScript reports through `result`, and a return code of 0 is taken as success.
        Assert.Equal(0, result.ReturnCode)
        ' written under the name given (the page lists upper-case extensions)
        Assert.Contains("NK.HDR", Directory.GetFiles(session.DataFolder).Select(AddressOf Path.GetFileName))
        Return hdr
    End Function

    ' The page's own send: the HDR chosen in the folder the page keeps, its transmit button pressed.
    <Fact>
    Public Sub HdrSentFromItsPageIsFlashedAtTheFlashCodeStart()
        Dim image(199) As Byte
        Call New Random(103).NextBytes(image)
        Dim folder = Path.Combine(session.DataFolder, "nkpage")
        Directory.CreateDirectory(folder)
        ' Moving rather than copying leaves no NK.HDR in DataFolder for the other test's ExportHdr
        ' to find.
        File.Move(ExportHdr(image), Path.Combine(folder, "NK.HDR"))
        Dim setup = AppSession.DeviceSetupModule.DevicesXml
        ' The folder must be saved as the page's "Directory" setting before the page loads, so
        ' that its grid lists NK.HDR.
        setup.Salva_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection,
                             UiHelpers.AppUtilities.ConvertMenuNameToPage("newkernelfilesflashingmenu"), "Directory", folder, False, False)
        Global.My.MyProject.Forms.frmMDI.Show()
        Global.My.MyProject.Forms.frmMDI.Enabled = True
        Assert.True(MenuNavigation.MenuController.LoadMenuPage("newkernelfilesflashingmenu"))
        Try
            Dim page = Global.My.MyProject.Forms.frmMDI.MainPanel.Controls.OfType(Of ZenteVex.frmTrasTable).Single()
            ' Cell 1 holds the file name. Single fails if NK.HDR is missing or listed twice.
            page.ListaBin.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(1).Value) = "NK.HDR").Selected = True
            Using New MessageCatcher()
                page.TrasmettiBinario.PerformClick()
            End Using
            Dim back() As Byte = {}
            Assert.True(MemoryDownloadTools.MemoryDownloadModule.DownloadMemoryWithProgress(0, "FWECU", &H20000UL, 200, False, False, "", 1, 200, False, back, True))
            Assert.Equal(image, back)
        Finally
            ' The page is closed in Finally, so a failed assertion does not leave it loaded in the
            ' main panel for later tests.
            SaveAndTransmitTests.ClosePage()
        End Try
    End Sub

    <Fact>
    Public Sub HdrIsFlashedAtTheFlashCodeStart()
        Dim image(199) As Byte
        Call New Random(101).NextBytes(image)
        Dim hdr = ExportHdr(image)
        Try
            Using New MessageCatcher()
                Assert.Equal(0, Flash(hdr))
            End Using
            Dim back() As Byte = {}
            Assert.True(MemoryDownloadTools.MemoryDownloadModule.DownloadMemoryWithProgress(0, "FWECU", &H20000UL, 200, False, False, "", 1, 200, False, back, True))
            Assert.Equal(image, back)

            ' a header that is not well formed names no target: refused (message 198)
            Dim bytes = File.ReadAllBytes(hdr)
            ' Overwriting the first byte breaks the header, so the same call that succeeded above
            ' must now fail.
            bytes(0) = AscW("X"c)
            File.WriteAllBytes(hdr, bytes)
            Using refusal As New MessageCatcher()
                ' The return code is 10316 and a message box is expected, which the catcher
                ' answered and recorded.
                Assert.Equal(10316, Flash(hdr))
                Assert.NotNull(refusal.Shown)
            End Using
        Finally
            ' The HDR is deleted even on failure, so DataFolder holds no NK.HDR for the next
            ' ExportHdr.
            File.Delete(hdr)
        End Try
    End Sub
End Class
