' Reads and advances a three-value learn status kept in device memory. LoadMemoryMap fills the
' calibration window loader's Label, Flags and two address texts from the device's MemoryMap
' table. ReadStaticTable resolves those texts into absolute addresses through the first server
' node's comm object and reads the current status. WriteDeviceVersion takes that status, writes
' the next value in the cycle 0, 1, 2, 0 back to the same address, and refreshes the learn check
' box. The methods share state only through ControlConfiguration.CalibrationWindowLoader and
' App.Devices.MdiController, so LoadMemoryMap must have run, directly or through ReadStaticTable,
' before an address can resolve.
Namespace DeviceCommunication
Friend Module DeviceVersionUpdater

    ''' <summary>
    ''' Advances the learn status by one step. Nothing is written when ZoomLevel is 0, when
    ''' DeviceName is empty, when the status address fails to resolve here, or when the value read
    ''' is outside 0 to 2. Only a failure reported through ErroreIndirizzo shows an error message.
    ''' </summary>
    Public Sub WriteDeviceVersion()
        Dim Source As New VallaLin.CtrlWinClass
        Dim Indirizzo_corretto As ULong
        Dim Dimensione As Integer
        Dim Stato As ULong
        Dim ErroreIndirizzo As Boolean
        Dim ErroreCalcoloVersione As Boolean
        Dim Valore_di_ritorno As Integer
        Dim ModoPrimaModalita As Boolean
        Dim NomeDevice As String
        Dim NomeForm As String
        Dim TestoAssistenza As String


        ' Returns before the session flag is saved, so there is nothing to restore on this path.
        If App.Devices.MdiController.IsStopwatchRecent() Then Exit Sub

        ' The remote session flag is cleared for the rest of the update and put back at MyExit on
        ' every later path, including the GoTo taken when no window is active.
        ModoPrimaModalita = App.Devices.MdiController.IsRemoteSessionOpen
        App.Devices.MdiController.IsRemoteSessionOpen = False

        BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()

        Valore_di_ritorno = ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex

        ' A negative index means no active calibration window; jumping to MyExit still restores
        ' the flag and refreshes the check box.
        If Valore_di_ritorno < 0 Then GoTo MyExit


        If AppState.DisplayState.ZoomLevel <> 0 Then
            If ControlConfiguration.CalibrationWindowLoader.DeviceName <> "" Then
                ' Only Stato and ErroreIndirizzo drive the decision below; Indirizzo_corretto and
                ' ErroreCalcoloVersione are filled but not read here.
                Stato = ReadStaticTable(Indirizzo_corretto, ErroreIndirizzo, ErroreCalcoloVersione)
                If Not ErroreIndirizzo Then
                    Source.DbMisBasePuro_set(ControlConfiguration.CalibrationWindowLoader.Label)
                    ' Resolves the LearnStatusDetail address again on this method's own
                    ' CtrlWinClass, because the one built inside ReadStaticTable is local to that
                    ' call; Dimensione comes back as the variable's size for the write.
                    Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown) = App.Devices.MdiController.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(AppState.DisplayState.IsTooltipShown, ControlConfiguration.CalibrationWindowLoader.Label, "", "", ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail, Dimensione)
                    If Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).IsOK() Then
                        Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = Dimensione
                        NomeDevice = ""
                        NomeForm = ""
                        TestoAssistenza = ""
                        App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(ControlConfiguration.CalibrationWindowLoader.DeviceName, NomeDevice, NomeForm, TestoAssistenza)
                        Source.DbMis_set(NomeDevice, NomeForm, TestoAssistenza)

                        ' Cycles the status: a read of 0 writes 1, 1 writes 2, and 2 writes 0.
                        ' Each write goes to the same address and size that was read, in the
                        ' device's LSBMSB order. Any other value falls through with no write.
                        Select Case Stato
                            Case 0
                                Stato = 1
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(ControlConfiguration.CalibrationWindowLoader.Label, Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue(), Stato, Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ControlConfiguration.CalibrationWindowLoader.Label).LSBMSB)
                            Case 1
                                Stato = 2
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(ControlConfiguration.CalibrationWindowLoader.Label, Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue(), Stato, Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ControlConfiguration.CalibrationWindowLoader.Label).LSBMSB)
                            Case 2
                                Stato = 0
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(ControlConfiguration.CalibrationWindowLoader.Label, Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue(), Stato, Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ControlConfiguration.CalibrationWindowLoader.Label).LSBMSB)
                        End Select
                    End If
                Else
                    ' Reached when the status address did not resolve or its read failed inside
                    ' ReadStaticTable; the text is the DETAILED_ERROR_Learn entry of the menu
                    ' dataset in the current language.
                    App.Devices.MdiController.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ControlConfiguration.CalibrationWindowLoader.Label, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.LanguageIndex, GallaNor.EvneZa.VoceDiDatabaseMenu(App.Devices.MdiController.MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_Learn", AppState.DisplayState.TitleText, Nothing), False)
                End If
            End If
        End If

MyExit:
        App.Devices.MdiController.IsRemoteSessionOpen = ModoPrimaModalita
        ' Runs on every path past the stopwatch check, so the check box follows whatever status is
        ' now in place.
        ControlConfiguration.CalibrationWindowLoader.UpdateLearnCheckBox()
    End Sub

    ''' <summary>
    ''' Loads the device macro for DeviceName, with its multi-device suffix removed, into a scratch
    ''' DataSet. On success it sets Label to the main device name returned by the properties lookup
    ''' and Flags to that device's CpVersion, then takes the two learn addresses from the MemoryMap
    ''' table. If the macro read fails, no loader field changes.
    ''' </summary>
    Public Sub LoadMemoryMap()
        Dim RitornoAbilitato As Boolean
        Dim NomeDevice As String
        Dim Dataset As System.Data.DataSet
        Dim ECT_CO_Model_status As Boolean
        Dim ECT_CO_ExcludeRWFromScan As Boolean
        Dim Device_NoLocalDevice As String
        Dim NoInstalledSW As Boolean
        Dim Connect As Boolean

        NomeDevice = ""
        Dataset = New System.Data.DataSet
        ECT_CO_Model_status = False
        ECT_CO_ExcludeRWFromScan = False
        Device_NoLocalDevice = ""
        NoInstalledSW = False
        Connect = False
        If App.Devices.MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.CurrentAlterDeviceMode, Dataset, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(ControlConfiguration.CalibrationWindowLoader.DeviceName), RitornoAbilitato, ECT_CO_Model_status, ECT_CO_ExcludeRWFromScan, Device_NoLocalDevice, False, NoInstalledSW, Connect, False, True) Then
            Dim booleano_fittizio As Boolean

            booleano_fittizio = False
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, AppState.DisplayState.IsTooltipShown, booleano_fittizio, True, True, Dataset, NoInstalledSW, ControlConfiguration.CalibrationWindowLoader.DeviceName, NomeDevice)
            ' Label set here is the key that every later DevIDVAR lookup and address resolution in
            ' this module uses.
            ControlConfiguration.CalibrationWindowLoader.Label = NomeDevice
            ControlConfiguration.CalibrationWindowLoader.Flags = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(NomeDevice).CpVersion
            Dim Row() As System.Data.DataRow
            ' Only the first CalibrationType=1 row by ascending Counter is used. If no row
            ' matches, the fields keep their previous values.
            Row = Dataset.Tables("MemoryMap").Select("CalibrationType=1", "Counter ASC")
            If Row.Length > 0 Then
            ' LearnStatusText becomes the address of the one-unit read in ReadStaticTable;
            ' LearnStatusDetail becomes the status address read there and written by
            ' WriteDeviceVersion.
            If CStr(Row(0)("XA_DefaultStatusAddress")) <> "" Then
                ControlConfiguration.CalibrationWindowLoader.LearnStatusText = CStr(Row(0)("XA_DefaultStatusAddress"))
            Else
                ControlConfiguration.CalibrationWindowLoader.LearnStatusText = ""
            End If
            If CStr(Row(0)("XA_EnableAddress")) <> "" Then
                ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail = CStr(Row(0)("XA_EnableAddress"))
            Else
                ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail = ""
            End If
            End If
        End If
        ' Disposed on both branches once the needed strings have been copied out.
        Dataset.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the status read from the LearnStatusDetail address, or 0 when any step fails.
    ''' Indirizzo_corretto receives a size-1 read from the LearnStatusText address, or 0.
    ''' ErroreIndirizzo reports the first address or read and ErroreCalcoloVersione the second; the
    ''' second part runs even when the first failed. Example: a status variable holding 2 and a good
    ''' LearnStatusText address give a return of 2 with both flags False.
    ''' </summary>
    Public Function ReadStaticTable(ByRef Indirizzo_corretto As ULong, ByRef ErroreIndirizzo As Boolean,
                                ByRef ErroreCalcoloVersione As Boolean) As ULong
        Dim Source As New VallaLin.CtrlWinClass
        Dim Stato As ULong
        Dim ECT_CO_Model_status As Boolean
        Dim NuovoStato As ULong
        Dim Dimensione As Integer
        Dim TuttiBytesLetti As Integer
        Dim IndirizzoOriginale As GallaNor.AddressS


        Stato = 0

        ' Without a device name there is nothing to resolve, so both flags are set and 0 is
        ' returned.
        If ControlConfiguration.CalibrationWindowLoader.DeviceName = "" Then
            ErroreIndirizzo = True
            ErroreCalcoloVersione = True
            Return Stato
        End If

        ' LearnStatusDetail is filled lazily: the first call with an empty value loads the memory
        ' map, and if the table still gives no enable address both flags report failure.
        If ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail = "" Then
            LoadMemoryMap()
            If ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail = "" Then
                ErroreIndirizzo = True
                ErroreCalcoloVersione = True
                Return Stato
            End If
        End If


        ' Captured before any resolution so the device's static table start address can be put
        ' back before the second read.
        IndirizzoOriginale = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ControlConfiguration.CalibrationWindowLoader.Label).StaticTableStartAddress
        If ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail <> "" Then
            Source.DbMisBasePuro_set(ControlConfiguration.CalibrationWindowLoader.Label)
            ' Every resolve, size and read in this method uses the same FullAddressProperty slot,
            ' indexed by IsTooltipShown.
            Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown) = App.Devices.MdiController.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(AppState.DisplayState.IsTooltipShown, ControlConfiguration.CalibrationWindowLoader.Label, "", "", ControlConfiguration.CalibrationWindowLoader.LearnStatusDetail, Dimensione)
            ErroreIndirizzo = Not Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).IsOK()
            If Not ErroreIndirizzo Then
                Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = Dimensione
                Dim NomeDevice As String
                Dim NomeForm As String
                Dim TestoAssistenza As String
                NomeDevice = ""
                NomeForm = ""
                TestoAssistenza = ""
                App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(ControlConfiguration.CalibrationWindowLoader.DeviceName, NomeDevice, NomeForm, TestoAssistenza)
                Source.DbMis_set(NomeDevice, NomeForm, TestoAssistenza)
                Dim ECT_CO_Model_status_ErrorMessage As Boolean
                Dim Status_Data As Byte()

                ECT_CO_Model_status_ErrorMessage = False
                ' An empty array for the read to fill.
                ReDim Status_Data(-1)
                ' Reads the designed size at the resolved address into Stato; a False result
                ' becomes ErroreIndirizzo, and a failed resolution above has already set it with
                ' Stato left at 0.
                ECT_CO_Model_status = App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(AppState.DisplayState.IsTooltipShown, ControlConfiguration.CalibrationWindowLoader.Label, Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue(), Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown), TuttiBytesLetti, Stato, Status_Data)

                ErroreIndirizzo = Not ECT_CO_Model_status

            End If
        End If

        ' Cleared here so a failed second resolution leaves the caller with 0.
        Indirizzo_corretto = 0
        NuovoStato = 0

        Source.DbMisBasePuro_set(ControlConfiguration.CalibrationWindowLoader.Label)
        Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown) = App.Devices.MdiController.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(AppState.DisplayState.IsTooltipShown, ControlConfiguration.CalibrationWindowLoader.Label, "", "", ControlConfiguration.CalibrationWindowLoader.LearnStatusText, Dimensione)
        ErroreCalcoloVersione = Not Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).IsOK()
        If Not ErroreCalcoloVersione Then
            Source.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = Dimensione
            ' Restores the start address captured on entry, only on this branch and just before
            ' the second read.
            App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ControlConfiguration.CalibrationWindowLoader.Label).StaticTableStartAddress = IndirizzoOriginale
            ' NuovoStato holds the resolved address value, not a status.
            NuovoStato = Source.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue()
            Dim ECT_CO_Model_status_ErrorMessage As Boolean
            Dim Status_Data As Byte()

            ECT_CO_Model_status_ErrorMessage = False
            ReDim Status_Data(-1)
            ' Reads with size 1 at that address into Indirizzo_corretto.
            ECT_CO_Model_status = App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(AppState.DisplayState.IsTooltipShown, ControlConfiguration.CalibrationWindowLoader.Label, NuovoStato, 1, TuttiBytesLetti, Indirizzo_corretto, Status_Data)
            ErroreCalcoloVersione = Not ECT_CO_Model_status
        End If

        ' The return value comes only from the first read.
        Return Stato

    End Function

End Module
End Namespace
