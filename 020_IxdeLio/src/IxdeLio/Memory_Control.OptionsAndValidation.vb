' Keeps the "MemoryMap" table of the active device's DataSet in step with this control's option
' check boxes, text boxes and learn grid, for the memory area selected in _memoryAreaManager.
' Check-box handlers compare the stored column with the control state, write only when they
' differ, then call ResetMemoryAreaState. Text boxes send KeyDown, LostFocus and TextChanged to
' the shared helpers ProcessTextBoxKeyDown, ValidateTextBoxInput and HandleTextBoxValidated.
' Address validators pass the box texts to MemoryAreaClass, colour each box white or red from the
' flags it returns, and re-apply the table row when the record changed. Most handlers return at
' once while the device database is not open and checked, or while CalibrationImporter.IsValidated
' is True, so edits in that state leave the table unchanged.
Imports GallaNor

Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits UserControl

    ''' <summary>
    ''' Builds a map from each non-blank extension in the CalibrationTypes table to the IDs that use
    ''' it. IDs that share an extension are joined with "; " in row order. For example, rows
    ''' ("A","1"), ("A","3") and (" ","2") give {"A" → "1; 3"}. The blank extension is skipped after
    ''' trimming.
    ''' </summary>
    Private Shared Function BuildCalibrationExtensionMap() As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        ' When the table has no extension column, the loop is skipped and an empty dictionary is
        ' returned.
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
            For Each r As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                Dim ext As String = CType(r("CustomDescriptorCalibrationExtension"), String).Trim
                Dim id As String = CType(r("ID"), String).Trim
                If ext <> "" Then
                    ' A repeated extension has its ID added to the end of the stored string. The
                    ' old entry is removed and a new one added in its place, so each key stays
                    ' unique.
                    If d.ContainsKey(ext) Then
                        Dim val As String = ""
                        d.TryGetValue(ext, val)
                        val += "; " + id
                        d.Remove(ext)
                        d.Add(ext, val)
                    Else
                        d.Add(ext, id)
                    End If
                End If
            Next
        End If
        Return d
    End Function
    ''' <summary>
    ''' The CheckState enum is read as a number: Unchecked is 0, Checked is 1 and Indeterminate is
    ''' 2. The stored value may be a Boolean, and CInt(True) gives -1 in VB, so Math.Abs makes a
    ''' stored True match Checked (|-1| = 1). Writing only on a difference means that when the box
    ''' is loaded from the row's own value, nothing is written and ResetMemoryAreaState is not
    ''' called.
    ''' </summary>
    Private Sub OnBinaryFormatChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BinaryBox.CheckStateChanged
        ' Both guards are needed. Without them the handler would write into the table while no
        ' checked database is open, or while the calibration importer reports the data as
        ' validated.
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ' The current memory area index is used directly as the row position in the MemoryMap
        ' table. It must therefore be a valid row index before any of these handlers run.
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex
        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("Binary_Format"))) <> BinaryBox.CheckState Then
            ' -1 * CheckState turns Checked (1) into -1 and Unchecked (0) into 0, and CBool gives
            ' True and False. An Indeterminate state (2) would give -2, which is also True.
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("Binary_Format") = CBool(-1 * BinaryBox.CheckState)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the CheckState handlers, this column is written with BoolToInt01's result instead of
    ''' a Boolean. The comparison still uses Math.Abs on the stored value, so a stored -1 and a
    ''' stored 1 are treated alike.
    ''' </summary>
    Private Sub OnSendStartAddressAndSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendStartAddressAndSize.CheckedChanged
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex
        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("SendStartAddressAndSize"))) <> BoolToInt01(SendStartAddressAndSize.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("SendStartAddressAndSize") = BoolToInt01(SendStartAddressAndSize.Checked)
            ResetMemoryAreaState()
        End If
    End Sub
    ''' <summary>
    ''' Same compare-then-write pattern, applied to the SendSizeAfterACK column.
    ''' </summary>
    Private Sub OnSendSizeAfterAckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendSizeAfterACK.CheckedChanged
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex
        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("SendSizeAfterACK"))) <> BoolToInt01(SendSizeAfterACK.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("SendSizeAfterACK") = BoolToInt01(SendSizeAfterACK.Checked)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-write pattern, applied to the SendStartAddressAndSizeAfterACK column.
    ''' </summary>
    Private Sub OnSendStartAddressAndSizeAfterAckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendStartAddressAndSizeAfterACK.CheckedChanged
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex
        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("SendStartAddressAndSizeAfterACK"))) <> BoolToInt01(SendStartAddressAndSizeAfterACK.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("SendStartAddressAndSizeAfterACK") = BoolToInt01(SendStartAddressAndSizeAfterACK.Checked)
            ResetMemoryAreaState()
        End If
    End Sub


    ''' <summary>
    ''' Each option text box below is wired the same way. KeyDown goes to ProcessTextBoxKeyDown,
    ''' LostFocus goes to ValidateTextBoxInput, and TextChanged goes to HandleTextBoxValidated. The
    ''' shared helpers find the field to work on from the sender.
    ''' </summary>
    Private Sub mSecPauseAfterACK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mSecPauseAfterACK.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub
    Private Sub mSecPauseAfterACK_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSecPauseAfterACK.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub mSecPauseAfterACK_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSecPauseAfterACK.TextChanged
        HandleTextBoxValidated(sender)
    End Sub


    Private Sub ID_Extension_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ID_Extension.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ID_Extension_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ID_Extension.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub ID_Extension_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ID_Extension.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    ''' <summary>
    ''' The description is shown in the main grid, so the grid is rebuilt when ProcessTextBoxKeyDown
    ''' returns True and the key was Enter. Any other key only goes through the shared key handling.
    ''' </summary>
    Private Sub OnKeyDownValidateAndReload(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MemoryItemDescription.KeyDown
        If ProcessTextBoxKeyDown(sender, e) Then
            If e.KeyCode = Keys.Enter Then InitializeMemoryMapControlDataAndMainGrid(False)
        End If
    End Sub

    ''' <summary>
    ''' On leaving the box, the grid is rebuilt only when validation reports success. A rejected
    ''' value therefore does not refresh the grid.
    ''' </summary>
    Private Sub OnValidateAndReload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MemoryItemDescription.LostFocus
        If ValidateTextBoxInput(sender) Then InitializeMemoryMapControlDataAndMainGrid(False)
    End Sub

    Private Sub MemoryItemDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MemoryItemDescription.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub ToDeviceViaBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToDeviceViaBox.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ToDeviceViaBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToDeviceViaBox.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    ''' <summary>
    ''' Unlike the other boxes, TextChanged here calls ValidateTextBoxInput, not
    ''' HandleTextBoxValidated. Every keystroke in this box therefore runs the same validation as
    ''' leaving it.
    ''' </summary>
    Private Sub ToDeviceViaBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToDeviceViaBox.TextChanged
        ValidateTextBoxInput(sender)
    End Sub


    Private Sub PacketPacketuSecInterval_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PacketPacketuSecInterval.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub PacketPacketuSecInterval_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PacketPacketuSecInterval.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub PacketPacketuSecInterval_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PacketPacketuSecInterval.TextChanged
        HandleTextBoxValidated(sender)
    End Sub


    Private Sub TimeOutToCheckSum_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TimeOutToCheckSum.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub TimeOutToCheckSum_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeOutToCheckSum.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub TimeOutToCheckSum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeOutToCheckSum.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    ''' <summary>
    ''' MaxSize follows the shared three-handler wiring; its limits are applied inside the helpers.
    ''' </summary>
    Private Sub MaxSize_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaxSize.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub MaxSize_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxSize.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub MaxSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxSize.TextChanged
        HandleTextBoxValidated(sender)
    End Sub


    Private Sub TogetherWith_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TogetherWith.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub TogetherWith_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TogetherWith.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub TogetherWith_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TogetherWith.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    ''' <summary>
    ''' FlashCodeStart and FlashCodeSize below are wired separately, so editing one does not
    ''' re-validate the other here.
    ''' </summary>
    Private Sub FlashCodeStart_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlashCodeStart.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub FlashCodeStart_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlashCodeStart.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub FlashCodeStart_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlashCodeStart.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub FlashCodeSize_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlashCodeSize.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub FlashCodeSize_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlashCodeSize.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub FlashCodeSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlashCodeSize.TextChanged
        HandleTextBoxValidated(sender)
    End Sub


    Private Sub ByteUpdateDelay_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ByteUpdateDelay.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ByteUpdateDelay_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ByteUpdateDelay.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub ByteUpdateDelay_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ByteUpdateDelay.TextChanged
        HandleTextBoxValidated(sender)
    End Sub
    ''' <summary>
    ''' The permanent-write delay box uses the same three helpers as the regular ByteUpdateDelay
    ''' box.
    ''' </summary>
    Private Sub ByteUpdateDelay_PermanentWrite_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ByteUpdateDelay_PermanentWrite.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ByteUpdateDelay_PermanentWrite_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ByteUpdateDelay_PermanentWrite.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub ByteUpdateDelay_PermanentWrite_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ByteUpdateDelay_PermanentWrite.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub MaxDownloadBuffer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaxDownloadBuffer.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub MaxDownloadBuffer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxDownloadBuffer.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub MaxDownloadBuffer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxDownloadBuffer.TextChanged
        HandleTextBoxValidated(sender)
    End Sub
    ''' <summary>
    ''' OutputMode is wired like the other option boxes.
    ''' </summary>
    Private Sub OutputMode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles OutputMode.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub OutputMode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutputMode.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub OutputMode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutputMode.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    ''' <summary>
    ''' MemoryAreaClass decides from the start, stop and size texts whether the size and stop
    ''' address are correct. This method only paints the two dependent boxes. Both flags start
    ''' False, so if the call does not set them, both boxes turn red.
    ''' </summary>
    Public Sub VerificaAbilitazioneCampiSubordinatiAStartAddress()
        Dim SizeIsCorrect As Boolean = False
        Dim StopAddressIsCorrect As Boolean = False
        MemoryAreaClass.VerificaAbilitazioneCampiSubordinatiAStartAddress(XA_AMMStartAddress.Text, XA_AMMStopAddress.Text, XAV_SizeBox.Text, SizeIsCorrect, StopAddressIsCorrect)
        If SizeIsCorrect = True Then
            XAV_SizeBox.BackColor = Color.White
        Else
            XAV_SizeBox.BackColor = Color.Red
        End If
        If StopAddressIsCorrect = True Then
            XA_AMMStopAddress.BackColor = Color.White
        Else
            XA_AMMStopAddress.BackColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Same check as the previous method, applied to the permanent-write set of start, stop and
    ''' size boxes, with MemoryAreaClass's permanent-write variant.
    ''' </summary>
    Public Sub VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
        Dim SizeIsCorrect As Boolean = False
        Dim StopAddressIsCorrect As Boolean = False
        MemoryAreaClass.VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite(XA_AMMStartAddress_PermanentWrite.Text, XA_AMMStopAddress_PermanentWrite.Text, XAV_SizeBox_PermanentWrite.Text, SizeIsCorrect, StopAddressIsCorrect)
        If SizeIsCorrect = True Then
            XAV_SizeBox_PermanentWrite.BackColor = Color.White
        Else
            XAV_SizeBox_PermanentWrite.BackColor = Color.Red
        End If
        If StopAddressIsCorrect = True Then
            XA_AMMStopAddress_PermanentWrite.BackColor = Color.White
        Else
            XA_AMMStopAddress_PermanentWrite.BackColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Same CheckState compare-then-write pattern, applied to the TestIdDevice column.
    ''' </summary>
    Private Sub TestIdDevice_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestIdDevice.CheckStateChanged
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex
        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("TestIdDevice"))) <> TestIdDevice.CheckState Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("TestIdDevice") = CBool(-1 * TestIdDevice.CheckState)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' If a grid row is selected, it is first made the current memory area, so the selected row is
    ''' the one deleted. With no selection, the area that is already current is deleted when its
    ''' index is zero or more.
    ''' </summary>
    Private Sub OnDeleteMemoryMapRowClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteMemoryArea.Click
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        If MemoryMapDataGrid.SelectedRows.Count > 0 Then
            ' '' se c'è un record selezionato nella griglia, lo cancello
            Dim rowIndex As Integer
            rowIndex = MemoryMapDataGrid.SelectedRows(0).Index
            ChangeEepromModelItemSelection(rowIndex)
        End If
        If _memoryAreaManager.CurrentMemoryAreaIndex >= 0 Then
            DeleteMemoryMapRow(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(_memoryAreaManager.CurrentMemoryAreaIndex))
            '' ora resetto l'area MemoryItem con il Record corrente (senza Index)
            _memoryAreaManager = New MemoryAreaManagerClass(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap"))
        End If
        ' Runs whether or not a row was deleted, so the add and delete commands always match the
        ' current table.
        CheckAddAndDeleteCommandVisibility()
    End Sub
    ''' <summary>
    ''' Delete followed by AcceptChanges removes the row from the table for good, not just marking
    ''' it as deleted. Any exception from either call is swallowed, so the refresh steps below still
    ''' run.
    ''' </summary>
    Private Sub DeleteMemoryMapRow(ByVal curRow As DataRow)
        Try
            curRow.Delete()
            curRow.AcceptChanges()
        Catch
        End Try
        ' The counter validation runs on the whole DataSet after the row is gone and before the
        ' grid is rebuilt from it. The order matters because the rebuild reads what the validation
        ' leaves.
        BRISATIXDbClassLibrary.ZenbeDor.ValidazioneCounterMemoryMap(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, False)
        InitializeMemoryMapControlDataAndMainGrid(False)
        ' Marks the device as changed, so the deletion counts as an unsaved change.
        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True '' Segnalo che il device ha subito cambiamenti
        ResetMemoryAreaState()
        LeggiValoriRecordMemoryMap()
    End Sub
    ''' <summary>
    ''' Same CheckState compare-then-write pattern, applied to the Comparison column.
    ''' </summary>
    Private Sub OnComparisonChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Comparison.CheckStateChanged
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex
        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("Comparison"))) <> Comparison.CheckState Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("Comparison") = CBool(-1 * Comparison.CheckState)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same CheckState compare-then-write pattern, applied to the LearnEnable column. The method
    ''' also updates the learn group's visibility.
    ''' </summary>
    Private Sub OnLearnEnableChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LearnEnable.CheckStateChanged
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim ItemIndex As Integer
        ItemIndex = _memoryAreaManager.CurrentMemoryAreaIndex

        If Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("LearnEnable"))) <> LearnEnable.CheckState Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("LearnEnable") = CBool(-1 * LearnEnable.CheckState)
            ResetMemoryAreaState()
        End If

        ' Runs even when nothing was written, so the group's visibility is brought back in line
        ' with the row on every state change that passes the guards. The group is shown only when
        ' the row's LearnEnable is True and the registry flag is also True.
        learnGB.Visible = CBool(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(ItemIndex)("LearnEnable")) And DeviceEditorControlRegistry.ControlRegistry.ImplementedByMemoryMapFlag

    End Sub

    ''' <summary>
    ''' The learn grid holds its values in row 0, and each column name matches a MemoryMap column. A
    ''' finished cell edit is copied into the table row and then into the manager's record.
    ''' </summary>
    Private Sub OnLearnDataGridCellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LearnDataGrid.CellEndEdit
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim row As Integer, record As DataRow, ColName As String


        '' seleziono il record corrente al posto giusto
        row = _memoryAreaManager.CurrentMemoryAreaIndex
        record = _memoryAreaManager.GetMemoryAreaRecord(row)

        ColName = LearnDataGrid.Columns(e.ColumnIndex).Name
        Try
            ' The table is written first. If that assignment throws, for example because the value
            ' does not convert to the column type, the manager is not updated.
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(row).Item(ColName) = LearnDataGrid.Rows(0).Cells(e.ColumnIndex).Value()
            _memoryAreaManager.SetMemoryAreaValue(row, ColName, LearnDataGrid.Rows(0).Cells(e.ColumnIndex).Value)
            ResetMemoryAreaState()
        Catch
            SuperDebugPrint("catch")
            ' On failure, the cell is reset from the manager's record. The grid then shows the
            ' last value that was accepted.
            LearnDataGrid.Rows(0).Cells(e.ColumnIndex).Value = _memoryAreaManager.GetMemoryAreaRecord(row).Item(ColName)
        End Try

    End Sub
    ''' <summary>
    ''' Checks the sender's address text, then refreshes the validated column. This handler has no
    ''' Handles clause, so it runs only when it is attached to a box.
    ''' </summary>
    Private Sub OnAddressFieldTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        VerificaCorrettezzaIndirizzo(sender)
        UpdateValidatedColumn()
    End Sub

    ''' <summary>
    ''' The three S-record checks read the same three texts, so every edit re-checks all three
    ''' boxes. The field that changed goes first, and the validated column is updated last.
    ''' </summary>
    Private Sub OnSRecordStartAddressValidate(ByVal sender As Object, ByVal e As System.EventArgs)
        VerificaCorrettezzaSRecordPureAddress()
        VerificaCorrettezzaSRecordPureSize()
        VerificaCorrettezzaSRecordFillByte()
        UpdateValidatedColumn()
    End Sub
    ''' <summary>
    ''' Same three checks as for the start address, with the size check first.
    ''' </summary>
    Private Sub OnSRecordSizeValidate(ByVal sender As Object, ByVal e As System.EventArgs)
        VerificaCorrettezzaSRecordPureSize()
        VerificaCorrettezzaSRecordPureAddress()
        VerificaCorrettezzaSRecordFillByte()
        UpdateValidatedColumn()
    End Sub

    ''' <summary>
    ''' The mode passed to MemoryAreaClass is the combo box index cast to Byte. It defaults to 0
    ''' when nothing is selected (index -1). MemoryAreaClass picks the field from the box name and
    ''' reports whether the text is correct and whether the record changed.
    ''' </summary>
    Public Sub VerificaCorrettezzaIndirizzo(ByVal sender As Object)
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim moc As LandaVik.LorneNex.SoftwareCategory
        moc = 0
        If ModeComboBox.SelectedIndex >= 0 Then
            moc = CByte(ModeComboBox.SelectedIndex)
        End If
        Dim RecordHasChanged As Boolean = False
        Dim TextBoxValueIsCorrect As Boolean = False
        MemoryAreaClass.VerificaCorrettezzaIndirizzo(CType(sender, TextBox).Name, CType(sender, TextBox).Text, moc, RecordHasChanged, TextBoxValueIsCorrect)
        If TextBoxValueIsCorrect = True Then
            CType(sender, TextBox).BackColor = Color.White
        Else
            CType(sender, TextBox).BackColor = Color.Red
        End If

        ' When the record changed, the row's value is applied back to the box using
        ' _currentRowIndex, and the memory area state is reset.
        If RecordHasChanged = True Then
            DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBoxWithFlag(CType(sender, TextBox), _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
        End If
    End Sub
    ''' <summary>
    ''' Checks only the start address, but passes all three S-record texts, since MemoryAreaClass
    ''' judges the address together with the size and the fill byte.
    ''' </summary>
    Public Sub VerificaCorrettezzaSRecordPureAddress()
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim RecordHasChanged As Boolean = False
        Dim TextBoxValueIsCorrect As Boolean = False
        MemoryAreaClass.VerificaCorrettezzaSRecordPureAddress(SRecordStartAddress.Text, SRecordMaxSize.Text, SRecordFill.Text, RecordHasChanged, TextBoxValueIsCorrect)
        If TextBoxValueIsCorrect = True Then
            SRecordStartAddress.BackColor = Color.White
        Else
            SRecordStartAddress.BackColor = Color.Red
        End If

        If RecordHasChanged = True Then
            DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBoxWithFlag(SRecordStartAddress, _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same as the start-address check, but the result colours and reloads the size box.
    ''' </summary>
    Public Sub VerificaCorrettezzaSRecordPureSize()
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim RecordHasChanged As Boolean = False
        Dim TextBoxValueIsCorrect As Boolean = False
        MemoryAreaClass.VerificaCorrettezzaSRecordPureSize(SRecordStartAddress.Text, SRecordMaxSize.Text, SRecordFill.Text, RecordHasChanged, TextBoxValueIsCorrect)
        If TextBoxValueIsCorrect = True Then
            SRecordMaxSize.BackColor = Color.White
        Else
            SRecordMaxSize.BackColor = Color.Red
        End If

        If RecordHasChanged = True Then
            DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBoxWithFlag(SRecordMaxSize, _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
        End If
    End Sub
    ''' <summary>
    ''' Fill-byte edits run the fill check first, then the size and address checks, then update the
    ''' validated column.
    ''' </summary>
    Private Sub OnSRecordFillValidate(ByVal sender As Object, ByVal e As System.EventArgs)
        VerificaCorrettezzaSRecordFillByte()
        VerificaCorrettezzaSRecordPureSize()
        VerificaCorrettezzaSRecordPureAddress()
        UpdateValidatedColumn()
    End Sub
    ''' <summary>
    ''' Same as the other S-record checks, but the result colours and reloads the fill-byte box.
    ''' </summary>
    Public Sub VerificaCorrettezzaSRecordFillByte()
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        Dim RecordHasChanged As Boolean = False
        Dim TextBoxValueIsCorrect As Boolean = False
        MemoryAreaClass.VerificaCorrettezzaSRecordFillByte(SRecordStartAddress.Text, SRecordMaxSize.Text, SRecordFill.Text, RecordHasChanged, TextBoxValueIsCorrect)
        If TextBoxValueIsCorrect = True Then
            SRecordFill.BackColor = Color.White
        Else
            SRecordFill.BackColor = Color.Red
        End If

        If RecordHasChanged = True Then
            DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBoxWithFlag(SRecordFill, _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
        End If
    End Sub
    ''' <summary>
    ''' ApplyTableRowOnEnterKey receives the key event and decides whether to write the row. The two
    ''' dependent-field checks and ResetMemoryAreaState run after every key that passes the guards,
    ''' not only after Enter.
    ''' </summary>
    Private Sub OnAddressFieldKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated = True Then Exit Sub
        DeviceCalibration.CalibrationImporter.ApplyTableRowOnEnterKey(CType(sender, TextBox), e, _currentRowIndex, "MemoryMap")
        VerificaAbilitazioneCampiSubordinatiAStartAddress()
        VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
        ResetMemoryAreaState()
    End Sub

    ''' <summary>
    ''' Passes the event to the shared key handling. There is no Handles clause, so it runs only
    ''' when it is attached to the box.
    ''' </summary>
    Private Sub SRecordMaxSize_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ProcessTextBoxKeyDown(sender, e)
    End Sub

End Class
End Namespace
