' Fills the transfer page's three file grids (binary list, general calibration list and setup
' calibration list) from a folder, choosing what to show from TransmitPageMode, ActiveCategory and
' the device's MemoryMap table. LoadDeviceData must run first: it rebuilds CachedDataSet from the
' device read, adds the Binary_Format column when needed, then calls RefreshMemoryMap.
' RefreshCalibrationLists saves each grid's selected Name and clears the grids. It refills them
' through FillFileList or AddCalibrationRows, then restores selection and scroll position.
' FillFileList gathers files by extension, filters them, sorts them with FileWriteTimeComparer and
' appends one row per file.
Imports System.IO
Imports LandaVik.StringModule
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports ECTDbClassLibrary.ZenbeDor
Imports AppSession.DeviceSetupModule
Imports DeviceTools.DeviceGridSelection
Imports DeviceGridHelpers.DeviceGridUtilities
Imports Constants.DeviceHelpers
Imports CalibrationUtilities

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

#Region "Funzioni FileTras"

    ''' <summary>
    ''' Appends rows and never clears the grid, so callers clear it first; binary mode relies on
    ''' this to stack four extensions in one grid. CDFX files, or S19/S28/S37 files, are added only
    ''' when includeExtras and the matching flag are both True. The grid is disabled while filling
    ''' and then returned to its earlier Enabled state.
    ''' </summary>
    Private Sub FillFileList(folderPath As String, includeExtras As Boolean, extension As String, grid As DataGridView, includeCdfx As Boolean, includeSRecords As Boolean)
        Dim rowValues(3) As String
        Dim wasEnabled As Boolean

        wasEnabled = grid.Enabled
        grid.Enabled = False
        ' Removes every dot, so ".HDR" and "HDR" both give the pattern "*.HDR"; callers may pass
        ' either form.
        extension = Replace(extension, ".", "")
        ' Starts empty, so a missing folder leaves UBound at -1 and no rows are added.
        Dim files() As String = {}
        Try
            If System.IO.Directory.Exists(folderPath) Then
                files = System.IO.Directory.GetFiles(folderPath, "*." & extension)
                If includeCdfx Then
                    If includeExtras Then
                        Dim cdfxFiles() As String
                        cdfxFiles = System.IO.Directory.GetFiles(folderPath, "*.CDFX")
                        ' Grows the array and then copies the new names into its tail: with 3
                        ' files and 2 CDFX files the length becomes 5 and the CDFX names land at
                        ' indices 3 and 4.
                        Array.Resize(files, files.Length + cdfxFiles.Length)
                        Array.Copy(cdfxFiles, 0, files, files.Length - cdfxFiles.Length, cdfxFiles.Length)
                    End If
                End If

                If includeSRecords Then
                    If includeExtras Then
                        Dim s19Files() As String
                        Dim s28Files() As String
                        Dim s37Files() As String
                        s19Files = System.IO.Directory.GetFiles(folderPath, "*.S19")
                        Array.Resize(files, files.Length + s19Files.Length)
                        Array.Copy(s19Files, 0, files, files.Length - s19Files.Length, s19Files.Length)


                        s28Files = System.IO.Directory.GetFiles(folderPath, "*.S28")
                        Array.Resize(files, files.Length + s28Files.Length)
                        Array.Copy(s28Files, 0, files, files.Length - s28Files.Length, s28Files.Length)

                        s37Files = System.IO.Directory.GetFiles(folderPath, "*.S37")
                        Array.Resize(files, files.Length + s37Files.Length)
                        Array.Copy(s37Files, 0, files, files.Length - s37Files.Length, s37Files.Length)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are only logged; names gathered before a failing GetFiles call are still
            ' listed below.
            SuperDebugPrint(ex.Message)
        End Try

        Dim comparer As New FileWriteTimeComparer
        ' UBound of an empty array is -1, so this skips all work when nothing was found.
        If UBound(files) >= 0 Then
            Dim fileList As New List(Of String)
            fileList = files.ToList

            ' Drops every path for which ValidateAddressText returns True.
            fileList.RemoveAll(AddressOf ValidateAddressText)

            If fileList.Count > 0 Then
                files = fileList.ToArray

                System.Array.Sort(files, comparer)

                If UBound(files) >= 0 Then
                    For fileIndex = 0 To UBound(files)
                        ' Column 0 is left blank; columns 1 to 3 hold the file name, last write
                        ' time and size in bytes, converted to text.
                        rowValues(0) = ""
                        rowValues(1) = Path.GetFileName(files(fileIndex))
                        rowValues(2) = VB6_Formatxx(File.GetLastWriteTime(files(fileIndex)), "yyyy/MM/dd HH:mm")
                        rowValues(3) = New System.IO.FileInfo(files(fileIndex)).Length
                        grid.Rows.Add(rowValues)
                    Next fileIndex
                End If
            End If
        End If
        ' Runs even when no rows were added, so the scrollbar display is corrected after every
        ' fill.
        CorreggiRappresentazioneVerticalScrollBarDataGridView(grid)
        grid.Enabled = wasEnabled
    End Sub

    ''' <summary>
    ''' Returns True for Nothing, for an empty string and for strings made only of whitespace
    ''' characters.
    ''' </summary>
    Private Function IsBlank(text As String) As Boolean
        Dim charIndex As Integer

        If text Is Nothing Then Return True
        For charIndex = 0 To text.Length - 1
            If Not Char.IsWhiteSpace(text(charIndex)) Then Return False
        Next
        Return True
    End Function


#End Region

    ''' <summary>
    ''' In mode 0 only the binary grid is refilled, and the general and setup grids stay cleared and
    ''' disabled. Other modes refill the binary grid from MemoryMap rows (except mode 2) and decide
    ''' separately whether to show each calibration grid.
    ''' </summary>
    Private Sub RefreshCalibrationLists(folderPath As String)
        Dim hasTransferRows As Boolean

        'Carico la tabella dei dati binari
        ListaBin.Enabled = False
        Dim selectedBin As String
        ' Each grid's selected Name is read before clearing so that SetCurrentItem can reselect it
        ' after the refill.
        selectedBin = GetCurrentItem(ListaBin, "Name")

        ListaBin.Rows.Clear()
        ListaBin.Tag = ""
        GeneralCalibrationList.Enabled = False
        Dim selectedGeneral As String
        selectedGeneral = GetCurrentItem(GeneralCalibrationList, "Name")
        GeneralCalibrationList.Rows.Clear()
        GeneralCalibrationList.Tag = ""
        SetupCalibrationList.Enabled = False
        Dim selectedSetup As String
        selectedSetup = GetCurrentItem(SetupCalibrationList, "Name")
        SetupCalibrationList.Rows.Clear()
        SetupCalibrationList.Tag = ""
        ' Stays disabled unless the mixed-table branch below finds rows to send.
        TrasmettiFirmware.Enabled = False


        Dim calibrationTypeExtension As String
        calibrationTypeExtension = GetSelectedCalibrationExtension()
        Dim defaultExtension As String
        defaultExtension = GetDefaultCalibrationExtensionBasedOnCategoryandExtraCustomExtension(ActiveCategory, calibrationTypeExtension)

        ' The four calls append into the same grid, and the sort order is restored once after all
        ' of them.
        If TransmitPageMode = 0 Then  'se sono nello stato "SOLO BINARIO"
            FillFileList(folderPath, False, ".HDR", ListaBin, False, False)
            FillFileList(folderPath, False, ".CPT", ListaBin, False, False)
            FillFileList(folderPath, False, ".HDP", ListaBin, False, False)
            FillFileList(folderPath, False, ".CRP", ListaBin, False, False)
            RestoreGridSortOrder(WorkingFolder, ListaBin, 1)
            TrasmettiFirmware.Visible = False
            TrasmettiBinario.Visible = True
            TrasmettiBinario.Enabled = ListaBin.Rows.Count > 0
        Else 'nel caso di tabella mista allora prima di caricare le tabelle interne ai file*.tab, carico i files dei dati binari 
            TrasmettiFirmware.Visible = True
            ' Mode 2 leaves the binary grid empty; only the other non-zero modes fill it from the
            ' MemoryMap.
            If TransmitPageMode <> 2 Then

                Dim tableName As String = "MemoryMap"

                If CachedDataSet IsNot Nothing Then
                    If CachedDataSet.Tables.Count > 0 Then
                        ' Str adds a leading space for positive numbers, giving filters like
                        ' "(ToDeviceVia= 1)". The result is the MemoryMap rows whose ToDeviceVia
                        ' is 1, 2, 3 or 4.
                        Dim transferRows() As DataRow = CachedDataSet.Tables("MemoryMap").Select("(ToDeviceVia=" & Str(CByte(1)) & ") OR (ToDeviceVia=" & Str(CByte(3)) & ") OR (ToDeviceVia=" & Str(CByte(2)) & ") OR (ToDeviceVia=" & Str(CByte(4)) & ")")
                        hasTransferRows = transferRows.Length > 0
                        Dim extensions As New List(Of String)
                        ' The extensions are passed without dots, matching the convention
                        ' FillFileList uses.
                        extensions.AddRange({Replace(".TAB", ".", ""), Replace(".ECF", ".", "")})
                        AddCalibrationRows(folderPath, False, CachedDataSet, ListaBin, tableName, extensions, hasTransferRows, True, False, False)
                        RestoreGridSortOrder(WorkingFolder, ListaBin, 1)
                    End If
                End If
                TrasmettiFirmware.Enabled = ListaBin.Rows.Count > 0
            End If
        End If
        SetCurrentItem(ListaBin, "Name", selectedBin)
        If ListaBin.SelectedRows.Count > 0 Then
            Try
                ' A failure while scrolling to the restored selection is ignored, so the grid
                ' keeps its current scroll position.
                ListaBin.FirstDisplayedScrollingRowIndex = ListaBin.SelectedRows(0).Index
            Catch ex As Exception
            End Try
        End If
        ListaBin.Enabled = True
        ListaBin.Visible = True
        ListaBin.Refresh()


        ' Collapsing Panel2 hides both calibration grids in binary-only mode.
        If TransmitPageMode = 0 Then   'BINARIO
            BinariETabelleSplitContainer.Panel2Collapsed = True
        Else    'TABELLA O SOLO BINARIO
            Dim showGeneral As Boolean
            showGeneral = False
            ' The general grid is shown in mode 1, or in mode 2 for categories C04, C73 and
            ' C40_UniversalArch. In either case a MemoryMap row must match: with ID "tab" and
            ' defaultExtension ".TAB", ".TAB" equals ".TAB" after UCase, and CalibrationType must
            ' also equal ActiveCategory.
            If TransmitPageMode = 1 Or (TransmitPageMode = 2 And (ActiveCategory = LandaVik.LorneNex.SoftwareCategory.Firmware_C04 Or ActiveCategory = LandaVik.LorneNex.SoftwareCategory.Firmware_C73 Or ActiveCategory = LandaVik.LorneNex.SoftwareCategory.Firmware_C40_UniversalArch)) Then
                If CachedDataSet IsNot Nothing Then
                    If CachedDataSet.Tables.Count > 0 Then
                        For Each memMapRow As DataRow In CachedDataSet.Tables("MemoryMap").Rows
                            If "." & UCase(memMapRow.Item("ID")) = UCase(defaultExtension) And CInt(memMapRow.Item("CalibrationType")) = ActiveCategory Then
                                showGeneral = True
                                ' Leaves both loops at the first matching row.
                                GoTo SkipChkCal
                            End If
                        Next
                    End If
                End If
            End If
SkipChkCal:

            If showGeneral Then
                ' CDFX and S-record files are added only when no refresh is pending.
                FillFileList(folderPath, True, defaultExtension, GeneralCalibrationList, Not IsRefreshPending, Not IsRefreshPending)
                RestoreGridSortOrder(WorkingFolder, GeneralCalibrationList, 1)
                BinariETabelleSplitContainer.Panel2Collapsed = False
            Else
                BinariETabelleSplitContainer.Panel2Collapsed = True
            End If

            Dim showSetup As Boolean = False

            ' The setup grid needs mode 1, or mode 2 with category C41, plus a MemoryMap row whose
            ' ID is "ECF".
            If TransmitPageMode = 1 Or (TransmitPageMode = 2 And ActiveCategory = LandaVik.LorneNex.SoftwareCategory.Firmware_C41) Then
                If CachedDataSet IsNot Nothing Then
                    If CachedDataSet.Tables.Count > 0 Then
                        For Each setupRow As DataRow In CachedDataSet.Tables("MemoryMap").Rows
                            If "." & UCase(setupRow.Item("ID")) = UCase(Trim(".ECF")) Then
                                ' The second "=" is a comparison, so showSetup becomes True only
                                ' when SetupMapEnabled is 1.
                                showSetup = SetupMapEnabled = 1
                                GoTo SkipMin
                            End If
                        Next
                    End If
                End If
            End If
SkipMin:
            If showSetup Then
                ' FillFileList strips the dot from ".ECF"; CDFX and S-record files are always
                ' included here.
                FillFileList(folderPath, True, UCase(Trim(".ECF")), SetupCalibrationList, True, True)
                RestoreGridSortOrder(WorkingFolder, SetupCalibrationList, 1)
                CalibrationSplitContainer.Panel2Collapsed = False
            Else
                CalibrationSplitContainer.Panel2Collapsed = True
            End If


            SetCurrentItem(GeneralCalibrationList, "Name", selectedGeneral)
            If GeneralCalibrationList.SelectedRows.Count > 0 Then
                Try
                    GeneralCalibrationList.FirstDisplayedScrollingRowIndex = GeneralCalibrationList.SelectedRows(0).Index
                Catch ex As Exception
                End Try
            End If
            GeneralCalibrationList.Enabled = True
            GeneralCalibrationList.Visible = True
            GeneralCalibrationList.Refresh()

            SetCurrentItem(SetupCalibrationList, "Name", selectedSetup)
            If SetupCalibrationList.SelectedRows.Count > 0 Then
                Try
                    SetupCalibrationList.FirstDisplayedScrollingRowIndex = SetupCalibrationList.SelectedRows(0).Index
                Catch ex As Exception
                End Try
            End If
            SetupCalibrationList.Enabled = True
            SetupCalibrationList.Visible = True
            SetupCalibrationList.Refresh()
        End If

        ' Scrollbar correction is applied only to grids that are visible.
        If ListaBin.Visible Then CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaBin)
        If GeneralCalibrationList.Visible Then CorreggiRappresentazioneVerticalScrollBarDataGridView(GeneralCalibrationList)
        If SetupCalibrationList.Visible Then CorreggiRappresentazioneVerticalScrollBarDataGridView(SetupCalibrationList)

        UpdateButtonRowLayouts()
    End Sub

    ''' <summary>
    ''' Turns the stored "ListaDestTab" setting into a calibration extension and falls back to
    ''' ".TAB". Val("") gives 0, so an empty setting picks the first entry when the list has items.
    ''' A setting of "2" with three items returns _calibrationIds(2). The bounds are checked against
    ''' GeneralTargetCalibrationList but the value is read from _calibrationIds, so the two must
    ''' stay parallel.
    ''' </summary>
    Private Function GetSelectedCalibrationExtension() As String
        'Questa funzione è utilizzata per inizializzare il calibration type delle elaborazioni
        Dim extension As String = ""
        Dim selectedIndex As Integer = -1
        Try
            ' A failing read leaves the index at -1, which leads to the ".TAB" default.
            selectedIndex = Val(DevicesXml.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, SettingsSection, WorkingFolder, "ListaDestTab", False))
        Catch ex As Exception
        End Try
        If selectedIndex >= 0 And selectedIndex < Me.GeneralTargetCalibrationList.Items.Count Then extension = _calibrationIds.Item(selectedIndex) Else extension = ".TAB"

        Return extension
    End Function

    ''' <summary>
    ''' Loads the device's data into a fresh CachedDataSet. If the read fails the dataset stays
    ''' empty (Tables.Count 0), which RefreshCalibrationLists checks before touching MemoryMap.
    ''' </summary>
    Private Sub LoadDeviceData(deviceId As String)
        _currentDeviceId = deviceId

        Dim deviceIndex As Integer
        Dim isLocked As Boolean


        deviceIndex = DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(deviceId)
        _isBinaryDevice = DevicesXml.DtbHa_Binari(deviceIndex)


        ' The previous dataset is disposed, so no MemoryMap from an earlier device survives into
        ' the new load.
        If CachedDataSet IsNot Nothing Then CachedDataSet.Dispose()
        CachedDataSet = New DataSet()


        Dim signatureExists As Boolean
        Dim signatureIsOk As Boolean
        Dim signatureValue As String
        Dim databaseIsEncrypted As Boolean
        Dim databaseIsPasswordProtected As Boolean

        signatureExists = False
        signatureIsOk = False
        signatureValue = ""

        isLocked = False
        databaseIsEncrypted = False
        databaseIsPasswordProtected = False

        If DevicesXml.MyRead_DEVICE_MACRO(RemoteDevice, Remotable32Agent, AlterDevice, CachedDataSet, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(deviceId), isLocked, signatureExists, signatureIsOk, signatureValue, False, databaseIsEncrypted, databaseIsPasswordProtected, False, True) Then
            Dim deviceKey As String

            deviceKey = ""
            DeviceCalibrationBridge.ReadDeviceProperties(CachedDataSet, databaseIsEncrypted, deviceId, deviceKey)
            ' LoadedDeviceId and IsLoadedDeviceEncrypted change only on a successful read; after a
            ' failure they still describe the earlier device.
            LoadedDeviceId = _currentDeviceId
            IsLoadedDeviceEncrypted = databaseIsEncrypted
            ' The column is added before RefreshMemoryMap runs, so the refreshed memory map
            ' already includes it.
            AddBinaryFormatColumn(CachedDataSet)

            RefreshMemoryMap()

            Dim childrenCount As Integer
            ' Reads ChildrenCount from the row at the same index found by
            ' GetDevice_DeviceIndex_FromDeviceIDInAnyForm; a count of zero or less marks the
            ' device as childless.
            childrenCount = DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("ChildrenCount")
            Me._deviceHasNoChildren = childrenCount <= 0

        Else
            Me._deviceHasNoChildren = False

        End If

    End Sub

    ''' <summary>
    ''' Acts only when a MemoryMap table exists and holds at least one row with ToDeviceVia = 2. The
    ''' Contains check keeps repeated loads from adding the column twice, and every existing row
    ''' starts at False.
    ''' </summary>
    Private Sub AddBinaryFormatColumn(memMapData As DataSet)
        'aggiunge un campo per tenere traccia degli elementi da forzare in formato binario

        If memMapData.Tables.Contains("MemoryMap") AndAlso memMapData.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(2))).Length > 0 Then
            If Not memMapData.Tables("MemoryMap").Columns.Contains("Binary_Format") Then
                Dim binaryColumn As DataColumn = AggiungiCampo("Binary_Format", 1, False)
                memMapData.Tables("MemoryMap").Columns.Add(binaryColumn)
                For Each memMapRow As DataRow In memMapData.Tables("MemoryMap").Rows
                    memMapRow("Binary_Format") = False
                Next
            End If
        End If

    End Sub


End Class
End Namespace
