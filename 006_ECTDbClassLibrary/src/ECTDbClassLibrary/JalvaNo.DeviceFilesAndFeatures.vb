' Keeps the "Devices" table of the shared deviceListDataSet in step with the device files found on
' disk, and answers feature questions about single rows of that table. UpdateDevicesFromFiles
' walks each family entry, matches or creates one row per child file and one family row, reloads
' changed devices through MyRead_DEVICE_MACRO and FillDeviceRow, and writes missing per-ELF XML
' files. LoadDeviceListDataTableFromFileAndAddMultiDevice loads the list and then expands
' multi-device rows into one row per CAN id. The remaining accessors and setters address rows by
' their position in the Devices table, and the setters persist every change at once through
' SaveDevicesXML.
Imports System.IO
Imports System.Threading
Imports LandaVik
Imports LandaVik.LorneNex
Imports RemoteDatabaseHelpers

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

    ''' <summary>
    ''' Returns True when every entry was processed and False if any exception stopped the loop;
    ''' xmlWritten is only ever set to True here, so the caller must initialise it.
    ''' </summary>
    Private Function UpdateDevicesFromFiles(ByVal remoteDeviceInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                             ByVal agentInterface As Remotable32AgentInterface.IRemotable32AgentInterface,
ByVal fileList As FileListType(),
ByVal alterParameter As LandaVik.LorneNex.AlterDeviceEnum,
                             ByVal firstFillOption As Boolean,
                             ByVal secondFillOption As Boolean,
                ByVal forceUpdate As Boolean,
                ByVal forceRebuild As Boolean, ByRef xmlWritten As Boolean) As Boolean

        ' Holds the stored FileDate of the row being examined, so the date test below can tell
        ' whether the file on disk is newer.
        Dim lastFileDate As Date
        Dim result As Boolean = True
        Dim directFlag As Boolean = False
        Dim progressBar As IxneLor.BarForm = Nothing

        ' A progress bar is shown only for forced updates or rebuilds; ordinary incremental checks
        ' run without one.
        If forceUpdate Or forceRebuild Then

            progressBar = New IxneLor.BarForm("... Device.DLIX")
            progressBar.Show()
            progressBar.Refresh()

        End If

        If Not (progressBar Is Nothing) Then

            ' The maximum is UBound(fileList) because the loop below starts at index 1, so element
            ' 0 of fileList is never processed.
            progressBar.SetMax(UBound(fileList), False)
            progressBar.MyMessageVisibility(True)

        End If

        Try

            ' Each fileList entry is a family: the main file plus any child files that
            ' ListDeviceFiles finds in the same folder under the same name.
            For listIndex = 1 To UBound(fileList)

                If Not (progressBar Is Nothing) Then

                    progressBar.UpdateNumber(listIndex)

                End If

                Dim OldTicksCount As Integer = My.Computer.Clock.TickCount

                Dim deviceFiles As New List(Of FileListType)
                ' ListDeviceFiles fills deviceFiles with the child files only; the main file is
                ' appended afterwards so that it is always the last element.
                ListDeviceFiles(LandaVik.FileModule.GetPath(fileList(listIndex).CompleteName), fileList(listIndex).Name, deviceFiles)

                Dim mainFile As FileListType = fileList(listIndex)
                ' A main file missing on disk is kept as a virtual family entry, which later skips
                ' the file read and fills the row from an empty DataSet.
                mainFile.VirtualDeviceWithNameSameAsFamilyNameButDoesNotExistOnFileSystem = Not File.Exists(fileList(listIndex).CompleteName)

                ' The main entry is appended if it exists or if it has children; a missing main
                ' file with no children adds nothing, so the inner loop does not run for that
                ' entry.
                If deviceFiles.Count > 0 Or Not mainFile.VirtualDeviceWithNameSameAsFamilyNameButDoesNotExistOnFileSystem Then

                    deviceFiles.Add(mainFile)

                End If

                ' ChildrenCount encodes the row role: -1 for a child file, 0 for a standalone
                ' device, and the number of children for a family row.
                Dim childrenCount As Integer = 0

                For subIndex = 0 To deviceFiles.Count - 1

                    If Not progressBar Is Nothing Then

                        ' Percent done within the family, for example 4 files at subIndex 1 gives
                        ' Fix(100 / 4 * 2) = 50.
                        Dim percent As Integer = CInt(Fix(100 / deviceFiles.Count * (subIndex + 1)))
                        progressBar.SetMessage(Path.GetFileNameWithoutExtension(deviceFiles(subIndex).CompleteName))

                        Dim progressText As String = Trim(Str(listIndex)) & "." & Right("00" & Trim(Str(percent)), 2)
                        progressBar.UpdateNumber(listIndex, percent)

                    End If

                    Dim mustReload As Boolean = False
                    Dim rowIndex As Integer = -1

                    ' The last element is the main file, so it is matched against the family row,
                    ' while earlier elements are matched against child rows.
                    If subIndex = deviceFiles.Count - 1 Then

                        Dim familyNameFound As Boolean = False
                        childrenCount = deviceFiles.Count - 1

                        ' Looks for a row with the family name, compared case-insensitively, whose
                        ' ChildrenCount is 0 or more; child rows (-1) are skipped, so a former
                        ' standalone row can become the family row.
                        For rowIdx = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                            If String.Compare(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(rowIdx), "DeviceName"), fileList(listIndex).Name, True) = 0 Then

                                familyNameFound = True

                                If CInt(deviceListDataSet.Tables("Devices").Rows(rowIdx)("ChildrenCount")) <= -1 Then

                                    Continue For

                                End If

                                rowIndex = rowIdx
                                lastFileDate = CType(deviceListDataSet.Tables("Devices").Rows(rowIndex)("FileDate"), Date)
                                Exit For

                            End If

                            ' After a name match the scan stops at the first row with a different
                            ' name, so rows of one family are only found while they are adjacent.
                            If familyNameFound Then Exit For

                        Next

                    Else

                        ' A child row must match the family name, have ChildrenCount -1, and carry
                        ' the same ELF name as this child file, all compared case-insensitively.
                        Dim nameFound As Boolean = False
                        childrenCount = -1

                        For rowIdx = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

                            If String.Compare(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(rowIdx), "DeviceName"), fileList(listIndex).Name, True) = 0 Then

                                nameFound = True
                                If CInt(deviceListDataSet.Tables("Devices").Rows(rowIdx)("ChildrenCount")) <> -1 Then

                                    Continue For

                                End If

                                If String.Compare(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(rowIdx), ElfEstNameIndevices), deviceFiles(subIndex).ELFESTName, True) <> 0 Then

                                    Continue For

                                End If

                                rowIndex = rowIdx
                                lastFileDate = CType(deviceListDataSet.Tables("Devices").Rows(rowIndex)("FileDate"), Date)
                                Exit For

                            End If

                            If nameFound Then Exit For

                        Next

                    End If

                    ' No matching row exists, so a new one is built with default communication
                    ' settings and then loaded from the file.
                    If rowIndex < 0 Then

                        Dim newRow As DataRow = deviceListDataSet.Tables("Devices").NewRow()
                        newRow("DeviceName") = UCase(fileList(listIndex).Name)
                        newRow("Description") = ""
                        newRow("MultiDevice") = False
                        newRow("App_Extended_CAN_Id_Flag") = False
                        newRow("ToEcu_App_CAN_Id") = ""
                        newRow("ToEcu_App_CAN_Id_MultiDevice") = ""
                        newRow("Kernel_Extended_CAN_Id_Flag") = False
                        newRow("ToEcu_Kernel_CAN_Id") = ""
                        newRow("App_CAN_Id") = ""
                        newRow("App_CAN_Id_MultiDevice") = ""
                        newRow("Kernel_CAN_Id") = ""
                        newRow("BitRate") = 1000
                        newRow("DataBitRate") = 1000
                        newRow("BitRate_Kernel") = 1000
                        newRow("DataBitRate_Kernel") = 1000
                        newRow("Applied_BitRate") = 1000
                        newRow("Applied_BitRate_Kernel") = 1000
                        newRow("Line") = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.Standardissima)
                        newRow("Line_Kernel") = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.Standardissima)
                        ' The 1900 date is older than any real file date, so the DateDiff test
                        ' below always finds the file newer for a new row.
                        newRow("FileDate") = CDate("01/01/1900 00:00:00")
                        lastFileDate = CType(newRow("FileDate"), Date)
                        ' The ELF name is stored upper-case; later comparisons ignore case, so
                        ' this does not affect matching.
                        newRow(ElfEstNameIndevices) = UCase(deviceFiles(subIndex).ELFESTName)
                        newRow("FullyValidated") = False
                        newRow("DescriptorsAreValidated") = False
                        newRow("ChildrenCount") = childrenCount
                        ' GetFirstFree is called before the row is added, so the new row takes the
                        ' lowest unused ID among the existing rows.
                        Dim freeId = GetFirstFree()
                        newRow("ID") = freeId
                        deviceListDataSet.Tables("Devices").Rows.Add(newRow)
                        rowIndex = deviceListDataSet.Tables("Devices").Rows.Count - 1
                        mustReload = True

                    Else

                        ' Brings an existing row's role up to date, for example a standalone row
                        ' (0) becomes a family row once child files appear.
                        If CInt(deviceListDataSet.Tables("Devices").Rows(rowIndex)("ChildrenCount")) <> childrenCount Then

                            deviceListDataSet.Tables("Devices").Rows(rowIndex)("ChildrenCount") = childrenCount

                        End If

                        If childrenCount = -1 AndAlso String.Compare(StringaNonNull(deviceListDataSet.Tables("Devices").Rows(rowIndex), ElfEstNameIndevices), deviceFiles(subIndex).ELFESTName, True) <> 0 Then

                            mustReload = True

                        End If

                    End If

                    ' Reloads when the file is at least one second newer than the stored date, for
                    ' example stored 10:00:00 and file 10:00:05 gives 5, or when any force flag or
                    ' mustReload is set.
                    If (rowIndex >= 0 And (DateDiff(DateInterval.Second, lastFileDate, deviceFiles(subIndex).FileDate) > 0 Or forceUpdate Or mustReload Or forceRebuild)) Then
                        Dim deviceData As DataSet = New DataSet

                        ' A virtual family entry has no file to read, so Encrypted and CP are
                        ' cleared and FillDeviceRow receives the empty DataSet.
                        If deviceFiles(subIndex).VirtualDeviceWithNameSameAsFamilyNameButDoesNotExistOnFileSystem Then

                            deviceListDataSet.Tables("Devices").Rows(rowIndex)("Encrypted") = False
                            deviceListDataSet.Tables("Devices").Rows(rowIndex)("CP") = False
                            deviceListDataSet.Tables("Devices").Rows(rowIndex)("ChildrenCount") = childrenCount
                            lastFileDate = deviceFiles(subIndex).FileDate
                            deviceListDataSet.Tables("Devices").Rows(rowIndex)("FileDate") = deviceFiles(subIndex).FileDate

                            FillDeviceRow(deviceListDataSet, rowIndex, deviceData, firstFillOption, secondFillOption)

                        Else

                            ' The path is taken from the row just matched or added, so the row's
                            ' name and ELF fields decide which file is read.
                            Dim devicePath As String = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(rowIndex)
                            Dim readFlag1 As Boolean = False
                            Dim readFlag2 As Boolean = False
                            Dim readMessage As String = ""
                            Dim isEncrypted As Boolean = False
                            Dim isCP As Boolean = False

                            ' FileDate is stored only when the read succeeds; after a failed read
                            ' the old date remains, so the next run tries the file again.
                            If MyRead_DEVICE_MACRO(remoteDeviceInterface, agentInterface, alterParameter, deviceData, devicePath, directFlag, readFlag1, readFlag2, readMessage, False, isEncrypted, isCP, False, False) Then

                                deviceListDataSet.Tables("Devices").Rows(rowIndex)("Encrypted") = isEncrypted
                                deviceListDataSet.Tables("Devices").Rows(rowIndex)("CP") = isCP
                                deviceListDataSet.Tables("Devices").Rows(rowIndex)("ChildrenCount") = childrenCount
                                lastFileDate = deviceFiles(subIndex).FileDate
                                deviceListDataSet.Tables("Devices").Rows(rowIndex)("FileDate") = deviceFiles(subIndex).FileDate

                                FillDeviceRow(deviceListDataSet, rowIndex, deviceData, firstFillOption, secondFillOption)

                            End If

                        End If

                        deviceData.Dispose()

                    End If

                    ' Only standalone rows that name an ELF get a companion XML file; family and
                    ' child rows are left out.
                    If rowIndex >= 0 AndAlso childrenCount = 0 AndAlso StringaNonNull(deviceListDataSet.Tables("Devices").Rows(rowIndex), ElfEstNameIndevices) <> "" Then


                        Dim elfName As String = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(rowIndex), ElfEstNameIndevices)
                        ' The path has the form folder\BaseName.ElfName.XML, built from the row's
                        ' folder, base name and stored ELF name.
                        Dim elfXmlPath As String = GetDevice_FullDeviceFolderPath_FromDeviceDatabaseIndex(rowIndex) & "\" & GetDevice_BaseName_FromDeviceIndex(rowIndex) & "." & elfName & ".XML"

                        ' The XML is produced only when missing, so an existing file is never
                        ' overwritten by this pass.
                        If Not File.Exists(elfXmlPath) Then

                            Dim elfDeviceData As DataSet = New DataSet
                            Dim elfEncrypted As Boolean = False
                            Dim elfCP As Boolean = False
                            Dim elfReadFlag1 As Boolean = False
                            Dim elfReadFlag2 As Boolean = False
                            Dim elfReadMessage As String = ""
                            Dim elfDevicePath As String = GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(rowIndex)

                            If MyRead_DEVICE_MACRO(remoteDeviceInterface, agentInterface, alterParameter,
                                   elfDeviceData,
                                   elfDevicePath, directFlag, elfReadFlag1, elfReadFlag2, elfReadMessage, False, elfEncrypted, elfCP, False, False) Then

                                deviceListDataSet.Tables("Devices").Rows(rowIndex)("Encrypted") = elfEncrypted
                                deviceListDataSet.Tables("Devices").Rows(rowIndex)("CP") = elfCP

                                Dim readElfName As String = ""

                                ' The ELF name from the first ELFData row is used; if the table
                                ' has no rows, the exception ends the whole update and the
                                ' function returns False.
                                If elfDeviceData.Tables.Contains("ELFData") Then

                                    readElfName = elfDeviceData.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices)

                                End If

                                ' The XML is written only when the file's ELF name matches the
                                ' row's, so a file carrying another ELF does not produce this XML.
                                If String.Compare(readElfName, elfName, True) = 0 Then

                                    ' The output is encrypted exactly when the source file was
                                    ' read as encrypted.
                                    Dim encryptOutput As Boolean = (elfEncrypted = True)

                                    If RemoteDatabaseTransfer.WriteDatabaseMacroDirect(remoteDeviceInterface,
                                                     elfXmlPath,
                                                     1,
                                                     elfDeviceData,
                                                    encryptOutput,
                                                      False,
                                                    "",
                                                    directFlag,
                                                    elfReadMessage,
                                                    elfEncrypted,
                                                    elfCP) Then

                                        ' Signals to the caller that at least one XML file was
                                        ' written during this pass.
                                        xmlWritten = True

                                    End If

                                Else

                                    ' A file with no ELF data clears the row's ELF name, so later
                                    ' runs stop trying to build an XML for it.
                                    If readElfName = "" Then

                                        deviceListDataSet.Tables("Devices").Rows(rowIndex).Item(ElfEstNameIndevices) = ""

                                    End If

                                End If

                            End If

                            elfDeviceData.Dispose()

                        End If

                    End If

                Next

            Next

        Catch ex As Exception

            ' Any exception abandons the remaining files and sub-files, but rows already changed
            ' in deviceListDataSet keep their changes.
            result = False

        Finally

            ' The bar is closed and disposed on both success and failure, because this runs in the
            ' Finally block.
            If progressBar IsNot Nothing Then

                progressBar.Close()

            End If

            If progressBar IsNot Nothing Then

                progressBar.Dispose()

            End If

            progressBar = Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns the Devices table with multi-device rows expanded into one row per CAN id, each row
    ''' carrying the index of its source row.
    ''' </summary>
    Public Function LoadDeviceListDataTableFromFileAndAddMultiDevice(
       ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
       ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface,
       ByVal AlterParameter As AlterDeviceEnum,
       ByVal MyTitle As String,
       ByVal msg_allowed As Boolean,
       ByVal OnlyExistingXML As Boolean,
       ByVal OscilloscopeEnabled As Boolean
       ) As DataTable


        Dim MyDataTable As DataTable = New DataTable

        ' LoadDeviceList is tried up to 10 times with no pause between tries; the expansion below
        ' runs even if every try failed.
        For c = 1 To 10

            If LoadDeviceList(
            MyRemotableDatabaseManagementInterfaceObj,
            MyRemotable32AgentInterfaceObj,
            AlterParameter,
            MyTitle,
            msg_allowed,
            OnlyExistingXML, OscilloscopeEnabled) Then

                Exit For

            End If

        Next

        ' Expansion is retried up to 10 times with a 500 ms pause after each exception; if all
        ' tries throw, the empty table created above is returned.
        For c = 1 To 10

            Try

                MyDataTable = ExpandMultiDeviceRows(deviceListDataSet.Tables("Devices"))

                If Not MyDataTable Is Nothing Then Exit For

            Catch ex As Exception

                ' The pause gives deviceListDataSet time to settle before the next try.
                Thread.Sleep(500)

            End Try

        Next

        ' Can be Nothing when the Devices table does not exist, since ExpandMultiDeviceRows
        ' returns Nothing for a missing table.
        Return MyDataTable

    End Function

    ''' <summary>
    ''' Builds a new table with the source schema plus OriginalDeviceIndex; the source table is only
    ''' read.
    ''' </summary>
    Private Function ExpandMultiDeviceRows(ByVal MyDataTableOrg As DataTable) As DataTable


        If MyDataTableOrg Is Nothing Then Return Nothing

        ' Clone copies the columns and constraints but no rows, so every row below is added
        ' explicitly.
        Dim MyDatatableCloned As DataTable = MyDataTableOrg.Clone()
        MyDatatableCloned.Columns.Add(AggiungiCampoXML("OriginalDeviceIndex", FieldTypeEnum.NumericInteger))

        For Idx = 0 To MyDataTableOrg.Rows.Count - 1

            Dim LocRow As DataRow = MyDataTableOrg.Rows(Idx)

            ' DBNull counts as not multi-device and as ChildrenCount 0.
            Dim IsAMultiDevice As Boolean = Not IsDBNull(LocRow.Item("MultiDevice")) AndAlso CBool(LocRow.Item("MultiDevice"))
            Dim ChildrenCount As Integer = If(IsDBNull(LocRow.Item("ChildrenCount")), 0, CInt(LocRow.Item("ChildrenCount")))

            ' Only standalone or child rows (ChildrenCount 0 or -1) are expanded; family rows with
            ' children are copied as they are.
            If IsAMultiDevice AndAlso ChildrenCount <= 0 Then

                Dim ToEcu_App_CAN_Id_MultiDevice As String = If(IsDBNull(LocRow.Item("ToEcu_App_CAN_Id_MultiDevice")), "", CStr(LocRow.Item("ToEcu_App_CAN_Id_MultiDevice")).Trim)
                Dim App_CAN_Id_MultiDevice As String = If(IsDBNull(LocRow.Item("App_CAN_Id_MultiDevice")), "", CStr(LocRow.Item("App_CAN_Id_MultiDevice")).Trim)

                ' The ids are split on spaces with empty entries dropped, so an empty ToEcu list
                ' produces no rows at all for that device.
                Dim CAN_Idtbl1 As List(Of String) = ToEcu_App_CAN_Id_MultiDevice.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).ToList

                Dim CAN_Idtbl2 As List(Of String) = App_CAN_Id_MultiDevice.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).ToList

                For i = 0 To CAN_Idtbl1.Count - 1

                    Dim CurrentCAN_Id As String = CAN_Idtbl1(i)
                    ' App ids pair with ToEcu ids by position, for example "7E0 7E1" with "7E8"
                    ' gives 7E0/7E8 and 7E1 with an empty App id.
                    Dim App_CAN_CurrentCAN_Id As String = If(i < CAN_Idtbl2.Count, CAN_Idtbl2(i), "")

                    Dim CurRow As DataRow = MyDatatableCloned.NewRow

                    For Each column As DataColumn In MyDataTableOrg.Columns

                        CurRow(column.ColumnName) = MyDataTableOrg.Rows(Idx).Item(column.ColumnName)

                        Select Case column.ColumnName

                            Case "DeviceName"

                                Dim DevNameBase As String = If(IsDBNull(LocRow.Item(column)), "", LocRow.Item(column))
                                ' Each expanded row gets a distinct name such as NAME#7E0, built
                                ' from the base name and the ToEcu id.
                                CurRow(column.ColumnName) = DevNameBase & "#" & CurrentCAN_Id

                            Case "ToEcu_App_CAN_Id"

                                CurRow(column.ColumnName) = CurrentCAN_Id

                            Case "App_CAN_Id"

                                CurRow(column.ColumnName) = App_CAN_CurrentCAN_Id

                        End Select

                    Next

                    ' OriginalDeviceIndex points back to the row position in the Devices table,
                    ' which the index-based accessors here expect.
                    CurRow("OriginalDeviceIndex") = Idx

                    MyDatatableCloned.Rows.Add(CurRow)

                Next

            Else

                ' Rows that are not expanded are copied column by column and still receive
                ' OriginalDeviceIndex.
                Dim CurRow As DataRow = MyDatatableCloned.NewRow

                For Each column As DataColumn In MyDataTableOrg.Columns

                    CurRow(column.ColumnName) = MyDataTableOrg.Rows(Idx).Item(column.ColumnName)

                Next
                CurRow("OriginalDeviceIndex") = Idx
                MyDatatableCloned.Rows.Add(CurRow)

            End If

        Next

        Return MyDatatableCloned

    End Function

    ''' <summary>
    ''' Returns the smallest non-negative ID not yet used in the Devices table.
    ''' </summary>
    Public Function GetFirstFree() As Integer

        ' An empty filter with sort "ID" returns every row in ascending ID order.
        Dim FoundRow As DataRow() = deviceListDataSet.Tables("Devices").Select("", "ID")

        Dim IDToSearch As Integer = 0

        For j As Integer = 0 To FoundRow.Length - 1

            ' The first sorted ID above the expected counter marks a gap, for example IDs 0, 1, 3
            ' give 2.
            If CInt(FoundRow(j).Item("ID")) > IDToSearch Then Return IDToSearch

            IDToSearch = IDToSearch + 1

        Next

        ' With no gap the result is the row count, for example IDs 0, 1, 2 give 3; duplicate IDs
        ' push the result past the largest ID.
        Return IDToSearch

    End Function

    '##MODULE_FUNCTION DtbHa_tabelle_nuovo_kernel(int IndiceDevice) As Boolean
    Public Function DtbHa_tabelle_nuovo_kernel(ByVal deviceIndex As Integer) As Boolean
        ' deviceIndex is the row position in the Devices table, as in every index-based accessor
        ' below.
        DtbHa_tabelle_nuovo_kernel = CBool(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("NewKernel"))
    End Function

    '##MODULE_FUNCTION DtbHa_Calibrazioni_Trasmissibili(int IndiceDevice) As Boolean
    Public Function DtbHa_Calibrazioni_Trasmissibili(ByVal deviceIndex As Integer) As Boolean
        ' The count is converted to Byte, so a stored value outside 0 to 255 raises an overflow
        ' exception rather than returning a result.
        DtbHa_Calibrazioni_Trasmissibili = CByte(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("UpLoadableMainCalibrationCount")) > 0
    End Function

    '##MODULE_FUNCTION DtbHa_Calibrazioni_SETUP_Trasmissibili(int IndiceDevice) As Boolean
    Public Function DtbHa_Calibrazioni_SETUP_Trasmissibili(ByVal deviceIndex As Integer) As Boolean
        DtbHa_Calibrazioni_SETUP_Trasmissibili = CByte(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("UpLoadableSetupCalibrationCount")) > 0
    End Function

    '##MODULE_FUNCTION DtbHa_Calibrazioni_LEARN_Trasmissibili(int IndiceDevice) As Boolean
    Public Function DtbHa_Calibrazioni_LEARN_Trasmissibili(ByVal deviceIndex As Integer) As Boolean
        DtbHa_Calibrazioni_LEARN_Trasmissibili = CByte(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("UpLoadableLearnCalibrationCount")) > 0
    End Function

    '##MODULE_FUNCTION DtbHa_Calibrazioni_CUSTOM_Trasmissibili(int IndiceDevice) As Boolean
    Public Function DtbHa_Calibrazioni_CUSTOM_Trasmissibili(ByVal deviceIndex As Integer) As Boolean

        Dim MyCount As Byte = 0

        ' Tables without the custom count column report no custom calibrations instead of failing.
        If deviceListDataSet.Tables("Devices").Columns.Contains("UpLoadableCustomCalibrationCount") Then
            MyCount = CByte(deviceListDataSet.Tables("Devices").Rows(deviceIndex)("UpLoadableCustomCalibrationCount"))
        End If

        DtbHa_Calibrazioni_CUSTOM_Trasmissibili = MyCount > 0

    End Function

    '##MODULE_FUNCTION DtbHa_Binari(int IndiceDevice) As Boolean
    Public Function DtbHa_Binari(ByVal deviceIndex As Integer) As Boolean
        DtbHa_Binari = CByte(deviceListDataSet.Tables("Devices").Rows(deviceIndex)("BinariesCount")) > 0
    End Function

    '##MODULE_FUNCTION DtbHa_MapInsideFw(int) As Boolean
    Public Function DtbHa_MapInsideFw(ByVal deviceIndex As Integer) As Boolean
        ' Reads the same MapMerge column as DtbMapTogetherWithFW, so both functions always agree.
        DtbHa_MapInsideFw = CType(deviceListDataSet.Tables("Devices").Rows(deviceIndex)("MapMerge"), Boolean)
    End Function

    '##MODULE_FUNCTION DtbMapTogetherWithFW(int) As Boolean
    Public Function DtbMapTogetherWithFW(ByVal deviceIndex As Integer) As Boolean
        ' Same MapMerge value as DtbHa_MapInsideFw.
        DtbMapTogetherWithFW = CType(deviceListDataSet.Tables("Devices").Rows(deviceIndex)("MapMerge"), Boolean)
    End Function

    '##MODULE_FUNCTION DtbHaTabellaLearn(int IndiceDevice) As Boolean
    Public Overloads Function DtbHaTabellaLearn(ByVal deviceIndex As Integer) As Boolean
        DtbHaTabellaLearn = CBool(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Learn"))
    End Function

    '##MODULE_FUNCTION DtbHaTabellaLearn(string NomeFileDatabase) As Boolean
    Public Overloads Function DtbHaTabellaLearn(ByVal NomeFileDatabase As String) As Boolean

        ' The name can be given in any form accepted by the lookup; a negative index means no
        ' device matched.
        Dim deviceIndex As Integer = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(NomeFileDatabase)

        ' An unknown device reports no Learn table instead of raising.
        If deviceIndex < 0 Then Return False

        DtbHaTabellaLearn = CBool(deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Learn"))

    End Function

    '##MODULE_FUNCTION DtbHaTabellaLearnEEnableLearnPerF5Display(string NomeFileDatabase) As Boolean
    Public Function DtbHaTabellaLearnEEnableLearnPerF5Display(ByVal NomeFileDatabase As String) As Boolean

        ' No not-found check here, so an unresolved name gives index -1, which the Rows indexer
        ' rejects with an exception.
        Dim IndiceDevice As Integer = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(NomeFileDatabase)

        DtbHaTabellaLearnEEnableLearnPerF5Display = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("LearnEnable"))

    End Function

    '##MODULE_FUNCTION DtbHaTabellaSetup(int IndiceDevice) As Boolean
    Public Function DtbHaTabellaSetup(ByVal IndiceDevice As Integer) As Boolean
        DtbHaTabellaSetup = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("ConfigMap"))
    End Function
    '##MODULE_FUNCTION DtbHaTabellaCustom(int IndiceDevice) As Boolean
    Public Function DtbHaTabellaCustom(ByVal IndiceDevice As Integer) As Boolean

        ' Tables without the CustomCalibration column report False.
        If deviceListDataSet.Tables("Devices").Columns.Contains("CustomCalibration") Then

            DtbHaTabellaCustom = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("CustomCalibration"))

        Else

            DtbHaTabellaCustom = False

        End If

    End Function

    '##MODULE_FUNCTION DtbHaMemoryUpload(int IndiceDevice) As Boolean
    Public Function DtbHaMemoryUpload(ByVal IndiceDevice As Integer) As Boolean
        DtbHaMemoryUpload = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("DownloadAddresses"))
    End Function

    '##MODULE_FUNCTION DtbHaEngineOnOff(int IndiceDevice) As Boolean
    Public Overloads Function DtbHaEngineOnOff(ByVal IndiceDevice As Integer) As Boolean
        DtbHaEngineOnOff = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("EngineOnOff"))
    End Function

    '##MODULE_FUNCTION DtbHaEngineOnOff(string) As Boolean
    Public Overloads Function DtbHaEngineOnOff(ByVal NomeFileDatabase As String) As Boolean

        Dim IndiceDevice As Integer

        ' As in the other string overload, an unresolved name gives a negative index, which Rows
        ' rejects.
        IndiceDevice = GetDevice_DeviceIndex_FromDeviceIDInAnyForm(NomeFileDatabase)

        Return CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("EngineOnOff"))

    End Function

    '##MODULE_FUNCTION GetDtbLasta2lIniFileName(int) As String
    Public Function GetDtbLasta2lIniFileName(ByVal IndiceDevice As Integer) As String
        GetDtbLasta2lIniFileName = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "a2lIniFileName")
    End Function

    '##MODULE_FUNCTION GetDtbLasta2lOutputFileName(int) As String
    Public Function GetDtbLasta2lOutputFileName(ByVal IndiceDevice As Integer) As String
        GetDtbLasta2lOutputFileName = StringaNonNull(deviceListDataSet.Tables("Devices").Rows(IndiceDevice), "a2lOutputFileName")
    End Function

    '##MODULE_SUBROUTINE SetDtbDescription(IRemoteDeviceManagementInterface, int, string)
    Public Sub SetDtbDescription(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        ' Each setter changes one field and saves the whole device list at once, so repeated calls
        ' save repeatedly.
        deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("Description") = var
        SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
    End Sub

    '##MODULE_SUBROUTINE SetDtbElfEstName(IRemoteDeviceManagementInterface, int, string)
    Public Sub SetDtbElfEstName(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item(ElfEstNameIndevices) = var
        SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
    End Sub

    '##MODULE_SUBROUTINE SetDtbLasta2lIniFileName( string)
    Public Sub SetDtbLasta2lIniFileName(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("a2lIniFileName") = var
        SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
    End Sub

    '##MODULE_SUBROUTINE SetDtbLasta2lOutputFileName( string)
    Public Sub SetDtbLasta2lOutputFileName(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("a2lOutputFileName") = var
        SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)
    End Sub

    '##MODULE_FUNCTION DtbHaAsap(int IndiceDevice) As Boolean 'ECTAgent32
    Public Function DtbHaAsap(ByVal IndiceDevice As Integer) As Boolean
        DtbHaAsap = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("AsapEnable"))
    End Function

    '##MODULE_FUNCTION DtbHaOscilloscopio(int IndiceDevice) As Boolean 'ECTAgent32
    Public Function DtbHaOscilloscopio(ByVal IndiceDevice As Integer) As Boolean
        DtbHaOscilloscopio = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("OscilloscopeEnable"))
    End Function

    '##MODULE_FUNCTION DtbHaDiagReset(int IndiceDevice) As Boolean 'ECTAgent32
    Public Function DtbHaDiagReset(ByVal IndiceDevice As Integer) As Boolean
        DtbHaDiagReset = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("DiagReset"))
    End Function

    '##MODULE_FUNCTION DtbHaCounterReset(int IndiceDevice) As Boolean 'ECTAgent32
    Public Function DtbHaCounterReset(ByVal IndiceDevice As Integer) As Boolean
        DtbHaCounterReset = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("CounterReset"))
    End Function

    '##MODULE_FUNCTION DtbHaDiagOut(int IndiceDevice) As Boolean 'ECTAgent32
    Public Function DtbHaDiagOut(ByVal IndiceDevice As Integer) As Boolean
        DtbHaDiagOut = CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("DiagOut"))
    End Function

    Public Function AlmenoUnaCalibrazionePrincipaleHaUnCollegamentoaUnaTabellaDiLearnConIndirizzoConsistente(ByVal IndiceDevice As Integer) As Boolean

        ' Reads the LearnProg flag of the row at this position.
        Return CBool(deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("LearnProg"))

    End Function

    '##MODULE_FUNCTION DtbHaTabellaLearnDownloadable(int DeviceIndex) As Boolean
    Public Function DtbHaTabellaLearnDownloadable(ByVal IndiceDevice As Integer) As Boolean
        ' Converting the count to Boolean gives True for any non-zero count.
        DtbHaTabellaLearnDownloadable = CType(deviceListDataSet.Tables("Devices").Rows(IndiceDevice)("DownloadableLearnCalibrationCount"), Boolean)
    End Function

    '##MODULE_FUNCTION DtbHaTabellaLearnUploadable(int DeviceIndex) As Boolean
    Public Function DtbHaTabellaLearnUploadable(ByVal IndiceDevice As Integer) As Boolean
        DtbHaTabellaLearnUploadable = CType(deviceListDataSet.Tables("Devices").Rows(IndiceDevice)("UploadableLearnCalibrationCount"), Boolean)
    End Function

    '##MODULE_SUBROUTINE SetDeviceAsMain(IRemoteDeviceManagementInterface, int)
    Public Sub SetDeviceAsMain(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer)

        ' Every row sharing this base name belongs to the same group; exactly one of them is
        ' marked Main.
        Dim BaseName As String = GetDevice_BaseName_FromDeviceIndex(IndiceDevice)

        For i = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1

            If GetDevice_BaseName_FromDeviceIndex(i) = BaseName Then

                If i = IndiceDevice Then

                    deviceListDataSet.Tables("Devices").Rows(i).Item("Main") = True

                Else

                    deviceListDataSet.Tables("Devices").Rows(i).Item("Main") = False

                End If

                ' Rows with children, the family rows, take on the chosen device's settings so the
                ' family reflects its main device.
                If CInt(deviceListDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) > 0 Then

                    For Each column As DataColumn In deviceListDataSet.Tables("Devices").Columns

                        Select Case column.ColumnName

                            ' ID, ChildrenCount and Main stay as they are, which keeps the row's
                            ' identity and role.
                            Case "ID",
                                 "ChildrenCount",
                                 "Main"

                            Case Else
                                ' A column that cannot be assigned is skipped on its own, so the
                                ' other columns are still copied.
                                Try
                                    deviceListDataSet.Tables("Devices").Rows(i).Item(column.ColumnName) =
                                        deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item(column.ColumnName)
                                Catch
                                End Try


                        End Select
                    Next

                End If

            End If

        Next

        ' The changes are saved once after all rows of the group are updated.
        SaveDevicesXML(MyRemotableDatabaseManagementInterfaceObj)

    End Sub

End Class

End Namespace
