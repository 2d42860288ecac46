' Reads and writes device and general database files through a remote database-management
' interface, and builds lists of the device XML files found on disk. A read first tries a cached
' dataset, which is used only when the stored date and the file's own timestamp are equal to the
' second. Otherwise the file is read in full, checked, optionally converted and saved back as the
' cache. A device write resolves its file from a row index into deviceListDataSet, then backs the
' file up, propagates values and may copy the data to the main entry of the same device name. The
' last used device names are kept as client registry settings, and their writes are suppressed
' while _disableSettingWrite is set.
Imports System.IO
Imports System.Runtime.InteropServices
Imports GallaNor
Imports LandaVik
Imports LandaVik.LorneNex
Imports LandaVik.ECTDeviceFunctions
Imports LandaVik.FileModule
Imports LandaVik.RegistryUtilityModule
Imports LandaVik.StringModule
Imports LandaVik.VersionModule
Imports IxneLor
Imports IxneLor.CustomInputBoxModule
Imports Remotable32AgentInterface
Imports RemoteDatabaseHelpers
Imports RemoteDeviceManagementInterface

Namespace ECTDbClassLibrary
<ComVisible(False)> Partial Public Class JalvaNo : Implements IDisposable
    ''' <summary>
    ''' Device list shared by the index-based methods below: its "Devices" table is read by row
    ''' index, and its "DeviceName" and "Main" columns decide which other entry receives a copy of a
    ''' written dataset.
    ''' </summary>
    Public deviceListDataSet As Data.DataSet
    ''' <summary>
    ''' Disposal flag for the IDisposable implementation; the constructor starts it at False.
    ''' </summary>
    Protected disposed As Boolean
    ''' <summary>
    ''' When True, the two Memorizza… methods skip every registry write; the constructor starts it
    ''' at False.
    ''' </summary>
    Private _disableSettingWrite As Boolean

    Private ReadOnly _installDirectory As String
    Private _deviceDatabasePath As String
    Private _deviceXmlPath As String

    ''' <summary>
    ''' Fixes the install directory once at construction, which is why that field can be ReadOnly,
    ''' and starts with registry writes enabled.
    ''' </summary>
    Public Sub New()
        disposed = False
        _disableSettingWrite = False
        _installDirectory = Folders.GET_Directory_Installation_ECT("")
    End Sub

