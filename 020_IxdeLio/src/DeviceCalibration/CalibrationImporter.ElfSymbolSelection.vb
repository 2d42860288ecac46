' Lists, picks and stores the ELF symbol that holds the device ID string, and lets the user pick
' one of the symbols the device already uses. The device editor's CAN ID grid is also filled here.
' SelectElfVariable loads the ELF when needed and lists its variables. It either matches the
' stored ID name directly or shows a modal list; the resolved name, address and size then go
' through StoreElfSymbolInfo into the first row of the ELFData table. ShowUsedSymbolsDialog does
' the same modal-list routine over the device's used-symbol container, and GetUsedInTabTitle
' labels each entry. All of this state is read from and written to ActiveDevice.CurrentDevice and
' Generico.
Imports DeviceContext
Imports DeviceEditorHost
Imports ECTDbClassLibrary
Imports IxdeLio
Imports GallaNor
Imports LandaVik
Imports IxneLor

Namespace DeviceCalibration
    Partial Module CalibrationImporter

        ''' <summary>
        ''' Rebuilds the ID grid from the CAN_Id_List table, one grid row per table row, and shows
        ''' the layout only when that table exists.
        ''' </summary>
        Public Sub LoadCanIdList()

            EditorStartup.CurrentDescriptor.IDListLayout.Visible = ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CAN_Id_List")

            ' The grid is cleared even when the table is missing, so repeated calls never
            ' duplicate rows and a device without CAN IDs shows an empty grid.
            EditorStartup.CurrentDescriptor.IDGrid.Rows.Clear()
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CAN_Id_List") Then
                With ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List")
                    For Each Com As DataRow In .Rows
                        Dim Valore As String = Com("ToEcu_App_CAN_Id")
                        ' VB "/" gives a Double, and assigning it to an Integer rounds to nearest
                        ' with ties to even. For example, a parsed value of 1600 gives 200, shown
                        ' as "200 (0xC8)", and 1604 (200.5) also gives 200.
                        Dim Decimale As Integer = StringModule.ValTollerante_BinEsaDecSeparatori(Valore, False) / 8
                        Dim RiativoHex As String = Decimale & " (0x" & Hex(Decimale) & ")"
                        Dim NewRow As Integer = EditorStartup.CurrentDescriptor.IDGrid.Rows.Add(1)
                        EditorStartup.CurrentDescriptor.IDGrid.Rows.Item(NewRow).Cells("APP_ELVENO_ID").Value = RiativoHex
                        EditorStartup.CurrentDescriptor.IDGrid.Rows.Item(NewRow).Cells("APP_PC_ECU").Value = Com("ToEcu_App_CAN_Id") '"PC-ECU Info request" CAN ID
                        EditorStartup.CurrentDescriptor.IDGrid.Rows.Item(NewRow).Cells("APP_ECU_PC").Value = Com("App_CAN_Id") '"ECU-PC Info response" CAN ID
                        EditorStartup.CurrentDescriptor.IDGrid.Rows.Item(NewRow).Cells("KER_PC_ECU").Value = Com("ToEcu_Kernel_CAN_Id") '"PC-ECU Info request" CAN ID
                        EditorStartup.CurrentDescriptor.IDGrid.Rows.Item(NewRow).Cells("KER_ECU_PC").Value = Com("Kernel_CAN_Id") '"ECU-PC Info response" CAN ID
                    Next
                End With

            End If
            ' Removing is possible only while the grid holds at least one row, so an empty or
            ' missing table leaves the button disabled.
            EditorStartup.CurrentDescriptor.RemoveID.Enabled = EditorStartup.CurrentDescriptor.IDGrid.Rows.Count > 0
        End Sub

