' Reads and updates the shared deviceListDataSet, whose Devices table rows carry flags such as
' Encrypted, CP, MultiDevice, Main and ChildrenCount, and turns a device name given in any form
' into concrete XML file paths. The path helpers split a file name at its dots into a base name
' and an uppercased dotted suffix, and insert or replace a '#'-prefixed multi-device id between
' them. UpdateElementInDeviceList reloads the table from disk before patching rows, and the update
' and propagation routines end by calling SaveDevicesXML, which writes the list to both the DLIX
' path and the XML path. Backup routines copy device XML into XMLBeautyMirror subfolders named
' Major.Minor. Grid helpers map the active or chosen grid row back to a Devices row index through
' its DeviceIndexColumn.
Imports System.ServiceProcess
Imports System.Windows.Forms
Imports ECTDbClassLibrary
Imports System.IO
Imports System.Xml
Imports System.Data
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports GallaNor.CommonModuleAC
Imports IxneLor
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface
Imports AlreTec.XMLClass
Imports LandaVik
Imports LandaVik.RegistryUtilityModule
Imports LandaVik.VersionModule

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

#Region "DEVICE DATABASE MANIPULATION"
#Region "BASE AND IMMAGINARY DEVICE MANIPULATION"

    ''' <summary>
    ''' Reads the Encrypted and CP flags of the row at the given position straight from the table;
    ''' an index outside the table throws, unlike the name-based overload.
    ''' </summary>
    Public Sub GetDevice_IsEncrypted(ByVal deviceIndex As Integer, ByRef databaseIsEncrypted As Boolean, ByRef DICP As Boolean)
        databaseIsEncrypted = deviceListDataSet.Tables("Devices").Rows(deviceIndex)("Encrypted")
        DICP = deviceListDataSet.Tables("Devices").Rows(deviceIndex)("CP")
    End Sub

    ''' <summary>
    ''' Resolves any form of device name to a row index first; when no row matches, both outputs are
    ''' set to False instead of throwing.
    ''' </summary>
    Public Sub GetDevice_IsEncrypted(ByVal databaseFullName As String, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean)
        Dim indiceDevice As Integer = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(databaseFullName)
        If indiceDevice >= 0 Then
            databaseIsEncrypted = deviceListDataSet.Tables("Devices").Rows(indiceDevice)("Encrypted")
            databaseIsPasswordProtected = deviceListDataSet.Tables("Devices").Rows(indiceDevice)("CP")
        Else
            databaseIsEncrypted = False
            databaseIsPasswordProtected = False
        End If
    End Sub

    ''' <summary>
    ''' Writes both flags into the in-memory row only; nothing reaches disk until SaveDevicesXML
    ''' runs.
    ''' </summary>
    Public Sub SetdatabaseIsEncrypted(ByVal deviceIndex As Integer, ByVal databaseIsEncrypted As Boolean, ByVal databaseIspasswordProtected As Boolean)
        deviceListDataSet.Tables("Devices").Rows(deviceIndex)("Encrypted") = databaseIsEncrypted
        deviceListDataSet.Tables("Devices").Rows(deviceIndex)("CP") = databaseIspasswordProtected
    End Sub

    ''' <summary>
    ''' Returns the multi-device id that follows '#' in the file name, without the '#', or an empty
    ''' string when there is none. Example: 'C:\D\ABC#0x1A.elf.xml' loses its extension to give
    ''' 'ABC#0x1A.elf', the part before the first dot is kept and uppercased as 'ABC#0X1A', '#0x' is
    ''' found at index 3 and the result is '0X1A'.
    ''' </summary>
    Public Function ExtractMultiDeviceID(ByVal deviceIDInanyForm As String) As String
        Dim deviceBaseNameWithELF As String
        Dim puredevicename As String = "", indexpointid As Integer
        Dim mygroup() As String
        If deviceIDInanyForm.Trim() = "" Then Return puredevicename
        deviceBaseNameWithELF = Path.GetFileNameWithoutExtension(deviceIDInanyForm)
        ' When the name has a non-empty part on both sides of a dot, only the part before the
        ' first dot is searched, so the dotted suffix can never supply the id.
        mygroup = Split(deviceBaseNameWithELF, ".")
        If mygroup.Length > 1 Then
            If mygroup(0).Length > 0 And mygroup(1).Length > 0 Then deviceBaseNameWithELF = mygroup(0).ToUpper()
        End If
        ' The search ignores case and takes the last '#0x'; a match at index 0 is rejected by the
        ' check below, and when a dot was present the result keeps the uppercase applied above.
        indexpointid = deviceBaseNameWithELF.ToLower.LastIndexOf("#0x")
        If indexpointid > 0 And indexpointid < deviceBaseNameWithELF.Length - 1 Then
            puredevicename = deviceBaseNameWithELF.Substring(indexpointid + 1, deviceBaseNameWithELF.Length - (indexpointid + 1))
        End If
        Return puredevicename
    End Function
    ''' <summary>
    ''' Builds a path with '#' and the id placed right after the base name and before any dotted
    ''' suffix. Example, for a cleaned path 'C:\D\ABC.elf.xml' and id '#0x1A': the result is
    ''' 'C:\D\ABC#0x1A.ELF.xml'; the id and the final extension keep their case, while base and
    ''' suffix are uppercased when both exist.
    ''' </summary>
    Public Function InsertMultiDeviceId(ByVal Device_PathAndCompleteName As String, ByVal MultiDeviceid As String) As String
        If Device_PathAndCompleteName.Trim = "" Then Return ""
        Device_PathAndCompleteName = ECTDeviceFunctions.CleanMultiDeviceSuffix(Device_PathAndCompleteName)
        ' Stripping every '#' lets callers pass the id with or without its prefix; an id made only
        ' of '#' characters returns the cleaned path with no id added.
        MultiDeviceid = MultiDeviceid.Replace("#", "")
        If MultiDeviceid = "" Then Return Device_PathAndCompleteName
        Dim npath As String = Path.GetDirectoryName(Device_PathAndCompleteName)
        Dim nfilenameWithOUTExt As String = Path.GetFileNameWithoutExtension(Device_PathAndCompleteName)
        Dim extension As String = Path.GetExtension(Device_PathAndCompleteName)
        Dim nfilename As String = nfilenameWithOUTExt, nsottoext As String = ""
        Dim mygroup() As String = Split(nfilenameWithOUTExt, ".")
        If mygroup.Length > 1 Then
            If mygroup(0).Length > 0 And mygroup(1).Length > 0 Then
                nfilename = mygroup(0).ToUpper
                nsottoext = String.Join(".", mygroup, 1, mygroup.Length - 1).ToUpper
            End If
        End If
        If nsottoext <> "" Then
            Return Path.Combine(npath, nfilename + "#" + MultiDeviceid + "." + nsottoext + extension)
        Else
            Return Path.Combine(npath, nfilename + "#" + MultiDeviceid + extension)
        End If
    End Function
    ''' <summary>
    ''' Maps a grid row back to its Devices row through DeviceIndexColumn; only when that row is
    ''' flagged MultiDevice does the grid's ValueColumn value become the id handed to
    ''' BuildDeviceFilePath.
    ''' </summary>
    Public Function GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ByVal listadevice As DataGridView, ByVal listadeviceindex As Integer) As String
        Dim indicedevice As Integer, ismultidevice As Boolean, multidevideid As String = ""
        indicedevice = listadevice.Rows(listadeviceindex).Cells("DeviceIndexColumn").Value
        ismultidevice = deviceListDataSet.Tables("Devices").Rows(indicedevice)("MultiDevice")
        If ismultidevice Then multidevideid = listadevice.Rows(listadeviceindex).Cells("ValueColumn").Value
        Return BuildDeviceFilePath(indicedevice, multidevideid)
    End Function
    ''' <summary>
    ''' Takes directory and extension from the device's full-form path and, when MultiDeviceId is
    ''' non-empty, uses it as the whole file name in place of the stored one. Example: full path
    ''' 'C:\D\ABC.elf.xml' with id 'x.y' gives 'C:\D\X.Y.xml'; with an empty id it gives
    ''' 'C:\D\ABC.ELF.xml'.
    ''' </summary>
    Private Function BuildDeviceFilePath(ByVal indicedevice As Integer, ByVal MultiDeviceId As String) As String
        Dim npath As String, nfilenameWithOUTExt As String, extension As String
        Dim dfn As String = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indicedevice)
        npath = Path.GetDirectoryName(dfn)
        nfilenameWithOUTExt = Path.GetFileNameWithoutExtension(dfn)
        extension = Path.GetExtension(dfn)
        If MultiDeviceId <> "" Then nfilenameWithOUTExt = MultiDeviceId
        Dim nfilename As String = nfilenameWithOUTExt, nsottoext As String = ""
        Dim mygroup() As String = Split(nfilenameWithOUTExt, ".")
        If mygroup.Length > 1 Then
            If mygroup(0).Length > 0 And mygroup(1).Length > 0 Then
                nfilename = mygroup(0).ToUpper
                nsottoext = String.Join(".", mygroup, 1, mygroup.Length - 1).ToUpper
            End If
        End If
        Dim nbasefilename As String = nfilename
        If nsottoext <> "" Then nbasefilename += "." + nsottoext
        Return Path.Combine(npath, nbasefilename + extension)
    End Function
    ''' <summary>
    ''' Returns the ID column of the row at that position; UpdateElementInDeviceList passes ID
    ''' values back in as row indices, so the two are expected to coincide.
    ''' </summary>
    Public Function GetIdUnicoDaRiga(ByVal IndiceOriginaleDevice As Integer) As Integer
        Return deviceListDataSet.Tables("Devices").Rows(IndiceOriginaleDevice)("ID")
    End Function

    ''' <summary>
    ''' Stops at the first encrypted row; an empty table yields False.
    ''' </summary>
    Public Function ThereAreEncryptedDevices() As Boolean
        For i As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
            If deviceListDataSet.Tables("Devices").Rows(i)("Encrypted") Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same scan as above, over the MultiDevice flag.
    ''' </summary>
    Public Function ThereAreMultiIDDevices() As Boolean
        For i As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
            If deviceListDataSet.Tables("Devices").Rows(i)("MultiDevice") Then Return True
        Next
        Return False
    End Function
#End Region

#Region "ADD REMOVE AND UPDATE DEVICE"

    ''' <summary>
    ''' Update the elements of the device list that match the given device name and ELF name, then save the list.
    ''' </summary>
    Public Sub UpdateElementInDeviceList(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByVal AlterParameter As LorneNex.AlterDeviceEnum, ByVal MyDevice As DataSet, ByVal StandardPureNameWithoutMultiDeviceId As String, ByVal ElfEstName As String, ByVal OscilloScopeEnabled As Boolean)
        ' SaveDevicesXML writes to these two fields, so any save after this call targets the
        ' DEVICE folder of the ECT data directory.
        Dim ectSetupDir As String = Folders.GET_Directory_Data_ECT("")
        Dim deviceDirs As String = ectSetupDir + "\DEVICE\"
        _deviceDatabasePath = deviceDirs + "Device.DLIX"
        _deviceXmlPath = deviceDirs + "Devices.xml"

        ' The whole list is discarded and reloaded from disk, so row indices held from before the
        ' call refer to the reloaded table.
        If deviceListDataSet IsNot Nothing Then
            deviceListDataSet.Dispose()
        End If
        deviceListDataSet = New DataSet
        With deviceListDataSet
            .DataSetName = "DeviceList"
        End With

        'Se non c'è il file DEVICE.DLIX salvato ma solo quello XML ripristina.
        If Not File.Exists(_deviceDatabasePath) AndAlso File.Exists(_deviceXmlPath) Then
            ' A failed restore is ignored; the existence check below then skips the update.
            Try
                File.Copy(_deviceXmlPath, _deviceDatabasePath)
            Catch ex As Exception
            End Try
        End If

        If File.Exists(_deviceDatabasePath) Then
            Dim ENCRYPTED As Boolean = False
            Dim CP As Boolean = False
            Dim databaseAlreadyEncrypted As Boolean = False
            ' When the read does not succeed, no row is patched and nothing is saved.
            If MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 2, AlterParameter, deviceListDataSet, _deviceDatabasePath, ENCRYPTED, CP, databaseAlreadyEncrypted) Then
                ' Quotes are doubled so names containing an apostrophe stay valid in the Select
                ' filter; rows with ChildrenCount above zero are left out, so only leaf rows
                ' matching both names are patched.
                For Each element As DataRow In deviceListDataSet.Tables("Devices").Select("DeviceName = '" & Replace(StandardPureNameWithoutMultiDeviceId, "'", "''") & "' AND ELFName = '" & Replace(ElfEstName, "'", "''") & "' AND ChildrenCount <= 0")
                    ' The ID value is used directly as a row index for the calls below.
                    Dim indicedevice As Integer = element("ID")
                    FillDeviceRow(deviceListDataSet, indicedevice, MyDevice, False, OscilloScopeEnabled)
                    Dim MyDeviceFullPathInFullForm As String = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indicedevice)
                    ' FileDate is refreshed only when the device file exists; otherwise the old
                    ' value stays.
                    If File.Exists(MyDeviceFullPathInFullForm) Then element("FileDate") = FileDateTime(MyDeviceFullPathInFullForm)
                Next
                SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Resolves a device name in any form to two paths and a description, trying the exact device
    ''' row first, then its main device, then a default location in the device folder. For
    ''' multi-device rows an id taken from the name wins; when the name carries none, the id from
    ''' GetDevice_ToEcu_App_CANK_Applied_Id is inserted instead, and both paths then pass through
    ''' DevicePathInUpperCase.
    ''' </summary>
    Public Sub Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(ByVal deviceIDInAnyForm As String, ByRef FullDeviceFilePathWITHOUTELFName As String, ByRef FullDeviceFilePathWITHELFName As String, ByRef description As String)
        Dim multideviceid As String, indicedevice As Integer, indiceMainDevice As Integer
        multideviceid = ExtractMultiDeviceID(deviceIDInAnyForm)
        indiceMainDevice = GetDevice_MainIndex_FromDeviceIDInAnyForm(deviceIDInAnyForm)
        indicedevice = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(deviceIDInAnyForm)
        If indicedevice >= 0 Then
            description = GetDevice_Description(indicedevice)
            FullDeviceFilePathWITHELFName = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indicedevice)
            FullDeviceFilePathWITHOUTELFName = GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(indicedevice)
            If GetDevice_MultiDevice(indicedevice) Then
                If multideviceid = "" Then multideviceid = GetDevice_ToEcu_App_CANK_Applied_Id(indicedevice)
                FullDeviceFilePathWITHELFName = DevicePathInUpperCase(InsertMultiDeviceId(FullDeviceFilePathWITHELFName, multideviceid))
                FullDeviceFilePathWITHOUTELFName = DevicePathInUpperCase(InsertMultiDeviceId(FullDeviceFilePathWITHOUTELFName, multideviceid))
            End If
        ElseIf indiceMainDevice >= 0 Then
            description = GetDevice_Description(indiceMainDevice)
            FullDeviceFilePathWITHELFName = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indiceMainDevice)
            FullDeviceFilePathWITHOUTELFName = GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(indiceMainDevice)
            If GetDevice_MultiDevice(indiceMainDevice) Then
                If multideviceid = "" Then multideviceid = GetDevice_ToEcu_App_CANK_Applied_Id(indiceMainDevice)
                FullDeviceFilePathWITHELFName = DevicePathInUpperCase(InsertMultiDeviceId(FullDeviceFilePathWITHELFName, multideviceid))
                FullDeviceFilePathWITHOUTELFName = DevicePathInUpperCase(InsertMultiDeviceId(FullDeviceFilePathWITHOUTELFName, multideviceid))
            End If
        Else
            description = ""
            ' In the fallback the description is empty; the base path uses the pure name and the
            ' other keeps the input's file name, both with '.XML' inside the folder found for the
            ' pure name.
            Dim pureDeviceName As String = ExtractPureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName_FromDeviceFileNameInAnyForm(deviceIDInAnyForm)
            Dim nomefiletemp As String = Path.GetFileNameWithoutExtension(deviceIDInAnyForm)
            Dim FullDevicePathWithoutNameInBaseFormWithoutELFName As String = GetDevice_FullDeviceFolderPath_FromDeviceFolderPureName(pureDeviceName)
            ' An empty or '!' pure name cannot locate a folder, so the input is returned unchanged
            ' in both outputs.
            If pureDeviceName = "" Or pureDeviceName = "!" Then
                FullDeviceFilePathWITHOUTELFName = deviceIDInAnyForm
                FullDeviceFilePathWITHELFName = deviceIDInAnyForm
                Exit Sub
            End If
            FullDeviceFilePathWITHOUTELFName = Path.Combine(FullDevicePathWithoutNameInBaseFormWithoutELFName, pureDeviceName + ".XML")
            FullDeviceFilePathWITHELFName = Path.Combine(FullDevicePathWithoutNameInBaseFormWithoutELFName, nomefiletemp + ".XML")
        End If
    End Sub
    ''' <summary>
    ''' Same resolution as the method above, but the main-device index is the only row lookup, so
    ''' the exact row of a named device is never used; outputs start empty so every exit leaves them
    ''' set.
    ''' </summary>
    Public Sub Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(ByVal deviceIDInAnyForm As String, ByRef MAINDeviceFullFilePathWITHOUTELFName As String, ByRef MAINDeviceFullFilePathWITHELFName As String, ByRef description As String)
        Dim multideviceid As String, indiceMainDevice As Integer
        MAINDeviceFullFilePathWITHOUTELFName = ""
        MAINDeviceFullFilePathWITHELFName = ""
        description = ""
        multideviceid = ExtractMultiDeviceID(deviceIDInAnyForm)
        indiceMainDevice = GetDevice_MainIndex_FromDeviceIDInAnyForm(deviceIDInAnyForm)
        If indiceMainDevice >= 0 Then
            description = GetDevice_Description(indiceMainDevice)
            MAINDeviceFullFilePathWITHELFName = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indiceMainDevice)
            MAINDeviceFullFilePathWITHOUTELFName = GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(indiceMainDevice)
            If GetDevice_MultiDevice(indiceMainDevice) Then
                If multideviceid = "" Then multideviceid = GetDevice_ToEcu_App_CANK_Applied_Id(indiceMainDevice)
                MAINDeviceFullFilePathWITHELFName = DevicePathInUpperCase(InsertMultiDeviceId(MAINDeviceFullFilePathWITHELFName, multideviceid))
                MAINDeviceFullFilePathWITHOUTELFName = DevicePathInUpperCase(InsertMultiDeviceId(MAINDeviceFullFilePathWITHOUTELFName, multideviceid))
            End If
        Else
            description = ""

            Dim pureDeviceName As String = ExtractPureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName_FromDeviceFileNameInAnyForm(deviceIDInAnyForm)
            Dim nomefiletemp As String = Path.GetFileNameWithoutExtension(deviceIDInAnyForm)
            Dim FullDevicePathWithoutNameInBaseFormWithoutELFName As String = GetDevice_FullDeviceFolderPath_FromDeviceFolderPureName(pureDeviceName)
            If pureDeviceName = "" Or pureDeviceName = "!" Then
                MAINDeviceFullFilePathWITHOUTELFName = deviceIDInAnyForm
                MAINDeviceFullFilePathWITHELFName = deviceIDInAnyForm
                Exit Sub
            End If
            MAINDeviceFullFilePathWITHOUTELFName = Path.Combine(FullDevicePathWithoutNameInBaseFormWithoutELFName, pureDeviceName + ".XML")
            MAINDeviceFullFilePathWITHELFName = Path.Combine(FullDevicePathWithoutNameInBaseFormWithoutELFName, nomefiletemp + ".XML")
        End If
    End Sub

    ''' <summary>
    ''' Returns False without touching anything when the full-form and base-form paths are equal
    ''' ignoring case, or when the full-form file is missing; otherwise the base-form file is
    ''' deleted before the row is made main, and True is returned.
    ''' </summary>
    Public Function ResetMainDevice(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal indicedevice As Integer) As Boolean
        If GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indicedevice).ToUpper() = GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(indicedevice).ToUpper() Then Return False
        If (File.Exists(GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(indicedevice))) Then
            DeleteBaseDeviceFile(indicedevice)
            SetDeviceAsMain(MyRemotableDatabaseManagementInterfaceObj, indicedevice)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub DeleteBaseDeviceFile(ByVal indicedevice As Integer)
        If (File.Exists(GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(indicedevice))) Then
            FileModule.File_SafeDelete(GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(indicedevice))
        End If
    End Sub

    ''' <summary>
    ''' Copies every column except ID, ChildrenCount and Main from a main-device row to each row
    ''' with the same base name and ChildrenCount above zero. Values are compared as strings so only
    ''' differing cells are written, a cell that fails to convert or assign is skipped, and the list
    ''' is saved only when at least one cell changed. Nothing happens for an empty name, an unknown
    ''' name or a row not flagged Main.
    ''' </summary>
    Private Sub PropagateMainDeviceValues(deviceMyorBasename As String, ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface)
        Dim indiceMaindevice As Integer, save As Boolean, nomebasePadre As String, i As Integer
        If deviceMyorBasename <> "" Then
            indiceMaindevice = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(deviceMyorBasename)
            If indiceMaindevice >= 0 AndAlso Convert.ToBoolean(deviceListDataSet.Tables("Devices").Rows(indiceMaindevice)("Main")) Then
                save = False
                nomebasePadre = GetDevice_BaseName_FromDeviceIndex(indiceMaindevice)
                For i = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                    If GetDevice_BaseName_FromDeviceIndex(i) = nomebasePadre AndAlso CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) > 0 Then
                        For Each col As DataColumn In deviceListDataSet.Tables("Devices").Columns
                            Dim colname As String = col.ColumnName
                            If colname = "ID" OrElse colname = "ChildrenCount" OrElse colname = "Main" Then Continue For
                            Try
                                If Convert.ToString(deviceListDataSet.Tables("Devices").Rows(i)(col.ColumnName)) <> Convert.ToString(deviceListDataSet.Tables("Devices").Rows(indiceMaindevice)(col.ColumnName)) Then
                                    deviceListDataSet.Tables("Devices").Rows(i)(col.ColumnName) = deviceListDataSet.Tables("Devices").Rows(indiceMaindevice)(col.ColumnName)
                                    save = True
                                End If
                            Catch
                            End Try
                        Next
                    End If
                Next
                If save Then SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the same DataSet twice, first through MyWrite_GENERAL_MACRO to the DLIX path and then
    ''' as XML to _deviceXmlPath; each write has its own Try so a failure of the first still lets
    ''' the second run, and errors are only logged.
    ''' </summary>
    Public Sub SaveDevicesXML(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface)
        ' Reset here so both files carry the 'DeviceList' name whatever it was set to elsewhere.
        deviceListDataSet.DataSetName = "DeviceList"
        ' Whatever originalpath holds after the first write is handed to the XML writer.
        Dim originalpath As Boolean
        Try
            MyWrite_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, deviceListDataSet, CType(2, LorneNex.DatabaseTypeEnum), _deviceDatabasePath, originalpath)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
        Try
            With New AlreTec.XMLClass
                .MyWrite_GENERAL_AS_XML_TO_FILESYSTEM(deviceListDataSet, _deviceXmlPath, originalpath, 1252)
                .Dispose()
            End With
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a device XML file into XMLBeautyMirror\Major.Minor next to it when the
    ''' XMLBeautyMirrorEnable setting allows; a missing or unreadable setting is created as 1, so
    ''' mirroring is on by default and only a stored value other than 1 turns it off. Example:
    ''' version 3.2 and 'C:\D\A.XML' give 'C:\D\XMLBeautyMirror\3.2\A.XML', overwriting any earlier
    ''' copy.
    ''' </summary>
    Private Sub BackupToBeautyMirror(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal AlterParameter As LorneNex.AlterDeviceEnum, ByVal DeviceIDXMLFileFullPath As String, ByVal AppVersion As ECTVersion, ByVal copiaAnchestesso As Boolean)
        Dim Abb_Attiva As Boolean
        Try
            Dim temp As Object = GetECTClientSettingRegistryValue(False, "XMLBeautyMirrorEnable", Nothing)
            If temp Is Nothing Then
                'Creo il Registry Setting Esplicitamente
                SetECTClientSettingRegistryValue("XMLBeautyMirrorEnable", 1)
                Abb_Attiva = True
            Else
                Abb_Attiva = CInt(temp) = 1
            End If
        Catch ex As Exception
            SetECTClientSettingRegistryValue("XMLBeautyMirrorEnable", 1)
            Abb_Attiva = True
        End Try
        If Abb_Attiva Then
            Dim locked As Boolean = False
            Dim CP As Boolean = False
            Dim databaseAlreadyEncrypted As Boolean = False
            Try
                Dim mydataset As New DataSet
                ' With copiaAnchestesso set, the file is read into a throwaway DataSet first and
                ' its contents are discarded.
                If copiaAnchestesso Then MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 1, AlterParameter, mydataset, DeviceIDXMLFileFullPath, locked, CP, databaseAlreadyEncrypted)
                mydataset.Dispose()
                Dim filen As String = FileModule.GetFileAndExt(DeviceIDXMLFileFullPath)
                Dim fopath As String = FileModule.GetPath(DeviceIDXMLFileFullPath) + "\XMLBeautyMirror"
                If Not Directory.Exists(fopath) Then
                    'La passo a nuova struttura.
                    Directory.CreateDirectory(fopath)
                Else
                    ' Loose XML files left directly in the mirror root are moved into their
                    ' version subfolders before the new copy is made.
                    If Directory.GetFiles(fopath, "*.XML").Length > 0 Then
                        SpostaFileInBeautyMirrorInSottoCartelle(MyRemotableDatabaseManagementInterfaceObj, AlterParameter, fopath)
                    End If
                End If
                fopath = FileModule.GetPath(DeviceIDXMLFileFullPath) + "\XMLBeautyMirror\" & CStr(AppVersion.Major).Trim & "." & CStr(AppVersion.Minor).Trim
                If Not Directory.Exists(fopath) Then Directory.CreateDirectory(fopath)
                FileModule.File_SafeCopy(DeviceIDXMLFileFullPath, fopath + "\" + filen, True)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads each XML file in the mirror root to learn its Version table and moves it into a
    ''' Major.Minor subfolder, replacing a file of the same name there. A file that fails to read is
    ''' deleted; a file with no Version rows goes to the folder named from a freshly created
    ''' ECTVersion. The optional progress bar's first GetMax value grows by one for each new
    ''' subfolder.
    ''' </summary>
    Public Sub SpostaFileInBeautyMirrorInSottoCartelle(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal AlterParameter As LorneNex.AlterDeviceEnum, ByVal direBeautyMirror As String, Optional ByVal progressolocale As BarForm = Nothing)
        Dim locked As Boolean = False
        Dim CP As Boolean = False
        Dim databaseAlreadyEncrypted As Boolean = False
        For Each fciocc As String In Directory.GetFiles(direBeautyMirror, "*.XML")
            Dim mydataset As New DataSet()
            Dim AppVersion As New ECTVersion
            Dim letturabuonadb As Boolean
            Try
                MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 1, AlterParameter, mydataset, fciocc, locked, CP, databaseAlreadyEncrypted)
                If (mydataset.Tables.Contains("Version") AndAlso mydataset.Tables("Version").Rows.Count > 0) Then
                    AppVersion.Major = mydataset.Tables("Version").Rows(0)("Major")
                    AppVersion.Minor = mydataset.Tables("Version").Rows(0)("Minor")
                    AppVersion.Build = mydataset.Tables("Version").Rows(0)("Build")
                    AppVersion.Revision = mydataset.Tables("Version").Rows(0)("Revision")
                End If
                mydataset.Dispose()
                letturabuonadb = True
            Catch
                File.Delete(fciocc)
                letturabuonadb = False
            End Try
            If letturabuonadb Then
                Try
                    Dim mydircartellaversione As String = direBeautyMirror & "\" & CStr(AppVersion.Major).Trim & "." & CStr(AppVersion.Minor).Trim
                    If Not Directory.Exists(mydircartellaversione) Then
                        Directory.CreateDirectory(mydircartellaversione)
                        If progressolocale IsNot Nothing Then
                            Dim nmin As Integer, nmax As Boolean
                            progressolocale.GetMax(nmin, nmax)
                            progressolocale.SetMax(nmin + 1, nmax)
                        End If
                    End If
                    Dim nomefile As String = mydircartellaversione + "\" + FileModule.GetFileAndExt(fciocc)
                    If File.Exists(nomefile) Then File.Delete(nomefile)
                    ' Move errors are swallowed, leaving the file in the root for a later pass.
                    File.Move(fciocc, nomefile)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only for positions 0 through Rows.Count - 1 of the Devices table.
    ''' </summary>
    Public Function ValidDeviceIndex(ByVal indicedevice As Integer) As Boolean
        If indicedevice < 0 Then Return False
        If indicedevice >= deviceListDataSet.Tables("Devices").Rows.Count Then Return False
        Return True
    End Function
#End Region
#End Region

#Region "ELF DIRECTORY MANIPULATION"

    ''' <summary>
    ''' Counts only visible rows of the primary grid, accumulating in the function's own return
    ''' variable.
    ''' </summary>
    Public Function VisibleSuperGridRows(ByVal Lista As DevComponents.DotNetBar.SuperGrid.SuperGridControl) As Integer
        VisibleSuperGridRows = 0
        For i As Integer = 0 To Lista.PrimaryGrid.Rows.Count - 1
            If Lista.PrimaryGrid.Rows(i).Visible Then VisibleSuperGridRows += 1
        Next
    End Function

    ''' <summary>
    ''' Returns the Devices row index of the active grid row, or -1 when there is no active row, the
    ''' row is hidden, or its Devices row has a non-blank DeviceName and ChildrenCount above zero,
    ''' so such parent rows are never returned as the current device.
    ''' </summary>
    Public Function GetIndiceDeviceCorrente(ByVal Lista As DevComponents.DotNetBar.SuperGrid.SuperGridControl) As Integer
        If Lista.PrimaryGrid.ActiveRow Is Nothing Then Return -1

        Dim row As DevComponents.DotNetBar.SuperGrid.GridRow = Lista.PrimaryGrid.ActiveRow
        If Not row.Visible Then Return -1
        Dim indicedevice As Integer = row(Lista.PrimaryGrid.Columns("DeviceIndexColumn").ColumnIndex).Value

        If Not Trim(UCase(deviceListDataSet.Tables("Devices").Rows(indicedevice)("DeviceName"))) = "" _
           AndAlso CInt(deviceListDataSet.Tables("Devices").Rows(indicedevice)("ChildrenCount")) > 0 Then indicedevice = -1

        Return indicedevice
    End Function

#End Region

End Class
End Namespace