#Region "Funzioni di I/O dati persistenti su database"

    ''' <summary>
    ''' Fills thisFileList with one entry per subdirectory of directoryBasePath whose upper-cased
    ''' extension equals subDirExt, so subDirExt must be upper case and include the leading dot.
    ''' Entries start at index 1 and slot 0 stays unused, so on return UBound(thisFileList) equals
    ''' the number of entries found and a missing directory gives an array of bound 0.
    ''' </summary>
    Private Sub GetDeviceFileList(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal MyRemot32AgentInterfaceObj As IRemotable32AgentInterface, ByVal alterParam As AlterDeviceEnum, ByVal directoryBasePath As String, ByVal subDirExt As String, ByRef thisFileList() As FileListType) 'SERVE!!!

        Dim myFilename As String
        Dim myCompleteName As String
        Dim CompleteDirName As String
        Dim actualIndex As Integer
        Dim estensionefile As String
        Dim current_device_fileDate As Date
        Dim leggiSignature As Boolean

        myFilename = ""
        myCompleteName = ""
        CompleteDirName = ""
        actualIndex = 0
        estensionefile = ".XML"

        ' Starts with room for 200 entries; the array grows in steps of 200 and is trimmed to the
        ' real count at the end.
        ReDim thisFileList(200)

        If Not Directory.Exists(directoryBasePath) Then
            ReDim thisFileList(0)
        Else
            For Each currentCabinet As String In My.Computer.FileSystem.GetDirectories(directoryBasePath)

                ' DirectoryInfo.Extension includes the dot, so a folder "DEV1.CAB" matches only if
                ' subDirExt is ".CAB"; the folder name without extension becomes the expected base
                ' file name, for example "DEV1.CAB\DEV1.XML".
                If UCase(My.Computer.FileSystem.GetDirectoryInfo(currentCabinet).Extension) = subDirExt Then
                    CompleteDirName = currentCabinet
                    myFilename = GetFileNameWithoutExtension_WithEmptyStringCheck(CompleteDirName)
                    myCompleteName = CompleteDirName & "\" & myFilename & estensionefile

                    leggiSignature = False
                    Dim subDirFileCount As Integer = 0
                    ' Counts variant files named like "DEV1.*.XML"; if the listing throws, the
                    ' count stays 0 and the folder is handled as if it had no variants.
                    Try
                        subDirFileCount = My.Computer.FileSystem.GetFiles(
                        CompleteDirName, FileIO.SearchOption.SearchTopLevelOnly,
                        myFilename & ".*" & estensionefile).Count

                    Catch ex As Exception
                    End Try

                    ' When at least one variant file exists, the folder is listed without the size
                    ' and table checks applied in the other branch.
                    If subDirFileCount > 0 Then
                        'Verifichiamo l'esistenza del file di base, che necessariamente e' anche quello di DEFAULT
                        If File.Exists(myCompleteName) Then
                        End If
                        leggiSignature = True
                    Else
                        ' With no variants, a missing base XML file gets one attempt at being
                        ' produced by conversion before the checks below.
                        If Not File.Exists(myCompleteName) Then

                            TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste(MyRemotableDatabaseManagementInterfaceObj, MyRemot32AgentInterfaceObj, myCompleteName)
                        End If

                        If File.Exists(myCompleteName) Then
                            ' A zero-length file is deleted outright, and files under 20000 bytes
                            ' are opened and deleted if they lack a "CAN_Id" table or if reading
                            ' them throws; files of 20000 bytes or more are kept without being
                            ' opened.
                            If FileLen(myCompleteName) = 0 Then
                                File_SafeDelete(myCompleteName)
                            ElseIf FileLen(myCompleteName) < 20000 Then
                                Try
                                    Dim appoggioDs As New Data.DataSet()
                                    Dim isLocked As Boolean
                                    Dim databaseIsEncrypted As Boolean
                                    Dim databaseIsPasswordProtected As Boolean
                                    If MyRead_GENERAL_MACRO(
                                        MyRemotableDatabaseManagementInterfaceObj,
                                        DatabaseTypeEnum.DEVICE_TYPE, alterParam,
                                        appoggioDs, myCompleteName,
                                        isLocked, databaseIsEncrypted, databaseIsPasswordProtected) Then
                                        If Not appoggioDs.Tables.Contains("CAN_Id") Then
                                            File_SafeDelete(myCompleteName)
                                        End If
                                    End If
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                                    File_SafeDelete(myCompleteName)
                                End Try
                            End If
                        End If
                        ' The folder is listed only if its base file survived the checks above,
                        ' and only then is its timestamp taken.
                        leggiSignature = (File.Exists(myCompleteName))
                        If leggiSignature Then
                            current_device_fileDate = FileDateTime(myCompleteName)
                        End If
                    End If

                    If leggiSignature Then
                        actualIndex += 1
                        ' Grows the array when the next slot would pass the upper bound; for
                        ' example the 201st entry finds UBound 200, so the bound becomes 400.
                        If actualIndex > UBound(thisFileList) Then
                            ReDim Preserve thisFileList(UBound(thisFileList) + 200)
                        End If
                        thisFileList(actualIndex).Name = myFilename
                        thisFileList(actualIndex).CompleteName = myCompleteName
                        thisFileList(actualIndex).FileDate = current_device_fileDate
                        thisFileList(actualIndex).ELFESTName = ""
                    End If
                End If
            Next
        End If
        ' Trims the array to actualIndex, so unused slots past the last entry are dropped; when
        ' nothing was found it leaves a single empty slot 0.
        ReDim Preserve thisFileList(actualIndex)

    End Sub
    ''' <summary>
    ''' Appends to thisFileList, without clearing it, one record per file in directoryBasePath that
    ''' matches "deviceName.*.XML"; subdirectories are not searched.
    ''' </summary>
    Private Sub ListDeviceFiles(ByVal directoryBasePath As String, ByVal deviceName As String, ByRef thisFileList As List(Of FileListType))
        Dim myFilename As String
        Dim myCompleteName As String
        Dim estensionefile As String
        Dim filenameextension As String()
        myFilename = ""
        myCompleteName = ""
        estensionefile = ".XML"

        For Each currentDeviceFileCompleteName As String In My.Computer.FileSystem.GetFiles(directoryBasePath, FileIO.SearchOption.SearchTopLevelOnly, New String() {deviceName & ".*" & estensionefile})

            Dim deviceFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(currentDeviceFileCompleteName)
            ' Strips only the last extension, so "DEV1.V2.XML" gives the name "DEV1.V2".
            myFilename = deviceFileInfo.Name.Substring(0, deviceFileInfo.Name.Length - deviceFileInfo.Extension.Length)
            myCompleteName = deviceFileInfo.FullName

            Dim newFileRecord As FileListType = New FileListType()
            newFileRecord.Name = myFilename
            newFileRecord.CompleteName = myCompleteName
            newFileRecord.FileDate = deviceFileInfo.LastWriteTime
            ' The text after the first dot becomes ELFESTName: "DEV1.V2" gives "V2" and
            ' "DEV1.V2.1" gives "V2.1"; the search pattern guarantees the name contains at least
            ' one dot.
            filenameextension = myFilename.Split(CType(".", Char))
            If (filenameextension.Length >= 1) Then
                newFileRecord.ELFESTName = myFilename.Substring(filenameextension(0).Length + 1, myFilename.Length - filenameextension(0).Length - 1)
            End If
            newFileRecord.VirtualDeviceWithNameSameAsFamilyNameButDoesNotExistOnFileSystem = False
            thisFileList.Add(newFileRecord)
        Next
    End Sub

    ''' <summary>
    ''' Returns the stored "LastUsedDeviceName" client setting, giving "" when the value is Nothing
    ''' or the lookup throws, so callers never receive Nothing.
    ''' </summary>
    Public Function LeggiDeviceBaseDaRegistro_WITHMultiDeviceID() As String
        LeggiDeviceBaseDaRegistro_WITHMultiDeviceID = ""
        Try

            LeggiDeviceBaseDaRegistro_WITHMultiDeviceID = CStr(GetECTClientSettingRegistryValue(False, "LastUsedDeviceName", ""))
            If LeggiDeviceBaseDaRegistro_WITHMultiDeviceID Is Nothing Then
                LeggiDeviceBaseDaRegistro_WITHMultiDeviceID = ""
            End If
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            If LeggiDeviceBaseDaRegistro_WITHMultiDeviceID Is Nothing Then
                LeggiDeviceBaseDaRegistro_WITHMultiDeviceID = ""
            End If
        End Try
    End Function

    ''' <summary>
    ''' Stores DeviceKey as "LastUsedDeviceName" unless DeviceKey is empty or writes are disabled;
    ''' the write is skipped when the stored value already matches ignoring case, so "dev1" does not
    ''' overwrite "DEV1".
    ''' </summary>
    Public Sub MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(ByVal DeviceKey As String)
        If Not DeviceKey = "" Then
            If Not _disableSettingWrite Then
                Dim myDefDevice As String = CStr(GetECTClientSettingRegistryValue(False, "LastUsedDeviceName", ""))
                ' In Visual Basic a string compared with Nothing this way is also True for "", so
                ' an empty stored value is overwritten as well.
                If myDefDevice = Nothing Then
                    SetECTClientSettingRegistryValue("LastUsedDeviceName", DeviceKey)
                Else
                    If Not myDefDevice.ToUpper() = DeviceKey.ToUpper() Then
                        SetECTClientSettingRegistryValue("LastUsedDeviceName", DeviceKey)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the base-name reader but for the "LastUsedDeviceFullName" setting; it
    ''' returns "" on Nothing or on any exception.
    ''' </summary>
    Public Function LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId() As String
        LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId = ""
        Try

            LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId = CStr(GetECTClientSettingRegistryValue(False, "LastUsedDeviceFullName", ""))
            If LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId Is Nothing Then
                LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId = ""
            End If
        Catch ex As Exception
            If LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId Is Nothing Then
                LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId = ""
            End If
        End Try
    End Function

    ''' <summary>
    ''' Stores the full name, usually the file name without extension, under
    ''' "LastUsedDeviceFullName" with the same empty-key, disabled-write and case-insensitive
    ''' equality guards as the base-name setter.
    ''' </summary>
    Public Sub MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(ByVal DeviceKeyAndELF As String)
        If Not DeviceKeyAndELF = "" Then
            If Not _disableSettingWrite Then
                Dim myDefDevice As String = CStr(GetECTClientSettingRegistryValue(False, "LastUsedDeviceFullName", ""))
                If myDefDevice = Nothing Then
                    SetECTClientSettingRegistryValue("LastUsedDeviceFullName", DeviceKeyAndELF)
                Else
                    If Not myDefDevice.ToUpper() = DeviceKeyAndELF.ToUpper() Then
                        SetECTClientSettingRegistryValue("LastUsedDeviceFullName", DeviceKeyAndELF)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes databaseDataset to the device file at row IndiceDevice of the device list and returns
    ''' True only if that main write succeeds. An encrypted device or a missing file returns False
    ''' before any write. After a successful write it runs the backup, propagation and cleanup steps
    ''' below.
    ''' </summary>
    Public Function MyWrite_DEVICE_MACRO(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface,
                                     ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface,
                                     ByVal databaseDataset As Data.DataSet,
                                     ByVal IndiceDevice As Integer,
                                     ByVal VerificaformaleCampirichiesta As Boolean, ByVal doProtect As Boolean, ByVal passwordToProtect As String,
                                     ByRef isLocked As Boolean, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean 'SERVE!!!

        Dim ReturnValue As Boolean
        Dim isEncrypted As Boolean
        Dim writeAddR As Boolean
        Dim filenameInForm As String

        ReturnValue = False
        writeAddR = False
        isEncrypted = False
        ' The encryption flag comes from the device list entry, not from the file, and an
        ' encrypted device is never written by this method.
        GetDevice_IsEncrypted(IndiceDevice, isEncrypted, writeAddR)
        If isEncrypted Then
            Return False
        End If
        filenameInForm = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(IndiceDevice)
        ' The multi-device suffix is removed so that entries sharing one file all write to the
        ' same physical path.
        filenameInForm = CleanMultiDeviceSuffix(filenameInForm)
        'esce se il device non esiste sul disco
        If Not File.Exists(filenameInForm) Then
            Return False
        End If
        ReturnValue = RemoteDatabaseTransfer.WriteDatabaseMacro(MyRemotableDatabaseManagementInterfaceObj,
                                            filenameInForm, CInt(DatabaseTypeEnum.DEVICE_TYPE), databaseDataset,
                                            CleanMultiDeviceSuffix(GetDevice_BaseName_FromDeviceIndex(IndiceDevice)),
                                            isEncrypted, VerificaformaleCampirichiesta, doProtect, passwordToProtect,
                                            isLocked, databaseIsEncrypted, databaseIsPasswordProtected)
        If ReturnValue Then
            ' The version passed to the backup comes from row 0 of a "Version" table; if that
            ' table or row is absent, a default ECTVersion is used.
            Dim databaseVersion As ECTVersion = New ECTVersion()
            If databaseDataset.Tables.Contains("Version") Then
                If databaseDataset.Tables("Version").Rows.Count > 0 Then
                    databaseVersion.Major = CInt(databaseDataset.Tables("Version").Rows(0)("Major"))
                    databaseVersion.Minor = CInt(databaseDataset.Tables("Version").Rows(0)("Minor"))
                    databaseVersion.Build = CInt(databaseDataset.Tables("Version").Rows(0)("Build"))
                    databaseVersion.Revision = CInt(databaseDataset.Tables("Version").Rows(0)("Revision"))
                End If
            End If
            BackupToBeautyMirror(
                MyRemotableDatabaseManagementInterfaceObj, AlterDeviceEnum.DO_NOT_ALTER_DEVICE,
                filenameInForm, databaseVersion, True)
            PropagateMainDeviceValues(filenameInForm, MyRemotableDatabaseManagementInterfaceObj)

            ' When the full-form path differs from the base-form path, a leftover base-form file
            ' is deleted after writing the full-form file, so one device does not keep two files.
            If GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(IndiceDevice) <> GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(IndiceDevice) Then
                If File.Exists(GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(IndiceDevice)) Then
                    File_SafeDelete(GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(IndiceDevice))
                End If
            Else
                ' When both forms are the same path and this entry is not the main one, the same
                ' dataset is also written to the first other row with the same DeviceName that is
                ' marked Main. That copy is written unprotected with an empty password, and its
                ' result does not change the return value.
                If (Not CType(deviceListDataSet.Tables("Devices").Rows(IndiceDevice)("Main"), Boolean)) Then
                    For di = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                        If StringaNonNull(deviceListDataSet.Tables("Devices").Rows(di), "DeviceName") = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName") AndAlso
                            di <> IndiceDevice AndAlso CType(deviceListDataSet.Tables("Devices").Rows(di)("Main"), Boolean) Then
                            Dim isEncrypted1 = False
                            Dim writeAddr1 = False
                            GetDevice_IsEncrypted(di, isEncrypted1, writeAddr1)

                            RemoteDatabaseTransfer.WriteDatabaseMacro(MyRemotableDatabaseManagementInterfaceObj,
                                                        CleanMultiDeviceSuffix(GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(di)),
                                                        CInt(DatabaseTypeEnum.DEVICE_TYPE), databaseDataset,
                                                        CleanMultiDeviceSuffix(GetDevice_BaseName_FromDeviceIndex(di)),
                                                        isEncrypted1, VerificaformaleCampirichiesta, False, "",
                                                        isLocked, False, False)
                            Exit For
                        End If
                    Next

                End If
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads a device database into databaseDataset and returns whether it was read. Unless
    ''' doUnprotect is set, the cache is used when its stored date matches the file time, and the
    ''' file is read in full otherwise. With doUnprotect the user is asked for a password until the
    ''' file opens or they cancel, and the unprotected data is then written back. The device list's
    ''' encryption flags are updated when the file reports otherwise.
    ''' </summary>
    Public Function MyRead_DEVICE_MACRO(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface,
                                        ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface,
                                        ByVal AlterParameter As AlterDeviceEnum,
                                        ByRef databaseDataset As Data.DataSet,
                                        ByVal original_DatabaseFullName As String,
                                        ByRef IsLocked As Boolean,
                                        ByRef signatureExists As Boolean,
                                        ByRef signatureIsOk As Boolean,
                                        ByRef signatureValue As String,
                                        ByVal recordDeviceNameInWindowsRegistryAsDefaultDeviceName As Boolean,
                                        ByRef databaseIsEncrypted As Boolean,
                                        ByRef databaseIsPasswordProtected As Boolean, ByVal doUnprotect As Boolean,
                                        Optional ByVal doRecordDataset As Boolean = True) As Boolean 'SERVE

        Dim ReadFromPc As Boolean
        Dim ReadFromMck As Boolean
        Dim filenameInForm = ""
        Dim password As String = ""
        Dim datetime_onmck As Date

        ' An empty name returns False at once, before any registry or device-list change.
        If original_DatabaseFullName = "" Then
            Return False
        End If
        Dim isEncrypted As Boolean
        Dim writeAddr As Boolean
        filenameInForm = CleanMultiDeviceSuffix(original_DatabaseFullName)
        Dim flashNeedsToBeUpdated As Boolean = False
        'Try quickly to get the database modification time or the last time the info was got
        Dim filenameinformFSTime, _filenameinbaseFSTime As Date
        Dim isFSInfoSynchr As Boolean = False
        ' The device list's flags are read here so that they can be compared with what the file
        ' reports further down.
        GetDevice_IsEncrypted(filenameInForm, isEncrypted, writeAddr)
        databaseIsPasswordProtected = False
        databaseIsEncrypted = False
        Dim isReadFromDatabase As Boolean = False
        Dim isDatabaseUpToDate As Boolean = False
        ' A non-short-circuit And is used, so both dates are always fetched; the cache counts as
        ' current only when both lookups succeed and the two dates differ by 0 whole seconds.
        If RemoteDatabaseTransfer.ReadStoredDatabaseDate(MyRemotableDatabaseManagementInterfaceObj, filenameInForm, filenameinformFSTime) And
        RemoteDatabaseTransfer.TryGetFileDateTime(filenameInForm, _filenameinbaseFSTime) Then
            isFSInfoSynchr = True
        End If
        If isFSInfoSynchr Then
            Try
                If DateDiff(DateInterval.Second, filenameinformFSTime, _filenameinbaseFSTime) = 0 Then
                    isDatabaseUpToDate = True
                End If
            Catch ex As Exception
            End Try
        End If
        ' The cache is skipped when unprotecting, because the password prompt and the write-back
        ' after it only run on a full read.
        If isDatabaseUpToDate And Not doUnprotect Then
            If RemoteDatabaseTransfer.LoadDataset(MyRemotableDatabaseManagementInterfaceObj,
                        filenameInForm, CInt(DatabaseTypeEnum.DEVICE_TYPE), databaseDataset, filenameinformFSTime,
                        signatureExists, signatureIsOk, signatureValue, databaseIsEncrypted, databaseIsPasswordProtected) Then
                isReadFromDatabase = True
                ReadFromPc = True
            End If
        End If

        password = ""
        ReadFromMck = False
        If Not isReadFromDatabase Then
            ' The loop repeats only while unprotecting and the read still reports password
            ' protection, for example after a wrong password, so the prompt appears again showing
            ' the last typed value; without doUnprotect it runs once.
            Do
                If doUnprotect Then
                    Dim frm As FrmCustomInputBox, isCancelPressed As Boolean
                    Dim appoggioval As FrmCustomInputBox_var_type = New FrmCustomInputBox_var_type()
                    appoggioval.promptMessage = "Password:"
                    appoggioval.title = "Password"
                    appoggioval.defaultValue = password
                    appoggioval.defaultLength = Len(password)
                    appoggioval.cancel = False
                    appoggioval.multiline = False
                    appoggioval.passwordMode = True
                    frm = New FrmCustomInputBox() With {
                        .frmCustomInputBox_var = appoggioval
                    }
                    Dim multipliers As Single = TorriRix.ScreenInfo.GetScreenBasedMultiplier(frm)
                    frm.CaricoValori(Nothing, "", multipliers)
                    frm.ShowDialog()
                    password = RTrim(frm.frmCustomInputBox_var.resultValue)
                    isCancelPressed = frm.frmCustomInputBox_var.cancel
                    frm.Dispose()
                    ' Cancelling returns False immediately, leaving the device list, the cache and
                    ' the registry settings unchanged.
                    If isCancelPressed Then
                        Return False
                    End If
                End If
                ReadFromPc = RemoteDatabaseTransfer.ReadDatabaseMacro(
                MyRemotableDatabaseManagementInterfaceObj,
                filenameInForm, CInt(DatabaseTypeEnum.DEVICE_TYPE), databaseDataset, datetime_onmck, IsLocked, signatureExists, signatureIsOk, signatureValue, databaseIsEncrypted, databaseIsPasswordProtected, doUnprotect, password)

            Loop While doUnprotect And databaseIsPasswordProtected
            ' A successful unprotecting read marks the file to be written back and the device list
            ' to be saved.
            If doUnprotect And ReadFromPc Then
                ReadFromMck = True
                flashNeedsToBeUpdated = True
            End If

            If ReadFromPc Then
                Try
                    Dim memoryMapChanged As Boolean = False
                    ' The memory map check runs on every full read; if it throws, the read counts
                    ' as failed and the dataset is neither converted nor cached.
                    ZenbeDor.VerificaMemoryMap(databaseDataset, memoryMapChanged)
                Catch ex As Exception
                    ReadFromPc = False
                End Try
            End If

            If ReadFromPc Then
                ' These three tables are made case-insensitive so that later lookups on them do
                ' not depend on letter case.
                If databaseDataset.Tables.Contains("CalibrationScalings") Then
                    If databaseDataset.Tables("CalibrationScalings").CaseSensitive Then
                        databaseDataset.Tables("CalibrationScalings").CaseSensitive = False
                    End If
                End If
                If databaseDataset.Tables.Contains("Groups") Then
                    If databaseDataset.Tables("Groups").CaseSensitive Then
                        databaseDataset.Tables("Groups").CaseSensitive = False
                    End If
                End If
                If databaseDataset.Tables.Contains("Increments") Then
                    If databaseDataset.Tables("Increments").CaseSensitive Then
                        databaseDataset.Tables("Increments").CaseSensitive = False
                    End If
                End If
            End If
            If ReadFromPc Then
                ' Conversion formulas are applied only for ALTER_DEVICE and before saving to the
                ' cache, so the cached copy already holds converted values.
                If AlterParameter = AlterDeviceEnum.ALTER_DEVICE Then
                    ApplyConversionFormulas(databaseDataset, MyRemotableDatabaseManagementInterfaceObj, AlterParameter)
                End If
                If doRecordDataset Then
                    ' The cache is saved with datetime_onmck from this read, and the timestamp
                    ' check above compares later reads against it.
                    RemoteDatabaseTransfer.SaveDataset(MyRemotableDatabaseManagementInterfaceObj,
                        filenameInForm, CInt(DatabaseTypeEnum.DEVICE_TYPE), databaseDataset, datetime_onmck, True, False,
                        signatureExists, signatureIsOk, signatureValue, databaseIsEncrypted, databaseIsPasswordProtected)
                End If
            End If
        End If

        ' If the file's reported encryption or password state differs from the device list's
        ' flags, the list entry is updated and marked for saving; this runs after a cached read as
        ' well as after a full read.
        If Not databaseIsEncrypted = isEncrypted Or
        Not databaseIsPasswordProtected = writeAddr Then
            Dim devicekeyindex As Integer = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(filenameInForm)
            SetdatabaseIsEncrypted(devicekeyindex, databaseIsEncrypted, databaseIsPasswordProtected)
            flashNeedsToBeUpdated = True
        End If

        'quando si deve aggiornare le flash esistenti o il file degli encrypted, il database principale deve essere aggiornato
        'prima del sincronismo dei file
        If flashNeedsToBeUpdated Then
            ' The device list is saved before any file is written back, following the order
            ' required by the comment above.
            SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
        End If
        If ReadFromMck Then
            ' Writes the just-unprotected dataset back to the same file with protection off and an
            ' empty password, so the file on disk is no longer password-protected.
            RemoteDatabaseTransfer.WriteDatabaseMacroDirect(MyRemotableDatabaseManagementInterfaceObj,
                                    filenameInForm, CInt(DatabaseTypeEnum.DEVICE_TYPE), databaseDataset,
                                    True, False, "",
                                    IsLocked, signatureValue, databaseIsEncrypted, databaseIsPasswordProtected)
        End If
        ' Runs whatever the read result: the device key in multi-ID form is stored as the base
        ' name, and the file name without extension as the full name.
        If recordDeviceNameInWindowsRegistryAsDefaultDeviceName Then
            Dim deviceName As String
            deviceName = GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(original_DatabaseFullName)
            MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(deviceName)
            Dim deviceName_1 As String
            deviceName_1 = IO.Path.GetFileNameWithoutExtension(original_DatabaseFullName)
            MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(deviceName_1)
        End If
        Return ReadFromPc
    End Function

    ''' <summary>
    ''' Generic read for any DatabaseType that uses the same cache-then-full-read rule as the device
    ''' reader but has no password prompt. After a full read it always re-records the cache, and it
    ''' returns True when either path produced a dataset. IsLocked is set only by the full read.
    ''' </summary>
    Public Function MyRead_GENERAL_MACRO(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface,
                                         ByVal DatabaseType As Integer,
                                         ByVal AlterParameter As Integer,
                                         ByRef databaseDataset As Data.DataSet,
                                         ByVal in_databaseFullName As String,
                                         ByRef IsLocked As Boolean,
                                         ByRef databaseIsEncrypted As Boolean,
                                         ByRef databaseIsPasswordProtected As Boolean) As Boolean

        Dim ReturnValue As Boolean
        Dim ReadFromPc As Boolean

        Dim datetime_onmck As Date
        Dim databaseFullName = CleanMultiDeviceSuffix(in_databaseFullName)

        ReturnValue = False
        ReadFromPc = False

        'Try quickly to get the database modification time or the last time the info was got
        Dim filenameFSTime, filenamenameFSTime As Date
        Dim isFSInfoSynchronized = False
        Dim isDatabaseUpToDate = False

        ' Both dates are fetched because of the non-short-circuit And; the cache is used only when
        ' both lookups succeed and their seconds match exactly.
        If RemoteDatabaseTransfer.ReadStoredDatabaseDate(MyRemotableDatabaseManagementInterfaceObj, databaseFullName, filenameFSTime) And
        RemoteDatabaseTransfer.TryGetFileDateTime(databaseFullName, filenamenameFSTime) Then
            isFSInfoSynchronized = True
        End If
        If isFSInfoSynchronized Then
            Try
                If DateDiff(DateInterval.Second, filenameFSTime, filenamenameFSTime) = 0 Then
                    isDatabaseUpToDate = True
                End If
            Catch ex As Exception
            End Try
        End If
        If isDatabaseUpToDate Then
            Dim signatureExs As Boolean = False, signatureIsOk As Boolean = False, signatureValue As String = ""
            If RemoteDatabaseTransfer.LoadDataset(MyRemotableDatabaseManagementInterfaceObj,
                            databaseFullName, (DatabaseType), databaseDataset, datetime_onmck, signatureExs, signatureIsOk, signatureValue, databaseIsEncrypted, databaseIsPasswordProtected) Then ReturnValue = True : ReadFromPc = True
        End If
        If Not ReadFromPc Then
            ' The full read passes no signature or password and does not unprotect, so a protected
            ' file is read only as far as the remote read allows.
            ReadFromPc = RemoteDatabaseTransfer.ReadDatabaseMacro(
                MyRemotableDatabaseManagementInterfaceObj, databaseFullName,
                DatabaseType, databaseDataset, datetime_onmck, IsLocked, False, False, "", databaseIsEncrypted, databaseIsPasswordProtected, False, "")

            If ReadFromPc Then
                ' Conversion runs only when both conditions hold, a device-type database and
                ' ALTER_DEVICE; other database types are cached unchanged.
                If DatabaseType = DatabaseTypeEnum.DEVICE_TYPE And AlterParameter = AlterDeviceEnum.ALTER_DEVICE Then
                    ApplyConversionFormulas(databaseDataset, MyRemotableDatabaseManagementInterfaceObj, CType(AlterParameter, AlterDeviceEnum))
                End If

                Dim signatureExs As Boolean = False, signatureIsOk As Boolean = False, signatureValue As String = ""
                RemoteDatabaseTransfer.SaveDataset(
                    MyRemotableDatabaseManagementInterfaceObj,
                    databaseFullName, DatabaseType, databaseDataset, datetime_onmck, True, False, signatureExs, signatureIsOk, signatureValue,
                                       databaseIsEncrypted, databaseIsPasswordProtected)
                ReturnValue = True
            End If

        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Writes a non-device database with no base name, no field check, no protection and no
    ''' password. It returns the remote write's result, and the encryption and protection flags it
    ''' reports are not passed back.
    ''' </summary>
    Public Function MyWrite_GENERAL_MACRO(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface,
                                          ByVal databaseDataset As Data.DataSet,
                                          ByVal databaseType As LorneNex.DatabaseTypeEnum,
                                          ByVal databaseFullName As String,
                                          ByRef isLocked As Boolean) As Boolean 'SERVE
        Dim ReturnValue As Boolean
        ReturnValue = False
        Dim isDatabaseEncrypted As Boolean = False
        Dim isDatabasePasswordProtected As Boolean = False
        If RemoteDatabaseTransfer.WriteDatabaseMacro(MyRemotableDatabaseManagementInterfaceObj,
                               databaseFullName, CInt(databaseType), databaseDataset,
                               "", False, False, False, "", isLocked, isDatabaseEncrypted, isDatabasePasswordProtected) Then
            ReturnValue = True
        End If
        Return ReturnValue
    End Function

#End Region

    ''' <summary>
    ''' Passes its arguments straight to the remote direct write for a device-type database and
    ''' returns that call's result; unlike MyWrite_DEVICE_MACRO it does not check for an existing
    ''' file and does no backup, propagation or cleanup.
    ''' </summary>
    Public Function MyWrite_DEVICE_MACRO_DIRECT(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal db As Data.DataSet,
               ByVal deviceDatabaseFullName As String,
               ByVal isDeclaredAsEncrypted As Boolean,
               ByRef IsLocked As Boolean, Optional ByRef signatureValue As String = "",
               Optional ByVal mustSpecifyPassword As Boolean = False, Optional ByVal predefinedPassword As String = "",
               Optional ByRef isActuallyEcncrypted As Boolean = False, Optional ByRef isPasswordProtected As Boolean = False) As Boolean
        Dim ReturnValue As Boolean = False

        If RemoteDatabaseTransfer.WriteDatabaseMacroDirect(MyRemotableDatabaseManagementInterfaceObj,
                                       deviceDatabaseFullName, CInt(DatabaseTypeEnum.DEVICE_TYPE), db,
                                       isDeclaredAsEncrypted, IsLocked, signatureValue,
                                       mustSpecifyPassword, predefinedPassword, isActuallyEcncrypted, isPasswordProtected) Then
            ReturnValue = True
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns through firstindex and lastindex the first and last row of the first unbroken run of
    ''' ExpandedDt rows whose DeviceName matches devicekey, with the suffix removed and ignoring
    ''' case, and whose ChildrenCount is negative. For example, if rows 3, 4 and 5 match and row 6
    ''' does not, the result is 3 and 5, and any later matches are ignored. With no match both stay
    ''' -1.
    ''' </summary>
    Public Sub GetIndexRangeOdDeviceKeyInExpandedList(ByVal ExpandedDt As Data.DataTable, ByVal devicekey As String, ByRef firstindex As Integer, ByRef lastindex As Integer)
        firstindex = -1
        lastindex = -1
        ' The key is normalised once here, the same way each row's name is normalised, so the
        ' multi-device suffix and letter case do not affect the comparison.
        devicekey = CleanMultiDeviceSuffix(devicekey).ToUpper
        Dim isGotDevicekeyNode As Boolean = False
        For di = 0 To ExpandedDt.Rows.Count - 1
            Dim currentDeviceKey As String = CleanMultiDeviceSuffix(CStr(ExpandedDt.Rows(di)("DeviceName"))).ToUpper
            Dim numofchildren As Integer = CInt(ExpandedDt.Rows(di)("ChildrenCount"))
            ' Only rows with a negative ChildrenCount can match, so a row with the same name and a
            ' count of 0 or more ends a run like any other row.
            If currentDeviceKey.ToUpper = devicekey And numofchildren < 0 Then
                isGotDevicekeyNode = True
                If firstindex = -1 Then firstindex = di
                lastindex = di
            ElseIf isGotDevicekeyNode Then
                Exit For
            End If
        Next
    End Sub


End Class
End Namespace
