' Relays calibration editing state between this process and other windows, which it finds by fixed
' window names and reaches through Windows messages. The short notifiers send only a message code
' and an integer to either the main-menu or the display message window, and each does nothing when
' that window is not found. SendCalibrationUpdate builds an edit-session record from one shared
' calibration entry, appends the pending per-byte change list and delivers both in a single
' WM_COPYDATA message. The first time it runs for an entry, it also seeds that entry's local
' session copy. SyncSessionData later matches replies against those copies and stores the tick and
' index they carry.
Imports System.IO
Imports LandaVik.SoftwareCalibrationExtensions
Imports GallaNor
Imports GallaNor.my_Message_Const_ECTAC
Imports Nevron.Chart.XmlSerialization
Namespace CalibrationMessaging
Friend Module CalibrationBridge
    'variabili di stato della form chiamante
    Public CalibrationFlagOne As Boolean
    Public CalibrationFlagTwo As Boolean
    Public CalibrationFlagThree As Boolean
    Public CalibrationFlagFour As Boolean
    Public PendingEditData As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione
    Public CalibrationFlagFive As Boolean
    Public CalibrationFlagSix As Boolean
    Public CalibrationFlagSeven As Boolean
    Public CalibrationCounterOne As Integer
    Public CalibrationFlagEight As Boolean

    Public CalibrationShortValue As Short
    Public CalibrationCounterTwo As Integer
    Public CalibrationCounterThree As Integer
    Public CalibrationFlagNine As Boolean
    Public CalibrationFlagTen As Boolean
    Public CalibrationFlagEleven As Boolean

    Public CalibrationCounterFour As Integer
    Public CalibrationFlagTwelve As Boolean

    Public CalibrationCounterFive As Integer
    Public CalibrationFlagThirteen As Boolean

    Public CalibrationCounterSix As Integer
    Public CalibrationFlagFourteen As Boolean

    Public CalibrationCounterSeven As Integer
    Public CalibrationFlagFifteen As Boolean

    Public CalibrationCounterEight As Integer
    Public CalibrationFlagSixteen As Boolean
    Public CalibrationFlagSeventeen As Boolean
    Public CalibrationFlagEighteen As Boolean
    Public CalibrationFlagNineteen As Boolean
    Public CalibrationFlagTwenty As Boolean
    Public LastStatusText As String
    ''' <summary>
    ''' Returns a fixed literal in the same naming pattern as the main-menu and display window names
    ''' searched for below.
    ''' </summary>
    Public Function GetCalibrationWindowName() As String
        'ritorna il nome della form
        Return "TELLARODN_CALIBRATION_MSG_MANAGER"
    End Function

    ''' <summary>
    ''' Looks up the main-menu message window by its fixed name and, if found, sends the notify code
    ''' with wParam 2 and the caller's value as lParam. A zero handle means no such window, and the
    ''' call quietly does nothing; any exception only goes to the debug print, so callers never see
    ''' a failure.
    ''' </summary>
    Public Sub NotifyMainMenu(ByVal e As Integer)
        Try
            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then
                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 2, e)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same lookup and error handling as NotifyMainMenu, but sends the window-state code with e as
    ''' lParam.
    ''' </summary>
    Public Sub NotifyMainMenuWindowState(ByVal e As Integer)
        Try
            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then
                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_NOTIFY_WINDOWSTATE, 2, e)
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the edit-session record for Calibrations(my_Passed_SessionData_Index) to the main-menu
    ''' message window, together with the byte changes gathered since the last call. storage_index
    ''' only shifts wParam, and the changed-area start and size are copied into the record
    ''' unchanged. There is no Try block, so an index outside Calibrations or a marshalling failure
    ''' reaches the caller.
    ''' </summary>
    Public Sub SendCalibrationUpdate(ByVal my_Passed_SessionData_Index As Integer, ByVal my_StorageChangedMemoryAreaListInfo_available As Boolean, ByVal storage_index As Integer,
                          ByVal StorageChangedMemoryAreaStartAddress As ULong, ByVal StorageChangedMemoryAreaSize As Integer)
        ' Or, not OrElse, is used, so all three fields are read. If the device path, descriptor
        ' name or editing GUID is empty, the method returns before building anything and leaves
        ' StepChangedBufferInfo untouched.
        If (App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).Device_della_calibrazione_fullPathDeviceName = "" Or App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorName = "" Or App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).CalibrationEditingGUID = "") Then
            'significa che ho chiamato il programma di editazione con i parametri minimi senza sessione o una sessione non pi? esistente quando il programma di editazione ? ritornato: in tal caso esco senza far nulla 
            Exit Sub
        End If
        ' When no extension was supplied, a default is chosen from the category and written back
        ' into the shared entry, so later calls find it already set. Generic, and any category not
        ' listed, keeps the blank value.
        If App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorCustomCalibrationExtensionWithStartingDot.Trim = "" Then
            'significa che ho chiamato il programma di editazione SENZA PASSARE informazioni sulle calibrazioni software
            Select Case App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).BasicCalibrationInfo.CalibrationCategory
                Case LandaVik.LorneNex.SoftwareCategory.Table
                    App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorCustomCalibrationExtensionWithStartingDot = ".TAB".ToUpper
                Case LandaVik.LorneNex.SoftwareCategory.Map
                    App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorCustomCalibrationExtensionWithStartingDot = ".ECF".ToUpper
                Case LandaVik.LorneNex.SoftwareCategory.Curve
                    App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorCustomCalibrationExtensionWithStartingDot = ".LRN".ToUpper
                Case LandaVik.LorneNex.SoftwareCategory.Generic
                    ' boh non faccio nulla 
            End Select
        End If

        'mando al programma di editazione la struttura che identifica univocamente la sessione aperta       
        Dim my_aggiornamento As New GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione
        my_aggiornamento.FullDeviceNameWithMultiIDAndElf = System.IO.Path.GetFileNameWithoutExtension(App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).Device_della_calibrazione_fullPathDeviceName)
        my_aggiornamento.CalibrationCategory = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).Requested_Calibration_Category
        my_aggiornamento.CalibrationDescriptor = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorName
        ' Dots at either end are stripped, so the default .TAB goes out as TAB.
        my_aggiornamento.CalibrationExtensionWithoutStartingDot = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).descriptorCustomCalibrationExtensionWithStartingDot.Trim("."c)
        my_aggiornamento.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).ProgressiveMemoryMapCalibration1BasedIndex
        my_aggiornamento.CalibrationStartAddress = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
        my_aggiornamento.CalibrationSize = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).BasicCalibrationInfo.num_bytes_tabella
        my_aggiornamento.DD_ByteUpdateDelay = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).BasicCalibrationInfo.DD_ByteUpdateDelay
        my_aggiornamento.DD_PageSize = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).BasicCalibrationInfo.DD_PageSize
        my_aggiornamento.ChangedMemoryAreaStartAddress = StorageChangedMemoryAreaStartAddress
        my_aggiornamento.ChangedMemoryAreaSize = StorageChangedMemoryAreaSize

        my_aggiornamento.ECTModifierClientID = 2
        my_aggiornamento.ECTObjectGUID = App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).CalibrationEditingGUID
        ' StartTick and Index go out as zero; the values that come back for the session are stored
        ' by SyncSessionData.
        my_aggiornamento.StartTick = 0
        my_aggiornamento.Index = 0


        ' SessionDataLocalCopy is filled only while its device-name characters form an empty
        ' string. The first update sent for an entry therefore fixes the copy that SyncSessionData
        ' compares replies against, and later updates leave it unchanged.
        If New String(App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).SessionDataLocalCopy.FullDeviceNameWithMultiIDAndElf) = "" Then
            App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).SessionDataLocalCopy = my_aggiornamento
        End If

        Dim calib_handle As IntPtr
        calib_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
        ' Without the main-menu window nothing is sent, but the change list is still cleared at
        ' the end.
        If calib_handle.ToInt32 <> 0 Then

            Dim my_wchar_BufferUnicode As Byte() = New Byte(my_aggiornamento.StructureSize) {}
            my_wchar_BufferUnicode = my_aggiornamento.ToByteArray()

            Dim cds As New MessageModule.COPYDATASTRUCT
            Dim my_change_buffer(-1) As Byte
            Dim singolo_change_buffer_len As Integer = 0
            ' The change block's size is the record count times Len of the first record, so every
            ' record is taken to have that size. With no records the size stays 0, and only the
            ' fixed-size structure is sent.
            With App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index)
                If .StepChangedBufferInfo.Length <> 0 Then
                    singolo_change_buffer_len = .StepChangedBufferInfo.Length * Len(.StepChangedBufferInfo(0))
                End If
            End With
            If App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).StepChangedBufferInfo.Length <> 0 Then
                'offset_relativo_dalla_base(2 byte) sizeof(valore_precedente) (1 byte) sizeof(valore_attuale) (un byte)
                ReDim my_change_buffer(singolo_change_buffer_len - 1)
                Dim my_offset As Integer = 0
                Dim temp_i16 As Byte()
                With App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index)
                    ' Each record is written in order: the bytes of offset from BitConverter,
                    ' advanced by Len of that field, then one byte for the value before and one
                    ' for the value after. With the layout described in the comment above, three
                    ' changes fill 12 bytes after the structure.
                    For i2 As Integer = 0 To .StepChangedBufferInfo.Length - 1
                        temp_i16 = System.BitConverter.GetBytes(.StepChangedBufferInfo(i2).offset)
                        temp_i16.CopyTo(my_change_buffer, my_offset)
                        my_offset += Len(.StepChangedBufferInfo(i2).offset)
                        my_change_buffer(my_offset) = .StepChangedBufferInfo(i2).valueBefore
                        my_offset += 1
                        my_change_buffer(my_offset) = .StepChangedBufferInfo(i2).valueAfter
                        my_offset += 1
                    Next
                End With
            End If

            Dim NewDataBuffer As IntPtr
            ' Unmanaged memory is used because WM_COPYDATA carries a pointer. The block holds
            ' StructureSize bytes of the record followed by the change block, and cbData is set to
            ' the same total.
            NewDataBuffer = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(my_aggiornamento.StructureSize + singolo_change_buffer_len)
            Dim NewDataArray As Byte() = New Byte(my_aggiornamento.StructureSize + singolo_change_buffer_len - 1) {}
            ' The record's bytes go first, and the change block is copied directly after them.
            Array.Copy(my_wchar_BufferUnicode, NewDataArray, my_wchar_BufferUnicode.Length)
            If App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).StepChangedBufferInfo.Length <> 0 Then
                Array.Copy(my_change_buffer, 0, NewDataArray, my_wchar_BufferUnicode.Length, my_change_buffer.Length)
            End If
            System.Runtime.InteropServices.Marshal.Copy(NewDataArray, 0, NewDataBuffer, my_aggiornamento.StructureSize + singolo_change_buffer_len)
            cds.cbData = my_aggiornamento.StructureSize + singolo_change_buffer_len
            cds.dwData = IntPtr.Zero
            cds.lpData = NewDataBuffer


            'value viene inviato nel LOWORD degli id di finestra del client/server
            'WM_COPYDATA
            SuperSendMessageCopy(calib_handle, 74, storage_index + 2, cds)
            ' The block is released as soon as the send call returns, so the receiver can use
            ' lpData only while it handles the message.
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(NewDataBuffer)
        End If
        ' Runs whenever the early exit was not taken, whether or not a message was sent. Each
        ' batch of changes is therefore offered once, and the next call starts from an empty list.
        Array.Resize(App.State.ApplicationState.Calibrations(my_Passed_SessionData_Index).StepChangedBufferInfo, 0)
    End Sub


    ''' <summary>
    ''' Sends the common graphic-parameter change code to the display message window. i is never
    ''' assigned, so lParam is always 0; a missing window is skipped and exceptions are only
    ''' debug-printed, as in the other notifiers.
    ''' </summary>
    Public Sub NotifyDisplayGraphicParametersChanged()
        Dim i As Integer
        Try

            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then

                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED, 2, i)

            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as NotifyDisplayGraphicParametersChanged, with the visibility-change code named
    ''' here and lParam 0.
    ''' </summary>
    Public Sub NotifyDisplayBpVisibilityChanged()
        Dim i As Integer
        Try

            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then

                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED, 2, i)

            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as NotifyDisplayGraphicParametersChanged, with the dynamic edit-point code and
    ''' lParam 0.
    ''' </summary>
    Public Sub NotifyDisplayDynamicEditPointChanged()
        Dim i As Integer
        Try

            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then

                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED, 2, i)

            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as NotifyDisplayGraphicParametersChanged, with the confirmations code and
    ''' lParam 0.
    ''' </summary>
    Public Sub NotifyDisplayConfirmationsChanged()
        Dim i As Integer
        Try

            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then

                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED, 2, i)

            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Compares the reply against the local session copies of entries 0 and 1 only, using the
    ''' EvneZa equality helper. For each match it copies StartTick and Index from the reply, so a
    ''' reply that matches neither entry changes nothing and one that matches both updates both. The
    ''' result is Nothing, which for Long is always 0.
    ''' </summary>
    Public Function SyncSessionData(ByVal my_aggiornamento As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione) As Long
        'quando ricevo una risposta dall'editor di calibrazione salvo e gestisco lo stato di editazione 

        For index As Integer = 0 To 1
            If GallaNor.EvneZa.UguaglianzaDatiEditazioneCalibrazione(App.State.ApplicationState.Calibrations(index).SessionDataLocalCopy, my_aggiornamento) = True Then
                App.State.ApplicationState.Calibrations(index).SessionDataLocalCopy.StartTick = my_aggiornamento.StartTick
                App.State.ApplicationState.Calibrations(index).SessionDataLocalCopy.Index = my_aggiornamento.Index
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Asks the display message window to suspend communication, with lParam 1. Nothing here pairs
    ''' this call with ResumeDisplayCommunication, so the caller must send the resume itself.
    ''' </summary>
    Public Sub SuspendDisplayCommunication()
        Try
            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then
                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_SUSPENDCOMMUNICATION, 2, 1)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Counterpart of SuspendDisplayCommunication, with the resume code and the same window lookup,
    ''' lParam and error handling.
    ''' </summary>
    Public Sub ResumeDisplayCommunication()
        Try
            Dim my_handle As IntPtr
            my_handle = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            If my_handle.ToInt32 <> 0 Then
                SuperSendMessage(my_handle, LandaVik.LorneNex.WM_ECTDN_RESUMECOMMUNICATION, 2, 1)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub
End Module
End Namespace
