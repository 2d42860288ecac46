' Reads live ECU channel data through a remote communication agent and turns it into text for the
' user interface: the selected channel's address, size and value for the channel bar, a template
' filled with the values of the channels it names in v(...) items, and a pass over the whole
' Channels table that brings stored byte sizes in line with what the agent reports. Each public
' routine follows the same sequence: connect to the communication server, initialize the device
' from the active device's map entry, read, then disconnect. FormatChannelValues hands each named
' channel to GetChannelInfoFromAddress, which finds the row by name or table index and decodes the
' bytes read. All state is shared: the agent object, the active device with its dataset, and the
' forms reached through ControlRegistry.
Imports GallaNor
Imports LandaVik
Imports ECTDbClassLibrary
Imports IxdeLio
Imports DeviceContext
Imports DeviceCalibration
Imports DeviceEditorControlRegistry

Namespace EcuDeviceSync
Module DeviceChannelSync

    ''' <summary>
    ''' Fills items 50, 51 and 52 of ChannelsBar with the address, byte count and display string of
    ''' the channel currently selected in the calibration importer, or "#" in all three when the
    ''' read fails. Gains and offsets come from the CanDati text boxes through Val, so text that is
    ''' not a number counts as 0.
    ''' </summary>
    Public Sub RefreshChannelBar()
        ' With no agent object, or when the connection is refused, the routine returns without
        ' touching the bar.
        If Generico.SharedVars.MyRemotable32AgentInterfaceObj IsNot Nothing Then
            If Generico.SharedVars.MyRemotable32AgentInterfaceObj.ConnectToCommunicationServer(Generico.extern_debugfile_parameter) = True Then
                Dim currdev As DeviceMapClass = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId)
                ' A failed InitializeDevice skips the read, but the disconnect below still runs
                ' because the connection is already open.
                If Generico.SharedVars.MyRemotable32AgentInterfaceObj.InitializeDevice(currdev.GetDeviceFileFullRealPathWithOUTMultiDeviceID, currdev.BitRate_Application, currdev.DataBitRate_Application, currdev.LineString_Application, currdev.BitRate_Kernel, currdev.DataBitRate_Kernel, currdev.LineString_Kernel, currdev.KernelID, currdev.ProtocolType, currdev.FrameDelay, currdev.EcuInfo, currdev.NewKernel, currdev.App_Extended_CAN_Id_Flag, currdev.Kernel_Extended_CAN_Id_Flag, currdev.AskBaseCANId_Application, currdev.AskBaseCANId_Kernel, currdev.AnswerBaseCANId_Application, currdev.AnswerBaseCANId_Kernel, currdev.AskBaseCANId_Application_IDEFI, currdev.AskBaseCANId_Kernel_IDEFI, currdev.Extended_CAN_Id_MS18BITS_Application, currdev.Extended_CAN_Id_MS18BITS_Kernel_ToECU, currdev.Extended_CAN_Id_MS18BITS_Kernel_ToPC, currdev.LSBMSB, currdev.ForceTSAddressToMSBLSB, currdev.ElfOriented, currdev.AddressMapLocation, currdev.SourceName, currdev.SourceIDName, currdev.SourceIDSize, currdev.SourceIDValue, currdev.SourceIDAddress) = True Then
                    Dim CN0000R As DataRow = CalibrationImporter.GetCurrentChannelRow()
                    ' Leaving early here bypasses the disconnect at the end of the routine, so the
                    ' connection is closed before Exit Sub.
                    If CN0000R Is Nothing Then
                        Generico.SharedVars.MyRemotable32AgentInterfaceObj.DisconnectFromCommunicationServer()
                        Exit Sub
                    End If
                    ' Address, Index and NByte are handed to ReadChannelData, and the bar shows
                    ' Address and NByte as they stand after the call.
                    Dim Address As String = CStr(CN0000R.Item("Address"))
                    Dim Index As Integer = 0
                    Dim NByte As Integer = CInt(CN0000R.Item("NByte"))
                    Dim dest_string As String = ""
                    Dim dest_value_buffer(-1) As Byte
                    ' The representation index is multiplied by 256 so that it sits in the high
                    ' byte, the same layout GetChannelInfoFromAddress unpacks from the Type
                    ' column; index 2 is passed as 512.
                    Dim ris As Boolean = Generico.SharedVars.MyRemotable32AgentInterfaceObj.ReadChannelData(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId, ActiveDevice.CurrentDevice.ElfOriented, CInt(CN0000R.Item("TabAdr")),
                                                                                        CalibrationImporter.IsCurrentChannelFloat(),
                                                                                        CalibrationImporter.IsCurrentChannelSigned(),
                                                                                        ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(CN0000R, "Type") * 256, CStr(CN0000R.Item("Format")),
                                                                                        Val(ControlRegistry.GetChannels().CanDatiG1.Text), Val(ControlRegistry.GetChannels().CanDatiO1.Text),
                                                                                        Val(ControlRegistry.GetChannels().CanDatiG2.Text), Val(ControlRegistry.GetChannels().CanDatiO2.Text),
                                                                                        Address, Index, NByte, dest_string, dest_value_buffer)
                    If ris = True Then
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(50, Nothing, Address, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(51, Nothing, Convert.ToString(NByte), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(52, Nothing, dest_string, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    Else
                        ' "#" marks all three items as unreadable rather than leaving values from
                        ' an earlier channel on display.
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(50, Nothing, "#", Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(51, Nothing, "#", Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(52, Nothing, "#", Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    End If
                End If
                ' Runs once for every successful connect, whether or not the device initialized.
                Generico.SharedVars.MyRemotable32AgentInterfaceObj.DisconnectFromCommunicationServer()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expression is split on commas: item 0 is the format template and each later item names a
    ''' channel in v(...). With "fmt,v(12),v(Temp)" the split gives three items, so two channels are
    ''' resolved and the list box gets one line for each.
    ''' </summary>
    Public Sub FormatChannelValues(ByVal Expression As String, ByVal MTB As System.Windows.Forms.TextBox, ByVal ChannelListBox As System.Windows.Forms.ListBox)
        ' Both outputs are cleared first so that nothing from an earlier call is left behind, even
        ' when the routine exits early.
        ChannelListBox.Items.Clear()
        MTB.Clear()
        Dim arrMixedExpression() As String = Split(Expression, ",")
        ' Fewer than two items means there is no channel argument; an empty Expression still
        ' splits into one item and ends here.
        If arrMixedExpression.Length < 2 Then
            MTB.Text = ""
            Exit Sub
        End If
        If Generico.SharedVars.MyRemotable32AgentInterfaceObj IsNot Nothing Then
            If Generico.SharedVars.MyRemotable32AgentInterfaceObj.ConnectToCommunicationServer(Generico.extern_debugfile_parameter) = True Then
                Dim currdev As DeviceMapClass = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId)
                If Generico.SharedVars.MyRemotable32AgentInterfaceObj.InitializeDevice(currdev.GetDeviceFileFullRealPathWithOUTMultiDeviceID, currdev.BitRate_Application, currdev.DataBitRate_Application, currdev.LineString_Application, currdev.BitRate_Kernel, currdev.DataBitRate_Kernel, currdev.LineString_Kernel, currdev.KernelID, currdev.ProtocolType, currdev.FrameDelay, currdev.EcuInfo, currdev.NewKernel, currdev.App_Extended_CAN_Id_Flag, currdev.Kernel_Extended_CAN_Id_Flag, currdev.AskBaseCANId_Application, currdev.AskBaseCANId_Kernel, currdev.AnswerBaseCANId_Application, currdev.AnswerBaseCANId_Kernel, currdev.AskBaseCANId_Application_IDEFI, currdev.AskBaseCANId_Kernel_IDEFI, currdev.Extended_CAN_Id_MS18BITS_Application, currdev.Extended_CAN_Id_MS18BITS_Kernel_ToECU, currdev.Extended_CAN_Id_MS18BITS_Kernel_ToPC, currdev.LSBMSB, currdev.ForceTSAddressToMSBLSB, currdev.ElfOriented, currdev.AddressMapLocation, currdev.SourceName, currdev.SourceIDName, currdev.SourceIDSize, currdev.SourceIDValue, currdev.SourceIDAddress) = True Then
                    ' Dim x(n - 2) makes n - 1 slots, one per channel item, so the item at kk is
                    ' stored at kk - 1.
                    Dim ch_address(arrMixedExpression.Length - 2) As String
                    Dim ch_hex_string(arrMixedExpression.Length - 2) As String
                    Dim ch_value(arrMixedExpression.Length - 2) As String
                    Dim ch_bin_string(arrMixedExpression.Length - 2) As String
                    Dim kk As Integer
                    For kk = 1 To UBound(arrMixedExpression)
                        Dim Singletemp As String = arrMixedExpression(kk)
                        Dim ris As String = ""
                        ch_address(kk - 1) = Singletemp 'a sto punto pongo il nome simbolico come rissultato della interpetazione, se il canale non fosse trovato
                        Dim StartFieldPosition As Integer
                        Dim EndFieldPosition As Integer
                        ' Takes the text between "v(" and ")", ignoring case. An item with no such
                        ' wrapper, or an empty one, leaves ris empty and takes the else branch,
                        ' where hex, value and binary slots are blank and the address slot keeps
                        ' the raw item.
                        EstrapolaStringaFraDelimitatori(1, Singletemp, "v(", ")", ris, StartFieldPosition, EndFieldPosition, StringComparison.OrdinalIgnoreCase)
                        If ris <> "" Then
                            Dim ris_as_found As Boolean = False
                            Dim ris_as_hex_string As String = ""
                            Dim ris_as_value As String = ""
                            Dim ris_as_bin_string As String = ""
                            ' ris_as_found is preset to False just above because
                            ' GetChannelInfoFromAddress does not write it when no row is found or
                            ' the address is not resolved.
                            GetChannelInfoFromAddress(ris, ris_as_found, ris_as_hex_string, ris_as_value, ris_as_bin_string)
                            Dim str() As String = {ris}
                            ' Each v(...) item adds one list line, built from message MSG80 when a
                            ' row was found and MSG81 otherwise, with the channel reference as its
                            ' argument; items without v(...) add no line.
                            If ris_as_found Then
                                ChannelListBox.Items.Add(ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "MsgBox", "MSG80", str))
                            Else
                                ChannelListBox.Items.Add(ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "MsgBox", "MSG81", str))
                            End If
                            ch_hex_string(kk - 1) = ris_as_hex_string
                            ch_value(kk - 1) = ris_as_value
                            ch_bin_string(kk - 1) = ris_as_bin_string
                        Else
                            ch_hex_string(kk - 1) = ""
                            ch_value(kk - 1) = ""
                            ch_bin_string(kk - 1) = ""
                        End If
                    Next
                    Dim sc As New Stringclass
                    ' The four parallel arrays go to Sprintf together with the template; since MTB
                    ' was cleared above, the text begins with a line break.
                    MTB.Text = MTB.Text & vbCrLf & sc.Sprintf(arrMixedExpression(0), ch_address, ch_hex_string, ch_value, ch_bin_string)
                End If
                ' Closes the connection whether or not the device initialized.
                Generico.SharedVars.MyRemotable32AgentInterfaceObj.DisconnectFromCommunicationServer()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a channel reference to a Channels row, reads it through the agent and returns hex,
    ''' formatted value and a second rendering of the raw bytes. All three strings start empty;
    ''' ris_as_found is written only when a row is found or a read fails, so callers must preset it.
    ''' </summary>
    Private Sub GetChannelInfoFromAddress(ByVal Address As String, ByRef ris_as_found As Boolean, ByRef ris_as_hex_string As String, ByRef ris_as_value As String, ByRef ris_as_bin_string As String)
        ris_as_hex_string = ""
        ris_as_value = ""
        ris_as_bin_string = ""
        Dim AddressResolved As Boolean = False
        Dim fattore_moltiplicativo As Integer = 0
        Dim str_address_adapted As String = Address
        ' Asterisks are removed before any lookup, so "*RPM" is searched as "RPM".
        If str_address_adapted.Contains("*") Then
            str_address_adapted = str_address_adapted.Replace("*", "")
        End If
        Dim RowsFound() As DataRow = Nothing
        ' On ELF-oriented devices, text that is not numeric is a factory name, matched only
        ' against validated rows with a non-empty address; single quotes are doubled so the name
        ' cannot break the Select filter.
        If ActiveDevice.CurrentDevice.ElfOriented Then
            If Not IsNumeric(str_address_adapted) Then 'Check by name
                Dim ChannelsTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
                RowsFound = ChannelsTable.Select("(FactoryName = '" & str_address_adapted.Replace("'", "''") & "') AND (Address <> '') AND (Validated=true)")
                CommonModuleAC.RiduciRigheInBaseACase2(RowsFound, "FactoryName", str_address_adapted, True, ActiveDevice.CurrentDevice.ElfOriented)
                ' Only one row left after RiduciRigheInBaseACase2 counts as resolved; none or
                ' several leave the reference unresolved.
                If RowsFound.Length = 1 Then
                    AddressResolved = True
                Else
                    RowsFound = Nothing
                End If
            Else 'Check by address
                ' A numeric reference on an ELF device is used directly as the index for
                ' ReadChannelData. No row is looked up, so the read runs with the defaults set
                ' below: representation 0, NByte 0, format "0.########", unsigned.
                Try
                    fattore_moltiplicativo = Convert.ToInt32(str_address_adapted)
                    AddressResolved = True
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
            End If
        Else
            ' On other devices the reference is always a TabAdr value; text that is not a number
            ' makes the filter or conversion throw, which is logged and leaves the reference
            ' unresolved.
            Dim ChannelsTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            Try
                RowsFound = ChannelsTable.Select("TabAdr=" & str_address_adapted)
                fattore_moltiplicativo = Convert.ToInt32(str_address_adapted)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrintError(ex.Message)
            End Try
            If RowsFound IsNot Nothing Then
                ' Zero or duplicate TabAdr matches are both treated as not found.
                If RowsFound.Length = 1 Then
                    AddressResolved = True
                Else
                    RowsFound = Nothing
                End If
            End If
        End If
        ' These defaults are what ReadChannelData receives when an ELF address was given as a
        ' number and no row supplies real values.
        Dim repn As Integer
        Dim str_address As String = ""
        Dim NByte As Integer = 0
        Dim _NByteSingleValue As Integer = 0
        Dim elfVarType As Byte = 0
        Dim issigned As Boolean = False
        Dim scaler As New ScaleConverter
        Dim format As String = "0.########"
        If RowsFound IsNot Nothing Then
            If RowsFound.Length > 0 Then
                ris_as_found = True
                str_address = CStr(RowsFound(0).Item("Address"))
                NByte = CInt(RowsFound(0).Item("NByte"))
                _NByteSingleValue = CInt(RowsFound(0).Item("NByteSingleValue"))
                ' Type packs the representation in bits 8 to 15: a Type of 1281 gives 1281 \ 256 =
                ' 5, and 5 And 255 = 5, which later selects the 1280 case.
                repn = (CInt(Val(RowsFound(0).Item("Type"))) \ 256) And 255
                EvneZa.GetScalingParameters(RowsFound(0), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings"), "Channel_ScalingID", scaler)
                format = CStr(RowsFound(0).Item("Format"))
                ' ELFVarType is optional in the dataset; without the column the channel is treated
                ' as not float.
                If RowsFound(0).Table.Columns.Contains("ELFVarType") Then
                    elfVarType = CByte(RowsFound(0).Item("ELFVarType"))
                Else
                    elfVarType = 0
                End If
                issigned = CBool(RowsFound(0).Item("Signed"))
            End If
        End If
        If AddressResolved Then
            Dim dest_string As String = ""
            Dim dest_value_buffer(-1) As Byte
            Dim DatoFloatFuoriScalaLEGGilmitato_Flag As Boolean
            ' elfVarType 3 is passed as the float flag; gains and offsets come from the scaling
            ' row loaded into scaler.
            Dim ris As Boolean = Generico.SharedVars.MyRemotable32AgentInterfaceObj.ReadChannelData(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId, ActiveDevice.CurrentDevice.ElfOriented, fattore_moltiplicativo, elfVarType = 3, issigned, repn * 256, format, scaler.G1, scaler.O1, scaler.G2, scaler.O2, str_address, _NByteSingleValue, NByte, dest_string, dest_value_buffer)
            If ris = True Then
                ' The binary-style output is taken from the hex in stored byte order before any
                ' case below rewrites the hex string.
                ris_as_hex_string = FromOneBasedByteArrayToPureHexStringWithout0X(NByte, False, dest_value_buffer)
                ris_as_bin_string = STRING_FROM_HEX(ris_as_hex_string, NByte)
                ' Representation 1280 honours the device's LSBMSB byte order, 512 keeps the stored
                ' order, 768 shows the bits of the value, 1024 shows the bytes as text, and
                ' everything else is decoded as a scaled number.
                Select Case repn * 256
                    Case 1280   'UNSIGNED BYTE OR HEXADECIMALI BINARI
                        ris_as_hex_string = FromOneBasedByteArrayToPureHexStringWithout0X(NByte, ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, dest_value_buffer)
                        ris_as_hex_string = "0x" & ris_as_hex_string
                        ris_as_value = ris_as_hex_string
                    Case 512    'UNSIGNED BYTE OR HEXADECIMALI BINARI
                        ris_as_hex_string = FromOneBasedByteArrayToPureHexStringWithout0X(NByte, False, dest_value_buffer)
                        ris_as_hex_string = "0x" & ris_as_hex_string
                        ris_as_value = ris_as_hex_string
                    Case 768    'UNSIGNED BYTE OR HEXADECIMALI BINARI
                        ris_as_hex_string = FromOneBasedByteArrayToPureHexStringWithout0X(NByte, False, dest_value_buffer)
                        ris_as_value = BIN_FROM_HEX(ris_as_hex_string)
                        ris_as_hex_string = "0x" & ris_as_hex_string
                    Case 1024   'STRINGA
                        ris_as_hex_string = FromOneBasedByteArrayToPureHexStringWithout0X(NByte, False, dest_value_buffer)
                        ris_as_value = STRING_FROM_HEX(ris_as_hex_string, NByte)
                        ris_as_hex_string = "0x" & ris_as_hex_string
                    Case Else
                        ' Float channels are decoded only for 4- or 8-byte sizes; any other size
                        ' becomes 0 before scaling. CSng narrows an 8-byte value to single
                        ' precision before it is scaled.
                        If elfVarType = 3 Then
                            Dim v_ As Double
                            Select Case NByte
                                Case 4, 8
                                    v_ = GeneralReadFloatDataFromBuffer(dest_value_buffer, NByte, ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, DatoFloatFuoriScalaLEGGilmitato_Flag)
                                Case Else
                                    v_ = 0
                            End Select
                            Dim v_scaled As Double = scaler.IngOrigToScaledIng_X_Single(CSng(v_))
                            ris_as_value = VB6_Formatxx(v_scaled, format)
                            ris_as_hex_string = "0x" & FromOneBasedByteArrayToPureHexStringWithout0X(NByte, False, dest_value_buffer)
                        Else
                            ' Integer channels are read in device byte order and parsed as
                            ' unsigned hex; a string that does not parse is logged and counts as
                            ' 0.
                            ris_as_hex_string = FromOneBasedByteArrayToPureHexStringWithout0X(NByte, ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, dest_value_buffer)
                            Dim v As ULong = 0
                            Try
                                v = CULng("&h" & ris_as_hex_string)
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrintError(ex.Message)
                                v = 0
                            End Try
                            ' The third argument is true only for representation index 1, so that
                            ' index is scaled differently from the others.
                            Dim temp As Double = scaler.BintoingDouble_X(v, NByte, repn = 1)
                            ris_as_value = VB6_Formatxx(temp, format)
                            ris_as_hex_string = "0x" & ris_as_hex_string
                        End If
                End Select
            Else
                ' After a failed read the hex string is still empty, so both hex and value come
                ' out as "0x".
                ris_as_found = False
                ris_as_hex_string = "0x" & ris_as_hex_string
                ris_as_value = ris_as_hex_string
                ris_as_bin_string = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the device's static table and, when it is in use, reads every Channels row from the
    ''' device to correct its NByte and NByteSingleValue, then recalculates the row's limits. The
    ''' device is marked changed and the view refreshed only when at least one value differs.
    ''' </summary>
    Public Sub UpdateLoggerChannelSizes()
        If Generico.SharedVars.MyRemotable32AgentInterfaceObj IsNot Nothing Then
            If Generico.SharedVars.MyRemotable32AgentInterfaceObj.ConnectToCommunicationServer(Generico.extern_debugfile_parameter) = True Then
                Dim currdev As DeviceMapClass = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId)
                If Generico.SharedVars.MyRemotable32AgentInterfaceObj.InitializeDevice(currdev.GetDeviceFileFullRealPathWithOUTMultiDeviceID, currdev.BitRate_Application, currdev.DataBitRate_Application, currdev.LineString_Application, currdev.BitRate_Kernel, currdev.DataBitRate_Kernel, currdev.LineString_Kernel, currdev.KernelID, currdev.ProtocolType, currdev.FrameDelay, currdev.EcuInfo, currdev.NewKernel, currdev.App_Extended_CAN_Id_Flag, currdev.Kernel_Extended_CAN_Id_Flag, currdev.AskBaseCANId_Application, currdev.AskBaseCANId_Kernel, currdev.AnswerBaseCANId_Application, currdev.AnswerBaseCANId_Kernel, currdev.AskBaseCANId_Application_IDEFI, currdev.AskBaseCANId_Kernel_IDEFI, currdev.Extended_CAN_Id_MS18BITS_Application, currdev.Extended_CAN_Id_MS18BITS_Kernel_ToECU, currdev.Extended_CAN_Id_MS18BITS_Kernel_ToPC, currdev.LSBMSB, currdev.ForceTSAddressToMSBLSB, currdev.ElfOriented, currdev.AddressMapLocation, currdev.SourceName, currdev.SourceIDName, currdev.SourceIDSize, currdev.SourceIDValue, currdev.SourceIDAddress) = True Then
                    Dim IsStaticTableUsed As Boolean = False
                    Dim StaticStartAddress As Long = 0
                    ' When the static-table query fails, nothing happens beyond the disconnect
                    ' below.
                    If Generico.SharedVars.MyRemotable32AgentInterfaceObj.GetStaticTableStartAddress(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId, IsStaticTableUsed, StaticStartAddress) = True Then
                        If IsStaticTableUsed = False Then
                            Dim Args() As String = {ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId}
                            ' With no static table in use the user sees message 999, with the
                            ' device key as its argument, and no row is read.
                            Dim DlgResult As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 999, Args)
                        Else
                            ' Checked once, outside the loop, because the column set is the same
                            ' for every row.
                            Dim LoggerNBytesColumnExists As Boolean = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("LoggerNBytes")
                            Dim Modified As Boolean = False
                            For i As Integer = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows.Count - 1
                                Dim r As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(i)
                                Dim dest_string As String = ""
                                Dim sIndex As Integer = 0
                                Dim NBtye As Integer = 0
                                Dim DatoString As String = ""
                                Dim dest_value_bytes() As Byte = {}
                                ' The row's position i is used as the table index, so each row is
                                ' read from the device entry with that same position. The
                                ' representation is fixed at 512 and the format is fixed, because
                                ' only the returned size is used here.
                                Dim ris As Boolean = Generico.SharedVars.MyRemotable32AgentInterfaceObj.ReadChannelData(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId, ActiveDevice.CurrentDevice.ElfOriented,
                                                                                                    i, False, False, 512, "#0.0", 1.0, 0.0, 0.0, 1.0, dest_string,
                                                                                                    sIndex, NBtye, DatoString, dest_value_bytes)
                                If ris = True Then
                                    ' The device's answer wins: the stored NByte is overwritten
                                    ' whenever it differs.
                                    If CInt(r.Item("NByte")) <> NBtye Then
                                        Modified = True
                                        r.Item("NByte") = NBtye
                                    End If
                                    ' Sizes 1, 2, 4 and 8 are single values whose unit is the
                                    ' whole size, except when Type is exactly 1024, where the unit
                                    ' is one byte; every other size is stored with a unit of 1.
                                    ' NByte 4 with Type 0 gives 4, with Type 1024 gives 1, and
                                    ' NByte 6 gives 1.
                                    Select Case NBtye
                                        Case 1, 2, 4, 8
                                            Dim extra As Integer
                                            If CInt(r.Item("Type")) = 1024 Then
                                                extra = 1
                                            Else
                                                extra = NBtye
                                            End If
                                            If CInt(r.Item("NByteSingleValue")) <> extra Then
                                                Modified = True
                                                r.Item("NByteSingleValue") = extra
                                            End If
                                        Case Else
                                            If CInt(r.Item("NByteSingleValue")) <> 1 Then
                                                Modified = True
                                                r.Item("NByteSingleValue") = 1
                                            End If
                                    End Select
                                    If LoggerNBytesColumnExists Then
                                        ActiveDevice.CurrentDevice.ControlloLoggerNBytes(r, Modified)
                                    End If
                                End If
                                ' Limits are recalculated for every row, even when its read failed
                                ' or nothing changed.
                                ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(ActiveDevice.CurrentDevice.ElfOriented, r, ActiveDevice.CurrentDevice.DeviceDataSet, False)
                            Next
                            ' The change flag and refresh run once after the loop rather than once
                            ' per row.
                            If Modified = True Then
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                CalibrationImporter.DoNothing()
                                CalibrationImporter.UpdateChangeFlagAndRefresh()
                            End If
                        End If
                    End If
                End If
                ' Closes the connection whether or not the device initialized or the static table
                ' was available.
                Generico.SharedVars.MyRemotable32AgentInterfaceObj.DisconnectFromCommunicationServer()
            End If
        End If
    End Sub

End Module
End Namespace
