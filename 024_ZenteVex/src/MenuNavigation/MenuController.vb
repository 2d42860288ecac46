' Routes main-menu selections to the content pages shown in the main window's MainPanel, and keeps
' the menu bar in step with the device feature flags. OpenMenu refreshes authorization and toolbar
' state and rejects features whose DeviceSetupModule flag is zero; otherwise it hands the name to
' LoadMenuPage. LoadMenuPage asks the current page to close, builds the new page, docks it into
' MainPanel and hooks its CloseMe event to ClearMainPanel. It then stores the name as the
' CurrentPage setting and exports it. RefreshMenuVisibility reads the same flags to show or hide
' menu items, and through LocalizeMainMenu and the Set helpers it relabels them in the current
' language.
#Region "Imports"

Imports System.Threading
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports ZenteVex
Imports LandaVik.LorneNex
Imports IxneLor.FormAndControlModule
Imports GallaNor.MessageModule
Imports GallaNor.EvneZa
Imports AppSession
Imports Authorization
Imports DeviceSession
Imports DeviceTools
Imports EcuInterfaceControl
Imports MemoryDownloadTools
Imports UiHelpers
Imports MenuData
Imports DeviceGridHelpers
Imports Constants
Imports MemoryInterfaceIO

#End Region

Namespace MenuNavigation
    Friend Module MenuController

