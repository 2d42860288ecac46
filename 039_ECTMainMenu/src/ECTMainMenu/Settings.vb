' Option Compare Text makes every `=` and `<>` string comparison in this file ignore case,
' including the folder-path and loopback-address checks. The Settings dialog fills its controls
' from shared `MainMenuStartup` state, the registry helpers, `GeneralSettings` and
' `DevicesXmlStore` on Load. OK validates the input and writes it back, then shows, hides and
' refits buttons on the main menu form directly. The two data-folder radio buttons act at once
' rather than on OK: checking one offers to move five data subfolders between the installation
' folder and a fixed subfolder of common application data. Their handlers are attached by hand,
' detached while the code sets them, and removed again on FormClosing.
Option Compare Text

Imports System.IO
Imports DevComponents.Editors
Imports VallaLin
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports Microsoft.VisualBasic.FileIO
Imports EcuMainMenuApp
Imports TelvaVik
Imports MenuStartup
Imports EctToolLauncher

Namespace ECTMainMenu
Public Class Settings

    ''' <summary>
    ''' The wait cursor covers the whole save, and the dialog closes only when `Prendi_Impostazioni`
    ''' returns True. A rejected proxy entry therefore leaves the dialog open, with focus already
    ''' moved to the empty proxy field.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click

        ' Save property settings.
        Cursor = Cursors.WaitCursor
        Dim is_ok As Boolean
        is_ok = Prendi_Impostazioni()
        Cursor = Cursors.Default

        If is_ok = True Then
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Writes every control value to its store and returns False only for an incomplete custom
    ''' proxy. Settings written before that check stay saved: language, both server addresses, and
    ''' the power-off and workspace flags. Everything after the check is skipped.
    ''' </summary>
    Private Function Prendi_Impostazioni() As Boolean
        MainMenuStartup.HelpLanguageIndex = LanguageCombo.SelectedIndex
        ' A combo index outside 0..1, such as -1 with nothing selected, falls back to 0, so the
        ' code is always "L0" or "L1".
        If MainMenuStartup.HelpLanguageIndex < 0 Or MainMenuStartup.HelpLanguageIndex > 1 Then MainMenuStartup.HelpLanguageIndex = 0
        ' `Str` gives a non-negative number a leading space, which `Trim$` removes: index 1
        ' becomes " 1", then "1", then "L1".
        MainMenuStartup.LanguageCode = "L" & Trim$(Str(MainMenuStartup.HelpLanguageIndex))
        SetECTClientSettingRegistryValue("Default Language", MainMenuStartup.HelpLanguageIndex)
        ' The index is stored in the registry before `ToolLauncher` reloads its language setting
        ' and before the menu texts are reapplied.
        ToolLauncher.LoadLanguageSetting()

        'questo è il settaggio della lingua
        MainMenuStartup.ApplyMenuTexts()

        Dim IPSTRING As String
        ' With "this PC" chosen, the loopback address is saved as the first IP whatever the text
        ' box holds. The text box is still saved as the second IP below, and Load puts that second
        ' IP back into the box. An address typed for another PC therefore survives a switch to
        ' this PC.
        If ThisPcOption.Checked = True Then
            IPSTRING = Trim$("127.0.0.1")
            SalvaIPClientInRegistro(IPSTRING)
        Else
            IPSTRING = Trim$(IPTEXT.Text)
            SalvaIPClientInRegistro(IPSTRING)
        End If
        Dim IPSTRING2 As String = Trim$(IPTEXT.Text)
        SalvaIP2ClientInRegistro(IPSTRING2)

        MainMenuStartup.GeneralSettings.SetGeneralSetting("PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery", New AppLevelECTSetting(PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Checked))
        MainMenuStartup.GeneralSettings.SetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", New AppLevelECTSetting(AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Checked))
        ' Runs only after both power-off and workspace flags have been written.
        MainMenuStartup.LoadPowerOffSetting()

        'questo è il settaggio dei proxy
        If CustomProxyO.Checked Then
            ' True when exactly one of the two proxy fields is filled; the URI is judged after
            ' trimming, the port as typed. Example: URI "proxy" with an empty port focuses the
            ' port and returns False. Both fields empty, or both filled, passes. The check runs
            ' only in custom-proxy mode.
            If (((HTTPProxyURI.Text.Trim() <> "") Or (HTTPProxyPort.Text <> "")) And ((HTTPProxyURI.Text.Trim() = "") Or (HTTPProxyPort.Text = ""))) Then
                If HTTPProxyURI.Text.Trim() = "" Then
                    HTTPProxyURI.Focus()
                Else
                    HTTPProxyPort.Focus()
                End If
                Return False
            End If
        End If

        ' Setting DialogResult on a modally shown form closes it once the handler returns, so this
        ' comes only after the validation exit.
        DialogResult = DialogResult.OK

        MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_Enabled", New AppLevelECTSetting(ProxyEnable.Checked))
        ' Each proxy text value is written inside its own Try. A failure while storing one is
        ' swallowed, and the rest of the settings are still saved.
        Try
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_HTTPPROXYURI", New AppLevelECTSetting(HTTPProxyURI.Text))
        Catch
        End Try
        Try
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_HTTPPROXYPort", New AppLevelECTSetting(HTTPProxyPort.Text))
        Catch
        End Try
        ' `PROXY_Manual` mirrors the custom radio button; Load reads it back to choose between the
        ' custom and default radios.
        If CustomProxyO.Checked Then
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_Manual", New AppLevelECTSetting(True))
        Else
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_Manual", New AppLevelECTSetting(False))
        End If
        MainMenuStartup.GeneralSettings.SetGeneralSetting("AllowDataDownloadToCheckForUpdates", New AppLevelECTSetting(AllowDataDownloadToCheckForUpdates.Checked))
        MainMenuStartup.GeneralSettings.SetGeneralSetting("MainFormBorderIsVisible", New AppLevelECTSetting(MainWindowBorderIsVisible.Checked))
        MainMenuStartup.GeneralSettings.SetGeneralSetting("AutoHide", New AppLevelECTSetting(autohide.Checked))

        ' Each toolbar option follows one pattern: the checkbox becomes an integer state in
        ' `MainMenuStartup`, the state is persisted, and the main form's button is visible and
        ' enabled only when the state equals 1. ASAP, oscilloscope and ECU-logger states go to
        ' `DevicesXmlStore` under the active profile with key "Enabled". The device-editor state
        ' goes to `GeneralSettings` instead.
        MainMenuStartup.Asap3ButtonState = MathModule.BoolToInt01(ASAPMenu.Checked)
        MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "ASAPMenu", "Enabled", CStr(MainMenuStartup.Asap3ButtonState), False, False)
        My.Forms.MainMenuForm.ASAP3T.Visible = (MainMenuStartup.Asap3ButtonState = 1)
        My.Forms.MainMenuForm.ASAP3T.Enabled = (MainMenuStartup.Asap3ButtonState = 1)
        MainMenuStartup.DeviceButtonState = MathModule.BoolToInt01(DEVICEEDITORMenu.Checked)
        MainMenuStartup.GeneralSettings.SetGeneralSetting("DEVICEEDITORMenu", New AppLevelECTSetting(MainMenuStartup.DeviceButtonState))
        My.Forms.MainMenuForm.deviceT.Visible = (MainMenuStartup.DeviceButtonState = 1)
        My.Forms.MainMenuForm.deviceT.Enabled = (MainMenuStartup.DeviceButtonState = 1)
        MainMenuStartup.OscilloscopeButtonState = MathModule.BoolToInt01(OSCILLOSCOPEMenu.Checked)
        MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "OSCILLOSCOPEMenu", "Enabled", CStr(MainMenuStartup.OscilloscopeButtonState), False, False)
        My.Forms.MainMenuForm.EvteLioT.Visible = (MainMenuStartup.OscilloscopeButtonState = 1)
        My.Forms.MainMenuForm.EvteLioT.Enabled = (MainMenuStartup.OscilloscopeButtonState = 1)
        MainMenuStartup.EcuLoggerButtonState = MathModule.BoolToInt01(ECULOGGERMenu.Checked)
        MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "ECULOGGERMenu", "Enabled", CStr(MainMenuStartup.EcuLoggerButtonState), False, False)
        ' The ECU-logger button also needs `EcuLoggerInstalled`, so a checked box has no effect
        ' when the logger is not installed.
        My.Forms.MainMenuForm.ECU_LoggerT.Visible = (MainMenuStartup.EcuLoggerButtonState = 1 And MainMenuStartup.EcuLoggerInstalled = True)
        My.Forms.MainMenuForm.ECU_LoggerT.Enabled = (MainMenuStartup.EcuLoggerButtonState = 1 And MainMenuStartup.EcuLoggerInstalled = True)
        ' The size comes from `FontSizeInput`, which Load limits to 8..11. It is stored first and
        ' then applied to the main menu form through `MenuHelper.FontScale`.
        SetCustomFontSize(FontSizeInput.Value)
        FormAndControlModule.SettaFontMenu(My.Forms.MainMenuForm, True, MenuHelper.FontScale)
        Return True
    End Function

    ''' <summary>
    ''' Nothing from the controls is written here. A data-folder move already done by the radio
    ''' handlers, however, is not undone by Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Setting `LanguageCombo.SelectedIndex` and the IP radio buttons raises their change handlers
    ''' during Load. The data-folder handlers are attached only near the end, and
    ''' `ResetDataFolderModality` detaches them while it sets those radios, so opening the dialog
    ''' never prompts a move.
    ''' </summary>
    Private Sub SettingsDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' config dialog al momento del Load
        FormAndControlModule.Carico_lingua_form(MenuItemHelper.MenuData, MainMenuStartup.LanguageCode, Me, Me.Name, False)
        If MainMenuStartup.HelpLanguageIndex < 0 Or MainMenuStartup.HelpLanguageIndex > 1 Then MainMenuStartup.HelpLanguageIndex = 0
        LanguageCombo.SelectedIndex = MainMenuStartup.HelpLanguageIndex
        DbServerStatusLabel.Text = ""
        ' The status label text key depends only on whether the named Windows service is currently
        ' running.
        Dim DBServerOnServiceRunning As Boolean = ECTDbClassLibrary.ECTDatabaseServerCode.CheckIfServiceIsRunning("ECT Database Service")
        If (DBServerOnServiceRunning = True) Then
            DbServerStatusLabel.Text = MainMenuStartup.GetMenuText("Settings", "DatabaseServerOnECTDbService", Nothing)
        Else
            DbServerStatusLabel.Text = MainMenuStartup.GetMenuText("Settings", "DatabaseServerOnMainMenuApplication", Nothing)
        End If
        ' The first stored IP decides which radio is checked; the second always fills the address
        ' box.
        Dim IPSTRING As String = CaricaIPClientDaRegistro("")
        Dim IPSTRING2 As String = CaricaIP2ClientDaRegistro()

        IPTEXT.Value = IPSTRING2

        ' Checking a radio also runs its handler, but the Enabled states are set explicitly here
        ' so they match the choice whichever handlers fire.
        If IPSTRING = "127.0.0.1" Then
            ThisPcOption.Checked = True
            IPTEXT.Enabled = False
            SearchForServer.Enabled = False
        Else
            OtherPcOption.Checked = True
            IPTEXT.Enabled = True
            SearchForServer.Enabled = True
        End If
        SearchForServer.Visible = True

        DEVICEEDITORMenu.Checked = (MainMenuStartup.DeviceButtonState <> 0)
        ASAPMenu.Checked = (MainMenuStartup.Asap3ButtonState <> 0)
        OSCILLOSCOPEMenu.Checked = (MainMenuStartup.OscilloscopeButtonState <> 0)
        ECULOGGERMenu.Checked = (MainMenuStartup.EcuLoggerButtonState <> 0)

        ' Column 4 of the Applications layout is collapsed to width 0 when the ECU logger is not
        ' installed. This matches OK never showing that button in that case.
        If MainMenuStartup.EcuLoggerInstalled = True Then Me.Applications.ColumnStyles(4).Width = 22 Else Me.Applications.ColumnStyles(4).Width = 0

        ' A stored flag counts as set only when its `settingValue` equals `Boolean.TrueString`.
        ' Because of Option Compare Text, "true" in any letter case also matches.
        ProxyEnable.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_Enabled", False).settingValue = [Boolean].TrueString)
        Dim PROXY_MANUAL As Boolean = (MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_Manual", False).settingValue = [Boolean].TrueString)
        Me.CustomProxyO.Checked = PROXY_MANUAL
        ' Both radios are set explicitly, so exactly one of them is checked after Load.
        Me.DefaultProxyO.Checked = Not PROXY_MANUAL
        'si impostano eventuali proxy http utilizzati in manuale
        HTTPProxyURI.Text = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYURI", "").settingValue
        ' The port setting is fetched with 0 as its second argument and shown as text in the port
        ' box.
        HTTPProxyPort.Text = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYPort", 0).settingValue
        Dim result As Boolean
        ' The read-only default fields show the system proxy resolved for a fixed public web
        ' address; the `result` flag filled by these calls is not inspected.
        HTTPProxyURID.Text = NetworkModule.GetProxyServerName("http://www.microsoft.com", result)
        HTTPProxyPortD.Text = CStr(NetworkModule.GetProxyServerPort("http://www.microsoft.com", result))

        AllowDataDownloadToCheckForUpdates.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("AllowDataDownloadToCheckForUpdates", [Boolean].TrueString).settingValue = [Boolean].TrueString)
        MainWindowBorderIsVisible.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", [Boolean].FalseString).settingValue = [Boolean].TrueString)

        Dim bb As Boolean = (MainMenuStartup.GeneralSettings.GetGeneralSetting("AutoHide", [Boolean].FalseString).settingValue = [Boolean].TrueString)
        autohide.Checked = bb
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery", [Boolean].FalseString).settingValue = [Boolean].TrueString)
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", [Boolean].TrueString).settingValue = [Boolean].TrueString)
        ' The initial 9.0 is overwritten by the stored size. `CInt` rounds to nearest with ties to
        ' even: 9.5 gives 10 and 10.5 also gives 10.
        Dim csize As Single = 9.0F
        csize = GetCustomFontSize(MenuHelper.FontScale)
        ' The range is set before Value so the 8..11 limits are already in place when the stored
        ' size is assigned.
        FontSizeInput.MinValue = 8
        FontSizeInput.MaxValue = 11
        FontSizeInput.Value = CInt(csize)
        FontSizeGroup.Visible = True

        ' Order matters here: refresh the label, attach the handlers, then let
        ' `ResetDataFolderModality` set the radios with the handlers briefly detached.
        RefreshDataFolderPath()
        AddHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        AddHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged

        ResetDataFolderModality()
    End Sub

    ''' <summary>
    ''' Builds the custom-option label from the current data folder, compared with the installation
    ''' folder after trimming and upper-casing. Example: installation "C:\App" and data "c:\app "
    ''' compare equal. The label then shows the common-application-data target that the reverse move
    ''' would use.
    ''' </summary>
    Public Sub RefreshDataFolderPath()
        Dim rootfolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
        Dim datafolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        Dim temppath1 As String() = {datafolder}
        If rootfolder.Trim.ToUpper = datafolder.Trim.ToUpper Then
            temppath1 = {IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology", "ECT")}
        End If
        DataFolderIsSubDirOfProgramdataOrCustom.Text = MainMenuStartup.GetMenuText("Settings", "DataFolderIsCustom", temppath1)
    End Sub


    ''' <summary>
    ''' Sets the radios from the real folder state, whatever the user just clicked, so a declined or
    ''' failed move snaps back. The handlers are detached first so these Checked assignments cannot
    ''' start another move. RemoveHandler before AddHandler keeps one subscription per radio, even
    ''' though Load already attached them.
    ''' </summary>
    Private Sub ResetDataFolderModality()
        RemoveHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        RemoveHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged
        Dim rootfolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
        Dim datafolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        ' Under Option Compare Text this equality ignores case.
        If datafolder = rootfolder Then
            DataFolderIsInstallationFolder.Checked = True
            DataFolderIsSubDirOfProgramdataOrCustom.Checked = False
        Else
            DataFolderIsSubDirOfProgramdataOrCustom.Checked = True
            DataFolderIsInstallationFolder.Checked = False
        End If
        AddHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        AddHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged
    End Sub
    ''' <summary>
    ''' The manual proxy fields can be edited only while proxies are enabled.
    ''' </summary>
    Private Sub ProxyEnable_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ProxyEnable.CheckedChanged
        ProxySettingsLayout.Enabled = ProxyEnable.Checked
    End Sub

    ''' <summary>
    ''' Previews the chosen language on this dialog only; nothing is saved until OK. An index
    ''' outside 0..1, such as -1 during a reset, is ignored.
    ''' </summary>
    Private Sub LanguageCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LanguageCombo.SelectedIndexChanged

        Dim LanguageIndex As Integer = LanguageCombo.SelectedIndex

        If (LanguageIndex >= 0 AndAlso LanguageIndex <= 1) = False Then Return
        Dim LanguageString As String
        LanguageString = "L" & Trim$(Str(LanguageCombo.SelectedIndex))

        FormAndControlModule.Carico_lingua_form(MenuItemHelper.MenuData, LanguageString, Me, Me.Name, False)
    End Sub
    Private Sub OtherPcOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OtherPcOption.CheckedChanged
        ' The partner radio is written only when both radios hold the same value. When the
        ' partner's own handler then runs, the two differ, so it does not write back.
        If (ThisPcOption.Checked = OtherPcOption.Checked) Then
            ThisPcOption.Checked = Not OtherPcOption.Checked
        End If
        IPTEXT.Enabled = True
        SearchForServer.Enabled = True
    End Sub

    Private Sub ThisPcOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ThisPcOption.CheckedChanged
        ' Same mirror guard as in `OtherPcOption_CheckedChanged`; it stops the two handlers from
        ' toggling each other endlessly.
        If (OtherPcOption.Checked = ThisPcOption.Checked) Then
            OtherPcOption.Checked = Not ThisPcOption.Checked
        End If
        IPTEXT.Enabled = False
        SearchForServer.Enabled = False
    End Sub

    ''' <summary>
    ''' Asks the first server node for reachable servers and offers them in a single-selection list.
    ''' An empty list shows nothing and changes nothing.
    ''' </summary>
    Private Sub SearchForServer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SearchForServer.Click
        Dim list As New List(Of SyneBex.PCType)
        Cursor = Cursors.WaitCursor

        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_GetServerList(list)

        Cursor = Cursors.Default
        If list.Count > 0 Then
            Dim NewFormISO As New FrmListaStringhePlain
            FormAndControlModule.Carico_lingua_form(MenuItemHelper.MenuData, MainMenuStartup.LanguageCode, NewFormISO, "frmListaStringhePlain", False)
            NewFormISO.My_MultiSelectFlag = False
            NewFormISO.My_RecordsCount = 0
            NewFormISO.My_Record = Nothing
            NewFormISO.My_List = New System.Data.DataTable
            NewFormISO.My_Rowfilter = ""
            NewFormISO.My_List.Columns.Clear()
            NewFormISO.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Name", 10, Nothing))
            NewFormISO.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("IP", 10, Nothing))
            Dim LanguageCode As String
            ' Uses the combo's current selection, not the saved language, so the title and headers
            ' follow a previewed but unsaved language.
            LanguageCode = "L" & Trim$(Str(LanguageCombo.SelectedIndex))
            NewFormISO.Text = MainMenuStartup.GetMenuTextWithDefault("ConfiguraIPServer", "IPLIST_TITLE", LanguageCode, Nothing)
            For index As Integer = 0 To list.Count - 1
                Dim riga As System.Data.DataRow
                riga = NewFormISO.My_List.NewRow
                riga("Name") = list(index).Name
                ' The "IP: " prefix is for display only and is stripped again when a row is
                ' picked.
                riga("IP") = "IP: " & list(index).IP
                NewFormISO.My_List.Rows.Add(riga)
            Next index
            ' A 2 by 2 array: each row is one visible column, with the field name at index 0 and
            ' its localized header at index 1.
            ReDim NewFormISO.My_ColumnNamesToShowInTheVariableList(1, 1)
            NewFormISO.My_ColumnNamesToShowInTheVariableList(0, 0) = "IP"
            NewFormISO.My_ColumnNamesToShowInTheVariableList(0, 1) = MainMenuStartup.GetMenuTextWithDefault("ConfiguraIPServer", "IPLIST_IP", LanguageCode, Nothing)
            NewFormISO.My_ColumnNamesToShowInTheVariableList(1, 0) = "Name"
            NewFormISO.My_ColumnNamesToShowInTheVariableList(1, 1) = MainMenuStartup.GetMenuTextWithDefault("ConfiguraIPServer", "IPLIST_NAME", LanguageCode, Nothing)
            NewFormISO.CaricaValori()
            NewFormISO.ShowDialog(My.Forms.MainMenuForm)
            ' `My_Record` stays Nothing unless a row was chosen; a pick also switches to the
            ' other-PC option.
            If Not NewFormISO.My_Record Is Nothing Then
                IPTEXT.Value = CStr(NewFormISO.My_Record(0).Item("IP")).Replace("IP: ", "")
                OtherPcOption.Checked = True
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
            ' explicitly.
            NewFormISO.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Detaches the data-folder handlers attached in Load and re-attached by
    ''' `ResetDataFolderModality`.
    ''' </summary>
    Private Sub SettingsDialog_Close(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        RemoveHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        RemoveHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged
    End Sub

    Private Sub OpenDataFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenDataFolder.Click
        Dim datafolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        ' Hands the data folder path to the shell, which opens it in a file window.
        Dim psi = Process.Start(datafolder)
    End Sub

    ''' <summary>
    ''' Acts only when this radio becomes checked and the data folder differs from the installation
    ''' folder; otherwise it just resets the radios and label. The confirmation receives the data
    ''' and installation paths as arguments. It uses message 52 when the installation folder lies
    ''' under Program Files (x86), and message 51 otherwise.
    ''' </summary>
    Private Sub DataFolderIsInstallationFolder_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not DataFolderIsInstallationFolder.Checked Then Return
        Dim rootfolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
        Dim datafolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        If rootfolder.Trim.ToUpper <> datafolder.Trim.ToUpper Then
            Dim LanguageIndex As Integer = LanguageCombo.SelectedIndex
            If (LanguageIndex >= 0 AndAlso LanguageIndex <= 1) = False Then LanguageIndex = 0
            Dim LanguageString As String
            LanguageString = "L" & Trim$(Str(LanguageIndex))
            Dim datapath As String() = {LandaVik.Folders.GET_Directory_Data_ECT(""), LandaVik.Folders.GET_Directory_Installation_ECT("")}
            Dim flagnoproblem As Boolean = False
            If LandaVik.Folders.GET_Directory_Installation_ECT("").ToUpper.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86).ToUpper) Then flagnoproblem = True
            Dim requirefolder As MsgBoxResult = MsgBoxResult.No
            If flagnoproblem = False Then
                requirefolder = MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.YesNo, 51, datapath)
            Else
                requirefolder = MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.YesNo, 52, datapath)
            End If

            ' On Yes, five subfolders are copied into the installation folder, overwriting files
            ' that exist there. The data-folder setting changes only after all five copies
            ' succeed. Old folders are deleted only after that, so a copy failure leaves both the
            ' setting and the old data untouched.
            If requirefolder = MsgBoxResult.Yes Then
                'procede con la copia e la cancellazione da programdata
                'is required a copy from programdata to installation folder
                Dim olddatafolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
                Dim newdatafolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
                Dim copied As Boolean = False
                Cursor = Cursors.WaitCursor
                ' `DoEvents` lets the wait cursor appear before the blocking copy starts.
                Application.DoEvents()
                Try
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(olddatafolder, "LogFiles"), IO.Path.Combine(newdatafolder, "LogFiles"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(olddatafolder, "Common"), IO.Path.Combine(newdatafolder, "Common"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(olddatafolder, "Device"), IO.Path.Combine(newdatafolder, "Device"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(olddatafolder, "User"), IO.Path.Combine(newdatafolder, "User"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(olddatafolder, "Workspace"), IO.Path.Combine(newdatafolder, "Workspace"), True)
                    LandaVik.Folders.SET_Directory_Data_ECT(LandaVik.Folders.GET_Directory_Installation_ECT(""))
                    copied = True
                    Cursor = Cursors.Default
                    ' The result messages are shown with an empty argument array.
                    datapath = {}
                    MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 54, datapath)
                Catch ex As Exception
                    Cursor = Cursors.Default
                    datapath = {}
                    MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 55, datapath)
                End Try
                'prova la cancellazione
                Cursor = Cursors.Default
                ' A failed delete leaves data in both places, but the setting already points at
                ' the installation folder.
                If copied Then
                    Try
                        Cursor = Cursors.WaitCursor
                        Application.DoEvents()
                        Directory.Delete(IO.Path.Combine(olddatafolder, "LogFiles"), True)
                        Directory.Delete(IO.Path.Combine(olddatafolder, "Common"), True)
                        Directory.Delete(IO.Path.Combine(olddatafolder, "Device"), True)
                        Directory.Delete(IO.Path.Combine(olddatafolder, "User"), True)
                        Directory.Delete(IO.Path.Combine(olddatafolder, "Workspace"), True)

                        Cursor = Cursors.Default
                        datapath = {}
                        MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 57, datapath)
                    Catch ex As Exception
                        Cursor = Cursors.Default
                        datapath = {}
                        MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 56, datapath)
                    End Try
                End If
                Cursor = Cursors.Default
            End If
        End If

        ' Whatever the outcome, including No, the radios and label are brought back in line with
        ' the actual folders.
        ResetDataFolderModality()
        RefreshDataFolderPath()
    End Sub
    ''' <summary>
    ''' Reverse move: acts only when this radio becomes checked while the data folder still equals
    ''' the installation folder. The target is a fixed subfolder of common application data, the
    ''' same path shown by `RefreshDataFolderPath`. The copy, switch and delete steps follow the
    ''' same all-or-nothing order as the other handler, but delete from the installation folder.
    ''' </summary>
    Private Sub DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not DataFolderIsSubDirOfProgramdataOrCustom.Checked Then Return
        Dim rootfolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
        Dim datafolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        If rootfolder.Trim.ToUpper = datafolder.Trim.ToUpper Then
            Dim LanguageIndex As Integer = LanguageCombo.SelectedIndex
            If (LanguageIndex >= 0 AndAlso LanguageIndex <= 1) = False Then LanguageIndex = 0
            Dim LanguageString As String
            LanguageString = "L" & Trim$(Str(LanguageIndex))
            Dim datapath As String() = {LandaVik.Folders.GET_Directory_Installation_ECT(""), IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology", "ECT")}
            Dim requirefolder As MsgBoxResult
            requirefolder = MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.YesNo, 53, datapath)
            If requirefolder = MsgBoxResult.Yes Then
                'procede con la copia
                'is required a copy from installation folder to programdata
                Dim installationfolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
                Dim datafolder1 As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology", "ECT")
                Dim copied As Boolean = False

                Try
                    Cursor = Cursors.WaitCursor
                    Application.DoEvents()
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(installationfolder, "LogFiles"), IO.Path.Combine(datafolder1, "LogFiles"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(installationfolder, "Common"), IO.Path.Combine(datafolder1, "Common"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(installationfolder, "Device"), IO.Path.Combine(datafolder1, "Device"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(installationfolder, "User"), IO.Path.Combine(datafolder1, "User"), True)
                    My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(installationfolder, "Workspace"), IO.Path.Combine(datafolder1, "Workspace"), True)
                    ' The setting is switched only after all five copies succeed, so a failure
                    ' leaves the installation folder in use.
                    LandaVik.Folders.SET_Directory_Data_ECT(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology", "ECT"))
                    copied = True
                    Cursor = Cursors.Default
                    datapath = {}
                    MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 54, datapath)
                Catch ex As Exception
                    Cursor = Cursors.Default
                    datapath = {}
                    MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 55, datapath)
                End Try
                'prova la cancellazione
                If copied Then
                    Try
                        Cursor = Cursors.WaitCursor
                        Application.DoEvents()
                        ' These deletions remove the data subfolders from the installation folder
                        ' itself.
                        Directory.Delete(IO.Path.Combine(installationfolder, "LogFiles"), True)
                        Directory.Delete(IO.Path.Combine(installationfolder, "Common"), True)
                        Directory.Delete(IO.Path.Combine(installationfolder, "Device"), True)
                        Directory.Delete(IO.Path.Combine(installationfolder, "User"), True)
                        Directory.Delete(IO.Path.Combine(installationfolder, "Workspace"), True)

                        Cursor = Cursors.Default
                        datapath = {}
                        MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 57, datapath)
                    Catch ex As Exception
                        Cursor = Cursors.Default
                        datapath = {}
                        MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, LanguageString, MsgBoxStyle.OkOnly, 56, datapath)
                    End Try
                End If
                Cursor = Cursors.Default

            End If
        End If

        ' Brings the radios and label back to the real state, as the other handler does.
        ResetDataFolderModality()
        RefreshDataFolderPath()
    End Sub
End Class
End Namespace
