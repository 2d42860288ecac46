' Loads the application and kernel communication-line settings of the active device into the
' editor and adapts the form to each line type. Carica_BitRate reads the stored line types,
' bitrates and data bitrates from the device dataset into locals. The method then fills the
' frame-format and line-type combos, and a Select Case per side sets labels, grid headers and
' control visibility. The bitrate lists are filled according to the selected line index, and the
' stored values are selected, with a fallback when they are missing. Each step reads the combo
' contents built by the step before it, so the order of steps matters.
Imports ECTDbClassLibrary
Imports LandaVik
Imports Helpers

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits Form

    ''' <summary>
    ''' Builds the combos and their selections from scratch on each call, clearing the lists before
    ''' refilling them. The SelectedIndex values set in the line Select Case blocks drive every
    ''' later branch, so those blocks must run before the bitrate and frame-format sections.
    ''' </summary>
    Private Sub LoadLineSettings()

        'Verifica attr. comuni
        Dim APP_LINE_COMMUNICATION As String = ""
        Dim KER_LINE_COMMUNICATION As String = ""
        Dim App_Bitrate As Integer
        Dim App_DataBitrate As Integer
        Dim Kernel_Bitrate As Integer
        Dim Kernel_DataBitrate As Integer
        Dim Circ_APP_LINE_COMMUNICATION As Integer
        Dim Circ_KER_LINE_COMMUNICATION As Integer
        Dim LineFlag As Boolean = False


        ' The locals declared above are passed in to be filled from the active device's
        ' DeviceDataSet and the shared remotable agent object. Everything below works from these
        ' values and from the device's extended-ID flags, so the line strings compared later are
        ' whatever this call returns.
        IxdeLio.Generico.SharedVars.JalvaNoObj.Carica_BitRate(IxdeLio.Generico.SharedVars.MyRemotable32AgentInterfaceObj, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, App_Bitrate, App_DataBitrate, Kernel_Bitrate, Kernel_DataBitrate, APP_LINE_COMMUNICATION, KER_LINE_COMMUNICATION, Circ_APP_LINE_COMMUNICATION, Circ_KER_LINE_COMMUNICATION, LineFlag)

        '-- LISTA CANBASEID
        CANFRAMEFORMATLIST_APP.Items.Clear()
        ' Both frame-format combos get the same two localized entries. Later code uses index 0 for
        ' standard frames and index 1 for extended frames, so these entries must stay in this
        ' order.
        CANFRAMEFORMATLIST_APP.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "Lists", "CANFRAME01"))
        CANFRAMEFORMATLIST_APP.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "Lists", "CANFRAME02"))

        CANFRAMEFORMATLIST_KER.Items.Clear()
        CANFRAMEFORMATLIST_KER.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "Lists", "CANFRAME01"))
        CANFRAMEFORMATLIST_KER.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "Lists", "CANFRAME02"))

        '-- LISTA APPLICATIVO
        Line_App.Items.Clear()
        ' The order of these items fixes the index mapping used everywhere below: 0 is CAN 11-bit,
        ' 1 is K-line, 2 is LIN and 3 is remote CAN. Reordering them would break the SelectedIndex
        ' assignments and the bitrate branches that test those indexes.
        Line_App.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_STDID_11bit))
        Line_App.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LINE))
        Line_App.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.LIN))
        ' The remote CAN entry exists only when MiscHelpers.IsEnabled is true. Without it the
        ' combo holds three items, indexes 0 to 2.
        If MiscHelpers.IsEnabled Then
            Line_App.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.REMOTE_CAN_CAN))
        Else
            ' When remote CAN is not offered, a stored remote CAN line is treated as CAN 11-bit.
            ' Without this remap the Select Case would set SelectedIndex = 3 on a three-item
            ' combo, which makes the ComboBox throw ArgumentOutOfRangeException.
            If APP_LINE_COMMUNICATION = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.REMOTE_CAN_CAN) Then
                APP_LINE_COMMUNICATION = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_STDID_11bit)
            End If
        End If
        '--- LISTA KERNEL
        Line_Kernel.Items.Clear()
        Line_Kernel.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_STDID_11bit))
        Line_Kernel.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LINE))
        Line_Kernel.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.LIN))
        ' The kernel combo follows the same rule. The same remote-to-CAN remap applies to
        ' KER_LINE_COMMUNICATION when the remote entry is absent.
        If MiscHelpers.IsEnabled Then
            Line_Kernel.Items.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.REMOTE_CAN_CAN))
        Else
            If KER_LINE_COMMUNICATION = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.REMOTE_CAN_CAN) Then
                KER_LINE_COMMUNICATION = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_STDID_11bit)
            End If
        End If

        ' The cases compare against the display strings returned by FromCodeToString, so the
        ' stored value must match those strings exactly. An empty or unrecognised value falls to
        ' Case Else, which sets up the form the same way as CAN 11-bit.
        Select Case APP_LINE_COMMUNICATION

            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_STDID_11bit)
                '--Label CAN ID
                LabelIndcanbaseLabel_ECU_PC.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                ' The kernel grid columns are relabelled in this application-side Select Case, so
                ' their headers follow the application line type. Each header is built as the
                ' group box caption, a newline, then the localized address label.
                IDGrid.Columns.Item("APP_ELVENO_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_APPEFIID")
                IDGrid.Columns.Item("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                IDGrid.Columns.Item("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                'linea di default
                Line_App.SelectedIndex = 0
                'bit rate can
                LabelBitrateApp.Visible = True
                BitRate_App.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_App.Visible = False
                DataBitRate_App.Visible = False
                ' Row 3 of the layout holds the data-bitrate controls. Setting its height to 0
                ' collapses that row, so hidden controls leave no gap.
                Me.LineBitrateIdLayout.RowStyles.Item(3).Height = 0
                'flag esteso can App
                LayoutExtendedID_App.Visible = True
                'end case CAN_STDID_11bit
            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LINE)
                '--Label KWP2000
                LabelIndcanbaseLabel_ECU_PC.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC")
                ' K-Line reuses the same controls with the KBASE address labels. The ELVENO ID header
                ' keeps the same text for every line type.
                LabelIndcanbaseLabel_PC_ECU.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ELVENO_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_APPEFIID")
                IDGrid.Columns.Item("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC")
                IDGrid.Columns.Item("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC")
                'linea di default
                Line_App.SelectedIndex = 1
                'bit rate k line opzionale
                LabelBitrateApp.Visible = True
                BitRate_App.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_App.Visible = False
                DataBitRate_App.Visible = False
                ' K-line keeps the bitrate combo visible but hides the extended-ID layout. The
                ' frame-format combo is also forced to index 0 further down for this line type.
                Me.LineBitrateIdLayout.RowStyles.Item(3).Height = 0
                'flag esteso can App
                LayoutExtendedID_App.Visible = False

                'end case K_LINE
            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.LIN)
                '--Label LIN
                LabelIndcanbaseLabel_ECU_PC.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ELVENO_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_APPEFIID")
                IDGrid.Columns.Item("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                IDGrid.Columns.Item("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                'linea di default
                Line_App.SelectedIndex = 2
                'bit rate lin
                'bit rate nascosti
                LabelBitrateApp.Visible = False
                ' LIN hides the bitrate controls entirely. No branch below refills BitRate_App for
                ' index 2, so the combo keeps whatever items it already held.
                BitRate_App.Visible = False
                'bit rate opzionale di canFD
                LabelDataBitrate_App.Visible = False
                DataBitRate_App.Visible = False
                Me.LineBitrateIdLayout.RowStyles.Item(3).Height = 0
                'flag esteso can App
                LayoutExtendedID_App.Visible = False
                'end case LIN
            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.REMOTE_CAN_CAN)
                '--Label Remote Can
                LabelIndcanbaseLabel_ECU_PC.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ELVENO_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_APPEFIID")
                IDGrid.Columns.Item("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                IDGrid.Columns.Item("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                'linea di default
                Line_App.SelectedIndex = 3
                'bit rate can
                LabelBitrateApp.Visible = True
                BitRate_App.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_App.Visible = True
                DataBitRate_App.Visible = True
                ' For remote CAN, the collapsed data-bitrate row is expanded to the same height as
                ' row 2, the bitrate row, so the two rows line up.
                Me.LineBitrateIdLayout.RowStyles.Item(3).Height = Me.LineBitrateIdLayout.RowStyles.Item(2).Height
                'flag esteso can App
                LayoutExtendedID_App.Visible = True

            ' This branch is the fallback for unknown or empty line strings. It configures the
            ' form exactly like CAN 11-bit, including SelectedIndex 0, so later branches treat the
            ' device as CAN.
            Case Else
                '--Label CAN ID
                LabelIndcanbaseLabel_ECU_PC.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ELVENO_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_APPEFIID")
                IDGrid.Columns.Item("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                IDGrid.Columns.Item("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                IDGrid.Columns.Item("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                'linea di default
                Line_App.SelectedIndex = 0
                'bit rate can
                LabelBitrateApp.Visible = True
                BitRate_App.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_App.Visible = False
                DataBitRate_App.Visible = False
                Me.LineBitrateIdLayout.RowStyles.Item(3).Height = 0
                'flag esteso can App
                LayoutExtendedID_App.Visible = True

        End Select

        ' The kernel side sets only its own address labels, bitrate visibility and layout. The
        ' kernel grid headers were already set by the application-side Select Case above.
        Select Case KER_LINE_COMMUNICATION

            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_STDID_11bit)
                '--Label CAN ID
                LabelIndcanbaseLabel_ECU_PC_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                'linea di default
                Line_Kernel.SelectedIndex = 0
                'bit rate can
                LabelBitrateKernel.Visible = True
                BitRate_Kernel.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_Kernel.Visible = False
                DataBitRate_Kernel.Visible = False
                Me.LineBitrateIdLayout_Kernel.RowStyles.Item(3).Height = 0
                'flag esteso can Kernel
                LayoutExtendedID_Kernel.Visible = True
                'end case CAN_STDID_11bit
            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LINE)
                '--Label KWP2000
                LabelIndcanbaseLabel_ECU_PC_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU")
                'linea di default
                Line_Kernel.SelectedIndex = 1
                'bit rate k line opzionale
                LabelBitrateKernel.Visible = True
                BitRate_Kernel.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_Kernel.Visible = False
                DataBitRate_Kernel.Visible = False
                LineBitrateIdLayout_Kernel.RowStyles.Item(3).Height = 0
                'flag esteso can kernel
                LayoutExtendedID_Kernel.Visible = False

                'end case K_LINE
            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.LIN)
                '--Label LIN
                LabelIndcanbaseLabel_ECU_PC_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                'linea di default
                Line_Kernel.SelectedIndex = 2
                'bit rate lin
                LabelBitrateKernel.Visible = False
                BitRate_Kernel.Visible = False
                'bit rate opzionale di canFD
                LabelDataBitrate_Kernel.Visible = False
                DataBitRate_Kernel.Visible = False
                LineBitrateIdLayout_Kernel.RowStyles.Item(3).Height = 0
                'flag esteso can kernel
                LayoutExtendedID_Kernel.Visible = False

                'end case LIN
            Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.REMOTE_CAN_CAN)
                '--Label Remote CAN
                LabelIndcanbaseLabel_ECU_PC_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                'linea di default
                Line_Kernel.SelectedIndex = 3
                'bit rate can
                LabelBitrateKernel.Visible = True
                BitRate_Kernel.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_Kernel.Visible = True
                DataBitRate_Kernel.Visible = True
                LineBitrateIdLayout_Kernel.RowStyles.Item(3).Height = Me.LineBitrateIdLayout.RowStyles.Item(2).Height
                'flag esteso can kernel
                LayoutExtendedID_Kernel.Visible = True
            ' An unknown kernel line string falls back to the CAN 11-bit layout and index 0,
            ' matching the application-side fallback.
            Case Else
                '--Label CAN ID
                LabelIndcanbaseLabel_ECU_PC_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                LabelIndcanbaseLabel_PC_ECU_K.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")
                'linea di default
                Line_Kernel.SelectedIndex = 0
                'bit rate can
                LabelBitrateKernel.Visible = True
                BitRate_Kernel.Visible = True
                'bit rate opzionale di canFD
                LabelDataBitrate_Kernel.Visible = False
                DataBitRate_Kernel.Visible = False
                LineBitrateIdLayout_Kernel.RowStyles.Item(3).Height = 0
                'flag esteso can kernel
                LayoutExtendedID_Kernel.Visible = True

        End Select

        ' This call runs only after both line combos have their final SelectedIndex, and before
        ' the bitrate lists are rebuilt below.
        Call UpdateKernelComboState()

        ' Index 0 is CAN 11-bit. Index 2 (LIN) reaches only the final Else, which resets the frame
        ' format and leaves the bitrate items and tooltips unchanged.
        If Line_App.SelectedIndex = 0 Then
            Dim ListaBitRateApp As New List(Of String)() From {
                "100",
                "125",
                "250",
                "500",
                "1000"
            }
            BitRate_App.Items.Clear()
            BitRate_App.Items.AddRange(ListaBitRateApp.ToArray())
            ' The extended-ID flag is read from the device's DevIDVAR entry, keyed by
            ' DeviceKeyWithOrWithoutMultiDeviceId. A true flag selects frame-format index 1 and
            ' the extended-ID tooltips.
            If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag Then
                CANFRAMEFORMATLIST_APP.SelectedIndex = 1
                ' The tooltips on the two base-ID text boxes change with the frame format, so
                ' switching the flag also switches the help text shown for the transmit and
                ' receive IDs.
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXAPPCANEXTENDEDID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXAPPCANEXTENDEDID"))
            Else
                CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXAPPCANID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXAPPCANID"))
            End If

        ElseIf Line_App.SelectedIndex = 1 Then
            BitRate_App.Items.Clear()
            ' Str puts a leading space before non-negative numbers, so Trim is needed to get plain
            ' digits. The matching loop below also trims each item before comparing.
            BitRate_App.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_9600)))
            BitRate_App.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_19200)))
            BitRate_App.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_38400)))
            BitRate_App.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_57600)))
            ' K-line always uses frame-format index 0, whatever the device's extended flag says.
            ' Both ID boxes get the same K-line tooltip.
            CANFRAMEFORMATLIST_APP.SelectedIndex = 0
            GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "KLINEID"))
            GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "KLINEID"))

        ElseIf Line_App.SelectedIndex = 3 Then 'canfd
            ' CAN FD uses the same nominal bitrate list as CAN 11-bit. The data bitrate list
            ' extends it with 2000 and 5000, giving seven entries.
            Dim ListaBitRateApp As New List(Of String)()
            Dim ListaDataBitRateApp As New List(Of String)()

            ListaBitRateApp.Add("100")
            ListaBitRateApp.Add("125")
            ListaBitRateApp.Add("250")
            ListaBitRateApp.Add("500")
            ListaBitRateApp.Add("1000")

            ListaDataBitRateApp.Add("100")
            ListaDataBitRateApp.Add("125")
            ListaDataBitRateApp.Add("250")
            ListaDataBitRateApp.Add("500")
            ListaDataBitRateApp.Add("1000")
            ListaDataBitRateApp.Add("2000")
            ListaDataBitRateApp.Add("5000")

            BitRate_App.Items.Clear()
            BitRate_App.Items.AddRange(ListaBitRateApp.ToArray())
            DataBitRate_App.Items.Clear()
            DataBitRate_App.Items.AddRange(ListaDataBitRateApp.ToArray())

            ' As with plain CAN, the application extended flag selects between frame-format index
            ' 1 with extended tooltips and index 0 with standard tooltips.
            If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag Then
                CANFRAMEFORMATLIST_APP.SelectedIndex = 1
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXAPPCANEXTENDEDID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXAPPCANEXTENDEDID"))
            Else
                CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXAPPCANID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_App, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXAPPCANID"))
            End If
        Else
            ' Only LIN reaches this branch, since indexes 0, 1 and 3 are handled above. The frame
            ' format resets to standard, and the bitrate and data-bitrate lists keep their
            ' previous items.
            CANFRAMEFORMATLIST_APP.SelectedIndex = 0
        End If

        ' The kernel side mirrors the application logic, but reads Kernel_Extended_CAN_Id_Flag and
        ' sets the kernel tooltips and frame-format combo.
        If Line_Kernel.SelectedIndex = 0 Then
            BitRate_Kernel.Items.Clear()
            Dim ListaBitRateKernel As New List(Of String)() From {
                "100",
                "125",
                "250",
                "500",
                "1000"
            }

            BitRate_Kernel.Items.AddRange(ListaBitRateKernel.ToArray())
            If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then
                CANFRAMEFORMATLIST_KER.SelectedIndex = 1
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXKERCANEXTENDEDID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXKERCANEXTENDEDID"))
            Else
                CANFRAMEFORMATLIST_KER.SelectedIndex = 0
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXKERCANID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXKERCANID"))
            End If

        ElseIf Line_Kernel.SelectedIndex = 1 Then
            ' The kernel K-line bitrate list holds the same four K_BITRATE values as the
            ' application list, trimmed of Str's leading space.
            BitRate_Kernel.Items.Clear()
            BitRate_Kernel.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_9600)))
            BitRate_Kernel.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_19200)))
            BitRate_Kernel.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_38400)))
            BitRate_Kernel.Items.Add(Trim(Str(LorneNex.K_BITRATE.BR_KLINE_57600)))
            ' Kernel K-line also forces standard frame format and a shared K-line tooltip on both
            ' kernel ID boxes.
            CANFRAMEFORMATLIST_KER.SelectedIndex = 0
            GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "KLINEID"))
            GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "KLINEID"))

        ElseIf Line_Kernel.SelectedIndex = 3 Then
            ' Kernel CAN FD gets the same five nominal and seven data bitrate entries as the
            ' application side.
            Dim ListaBitRateKer As New List(Of String)()
            Dim ListaDataBitRateKer As New List(Of String)()

            ListaBitRateKer.Add("100")
            ListaBitRateKer.Add("125")
            ListaBitRateKer.Add("250")
            ListaBitRateKer.Add("500")
            ListaBitRateKer.Add("1000")

            ListaDataBitRateKer.Add("100")
            ListaDataBitRateKer.Add("125")
            ListaDataBitRateKer.Add("250")
            ListaDataBitRateKer.Add("500")
            ListaDataBitRateKer.Add("1000")
            ListaDataBitRateKer.Add("2000")
            ListaDataBitRateKer.Add("5000")


            BitRate_Kernel.Items.Clear()
            BitRate_Kernel.Items.AddRange(ListaBitRateKer.ToArray())
            DataBitRate_Kernel.Items.Clear()
            DataBitRate_Kernel.Items.AddRange(ListaDataBitRateKer.ToArray())

            If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then
                CANFRAMEFORMATLIST_KER.SelectedIndex = 1
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXKERCANEXTENDEDID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXKERCANEXTENDEDID"))
            Else
                CANFRAMEFORMATLIST_KER.SelectedIndex = 0
                GetToolTipComponent().SetToolTip(CanIDBaseToEcu_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "TXKERCANID"))
                GetToolTipComponent().SetToolTip(CanIDBaseToPC_Kernel, IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "ToolTip", "RXKERCANID"))
            End If

        Else
            ' Kernel LIN: the frame format resets to standard, and the kernel bitrate items stay
            ' untouched.
            CANFRAMEFORMATLIST_KER.SelectedIndex = 0
        End If

        '-- Imposta Bitrate App
        For Circ_APP_LINE_COMMUNICATION = 0 To BitRate_App.Items.Count - 1
            ' The stored integer is compared as text with each trimmed item, and the first match
            ' wins. For example, App_Bitrate = 500 against the CAN list matches "500" at index 3.
            ' The loop counter reuses the Circ_APP_LINE_COMMUNICATION local.
            If CStr(App_Bitrate) = Me.BitRate_App.Items(Circ_APP_LINE_COMMUNICATION).ToString.Trim Then
                BitRate_App.SelectedIndex = Circ_APP_LINE_COMMUNICATION
                Exit For
            End If
        Next
        ' Items.Clear leaves SelectedIndex at -1, so -1 here means no item matched. The fallback
        ' is the last item: a stored 800 on CAN selects "1000", and on K-line it selects the
        ' BR_KLINE_57600 entry. An empty list gives Count - 1 = -1, which leaves no selection.
        If BitRate_App.SelectedIndex = -1 Then
            BitRate_App.SelectedIndex = BitRate_App.Items.Count - 1
        End If

        '-- Imposta DataBitrate App
        For Circ_APP_LINE_COMMUNICATION = 0 To DataBitRate_App.Items.Count - 1
            ' The data bitrate is matched the same way. It only changes the visible selection when
            ' the line is remote CAN, because the list is refilled only in that branch.
            If CStr(App_DataBitrate) = Me.DataBitRate_App.Items(Circ_APP_LINE_COMMUNICATION).ToString.Trim Then
                DataBitRate_App.SelectedIndex = Circ_APP_LINE_COMMUNICATION
                Exit For
            End If
        Next
        ' The data-bitrate fallback is the first item, not the last. For example, a stored 3000 is
        ' not in the list, so "100" is selected.
        If DataBitRate_App.SelectedIndex = -1 Then
            DataBitRate_App.SelectedIndex = 0
        End If
        'impostaz. Bitrate Kernel

        For Circ_APP_LINE_COMMUNICATION = 0 To BitRate_Kernel.Items.Count - 1
            ' The kernel bitrate match uses the same text comparison and the same loop variable as
            ' the application side. A stored 250 on a CAN kernel line selects index 2.
            If CStr(Kernel_Bitrate) = Me.BitRate_Kernel.Items(Circ_APP_LINE_COMMUNICATION).ToString.Trim Then
                BitRate_Kernel.SelectedIndex = Circ_APP_LINE_COMMUNICATION
                Exit For
            End If
        Next
        ' With no kernel match, the highest listed rate is chosen, as on the application side.
        If BitRate_Kernel.SelectedIndex = -1 Then
            BitRate_Kernel.SelectedIndex = BitRate_Kernel.Items.Count - 1
        End If

        For Circ_KER_LINE_COMMUNICATION = 0 To DataBitRate_Kernel.Items.Count - 1
            ' The kernel data bitrate match uses the separate Circ_KER_LINE_COMMUNICATION counter
            ' but otherwise follows the application data-bitrate logic.
            If CStr(Kernel_DataBitrate) = Me.DataBitRate_Kernel.Items(Circ_KER_LINE_COMMUNICATION).ToString.Trim Then
                DataBitRate_Kernel.SelectedIndex = Circ_KER_LINE_COMMUNICATION
                Exit For
            End If
        Next
        ' As on the application side, an unmatched kernel data bitrate falls back to the first
        ' entry, "100" when the CAN FD list was loaded.
        If DataBitRate_Kernel.SelectedIndex = -1 Then
            DataBitRate_Kernel.SelectedIndex = 0
        End If
    End Sub

End Class
End Namespace
