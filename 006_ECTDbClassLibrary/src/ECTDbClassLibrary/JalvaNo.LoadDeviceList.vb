' Loads the device list into the shared deviceListDataSet and reconciles it with the device files
' on disk. When another device-list manager window is running or a regeneration is requested, the
' cached database file is read back and returned as it is. Otherwise the cached file is read,
' restored from Devices.xml if missing, checked and upgraded column by column or rebuilt from an
' empty schema, then matched against the .DEV files from GetDeviceFileList and passed to
' UpdateDevicesFromFiles. Rows are then cleaned of stale and duplicate entries, sorted,
' renumbered, given parent/child counts and Main flags, and saved with SaveDevicesXML, with a
' second pass when a device was added. Finally each row's Unsupported flag is recomputed against
' the database evolution version.
Imports LandaVik
Imports GallaNor

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

    ''' <summary>
    ''' Builds the device list in the field deviceListDataSet, replacing any DataSet it held, and
    ''' sets _deviceDatabasePath and _deviceXmlPath for the other members. CallerWindowName and
    ''' RegenereateDeviceList choose the quick read-only path. Start, OscilloscopeEnable and the two
    ''' proxies are passed on to the reading and updating helpers, and OscilloscopeEnable also
    ''' decides whether the OscilloscopeEnable column is created. The result is True on the quick
    ''' path and on the no-files exit of the first pass; after a full pass it is whatever
    ''' UpdateDevicesFromFiles returned.
    ''' </summary>
    Private Function LoadDeviceList(ByVal AgentProxy As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                    ByVal AgentProxySVT As Remotable32AgentInterface.IRemotable32AgentInterface, _
                                    ByVal AlterDevice As LandaVik.LorneNex.AlterDeviceEnum, _
                                    ByVal CallerWindowName As String, _
                                    ByVal Start As Boolean, _
                                    ByVal RegenereateDeviceList As Boolean, _
                                    ByVal OscilloscopeEnable As Boolean) As Boolean

        Dim TickCount1 As Long
        Dim TickCount2 As Long

        Dim DeviceDirectory As String
        Dim FileList() As FileListType
        Dim FileExtension As String
        Dim ResultB As Boolean
        Dim NewDeviceList As Boolean
        Dim NoButton As Boolean
        Dim DeviceWasAdded As Boolean
        Dim OldFileNotValid As Boolean
        Dim OldFileBecausePath As Boolean
        Dim CustomCalibrationsCountIsUnknown As Boolean
        Dim ResponseExpected As Boolean

        ' Default result. It stays True unless UpdateDevicesFromFiles replaces it further down,
        ' and that value is also what the early Exit Function inside the pass loop returns.
        LoadDeviceList = True

        ' NoButton is handed to the read helpers and read back after them: a database file that
        ' failed to read is deleted only while it is False. The other flags collect facts that are
        ' passed to UpdateDevicesFromFiles.
        NoButton = False
        NewDeviceList = False
        CustomCalibrationsCountIsUnknown = False
        DeviceWasAdded = False

        TickCount1 = My.Computer.Clock.TickCount

        ' Both paths sit in the DEVICE subfolder of the data directory. Device.DLIX is the working
        ' database that is read here, and Devices.xml is the file copied over it when it is
        ' missing. The same DeviceDirectory is searched for .DEV files further down.
        DeviceDirectory = Folders.GET_Directory_Data_ECT("") & "\DEVICE\"
        _deviceDatabasePath = DeviceDirectory & "Device.DLIX"
        _deviceXmlPath = DeviceDirectory & "Devices.xml"

        ' ResponseExpected becomes True only when the call does not come from either manager
        ' window itself and a process owning one of those windows is running. For example, a call
        ' with CallerWindowName "TELLARODN_DEVICELIST_MSG_MANAGER" always leaves it False,
        ' whatever else is running.
        ResponseExpected = False
        If CallerWindowName <> "TELLARODN_DEVICELIST_MSG_MANAGER" And CallerWindowName <> "TELLARODN_DEVICEEDITOR2_MSG_MANAGER" Then
            If LandaVik.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DEVICELIST_MSG_MANAGER") Or LandaVik.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DEVICEEDITOR2_MSG_MANAGER") Then
                ResponseExpected = True
            End If
        End If

        ' Quick path: the existing database file is read as it is, and the function returns
        ' without scanning the device files. If the read fails, control falls through to the full
        ' path below, which starts over with a new DataSet.
        If ResponseExpected Or RegenereateDeviceList Then

            ' The null-conditional Dispose covers the first call, when no DataSet exists yet.
            deviceListDataSet?.Dispose()
            deviceListDataSet = New DataSet
            deviceListDataSet.DataSetName = "DeviceList"

            ' When the working file is missing, it is restored from Devices.xml. Copy failures are
            ' only logged, and the existence check that follows decides whether a read is
            ' attempted.
            If IO.File.Exists(_deviceDatabasePath) = False Then
                Call LandaVik.MessageModule.SendDebugMessage(0, _deviceDatabasePath & " does Not exist")

                If IO.File.Exists(_deviceXmlPath) Then
                    Try
                        IO.File.Copy(_deviceXmlPath, _deviceDatabasePath)
                    Catch ex As Exception
                        Call LandaVik.MessageModule.SendDebugMessage(0, "catch 1 : " & ex.Message)
                    End Try
                Else
                    Call LandaVik.MessageModule.SendDebugMessage(0, _deviceXmlPath & " does Not exist")
                End If
            End If

            If IO.File.Exists(_deviceDatabasePath) Then

                OldFileNotValid = False
                OldFileBecausePath = False
                ' OldFileNotValid and OldFileBecausePath are reset before each read and handed to
                ' the reader. Only NoButton is looked at afterwards.
                ResultB = MyRead_GENERAL_MACRO(AgentProxy, 2, AlterDevice, deviceListDataSet, _deviceDatabasePath, NoButton, OldFileNotValid, OldFileBecausePath)

                If ResultB Then

                    TickCount2 = My.Computer.Clock.TickCount : TickCount1 = TickCount2

                    ' The cached list is accepted as read. No schema upgrade, file matching,
                    ' sorting or Unsupported check runs on this path.
                    Return True

                Else
                    ' A failed read removes the file, so the full path below starts from
                    ' Devices.xml or from an empty schema. If the reader set NoButton, the file is
                    ' kept instead.
                    If NoButton = False Then
                        Try
                            IO.File.Delete(_deviceDatabasePath)
                        Catch ex As Exception
                            Call LandaVik.MessageModule.SendDebugMessage(0, "catch 2 : " & ex.Message)
                        End Try
                    End If
                End If

            End If

        End If


        ' -------------------------------------------------------------------------
        ' -------------------------------------------------------------------------
        ' -------------------------------------------------------------------------


        deviceListDataSet?.Dispose()
        ' The full path always starts from an empty DataSet, so nothing read on the quick path
        ' carries over.
        deviceListDataSet = New DataSet()
        deviceListDataSet.DataSetName = "DeviceList"

        ' At most two passes run. The second pass happens only when DeviceWasAdded is True after
        ' UpdateDevicesFromFiles, and it repeats the whole read, upgrade, matching and cleanup.
        For Pass As Integer = 0 To 1

            ' This is the same restore as on the quick path. When the working file is gone, for
            ' example after one of the deletions above, Devices.xml is copied over it.
            If Not IO.File.Exists(_deviceDatabasePath) Then
                If IO.File.Exists(_deviceXmlPath) Then
                    Try
                        IO.File.Copy(_deviceXmlPath, _deviceDatabasePath)
                    Catch ex As Exception
                        Call LandaVik.MessageModule.SendDebugMessage(0, "catch 3 : " & ex.Message)
                    End Try
                End If
            End If

            If IO.File.Exists(_deviceDatabasePath) Then

                OldFileNotValid = False
                OldFileBecausePath = False

                ' Reads the database into deviceListDataSet. On success, the Devices table must
                ' exist, because the checks below index it by name.
                ResultB = MyRead_GENERAL_MACRO(AgentProxy, 2, AlterDevice, deviceListDataSet, _deviceDatabasePath, NoButton, OldFileNotValid, OldFileBecausePath)

                If ResultB Then

                    Dim MustRebuild As Boolean = False

                    ' Schema check on the table just read. DateTime columns such as FileDate may
                    ' have a DBNull default. Any other column with a DBNull default forces a
                    ' rebuild, so a file survives this check only if every non-DateTime column
                    ' comes back with a real default.
                    For Each DeviceDataColumn As Data.DataColumn In deviceListDataSet.Tables("Devices").Columns
                        If DeviceDataColumn.DefaultValue.GetType Is GetType(System.DBNull) Then
                            If DeviceDataColumn.DataType Is GetType(System.DateTime) Then
                            Else
                                MustRebuild = True
                                Exit For
                            End If
                        End If
                    Next

                    ' A rebuild is also forced when any of these eight columns is missing. For
                    ' these names, the file is discarded instead of being patched by the upgrade
                    ' block below.
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("NewKernelExtensions")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("Encrypted")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("CP")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("MainCalibrationDescriptorsCount")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("SetupCalibrationDescriptorsCount")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("LearnCalibrationDescriptorsCount")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("DataBitrate")
                    MustRebuild = MustRebuild Or Not deviceListDataSet.Tables("Devices").Columns.Contains("DataBitrate_Kernel")

                    ' Rebuild: the DataSet is replaced and the file deleted. The existence test
                    ' that follows then creates a fresh Devices table and sets NewDeviceList for
                    ' UpdateDevicesFromFiles.
                    If MustRebuild Then
                        deviceListDataSet?.Dispose()
                        Call FileModule.File_SafeDelete(_deviceDatabasePath)
                        deviceListDataSet = New DataSet()
                        deviceListDataSet.DataSetName = "DeviceList"
                    Else

                        Dim NumDevices As Long
                        NumDevices = deviceListDataSet.Tables("Devices").Rows.Count

                    End If

                Else
                    ' As on the quick path, a failed read deletes the file unless the reader set
                    ' NoButton. A failed delete is only printed.
                    If NoButton = False Then
                        Try
                            IO.File.Delete(_deviceDatabasePath)
                        Catch ex As Exception
                            Call CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)

                        End Try
                    End If
                End If

            End If

            ' No working file at this point means a brand-new list, a rebuild or a deleted
            ' unreadable file. The Devices table is then created empty with the full current
            ' schema, and NewDeviceList is raised.
            If Not IO.File.Exists(_deviceDatabasePath) Then

                ' new devicelist
                Call CommonModuleAC.SuperDebugPrint("New device list")

                Dim DeviceListDataTable As DataTable
                DeviceListDataTable = deviceListDataSet.Tables.Add("Devices")

                ' Columns are created through ZenbeDor.AggiungiCampoXML with a name, a numeric
                ' code and a default. The MultiDevice column and the two extended-ID flag columns
                ' get False; the rest get Nothing.
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ID", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DeviceName", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Description", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("MultiDevice", 1, False))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("App_Extended_CAN_Id_Flag", 1, False))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ToEcu_App_CAN_Id", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ToEcu_App_CAN_Id_MultiDevice", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("App_CAN_Id", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("App_CAN_Id_MultiDevice", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Kernel_Extended_CAN_Id_Flag", 1, False))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ToEcu_Kernel_CAN_Id", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Kernel_CAN_Id", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("BitRate", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DataBitrate", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("BitRate_Kernel", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DataBitrate_Kernel", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Applied_BitRate", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Applied_BitRate_Kernel", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Line", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Line_Kernel", 10, Nothing))
                ' FileDate is the only column added directly as a DateTime, without a default.
                ' This matches the DateTime exception in the schema check above.
                DeviceListDataTable.Columns.Add("FileDate", Type.GetType("System.DateTime"))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("NewKernel", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("NewKernelExtensions", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("BinariesCount", 2, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("MainCalibrationDescriptorsCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("SetupCalibrationDescriptorsCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("LearnCalibrationDescriptorsCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("CustomCalibrationDescriptorsCount", 4, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("MainCalibrationsCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableMainCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableMainCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("EditableMainCalibrationCount", 4, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("SetupCalibrationsCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableSetupCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableSetupCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("EditableSetupCalibrationCount", 4, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("LearnCalibrationsCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableLearnCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableLearnCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("EditableLearnCalibrationCount", 4, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableBinaryCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableMainCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableSetupCalibrationCount", 4, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableLearnCalibrationCount", 4, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("MapMerge", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ConfigMap", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("CustomCalibration", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Learn", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("LearnEnable", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("LearnProg", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Reset", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Datalogger", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DiagOut", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("CounterReset", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("EngineOnOff", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadAddresses", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DiagReset", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("AsapEnable", 1, Nothing))
                ' The OscilloscopeEnable column exists only when the caller enables the option.
                ' The upgrade block adds it later under the same condition, and no code here
                ' removes it when the option is off.
                If OscilloscopeEnable Then
                    DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("OscilloscopeEnable", 1, Nothing))
                End If

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("SingleECU", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("PotentiometerEnable", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ProtocolVersion", 2, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("a2lIniFileName", 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("a2lOutputFileName", 10, Nothing))
                ' The ELF-name column takes its name from ElfEstNameIndevices rather than a
                ' literal, and every later access to that column goes through the same member.
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML(ElfEstNameIndevices, 10, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("MC_LSBMSB", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("MC_ForceTSAddressToMSBLSB", 1, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("ChildrenCount", 3, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Main", 1, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Major", 3, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Minor", 3, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Build", 3, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Revision", 3, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Unsupported", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("Encrypted", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("CP", 1, Nothing))

                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("FullyValidated", 1, Nothing))
                DeviceListDataTable.Columns.Add(ZenbeDor.AggiungiCampoXML("DescriptorsAreValidated", 1, Nothing))

                NewDeviceList = True

            End If

            ' AcceptChanges
            ' At the point of AcceptChanges, Current becomes Original and RowState is set to Unchanged for all rows in the table.

            deviceListDataSet.AcceptChanges()

            ' 11/12/2012
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("ID") Then

                ' Upgrade for tables without an ID: the new column is filled with the current row
                ' positions, so three rows get 0, 1 and 2. The renumbering after the sort below
                ' overwrites these values.
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("ID", 4, Nothing))
                NewDeviceList = True

                Dim ID_Temp As Integer

                For i% = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                    ID_Temp = i%
                    deviceListDataSet.Tables("Devices").Rows(i%)("ID") = ID_Temp
                Next
            End If


            ' From here, each missing column is appended to the existing table and NewDeviceList
            ' is set True, so a file with an older schema is upgraded in place instead of rebuilt.
            ' Appended columns end up after the existing ones, so columns must be addressed by
            ' name, as they are throughout this function.
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("MultiDevice") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("MultiDevice", 1, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("ToEcu_App_CAN_Id_MultiDevice") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("ToEcu_App_CAN_Id_MultiDevice", 10, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("App_CAN_Id_MultiDevice") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("App_CAN_Id_MultiDevice", 10, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("App_Extended_CAN_Id_Flag") Then
                ' As in the fresh schema, the extended-ID flag columns get False as their default,
                ' while most other added columns get Nothing.
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("App_Extended_CAN_Id_Flag", 1, False))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Kernel_Extended_CAN_Id_Flag", 1, False))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("BitRate") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("BitRate", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("DataBitRate") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DataBitRate", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("BitRate_Kernel") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("BitRate_Kernel", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("DataBitRate_Kernel") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DataBitRate_Kernel", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Applied_BitRate") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Applied_BitRate", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Applied_BitRate_Kernel") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Applied_BitRate_Kernel", 4, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Line") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Line", 10, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Line_Kernel") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Line_Kernel", 10, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("MainCalibrationDescriptorsCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("MainCalibrationDescriptorsCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("SetupCalibrationDescriptorsCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("SetupCalibrationDescriptorsCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("LearnCalibrationDescriptorsCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("LearnCalibrationDescriptorsCount", 4, Nothing))
                NewDeviceList = True
            End If
            ' Custom-calibration columns are managed only when
            ' ECTDeviceFunctions.CustomCalibrationIsEnabled is True. Adding one sets
            ' CustomCalibrationsCountIsUnknown instead of NewDeviceList, so UpdateDevicesFromFiles
            ' receives that fact as a separate flag.
            If ECTDeviceFunctions.CustomCalibrationIsEnabled Then
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("CustomCalibrationDescriptorsCount") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("CustomCalibrationDescriptorsCount", 4, Nothing))
                    CustomCalibrationsCountIsUnknown = True
                End If
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("MainCalibrationsCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("MainCalibrationsCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("DownloadableMainCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableMainCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("UploadableMainCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableMainCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("EditableMainCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("EditableMainCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("SetupCalibrationsCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("SetupCalibrationsCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("DownloadableSetupCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableSetupCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("UploadableSetupCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableSetupCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("EditableSetupCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("EditableSetupCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("LearnCalibrationsCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("LearnCalibrationsCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("DownloadableLearnCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableLearnCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("UploadableLearnCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableLearnCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("EditableLearnCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("EditableLearnCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            ' The four custom calibration counters follow the same rule. When the option is
            ' enabled, each missing one is added and CustomCalibrationsCountIsUnknown is raised.
            If ECTDeviceFunctions.CustomCalibrationIsEnabled Then
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("CustomCalibrationsCount") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("CustomCalibrationsCount", 4, Nothing))
                    CustomCalibrationsCountIsUnknown = True
                End If
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("DownloadableCustomCalibrationCount") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DownloadableCustomCalibrationCount", 4, Nothing))
                    CustomCalibrationsCountIsUnknown = True
                End If
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("UploadableCustomCalibrationCount") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("UploadableCustomCalibrationCount", 4, Nothing))
                    CustomCalibrationsCountIsUnknown = True
                End If
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("EditableCustomCalibrationCount") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("EditableCustomCalibrationCount", 4, Nothing))
                    CustomCalibrationsCountIsUnknown = True
                End If
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("S19HEXExportableBinaryCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableBinaryCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("S19HEXExportableMainCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableMainCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("S19HEXExportableSetupCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableSetupCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("S19HEXExportableLearnCalibrationCount") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableLearnCalibrationCount", 4, Nothing))
                NewDeviceList = True
            End If

            If ECTDeviceFunctions.CustomCalibrationIsEnabled Then
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("S19HEXExportableCustomCalibrationCount") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("S19HEXExportableCustomCalibrationCount", 4, Nothing))
                    CustomCalibrationsCountIsUnknown = True
                End If
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("a2lIniFileName") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("a2lIniFileName", 10, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("a2lOutputFileName") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("a2lOutputFileName", 10, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("MC_LSBMSB") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("MC_LSBMSB", 1, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("MC_ForceTSAddressToMSBLSB", 1, Nothing))
                NewDeviceList = True
            End If

            ' 01/10/2009
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("ChildrenCount") Then
                ' ChildrenCount drives the grouping below. The counting loop and the Main-flag
                ' loop treat a positive value as a primary row, -1 as a child row, and 0 as a row
                ' that is neither.
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("ChildrenCount", 3, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Main") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Main", 1, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("FullyValidated") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("FullyValidated", 1, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("DescriptorsAreValidated") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("DescriptorsAreValidated", 1, Nothing))
                NewDeviceList = True
            End If

            ' When the ELF-name column is new, existing rows have no ELF name or validation state
            ' yet. Each row's device file is therefore read with MyRead_DEVICE_MACRO to fill these
            ' fields.
            If Not deviceListDataSet.Tables("Devices").Columns.Contains(ElfEstNameIndevices) Then

                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML(ElfEstNameIndevices, 10, Nothing))

                NewDeviceList = True

                For i% = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                    Dim Device As DataRow = deviceListDataSet.Tables("Devices").Rows(i%)
                    Dim MethodOneAndOnlyDataSet As New DataSet

                    Dim DeviceFullPathWithELF1 As String = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(i%)
                    Dim NoButton1 As Boolean = False, NoButton2 As Boolean = False, NoButton3 As Boolean = False, NoButton4 As Boolean = False
                    Dim FileReason As String = ""

                    ' A per-device DataSet receives the file contents. NoButton is shared with the
                    ' database reads above; the other Boolean outputs and FileReason are not
                    ' looked at afterwards. When the read fails, the row's new fields stay unset.
                    If MyRead_DEVICE_MACRO(AgentProxy, AgentProxySVT, AlterDevice, _
                                        MethodOneAndOnlyDataSet, DeviceFullPathWithELF1, _
                                        NoButton, NoButton3, NoButton4, FileReason, False, NoButton1, NoButton2, False, False) Then

                        ' Only a non-empty ELF name is copied, upper-cased, from the first ELFData
                        ' row.
                        If MethodOneAndOnlyDataSet.Tables.Contains("ELFData") Then
                            If CStr(MethodOneAndOnlyDataSet.Tables("ELFData").Rows(0)(ElfEstNameIndevices)) <> "" Then
                                Device(ElfEstNameIndevices) = UCase(CStr(MethodOneAndOnlyDataSet.Tables("ELFData").Rows(0)(ElfEstNameIndevices)))
                            End If
                        End If

                        ' Validation results are copied as upper-cased text from the first
                        ' ValidationResult row. This happens only when the table, the column and
                        ' at least one row exist.
                        If MethodOneAndOnlyDataSet.Tables.Contains("ValidationResult") Then
                            If MethodOneAndOnlyDataSet.Tables("ValidationResult").Columns.Contains("OverallValidationResult") Then
                                If MethodOneAndOnlyDataSet.Tables("ValidationResult").Rows.Count > 0 Then
                                    Device("FullyValidated") = UCase(CStr(MethodOneAndOnlyDataSet.Tables("ValidationResult").Rows(0)("OverallValidationResult")))
                                End If
                            End If
                            If MethodOneAndOnlyDataSet.Tables("ValidationResult").Columns.Contains("CalibrationsValidationResult") Then
                                If MethodOneAndOnlyDataSet.Tables("ValidationResult").Rows.Count > 0 Then
                                    Device("DescriptorsAreValidated") = UCase(CStr(MethodOneAndOnlyDataSet.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult")))
                                End If
                            End If
                        End If

                        MethodOneAndOnlyDataSet.Dispose()

                    End If

                Next i%
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Main") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Main", 1, Nothing))
                NewDeviceList = True
            End If

            ' The Unsupported check after the pass loop reads these four version columns from
            ' every row.
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Version_Major") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Major", 3, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Version_Minor") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Minor", 3, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Version_Build") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Build", 3, Nothing))
                NewDeviceList = True
            End If
            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Version_Revision") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Version_Revision", 3, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("Unsupported") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("Unsupported", 1, Nothing))
                NewDeviceList = True
            End If

            If Not deviceListDataSet.Tables("Devices").Columns.Contains("CounterReset") Then
                deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("CounterReset", 1, Nothing))
                NewDeviceList = True
            End If

            If OscilloscopeEnable Then
                If Not deviceListDataSet.Tables("Devices").Columns.Contains("OscilloscopeEnable") Then
                    deviceListDataSet.Tables("Devices").Columns.Add(ZenbeDor.AggiungiCampoXML("OscilloscopeEnable", 1, Nothing))
                    NewDeviceList = True
                End If
            End If


            TickCount2 = My.Computer.Clock.TickCount

            FileExtension = ".DEV"
            FileList = New FileListType() {}
            ' Lists the .DEV files of the device directory into FileList. As the loops below show,
            ' slot 0 is not a device entry, and devices start at index 1.
            GetDeviceFileList(AgentProxy _
                              , AgentProxySVT _
                              , AlterDevice _
                              , DeviceDirectory _
                              , FileExtension _
                              , FileList)

            TickCount2 = My.Computer.Clock.TickCount
            ' With no device files listed, any existing rows are cleared and the empty list is
            ' saved. The function then exits at once, returning whatever LoadDeviceList holds at
            ' that moment.
            If UBound(FileList) = 0 Then
                If deviceListDataSet.Tables("Devices").Rows.Count > 0 Then
                    deviceListDataSet.Tables("Devices").Rows.Clear()
                    SaveDevicesXML(AgentProxy)
                End If
                TickCount2 = My.Computer.Clock.TickCount : TickCount1 = TickCount2
                Exit Function
            End If

            TickCount2 = My.Computer.Clock.TickCount

            Dim FileName As String
            ' A row whose DeviceName matches no listed file has a non-zero ChildrenCount reset to
            ' 0; the comparison upper-cases both sides. For example, a row named "abc" with
            ' ChildrenCount 2 and no "ABC" entry ends with 0, which makes it eligible for the
            ' missing-file removal further down.
            For i% = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                FileName = CStr(deviceListDataSet.Tables("Devices").Rows(i%)("DeviceName")).ToUpper()
                ResultB = False

                For j% = 1 To UBound(FileList)
                    If FileList(j%).Name.ToUpper <> FileName Then Continue For
                    ResultB = True
                    Exit For
                Next

                If Not ResultB Then
                    If CInt(deviceListDataSet.Tables("Devices").Rows(i%)("ChildrenCount")) <> 0 Then
                        deviceListDataSet.Tables("Devices").Rows(i%)("ChildrenCount") = 0
                    End If
                End If

            Next i%

            ' UpdateDevicesFromFiles receives the file list and the three flags gathered above,
            ' and its result becomes the function's return value. DeviceWasAdded is read after it
            ' to decide on a second pass.
            LoadDeviceList = UpdateDevicesFromFiles( _
                    AgentProxy _
                    , AgentProxySVT _
                    , FileList _
                    , AlterDevice _
                    , Start _
                    , OscilloscopeEnable _
                    , NewDeviceList _
                    , CustomCalibrationsCountIsUnknown _
                    , DeviceWasAdded _
                    )

            TickCount2 = My.Computer.Clock.TickCount

            Dim DeviceName As String
            Dim DeviceFullPathWithELF As String

            ' A row that is not a primary (ChildrenCount 0 or below) is marked for removal by
            ' blanking its DeviceName when its full path with ELF no longer exists. Primary rows
            ' are kept even when their file is missing.
            For i% = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                Dim Device As DataRow = deviceListDataSet.Tables("Devices").Rows(i%)

                DeviceName = CStr(Device("DeviceName"))
                DeviceFullPathWithELF = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(i%)

                If CInt(Device("ChildrenCount")) <= 0 Then
                    If Not IO.File.Exists(DeviceFullPathWithELF) Then
                        Device("DeviceName") = ""
                    End If
                End If

            Next

            Dim FoundDeletedRow As Boolean

            Dim Device1 As DataRow
            ' Removal of blanked rows. DataRow.Delete only marks a row Deleted when the row is not
            ' newly added, and a Deleted row's fields can't be read, hence the RowState test. A
            ' newly added row is removed from the collection at once, which would break the For
            ' Each, so the scan restarts after every Delete. AcceptChanges then drops the marked
            ' rows for good.
            Do
                FoundDeletedRow = False
                For Each Device1 In deviceListDataSet.Tables("Devices").Rows
                    If Not Device1.RowState = DataRowState.Deleted Then
                        If CStr(Device1("DeviceName")) = "" Then
                            Device1.Delete()
                            FoundDeletedRow = True
                            Exit For
                        End If
                    End If
                Next
            Loop While FoundDeletedRow

            deviceListDataSet.AcceptChanges()

            TickCount2 = My.Computer.Clock.TickCount

            ' Sorting by DeviceName and then ChildrenCount descending keeps the rows of one name
            ' together: first the primary, then rows with 0, then children with -1. For example,
            ' rows "B"/-1, "A"/-1, "A"/3 come out as "A"/3, "A"/-1, "B"/-1. ID is then reset to
            ' each row's new position.
            Dim dv As DataView = _
            New DataView(deviceListDataSet.Tables("Devices")) With {.Sort = "DeviceName, ChildrenCount DESC, ELFName"}

            Dim table1 As DataTable
            table1 = dv.ToTable()

            For i% = 0 To table1.Rows.Count - 1
                table1.Rows(i%)("ID") = i%
            Next

            ' DataView.ToTable keeps the source table's name, so removing the old table and adding
            ' the sorted copy leaves a single table called Devices.
            deviceListDataSet.Tables.Remove("Devices")
            deviceListDataSet.Tables.Add(table1)

            TickCount2 = My.Computer.Clock.TickCount

            Dim j2 As Long

            Dim device_name_base As String

            Dim ID_Base As Int32
            Dim DeviceName_Base_Name As String
            Dim ChildrenCount_Base As Integer

            Dim DeviceFullPath As String
            Dim DeviceID As Int32
            Dim DeviceFullPath_Base As String
            Dim DeviceID_Base As Int32

            ' Grouping state. DeviceName_Base_Name is the base name of the current run of rows,
            ' ID_Base is the index of that run's primary (-1 when there is none), and
            ' ChildrenCount_Base is the number of -1 rows counted in the run.
            j2 = 0 : DeviceName_Base_Name = "" : ChildrenCount_Base = 0 : ID_Base = -1

            ' Each primary's ChildrenCount is recounted from the rows that follow it, and rows
            ' with an empty base name are skipped. For sorted rows A/3, A/-1, A/-1, B/0: row 0
            ' sets ID_Base to 0, rows 1 and 2 bring the count to 2, and when row 3 starts base B,
            ' row 0's ChildrenCount is written as 2.
            For i% = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                device_name_base = GetDevice_BaseName_FromDeviceIndex(i%)

                If Not device_name_base = "" Then

                    If device_name_base = DeviceName_Base_Name Then

                    Else
                        If ID_Base > -1 Then
                            deviceListDataSet.Tables("Devices").Rows(ID_Base)("ChildrenCount") = ChildrenCount_Base
                        End If
                        ChildrenCount_Base = 0
                        ID_Base = -1
                        DeviceName_Base_Name = device_name_base
                    End If

                    ' A row with 0 clears ID_Base. Children counted after it in the same run are
                    ' therefore written to no primary.
                    If GetDevice_ChildrenCount(i%) = -1 Then
                        ChildrenCount_Base += 1
                    ElseIf GetDevice_ChildrenCount(i%) = 0 Then
                        ID_Base = -1
                    Else
                        ID_Base = i% ' primary file index
                    End If

                    DeviceFullPath = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(i%)
                    DeviceID = GetDevice_ChildrenCount(i%)

                    ' Duplicate check against the following rows with the same base name. The
                    ' inner scan stops at the first row with a different base name, relying on the
                    ' sort to keep a base name's rows together.
                    If Not GetDevice_BaseName_FromDeviceIndex(i%) = "" Then
                        For j% = i% + 1 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                            If GetDevice_BaseName_FromDeviceIndex(j%) = device_name_base Then

                                DeviceFullPath_Base = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(j%)
                                DeviceID_Base = GetDevice_ChildrenCount(j%)

                                ' A later row j is blanked, for deletion below, when its full path
                                ' matches case-insensitively and its ChildrenCount is equal, or is
                                ' -1 against 0, or is 0 against a positive value. For example, a 0
                                ' row followed by a -1 row with the same path keeps the 0 row, and
                                ' two -1 rows with one path keep only the first.
                                If String.Compare(DeviceFullPath, DeviceFullPath_Base, True) = 0 And (DeviceID = DeviceID_Base Or (DeviceID = 0 And DeviceID_Base = -1) Or (DeviceID > 0 And DeviceID_Base = 0)) Then
                                    deviceListDataSet.Tables("Devices").Rows(j%)("DeviceName") = ""
                                End If

                                j2 += 1
                            Else
                                Exit For
                            End If

                        Next
                    End If

                End If

            Next

            ' Flushes the count of the last run, because the loop writes a run's count only when
            ' the next base name starts.
            If ID_Base > -1 Then
                deviceListDataSet.Tables("Devices").Rows(ID_Base)("ChildrenCount") = ChildrenCount_Base
            End If

            TickCount2 = My.Computer.Clock.TickCount

            ' Second removal of blanked rows, this time the duplicates, using the same
            ' restart-after-each-Delete scan.
            Dim Device2 As DataRow
            Do
                FoundDeletedRow = False
                For Each Device2 In deviceListDataSet.Tables("Devices").Rows
                    If Not Device2.RowState = DataRowState.Deleted Then
                        If CStr(Device2("DeviceName")) = "" Then
                            Device2.Delete()
                            FoundDeletedRow = True
                            Exit For
                        End If
                    End If
                Next
            Loop While FoundDeletedRow
            deviceListDataSet.AcceptChanges()

            Dim Tasks2 As Integer

            ' Main-flag pass. A row with ChildrenCount 0 ends with Main True, and a primary ends
            ' with Main False. The flag is handed to a child row with the same DeviceName when one
            ' exists. Child rows are changed only from inside a primary's scan.
            For jMain As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                If Not deviceListDataSet.Tables("Devices").Rows(jMain).RowState = DataRowState.Deleted Then

                    Tasks2 = CInt(deviceListDataSet.Tables("Devices").Rows(jMain)("ChildrenCount"))

                    If Tasks2 = 0 Then

                        If Not CBool(deviceListDataSet.Tables("Devices").Rows(jMain)("Main")) Then
                            deviceListDataSet.Tables("Devices").Rows(jMain)("Main") = True
                        End If

                    ElseIf Tasks2 > 0 Then

                        ' bug fix on 25/02/2011
                        ' Main flag must be removed in that case also from any sibling of the offending one...

                        Dim strDeviceName As String
                        Dim strDeviceDescriptor As String
                        Dim strELFName As String

                        ' The primary's DeviceName and ELF name, read with StringaNonNull, are the
                        ' keys its children are matched on.
                        strDeviceName = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jMain), "DeviceName")
                        strDeviceDescriptor = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jMain), "Description")
                        strELFName = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jMain), ElfEstNameIndevices)


                        If CBool(deviceListDataSet.Tables("Devices").Rows(jMain)("Main")) Then
                            deviceListDataSet.Tables("Devices").Rows(jMain)("Main") = False
                        End If

                        Dim MainChildFound As Boolean = False

                        Dim jFirstSameName As Integer
                        jFirstSameName = -1

                        ' All rows are scanned, not only the neighbours, for child rows whose
                        ' DeviceName equals the primary's (case-insensitive). jFirstSameName keeps
                        ' the first such child as a fallback.
                        For j3 As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                            If Not deviceListDataSet.Tables("Devices").Rows(j3).RowState = DataRowState.Deleted Then

                                If CInt(deviceListDataSet.Tables("Devices").Rows(j3)("ChildrenCount")) < 0 Then

                                    ' bug fix 25/02/2011

                                    Dim cName As String
                                    Dim cFile As String

                                    cName = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(j3), "DeviceName")
                                    cFile = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(j3), ElfEstNameIndevices)

                                    If String.Compare(strDeviceName, cName, True) = 0 Then

                                        If jFirstSameName = -1 Then
                                            jFirstSameName = j3
                                        End If

                                        ' A child whose ELF name equals the primary's gets Main.
                                        ' Only when this child's flag is switched on here do the
                                        ' other same-name children with a different ELF name lose
                                        ' Main; if the child already had Main, that clearing is
                                        ' skipped.
                                        If String.Compare(strELFName, cFile, True) = 0 Then

                                            If Not CBool(deviceListDataSet.Tables("Devices").Rows(j3)("Main")) Then
                                                deviceListDataSet.Tables("Devices").Rows(j3)("Main") = True

                                                ' eliminate from this same name any flag X... only ONE
                                                For jOther As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                                                    Dim device_name_to_verify_As As String
                                                    Dim device_full_path_to_verify_base_As As String
                                                    If Not deviceListDataSet.Tables("Devices").Rows(jOther).RowState = DataRowState.Deleted Then
                                                        If CInt(deviceListDataSet.Tables("Devices").Rows(jOther)("ChildrenCount")) < 0 Then

                                                            device_name_to_verify_As = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jOther), "DeviceName")
                                                            device_full_path_to_verify_base_As = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jOther), ElfEstNameIndevices)

                                                            If String.Compare(strDeviceName, device_name_to_verify_As, True) = 0 AndAlso String.Compare(strELFName, device_full_path_to_verify_base_As, True) <> 0 Then
                                                                If CBool(deviceListDataSet.Tables("Devices").Rows(jOther)("Main")) Then
                                                                    deviceListDataSet.Tables("Devices").Rows(jOther)("Main") = False
                                                                End If
                                                            End If

                                                        End If
                                                    End If
                                                Next
                                            End If

                                            ' MainChildFound records that a child with the primary's ELF
                                            ' name holds Main. It stays False when no child
                                            ' matches.
                                            If CBool(deviceListDataSet.Tables("Devices").Rows(j3)("Main")) Then
                                                MainChildFound = True
                                            End If
                                        End If

                                    End If

                                End If

                            End If

                        Next

                        ' If no child holding Main matched the primary's ELF name, the first
                        ' same-name child gets Main, and its Description and ELF name are copied
                        ' onto the primary. If there is no same-name child at all, nothing changes
                        ' and the primary keeps Main False.
                        If Not MainChildFound Then

                            If jFirstSameName >= 0 Then

                                deviceListDataSet.Tables("Devices").Rows(jFirstSameName)("Main") = True
                                deviceListDataSet.Tables("Devices").Rows(jMain)("Description") = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jFirstSameName), "Description")
                                deviceListDataSet.Tables("Devices").Rows(jMain)(ElfEstNameIndevices) = StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(jFirstSameName), ElfEstNameIndevices)


                                Dim DeviceFullPath_Main As String
                                Dim DeviceFullPath_Flagged As String

                                DeviceFullPath_Main = GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(jFirstSameName)
                                DeviceFullPath_Flagged = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(jFirstSameName)

                            End If

                        End If

                    End If

                End If

            Next jMain

            TickCount2 = My.Computer.Clock.TickCount

            ' The table with the Main changes gets the same sort and ID renumbering as above, so
            ' the saved table is ordered and its IDs equal the row positions.
            Dim dv3 As DataView = _
            New DataView(deviceListDataSet.Tables("Devices")) With {.Sort = "DeviceName, ChildrenCount DESC, ELFName"}

            Dim table3 As DataTable
            table3 = dv3.ToTable()

            For i% = 0 To table3.Rows.Count - 1
                table3.Rows(i%)("ID") = i%
            Next

            deviceListDataSet.Tables.Remove("Devices")
            deviceListDataSet.Tables.Add(table3)

            TickCount2 = My.Computer.Clock.TickCount : TickCount1 = TickCount2

            ' Saves the reconciled list at the end of each pass, so a second pass saves again
            ' after repeating the work.
            SaveDevicesXML(AgentProxy)

            ' Without an added device, one pass is enough; otherwise the loop runs its second and
            ' last pass.
            If Not DeviceWasAdded Then Exit For

        Next Pass

        TickCount2 = My.Computer.Clock.TickCount : TickCount1 = TickCount2

        ' 03/04/2012
        Dim UnsupportedFlagChanged As Boolean = False

        ' A row whose version fails VersioneMaggioreOUguale_Main against
        ' DeviceDatabaseEvolutionVersion is flagged Unsupported, and a row that passes is cleared.
        ' UnsupportedFlagChanged is set only when a flag actually changes, so the list is saved again only then.
        ' This check runs only after the pass loop, never on the early exits.
        Dim vDeviceDatabaseEvolutionVersion As VersionModule.ECTVersion
        ' The reference version is fetched once and used for every row.
        vDeviceDatabaseEvolutionVersion = BriraLix.DeviceDatabaseEvolutionVersion()
        For j3 As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

            ' Deleted rows are skipped because their fields can't be read.
            If Not deviceListDataSet.Tables("Devices").Rows(j3).RowState = DataRowState.Deleted Then

                ' Each row's four version columns are converted with CInt into a fresh ECTVersion.
                ' The comparison then takes the reference version first and the device version
                ' second.
                Dim versioneDevice As VersionModule.ECTVersion
                versioneDevice = New VersionModule.ECTVersion()

                'Version_Major, Version_Minor, Version_Build, Version_Revision

                versioneDevice.Major = CInt(deviceListDataSet.Tables("Devices").Rows(j3)("Version_Major"))
                versioneDevice.Minor = CInt(deviceListDataSet.Tables("Devices").Rows(j3)("Version_Minor"))
                versioneDevice.Build = CInt(deviceListDataSet.Tables("Devices").Rows(j3)("Version_Build"))
                versioneDevice.Revision = CInt(deviceListDataSet.Tables("Devices").Rows(j3)("Version_Revision"))

                If Not VersionModule.VersioneMaggioreOUguale_Main(vDeviceDatabaseEvolutionVersion, versioneDevice) Then

                    If Not CBool(deviceListDataSet.Tables("Devices").Rows(j3)("Unsupported")) Then
                        deviceListDataSet.Tables("Devices").Rows(j3)("Unsupported") = True
                        UnsupportedFlagChanged = True
                    End If

                Else

                    If CBool(deviceListDataSet.Tables("Devices").Rows(j3)("Unsupported")) Then
                        deviceListDataSet.Tables("Devices").Rows(j3)("Unsupported") = False
                        UnsupportedFlagChanged = True
                    End If

                End If

            End If

        Next
        If UnsupportedFlagChanged Then
            SaveDevicesXML(AgentProxy)
        End If

        TickCount2 = My.Computer.Clock.TickCount

    End Function

End Class
End Namespace
