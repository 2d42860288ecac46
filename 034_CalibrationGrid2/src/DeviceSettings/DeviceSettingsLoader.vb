' Builds a device-map object for one calibration channel from a saved definition DataSet and
' stores a copy of it under a multi-device key in that channel's DevIDVAR. The CAN base ids come
' from TabCan, CAN_Id_List, CAN_Id and PrgProgrammerHeader, in that order of precedence. Missing
' CAN_Id, KernelID and EcuInfo fields are created in the DataSet along the way, so the DataSet is
' modified as well as read. Bit rates and line strings come from the channel's Carica_BitRate
' call. Extended-id flags, byte order and source parameters are then layered onto the same
' DeviceMap before it is cloned.
Imports LandaVik.StringModule

Namespace DeviceSettings
Module DeviceSettingsLoader

    ''' <summary>
    ''' MultiDeviceKey is written back to the caller and is also the DevIDVAR key used at the end.
    ''' </summary>
    Public Sub LoadDeviceSettings(ByVal ch_c As Integer, ByRef SavedDefinitionFile As DataSet, ByVal preserve_source_definition As Boolean, ByRef MultiDeviceKey As String, ByVal device As String)
        Dim mandatory As Boolean
        Dim can_kernel_value As String
        Dim CanLineSettingsTable As String
        Dim ds_offest As Boolean
        Dim save_bitrate_Program_matched As Boolean
        Dim canLineStringProgram As String = ""
        Dim canLineStringApplication As String = ""
        Dim CurBitRate As Integer
        Dim CurDataBitRate As Integer
        Dim CanAdrProg_Loaded As Integer
        Dim bitrate_kernel_is_changed As Integer
        Dim CurBitRate_Kernel As Integer
        Dim CurDataBitRate_Kernel As Integer
        Dim StartTime As Long = My.Computer.Clock.TickCount
        Dim CurDevice As String = device
        Dim DeviceMap As New GallaNor.DeviceMapClass
        Dim CurDataRow_list() As DataRow

        ' SetDevice must run before the key and the multi-device spec are read, because both are
        ' taken from DeviceMap.
        DeviceMap.SetDevice(CurDevice)
        MultiDeviceKey = DeviceMap.GetDeviceKeyWithOrWithoutMultiDeviceId()
        Dim MultiDeviceSpec As String = DeviceMap.GetMultiDeviceSpec()

        DeviceMap.StRequestedLocation = LandaVik.LorneNex.LocationType.ApplOrDevice

        Dim canAdr_value As Integer = 0

        ' TabCan row 0 gives the starting node address, parsed with Val, so "10" gives 10. The
        ' table needs at least one row once the column exists.
        If SavedDefinitionFile.Tables.Contains("TabCan") Then
            If SavedDefinitionFile.Tables("TabCan").Columns.Contains("CanAdr") Then
                canAdr_value = CInt(Val(SavedDefinitionFile.Tables("TabCan").Rows(0).Item("CanAdr")))
            End If
        End If

        Dim CanAdrProg_value As Integer

        ' A multi-device spec only counts when exactly one CAN_Id_List row matches its lower-cased
        ' text; single quotes are doubled for the Select filter. With no table or no single match,
        ' the spec is cleared, and the ids are then read from CAN_Id row 0 further down.
        If MultiDeviceSpec <> "" Then
            If SavedDefinitionFile.Tables.Contains("CAN_Id_List") Then
                CurDataRow_list = SavedDefinitionFile.Tables("CAN_Id_List").Select("ToEcu_App_CAN_Id = '" + MultiDeviceSpec.ToLower.Replace("'", "''") + "'")
                If CurDataRow_list.Length = 1 Then
                    DeviceMap.AskBaseCANId_Application = ValEsa(CurDataRow_list(0).Item("ToEcu_App_CAN_Id"))
                    DeviceMap.AnswerBaseCANId_Application = ValEsa(CurDataRow_list(0).Item("App_CAN_Id"))
                    If SavedDefinitionFile.Tables("CAN_Id_List").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        DeviceMap.AskBaseCANId_Kernel = ValEsa(CurDataRow_list(0).Item("ToEcu_Kernel_CAN_Id"))
                        DeviceMap.AnswerBaseCANId_Kernel = ValEsa(CurDataRow_list(0).Item("Kernel_CAN_Id"))
                    Else
                        ' Older lists without kernel columns fall back to CAN_Id row 0 for the
                        ' kernel ids, so that table must already exist here.
                        DeviceMap.AskBaseCANId_Kernel = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id"))
                        DeviceMap.AnswerBaseCANId_Kernel = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id"))
                    End If
                    ' The address is the request id over 8, rounded into an Integer: 0x50 (80)
                    ' gives 10, and 0x54 (84) gives 10.5, which rounds to 10.
                    canAdr_value = DeviceMap.AskBaseCANId_Application / 8
                Else
                    MultiDeviceSpec = ""
                End If
            Else
                MultiDeviceSpec = ""
            End If
        End If

        CanLineSettingsTable = "CommunicationLineSettings"
        If ECTDbClassLibrary.ZenbeDor.VerificoEsistenzaCanlineSettings(SavedDefinitionFile) = False Then

        End If

        ds_offest = False
        ' Whatever Carica_BitRate leaves in these locals is copied into DeviceMap just below. That
        ' includes the bit rates, the line strings and ds_offest.
        App.State.ApplicationState.Calibrations(ch_c).CalibJalvaNoObj.Carica_BitRate(App.Data.StartupModule.Remotable32Agent, SavedDefinitionFile, CurBitRate, CurDataBitRate, CurBitRate_Kernel, CurDataBitRate_Kernel, canLineStringApplication, canLineStringProgram, CanAdrProg_Loaded, bitrate_kernel_is_changed, ds_offest)
        If ds_offest = True Then

        End If

        DeviceMap.LineState_Application = True
        DeviceMap.LIneState_Kernel = True

        DeviceMap.BitRate_Application = CurBitRate
        DeviceMap.DataBitRate_Application = CurDataBitRate
        DeviceMap.BitRate_Kernel = CurBitRate_Kernel
        DeviceMap.DataBitRate_Kernel = CurDataBitRate_Kernel

        DeviceMap.BitRateState_Application = True
        DeviceMap.BitRateState_Kernel = True

        DeviceMap.LineString_Application = canLineStringApplication
        DeviceMap.LineString_Kernel = canLineStringProgram

        ' The table is created with one empty row because every later read uses Rows(0) of CAN_Id.
        If SavedDefinitionFile.Tables.Contains("CAN_Id") = False Then
            SavedDefinitionFile.Tables.Add("CAN_Id")
            Dim NewCanIdRow As DataRow = SavedDefinitionFile.Tables("CAN_Id").NewRow()
            SavedDefinitionFile.Tables("CAN_Id").Rows.Add(NewCanIdRow)
        End If
        ' "0x7a0" is the kernel answer id unless a branch below picks another.
        can_kernel_value = "0x7a0"
        If canAdr_value > 0 Then
            ' With a known address, the application request id passed is address times 8 in hex,
            ' so address 10 gives "0x50".
            If GallaNor.EvneZa.Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(SavedDefinitionFile, "CAN_Id", "ToEcu_App_CAN_Id", 10, "0x" + Hex(canAdr_value * 8)) = False Then

            End If
        Else
            If SavedDefinitionFile.Tables.Contains("CAN_Id") Then
                If SavedDefinitionFile.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                    Dim CodCan As String = Convert.ToString(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id"))
                    Dim err_value As Boolean = False
                    ' With no address yet, it is derived back from the stored request id divided
                    ' by 8, so an id of 80 gives 10.
                    canAdr_value = ValTollerante_BinEsaDecSeparatori(CodCan, err_value) / 8
                End If
            End If
        End If

        ' The kernel ids are worked out here only when CommunicationLineSettings lacks a
        ' ToEcu_Kernel_CAN_Id column. That table is assumed to exist.
        If SavedDefinitionFile.Tables("CommunicationLineSettings").Columns.Contains("ToEcu_Kernel_CAN_Id") = False Then
            CanAdrProg_value = canAdr_value * 8
            If SavedDefinitionFile.Tables.Contains("TabCan") Then
                If SavedDefinitionFile.Tables("TabCan").Columns.Contains("CanAdrProg") Then
                    ' An explicit CanAdrProg overrides the default of address times 8. The column
                    ' is then renamed, so later loads of the same DataSet no longer find it and
                    ' skip this override.
                    CanAdrProg_value = CInt(Val(SavedDefinitionFile.Tables("TabCan").Rows(0).Item("CanAdrProg"))) * 8
                    SavedDefinitionFile.Tables("TabCan").Columns("CanAdrProg").ColumnName = "OLD_CanAdrProg"
                End If
            End If
            If SavedDefinitionFile.Tables.Contains("PrgProgrammerHeader") Then
                save_bitrate_Program_matched = True
                If SavedDefinitionFile.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    ' KernelID + 80 (decimal) gives the kernel request id, and the answer id
                    ' is 0x7A0 plus KernelID, in hex. For example, KernelID 3 gives 83 ("0x53")
                    ' and "0x7A3"; KernelID 16 gives "0x7B0".
                    CanAdrProg_value = CInt(Val(SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID"))) + 80
                    can_kernel_value = "0x" + Hex(&H7A0 + CInt(Val(SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID"))))
                End If
            Else
                save_bitrate_Program_matched = False
                ' Only files without a programmer header reach this choice: addresses 10 and 14
                ' answer on "0x7a1", and every other address on "0x7a0".
                Select Case canAdr_value

                    Case 10, 14
                        can_kernel_value = "0x7a1"

                    Case Else
                        can_kernel_value = "0x7a0"
                End Select
            End If
        End If

        If SavedDefinitionFile.Tables.Contains("PrgProgrammerHeader") Then

            ' KernelID is added as an Int32 defaulting to 0. When CAN_Id already holds a kernel
            ' request id, it is set to that id minus 80, so 0x53 (83) gives 3, which inverts the
            ' existing rule above.
            If SavedDefinitionFile.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") = False Then
                Dim col As New DataColumn("KernelID", Type.GetType("System.Int32"))
                col.DefaultValue = 0
                SavedDefinitionFile.Tables("PrgProgrammerHeader").Columns.Add(col)
                If SavedDefinitionFile.Tables.Contains("CAN_Id") Then
                    If SavedDefinitionFile.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID") = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id")) - 80
                    End If
                End If
            End If
            If SavedDefinitionFile.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") = False Then
                Dim col As New DataColumn("EcuInfo", Type.GetType("System.String"))
                col.DefaultValue = ""
                SavedDefinitionFile.Tables("PrgProgrammerHeader").Columns.Add(col)
                'Analizzare il primo valore presente all'interno della tabella memorymap "EcuInfo" trovato
                Dim EcuInfo_CONTENUTO As String = ""
                If SavedDefinitionFile.Tables.Contains("MemoryMap") Then
                    If SavedDefinitionFile.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
                        ' The first non-empty EcuInfo found in MemoryMap, in row order, is copied
                        ' into the header; with none, it stays "".
                        For Each dr As DataRow In SavedDefinitionFile.Tables("MemoryMap").Rows
                            Dim row_value As String = LandaVik.StringModule.StringaNonNull(dr, "EcuInfo")
                            If row_value <> "" Then
                                EcuInfo_CONTENUTO = row_value
                                Exit For
                            End If
                        Next
                    End If
                End If
                SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo") = EcuInfo_CONTENUTO
            End If
            ' Header row 0 must exist and hold PhysicalLayer and FrameDelay, since these are read
            ' without checks.
            DeviceMap.KernelID = SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID")
            DeviceMap.ProtocolType = SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("PhysicalLayer")
            DeviceMap.FrameDelay = SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay")
            DeviceMap.EcuInfo = SavedDefinitionFile.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")
            DeviceMap.NewKernel = True
        Else
            ' Without a programmer header the kernel settings are zeroed and NewKernel is false.
            DeviceMap.KernelID = 0
            DeviceMap.ProtocolType = 0
            DeviceMap.FrameDelay = 0
            DeviceMap.EcuInfo = ""
            DeviceMap.NewKernel = False
        End If
        ' These three calls receive the CAN_Id field name, 10 and the value computed above. The
        ' kernel request id is hex of CanAdrProg_value, so 80 gives "0x50".
        If GallaNor.EvneZa.Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(SavedDefinitionFile, "CAN_Id", "ToEcu_Kernel_CAN_Id", 10, "0x" + Hex(CanAdrProg_value)) = False Then

        End If
        If GallaNor.EvneZa.Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(SavedDefinitionFile, "CAN_Id", "App_CAN_Id", 10, "0x7a0") = False Then

        End If
        If GallaNor.EvneZa.Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(SavedDefinitionFile, "CAN_Id", "Kernel_CAN_Id", 10, can_kernel_value) = False Then

        End If
        mandatory = False
        ECTDbClassLibrary.ZenbeDor.AggiungiCampiIdEsteso(SavedDefinitionFile, mandatory)
        If mandatory Then

        End If
        mandatory = False

        ' The extended-id flags must be settled in the DataSet before they are copied from CAN_Id
        ' row 0 just below.
        ECTDbClassLibrary.ZenbeDor.AssegnaFlagIDEsteso(SavedDefinitionFile, DeviceMap, canLineStringApplication, canLineStringProgram, mandatory)
        If mandatory Then

        End If

        DeviceMap.App_Extended_CAN_Id_Flag = SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag")
        DeviceMap.Kernel_Extended_CAN_Id_Flag = SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("Kernel_Extended_CAN_Id_Flag")
        ' Without a valid multi-device spec, all four base ids come from CAN_Id row 0. With one,
        ' the ids set from CAN_Id_List are kept.
        If MultiDeviceSpec = "" Then
            DeviceMap.AskBaseCANId_Application = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id"))
            DeviceMap.AnswerBaseCANId_Application = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("App_CAN_Id"))
            DeviceMap.AskBaseCANId_Kernel = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id"))
            DeviceMap.AnswerBaseCANId_Kernel = ValEsa(SavedDefinitionFile.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id"))
        End If
        ECTDbClassLibrary.ZenbeDor.EstrapolaDatiDaIdEsteso(DeviceMap)
        ' IDEFI lines keep the full request ids. Other lines store the id over 8, and any result
        ' above 255 is replaced by 0, so 0x50 gives 10 while 0x900 (2304) gives 288 and becomes 0.
        Select Case DeviceMap.LineString_Application
            Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.IDEFI)
                Try
                    DeviceMap.AskBaseCANId_Application_IDEFI = DeviceMap.AskBaseCANId_Application
                Catch ex As Exception
                    DeviceMap.AskBaseCANId_Application_IDEFI = 0
                End Try
                Try
                    DeviceMap.AskBaseCANId_Kernel_IDEFI = DeviceMap.AskBaseCANId_Kernel
                Catch ex As Exception
                    DeviceMap.AskBaseCANId_Kernel_IDEFI = 0
                End Try
            Case Else
                DeviceMap.AskBaseCANId_Application_IDEFI = DeviceMap.AskBaseCANId_Application / 8
                DeviceMap.AskBaseCANId_Kernel_IDEFI = DeviceMap.AskBaseCANId_Kernel / 8
                If DeviceMap.AskBaseCANId_Application_IDEFI > 255 Then
                    DeviceMap.AskBaseCANId_Application_IDEFI = 0
                End If
                If DeviceMap.AskBaseCANId_Kernel_IDEFI > 255 Then
                    DeviceMap.AskBaseCANId_Kernel_IDEFI = 0
                End If
        End Select

        If canAdr_value <> DeviceMap.AskBaseCANId_Application_IDEFI Then canAdr_value = DeviceMap.AskBaseCANId_Application_IDEFI

        If ECTDbClassLibrary.ZenbeDor.Verifica_LSBMSB(SavedDefinitionFile) = False Then

        End If

        ' Microchip row 0 must hold both flags after Verifica_LSBMSB, since they are read without
        ' checks.
        DeviceMap.LSBMSB = SavedDefinitionFile.Tables("Microchip").Rows(0).Item("MC_LSBMSB")
        DeviceMap.ForceTSAddressToMSBLSB = SavedDefinitionFile.Tables("Microchip").Rows(0).Item("MC_ForceTSAddressToMSBLSB")
        App.Data.StartupModule.DeviceXmlStore.DefineSourceRelatedParameters(SavedDefinitionFile, preserve_source_definition, DeviceMap)

        ' A fresh entry is added for a new key so that the indexer assignment below always finds
        ' it. The stored value is a clone, so later changes to the local DeviceMap do not reach
        ' DevIDVAR, and StaticTableStartAddress is initialized again on the stored copy.
        If App.State.ApplicationState.Calibrations(ch_c).ECTCommObj.DevIDVAR.ContainsKey(MultiDeviceKey) = False Then
            Dim p As New GallaNor.DeviceMapClass
            App.State.ApplicationState.Calibrations(ch_c).ECTCommObj.DevIDVAR.Add(MultiDeviceKey, p)
            App.State.ApplicationState.Calibrations(ch_c).ECTCommObj.DevIDVAR(MultiDeviceKey).StaticTableStartAddress.Initialize()
        End If
        App.State.ApplicationState.Calibrations(ch_c).ECTCommObj.DevIDVAR.Item(MultiDeviceKey) = DeviceMap.Clone()
        App.State.ApplicationState.Calibrations(ch_c).ECTCommObj.DevIDVAR.Item(MultiDeviceKey).StaticTableStartAddress.Initialize()

    End Sub

End Module
End Namespace
