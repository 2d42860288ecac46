' Resolves device identifiers against the "Devices" table of the shared deviceListDataSet and
' reads per-device settings from the matching row. The lookup functions turn an ID given as a
' name, file name or path into a row index, or -1 when nothing matches. The getters take that
' index and read one column, mostly with no bounds check, so a -1 from a failed lookup throws in
' them. Rows are told apart by ChildrenCount: 0 for a standalone device, negative for a variant
' that carries an ELF name and may be flagged Main, and 0 or more for a non-variant row. Path
' builders join the data folder, "\DEVICE\", the name plus ".DEV", and the name with an optional
' ".ELF" part plus ".XML". The CAN functions pass column text through ValEsa and, for ELVENO IDs,
' through ConvertCanIdToElvenoId.
Imports System.IO
Imports System.Xml
Imports LandaVik
Imports IxneLor
Imports GallaNor
Imports LandaVik.LorneNex

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

#Region "Funzioni accesso device"

    ''' <summary>
    ''' Finds the row for a full device key, including its ELF variant. Rows with ChildrenCount 0
    ''' match on the pure name. Rows with -1 match either as the Main variant, when the key carries
    ''' nothing beyond the pure name, or on DeviceName &amp; "." &amp; ELF name. Rows with any other
    ''' ChildrenCount are never returned.
    ''' </summary>
    Public Function GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ByVal deviceIDInAnyForm As String) As Integer

        Dim i As Integer

        ' ".XML" is added so that Path.GetFileNameWithoutExtension strips only that suffix:
        ' without it, "ABC.X1" would lose ".X1" and become "ABC". The test ignores case, so
        ' "abc.xml" is left as it is.
        If Not deviceIDInAnyForm.ToUpper.EndsWith(".XML") Then deviceIDInAnyForm += ".XML"

        deviceIDInAnyForm = ECTDeviceFunctions.CleanMultiDeviceSuffix(deviceIDInAnyForm)

        Dim pureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName As String
        ' Both keys are upper-cased here, so every comparison below ignores case.
        pureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName = UCase(ExtractPureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName_FromDeviceFileNameInAnyForm(deviceIDInAnyForm))
        Dim deviceIDExtractedFromSimpleFile As String
        deviceIDExtractedFromSimpleFile = UCase(Path.GetFileNameWithoutExtension(deviceIDInAnyForm))

        ' These guards make an empty or unloaded data set return -1 instead of throwing; the other
        ' lookups in this file have no such guard.
        If Me.deviceListDataSet.Tables.Count > 0 Then
            If Me.deviceListDataSet.Tables.Contains("Devices") Then
                ' Any exception inside the scan, for example CInt or CBool meeting a DBNull cell,
                ' is caught and ends the scan, and the method then returns -1 as if nothing
                ' matched.
                Try
                    For i = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                        If CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) = 0 Then
                            If UCase(LandaVik.StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "DeviceName")) = pureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName Then
                                Return i
                            End If
                        ElseIf CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) = -1 Then
                            ' When the pure name equals the whole file stem, the key has no ELF
                            ' part beyond it, so only the variant flagged Main stands for it.
                            If pureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName = deviceIDExtractedFromSimpleFile Then
                                If UCase(LandaVik.StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "DeviceName")) = pureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName Then
                                    If CBool(deviceListDataSet.Tables("Devices").Rows(i).Item("Main")) Then
                                        Return i
                                    End If
                                End If
                            Else
                                ' Variant rows match on "NAME.ELF". Both the row side and the key
                                ' side are upper-cased before comparing.
                                If UCase(LandaVik.StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "DeviceName")) & "." & UCase(LandaVik.StringModule.StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), ElfEstNameIndevices)) = deviceIDExtractedFromSimpleFile Then
                                    Return i
                                End If
                            End If
                        End If
                    Next
                Catch ex1 As Exception

                End Try

            End If
        End If

        Return -1

    End Function
    Public Function GetDevice_MainIndex_FromDeviceIDInAnyForm(ByVal IN_deviceIDInAnyForm As String) As Integer
        Dim pureDeviceNameInAnyCase As String = UCase(FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ECTDeviceFunctions.CleanMultiDeviceSuffix(IN_deviceIDInAnyForm)))
        ' The stem is split on "."; when its first two parts are both non-empty, only the first is
        ' kept as the name, so "ABC.X1" searches for "ABC". A stem with an empty first or second
        ' part, such as ".X1" or "ABC.", is kept whole.
        Dim deviceNamePartsInAnyCase() As String = Split(pureDeviceNameInAnyCase, ".")
        If deviceNamePartsInAnyCase.Length > 1 Then
            If deviceNamePartsInAnyCase(0).Length > 0 And deviceNamePartsInAnyCase(1).Length > 0 Then
                pureDeviceNameInAnyCase = deviceNamePartsInAnyCase(0).ToUpper
                Dim PureDeviceELFName = deviceNamePartsInAnyCase(1).ToUpper
            End If
        End If


        ' Returns the first row with that name that is either standalone (ChildrenCount 0) or a
        ' variant flagged Main; rows with positive ChildrenCount are passed over. A missing
        ' "Devices" table is not guarded here.
        For i As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
            If UCase(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "DeviceName")) = pureDeviceNameInAnyCase Then
                If CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) = 0 Then
                    Return i
                ElseIf (CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) < 0) AndAlso CBool(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "Main")) Then
                    Return i
                End If
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Finds the non-variant row for the name part of a key, ignoring any ELF part: the first row
    ''' whose name matches and whose ChildrenCount is 0 or more. For example, "ABC.X1" and "ABC"
    ''' both resolve to the same row. An empty stem returns -1 without scanning.
    ''' </summary>
    Public Function GetDevice_BaseIndex_FromDeviceIDInAnyForm(ByVal deviceIDInAnyForm As String) As Integer
        Dim deviceNameWithEventualELFNameInAnyKindOfForm As String

        deviceIDInAnyForm = ECTDeviceFunctions.CleanMultiDeviceSuffix(deviceIDInAnyForm)

        deviceNameWithEventualELFNameInAnyKindOfForm = UCase(LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(deviceIDInAnyForm))

        If deviceNameWithEventualELFNameInAnyKindOfForm <> "" Then

            Dim pureDeviceNameInAnyCase As String = deviceNameWithEventualELFNameInAnyKindOfForm
            Dim deviceNamePartsInAnyCase() As String = Split(deviceNameWithEventualELFNameInAnyKindOfForm, ".")
            If deviceNamePartsInAnyCase.Length > 1 Then
                If deviceNamePartsInAnyCase(0).Length > 0 And deviceNamePartsInAnyCase(1).Length > 0 Then
                    pureDeviceNameInAnyCase = deviceNamePartsInAnyCase(0).ToUpper
                End If
            End If

            For i As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                If UCase(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "DeviceName")) = pureDeviceNameInAnyCase Then
                    If CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) > -1 Then
                        Return i
                    End If
                End If
            Next
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Maps a row, typically a variant, to the first non-variant row that shares its DeviceName,
    ''' comparing upper-cased names.
    ''' </summary>
    Public Function GetDevice_BaseIndex_FromDeviceIndex(ByVal childDeviceIndex As Integer) As Integer
        Dim deviceBaseName As String = UCase(GetDevice_BaseName_FromDeviceIndex(childDeviceIndex))
        For i As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
            If UCase(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(i), "DeviceName")) = deviceBaseName Then
                If CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) > -1 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Item("Main") is converted implicitly to Boolean. An index outside the rows throws, and a
    ''' DBNull cell fails the conversion.
    ''' </summary>
    Public Function GetDevice_IsMain(ByVal IndiceDevice As Integer) As Boolean

        Return deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("Main")

    End Function
    Public Function GetDevice_ChildrenCount(ByVal IndiceDevice As Integer) As Integer
        ' Negative and too-large indexes both give 0, the same value a standalone device has, so 0
        ' alone does not prove that the row exists.
        If IndiceDevice < 0 Then Return 0

        If IndiceDevice < deviceListDataSet.Tables("Devices").Rows.Count Then

            Return deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("ChildrenCount")

        Else

            Return 0

        End If
    End Function
    Public Function GetDevice_BaseName_FromDeviceIndex(ByVal deviceIndex As Integer) As String

        ' An out-of-range index yields "" instead of an exception. The name comes back
        ' upper-cased, while the folder builders use DeviceName as stored.
        If deviceIndex >= 0 And deviceIndex < deviceListDataSet.Tables("Devices").Rows.Count Then

            Return UCase(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "DeviceName"))

        Else

            Return ""

        End If

    End Function
    Public Function GetDevice_Description(ByVal IndiceDevice As Integer) As String
        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "Description")
    End Function

    Public Function GetDevice_Description(ByVal DeviceName As String) As String
        ' A name that is not found gives -1 here, and Rows(-1) then throws, so callers should pass
        ' a name that is in the list.
        Dim IndiceDevice As Integer = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(DeviceName)
        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "Description")
    End Function
    Public Function GetDevice_ElfEstNameDevice(ByVal IndiceDevice As Integer) As String

        Return UCase(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), ElfEstNameIndevices))

    End Function
    Public Function GetDevice_FullDeviceFolderPath_FromDeviceDatabaseIndex(ByVal IndiceDevice As Integer) As String

        ' Builds the device folder from DeviceName in its stored case: DeviceName "Abc" gives the
        ' data folder followed by "\DEVICE\Abc.DEV".
        Return LandaVik.Folders.GET_Directory_Data_ECT("") + "\DEVICE\" & StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName") & ".DEV"

    End Function

    Public Function GetDevice_FullDeviceFolderPath_FromDeviceFolderPureName(ByVal DeviceFolderPureName_WithOUTRootPath_WithOUTFolderExtension As String) As String

        ' Uses the same layout as the index-based builder, but the name comes from the caller
        ' after CleanMultiDeviceSuffix, with no table lookup.
        Return LandaVik.Folders.GET_Directory_Data_ECT("") + "\DEVICE\" & ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFolderPureName_WithOUTRootPath_WithOUTFolderExtension) & ".DEV"

    End Function
    Public Function GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(ByVal deviceIDInAnyForm As String) As String
        Dim deviceBaseFullForm_WithoutELFName As String = ""
        Dim deviceFullForm_WithELFName As String = ""
        Dim deviceDescription As String = ""
        ' Only deviceBaseFullForm_WithoutELFName is read after the call; its file stem,
        ' upper-cased, is the returned key, and the other two strings are discarded.
        Me.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(deviceIDInAnyForm, deviceBaseFullForm_WithoutELFName, deviceFullForm_WithELFName, deviceDescription)
        Return Path.GetFileNameWithoutExtension(deviceBaseFullForm_WithoutELFName).ToUpper
    End Function
    Public Function GetDevice_Device_FullPath_InBaseForm_FromDeviceIDInAnyForm(ByVal deviceIDInAnyForm As String) As String
        Dim deviceBaseFullForm_WithoutELFName As String = ""
        Dim deviceFullForm_WithELFName As String = ""
        Dim deviceDescription As String = ""

        Me.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(deviceIDInAnyForm, deviceBaseFullForm_WithoutELFName, deviceFullForm_WithELFName, deviceDescription)

        Return DevicePathInUpperCase(deviceBaseFullForm_WithoutELFName)

    End Function
    Public Function GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(ByVal deviceIDInAnyForm As String) As String
        Dim deviceBaseFullForm_WithoutELFName As String = ""
        Dim deviceFullForm_WithELFName As String = ""
        Dim deviceDescription As String = ""
        Me.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(deviceIDInAnyForm, deviceBaseFullForm_WithoutELFName, deviceFullForm_WithELFName, deviceDescription)

        Return DevicePathInUpperCase(deviceFullForm_WithELFName)

    End Function
    Public Function GetDevice_MAINDEVICEONLY_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(ByVal deviceIDInAnyForm As String) As String
        Dim deviceBaseFullForm_WithoutELFName As String = ""
        Dim deviceFullForm_WithELFName As String = ""
        Dim deviceDescription As String = ""
        ' Uses the MAINDEVICEONLY resolver, while the method above uses the
        ' SPECIFICDEVICE_OR_MAINDEVICE one; both return the full form with the ELF name.
        Me.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(deviceIDInAnyForm, deviceBaseFullForm_WithoutELFName, deviceFullForm_WithELFName, deviceDescription)

        Return DevicePathInUpperCase(deviceFullForm_WithELFName)

    End Function
    ''' <summary>
    ''' The device part of a path (folder, file, ELF and multi-device names) in upper case, as the
    ''' device list names it; the data folder keeps its case (file names are case-sensitive on some
    ''' systems).
    ''' </summary>
    Private Function DevicePathInUpperCase(ByVal deviceFullPath As String) As String
        Dim dataFolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        ' The prefix test ignores case, and the returned prefix is dataFolder's own spelling, not
        ' the input's. With dataFolder "C:\Ect\Data", the path
        ' "c:\ect\data\device\abc.dev\abc.xml" becomes "C:\Ect\Data\DEVICE\ABC.DEV\ABC.XML". An
        ' empty dataFolder, or a path outside it, is upper-cased whole.
        If dataFolder <> "" AndAlso deviceFullPath.StartsWith(dataFolder, StringComparison.OrdinalIgnoreCase) Then Return dataFolder & deviceFullPath.Substring(dataFolder.Length).ToUpper
        Return deviceFullPath.ToUpper
    End Function
    Public Function GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(ByVal deviceIndex As Integer) As String

        ' The folder keeps DeviceName's stored case while the file name is upper-cased, as in
        ' "...\DEVICE\Abc.DEV\ABC.XML". An invalid index throws in the folder builder, which runs
        ' first.
        Return GetDevice_FullDeviceFolderPath_FromDeviceDatabaseIndex(deviceIndex) + "\" + GetDevice_BaseName_FromDeviceIndex(deviceIndex) & ".XML"

    End Function
    Public Function GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ByVal deviceIndex As Integer) As String

        ' Out-of-range indexes return "" here, unlike in the base-form builder above.
        If deviceIndex < 0 Or deviceIndex >= deviceListDataSet.Tables("Devices").Rows.Count Then Return ""
        Dim ecuFullPathWithDeviceName As String = GetDevice_FullDeviceFolderPath_FromDeviceDatabaseIndex(deviceIndex) + "\" + GetDevice_BaseName_FromDeviceIndex(deviceIndex)
        ' Only variant rows (negative ChildrenCount) with a non-empty ELF name get the ".ELF"
        ' part. DeviceName "Abc" with ELF "x1" gives "...\DEVICE\Abc.DEV\ABC.X1.XML", while the
        ' same row with ChildrenCount 0 gives "...\Abc.DEV\ABC.XML".
        If CInt(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("ChildrenCount")) < 0 Then
            If StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), ElfEstNameIndevices) <> "" Then
                ecuFullPathWithDeviceName += "." + UCase(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), ElfEstNameIndevices))
            End If
        End If
        ecuFullPathWithDeviceName &= ".XML"

        Return ecuFullPathWithDeviceName

    End Function

    ''' <summary>
    ''' Each count getter converts the column text from StringaNonNull implicitly to Integer, so
    ''' that text must be numeric. The index is not bounds-checked.
    ''' </summary>
    Public Function GetDevice_S19HEXExportableBinaryCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableBinaryCount")

    End Function

    Public Function GetDevice_S19HEXExportableMainCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableMainCalibrationCount")

    End Function

    Public Function GetDevice_S19HEXExportableSetupCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableSetupCalibrationCount")

    End Function

    Public Function GetDevice_S19HEXExportableLearnCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableLearnCalibrationCount")

    End Function

    Public Function GetDevice_S19HEXExportableCustomCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        ' Custom count columns may be absent from the table, and a missing column counts as 0
        ' instead of throwing. The other count columns are read without this check.
        If Not deviceListDataSet.Tables("Devices").Columns.Contains("S19HEXExportableCustomCalibrationCount") Then Return 0

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableCustomCalibrationCount")

    End Function


    Public Function GetDevice_DownloadableMainCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableMainCalibrationCount")

    End Function

    Public Function GetDevice_DownloadableSetupCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableSetupCalibrationCount")

    End Function

    Public Function GetDevice_DownloadableLearnCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableLearnCalibrationCount")

    End Function

    Public Function GetDevice_DownloadableCustomCalibrationCount(ByVal IndiceDevice As Integer) As Integer

        ' Same missing-column fallback as the S19HEX Custom count.
        If Not deviceListDataSet.Tables("Devices").Columns.Contains("DownloadableCustomCalibrationCount") Then Return 0

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableCustomCalibrationCount")

    End Function

    Public Function GetDevice_MainCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "MainCalibrationDescriptorsCount")

    End Function

    Public Function GetDevice_SetupCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "SetupCalibrationDescriptorsCount")

    End Function

    Public Function GetDevice_LearnCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "LearnCalibrationDescriptorsCount")

    End Function

    Public Function GetDevice_CustomCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer

        ' Same missing-column fallback as the other Custom counts.
        If Not deviceListDataSet.Tables("Devices").Columns.Contains("CustomCalibrationDescriptorsCount") Then Return 0

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "CustomCalibrationDescriptorsCount")

    End Function

    Public Function GetDevice_App_Extended_CAN_Id_Flag(ByVal IndiceDevice As Integer) As Boolean

        ' The flag text is converted implicitly to Boolean, so it must be text that VB can convert
        ' to Boolean.
        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "App_Extended_CAN_Id_Flag")

    End Function

    Public Function GetDevice_Kernel_Extended_CAN_Id_Flag(ByVal IndiceDevice As Integer) As Boolean

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_Extended_CAN_Id_Flag")

    End Function

    Public Function GetDevice_ToEcu_App_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        ' The column text is handed to ValEsa; GetDevice_ToEcu_App_CANK_Applied_Id returns the
        ' same column unconverted.
        Return ValEsa(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id"))

    End Function

    Public Function GetDevice_ToEcu_Kernel_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        Return ValEsa(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_Kernel_CAN_Id"))

    End Function


    Public Function GetDevice_App_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        Return ValEsa(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "App_CAN_Id"))

    End Function

    Public Function GetDevice_Kernel_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        Return ValEsa(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_CAN_Id"))

    End Function

    Public Function GetDevice_MultiDevice(ByVal deviceIndex As Integer) As Boolean

        ' ValidDeviceIndex guards this getter, so the -1 from a failed lookup gives False instead
        ' of throwing; GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey relies on this.
        If Not ValidDeviceIndex(deviceIndex) Then Return False

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "MultiDevice")

    End Function

    Public Function GetDevice_ToEcu_App_CANK_Applied_Id(ByVal deviceIndex As Integer) As String

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "ToEcu_App_CAN_Id")

    End Function

    Public Function GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice(ByVal deviceIndex As Integer) As String

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "ToEcu_App_CAN_Id_MultiDevice")

    End Function

    ''' <summary>
    ''' Picks the application CAN ID for a key that may carry a multi-device ID. The two MultiDevice
    ''' columns are whitespace-separated lists paired by position: with a ToEcu list "A B" and a
    ''' from-ECU list "C D", a multi-device ID of "B" selects ValEsa("D"). If no pair matches, the
    ''' row is not multi-device, or the pair yields 0, the single App_CAN_Id is used instead.
    ''' </summary>
    Public Function GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey(ByVal deviceIdInAnyForm_With_ToEcu_App_CANK_Applied As String) As Integer

        Dim returnValue = 0
        Dim deviceIndex As Integer
        ' A key that is not found leaves -1. The multi-device branch is then skipped through
        ' ValidDeviceIndex, but the fallback at the end reads Rows(-1) and throws.
        deviceIndex = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(deviceIdInAnyForm_With_ToEcu_App_CANK_Applied)
        Dim multiDeviceID As String = ExtractMultiDeviceID(deviceIdInAnyForm_With_ToEcu_App_CANK_Applied).ToUpper

        If multiDeviceID <> "" Then
            If Me.GetDevice_MultiDevice(deviceIndex) Then


                ' String.Split with no arguments splits on whitespace; Trim runs first so that
                ' leading or trailing spaces do not add an empty first or last entry.
                Dim toecuIDS() As String = GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice(deviceIndex).ToUpper.Trim.Split()
                Dim fromEcuIDS() As String = GetDevice_App_CANK_Applied_Id_MultiDevice(deviceIndex).ToUpper.Trim.Split()

                ' The loop has no Exit For, so when the same ID appears twice, the later position
                ' wins.
                For LoopDoubleId As Integer = 0 To toecuIDS.Length - 1

                    If toecuIDS(LoopDoubleId) = multiDeviceID Then
                        returnValue = ValEsa(fromEcuIDS(LoopDoubleId))
                    End If
                Next
            End If
        End If
        ' 0 doubles as "not found", so a paired ID that converts to 0 also falls back to
        ' App_CAN_Id.
        If returnValue = 0 Then
            returnValue = ValEsa(GetDevice_App_CANK_Applied_Id(deviceIndex))
        End If

        Return returnValue
    End Function
    Public Function GetDevice_App_CANK_Applied_Id(ByVal deviceIndex As Integer) As String
        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "App_CAN_Id")
    End Function

    Public Function GetDevice_App_CANK_Applied_Id_MultiDevice(ByVal deviceIndex As Integer) As String
        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "App_CAN_Id_MultiDevice")
    End Function
    Public Function GetDevice_ToEcu_Kernel_CANK_Applied_Id(ByVal deviceIndex As Integer) As String

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "ToEcu_Kernel_CAN_Id")

    End Function
    Public Function GetDevice_Kernel_CANK_Applied_Id(ByVal deviceIndex As Integer) As String

        Return StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "Kernel_CAN_Id")

    End Function
    Public Function GetDevice_ToEcu_App_ELVENO_Id(ByVal deviceIndex As Integer) As Integer

        Dim usedExtendedFlag As Boolean
        Dim usedLine As String
        Dim usedToECU_CanId As Integer

        ' The flag and Line come from the application columns, so the conversion follows the
        ' application line, not Line_Kernel.
        usedExtendedFlag = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "App_Extended_CAN_Id_Flag")
        usedLine = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "Line")
        usedToECU_CanId = ValEsa(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "ToEcu_App_CAN_Id"))

        Return ConvertCanIdToElvenoId(usedLine, usedExtendedFlag, usedToECU_CanId)

    End Function

    ''' <summary>
    ''' Returns every ELVENO ID the device answers to, in catalogue order, with the primary ID first.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_ELVENO_Id_MultiDevice(ByVal deviceIndex As Integer) As List(Of Integer)

        Dim usedExtendedFlag As Boolean
        Dim usedLine As String
        Dim usedToECU_CanIdAr() As String
        Dim ToECU_CanIds As List(Of Integer)


        usedExtendedFlag = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "App_Extended_CAN_Id_Flag")
        usedLine = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "Line")

        ' The primary and multi-device lists are joined with a space and split on whitespace with
        ' empty entries dropped; an empty Char array means whitespace. So "A" and "B  C" give
        ' three tokens in that order, and an empty column adds none.
        usedToECU_CanIdAr = (StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "ToEcu_App_CAN_Id").Trim & " " & StringaNonNull(deviceListDataSet.Tables("Devices").Rows(deviceIndex), "ToEcu_App_CAN_Id_MultiDevice").Trim).Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)

        ToECU_CanIds = New List(Of Integer)

        For loopToEcuIds As Integer = 0 To usedToECU_CanIdAr.Length - 1
            Dim canID As Integer
            canID = ValEsa(usedToECU_CanIdAr(loopToEcuIds))
            Dim elvenoIDtoAdd As Integer
            elvenoIDtoAdd = ConvertCanIdToElvenoId(usedLine, usedExtendedFlag, canID)
            ' Duplicates are kept once, so two CAN IDs that map to the same ELVENO ID yield one
            ' entry.
            If Not ToECU_CanIds.Contains(elvenoIDtoAdd) Then
                ToECU_CanIds.Add(elvenoIDtoAdd)
            End If
        Next

        Return ToECU_CanIds

    End Function

    ''' <summary>
    ''' Turns a to-ECU CAN ID into an ELVENO ID. On the standard ELVENO K-line bus the value is
    ''' returned unchanged. On any other line, the ID is divided by 8, after first going through
    ''' EvneZa.EstrapolaDatiDaIdEstesoSingolo when the extended flag is set.
    ''' </summary>
    Private Function ConvertCanIdToElvenoId(ByVal usedLine As String, ByVal usedExtendedFlag As Boolean, ByVal usedToECU_CanId As Integer) As Integer
        Dim canID As Integer
        Dim ris As Integer

        ' The line text must equal the code string of ELVENO_BUS_OVER_K_LINE_STANDARD exactly. The
        ' comparison is case-sensitive, so other spellings take the divide-by-8 path.
        If usedLine = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ELVENO_BUS_OVER_K_LINE_STANDARD) Then
            Try
                ris = usedToECU_CanId
            Catch ex As Exception
                ris = 0
            End Try
        Else
            If usedExtendedFlag Then

                ' Only canID is read after this call.
                EvneZa.EstrapolaDatiDaIdEstesoSingolo(usedToECU_CanId, canID, usedToECU_CanId)

            Else

                canID = usedToECU_CanId

            End If

            ' "/" is floating-point division, and the Double result is rounded when assigned to
            ' Integer, with halves going to the even neighbour: 2016 gives 252, 2020 (252.5) gives
            ' 252, and 2028 (253.5) gives 254.
            ris = canID / 8

        End If

        Return ris
    End Function

    Public Function GetDevice_NewKernel(ByVal deviceIndex As Integer) As Boolean

        ' From here on, Item values are converted implicitly to the return type; a DBNull cell or
        ' an invalid index throws.
        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("NewKernel")

    End Function
    Public Function GetDevice_LineString_Application(ByVal deviceIdnex As Integer) As String
        Return deviceListDataSet.Tables("Devices").Rows(deviceIdnex).Item("Line")
    End Function
    Public Function GetDevice_LineString_Kernel(ByVal deviceIndex As Integer) As String
        ' Kernel settings have their own Line_Kernel and *_Kernel bit-rate columns, separate from
        ' the application ones.
        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Line_Kernel")
    End Function
    Public Function GetDevice_BitRate(ByVal deviceIndex As Integer) As Integer

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("BitRate")

    End Function
    Public Function GetDevice_DataBitRate(ByVal deviceIndex As Integer) As Integer

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("DataBitRate")

    End Function

    Public Function GetDevice_BitRate_Kernel(ByVal deviceIndex As Integer) As Integer

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("BitRate_Kernel")

    End Function
    Public Function GetDevice_DataBitRate_Kernel(ByVal deviceIndex As Integer) As Integer

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("DataBitRate_Kernel")

    End Function

    Public Function GetDevice_Applied_BitRate(ByVal deviceIndex As Integer) As Integer

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Applied_BitRate")

    End Function
    Public Function GetDevice_Applied_BitRate_Kernel(ByVal deviceIndex As Integer) As Integer

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Applied_BitRate_Kernel")

    End Function

    Public Function GetDevice_MC_LSBMSB(ByVal deviceIndex As Integer) As Boolean

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("MC_LSBMSB")

    End Function

    Public Function GetDevice_MC_ForceTSAddressToMSBLSB(ByVal deviceIndex As Integer) As Boolean

        Return deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("MC_ForceTSAddressToMSBLSB")

    End Function

    Public Function GetDevice_ELFIsFullyValidated(ByVal deviceIndex As Integer) As Boolean

        ' CBool makes the conversion explicit, but it still throws on a DBNull cell.
        Return CBool(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("FullyValidated"))

    End Function

    Public Function GetDevice_DescriptorsAreValidated(ByVal deviceIndex As Integer) As Boolean

        Return CBool(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("DescriptorsAreValidated"))

    End Function

#End Region

End Class
End Namespace
