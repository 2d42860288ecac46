Imports MemoryDownloadTools
Imports Session = AppSession.DeviceSetupModule

''' <summary>The output diagnosis and counter reset pages as the menu opens them, against the simulated ECU; the about box; the diagnostic data reset's setting.</summary>
<Collection("memory interface")>
Public Class DiagnosisMenuTests

    Public Sub New(fixture As MemoryInterfaceSession)
    End Sub

    Private Shared ReadOnly Property Comm As VallaLin.SyneBex
        Get
            Return Session.ServerNodes(0).ECTCommObj
        End Get
    End Property

    ' Static-table entry n (address, size) of the ECU pointing at a variable of the given size.
    Private Shared Sub StaticEntry(n As Integer, address As ULong, size As Integer)
        Comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H10000UL + CULng(n) * 6UL, address, 4, True)
        Comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H10000UL + CULng(n) * 6UL + 4UL, CULng(size), 1, True)
    End Sub

    Private Shared Function Upload(address As ULong, length As Integer) As Byte()
        Dim back() As Byte = {}
        Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, address, length, False, False, "", 1, length, False, back, True))
        Return back
    End Function

    ' Opens a page from the menu with the main form enabled, as the program's start leaves it (its designer makes it disabled,
    ' and a page's device list takes no selection while it is), selects the test device and stops the page's timer.
    Private Shared Function OpenPage(Of T As Control)(menu As String, list As Func(Of T, DataGridView)) As T
        Dim form = Global.My.MyProject.Forms.frmMDI
        form.Enabled = True
        MenuNavigation.MenuController.ClearMainPanel()
        Assert.True(MenuNavigation.MenuController.LoadMenuPage(menu))
        Dim page = form.MainPanel.Controls.OfType(Of T).Single()
        list(page).Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ValueColumn").Value) = MemoryInterfaceSession.Device).Selected = True
        Return page
    End Function

    ' Leaves the page as the menu does when another page is chosen.
    Private Shared Sub ClosePage()
        MenuNavigation.MenuController.CloseOpenPages(False)
        MenuNavigation.MenuController.ClearMainPanel()
        Global.My.MyProject.Forms.frmMDI.Enabled = False
    End Sub

    <Fact>
    Public Sub OutputTestWritesTimesAndCommandAndClosingStopsIt()
        Dim page = OpenPage(Of ZenteVex.FrmDiagSelection)("outputdiagnosemenu", Function(p) p.ListaDevice)
        Try
            page.MyTimer.Enabled = False
            ' the device's variables: repeats, off time, on time, command (2 bytes each), status (the ECU's answer, 0: no fault)
            For n = 10 To 14
                StaticEntry(n, &H5200UL + CULng(n) * 4UL, 2)
            Next
            Comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H5238UL, 0UL, 2, True)
            Assert.True(page.GoCommand.Enabled)
            page.DActionsGrid.CurrentCell = page.DActionsGrid.Rows(1).Cells(0)
            page.IniziaTest()
            page.MyTimer.Enabled = False
            ' 2 repeats, off 20, on 10, command 3 + offset 16
            Assert.Equal(New Byte() {2, 0, 0, 0, 20, 0, 0, 0, 10, 0, 0, 0, 19, 0}, Upload(&H5228UL, 14))
            ' the report: the output's row and the closing row, no fault
            Assert.Equal(2, page.ReportGrid.Rows.Count)
            Assert.Equal(CShort(ZenteVex.FrmDiagSelection.extern_LedVerde), CShort(page.ReportGrid.Rows(0).Cells(6).Value))
        Finally
            ClosePage()
        End Try
        ' the page closed writes 255 to the command: the output is stopped
        Assert.Equal(New Byte() {255, 0}, Upload(&H5234UL, 2))
    End Sub

    <Fact>
    Public Sub CounterResetWithAnAddressNotProtectedByTheCodeWritesNothing()
        StaticEntry(6, &H5240UL, 2)
        Comm.WriteCAN_numero_versioni(MemoryInterfaceSession.Device, &H5240UL, &H1234UL, 2, True)
        Dim page = OpenPage(Of ZenteVex.FrmCounterReset)("resetcountersmenu", Function(p) p.ListaDevice)
        Try
            page.MyTimer.Enabled = False
            page.CurrValueTimer.Enabled = False
            ' the counter is not read: its address is taken only in the code's protected form
            page.RefreshValore()
            Assert.Equal("#", page.CurrValue.Text)
            ' a message box shown is noted and closed
            Dim shown As String = Nothing
            Using watch As New Timer With {.Interval = 150}
                AddHandler watch.Tick, Sub()
                                           For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                               shown = box.Text
                                               box.Close()
                                           Next
                                       End Sub
                watch.Start()
                page.Reset_CounterReset("Hours")
                Application.DoEvents()
            End Using
            Assert.Null(shown)
        Finally
            ClosePage()
        End Try
        Assert.Equal(New Byte() {&H34, &H12}, Upload(&H5240UL, 2))
    End Sub

    <Fact>
    Public Sub AboutBoxIsShownFromTheMenu()
        ' made at the start from the program's assembly information
        Dim info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(ZenteVex.FrmDiagSelection).Assembly)
        If Session.AboutForm Is Nothing Then Session.AboutForm = New IxneLor.AboutBox(info)
        Dim shown As String = Nothing
        DialogDriver.WhenShown(Function(c) c.FindForm() Is Session.AboutForm AndAlso TypeOf c Is Button,
                               Sub(c)
                                   shown = c.FindForm().Text
                                   c.FindForm().Close()
                               End Sub)
        Assert.True(MenuNavigation.MenuController.OpenMenu("aboutmenu"))
        Assert.Contains(info.Title, shown)
    End Sub

    <Fact>
    Public Sub ResetDiagnosticDataSettingMissingIsStoredAsZeroUnderTheNameItIsReadBy()
        Dim settings = Session.DevicesXml
        Dim was = settings.Carica_SingoloSettaggio(Session.RemoteDevice, Session.AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled")
        Try
            settings.Cancella_Settaggi(Session.RemoteDevice, Session.AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled")
            Session.SaveDeviceSettings()
            Assert.Equal(0, CInt(Session.ResetDiagEnabled))
            ' one entry, under the name the start and the settings page read and write
            Dim profile As New DataSet
            profile.ReadXml(Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT(""), "User", Constants.DeviceHelpers.SettingsSection & ".USR", Constants.DeviceHelpers.SettingsSection & ".PDBX"))
            Dim rows = profile.Tables("Settings").Rows.Cast(Of DataRow).Where(Function(r) CStr(r("Variable")) = "Enabled" AndAlso CStr(r("Section")).ToUpperInvariant() = "RESETDIAG").ToArray()
            Assert.Equal({"ResetDiag"}, rows.Select(Function(r) CStr(r("Section"))).ToArray())
            Assert.Equal("0", CStr(rows(0)("Value")))
        Finally
            If was <> "" Then settings.Salva_Settaggi(Session.RemoteDevice, Session.AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled", was)
            Session.SaveDeviceSettings()
        End Try
    End Sub
End Class
