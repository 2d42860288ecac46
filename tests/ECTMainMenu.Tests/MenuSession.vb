Imports EcuMainMenuApp
Imports Microsoft.Win32

' What the main menu's start (My.MyApplication Startup) sets up, without its dialogs: the install
' folder, a data folder of its own, the agent started from install/Bin, the database manager (in
' process, as 006 hosts it when no service answers), the device store, the settings and the
' language tables.
Public Class MenuSession
    Implements IDisposable

    Public Const SettingsKey As String = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings"
    Public Shared Install As String
    Public Shared Data As String
    Private ReadOnly agentsBefore As Integer()
    Private ReadOnly dataBefore As String

    Public Sub New()
        Dim dir = Path.GetDirectoryName(GetType(MenuSession).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Install = Path.Combine(dir, "install")
        Registry.SetValue(SettingsKey, "Path", Install)
        Data = Path.Combine(Path.GetTempPath(), "ectmm" & Guid.NewGuid().ToString("N"))
        ' The code names these folders in either case; on Windows they are one folder each.
        Directory.CreateDirectory(Path.Combine(Data, "USER"))
        Directory.CreateDirectory(Path.Combine(Data, "DEVICE"))
        Process.Start("ln", $"-s USER {Data}/User").WaitForExit()
        Process.Start("ln", $"-s DEVICE {Data}/Device").WaitForExit()
        ' The data folder is a machine-wide setting: it is put back at the end.
        dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(Data)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Data, "config"))
        agentsBefore = RunningAgents()
        Assert.True(GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(MainMenuStartup.Agent32Launcher, MainMenuStartup.Agent32Service))
        Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, MainMenuStartup.DeviceManagementLauncher, MainMenuStartup.DeviceManagementService))
        MainMenuStartup.GeneralSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ECTMainMenu")
        MainMenuStartup.DevicesXmlStore = New ECTDbClassLibrary.JalvaNo()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        MainMenuStartup.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(False)
        MainMenuStartup.FreezeRayName = ""
        MainMenuStartup.MainDirTempFile = Data & "\maindir.tmp"
        MainMenuStartup.LanguageCode = "L1"
        TelvaVik.MenuItemHelper.MenuData = New DataSet
        TelvaVik.MenuItemHelper.FallbackMenuData = New DataSet
        GallaNor.EvneZa.CaricaFileMenu("ECTMainMenu", TelvaVik.MenuItemHelper.MenuData)
        GallaNor.EvneZa.CaricaFileMenu("ECTCommon", TelvaVik.MenuItemHelper.FallbackMenuData)
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        UserProfiles.ProfileManagement.InitializeProfileTable()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
        MainMenuStartup.Agent32Launcher.EndRemoting()
        For Each started In RunningAgents().Except(agentsBefore)
            Process.GetProcessById(started).Kill()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line.
    Private Shared Function RunningAgents() As Integer()
        Return Process.GetProcesses().Where(Function(p) File.Exists($"/proc/{p.Id}/cmdline") AndAlso
                                                File.ReadAllText($"/proc/{p.Id}/cmdline").Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function
End Class

<CollectionDefinition("Main menu")>
Public Class MenuCollection
    Implements ICollectionFixture(Of MenuSession)
End Class