#Region "Procedure Private"

        ''' <summary>
        ''' Returns True when a symbol was stored or the user confirmed a choice. It returns False
        ''' when no ELF object exists, the ELF fails to load, or the dialog is cancelled. When
        ''' PrintVariables is True and a variable named like the stored ID name exists, the dialog
        ''' is skipped and that symbol is stored at once.
        ''' </summary>
        Public Function SelectElfVariable(ByVal NameOfElf As String, Optional ByVal PrintVariables As Boolean = False) As Boolean
            If Generico.elfo Is Nothing Then Return False
            Dim FrmBase = New IxneLor.FrmListaStringhePlain
            Carico_lingua_form(Generico.SharedVars.ApplicationMenu,
                               Generico.SharedVars.Extern_LinguaSel,
                               FrmBase,
                               "frmListaStringhePlain",
                               True)
            FrmBase.InizializzaRicerca(VoceDiDatabaseMenu(Generico.SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
            FrmBase.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_SYMBOL_ID", Nothing)

            Dim arrayElement As Integer
            Dim FullName As String = ""
            Dim ELFPath As String
            Dim ELFDate As DateTime
            ' An empty NameOfElf means the device's current ELF. Otherwise the path is built from
            ' the device base folder, e.g. "Main" gives "<base>\ELF\Main.ELF".
            If NameOfElf = "" Then
                ELFPath = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(ELFDate)
            Else
                ELFPath = ActiveDevice.CurrentDevice.PercorsoBaseDeviceCorrente + "\ELF\" + NameOfElf + ".ELF"
            End If
            ' The stored ID name, address and size come from row 0 of ELFData, so that table must
            ' hold at least one row. Val yields 0 for an empty field, which is then passed to the
            ' loader below.
            Dim IDName As String = StringModule.StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0), "ELFIDStringName")
            Dim IDStringAddress As ULong = Val(StringModule.StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0), "ELFIDStringAddress"))
            Dim IDStringSize As Integer = Val(StringModule.StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0), "ELFIDStringSize"))

            ' The ELF is loaded only once. After a successful load the variables are assigned into
            ' the device tables and the change flag is refreshed, before the list is built from
            ' the loaded data.
            If Not Generico.elfo.ElfIsLoaded Then
                Dim NewLoad As Boolean
                Dim Err As String = ""
                NewLoad = Generico.elfo.LoadElfForValidation(Generico.SharedVars.MyRemotable32AgentInterfaceObj,
                                                             Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag,
                                                             ELFPath,
                                                             ActiveDevice.CurrentDevice.GetExcludedPrefixesList,
                                                             ActiveDevice.CurrentDevice.GetUseIncludedAddressRangesList,
                                                             ActiveDevice.CurrentDevice.GetAddressRangesList(False),
                                                             ActiveDevice.CurrentDevice.Get_ArrayGroupingFlag(ActiveDevice.CurrentDevice.DeviceDataSet),
                                                             IDName,
                                                             IDStringSize,
                                                             Err,
                                                             CLng(IDStringAddress))
                ' On a failed load the form, which was already created, is disposed before
                ' returning.
                If Not NewLoad Then
                    FrmBase.Dispose()
                    Return False
                End If

                AssegnaVariabileInDtb(Generico.SharedVars.MyRemotable32AgentInterfaceObj, ActiveDevice.CurrentDevice, Generico.elfo, ELFPath, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
                UpdateChangeFlagAndRefresh()
            End If
            ' Prepares a single-selection list with a Cancel button over a fresh table, so no
            ' record is preselected or left over from earlier use.
            FrmBase.My_CancelVisibility = True
            FrmBase.My_MultiSelectFlag = False
            FrmBase.My_RecordsCount = 0
            FrmBase.My_Record = Nothing
            FrmBase.My_List = New DataTable
            FrmBase.My_Rowfilter = ""

            FrmBase.My_List.Columns.Add(AggiungiCampo("Index", 4, Nothing))
            FrmBase.My_List.Columns.Add(AggiungiCampo("Name", 10, Nothing))
            FrmBase.My_List.Columns.Add(AggiungiCampo("Address", 10, Nothing))

            ' Each row's Index is its position in ListaVariabiliElfOriginaleCompatta, which is how
            ' the chosen row is mapped back to the ELF variable after the dialog closes.
            For Indice2 As Integer = 0 To Generico.elfo.ListaVariabiliElfOriginaleCompatta.Length - 1
                Dim NewRow As DataRow
                NewRow = FrmBase.My_List.NewRow
                NewRow.Item("Index") = Indice2
                NewRow.Item("Name") = Generico.elfo.ListaVariabiliElfOriginaleCompatta(Indice2).oggettobase.DaDll.Name
                NewRow.Item("Address") = "0x" & StringModule.FixedSizeAddressHex(Generico.elfo.ListaVariabiliElfOriginaleCompatta(Indice2).oggettobase.DaDll.Address, 4)
                FrmBase.My_List.Rows.Add(NewRow)
                ' Without PrintVariables the loop only fills the list; the direct match below is
                ' tried only in that mode.
                If Not PrintVariables Then Continue For
                ' On the first exact match the symbol is resolved through Naviga2. The size is the
                ' element byte size times the element count, e.g. 1 byte times 16 elements gives
                ' 16. The stored values are updated and the method returns without showing the
                ' dialog.
                If IDName <> "" And
                Generico.elfo.ListaVariabiliElfOriginaleCompatta(Indice2).oggettobase.DaDll.Name = IDName Then
                    FrmBase.Dispose()
                    Dim NewVar = New ElfClass.ELFChildType
                    NewVar.NewName = ""
                    Generico.elfo.Naviga2(IDName, True, 4, arrayElement, FullName, NewVar)
                    IDStringAddress = NewVar.Originale.DaDll.Address
                    IDStringSize = NewVar.Originale.DaDll.byteSize * NewVar.ArrayElementsCount
                    StoreElfSymbolInfo(ELFPath, IDName, IDStringAddress, IDStringSize)

                    Return True
                End If
            Next

            ' The dialog opens positioned on the stored ID name, with the list sorted by Name.
            FrmBase.My_ElementToFindField = "Name"
            FrmBase.My_ElementToFind = IDName
            FrmBase.My_ColumnNameToSort = "Name"
            ReDim FrmBase.My_ColumnNamesToShowInTheVariableList(2, 1)
            FrmBase.My_ColumnNamesToShowInTheVariableList(0, 0) = "Name"
            FrmBase.My_ColumnNamesToShowInTheVariableList(0, 1) = LocalizeFieldLabel("ELFVar", "Name")
            FrmBase.My_ColumnNamesToShowInTheVariableList(1, 0) = "Address"
            FrmBase.My_ColumnNamesToShowInTheVariableList(1, 1) = LocalizeFieldLabel("ELFVar", "Address")

            FrmBase.CaricaValori()
            ' The shared dialog-active flag is saved and restored around the modal call, so a
            ' dialog opened from inside another one gets back the outer state instead of False.
            Dim DialogAttivo As Boolean = Generico.SharedVars.extern_DialogIsActive
            Generico.SharedVars.extern_DialogIsActive = True
            FrmBase.ShowDialog(Generico.SharedVars.CurrentForm)
            Generico.SharedVars.extern_DialogIsActive = DialogAttivo
            ' A non-Nothing My_Record means the user confirmed a row, and its Index column gives
            ' the ELF variable to resolve.
            If FrmBase.My_Record IsNot Nothing Then
                Dim ii As Integer = FrmBase.My_Record(0).Item("Index")
                Dim NewVar = New ElfClass.ELFChildType
                NewVar.NewName = ""
                Generico.elfo.Naviga2(Generico.elfo.ListaVariabiliElfOriginaleCompatta(ii).oggettobase.DaDll.Name, True, 4, arrayElement, FullName, NewVar)
                ' Values are stored only if Naviga2 produced a name. "].SL[" is collapsed to "][",
                ' e.g. "tab[2].SL[3]" becomes "tab[2][3]". True is returned whether or not
                ' anything was stored.
                If NewVar.NewName <> "" Then _
                        StoreElfSymbolInfo(ELFPath, _
                                           NewVar.NewName.Replace("].SL[", "]["), _
                                           NewVar.Originale.DaDll.Address, _
                                           NewVar.Originale.DaDll.byteSize * NewVar.ArrayElementsCount)

                FrmBase.Dispose()
                Return True
            End If
            ' Cancel path: nothing is stored.
            FrmBase.Dispose()
            Return False
        End Function

        ''' <summary>
        ''' Writes the ID string name, address and size into row 0 of ELFData. Each field is
        ''' compared as text with the stored value, and only a differing field is written, sets both
        ''' change flags and appends a "ELFData  &lt;field&gt;" line to the modification log.
        ''' </summary>
        Public Sub StoreElfSymbolInfo(ByVal ELFPath As String, ByVal IDStringName As String, ByVal IDStringAddress As ULong, ByVal IDStringSize As Integer)
            If StringModule.StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0), "ELFIDStringName") <> IDStringName Then
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0).Item("ELFIDStringName") = IDStringName
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string += vbNewLine + "ELFData" + "  " + "ELFIDStringName"
            End If
            ' The address is stored as a decimal string, e.g. 0x20001000 becomes "536875008". This
            ' matches the Val parsing used when it is read back in SelectElfVariable.
            If StringModule.StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0), "ELFIDStringAddress") <> CStr(IDStringAddress) Then
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0).Item("ELFIDStringAddress") = CStr(IDStringAddress)
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string += vbNewLine + "ELFData" + "  " + "ELFIDStringAddress"
            End If
            If StringModule.StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0), "ELFIDStringSize") <> CStr(IDStringSize) Then
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("ELFData").Rows.Item(0).Item("ELFIDStringSize") = CStr(IDStringSize)
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string += vbNewLine + "ELFData" + "  " + "ELFIDStringSize"
            End If
            ' Variable assignment and refresh run on every call, even when none of the three
            ' fields changed.
            AssegnaVariabileInDtb(Generico.SharedVars.MyRemotable32AgentInterfaceObj, ActiveDevice.CurrentDevice, Generico.elfo, ELFPath, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
            UpdateChangeFlagAndRefresh()
        End Sub

        ''' <summary>
        ''' Keeps both the calling control and the editor disabled while the modal list is open. It
        ''' returns the chosen name, or SimbolName unchanged if the user cancels.
        ''' </summary>
        Public Function SelectUsedSymbol(ByVal Parente As Control, ByVal SimbolName As String, ByVal Array As Boolean, ByVal ReadOlny As Boolean) As String
            Parente.Enabled = False
            EditorStartup.CurrentDescriptor.Enabled = False
            Dim ret As String = ShowUsedSymbolsDialog(SimbolName, Array, ReadOlny)
            EditorStartup.CurrentDescriptor.Enabled = True
            Parente.Enabled = True
            Return ret
        End Function

        ''' <summary>
        ''' IncludeOnlyReadOnlyData and Array are passed to CreazioneListaSimboliUtilizzati before
        ''' ContenitoreVolatileGenerale is read, so the listed symbols depend on those two flags.
        ''' </summary>
        Private Function ShowUsedSymbolsDialog(ByVal SimbolName As String,
                                               ByVal Array As Boolean,
                                               ByVal IncludeOnlyReadOnlyData As Boolean) As String

            ' Starts as the incoming name so that a cancelled dialog returns the caller's value.
            Dim ReturnName As String = SimbolName
            Dim FrmBase = New IxneLor.FrmListaStringhePlain
            Carico_lingua_form(Generico.SharedVars.ApplicationMenu,
                               Generico.SharedVars.Extern_LinguaSel,
                               FrmBase,
                               "frmListaStringhePlain",
                               True)

            FrmBase.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_SYMBOL", Nothing)

            ActiveDevice.CurrentDevice.CreazioneListaSimboliUtilizzati(Array, IncludeOnlyReadOnlyData)

            FrmBase.My_CancelVisibility = True
            FrmBase.My_MultiSelectFlag = False
            FrmBase.My_RecordsCount = 0
            FrmBase.My_Record = Nothing
            FrmBase.My_List = New DataTable
            FrmBase.My_Rowfilter = ""

            FrmBase.My_List.Columns.Add(AggiungiCampo("Index", 4, Nothing))
            FrmBase.My_List.Columns.Add(AggiungiCampo("Name", 10, Nothing))
            FrmBase.My_List.Columns.Add(AggiungiCampo("Address", 10, Nothing))
            FrmBase.My_List.Columns.Add(AggiungiCampo("NByteSingleValue", 4, Nothing))
            FrmBase.My_List.Columns.Add(AggiungiCampo("UsedIn", 10, Nothing))

            ' Keys and values are copied into two parallel arrays of equal length. Index i pairs a
            ' name with its data only because Keys and Values enumerate in the same order.
            Dim NomeVariabile(0 To -1) As String
            System.Array.Resize(NomeVariabile, ActiveDevice.CurrentDevice.ContenitoreVolatileGenerale.Keys.Count)
            ActiveDevice.CurrentDevice.ContenitoreVolatileGenerale.Keys.CopyTo(NomeVariabile, 0)
            Dim DatiVariabile(0 To -1) As ECTDevice.ElementoVolatileInUso
            System.Array.Resize(DatiVariabile, ActiveDevice.CurrentDevice.ContenitoreVolatileGenerale.Keys.Count)
            ActiveDevice.CurrentDevice.ContenitoreVolatileGenerale.Values.CopyTo(DatiVariabile, 0)

            For Indice2 As Integer = 0 To ActiveDevice.CurrentDevice.ContenitoreVolatileGenerale.Keys.Count - 1
                Dim NewRow As DataRow
                NewRow = FrmBase.My_List.NewRow
                NewRow.Item("Index") = Indice2
                NewRow.Item("Name") = NomeVariabile(Indice2)
                NewRow.Item("Address") = DatiVariabile(Indice2).Address
                NewRow.Item("NByteSingleValue") = DatiVariabile(Indice2).NByteSingleValue
                ' Entries whose internal name is not one of the known tabs show an empty UsedIn
                ' cell.
                NewRow.Item("UsedIn") = GetUsedInTabTitle(DatiVariabile(Indice2).UsedInInternalName)
                FrmBase.My_List.Rows.Add(NewRow)
            Next
            FrmBase.My_ElementToFindField = "Name"
            ' The dialog opens positioned on the symbol the caller passed in.
            FrmBase.My_ElementToFind = SimbolName
            FrmBase.My_ColumnNameToSort = "Name"
            ' Upper bounds (3, 1) give four column entries, each holding a field name and its
            ' localized header.
            ReDim FrmBase.My_ColumnNamesToShowInTheVariableList(3, 1)
            FrmBase.My_ColumnNamesToShowInTheVariableList(0, 0) = "Name"
            FrmBase.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_S_FACTORYNAME", Nothing)
            FrmBase.My_ColumnNamesToShowInTheVariableList(1, 0) = "Address"
            FrmBase.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_S_ADDRESS", Nothing)
            FrmBase.My_ColumnNamesToShowInTheVariableList(2, 0) = "NByteSingleValue"
            FrmBase.My_ColumnNamesToShowInTheVariableList(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_S_NBYTESINGLEVALUE", Nothing)
            FrmBase.My_ColumnNamesToShowInTheVariableList(3, 0) = "UsedIn"
            FrmBase.My_ColumnNamesToShowInTheVariableList(3, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_S_USEDIN", Nothing)

            FrmBase.CaricaValori()
            Dim DialogAttivo As Boolean = Generico.SharedVars.extern_DialogIsActive
            Generico.SharedVars.extern_DialogIsActive = True
            FrmBase.ShowDialog(Generico.SharedVars.CurrentForm)
            Generico.SharedVars.extern_DialogIsActive = DialogAttivo
            ' Only the Name of the confirmed row is returned; a cancelled dialog leaves ReturnName
            ' as passed.
            If FrmBase.My_Record IsNot Nothing Then
                Dim ii As Integer = FrmBase.My_Record(0).Item("Index")
                ReturnName = FrmBase.My_Record(0).Item("Name")
                FrmBase.Dispose()
            Else
                FrmBase.Dispose()
            End If
            Return ReturnName
        End Function

        ''' <summary>
        ''' Maps six internal tab names to their localized captions; any other value, including
        ''' Nothing or an empty string, yields "".
        ''' </summary>
        Private Function GetUsedInTabTitle(ByVal Internname As String) As String

            Select Case Internname
                Case "Channels"
                    Return VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CHANNELS", Nothing)
                Case "CalibrationValues"
                    Return VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_VALUES", Nothing)
                Case "CalibrationCurves"
                    Return VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CURVES", Nothing)
                Case "CalibrationSharedAxes"
                    Return VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
                Case "CalibrationMaps"
                    Return VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_MAPS", Nothing)
                Case "CalibrationCuboids"
                    Return VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CUBOIDS", Nothing)
            End Select
            Return ""
        End Function
#End Region

    End Module
End Namespace
