' Turns a device identifier and its opened data set into a DeviceMapClass that holds CAN ids, bit
' rates, line strings, kernel header values and byte-order flags. The main-device entry first
' resolves the identifier through JalvaNoObj and then runs the shared routine. Tables and columns
' missing from the data set are added with computed defaults, and every such step raises one
' shared flag that is handed back to the caller. The finished map is cached per device key in
' PelveDex.DevIDVAR. A static-table start address already read there is kept while the
' application's communication settings stay equal, and in on-line mode a new one may be read.
Imports Remotable32AgentInterface
Imports DorroLio.JalvaNo
Imports VallaLin.SyneBex
Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.AddressS
Imports GallaNor.DeviceMapClass
Imports LandaVik.LorneNex.CommunicationLineTypeHelper

Namespace TalvaLor
Public Module DeviceProperties

    ''' <summary>
    ''' Passes the identifier through
    ''' JalvaNoObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm
    ''' and calls Get_Properties_ByDeviceName with the result. Every other argument, ByRef ones
    ''' included, passes through unchanged, so the key and the change flag come back from the inner
    ''' call.
    ''' </summary>
    Public Sub Get_MainDevice_Properties_ByDeviceName(ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal JalvaNoObj As DorroLio.JalvaNo, ByVal PelveDex As VallaLin.SyneBex, _
        ByVal mylines As List(Of String), ByVal On_Line_mode As Boolean, ByRef SalvaFlagOut As Boolean, ByVal ReadStaticTableStartAddress As Boolean, ByVal ForceStaticTableRead As Boolean, _
        ByRef LocalDataSet As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal IN_DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByRef DeviceKeyWithOrWithoutMultiDeviceID As String)

        Dim IN_MainDeviceFileFullPathWithMultiDeviceIDIFRequired As String = JalvaNoObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(IN_DeviceFileFullPathWithMultiDeviceIDIFRequired)
        Get_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, JalvaNoObj, PelveDex, _
                mylines, _
                On_Line_mode, _
                SalvaFlagOut, ReadStaticTableStartAddress, ForceStaticTableRead, _
                LocalDataSet, _
                databaseIsEncrypted, _
                IN_MainDeviceFileFullPathWithMultiDeviceIDIFRequired, DeviceKeyWithOrWithoutMultiDeviceID)

    End Sub
    ''' <summary>
    ''' Builds a DeviceMapClass from LocalDataSet, filling in missing tables, columns and values
    ''' with defaults. It then stores the result in PelveDex.DevIDVAR under
    ''' DeviceKeyWithOrWithoutMultiDeviceID, and SalvaFlagOut reports whether the data set was
    ''' changed. Rows(0) of TabCan, CAN_Id, PrgProgrammerHeader and Microchip is read unchecked, and
    ''' CommunicationLineSettings must exist.
    ''' </summary>
    Public Sub Get_Properties_ByDeviceName(ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal JalvaNoObj As DorroLio.JalvaNo, ByVal PelveDex As VallaLin.SyneBex, _
                                       ByVal mylines As List(Of String), ByVal On_Line_mode As Boolean, ByRef SalvaFlagOut As Boolean, ByVal ReadStaticTableStartAddress As Boolean, ByVal ForceStaticTableRead As Boolean, _
                                       ByRef LocalDataSet As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal IN_DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByRef DeviceKeyWithOrWithoutMultiDeviceID As String)
        Dim ApplicationBaud As Integer, ApplicationDataBaud As Integer
        Dim ApplicationBaudLine As String = ""
        Dim KernelBaudLine As String = ""

        ' Only ever set to True, never back. It reaches the caller only through SalvaFlagOut at
        ' the very end.
        Dim HashCodeChangeForCommunicationParameters As Boolean = False

        Dim STRING_IN_DeviceFileFullPathWithMultiDeviceIDIFRequired As String = IN_DeviceFileFullPathWithMultiDeviceIDIFRequired
        Dim myDeviceMapClass As New DeviceMapClass
        myDeviceMapClass.SetDevice(STRING_IN_DeviceFileFullPathWithMultiDeviceIDIFRequired)
        ' The ByRef key is written before any data-set read, and it is the key later used for
        ' PelveDex.DevIDVAR.
        DeviceKeyWithOrWithoutMultiDeviceID = myDeviceMapClass.GetDeviceKeyWithOrWithoutMultiDeviceId
        Dim TmpMultiDeviceSpec As String = myDeviceMapClass.GetMultiDeviceSpec()


        myDeviceMapClass.StRequestedLocation = AddressS.Locations.NotDefined '0

        'definizione valori di riferimento per calcolo dinamico
        Dim AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC As Integer
        ' Val turns a non-numeric CanAdr into 0, and the base also stays 0 when TabCan or the
        ' column is missing. Only a base above 0 later supplies the ToEcu_App_CAN_Id default.
        If LocalDataSet.Tables.Contains("TabCan") AndAlso LocalDataSet.Tables("TabCan").Columns.Contains("CanAdr") Then
            AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC = CInt(Val(LocalDataSet.Tables("TabCan").Rows(0).Item("CanAdr")))
        End If

        If TmpMultiDeviceSpec <> "" Then
            If LocalDataSet.Tables.Contains("CAN_Id_List") Then
                ' The spec is lower-cased and its single quotes are doubled so it can sit inside
                ' the quoted Select filter. The match is on the text of ToEcu_App_CAN_Id, so the
                ' stored value must be in that same form.
                Dim SelectedRowArray() As System.Data.DataRow = LocalDataSet.Tables("CAN_Id_List").Select("ToEcu_App_CAN_Id = '" & TmpMultiDeviceSpec.ToLower.Replace("'", "''") & "'")
                ' Exactly one row must match. With no match or several, the spec is cleared and
                ' the four ids are read from CAN_Id row 0 further down instead.
                If SelectedRowArray.Length = 1 Then
                    myDeviceMapClass.AskBaseCANId_Application = LandaVik.StringModule.ValEsa(SelectedRowArray(0).Item("ToEcu_App_CAN_Id"))
                    myDeviceMapClass.AnswerBaseCANId_Application = LandaVik.StringModule.ValEsa(SelectedRowArray(0).Item("App_CAN_Id"))
                    If LocalDataSet.Tables("CAN_Id_List").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        myDeviceMapClass.AskBaseCANId_Kernel = LandaVik.StringModule.ValEsa(SelectedRowArray(0).Item("ToEcu_Kernel_CAN_Id"))
                        myDeviceMapClass.AnswerBaseCANId_Kernel = LandaVik.StringModule.ValEsa(SelectedRowArray(0).Item("Kernel_CAN_Id"))
                    Else
                        myDeviceMapClass.AskBaseCANId_Kernel = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id"))
                        myDeviceMapClass.AnswerBaseCANId_Kernel = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id"))
                    End If
                    ' VB "/" divides as floating point and CInt rounds to nearest, with ties going
                    ' to even. An ask id of 0x7A0 (1952) gives 244, and 0x7A1 (1953) also gives
                    ' 244.
                    AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC = CInt(myDeviceMapClass.AskBaseCANId_Application / 8)
                Else
                    TmpMultiDeviceSpec = "" 'errore mancata corrispondenza device
                End If
            Else
                TmpMultiDeviceSpec = "" 'errore mancata corrispondenza device
            End If
        End If


        Dim bitRate As Integer, dataBitRate As Integer, KernelBitRate As Integer, KernelDataBitRate As Integer

        'definizione CanLine se non esiste
        If DorroLio.ZenbeDor.VerificoEsistenzaCanlineSettings(LocalDataSet) = False Then
            HashCodeChangeForCommunicationParameters = True
        End If
        'definizione BitRate se non esistono
        Dim BitRateMancanteIDFisico As Boolean = False
        ' Carica_BitRate fills the bit rates, both line strings, both baud values and
        ' BitRateMancanteIDFisico through ByRef. A True in the last one counts as a change. The
        ' line and bit-rate states below are set True whatever it returns.
        JalvaNoObj.Carica_BitRate(MyRemotable32AgentInterfaceObj, LocalDataSet, bitRate, dataBitRate, KernelBitRate, KernelDataBitRate, ApplicationBaudLine, KernelBaudLine, ApplicationBaud, ApplicationDataBaud, BitRateMancanteIDFisico)
        If BitRateMancanteIDFisico Then HashCodeChangeForCommunicationParameters = True
        myDeviceMapClass.LineState_Application = True
        myDeviceMapClass.LIneState_Kernel = True

        myDeviceMapClass.BitRate_Application = bitRate
        myDeviceMapClass.DataBitRate_Application = dataBitRate
        myDeviceMapClass.BitRate_Kernel = KernelBitRate
        myDeviceMapClass.DataBitRate_Kernel = KernelDataBitRate
        myDeviceMapClass.BitRateState_Application = True
        myDeviceMapClass.BitRateState_Kernel = True

        myDeviceMapClass.LineString_Application = ApplicationBaudLine
        myDeviceMapClass.LineString_Kernel = KernelBaudLine

        ' A CAN_Id table created here has one empty row and no columns, so the Rows(0) reads below
        ' find a row. The columns are added later by the
        ' Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto calls.
        If LocalDataSet.Tables.Contains("CAN_Id") = False Then
            LocalDataSet.Tables.Add("CAN_Id")
            HashCodeChangeForCommunicationParameters = True
            Dim NewCAN_Id_Row As DataRow = LocalDataSet.Tables("CAN_Id").NewRow()
            LocalDataSet.Tables("CAN_Id").Rows.Add(NewCAN_Id_Row)
        End If

        'definisci Kernel_CAN_Id in base a kernellid
        Dim KernelCanId As String = "0x7a0"
        If AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC > 0 Then
            ' A False return from the check counts as a change. The default is the base times 8 in
            ' hex, so a base of 244 gives "0x7A0".
            If Not Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "ToEcu_App_CAN_Id", 10, "0x" + Hex(AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC * 8)) Then
                HashCodeChangeForCommunicationParameters = True
            End If
        Else
            If LocalDataSet.Tables.Contains("CAN_Id") AndAlso LocalDataSet.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                Dim value As String = Convert.ToString(LocalDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id"))
                'numerica, numerica senza segno, formato intero: 2020: DEC, 0x32: ESA, 0x7a1/8: BIN
                Dim toEcu_App_CAN_Id_IsBinary As Boolean = False
                ' Otherwise the base is taken back from the stored ask id divided by 8 and
                ' rounded, so "0x7a0" gives 244.
                AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(value, toEcu_App_CAN_Id_IsBinary) / 8)
            End If
        End If
        Dim KernelBaseCANId_Filled_From_ApplicationKernelBaseCANId As Integer
        ' The kernel ask base is worked out only here. When the column already exists it stays 0,
        ' and the later ToEcu_Kernel_CAN_Id default becomes "0x0". Within this branch each later
        ' source overrides the earlier one: the base times 8, then CanAdrProg times 8, then
        ' KernelID plus 0x50.
        If LocalDataSet.Tables("CommunicationLineSettings").Columns.Contains("ToEcu_Kernel_CAN_Id") = False Then
            ' non necessita di verificare che il campo esista, in quanto è già stato tolto da IKLNAC
            KernelBaseCANId_Filled_From_ApplicationKernelBaseCANId = AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC * 8
            If LocalDataSet.Tables.Contains("TabCan") AndAlso LocalDataSet.Tables("TabCan").Columns.Contains("CanAdrProg") Then
                ' CanAdrProg 10 gives 80, which is written later as "0x50". After the rename to
                ' OLD_CanAdrProg, later calls on the same data set no longer find this source.
                KernelBaseCANId_Filled_From_ApplicationKernelBaseCANId = CInt(Val(LocalDataSet.Tables("TabCan").Rows(0).Item("CanAdrProg"))) * 8
                LocalDataSet.Tables("TabCan").Columns("CanAdrProg").ColumnName = "OLD_CanAdrProg"
            End If


            If LocalDataSet.Tables.Contains("PrgProgrammerHeader") Then
                If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    'se esiste il kernelid 
                    KernelBaseCANId_Filled_From_ApplicationKernelBaseCANId = CInt(Val(LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID"))) + &H50
                    ' The answer id is 0x7a0 plus KernelID, written in hex. KernelID 3 gives ask id
                    ' 0x53 and answer id "0x7A3"; KernelID 16 gives "0x7B0".
                    KernelCanId = "0x" & Hex(&H7A0 + CInt(Val(LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID"))))
                End If
            Else

                ' Without a PrgProgrammerHeader table the answer id depends only on the base: 10
                ' or 14 gives "0x7a1", and anything else gives "0x7a0". If the table exists but
                ' has no KernelID column, the id stays "0x7a0".
                If AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC = 10 OrElse AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC = 14 Then
                    KernelCanId = "0x7a1"
                Else
                    KernelCanId = "0x7a0"
                End If
            End If
        End If

        If LocalDataSet.Tables.Contains("PrgProgrammerHeader") Then

            ' The added Int32 KernelID column defaults to 0. When CAN_Id already has
            ' ToEcu_Kernel_CAN_Id, row 0 gets that id minus 0x50, which reverses the addition
            ' above, so "0x53" gives KernelID 3.
            If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") = False Then
                HashCodeChangeForCommunicationParameters = True
                Dim NewCol As System.Data.DataColumn = New DataColumn("KernelID", System.Type.GetType("System.Int32")) With {.DefaultValue = 0}
                LocalDataSet.Tables("PrgProgrammerHeader").Columns.Add(NewCol)
                If LocalDataSet.Tables.Contains("CAN_Id") AndAlso LocalDataSet.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                    LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID") = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id")) - &H50
                End If
            End If


            'verifica se esiste CALV ed eventualmente lo ricava dalla tabella MemoryMap
            If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") = False Then
                HashCodeChangeForCommunicationParameters = True
                Dim NewCol As System.Data.DataColumn = New DataColumn("EcuInfo", System.Type.GetType("System.String")) With {.DefaultValue = ""}
                LocalDataSet.Tables("PrgProgrammerHeader").Columns.Add(NewCol)
                Dim CALV As String = ""
                ' The first non-empty MemoryMap EcuInfo, in row order, fills the new column. With
                ' no table, no column or only empty values, the column gets "".
                If LocalDataSet.Tables.Contains("MemoryMap") AndAlso LocalDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
                    For Each row As DataRow In LocalDataSet.Tables("MemoryMap").Rows
                        Dim TmpCALV As String = LandaVik.StringModule.StringaNonNull(row, "EcuInfo")
                        If TmpCALV <> "" Then
                            CALV = TmpCALV
                            Exit For
                        End If
                    Next
                End If
                LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo") = CALV
            End If

            ' These four header values go into the map. PhysicalLayer and FrameDelay are not added
            ' when missing. Without the table, all four are zero or empty and NewKernel is False.
            myDeviceMapClass.KernelID = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID")
            myDeviceMapClass.ProtocolType = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("PhysicalLayer")
            myDeviceMapClass.FrameDelay = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay")
            myDeviceMapClass.EcuInfo = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")
            myDeviceMapClass.NewKernel = True
        Else
            myDeviceMapClass.KernelID = 0
            myDeviceMapClass.ProtocolType = 0
            myDeviceMapClass.FrameDelay = 0
            myDeviceMapClass.EcuInfo = ""
            myDeviceMapClass.NewKernel = False
        End If

        ' Each of these three checks adds a missing CAN_Id column with the given default, and each
        ' False return counts as a change. App_CAN_Id always defaults to "0x7a0", whatever the ask
        ' id is.
        If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "ToEcu_Kernel_CAN_Id", 10, "0x" + Hex(KernelBaseCANId_Filled_From_ApplicationKernelBaseCANId)) = False Then
            HashCodeChangeForCommunicationParameters = True
        End If
        If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "App_CAN_Id", 10, "0x7a0") = False Then
            HashCodeChangeForCommunicationParameters = True
        End If

        If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "Kernel_CAN_Id", 10, KernelCanId) = False Then
            HashCodeChangeForCommunicationParameters = True
        End If

        Dim TemplateAggiornato As Boolean = False
        DorroLio.ZenbeDor.AggiungiCampiIdEsteso(LocalDataSet, TemplateAggiornato)
        If TemplateAggiornato Then HashCodeChangeForCommunicationParameters = True


        ' Reset so that the check below reflects only what AssegnaFlagIDEsteso reports through the
        ' shared ByRef variable.
        TemplateAggiornato = False
        DorroLio.ZenbeDor.AssegnaFlagIDEsteso(LocalDataSet, myDeviceMapClass, ApplicationBaudLine, KernelBaudLine, TemplateAggiornato)
        If TemplateAggiornato Then HashCodeChangeForCommunicationParameters = True

        myDeviceMapClass.App_Extended_CAN_Id_Flag = LocalDataSet.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag")
        myDeviceMapClass.Kernel_Extended_CAN_Id_Flag = LocalDataSet.Tables("CAN_Id").Rows(0).Item("Kernel_Extended_CAN_Id_Flag")

        ' Without a single multi-device match, the four ids come from CAN_Id row 0, whose columns
        ' the checks above make sure exist. ValEsa reads the stored hex text.
        If TmpMultiDeviceSpec = "" Then
            myDeviceMapClass.AskBaseCANId_Application = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id"))
            myDeviceMapClass.AnswerBaseCANId_Application = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("App_CAN_Id"))
            myDeviceMapClass.AskBaseCANId_Kernel = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id"))
            myDeviceMapClass.AnswerBaseCANId_Kernel = LandaVik.StringModule.ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id"))
        End If

        ' Runs only after all four ids and both extended flags are already in the map.
        DorroLio.ZenbeDor.EstrapolaDatiDaIdEsteso(myDeviceMapClass)

        ' On the IDEFI line type the ask ids are copied as they are. Any exception during an
        ' assignment sets that value to 0.
        If myDeviceMapClass.LineString_Application = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.IDEFI) Then
            Try
                myDeviceMapClass.AskBaseCANId_Application_IDEFI = myDeviceMapClass.AskBaseCANId_Application
            Catch ex As Exception
                myDeviceMapClass.AskBaseCANId_Application_IDEFI = 0
            End Try
            Try
                myDeviceMapClass.AskBaseCANId_Kernel_IDEFI = myDeviceMapClass.AskBaseCANId_Kernel
            Catch ex As Exception
                myDeviceMapClass.AskBaseCANId_Kernel_IDEFI = 0
            End Try
        Else
            ' For other line types, each ask id is divided by 8, rounded, and set to 0 if above
            ' 255. For example, 0x7A0 gives 244, while 0x900 (2304) gives 288 and so becomes 0.
            myDeviceMapClass.AskBaseCANId_Application_IDEFI = CInt(myDeviceMapClass.AskBaseCANId_Application / 8)
            myDeviceMapClass.AskBaseCANId_Kernel_IDEFI = CInt(myDeviceMapClass.AskBaseCANId_Kernel / 8)
            If myDeviceMapClass.AskBaseCANId_Application_IDEFI > 255 Then
                myDeviceMapClass.AskBaseCANId_Application_IDEFI = 0
            End If
            If myDeviceMapClass.AskBaseCANId_Kernel_IDEFI > 255 Then
                myDeviceMapClass.AskBaseCANId_Kernel_IDEFI = 0
            End If
        End If
        If AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC <> myDeviceMapClass.AskBaseCANId_Application_IDEFI Then
            AskBaseCANId_ApplicationANDKernel_DYNAMIC_TO_IKLNAC = myDeviceMapClass.AskBaseCANId_Application_IDEFI
        End If

        ' A False from Verifica_LSBMSB counts as a change. Microchip row 0 is then read for both
        ' byte-order fields.
        If DorroLio.ZenbeDor.Verifica_LSBMSB(LocalDataSet) = False Then
            HashCodeChangeForCommunicationParameters = True
        End If
        myDeviceMapClass.LSBMSB = LocalDataSet.Tables("Microchip").Rows(0).Item("MC_LSBMSB")
        myDeviceMapClass.ForceTSAddressToMSBLSB = LocalDataSet.Tables("Microchip").Rows(0).Item("MC_ForceTSAddressToMSBLSB")

        JalvaNoObj.DefineSourceRelatedParameters(LocalDataSet, databaseIsEncrypted, myDeviceMapClass)

        ' A new key stores this map instance itself, not a clone, and resets its static-table
        ' start address.
        If Not PelveDex.DevIDVAR.ContainsKey(DeviceKeyWithOrWithoutMultiDeviceID) Then

            PelveDex.DevIDVAR.Add(DeviceKeyWithOrWithoutMultiDeviceID, myDeviceMapClass)
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Initialize()
        ElseIf PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).BitRate_Application <> myDeviceMapClass.BitRate_Application Or _
        PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).LineString_Application <> myDeviceMapClass.LineString_Application Or _
        PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).AskBaseCANId_Application_IDEFI <> myDeviceMapClass.AskBaseCANId_Application_IDEFI Or _
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).AnswerBaseCANId_Application <> myDeviceMapClass.AnswerBaseCANId_Application Or _
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).Extended_CAN_Id_MS18BITS_Application <> myDeviceMapClass.Extended_CAN_Id_MS18BITS_Application Then
            ' A difference in any of the five application values replaces the entry with a clone
            ' and drops the cached start address. Kernel values are not compared, so a kernel-only
            ' change falls through to the next branches.
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID) = myDeviceMapClass.Clone
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Initialize()
        ElseIf PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.IsOK Then
            ' With equal settings and a valid cached address, the address is cloned out before the
            ' entry is replaced, then cloned back in, so the new entry keeps it without sharing
            ' the object.
            Dim TmpTabstart As GallaNor.AddressS = PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Clone
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID) = myDeviceMapClass.Clone
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress = TmpTabstart.Clone
        Else
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID) = myDeviceMapClass.Clone
            PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Initialize()

        End If

        If On_Line_mode Then
            If ReadStaticTableStartAddress Then
                ' In on-line mode and when requested, a start address is read through PelveDex
                ' with ForceStaticTableRead passed on. It is stored only if IsOK; otherwise the
                ' address set above stays.
                Dim templocation As AddressS = PelveDex.SCO_get_indirizzo_inizio_tab_statica(On_Line_mode, DeviceKeyWithOrWithoutMultiDeviceID, ForceStaticTableRead, True)
                If templocation.IsOK Then
                    PelveDex.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress = templocation
                End If
            End If
        End If
        ' Written only here, so an exception earlier leaves the caller's variable unchanged.
        SalvaFlagOut = HashCodeChangeForCommunicationParameters


    End Sub

End Module
End Namespace
