' Runs a hidden native window that serves as a message endpoint for the main menu. The constructor
' creates the window under the main menu window name, and WndProc dispatches each incoming message
' by its ID. Notification requests are passed on to the matching helper window when one is found.
' Running or stopped notices toggle tool launcher entries and MainMenuStartup flags, device-list
' changes reload the list and refresh tool availability, and window-state messages store their
' LParam in ToolWindowController. WM_COPYDATA payloads are copied out of the sender's buffer,
' decoded into ByteChangeBatch items and appended to CalibrationEditRegistry.ChangeBatches, and
' every message then goes on to the base NativeWindow handler.
Imports System.Runtime.InteropServices
Imports LorneDor.DB_Text
Imports GallaNor
Imports LandaVik.ECTSBLib2


Imports LorneDor
Imports EcuMainMenuApp
Imports ToolWindowManagement
Imports EctToolLauncher
Imports CalibrationEditing
Imports Startup


Namespace ECTMainMenu

''' <summary>
''' A NativeWindow subclass with no form or control behind it; its window exists from construction
''' until Dispose, and WndProc writes only to shared members of other modules, never to this
''' instance.
''' </summary>
Public NotInheritable Class ClsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    Public extern_memo_line_status As Boolean

    ''' <summary>
    ''' Nested Select Case, first on m.Msg, then on WParam and, for notifications, on LParam. Any ID
    ''' that matches no case drops through untouched to the base call at the end, so no message is
    ''' swallowed here.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim windowsHandle As IntPtr
        ' Never assigned; it exists only so Len can measure one ModifiedByteInfo record when the
        ' 1302/1303 trailer is split into records.
        Dim dummymodifiedByteInfo As EvneZa.ModifiedByteInfo

        Select Case m.Msg
            ' Raw message IDs 16 and 126 only raise a flag each; the messages themselves still
            ' reach the base handler below.
            Case 16
                MainMenuStartup.IsVerboseLogging = True
            Case 126
                ToolWindowController.IsLayoutRefreshRequested = True
            ' WParam names an application type. The handler looks up that application's window and
            ' sends it WM_ECTDN_NOTIFY with WParam 1 and LParam 1. A zero handle means no window
            ' was found, so nothing is sent, and a type without a case here is ignored.
            Case LandaVik.LorneNex.WM_ECTDN_NOTIFY_REQUEST
                Select Case m.WParam.ToInt32
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_CALIBRATION_MSG_MANAGER
                        ' The message-manager windows are looked up by exact window name, while
                        ' the charting tool and oscilloscope below are found by the start of their
                        ' main window title.
                        windowsHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_DISPLAYS_MSG_MANAGER
                        windowsHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_ASAP3_MANAGER
                        windowsHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_DEVICELIST_MSG_MANAGER
                        windowsHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_PROGRAMMER_MSG_MANAGER
                        windowsHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_CHARTINGTOOL
                        ' Prefix match, so a title with more text after this string still counts
                        ' as found.
                        windowsHandle = ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_OSCILLOSCOPE
                        windowsHandle = ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Oscilloscope")
                        If windowsHandle.ToInt32 <> 0 Then
                            GallaNor.MessageModule.SuperSendMessage(windowsHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 1, 1)
                        End If

                End Select

            ' WParam says which application reports and LParam whether it runs: 1 disables its
            ' launcher entry and raises a flag, and any other value, 0 included, re-enables the
            ' entry and sets IsMemoryReadOnly. Each branch first clears one flag of its own,
            ' whatever LParam holds.
            Case LandaVik.LorneNex.WM_ECTDN_NOTIFY
                Select Case m.WParam.ToInt32
                    ' Matched only so that this type does nothing.
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_APPTYPEID_NONE

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_CALIBRATION_MSG_MANAGER
                        ' Cleared on every calibration notice before LParam is looked at.
                        MainMenuStartup.IsAutoSaveEnabled = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ToolLauncher.SetToolEnabled("DalmeTra", False)
                                MainMenuStartup.IsUnitMetric = True
                            Case Else
                                ToolLauncher.SetToolEnabled("DalmeTra", True)
                                MainMenuStartup.IsMemoryReadOnly = True

                        End Select

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_DISPLAYS_MSG_MANAGER
                        MainMenuStartup.IsDataLoggingEnabled = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ToolLauncher.SetToolEnabled("MelriZa", False)
                                MainMenuStartup.IsSimulationMode = True
                            Case Else
                                ToolLauncher.SetToolEnabled("MelriZa", True)
                                MainMenuStartup.IsMemoryReadOnly = True

                        End Select

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_ASAP3_MANAGER
                        MainMenuStartup.IsCalibrationLocked = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ToolLauncher.SetToolEnabled("ECTASAP3", False)
                                MainMenuStartup.IsDebugOutputOn = True
                            Case Else
                                ToolLauncher.SetToolEnabled("ECTASAP3", True)
                                MainMenuStartup.IsMemoryReadOnly = True

                        End Select

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_PROGRAMMER_MSG_MANAGER
                        MainMenuStartup.IsMinimumVoltageActive = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ToolLauncher.SetToolEnabled("ZenteVex", False)
                                MainMenuStartup.IsCompressionEnabled = True
                            Case Else
                                ToolLauncher.SetToolEnabled("ZenteVex", True)
                                MainMenuStartup.IsMemoryReadOnly = True

                        End Select

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_CHARTINGTOOL
                        MainMenuStartup.IsDeviceConnected = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ' Only the charting tool's running notice also writes a debug
                                ' line.
                                GallaNor.MessageModule.SendDebugMessage(1, "ChartingTool notifies it is running")
                                ToolLauncher.SetToolEnabled("ECTChartingTool", False)
                                MainMenuStartup.IsNetworkAvailable = True
                            Case Else
                                ToolLauncher.SetToolEnabled("ECTChartingTool", True)
                                MainMenuStartup.IsMemoryReadOnly = True

                        End Select

                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_OSCILLOSCOPE
                        MainMenuStartup.IsProgrammerBusy = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ToolLauncher.SetToolEnabled("EvteLio", False)
                                MainMenuStartup.IsPasswordRequired = True
                            Case Else
                                ToolLauncher.SetToolEnabled("EvteLio", True)
                                MainMenuStartup.IsMemoryReadOnly = True

                        End Select

                    ' This case keys on DEVICELIST_EDITOR, while the request handler above keys on
                    ' DEVICELIST_MSG_MANAGER.
                    Case ECTSBLib2.ECTSBLib2.ECTApplicationTypeID.ECT32_DEVICELIST_EDITOR
                        MainMenuStartup.IsMaximumVoltageActive = False
                        Select Case m.LParam.ToInt32
                            Case 1
                                ToolLauncher.SetToolEnabled("IxdeLio", False)
                                MainMenuStartup.IsBackupEnabled = True
                            Case Else
                                ' When the editor reports it is no longer running, the device list
                                ' is reloaded with the same call and arguments as the REDISPLAY
                                ' case below. Then IxdeLio is re-enabled and the five other tool
                                ' entries are refreshed.
                                Dim devicelisttable As DataTable = MainMenuStartup.DevicesXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(MainMenuStartup.DeviceManagementService, MainMenuStartup.Agent32Service, MainMenuStartup.AlterDeviceMode, ToolWindowController.GetMainMenuWindowName(), False, True, MainMenuStartup.IsMinimizeAllowed)
                                ToolLauncher.SetToolEnabled("IxdeLio", True)
                                ToolLauncher.RefreshToolEnabled("MelriZa")
                                ToolLauncher.RefreshToolEnabled("DalmeTra")
                                ToolLauncher.RefreshToolEnabled("ZenteVex")
                                ToolLauncher.RefreshToolEnabled("ECTASAP3")
                                ToolLauncher.RefreshToolEnabled("EvteLio")
                                MainMenuStartup.IsMemoryReadOnly = True
                        End Select

                End Select

            ' On REDISPLAY the device list is reloaded and then five tool entries are refreshed;
            ' the charting tool and IxdeLio entries are left alone. Any other status ID does
            ' nothing.
            Case LandaVik.LorneNex.WM_ECTDN_DEVICELISTSTATUSCHANGE
                Select Case m.WParam.ToInt32
                    Case ECTSBLib2.ECTSBLib2.ECTDevicelistStatusChangeID.DLSTATUSCHANGE_REDISPLAY
                        Dim devicelisttable As DataTable = MainMenuStartup.DevicesXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(MainMenuStartup.DeviceManagementService, MainMenuStartup.Agent32Service, MainMenuStartup.AlterDeviceMode, ToolWindowController.GetMainMenuWindowName(), False, True, MainMenuStartup.IsMinimizeAllowed)
                        ToolLauncher.RefreshToolEnabled("MelriZa")
                        ToolLauncher.RefreshToolEnabled("DalmeTra")
                        ToolLauncher.RefreshToolEnabled("ZenteVex")
                        ToolLauncher.RefreshToolEnabled("ECTASAP3")
                        ToolLauncher.RefreshToolEnabled("EvteLio")
                End Select
            ' LParam is stored as it arrives in the ToolWindowController member chosen by the
            ' window type in WParam, with no range check. NONE and unknown types change nothing.
            Case LandaVik.LorneNex.WM_ECTDN_NOTIFY_WINDOWSTATE
                Select Case m.WParam.ToInt32
                    Case ECTSBLib2.ECTSBLib2.ECTDeviceManagementWindowTypeID.DM_WINDOWTYPE_NONE
                    Case ECTSBLib2.ECTSBLib2.ECTDeviceManagementWindowTypeID.DM_WINDOWTYPE_CALIBRATION
                        ToolWindowController.MaxWaitSeconds = m.LParam.ToInt32
                    Case ECTSBLib2.ECTSBLib2.ECTDeviceManagementWindowTypeID.DM_WINDOWTYPE_DISPLAYS
                        ToolWindowController.ToolStartDelay = m.LParam.ToInt32
                    Case ECTSBLib2.ECTSBLib2.ECTDeviceManagementWindowTypeID.DM_WINDOWTYPE_ASAP3
                        ToolWindowController.ToolWindowIndex = m.LParam.ToInt32
                    Case ECTSBLib2.ECTSBLib2.ECTDeviceManagementWindowTypeID.DM_WINDOWTYPE_PROGRAMMER
                        ToolWindowController.ProgrammerWindowState = m.LParam.ToInt32

                End Select
            ' Matched with an empty body, so this message gets only the base handling.
            Case LandaVik.LorneNex.WM_WININICHANGE
            ' WParam holds a command code, mostly in pairs (1206 joins the 1202 group), and LParam
            ' points to a COPYDATASTRUCT in the sender's memory. Under Win32 that data is valid
            ' only while this message is being handled, so each branch copies it into a managed
            ' array before it builds a ByteChangeBatch and appends it to ChangeBatches. A zero
            ' cbData or an unknown code adds nothing.
            Case LandaVik.LorneNex.WM_COPYDATA
                Select Case m.WParam.ToInt32
                    Case 1002, 1003
                        Dim myCDS As New MessageModule.COPYDATASTRUCT
                        ' Marshals the COPYDATASTRUCT header; its lpData and cbData then give the
                        ' payload address and byte count.
                        myCDS = CType(Marshal.PtrToStructure(m.LParam, myCDS.GetType), _
                                       MessageModule.COPYDATASTRUCT)
                        If myCDS.cbData > 0 Then
                            ' Bounds 0 To cbData - 1 give exactly cbData bytes, the whole payload.
                            Dim myBytearray(0 To myCDS.cbData - 1) As Byte
                            Marshal.Copy(myCDS.lpData, myBytearray, 0, myCDS.cbData)
                            Dim myClsModifyInOutItem As New CalibrationEditRegistry.ByteChangeBatch
                            myClsModifyInOutItem.EditData.FromByteArray(myBytearray)
                            myClsModifyInOutItem.Kind = CalibrationEditRegistry.PacketKind.RegisterEdit
                            CalibrationEditRegistry.ChangeBatches.Add(myClsModifyInOutItem)
                        End If
                    Case 1102, 1103
                        Dim myCDS As New MessageModule.COPYDATASTRUCT
                        myCDS = CType(Marshal.PtrToStructure(m.LParam, myCDS.GetType), _
                                       MessageModule.COPYDATASTRUCT)
                        Dim myClsModifyInOutItem As New CalibrationEditRegistry.ByteChangeBatch
                        ' An unregister request must carry at least one whole EditData structure,
                        ' or it is dropped. Only the first StructureSize bytes are copied, so
                        ' extra bytes are ignored; with a 32-byte structure, a 40-byte payload
                        ' keeps bytes 0 to 31.
                        If myCDS.cbData > 0 AndAlso myCDS.cbData >= myClsModifyInOutItem.EditData.StructureSize Then
                            Dim myCDSPointer As IntPtr = myCDS.lpData
                            Dim myBytearray(0 To myClsModifyInOutItem.EditData.StructureSize - 1) As Byte
                            Marshal.Copy(myCDSPointer, myBytearray, 0, myClsModifyInOutItem.EditData.StructureSize)
                            myClsModifyInOutItem.EditData.FromByteArray(myBytearray)
                            myClsModifyInOutItem.Kind = CalibrationEditRegistry.PacketKind.UnregisterEdit
                            CalibrationEditRegistry.ChangeBatches.Add(myClsModifyInOutItem)
                        End If
                    Case 1152, 1153
                        Dim myCDS As New MessageModule.COPYDATASTRUCT
                        myCDS = CType(Marshal.PtrToStructure(m.LParam, myCDS.GetType), _
                                       MessageModule.COPYDATASTRUCT)
                        If myCDS.cbData > 0 Then
                            Dim myBytearray(0 To myCDS.cbData - 1) As Byte
                            Marshal.Copy(myCDS.lpData, myBytearray, 0, myCDS.cbData)
                            Dim myClsModifyInOutItem As New CalibrationEditRegistry.ByteChangeBatch
                            myClsModifyInOutItem.EditData.FromByteArray(myBytearray)
                            ' Decoded exactly as in the 1002/1003 case; only the Kind differs.
                            myClsModifyInOutItem.Kind = CalibrationEditRegistry.PacketKind.UnregisterEditForced
                            CalibrationEditRegistry.ChangeBatches.Add(myClsModifyInOutItem)
                        End If
                    Case 1202, 1203, 1206
                        Dim myCDS As New MessageModule.COPYDATASTRUCT
                        myCDS = CType(Marshal.PtrToStructure(m.LParam, myCDS.GetType), _
                                       MessageModule.COPYDATASTRUCT)
                        If myCDS.cbData > 0 Then
                            Dim myBytearray(0 To myCDS.cbData - 1) As Byte
                            Marshal.Copy(myCDS.lpData, myBytearray, 0, myCDS.cbData)
                            Dim myClsModifyInOutItem As New CalibrationEditRegistry.ByteChangeBatch
                            myClsModifyInOutItem.EditData.FromByteArray(myBytearray)
                            ' Three command codes share this decoding, which again matches
                            ' 1002/1003 apart from the Kind.
                            myClsModifyInOutItem.Kind = CalibrationEditRegistry.PacketKind.ResetUndoHistory
                            CalibrationEditRegistry.ChangeBatches.Add(myClsModifyInOutItem)
                        End If
                    ' Payload layout: a fixed EditData header of StructureSize bytes, then an
                    ' optional trailer of modified-byte records. A payload shorter than the header
                    ' is dropped.
                    Case 1302, 1303
                        Dim myCDS As New MessageModule.COPYDATASTRUCT
                        myCDS = CType(Marshal.PtrToStructure(m.LParam, myCDS.GetType), _
                                       MessageModule.COPYDATASTRUCT)
                        Dim myByteArrayCommand As New CalibrationEditRegistry.ByteChangeBatch
                        If myCDS.cbData > 0 AndAlso myCDS.cbData >= myByteArrayCommand.EditData.StructureSize Then
                            Dim myBytearray(0 To myCDS.cbData - 1) As Byte
                            Marshal.Copy(myCDS.lpData, myBytearray, 0, myCDS.cbData)
                            ' Starts with bound -1, which gives an empty array, and is resized
                            ' only when a trailer exists.
                            Dim myOptionalBytearray(-1) As Byte
                            ' The trailer is whatever follows the header; the cbData check above
                            ' keeps this at zero or more.
                            Dim lenmyOptionalByteArray As Integer = myCDS.cbData - myByteArrayCommand.EditData.StructureSize
                            If lenmyOptionalByteArray > 0 Then ReDim myOptionalBytearray(0 To lenmyOptionalByteArray - 1)
                            Dim mybytestuffarray(0 To myByteArrayCommand.EditData.StructureSize - 1) As Byte
                            ' Only the header part is kept for FromByteArray; the trailer is
                            ' parsed separately.
                            Array.Copy(myBytearray, mybytestuffarray, myByteArrayCommand.EditData.StructureSize)
                            If lenmyOptionalByteArray > 0 Then
                                Array.Copy(myBytearray, myByteArrayCommand.EditData.StructureSize, myOptionalBytearray, 0, lenmyOptionalByteArray)
                                Dim myMainModifiedByteInfo(-1) As EvneZa.ModifiedByteInfo
                                ' The record count uses integer division, so a partial record at
                                ' the end is never read. With 6-byte records, a 14-byte trailer
                                ' gives 14 \ 6 = 2 records and its last 2 bytes are skipped. A
                                ' trailer shorter than one record gives an empty array, and the
                                ' loop below does not run.
                                ReDim myMainModifiedByteInfo(0 To (lenmyOptionalByteArray \ Len(dummymodifiedByteInfo)) - 1)
                                Dim mypointer As Integer = 0
                                For counter As Integer = 0 To myMainModifiedByteInfo.Length - 1
                                    ' mypointer walks the trailer one record at a time.
                                    ' BitConverter reads the offset in the machine's byte order,
                                    ' the pointer moves past it by the size of the offset field,
                                    ' and then one byte each is read for the value before and the
                                    ' value after.
                                    myMainModifiedByteInfo(counter).offset = BitConverter.ToInt32(myOptionalBytearray, mypointer)
                                    mypointer += Len(myMainModifiedByteInfo(counter).offset)
                                    myMainModifiedByteInfo(counter).valueBefore = myOptionalBytearray(mypointer)
                                    mypointer += 1
                                    myMainModifiedByteInfo(counter).valueAfter = myOptionalBytearray(mypointer)
                                    mypointer += 1
                                Next

                                myByteArrayCommand.EditData.FromByteArray(mybytestuffarray)
                                myByteArrayCommand.Kind = CalibrationEditRegistry.PacketKind.RecordEdit
                                ' This test repeats the one that guards the branch, so the records
                                ' are always attached here, even when the array is empty.
                                If lenmyOptionalByteArray > 0 Then myByteArrayCommand.SetModifiedBytes(myMainModifiedByteInfo)
                                CalibrationEditRegistry.ChangeBatches.Add(myByteArrayCommand)
                            Else
                                ' With no trailer the batch is built the same way but carries no
                                ' modified-byte records, and a debug line is written.
                                myByteArrayCommand.EditData.FromByteArray(mybytestuffarray)
                                myByteArrayCommand.Kind = CalibrationEditRegistry.PacketKind.RecordEdit
                                CalibrationEditRegistry.ChangeBatches.Add(myByteArrayCommand)
                                CommonModuleAC.SuperDebugPrint("???????")
                            End If
                        End If
                End Select

        End Select

        ' Every message, handled above or not, goes on to the base NativeWindow processing, since
        ' no branch returns early.
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Initialize runs before CreateHandle, so the window can receive no messages until that setup
    ''' is done. The caption is the main menu window name, the same name passed to the device-list
    ''' loader in WndProc.
    ''' </summary>
    Public Sub New()
        InitTrigger.Initialize()
        Dim myCP As New CreateParams
        myCP.Caption = ToolWindowController.GetMainMenuWindowName()

        CreateHandle(myCP)
    End Sub

    ''' <summary>
    ''' The handle check comes first, so Dispose does nothing when there is no window to tear down.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

        If (Not Handle.Equals(IntPtr.Zero)) Then
            Try
                DestroyHandle()
            Catch ex As InvalidCastException
                ' Mono's X11 driver cannot destroy a window that belongs to no control: there the
                ' handle is only released.
                ReleaseHandle()
            End Try
        End If
    End Sub
End Class

End Namespace
