' Shared helpers for device grids: finding the selected row, filling descriptor offsets from
' calibration tables, localized menu text, saving and restoring a grid's sort order in the device
' settings XML, and pushing the selected device to a fixed set of pages. It also maps
' authorization failure reasons to message boxes, edits a file's base64 RTF notes in an external
' editor, and orders file paths by last write time. RestoreGridSortOrder raises isRestoringSort
' while it sorts, so SaveGridSortOrder skips writing during a restore. _MainGrid is set by
' OnGridMouseDown or AttachDeviceGrid and then read by UpdateDeviceMenuState.
Option Strict Off
Option Explicit On

Imports LandaVik
Imports GallaNor
Imports VallaLin
Imports AppSession
Imports MenuData
Imports UiHelpers
Imports EcuInterfaceControl
Imports MainMenuMessaging

Namespace DeviceGridHelpers
Module DeviceGridUtilities


#Region "Max Column"


#Region "Proprieta"
    Public ScaleFactor As Single = 1
    Public TransmitPageMode As Integer


#End Region

#Region "Utility"
    Public TransmitMapLabel As String
    Public ActiveCategory As LandaVik.LorneNex.SoftwareCategory
    Public DeviceSubType As Short
    Public ReceiveMapLabel As String


#End Region

#End Region

