' Event handlers of a user control that edits one row of the device's "MemoryMap" table: address
' boxes, per-area flag checkboxes, external application fields, the ID extension and the transport
' combo. Most handlers first return when the device database file is not open and checked, or when
' the calibration importer reports it is validated. Only after both checks pass do they touch the
' DataSet. Checkbox handlers read the cell of the row at the memory area manager's current index,
' write only when the control differs, then call ResetMemoryAreaState. Showing the control
' rebuilds the used-symbol list, re-checks every address field and re-applies the shared
' expert-mode enabling.
Option Explicit On
Option Strict Off
Imports GallaNor
Imports LandaVik
Imports BRISATIXDbClassLibrary
Imports System.IO
Imports RemoteDeviceManagementInterface
Imports TALDARIO
Imports ZalreTra
Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl


#Region "Handlers condivisi"

#End Region

#Region "Handlers di conversione indirizzo in SrecordPureAddress"

    ''' <summary>
    ''' With no Handles clause, this runs only for boxes it is attached to with AddHandler; like
    ''' every KeyDown handler in this file it defers to ProcessTextBoxKeyDown.
    ''' </summary>
    Private Sub SRecordFill_KeyDown(sender As Object, e As KeyEventArgs)
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' Lets the user replace the symbol in an address box by picking from the used-symbol list. The
    ''' importer checks come first, so nothing is offered while the database is closed or the
    ''' importer is validated.
    ''' </summary>
    Private Sub OnAddressDoubleClick(sender As Object, e As EventArgs)
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Simbolo As String
        Dim SimboloPulito As String
        Dim IsVariable As Boolean
        ' Only ELF-oriented devices take part; for other devices a double click does nothing and
        ' focus is left alone.
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            Simbolo = CType(sender, TextBox).Text
            ' The variable wrapper is decided by the box's Tag, not by its text: a box whose Tag
            ' does not start with "XAV_" loses a "v(...)" wrapper once a new symbol is chosen.
            If CStr(CType(sender, TextBox).Tag).StartsWith("XAV_") Then IsVariable = True
            ' Strips the wrapper before lookup. Example: "V(Rpm)" becomes "v(Rpm)", then "Rpm)",
            ' then "Rpm". Every ")" is removed, not just the last one.
            If Simbolo.ToLower().Contains("v(") Then
                Simbolo = Simbolo.Replace("V(", "v(")
                Simbolo = Simbolo.Replace("v(", "")
                SimboloPulito = Simbolo.Replace(")", "")
            Else
                SimboloPulito = Simbolo
            End If
            ' The stripped symbol is passed as the current choice; a result equal to it (no new
            ' pick) leaves the box and the dependent fields untouched.
            Simbolo = DeviceCalibration.CalibrationImporter.SelectUsedSymbol(Me, SimboloPulito, True, True)
            ' Example: box "v(Rpm)" with Tag "XAV_Size", user picks "Speed", so the box becomes
            ' "v(Speed)". Both start-address groups, normal and permanent write, then re-evaluate
            ' which fields depend on it.
            If Simbolo <> SimboloPulito Then
                If IsVariable Then Simbolo = "v(" & Simbolo & ")"
                CType(sender, TextBox).Text = Simbolo
                VerificaAbilitazioneCampiSubordinatiAStartAddress()
                VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
            End If
            ' Returns focus to the box whether or not the symbol changed.
            CType(sender, TextBox).Select()
        End If
    End Sub

    ''' <summary>
    ''' On leaving an address box, hands the box and the current row index to the importer for the
    ''' "MemoryMap" table. It then refreshes both dependent-field groups and resets the area state
    ''' in that order.
    ''' </summary>
    Private Sub OnAddressFieldLostFocus(sender As Object, e As EventArgs)
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBox(CType(sender, TextBox), _currentRowIndex, "MemoryMap")
        VerificaAbilitazioneCampiSubordinatiAStartAddress()
        VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
        ResetMemoryAreaState()
    End Sub

    ''' <summary>
    ''' The S-record size and fill boxes share ValidateTextBoxInput with the other fields in this
    ''' file, so their focus-loss checks behave alike.
    ''' </summary>
    Private Sub SRecordMaxSize_LostFocus(sender As Object, e As EventArgs)
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub SRecordFill_LostFocus(sender As Object, e As EventArgs)
        ValidateTextBoxInput(sender)
    End Sub

