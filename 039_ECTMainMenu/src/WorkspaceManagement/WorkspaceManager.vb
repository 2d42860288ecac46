' Saves and restores the main menu's workspace as an XML dataset of profile, language, docking
' state and per-tool window contents. To save, SaveWorkspace asks for a target file and passes it
' through WriteWorkspace to BuildWorkspaceExport. That method has ExportGuiState ask each running
' tool window to write a "~Export_<tool>" file, merges those files' rows with CopyTableRows into a
' fixed schema, then writes the result. To open, OpenWorkspace first runs ValidateWorkspaceFile,
' which checks that the chart files referenced by displays still resolve, then LoadWorkspaceFile,
' which runs ImportWorkspaceData on a "~" & TempFileSuffix copy. ResetWorkspaceState removes that
' copy and clears ReloadPending.
Option Compare Text
Imports LandaVik
Imports GallaNor
Imports IxneLor
Imports EcuMainMenuApp
Imports TelvaVik
Imports MenuStartup
Imports UserProfiles
Imports EctToolLauncher
Imports UserDataScanner

Namespace WorkspaceManagement

    ''' <summary>
    ''' Option Compare Text above makes the string comparisons here case-insensitive, including the
    ''' Select Case on tool IDs in ImportWorkspaceData and the empty-string check in
    ''' BuildWorkspaceExport.
    ''' </summary>
    Module WorkspaceManager

        ''' <summary>
        ''' Within this module it is only ever cleared, by ResetWorkspaceState.
        ''' </summary>
        Public ReloadPending As Boolean

        ''' <summary>
        ''' Gives the temporary import copy the name "~" &amp; TempFileSuffix, by default
        ''' "~Current". ImportWorkspaceData and ResetWorkspaceState both build that path from it, so
        ''' changing it between those calls leaves the older copy on disk.
        ''' </summary>
        Public TempFileSuffix As String = "Current"

        ''' <summary>
        ''' These are keys for MenuItemHelper.GetOpenFileMenuItem, which returns the localized
        ''' dialog title; they are not the titles themselves.
        ''' </summary>
        Const c_OPEN_EWS_TITLE As String = "OPEN_EWS_TITLE"
        Const c_SAVE_EWS_TITLE As String = "SAVE_EWS_TITLE"
        Const c_OPEN_SAVE_EWS_MODULE_NAME As String = "STANDARD_OPEN"
        Const c_SAVE_EWS_MODULE_NAME As String = "STANDARD_SAVE"

        ''' <summary>
        ''' Mostra la form per il caricamento del Workspace
        ''' </summary>
        Public Sub OpenWorkspace()
            Dim sTitle As String

            ' Opening reuses the shared open/save module key and pairs it with the open title key.
            sTitle = MenuItemHelper.GetOpenFileMenuItem(c_OPEN_EWS_TITLE, c_OPEN_SAVE_EWS_MODULE_NAME)

            Dim sDefaultFolder As String = Folders.GetWorkspaceDirectory("")

            ' If the workspace folder is missing, the method returns without showing a dialog or a
            ' message.
            If IO.Directory.Exists(sDefaultFolder) = False Then Exit Sub

            ' Stripping the dot from ".XML" gives "XML". That value becomes both the default
            ' extension and the filter "Workspace XML (*.XML)|*.XML".
            Dim sDBType As String = Replace(".XML", ".", "")

            ' Clearing FileName stops a name left over from an earlier use of this shared dialog
            ' from being preselected.
            My.Forms.MainMenuForm.OpenFileDialog2.FileName = ""
            My.Forms.MainMenuForm.OpenFileDialog2.Title = sTitle
            My.Forms.MainMenuForm.OpenFileDialog2.DefaultExt = sDBType
            My.Forms.MainMenuForm.OpenFileDialog2.InitialDirectory = sDefaultFolder
            My.Forms.MainMenuForm.OpenFileDialog2.Filter = "Workspace " + sDBType + " (*." + sDBType + ")|*." + sDBType
            My.Forms.MainMenuForm.OpenFileDialog2.RestoreDirectory = True

            ' The dialog is owned by the main menu form, so it stays modal over it. Cancel does
            ' nothing.
            If My.Forms.MainMenuForm.OpenFileDialog2.ShowDialog(My.Forms.MainMenuForm) = Windows.Forms.DialogResult.OK Then

                Dim sFileName As String = My.Forms.MainMenuForm.OpenFileDialog2.FileName

                ' Validation runs first because it shows its own messages and can switch the
                ' active profile. Loading happens only when it returns True.
                If ValidateWorkspaceFile(sFileName) Then

                    LoadWorkspaceFile(sFileName, False)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Mostra la form per il salvataggio del Workspace
        ''' </summary>
        Public Sub SaveWorkspace()
            Dim sTitle As String

            ' Saving uses its own module key, unlike OpenWorkspace, which uses the shared
            ' open/save key.
            sTitle = MenuItemHelper.GetOpenFileMenuItem(c_SAVE_EWS_TITLE, c_SAVE_EWS_MODULE_NAME)

            Dim sDefaultFolder As String = Folders.GetWorkspaceDirectory("")

            If IO.Directory.Exists(sDefaultFolder) = False Then Exit Sub

            ' sDBType is "XML" here too. The filter matches OpenWorkspace, so saved files show up
            ' in the open dialog.
            Dim sDBType As String = Replace(".XML", ".", "")
            My.Forms.MainMenuForm.SaveFileDialog2.FileName = ""
            My.Forms.MainMenuForm.SaveFileDialog2.Title = sTitle
            My.Forms.MainMenuForm.SaveFileDialog2.DefaultExt = "XML"
            My.Forms.MainMenuForm.SaveFileDialog2.InitialDirectory = sDefaultFolder
            My.Forms.MainMenuForm.SaveFileDialog2.Filter = "Workspace " + sDBType + " (*." + sDBType + ")|*." + sDBType
            My.Forms.MainMenuForm.SaveFileDialog2.RestoreDirectory = True
            ' With OverwritePrompt set, the dialog asks for confirmation before an existing file
            ' is replaced, and cancelling that prompt skips the write.
            My.Forms.MainMenuForm.SaveFileDialog2.OverwritePrompt = True

            If My.Forms.MainMenuForm.SaveFileDialog2.ShowDialog(My.Forms.MainMenuForm) = Windows.Forms.DialogResult.OK Then

                Dim sFileName As String = My.Forms.MainMenuForm.SaveFileDialog2.FileName

                WriteWorkspace(sFileName)

                ' The MSG95 toast text is looked up in the current language and shown with the
                ' chosen path once WriteWorkspace has returned.
                MenuHelper.ShowToast(MenuHelper.DeviceStore, EvneZa.VoceDiDatabaseMenu(MenuItemHelper.MenuData, "MsgBox", "MSG95", MainMenuStartup.LanguageCode, Nothing), sFileName)

            End If

        End Sub

        ''' <summary>
        ''' Carica il Workspace
        ''' </summary>
        Public Sub LoadWorkspaceFile(ByVal sFileName As String, ByVal bIsRoStartUp As Boolean)

            ' Hiding the main menu keeps it out of view while the profile and language are
            ' switched and menu texts are reapplied.
            My.Forms.MainMenuForm.Visible = False

            ' This returns without a result, so the form is shown again whether or not the import
            ' did anything.
            ImportWorkspaceData(sFileName, bIsRoStartUp)

            My.Forms.MainMenuForm.Visible = True

        End Sub

        ''' <summary>
        ''' Carica il Workspace
        ''' </summary>
        Public Sub ImportWorkspaceData(ByVal sFileName As String, ByVal bIsRoStartUp As Boolean)

            Dim dtsMyReadOut As New DataSet

            ' Missing source files and missing workspace folders end the import silently, without
            ' a message.
            If IO.File.Exists(sFileName) = False Then Exit Sub

            Dim sWorkspaceDirectory As String = Folders.GetWorkspaceDirectory("")

            If IO.Directory.Exists(sWorkspaceDirectory) = False Then Exit Sub

            ' For example, with the default suffix the copy is "<workspace>\~Current". Reading
            ' happens on this copy, not on the user's chosen file.
            Dim sTempFileFullPath As String = sWorkspaceDirectory & "\~" & TempFileSuffix

            Try
                ' The old copy is deleted first because CopyFile without an overwrite flag throws
                ' when the destination already exists.
                If IO.File.Exists(sTempFileFullPath) = True Then
                    IO.File.Delete(sTempFileFullPath)
                End If

                ' The copy is left in place after import, and ResetWorkspaceState is what removes
                ' it.
                My.Computer.FileSystem.CopyFile(sFileName, sTempFileFullPath)

                Dim bAlarmed_Open As Boolean = False
                Dim bAlarmed_Write As Boolean = False
                Dim bAlarmed_Close As Boolean = False

                ' The reader fills dtsMyReadOut and reports problems through the three ByRef
                ' flags. Processing continues only when it returns True.
                If MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, MainMenuStartup.AlterDeviceMode, dtsMyReadOut, sTempFileFullPath, bAlarmed_Open, bAlarmed_Write, bAlarmed_Close) Then

                    If dtsMyReadOut.Tables.Contains("Main") Then
                        If dtsMyReadOut.Tables("Main").Rows.Count > 0 Then

                            'INIZIO PROCESSAMENTO DB -----------------------

                            Dim dtMain As DataTable = dtsMyReadOut.Tables("Main")

                            ' Only the first row of Main is used. A DBNull here throws a cast
                            ' exception, which the Catch below only logs.
                            Dim sProfile As String = dtMain.Rows.Item(0)("Profile")

                            ' An unknown profile stops the import before any language or setting
                            ' is touched. bIsRoStartUp suppresses the message 17 popup but not the
                            ' early exit.
                            If ProfileManagement.SelectProfile(sProfile) = False Then
                                If Not bIsRoStartUp Then
                                    FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 17, New String() {"'" & sProfile & "'"})
                                End If
                                Exit Sub
                            End If

                            ' The user for the newly selected profile is loaded before the
                            ' settings below are saved under MainMenuStartup.ActiveProfileName.
                            ProfileManagement.LoadCurrentUser()

                            MainMenuStartup.HelpLanguageIndex = dtMain.Rows.Item(0)("Language")

                            ' Str puts a leading space before positive numbers and Trim removes
                            ' it. For example, index 2 gives Str " 2", then "2", and finally
                            ' LanguageCode "L2".
                            MainMenuStartup.LanguageCode = "L" & Trim(Str(MainMenuStartup.HelpLanguageIndex))

                            ' The language is also stored in the registry, and the tool launcher
                            ' and menu texts are refreshed in that order, after both values are
                            ' set.
                            RegistryUtilityModule.SetECTClientSettingRegistryValue("Default Language", MainMenuStartup.HelpLanguageIndex)

                            ToolLauncher.LoadLanguageSetting()

                            MainMenuStartup.ApplyMenuTexts()

                            ' Older files may lack this column. In that case the stored docking
                            ' setting stays unchanged; otherwise it is saved as "1" or "0", which
                            ' BuildWorkspaceExport reads back.
                            If dtMain.Columns.Contains("DockedWindows") Then
                                If dtMain.Rows.Item(0)("DockedWindows") Then
                                    'Abilita il docking
                                    MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "DockedTabs", "Enabled", "1", False, False)
                                Else
                                    'Disabilita il docking
                                    MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "DockedTabs", "Enabled", "0", False, False)
                                End If
                            End If

                            dtMain = Nothing

                            ' Only the first row's Page is kept. It is stored as the profile's
                            ' MemoryInterface CurrentPage setting.
                            If dtsMyReadOut.Tables.Contains("MemoryInterfaceContents") Then
                                If dtsMyReadOut.Tables("MemoryInterfaceContents").Rows.Count > 0 Then
                                    Dim dtMemoryInterfaceContents As DataTable = dtsMyReadOut.Tables("MemoryInterfaceContents")
                                    Dim rwMemoryInterfaceContents As DataRow = dtMemoryInterfaceContents.Rows.Item(0)
                                    Dim sPage As String = rwMemoryInterfaceContents("Page")

                                    MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "MemoryInterface", "CurrentPage", sPage, False, False)

                                    dtMemoryInterfaceContents = Nothing
                                End If
                            End If

                            ' Contains matches "Tools". The row count then indexes "tools", which
                            ' DataTableCollection resolves case-insensitively when there is no
                            ' exact-case match.
                            If dtsMyReadOut.Tables.Contains("Tools") Then
                                If dtsMyReadOut.Tables("tools").Rows.Count > 0 Then
                                    Dim dtTools As DataTable = dtsMyReadOut.Tables("Tools")
                                    For Each rwTools As DataRow In dtTools.Rows
                                        Dim sToolID As String = rwTools("ID")
                                        ' Each tool ID saved in the workspace sets one
                                        ' MainMenuStartup flag. IDs are compared
                                        ' case-insensitively, and unknown IDs are ignored. For
                                        ' example, rows "Display" and "Asap3" set
                                        ' IsCommServerReady and IsUpdateChecked and leave the
                                        ' other two flags as they were.
                                        Select Case sToolID
                                            Case "Display"
                                                MainMenuStartup.IsCommServerReady = True
                                            Case "CalibrationEditor"
                                                MainMenuStartup.IsDeviceListLoaded = True
                                            Case "Asap3"
                                                MainMenuStartup.IsUpdateChecked = True
                                            Case "MemoryInterface"
                                                MainMenuStartup.IsLoggerRunning = True
                                        End Select
                                    Next
                                    dtTools = Nothing
                                End If
                            End If

                            'FINE PROCESSAMENTO DB -----------------------------

                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception is only logged. Settings already applied before the failure stay
                ' applied.
                CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Controlla se può caricare il Workspace e ritorna True se lo può caricare
        ''' </summary>
        Public Function ValidateWorkspaceFile(ByVal sFileName As String) As Boolean

            ' The result is False when the file or workspace folder is missing. Those early exits
            ' skip the message block at the end.
            ValidateWorkspaceFile = False

            Dim dtsMyReadOut As New DataSet

            If IO.File.Exists(sFileName) = False Then Exit Function

            Dim sWorkspaceDirectory As String = Folders.GetWorkspaceDirectory("")

            If IO.Directory.Exists(sWorkspaceDirectory) = False Then Exit Function

            ' From here the file counts as valid unless a profile failure or a lost chart file
            ' clears the result.
            ValidateWorkspaceFile = True

            Dim sDisplaysDirectory As String = MainMenuStartup.ActiveProfileName

            ' Collects, per display name, the device file names that no longer resolve to an
            ' existing file. These become the message 85 text.
            Dim dctViewFiles As New Dictionary(Of String, List(Of String))

            Dim bAlarmed_Open As Boolean = False
            Dim bAlarmed_Write As Boolean = False
            Dim bAlarmed_Close As Boolean = False

            Try
                ' The chosen file is read directly here, unlike ImportWorkspaceData, which reads a
                ' temporary copy.
                If MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, MainMenuStartup.AlterDeviceMode, dtsMyReadOut, sFileName, bAlarmed_Open, bAlarmed_Write, bAlarmed_Close) Then

                    If dtsMyReadOut.Tables.Contains("Main") Then
                        If dtsMyReadOut.Tables("Main").Rows.Count > 0 Then

                            'INIZIO PROCESSAMENTO DB -----------------------

                            Dim dtMain As DataTable = dtsMyReadOut.Tables("Main")

                            Dim sProfile As String = dtMain.Rows.Item(0)("Profile")

                            ' This selects the workspace's profile as a side effect. On failure it
                            ' shows message 17 and returns at once, which bypasses the lost-file
                            ' message.
                            If ProfileManagement.SelectProfile(sProfile) = False Then
                                FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 17, New String() {"'" & sProfile & "'"})
                                Return False
                            End If

                            ' Loading the user here means MainMenuStartup.ActiveProfileName, which
                            ' builds the profile folder path below, now refers to the workspace's
                            ' profile.
                            ProfileManagement.LoadCurrentUser()

                            'Crea il path cartella profilo e file corrente
                            Dim sPathProfileWSFileCurrent As String = System.IO.Path.Combine(Folders.GET_Directory_Data_ECT("") & "\USER\", MainMenuStartup.ActiveProfileName & ".USR")

                            dtMain = Nothing

                            If (dtsMyReadOut.Tables.Contains("DisplayContents")) Then
                                If dtsMyReadOut.Tables("DisplayContents").Rows.Count > 0 Then
                                    Dim dtDisplayContents As DataTable = dtsMyReadOut.Tables("DisplayContents")
                                    For Each rwDisplayContents As DataRow In dtDisplayContents.Rows
                                        Dim sDisplayName As String = rwDisplayContents("DisplayName")
                                        Dim sDisplayRelativePath As String = ""
                                        If dtDisplayContents.Columns.Contains("DisplayRelativePath") Then
                                            sDisplayRelativePath = rwDisplayContents("DisplayRelativePath")
                                        End If

                                        ' Path.Combine skips the empty relative path. For example,
                                        ' display "Eng" with no relative path gives
                                        ' "...\USER\<profile>.USR\Eng.WIN\Eng.WDB".
                                        Dim sDisplayFile As String = System.IO.Path.Combine(sPathProfileWSFileCurrent, sDisplayRelativePath, sDisplayName & ".WIN", sDisplayName & ".WDB")

                                        'NUOVA GESTIONE PER CONSIDERARE DB CIFRATI
                                        sDisplayFile = EvneZa.GetLastVersionDb(sDisplayFile, MainMenuStartup.ManageDisplayInXml)

                                        ' Displays whose database file is missing are skipped
                                        ' silently rather than counted as invalid.
                                        If IO.File.Exists(sDisplayFile) Then
                                            Dim lsClassicGraphicFiles = New List(Of String)
                                            ' Fills lsClassicGraphicFiles with the device file
                                            ' names referenced by the display database.
                                            UserDatabaseScanner.ExtractDeviceNames(sDisplayFile, lsClassicGraphicFiles)

                                            Dim lsLostChartFiles = New List(Of String)
                                            For nFileIndex = 0 To lsClassicGraphicFiles.Count - 1
                                                Dim _sFileName = IO.Path.GetFileNameWithoutExtension(lsClassicGraphicFiles(nFileIndex))
                                                ' Each name, without its extension, is resolved to a
                                                ' device file path. Any multi-device suffix is
                                                ' removed before the existence check.
                                                Dim sClassicChartFileFullPath = MainMenuStartup.DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(_sFileName)
                                                Dim sFileFullPath = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(sClassicChartFileFullPath)
                                                If Not IO.File.Exists(sFileFullPath) Then
                                                    lsLostChartFiles.Add(_sFileName)
                                                End If
                                            Next

                                            ' Adding a display name that is already in the
                                            ' dictionary throws. The Catch then ends the scan,
                                            ' with the result already False from the first entry.
                                            If lsLostChartFiles.Count > 0 Then
                                                dctViewFiles.Add(sDisplayName, lsLostChartFiles)
                                                ValidateWorkspaceFile = False
                                            End If

                                        End If
                                    Next
                                    dtDisplayContents = Nothing
                                End If
                            End If

                            ' Floating displays go through the same check as docked ones, using
                            ' the same DisplayName and DisplayRelativePath columns.
                            If (dtsMyReadOut.Tables.Contains("DisplayFloatingContents")) Then
                                If dtsMyReadOut.Tables("DisplayFloatingContents").Rows.Count > 0 Then
                                    Dim rwDisplayFloatingContents As DataTable = dtsMyReadOut.Tables("DisplayFloatingContents")
                                    For Each rwDisplayContents As DataRow In rwDisplayFloatingContents.Rows
                                        Dim sDisplayName As String = rwDisplayContents("DisplayName")
                                        Dim sDisplayRelativePath As String = ""
                                        If rwDisplayFloatingContents.Columns.Contains("DisplayRelativePath") Then
                                            sDisplayRelativePath = rwDisplayContents("DisplayRelativePath")
                                        End If

                                        Dim sDisplayFile As String = System.IO.Path.Combine(sPathProfileWSFileCurrent, sDisplayRelativePath, sDisplayName & ".WIN", sDisplayName & ".WDB")

                                        'NUOVA GESTIONE PER CONSIDERARE DB CIFRATI
                                        sDisplayFile = EvneZa.GetLastVersionDb(sDisplayFile, MainMenuStartup.ManageDisplayInXml)

                                        If IO.File.Exists(sDisplayFile) Then
                                            Dim lsClassicGraphicFiles = New List(Of String)
                                            UserDatabaseScanner.ExtractDeviceNames(sDisplayFile, lsClassicGraphicFiles)

                                            Dim lsLostChartFiles = New List(Of String)
                                            For nFileIndex = 0 To lsClassicGraphicFiles.Count - 1
                                                Dim _sFileName = IO.Path.GetFileNameWithoutExtension(lsClassicGraphicFiles(nFileIndex))
                                                Dim sClassicChartFileFullPath = MainMenuStartup.DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(_sFileName)
                                                Dim sFileFullPath = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(sClassicChartFileFullPath)
                                                If Not IO.File.Exists(sFileFullPath) Then
                                                    lsLostChartFiles.Add(_sFileName)
                                                End If
                                            Next

                                            If lsLostChartFiles.Count > 0 Then
                                                dctViewFiles.Add(sDisplayName, lsLostChartFiles)
                                                ValidateWorkspaceFile = False
                                            End If

                                        End If
                                    Next
                                    rwDisplayFloatingContents = Nothing
                                End If
                            End If

                            ' Calibration displays use their own column names and a .CWD folder
                            ' holding a .CDB file. For example, "Cal1" resolves to
                            ' "...\Cal1.CWD\Cal1.CDB".
                            If (dtsMyReadOut.Tables.Contains("DisplayCalibrationContents")) Then
                                If dtsMyReadOut.Tables("DisplayCalibrationContents").Rows.Count > 0 Then
                                    Dim rwDisplayCalibrationContents As DataTable = dtsMyReadOut.Tables("DisplayCalibrationContents")
                                    For Each rwDisplayContents As DataRow In rwDisplayCalibrationContents.Rows
                                        Dim sDisplayName As String = rwDisplayContents("DisplayCalibrationName")
                                        Dim sDisplayRelativePath As String = ""
                                        If rwDisplayCalibrationContents.Columns.Contains("DisplayCalibrationRelativePath") Then
                                            sDisplayRelativePath = rwDisplayContents("DisplayCalibrationRelativePath")
                                        End If

                                        Dim sConfigurationName As String = System.IO.Path.Combine(sPathProfileWSFileCurrent, sDisplayRelativePath, sDisplayName & ".CWD", sDisplayName & ".CDB")

                                        'NUOVA GESTIONE PER CONSIDERARE DB CIFRATI
                                        sConfigurationName = EvneZa.GetLastVersionDb(sConfigurationName, MainMenuStartup.ManageDisplayInXml)

                                        If IO.File.Exists(sConfigurationName) Then
                                            Dim lsClassicGraphicFiles = New List(Of String)
                                            UserDatabaseScanner.ExtractDeviceNames(sConfigurationName, lsClassicGraphicFiles)

                                            Dim lsLostChartFiles = New List(Of String)
                                            For nFileIndex = 0 To lsClassicGraphicFiles.Count - 1
                                                Dim _sFileName = IO.Path.GetFileNameWithoutExtension(lsClassicGraphicFiles(nFileIndex))
                                                Dim sClassicChartFileFullPath = MainMenuStartup.DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(_sFileName)
                                                Dim sFileFullPath = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(sClassicChartFileFullPath)
                                                If Not IO.File.Exists(sFileFullPath) Then
                                                    lsLostChartFiles.Add(_sFileName)
                                                End If
                                            Next

                                            If lsLostChartFiles.Count > 0 Then
                                                dctViewFiles.Add(sDisplayName, lsLostChartFiles)
                                                ValidateWorkspaceFile = False
                                            End If

                                        End If
                                    Next
                                    rwDisplayCalibrationContents = Nothing
                                End If
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            End Try

            ' An exception does not by itself clear the result. The message appears only when a
            ' lost chart file was recorded.
            If ValidateWorkspaceFile = False Then

                Dim sMsg As String = Environment.NewLine

                For Each dctFile As KeyValuePair(Of String, List(Of String)) In dctViewFiles
                    ' Each entry becomes one line. For example, display "Eng" missing "A" and "B"
                    ' adds "Eng: A, B" plus a newline after the leading newline.
                    sMsg &= dctFile.Key & ": " & String.Join(", ", dctFile.Value.ToArray) & Environment.NewLine
                Next

                ' Message 85 receives the assembled list as its single argument.
                FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 85, New String() {sMsg})

            End If

        End Function

        ''' <summary>
        ''' Salva il nuovo workspace
        ''' </summary>
        Public Sub WriteWorkspace(ByVal sFileName As String)

            ' All of the saving work is done by BuildWorkspaceExport.
            BuildWorkspaceExport(sFileName)

        End Sub


        ''' <summary>
        ''' Salva il nuovo workspace
        ''' </summary>
        Public Sub BuildWorkspaceExport(ByVal sFileName As String)

            'Salva le varie form
            Dim sWorkspaceDirectory As String = Folders.GetWorkspaceDirectory("")


            ' Without the workspace folder nothing is written, no tool is asked to export, and
            ' SaveWorkspace still shows its toast.
            If IO.Directory.Exists(sWorkspaceDirectory) = False Then Exit Sub

            ' Each tool is asked to export before any export file is read below. The last argument
            ' must match the "~Export_" suffix that is read back later.
            ExportGuiState(sWorkspaceDirectory, "TELLARODN_DISPLAY_MSG_MANAGER", "Display")

            ExportGuiState(sWorkspaceDirectory, "TELLARODN_CALIBRATION_MSG_MANAGER", "CalibrationEditor")

            ExportGuiState(sWorkspaceDirectory, "TELLARODN_PROGRAMMER_MSG_MANAGER", "MemoryInterface")

            ExportGuiState(sWorkspaceDirectory, "TELLARODN_ASAP3_MSG_MANAGER", "Asap3")

            Dim bAlarmed_Open As Boolean = False
            Dim bAlarmed_Write As Boolean = False
            Dim bAlarmed_Close As Boolean = False

            Dim sFileNameOnly As String = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(sFileName)

            '--------------------- CREA STRUTTURA DATABASE ----------------------
            ' Create the dataset to be stored in db
            Dim dtsMyWriteIn As New DataSet
            ' The table and column names below are the names that ImportWorkspaceData and
            ' ValidateWorkspaceFile look up, so renaming any of them breaks loading.
            dtsMyWriteIn.DataSetName = "ECTWorkSpace"

            ' Main holds exactly one row, which is filled in after the schema is built.
            dtsMyWriteIn.Tables.Add("Main")

            With dtsMyWriteIn.Tables("Main")
                .Columns.Add("OnLine", GetType(Boolean))
                .Columns.Add("Profile", GetType(String))
                .Columns.Add("Language", GetType(Integer))
                .Columns.Add("DockedWindows", GetType(Boolean))
            End With

            dtsMyWriteIn.Tables.Add("Tools")

            With dtsMyWriteIn.Tables("Tools")
                .Columns.Add("ID", GetType(String))
                .Columns.Add("OnLine", GetType(Boolean))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            dtsMyWriteIn.Tables.Add("DisplayPages")

            With dtsMyWriteIn.Tables("DisplayPages")
                .Columns.Add("PageName", GetType(String))
                .Columns.Add("Current", GetType(Boolean))
                .Columns.Add("Layout", GetType(String))
                .Columns.Add("BarCount", GetType(String))
            End With

            dtsMyWriteIn.Tables.Add("DisplayContents")

            With dtsMyWriteIn.Tables("DisplayContents")
                .Columns.Add("PageIndex", GetType(Integer))
                .Columns.Add("BarIndex", GetType(Integer))
                .Columns.Add("DisplayRelativePath", GetType(String))
                .Columns.Add("DisplayName", GetType(String))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            dtsMyWriteIn.Tables.Add("DisplayFloatingContents")

            With dtsMyWriteIn.Tables("DisplayFloatingContents")
                .Columns.Add("DisplayRelativePath", GetType(String))
                .Columns.Add("DisplayName", GetType(String))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            dtsMyWriteIn.Tables.Add("DisplayCalibrationContents")

            With dtsMyWriteIn.Tables("DisplayCalibrationContents")
                .Columns.Add("PageIndex", GetType(Integer))
                .Columns.Add("BarIndex", GetType(Integer))
                .Columns.Add("DisplayCalibrationRelativePath", GetType(String))
                .Columns.Add("DisplayCalibrationName", GetType(String))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            dtsMyWriteIn.Tables.Add("CalibrationContents")

            With dtsMyWriteIn.Tables("CalibrationContents")
                .Columns.Add("Category", GetType(Integer))
                .Columns.Add("DeviceName", GetType(String))
                .Columns.Add("DeviceDescription", GetType(String))
                .Columns.Add("Mode", GetType(Integer))
                .Columns.Add("CalibrationName", GetType(String))
                .Columns.Add("CalibrationType", GetType(String))
                .Columns.Add("CalibrationIndex", GetType(String))
                .Columns.Add("CalibrationObjectIndex", GetType(String))
            End With

            dtsMyWriteIn.Tables.Add("MemoryInterfaceContents")

            With dtsMyWriteIn.Tables("MemoryInterfaceContents")
                .Columns.Add("Page", GetType(String))
            End With


            dtsMyWriteIn.Tables.Add("Asap3Contents")

            With dtsMyWriteIn.Tables("Asap3Contents")
                .Columns.Add("DeviceName", GetType(String))
                .Columns.Add("DeviceDescription", GetType(String))
            End With


            ' OnLine is always written as True. Profile and Language come from the current
            ' MainMenuStartup state.
            Dim dtTemp As DataTable = dtsMyWriteIn.Tables("Main")
            dtTemp.Rows.Add()

            dtTemp.Rows(0)("OnLine") = True
            dtTemp.Rows(0)("Profile") = MainMenuStartup.ActiveProfileName
            dtTemp.Rows(0)("Language") = MainMenuStartup.HelpLanguageIndex

            ' An empty setting is treated as "0". Val then parses the text, and only a value of 1
            ' means docked. A failed lookup leaves 0, so "1" gives True while "", "0" or "2" give
            ' False.
            Dim dockstate As Integer = 0
            Try
                Dim stringValue As String = MainMenuStartup.DevicesXmlStore.Carica_SingoloSettaggio(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "DockedTabs", "Enabled", False)
                If stringValue = "" Then stringValue = "0"
                dockstate = CInt(Val(stringValue))
            Catch ex As Exception
            End Try
            dtTemp.Rows(0)("DockedWindows") = (dockstate = 1)

            dtTemp = Nothing

            ' When a tool's window is not found, ExportGuiState leaves any older export file
            ' untouched, so that file is still merged here.
            Dim sFileNameExportDisplay As String = sWorkspaceDirectory & "\~Export_Display"
            If IO.File.Exists(sFileNameExportDisplay) Then
                Dim dtsMyReadOut_Tool As New DataSet
                If MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, MainMenuStartup.AlterDeviceMode, dtsMyReadOut_Tool, sFileNameExportDisplay, bAlarmed_Open, bAlarmed_Write, bAlarmed_Close) Then
                    ' All tools append to the same Tools table, so it ends up with one set of rows
                    ' per exported tool.
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "Tools")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "DisplayPages")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "DisplayContents")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "DisplayFloatingContents")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "DisplayCalibrationContents")
                End If
                dtsMyReadOut_Tool.Dispose()
            End If

            ' The calibration editor export adds its Tools rows and the CalibrationContents rows.
            Dim sFileNameExportCalibrationEditor As String = sWorkspaceDirectory & "\~Export_CalibrationEditor"
            If IO.File.Exists(sFileNameExportCalibrationEditor) Then
                Dim dtsMyReadOut_Tool As New DataSet
                If MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, MainMenuStartup.AlterDeviceMode, dtsMyReadOut_Tool, sFileNameExportCalibrationEditor, bAlarmed_Open, bAlarmed_Write, bAlarmed_Close) Then
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "Tools")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "CalibrationContents")
                End If
                dtsMyReadOut_Tool.Dispose()
            End If

            ' The variable name differs, but the file name uses the "MemoryInterface" suffix
            ' passed to ExportGuiState above.
            Dim sFileNameExportProgrammer As String = sWorkspaceDirectory & "\~Export_MemoryInterface"
            If IO.File.Exists(sFileNameExportProgrammer) Then
                Dim dtsMyReadOut_Tool As New DataSet
                If MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, MainMenuStartup.AlterDeviceMode, dtsMyReadOut_Tool, sFileNameExportProgrammer, bAlarmed_Open, bAlarmed_Write, bAlarmed_Close) Then
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "Tools")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "MemoryInterfaceContents")
                End If
                dtsMyReadOut_Tool.Dispose()
            End If

            ' Asap3 contributes Tools rows and Asap3Contents. The merged dataset is then written
            ' to the chosen file in a single call.
            Dim sFileNameExportAsap3 As String = sWorkspaceDirectory & "\~Export_Asap3"
            If IO.File.Exists(sFileNameExportAsap3) Then
                Dim dtsMyReadOut_Tool As New DataSet
                If MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, MainMenuStartup.AlterDeviceMode, dtsMyReadOut_Tool, sFileNameExportAsap3, bAlarmed_Open, bAlarmed_Write, bAlarmed_Close) Then
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "Tools")
                    CopyTableRows(dtsMyReadOut_Tool, dtsMyWriteIn, "Asap3Contents")
                End If
                dtsMyReadOut_Tool.Dispose()
            End If

            '--------------------- SALVA STRUTTURA DATABASE ----------------------
            MainMenuStartup.DevicesXmlStore.MyWrite_GENERAL_MACRO(MainMenuStartup.DeviceManagementService, dtsMyWriteIn, LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, sFileName, bAlarmed_Open)

        End Sub

        ''' <summary>
        ''' Prende le informazioni sullo stato della gui
        ''' </summary>
        Private Sub ExportGuiState(ByVal sWorkspaceDirectory As String, ByVal sInternFormString As String, ByVal sTool As String)

            ' A zero handle means no window with this internal name was found, so the tool is
            ' skipped.
            Dim hWind = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, sInternFormString)
            If hWind.ToInt32 = 0 Then Exit Sub
            Dim sFileName As String = sWorkspaceDirectory & "\~Export_" & sTool
            ' The old export is deleted so that the wait loop below can only succeed on a file
            ' written after the request. A failed delete is ignored.
            If IO.File.Exists(sFileName) = True Then
                Try
                    IO.File.Delete(sFileName)
                Catch ex As Exception
                End Try
            End If

            ' This asks the tool window to write its state to "<workspace>\~Export_" & sTool, the
            ' same name the caller reads back.
            GallaNor.MessageModule.SuperSendMessage(hWind, LorneNex.WM_ECTDN_SAVE_WORKSPACE, 0, 0)

            Dim timerOut As New Stopwatch
            timerOut.Start()
            ' This busy-waits until the file exists or 5000 ms have passed. A timeout is not
            ' reported, and the caller checks for the file again before reading.
            Do
                If IO.File.Exists(sFileName) = True Then Exit Do
                If timerOut.ElapsedMilliseconds > 5000 Then Exit Do
            Loop
            timerOut.Stop()

        End Sub

        ''' <summary>
        ''' Clears ReloadPending and deletes the "~" &amp; TempFileSuffix copy left by
        ''' ImportWorkspaceData. A missing folder or file is simply skipped.
        ''' </summary>
        Public Sub ResetWorkspaceState()
            ReloadPending = False

            Dim sWorkspaceDirectory As String = Folders.GetWorkspaceDirectory("")


            If IO.Directory.Exists(sWorkspaceDirectory) = False Then Exit Sub

            Dim sTempFileFullPath As String = sWorkspaceDirectory & "\~" & TempFileSuffix

            If IO.File.Exists(sTempFileFullPath) = True Then
                IO.File.Delete(sTempFileFullPath)
            End If

        End Sub

        ''' <summary>
        ''' Appends every row of the named table from dtsMyReadOut to the same-named table in
        ''' dtsMyWriteIn. The target table must already exist there.
        ''' </summary>
        Public Sub CopyTableRows(ByVal dtsMyReadOut As DataSet, ByVal dtsMyWriteIn As DataSet, ByVal sDataTableName As String)

            ' A source without the table adds nothing.
            If dtsMyReadOut.Tables.Contains(sDataTableName) Then
                Dim dtMyReadOut As DataTable = dtsMyReadOut.Tables(sDataTableName)
                For Each rwMyReadOut As DataRow In dtMyReadOut.Rows
                    ' Rows are built from the target's schema, so target columns absent from the
                    ' source stay at their default or DBNull.
                    Dim dRow As DataRow = dtsMyWriteIn.Tables(sDataTableName).NewRow
                    For Each dcMyReadOut As DataColumn In dtsMyReadOut.Tables(sDataTableName).Columns
                        ' Source columns unknown to the target are dropped. For example, a source
                        ' row with ID, OnLine and Extra copies only ID and OnLine into Tools.
                        If dtsMyWriteIn.Tables(sDataTableName).Columns.Contains(dcMyReadOut.ColumnName) Then
                            dRow(dcMyReadOut.ColumnName) = rwMyReadOut(dcMyReadOut.ColumnName)
                        End If
                    Next
                    ' Rows are appended, never merged, so repeated calls or duplicate source rows
                    ' give duplicate target rows.
                    dtsMyWriteIn.Tables(sDataTableName).Rows.Add(dRow)
                Next
                dtMyReadOut = Nothing
            End If

        End Sub

    End Module

End Namespace