#Region "Evidenziazioni Particolari"

    ''' <summary>
    ''' Returns the grid's current row index if that row is among the visible selected rows,
    ''' otherwise the first visible selected row found, otherwise -1. For example, with visible
    ''' selected rows 3 and 7, a current row of 7 gives 7, while a current row of 9 gives whichever
    ''' of 3 or 7 SelectedRows yields first.
    ''' </summary>
    Function GetCurrentSelectedRowIndex(ByRef grid As AdvancedDataGridView.TreeGridView) As Integer
        Dim selectedIndex As Integer = -1
        For Each r As DataGridViewRow In grid.SelectedRows
            If r.Visible Then
                Dim rowIndex As Integer = r.Index
                If selectedIndex = -1 Then
                    selectedIndex = rowIndex
                End If
                ' CurrentRow can be Nothing when the grid has no current cell, so it is checked
                ' before reading its Index.
                If (DirectCast(grid, DataGridView).CurrentRow IsNot Nothing) Then
                    If rowIndex = DirectCast(grid, DataGridView).CurrentRow.Index Then
                        selectedIndex = rowIndex
                        Exit For
                    End If
                End If
            End If
        Next
        Return selectedIndex

    End Function
    ''' <summary>
    ''' Only an exact single match of Type 50 fills the start byte and length and returns True. Zero
    ''' or several matches leave cdf unchanged and return False.
    ''' </summary>
    Function LoadCalibrationOffsets(ByVal ds As DataSet, ByVal calibrationTypeId As String, ByRef cdf As OggettoDescrittoreClass) As Boolean
        Dim ret As Boolean = False
        ' Single quotes are doubled so the id stays one string literal in the filter expression;
        ' an id a'b becomes 'a''b'.
        Dim rows() As DataRow = ds.Tables("CalibrationValues").Select("Type=50 AND CalibrationTypeID='" & Replace(calibrationTypeId, "'", "''") & "'")

        If rows.Length = 1 Then

            cdf.byte_inizio.QByte = CInt(rows(0)("OffsetByte"))
            cdf.lunghezza_in_bytes.QByte = CInt(rows(0)("NByte"))

            ret = True
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Same lookup as LoadCalibrationOffsets, but for Type 10 rows, and it also copies SubType.
    ''' Unlike that function, a missing or ambiguous match sets the caller's cdf reference to
    ''' Nothing.
    ''' </summary>
    Function LoadCalibrationWithSubType(ByVal ds As DataSet, ByVal calibrationTypeId As String, ByRef cdf As OggettoDescrittoreClass) As Boolean
        Dim ret As Boolean = False
        Dim rows() As DataRow = ds.Tables("CalibrationValues").Select("Type=10 AND CalibrationTypeID='" & Replace(calibrationTypeId, "'", "''") & "'")

        If rows.Length = 1 Then

            cdf.byte_inizio.QByte = CInt(rows(0)("OffsetByte"))
            cdf.lunghezza_in_bytes.QByte = CInt(rows(0)("NByte"))
            ' CUShort throws if SubType is DBNull or outside 0 to 65535.
            cdf.SubType = CUShort(rows(0)("SubType"))


            ret = True
        Else
            cdf = Nothing
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Looks up the item text for the form in the current language, then turns the newline escape
    ''' in it into Environment.NewLine so the text can go straight into menus and messages.
    ''' </summary>
    Function GetLocalizedMenuItem(ByVal formName As String, ByVal itemName As String, Optional ByVal args() As String = Nothing) As String

        Return StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(EvneZa.GetMenuItem(MenuItems.MainMenuData, formName, DeviceSetupModule.LanguageCode, itemName, "", args, False))

    End Function




#End Region


#Region "Colonne Grid Invisibili"

    ''' <summary>
    ''' Loads the saved column index and direction for this grid, falling back to defaultColumnIndex
    ''' and ascending. Each setting is read once to test for empty and again to convert it; with
    ''' Option Strict Off, a non-numeric value throws and the fallback is kept.
    ''' </summary>
    Sub RestoreGridSortOrder(ByVal settingsKey As String, ByVal grid As DataGridView, ByVal defaultColumnIndex As Integer)

        ' Raised first so a SaveGridSortOrder call fired by the Sort below returns without
        ' overwriting the stored values.
        isRestoringSort = True
        Dim columnIndex As Integer = defaultColumnIndex
        Dim sortDirection As Integer

        Try

            If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, settingsKey, grid.Name & "_SortColumnIndex", False) <> "" Then
                columnIndex = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, settingsKey, grid.Name & "_SortColumnIndex", False)
            End If

        Catch ex As Exception
            columnIndex = defaultColumnIndex
            SuperDebugPrint(ex.Message)
        End Try

        sortDirection = 0

        Try


            If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, settingsKey, grid.Name & "_SortDirection", False) <> "" Then
                sortDirection = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, settingsKey, grid.Name & "_SortDirection", False)
            End If

        Catch ex As Exception
            sortDirection = 0

            SuperDebugPrint(ex.Message)


        End Try


        ' Sorting an empty grid is skipped. An out-of-range column index makes Sort throw, which
        ' is only logged.
        If grid.Rows.Count > 0 Then
            Try

                ' The stored direction is passed as ListSortDirection, where 0 is Ascending and 1
                ' is Descending.
                grid.Sort(grid.Columns(columnIndex), sortDirection)

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If

        ' Every step above catches its own exceptions, so the flag is always lowered here.
        isRestoringSort = False

    End Sub

    Dim isRestoringSort As Boolean = False

    ''' <summary>
    ''' Writes the sorted column and direction only when the header glyph is Ascending or
    ''' Descending; a glyph of None stores nothing.
    ''' </summary>
    Sub SaveGridSortOrder(ByVal settingsKey As String, ByVal grid As DataGridView)
        If isRestoringSort = True Then Exit Sub

        Select Case grid.SortedColumn.HeaderCell.SortGlyphDirection

            Case System.Windows.Forms.SortOrder.Ascending, System.Windows.Forms.SortOrder.Descending

                DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, settingsKey, grid.Name & "_SortColumnIndex", CStr(grid.SortedColumn.Index), False, False)

                ' SortOrder.Ascending is 1 and Descending is 2, so subtracting 1 stores 0 or 1,
                ' the ListSortDirection values RestoreGridSortOrder passes to Sort. Descending is
                ' stored as "1".
                DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, settingsKey, grid.Name & "_SortDirection", CStr(CInt(grid.SortedColumn.HeaderCell.SortGlyphDirection) - 1), False, False)

        End Select

    End Sub


#End Region

