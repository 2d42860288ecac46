' Gathers the settings needed to work with one calibration table of a device into the caller's
' CalibrationInfoType, and returns False at the first step that fails. It resolves the device and
' makes its database current for the form slot. It then reads the device key, map field contents
' and default extension, and selects the memory-map rows that match the category and extension.
' The first matching row supplies a reference start address, and the row at the 1-based
' tableNumber supplies the table's own parameters. When a table word is required, the relative
' address is derived and the word is checked before the map is opened.
Imports System.Windows.Forms.Form
Imports LandaVik
Imports VallaLin
Imports TalvaLor
Imports ECTDbClassLibrary
Imports GallaNor
Imports LorneDor
Imports DevComponents.DotNetBar
Imports IxneLor.FormAndControlModule
Imports IxneLor.TooltipManagement
Imports App.Devices
Imports AppState
Imports StreamCopy
Imports Dialogs
Imports CalibrationNotifications
Namespace CalibrationLoading
Module CalibrationLoader
    Public SharedMessage As String
    Public SharedCounter As Integer

    ''' <summary>
    ''' Returns True only after every step passes. calibrationInfo is filled in step by step, so
    ''' after a False return it may hold partial values. DeviceParametersOk is cleared first, and
    ''' every False return comes before any line that sets it True.
    ''' </summary>
    Public Function LoadCalibrationInfo(ByVal online As Boolean, ByVal formIndex As Integer, ByVal deviceId As String, ByVal category As LorneNex.SoftwareCategory, ByVal tableNumber As Integer, ByRef calibrationInfo As CalibrationInfoType, ByVal calibrationName As String, ByRef passwordChanged As Boolean) As Boolean
        calibrationInfo.DeviceParametersOk = False
        Dim msgResult As MsgBoxResult
        Dim deviceMainIndex As Integer = MdiController.DeviceXmlStore.GetDevice_MainIndex_FromDeviceIDInAnyForm(deviceId)
        Dim deviceKey As String
        Dim propertiesFound As Boolean
        Dim calibrationExtension As String
        Dim tableRows() As DataRow
        Dim pauseFlag As Boolean

        ' A negative main index is treated as an unknown device and ends the load before any
        ' database is made current.
        If deviceMainIndex < 0 Then
            Return False
        End If

        If Not DisplayState.FormStates(formIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, deviceId, MdiController.DeviceXmlStore) Then
            Return False
        End If

        ' deviceKey is handed to the properties lookup below and then identifies the device in
        ' every later call on server node 0.
        deviceKey = ""
        propertiesFound = False
        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, propertiesFound, True, True, DisplayState.FormStates(formIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(formIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, deviceId, deviceKey)
        MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(DisplayState.IsTooltipShown, deviceKey, True, True)
        calibrationInfo.CalibrationOpenerFieldContent = MdiController.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(DisplayState.FormStates(formIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset)
        calibrationInfo.ContenutoCampoMapDcp = MdiController.ServerNodes(0).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(DisplayState.FormStates(formIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset)
        calibrationInfo.CalibrationCategory = category
        ' The current extension is copied to a local, passed to the default lookup and written
        ' back, so the descriptor-based default can replace it before it selects memory-map rows.
        calibrationExtension = calibrationInfo.CalibrationExtensionWithoutStartingDot
        ZenbeDor.GetDefaultCalibrationExtensionBasedOnDescriptorName(DisplayState.FormStates(formIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, category, calibrationInfo.CalibrationDescriptorName, calibrationExtension)
        calibrationInfo.CalibrationExtensionWithoutStartingDot = calibrationExtension

        tableRows = New DataRow() {}
        Dim typeCount As CalibrationTypeCount = Nothing
        ' tableRows starts as an empty array, so an empty result can be detected by its length
        ' alone.
        MdiController.DeviceXmlStore.RicavaInsiemi_download_upload_editable_exportable(DisplayState.FormStates(formIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("MemoryMap"), calibrationInfo.CalibrationCategory, calibrationInfo.CalibrationExtensionWithoutStartingDot, tableRows, typeCount)
        If tableRows.Length = 0 Then
            Return False
        End If

        ' Row 0 gives the first table's absolute start address, which is the base for the
        ' relative-address calculation further down.
        calibrationInfo.IndirizzoAssolutoInizioTab1 = MdiController.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(online, deviceKey, tableRows(0), "XA_AMMStartAddress")
        If Not calibrationInfo.IndirizzoAssolutoInizioTab1.IsOK() Then
            Return False
        End If

        ' tableNumber is 1-based: with 3 matching rows, tableNumber 3 uses tableRows(2), while 4
        ' shows message 31 with the number and stops.
        If tableRows.Length < tableNumber Then
            msgResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 31, New String() {Str(tableNumber)})
            Return False
        End If

        calibrationInfo.DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(tableRows(tableNumber - 1), "", pauseFlag)
        calibrationInfo.PausaFlag = pauseFlag
        calibrationInfo.MaxDownloadBuffer = CInt(tableRows(tableNumber - 1)("MaxDownloadBuffer"))
        ' The ReadOnly column is optional in the memory map; without it ReadOnlyFlag stays False.
        If tableRows(tableNumber - 1).Table.Columns.Contains("ReadOnly") Then
            calibrationInfo.ReadOnlyFlag = CBool(tableRows(tableNumber - 1)("ReadOnly"))
        Else
            calibrationInfo.ReadOnlyFlag = False
        End If
        calibrationInfo.DD_ByteUpdateDelay = CLng(ZenbeDor.ByteUpdateDelayFromOpenedDatabase(tableRows(tableNumber - 1), ""))

        calibrationInfo.IndirizzoAssolutoInizioTabSelezionata = MdiController.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(online, deviceKey, tableRows(tableNumber - 1), "XA_AMMStartAddress")
        If Not calibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then
            Return False
        End If

        ' The table length goes into num_bytes_tabella through this call, and a False result
        ' aborts the load.
        If Not MdiController.ServerNodes(0).ECTCommObj.GetLunghezzaTabella(online, tableRows(tableNumber - 1), deviceKey, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", calibrationInfo.num_bytes_tabella, False) Then
            Return False
        End If

        ' The result sets Parola_richiesta, and mapDcpOrLegacyDefaultAddress, which is passed
        ' alongside, is validated right after when a word is required.
        calibrationInfo.Parola_richiesta = MdiController.ServerNodes(0).ECTCommObj.CheckEuroCondition(tableRows(tableNumber - 1), deviceKey, GallaNor.EvneZa.GetMapDcpOrLegacyDefault(calibrationInfo.ContenutoCampoMapDcp), calibrationInfo.mapDcpOrLegacyDefaultAddress)
        If calibrationInfo.Parola_richiesta Then
            Dim addressOffset As Long
            If Not calibrationInfo.mapDcpOrLegacyDefaultAddress.IsOK() Then
                msgResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 32, New String() {})
                Return False
            End If
            ' The offset is the first table's start minus the map address, and subtracting it from
            ' the selected table's start gives the relative address. For example, 0x1000 and 0x200
            ' give an offset of 0xE00, so a selected table at 0x1400 becomes 0x600.
            addressOffset = CLng(calibrationInfo.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue()) - CLng(calibrationInfo.mapDcpOrLegacyDefaultAddress.ReadOnlyAddressValue())
            ' A start below the offset would go negative before the unsigned conversion, so the
            ' address is initialized instead.
            If calibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() >= addressOffset Then
                calibrationInfo.IndirizzoAssolutoWwTabSelezionata.SetAddress(CULng(calibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() - addressOffset))
            Else
                calibrationInfo.IndirizzoAssolutoWwTabSelezionata.Initialize()
            End If
        End If

        ' Parola_Ok is cleared first so that a failed check cannot keep a value left from an
        ' earlier call.
        calibrationInfo.Parola_Ok = False
        If calibrationInfo.Parola_richiesta Then
            Dim passwordEntered As Boolean = False
            Dim passwordUpdated As Boolean = False
            ' The check gets the relative address and the table number narrowed to Short, and
            ' passwordUpdated reports whether the word was changed during it.
            If MdiController.CalibrationEditor.Check_Parola_Tabelle(CType(MdiController.MdiForm, Form).Text, DisplayState.IsTooltipShown, MdiController.ServerNodes(0).ECTCommObj, deviceKey, calibrationInfo.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue(), CShort(tableNumber), MdiController.MenuDataSet, DisplayState.TitleText, False, passwordEntered, passwordUpdated, passwordChanged) Then
                calibrationInfo.Parola_Ok = True
                ' The map is opened only after the check passes, and a failure here returns False
                ' with Parola_Ok already True.
                Dim mapOpened As Boolean = MdiController.ServerNodes(0).ECTCommObj.ApriMappa(deviceKey, calibrationInfo.CalibrationOpenerFieldContent, CShort(tableNumber), online)
                If Not mapOpened Then
                    Return False
                End If
                If passwordUpdated Then
                    ' The change is announced for this category and table only when the check
                    ' reported an update.
                    LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(calibrationInfo.CalibrationCategory, tableNumber, WindowMessageNotifier.DisplayMessageManagerName())
                End If
                calibrationInfo.DeviceParametersOk = True
            Else
                calibrationInfo.Parola_Ok = False
                Return False
            End If
        Else
            ' When no word is required, the table counts as accessible without any prompt.
            calibrationInfo.DeviceParametersOk = True
            calibrationInfo.Parola_Ok = True
        End If

        calibrationInfo.DeviceParametersOk = True
        Return True
    End Function
End Module
End Namespace
