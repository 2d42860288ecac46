' Coordinates the calibration window's startup and tab handling. Once startup work ends, it hides
' the progress dialog, restores the active tab, unlocks strip-chart zoom, retrieves startup files
' and offers to reopen log displays. Other helpers map tab names and page keys to tabs, normalize
' device file paths against the configuration folder, and read window bounds or configuration
' flags from database, XML or binary files. LoadCalibrationEntry reads a window's dataset, finds
' the calibration it refers to, and lets the user pick a device when the named one is unknown. It
' then writes the result into the shared FormStates entry at the given index before loading the
' calibration. Most helpers work through the shared state in AppState.DisplayState and
' App.Devices.MdiController rather than through parameters.
Imports System.IO
Imports MelriZa
Imports LandaVik
Imports GallaNor.CommonModuleAC
Imports LorneDor

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader
    'Chiamata al termine degli operazioni iniziali per riabilitare lo zoom e non mostrare
    'progressDialog1 lasciando le barre rosse.
    Public Sub RunStartupChecks()
        ' The steps run in a fixed order: hide the dialog, restore the tab and unlock zoom, then
        ' retrieve and link startup files, and only then update command visibility so it reflects
        ' the retrieved files.
        DisplayWorkspace.DisplayWorkspaceModule.HideProgressDialog()
        CalibrationOptions.ActiveTabTracker.RestoreActiveTab()
        'sblocca lo zoom dello strip chart
        CalibrationOptions.ActiveTabTracker.LockStripChartZoom(False)

        RetriveFilesOnMainAppStartUp_And_LinkingFilesToZoomsDuringRetriveFilesOnMainAppStartUp()

        UpdateCommandVisibility()

        ' Each of the three log modes is handled the same way. If logging for the mode is active,
        ' the window is visible and no display of that mode is open, the user is asked, and the
        ' log is toggled only on Yes. The general and fixed-area questions use message 200 and the
        ' manual one uses 202.
        If DisplayLogging.LogManager.GeneralLogActive Then
            ' The condition uses And rather than AndAlso, so CountLogDisplays is evaluated even
            ' when IsVisible is False.
            If IsVisible And DisplayLogging.LogManager.CountLogDisplays(LogModeEnum.GENERAL) = 0 Then
                If Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo, 200, New String() {}) = MsgBoxResult.Yes Then
                    DisplayLogging.LogManager.ToggleGeneralLog()
                End If
            End If
        End If

        If DisplayLogging.LogManager.FixedAreaLogActive Then
            If IsVisible And DisplayLogging.LogManager.CountLogDisplays(LogModeEnum.FIXEDAREA) = 0 Then
                If Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo, 200, New String() {}) = MsgBoxResult.Yes Then
                    DisplayLogging.LogManager.ToggleFixedAreaLog()
                End If
            End If
        End If

        If DisplayLogging.LogManager.ManualLogActive Then
            If IsVisible And DisplayLogging.LogManager.CountLogDisplays(LogModeEnum.MANUAL) = 0 Then
                If Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo, 202, New String() {}) = MsgBoxResult.Yes Then
                    DisplayLogging.LogManager.ToggleManualLog()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first tab container in AppState.DisplayState.TabContainers whose PageKey equals
    ''' the argument exactly, compared case-sensitively. It returns Nothing when no container
    ''' matches or the collection is empty.
    ''' </summary>
    Public Function FindTabByPageKey(ByVal PageKey As String) As UserControlTabContainer
        For Each TmpTabContainer As UserControlTabContainer In AppState.DisplayState.TabContainers
            If TmpTabContainer.PageKey = PageKey Then
                FindTabByPageKey = TmpTabContainer
                Exit Function
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Uppercases the path and drops its last extension. If the result lies under the manual
    ''' configuration path and is longer than it, the prefix and the surrounding backslashes are
    ''' removed and the .SUS, .WIN and .CWD patterns are passed to SostituisciStringa. Otherwise the
    ''' uppercased path is returned without its extension.
    ''' </summary>
    Public Function NormalizeDevicePath(ByVal FullPathAndFileName As String) As String

        ' Uppercasing first makes the later StartsWith test and the .SUS, .WIN and .CWD patterns
        ' case-insensitive in effect.
        FullPathAndFileName = FullPathAndFileName.ToUpper()
        'eventualmente tolgo estensione obsoleta.
        FullPathAndFileName = Path.GetDirectoryName(FullPathAndFileName) & "\" & Path.GetFileNameWithoutExtension(FullPathAndFileName)


        ' The configuration path is fetched again for each use. Its uppercased form is used only
        ' for the comparison, and its length is used for the cut; both lengths are the same.
        If FullPathAndFileName.StartsWith(CalibrationOptions.ActiveTabTracker.GetMyCfgPath_For_Manual_WinCfgFile_Update().ToUpper) And (FullPathAndFileName.Length > CalibrationOptions.ActiveTabTracker.GetMyCfgPath_For_Manual_WinCfgFile_Update().Length) Then

            'elimina path
            FullPathAndFileName = FullPathAndFileName.Substring(CalibrationOptions.ActiveTabTracker.GetMyCfgPath_For_Manual_WinCfgFile_Update().Length, FullPathAndFileName.Length - CalibrationOptions.ActiveTabTracker.GetMyCfgPath_For_Manual_WinCfgFile_Update().Length)
            ' Example: with the configuration path C:\CFG and input c:\cfg\dev.win\dev.xml, the
            ' earlier steps give C:\CFG\DEV.WIN\DEV, and cutting the prefix leaves \DEV.WIN\DEV,
            ' which the trim turns into DEV.WIN\DEV.
            FullPathAndFileName = FullPathAndFileName.Trim(New Char() {CType("\", Char)})

            'elimina eventuale estensione sus se presente per essere globale
            LandaVik.StringModule.SostituisciStringa(FullPathAndFileName, ".SUS", "")

            'elimina dir nella dir
            Dim SubDirOfLevelUp As String = Path.GetFileNameWithoutExtension(FullPathAndFileName) & ".WIN"
            ' The subfolder pattern is built from the last name of the path. For DEV.WIN\DEV the
            ' pattern is DEV.WIN\ followed by the empty replacement, and the .CWD pattern below is
            ' built the same way.
            LandaVik.StringModule.SostituisciStringa(FullPathAndFileName, SubDirOfLevelUp & "\", "")

            'elimina dir nella dir
            Dim SubDirOfLevelUp02 As String = Path.GetFileNameWithoutExtension(FullPathAndFileName) & ".CWD"
            LandaVik.StringModule.SostituisciStringa(FullPathAndFileName, SubDirOfLevelUp02 & "\", "")
            Return FullPathAndFileName

        Else
            Return FullPathAndFileName
        End If

    End Function

    ''' <summary>
    ''' Prefers a non-empty CustomTitle. Otherwise it falls back to the factory name of the variable
    ''' source behind the window's address and size.
    ''' </summary>
    Public Function GetWindowTitle(ByVal CtrlWin As VallaLin.CtrlWinClass) As String
        If CtrlWin.CustomTitle <> "" Then

            Return CtrlWin.CustomTitle
        Else
            Return CtrlWin.VarAddressAndSize.VarSource.FactoryName
        End If
    End Function

    'restituisce TabStripIndex partendo dal tab.name
    Public Function FindTabIndexByName(ByVal TabName As String) As Integer
        ' Holds the last valid index, not the count. With zero tabs the loop runs 0 To -1 and does
        ' nothing.
        Dim NumberOfTabs As Integer = App.Devices.MdiController.MdiForm.PagesTabStrip.Tabs.Count - 1
        For i = 0 To NumberOfTabs
            ' An exception while reading one tab is logged with SuperDebugPrint and the search
            ' moves on to the next tab. Names are compared after trimming both sides.
            Try


                If Trim(App.Devices.MdiController.MdiForm.PagesTabStrip.Tabs(i).Name) = Trim(TabName) Then
                    Return i
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Next
        Return 0 ' se non lo trova lo rimanda indietro alla pagina 0 altrimenti errore
    End Function

    ''' <summary>
    ''' Altera lo smoothinglevel di un grafico tramite combo box
    ''' </summary>
    ''' <param name="ChartIndex">Indice del QuickChart oggetto della modifica</param>
    ''' <param name="smoothinglevelOrdinal">Index in base 0 dell'ordine di smoothing level del grafico</param>
    Public Sub SetSmoothingLevel(ByVal ChartIndex As Integer, ByVal smoothinglevelOrdinal As Integer)

        'salva smoothinglevel in var di device
        AppState.DisplayState.FormStates(ChartIndex).SmoothingLevel = smoothinglevelOrdinal


        'salva ordinal smoothing level in winclass
        ZenmeRix.MainModule.SetSmoothingLevel(smoothinglevelOrdinal, ChartIndex)
        ' Runs after the level has been stored both in the form state and through
        ' ZenmeRix.MainModule, so the chart refresh works from the new value.
        AppState.DisplayState.DisplayForms(ChartIndex).RefreshChart(True)


    End Sub

    ''' <summary>
    ''' The whole FileName is opened as a directory, and its last name without extension, followed
    ''' by SearchedBackground and a wildcard, is used as the search pattern. Example: C:\IMG\PLANT
    ''' with _BG searches folder C:\IMG\PLANT for PLANT_BG*. There PLANT_BG1.PNG and PLANT_BG3.JPG
    ''' are kept, while PLANT_BG2.JPEG is dropped because only extensions ending in JPEG are
    ''' excluded.
    ''' </summary>
    Public Function GetNonJpegFiles(ByVal FileName As String, ByVal SearchedBackground As String) As List(Of String)

        'declarations
        Dim AllFiles As New List(Of String)

        ' DirectoryInfo.GetFiles throws if this directory does not exist; nothing here catches it.
        Dim dir As New DirectoryInfo(FileName)

        'loop through each FileInfo object in an array returned by
        'GetFiles(FirstPartOfFileNameIImage)
        Dim resoult() As FileInfo = dir.GetFiles(Path.GetFileNameWithoutExtension(FileName) & SearchedBackground & "*")
        For Each Files In resoult

            If Not (Path.GetExtension(Files.Name)).ToUpper.EndsWith("JPEG") Then


                AllFiles.Add(Files.FullName)
            End If

        Next

        Return AllFiles

    End Function

    '''<summary>Legge posizione e dimensioni di una finestra da file</summary>
    '''<returns>true se OK</returns>
    Public Function TryReadWindowBounds(ByVal WinConfigFullFileNameAndPath As String, ByRef Left As Integer, ByRef Top As Integer, ByRef Width As Integer, ByRef Height As Integer) As Boolean
        Dim OkResoult As Boolean = False

        ' The path is first replaced by whatever GetLastVersionDb returns for it and the
        ' ManageDisplayInXml setting, and the extension of that returned path selects the reading
        ' branch.
        WinConfigFullFileNameAndPath = GallaNor.EvneZa.GetLastVersionDb(WinConfigFullFileNameAndPath, App.Devices.MdiController.ManageDisplayInXml)

        Dim OkEncrypted As Boolean

        ' For .WDB and .CDB files the bounds come from the WinCfgInfo table. All other files are
        ' read as an XML DataSet whose Main table holds the values in its first row.
        If Path.GetExtension(WinConfigFullFileNameAndPath).ToUpper = ".WDB" Or Path.GetExtension(WinConfigFullFileNameAndPath).ToUpper = ".CDB" Then
            Dim Db As EFITBaseNET
            Db = New EFITBaseNET

            If ELVENODbOpen(Db, WinConfigFullFileNameAndPath, OkEncrypted, "", False, False) Then
                ' un dataset nei watchdog semplicissimo
                Db.ELVENODtbSetActiveTable("WinCfgInfo", 0, False)

                ' Database values are divided by the controller's default counts, with Top and
                ' Height using DefaultColumnCount and Left and Width using DefaultPageRows. CInt
                ' rounds halves to even, so a stored 250 divided by 100 gives 2.5 and becomes 2.
                Top = CInt(CInt(Db.ELVENODtbTableRecordSet("Top")) / App.Devices.MdiController.DefaultColumnCount)
                Left = CInt(CInt(Db.ELVENODtbTableRecordSet("Left")) / App.Devices.MdiController.DefaultPageRows)
                Height = CInt(CInt(Db.ELVENODtbTableRecordSet("Height")) / App.Devices.MdiController.DefaultColumnCount)
                Width = CInt(CInt(Db.ELVENODtbTableRecordSet("Width")) / App.Devices.MdiController.DefaultPageRows)

                OkResoult = True
            End If
            ' The database object is disposed whether or not the open succeeded. A failed open
            ' leaves the ByRef values untouched and returns False.
            Db.Dispose()

        Else

            Dim dsWindowPosition As New DataSet
            Try

                ' Any XML error is swallowed and the function returns False. Because the values
                ' are assigned one by one, a failure on Height can leave Top and Left already
                ' changed.
                dsWindowPosition.ReadXml(WinConfigFullFileNameAndPath)
                Top = CInt(dsWindowPosition.Tables("Main").Rows(0).Item("Top"))
                Left = CInt(dsWindowPosition.Tables("Main").Rows(0).Item("Left"))
                Height = CInt(dsWindowPosition.Tables("Main").Rows(0).Item("Height"))
                Width = CInt(dsWindowPosition.Tables("Main").Rows(0).Item("Width"))
                OkResoult = True
            Catch ex As Exception

            End Try
            dsWindowPosition.Dispose()
        End If


        Return OkResoult

    End Function
    ''' <summary>
    ''' Opens the file with the given mode and access. Exceptions are logged with SuperDebugPrint
    ''' and not rethrown.
    ''' </summary>
    Private Function TryOpenFileStream(ByVal nomefile As String, ByRef fs As FileStream, ByVal openMode As FileMode, ByVal accessMode As FileAccess) As Boolean
        Try

            fs = New FileStream((nomefile), openMode, accessMode)
            Return False
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Finds the calibration named in the window's dataset and binds it to the form state at
    ''' IndexOfQuickChartInCollection. Each failure path clears StatoDatiModificati and Loaded on
    ''' that form state and returns False.
    ''' </summary>
    Public Function LoadCalibrationEntry(ByVal WinClassDs As DataSet, ByVal IndexOfQuickChartInCollection As Integer) As Boolean
        'dichiarazione delle variabili locali
        Dim CalibrationDeviceName As String = ""
        Dim CalibrationDescriptor As String = ""
        Dim MyCalibrationNumber As Integer
        Dim CalibrationCategory As LandaVik.LorneNex.SoftwareCategory
        Dim MyCalibrationListType As Integer
        Dim MyCalibrationSource As String = ""

        'ricerca di calibration values
        If CalibrationDeviceName = "" Then

            ' The tables are searched in order: CalibrationValue, then CalibrationCurve, then
            ' CalibrationMap. Only the first row of the first table that has rows is used, and the
            ' list type 103, 104 or 105 and the source name record which table matched.
            For Each row As DataRow In WinClassDs.Tables("CalibrationValue").Rows
                CalibrationDeviceName = CType(row.Item("DeviceName"), String)
                CalibrationDescriptor = CType(row.Item("Descriptor"), String)
                MyCalibrationNumber = CType(row.Item("CalibrationNumber"), Integer)
                CalibrationCategory = CType(CType(row.Item("Category"), Byte), LandaVik.LorneNex.SoftwareCategory)
                MyCalibrationListType = 103
                MyCalibrationSource = "CalibrationValues"
                Exit For

            Next
        End If

        'ricerca di calibration curve
        If CalibrationDeviceName = "" Then
            For Each row As DataRow In WinClassDs.Tables("CalibrationCurve").Rows
                CalibrationDeviceName = CType(row.Item("DeviceName"), String)
                CalibrationDescriptor = CType(row.Item("Descriptor"), String)
                MyCalibrationNumber = CType(row.Item("CalibrationNumber"), Integer)
                CalibrationCategory = CType(CType(row.Item("Category"), Byte), LandaVik.LorneNex.SoftwareCategory)
                MyCalibrationListType = 104
                MyCalibrationSource = "CalibrationCurves"
                Exit For

            Next
        End If


        'ricerca di calibration map
        If CalibrationDeviceName = "" Then

            For Each row As DataRow In WinClassDs.Tables("CalibrationMap").Rows
                CalibrationDeviceName = CType(row.Item("DeviceName"), String)
                CalibrationDescriptor = CType(row.Item("Descriptor"), String)
                MyCalibrationNumber = CType(row.Item("CalibrationNumber"), Integer)
                CalibrationCategory = CType(CType(row.Item("Category"), Byte), LandaVik.LorneNex.SoftwareCategory)
                MyCalibrationListType = 105
                MyCalibrationSource = "CalibrationMaps"
                Exit For

            Next
        End If


        'Require the cleaned name
        Dim cleanedDeviceName As String = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(CalibrationDeviceName)

        ' When no table has rows, the cleaned name is empty, the device checks are skipped, and
        ' the path lookup below runs with an empty device name.
        If cleanedDeviceName <> "" Then
            Dim deviceToExtractCalibration_DeviceIndex As Integer = App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(CalibrationDeviceName)

            ' A device found in the device list is rejected if its Unsupported flag is set.
            ' Message 147 names it and the load fails.
            If deviceToExtractCalibration_DeviceIndex > -1 Then

                'provo anche a vedere se e' unsupported ed eventualmente esco
                If CBool(App.Devices.MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(deviceToExtractCalibration_DeviceIndex).Item("Unsupported")) Then


                    Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 147, New String() {CalibrationDeviceName})
                    AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).StatoDatiModificati = False
                    AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Loaded = False
                    Return False
                End If

            Else
                ' An unknown device is reported with message 18. On Yes, the settings are reset to
                ' describe a calibration request, and FrmDeviceChannel is shown modally so the
                ' user can add a device.
                Dim MyMsgBoxResult As MsgBoxResult = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo, 18, New String() {CalibrationDeviceName})
                If MyMsgBoxResult = MsgBoxResult.Yes Then

                    AppState.DisplayState.Settings.SelectedChannelName = ""
                    AppState.DisplayState.Settings.SelectedChannelIndex = 0
                    AppState.DisplayState.Settings.SelectedDeviceId = ""
                    AppState.DisplayState.Settings.SelectedDeviceIndex = 0
                    AppState.DisplayState.Settings.SelectedFormName = ""
                    AppState.DisplayState.Settings.AddedDeviceName = ""
                    AppState.DisplayState.Settings.AddedDeviceDescription = ""
                    AppState.DisplayState.Settings.IsEditMode = False
                    AppState.DisplayState.Settings.IsCalibrationRequest = True
                    AppState.DisplayState.Settings.RequestedCalibrationNumber = MyCalibrationNumber
                    AppState.DisplayState.Settings.RequestedCalibrationInfo = New AppState.DisplayState.SoftwareInfo(CalibrationDescriptor, CalibrationCategory)
                    AppState.DisplayState.Settings.RequestedCalibrationSource = MyCalibrationSource
                    AppState.DisplayState.Settings.DialogAccepted = False

                    ' The modal-dialog flag is saved and restored around ShowDialog so a caller
                    ' that already had a dialog open keeps that state. PendingCount carries the
                    ' form index into the dialog.
                    Dim previousDialogState As Boolean = App.Devices.MdiController.IsModalDialogOpen
                    App.Devices.MdiController.IsModalDialogOpen = True
                    AppState.DisplayState.PendingCount = IndexOfQuickChartInCollection
                    My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                    App.Devices.MdiController.IsModalDialogOpen = previousDialogState

                    ' An empty AddedDeviceName after the dialog means no device was added, so the
                    ' load fails. Otherwise the added device replaces the original name for the
                    ' path lookup.
                    If AppState.DisplayState.Settings.AddedDeviceName = "" Then
                        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).StatoDatiModificati = False
                        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Loaded = False
                        Return False
                    End If

                    AppState.DisplayState.Settings.SelectedDeviceId = ""
                    AppState.DisplayState.Settings.SelectedDeviceIndex = 0

                    CalibrationDeviceName = AppState.DisplayState.Settings.AddedDeviceName

                Else

                    AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).StatoDatiModificati = False
                    AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Loaded = False
                    Return False
                End If

            End If
        End If

        Dim BaseCompleFileName_full = ""
        Dim FullFormCompleFileName_full = ""
        Dim fullFormXMLfileNameEXistingInScreensDirectoryWitticoutELF As String = ""


        'Retrive the baseform full path
        App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(CalibrationDeviceName, BaseCompleFileName_full, FullFormCompleFileName_full, fullFormXMLfileNameEXistingInScreensDirectoryWitticoutELF)

        Dim baseFormNameWithoutPath = Path.GetFileNameWithoutExtension(FullFormCompleFileName_full)


        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Base.DeviceShortName_base = CalibrationDeviceName
        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Base.DeviceCompleFileName_full = FullFormCompleFileName_full
        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Base.CalibrationDescriptorName = CalibrationDescriptor

        ' The stored calibration number is 0-based and the form state expects a 1-based index, so
        ' calibration number 0 becomes 1.
        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Base.ProgressiveMemoryMapCalibration1BasedIndex = MyCalibrationNumber + 1
        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).Base.CalibrationCategory = CalibrationCategory

        ' download calibration
        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).LoadCalibrationExtension()
        AppState.DisplayState.FormStates(IndexOfQuickChartInCollection).CalibrationListType = MyCalibrationListType

        Return True

    End Function

    ''' <summary>
    ''' Both flags are reset to False first, so every failure path still leaves defined values. An
    ''' empty path or a lone backslash returns False without touching the disk.
    ''' </summary>
    Public Function GetConfigSummaryInfoFromFile02(ByVal f As String, ByRef bDbEsponenziale As Boolean, ByRef bLoggable As Boolean) As Boolean
        Dim OkResoult As Boolean = True
        ' default
        bDbEsponenziale = False
        bLoggable = False
        If f = "" Or f = "\" Then
            OkResoult = False
        Else


            Select Case Path.GetExtension(f).ToUpper
                ' .WDBX files are read as device XML, and the function returns True here even if
                ' that read fails or the Loggable column is missing. In that case only the
                ' defaults or the exponential flag set by TryReadDeviceXml remain.
                Case ".WDBX"

                    Dim ds As DataSet
                    ds = New DataSet

                    If TryReadDeviceXml(f, ds, bDbEsponenziale) Then
                        Try
                            bLoggable = CBool(ds.Tables("Main").Rows(0).Item("Loggable"))

                        Catch
                            ' do nothing
                        End Try

                    End If
                    ds.Dispose()
                    Return OkResoult

            End Select

            ' Other files are read as raw bytes at offsets 38 and 42. Each read is guarded by the
            ' file length, so a 40-byte file sets the first flag but returns False because offset
            ' 42 is past the end.
            Try
                Using fs As New FileStream(f, FileMode.Open)
                    Dim TmpInt As Integer
                    TmpInt = 38
                    If TmpInt < fs.Length Then
                        fs.Position = TmpInt
                        ' The byte passes through ChrASCII, Val and a Byte conversion before
                        ' landing in a Boolean, so any nonzero result becomes True.
                        bDbEsponenziale = CType(Val(LandaVik.StringModule.ChrASCII(fs.ReadByte)), Byte)
                    Else
                        OkResoult = False
                    End If

                    TmpInt = 42
                    If TmpInt < fs.Length Then
                        fs.Position = TmpInt
                        bLoggable = CType(Val(LandaVik.StringModule.ChrASCII(fs.ReadByte)), Byte)
                    Else
                        OkResoult = False
                    End If

                End Using
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                OkResoult = False
            End Try

        End If

        Return OkResoult

    End Function

    ''' <summary>
    ''' The splitter's new expanded state is saved to the settings, as the integer string from
    ''' BoolToInt01, and the page layout is refreshed. Both happen only while IsTransferBusy is
    ''' True; otherwise the event is ignored.
    ''' </summary>
    Public Sub OnFixedScreensExpandedChanged(ByVal Sender As System.Object, ByVal e As DevComponents.DotNetBar.ExpandedChangeEventArgs)
        If App.Devices.MdiController.IsTransferBusy Then
            App.Devices.MdiController.DeviceXmlStore.Salva_Settaggi(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "FixedScreensExpandableSplitter", "Expanded", CStr(CInt(GallaNor.MathModule.BoolToInt01(e.NewExpandedValue))).Trim, False, False)
            ZenmeRix.MainModule.RefreshPageLayout()


        End If

    End Sub

End Module


End Namespace