#Region "Evidenziazione Device"

    ''' <summary>
    ''' The grid whose selected device UpdateDeviceMenuState applies.
    ''' </summary>
    Dim _MainGrid As DataGridView
    ''' <summary>
    ''' Kept only so the previous menu can be disposed on the next right-click.
    ''' </summary>
    Dim _ContextMenu As ContextMenuStrip

    ''' <summary>
    ''' On each right-click, builds a fresh one-item menu and remembers the clicked grid before
    ''' showing the menu, so the click handler acts on that grid.
    ''' </summary>
    Sub OnGridMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The right-click menu is offered only when AutoSelectSameDeviceInAllPages is 0. AttachDeviceGrid handles
        ' AutoSelectSameDeviceInAllPages = 1 without a menu.
        If DeviceSetupModule.AutoSelectSameDeviceInAllPages <> 0 Then Exit Sub
        If Not e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub

        If _ContextMenu IsNot Nothing Then _ContextMenu.Dispose()
        Dim xmenuShort As New ContextMenuStrip
        _ContextMenu = xmenuShort

        xmenuShort.Items.Clear()

        xmenuShort.Items.Add(GetLocalizedMenuItem("frmMainMenu", "applyselecteddevicetoallpagesmenu"))

        ' The handler goes on the item just added, which is the last one.
        AddHandler xmenuShort.Items(xmenuShort.Items.Count - 1).Click, AddressOf xMenu_Onclick

        _MainGrid = CType(sender, DataGridView)

        xmenuShort.Show(CType(sender, Control), e.X, e.Y)

    End Sub

    ''' <summary>
    ''' A Nothing grid is ignored. In mode 0 the grid is captured at right-click time instead, so
    ''' nothing is stored here.
    ''' </summary>
    Sub AttachDeviceGrid(ByVal grid As AdvancedDataGridView.TreeGridView)
        If grid Is Nothing Then Exit Sub
        ' With AutoSelectSameDeviceInAllPages = 1, the selected device is applied to all pages as soon as the grid
        ' is attached.
        If DeviceSetupModule.AutoSelectSameDeviceInAllPages = 1 Then
            _MainGrid = grid
            UpdateDeviceMenuState()
        End If
    End Sub


    ''' <summary>
    ''' Menu click simply applies the grid remembered in OnGridMouseDown.
    ''' </summary>
    Private Sub xMenu_Onclick(ByVal sender As Object, ByVal e As System.EventArgs)

        UpdateDeviceMenuState()

    End Sub


    ''' <summary>
    ''' Takes the first selected row of _MainGrid and resolves its device file path and unique id.
    ''' It then saves that file and id as the "Device" setting of each of the fourteen pages below.
    ''' Nothing happens without a grid or a selection.
    ''' </summary>
    Sub UpdateDeviceMenuState()

        If _MainGrid IsNot Nothing Then
            If _MainGrid.SelectedRows.Count > 0 Then
                Dim Nr As Integer = _MainGrid.SelectedRows(0).Index
                Dim f As Integer = CType(_MainGrid.Rows(Nr).Cells("DeviceIndexColumn").Value, Integer)
                Dim nomfile As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(_MainGrid, Nr)
                ' The unique id comes from the DeviceIndexColumn value, not from the row position
                ' Nr.
                Dim pg As Integer = DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(f)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("resetdiagnosticdatamenu"), "Device", nomfile, pg)
                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("outputdiagnosemenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("resetcountersmenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("HDRCRPmenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("programmenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("transmitmainmapmenu"), "Device", nomfile, pg)
                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("transmitsetupmapmenu"), "Device", nomfile, pg)
                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("transmitlearnmapmenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("receivemainmapmenu"), "Device", nomfile, pg)
                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("receivesetupmapmenu"), "Device", nomfile, pg)
                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("receivelearnmapmenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("memoryuploadmenu"), "Device", nomfile, pg)
                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("learnfunctionsmenu"), "Device", nomfile, pg)

                Constants.DeviceHelpers.SaveDeviceSettingsFromFile(AppUtilities.ConvertMenuNameToPage("customtoolsmenu"), "Device", nomfile, pg)

            End If
        End If

    End Sub