#Region "Menu"

        Structure MenuEntry
            Dim Code As String
            Dim Title As String
            Dim IsEnabled As Boolean
        End Structure


        ''' <summary>
        ''' Set by LoadMenuPage to every name it receives, including names it has no page for.
        ''' OpenMenu cases that return early or never call LoadMenuPage (exit, about) leave it
        ''' unchanged.
        ''' </summary>
        Public LastMenuName As String
        Public RetryCount As Integer
        Public BufferSize As Integer
        Public PageIndex As Integer
        Public SessionCode As Integer

#Region "Page selection"

        ''' <summary>
        ''' Returns True when a page was loaded or the exit/about action ran. Returns False for
        ''' unknown names, for features whose flag in DeviceSetupModule is zero, and for a memory
        ''' upload with no blocks. Example: with LearnEnabled = 0, "learnfunctionsmenu" returns
        ''' False and the current page stays in MainPanel.
        ''' </summary>
        Function OpenMenu(ByVal Name As String) As Boolean
            Dim ris As Boolean = False
            SendDebugMessage(6, "Mem 21.1")
            ' Authorization and the status bar are refreshed on every call, before the name is
            ' checked, so rejected requests also update the display.
            AuthorizationBits.LoadAuthorization(True)
            SendDebugMessage(6, "Mem 21.2")
            StatusBarUpdater.UpdateStatusBar()
            SendDebugMessage(6, "Mem 21.3")
            ' These two resets also happen before validation, so a request that returns False
            ' still leaves the key button disabled and the grid update flag cleared.
            DeviceGridSelection.IsUpdateRequired = False
            MainFormHelper.SetKeyButtonEnabled(False)

            MainFormHelper.RefreshToolStrip()

            Select Case Name

                Case "settingsmenu"
                    ris = LoadMenuPage(Name)
                ' Closes the main window directly; no page is loaded and the method reports True.
                Case "exitmenu" 'Controllo
                    frmMDI.Close()
                    ris = True
                Case "HDRCRPmenu"
                    ' Every feature-gated case follows this pattern: a zero flag returns False at
                    ' once and skips LoadMenuPage, so MainPanel, LastMenuName and the stored
                    ' CurrentPage keep their previous values.
                    If DeviceSetupModule.HdpCrpMode = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If

                Case "newkernelfilesflashingmenu"
                    If DeviceSetupModule.NkftEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "programmenu"
                    ris = LoadMenuPage(Name)
                Case "transmitmainmapmenu"
                    ris = LoadMenuPage(Name)
                Case "receivemainmapmenu"
                    ris = LoadMenuPage(Name)

                ' Both setup-map directions share SetupMapEnabled, and the three learn cases below
                ' share LearnEnabled. These match the single flag that RefreshMenuVisibility uses
                ' for each group.
                Case "transmitsetupmapmenu"
                    If DeviceSetupModule.SetupMapEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "receivesetupmapmenu"
                    If DeviceSetupModule.SetupMapEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If

                Case "resetdiagnosticdatamenu"
                    If DeviceSetupModule.ResetDiagEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "outputdiagnosemenu"
                    If DeviceSetupModule.OutputDiagnosisEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "resetcountersmenu"
                    If DeviceSetupModule.CounterResetEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If


                Case "transmitlearnmapmenu"
                    If DeviceSetupModule.LearnEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "receivelearnmapmenu"
                    If DeviceSetupModule.LearnEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "learnfunctionsmenu"
                    If DeviceSetupModule.LearnEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If

                Case "transmitcustommapmenu"
                    If DeviceSetupModule.CustomMapEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                Case "receivecustommapmenu"
                    If DeviceSetupModule.CustomMapEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                ' Two gates apply: the memory-reading flag must be nonzero, and at least one
                ' uploaded memory block must exist. With the flag set but zero blocks, a data
                ' message box is shown on the main window and ris stays False, so the page is not
                ' changed.
                Case "memoryuploadmenu"
                    If DeviceSetupModule.MemoryAreasReading = 0 Then
                        Return False
                    Else
                        If MemoryDownloadModule.CountUploadedMemoryBlocks() = 0 Then
                            AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
                        Else
                            ris = LoadMenuPage(Name)
                        End If
                    End If


                Case "customtoolsmenu"

                    If DeviceSetupModule.CustomToolsEnabled = 0 Then
                        Return False
                    Else
                        ris = LoadMenuPage(Name)
                    End If
                ' IsStartupComplete is saved, forced to True for the life of the modal About
                ' dialog, then put back. The dialog therefore sees True, while the rest of the
                ' application keeps its earlier value once the dialog closes.
                Case "aboutmenu"
                    Dim visibile As Boolean = DeviceSetupModule.IsStartupComplete
                    DeviceSetupModule.IsStartupComplete = True
                    DeviceSetupModule.AboutForm.ShowDialog(frmMDI)
                    DeviceSetupModule.IsStartupComplete = visibile
                    ris = True
                Case Else
                    ris = False
            End Select

            Return ris
        End Function

        ''' <summary>
        ''' Returns True for every name it has a page for and False otherwise. Even for an unknown
        ''' name, the old page is still asked to close and the name is still recorded and persisted.
        ''' Each page goes through the same order: hook CloseMe, dock to fill, keep hidden, add to
        ''' MainPanel, call Load2, then show and select it. Load2 therefore runs with the page
        ''' already parented in MainPanel, and the page becomes visible only once Load2 returns.
        ''' </summary>
        Function LoadMenuPage(ByVal Name As String) As Boolean
            Dim ris As Boolean = False
            SendDebugMessage(6, "Mem Load 1")
            Dim result As Boolean = True
            ' The wait cursor set here is restored to Default just before the method returns.
            Cursor.Current = Cursors.WaitCursor
            ' Must run before the new page is built. It gives the page currently in MainPanel its
            ' close call, and it writes an empty CurrentPage when the panel holds nothing.
            CloseOpenPages(ris)
            SendDebugMessage(6, "Mem Load 2")
            Select Case Name
                Case "resetdiagnosticdatamenu"
                    Dim Page As New FrmResetDiagnostica
                    ' ClearMainPanel is attached to the page's CloseMe event. Whenever the page
                    ' raises it, every control in MainPanel is removed and disposed, this page
                    ' included.
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "outputdiagnosemenu"
                    Dim Page As New FrmDiagSelection
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()

                Case "newkernelfilesflashingmenu" 'Non Setup rispetto ai files anche se sono files aperti distinguiamo attraverso questa label la mem applicazione
                    ' The transmit-table pages are told their mode through shared
                    ' DeviceGridUtilities fields before construction. TransmitPageMode is 0 here, 1 for
                    ' programmenu and 2 for the four transmit-map menus. TransmitMapLabel is empty or
                    ' the map label.
                    DeviceGridUtilities.TransmitPageMode = 0
                    ' ActiveCategory None leaves this mode without a map category. Programmenu
                    ' uses MainEngine, and each transmit-map case uses the category that matches
                    ' its label.
                    DeviceGridUtilities.ActiveCategory = SoftwareCategory.None
                    DeviceGridUtilities.TransmitMapLabel = ""
                    Dim Page As New frmTrasTable
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()

                Case "programmenu" 'BRISATIX programming software always active
                    ' The numbered debug messages trace progress through construction, event
                    ' hookup, docking and Load2 for this case only.
                    SendDebugMessage(6, "Mem Load 2 TF 1")
                    DeviceGridUtilities.TransmitPageMode = 1
                    DeviceGridUtilities.ActiveCategory = SoftwareCategory.MainEngine
                    DeviceGridUtilities.TransmitMapLabel = ""
                    Dim Page As New frmTrasTable
                    SendDebugMessage(6, "Mem Load 2 TF 2")
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    SendDebugMessage(6, "Mem Load 2 TF 3")
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    SendDebugMessage(6, "Mem Load 2 TF 4")
                    Page.Load2(Name)
                    SendDebugMessage(6, "Mem Load 2 TF 5")
                    Page.Visible = True
                    Page.Select()
                    SendDebugMessage(6, "Mem Load 2 TF 6")

                Case "transmitmainmapmenu"
                    DeviceGridUtilities.TransmitPageMode = 2
                    DeviceGridUtilities.ActiveCategory = SoftwareCategory.MainEngine
                    ' The labels MAIN, SETUP, LEARN and CUSTOM pair with MainEngine, SetupEngine,
                    ' LearnEngine and CustomizationEngine in both the transmit and the receive
                    ' cases.
                    DeviceGridUtilities.TransmitMapLabel = "MAIN"
                    Dim Page As New frmTrasTable
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "transmitsetupmapmenu"
                    DeviceGridUtilities.TransmitPageMode = 2
                    DeviceGridUtilities.ActiveCategory = SoftwareCategory.SetupEngine
                    DeviceGridUtilities.TransmitMapLabel = "SETUP"
                    Dim Page As New frmTrasTable
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "transmitlearnmapmenu"
                    DeviceGridUtilities.TransmitPageMode = 2
                    DeviceGridUtilities.ActiveCategory = SoftwareCategory.LearnEngine
                    DeviceGridUtilities.TransmitMapLabel = "LEARN"
                    Dim Page As New frmTrasTable
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "transmitcustommapmenu"
                    DeviceGridUtilities.TransmitPageMode = 2
                    DeviceGridUtilities.ActiveCategory = SoftwareCategory.CustomizationEngine
                    DeviceGridUtilities.TransmitMapLabel = "CUSTOM"
                    Dim Page As New frmTrasTable
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()

                Case "receivemainmapmenu"
                    ' Receive pages reset DeviceSubType to 0 and set ReceiveMapLabel to the map
                    ' label. The matching SoftwareCategory is passed to Load2 directly.
                    DeviceGridUtilities.DeviceSubType = 0
                    DeviceGridUtilities.ReceiveMapLabel = "MAIN"
                    Dim Page As New FrmReceive
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name, SoftwareCategory.MainEngine)
                    Page.Visible = True
                    Page.Select()
                Case "receivesetupmapmenu"
                    DeviceGridUtilities.DeviceSubType = 0
                    DeviceGridUtilities.ReceiveMapLabel = "SETUP"
                    Dim Page As New FrmReceive
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name, SoftwareCategory.SetupEngine)
                    Page.Visible = True
                    Page.Select()
                Case "receivelearnmapmenu"
                    DeviceGridUtilities.DeviceSubType = 0
                    DeviceGridUtilities.ReceiveMapLabel = "LEARN"
                    Dim Page As New FrmReceive
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name, SoftwareCategory.LearnEngine)
                    Page.Visible = True
                    Page.Select()
                Case "receivecustommapmenu"
                    DeviceGridUtilities.DeviceSubType = 0
                    DeviceGridUtilities.ReceiveMapLabel = "CUSTOM"
                    Dim Page As New FrmReceive
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name, SoftwareCategory.CustomizationEngine)
                    Page.Visible = True
                    Page.Select()

                ' The remaining pages need no shared-field setup; they receive only the menu name
                ' through Load2.
                Case "settingsmenu"
                    Dim Page As New FrmSetCom
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "HDRCRPmenu"
                    Dim Page As New FrmCRPManager
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()

                Case "learnfunctionsmenu"
                    Dim Page As New FrmLearn
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "memoryuploadmenu"
                    Dim Page As New FrmMemoryDownload
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                Case "resetcountersmenu"
                    Dim Page As New FrmCounterReset
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()

                Case "customtoolsmenu"
                    Dim Page As New FrmCustomTools
                    AddHandler Page.CloseMe, AddressOf ClearMainPanel
                    Page.Dock = DockStyle.Fill
                    Page.Visible = False
                    frmMDI.MainPanel.Controls.Add(Page)
                    Page.Load2(Name)
                    Page.Visible = True
                    Page.Select()
                ' No page is created for an unrecognized name, and that includes exitmenu and
                ' aboutmenu, which OpenMenu handles itself. The method still goes on to record and
                ' persist the name below.
                Case Else
                    result = False
            End Select
            ' LastMenuName and the stored CurrentPage reflect the requested name whether or not a
            ' page was built.
            LastMenuName = Name
            ' Persists the page name under section MemoryInterface, key CurrentPage, for the
            ' current device settings. CloseOpenPages writes an empty value to the same key when
            ' the panel is empty.
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", Name, False, False) 'scrive
            ' The same name is handed to WorkspaceTransfer, so the exported page agrees with the
            ' stored setting.
            WorkspaceTransfer.ExportPage(Name)
            ' Focus goes back to the main window after the new page has been selected.
            frmMDI.Select()
            Cursor.Current = Cursors.Default
            Return result
        End Function

        ''' <summary>
        ''' Removes controls from the end of the collection until none remain, disposing each one
        ''' after it is detached. Taking the last index leaves the indexes of the remaining controls
        ''' unchanged during the loop. With two pages present, index 1 is removed first, then index
        ''' 0.
        ''' </summary>
        Sub ClearMainPanel()
            Do While frmMDI.MainPanel.Controls.Count > 0
                Dim c As Control = frmMDI.MainPanel.Controls.Item(frmMDI.MainPanel.Controls.Count - 1)
                frmMDI.MainPanel.Controls.Remove(c)
                c.Dispose()
            Loop
        End Sub

        ''' <summary>
        ''' Examines only the control at index 0. Its Name is compared case-insensitively, by
        ''' upper-casing both sides, against the page type names, and the matching page's
        ''' ChiusuraControllo is called through a cast. A name that matches none sets ris to True
        ''' and returns at once without the pause. After a matched page, the calling thread sleeps
        ''' 500 ms before control returns to LoadMenuPage.
        ''' </summary>
        Sub CloseOpenPages(ByRef ris As Boolean)
            If frmMDI.MainPanel.Controls.Count > 0 Then
                Select Case frmMDI.MainPanel.Controls.Item(0).Name.ToUpper
                    Case "FrmCounterReset".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmCounterReset).ChiusuraControllo()
                    Case "FrmCRPManager".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmCRPManager).ChiusuraControllo()
                    Case "FrmDiagSelection".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmDiagSelection).ChiusuraControllo()
                    Case "FrmLearn".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmLearn).ChiusuraControllo()
                    Case "FrmMemoryDownload".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmMemoryDownload).ChiusuraControllo()
                    Case "FrmReceive".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmReceive).ChiusuraControllo()
                    Case "FrmResetDiagnostica".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmResetDiagnostica).ChiusuraControllo()
                    Case "FrmSetCom".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmSetCom).ChiusuraControllo()
                    Case "frmTrasTable".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), frmTrasTable).ChiusuraControllo()
                    Case "FrmCustomTools".ToUpper
                        CType(frmMDI.MainPanel.Controls.Item(0), FrmCustomTools).ChiusuraControllo()
                    Case Else
                        ris = True
                        Exit Sub
                End Select
                Thread.Sleep(500)

            Else
                ' With MainPanel empty there is nothing to close, so the stored CurrentPage and
                ' the exported page are both set to an empty string.
                DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", "", False, False) 'scrive
                WorkspaceTransfer.ExportPage("")
            End If
        End Sub

#End Region

#Region "Menu item enable/disable"

        Private frmMDIName As String

        ''' <summary>
        ''' Shows each menu item when its DeviceSetupModule flag is nonzero, using the same flags
        ''' OpenMenu checks, so hidden items correspond to requests OpenMenu would refuse.
        ''' Authorization is reloaded and items are relabelled through LocalizeMainMenu before any
        ''' visibility is set.
        ''' </summary>
        Sub RefreshMenuVisibility()
            AuthorizationBits.LoadAuthorization(True)
            StatusBarUpdater.UpdateStatusBar()
            frmMDIName = frmMDI.Name
            LocalizeMainMenu()
            frmMDI.aboutmenu2.Visible = True
            frmMDI.learnmenu2.Visible = (DeviceSetupModule.LearnEnabled <> 0)
            frmMDI.custommenu2.Visible = (DeviceSetupModule.CustomMapEnabled <> 0)
            frmMDI.customtoolsmenu2.Visible = (DeviceSetupModule.CustomToolsEnabled <> 0)
            frmMDI.memoryuploadmenu2.Visible = (DeviceSetupModule.MemoryAreasReading <> 0)
            ' The memory upload separator follows the same flag as its menu item. The kernel-files
            ' and setup-map separators below do the same.
            frmMDI.memoryuploadseparator2.Visible = (DeviceSetupModule.MemoryAreasReading <> 0)


            ' The transmit/receive group is always shown, but its setup-map entries depend on
            ' SetupMapEnabled further down.
            frmMDI.trasrecmenu2.Visible = True
            frmMDI.hdrmainmenu2.Visible = (DeviceSetupModule.HdpCrpMode <> 0)
            frmMDI.newkernelfilesflashingmenu2.Visible = (DeviceSetupModule.NkftEnabled <> 0)
            frmMDI.NKFTSeparator2.Visible = (DeviceSetupModule.NkftEnabled <> 0)
            frmMDI.resetdiagnosticdatamenu2.Visible = (DeviceSetupModule.ResetDiagEnabled <> 0)
            frmMDI.outputdiagnosemenu2.Visible = (DeviceSetupModule.OutputDiagnosisEnabled <> 0)
            frmMDI.resetcountersmenu2.Visible = (DeviceSetupModule.CounterResetEnabled <> 0)
            ' The diagnosis parent menu stays visible while any of its three children is enabled.
            ' Example: ResetDiagEnabled 0, OutputDiagnosisEnabled 0 and CounterResetEnabled 1 show
            ' diagnosemenu2 with only resetcountersmenu2 inside.
            frmMDI.diagnosemenu2.Visible = (DeviceSetupModule.ResetDiagEnabled <> 0) Or (DeviceSetupModule.OutputDiagnosisEnabled <> 0) Or (DeviceSetupModule.CounterResetEnabled <> 0)
            frmMDI.setupmapseparator2.Visible = (DeviceSetupModule.SetupMapEnabled <> 0)

            frmMDI.transmitsetupmapmenu2.Visible = (DeviceSetupModule.SetupMapEnabled <> 0)
            frmMDI.receivesetupmapmenu2.Visible = (DeviceSetupModule.SetupMapEnabled <> 0)
            If InStr("BRISATIX", "TCT") > 0 Then
                frmMDI.transmitmainmapmenu2.Visible = False 'disabilita comandi mappa main
                frmMDI.receivemainmapmenu2.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds menu visibility first and then clears IsNetworkAvailable, so
        ''' RefreshMenuVisibility runs while the flag still holds its previous value.
        ''' </summary>
        Sub RefreshMenusAndClearFlag()
            RefreshMenuVisibility()
            DeviceSetupModule.IsNetworkAvailable = False
        End Sub
        ''' <summary>
        ''' Stores the new default language and derives LanguageCode from it, then reloads the main
        ''' form's texts and rebuilds menu labels, visibility and the status bar. Str puts a leading
        ''' space before non-negative numbers, which Trim removes: pres = 2 gives Str " 2" and
        ''' LanguageCode "L2".
        ''' </summary>
        Sub ChangeLanguage(ByVal pres As Short)
            DeviceSetupModule.DefaultLanguage = pres
            DeviceSetupModule.LanguageCode = "L" + Trim(Str(DeviceSetupModule.DefaultLanguage))
            Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, frmMDI, frmMDI.Name, False)
            RefreshMenuVisibility()
            DeviceSetupModule.UpdateStatusBarWithUserFile()
        End Sub
        ''' <summary>
        ''' Looks up each ButtonItem's text in MainMenuData under the form key frmMainMenu, using
        ''' the item's Tag as the entry key and the current LanguageCode.
        ''' </summary>
        Sub LocalizeMainMenu()
            SetItemText("frmMainMenu", frmMDI.hdrmainmenu2)
            SetItemText("frmMainMenu", frmMDI.HDRCRPmenu2)
            SetItemText("frmMainMenu", frmMDI.trasrecmenu2)
            SetItemText("frmMainMenu", frmMDI.programmenu2)
            SetItemText("frmMainMenu", frmMDI.transmitmainmapmenu2)
            SetItemText("frmMainMenu", frmMDI.receivemainmapmenu2)
            SetItemText("frmMainMenu", frmMDI.transmitsetupmapmenu2)
            SetItemText("frmMainMenu", frmMDI.receivesetupmapmenu2)
            SetItemText("frmMainMenu", frmMDI.newkernelfilesflashingmenu2)
            SetItemText("frmMainMenu", frmMDI.memoryuploadmenu2)
            SetItemText("frmMainMenu", frmMDI.learnmenu2)
            SetItemText("frmMainMenu", frmMDI.transmitlearnmapmenu2)
            SetItemText("frmMainMenu", frmMDI.receivelearnmapmenu2)
            SetItemText("frmMainMenu", frmMDI.learnfunctionsmenu2)
            SetItemText("frmMainMenu", frmMDI.custommenu2)
            SetItemText("frmMainMenu", frmMDI.transmitcustommapmenu2)
            SetItemText("frmMainMenu", frmMDI.receivecustommapmenu2)
            SetItemText("frmMainMenu", frmMDI.diagnosemenu2)
            SetItemText("frmMainMenu", frmMDI.resetdiagnosticdatamenu2)
            SetItemText("frmMainMenu", frmMDI.outputdiagnosemenu2)
            SetItemText("frmMainMenu", frmMDI.resetcountersmenu2)
            SetItemText("frmMainMenu", frmMDI.customtoolsmenu2)
        End Sub

        ''' <summary>
        ''' The Set helpers share one lookup: MainMenuData, the given form key, the current
        ''' LanguageCode, and the control's Tag converted with CStr. The ToolStrip variants keep any
        ''' &amp; in the text, which WinForms ToolStrip items render as an access-key underline.
        ''' </summary>
        Sub SetDropDownButtonText(ByVal FormName As String, ByVal Obj As ToolStripDropDownButton)
            Obj.Text = GetMenuItem(MenuItems.MainMenuData, FormName, DeviceSetupModule.LanguageCode, CStr(Obj.Tag), "", Nothing, False)
        End Sub

        ''' <summary>
        ''' Removes every &amp; from the looked-up text before appending Suffix, so the tooltip
        ''' shows no access-key markers. For example, a text of &amp;Receive with Suffix "..."
        ''' becomes Receive....
        ''' </summary>
        Sub SetItemTooltip(ByVal FormName As String, ByVal obj As ButtonItem, ByVal Suffix As String)
            obj.Tooltip = Replace(GetMenuItem(MenuItems.MainMenuData, FormName, DeviceSetupModule.LanguageCode, CStr(obj.Tag), "", Nothing, False), "&", "") & Suffix
        End Sub

        ''' <summary>
        ''' Sets ButtonItem labels with every &amp; removed, unlike the ToolStrip helpers;
        ''' &amp;Program becomes Program.
        ''' </summary>
        Sub SetItemText(ByVal FormName As String, ByVal obj As ButtonItem)
            obj.Text = Replace(GetMenuItem(MenuItems.MainMenuData, FormName, DeviceSetupModule.LanguageCode, CStr(obj.Tag), "", Nothing, False), "&", "")
        End Sub

        Sub SetMenuItemText(ByVal FormName As String, ByVal obj As ToolStripMenuItem)
            obj.Text = GetMenuItem(MenuItems.MainMenuData, FormName, DeviceSetupModule.LanguageCode, CStr(obj.Tag), "", Nothing, False)
        End Sub

        Sub SetToolButtonText(ByVal FormName As String, ByVal obj As ToolStripButton)
            obj.Text = GetMenuItem(MenuItems.MainMenuData, FormName, DeviceSetupModule.LanguageCode, CStr(obj.Tag), "", Nothing, False)
        End Sub

#End Region

#End Region

    End Module
End Namespace
