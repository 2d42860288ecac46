' Keeps the device editor's CAN ID and communication-line controls in step with the device
' dataset. ApplyKernelCanFrameFormat reacts to the kernel frame-format list. When the chosen
' standard or extended format differs from the flag in row 0 of the CAN_Id table, it writes the
' flag and rewrites both kernel base IDs, in their textboxes and through
' CalibrationImporter.SetCanIdValue. It then revalidates, refreshes the kernel line settings and
' raises the device's change markers. RefreshAppLineSettings and RefreshKernelLineSettings rebuild
' the bitrate lists from the selected line index, pick a bitrate, set the ID tooltips and end with
' the matching bitrate methods. UpdateKernelComboState enables or disables KernelCombo from the
' kernel line stored in the dataset.
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxdeLio
Imports DeviceContext
Imports DeviceCalibration

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form


#Region " PPP: funzioni CAN_Id "
    'Aggiorna le finestre dell'ID CAN sulla base della correzione di formato Extended\Standard
    '----------------------------------------------------------------------------------------
    Public Sub ApplyKernelCanFrameFormat()

        'Se il DB non è aperto esce
        '--------------------------
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then
            ' Nothing is read from or written to the dataset until the device database file is
            ' open and checked; from here on, row 0 of the CAN_Id table is read and must exist.
            Exit Sub
        End If

        'Inizializza
        '-----------
        Dim ExtendedFormat As Boolean = False

        'Recupera il formato
        '-------------------
        If CANFRAMEFORMATLIST_KER.SelectedIndex >= 0 Then

            ' Index 1 means extended, while index 0 and any other index mean standard; with
            ' nothing selected (index -1) this Select is skipped and the format stays standard.
            Select Case CANFRAMEFORMATLIST_KER.SelectedIndex
                Case 0 : ExtendedFormat = False
                Case 1 : ExtendedFormat = True
                Case Else : ExtendedFormat = False
            End Select

        End If

        'Se è cambiato
        '-------------
        Dim ChangeFormatOrPriority As Boolean = Not (ExtendedFormat = CType(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag"), Boolean))
        ' True only when the list disagrees with the stored flag: list on extended (True) with
        ' stored False gives Not (True = False) = True. When they agree nothing below runs, so
        ' reselecting the current format rewrites no ID and raises no change marker.
        If ChangeFormatOrPriority = True Then

            '-------------------------------------------------------------------------------------------------------
            'CONVERTI PRIORITA' TRA STANDARD E ESTESO E VICEVERSA
            '-------------------------------------------------------------------------------------------------------
            If ExtendedFormat = True Then

                ' - Trasforma l'ID CAN standard in Extended -
                '-----------------------------------------------------------------
                Dim Priority As Integer

                '- Imposta la priorità sull'ID Standard
                '-------------------------------------------------------------------
                Dim Singololo As String = "0x3FFFF"
                Dim Singololo_Parts As String() = {}

                '------------------------------------------
                'Converte la stringa in Int
                Dim ID_CAN_DEF As Integer = CInt(ValTollerante_BinEsaDecSeparatori(Singololo, False))

                'CAMBIO PRIORITA' E RISCRITTURA ID
                '-----------------------------------------------------
                Dim Esadecmale As Integer = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text, False))

                '-----------------------------------------------------------
                'Aggiorno il database
                '-----------------------------------------------------------
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag") = ExtendedFormat

                '-----------------------------------------------------------
                Dim ReadingID_CAN_Ext As Integer = Priority << 11

                ' The kernel Tx base ID is parsed from the textbox text. The OR below only sets
                ' bits from 11 upward, so the 11 bits of the standard ID carry into the extended
                ' ID unchanged.
                Esadecmale = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False))

                ' Priority << 11 sits above bit 10, so the OR leaves the low 11 bits untouched:
                ' for a textbox value of 0x123 the low bits stay 0x123, and only bits 11 and up
                ' can change.
                Esadecmale = Esadecmale Or ReadingID_CAN_Ext
                ' Hex gives upper-case digits with no leading zeros, so the box shows for example
                ' 0x123 rather than 0x00000123, and that same text is what gets stored next.
                CanIDBaseToEcu_Kernel.Text = "0x" & Hex(Esadecmale)
                ' The textbox text is passed to SetCanIdValue rather than the integer, so the
                ' stored value matches what the box now shows.
                CalibrationImporter.SetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Kernel_Base_TxToEcu_CAN_Id, CanIDBaseToEcu_Kernel.Text)

                ' The kernel Rx (to PC) base ID goes through the same conversion and receives the
                ' same shifted priority, so both directions get the same upper bits.
                Esadecmale = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False))

                Esadecmale = Esadecmale Or ReadingID_CAN_Ext

                CanIDBaseToPC_Kernel.Text = "0x" & Hex(Esadecmale)
                ' Stored under the RxToPC kind, which pairs with the TxToEcu kind stored above.
                CalibrationImporter.SetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Kernel_Base_RxToPC_CAN_Id, CanIDBaseToPC_Kernel.Text)

            Else

                '-----------------------------------------------------------
                'Aggiorno il database
                '-----------------------------------------------------------
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag") = ExtendedFormat

                ' Going back to standard, so both kernel IDs are cut down to the 11-bit range.
                Dim Esadecmale As Integer = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False))

                ' Masking with 0x7FF keeps bits 0 to 10 and drops everything above, e.g. 0x1ABC
                ' And 0x7FF = 0x2BC. Bits above bit 10 are lost here, and switching back to
                ' extended only ORs in the shifted priority, so those bits do not come back.
                Esadecmale = Esadecmale And &H7FF
                CanIDBaseToEcu_Kernel.Text = "0x" & Hex(Esadecmale)
                ' The masked text is stored as the kernel Tx ID, exactly as the box now shows it.
                CalibrationImporter.SetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Kernel_Base_TxToEcu_CAN_Id, CanIDBaseToEcu_Kernel.Text)

                ' The same mask is applied to the Rx ID, so both kernel IDs leave this branch at
                ' most 0x7FF (2047).
                Esadecmale = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False))

                Esadecmale = Esadecmale And &H7FF
                CanIDBaseToPC_Kernel.Text = "0x" & Hex(Esadecmale)
                CalibrationImporter.SetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Kernel_Base_RxToPC_CAN_Id, CanIDBaseToPC_Kernel.Text)

            End If

            'Aggiorna le property devicePORTO
            '-------------------------------------------------------------------------------------------------------
            ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()

            'Imposta il nuovo valore nella textbox
            '-------------------------------------------------------------------------------------------------------
            CanAdrBox.Text = Trim(Str(ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Kernel_IDEFI)) & " (0x" & Hex(ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Kernel_IDEFI) & ")"

            'Abilita-Disabilita
            '-------------------------------------------------------------------------------------------------------
            ValidateEcuCanId(True)
            ValidatePcCanId(True)
            RefreshCanIdColors()

            'Aggiorna le finestre in esame
            '-------------------------------------------------------------------------------------------------------
            ValidateEcuCanId(True)
            ValidatePcCanId(True)
            RefreshCanIdColors()
            ' An empty protocol keeps the current kernel bitrate position and only picks the last
            ' entry when nothing is selected. This call also resets the kernel ID tooltips from
            ' DevIDVAR, which, like the address box above, is read after GetDevicePropertiesMACRO
            ' has run.
            RefreshKernelLineSettings("")

            'Segnala modifiche
            '-----------------------------------------------------------------------------------
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            ' The three change markers are raised only on the changed-format path; the early exit
            ' and the unchanged case leave them as they were.
            ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
            ' Each change appends a new CRLF-separated CAN_Id line, so two format changes leave
            ' two CAN_Id lines in the string.
            ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "CAN_Id"

            'Aggiorna le finestre
            '-----------------------------------------------------------------------------------
            CalibrationImporter.UpdateChangeFlagAndRefresh()

        End If

    End Sub
