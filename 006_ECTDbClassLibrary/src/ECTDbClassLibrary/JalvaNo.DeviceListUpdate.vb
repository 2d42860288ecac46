' Refreshes the device list grid while keeping the user's place in it. Before any reload it
' captures the selected device's name, internal name and description plus the first visible row.
' It then optionally reloads the Devices table and rebuilds the grid, finds the same device again,
' re-selects it and rewrites its visible cells from the Devices row. Both methods read the
' "Devices" table of deviceListDataSet by row position, so every index taken from the grid's
' DeviceIndexColumn must be a valid position in that table at the time it is read.
Imports LandaVik.LorneNex
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports LandaVik.VersionModule
Imports GallaNor.MathModule
Imports NetSerializer
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style

Namespace ECTDbClassLibrary
    Partial Public Class JalvaNo
        Implements IDisposable
#Region "Columns used to write down the device list from the datagridview"
        'Colonna in più rispetto alla datagridview nella datatable con la lista dei dispositivi, contiene i nomi dei device nome interno
#End Region
#Region "Aggiornamento grid Device"
        ''' <summary>
        ''' Runs in a fixed order: capture the selection and scroll position, reload from file if
        ''' rileggilistadafile is True, rebuild the grid if rigeneraLaGridConTuttiIDevice is True,
        ''' restore the selection and refresh that row's cells, restore the scroll position, then
        ''' call NotifyDeviceListStatusChange. The capture must come first, because the reload and
        ''' rebuild change the table and the grid that the key is read from.
        ''' </summary>
        Public Sub MacroAggiornaListaDevice(applicationTitle As String, ListaDeviceSuperGrid As SuperGridControl, MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, devicelistmenu As DataSet, langString As String, multiDeviceEnabled As Boolean, searchTextBoxText As String, visibleColumnsList As List(Of String), MyAlterParameter As AlterDeviceEnum, myCursor As Cursor, rileggilistadafile As Boolean, riletturaDiTuttiIDeviceENonSoloDelFileRiassuntivoDevicesXML As Boolean, rigeneraLaGridConTuttiIDevice As Boolean, calibrationCategory As SoftwareCategory, minVersion As ECTVersion)
            Dim myCursor_old As Cursor
            ' The current cursor is kept so it can be put back at the end, after the wait cursor
            ' has been shown for the whole refresh.
            myCursor_old = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            ' These three values stay empty when nothing valid was selected, and an empty name
            ' makes the method skip the whole re-selection block further down.
            Dim nomeDeviceCorrente As String = ""
            Dim nomeinternoDeviceCorrente As String = ""
            Dim descrizioneDeviceCorrente As String = ""
            ' This holds a grid row position once the device is found, and -1 otherwise.
            Dim newIndiceRiga As Integer
            'mi memorizzo il nome del dispositivo corrente
            Dim OldFirstOnScreenRowIndex As Integer
            ' With an empty grid, OldFirstOnScreenRowIndex becomes -1, so the scroll position is
            ' not restored later.
            If ListaDeviceSuperGrid.PrimaryGrid.Rows.Count > 0 Then 'se ci sono righe nelle griglia
                If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow IsNot Nothing Then
                    ' GetIndiceDeviceCorrente returns a position in the Devices table, and a
                    ' negative value is treated as "no valid device", which leaves the key strings
                    ' empty.
                    Dim indiceDevice As Integer = GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
                    If indiceDevice >= 0 Then
                        'salvo il valore delle diverse colonne nel device corrente
                        nomeDeviceCorrente = Trim(UCase(CType(deviceListDataSet.Tables("Devices").Rows(indiceDevice).Item("DeviceName"), String)))
                        ' The key has three parts: the name, the value in column
                        ' ElfEstNameIndevices and the description, each trimmed and upper-cased. A
                        ' device stored as " ecu1 " therefore matches one stored as "ECU1" after
                        ' the reload.
                        nomeinternoDeviceCorrente = Trim(UCase(CType(deviceListDataSet.Tables("Devices").Rows(indiceDevice).Item(ElfEstNameIndevices), String)))
                        descrizioneDeviceCorrente = Trim(UCase(CType(deviceListDataSet.Tables("Devices").Rows(indiceDevice).Item("Description"), String)))
                    End If
                End If
                ' The scroll position is saved before the rebuild so the same part of the list can
                ' be shown again afterwards.
                OldFirstOnScreenRowIndex = ListaDeviceSuperGrid.PrimaryGrid.FirstOnScreenRowIndex
            Else
                OldFirstOnScreenRowIndex = -1
            End If

            If rileggilistadafile = True Then
                ' The fifth and seventh arguments are always True. The sixth argument is the
                ' negation of riletturaDiTuttiIDeviceENonSoloDelFileRiassuntivoDevicesXML.
                LoadDeviceListDataTableFromFileAndAddMultiDevice(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, MyAlterParameter, applicationTitle, True, Not riletturaDiTuttiIDeviceENonSoloDelFileRiassuntivoDevicesXML, True)
            End If

            If rigeneraLaGridConTuttiIDevice = True Then
                ' If the table was reloaded but this rebuild is skipped, the grid keeps its old
                ' DeviceIndexColumn values, and the loop below reads them as positions in the
                ' reloaded table.
                AggiornaListaDeviceSuperGrid(ListaDeviceSuperGrid, MyRemotable32AgentInterfaceObj, devicelistmenu, langString, multiDeviceEnabled, searchTextBoxText, visibleColumnsList, calibrationCategory, minVersion)
            End If

            'se precedentemente c'era un device selezionato e se era valido faccio un ciclo per tutti gli indici fino a che non trovo quello con il nome corrispondente
            'e lo seleziono, altrimenti non seleziono alcun device
            If nomeDeviceCorrente <> "" Then

                ' This holds the Devices table position of the match, kept apart from
                ' newIndiceRiga because grid row order and table order can differ.
                Dim PrecNomeDeviceCorrenteIndiceTrovato As Integer = -1
                newIndiceRiga = -1 'per ora non ho selezionato alcuna riga nella griglia
                'cerco tra i device fino a che non trovo il nome corrispondente
                For i = 0 To ListaDeviceSuperGrid.PrimaryGrid.Rows.Count - 1
                    ' DeviceIndexColumn stores a row position in the Devices table. That is why
                    ' the table is indexed with this value rather than with the grid loop counter
                    ' i.
                    Dim indicedevice As Integer = CType(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("DeviceIndexColumn").ColumnIndex).Value, Integer)
                    ' From here on, the Devices row is read at the position given by indicedevice,
                    ' not by this ID value.
                    Dim newIDdevice As Integer = CType(deviceListDataSet.Tables("Devices").Rows(indicedevice).Item("ID"), Integer)
                    ' Each grid row's key is normalized the same way as the saved key, so the
                    ' comparison ignores case and surrounding spaces.
                    Dim nomeDeviceindice As String = Trim(UCase(CType(deviceListDataSet.Tables("Devices").Rows(indicedevice).Item("DeviceName"), String)))
                    Dim nomeinternoDeviceindice As String = Trim(UCase(CType(deviceListDataSet.Tables("Devices").Rows(indicedevice).Item(ElfEstNameIndevices), String)))
                    Dim descrizioneDeviceindice As String = Trim(UCase(CType(deviceListDataSet.Tables("Devices").Rows(indicedevice).Item("Description"), String)))
                    '2017-10-17 aggiunta descrizione che deve avere lo stesso concetto
                    If nomeDeviceCorrente = nomeDeviceindice And descrizioneDeviceCorrente = descrizioneDeviceindice And nomeinternoDeviceCorrente = nomeinternoDeviceindice Then
                        ' The row's RowIndex is stored, and it is later used directly to index
                        ' PrimaryGrid.Rows for selection and cell writes.
                        newIndiceRiga = CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow).RowIndex
                        PrecNomeDeviceCorrenteIndiceTrovato = indicedevice
                        Exit For
                    End If
                Next i

                ' When no row matches, this method selects nothing and leaves the selection as the
                ' rebuild left it.
                If newIndiceRiga >= 0 Then
                    'se ho trovato il device che era precedentemente selezionato lo seleziono
                    ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow))
                    ' If the index is negative, the row stays selected but none of its cells are
                    ' rewritten.
                    If PrecNomeDeviceCorrenteIndiceTrovato >= 0 Then
                        ' The values below are read fresh from the Devices row found above, so the
                        ' re-selected row shows the data just loaded.
                        Dim Description As String = CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Description"), String)
                        Dim ToEcuIDApp As String = ""
                        Dim IDApp As String = ""
                        ' Only the application IDs depend on the MultiDevice flag. The kernel IDs
                        ' on the following lines always use the same getters.
                        If GetDevice_MultiDevice(PrecNomeDeviceCorrenteIndiceTrovato) = True Then
                            ToEcuIDApp = GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice(PrecNomeDeviceCorrenteIndiceTrovato)
                            IDApp = GetDevice_App_CANK_Applied_Id_MultiDevice(PrecNomeDeviceCorrenteIndiceTrovato)
                        Else
                            ToEcuIDApp = GetDevice_ToEcu_App_CANK_Applied_Id(PrecNomeDeviceCorrenteIndiceTrovato)
                            IDApp = GetDevice_App_CANK_Applied_Id(PrecNomeDeviceCorrenteIndiceTrovato)

                        End If
                        Dim ToECUIDKer As String = GetDevice_ToEcu_Kernel_CANK_Applied_Id(PrecNomeDeviceCorrenteIndiceTrovato)
                        Dim IDKer As String = GetDevice_Kernel_CANK_Applied_Id(PrecNomeDeviceCorrenteIndiceTrovato)
                        Dim Line As String = CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Line"), String)
                        ' Both line names are passed through the remote agent's
                        ' ResetLineNameToAPossibleCase before being compared or shown.
                        Line = MyRemotable32AgentInterfaceObj.ResetLineNameToAPossibleCase(Line)
                        Dim LineKer As String = CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Line_Kernel"), String)
                        LineKer = MyRemotable32AgentInterfaceObj.ResetLineNameToAPossibleCase(LineKer)
                        Dim BitRate As String = CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Applied_BitRate"), String)
                        Dim BitRateKer As String = CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Applied_BitRate_Kernel"), String)
                        ' A server line has no bit rate, so "-" is shown. The application and
                        ' kernel lines are checked separately, so only one of the two may show
                        ' "-".
                        If Line = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LineTypeServer) Then
                            BitRate = "-"
                        End If
                        If LineKer = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LineTypeServer) Then
                            BitRateKer = "-"
                        End If
                        Dim Version As String = CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Version_Major"), String) & "." & CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Version_Minor"), String) & "." & CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Version_Build"), String) & "." & CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Version_Revision"), String)
                        ' Each cell is written only if its column name is in visibleColumnsList.
                        ' Cells of columns not in that list keep whatever the rebuild put there.
                        If visibleColumnsList.Contains("DescriptionColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("DescriptionColumn").ColumnIndex).Value = Description
                        End If
                        If visibleColumnsList.Contains("ToECU_IDAppColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("ToECU_IDAppColumn").ColumnIndex).Value = ToEcuIDApp
                        End If
                        If visibleColumnsList.Contains("IDAppColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("IDAppColumn").ColumnIndex).Value = IDApp
                        End If
                        If visibleColumnsList.Contains("BitRateAppColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("BitRateAppColumn").ColumnIndex).Value = BitRate
                        End If
                        If visibleColumnsList.Contains("LineAppColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("LineAppColumn").ColumnIndex).Value = Line
                        End If
                        If visibleColumnsList.Contains("ToECU_IDKerColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("ToECU_IDKerColumn").ColumnIndex).Value = ToECUIDKer
                        End If
                        If visibleColumnsList.Contains("IDKerColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("IDKerColumn").ColumnIndex).Value = IDKer
                        End If
                        If visibleColumnsList.Contains("BitRateKerColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("BitRateKerColumn").ColumnIndex).Value = BitRateKer
                        End If
                        If visibleColumnsList.Contains("LineKerColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("LineKerColumn").ColumnIndex).Value = LineKer
                        End If
                        If visibleColumnsList.Contains("VersionColumn") Then
                            CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("VersionColumn").ColumnIndex).Value = Version
                        End If
                        ' Main selects the MoveNextHS icon family, otherwise the Sleep16t family
                        ' is used. The red variant is used only when ChildrenCount is not 0 and
                        ' FullyValidated is False. Because Or does not short-circuit, both fields
                        ' are always read. For example, Main True, ChildrenCount 2 and
                        ' FullyValidated False give DataContainer_MoveNextHS_red.
                        If visibleColumnsList.Contains("ActiveColumn") Then
                            If CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Main"), Boolean) Then
                                If CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("ChildrenCount"), Integer) = 0 Or CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("FullyValidated"), Boolean) Then
                                    CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("ActiveColumn").ColumnIndex).Value = My.Resources.Resources.DataContainer_MoveNextHS
                                Else
                                    CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("ActiveColumn").ColumnIndex).Value = My.Resources.Resources.DataContainer_MoveNextHS_red
                                End If
                            Else
                                If CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("ChildrenCount"), Integer) = 0 Or CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("FullyValidated"), Boolean) Then
                                    CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("ActiveColumn").ColumnIndex).Value = My.Resources.Resources.Sleep16t
                                Else
                                    CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("ActiveColumn").ColumnIndex).Value = My.Resources.Resources.Sleep16t_red
                                End If

                            End If
                        End If

                        ' The icon is written only when the column is both listed in
                        ' visibleColumnsList and Visible in the grid itself. Encrypted with CP
                        ' shows chiave, Encrypted without CP shows lock, and a device that is not
                        ' encrypted shows emptyimage.
                        If visibleColumnsList.Contains("EncryptionColumn") Then
                            If ListaDeviceSuperGrid.PrimaryGrid.Columns("EncryptionColumn").Visible Then
                                If CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("Encrypted"), Boolean) Then
                                    If CType(deviceListDataSet.Tables("Devices").Rows(PrecNomeDeviceCorrenteIndiceTrovato).Item("CP"), Boolean) Then
                                        CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("EncryptionColumn").ColumnIndex).Value = My.Resources.Resources.chiave
                                    Else
                                        CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("EncryptionColumn").ColumnIndex).Value = My.Resources.Resources.lock
                                    End If
                                Else
                                    CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(newIndiceRiga), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("EncryptionColumn").ColumnIndex).Value = My.Resources.Resources.emptyimage
                                End If
                            End If
                        End If

                    End If
                End If
            End If
            'imposto l'indice della prima riga sullo schermo
            If OldFirstOnScreenRowIndex >= 0 AndAlso ListaDeviceSuperGrid.PrimaryGrid.Rows.Count > OldFirstOnScreenRowIndex Then
                ' The saved first visible row is restored only if it was captured (0 or more) and
                ' the rebuilt grid still has more rows than that index. Otherwise the grid's own
                ' scroll position stays.
                ListaDeviceSuperGrid.PrimaryGrid.FirstOnScreenRowIndex = OldFirstOnScreenRowIndex
            End If

            'aggiorno la descrizione dello status dei dispositivi nel datagridview
            NotifyDeviceListStatusChange()

            ' The cursor saved at the start is put back only when the method reaches this line.
            Cursor.Current = myCursor_old
        End Sub

#End Region
#Region "Get: Nessun tipo di controllo di criptaggio, ottiene numeri calibrazione"
        ''' <summary>
        ''' Indicedevice is a position in the Devices table. For each of the four handled
        ''' categories, the editable count and the descriptor count of that category are passed to
        ''' MinOfInt, and its result is returned. The category arrives as an Integer and is matched
        ''' against SoftwareCategory values.
        ''' </summary>
        Public Function GetMaxOnLineAndOffLineEditableCalibrationCountOfThisCategory(category As Integer, Indicedevice As Integer) As Integer
            Dim ret As Integer
            Select Case category
                Case SoftwareCategory.Main
                    ret = MinOfInt(CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("EditableMainCalibrationCount"), Integer), CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("MainCalibrationDescriptorsCount"), Integer))
                Case SoftwareCategory.configuration
                    ret = MinOfInt(CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("EditableSetupCalibrationCount"), Integer), CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("SetupCalibrationDescriptorsCount"), Integer))
                Case SoftwareCategory.Learning
                    ret = MinOfInt(CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("EditableLearnCalibrationCount"), Integer), CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("LearnCalibrationDescriptorsCount"), Integer))
                Case SoftwareCategory.Custom
                    ret = MinOfInt(CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("EditableCustomCalibrationCount"), Integer), CType(deviceListDataSet.Tables("Devices").Rows(Indicedevice).Item("CustomCalibrationDescriptorsCount"), Integer))
                Case Else
                    ' Any category value other than the four handled ones returns 0 without
                    ' reading the Devices row.
                    ret = 0
            End Select
            ' The result is returned by assigning to the function name. This is equivalent to
            ' Return ret.
            GetMaxOnLineAndOffLineEditableCalibrationCountOfThisCategory = ret
        End Function

#End Region
    End Class
End Namespace
