' Drives the display windows and device links for calibration work. The window loops visit each
' loaded window: they refresh its values, then act on the cached controls of one type: they send
' pending potentiometer calibrations, reload potentiometer side tables, or reset curve and map
' array views. The other routines read hidden variables per device through
' ServerNodes(0).ECTCommObj and record a sample rate. They also resolve device file names for a
' window, load its calibration parameters, check a calibration password before opening a memory
' map, resolve control addresses, and pack up to four bytes into a value. AssignDeviceFileNames
' must run before LoadDeviceParameters, because it sets DeviceCompleFileName_full, and
' LoadDeviceParameters skips loading while that is Nothing.
Imports System.IO
Imports VallaLin
Imports ECTCommLibrary.ECTCommunicationModule
Imports LandaVik.LorneNex
Imports LandaVik.ProcessAndWindowModule
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule
Imports AppState
Imports App.Devices
Imports CalibrationNotifications
Imports Access
Imports CalibrationLoading
Imports DeviceLink
Imports ControlConfiguration
Imports StreamCopy

Namespace BitSequenceConversion
Partial Module BitSequenceHelper
    ''' <summary>
    ''' Time of the previous ReadSharedDeviceVariables call. It is the base of the rate that call
    ''' records, and that call overwrites it every time, whether or not data changed.
    ''' </summary>
    Private _previousCheckTime As DateTime

    ''' <summary>
    ''' For each loaded window, refreshes the displayed values first, then scans its cached controls
    ''' for updatable potentiometers.
    ''' </summary>
    Public Sub UpdatePotentiometerCalibrations()
        Dim FinestraIndex As Int16
        Dim keyDevice As CtrlWinClass
        Dim keyFound As Boolean

        For FinestraIndex = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(FinestraIndex).Loaded Then
                DisplayState.DisplayForms(FinestraIndex).UpdateDisplayValues()
                For Each keyDevice In DisplayState.ControlCache(FinestraIndex).Values
                    If keyDevice.CtrlAggiornabile Then
                        Select Case keyDevice.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                With DisplayState.DisplayForms(keyDevice.windowindex).GetPotentiometerControl(keyDevice.MyKeyInCollection, keyFound)

                                    ' Only a calibration passage whose GUID holds non-blank
                                    ' characters counts as pending. Initialize then clears it, so
                                    ' the next pass does not send the same passage again.
                                    If (New String(keyDevice.CalibrazionePassaggio.ECTObjectGUID)).Trim <> "" Then
                                        ' Sends the passage as a copy-data message with code 1150
                                        ' and no extra data.
                                        WindowMessageNotifier.SendCopyDataPayload(keyDevice.CalibrazionePassaggio, 1150, Nothing)
                                        keyDevice.CalibrazionePassaggio.Initialize()
                                    End If

                                End With

                        End Select

                    End If

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Refreshes the displayed values of every loaded window and touches no controls.
    ''' </summary>
    Public Sub RefreshAllWindows()
        Dim FinestraIndex As Int16

        For FinestraIndex = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(FinestraIndex).Loaded Then
                DisplayState.DisplayForms(FinestraIndex).UpdateDisplayValues()

            End If
        Next

    End Sub

    ''' <summary>
    ''' LivelliCalibraPw is the password level handed unchanged to RefreshCalibrationWindow for
    ''' every potentiometer that has a side table.
    ''' </summary>
    Public Sub ReloadPotentiometerTables(ByVal LivelliCalibraPw As Int16)
        Dim FinestraIndex As Int16
        Dim keyDevice As CtrlWinClass
        Dim keyFound As Boolean

        For FinestraIndex = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(FinestraIndex).Loaded Then
                DisplayState.DisplayForms(FinestraIndex).UpdateDisplayValues()

                For Each keyDevice In DisplayState.ControlCache(FinestraIndex).Values
                    If keyDevice.CtrlAggiornabile Then
                        Select Case keyDevice.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                With DisplayState.DisplayForms(keyDevice.windowindex).GetPotentiometerControl(keyDevice.MyKeyInCollection, keyFound)
                                    ' Only potentiometers with a side table are reloaded. The
                                    ' loaded flag is cleared before the refresh call, so the
                                    ' control reports its table as not loaded until that call has
                                    ' run.
                                    If keyDevice.ComePotenziometroHaTabellaLaterale() Then
                                        .TabellaCollegatacaricataCorrettamente = False
                                        PotentiometerCalibrationModule.RefreshCalibrationWindow(False, keyDevice, LivelliCalibraPw, False, False)
                                    End If

                                End With

                            ' Other control types are left unchanged here.
                            Case Else

                        End Select
                    End If

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns every updatable curve and map calibration control of the loaded windows to the state
    ''' it has before a first run.
    ''' </summary>
    Public Sub ResetCalibrationArrayControls()
        Dim FinestraIndex As Int16
        Dim keyDevice As CtrlWinClass
        Dim keyFound As Boolean

        For FinestraIndex = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(FinestraIndex).Loaded Then
                DisplayState.DisplayForms(FinestraIndex).UpdateDisplayValues()
                For Each keyDevice In DisplayState.ControlCache(FinestraIndex).Values
                    If keyDevice.CtrlAggiornabile Then
                        Select Case keyDevice.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                With DisplayState.DisplayForms(keyDevice.windowindex).GetCalibrationArrayControl(keyDevice.MyKeyInCollection, keyFound)

                                    ' Zeroes stability and hides both tool strips and the grid. It
                                    ' then marks the control for a first run and a layout reset,
                                    ' so that state is set up again on its next draw.
                                    .Stability = 0
                                    .SetToolStripArrayVisibility(False)
                                    .SetToolOnLineVisibility(False)
                                    .SplitGridE2D.Visible = False
                                    keyDevice.CalibrationArray_First_Run = True
                                    keyDevice.CalibrationArray_Reset_Layout = True


                                End With

                        End Select

                    End If

                Next
            End If
        Next


    End Sub

    ''' <summary>
    ''' Lists are used from index 1 onward: devices run from 1 to NumberOfDevices and hidden
    ''' variables from 1 to IndiceListaVariabiliNascoste. The hidden variables' DLV entries are
    ''' updated in place.
    ''' </summary>
    Public Sub ReadSharedDeviceVariables(ByRef ListaVariabiliNascoste As ID11BIT_NAMED_DeviceVarLocation(), ByRef IndiceListaVariabiliNascoste As Integer, ByRef ListaDevices As ID11BIT_NAMED_DeviceShortInfoExtended(), ByVal NumberOfDevices As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim ListaCanIds() As ID11BIT_SHARED_DeviceShortInfoExtended
        Dim ListaVarLocation() As ID11BIT_SHARED_DeviceVarLocation
        Dim Local_VarLocationLen As Integer
        Dim IsCommToDeviceOk As Boolean

        Dim IsCommToDeviceGetMasterStatusOk As Boolean


        For i = 1 To NumberOfDevices

            'estrapolazione dei parametri comuni di comunicazione
            ReDim ListaCanIds(1)
            ListaCanIds(1) = ListaDevices(i).DSIE
            ReDim ListaVarLocation(UBound(ListaVariabiliNascoste))
            Local_VarLocationLen = 0
            ' Packs matching variables into positions 1, 2, 3…. If variables 2 and 5 belong to the
            ' device, they land in slots 1 and 2 and Local_VarLocationLen ends at 2.
            For j = 1 To IndiceListaVariabiliNascoste
                If ListaVariabiliNascoste(j).Devicename = ListaDevices(i).Devicename Then
                    Local_VarLocationLen = Local_VarLocationLen + 1
                    ListaVarLocation(Local_VarLocationLen) = ListaVariabiliNascoste(j).DLV
                End If
            Next

            IsCommToDeviceOk = True
            IsCommToDeviceGetMasterStatusOk = True

            ' Selects the line and bit rate for this device and reports through both ByRef flags
            ' whether the device and its master status can be reached. The read runs only if both
            ' are true.
            MdiController.ServerNodes(0).ECTCommObj.SetLineAndBitRatePerLetturaFinestra(ListaDevices(i).Devicename, IsCommToDeviceOk, IsCommToDeviceGetMasterStatusOk)
            If IsCommToDeviceOk And IsCommToDeviceGetMasterStatusOk Then
                MdiController.ServerNodes(0).ECTCommObj.LetturaDatiConsistentiFinestreAttiveWithMaskCan(ListaVarLocation, Local_VarLocationLen, ListaCanIds, 1)
                ' Any successful read marks data as changed, so a sample rate is recorded after
                ' the loop.
                _dataChanged = True
                If ListaCanIds(1).AllMyChannelsAreWorking = 0 Then
                End If
            Else
                ' On a failed link the device is marked as not having all channels working. Its
                ' variables get back the same DLV values they held before.
                ListaCanIds(1).AllMyChannelsAreWorking = 0
            End If
            ' Stores the CAN entry back, with the status updated by the read or by the failure
            ' branch.
            ListaDevices(i).DSIE = ListaCanIds(1)

            'estrapolazione dei parametri ottenuti da ogni comunicazione
            Local_VarLocationLen = 0
            ' Walks the same filter in the same order as the packing loop, so slot k goes back to
            ' the k-th matching variable. Both loops must stay identical for that mapping to hold.
            For j = 1 To IndiceListaVariabiliNascoste
                If ListaVariabiliNascoste(j).Devicename = ListaDevices(i).Devicename Then
                    Local_VarLocationLen = Local_VarLocationLen + 1
                    ListaVariabiliNascoste(j).DLV = ListaVarLocation(Local_VarLocationLen)
                End If
            Next
        Next

        ' Records the rate as calls per second since the previous call. Calls 0.25 s apart give
        ' fdt = 1 / 0.25 = 4.
        _lastCheckTime = DateTime.Now
        If _dataChanged Then
            Dim Tdiff As TimeSpan
            Dim fdt As Double

            Tdiff = _lastCheckTime.Subtract(_previousCheckTime)
            fdt = 1 / Tdiff.TotalSeconds

            MdiController.RecordSampleValue(fdt)
        End If

        ' Updated on every call, so the next interval always starts here even when nothing was
        ' read.
        _previousCheckTime = _lastCheckTime


    End Sub

    ''' <summary>
    ''' Resolves the base-form and full-form paths for the window's device database. It keeps them
    ''' only when the base file name matches a device in DeviceTable.
    ''' </summary>
    Public Sub AssignDeviceFileNames(ByVal FinestraIndex As Integer)
        Dim fullpathNome_BaseForm As String = ""
        Dim fullpathNome_FullForm As String = ""
        Dim DeviceDescription As String = ""
        Dim index_mainDevice As Integer
        Dim i As Integer

        ' Fills fullpathNome_BaseForm, fullpathNome_FullForm and DeviceDescription through ByRef,
        ' starting from the window's database full path.
        MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(DisplayState.FormStates(FinestraIndex).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName, fullpathNome_BaseForm, fullpathNome_FullForm, DeviceDescription)

        index_mainDevice = -1
        For i = 0 To MdiController.DeviceTable.Rows.Count - 1
            ' Compares case-insensitively against the base file name without folder or extension.
            ' A base path ending in Pump.xml matches a DeviceName of "PUMP" or "pump". The first
            ' match ends the search.
            If CStr(MdiController.DeviceTable.Rows(i).Item("DeviceName")).ToUpper = Path.GetFileNameWithoutExtension(fullpathNome_BaseForm).ToUpper Then
                index_mainDevice = i
                Exit For
            End If
        Next


        ' With no match, the window's short name and full file name keep their earlier values.
        If index_mainDevice >= 0 Then
            DisplayState.FormStates(FinestraIndex).Base.DeviceShortName_base = Path.GetFileNameWithoutExtension(fullpathNome_BaseForm)
            DisplayState.FormStates(FinestraIndex).Base.DeviceCompleFileName_full = fullpathNome_FullForm

        End If


    End Sub

    ''' <summary>
    ''' Returns True at once when the window's parameters are already loaded. Otherwise it loads
    ''' them from the full device file set by AssignDeviceFileNames. When that file name is Nothing,
    ''' the function returns False without loading.
    ''' </summary>
    Public Function LoadDeviceParameters(ByVal FinestraIndex As Integer, ByVal CalibrationName As String, ByRef PassWordInserited As Boolean) As Boolean
        'TUTTO QUESTO PER DEDURRE IL Nome Directory Mappa file Calibratore dal Nome File Base;

        If Not DisplayState.FormStates(FinestraIndex).Base.DeviceParametersOk Then
            If DisplayState.FormStates(FinestraIndex).Base.DeviceCompleFileName_full IsNot Nothing Then
                LoadDeviceParameters = CalibrationLoader.LoadCalibrationInfo(DisplayState.IsTooltipShown, FinestraIndex, DisplayState.FormStates(FinestraIndex).Base.DeviceCompleFileName_full, DisplayState.FormStates(FinestraIndex).Base.CalibrationCategory, DisplayState.FormStates(FinestraIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex, DisplayState.FormStates(FinestraIndex).Base, CalibrationName, PassWordInserited)
                ' Devicename is replaced by its device key first, because the ElfOriented lookup
                ' on the next line uses the replaced name.
                DisplayState.FormStates(FinestraIndex).Base.Devicename = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayState.FormStates(FinestraIndex).Base.Devicename).GetDeviceKeyWithOrWithoutMultiDeviceId() ' 21.08.2017

                DisplayState.FormStates(FinestraIndex).Base.ElfOriented = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayState.FormStates(FinestraIndex).Base.Devicename).ElfOriented
            End If
        Else
            LoadDeviceParameters = True
        End If


    End Function


    ''' <summary>
    ''' Copies up to four bytes from BytesData, starting at iStartBitOnArray, into a four-slot
    ''' buffer. It passes that buffer to CalcolavaloreDaArray and returns the result through
    ''' IndexOfStartBitOnArray. The caller must make sure BytesData has every byte that gets read.
    ''' </summary>
    Public Function TryComputeValueFromBytes(ByVal bAutoSearch As Boolean, ByVal NumberOfBytes As Integer, ByVal iStartBitOnArray As Integer, ByRef IndexOfStartBitOnArray As ULong, ByVal BytesData() As Byte) As Boolean
        Dim arrHelper(3) As Byte
        Dim i As Int32

        Dim iStartBit As Int32
        Dim iEndBit As Int32
        Dim IndexRelative As Integer
        Dim WorkingShort As Short
        Dim StepForIndex As Integer
        Dim MyLimitedNumberOfByteTraitated As Integer


        ' The loops below work with this count, not with NumberOfBytes itself.
        MyLimitedNumberOfByteTraitated = LimitaIntegerA(4, NumberOfBytes)
        Select Case MyLimitedNumberOfByteTraitated
            ' A single byte always goes into slot 0, whatever bAutoSearch says.
            Case 1
                StepForIndex = 1
                iStartBit = 0
                iEndBit = 0
            Case Else
                ' Take bytes 5 and 7 with a count of 2. With bAutoSearch true the buffer becomes
                ' {5,7,0,0}; with it false, the order is reversed to {7,5,0,0}.
                If bAutoSearch Then
                    'se la direzione è da destra a sinistra allora ........
                    iStartBit = 0
                    ' This branch uses the limited count, not NumberOfBytes itself, because
                    ' arrHelper has only slots 0 to 3.
                    iEndBit = MyLimitedNumberOfByteTraitated - 1
                    StepForIndex = 1

                Else
                    'se la direzione è da sinistra a destra allora ......
                    iStartBit = (MyLimitedNumberOfByteTraitated - 1)
                    iEndBit = 0
                    StepForIndex = -1

                End If
        End Select

        ' Clearing the buffer makes sure the slots above the count are zero, so a short value is
        ' not padded with bytes from an earlier call.
        System.Array.Clear(arrHelper, 0, arrHelper.Length)


        IndexRelative = -1
        For i = iStartBit To iEndBit Step StepForIndex
            IndexRelative = IndexRelative + 1
            ' The source index always moves forward by one, and only the buffer slot follows the
            ' chosen direction.
            WorkingShort = BytesData(iStartBitOnArray + IndexRelative)
            If WorkingShort < 0 Then Return False

            arrHelper(i) = CByte(WorkingShort)

        Next

        IndexOfStartBitOnArray = CalcolavaloreDaArray(arrHelper)

        Return True

    End Function

    ''' <summary>
    ''' Returns True without checking anything when the reader name or the extension is empty, or
    ''' when the extension is not a number. A numeric extension must pass the table password check,
    ''' and then the matching memory map is opened.
    ''' </summary>
    Public Function ValidatePasswordAndOpenMapping(ByVal FinestraIndex As Integer,
 ByVal dbreadername As String,
    ByVal Calibration_Category As SoftwareCategory,
  ByVal descriptorname As String,
    ByVal iExtensionNumber As Short,
   ByVal ExtensionWithoutStartingDot As String,
    ByVal ExtensionIsANumber As Boolean,
 ByVal DeviceVarAddressAndSize As AddressS,
    ByVal calibration_array_name_text As String,
  ByVal DesignerMode As Boolean,
 ByRef IsThisAlreadyuseradmin As Boolean
 ) As Boolean
        'AGGIORNA I PARAMETRI DIRETTAMENTE SUL REDRAW_CONTROLL PADRE
        Dim IsCalibrationExtensionOKForThispassword As Boolean = True 'PRIMA DI AVERE LA PASSWORD L'UTENTE È SEMPRE OK

        Dim p_savedb_yes_or_no As Boolean
        Dim p_savetable_yes_or_no As Boolean

        If dbreadername = "" Then Return IsCalibrationExtensionOKForThispassword
        If ExtensionWithoutStartingDot = "" Then Return IsCalibrationExtensionOKForThispassword


        ' Extension number 0 is treated as 1.
        If iExtensionNumber = 0 Then iExtensionNumber = 1 'ScreenMaskPosition

        If ExtensionIsANumber Then
            If MdiController.CalibrationEditor.Check_Parola_Tabelle(CType(MdiController.MdiForm, Form).Text, DisplayState.IsTooltipShown, MdiController.ServerNodes(0).ECTCommObj, dbreadername, DeviceVarAddressAndSize.ReadOnlyAddressValue, iExtensionNumber, MdiController.MenuDataSet, DisplayState.TitleText, False, p_savedb_yes_or_no, p_savetable_yes_or_no, IsThisAlreadyuseradmin) Then

                ' The remote-session flag is cleared while the pending check finishes and the map
                ' is opened, then set back to its earlier value. The selector update also runs
                ' while the flag is cleared.
                Dim old_IsRemoteSessionOpen As Boolean
                old_IsRemoteSessionOpen = MdiController.IsRemoteSessionOpen
                MdiController.IsRemoteSessionOpen = False
                WaitForPendingCheck()
                'se cambio la password della calibrazione devo anche cambiare la mappa
                IsCalibrationExtensionOKForThispassword = MdiController.ServerNodes(0).ECTCommObj.ApriMappa(dbreadername, ExtensionWithoutStartingDot, iExtensionNumber, DisplayState.IsTooltipShown)

                ' Passes descriptorname into the parameter that the selector update compares
                ' against the descriptor values.
                Call Update_SELECTOR_VARIABLE_VALUE_AND_OFFSET_Into_REDRAW_CONTROL(FinestraIndex, dbreadername, Calibration_Category, iExtensionNumber, descriptorname)
                MdiController.IsRemoteSessionOpen = old_IsRemoteSessionOpen

                ' Sends the password-changed notice only when the password check reports through
                ' its ByRef flag that the table password was saved.
                If p_savetable_yes_or_no = True Then
                    CalibrationPasswordHasChanged(Calibration_Category, iExtensionNumber, WindowMessageNotifier.DisplayMessageManagerName())
                End If

            Else
                IsCalibrationExtensionOKForThispassword = False
            End If
        Else
            IsCalibrationExtensionOKForThispassword = True
        End If


        ValidatePasswordAndOpenMapping = IsCalibrationExtensionOKForThispassword

    End Function

    ''' <summary>
    ''' Reads the selector variable settings for the calibration category from the window's
    ''' database. It then warns the user when the given extension is not among the descriptor values
    ''' currently read from the device.
    ''' </summary>
    Public Sub Update_SELECTOR_VARIABLE_VALUE_AND_OFFSET_Into_REDRAW_CONTROL(ByVal FinestraIndex As Integer,
                                                           ByVal dbreadername As String,
                                                  ByVal Calibration_Category As SoftwareCategory,
                                  ByVal iExtensionNumber As Short,
                  ByVal ExtensionWithoutStartingDot As String)
        Dim mydataset As DataSet
        Dim x_dataset_mytable_dataxxx() As DataRow
        Dim y As System.Data.DataRow
        Dim ValoreSelectorVariabileCal As Integer
        Dim OffsetSelectorVariabileCal As String
        Dim SizeSelectorVariabileCal As Integer

        Dim ValuesOfDescriptor As List(Of String)
        Dim ExtensionFoundInDbTables As Boolean

        mydataset = DisplayState.FormStates(FinestraIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset

        If mydataset.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") = True Then
            ' CStr of the enum gives its numeric value, so the filter has the form "Category=3".
            x_dataset_mytable_dataxxx = mydataset.Tables("CalibrationTypes").Select("Category=" & CStr(Calibration_Category))
            ' Stops at the first row with a non-empty offset and a positive size. A row whose
            ' fields cannot be converted is logged and the next row is tried.
            For Each y In x_dataset_mytable_dataxxx

                Try
                    OffsetSelectorVariabileCal = CStr(y.Item("SelectorVariableOffset"))
                    SizeSelectorVariabileCal = CInt(y.Item("SelectorVariableSize"))
                    ValoreSelectorVariabileCal = CInt(y.Item("SelectorVariableValue"))

                    If OffsetSelectorVariabileCal <> "" And SizeSelectorVariabileCal > 0 Then Exit For
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next

        End If

        ValuesOfDescriptor = MdiController.DeviceScanner.GetCurrentDescriptorECU(DisplayState.IsTooltipShown, MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore,
                                                                                                                    dbreadername, mydataset, Calibration_Category, iExtensionNumber, ExtensionFoundInDbTables)

        ' With no descriptor values read, no warning is shown.
        If ValuesOfDescriptor.Count > 0 Then

            ' The extension is upper-cased before the lookup, and the lookup is case-sensitive, so
            ' it matches only descriptor values stored in upper case.
            If Not ValuesOfDescriptor.Contains(ExtensionWithoutStartingDot.ToUpper) Then

                Dim strOptionList As String

                ' Descriptor values {"A","B"} with extension "c" build the message arguments "A,B"
                ' and "c".
                strOptionList = Join(ValuesOfDescriptor.ToArray, ",")

                Dim strarrParola(1) As String
                strarrParola(0) = strOptionList
                strarrParola(1) = ExtensionWithoutStartingDot

                AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG159", strarrParola))
            End If

        End If


    End Sub

    ''' <summary>
    ''' Resolves the real device address of measurement, LED, calibration, potentiometer and gauge
    ''' controls. Each is counted either as unreadable or as part of the total. Fixed text and all
    ''' other types are left untouched.
    ''' </summary>
    Public Sub ResolveControlAddresses(ByVal FinestraIndex As Integer,
                           ByRef CtrlKey_tipo_Potenziometro_Pulsante As CtrlWinClass,
                           ByRef NumberOfNotReadableControls As Integer,
                           ByRef NumberOfTotalControls As Integer)
        Dim CtrlKey_tipo_Potenziometro_Pulsante_cp As CtrlWinClass

        Select Case CtrlKey_tipo_Potenziometro_Pulsante.tipo
            Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_LED, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                ' The address is resolved on a local copy and then assigned back to the ByRef
                ' control.
                CtrlKey_tipo_Potenziometro_Pulsante_cp = CtrlKey_tipo_Potenziometro_Pulsante
                MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(DisplayState.IsTooltipShown, CtrlKey_tipo_Potenziometro_Pulsante_cp)
                CtrlKey_tipo_Potenziometro_Pulsante = CtrlKey_tipo_Potenziometro_Pulsante_cp
                ' A control counts as unreadable only when its address is bad and it is not
                ' already marked unreadable. A bad address on a control already marked unreadable
                ' adds to the total instead.
                If Not CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.AddressIsOk(DisplayState.IsTooltipShown) And Not CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.VarSource.Illeggibile Then
                    NumberOfNotReadableControls = NumberOfNotReadableControls + 1
                Else
                    NumberOfTotalControls = NumberOfTotalControls + 1
                    If CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue = 0 Then

                    End If

                End If

            Case CtrlTypeEnum.CTRL_TIPO_POT
                Dim CtrlKey_tipo_Potenziometro_Pulsante_cp3 As CtrlWinClass
                CtrlKey_tipo_Potenziometro_Pulsante_cp3 = CtrlKey_tipo_Potenziometro_Pulsante
                MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(DisplayState.IsTooltipShown, CtrlKey_tipo_Potenziometro_Pulsante_cp3)
                CtrlKey_tipo_Potenziometro_Pulsante = CtrlKey_tipo_Potenziometro_Pulsante_cp3

                If Not CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.AddressIsOk(DisplayState.IsTooltipShown) And Not CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.VarSource.Illeggibile Then
                    NumberOfNotReadableControls = NumberOfNotReadableControls + 1
                Else
                    NumberOfTotalControls = NumberOfTotalControls + 1
                    If CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue = 0 Then

                    End If
                    ' The potentiometer range is set up only for controls counted in the total.
                    DeviceLinkModule.ConfigurePotRange(FinestraIndex, CtrlKey_tipo_Potenziometro_Pulsante)
                End If

            Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                Dim CtrlKey_tipo_Potenziometro_Pulsante_cp2 As CtrlWinClass
                CtrlKey_tipo_Potenziometro_Pulsante_cp2 = CtrlKey_tipo_Potenziometro_Pulsante
                MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(DisplayState.IsTooltipShown, CtrlKey_tipo_Potenziometro_Pulsante_cp2)
                CtrlKey_tipo_Potenziometro_Pulsante = CtrlKey_tipo_Potenziometro_Pulsante_cp2

                If Not CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.AddressIsOk(DisplayState.IsTooltipShown) And Not CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.VarSource.Illeggibile Then
                    NumberOfNotReadableControls = NumberOfNotReadableControls + 1
                Else
                    NumberOfTotalControls = NumberOfTotalControls + 1
                    If CtrlKey_tipo_Potenziometro_Pulsante.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue = 0 Then

                    End If
                End If
                ' Gauge ticks are computed even when the address was counted as unreadable.
                ComputeGaugeTicks(FinestraIndex, CtrlKey_tipo_Potenziometro_Pulsante)

            Case CtrlTypeEnum.FIXED_TEXT

            Case Else


        End Select
    End Sub

    ''' <summary>
    ''' Takes the control's window, uses that window's device file, category, descriptor, extension
    ''' and map index, and hands them to ReadDeviceAddress. The window title comes from the control.
    ''' AddressFound reports whether the address was found.
    ''' </summary>
    Public Function GetControlAddress(ByVal CtrlKey As CtrlWinClass, ByRef AddressFound As Boolean) As AddressS
        Dim WindowTitle As String

        WindowTitle = CalibrationWindowLoader.GetWindowTitle(CtrlKey)
        Return ReadDeviceAddress(CtrlKey.windowindex, DisplayState.FormStates(CtrlKey.windowindex).Base.DeviceCompleFileName_full, DisplayState.FormStates(CtrlKey.windowindex).Base.CalibrationCategory, DisplayState.FormStates(CtrlKey.windowindex).Base.CalibrationDescriptorName, DisplayState.FormStates(CtrlKey.windowindex).Base.CalibrationExtensionWithoutStartingDot, DisplayState.FormStates(CtrlKey.windowindex).Base.ProgressiveMemoryMapCalibration1BasedIndex, CtrlKey.DbMisBasePuro_get(), False, WindowTitle, AddressFound)
    End Function

End Module
End Namespace