#End Region

#Region " PPP: funzioni CAN_Line (Line + BitRate) "
    'Settaggio linea
    '-----------------------------------------------------------------------
    Public Sub UpdateKernelComboState()

        'Recupera la linea
        '----------------------
        Dim CommProt As String = Generico.SharedVars.JalvaNoObj.GetLine_Kernel(ActiveDevice.CurrentDevice.DeviceDataSet)

        'Settaggi linea
        '----------------------
        KernelCombo.Enabled = CommProt = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN) Or CommProt = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.NO) Or CommProt = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.FLEXRAY)

        'Forza la CAN se c'è solo quella
        '----------------------------------
        If CommProt = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE) Then
            ' On a K-line kernel the combo has just been disabled, yet its selection is still
            ' moved from index 0 to index 1. Any other index is left alone, and other lines never
            ' change the selection here.
            If KernelCombo.SelectedIndex = 0 Then KernelCombo.SelectedIndex = 1
        End If

    End Sub

    'Sulla base del valore, ricostruisce la lista
    ' - Se vuota: CAN, K, CANFLEX
    ' - Else: Tipo passato
    '-----------------------------------------------------------------------
    Public Sub RefreshAppLineSettings(ByVal LineProtocol_App As String)

        'Selezione CAN per Application
        '---------------------------
        If Line_App.SelectedIndex = 0 Then
            ' The CAN arbitration bitrates, rebuilt from scratch each time. The K branch
            ' overwrites items in place and can leave only four entries.
            Dim ItemList As New List(Of String) From {"100", "125", "250", "500", "1000"}

            ' The old index is read before Clear, because Clear resets SelectedIndex to -1.
            Dim LastBitRateIndexSelected As Integer = BitRate_App.SelectedIndex
            BitRate_App.Items.Clear()
            BitRate_App.Items.AddRange(ItemList.ToArray)

            'Seleziona con la logica seguente
            '- Se vuoto seleziona l'ultima
            '---------------------------------
            If LastBitRateIndexSelected < 0 Or (LineProtocol_App <> "" And LineProtocol_App = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                ' This covers two cases: no earlier selection, or a caller naming K-line as the
                ' previous line, whose positions hold other speeds. In both cases the last entry,
                ' 1000, is chosen.
                BitRate_App.SelectedIndex = BitRate_App.Items.Count - 1

            Else

                ' The old position is reused, not the old value: after a K list with 38400 at
                ' index 2, an empty protocol argument selects 250 here.
                BitRate_App.SelectedIndex = LastBitRateIndexSelected

            End If

            'Aggiorno il TOOLTIP
            '----------------------------
            If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag = True Then
                ' Tooltip text is looked up in the menu database by key. The extended or standard
                ' key pair follows App_Extended_CAN_Id_Flag of the current DevIDVAR entry, not the
                ' frame-format list.
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXAPPCANEXTENDEDID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXAPPCANEXTENDEDID", Nothing))
            Else
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXAPPCANID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXAPPCANID", Nothing))
            End If

            'Selezione K per Application
            '---------------------------
        ElseIf Line_App.SelectedIndex = 1 Then

            Dim LastBitRateIndexSelected As Integer = BitRate_App.SelectedIndex
            ' The K-line speeds overwrite the first four items in place, so the list must already
            ' hold at least four entries (the CAN-style lists hold five). Str of each K_BITRATE
            ' member gives its number with a leading space, which Trim removes.
            BitRate_App.Items(0) = Trim(Str(K_BITRATE.SPEED_9600))
            BitRate_App.Items(1) = Trim(Str(K_BITRATE.SPEED_19200))
            BitRate_App.Items(2) = Trim(Str(K_BITRATE.SPEED_38400))
            BitRate_App.Items(3) = Trim(Str(K_BITRATE.SPEED_57600))
            ' A fifth item left over from a CAN-style list is dropped, so exactly the four K
            ' speeds remain.
            If BitRate_App.Items.Count > 4 Then BitRate_App.Items.RemoveAt(4)

            'Seleziona con la logica seguente
            '- Se vuoto seleziona l'ultima
            '-------------------------------------
            If LastBitRateIndexSelected < 0 Or (LineProtocol_App <> "" And LineProtocol_App <> CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                ' The test is reversed here: the last K speed is chosen when nothing was selected
                ' or when the caller names a line other than K-line. An empty argument keeps the
                ' old position.
                BitRate_App.SelectedIndex = BitRate_App.Items.Count - 1

            Else

                BitRate_App.SelectedIndex = LastBitRateIndexSelected

            End If

            'Aggiorno il TOOLTIP
            '----------------------------
            GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "KLINEID", Nothing))
            ' Both ID boxes share the KLINEID tooltip; on K-line the extended flag is not
            ' consulted.
            GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "KLINEID", Nothing))

            'Selezione FLEXRAY
            '-----------------------------
        ElseIf Line_App.SelectedIndex = 2 Then
            ' FlexRay reuses the CAN list, selection rule and tooltip choice unchanged. The If
            ' True block always runs and only gives its locals their own scope.
            If True Then
                Dim ItemList As New List(Of String) From {"100", "125", "250", "500", "1000"}

                Dim LastBitRateIndexSelected As Integer = BitRate_App.SelectedIndex
                BitRate_App.Items.Clear()
                BitRate_App.Items.AddRange(ItemList.ToArray)

                'Seleziona con la logica seguente
                '- Se vuoto seleziona l'ultima
                '---------------------------------
                If LastBitRateIndexSelected < 0 Or (LineProtocol_App <> "" And LineProtocol_App = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                    BitRate_App.SelectedIndex = BitRate_App.Items.Count - 1

                Else

                    BitRate_App.SelectedIndex = LastBitRateIndexSelected

                End If

                'Aggiorno il TOOLTIP
                '----------------------------
                If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag = True Then
                    GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXAPPCANEXTENDEDID", Nothing))
                    GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXAPPCANEXTENDEDID", Nothing))
                Else
                    GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXAPPCANID", Nothing))
                    GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXAPPCANID", Nothing))
                End If

            End If


            'Selezione CAN_FD per Application
            '---------------------------
        ElseIf Line_App.SelectedIndex = 3 Then
            Dim ItemList As New List(Of String) From {"100", "125", "250", "500", "1000"}
            ' CAN FD uses two lists. The arbitration list equals the CAN one, and the data list
            ' adds 2000 and 5000, so every arbitration value also appears in the data list.
            Dim DataItemList As New List(Of String) From {"100", "125", "250", "500", "1000", "2000", "5000"}

            Dim LastBitRateIndexSelected As Integer = BitRate_App.SelectedIndex
            BitRate_App.Items.Clear()
            BitRate_App.Items.AddRange(ItemList.ToArray)

            'Seleziona con la logica seguente
            '- Se vuoto seleziona l'ultima
            '---------------------------------
            If LastBitRateIndexSelected < 0 Or (LineProtocol_App <> "" And LineProtocol_App = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                BitRate_App.SelectedIndex = BitRate_App.Items.Count - 1

            Else

                BitRate_App.SelectedIndex = LastBitRateIndexSelected

            End If

            'Aggiorna la data bitrate
            '-------------------------------
            DataBitRate_App.Items.Clear()
            ' Refilling the data list drops its previous selection, which the loop below replaces
            ' with the entry equal to the arbitration bitrate.
            DataBitRate_App.Items.AddRange(DataItemList.ToArray)
            For i As Integer = 0 To DataBitRate_App.Items.Count - 1
                ' SelectedIndex is valid here because it was just assigned. For example,
                ' arbitration 500 matches data index 3, and since each arbitration value is in the
                ' data list, a match is always found and the loop stops there.
                If CStr(BitRate_App.Items(BitRate_App.SelectedIndex)) = DataBitRate_App.Items(i).ToString.Trim Then
                    DataBitRate_App.SelectedIndex = i
                    Exit For
                End If
            Next

            'Aggiorno il TOOLTIP
            '----------------------------
            If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag = True Then
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXAPPCANEXTENDEDID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXAPPCANEXTENDEDID", Nothing))
            Else
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXAPPCANID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXAPPCANID", Nothing))
            End If

        Else
            'Altre opzioni: nessuna linea
        End If

        'Esegue il resto
        '----------------------------
        Me.ApplyLineBitRates()
        ' ApplyDataBitRate runs after ApplyLineBitRates on every path, including non-FD lines and
        ' the no-line case where neither list was touched.
        Me.ApplyDataBitRate()

    End Sub

    'Riempe la lista dei bitrate
    '-----------------------------------------------------------------------
    Public Sub RefreshKernelLineSettings(ByVal LineProtocol_Kernel As String)

        'Selezione CAN per Kernel
        '---------------------------
        If Line_Kernel.SelectedIndex = 0 Then
            ' The kernel CAN branch uses the same rebuild and position rules as the application
            ' side, applied to BitRate_Kernel. ApplyKernelCanFrameFormat calls it with an empty
            ' protocol, so the current position is kept.
            Dim ItemList As New List(Of String) From {"100", "125", "250", "500", "1000"}

            Dim LastBitRateIndexSelected As Integer = BitRate_Kernel.SelectedIndex
            BitRate_Kernel.Items.Clear()
            BitRate_Kernel.Items.AddRange(ItemList.ToArray)

            'Seleziona con la logica seguente
            '- Se vuoto seleziona l'ultima
            '--------------------------------------------------
            If LastBitRateIndexSelected < 0 Or (LineProtocol_Kernel <> "" And LineProtocol_Kernel = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                BitRate_Kernel.SelectedIndex = BitRate_Kernel.Items.Count - 1

            Else

                BitRate_Kernel.SelectedIndex = LastBitRateIndexSelected

            End If

            'Aggiorno il TOOLTIP
            '----------------------------
            If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag = True Then
                ' Kernel tooltips follow Kernel_Extended_CAN_Id_Flag of the current DevIDVAR
                ' entry, independently of the application flag.
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXKERCANEXTENDEDID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXKERCANEXTENDEDID", Nothing))
            Else
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXKERCANID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXKERCANID", Nothing))
            End If

            'Selezione K per Kernel
            '---------------------------
        ElseIf Line_Kernel.SelectedIndex = 1 Then

            Dim LastBitRateIndexSelected As Integer = BitRate_Kernel.SelectedIndex
            ' Same in-place K overwrite as on the application side, so BitRate_Kernel must already
            ' hold at least four items.
            BitRate_Kernel.Items(0) = Trim(Str(K_BITRATE.SPEED_9600))
            BitRate_Kernel.Items(1) = Trim(Str(K_BITRATE.SPEED_19200))
            BitRate_Kernel.Items(2) = Trim(Str(K_BITRATE.SPEED_38400))
            BitRate_Kernel.Items(3) = Trim(Str(K_BITRATE.SPEED_57600))
            If BitRate_Kernel.Items.Count > 4 Then BitRate_Kernel.Items.RemoveAt(4)

            'Seleziona con la logica seguente
            '- Se vuoto seleziona l'ultima
            '----------------------------------------------------------
            If LastBitRateIndexSelected < 0 Or (LineProtocol_Kernel <> "" And LineProtocol_Kernel <> CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                ' As for the application, no prior selection or a non-empty protocol other than
                ' K-line selects the last K speed; otherwise the old position stays.
                BitRate_Kernel.SelectedIndex = BitRate_Kernel.Items.Count - 1

            Else

                BitRate_Kernel.SelectedIndex = LastBitRateIndexSelected

            End If

            'Aggiorno TOOLTIP
            '--------------------------------
            GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "KLINEID", Nothing))
            GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "KLINEID", Nothing))

            'Selezione FLEXRAY
            '-----------------------------
        ElseIf Line_Kernel.SelectedIndex = 2 Then
            ' FlexRay handling is identical to the application side, but uses the kernel list and
            ' the kernel extended flag.
            If True Then
                Dim ItemList As New List(Of String) From {"100", "125", "250", "500", "1000"}

                Dim LastBitRateIndexSelected As Integer = BitRate_Kernel.SelectedIndex
                BitRate_Kernel.Items.Clear()
                BitRate_Kernel.Items.AddRange(ItemList.ToArray)

                'Seleziona con la logica seguente
                '- Se vuoto seleziona l'ultima
                '---------------------------------
                If LastBitRateIndexSelected < 0 Or (LineProtocol_Kernel <> "" And LineProtocol_Kernel = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                    BitRate_Kernel.SelectedIndex = BitRate_Kernel.Items.Count - 1

                Else

                    BitRate_Kernel.SelectedIndex = LastBitRateIndexSelected

                End If

                'Aggiorno il TOOLTIP
                '----------------------------
                If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag = True Then
                    GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXKERCANEXTENDEDID", Nothing))
                    GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXKERCANEXTENDEDID", Nothing))
                Else
                    GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXKERCANID", Nothing))
                    GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXKERCANID", Nothing))
                End If

            End If


            'Selezione CAN_FD per Kernel
            ' NON DOVREBBE ESISTERE
            '---------------------------
        ElseIf Line_Kernel.SelectedIndex = 3 Then
            Dim ItemList As New List(Of String) From {"100", "125", "250", "500", "1000"}
            ' Kernel CAN FD builds the same arbitration and data lists as the application side, so
            ' the matching loop below always finds its value.
            Dim DataItemList As New List(Of String) From {"100", "125", "250", "500", "1000", "2000", "5000"}

            Dim LastBitRateIndexSelected As Integer = BitRate_Kernel.SelectedIndex
            BitRate_Kernel.Items.Clear()
            BitRate_Kernel.Items.AddRange(ItemList.ToArray)

            'Seleziona con la logica seguente
            '- Se vuoto seleziona l'ultima
            '--------------------------------------------------
            If LastBitRateIndexSelected < 0 Or (LineProtocol_Kernel <> "" And LineProtocol_Kernel = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)) Then

                BitRate_Kernel.SelectedIndex = BitRate_Kernel.Items.Count - 1

            Else

                BitRate_Kernel.SelectedIndex = LastBitRateIndexSelected

            End If

            'Aggiorna la data bitrate
            '-------------------------------
            DataBitRate_Kernel.Items.Clear()
            DataBitRate_Kernel.Items.AddRange(DataItemList.ToArray)
            For i As Integer = 0 To DataBitRate_Kernel.Items.Count - 1
                ' Same matching as for the application: for example, arbitration 1000 selects data
                ' index 4.
                If CStr(BitRate_Kernel.Items(BitRate_Kernel.SelectedIndex)) = DataBitRate_Kernel.Items(i).ToString.Trim Then
                    DataBitRate_Kernel.SelectedIndex = i
                    Exit For
                End If
            Next

            'Aggiorno il TOOLTIP
            '----------------------------
            If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag = True Then
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXKERCANEXTENDEDID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXKERCANEXTENDEDID", Nothing))
            Else
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "TXKERCANID", Nothing))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, ECTDbClassLibrary.VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "RXKERCANID", Nothing))
            End If


        End If

        'Esegue il resto
        '----------------------------
        Me.SyncKernelBitRates()
        ' The kernel branches end with SyncKernelBitRates and SyncKernelDataBitRate rather than
        ' the Apply methods. When no index from 0 to 3 is selected no list changes, but both still
        ' run.
        Me.SyncKernelDataBitRate()

    End Sub


#End Region


End Class
End Namespace
