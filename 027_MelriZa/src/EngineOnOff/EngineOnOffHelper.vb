' Reads and toggles an engine on/off flag on a remote device, over the CAN link held by the first
' server node. The addresses come from the TabEngineOnOff table of the engine device database.
' EngOnOFF_Load_Parameters caches the device path, its CpVersion and the status address in
' CalibrationWindowLoader fields, and ReadEngineStatus calls it when the cached status address is
' empty. SendEngineOnOffCommand reads the status through ReadEngineStatus, writes a command code
' chosen from that status to the command address, reads it back and then writes 0. Every path past
' its stopwatch check restores the remote-session flag and refreshes the engine button.
Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.TimeModule
Imports ECTBaseClassLibrary.DeviceProperties
Imports LandaVik.ECTDeviceFunctions
Imports VallaLin
Imports App.Devices
Imports AppState
Imports ControlConfiguration
Imports StreamCopy
Imports BitSequenceConversion

Namespace EngineOnOff
''' <summary>
''' Declares no fields; the methods share state through CalibrationWindowLoader (EngineDbPath,
''' Description, Key, Opacity) and through the first entry of MdiController.ServerNodes.
''' </summary>
Module EngineOnOffHelper

#Region "Interface utils"
    ''' <summary>
    ''' Fills the cache that ReadEngineStatus reads: Description gets the device path from the
    ''' properties lookup, Opacity that device's CpVersion, and Key the XA_StatusAddress of the
    ''' first TabEngineOnOff row. If the macro read fails none of these change, and if the table has
    ''' no rows Key keeps its previous value, so callers test Key again afterwards.
    ''' </summary>
    Public Sub EngOnOFF_Load_Parameters()
        Dim DevFound As Boolean
        Dim CommandPath As String = ""
        Dim EngDataset As New DataSet
        Dim PuroSB As Boolean = False
        Dim FullSB As Boolean = False
        Dim FormName As String = ""

        Dim PuroSBOnOff As Boolean = False
        Dim FullSBOnOff As Boolean = False

        ' The macro read uses the engine database path with its multi-device suffix removed, while
        ' the properties lookup below receives the path unchanged.
        If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, EngDataset, CleanMultiDeviceSuffix(CalibrationWindowLoader.EngineDbPath), DevFound, PuroSB, FullSB, FormName, False, PuroSBOnOff, FullSBOnOff, False, True) = True Then
            Dim DevPresente As Boolean = False
            ' CommandPath goes in empty and comes back as the device identifier that indexes
            ' DevIDVAR on the following lines.
            Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, DevPresente, True, True, EngDataset, PuroSBOnOff, CalibrationWindowLoader.EngineDbPath, CommandPath)
            CalibrationWindowLoader.Description = CommandPath
            CalibrationWindowLoader.Opacity = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CommandPath).CpVersion
            If EngDataset.Tables("TabEngineOnOff").Rows.Count > 0 Then
                CalibrationWindowLoader.Key = EngDataset.Tables("TabEngineOnOff").Rows(0)("XA_StatusAddress")
            End If
        End If
        ' The dataset is disposed on both outcomes of the macro read; only the values copied into
        ' CalibrationWindowLoader outlive it.
        EngDataset.Dispose()
    End Sub
    ''' <summary>
    ''' Returns the engine state read from the device, with NotAvailable False only when the read
    ''' succeeded and gave 0 or 1. Every other path returns 0 with NotAvailable True; for example a
    ''' successful read that yields 2 still reports 0 and not available.
    ''' </summary>
    Public Function ReadEngineStatus(ByRef NotAvailable As Boolean) As UInt64
        Dim StatusOnOff As UInt64
        Dim ReadRes As Boolean
        Dim i As Integer
        Dim CtrlWindowEngOnOff As New CtrlWinClass
        ' These defaults make every early Exit Function below report the engine as stopped and
        ' unavailable.
        ReadEngineStatus = 0
        NotAvailable = True
        REM if wil is not defined default state is engine stop
        If CalibrationWindowLoader.EngineDbPath = "" Then
            ReadEngineStatus = 0
            NotAvailable = True
            Exit Function
        End If

        ' An empty Key means the parameters were never loaded or loading found no status address.
        ' One reload is tried, and if Key is still empty the function leaves with the defaults set
        ' above.
        If CalibrationWindowLoader.Key = "" Then
            EngOnOFF_Load_Parameters()
            If CalibrationWindowLoader.Key = "" Then
                NotAvailable = True
                Exit Function
            End If
        End If
        CtrlWindowEngOnOff.DbMisBasePuro_set(CalibrationWindowLoader.Description)

        ' The start address is saved before resolving and written back straight after, so any
        ' change the resolver makes to this device's StaticTableStartAddress does not last past
        ' this call.
        Dim StartAddress As AddressS = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CalibrationWindowLoader.Description).StaticTableStartAddress
        Dim iind As Integer
        ' Turns the cached status address string into an absolute address. iind comes back as the
        ' variable size, which becomes both the designed and the custom size and sets the length
        ' of the CAN read below.
        CtrlWindowEngOnOff.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown) = MdiController.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(DisplayState.IsTooltipShown, CalibrationWindowLoader.Description, "", "", CalibrationWindowLoader.Key, iind)
        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CalibrationWindowLoader.Description).StaticTableStartAddress = StartAddress
        CtrlWindowEngOnOff.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = iind
        CtrlWindowEngOnOff.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = iind
        REM messa qui perchè in base alla revisione potrei aver eseguito la get delle property
        Dim FileName As String = ""
        Dim BaseFormName As String = ""
        Dim Descr As String = ""
        ' Looks up the file name, base form and description for the engine database path and hands
        ' them to the control object, next to the device path set above.
        MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(CalibrationWindowLoader.EngineDbPath, FileName, BaseFormName, Descr)

        CtrlWindowEngOnOff.DbMis_set(FileName, BaseFormName, Descr)

        ' If resolution gave no valid address, no CAN read is attempted.
        If Not CtrlWindowEngOnOff.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).IsOK() Then
            ReadEngineStatus = 0
            NotAvailable = True
        Else
            REM leggo lo stato del motore
            Dim temp(-1) As Byte
            ' temp starts as an empty array and i is not examined after the read; only ReadRes and
            ' StatusOnOff decide the result.
            ReadRes = MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(DisplayState.IsTooltipShown, CalibrationWindowLoader.Description, CtrlWindowEngOnOff.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, CtrlWindowEngOnOff.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), i, StatusOnOff, temp)
            ' A failed read and an out-of-range value, such as 2 or 255, are both treated as
            ' unavailable.
            If ReadRes = False Or (StatusOnOff <> 0 And StatusOnOff <> 1) Then
                REM error: cannot read status
                ReadEngineStatus = 0
                NotAvailable = True
            Else
                ReadEngineStatus = StatusOnOff
                NotAvailable = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Toggles the engine: if the current state is 0 it writes 18 to the command address, if it is
    ''' 1 it writes 19, each followed by a 100 ms pause, a read-back and a write of 0. Does nothing
    ''' while IsStopwatchRecent is true, and shows a communication error when the state cannot be
    ''' read consistently.
    ''' </summary>
    Public Sub SendEngineOnOffCommand()
        If MdiController.IsStopwatchRecent() = True Then
            Exit Sub
        End If
        Dim CommandPath As String = ""
        Dim ToECUPos As UInt64
        Dim ReadStat As Boolean
        Dim WaitDataRai As Integer
        ' The remote-session flag is saved here, forced False while the command runs, and restored
        ' at the end. The early exit above returns before the flag is touched, so no restore is
        ' needed there.
        Dim ParMode As Boolean = MdiController.IsRemoteSessionOpen
        REM normally I used the parameter
        MdiController.IsRemoteSessionOpen = False
        ' Waits for any pending bit-sequence check before the device is accessed.
        BitSequenceHelper.WaitForPendingCheck()

        Dim SendComm As New CtrlWinClass
        REM detect if common window control is on, in normal operation means that there is comunication
        REM and common widnow is working
        Dim rc As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        ' A negative index means no active window: nothing is sent and no message shown, but the
        ' flag restore and button refresh at the end still run.
        If rc < 0 Then
            REM @@@@ nessun messaggio
        Else
            REM detect if variation command is defined et least in the dictionary of the wil db
            If MdiController.DeviceXmlStore.TableExistsInDeviceDatabase(MdiController.RemoteDeviceManager, CalibrationWindowLoader.EngineDbPath, "TabEngineOnOff") = False Then
                REM in the DB is not defined, the parameters to the ECU cannot be sent
                REM message: impossibile send the parameters to the ecu because of the WIL DB misconfiguration
            Else
                REM check the state, it will force read of the eng on/off paramters
                Dim AddressNotAvailable As Boolean
                ' The read also loads the cached parameters when needed, so the status address and
                ' device path are current before the command address is resolved.
                ToECUPos = ReadEngineStatus(AddressNotAvailable)
                ' ReadEngineStatus returns only 0 or 1 whenever NotAvailable is False, so the
                ' range test holds whenever the first test does.
                If AddressNotAvailable = False And (ToECUPos = 0 Or ToECUPos = 1) Then
                    Dim EngDataset As New DataSet
                    Dim PuroSB As Boolean = False
                    Dim FullSB As Boolean = False
                    Dim FormName As String = ""

                    Dim WIL_ONOFF_DB As Boolean
                    Dim PuroSBOnOff As Boolean = False
                    Dim FullSBOnOff As Boolean = False

                    ' The macro and device properties are read again because
                    ' EngOnOFF_Load_Parameters does not cache XA_CommandAddress; CommandPath is
                    ' filled by the properties lookup that follows.
                    If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, EngDataset, CleanMultiDeviceSuffix(CalibrationWindowLoader.EngineDbPath), WIL_ONOFF_DB, PuroSB, FullSB, FormName, False, PuroSBOnOff, FullSBOnOff, False, True) = True Then
                        Dim DevPresent As Boolean = False
                        Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, DevPresent, True, True, EngDataset, PuroSBOnOff, CalibrationWindowLoader.EngineDbPath, CommandPath)
                        If EngDataset.Tables("TabEngineOnOff").Rows.Count > 0 Then
                            Dim EngOnOffCommand As String = EngDataset.Tables("TabEngineOnOff").Rows(0)("XA_CommandAddress")
                            ' An empty command address skips the write, because vbNullString
                            ' compares equal to an empty string.
                            If EngOnOffCommand <> vbNullString Then
                                SendComm.DbMisBasePuro_set(CommandPath)
                                Dim CMNFile As String = ""
                                Dim CMBaseForm As String = ""
                                Dim Descr As String = ""
                                MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(CalibrationWindowLoader.EngineDbPath, CMNFile, CMBaseForm, Descr)
                                SendComm.DbMis_set(CMNFile, CMBaseForm, Descr)
                                Dim iind As Integer
                                ' The command address is resolved the same way as the status
                                ' address in ReadEngineStatus, but without saving and restoring
                                ' StaticTableStartAddress.
                                SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown) = MdiController.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(DisplayState.IsTooltipShown, CommandPath, "", "", EngOnOffCommand, iind)
                                SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = iind
                                SendComm.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = iind

                                Dim RealValue As UInt16
                                ' The Select value is evaluated once, so overwriting ToECUPos with
                                ' the read-back inside a branch does not change which branch runs.
                                Select Case ToECUPos
                                    Case 0
                                        RealValue = 18
                                        ' Written with the resolved variable size and in the byte
                                        ' order given by the device's LSBMSB setting.
                                        MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(CommandPath, SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, RealValue, SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CommandPath).LSBMSB)
                                        ' Gives the device 100 ms before the read-back.
                                        msPause(100)
                                        Dim temp(-1) As Byte
                                        ' The read-back targets the command address, not the
                                        ' status address, and stores its numeric result in
                                        ' ToECUPos.
                                        ReadStat = MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(DisplayState.IsTooltipShown, CommandPath, SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), WaitDataRai, ToECUPos, temp)
                                        REM check data quality
                                        If temp IsNot Nothing AndAlso temp.Length > 2 AndAlso temp(2) = RealValue + 128 Then
                                            REM ok
                                        Else
                                            REM restituirà un valore nullo in quanto variabile dummy
                                        End If
                                        ' The check above expects byte 2 of the read-back to equal
                                        ' the written code plus 128, for example 18 + 128 = 146.
                                        ' Both outcomes fall through, so a failed check does not
                                        ' stop this reset write.
                                        RealValue = 0
                                        ' Writing 0 leaves the command address cleared after the
                                        ' code has been sent.
                                        MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(CommandPath, SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, RealValue, SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CommandPath).LSBMSB)
                                    Case 1
                                        ' Same sequence as the 0 branch with code 19; the expected
                                        ' read-back byte is 19 + 128 = 147.
                                        RealValue = 19
                                        MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(CommandPath, SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, RealValue, SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CommandPath).LSBMSB)
                                        msPause(100)
                                        Dim temp(-1) As Byte
                                        ReadStat = MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(DisplayState.IsTooltipShown, CommandPath, SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), WaitDataRai, ToECUPos, temp)
                                        REM check data quality
                                        If temp IsNot Nothing AndAlso temp.Length > 2 AndAlso temp(2) = RealValue + 128 Then
                                            REM ok
                                        Else
                                            REM restituirà un valore nullo in quanto variabile dummy
                                        End If
                                        RealValue = 0
                                        ' Clears the command address after the 19 code, as the 0
                                        ' branch does after 18.
                                        MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(CommandPath, SendComm.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue, RealValue, SendComm.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CommandPath).LSBMSB)
                                End Select
                            End If
                        End If
                    End If
                    ' Runs on both outcomes of the macro read, but only on the path where the
                    ' engine state was available.
                    EngDataset.Dispose()
                Else
                    REM Cannot read in a coherent way eng status
                    MdiController.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(CommandPath, MdiController.MenuDataSet, DisplayState.LanguageIndex, VoceDiDatabaseMenu(MdiController.MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_EngineOnOff", DisplayState.TitleText, Nothing), False)
                End If
            End If
        End If
        ' Restores the remote-session flag saved at the start, on every path that got past the
        ' stopwatch check.
        MdiController.IsRemoteSessionOpen = ParMode
        ' Refreshes the engine button after every attempt, including those that sent nothing or
        ' showed an error.
        CalibrationWindowLoader.UpdateEngineButton()
    End Sub

#End Region


End Module
End Namespace
