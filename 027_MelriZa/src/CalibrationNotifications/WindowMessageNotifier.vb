' Sends notifications to other top-level windows found by window name, and keeps this program's
' loaded display forms in step with calibration edits. Each message helper gets a handle with
' GetWindowHandleFromWindowName and skips the send when the handle is zero. Language changes are
' posted with PostMessageA and other notices go through SuperSendMessage. SendCopyDataPayload
' packs an edit structure plus modified-byte records into unmanaged memory for a copy-data send.
' RefreshControlsForCalibrationChange walks DisplayState.FormStates and ControlCache and reloads
' controls whose memory range overlaps the changed area, skipping the one that made the edit.
' SyncCalibrationData walks the same state to copy StartTick and Index into matching edit
' passages.
Imports System.IO
Imports System.Runtime.InteropServices
Imports AppState
Imports Access
Imports ControlConfiguration
Imports DeviceLink
Imports Dialogs
Imports VallaLin
Imports MelriZa
Imports GallaNor
Imports LandaVik

Namespace CalibrationNotifications
Module WindowMessageNotifier

    Public PendingTickCount As Long
    Public PendingWindowName As String

    ''' <summary>
    ''' PostMessageA queues the message for the target window's thread and returns without waiting,
    ''' so language changes reach the receiver asynchronously. The Ansi declaration matches the
    ''' A-suffixed user32 export.
    ''' </summary>
    Public Declare Ansi Function PostMessageA Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Returns the same window name that SendLanguageChange looks up for child class 3.
    ''' </summary>
    Public Function DisplayMessageManagerName() As String
        Return "TELLARODN_DISPLAY_MSG_MANAGER"
    End Function

    ''' <summary>1 keeps the main window above the others (ZOrder request 2), 0 undoes it on exit.</summary>
    Public Sub SetTopMostState(ByVal state As Integer)
        ' Any state other than 1 clears TopMost. When no MDI form exists the call does nothing.
        If App.Devices.MdiController.MdiForm IsNot Nothing Then App.Devices.MdiController.MdiForm.TopMost = (state = 1)
    End Sub

    Public Sub NotifyMainMenu(ByVal value As Integer)
        Dim hWnd As IntPtr
        ' Errors from the lookup or the send are ignored, so a missing or failing main-menu window
        ' never interrupts the caller.
        On Error Resume Next
        hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(vbNullString, "TELLARODN_MAINMENU_MSG_MANAGER")
        If hWnd <> 0 Then
            ' wParam is 3 and the caller's value goes in lParam. NotifyMainMenuWindowState sends a
            ' different message in the same form.
            GallaNor.MessageModule.SuperSendMessage(hWnd, LorneNex.WM_ECTDN_NOTIFY, 3, value)
        End If
    End Sub

    Public Sub NotifyMainMenuWindowState(ByVal value As Integer)
        ' Exceptions are caught and discarded, which matches the effect of On Error Resume Next in
        ' NotifyMainMenu.
        Try
            Dim hWnd As IntPtr
            hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
            If hWnd <> 0 Then GallaNor.MessageModule.SuperSendMessage(hWnd, LorneNex.WM_ECTDN_NOTIFY_WINDOWSTATE, 3, value)
        Catch ex As Exception
        End Try
    End Sub

    '***************************************************************************************************************************************
    '
    '       Gestione testo menu e testi form
    '
    '***************************************************************************************************************************************
    Public Sub SendLanguageChange(ByRef childClass As Integer)
        Dim hWnd As IntPtr
        ' childClass picks the receiving window: 2 is the calibration manager, 3 display, 4 device
        ' list and 6 programmer. Any other value sends nothing. The argument is declared ByRef but
        ' is only read.
        Select Case childClass
            Case 2
                hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
                ' The current language index travels in wParam and lParam is 0. A zero handle
                ' means the window was not found, and the post is skipped.
                If hWnd <> 0 Then PostMessageA(hWnd, LorneNex.WM_ECTDN_LANGUAGE, DisplayState.LanguageIndex, 0)
            Case 3
                hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
                If hWnd <> 0 Then PostMessageA(hWnd, LorneNex.WM_ECTDN_LANGUAGE, DisplayState.LanguageIndex, 0)
            Case 4
                hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
                If hWnd <> 0 Then PostMessageA(hWnd, LorneNex.WM_ECTDN_LANGUAGE, DisplayState.LanguageIndex, 0)
            Case 6
                hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
                If hWnd <> 0 Then PostMessageA(hWnd, LorneNex.WM_ECTDN_LANGUAGE, DisplayState.LanguageIndex, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Reloads the controls in each loaded form whose device memory overlaps the area changed by an
    ''' edit. A calibration-mode form must match the edit's device file name, category, extension
    ''' and 1-based map index before its array (104, 105) and variable (103) controls are checked.
    ''' Display-mode forms check potentiometer controls instead. A control whose passage GUID equals
    ''' the edit's GUID is skipped, so the object that made the change does not reload it.
    ''' </summary>
    Public Sub RefreshControlsForCalibrationChange(ByVal data As EvneZa.PassaggioDatiEditazioneCalibrazione)
        Dim deviceName As String, _
            descriptor As String, _
            category As LorneNex.SoftwareCategory, _
            calibrationIndex As Integer, _
            extension As String, _
            objectGuid As String, _
            changedStart As ULong, _
            changedSize As Integer
        Dim formIndex As Short
        Dim calArray As Controllo_tipo_CalibrationArray, _
            found As Boolean
        Dim okFlag As Boolean
        Dim windowTitle As String
        Dim elementRow As DataRow
        Dim potFound As Boolean

        deviceName = ""
        descriptor = ""
        ' The whole refresh runs only while DisplayState.IsTooltipShown is set. The same flag is
        ' passed to the address and size properties of variable controls.
        If Not DisplayState.IsTooltipShown Then Exit Sub
        ' The edit's names arrive as character arrays. They become strings, trimmed and
        ' upper-cased, so they compare with the form's file name regardless of padding or case.
        ' The extension is not upper-cased and must match exactly.
        deviceName = New String(data.FullDeviceNameWithMultiIDAndElf)
        deviceName = deviceName.Trim().ToUpper
        descriptor = New String(data.CalibrationDescriptor)
        descriptor = descriptor.Trim().ToUpper
        category = data.CalibrationCategory
        calibrationIndex = data.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex
        extension = New String(data.CalibrationExtensionWithoutStartingDot)
        objectGuid = New String(data.ECTObjectGUID)
        objectGuid = objectGuid.Trim()
        ' The last changed byte is changedStart + changedSize - 1. For example, start 4096 and
        ' size 8 cover 4096 through 4103.
        changedStart = data.ChangedMemoryAreaStartAddress
        changedSize = data.ChangedMemoryAreaSize
        ' UBound includes the last slot, so every form state is visited. Slots that are not loaded
        ' are skipped.
        For formIndex = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(formIndex).Loaded Then


                Select Case DisplayState.FormStates(formIndex).Sottomodalita_comunicazione

                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' Only the file name without folder or extension is compared, trimmed and
                        ' upper-cased like deviceName.
                        If Path.GetFileNameWithoutExtension(DisplayState.FormStates(formIndex).Base.DeviceCompleFileName_full).Trim.ToUpper = deviceName Then
                            If DisplayState.FormStates(formIndex).Base.CalibrationCategory = category Then
                                If DisplayState.FormStates(formIndex).Base.CalibrationExtensionWithoutStartingDot = extension Then
                                    If DisplayState.FormStates(formIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex = calibrationIndex Then
                                        Dim ctrl As CtrlWinClass
                                        For Each ctrl In DisplayState.ControlCache(formIndex).Values
                                            ' In either mode, only controls flagged as updatable
                                            ' are considered.
                                            If ctrl.CtrlAggiornabile = True Then
                                                Dim ctrlType As Short
                                                ctrlType = ctrl.tipo
                                                Select Case ctrlType
                                                    Case 104, 105
                                                        'eseguie questa cosa solo se il passaggio è diverso da quello che ha eseguito questa cosa
                                                        If New String(DisplayState.FormStates(formIndex).CalibrazionePassaggio.ECTObjectGUID).Trim() <> objectGuid Then
                                                            Dim startAddress As UInteger

                                                            ' The element's range starts at the selected table's
                                                            ' start plus the row's OffsetByte text, parsed by
                                                            ' ValTollerante_BinEsaDecSeparatori, and runs for
                                                            ' NByte bytes. For example, a table at 4096 with
                                                            ' OffsetByte 16 and NByte 4 gives 4112 to 4115.
                                                            elementRow = DisplayState.FormStates(formIndex).CalibrationArrayElementValuesDataRow
                                                            Dim tableStart As ULong
                                                            Dim offsetText As String
                                                            tableStart = DisplayState.FormStates(formIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
                                                            offsetText = elementRow("OffsetByte")
                                                            okFlag = False
                                                            startAddress = tableStart + CUInt(StringModule.ValTollerante_BinEsaDecSeparatori(offsetText, okFlag))

                                                            Dim endAddress As UInteger
                                                            endAddress = startAddress + CInt(elementRow("NByte")) - 1

                                                            ' Only the two computed addresses are used from here
                                                            ' on, so the row reference is dropped.
                                                            elementRow = Nothing

                                                            ' The control reloads when CommonHelpers.IsInRange
                                                            ' places the first or the last changed byte inside
                                                            ' its range. With range 4112 to 4115 and an 8-byte
                                                            ' edit at 4114, the first byte 4114 matches and the
                                                            ' array refreshes.
                                                            If CommonHelpers.IsInRange(startAddress, CLng(changedStart), endAddress) Or _
                                                                    CommonHelpers.IsInRange(startAddress, CLng(changedStart) + changedSize - 1, endAddress) Then


                                                                ' The array control is fetched by its collection key
                                                                ' from the form at the control's own windowindex.
                                                                ' found reports whether it exists.
                                                                calArray = DisplayState.DisplayForms(ctrl.windowindex).GetCalibrationArrayControl(ctrl.MyKeyInCollection, found)
                                                                If found Then

                                                                    ' A stability level of 3 is lowered to 2 before
                                                                    ' reloading. The first-run flag is set, layout reset
                                                                    ' stays off, and then Refreshdacentralina is called
                                                                    ' with the window title.
                                                                    If calArray.Stability = CType(3, LorneNex.ArrayStabilitylevels) Then calArray.Stability = CType(2, LorneNex.ArrayStabilitylevels)
                                                                    Dim reloaded As Boolean = False
                                                                    ctrl.CalibrationArray_First_Run = True
                                                                    ctrl.CalibrationArray_Reset_Layout = False
                                                                    windowTitle = CalibrationWindowLoader.GetWindowTitle(ctrl)
                                                                    calArray.Refreshdacentralina(windowTitle, reloaded)
                                                                    ' If stability is back at 3 after the refresh, the
                                                                    ' control's read time is stamped with
                                                                    ' Environment.TickCount.
                                                                    If calArray.Stability = CType(3, LorneNex.ArrayStabilitylevels) Then
                                                                        ctrl.LatestReadTime = Environment.TickCount
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    ' Variable controls compare their own passage GUID,
                                                    ' whereas array controls compare the form's passage.
                                                    Case 103
                                                        If New String(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim() <> objectGuid Then

                                                            elementRow = DisplayState.FormStates(formIndex).CalibrationArrayElementValuesDataRow
                                                            Dim addressStart As ULong
                                                            Dim startAddress As ULong
                                                            Dim endAddress As ULong

                                                            ' The variable's range runs from its full address
                                                            ' over VariableDesignedSize bytes. For example,
                                                            ' address 8192 with size 2 gives 8192 to 8193.
                                                            addressStart = ctrl.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue()
                                                            startAddress = addressStart
                                                            endAddress = CULng(ctrl.VarAddressAndSize.VarSource.FullAddressProperty( _
                                                            DisplayState.IsTooltipShown).ReadOnlyAddressValue() + _
                                                            ctrl.VarAddressAndSize.VarSource.VariableDesignedSize( _
                                                            DisplayState.IsTooltipShown) - 1)

                                                            elementRow = Nothing

                                                            ' On overlap the control is switched to continuous
                                                            ' reading and its last read result is set to False.
                                                            If CommonHelpers.IsInRange(startAddress, changedStart, endAddress) Or _
                                                                    CommonHelpers.IsInRange(startAddress, CLng(changedStart) + changedSize - 1, endAddress) Then
                                                                ctrl.SettaLetturaContinua()
                                                                ctrl.RisultatoUltimaLettura = False
                                                            End If
                                                        End If
                                                End Select
                                            End If

                                        Next
                                    End If
                                End If
                            End If

                        End If
                    ' Display-mode forms react only to potentiometer controls, and only when
                    ' StoreMapVisibility is set and the edit targets map index 1.
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                        Dim ctrl As CtrlWinClass
                        For Each ctrl In DisplayState.ControlCache(formIndex).Values
                            If ctrl.CtrlAggiornabile = True Then
                                If ctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                    If New String(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim() <> objectGuid Then
                                        If (ctrl.StoreMapVisibility And calibrationIndex = 1) Then

                                            Dim pot As Controllo_tipo_potenziometro

                                            ' The potentiometer is looked up on the form being
                                            ' walked (formIndex), not through the control's
                                            ' windowindex.
                                            pot = DisplayState.DisplayForms(formIndex).GetPotentiometerControl(ctrl.MyKeyInCollection, potFound)

                                            ' A row size of 0 means there is no data row range to
                                            ' test, so the control is left alone.
                                            If pot.DataRow_Size > 0 Then
                                                '********************************************************************************************
                                                '
                                                '       Righe 
                                                '
                                                '********************************************************************************************
                                                ' Gestione parziali da madre (qui l'utente deve poter vedere la tabella fresca che arriva dalla madre).
                                                ' Non è collegata al monitoring e il rinfresco non è quello "automagico".
                                                Dim rowStart, rowEnd As ULong
                                                ' The row's range is the table start plus the row
                                                ' offset, running over DataRow_Size bytes. For
                                                ' example, 4096 + 32 with size 6 gives 4128 to 4133.
                                                rowStart = CULng(pot.Iniziotabella + pot.DataRow_OffsetByte)
                                                rowEnd = CULng(rowStart + pot.DataRow_Size - 1)
                                                If CommonHelpers.IsInRange(rowStart, changedStart, rowEnd) Or _
                                                        CommonHelpers.IsInRange(rowStart, CLng(changedStart) + changedSize - 1, rowEnd) Then
                                                    ' The loaded flag is cleared before the refresh, so
                                                    ' the check after ConfigurePotRange reflects only
                                                    ' this reload.
                                                    pot.TabellaCollegatacaricataCorrettamente = False
                                                    Dim showWindow As Boolean = False
                                                    ' The window is refreshed without being shown, with
                                                    ' interval 1100 and refresh enabled. okFlag starts
                                                    ' as False and is passed along.
                                                    Dim refreshInterval As Integer = 1100
                                                    Dim refreshEnabled As Boolean = True
                                                    okFlag = False
                                                    PotentiometerCalibrationModule.RefreshCalibrationWindow(showWindow, ctrl, refreshInterval, refreshEnabled, okFlag)
                                                    DeviceLinkModule.ConfigurePotRange(formIndex, ctrl)
                                                    ' After a successful reload, the last values and the
                                                    ' last edited row and column are reset, dropping
                                                    ' edit tracking tied to the old table contents.
                                                    If pot.TabellaCollegatacaricataCorrettamente Then
                                                        pot.Lastdato1 = "no"
                                                        pot.Lastdato2 = "no"
                                                        pot.UltimaRigaModificata = 0
                                                        pot.UltimaColonnaModificata = 0
                                                    End If
                                                End If
                                            End If


                                        End If
                                    End If
                                End If
                            End If
                        Next

                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends the edit structure to the main-menu window as one copy-data block: the bytes from
    ''' data.ToByteArray, followed by one record per modified byte. Nothing is built or sent if the
    ''' window is not found.
    ''' </summary>
    Public Sub SendCopyDataPayload(ByVal data As EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal childClass As Integer, _
                                                    Optional ByVal modifiedBytes As EvneZa.ModifiedByteInfo() = Nothing)
        Dim structBytes As Byte() 'array che conterrà gli elementi della struttura dei dati editazione calibrazione
        Dim changedBytes As Byte() 'array che conterrà i singoli byte modificati
        Dim buffer As Byte()
        Dim dataPtr As IntPtr 'puntatore agli elementi della struttura dei dati editazione calibrazione
        Dim extraSize As Integer
        Dim hWnd As IntPtr 'handle della window
        Dim position, index As Integer

        hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(vbNullString, "TELLARODN_MAINMENU_MSG_MANAGER")
        If hWnd <> 0 Then
            structBytes = data.ToByteArray()

            Dim copyData As GallaNor.MessageModule.COPYDATASTRUCT
            '-------------------------------------------------------------------


            If Not modifiedBytes Is Nothing Then
                If modifiedBytes.Length > 0 Then
                    ' The record size is taken from Len of the first element and applied to all of
                    ' them. An absent or empty array adds no bytes.
                    extraSize = modifiedBytes.Length * Len(modifiedBytes(0))
                Else
                    extraSize = 0
                End If
            Else
                extraSize = 0
            End If
            If Not modifiedBytes Is Nothing Then
                If modifiedBytes.Length > 0 Then
                    ' Each record is written as the offset's BitConverter bytes followed by
                    ' valueBefore and valueAfter, one byte each. position advances by Len of the
                    ' offset plus 2, so with a 4-byte offset three records start at 0, 6 and 12.
                    ReDim changedBytes(extraSize - 1)
                    position = 0
                    For index = 0 To modifiedBytes.Length - 1
                        buffer = System.BitConverter.GetBytes(modifiedBytes(index).offset)
                        buffer.CopyTo(changedBytes, position)
                        position += Len(modifiedBytes(index).offset)
                        changedBytes(position) = modifiedBytes(index).valueBefore
                        position += 1
                        changedBytes(position) = modifiedBytes(index).valueAfter
                        position += 1
                    Next
                Else
                    ' ReDim to -1 gives an empty array, so no record bytes are added.
                    ReDim changedBytes(-1)
                End If
            Else
                ReDim changedBytes(-1)
            End If

            '-------------------------------------------------------------------

            dataPtr = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(data.StructureSize() + extraSize)
            ReDim buffer(data.StructureSize() + extraSize - 1)

            Array.Copy(structBytes, buffer, structBytes.Length)
            If Not modifiedBytes Is Nothing Then Array.Copy(changedBytes, 0, buffer, structBytes.Length, changedBytes.Length)
            ' The whole buffer is copied into the block, and cbData reports the same total.
            Runtime.InteropServices.Marshal.Copy(buffer, 0, dataPtr, data.StructureSize() + extraSize)

            '-------------------------------------------------------------------

            copyData.cbData = data.StructureSize() + extraSize
            ' dwData is zero. The child class travels in wParam as childClass + 3, so class 2
            ' arrives as 5.
            copyData.dwData = IntPtr.Zero
            copyData.lpData = dataPtr

            GallaNor.MessageModule.SuperSendMessageCopy(hWnd, 74, childClass + 3, copyData)
            ' The block is released as soon as the send call returns, so the pointer is valid only
            ' during that call.
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(dataPtr)

        End If

    End Sub

    ''' <summary>
    ''' Finds each stored edit passage that UguaglianzaDatiEditazioneCalibrazione reports equal to
    ''' the incoming data and copies StartTick and Index into it. In calibration mode that is the
    ''' form's own passage; in display mode it is the passage of each updatable potentiometer. Other
    ''' fields are left unchanged and forms that are not loaded are skipped.
    ''' </summary>
    Public Sub SyncCalibrationData(ByVal data As EvneZa.PassaggioDatiEditazioneCalibrazione)
        Dim formIndex As Short
        For formIndex = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(formIndex).Loaded Then

                Select Case DisplayState.FormStates(formIndex).Sottomodalita_comunicazione

                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        '****************************************************************************************
                        '
                        '   Traghetto di dati editazione calibrazione
                        '
                        '****************************************************************************************
                        If EvneZa.UguaglianzaDatiEditazioneCalibrazione(DisplayState.FormStates(formIndex).CalibrazionePassaggio, data) Then
                            DisplayState.FormStates(formIndex).CalibrazionePassaggio.StartTick = data.StartTick
                            DisplayState.FormStates(formIndex).CalibrazionePassaggio.Index = data.Index
                        End If
                        '****************************************************************************************
                        '
                        '   Traghetto di dati editazione calibrazione
                        '
                        '****************************************************************************************
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                        Dim ctrl As CtrlWinClass
                        For Each ctrl In DisplayState.ControlCache(formIndex).Values
                            If ctrl.CtrlAggiornabile = True Then
                                Select Case ctrl.tipo

                                    Case CtrlTypeEnum.CTRL_TIPO_POT
                                        '****************************************************************************************
                                        '
                                        '   Traghetto di dati editazione calibrazione
                                        '
                                        '****************************************************************************************
                                        If EvneZa.UguaglianzaDatiEditazioneCalibrazione(ctrl.CalibrazionePassaggio, data) Then
                                            ctrl.CalibrazionePassaggio.StartTick = data.StartTick
                                            ctrl.CalibrazionePassaggio.Index = data.Index
                                        End If
                                        '****************************************************************************************
                                        '
                                        '   Traghetto di dati editazione calibrazione
                                        '
                                        '****************************************************************************************
                                End Select
                            End If
                        Next

                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' value is never assigned, so lParam is always 0, the Integer default, and wParam is 3. A
    ''' failure is only printed through SuperDebugPrint. The three methods below follow the same
    ''' pattern with other messages to the calibration manager window.
    ''' </summary>
    Public Sub NotifyGraphicParametersChanged()
        Dim value As Integer
        Try
            Dim hWnd As IntPtr
            hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
            If hWnd <> 0 Then GallaNor.MessageModule.SuperSendMessage(hWnd, LorneNex.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED, 3, value)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as NotifyGraphicParametersChanged, but sends the breakpoint-visibility message.
    ''' </summary>
    Public Sub NotifyBreakPointVisibilityChanged()
        Dim value As Integer
        Try
            Dim hWnd As IntPtr
            hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
            If hWnd <> 0 Then GallaNor.MessageModule.SuperSendMessage(hWnd, LorneNex.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED, 3, value)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, but sends the dynamic edit point message with lParam 0.
    ''' </summary>
    Public Sub NotifyDynamicEditPointChanged()
        Dim value As Integer
        Try
            Dim hWnd As IntPtr
            hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
            If hWnd <> 0 Then GallaNor.MessageModule.SuperSendMessage(hWnd, LorneNex.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED, 3, value)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, but sends the confirmations message, and any exception is only printed.
    ''' </summary>
    Public Sub NotifyConfirmationsChanged()
        Dim value As Integer
        Try
            Dim hWnd As IntPtr
            hWnd = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
            If hWnd <> 0 Then GallaNor.MessageModule.SuperSendMessage(hWnd, LorneNex.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED, 3, value)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

End Module
End Namespace