#End Region

#Region "ToolTipManagement"

    Private Sub OnShowToolTip(sender As Object, e As EventArgs)
        Dim TBox As TextBox = CType(sender, TextBox)
        Dim Testo As String = _toolTip.GetToolTip(TBox)
        ' The tooltip stays up for 30000 ms, that is 30 seconds, unless OnHideToolTip hides it
        ' sooner. Its text is whatever was set for this box on _toolTip.
        ' It is shown below the box: Mono opens a tip shown without a place with its corner at the
        ' pointer, the box then gets MouseLeave and the tip was hidden at once.
        _toolTip.Show(Testo, TBox, 0, TBox.Height, 30000)
    End Sub

    ''' <summary>
    ''' Hides the tip that OnShowToolTip opened on the same box.
    ''' </summary>
    Private Sub OnHideToolTip(sender As Object, e As EventArgs)
        Dim TBox As TextBox = CType(sender, TextBox)
        _toolTip.Hide(TBox)
    End Sub

#End Region

#Region "Verifica degli indirizzi allo start del programma"

    ''' <summary>
    ''' Runs the address checks in a fixed order: the three S-record values first, then the normal
    ''' flash and AMM fields. The normal group's dependent-field enabling runs after its fields are
    ''' checked. The permanent-write fields and their enabling follow, and the reset ECU address
    ''' comes last. OnVisibleChangedRefresh calls this each time the control is shown.
    ''' </summary>
    Public Sub VerificheInizialiAIndirizzi()

        VerificaCorrettezzaSRecordPureAddress()
        VerificaCorrettezzaSRecordPureSize()
        VerificaCorrettezzaSRecordFillByte()
        VerificaCorrettezzaIndirizzo(XA_FlashStartAddress)
        VerificaCorrettezzaIndirizzo(XA_AMMStartAddress)
        VerificaCorrettezzaIndirizzo(XA_AMMStopAddress)
        VerificaCorrettezzaIndirizzo(XAV_SizeBox)
        VerificaCorrettezzaIndirizzo(XAV_PageSizeValue)
        VerificaAbilitazioneCampiSubordinatiAStartAddress()
        VerificaCorrettezzaIndirizzo(XA_AMMStartAddress_PermanentWrite)
        VerificaCorrettezzaIndirizzo(XA_AMMStopAddress_PermanentWrite)
        VerificaCorrettezzaIndirizzo(XAV_SizeBox_PermanentWrite)
        VerificaCorrettezzaIndirizzo(XAV_PageSizeValue_PermanentWrite)
        VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
        VerificaCorrettezzaIndirizzo(XA_ResetECUAddress)


    End Sub

#End Region

#Region "Handlers di cambio riga e di cambio modo"

    ''' <summary>
    ''' Writes the ReadableByApplication checkbox into the current area's row only when it differs
    ''' from the stored value, then resets the area state.
    ''' </summary>
    Private Sub OnReadableByApplicationChanged(sender As Object, e As EventArgs) Handles ReadableByApplicationCheck.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If
        ' The same index selects both the manager's record and the row of the DataSet's
        ' "MemoryMap" table, so the two must stay in the same order.
        Dim Riga As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
        Dim RowRecord As DataRow = _memoryAreaManager.GetMemoryAreaRecord(Riga)
        If CBool(RowRecord("ReadableByApplication")) <> ReadableByApplicationCheck.Checked Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("ReadableByApplication") = ReadableByApplicationCheck.Checked
            ResetMemoryAreaState()
        End If
        ' The record is read again after any write, and the transmission-type adjustment runs even
        ' when the checkbox matched the stored value.
        Dim RomType As Integer = Convert.ToInt32(_memoryAreaManager.GetMemoryAreaRecord(Riga)("CalibrationType"))
        AdjustParametersBasedOnTransmissionType(RomType)
    End Sub

#End Region

#Region "Handlers delle verifiche generiche sugli indirizzi"

    ''' <summary>
    ''' Each shutdown-time box routes its three events to the same shared helpers: keys to
    ''' ProcessTextBoxKeyDown, focus loss to ValidateTextBoxInput, text edits to
    ''' HandleTextBoxValidated.
    ''' </summary>
    Private Sub MaxShutDownTime_KeyDown(sender As Object, e As KeyEventArgs) Handles MaxShutDownTime.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub MaxShutDownTime_LostFocus(sender As Object, e As EventArgs) Handles MaxShutDownTime.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    ''' <summary>
    ''' Fires on every text change, including changes set from code.
    ''' </summary>
    Private Sub MaxShutDownTime_TextChanged(sender As Object, e As EventArgs) Handles MaxShutDownTime.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub G1ScalingShutDownTime_KeyDown(sender As Object, e As KeyEventArgs) Handles G1ScalingShutDownTime.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub G1ScalingShutDownTime_LostFocus(sender As Object, e As EventArgs) Handles G1ScalingShutDownTime.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub G1ScalingShutDownTime_TextChanged(sender As Object, e As EventArgs) Handles G1ScalingShutDownTime.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub G2ScalingShutDownTime_KeyDown(sender As Object, e As KeyEventArgs) Handles G2ScalingShutDownTime.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub G2ScalingShutDownTime_LostFocus(sender As Object, e As EventArgs) Handles G2ScalingShutDownTime.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub G2ScalingShutDownTime_TextChanged(sender As Object, e As EventArgs) Handles G2ScalingShutDownTime.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub O1ScalingShutDownTime_KeyDown(sender As Object, e As KeyEventArgs) Handles O1ScalingShutDownTime.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub O1ScalingShutDownTime_LostFocus(sender As Object, e As EventArgs) Handles O1ScalingShutDownTime.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub O1ScalingShutDownTime_TextChanged(sender As Object, e As EventArgs) Handles O1ScalingShutDownTime.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub O2ScalingShutDownTime_KeyDown(sender As Object, e As KeyEventArgs) Handles O2ScalingShutDownTime.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub O2ScalingShutDownTime_LostFocus(sender As Object, e As EventArgs) Handles O2ScalingShutDownTime.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub O2ScalingShutDownTime_TextChanged(sender As Object, e As EventArgs) Handles O2ScalingShutDownTime.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

#End Region

#Region "Handlers delle verifiche specifiche sugli indirizzi"

    ''' <summary>
    ''' Compare-then-write for the ManualOffOn column of the current area row; an unchanged value
    ''' does not reset the area state.
    ''' </summary>
    Private Sub OnManualOffOnChanged(sender As System.Object, e As System.EventArgs) Handles ManualOffOn.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Riga As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
        ' Abs folds a stored -1 onto 1 before the compare, so a cell holding True (CInt gives -1)
        ' and one holding 1 read alike.
        If System.Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("ManualOffOn"))) <> BoolToInt01(ManualOffOn.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("ManualOffOn") = BoolToInt01(ManualOffOn.Checked)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-write pattern as OnManualOffOnChanged, here for the AllowRetry column.
    ''' </summary>
    Private Sub OnAllowRetryChanged(sender As System.Object, e As System.EventArgs) Handles AllowRetry.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Riga As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
        If System.Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("AllowRetry"))) <> BoolToInt01(AllowRetry.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("AllowRetry") = BoolToInt01(AllowRetry.Checked)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-write pattern, here for the TestIdDevice column.
    ''' </summary>
    Private Sub OnTestIdDeviceChanged(sender As System.Object, e As System.EventArgs) Handles TestIdDevice.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Riga As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
        If System.Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("TestIdDevice"))) <> BoolToInt01(TestIdDevice.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("TestIdDevice") = BoolToInt01(TestIdDevice.Checked)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-write pattern, here for the Editable column.
    ''' </summary>
    Private Sub OnEditableChanged(sender As System.Object, e As System.EventArgs) Handles EditableBox.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Riga As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
        If System.Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("Editable"))) <> BoolToInt01(EditableBox.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("Editable") = BoolToInt01(EditableBox.Checked)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-write pattern, here for the ReadOnly column.
    ''' </summary>
    Private Sub OnReadOnlyChanged(sender As System.Object, e As System.EventArgs) Handles ReadOnlyBox.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Riga As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
        If System.Math.Abs(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("ReadOnly"))) <> BoolToInt01(ReadOnlyBox.Checked) Then
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Riga)("ReadOnly") = BoolToInt01(ReadOnlyBox.Checked)
            ResetMemoryAreaState()
        End If
    End Sub

    ''' <summary>
    ''' With no Handles clause, this runs only where attached with AddHandler. It re-applies
    ''' expert-mode enabling only while the control is visible, so hiding it changes nothing.
    ''' </summary>
    Private Sub OnExpertModeVisibleChanged(sender As System.Object, e As System.EventArgs)
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If


        If Me.Visible Then
            VerificaAbilitazioniInFunzioneDiExpertMode()
        End If

    End Sub

#End Region

#Region "Gestione della welcome page con la gestione della visibilità in funzione della voce di menu clickata"

    ''' <summary>
    ''' Each time the control becomes visible, it rebuilds the used-symbol list before the address
    ''' checks run. It then adjusts parameters from ModeComboBox's selected index and applies expert
    ''' mode, which in turn refreshes the add and delete commands. Hiding the control does nothing.
    ''' </summary>
    Private Sub OnVisibleChangedRefresh(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        If Me.Visible = True Then
            DeviceContext.ActiveDevice.CurrentDevice.CreazioneListaSimboliUtilizzati(True, True)
            VerificheInizialiAIndirizzi()
            AdjustParametersBasedOnTransmissionType(ModeComboBox.SelectedIndex)
            VerificaAbilitazioniInFunzioneDiExpertMode()
            CheckAddAndDeleteCommandVisibility()
        End If


    End Sub

    ''' <summary>
    ''' Enables or disables every descendant control of the listed panels and group boxes together,
    ''' following the shared expert-mode flag. The learn group is shown only when LearnEnable is
    ''' checked and expert mode is on.
    ''' </summary>
    Public Sub VerificaAbilitazioniInFunzioneDiExpertMode()

        Dim expertmode As Boolean = DeviceEditorControlRegistry.ControlRegistry.SharedExpertMode
        Generico.SetEnabligOfAllDescendantControls(TabControlPanel_Main, expertmode)
        Generico.SetEnabligOfAllDescendantControls(TabControlPanel_Flashing_MainLayout_GroupBox_Panel, expertmode)
        Generico.SetEnabligOfAllDescendantControls(TabControlPanel_CalibrationEdit_Layout_Address_GroupBox, expertmode)
        Generico.SetEnabligOfAllDescendantControls(SRecord_GroupBox, expertmode)
        Generico.SetEnabligOfAllDescendantControls(MainCalibrationParametersGroup, expertmode)
        Generico.SetEnabligOfAllDescendantControls(learnGB, expertmode)
        learnGB.Visible = LearnEnable.Checked And expertmode
        Generico.SetEnabligOfAllDescendantControls(learnGB, expertmode)
        CheckAddAndDeleteCommandVisibility()
    End Sub

    ''' <summary>
    ''' Acts only while visible and once the memory area manager exists. Add follows expert mode;
    ''' Delete also needs at least one area. Example: expert mode on with 0 areas enables Add and
    ''' disables Delete.
    ''' </summary>
    Public Sub CheckAddAndDeleteCommandVisibility()
        If Me.Visible Then
            If Not _memoryAreaManager Is Nothing Then
                AddMemoryArea.Enabled = DeviceEditorControlRegistry.ControlRegistry.SharedExpertMode
                DeleteMemoryArea.Enabled = _memoryAreaManager.MemoryAreaCount > 0 And DeviceEditorControlRegistry.ControlRegistry.SharedExpertMode
            End If
        End If
    End Sub

#End Region

#Region "Funzioni relative ad entrambe le sezioni Calibration e SRecord"

    ''' <summary>
    ''' The external application boxes share the same key and focus-loss helpers as the address
    ''' boxes.
    ''' </summary>
    Private Sub ExternalApplicationFileName_KeyDown(sender As Object, e As KeyEventArgs) Handles ExternalApplicationFileName.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ExternalApplicationFileName_LostFocus(sender As Object, e As EventArgs) Handles ExternalApplicationFileName.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    ''' <summary>
    ''' Unlike the other external application boxes, a file name edit reapplies the layout. It
    ''' stores the box through the importer, reads the current area's CalibrationType, reapplies the
    ''' software category layout and the transmission parameters for that type, and resets the area
    ''' state.
    ''' </summary>
    Private Sub ExternalApplicationFileName_TextChanged(sender As Object, e As EventArgs) Handles ExternalApplicationFileName.TextChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBoxWithFlag(CType(sender, TextBox), _currentRowIndex, "MemoryMap")
        Dim Riga As DataRow = _memoryAreaManager.GetCurrentMemoryAreaRecord()
        Dim CalType As Integer = Convert.ToInt32(Riga("CalibrationType"))
        ApplySoftwareCategoryLayout(CalType)
        AdjustParametersBasedOnTransmissionType(CalType)
        ResetMemoryAreaState()
    End Sub

    Private Sub ExternalApplicationParameters_KeyDown(sender As Object, e As KeyEventArgs) Handles ExternalApplicationParameters.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ExternalApplicationParameters_LostFocus(sender As Object, e As EventArgs) Handles ExternalApplicationParameters.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    ''' <summary>
    ''' Parameters and return values need no layout change, so their edits go to
    ''' HandleTextBoxValidated only.
    ''' </summary>
    Private Sub ExternalApplicationParameters_TextChanged(sender As Object, e As EventArgs) Handles ExternalApplicationParameters.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    Private Sub ExternalApplicationPositiveReturnValues_KeyDown(sender As Object, e As KeyEventArgs) Handles ExternalApplicationPositiveReturnValues.KeyDown
        ProcessTextBoxKeyDown(sender, e)
    End Sub

    Private Sub ExternalApplicationPositiveReturnValues_LostFocus(sender As Object, e As EventArgs) Handles ExternalApplicationPositiveReturnValues.LostFocus
        ValidateTextBoxInput(sender)
    End Sub

    Private Sub ExternalApplicationPositiveReturnValues_TextChanged(sender As Object, e As EventArgs) Handles ExternalApplicationPositiveReturnValues.TextChanged
        HandleTextBoxValidated(sender)
    End Sub

    ''' <summary>
    ''' Opens a file dialog for the external application, starting in the last folder saved under
    ''' "LoadExternalApplication"/"Directory". On a pick it saves that file's folder back as the new
    ''' start folder, then shows and stores the path. A cancelled dialog changes nothing.
    ''' </summary>
    Private Sub OnExternalApplicationBrowse(sender As Object, e As EventArgs) Handles BrowseExternalApplicationFile.Click
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        ' A one-slot array (index 0) that ApriFile fills with the chosen path.
        Dim FN(0) As String

        Dim LastStoredExternFileValue As String = Generico.SharedVars.JalvaNoObj.Carica_SingoloSettaggio _
                                                    (Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, _
                                                          Generico.SharedVars.MyAlterParameter, _
                                                          Generico.SharedVars.extern_UserName, _
                                                         "LoadExternalApplication", _
                                                         "Directory", _
                                                         False)

        ' With no stored folder, the dialog starts in the "DEVICE" subfolder of the data
        ' directory.
        If LastStoredExternFileValue = "" Then LastStoredExternFileValue = Folders.GET_Directory_Data_ECT("") & "\DEVICE\"

        If ApriFile(Generico.SharedVars.CurrentForm, FN, IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(Generico.SharedVars, "OPEN_EXTAPP_TITLE", "STANDARD_OPEN"), "", "", LastStoredExternFileValue, "File (*.*)|*.*", False) Then
            Generico.SharedVars.JalvaNoObj.Salva_Settaggi(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, _
                                                                     Generico.SharedVars.MyAlterParameter, _
                                                                     Generico.SharedVars.extern_UserName, _
                                                                     "LoadExternalApplication", _
                                                                     "Directory", _
                                                                     LandaVik.FileModule.GetPath(FN(0)), _
                                                                     False, _
                                                                     False)

            ' Setting Text also raises ExternalApplicationFileName_TextChanged, so the layout
            ' refresh runs before the explicit bind below.
            Me.ExternalApplicationFileName.Text = FN(0)
            DeviceCalibration.CalibrationImporter.BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(_currentRowIndex), Me.ExternalApplicationFileName, False, "", False, False)
            ResetMemoryAreaState()
        End If

    End Sub

    Private Sub OnAutoGenerateS19Changed(sender As Object, e As EventArgs) Handles AutomaticallyCreateS19CopyOfHdrCptFile.CheckedChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If


        ' Any exception in this block is shown to the user in a message.
        Try
            ' A negative current index means no area is selected, and the handler leaves
            ' everything as it is.
            Dim Riga As DataRow
            Dim Index As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
            If Index >= 0 Then
                Riga = _memoryAreaManager.GetMemoryAreaRecord(Index)
                Dim actualValue As Boolean = False
                ' When the table has no SRecordAutoGen column, or the cell is empty, the stored
                ' value counts as False. The column is added only once the checkbox differs from that.
                If Riga.Table.Columns.Contains("SRecordAutoGen") AndAlso Not IsDBNull(Riga("SRecordAutoGen")) Then
                    actualValue = CBool(Riga("SRecordAutoGen"))
                End If
                If AutomaticallyCreateS19CopyOfHdrCptFile.Checked <> actualValue Then
                    If Not Riga.Table.Columns.Contains("SRecordAutoGen") Then
                        ' The new column goes on the record's own table, which must be the
                        ' "MemoryMap" table written just below for the assignment to find it.
                        Riga.Table.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("SRecordAutoGen", 1, False))
                    End If
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(Index)("SRecordAutoGen") = CType(AutomaticallyCreateS19CopyOfHdrCptFile.Checked, Boolean)
                    ' Marks the device as changed before resetting the area state.
                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    ResetMemoryAreaState()
                End If
            End If
        Catch ex As Exception
            Generico.AlertOk(Me, ex.Message)
        End Try

    End Sub

#End Region

#Region "TabControl_Main_Container Table strip change"
    Private Sub OnTabChanged(sender As Object, e As DevComponents.DotNetBar.TabStripTabChangedEventArgs) Handles TabControl_Main_Container.SelectedTabChanged
    End Sub
#End Region

#Region "ID extension"

    ''' <summary>
    ''' Runs the shared ID extension editor on the current area's record. A cancel from the input
    ''' box needs no further action here.
    ''' </summary>
    Private Sub OnIdExtensionDoubleClick(sender As Object, e As EventArgs) Handles ID_Extension.DoubleClick

        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Riga As DataRow = _memoryAreaManager.GetCurrentMemoryAreaRecord()
        Dim CancelInOut As Boolean
        ID_Extension_DoubleClick_code(Riga, CancelInOut)

    End Sub

    ''' <summary>
    ''' this function can be called even from other instances of the same control.
    ''' </summary>
    Public Sub ID_Extension_DoubleClick_code(RigaMM As DataRow, ByRef CancelInOut As Boolean)

        ' s1 keeps the original extension for the uniqueness check, while s carries the last
        ' entry, so a rejected value reappears in the input box.
        Dim s1 As String = ID_Extension.Text
        Dim s As String = s1
        ' The loop ends in only two ways: a cancel leaves the method with the box unchanged, and
        ' an accepted value reaches Exit Do. An empty entry, or one that fails
        ' ValidateTransmissionType, asks again without a message from this code.
        Do
            ' The input box is prefilled with s and accepts letters and digits only.
            s = IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 36, New String() {}, s, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890", CancelInOut, False)
            If CancelInOut Then Exit Sub
            If s <> "" Then
                ' The combo's selected index is mapped through ConversionCodes to the protocol
                ' code that the extension is validated against.
                Dim Proto As Integer = DeviceCalibration.CalibrationImporter.ConversionCodes(Me.ToDeviceViaComboBox.SelectedIndex)
                If ValidateTransmissionType(Proto, s) Then
                    'the binary extension is invalid if the calibration type of the memory area is "No Calibration"
                    If CType(RigaMM.Item("CalibrationType"), Integer) = 0 Then
                        ' Areas with calibration type 0 reject an extension the importer reports
                        ' as already used, given the old and new values. The user is alerted and
                        ' asked again.
                        If DeviceCalibration.CalibrationImporter.CalibrationIsPresentAndMemoryMapBinExtensionIsUsed(s1, s) Then
                            Generico.AlertOk(Me, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "MEMORYMAP_BIN_EXTENSION_ALREADY_USED", New String() {s}))
                        Else
                            Exit Do
                        End If
                    Else
                        ' Areas with a calibration accept only an extension found as a key in the
                        ' map built from the custom calibration descriptions.
                        Dim TotalCustomCalDesc As Dictionary(Of String, String) = BuildCalibrationExtensionMap()
                        If Not TotalCustomCalDesc.ContainsKey(s) Then
                            Generico.AlertOk(Me, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "MEMORYMAP_CALIBRATION_EXTENSION_NOT_PRESENT_IN_CUSTOM_DESCRIPTOR", New String() {s}))
                        Else
                            Exit Do
                        End If
                    End If
                End If
            End If
        Loop

        ' The bind writes to the "MemoryMap" row at this instance's _currentRowIndex, not to
        ' RigaMM. The grid and control data are then rebuilt with False.
        ID_Extension.Text = s
        DeviceCalibration.CalibrationImporter.BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(_currentRowIndex), ID_Extension, False, "", False, False)
        InitializeMemoryMapControlDataAndMainGrid(False)


    End Sub

    Private Sub ID_Extension_EnabledChanged(sender As Object, e As EventArgs) Handles ID_Extension.EnabledChanged
    End Sub

    Private Sub ToDeviceViaComboBox_EnabledChanged(sender As Object, e As EventArgs) Handles ToDeviceViaComboBox.EnabledChanged
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted is raised for a user's choice in the combo. The chosen index is
    ''' mapped through ConversionCodes, and that protocol code is passed to the shared handler.
    ''' </summary>
    Private Sub OnToDeviceViaChanged(sender As Object, e As EventArgs) Handles ToDeviceViaComboBox.SelectionChangeCommitted

        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        If DeviceCalibration.CalibrationImporter.IsValidated Then
            Exit Sub
        End If

        Dim Proto As Integer = DeviceCalibration.CalibrationImporter.ConversionCodes(Me.ToDeviceViaComboBox.SelectedIndex)
        ToDeviceViaComboBox_SelectionChangeCommitted_Code(Proto)
    End Sub

#End Region


End Class
End Namespace
