Imports GallaNor
Imports LandaVik
Imports DeviceTools
Imports MemoryDownloadTools

''' <summary>The ECU jobs of the diagnosis pages, against the simulated ECU.</summary>
<Collection("memory interface")>
Public Class DiagnosticTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    Private Function Fill(value As Byte) As Byte()
        Dim image = Enumerable.Repeat(value, 256).ToArray()
        Dim changedId, newId As Boolean
        Assert.Equal(0, DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New HybridData(image), "MAP.LRN", LorneNex.SoftwareCategory.Lrn, 0, session.DeviceFile, "",
                                                           New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId))
        Return image
    End Function

    Private Shared Function Upload() As Byte()
        Dim back() As Byte = {}
        Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5000UL, 256, False, False, "", 1, 256, False, back, True))
        Return back
    End Function

    Private Shared Sub AnswerYes()
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
    End Sub

    <Fact>
    Public Sub ResetClearsTheDiagnosticItemsOfTheEcu()
        Dim expected = Fill(&HFF)
        ' each item: its state byte and the 16 words from its eighth byte
        For item = 0 To 1
            expected(48 * item) = 0
            For b = 8 To 39
                expected(48 * item + b) = 0
            Next
        Next
        AnswerYes()
        Using page As New ZenteVex.FrmResetDiagnostica
            page.ResetDiag_Main(session.DeviceFile)
        End Using
        Assert.Equal(expected, Upload())
    End Sub

    ' Catches the next OK-only message box: its text.
    Private Shared Function CatchMessage() As Func(Of String)
        Dim shown As String = Nothing
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "OK" AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   shown = DialogDriver.MessageText(c.FindForm())
                                   CType(c, Button).PerformClick()
                               End Sub)
        Return Function() shown
    End Function

    <Fact>
    Public Sub ResetRetriesAndReportsALastItemThatDoesNotClear()
        Fill(&HFF)
        ' the ECU keeps the state byte of its last item (&H5030) set: put back in its memory (the simulated interface's
        ' state file, after its 4096-byte header) while the reset waits to read it back
        Dim done As New Threading.ManualResetEventSlim
        Dim ecu = Task.Run(Sub()
                               Using state As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-server.bin"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                                   Do
                                       state.Position = 4096 + &H5030
                                       state.WriteByte(&HFF)
                                       state.Flush()
                                   Loop Until done.Wait(5)
                               End Using
                           End Sub)
        AnswerYes()
        Dim shown = CatchMessage()
        Try
            Using page As New ZenteVex.FrmResetDiagnostica
                page.ResetDiag_Main(session.DeviceFile)
            End Using
        Finally
            done.Set()
            ecu.Wait()
            DialogDriver.Disarm()
        End Try
        ' message 97 names it (items are counted from 1)
        Assert.Equal(CStr(MenuData.MenuItems.MainMenuData.Tables("MsgBox").Select("ID='MSG97'")(0)(AppSession.DeviceSetupModule.LanguageCode)).Replace("%s", " 2"), shown())
    End Sub

    ' The page as the menu opens it, its button's click called (the page is not shown here).
    Private Shared Sub ClickReset(selectDevice As Boolean)
        Assert.True(MenuNavigation.MenuController.LoadMenuPage("resetdiagnosticdatamenu"))
        Dim page = Global.My.MyProject.Forms.frmMDI.MainPanel.Controls.OfType(Of ZenteVex.FrmResetDiagnostica).Single()
        page.ListaDevice.ClearSelection()
        If selectDevice Then page.ListaDevice.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ValueColumn").Value) = MemoryInterfaceSession.Device).Selected = True
        GetType(ZenteVex.FrmResetDiagnostica).GetMethod("CMD1_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page, {page.CMD1, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub ResetButtonWithNoDeviceSelectedDoesNothing()
        Try
            ClickReset(False)
        Finally
            MenuNavigation.MenuController.ClearMainPanel()
        End Try
    End Sub

    ' The session's device with its reset row's mode set.
    Private Sub SetResetMode(mode As Object)
        Dim s = AppSession.DeviceSetupModule.DevicesXml
        Dim ds As New DataSet
        Dim locked, signed, signatureOk, encrypted, protectedDb As Boolean
        Dim signature = ""
        Assert.True(s.MyRead_DEVICE_MACRO(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.Remotable32Agent, AppSession.DeviceSetupModule.AlterDevice, ds, session.DeviceFile, locked, signed, signatureOk, signature, False, encrypted, protectedDb, False, True))
        ds.Tables("TabDiagReset").Rows(0)("Mode") = mode
        Assert.True(AppSession.DeviceSetupModule.RemoteDevice.Remotable_Write_DATABASE_MACRO(session.DeviceFile, LorneNex.DatabaseTypeEnum.Device, ds, MemoryInterfaceSession.Device, False, False, False, "", locked, encrypted, protectedDb))
    End Sub

    <Fact>
    Public Sub ResetThatFailsShowsItsErrorAndGivesTheMainFormBack()
        ' a reset row without a mode: the reset stops with an error
        SetResetMode(DBNull.Value)
        Dim form = Global.My.MyProject.Forms.frmMDI
        Try
            Dim shown = CatchMessage()
            ClickReset(True)
            Assert.StartsWith("Error: '", shown())
            Assert.True(form.Visible AndAlso form.Enabled)
        Finally
            DialogDriver.Disarm()
            MenuNavigation.MenuController.ClearMainPanel()
            SetResetMode("")
        End Try
    End Sub
End Class

''' <summary>The learn functions page (learn reset) as the menu opens it, against the simulated ECU.</summary>
<Collection("memory interface")>
Public Class LearnTests

    Public Sub New(fixture As MemoryInterfaceSession)
    End Sub

    <Fact>
    Public Sub LearnResetWordIsWrittenAndTheEcuAnswerConfirmsIt()
        Dim form = Global.My.MyProject.Forms.frmMDI
        MenuNavigation.MenuController.ClearMainPanel()
        Assert.True(MenuNavigation.MenuController.LoadMenuPage("learnfunctionsmenu"))
        Dim page = form.MainPanel.Controls.OfType(Of ZenteVex.FrmLearn).Single()
        Try
            page.ListaDevice.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ValueColumn").Value) = MemoryInterfaceSession.Device).Selected = True
            ' the device's learn reset is offered, and the fuel learn reset, which without its own address uses it
            Dim names = MenuData.MenuItems.MainMenuData.Tables("frmLearn")
            Assert.Equal({"Reset", "ResetFuelLearn"}.Select(Function(id) names.Select("ID='" & id & "'")(0)(AppSession.DeviceSetupModule.LanguageCode)).ToArray(), page.TipoDiReset.Items.Cast(Of Object).ToArray())
            ' static-table entry 5 (address, size): the 2-byte reset word at &H5100
            Dim comm = AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj
            comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H10000UL + 5 * 6, &H5100UL, 4, True)
            comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H10000UL + 5 * 6 + 4, 2UL, 1, True)
            comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H5100UL, 0UL, 2, True)

            Dim shown As String = Nothing
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                                   Sub(c)
                                       Dim box = c.FindForm()
                                       shown = DialogDriver.MessageText(box)
                                       CType(c, Button).PerformClick()
                                   End Sub)
            page.Reset_Learn("XA_ResetAddress")
            ' the word "SR" is written, low byte first; read back as the ECU's answer it confirms the reset (message 26)
            Dim back() As Byte = {}
            Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5100UL, 2, False, False, "", 1, 2, False, back, True))
            Assert.Equal({CByte(AscW("R"c)), CByte(AscW("S"c))}, back)
            Assert.Equal(CStr(MenuData.MenuItems.MainMenuData.Tables("MsgBox").Select("ID='MSG26'")(0)(AppSession.DeviceSetupModule.LanguageCode)).Replace("%s", ""), shown)
        Finally
            MenuNavigation.MenuController.ClearMainPanel()
        End Try
    End Sub
End Class
