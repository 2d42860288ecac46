' Saves and restores the calibration editor's workspace: which calibrations are open, on which
' device and in what mode, plus the main window's state and bounds. ExportWorkspace writes a
' Tools/CalibrationContents data set to a ~Export_ file and keeps a per-user recent list keyed by
' calibration and stamped with a date. ImportWorkspace reads the same schema from a ~Import_ file
' and reopens each entry through AssignCalibrationSilently. AssignCalibrationCore matches devices
' against StartupModule.DeviceTable, so that table must be loaded first, and after each successful
' load it calls ExportWorkspace again, which does nothing while StartupModule.DeviceAlterFlag is
' set.
Imports System.IO
Imports System.Xml
Imports LandaVik
Imports GallaNor
Imports App.Data
Imports App.State
Imports App.Security
Imports App.MenuLocalization
Imports AppOptions
Imports CalibrationEditorCore
Imports CalibrationGrid
Imports CalibrationGrid2
Imports CalibrationMessaging
Imports StatusBarUpdates
Imports DeviceHelpers

Namespace ReportServices
Module WorkspaceState
    ''' <summary>
    ''' Gate for ExportWorkspace: nothing is written while it is False. ClearWorkspaceFiles resets
    ''' it to False before deleting the workspace files.
    ''' </summary>
    Public ExportPending As Boolean

    ''' <summary>
    ''' Suffix of both workspace file names, giving ~Export_CalibrationEditor and
    ''' ~Import_CalibrationEditor inside the workspace folder.
    ''' </summary>
    Private Const WorkspaceToolName As String = "CalibrationEditor"

    ''' <summary>
    ''' Writes the workspace in two steps: first the ~Export_ snapshot of the window bounds and
    ''' every open, saved, non-reference calibration; then, when at least one non-reference window
    ''' exists, it merges the loaded calibrations into the per-user recent list and writes that
    ''' back. AssignCalibrationCore calls it after each successful load, so restoring a workspace
    ''' also refreshes both files.
    ''' </summary>
    Public Sub ExportWorkspace()
        ' While DeviceAlterFlag is set, which ImportWorkspace does for a SilentMode workspace, the
        ' whole export is skipped, so a silent import never overwrites the snapshot or the recent
        ' list.
        If Not StartupModule.DeviceAlterFlag Then
            ' These flags are only passed to the read and write helpers; their values afterwards
            ' are not read here.
            Dim IsOnLineActive_OLD As Boolean = False
            Dim IsOnLineActive As Boolean = False
            Dim ChartCursorXActive As Boolean = False
            If ExportPending Then

                Dim WorkSpaceFullPath As String
                WorkSpaceFullPath = Folders.GetWorkspaceDirectory("")
                ' A missing workspace folder ends the export without writing either file; this
                ' folder is not created here, unlike the per-user recent folder below.
                If IO.Directory.Exists(WorkSpaceFullPath) Then

                    Dim InfoWorkspaceFileNameString As String
                    InfoWorkspaceFileNameString = WorkSpaceFullPath & "\~Export_" & WorkspaceToolName

                    ' The data set is built from scratch on every call, so the snapshot reflects
                    ' only the current state and nothing from an earlier export. Tools holds a
                    ' single row for the editor window.
                    Dim dsif As New DataSet With {.DataSetName = "CalibrationEditor_WorkSpace"}
                    dsif.Tables.Add("Tools")
                    With dsif.Tables("Tools")
                        .Columns.Add("ID", System.Type.GetType("System.String"))
                        .Columns.Add("OnLine", System.Type.GetType("System.Boolean"))
                        .Columns.Add("WindowState", System.Type.GetType("System.Int32"))
                        .Columns.Add("Left", System.Type.GetType("System.Int32"))
                        .Columns.Add("Top", System.Type.GetType("System.Int32"))
                        .Columns.Add("Right", System.Type.GetType("System.Int32"))
                        .Columns.Add("Bottom", System.Type.GetType("System.Int32"))
                    End With
                    ' One row per qualifying calibration; the columns match the arguments
                    ' AssignCalibrationSilently needs to reopen it, which is how ImportWorkspace
                    ' uses the same schema.
                    dsif.Tables.Add("CalibrationContents")
                    With dsif.Tables("CalibrationContents")
                        .Columns.Add("Category", System.Type.GetType("System.Int32"))
                        .Columns.Add("DeviceName", System.Type.GetType("System.String"))
                        .Columns.Add("DeviceDescription", System.Type.GetType("System.String"))
                        .Columns.Add("Mode", System.Type.GetType("System.Int32"))
                        .Columns.Add("CalibrationName", System.Type.GetType("System.String"))
                        .Columns.Add("CalibrationType", System.Type.GetType("System.String"))
                        .Columns.Add("CalibrationIndex", System.Type.GetType("System.Int32"))
                        .Columns.Add("CalibrationObjectIndex", System.Type.GetType("System.Int32"))
                    End With

                    Dim drif As DataRow
                    With dsif.Tables("Tools")
                        .Rows.Clear()
                        drif = .NewRow
                        ' ImportWorkspace restores the window only from a row whose ID is exactly
                        ' this string, so the two literals must stay equal.
                        drif("ID") = "CalibrationEditor"
                        drif("OnLine") = CalibrationSession.IsOnline
                        ' The window state is stored as an Int32 through WindowStateInNumero and
                        ' turned back by NumeroInWindowState on import. Right and Bottom are
                        ' stored instead of Width and Height, and ImportWorkspace derives the
                        ' sizes from them.
                        drif("WindowState") = LandaVik.ProcessAndWindowModule.WindowStateInNumero(My.Forms.MainForm.WindowState)
                        drif("Left") = My.Forms.MainForm.Left
                        drif("Right") = My.Forms.MainForm.Right
                        drif("Top") = My.Forms.MainForm.Top
                        drif("Bottom") = My.Forms.MainForm.Bottom
                        .Rows.Add(drif)
                    End With
                    Dim ContentsTable As DataTable = dsif.Tables("CalibrationContents")
                    With ContentsTable
                        Dim chName As String
                        .Rows.Clear()
                        Dim i As Integer
                        ' UBound includes the last slot, so every entry of
                        ' ApplicationState.Calibrations is examined.
                        For i = 0 To UBound(ApplicationState.Calibrations)
                            With ApplicationState.Calibrations(i)
                                ' Only windows with a loaded form whose calibration is already
                                ' saved and is not a reference calibration are recorded; a new
                                ' calibration still to be saved has no file to reopen.
                                If .FormLoaded And Not .NewToBeSaved And Not .ReferenceCalibrationType Then
                                    chName = .Device_selezionato_DeviceKey
                                    ' For a device that is not a multi-device the suffix is
                                    ' stripped from the key, so such an entry is stored under its
                                    ' plain name; AssignCalibrationCore resolves both forms back
                                    ' to a device row.
                                    Dim MultiDeviceIndex As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(.Device_selezionato_fullPathDeviceName)
                                    If Not StartupModule.DeviceXmlStore.GetDevice_MultiDevice(MultiDeviceIndex) Then
                                        chName = ECTDeviceFunctions.CleanMultiDeviceSuffix(chName)
                                    End If
                                    ' A failing row is only logged and skipped; the remaining
                                    ' calibrations are still exported.
                                    Try
                                        drif = ContentsTable.NewRow
                                        drif("Category") = .Requested_Calibration_Category
                                        drif("DeviceName") = chName
                                        drif("DeviceDescription") = .device_selezionato_descrizione_IDSymbol
                                        drif("Mode") = .BasicCalibrationInfo.TabelType
                                        drif("CalibrationName") = .file_tabella
                                        drif("CalibrationType") = .descriptorName
                                        drif("CalibrationIndex") = .BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex
                                        drif("CalibrationObjectIndex") = .indice_oggetto
                                        ContentsTable.Rows.Add(drif)
                                    Catch ex As Exception
                                        CommonModuleAC.SuperDebugPrint(ex.Message)
                                    End Try
                                End If
                            End With
                        Next i
                    End With

                    ' The snapshot is written before the recent-list step, so it is kept even if
                    ' that step returns early because its folder cannot be created.
                    StartupModule.DeviceXmlStore.MyWrite_GENERAL_MACRO(StartupModule.DeviceManagement, dsif, CType(5, LorneNex.DatabaseTypeEnum), InfoWorkspaceFileNameString, IsOnLineActive_OLD)

                    dsif.Dispose()

                    ' Becomes True as soon as any calibration qualifies for the recent list; the
                    ' recent file is rewritten only in that case.
                    Dim FileFound As Boolean
                    FileFound = False
                    Dim i2 As Integer
                    ' The recent list is touched only while CountNonReferenceWindows reports at
                    ' least one non-reference calibration window.
                    i2 = CalibrationWindowManager.CountNonReferenceWindows()
                    If i2 > 0 Then
                        Dim c As String
                        ' The per-user path joins the data directory, USER and the current user
                        ' name with a .USR suffix; the recent list lives in the workspace folder
                        ' GetWorkspaceDirectory derives from it. HasRecentWorkspaces and
                        ' CountRecentByCategory build the same path, so a change must be made in
                        ' all three places.
                        c = Folders.GET_Directory_Data_ECT("") & "\USER\" & DeviceUtilities.CurrentUserName & ".USR"
                        Dim CalibrationEditorWorkSpaceRecentFullPath As String
                        CalibrationEditorWorkSpaceRecentFullPath = Folders.GetWorkspaceDirectory(c)
                        ' If the folder cannot be created the error is logged and the method
                        ' returns, leaving the recent list untouched while the snapshot is already
                        ' written.
                        If Not IO.Directory.Exists(CalibrationEditorWorkSpaceRecentFullPath) Then
                            Try
                                IO.Directory.CreateDirectory(CalibrationEditorWorkSpaceRecentFullPath)
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                Exit Sub
                            End Try
                        End If
                        Dim ds As New DataSet With {.DataSetName = "CalibrationEditorRecentWorkspaces"}
                        Dim WorkSpaceRecent_Full_FileName_String As String
                        WorkSpaceRecent_Full_FileName_String = CalibrationEditorWorkSpaceRecentFullPath & "\CalibrationEditorRecentWorkspaces"
                        ' An existing file is loaded as it is; otherwise an empty
                        ' CalibrationContents table is created. Either way the columns are checked
                        ' below before any row is matched.
                        If IO.File.Exists(WorkSpaceRecent_Full_FileName_String) Then
                            StartupModule.DeviceXmlStore.MyRead_GENERAL_MACRO(StartupModule.DeviceManagement, 6, StartupModule.AlterDeviceMode, ds, WorkSpaceRecent_Full_FileName_String, IsOnLineActive_OLD, IsOnLineActive, ChartCursorXActive)
                        Else
                            ds.Tables.Add("CalibrationContents")
                            With ds.Tables("CalibrationContents")
                                ' Unlike the snapshot table, this one carries a Date column, and
                                ' CalibrationIndex and CalibrationObjectIndex are typed as
                                ' strings.
                                .Columns.Add("Date", System.Type.GetType("System.DateTime"))
                                .Columns.Add("Category", System.Type.GetType("System.Int32"))
                                .Columns.Add("DeviceName", System.Type.GetType("System.String"))
                                .Columns.Add("DeviceDescription", System.Type.GetType("System.String"))
                                .Columns.Add("Mode", System.Type.GetType("System.Int32"))
                                .Columns.Add("CalibrationName", System.Type.GetType("System.String"))
                                .Columns.Add("CalibrationType", System.Type.GetType("System.String"))
                                .Columns.Add("CalibrationIndex", System.Type.GetType("System.String"))
                                .Columns.Add("CalibrationObjectIndex", System.Type.GetType("System.String"))
                            End With
                        End If
                        With ds.Tables("CalibrationContents")
                            ' Each column is added only when absent, so a recent file written with
                            ' fewer columns is extended in memory before rows are matched or
                            ' added; the new cells of older rows stay DBNull.
                            If Not .Columns.Contains("Date") Then
                                .Columns.Add("Date", System.Type.GetType("System.DateTime"))
                            End If
                            If Not .Columns.Contains("Category") Then
                                .Columns.Add("Category", System.Type.GetType("System.Int32"))
                            End If
                            If Not .Columns.Contains("DeviceName") Then
                                .Columns.Add("DeviceName", System.Type.GetType("System.String"))
                            End If
                            If Not .Columns.Contains("DeviceDescription") Then
                                .Columns.Add("DeviceDescription", System.Type.GetType("System.String"))
                            End If
                            If Not .Columns.Contains("Mode") Then
                                .Columns.Add("Mode", System.Type.GetType("System.Int32"))
                            End If
                            If Not .Columns.Contains("CalibrationName") Then
                                .Columns.Add("CalibrationName", System.Type.GetType("System.String"))
                            End If
                            If Not .Columns.Contains("CalibrationType") Then
                                .Columns.Add("CalibrationType", System.Type.GetType("System.String"))
                            End If
                            If Not .Columns.Contains("CalibrationIndex") Then
                                .Columns.Add("CalibrationIndex", System.Type.GetType("System.String"))
                            End If
                            If Not .Columns.Contains("CalibrationObjectIndex") Then
                                .Columns.Add("CalibrationObjectIndex", System.Type.GetType("System.String"))
                            End If
                            ' A non-empty table is passed through SortDataTable by Date ascending
                            ' and then CopyTables into the same table before any entry is matched.
                            If .Rows.Count > 0 Then
                                Dim dtSorted As DataTable
                                dtSorted = ds.Tables("CalibrationContents")
                                DataSetUtilitiesModule.SortDataTable(dtSorted, "Date", " ASC")
                                DataSetUtilitiesModule.CopyTables(dtSorted, ds.Tables("CalibrationContents"), "")
                            End If
                        End With
                        Dim dtmCurrent As Date
                        ' One timestamp is taken for the whole pass, so every calibration recorded
                        ' in this call gets the same Date.
                        dtmCurrent = Now
                        Dim RecentTable As DataTable = ds.Tables("CalibrationContents")
                        With RecentTable
                            Dim chName As String
                            Dim i As Integer
                            For i = 0 To UBound(ApplicationState.Calibrations)
                                With ApplicationState.Calibrations(i)
                                    ' Stricter than the snapshot filter: the calibration must also
                                    ' be marked CalibrazioneCaricata, so a window with a loaded
                                    ' form but no calibration in it stays out of the recent list.
                                    If .FormLoaded And .CalibrazioneCaricata And Not .NewToBeSaved And Not .ReferenceCalibrationType Then
                                        chName = .Device_selezionato_DeviceKey
                                        Dim MultiDeviceIndex As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(.Device_selezionato_fullPathDeviceName)
                                        If Not StartupModule.DeviceXmlStore.GetDevice_MultiDevice(MultiDeviceIndex) Then
                                            chName = ECTDeviceFunctions.CleanMultiDeviceSuffix(chName)
                                        End If
                                        ' Set before the Try, so the file is still rewritten when
                                        ' updating this particular row throws.
                                        FileFound = True
                                        Try
                                            Dim dr As DataRow
                                            Dim drArray() As DataRow
                                            ' An entry is identified by category, device name,
                                            ' description, mode, calibration name, type and
                                            ' memory-map index; CalibrationObjectIndex is not part
                                            ' of the key, so reopening a calibration at another
                                            ' object only refreshes the Date of its existing
                                            ' entry. String values go through EscapeFilterValue so
                                            ' an apostrophe cannot end the literal. CByte needs
                                            ' the category to fit 0 to 255, otherwise the
                                            ' exception is logged below and this calibration is
                                            ' not recorded.
                                            drArray = RecentTable.Select("Category = " & CByte(.Requested_Calibration_Category) & " And DeviceName = '" & EscapeFilterValue(chName) & "' AND DeviceDescription = '" & EscapeFilterValue(.device_selezionato_descrizione_IDSymbol) & "' AND Mode = " & .BasicCalibrationInfo.TabelType & " AND CalibrationName = '" & EscapeFilterValue(.file_tabella) & "' AND CalibrationType = '" & EscapeFilterValue(.descriptorName) & "' AND CalibrationIndex = " & .BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex)
                                            If drArray.Length > 0 Then
                                                ' A match only receives the new Date; the table is
                                                ' then passed again through SortDataTable by Date
                                                ' ascending and CopyTables, with AcceptChanges
                                                ' before and after.
                                                drArray(0)("Date") = dtmCurrent
                                                RecentTable.AcceptChanges()
                                                Dim dtOld As DataTable
                                                dtOld = ds.Tables("CalibrationContents")
                                                If dtOld.Rows.Count > 0 Then
                                                    Dim dtSorted As DataTable
                                                    dtSorted = ds.Tables("CalibrationContents")
                                                    DataSetUtilitiesModule.SortDataTable(dtSorted, "Date", " ASC")
                                                    DataSetUtilitiesModule.CopyTables(dtSorted, ds.Tables("CalibrationContents"), "")
                                                End If
                                                RecentTable.AcceptChanges()
                                            Else
                                                ' When the list holds exactly 10 rows, it is sorted
                                                ' newest first and the rows from position 10 onward
                                                ' are scanned for one of the same category; the
                                                ' first such row is removed before the new entry is
                                                ' appended.
                                                If RecentTable.Rows.Count = 10 Then
                                                    Dim dtSorted As DataTable
                                                    dtSorted = ds.Tables("CalibrationContents")
                                                    DataSetUtilitiesModule.SortDataTable(dtSorted, "Date", " DESC")
                                                    DataSetUtilitiesModule.CopyTables(dtSorted, ds.Tables("CalibrationContents"), "")
                                                    Dim j As Integer
                                                    For j = 10 To ds.Tables("CalibrationContents").Rows.Count - 1
                                                        If CInt(ds.Tables("CalibrationContents").Rows(j)("Category")) = .Requested_Calibration_Category Then
                                                            dtSorted.Rows.RemoveAt(j)
                                                            Exit For
                                                        End If
                                                    Next j
                                                    RecentTable.AcceptChanges()
                                                End If
                                                ' A new entry carries the same fields as the
                                                ' snapshot row plus the shared timestamp;
                                                ' AcceptChanges after each change leaves every row
                                                ' in the Unchanged state before the file is written.
                                                dr = RecentTable.NewRow
                                                dr("Date") = dtmCurrent
                                                dr("Category") = .Requested_Calibration_Category
                                                dr("DeviceName") = chName
                                                dr("DeviceDescription") = .device_selezionato_descrizione_IDSymbol
                                                dr("Mode") = .BasicCalibrationInfo.TabelType
                                                dr("CalibrationName") = .file_tabella
                                                dr("CalibrationType") = .descriptorName
                                                dr("CalibrationIndex") = .BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex
                                                dr("CalibrationObjectIndex") = .indice_oggetto
                                                RecentTable.Rows.Add(dr)
                                                RecentTable.AcceptChanges()
                                            End If
                                        Catch ex As Exception
                                            CommonModuleAC.SuperDebugPrint(ex.Message)
                                        End Try
                                        ' The editor's reload menu is enabled once its calibration
                                        ' has been considered for the list, whether or not the row
                                        ' update succeeded.
                                        ApplicationState.CalibrationEditors(i).Reloadmenu.Enabled = True
                                    End If
                                End With
                            Next i
                        End With
                        ' Nothing is written when no loaded calibration qualified, so the recent
                        ' file on disk stays as it was.
                        If FileFound Then
                            StartupModule.DeviceXmlStore.MyWrite_GENERAL_MACRO(StartupModule.DeviceManagement, ds, CType(5, LorneNex.DatabaseTypeEnum), WorkSpaceRecent_Full_FileName_String, IsOnLineActive_OLD)
                        End If
                    End If

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Doubles each apostrophe for a DataTable.Select string literal, e.g. A'B becomes A''B;
    ''' Nothing becomes an empty string so the filter still parses.
    ''' </summary>
    Private Function EscapeFilterValue(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns True only when the per-user recent file exists and its CalibrationContents table has
    ''' at least one row. The folder is created when missing; if creating it fails the result is
    ''' False.
    ''' </summary>
    Public Function HasRecentWorkspaces() As Boolean
        Dim iReturn As Boolean
        iReturn = False
        Dim AtLeastOneCalibrationIsLoaded As Boolean
        AtLeastOneCalibrationIsLoaded = False
        Dim c As String
        c = Folders.GET_Directory_Data_ECT("") & "\USER\" & DeviceUtilities.CurrentUserName & ".USR"
        Dim CalibrationEditorWorkSpaceRecentFullPath As String
        CalibrationEditorWorkSpaceRecentFullPath = Folders.GetWorkspaceDirectory(c)

        If Not IO.Directory.Exists(CalibrationEditorWorkSpaceRecentFullPath) Then
            Try
                IO.Directory.CreateDirectory(CalibrationEditorWorkSpaceRecentFullPath)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Return iReturn
            End Try
        End If

        ' Filled by MyRead_GENERAL_MACRO with the same arguments ExportWorkspace uses to read the
        ' recent list.
        Dim ds As New DataSet With {.DataSetName = "CalibrationEditorRecentWorkspaces"}
        Dim WorkSpaceRecent_Full_FileName_String As String
        WorkSpaceRecent_Full_FileName_String = CalibrationEditorWorkSpaceRecentFullPath & "\CalibrationEditorRecentWorkspaces"
        If IO.File.Exists(WorkSpaceRecent_Full_FileName_String) Then
            Dim flag As Boolean = False
            Dim flag2 As Boolean = False
            Dim flag3 As Boolean = False
            StartupModule.DeviceXmlStore.MyRead_GENERAL_MACRO(StartupModule.DeviceManagement, 6, StartupModule.AlterDeviceMode, ds, WorkSpaceRecent_Full_FileName_String, flag, flag2, flag3)
            Dim dtCopy As DataTable
            dtCopy = ds.Tables("CalibrationContents")
            If dtCopy.Rows.Count > 0 Then
                AtLeastOneCalibrationIsLoaded = True
            End If
        End If

        iReturn = AtLeastOneCalibrationIsLoaded
        Return iReturn
    End Function


    ''' <summary>
    ''' Opens one calibration file described by an XML document with a CDFA table. The device named
    ''' in its first row is resolved to an index and path, the descriptor's category is looked up in
    ''' that device's calibration types, a window of that category is opened, and the file itself is
    ''' loaded into it through AssignCalibrationSilently. Any exception, such as a missing file,
    ''' malformed XML or an absent column, is swallowed.
    ''' </summary>
    Public Function ImportDeviceDescriptor(ByVal FullPath As String) As Boolean
        Dim iReturn As Boolean
        iReturn = False
        Dim CalCollectionDataset As New DataSet
        Try
            ' DTD processing is prohibited and no resolver is set, so the document is read without
            ' fetching external entities or documents.
            Dim ReaderSettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing}
            Using Reader As XmlReader = XmlReader.Create(FullPath, ReaderSettings)
                CalCollectionDataset.ReadXml(Reader)
            End Using
            ' Only the first CDFA row is used; a file without that table, or with an empty one,
            ' opens nothing.
            If CalCollectionDataset.Tables.Contains("CDFA") Then
                If CalCollectionDataset.Tables("CDFA").Rows.Count > 0 Then
                    Dim deviceName As String
                    Dim Descriptor As String
                    deviceName = CStr(CalCollectionDataset.Tables("CDFA").Rows(0)("DeviceName"))
                    Descriptor = CStr(CalCollectionDataset.Tables("CDFA").Rows(0)("Descriptor"))
                    Dim DeviceKey As String
                    ' The name from the file is normalized to the device key with its multi-device
                    ' ID, then to an index and a full path; the multi-device ID from that key is
                    ' inserted back into the path so the category lookup addresses the same device
                    ' instance.
                    DeviceKey = StartupModule.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(deviceName)
                    Dim DeviceIndex As Integer
                    DeviceIndex = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(DeviceKey)
                    Dim DevicePath As String
                    DevicePath = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceIndex)
                    DevicePath = StartupModule.DeviceXmlStore.InsertMultiDeviceId(DevicePath, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(DeviceKey))
                    ' A name that resolves to no device gives -1 here and nothing is opened.
                    If DeviceIndex > -1 Then
                        Dim DeviceDescription As String
                        DeviceDescription = StartupModule.DeviceXmlStore.GetDevice_Description(DeviceIndex)
                        Dim Category As LorneNex.SoftwareCategory
                        ' The lookup gives 0 when the device data cannot be read or no calibration
                        ' type has this descriptor ID, and the Category > 0 test then ends the
                        ' import.
                        Category = GetCategoryFromDeviceNameAndDescriptor(DevicePath, Descriptor)
                        If Category > 0 Then
                            Dim windowIndex As Integer
                            ' Each category opens its own kind of calibration window with its own
                            ' code; the returned index is passed on as the starting window, so
                            ' AssignCalibrationCore loads into this window instead of opening
                            ' another.
                            Select Case Category
                                Case CType(1, LorneNex.SoftwareCategory)
                                    windowIndex = CalibrationWindowManager.OpenCalibrationWindow(400601, CType(1, LorneNex.SoftwareCategory), False)
                                Case CType(3, LorneNex.SoftwareCategory)
                                    windowIndex = CalibrationWindowManager.OpenCalibrationWindow(400602, CType(3, LorneNex.SoftwareCategory), False)
                                Case CType(2, LorneNex.SoftwareCategory)
                                    windowIndex = CalibrationWindowManager.OpenCalibrationWindow(400603, CType(2, LorneNex.SoftwareCategory), False)
                                Case CType(4, LorneNex.SoftwareCategory)
                                    windowIndex = CalibrationWindowManager.OpenCalibrationWindow(400604, CType(4, LorneNex.SoftwareCategory), False)
                            End Select
                            ' Mode 0 sends AssignCalibrationCore down the file branch, so FullPath
                            ' itself is loaded as the calibration. Index 0 and object 0 are used
                            ' because the descriptor file carries neither. A name relative to the
                            ' current folder is made full: the load joins the file's folder to its name.
                            AssignCalibrationSilently(windowIndex, IO.Path.GetFullPath(FullPath), DeviceKey, DeviceDescription, Category, 0, Descriptor, 0, 0)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return iReturn
    End Function

    ''' <summary>
    ''' Finds a descriptor's category by reading the device's calibration-type data and scanning its
    ''' CalibrationTypes table for the row whose ID equals Descriptor exactly, case included.
    ''' Returns 0 when the read fails, the version check fails or no row matches.
    ''' </summary>
    Private Function GetCategoryFromDeviceNameAndDescriptor(ByVal deviceName As String, ByVal Descriptor As String) As LorneNex.SoftwareCategory
        Dim iReturn As LorneNex.SoftwareCategory
        iReturn = 0
        Dim CleanupAndCheck As Boolean
        CleanupAndCheck = False
        Dim ForcePrecaricamento As Boolean
        ForcePrecaricamento = False
        Dim TabsXDataSet As New DataSet
        Dim trovataTabella As Boolean

        Dim DisableCacheLoading As Boolean = False
        Dim DeviceFlag As Boolean = False

        Dim FileToRead As String = ""

        ' The device data is read under the name with its multi-device suffix stripped; the flag
        ' arguments start with fixed values and their results are not read afterwards.
        If StartupModule.DeviceXmlStore.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, TabsXDataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(deviceName), trovataTabella, DisableCacheLoading, DeviceFlag, FileToRead, Not StartupModule.DeviceAlterFlag,
                                 CleanupAndCheck, ForcePrecaricamento, False, True) Then
            ' The CalibrationTypes table is scanned only when CheckDatabaseVersion accepts the
            ' data set.
            If CalibrationManager.CheckDatabaseVersion(TabsXDataSet, False) Then
                Dim ResultingDataSet As DataSet = TabsXDataSet
                Dim drT As DataRow
                For Each drT In ResultingDataSet.Tables("CalibrationTypes").Rows
                    If Descriptor = CStr(drT("ID")) Then
                        ' The first matching row decides; CByte needs its Category to fit 0 to
                        ' 255.
                        iReturn = CByte(drT("Category"))
                        Exit For
                    End If
                Next
                TabsXDataSet.Dispose()
            End If
        End If

        Return iReturn
    End Function

    ''' <summary>
    ''' Restores a workspace from the ~Import_ file when it exists: the session is brought online if
    ''' needed, the main window's state and bounds are restored, optional SilentMode and CommandList
    ''' columns adjust startup, and each CalibrationContents row is reopened in a new window. An
    ''' error anywhere in the data is logged and ends the restore.
    ''' </summary>
    Public Sub ImportWorkspace()
        Dim bArchiveRead As Boolean
        bArchiveRead = False
        Dim bIsOnLineActive2 As Boolean
        bIsOnLineActive2 = False
        Dim b1rwChartCursorXActive As Boolean
        b1rwChartCursorXActive = False

        Dim WorkSpaceFullPath As String
        WorkSpaceFullPath = Folders.GetWorkspaceDirectory("")
        If IO.Directory.Exists(WorkSpaceFullPath) Then

            Dim InfoWorkspaceFileNameString As String
            ' Backslashes are replaced with the platform's directory separator, the same way
            ' ClearWorkspaceFiles builds this name before deleting it.
            InfoWorkspaceFileNameString = (WorkSpaceFullPath & "\~Import_" & WorkspaceToolName).Replace("\"c, IO.Path.DirectorySeparatorChar)

            If IO.File.Exists(InfoWorkspaceFileNameString) Then

                ' The device table is reloaded before any row is restored, because
                ' AssignCalibrationCore finds devices in StartupModule.DeviceTable.
                StartupModule.DeviceTable = StartupModule.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, CalibrationBridge.GetCalibrationWindowName(), False, True, False)

                Dim ds As New DataSet
                ' When the read reports failure nothing is restored; the data set is disposed in
                ' both cases.
                If StartupModule.DeviceXmlStore.MyRead_GENERAL_MACRO(StartupModule.DeviceManagement, 5, StartupModule.AlterDeviceMode, ds, InfoWorkspaceFileNameString, bArchiveRead, bIsOnLineActive2, b1rwChartCursorXActive) Then

                    ' A single Try covers both the Tools and the CalibrationContents steps, so an
                    ' exception while restoring the window, for instance a missing Left column,
                    ' also skips reopening every calibration.
                    Try
                        If ds.Tables.Contains("Tools") Then
                            If ds.Tables("Tools").Rows.Count > 0 Then
                                Dim dtCopy As DataTable
                                dtCopy = ds.Tables("Tools")
                                Dim dr As DataRow
                                For Each dr In dtCopy.Rows
                                    ' Only the row with ID CalibrationEditor is applied; the loop
                                    ' stops after it, so later rows are ignored.
                                    If CStr(dr("ID")) = "CalibrationEditor" Then
                                        ' When offline, the main timer is stopped while
                                        ' SetWaitState(True) runs and IsOnline is tested again
                                        ' afterwards; the steps inside run only if the session is
                                        ' now online. AssignCalibrationCore repeats this sequence
                                        ' for non-file modes.
                                        If Not CalibrationSession.IsOnline Then
                                            My.Forms.MainForm.MainTime.Enabled = False
                                            CalibrationSession.SetWaitState(True)
                                            If CalibrationSession.IsOnline Then
                                                ' Once online, the timer interval is forced to 60.
                                                If My.Forms.MainForm.MainTime.Interval <> 60 Then
                                                    My.Forms.MainForm.MainTime.Interval = 60
                                                End If
                                                ' With operation tracing on, each loaded editor in
                                                ' TabelType 1 gets a "Communication has been
                                                ' started" entry before UpdateOnlineStatus and loses
                                                ' its last entry right after, so the entry exists
                                                ' only while the status update runs.
                                                If CalibrationSession.IsOperationTraceEnabled Then
                                                    Dim i2 As Integer
                                                    Dim nIndice As Integer
                                                    nIndice = CType(UBound(ApplicationState.Calibrations), Short)
                                                    For i2 = 0 To nIndice
                                                        With ApplicationState.Calibrations(i2)
                                                            If .FormLoaded Then
                                                                If .BasicCalibrationInfo.TabelType = 1 Then
                                                                    .ECTCommObj.OperationBackground.AddOperation("Communication has been started")
                                                                End If
                                                            End If
                                                        End With
                                                    Next
                                                End If
                                                StatusBarIpUpdater.UpdateIpStatus()
                                                Dim nStatus As Integer
                                                nStatus = 1
                                                ' The IP status bar is refreshed first, then status
                                                ' 1 is passed to UpdateOnlineStatus.
                                                CalibrationWindowManager.UpdateOnlineStatus(nStatus)
                                                If CalibrationSession.IsOperationTraceEnabled Then
                                                    Dim i2 As Integer
                                                    Dim nIndice As Integer
                                                    nIndice = CType(UBound(ApplicationState.Calibrations), Short)
                                                    For i2 = 0 To nIndice
                                                        With ApplicationState.Calibrations(i2)
                                                            If .FormLoaded Then
                                                                If .BasicCalibrationInfo.TabelType = 1 Then
                                                                    .ECTCommObj.OperationBackground.RemoveLastOperation()
                                                                End If
                                                            End If
                                                        End With
                                                    Next
                                                End If

                                            End If
                                            ' Line and MainTime are re-enabled whether or not
                                            ' going online succeeded.
                                            My.Forms.MainForm.Line.Enabled = True
                                            My.Forms.MainForm.MainTime.Enabled = True
                                        End If
                                        ' The window state is restored first, then the bounds:
                                        ' Left and Top are copied and the sizes derived, e.g. Left
                                        ' 100 and Right 900 give Width 800.
                                        My.Forms.MainForm.WindowState = LandaVik.ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState")))
                                        My.Forms.MainForm.Left = CInt(dr("Left"))
                                        My.Forms.MainForm.Width = CInt(dr("Right")) - CInt(dr("Left"))
                                        My.Forms.MainForm.Top = CInt(dr("Top"))
                                        My.Forms.MainForm.Height = CInt(dr("Bottom")) - CInt(dr("Top"))

                                        ' Only the presence of a SilentMode column matters, not
                                        ' its value. It sets DeviceAlterFlag, which makes every
                                        ' later ExportWorkspace call return at once, and
                                        ' DisableSettingWriteProperty on the device store.
                                        If ds.Tables("Tools").Columns.Contains("SilentMode") Then
                                            StartupModule.DeviceAlterFlag = True
                                            StartupModule.DeviceXmlStore.DisableSettingWriteProperty = True
                                        End If
                                        If ds.Tables("Tools").Columns.Contains("CommandList") Then
                                            ' The CommandList value is split on semicolons into
                                            ' PendingFiles, e.g. "a;b" gives two entries; an empty
                                            ' value gives a single empty entry.
                                            StartupModule.PendingFiles = New List(Of String)(Split(CStr(dr("CommandList")), ";"))
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        Dim WorkSpaceRecent_Full_FileName_String As String
                        WorkSpaceRecent_Full_FileName_String = Folders.GET_Directory_Data_ECT("") & "\USER\" & DeviceUtilities.CurrentUserName & ".USR"
                        If Right(WorkSpaceRecent_Full_FileName_String, 1) = "\" Then
                            WorkSpaceRecent_Full_FileName_String = Left(WorkSpaceRecent_Full_FileName_String, Len(WorkSpaceRecent_Full_FileName_String) - 1)
                        End If

                        ' Each row is reopened through AssignCalibrationSilently with -1 as the
                        ' window, so a new window of the row's category is opened for it.
                        If ds.Tables.Contains("CalibrationContents") Then
                            If ds.Tables("CalibrationContents").Rows.Count > 0 Then
                                Dim dtCopy As DataTable
                                dtCopy = ds.Tables("CalibrationContents")
                                Dim dr As DataRow
                                For Each dr In dtCopy.Rows
                                    ' Checked per row: a row is reopened only while fewer than two
                                    ' non-reference windows are open, so once two are open the
                                    ' remaining rows are skipped.
                                    If CalibrationWindowManager.CountNonReferenceWindows() < 2 Then
                                        Dim Progressive As Integer
                                        Progressive = 0
                                        ' A file without CalibrationIndex reopens at index 0; one
                                        ' without CalibrationObjectIndex, or with an empty value
                                        ' there, passes -1 as the object to seek.
                                        If dtCopy.Columns.Contains("CalibrationIndex") Then
                                            Progressive = CInt(dr("CalibrationIndex"))
                                        End If
                                        Dim CalibrationObjectIndex As Integer
                                        CalibrationObjectIndex = -1
                                        If dtCopy.Columns.Contains("CalibrationObjectIndex") Then
                                            If Not IsDBNull(dr("CalibrationObjectIndex")) Then
                                                CalibrationObjectIndex = CInt(dr("CalibrationObjectIndex"))
                                            End If
                                        End If
                                        ' Category goes through CByte and must fit 0 to 255; Mode
                                        ' and the string fields must be present and non-null,
                                        ' otherwise the exception reaches the Catch and the
                                        ' remaining rows are not restored.
                                        AssignCalibrationSilently(-1, CStr(dr("CalibrationName")), CStr(dr("DeviceName")), CStr(dr("DeviceDescription")), CType(CByte(dr("Category")), LorneNex.SoftwareCategory), CInt(dr("Mode")), CStr(dr("CalibrationType")), Progressive, CalibrationObjectIndex)
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try

                End If
                ds.Dispose()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs AssignCalibrationCore with CalibrationWindowManager.IsBusy set for the duration of the
    ''' load; both callers in this module go through this wrapper.
    ''' </summary>
    Public Function AssignCalibrationSilently( _
                          ByVal nStartingWindowsIndex As Integer, _
                          ByVal FileFullPath As String, _
                          ByVal DeviceName As String, _
                          ByVal DeviceDescriptionIDSimbol As String, _
                          ByVal Category As LorneNex.SoftwareCategory, _
                          ByVal TabelModeType As Integer, _
                          ByVal Descriptor As String, _
                          ByVal MemoryMapProgressiveCalibrationIndex As Integer, _
                          ByVal CalibrationObjectIndex As Integer) As Boolean
        CalibrationWindowManager.IsBusy = True
        AssignCalibrationSilently = AssignCalibrationCore(nStartingWindowsIndex, FileFullPath, DeviceName, DeviceDescriptionIDSimbol, Category, TabelModeType, Descriptor, MemoryMapProgressiveCalibrationIndex, CalibrationObjectIndex)
        CalibrationWindowManager.IsBusy = False
    End Function

    ''' <summary>
    ''' Loads one calibration into an editor window. The device name is matched in
    ''' StartupModule.DeviceTable to get a device index, the device path and mode are saved as
    ''' editor settings, a window is opened or the given one reused, its calibration state is filled
    ''' in, and the calibration is then loaded from a file in mode 0 or from device memory after
    ''' going online. Returns True only when that load succeeds.
    ''' </summary>
    Public Function AssignCalibrationCore( _
                          ByVal nStartingWindowsIndex As Integer, _
                          ByVal FileFullPath As String, _
                          ByVal DeviceName As String, _
                          ByVal DeviceDescriptionIDSimbol As String, _
                          ByVal Category As LorneNex.SoftwareCategory, _
                          ByVal TabelModeType As Integer, _
                          ByVal Descriptor As String, _
                          ByVal MemoryMapProgressiveCalibrationIndex As Integer, _
                          ByVal CalibrationObjectIndex As Integer) As Boolean
        AssignCalibrationCore = False
        Dim DeviceIndex As Integer
        DeviceIndex = -1
        ' The incoming name is normalized to the device key including its multi-device ID; a
        ' suffix-free copy is kept for rows that are not multi-devices.
        DeviceName = StartupModule.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(DeviceName)
        Dim CleanDeviceNameString As String
        CleanDeviceNameString = ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceName)
        Dim i As Integer
        For i = 0 To StartupModule.DeviceTable.Rows.Count - 1
            ' Only rows with ChildrenCount of zero or less are candidates. The stored
            ' OriginalDeviceIndex, not the row position, becomes the device index.
            If CInt(StartupModule.DeviceTable.Rows(i)("ChildrenCount")) <= 0 Then
                Dim nStartingIndexAux As Integer
                nStartingIndexAux = CInt(StartupModule.DeviceTable.Rows(i)("OriginalDeviceIndex"))
                ' A multi-device row must equal the full key including its ID; any other row is
                ' compared with the suffix-free name. Both comparisons ignore case, so abc matches
                ' ABC.
                If StartupModule.DeviceXmlStore.GetDevice_MultiDevice(nStartingIndexAux) Then
                    If CStr(StartupModule.DeviceTable.Rows(i)("DeviceName")).ToUpper = DeviceName.ToUpper Then
                        ' A row with ChildrenCount 0 matches on its name alone; a negative count
                        ' also needs a description equal to DeviceDescriptionIDSimbol after
                        ' trimming and ignoring case. The first match ends the search.
                        If CInt(StartupModule.DeviceTable.Rows(i)("ChildrenCount")) = 0 Or CStr(StartupModule.DeviceTable.Rows(i)("Description")).Trim().ToUpper() = (DeviceDescriptionIDSimbol.Trim().ToUpper()) Then
                            DeviceIndex = nStartingIndexAux
                            Exit For
                        End If
                    End If
                Else
                    If CStr(StartupModule.DeviceTable.Rows(i)("DeviceName")).ToUpper = CleanDeviceNameString.ToUpper Then
                        If CInt(StartupModule.DeviceTable.Rows(i)("ChildrenCount")) = 0 Or CStr(StartupModule.DeviceTable.Rows(i)("Description")).Trim().ToUpper() = (DeviceDescriptionIDSimbol.Trim().ToUpper()) Then
                            DeviceIndex = nStartingIndexAux
                            Exit For
                        End If
                    End If
                End If
            End If
        Next i
        ' With no matching device the function returns False without opening a window or saving
        ' any setting.
        If DeviceIndex > -1 Then

            Dim DevicePath As String
            DevicePath = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceIndex)
            ' The multi-device ID from the normalized key is written into the device path, so the
            ' stored path names the exact instance.
            DevicePath = StartupModule.DeviceXmlStore.InsertMultiDeviceId(DevicePath, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(DeviceName))
            ' The device path and mode are saved as the editor's Device and Mode settings before
            ' any window is opened.
            DeviceUtilities.SaveDeviceSettings("Editor", "Device", DevicePath)
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentUserName, "Editor", "Mode", TabelModeType, False, False)
            Dim CalibrationEditorwindowIndex As Integer
            CalibrationEditorwindowIndex = -1
            ' A negative starting index opens a new window for the category; a category other than
            ' 1 to 4 leaves the index at -1, so nothing further happens and False is returned.
            If nStartingWindowsIndex < 0 Then
                Select Case Category
                    Case CType(1, LorneNex.SoftwareCategory)
                        CalibrationEditorwindowIndex = CalibrationWindowManager.OpenCalibrationWindow(400601, CType(1, LorneNex.SoftwareCategory), False)
                    Case CType(3, LorneNex.SoftwareCategory)
                        CalibrationEditorwindowIndex = CalibrationWindowManager.OpenCalibrationWindow(400602, CType(3, LorneNex.SoftwareCategory), False)
                    Case CType(2, LorneNex.SoftwareCategory)
                        CalibrationEditorwindowIndex = CalibrationWindowManager.OpenCalibrationWindow(400603, CType(2, LorneNex.SoftwareCategory), False)
                    Case CType(4, LorneNex.SoftwareCategory)
                        CalibrationEditorwindowIndex = CalibrationWindowManager.OpenCalibrationWindow(400604, CType(4, LorneNex.SoftwareCategory), False)
                End Select
            Else
                CalibrationEditorwindowIndex = nStartingWindowsIndex
            End If
            If CalibrationEditorwindowIndex > -1 Then
                ' The requested calibration is recorded on the window's state before loading;
                ' file_tabella gets the path here, and the mode 0 branch clears it again just
                ' before opening the file.
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).Requested_Calibration_Category_assignment = Category
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).device_selezionato_descrizione_IDSymbol = DeviceDescriptionIDSimbol
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).BasicCalibrationInfo.TabelType = TabelModeType
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).file_tabella = FileFullPath
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = MemoryMapProgressiveCalibrationIndex
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).Device_selezionato_fullPathDeviceName = DevicePath
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorName = Descriptor
                Dim descriptorNotes As String
                Dim descriptorCustomCalibrationExtensionWithStartingDot As String
                ' The current notes and extension are passed to
                ' LoadDescriptorNotesAndDefaultExtension, and their values after the call are
                ' stored back on the state.
                descriptorNotes = ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorNotes
                descriptorCustomCalibrationExtensionWithStartingDot = ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorCustomCalibrationExtensionWithStartingDot

                CalibrationGridModule.LoadDescriptorNotesAndDefaultExtension(CalibrationEditorwindowIndex, Category, Descriptor, descriptorNotes, descriptorCustomCalibrationExtensionWithStartingDot)

                ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorNotes = descriptorNotes
                ' The extension is normalized to a leading dot and upper case; an empty result
                ' falls back to a default per category, .TAB for 1, .ECF for 3 and .LRN for 2,
                ' while category 4 keeps it empty.
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(descriptorCustomCalibrationExtensionWithStartingDot)
                If ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorCustomCalibrationExtensionWithStartingDot = "" Then
                    Select Case Category
                        Case CType(1, LorneNex.SoftwareCategory)
                            ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorCustomCalibrationExtensionWithStartingDot = ".TAB"
                        Case CType(3, LorneNex.SoftwareCategory)
                            ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorCustomCalibrationExtensionWithStartingDot = ".ECF"
                        Case CType(2, LorneNex.SoftwareCategory)
                            ApplicationState.Calibrations(CalibrationEditorwindowIndex).descriptorCustomCalibrationExtensionWithStartingDot = ".LRN"
                    End Select
                End If
                ' The ELF name comes from the window's own device list at DeviceIndex, trimmed and
                ' upper-cased; the index taken from DeviceTable is used directly as a row position
                ' in that list.
                ApplicationState.Calibrations(CalibrationEditorwindowIndex).device_selezionato_nomeELF = UCase(Trim(CStr(ApplicationState.Calibrations(CalibrationEditorwindowIndex).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(DeviceIndex)("ELFName"))))
                ' Mode 0 loads from FileFullPath; any other mode reads the calibration at the
                ' memory-map index from the device, which requires an online session.
                If TabelModeType = 0 Then
                    ' A missing file leaves the window open but unloaded and returns False,
                    ' skipping the view refreshes below as well.
                    If File.Exists(FileFullPath) Then
                        Dim NomeDescrittore As String
                        NomeDescrittore = Descriptor
                        ' The load state is reset before opening, so after a failed open the
                        ' window is marked as holding no calibration, no descriptor tree and no
                        ' changes.
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).MEMO_indice_oggetto_modificato = 0
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).file_tabella = ""
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).CalibrazioneCaricata = False
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).AlberoDescrittoreCaricato = False
                        ApplicationState.SetTableModified(CalibrationEditorwindowIndex, False)
                        ' The path is passed as an argument because file_tabella has just been
                        ' cleared.
                        If CalibrationManager.OpenCalibrationFile(CalibrationEditorwindowIndex, NomeDescrittore, False, FileFullPath) Then
                            ' On success the labels show "-" as the index and the device file name
                            ' without extension, and save-to-file is enabled only for a
                            ' calibration not marked NewToBeSaved.
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).CalibrationIndex.Text = "-"
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(CalibrationEditorwindowIndex).Device_selezionato_fullPathDeviceName)
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).DEVICESCELTO.Visible = True
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).INFOTABELLACARICATA.Visible = True
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).Savetofilemenu2.Enabled = Not ApplicationState.Calibrations(CalibrationEditorwindowIndex).NewToBeSaved

                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).Closemenu2.Visible = True

                            GridCalibration.ReorderObjectsAndReport(CalibrationEditorwindowIndex, True, True)

                            ' After reordering, the editor seeks the object index taken from the
                            ' workspace, -1 when none was stored, and re-evaluates the comparison.
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).RicercaVariabilePerIndice(CalibrationObjectIndex)
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).ValutaCompare()
                            ' ExportWorkspace runs after every successful load so the snapshot and
                            ' recent list include this calibration; with DeviceAlterFlag set it
                            ' does nothing.
                            ExportWorkspace()
                            MenuLocalizer.UpdateCalibrationMenus()
                            MenuLocalizer.UpdateMainMenuState()
                            AssignCalibrationCore = True
                        End If
                        ' These refreshes follow every open attempt on an existing file,
                        ' successful or not, so views and menus match the reset state after a
                        ' failure.
                        CalibrationGridModule.SetArrayCalibrationView(CalibrationEditorwindowIndex, False)
                        CalibrationGridModule.RefreshExportTargets()

                        CalibrationManager.UpdateReadOnlyState(CalibrationEditorwindowIndex)
                        MenuLocalizer.UpdateMainMenuState()
                        MenuLocalizer.UpdateCalibrationMenus()
                        CalibrationGridModule.RefreshNameAndDateView(CalibrationEditorwindowIndex)

                    End If
                Else
                    ' Non-file modes first try to bring the session online with the same timer,
                    ' trace and status sequence as ImportWorkspace.
                    If Not CalibrationSession.IsOnline Then
                        My.Forms.MainForm.MainTime.Enabled = False
                        CalibrationSession.SetWaitState(True)
                        If CalibrationSession.IsOnline Then
                            If My.Forms.MainForm.MainTime.Interval <> 60 Then
                                My.Forms.MainForm.MainTime.Interval = 60
                            End If
                            If CalibrationSession.IsOperationTraceEnabled Then
                                Dim i2 As Integer
                                Dim nIndice As Integer
                                nIndice = CType(UBound(ApplicationState.Calibrations), Short)
                                For i2 = 0 To nIndice
                                    With ApplicationState.Calibrations(i2)
                                        If .FormLoaded Then
                                            If .BasicCalibrationInfo.TabelType = 1 Then
                                                .ECTCommObj.OperationBackground.AddOperation("Communication has been started")
                                            End If
                                        End If
                                    End With
                                Next
                            End If
                            StatusBarIpUpdater.UpdateIpStatus()
                            Dim nStatus As Integer
                            nStatus = 1
                            CalibrationWindowManager.UpdateOnlineStatus(nStatus)
                            If CalibrationSession.IsOperationTraceEnabled Then
                                Dim i2 As Integer
                                Dim nIndice As Integer
                                nIndice = CType(UBound(ApplicationState.Calibrations), Short)
                                For i2 = 0 To nIndice
                                    With ApplicationState.Calibrations(i2)
                                        If .FormLoaded Then
                                            If .BasicCalibrationInfo.TabelType = 1 Then
                                                .ECTCommObj.OperationBackground.RemoveLastOperation()
                                            End If
                                        End If
                                    End With
                                Next
                            End If

                        End If
                        My.Forms.MainForm.Line.Enabled = True
                        My.Forms.MainForm.MainTime.Enabled = True
                    End If
                    ' If going online failed, nothing is loaded and False is returned with the
                    ' window left open.
                    If CalibrationSession.IsOnline Then
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).MEMO_indice_oggetto_modificato = 0
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).file_tabella = ""
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).CalibrazioneCaricata = False
                        ApplicationState.Calibrations(CalibrationEditorwindowIndex).AlberoDescrittoreCaricato = False
                        ApplicationState.SetTableModified(CalibrationEditorwindowIndex, False)

                        Dim Tabelltype As Integer
                        ' The count of editable calibrations for this category and device is
                        ' passed to SetCalibrationMemoryIndex as its table type, together with the
                        ' memory-map index.
                        Tabelltype = CalibrationGridModule.GetEditableCalibrationCount(CalibrationEditorwindowIndex, Category, DeviceIndex)
                        ' On success the same menu, reorder, seek, compare and export steps as the
                        ' file branch follow, but not that branch's view refreshes.
                        If CalibrationManager.SetCalibrationMemoryIndex(CalibrationEditorwindowIndex, MemoryMapProgressiveCalibrationIndex, Tabelltype, FileFullPath, True) Then
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).Savetofilemenu2.Enabled = Not ApplicationState.Calibrations(CalibrationEditorwindowIndex).NewToBeSaved
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).Closemenu2.Visible = True
                            GridCalibration.ReorderObjectsAndReport(CalibrationEditorwindowIndex, True, True)

                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).RicercaVariabilePerIndice(CalibrationObjectIndex)
                            ApplicationState.CalibrationEditors(CalibrationEditorwindowIndex).ValutaCompare()
                            ExportWorkspace()
                            MenuLocalizer.UpdateCalibrationMenus()
                            MenuLocalizer.UpdateMainMenuState()

                            AssignCalibrationCore = True
                        End If
                    End If
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Resets ExportPending so no snapshot is written until it is set again, then deletes the
    ''' ~Export_ and ~Import_ files when present; without a workspace folder only the reset happens.
    ''' The per-user recent list is kept.
    ''' </summary>
    Public Sub ClearWorkspaceFiles()
        ExportPending = False
        Dim WorkSpaceFullPath As String
        WorkSpaceFullPath = Folders.GetWorkspaceDirectory("")
        If IO.Directory.Exists(WorkSpaceFullPath) Then

            Dim InfoWorkspaceFileNameString As String
            Dim InfoWorkspaceFileNameStringALTERNATIVE As String
            InfoWorkspaceFileNameString = (WorkSpaceFullPath & "\~Export_" & WorkspaceToolName).Replace("\"c, IO.Path.DirectorySeparatorChar)
            If IO.File.Exists(InfoWorkspaceFileNameString) Then
                IO.File.Delete(InfoWorkspaceFileNameString)
            End If

            InfoWorkspaceFileNameStringALTERNATIVE = (WorkSpaceFullPath & "\~Import_" & WorkspaceToolName).Replace("\"c, IO.Path.DirectorySeparatorChar)
            If IO.File.Exists(InfoWorkspaceFileNameStringALTERNATIVE) Then
                IO.File.Delete(InfoWorkspaceFileNameStringALTERNATIVE)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Counts recent-list entries whose Category equals the given one; returns 0 when the recent
    ''' file does not exist. Unlike HasRecentWorkspaces it never creates the folder.
    ''' </summary>
    Public Function CountRecentByCategory(ByVal Category As LorneNex.SoftwareCategory) As Integer
        Dim iReturn As Integer = 0

        Dim dataS_Local_param2 As New DataSet With {.DataSetName = "CalibrationEditorRecentWorkspaces"}
        Dim c As String
        c = Folders.GET_Directory_Data_ECT("") & "\USER\" & DeviceUtilities.CurrentUserName & ".USR"
        Dim CalibrationEditorWorkSpaceRecentFullPath As String
        CalibrationEditorWorkSpaceRecentFullPath = Folders.GetWorkspaceDirectory(c)
        Dim WorkSpaceRecent_Full_FileName_String As String
        WorkSpaceRecent_Full_FileName_String = CalibrationEditorWorkSpaceRecentFullPath & "\CalibrationEditorRecentWorkspaces"

        If IO.File.Exists(WorkSpaceRecent_Full_FileName_String) Then
            Dim ArchiveRead As Boolean = False
            Dim OnLineRead As Boolean = False
            Dim CursorRead As Boolean = False
            StartupModule.DeviceXmlStore.MyRead_GENERAL_MACRO(StartupModule.DeviceManagement, 6, StartupModule.AlterDeviceMode, dataS_Local_param2, WorkSpaceRecent_Full_FileName_String, ArchiveRead, OnLineRead, CursorRead)
            Dim dataT2 As DataTable
            dataT2 = dataS_Local_param2.Tables("CalibrationContents")
            Dim sOrder As String
            ' The filter compares the category as a number, e.g. Category = 3; CByte needs the
            ' value to fit 0 to 255.
            sOrder = "Category = " & CByte(Category)
            Dim drArray() As DataRow
            drArray = dataT2.Select(sOrder)
            iReturn = drArray.Length
        End If
        Return iReturn
    End Function
End Module
End Namespace
