' Loads one variable's settings from a data row into a control window descriptor and finds the
' device database behind it. It also holds helpers for display form slots, ids, device paths and
' strip chart settings. LoadVariableFromRow copies name, size, type and address from the row and
' resolves the device tables through DeviceXmlStore. If the data database file is missing, it
' looks for a replacement in the caller's ECF list or lets the user choose one in
' FrmDeviceChannel. The caller's lists and previous-path string are updated by reference so later
' rows reuse what earlier rows resolved. Strip chart settings come either from a device table
' record or from the "Main" table of a DataSet, and both paths snap the interval through
' SnapToPowerOfTwo.
Imports DevComponents.Instrumentation
Imports System.Windows.Forms
Imports System.IO
Imports ECTColorPicker
Imports Nevron.Chart
Imports System.Runtime.InteropServices
Imports Nevron.System
Imports TalvaLor
Imports LandaVik
Imports GallaNor
Imports LorneDor
Imports AppState
Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''funzione usata per aggiornare le variabili da 8 utilizzando le nuove tabelle
    Private Function LoadVariableFromRow(ByVal drv As DataRow, ByRef CtrlWin As VallaLin.CtrlWinClass, ByRef DB_FullPathX_new_ListaTabelleECF As List(Of DisplayState.ProgramInfo), ByRef DB_FullPathX_copia_lista As List(Of DisplayState.ProgramInfo), ByVal display_id As Integer, ByRef FullDtbPathslave_precedente As String, ByVal SearchToBeRemovedLinkedDevices As String) As Boolean
        ' Returns False only when no existing data database is found or chosen for the variable;
        ' the display's cached controls are then disposed and its form state marked not loaded.
        ' FullDtbPathslave_precedente is updated by reference, so a later row with the same
        ' database skips reloading it.
        Dim DeviceUniqueName As String
        Dim tabellaECF As String 'tabella ECF relativa al device
        Dim tabellaDtbPath_ECF As String 'tabella data relativa al tabellaECF
        Dim tabellaDtbPathCompleto_ECF = ""  'tabella data completa relativa al tabellaECF

        'carica i dati della variabile
        DeviceUniqueName = drv.Item("DeviceName")
        ' The row's DeviceName may be in any form; the normalised key obtained here resolves the
        ' tables below and is passed to every Get_MainDevice_Properties_ByDeviceName call.
        DeviceUniqueName = App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(DeviceUniqueName)
        CtrlWin.VarAddressAndSize.VarSource.FactoryName = drv.Item("FactoryName")
        ' Like FullAddressProperty below, the size is stored under the DisplayState.IsTooltipShown
        ' index.
        CtrlWin.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = drv.Item("MemorySize")
        CtrlWin.DtbELFVarType = drv.Item("SourceVarType")
        'ricava l'ELVENO ID
        Dim EFIID As Integer
        EFIID = drv.Item("EFIID")
        'ricava l'indirizzo
        Dim address As String
        address = drv.Item("Address")

        Dim AddressToRemove As Long
        Dim AddressS_src As AddressS

        ' A leading "*" marks a static table index, e.g. "*12" stores 12 and no full address is
        ' set; otherwise the index is -1, which the address type selection at the end tests with
        ' >= 0.
        If address.StartsWith("*") Then
            CtrlWin.VarAddressAndSize.VarSource.StaticTableIndex = address.Remove(0, 1)
        Else
            CtrlWin.VarAddressAndSize.VarSource.StaticTableIndex = -1
            'i rilevatori usano address con decimali/esadec..esempio indirizzi canali data: 7.3.4.44.2000.0x5000
            AddressToRemove = StringModule.ValEsa(address)
            AddressS_src = New AddressS
            AddressS_src.Initialize()
            ' A negative ValEsa result is treated as an undefined address, so the AddressS keeps
            ' its initialized state instead of receiving an address.
            If AddressToRemove < 0 Then
                'address non definito
                AddressS_src.Initialize()

            Else
                AddressS_src.SetAddress(AddressToRemove)
            End If
            CtrlWin.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown) = AddressS_src


        End If

        'ricava i database in memoria
        tabellaDtbPath_ECF = ""
        ' The three strings start empty and are passed to the DeviceXmlStore lookup; whatever they
        ' hold afterwards is stored into CtrlWin by DbMis_set and read back through the DbMis
        ' getters.
        tabellaECF = ""
        tabellaDtbPathCompleto_ECF = ""
        'verifica se esiste sia nelle table che nella new table ECF la tabella/devicename 
        App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(
            App.Devices.MdiController.DeviceXmlStore.Xmlforce(UCase(ResolveDevicePath(DeviceUniqueName))), tabellaDtbPath_ECF, tabellaECF, tabellaDtbPathCompleto_ECF)

        'tabella dati della variabile
        CtrlWin.DbMis_set(tabellaDtbPath_ECF, tabellaECF, tabellaDtbPathCompleto_ECF)


        Dim S As String
        Dim ListaTabelleECF_trovata As Boolean
        Dim TableEcfDataDev = ""
        Dim TableEcfBaseDev = ""

        ' The multi-device suffix is stripped before every existence check. When the data database
        ' is missing, the caller's ECF list is searched for an entry whose Title matches the base
        ' name (trimmed, case-insensitive) and whose Version equals the pure base name; its
        ' FilePath becomes the candidate.
        If Not File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(CtrlWin.DbMisCompleto_get)) Then
            TableEcfBaseDev = CtrlWin.DbMisBasePuro_get()
            TableEcfDataDev = ""
            For Each RecECF In DB_FullPathX_new_ListaTabelleECF
                If Trim(UCase(RecECF.Title)) = Trim(UCase(CtrlWin.DbMisBase_get)) And RecECF.Version = TableEcfBaseDev Then
                    TableEcfDataDev = UCase(RecECF.FilePath)
                    Exit For
                End If
            Next
            ' With no candidate, message 18 shows the bracketed missing path; only on Yes are the
            ' global Settings primed and the device channel dialog shown, otherwise the candidate
            ' stays empty and the function fails below.
            If TableEcfDataDev = "" Then
                S = "[" + CtrlWin.DbMisCompleto_get + "]"
                If MsgBoxResult.Yes = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.YesNo, 18, {S}) Then
                    DisplayState.Settings.FullDataBasePath = ""
                    DisplayState.Settings.DeviceChannelIndex = 0
                    DisplayState.Settings.ElfPath_And_DeviceName = TableEcfBaseDev
                    DisplayState.Settings.FullDeviceDataELVENOAddress = EFIID
                    DisplayState.Settings.TableDemarcation = ""
                    DisplayState.Settings.SpecificDeviceElfPath = ""
                    DisplayState.Settings.SpecificDeviceDataBasePath = ""
                    DisplayState.Settings.testataTestCheck = False
                    DisplayState.Settings.LoadExistingDataBase = False
                    DisplayState.Settings.confirmStr = SearchToBeRemovedLinkedDevices
                    ' The flag becomes True only for POT controls, while confirmStr receives the
                    ' caller's string parameter.
                    DisplayState.Settings.SearchToBeRemovedLinkedDevices = CtrlWin.tipo = CtrlTypeEnum.CTRL_TIPO_POT
                    ' IsSearchingLinkedDevices is forced True for the modal dialog and restored
                    ' afterwards, so the controller's state is the same as before the call.
                    Dim StoreSearchToBeRemovedLinkedDevices As Boolean = App.Devices.MdiController.IsSearchingLinkedDevices
                    App.Devices.MdiController.IsSearchingLinkedDevices = True
                    ' PendingCount carries display_id to the dialog.
                    DisplayState.PendingCount = display_id
                    My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                    App.Devices.MdiController.IsSearchingLinkedDevices = StoreSearchToBeRemovedLinkedDevices
                    ' After the dialog, the device name setting is cleared and the ELVENO address
                    ' reset to this row's EFIID.
                    DisplayState.Settings.ElfPath_And_DeviceName = ""
                    DisplayState.Settings.FullDeviceDataELVENOAddress = EFIID
                    ' The dialog's choice is read back from Settings.SpecificDeviceDataBasePath
                    ' and turned into a full path.
                    TableEcfDataDev = App.Devices.MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DisplayState.Settings.SpecificDeviceDataBasePath)
                    ' An existing chosen database marks the display data as modified and is
                    ' appended to the ECF list (Title = base name, FilePath, Version = pure base).
                    ' Later rows for the same device then find it in the loop above without asking
                    ' again.
                    If File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(TableEcfDataDev)) Then
                        DisplayState.FormStates(display_id).StatoDatiModificati = True
                        TableEcfDataDev = Trim(UCase(TableEcfDataDev))
                        Dim newTableToAdd As DisplayState.ProgramInfo
                        newTableToAdd.Title = UCase(CtrlWin.DbMisBase_get)
                        newTableToAdd.FilePath = UCase(TableEcfDataDev)
                        newTableToAdd.Version = TableEcfBaseDev
                        DB_FullPathX_new_ListaTabelleECF.Add(newTableToAdd)
                        'prova creazione database_dev

                        If DisplayState.FormStates(display_id).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, TableEcfDataDev, App.Devices.MdiController.DeviceXmlStore) Then
                            ' Device properties are loaded only when SetCurrentDtb succeeds; a
                            ' failure leaves the path set but loads nothing.
                            Dim allDeviceFound As Boolean = False
                            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, DisplayState.IsTooltipShown, allDeviceFound, True, True, _
                                                                                   DisplayState.FormStates(display_id).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(display_id).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, TableEcfDataDev, DeviceUniqueName)
                        End If
                    Else
                        ' An empty path makes the following File.Exists check fail, so the
                        ' function returns False.
                        TableEcfDataDev = ""
                    End If
                Else
                    TableEcfDataDev = ""
                End If
            End If
            'se la tabell con gli estremi del database non esiste provvede ad eliminare il database non esistente
            If Not File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(TableEcfDataDev)) Then

                'finestra da problemi
                If DisplayState.ControlCache.ContainsKey(display_id) Then
                    ' Every cached control of this display is disposed before its dictionary is
                    ' cleared and the entry removed.
                    For Each itm In DisplayState.ControlCache(display_id).Values
                        itm.Dispose()
                    Next
                    'cancella gli oggetti grafici
                    DisplayState.ControlCache(display_id).Clear()
                    DisplayState.ControlCache.Remove(display_id)
                End If
                ' With Loaded reset, AllocateDisplayFormSlot can hand this slot out again, since
                ' it picks the first form state whose Loaded is False.
                DisplayState.FormStates(display_id).StatoDatiModificati = False
                DisplayState.FormStates(display_id).Loaded = False

                Return False
            End If
            'se arriva quì carica l'elf e la table correttamente, quindi le ricava
            Dim TabellaData_ECF_withoutELF_switchECF = ""
            Dim TabellaData_ECF_withoutation_switchECF = ""
            Dim TabellaDataCompleto_withELF_switchECF = ""
            ' The tables are resolved again from the replacement path and overwrite those in
            ' CtrlWin, so the rest of the function uses the replacement database.
            App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(UCase(TableEcfDataDev), TabellaData_ECF_withoutELF_switchECF, TabellaData_ECF_withoutation_switchECF, TabellaDataCompleto_withELF_switchECF)
            CtrlWin.DbMis_set(TabellaData_ECF_withoutELF_switchECF, TabellaData_ECF_withoutation_switchECF, TabellaDataCompleto_withELF_switchECF)
            If DisplayState.FormStates(display_id).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, CtrlWin.DbMisCompleto_get, App.Devices.MdiController.DeviceXmlStore) Then
                Dim allDeviceFound As Boolean = False
                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, DisplayState.IsTooltipShown, allDeviceFound, True, True, _
                           DisplayState.FormStates(display_id).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(display_id).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, CtrlWin.DbMisCompleto_get, DeviceUniqueName)
            End If


        Else
            ' The database is made current only when its upper-cased full path differs from the
            ' previous row's, e.g. ten consecutive variables of one device cause a single
            ' SetCurrentDtb call.
            If UCase(CtrlWin.DbMisCompleto_get) <> FullDtbPathslave_precedente Then
                If DisplayState.FormStates(display_id).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, CtrlWin.DbMisCompleto_get, App.Devices.MdiController.DeviceXmlStore) Then
                    Dim allDeviceFound As Boolean = False
                    TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, DisplayState.IsTooltipShown, allDeviceFound, True, True, _
                               DisplayState.FormStates(display_id).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(display_id).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, CtrlWin.DbMisCompleto_get, DeviceUniqueName)
                End If


                ' The value is stored upper-cased to match the comparison above.
                FullDtbPathslave_precedente = UCase(CtrlWin.DbMisCompleto_get)
            End If
        End If
        'abbrevio nel caso di tabella base data
        CtrlWin.DbMisBasePuro_set(DeviceUniqueName)

        'storico variabile ecf
        If File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(CtrlWin.DbMisCompleto_get)) Then

            'ricava la tabella data in memoria e carica ELF
            ListaTabelleECF_trovata = False
            ' The copy list receives each existing data database once, keyed by trimmed
            ' upper-cased path plus pure base name; added entries get an empty Title.
            For Each itm In DB_FullPathX_copia_lista
                If Trim(UCase(itm.FilePath)) = Trim(UCase(CtrlWin.DbMisCompleto_get)) And itm.Version = CtrlWin.DbMisBasePuro_get Then
                    ListaTabelleECF_trovata = True
                    Exit For
                End If
            Next
            'se la tabella con gli estremi ECF non esiste provvede ad aggiungerla
            If Not ListaTabelleECF_trovata Then
                'aggiungi table ECF e Data in memoria
                Dim TableData_aggiunta As DisplayState.ProgramInfo
                TableData_aggiunta.FilePath = Trim(UCase(CtrlWin.DbMisCompleto_get))
                TableData_aggiunta.Version = CtrlWin.DbMisBasePuro_get
                TableData_aggiunta.Title = ""
                DB_FullPathX_copia_lista.Add(TableData_aggiunta)
            End If
        End If

        ' For ELF-oriented devices, a "0x" address on MEM or MEMDUMP controls becomes RealAddress
        ' when FactoryName is empty and factory-relative otherwise. Other addresses use
        ' FactoryName, then a static index >= 0, then VariableName. For example, "*3" with an
        ' empty FactoryName gives StaticTableIndex.
        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get).ElfOriented = True Then
            'elf oriented
            'se indirizzo e' esadecimale allora un bit
            If (address.ToUpper.StartsWith("0X")) And ((CtrlWin.tipo = CtrlTypeEnum.CTRL_TIPO_MEM) Or (CtrlWin.tipo = CtrlTypeEnum.CTRL_TIPO_MEMDUMP)) Then
                'un bit specifico (tipo puntatore)
                'modificata l'ottobre 2022, per fare lo STATS su ODSTR
                If CtrlWin.VarAddressAndSize.VarSource.FactoryName = "" Then
                    'indirizzo reale al posto di FactoryName
                    CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.RealAddress
                Else
                    CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.RelativeFactoryAddress
                End If
            ElseIf CtrlWin.VarAddressAndSize.VarSource.FactoryName <> "" Then
                CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.RelativeFactoryAddress
            ElseIf CtrlWin.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                'con inndice
                CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.StaticTableIndex
            Else
                CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.VariableName
            End If
        Else
            'indirizzo assoluto " & "(not elf oriented)"
            'un bit specifico (tipo puntatore)
            If (address.ToUpper.StartsWith("0X")) And ((CtrlWin.tipo = CtrlTypeEnum.CTRL_TIPO_MEM) Or (CtrlWin.tipo = CtrlTypeEnum.CTRL_TIPO_MEMDUMP)) Then
                ' For other devices FactoryName is ignored: "0x" on MEM or MEMDUMP gives
                ' RealAddress, a "*" prefix gives StaticTableIndex, and anything else gives
                ' VariableName.
                CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.RealAddress
            Else
                'con indirizzo assoluto
                If (address.StartsWith("*")) Then
                    CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.StaticTableIndex
                Else
                    CtrlWin.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.VariableName
                End If
            End If
        End If
        ' The sampling values are converted from the row's objects on assignment; a DBNull here
        ' would fail the conversion.
        CtrlWin.MinimumSamplingIntervalInSeconds = drv.Item("MinimumSamplingInterval")
        CtrlWin.SamplingType = drv.Item("SamplingType")
        Return True
    End Function
    ''' <summary>
    ''' Reuses the first slot whose Loaded is False, replacing it with a fresh
    ''' DisplayFormStateClass. If no slot is free, the array grows by one with ReDim Preserve,
    ''' keeping the existing entries. Example: with slots 0 to 2 all loaded, it returns 3 and the
    ''' array now has four entries.
    ''' </summary>
    Private Function AllocateDisplayFormSlot() As Short
        Dim i As Short

        For i = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i).Loaded = False Then
                DisplayState.FormStates(i) = New MelriZa.DisplayFormStateClass
                DisplayState.FormStates(i).Loaded = True
                AllocateDisplayFormSlot = i
                Exit Function
            End If
        Next
        i = UBound(DisplayState.FormStates) + 1
        ReDim Preserve DisplayState.FormStates(0 To i)
        DisplayState.FormStates(i) = New MelriZa.DisplayFormStateClass
        DisplayState.FormStates(i).Loaded = True
        AllocateDisplayFormSlot = i
    End Function
    'il concetto di questa funzione viene ad esprimere la formattazione della data visualizzata premettendo gli zero
    Public Function BuildTimestampedId(ByVal HH As Integer, ByVal MM As Integer) As String


        ' Concatenates HH padded to 2 characters, MM padded to 3 and TickCount/1000 padded to 12;
        ' Right keeps the last characters, so longer values lose leading digits. Example: HH=7,
        ' MM=5, TickCount=1234567 gives "07" & "005" & "00001234.567".
        BuildTimestampedId = Right("0" & Trim(Str$(HH)), 2) & Right("00" & Trim(Str(MM)), 3) & Right("000000000000" & Trim(Str(My.Computer.Clock.TickCount / 1000)), 12)

    End Function
    ''' <summary>
    ''' InStr returns 1 only when ".\DEVICE" starts the path. The leading "." is then dropped and
    ''' the data directory prefixed, e.g. ".\DEVICE\x" becomes data directory &amp; "\DEVICE\x"; any
    ''' other path is returned unchanged.
    ''' </summary>
    Private Function ResolveDevicePath(ByVal DbMisX As String) As String
        Dim DbMisC As String
        DbMisC = DbMisX
        If InStr(DbMisC, ".\DEVICE") = 1 Then
            'We find it in the data folder
            ResolveDevicePath = Folders.GET_Directory_Data_ECT("") & Microsoft.VisualBasic.Right(DbMisC, Len(DbMisC) - 1)
        Else
            ResolveDevicePath = DbMisC
        End If
    End Function
    'modifica per portare le rpoprieta' standard n base alla relativa chiave...giugnon 2023
    Private Sub EnsureStripChartSettings(ByVal BaseVarECFOnDbMisTemp As EFITBaseNET, ByVal display_id As Short, ByRef StripChartVisible As Short, ByRef StripChartDisplayMode As Short, ByRef StripChartTracks As Boolean, ByRef StripChartInterval As Integer, ByRef DockSiteStatus As Integer)
        ' Each of the five settings is read from the current record when the field exists.
        ' Otherwise the field is added, and a default is written to the record and returned:
        ' visible = the form's Sottomodalita_comunicazione, display mode 1, tracks 1 (True),
        ' interval 8, legend dock mode 5.
        If BaseVarECFOnDbMisTemp.ELVENODtbTableFieldExists("StripChartVisible") Then
            StripChartVisible = BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartVisible")
        Else
            BaseVarECFOnDbMisTemp.ELVENODtbTableAddField("StripChartVisible", LandaVik.dbELVENODbTypeNumber.Byte)
            BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartVisible") = DisplayState.FormStates(display_id).Sottomodalita_comunicazione
            StripChartVisible = DisplayState.FormStates(display_id).Sottomodalita_comunicazione
        End If
        If BaseVarECFOnDbMisTemp.ELVENODtbTableFieldExists("StripChartDisplayMode") Then
            StripChartDisplayMode = BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartDisplayMode")
        Else
            BaseVarECFOnDbMisTemp.ELVENODtbTableAddField("StripChartDisplayMode", LandaVik.dbELVENODbTypeNumber.Int16)
            BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartDisplayMode") = 1
            StripChartDisplayMode = 1
        End If
        If BaseVarECFOnDbMisTemp.ELVENODtbTableFieldExists("StripChartTracks") Then
            ' Tracks is True only when the stored value equals 1.
            StripChartTracks = BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartTracks") = 1
        Else
            BaseVarECFOnDbMisTemp.ELVENODtbTableAddField("StripChartTracks", LandaVik.dbELVENODbTypeNumber.Int16)
            BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartTracks") = 1
            StripChartTracks = True
        End If
        If BaseVarECFOnDbMisTemp.ELVENODtbTableFieldExists("StripChartInterval") Then
            StripChartInterval = BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartInterval")
        Else
            BaseVarECFOnDbMisTemp.ELVENODtbTableAddField("StripChartInterval", LandaVik.dbELVENODbTypeNumber.Int16)
            BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartInterval") = 8
            StripChartInterval = 8
        End If
        If BaseVarECFOnDbMisTemp.ELVENODtbTableFieldExists("StripChartLegendDockMode") Then
            DockSiteStatus = BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartLegendDockMode")
        Else
            BaseVarECFOnDbMisTemp.ELVENODtbTableAddField("StripChartLegendDockMode", LandaVik.dbELVENODbTypeNumber.Int16)
            BaseVarECFOnDbMisTemp.ELVENODtbTableRecordSet("StripChartLegendDockMode") = 5
            DockSiteStatus = 5
        End If

        ' The interval is snapped whether it was read or defaulted, so callers always receive a
        ' power of two from 2 to 256.
        SnapToPowerOfTwo(StripChartInterval)
    End Sub


    ''' <summary>
    ''' Reads only row 0 of the "Main" table; the dock mode is always 5 because no such column is
    ''' read from the DataSet.
    ''' </summary>
    Private Sub ReadStripChartSettings(tablesObj As System.Data.DataSet, ByRef StripChartVisible As Short, ByRef StripChartSingleTrack As Boolean, ByRef StripChartSecondsInterval As Integer, ByRef DockSiteStatus As Integer)
        StripChartVisible = BoolToInt01(tablesObj.Tables("Main").Rows(0)("StripChartVisible"))
        StripChartSingleTrack = tablesObj.Tables("Main").Rows(0)("StripChartSingleTrack")

        StripChartSecondsInterval = tablesObj.Tables("Main").Rows(0)("StripChartSecondsInterval")
        DockSiteStatus = 5

        SnapToPowerOfTwo(StripChartSecondsInterval)
    End Sub
    ''' <summary>
    ''' Picks the power of two from 2 to 256 nearest the input; the strict &lt; keeps the smaller
    ''' one on ties, e.g. 12 gives 8, and 0 gives 2. MinDif starts at 256, so inputs 256 or more
    ''' away from every candidate (e.g. 1000 or -300) select nothing.
    ''' </summary>
    Private Sub SnapToPowerOfTwo(ByRef StripChartInterval As Integer)

        Dim i As Short
        Dim CurrDif As Integer
        Dim MinDif As Integer = 256
        Dim SnapToScaleInterval As Integer = -1

        For i = 1 To 8
            CurrDif = Math.Pow(2, i)
            If Math.Abs(CurrDif - StripChartInterval) < MinDif Then
                SnapToScaleInterval = CurrDif
                MinDif = Math.Abs(CurrDif - StripChartInterval)
            End If
        Next
        StripChartInterval = SnapToScaleInterval
        ' The -1 left when nothing was selected falls back to 8.
        If StripChartInterval = -1 Then StripChartInterval = 8
    End Sub

End Module
End Namespace