#End Region

#Region "Indice e Directory"


    ''' <summary>
    ''' Reads the failure reason from the first server node, so ServerNodes(0) must exist. Five
    ''' reasons show a message by id: APN invalid 1404, GPRS not enabled 1400, wrong password 1401,
    ''' wrong reference 1402, partita only 1403. The SIM-not-connected reason shows nothing.
    ''' </summary>
    Sub ShowAuthorizationFailure(ByVal ds As DataSet, ByVal xDs As DataSet, ByVal vvg As String, Optional ByVal optArgs() As String = Nothing)


        Select Case DeviceSetupModule.ServerNodes(0).ECTCommObj.RisultatoLetturaAutorizzazioni_RagioneFallimento
            Case SyneBex.RAGIONE_FALLIMENTO.GPRSTRANSPARENTMODE_NOTCHECKED_APN_INVALID
                GoTo ErrComm3
            Case SyneBex.RAGIONE_FALLIMENTO.GPRSTRANSPARENTMODE_NOTCHECKED_GPRS_NOT_ENABLED
                GoTo ErrComm6
            Case SyneBex.RAGIONE_FALLIMENTO.GPRSTRANSPARENTMODE_CHECKED_CHECKPASSWORD_WRONG
                GoTo ErrComm5
            Case SyneBex.RAGIONE_FALLIMENTO.GPRSTRANSPARENTMODE_CHECKED_CHECKPARTITA_ONLY
                GoTo ErrComm1
            Case SyneBex.RAGIONE_FALLIMENTO.GPRSTRANSPARENTMODE_CHECKED_CHECKRIF_WRONG
                GoTo ErrComm4
            Case SyneBex.RAGIONE_FALLIMENTO.GPRSTRANSPARENTMODE_CHECKED_ONLY_SIM_NOT_CONNECTED
                GoTo ErrComm2
        End Select

        ' Any reason not listed above ends here with no message.
        Exit Sub

ErrComm3:

        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, ds, xDs, vvg, MsgBoxStyle.OkOnly, 1404, optArgs)

        Exit Sub

ErrComm6:

        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, ds, xDs, vvg, MsgBoxStyle.OkOnly, 1400, optArgs)
        Exit Sub

ErrComm5:

        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, ds, xDs, vvg, MsgBoxStyle.OkOnly, 1401, optArgs)
        Exit Sub

ErrComm4:

        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, ds, xDs, vvg, MsgBoxStyle.OkOnly, 1402, optArgs)
        Exit Sub

ErrComm1:

        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, ds, xDs, vvg, MsgBoxStyle.OkOnly, 1403, optArgs)
        Exit Sub

' Reached for the SIM-not-connected reason; it exits without showing a message.
ErrComm2:



        Exit Sub


    End Sub
#End Region

    ''' <summary>
    ''' Does nothing when offline, when the extension is not exactly .TABX, .ECFX or .LRNX (the
    ''' match is case sensitive), when the editor is not installed, or when the user answers No.
    ''' </summary>
    Sub OpenRtfNotesFile(ByVal filePath As String)

        If DeviceSetupModule.IsOfflineMode = True Then Exit Sub


        Dim xEstensione As String = System.IO.Path.GetExtension(filePath)
        If xEstensione <> ".TABX" And xEstensione <> ".ECFX" And xEstensione <> ".LRNX" Then Exit Sub

        If Not System.IO.File.Exists(Folders.GET_Directory_Installation_ECT("") & "\Bin\ECTRTFEditor.exe") Then Exit Sub


        If AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 230, Nothing) = MsgBoxResult.Yes Then

            Dim ds As New DataSet

            ds.ReadXml(filePath)

            Dim dt As DataTable

            dt = ds.Tables("CDFA")

            Dim s As String
            s = ""
            Dim ss As String
            ss = ""
            Try
                ' GetTempFileName creates an empty .tmp file; it is renamed to the same name with
                ' .RTF, and ss is then pointed at the renamed path.
                ss = System.IO.Path.GetTempFileName
                System.IO.File.Move(ss, System.IO.Path.GetDirectoryName(ss) & "\" & System.IO.Path.GetFileNameWithoutExtension(ss) & ".RTF")
                ss = System.IO.Path.GetDirectoryName(ss) & "\" & System.IO.Path.GetFileNameWithoutExtension(ss) & ".RTF"
            Catch ex As Exception
            End Try

            If Not ss = "" Then
                Try


                    ' The editor starts from the stored notes, or from empty text when there are none.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Columns.Contains("Notes") AndAlso Not IsDBNull(dt.Rows(0)("Notes")) Then
                        s = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(CStr(dt.Rows(0)("Notes"))))
                    End If
                    System.IO.File.WriteAllText(ss, s)
                    ' The edited text is read back from the same temporary file once this call
                    ' returns.
                    GallaNor.ProcessAndWindowModule.ExecProcess(Folders.GET_Directory_Installation_ECT("") & "\Bin\ECTRTFEditor.exe", " /SLAVEMODE /HIDDENNAME " & Virgolette() & ss & Virgolette(), True)
                    Dim ssValue As String = System.IO.File.ReadAllText(ss)
                    System.IO.File.Delete(ss)
                    ' Unchanged text leaves the source file untouched.
                    If ssValue = s Then
                    Else
                        dt.Rows(0)("Notes") = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(ssValue))
                        ' The schema is written with the data so the file reloads with the same
                        ' column types.
                        ds.WriteXml(filePath, XmlWriteMode.WriteSchema)
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    Try
                        ' The temporary file is removed before the error is shown, so a failed
                        ' edit leaves no RTF file behind.
                        If System.IO.File.Exists(ss) Then System.IO.File.Delete(ss)
                    Catch
                    End Try
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try
            End If
            ds.Dispose()

        End If

    End Sub


    Public Sub CheckF5Pressed()

        ' When CheckDev returns True, the F5 state is not checked at all.
        If CommonModuleAC.CheckDev() Then Exit Sub

        ' A non-zero key state for F5 hides the main menu messenger.
        If MainFormHelper.GetAsyncKeyState(Keys.F5) <> 0 Then
            SuperDebugPrint("F5 premuto")
            MainMenuMessenger.IsHidden = True
        End If

    End Sub


    ''' <summary>
    ''' Besides returning whether the file exists, a missing file also sets
    ''' MainMenuMessenger.IsHidden.
    ''' </summary>
    Function CheckFileExists(ByVal filePath As String) As Boolean

        If Not System.IO.File.Exists(filePath) Then

            MainMenuMessenger.IsHidden = True

            CheckFileExists = False

        Else

            CheckFileExists = True

        End If

    End Function


    ''' <summary>
    ''' IComparer that orders file paths by last write time, oldest first, for use with Array.Sort
    ''' or ArrayList.Sort.
    ''' </summary>
    Public Class FileWriteTimeComparer
        Implements System.Collections.IComparer

        Function Compare(ByVal percorso1 As Object, ByVal percorso2 As Object) As Integer Implements System.Collections.IComparer.Compare

            Dim Stat1 As Date
            Dim Stat2 As Date

            ' A Nothing path keeps the default Date, so it sorts before every real file, and two
            ' Nothing paths compare equal.
            If Not percorso1 Is Nothing Then
                Stat1 = System.IO.File.GetLastWriteTime(percorso1)
            End If

            If Not percorso2 Is Nothing Then
                Stat2 = System.IO.File.GetLastWriteTime(percorso2)
            End If

            If Date.Compare(Stat1, Stat2) > 0 Then Return 1
            If Date.Compare(Stat1, Stat2) < 0 Then Return -1

            Return 0

        End Function


    End Class


End Module
End Namespace
