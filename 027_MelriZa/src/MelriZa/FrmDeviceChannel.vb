Imports LandaVik
Imports LandaVik.ECTPointer
Imports IxneLor.FormAndControlModule
Imports LandaVik.UtilitiesModule
Imports ECTDbClassLibrary.JalvaNo
Imports VallaLin
Imports ECTCommLibrary.SyneBex
Imports TalvaLor
Imports DevComponents.DotNetBar
Imports LandaVik.DataType
Imports App.Devices
Imports AppState
Imports StreamCopy
Imports BitSequenceConversion
Imports Dialogs
Namespace MelriZa
Public Class FrmDeviceChannel
    '******************************* INDEXES *************
    Private DeviceIndex() As Integer
    ''' <summary>
    ''' Kept parallel to ListaDescrittori.Items: entry i holds the software category of descriptor
    ''' item i. Popola_ComboBox_calibration appends to both together, and AggiornaListaDescrittori
    ''' and ListaDescrittori_SelectedIndexChanged read it by the item's index, so both lists must be
    ''' cleared and filled as a pair.
    ''' </summary>
    Private PreviousSoftwareCategories As New List(Of LorneNex.SoftwareCategory)
    ''' <summary>
    ''' Parallel to ListaDescrittori.Items like PreviousSoftwareCategories: it holds the calibration
    ''' extension of each item, e.g. "TAB" for a table item, or the
    ''' CustomDescriptorCalibrationExtension value (or "") for a descriptor item.
    ''' </summary>
    Private PreviousExtensions As New List(Of String)

    'VARIABILI FORM
    Private Redraw_control_from_variable_DbDeviceDiverso As DisplayFormStateClass.Redraw_control_from_variable_DbDeviceDiverso_Type
    ''' <summary>
    ''' Line string of the first updatable control whose device id is found in DevIDVAR; "" means no
    ''' line constraint. AggiornaListaDevices uses it to sort devices into compatible and set-aside
    ''' rows, and SelezioneOk warns when the chosen device's line differs.
    ''' </summary>
    Private MultimediaApplication As String = ""
    ''' <summary>
    ''' Bit rate paired with MultimediaApplication; 0 means no bit-rate constraint. It is compared
    ''' with each device's BitRate value when the device list is built and with the chosen row's
    ''' BitRate cell in SelezioneOk.
    ''' </summary>
    Private MultimediairdApplication As Integer = 0
    Private ReadOnly dt As System.Data.DataTable
    ''' <summary>
    ''' View returned by GetCurrentBaseView for the current table; AggiornaListaCanali sets its
    ''' RowFilter and binds it to ListaCanali, so the grid shows only rows that pass that filter.
    ''' </summary>
    Private RealView As System.Data.DataView
    ''' <summary>
    ''' Working copy of the Groups table, pruned of groups with no visible rows, turned into a
    ''' sorted table and then disposed inside AggiornaListaGruppi.
    ''' </summary>
    Private dt2 As System.Data.DataTable
    ''' <summary>
    ''' Tag of the selected group node; "" (or Nothing, for the root node) means no group filter. It
    ''' becomes a GroupID LIKE filter in AggiornaListaCanali and is copied to
    ''' DisplayState.LastMessage on confirm so the next opening can reselect the same group.
    ''' </summary>
    Private CurrentTreeSelectedGroups As String = ""
    ''' <summary>
    ''' True while AggiornaListaDevices rebuilds the grids, so the SelectionChanged events raised as
    ''' rows are added do not load a channel list.
    ''' </summary>
    Private LoadingDeviceList As Boolean
    ''' <summary>
    ''' Holds MdiController.IsRemoteSessionOpen as it was when the form started, since
    ''' initialization forces that flag False; FormClosed writes it back.
    ''' </summary>
    Private ControlClosing As Boolean
    ''' <summary>
    ''' Column names built from the language index, so index 2 gives "VarNameL2" here and "DescL2"
    ''' in Desc_KEY2; they select the localized name and description columns of the channel table.
    ''' </summary>
    Private Desc_KEY1 As String
    Private Desc_KEY2 As String
    ''' <summary>
    ''' Index to select in CalibrationComboBox when it is rebuilt. It starts from
    ''' Settings.CalibrationIndex in calibration mode and, after each rebuild, holds the index that
    ''' ended up selected.
    ''' </summary>
    Private Pendent_SelectedGroupTab As Integer
    ''' <summary>
    ''' Name and category of the calibration type being browsed; it drives the CalibrationTypes
    ''' lookup, the address read in AggiornaListaCanali and is cloned into Settings.CalibrationType
    ''' on confirm.
    ''' </summary>
    Private CalibrationTypeModel As DisplayState.SoftwareInfo = New DisplayState.SoftwareInfo()
    ''' <summary>
    ''' FileName cell of the selected device row, which may carry a "#id" sub-device suffix; every
    ''' refresh passes it to SetCurrentDatabase as the database to use.
    ''' </summary>
    Private FileDeviceEcu As String
    ''' <summary>
    ''' True while AggiornaListaDescrittori fills and selects descriptor items, so the
    ''' SelectedIndexChanged handlers of ListaDescrittori and CalibrationComboBox skip reloading in
    ''' the middle of the fill.
    ''' </summary>
    Private enablereload As Boolean

    ''' <summary>
    ''' Releases this form's own database: the cached views are cleared first, then the dataset is
    ''' disposed, and the collapsed panel and emptied grid leave nothing bound when the form is
    ''' disposed.
    ''' </summary>
    Private Sub FrmDeviceChannel_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = Nothing
        Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = Nothing
        If Redraw_control_from_variable_DbDeviceDiverso.Dataset IsNot Nothing Then
            Redraw_control_from_variable_DbDeviceDiverso.Dataset.Dispose()
            Redraw_control_from_variable_DbDeviceDiverso = Nothing
        End If

        SplitDeviceChannel.Panel2Collapsed = True
        ListaDevice.Rows.Clear()
        ListaDevice.Columns.Clear()
        TestoDaRicercare.Text = ""
        ' Puts back the remote-session flag that InizializzazioneDevices saved and then set False.
        MdiController.IsRemoteSessionOpen = ControlClosing

        Me.Dispose()
    End Sub

    Private Sub FrmDeviceChannel_KeyDown(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.Forms.KeyEventArgs) _
                                   Handles Me.KeyDown
        Select Case e.KeyCode

            Case Keys.Escape
                ' Escape keeps the column widths and closes, but unlike EsciAnnullando it leaves
                ' DisplayState.Settings and PageRecords as they are.
                ScriviSizeColonne()
                Me.Close()
        End Select
    End Sub

    Private Sub FrmDeviceChannel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ToolTip1.SetToolTip(TestoDaRicercare, Trim(MdiController.GetLocalizedText("ToolTip", "LIKEOPERATOR", Nothing)))
        ListaCanali.Visible = False
        ' The hidden channel list gets its window here, before it is bound: Mono's DataGridView
        ' rebinds as its handle is made, rebuilding the bound columns, and the list would otherwise
        ' get it when AggiornaListaCanali first shows it, losing its headers and hidden columns.
        Dim listHandle As IntPtr = ListaCanali.Handle

        ' The whole population runs synchronously inside Load, so the form is built and the
        ' earlier selection restored before it is first used.
        InizializzazioneDevices()

        ' The timer watches DisplayState.CloseRequested and IsRightToLeft and cancels the form out
        ' when either becomes set.
        ReloadTimer.Enabled = True

    End Sub
    ''' <summary>
    ''' Restores each channel column's width from the device settings store, keyed by
    ''' "TableName.DataPropertyName" under "ColumnSize". A width is applied only when the key exists
    ''' and Val of the text is above 0, so "120" sets 120 while a missing key or "0" keeps the width
    ''' the binding gave.
    ''' </summary>
    Sub LeggiSizeColonne()
        Dim ColumnWidthValue As String
        Dim foundValue As Boolean
        For Each column As System.Windows.Forms.DataGridViewColumn In ListaCanali.Columns

            ColumnWidthValue = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, DisplayState.Settings.TableName & "." & column.DataPropertyName, "ColumnSize", foundValue)
            If foundValue Then
                If Val(ColumnWidthValue) > 0 Then
                    column.Width = Val(ColumnWidthValue)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves each channel column's width under the same key LeggiSizeColonne reads; Str(85) gives "
    ''' 85", trimmed to "85" before it is stored.
    ''' </summary>
    Sub ScriviSizeColonne()
        For Each column As System.Windows.Forms.DataGridViewColumn In ListaCanali.Columns
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, DisplayState.Settings.TableName & "." & column.DataPropertyName, "ColumnSize", Trim(Str(column.Width)), False, False)
        Next
    End Sub
    ''' <summary>
    ''' Prepares the form: decides whether a calibration context exists, builds the device list,
    ''' restores the earlier device and channel selection and, in channel mode, loads groups,
    ''' descriptors, calibrations and channels for the selected device.
    ''' </summary>
    Sub InizializzazioneDevices()
        Dim abilita As Boolean
        Dim tmpcoll As Boolean
        Dim ril As String

        SplitDeviceDescrittore.Panel2Collapsed = True
        SplitDescrittoreTabella.Panel2Collapsed = True
        abilita = False
        ' abilita becomes True only when the control cache for the pending form holds at least one
        ' updatable control; without one, the stored calibration index and type are reset below.
        If DisplayState.PendingCount >= 0 Then
            If DisplayState.ControlCache.ContainsKey(DisplayState.PendingCount) Then
                For Each ctrlwin_read As CtrlWinClass In DisplayState.ControlCache(DisplayState.PendingCount).Values
                    If ctrlwin_read.CtrlAggiornabile Then
                        abilita = True
                        Exit For
                    End If
                Next
            End If
        End If
        If abilita = False Then
            DisplayState.Settings.CalibrationIndex = 0
            DisplayState.Settings.CalibrationType = New DisplayState.SoftwareInfo()
        End If
        ' In calibration mode the device list is locked, the descriptor panel is shown and the
        ' pending calibration index comes from the settings; when a calibration type name is
        ' already fixed, the descriptor list and combo are disabled as well.
        If DisplayState.Settings.CalibrationMode Then
            ListaDevice.Enabled = False
            SplitDeviceDescrittore.Panel2Collapsed = False
            Pendent_SelectedGroupTab = DisplayState.Settings.CalibrationIndex
            CalibrationTypeModel = CType(DisplayState.Settings.CalibrationType.Clone, DisplayState.SoftwareInfo)
            If DisplayState.Settings.CalibrationType.GetName() <> "" Then

                ListaDescrittori.Enabled = False
                CalibrationComboBox.Enabled = ListaDescrittori.Enabled
            End If
        End If
        SplitDeviceChannel.Panel2Collapsed = True

        ' The remote-session flag is saved in ControlClosing and cleared for the form's lifetime;
        ' FormClosed restores it.
        ControlClosing = MdiController.IsRemoteSessionOpen
        MdiController.IsRemoteSessionOpen = False


        BitSequenceHelper.Initialize()

        Carico_lingua_form(MdiController.LanguageDataSet, DisplayState.TitleText, Me, Me.Name, False)

        Desc_KEY1 = "VarNameL" & Trim(Str(DisplayState.LanguageIndex))
        Desc_KEY2 = "DescL" & Trim(Str(DisplayState.LanguageIndex))

        ListaCanali.MultiSelect = False

        ' The device grid is built before the stored device is looked up below; LoadingDeviceList
        ' keeps its selection events from loading channels meanwhile.
        AggiornaListaDevices()

        Me.Visible = True
        Me.Refresh()

        ' With no device file name in the settings, a stored device id is read and, when one is
        ' returned, passed to AppUtilities.SaveDeviceInformation before the grid match below runs.
        If DisplayState.Settings.DeviceFileName = "" Then
            ril = MdiController.DeviceXmlStore.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID
            If ril <> "" Then
                AppUtilities.SaveDeviceInformation(ril)
            End If
        End If


        ' Finds the stored device by a case-insensitive compare with the FileName cell, selects
        ' and scrolls to the first match and marks tmpcoll; sub-device rows named "NAME#id" match
        ' only when the stored name carries the same suffix.
        If DisplayState.Settings.DeviceFileName <> "" Then
            For Each itm As System.Windows.Forms.DataGridViewRow In ListaDevice.Rows()
                If UCase(CType(itm.Cells("FileName").Value, String)) = UCase(DisplayState.Settings.DeviceFileName) Then
                    itm.Selected = True
                    ListaDevice.FirstDisplayedScrollingRowIndex = itm.Index
                    tmpcoll = True
                    Exit For
                Else
                    itm.Selected = False
                End If
            Next

        End If
        ' With no match the device list is unlocked and device and calibration settings are
        ' cleared; with a match in calibration mode, an updatable control hides the device panel,
        ' otherwise the list is unlocked and the index reset.
        If Not tmpcoll Then
            ListaDevice.Enabled = True
            DisplayState.Settings.LineString = ""
            DisplayState.Settings.DeviceFileName = ""
            DisplayState.Settings.DeviceKey = ""
            DisplayState.Settings.CalibrationIndex = 0
        Else
            If DisplayState.Settings.CalibrationMode Then
                If abilita Then
                    SplitDeviceChannel.Panel1Collapsed = True
                Else
                    ListaDevice.Enabled = True
                    DisplayState.Settings.CalibrationIndex = 0
                End If
            End If
        End If
        Me.Refresh()
        ' In channel mode the channel panel opens and row 0 is selected when nothing is.
        ' AggiornaListaGruppi runs first because it sets Settings.ElfOriented, and
        ' AggiornaListaCanali runs last because it reads ListaDescrittori.Text and
        ' CalibrationComboBox.SelectedIndex.
        If ListaDevice.Rows.Count > 0 Then
            If DisplayState.Settings.SelectChannel Then
                SplitDeviceChannel.Panel2Collapsed = False

                If ListaDevice.SelectedCells.Count = 0 Then ListaDevice.Rows(0).Selected = True

                FileDeviceEcu = CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("FileName").Value, String)
                AggiornaListaGruppi()
                AggiornaListaDescrittori()
                AggiornaListaCalibrazioni()
                AggiornaListaCanali(ListaCanali)

                ' Reselects the channel recorded in PageRecords(0): ELF-oriented devices match by
                ' Caption and then by Group as TabAdr, others by Row as OffsetByte and then by
                ' Group. PageRecords must hold at least one entry here.
                If DisplayState.Settings.ElfOriented Then
                    If DisplayState.PageRecords(0).Caption <> "" Then
                        RicercaCanalePerNome(DisplayState.PageRecords(0).Caption)
                    ElseIf DisplayState.PageRecords(0).Group >= 0 Then
                        RicercaCanalePerTabAdr(DisplayState.PageRecords(0).Group)
                    End If
                Else
                    If DisplayState.PageRecords(0).Row >= 0 Then
                        RicercaCanalePerOffsetByte(DisplayState.PageRecords(0).Row)
                    ElseIf DisplayState.PageRecords(0).Group >= 0 Then
                        RicercaCanalePerTabAdr(DisplayState.PageRecords(0).Group)
                    End If
                End If
            End If
        End If

        Me.Refresh()

        ' nella call mi sono salvato l'indice per scrollare opportunamente la dgrid
        ' visto che l'indicizzazione del ds era ben nota
        If DisplayState.Settings.DeviceFileName <> "" Then
            ' This second pass compares case-sensitively and does not stop at the first match, so
            ' the last matching row decides the scroll position.
            For Each itm As System.Windows.Forms.DataGridViewRow In ListaDevice.Rows()
                If CType(itm.Cells("FileName").Value, String) = DisplayState.Settings.DeviceFileName Then
                    ListaDevice.FirstDisplayedScrollingRowIndex = itm.Index
                End If
            Next
        End If

        ' In calibration mode a descriptor must be selected for later filters, so the first item
        ' is taken when none is.
        If DisplayState.Settings.CalibrationMode Then
            If ListaDescrittori.Items.Count > 0 Then
                If ListaDescrittori.SelectedIndex < 0 Then
                    ListaDescrittori.SelectedIndex = 0
                    ListaDescrittori.Text = ListaDescrittori.Items.Item(0).ToString
                End If
            End If
        End If
        Me.Refresh()


        ' This handler is wired in code rather than with Handles so AggiornaListaCalibrazioni can
        ' detach it while rebuilding the combo nodes.
        AddHandler CalibrationComboBox.SelectedIndexChanged, AddressOf CalibrationComboBox_SelectedIndexChanged

        SelectB.Visible = True
        CancelB.Visible = True
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds ListaDevice from the Devices table. Compatible devices are added first and
    ''' set-aside devices collected in ListaDevice_Scartati are appended after them. Multi-device
    ''' entries become one row per sub-device id, and each row keeps its Devices row index in a
    ''' hidden column.
    ''' </summary>
    Sub AggiornaListaDevices()
        Dim strCptemp As String
        Dim Velocitatemp As Integer
        Dim DeviceDescriptiontemp As String
        Dim devicenametemp As String
        Dim strEncryptiontemp As String
        Dim DeviceEFIIDtemp As String
        Dim ctrltemp As Integer
        Dim ElvenoIdtemp As Integer
        Dim DeviceIndextemp As Integer
        Dim Imageencr As Image


        Dim SottoDevices As Boolean
        Dim aux_str_ar() As String
        Dim aux_str_as() As String
        Dim VoceOk As Boolean
        Dim auxdbgv As Boolean


        Dim deviceVisibleAux As Boolean
        Dim appar As Boolean


        DeviceDescriptiontemp = ""
        devicenametemp = ""
        strEncryptiontemp = ""
        DeviceEFIIDtemp = ""
        LoadingDeviceList = True

        ' Takes the line and bit rate of the first updatable control whose device id is known to
        ' the first server node; these become the compatibility constraints used below.
        If DisplayState.PendingCount >= 0 Then
            If DisplayState.ControlCache.ContainsKey(DisplayState.PendingCount) Then
                For Each ctrlwin_read As CtrlWinClass In DisplayState.ControlCache(DisplayState.PendingCount).Values
                    If ctrlwin_read.CtrlAggiornabile Then
                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(ctrlwin_read.DbMisBasePuro_get()) Then
                            MultimediaApplication = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(ctrlwin_read.DbMisBasePuro_get()).LineString_Application
                            MultimediairdApplication = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(ctrlwin_read.DbMisBasePuro_get()).BitRate_Application
                            Exit For
                        End If
                    End If
                Next
            End If
        End If


        ' Rows.Add passes values by position: FileName, image, Description, ELVENO ID, Line, BitRate,
        ' DeviceIndexColumn. Any change to this column order must be made in every Rows.Add below
        ' and in both grids.
        ListaDevice.Columns.Clear()

        ' accrocco per evitare di passare immagine in datasource inserendo i dati a mano
        ListaDevice.Columns.Add("FileName", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_NAME_COLUMN", Nothing)))
        ListaDevice.Columns("FileName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ' The image column shows a key, lock or empty icon per device and is visible only when the
        ' store reports encrypted devices.
        Dim columnImageEnc As DataGridViewImageColumn = New DataGridViewImageColumn()
        columnImageEnc.Name = "EncryptionColumn"
        columnImageEnc.HeaderText = "K"
        ListaDevice.Columns.Add(columnImageEnc)
        ListaDevice.Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        ListaDevice.Columns("EncryptionColumn").Width = 25
        ListaDevice.Columns("EncryptionColumn").Resizable = DataGridViewTriState.False

        ListaDevice.Columns("EncryptionColumn").Visible = MdiController.DeviceXmlStore.ThereAreEncryptedDevices

        ListaDevice.Columns.Add("Description", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_DESCRIPTION_COLUMN", Nothing)))

        ListaDevice.Columns.Add("ELVENO ID", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_EFIID_COLUMN", Nothing)))
        ListaDevice.Columns("ELVENO ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice.Columns.Add("Line", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_LINE_COLUMN", Nothing)))
        ListaDevice.Columns("Line").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice.Columns.Add("BitRate", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_BITRATE_COLUMN", Nothing)))
        ListaDevice.Columns("BitRate").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ' Hidden column holding the device's row index in the Devices table, so code working from
        ' a grid row, including "#" sub-device rows, can reach the source row again.
        ListaDevice.Columns.Add("DeviceIndexColumn", "")
        ListaDevice.Columns("DeviceIndexColumn").Visible = False

        ListaDevice.Rows.Clear()

        ' Same layout as ListaDevice, so its cells can be read back by name and appended to
        ' ListaDevice after the loop.
        ListaDevice_Scartati.Columns.Clear()

        ' accrocco per evitare di passare immagine in datasource inserendo i dati a mano
        ListaDevice_Scartati.Columns.Add("FileName", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_NAME_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns("FileName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        Dim columnImageEnc_Scartate As DataGridViewImageColumn = New DataGridViewImageColumn()
        columnImageEnc_Scartate.Name = "EncryptionColumn"
        columnImageEnc_Scartate.HeaderText = ""
        ListaDevice_Scartati.Columns.Add(columnImageEnc_Scartate)
        ListaDevice_Scartati.Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        ListaDevice_Scartati.Columns("EncryptionColumn").Width = 25
        ListaDevice_Scartati.Columns("EncryptionColumn").Resizable = DataGridViewTriState.False

        ListaDevice_Scartati.Columns("EncryptionColumn").Visible = MdiController.DeviceXmlStore.ThereAreEncryptedDevices

        ListaDevice_Scartati.Columns.Add("Description", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_DESCRIPTION_COLUMN", Nothing)))

        ListaDevice_Scartati.Columns.Add("ELVENO ID", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_EFIID_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns("ELVENO ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice_Scartati.Columns.Add("Line", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_LINE_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns("Line").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice_Scartati.Columns.Add("BitRate", Trim(MdiController.GetLocalizedText("frmDeviceChannel", "DEVICE_BITRATE_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns("BitRate").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice_Scartati.Columns.Add("DeviceIndexColumn", "")
        ListaDevice_Scartati.Columns("DeviceIndexColumn").Visible = False

        ListaDevice_Scartati.Rows.Clear()

        ' Only rows flagged Main and not Unsupported are listed; all other rows are skipped
        ' without being set aside.
        For ctrltemp = 0 To MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows.Count - 1
            devicenametemp = UCase(CStr(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("DeviceName")))
            ElvenoIdtemp = MdiController.DeviceXmlStore.GetDevice_ToEcu_App_ELVENO_Id(ctrltemp)
            strCptemp = CStr(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("Line"))
            Velocitatemp = CInt(Val(CStr(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("BitRate"))))
            DeviceDescriptiontemp = CStr(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("Description"))
            ' The ELVENO ID is shown in hex, so 291 becomes "0x123".
            DeviceEFIIDtemp = "0x" & Hex(ElvenoIdtemp)
            ' Icon choice: Encrypted with CP gives the key image, Encrypted without CP the lock,
            ' and unencrypted devices the empty image.
            If MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("Encrypted") Then
                If MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("CP") Then
                    Imageencr = My.Resources.chiave
                Else
                    Imageencr = My.Resources.lock
                End If
            Else
                Imageencr = My.Resources.emptyimage
            End If

            If MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("Main") Then
                If Not MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("Unsupported") Then
                    ' For multi-device entries the sub-device ids come from splitting the
                    ' ToEcu_App_CAN_Id_MultiDevice text on whitespace, and one row is added per
                    ' id.
                    SottoDevices = MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("MultiDevice")
                    aux_str_ar = {}
                    aux_str_as = {}
                    If SottoDevices Then
                        aux_str_ar = CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("ToEcu_App_CAN_Id_MultiDevice"), String).Trim().Split()
                        aux_str_as = CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("App_CAN_Id_MultiDevice"), String).Trim().Split()
                    End If
                    VoceOk = True
                    ' In calibration mode a device is listed only when its main, setup and learn
                    ' descriptor counts add to more than 0, e.g. 0 + 2 + 0 = 2 lists it, while 0 +
                    ' 0 + 0 drops it without setting it aside.
                    If DisplayState.Settings.CalibrationMode Then
                        deviceVisibleAux = (CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("ChildrenCount"), Integer) < 0)
                        appar = (CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("MainCalibrationDescriptorsCount"), Integer) +
                                 CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("SetupCalibrationDescriptorsCount"), Integer) +
                                 CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(ctrltemp).Item("LearnCalibrationDescriptorsCount"), Integer)) > 0

                        VoceOk = appar
                    End If

                    If VoceOk Then

                        ' A device is compatible when each constraint is empty or matches: with
                        ' MultimediairdApplication 500, a device whose BitRate is 250 fails and
                        ' goes to the Else branch, while with 0 any bit rate passes.
                        If (MultimediaApplication = "" Or MultimediaApplication = strCptemp) And (MultimediairdApplication = 0 Or MultimediairdApplication = Velocitatemp) Then
                            If DisplayState.Settings.DeviceFilter = "" Then
                                auxdbgv = True
                                If auxdbgv Then
                                    If Not SottoDevices Then
                                        ' The BitRate cell shows GetDevice_Applied_BitRate, while
                                        ' the compatibility test above used the raw BitRate field,
                                        ' and the last value is the Devices row index for the
                                        ' hidden column.
                                        ListaDevice.Rows.Add(devicenametemp, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                    Else
                                        For Each aux_str_app As String In aux_str_ar
                                            Dim myInt As Integer
                                            ' A sub-device's ELVENO ID is ValEsa of its id divided by
                                            ' 8, and CInt rounds a tie to the nearest even number.
                                            ' A value of 100 gives 12.5, then 12, shown as "0xC".
                                            myInt = CInt(ValEsa(aux_str_app) / 8)
                                            DeviceEFIIDtemp = "0x" & Hex(myInt) 'come device-name provo a mette ancheil canbus che mi d'e' univoco
                                            ListaDevice.Rows.Add(devicenametemp & "#" & aux_str_app, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                        Next
                                    End If
                                Else

                                    ListaDevice_Scartati.Rows.Add(devicenametemp, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                End If
                            Else
                                '------------------------------------------------------------------------------------------------------
                                If ElvenoIdtemp = DisplayState.Settings.RequiredElvenoId Then

                                    If Not SottoDevices Then
                                        ListaDevice.Rows.Add(devicenametemp, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                    Else
                                        For Each aux_str_app As String In aux_str_ar
                                            Dim myInt As Integer
                                            myInt = CInt(ValEsa(aux_str_app) / 8)
                                            DeviceEFIIDtemp = "0x" & Hex(myInt)
                                            ListaDevice.Rows.Add(devicenametemp & "#" & aux_str_app, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                        Next
                                    End If
                                Else

                                    If Not SottoDevices Then
                                        ListaDevice_Scartati.Rows.Add(devicenametemp, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                    Else
                                        For Each aux_str_app As String In aux_str_ar
                                            Dim myInt As Integer
                                            myInt = CInt(ValEsa(aux_str_app) / 8)
                                            DeviceEFIIDtemp = "0x" & Hex(myInt)
                                            ListaDevice_Scartati.Rows.Add(devicenametemp & "#" & aux_str_app, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' Incompatible devices are set aside only when a device filter is set;
                            ' with no filter they are left out of both grids.
                            If DisplayState.Settings.DeviceFilter <> "" Then
                                If Not SottoDevices Then
                                    ListaDevice_Scartati.Rows.Add(devicenametemp, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                Else
                                    For Each aux_str_app As String In aux_str_ar
                                        Dim myInt As Integer
                                        myInt = CInt(ValEsa(aux_str_app) / 8)
                                        DeviceEFIIDtemp = "0x" & Hex(myInt)
                                        ListaDevice_Scartati.Rows.Add(devicenametemp & "#" & aux_str_app, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, MdiController.DeviceXmlStore.GetDevice_Applied_BitRate(ctrltemp), ctrltemp)
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ListaDevice_Scartati.Refresh()

        ' Appends the set-aside rows after the compatible ones. A row whose FileName is empty or
        ' Nothing is skipped, since VB compares Nothing equal to "".
        For ctrltemp = 0 To ListaDevice_Scartati.Rows.Count - 1
            devicenametemp = CType(ListaDevice_Scartati.Rows(ctrltemp).Cells("FileName").Value, String)
            If devicenametemp <> "" Then

                DeviceDescriptiontemp = CType(ListaDevice_Scartati.Rows(ctrltemp).Cells("Description").Value, String)

                strCptemp = CType(ListaDevice_Scartati.Rows(ctrltemp).Cells("Line").Value, String)
                ' The BitRate cell is read back as an integer and written as text, so the appended
                ' row shows the same applied bit rate.
                Velocitatemp = CType(ListaDevice_Scartati.Rows(ctrltemp).Cells("BitRate").Value, Integer)

                DeviceEFIIDtemp = CType(ListaDevice_Scartati.Rows(ctrltemp).Cells("ELVENO ID").Value, String)

                'Devveo aggiungere qua l'index dello status nella table 
                DeviceIndextemp = CType(ListaDevice_Scartati.Rows(ctrltemp).Cells("DeviceIndexColumn").Value, Integer)

                ' The icon is worked out again from the Devices row named by the hidden index
                ' column, instead of copying the image cell.
                If MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(DeviceIndextemp).Item("Encrypted") Then
                    If MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(DeviceIndextemp).Item("CP") Then
                        Imageencr = My.Resources.chiave
                    Else
                        Imageencr = My.Resources.lock
                    End If
                Else
                    Imageencr = My.Resources.emptyimage
                End If
                ListaDevice.Rows.Add(devicenametemp, Imageencr, DeviceDescriptiontemp, DeviceEFIIDtemp, strCptemp, CStr(Velocitatemp), DeviceIndextemp)
                ' Each cell of the appended row is painted red when no filter is set and both a
                ' line and a bit rate constraint exist; lista_device_selectionChanged checks that
                ' red colour to show message 96.
                If DisplayState.Settings.DeviceFilter = "" Then
                    If MultimediaApplication <> "" And MultimediairdApplication <> 0 Then
                        For i As Integer = 0 To ListaDevice.Columns.Count - 1
                            ListaDevice.Rows(ListaDevice.Rows.Count - 1).Cells(i).Style.BackColor = Color.Red
                        Next
                    End If
                End If
            End If
        Next
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        ' Selection events are handled again from here on.
        LoadingDeviceList = False
    End Sub

    Private Sub btn_annulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelB.Click

        EsciAnnullando()

    End Sub
    ''' <summary>
    ''' Cancels: clears the device and calibration settings, replaces PageRecords with one reset
    ''' entry, saves column widths and closes, so callers see no device chosen.
    ''' </summary>
    Sub EsciAnnullando()
        DisplayState.Settings.LineString = ""
        DisplayState.Settings.DeviceFileName = ""
        DisplayState.Settings.DeviceKey = ""
        DisplayState.Settings.CalibrationIndex = 0
        DisplayState.Settings.CalibrationType = New DisplayState.SoftwareInfo()
        ' ReDim without Preserve drops all earlier records and leaves one new element, which Reset
        ' then initializes.
        ReDim DisplayState.PageRecords(0)
        DisplayState.PageRecords(0).Reset()

        ScriviSizeColonne()

        Me.Close()
    End Sub
    Private Sub btn_seleziona_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectB.Click
        SelezioneOk()
    End Sub
    ''' <summary>
    ''' Confirms the selection. It returns without closing when nothing valid is chosen, warns on
    ''' line or bit-rate mismatch, stores the device, calibration index and type, fills PageRecords
    ''' from the chosen channels and closes.
    ''' </summary>
    Sub SelezioneOk()
        Dim strCptemp As String
        Dim Velocitatemp As Integer
        Dim ctrltemp As Integer
        Dim SelezioneValida As Boolean

        ' Validity depends on the mode: in multi-selection channel mode at least one Chk box in
        ' the visible list must be ticked, in single channel mode a channel row must be selected,
        ' and in device-only mode a device row must be selected.
        If DisplayState.Settings.SelectChannel Then
            If DisplayState.Settings.SingleSelection = False Then
                If ListaCanali.Visible Then
                    For ctrltemp = 0 To ListaCanali.Rows.Count - 1
                        If CType(ListaCanali.Rows(ctrltemp).Cells("Chk").Value, Boolean) Then
                            SelezioneValida = True
                            Exit For
                        End If
                    Next
                End If
                If Not SelezioneValida Then Exit Sub
            Else
                If ListaCanali.SelectedRows.Count = 0 Then Exit Sub
            End If
        Else
            If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        End If

        ' Line and bit rate of the selected device are compared with the constraints; each
        ' mismatch shows an OkOnly message (196 for the line, 195 for the bit rate) and the
        ' selection still goes ahead.
        strCptemp = CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("Line").Value, String)
        Velocitatemp = Val(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("BitRate").Value)

        If MultimediaApplication <> "" And strCptemp <> MultimediaApplication Then
            Dim RisOpenDevException(-1) As String
            Dim risCallExport As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 196, RisOpenDevException)
        End If
        If MultimediairdApplication > 0 And Velocitatemp <> MultimediairdApplication Then
            Dim RisOpenDevException(-1) As String
            Dim risCallExport As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 195, RisOpenDevException)
        End If

        ' The stored device name is the upper-cased FileName without extension, e.g. "ENGINE.DB"
        ' gives "ENGINE"; a "#id" sub-device suffix has no dot and is kept.
        AppUtilities.SaveDeviceInformation(UCase(IO.Path.GetFileNameWithoutExtension(UCase(CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("FileName").Value, String)))))
        Dim selectvalue As String = ""
        Dim seltypen As Integer

        ' The calibration index is the selected node's cindex text minus 1, so "3" gives 2; with
        ' no selection or non-numeric text it stays 0.
        DisplayState.Settings.CalibrationIndex = 0
        seltypen = -1
        If CalibrationComboBox.SelectedIndex > -1 Then
            selectvalue = CalibrationComboBox.Nodes(CalibrationComboBox.SelectedIndex).Cells("cindex").Text

            If Integer.TryParse(selectvalue, seltypen) Then
                DisplayState.Settings.CalibrationIndex = seltypen - 1
            End If
        End If

        ' The settings receive a Clone of CalibrationTypeModel rather than the model object
        ' itself.
        DisplayState.Settings.CalibrationType = CType(CalibrationTypeModel.Clone, DisplayState.SoftwareInfo)

        'spostato qua la creazione dell'oggetto : ho una possile exception se non ci sono canali e ho 
        'side effect se qua setto la descrizione e si verifica l'exception
        If DisplayState.Settings.SelectChannel Then
            If DisplayState.Settings.SingleSelection = False Then
                ' numsel starts at -1 and each ticked row grows PageRecords with ReDim Preserve,
                ' so with rows 2 and 5 ticked PageRecords(0) comes from row 2 and PageRecords(1)
                ' from row 5. The array ends with exactly one entry per ticked row, each Reset
                ' before filling.
                Dim numsel As Integer = -1
                If ListaCanali.Visible Then
                    For ctrltemp = 0 To ListaCanali.Rows.Count - 1
                        If CType(ListaCanali.Rows(ctrltemp).Cells("Chk").Value, Boolean) Then
                            numsel += 1

                            ReDim Preserve DisplayState.PageRecords(numsel)
                            DisplayState.PageRecords(numsel).Reset()
                            DisplayState.PageRecords(numsel).Caption = CType(ListaCanali.Rows(ctrltemp).Cells("FactoryName").Value, String)
                            ' Optional columns: OffsetByte fills Row, NByte fills Column and
                            ' TabAdr fills Group (through String to Integer); when a column is
                            ' absent the field keeps the value Reset gave it.
                            If ListaCanali.Columns.Contains("OffsetByte") Then DisplayState.PageRecords(numsel).Row = CType(ListaCanali.Rows(ctrltemp).Cells("OffsetByte").Value, Integer)
                            If ListaCanali.Columns.Contains("NByte") Then DisplayState.PageRecords(numsel).Column = CType(ListaCanali.Rows(ctrltemp).Cells("NByte").Value, Integer)
                            If ListaCanali.Columns.Contains("TabAdr") Then DisplayState.PageRecords(numsel).Group = CType(CType(ListaCanali.Rows(ctrltemp).Cells("TabAdr").Value, String), Integer)
                            DisplayState.PageRecords(numsel).Note = CType(ListaCanali.Rows(ctrltemp).Cells(Desc_KEY1).Value, String)
                            DisplayState.PageRecords(numsel).Code = CType(ListaCanali.Rows(ctrltemp).Cells(Desc_KEY2).Value, String)
                        End If
                    Next
                End If
            Else
                ' canale singolo
                ReDim DisplayState.PageRecords(0)
                DisplayState.PageRecords(0).Reset()
                DisplayState.PageRecords(0).Caption = CType(ListaCanali.SelectedRows(0).Cells("FactoryName").Value, String)
                If ListaCanali.Columns.Contains("OffsetByte") Then DisplayState.PageRecords(0).Row = CType(ListaCanali.SelectedRows(0).Cells("OffsetByte").Value, Integer)
                If ListaCanali.Columns.Contains("NByte") Then DisplayState.PageRecords(0).Column = CType(ListaCanali.SelectedRows(0).Cells("NByte").Value, Integer)
                If ListaCanali.Columns.Contains("TabAdr") Then DisplayState.PageRecords(0).Group = CType(CType(ListaCanali.SelectedRows(0).Cells("TabAdr").Value, String), Integer)
                DisplayState.PageRecords(0).Note = CType(ListaCanali.SelectedRows(0).Cells(Desc_KEY1).Value, String)
                DisplayState.PageRecords(0).Code = CType(ListaCanali.SelectedRows(0).Cells(Desc_KEY2).Value, String)
            End If
        End If

        ScriviSizeColonne()
        ' The selected group tag is kept in LastMessage so AggiornaListaGruppi can reselect that
        ' group on the next opening.
        DisplayState.LastMessage = CurrentTreeSelectedGroups

        Me.Close()
    End Sub

    Private Sub ListaDevice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.DoubleClick

        ' Double-clicking a device confirms only in device-only mode; in channel mode the channel
        ' list has to be used.
        If DisplayState.Settings.SelectChannel = False Then
            SelezioneOk()
        End If
    End Sub

    'PER AUTOSELEZIONE DA FORM SUPERIORE CARICA LISTA CANALI
    Private Sub lista_device_selectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged

        'IO NON DEVO CARICARE UNA LISTA CANALI: PERCHE' è UN RETROCALL RICHIAMATO DAL FORM SUPERIORE
        If LoadingDeviceList Then ' mi rimetterò qua tutte le chiamate di callback, altrimenti la form sembra impazzire 
            Exit Sub
        End If

        ' Empty argument array passed to the message box helper.
        Dim MSGERROR_String(-1) As String

        If ListaDevice.SelectedCells.Count > 0 Then
            ' A red row marks a device appended despite failing the line or bit-rate constraints;
            ' message 96 is shown as the user selects it.
            If ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("FileName").Style.BackColor = Color.Red Then
                Dim risCallExport As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 96, MSGERROR_String)
            End If
        End If

        ' When the channel panel is open, choosing a device other than the stored one resets the
        ' calibration index and type, then the same refresh chain as initialization runs and the
        ' recorded channel is reselected.
        If SplitDeviceChannel.Panel2Collapsed = False AndAlso ListaDevice.SelectedCells.Count > 0 Then
            If CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("FileName").Value, String) <> DisplayState.Settings.DeviceFileName Then
                DisplayState.Settings.CalibrationIndex = 0
                DisplayState.Settings.CalibrationType = New DisplayState.SoftwareInfo
            End If

            FileDeviceEcu = CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("FileName").Value, String)

            AggiornaListaGruppi()
            AggiornaListaDescrittori()
            AggiornaListaCalibrazioni()
            AggiornaListaCanali(ListaCanali)

            If DisplayState.Settings.ElfOriented Then
                If DisplayState.PageRecords(0).Caption <> "" Then
                    RicercaCanalePerNome(DisplayState.PageRecords(0).Caption)
                ElseIf DisplayState.PageRecords(0).Group >= 0 Then
                    RicercaCanalePerTabAdr(DisplayState.PageRecords(0).Group)
                End If
            Else
                If DisplayState.PageRecords(0).Row >= 0 Then
                    RicercaCanalePerOffsetByte(DisplayState.PageRecords(0).Row)
                ElseIf DisplayState.PageRecords(0).Group >= 0 Then
                    RicercaCanalePerTabAdr(DisplayState.PageRecords(0).Group)
                End If
            End If

            If DisplayState.Settings.CalibrationMode Then
                If ListaDescrittori.Items.Count > 0 Then
                    If ListaDescrittori.SelectedIndex < 0 Then
                        ListaDescrittori.SelectedIndex = 0
                        ListaDescrittori.Text = ListaDescrittori.Items.Item(0).ToString
                    End If
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Returns the channel view for "Channels" or the calibration view for any other table name,
    ''' from the pending form's state when PendingCount is 0 or more, otherwise from this form's own
    ''' cached views.
    ''' </summary>
    Private Function GetCurrentBaseView(ByVal TypeTable As String) As System.Data.DataView
        If DisplayState.PendingCount >= 0 Then
            If TypeTable = "Channels" Then
                Return DisplayState.FormStates(DisplayState.PendingCount).CurrentChannelBaseView(DisplayState.Settings.ElfOriented)
            Else
                Return DisplayState.FormStates(DisplayState.PendingCount).CurrentCalibrationBaseView(TypeTable, DisplayState.Settings.ElfOriented)
            End If
        Else
            If TypeTable = "Channels" Then
                Return Protected_Simulated_CurrentChannelBaseView(DisplayState.Settings.ElfOriented)
            Else
                Return Protected_Simulated_CurrentCalibrationBaseView(TypeTable, DisplayState.Settings.ElfOriented)
            End If
        End If
    End Function
    ''' <summary>
    ''' Makes the named device database current, using the pending form's state when there is one
    ''' and SetSimulatedDatabase otherwise; a False result makes every refresh method skip its work.
    ''' </summary>
    Private Function SetCurrentDatabase(ByVal databasethiefilename As String, ByVal DeviceObj As ECTDbClassLibrary.JalvaNo) As Boolean
        If DisplayState.PendingCount >= 0 Then
            Return DisplayState.FormStates(DisplayState.PendingCount).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, databasethiefilename, DeviceObj)
        Else
            Return SetSimulatedDatabase(databasethiefilename, DeviceObj)
        End If
    End Function
    ''' <summary>
    ''' Dataset of the current database, taken from the same source SetCurrentDatabase loaded.
    ''' </summary>
    Private Function GetCurrentDataSet() As System.Data.DataSet
        If DisplayState.PendingCount >= 0 Then
            Return DisplayState.FormStates(DisplayState.PendingCount).Redraw_control_from_variable_DbDeviceDiverso.Dataset
        Else
            Return Redraw_control_from_variable_DbDeviceDiverso.Dataset
        End If
    End Function
    ''' <summary>
    ''' Encryption flag of the current database, from the same source as GetCurrentDataSet.
    ''' </summary>
    Private Function IsCurrentDatabaseEncrypted() As Boolean
        If DisplayState.PendingCount >= 0 Then
            Return DisplayState.FormStates(DisplayState.PendingCount).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted
        Else
            Return Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted
        End If
    End Function
    ''' <summary>
    ''' Loads the device database into this form's own state only when the requested name differs
    ''' from the loaded one, compared upper-cased after
    ''' FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck, or when no dataset exists;
    ''' "Eng" and "ENG" count as the same.
    ''' </summary>
    Private Function SetSimulatedDatabase(ByVal databasethiefilename As String, ByRef DeviceObj As ECTDbClassLibrary.JalvaNo) As Boolean
        Dim descrittoreCalibrazione As Boolean

        If UCase(FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName)) <> UCase(FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(databasethiefilename)) _
                                                        Or Redraw_control_from_variable_DbDeviceDiverso.Dataset Is Nothing Then
            ' Cached views point at the old dataset, so they are cleared and rebuilt lazily by the
            ' Protected_Simulated_* functions after the old dataset is disposed.
            Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = Nothing
            Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = Nothing
            If Redraw_control_from_variable_DbDeviceDiverso.Dataset IsNot Nothing Then
                Redraw_control_from_variable_DbDeviceDiverso.Dataset.Dispose()
            End If

            Redraw_control_from_variable_DbDeviceDiverso.Dataset = New System.Data.DataSet
            Dim multidevice As Boolean = False
            Dim ismultidevice_child As Boolean = False
            Dim A2L_FileName As String = ""
            Dim elfoverride As Boolean = False
            Dim devididoverrideEditableCalibrationat0 As Boolean = False


            ' The device path is resolved from the given name and passed through
            ' CleanMultiDeviceSuffix before reading, so a "#id" sub-device row reads its main
            ' device's database. The local flags only receive outputs of the read.
            If DeviceObj.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, _
                                             Redraw_control_from_variable_DbDeviceDiverso.Dataset, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(databasethiefilename)), descrittoreCalibrazione,
                                            multidevice, ismultidevice_child, A2L_FileName, False, elfoverride, devididoverrideEditableCalibrationat0, False, True) Then
                ' FullPathDatabaseName is updated only after a successful read. On failure it is
                ' emptied, so the next call differs again and retries, and the False result is
                ' passed up and callers skip their refresh.
                Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = DeviceObj.Xmlforce(databasethiefilename)
                Return True
            Else
                Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = ""
                Return False
            End If
        Else
            ' Same database already loaded: nothing is read again and the existing dataset and
            ' views stay in use.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Creates the channel view on first use, sorted by FactoryName for ELF-oriented devices or by
    ''' TabAdr otherwise, and caches it. The elforiented argument matters only when the view is
    ''' created; later calls return the cached view until SetSimulatedDatabase clears it.
    ''' </summary>
    Public Function Protected_Simulated_CurrentChannelBaseView(ByVal elforiented As Boolean) As System.Data.DataView
        If Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View Is Nothing Then
            If elforiented Then
                Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = New System.Data.DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels"), "", "FactoryName", System.Data.DataViewRowState.CurrentRows)
            Else
                Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = New System.Data.DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels"), "", "TabAdr", System.Data.DataViewRowState.CurrentRows)
            End If
        End If
        Return Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View
    End Function

    ''' <summary>
    ''' Creates a calibration view sorted by FactoryName only for ELF-oriented devices with a
    ''' non-empty table name, otherwise it stays Nothing. Once created it is returned for any table
    ''' name until cleared.
    ''' </summary>
    Public Function Protected_Simulated_CurrentCalibrationBaseView(ByVal tabellaname As String, ByVal elforiented As Boolean) As System.Data.DataView

        If Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View Is Nothing Then
            If elforiented Then
                If tabellaname <> "" Then
                    Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = New System.Data.DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables(tabellaname), "", "FactoryName", System.Data.DataViewRowState.CurrentRows)
                End If
            Else
                'non usato piu' per compatibilita' con rt e rti, mi inventero' qualche stringa che potra' influire sul layout
            End If
        End If
        Return Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View
    End Function

    ''' <summary>
    ''' Fills ListaDescrittori with the calibration types that have editable calibrations, picks the
    ''' current one and decides whether the user may change it. Both controls start disabled and
    ''' stay so outside calibration mode or when the dataset has no CalibrationTypes table.
    ''' </summary>
    Public Sub AggiornaListaDescrittori()
        Dim dsDescrittori As System.Data.DataSet
        Dim existcalibration As Boolean
        Dim calibrationselected As Boolean

        ListaDescrittori.Enabled = False
        CalibrationComboBox.Enabled = ListaDescrittori.Enabled
        If DisplayState.Settings.CalibrationMode Then
            If SetCurrentDatabase(FileDeviceEcu, MdiController.DeviceXmlStore) Then
                dsDescrittori = GetCurrentDataSet()
                If dsDescrittori.Tables.Contains("CalibrationTypes") Then
                    enablereload = True

                    ' existcalibration is True when the pending form has an updatable control; in
                    ' that case the model chosen earlier is kept instead of being reset to the
                    ' first item.
                    existcalibration = False
                    If DisplayState.PendingCount >= 0 Then
                        If DisplayState.ControlCache.ContainsKey(DisplayState.PendingCount) Then
                            For Each ctrlwin_read As CtrlWinClass In DisplayState.ControlCache(DisplayState.PendingCount).Values
                                If ctrlwin_read.CtrlAggiornabile Then
                                    existcalibration = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If


                    ' The three lists are cleared together because PreviousExtensions and
                    ' PreviousSoftwareCategories are indexed in step with the items.
                    ListaDescrittori.Items.Clear()
                    PreviousExtensions.Clear()
                    PreviousSoftwareCategories.Clear()


                    'TAB
                    Popola_ComboBox_calibration(dsDescrittori, LorneNex.SoftwareCategory.Table)
                    'ECF
                    Popola_ComboBox_calibration(dsDescrittori, LorneNex.SoftwareCategory.ExchangeFormats)
                    'LRN
                    Popola_ComboBox_calibration(dsDescrittori, LorneNex.SoftwareCategory.Learn)
                    'DES (and CDS)
                    Popola_ComboBox_calibration(dsDescrittori, LorneNex.SoftwareCategory.Descriptor)


                    ' Without an updatable control the model becomes the first item with its
                    ' category, or an empty SoftwareInfo when no item exists.
                    If Not existcalibration Then
                        If ListaDescrittori.Items.Count > 0 Then
                            CalibrationTypeModel = New DisplayState.SoftwareInfo(ListaDescrittori.Items(0).ToString, PreviousSoftwareCategories(0))
                        Else
                            CalibrationTypeModel = New DisplayState.SoftwareInfo()
                        End If
                    End If


                    ' Selects the item whose text equals the model's name; with no such item
                    ' nothing is selected.
                    calibrationselected = False
                    For i As Integer = 0 To ListaDescrittori.Items.Count - 1
                        If ListaDescrittori.Items(i).ToString = CalibrationTypeModel.GetName() Then
                            ListaDescrittori.SelectedIndex = i
                            ListaDescrittori.Text = ListaDescrittori.Items.Item(i).ToString
                            calibrationselected = True
                            Exit For
                        End If
                    Next

                    ' The list is unlocked when the model's name was not found or the selection
                    ' differs from the stored calibration type, so a stored type that is present
                    ' keeps the list locked.
                    If Not calibrationselected Or ListaDescrittori.Text <> DisplayState.Settings.CalibrationType.GetName() Then
                        ListaDescrittori.Enabled = True
                        CalibrationComboBox.Enabled = ListaDescrittori.Enabled
                    End If
                    enablereload = False

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one item per CalibrationTypes row of the given category when any row returned for that
    ''' category from MemoryMap is an editable calibration of the same category. Exit For stops
    ''' after the first such row, so each CalibrationTypes row is added at most once, together with
    ''' its category and extension.
    ''' </summary>
    Private Sub Popola_ComboBox_calibration(ByVal ds As System.Data.DataSet, ByVal category As LandaVik.LorneNex.SoftwareCategory)
        Dim editablecalibration() As System.Data.DataRow = New System.Data.DataRow() {}
        MdiController.DeviceXmlStore.RicavaInsiemi_download_upload_editable_exportable(ds.Tables("MemoryMap"), category, "", editablecalibration, Nothing)

        Dim dr() As System.Data.DataRow
        ' Str of the category gives a leading space that Trim removes, so a category value of 3
        ' yields the filter "Category = 3".
        dr = ds.Tables("CalibrationTypes").Select("Category = " & Trim(Str(category)))
        For Each r As System.Data.DataRow In dr
            For Each retab As System.Data.DataRow In editablecalibration
                If Not Convert.ToBoolean(retab.Item("EditableCalibration")) Then

                ElseIf Convert.ToInt32(retab("CalibrationType")) = category Then '  LE SUONO DELLA STESSA SPECIE
                    ListaDescrittori.Items.Add(r.Item("ID"))
                    PreviousSoftwareCategories.Add(category)
                    Select Case category
                        Case LorneNex.SoftwareCategory.Table
                            ' Trimming the dot leaves the stored extension as "TAB"; the next
                            ' cases do the same for "ECF" and "LRN".
                            PreviousExtensions.Add(".TAB".Trim("."c))
                        Case LorneNex.SoftwareCategory.ExchangeFormats
                            PreviousExtensions.Add(".ECF".Trim("."c))
                        Case LorneNex.SoftwareCategory.Learn
                            PreviousExtensions.Add(".LRN".Trim("."c))
                        Case LorneNex.SoftwareCategory.Descriptor
                            If r.Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then ' here we use the Calibration table
                                PreviousExtensions.Add(CStr(r.Item("CustomDescriptorCalibrationExtension")))
                            Else
                                PreviousExtensions.Add("")
                            End If
                    End Select
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the group tree of the selected device, keeping only visible groups that still have
    ''' rows after the same filters the channel list uses, and reselects the last confirmed group.
    ''' It also sets Settings.ElfOriented, which later steps read.
    ''' </summary>
    Public Sub AggiornaListaGruppi()
        Dim selelforiented As Boolean
        Dim targetavailable As Boolean
        Dim DeviceID As String
        Dim GroupDs As Data.DataSet
        Dim CurrenTickCount As Long
        Dim DataView_ChannelsOrCalibrations As Data.DataView
        Dim Index_Device As Integer
        Dim EncrpytedDevice As Boolean
        Dim isVerified As Boolean
        Dim RowFilterGroup As String
        Dim RowFilterCalibration As String
        Dim GruppoNuovo As System.Data.DataTable
        Dim RicercaGruppoRuntimeGooglePromptTempLocale As System.Data.DataSet
        Dim riga As System.Data.DataRow
        Dim cnt1 As Integer
        Dim trovato As Boolean

        ' While the tree is disabled, Tree_gruppi_AfterSelect ignores the selections made during
        ' the rebuild.
        Tree_gruppi.Enabled = False

        CurrentTreeSelectedGroups = ""

        If SetCurrentDatabase(FileDeviceEcu, MdiController.DeviceXmlStore) Then 'compatibilita' con gestione db e seleziono la tabella giusta
            DeviceID = ""
            targetavailable = False
            RicercaGruppoRuntimeGooglePromptTempLocale = GetCurrentDataSet()
            ' Get_MainDevice_Properties_ByDeviceName fills DeviceID, whose ElfOriented flag then
            ' sets the mode for this and later refreshes.
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, targetavailable, True, True, RicercaGruppoRuntimeGooglePromptTempLocale, IsCurrentDatabaseEncrypted(), MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(FileDeviceEcu), DeviceID)
            selelforiented = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceID).ElfOriented
            DisplayState.Settings.ElfOriented = selelforiented
            GroupDs = GetCurrentDataSet()
            ' With no Groups table or an empty one, the group panel is hidden and nothing more is
            ' built.
            If Not GroupDs.Tables.Contains("Groups") Then
                Splitter_Gruppi_canali.Panel1Collapsed = True
                Exit Sub
            End If
            If GroupDs.Tables("Groups").Rows.Count = 0 Then
                Splitter_Gruppi_canali.Panel1Collapsed = True
                Exit Sub
            End If
            dt2 = GetCurrentDataSet().Tables("Groups").Copy()
            CopyTables(GetCurrentDataSet().Tables("Groups"), dt2, "")
            DataTableSelect(dt2, "Visible = True", "ID")
            ' In calibration mode with no descriptor text yet, pruning is skipped and every
            ' visible group is kept.
            If Not (DisplayState.Settings.CalibrationMode AndAlso ListaDescrittori.Text = "") Then
                CurrenTickCount = My.Computer.Clock.TickCount

                DataView_ChannelsOrCalibrations = GetCurrentBaseView(DisplayState.Settings.TableName)
                DataView_ChannelsOrCalibrations.RowFilter = ""

                ' The hidden index column leads back to the Devices row; for encrypted devices the
                ' filter keeps only rows with Open = True when the table has that column.
                Index_Device = CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("DeviceIndexColumn").Value, Integer)
                MdiController.DeviceXmlStore.GetDevice_IsEncrypted(Index_Device, EncrpytedDevice, isVerified)

                RowFilterGroup = ""
                If EncrpytedDevice And GetCurrentDataSet().Tables(DisplayState.Settings.TableName).Columns.Contains("Open") Then RowFilterGroup = "(Open = True)"

                ' Type parity selects the rows: ShowTabAndAdr keeps odd types (Type 3 gives 3 % 2
                ' = 1), calibration mode keeps rows of the selected descriptor, and otherwise even
                ' types are kept.
                If DisplayState.Settings.ShowTabAndAdr Then
                    If RowFilterGroup <> "" Then RowFilterGroup &= " AND "
                    RowFilterGroup &= "(Type % 2 = 1)"
                Else
                    If DisplayState.Settings.CalibrationMode Then
                        If RowFilterGroup <> "" Then RowFilterGroup &= " AND "
                        RowFilterGroup &= "(CalibrationTypeID = '" & ListaDescrittori.Text & "')"
                    Else
                        If RowFilterGroup <> "" Then RowFilterGroup &= " AND "
                        RowFilterGroup &= "((Type % 2 = 0))"
                    End If
                End If


                If selelforiented Then
                    If DataView_ChannelsOrCalibrations.Table.Columns.Contains("Validated") Then
                        If RowFilterGroup <> "" Then RowFilterGroup &= " AND "
                        RowFilterGroup &= "(Validated=true)"
                    End If
                End If

                RowFilterCalibration = ""
                ' Each group is tested by filtering the view on GroupID LIKE '%ID%'; groups with
                ' no matching row are deleted. The test is a substring match, so group "2" also
                ' counts rows whose GroupID is "12". The loop runs backwards so deletions do not
                ' shift the rows still to visit.
                For i As Integer = dt2.Rows.Count - 1 To 0 Step -1
                    RowFilterCalibration = RowFilterGroup
                    riga = dt2.Rows(i)
                    If RowFilterCalibration <> "" Then RowFilterCalibration &= " AND "
                    RowFilterCalibration &= "(GroupID LIKE '%" & CStr(riga.Item("ID")) & "%')"
                    DataView_ChannelsOrCalibrations.RowFilter = RowFilterCalibration
                    If DataView_ChannelsOrCalibrations.Count = 0 Then

                        'mi levo dalla mia table
                        riga.Delete()

                    End If
                Next
            End If

            ' AcceptChanges removes the deleted rows for good before the table is sorted.
            dt2.AcceptChanges()
            ' Sorting IDs ascending as text puts "1" before "1.2", so AddNode meets each parent
            ' before its children.
            dt2.DefaultView.Sort = "ID ASC"
            GruppoNuovo = New System.Data.DataTable
            GruppoNuovo = dt2.DefaultView.ToTable()
            dt2.Dispose()
            Tree_gruppi.Nodes.Clear()
            ' Root node with key "0" and no tag; selecting it leaves CurrentTreeSelectedGroups
            ' Nothing, which means no group filter.
            Tree_gruppi.Nodes.Add("0", MdiController.GetLocalizedText("frmDeviceChannel", "ALL", Nothing))

            For cnt1 = 0 To GruppoNuovo.Rows.Count - 1
                AddNode(Tree_gruppi.Nodes("0"), GruppoNuovo.Rows(cnt1))
            Next cnt1
            If GruppoNuovo.Rows.Count > 0 Then
                Tree_gruppi.Nodes("0").ExpandAll()

                trovato = False
                ' Only direct children of the root are compared with the last confirmed group; on
                ' a match CurrentTreeSelectedGroups is set here, since AfterSelect is ignored
                ' while the tree is disabled.
                For Each nod As TreeNode In Tree_gruppi.Nodes(0).Nodes
                    If CType(nod.Tag, String) = DisplayState.LastMessage Then
                        Tree_gruppi.SelectedNode = nod
                        CurrentTreeSelectedGroups = DisplayState.LastMessage
                        trovato = True
                        Exit For
                    End If

                Next

                If Not trovato Then
                    Tree_gruppi.SelectedNode = Tree_gruppi.Nodes("0")
                End If

                Splitter_Gruppi_canali.Panel1Collapsed = False
            Else
                Splitter_Gruppi_canali.Panel1Collapsed = True

            End If

        Else
            Splitter_Gruppi_canali.Panel1Collapsed = True
        End If
        Tree_gruppi.Enabled = True

    End Sub

    ' partro in senso contrario da tag
    Sub AddNode(ByVal radice As TreeNode, ByVal riga As System.Data.DataRow)
        Dim strtag As String
        Dim strgname As String
        Dim tags() As String
        Dim stringaIncrementale As String
        Dim cnt1 As Integer
        Dim appnode As TreeNode
        Dim nuvnode As TreeNode
        Dim addrow As Boolean


        ' all'inizio l'antiprima della multitab conteneva nome miodulo , nessun problema per eliminare il modulo e 
        ' dopo il _ , metto il group name invece che l'id
        strtag = CStr(riga("ID"))
        strgname = CStr(riga(DisplayState.FooterText))
        tags = Split(strtag, ".")
        stringaIncrementale = tags(0)
        For cnt1 = 0 To UBound(tags)
            If cnt1 > 0 Then
                stringaIncrementale = stringaIncrementale & "." & tags(cnt1)
            End If
            appnode = GetNodeByTag(radice, stringaIncrementale)
            addrow = (appnode IsNot Nothing)
            If addrow Then
                radice = appnode
            End If


            If Not addrow Then
                If cnt1 < UBound(tags) Then
                Else
                    nuvnode = radice.Nodes.Add(strtag, strgname)
                    nuvnode.Tag = strtag
                End If
            Else
                ' When a node tagged with the full ID already exists, the node below it tagged
                ' with the group name gets the ID as its tag if its tag is empty.
                If cnt1 = UBound(tags) Then
                    appnode = GetNodeByTag(radice, strgname)
                    If CType(appnode.Tag, String) = "" Then
                        appnode.Tag = strtag
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the channel grid for the selected device and table: computes an ActualAddress per
    ''' row, filters the base view the same way AggiornaListaGruppi does plus the selected group,
    ''' binds it, then sets column visibility, order and headers for the current mode.
    ''' </summary>
    Public Sub AggiornaListaCanali(ByVal ControlloDataGridView As DBDataGridView)
        Dim selelforiented As Boolean
        Dim targetavailable As Boolean
        Dim DeviceID As String
        Dim ChannelDataTable As System.Data.DataTable
        Dim ActualAddressColumn As System.Data.DataColumn
        Dim RealtAddress As ULong
        Dim BooleanViewColumn(-1) As Boolean
        Dim RowFilterChannels As String
        Dim Index_Device As Integer
        Dim EncrpytedDevice As Boolean
        Dim isVerified As Boolean
        Dim sortLstCols As List(Of String)
        Dim InizialVisibility As Short
        Dim colindxis As Integer
        Dim auxdsa As Data.DataSet
        Dim ActualAddressColumnab As System.Data.DataColumn
        Dim ChannelStartAddress As Integer
        Dim UseComputedAddress As Boolean
        Dim threadA2L As GallaNor.AddressS

        ' The grid stays hidden until the end; any early exit leaves it hidden.
        ListaCanali.Visible = False
        If SetCurrentDatabase(FileDeviceEcu, MdiController.DeviceXmlStore) Then 'compatibilita' con gestione db e seleziono la tabella giusta
            DeviceID = ""
            targetavailable = False
            auxdsa = GetCurrentDataSet()
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, targetavailable, True, True, auxdsa, IsCurrentDatabaseEncrypted(), MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(FileDeviceEcu), DeviceID)
            selelforiented = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceID).ElfOriented
            DisplayState.Settings.ElfOriented = selelforiented

            If Not GetCurrentDataSet().Tables.Contains(DisplayState.Settings.TableName) Then Exit Sub


            ChannelDataTable = GetCurrentDataSet().Tables(DisplayState.Settings.TableName)


            ' ActualAddress is dropped and added again on each refresh as a string column
            ' defaulting to "", so it is always recomputed from the current calibration.
            If ChannelDataTable.Columns.Contains("ActualAddress") Then ChannelDataTable.Columns.Remove("ActualAddress")

            ActualAddressColumnab = New System.Data.DataColumn
            ActualAddressColumnab.DataType = GetType(System.String)
            ActualAddressColumnab.ColumnName = "ActualAddress"
            ActualAddressColumnab.DefaultValue = ""
            ActualAddressColumn = ActualAddressColumnab
            ChannelDataTable.Columns.Add(ActualAddressColumn)


            RealtAddress = 0UL

            ' For calibration tables the base address is read for the selected calibration:
            ' ChannelStartAddress is the combo index plus 1, and with no selection (-1) it becomes
            ' 0 and is forced to 1, the same as the first entry.
            If DisplayState.Settings.TableName <> "Channels" Then
                ChannelStartAddress = CalibrationComboBox.SelectedIndex + 1
                If ChannelStartAddress = 0 Then ChannelStartAddress = 1
                UseComputedAddress = False

                threadA2L = BitSequenceHelper.ReadDeviceAddress(DisplayState.PendingCount,
                                                                           MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(FileDeviceEcu), CalibrationTypeModel.GetCategory(), CalibrationTypeModel.GetName(), ListaDescrittori.Text, ChannelStartAddress, DeviceID, True, "", UseComputedAddress)
                RealtAddress = threadA2L.ReadOnlyAddressValue

            End If

            For Each riga As DataRow In ChannelDataTable.Rows
                If DisplayState.Settings.TableName = "Channels" Then
                    ' Channel rows show their own Address; calibration rows show base plus
                    ' OffsetByte in hex with at least four digits, e.g. base 0x1000 and offset
                    ' 0x20 give "0x1020", and base 0 with offset 5 gives "0x0005".
                    riga.Item("ActualAddress") = CStr(riga.Item("Address"))
                Else
                    Dim resp As ULong

                    resp = 0UL
                    resp = RealtAddress
                    Dim aux As ULong
                    aux = resp + CType(riga.Item("OffsetByte"), ULong)
                    riga.Item("ActualAddress") = "0x" & aux.ToString("X4")

                End If
            Next

            RealView = GetCurrentBaseView(DisplayState.Settings.TableName)
            RealView.RowFilter = ""

            ReDim BooleanViewColumn(RealView.Table.Columns.Count - 1)
            For ctrl_i As Integer = RealView.Table.Columns.Count - 1 To 0 Step -1
                Dim columntoload As System.Data.DataColumn = RealView.Table.Columns(ctrl_i)
                With columntoload

                    Select Case .ColumnName
                        Case "FactoryName"
                            BooleanViewColumn(ctrl_i) = True
                        Case Desc_KEY1
                            BooleanViewColumn(ctrl_i) = True
                        Case Desc_KEY2
                            BooleanViewColumn(ctrl_i) = True
                        Case "TabAdr"
                            BooleanViewColumn(ctrl_i) = True
                        Case "Type"
                            BooleanViewColumn(ctrl_i) = True
                        Case "Address"
                            BooleanViewColumn(ctrl_i) = False
                        Case "ActualAddress"
                            If selelforiented Then
                                BooleanViewColumn(ctrl_i) = True
                            Else
                                BooleanViewColumn(ctrl_i) = False

                            End If
                        Case "OffsetByte"
                            If selelforiented Then
                                BooleanViewColumn(ctrl_i) = False
                            Else
                                BooleanViewColumn(ctrl_i) = True
                            End If
                        Case "NByte"
                            BooleanViewColumn(ctrl_i) = True
                        Case "CalibrationTypeID"
                            BooleanViewColumn(ctrl_i) = False
                        Case "GroupID"
                            BooleanViewColumn(ctrl_i) = True
                        Case "Open"
                            BooleanViewColumn(ctrl_i) = True
                        Case "Validated"
                            If selelforiented Then
                                BooleanViewColumn(ctrl_i) = True
                            Else
                                BooleanViewColumn(ctrl_i) = False
                            End If
                        Case Else
                            BooleanViewColumn(ctrl_i) = False
                    End Select
                End With
            Next ctrl_i


            ' Same type and descriptor rules as the group pruning in AggiornaListaGruppi, so a
            ' listed group always has rows to show.
            RowFilterChannels = ""
            If DisplayState.Settings.ShowTabAndAdr Then
                RowFilterChannels = "(Type % 2 = 1)"
            Else
                If DisplayState.Settings.CalibrationMode Then
                    RowFilterChannels = "(CalibrationTypeID = '" & ListaDescrittori.Text & "')"
                Else
                    RowFilterChannels = "((Type % 2 = 0))"
                End If
            End If

            If selelforiented Then
                If RealView.Table.Columns.Contains("Validated") Then
                    If RowFilterChannels = "" Then
                        RowFilterChannels = "(Validated=true)"
                    Else
                        RowFilterChannels &= " AND (Validated=true)"
                    End If
                End If
            End If

            Dim TheGroupList() As DataRow


            ' A stored group that is no longer in the Groups table, or a dataset without Groups,
            ' clears the group filter rather than showing an empty list.
            If CurrentTreeSelectedGroups <> "" Then
                If Not GetCurrentDataSet().Tables.Contains("Groups") Then
                    CurrentTreeSelectedGroups = ""
                Else
                    TheGroupList = GetCurrentDataSet().Tables("Groups").Select("ID='" & CurrentTreeSelectedGroups & "'")
                    If TheGroupList.Length = 0 Then
                        CurrentTreeSelectedGroups = ""
                    End If
                End If
            End If

            ' Group filtering is a substring match on GroupID; a full filter can read "((Type % 2
            ' = 0)) AND (Validated=true) AND (GroupID LIKE '%3%') AND (Open = True)".
            If CurrentTreeSelectedGroups <> "" Then
                If RealView.Table.Columns.Contains("GroupID") Then
                    If RowFilterChannels <> "" Then RowFilterChannels &= " AND "
                    RowFilterChannels = RowFilterChannels & "(GroupID LIKE '%" & CurrentTreeSelectedGroups & "%') "
                End If
            End If

            Index_Device = CType(ListaDevice.Rows(ListaDevice.SelectedCells(0).RowIndex).Cells("DeviceIndexColumn").Value, Integer)
            MdiController.DeviceXmlStore.GetDevice_IsEncrypted(Index_Device, EncrpytedDevice, isVerified)


            If EncrpytedDevice And RealView.Table.Columns.Contains("Open") Then
                If RowFilterChannels <> "" Then RowFilterChannels &= " AND "
                RowFilterChannels = RowFilterChannels & "(Open = True)"
            End If

            RealView.RowFilter = RowFilterChannels


            ListaCanali.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            sortLstCols = New List(Of String)
            If RealView.Table.Columns.Contains("TabAdr") Then
                sortLstCols.Add("TabAdr")
            End If

            ' Binds the filtered view to the grid, passing TabAdr as the sort column when the
            ' table has one.
            CollegaViewAGriglia_conOrdinamento(RealView, ListaCanali, sortLstCols)

            ' Columns not named here are hidden; ActualAddress and Validated are shown only for
            ' ELF-oriented devices, and CalibrationTypeID is always hidden.
            For ctrl_i As Integer = 0 To ListaCanali.ColumnCount - 1
                Select Case ListaCanali.Columns(ctrl_i).Name
                    Case "FactoryName"
                    Case Desc_KEY1
                    Case Desc_KEY2
                    Case "TabAdr"
                    Case "Type"
                    Case "ActualAddress"
                        If selelforiented Then
                            ListaCanali.Columns.Item(ctrl_i).Visible = True
                        Else
                            ListaCanali.Columns.Item(ctrl_i).Visible = False
                        End If
                    Case "NByte"
                    Case "CalibrationTypeID"
                        ListaCanali.Columns.Item(ctrl_i).Visible = False
                    Case "GroupID"
                    Case "Open"
                    Case "Validated"
                        If selelforiented Then
                            ListaCanali.Columns.Item(ctrl_i).Visible = True
                        Else
                            ListaCanali.Columns.Item(ctrl_i).Visible = False
                        End If
                    Case Else
                        ListaCanali.Columns.Item(ctrl_i).Visible = False
                End Select
            Next ctrl_i

            If selelforiented Then
                InizialVisibility = 0
            Else
                InizialVisibility = 1

            End If
            colindxis = 0
            ' In multi-selection mode an unbound Chk checkbox column is added in front; colindxis
            ' then counts the display positions handed out below.
            If Not DisplayState.Settings.SingleSelection Then
                Dim aux As New System.Windows.Forms.DataGridViewCheckBoxColumn()

                aux.Name = "Chk"
                aux.HeaderText = ""
                aux.Width = 30
                ListaCanali.Columns.Add(aux)
                aux.DisplayIndex = colindxis
                colindxis = colindxis + 1
            End If
            ' ELF-oriented order is checkbox, FactoryName, ActualAddress, OffsetByte (hidden),
            ' NByte, localized name and description, TabAdr, then hidden Type and Validated.
            ' FactoryName, ActualAddress, NByte, Type and both localized columns are used without
            ' a presence check, so the table must have them.
            If selelforiented Then
                ListaCanali.Columns("FactoryName").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_SOURCENAME_COLUMN", Nothing))
                ListaCanali.Columns("FactoryName").DisplayIndex = colindxis
                colindxis = colindxis + 1

                ListaCanali.Columns("ActualAddress").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_ADDRESS_COLUMN", Nothing))
                ListaCanali.Columns("ActualAddress").DisplayIndex = colindxis
                colindxis = colindxis + 1

                If ListaCanali.Columns.Contains("OffsetByte") Then
                    ListaCanali.Columns("OffsetByte").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_OFFSETBYTE_COLUMN", Nothing))
                    ListaCanali.Columns("OffsetByte").DisplayIndex = colindxis
                    ListaCanali.Columns("OffsetByte").Visible = False
                    colindxis = colindxis + 1
                End If

                ListaCanali.Columns("NByte").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_SIZE_COLUMN", Nothing))
                ListaCanali.Columns("NByte").DisplayIndex = colindxis
                colindxis = colindxis + 1

                ListaCanali.Columns(Desc_KEY1).HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_LANGNAME_COLUMN", Nothing))
                ListaCanali.Columns(Desc_KEY1).DisplayIndex = colindxis
                colindxis = colindxis + 1

                ListaCanali.Columns(Desc_KEY2).HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_LANGDESCRIPTION_COLUMN", Nothing))
                ListaCanali.Columns(Desc_KEY2).DisplayIndex = colindxis
                colindxis = colindxis + 1

                If ListaCanali.Columns.Contains("TabAdr") Then
                    ListaCanali.Columns("TabAdr").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_INDEX_COLUMN", Nothing))
                    ListaCanali.Columns("TabAdr").DisplayIndex = colindxis
                    colindxis = colindxis + 1
                End If

                ListaCanali.Columns("Type").Visible = False
                ListaCanali.Columns("Type").DisplayIndex = colindxis
                colindxis = colindxis + 1

                If RealView.Table.Columns.Contains("Validated") Then
                    ListaCanali.Columns("Validated").Visible = False
                    ListaCanali.Columns("Validated").DisplayIndex = colindxis
                    colindxis = colindxis + 1
                End If
            Else
                ' Non-ELF order puts TabAdr first, then FactoryName, OffsetByte, the localized
                ' columns, and hidden NByte and Type.
                If ListaCanali.Columns.Contains("TabAdr") Then
                    ListaCanali.Columns("TabAdr").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_INDEX_COLUMN", Nothing))
                    ListaCanali.Columns("TabAdr").DisplayIndex = colindxis
                    colindxis = colindxis + 1
                End If

                ListaCanali.Columns("FactoryName").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_SOURCENAME_COLUMN", Nothing))
                ListaCanali.Columns("FactoryName").DisplayIndex = colindxis
                colindxis = colindxis + 1

                If ListaCanali.Columns.Contains("OffsetByte") Then
                    ListaCanali.Columns("OffsetByte").HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_OFFSETBYTE_COLUMN", Nothing))
                    ListaCanali.Columns("OffsetByte").DisplayIndex = colindxis
                    colindxis = colindxis + 1
                End If

                ListaCanali.Columns(Desc_KEY1).HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_LANGNAME_COLUMN", Nothing))
                ListaCanali.Columns(Desc_KEY1).DisplayIndex = colindxis
                colindxis = colindxis + 1

                ListaCanali.Columns(Desc_KEY2).HeaderText = Trim(MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_LANGDESCRIPTION_COLUMN", Nothing))
                ListaCanali.Columns(Desc_KEY2).DisplayIndex = colindxis
                colindxis = colindxis + 1


                ListaCanali.Columns("NByte").Visible = False
                ListaCanali.Columns("NByte").DisplayIndex = colindxis
                colindxis = colindxis + 1


                ListaCanali.Columns("Type").Visible = False
                ListaCanali.Columns("Type").DisplayIndex = colindxis
                colindxis = colindxis + 1
            End If

            If RealView.Table.Columns.Contains("GroupID") Then
                ListaCanali.Columns("GroupID").Visible = False
            End If

            If RealView.Table.Columns.Contains("Open") Then
                ListaCanali.Columns("Open").Visible = False
            End If


            ' Stored widths are applied only now, after every column exists and has its final
            ' name.
            Me.LeggiSizeColonne()

            ListaCanali.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Selects and scrolls to the first channel whose FactoryName equals the given name by exact,
    ''' case-sensitive comparison; returns False when none matches.
    ''' </summary>
    Public Function RicercaCanalePerNome(ByVal ChannelName As String) As Boolean
        RicercaCanalePerNome = False
        For Each itm As System.Windows.Forms.DataGridViewRow In ListaCanali.Rows()
            If StrComp(CType(itm.Cells("FactoryName").Value, String), ChannelName, CompareMethod.Binary) = 0 Then
                itm.Selected = True
                ListaCanali.FirstDisplayedScrollingRowIndex = itm.Index
                RicercaCanalePerNome = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Same as RicercaCanalePerNome but compares the TabAdr cell as an integer, so the grid must
    ''' have a TabAdr column.
    ''' </summary>
    Public Function RicercaCanalePerTabAdr(ByVal ChannelIndex As Integer) As Boolean
        RicercaCanalePerTabAdr = False

        For Each itm As System.Windows.Forms.DataGridViewRow In ListaCanali.Rows()
            If CType(itm.Cells("TabAdr").Value, Integer) = ChannelIndex Then
                itm.Selected = True
                ListaCanali.FirstDisplayedScrollingRowIndex = itm.Index
                RicercaCanalePerTabAdr = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Same search on the OffsetByte cell, used for non-ELF devices; the grid must have that
    ''' column.
    ''' </summary>
    Public Function RicercaCanalePerOffsetByte(ByVal OffsetByte As Integer) As Boolean
        RicercaCanalePerOffsetByte = False

        For Each itm As System.Windows.Forms.DataGridViewRow In ListaCanali.Rows()
            If CType(itm.Cells("OffsetByte").Value, Integer) = OffsetByte Then
                itm.Selected = True
                ListaCanali.FirstDisplayedScrollingRowIndex = itm.Index
                RicercaCanalePerOffsetByte = True
                Exit For
            End If
        Next
    End Function


    Private Sub SearchButton_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) _
                                   Handles SearchButton.Click
        RicercaSecca_DeviceChannel()
    End Sub

    'PREMENDO INVIO FA IL SEARCH
    Private Sub TestoDaRicercare_KeyDown(ByVal sender As Object, _
                                         ByVal e As System.Windows.Forms.KeyEventArgs) _
                                         Handles TestoDaRicercare.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                RicercaSecca_DeviceChannel()
        End Select
    End Sub

    ''' <summary>
    ''' Finds the next channel row with any cell whose upper-cased, trimmed text matches the search
    ''' text by VB Like. The search starts after the selected row and wraps: with 10 rows and row 7
    ''' selected it visits 8, 9, 0 … 7. Upper-casing both sides makes it case-insensitive, and every
    ''' row is deselected first, so no match leaves nothing selected.
    ''' </summary>
    Public Sub RicercaSecca_DeviceChannel()
        Dim indicerig As Integer
        Dim indicecol As Integer
        Dim RicercaTrova As Boolean
        Dim TestoCella As String
        Dim TestoDaRicercareStr As String
        Dim RowIndexStart As Integer
        RicercaTrova = False
        TestoDaRicercareStr = CommonHelpers.EscapeLikePattern(UCase(Trim(Me.TestoDaRicercare.Text)))
        ' Arrivo dalla maxipagina , se ho una riga selezionata qualsiasi ricerca parte dalla successiva
        If ListaCanali.SelectedCells.Count > 0 Then
            RowIndexStart = ListaCanali.SelectedCells(0).RowIndex + 1
        Else
            ' altrimenti parto da zero
            RowIndexStart = 0
        End If
        For idxaz As Integer = 0 To ListaCanali.Rows.Count - 1
            ListaCanali.Rows(idxaz).Selected = False
        Next idxaz
        For i As Integer = 0 To ListaCanali.Rows.Count - 1
            indicerig = i + RowIndexStart
            ' The wrap subtracts the row count once; the two clamps keep the index in range, and
            ' with no rows the loop does not run.
            If indicerig > ListaCanali.Rows.Count - 1 Then indicerig -= ListaCanali.Rows.Count
            If indicerig < 0 Then indicerig = 0
            If indicerig > ListaCanali.Rows.Count - 1 Then indicerig = ListaCanali.Rows.Count - 1
            With ListaCanali.Rows(indicerig)
                For indicecol = 0 To ListaCanali.Columns.Count - 1
                    ' UCASE TRIM TUTTE LE STRINGHE , A VOLTE VENGONO CONTAMINATE DALLO SPAZIO, OPPURE PER DIFFERENZIARE ANCORA COI CON MAIUSCOLO O MINUSCOLO
                    TestoCella = UCase(Trim(CStr(ListaCanali.Rows(indicerig).Cells(indicecol).Value)))
                    If TestoCella Like TestoDaRicercareStr Then
                        .Selected = True
                        ListaCanali.FirstDisplayedScrollingRowIndex = indicerig
                        RicercaTrova = True
                        Exit For
                    End If
                Next indicecol
            End With
            If RicercaTrova Then
                Exit For
            End If
        Next i
    End Sub

    Private Sub ListaCanali_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaCanali.DoubleClick
        ' Double-click confirms only in single-selection mode; in multi-selection mode the
        ' checkboxes choose the channels.
        If DisplayState.Settings.SingleSelection Then ' con AllowMultiselection = false
            SelezioneOk()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the Chk cell directly on content click and paints the row gold when ticked or back
    ''' to the window colour when not; SelezioneOk reads these Chk values.
    ''' </summary>
    Private Sub ListaCanali_DataGridCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListaCanali.CellContentClick

        If Not DisplayState.Settings.SingleSelection Then ' con AllowMultiselection = false
            If ListaCanali.Columns(e.ColumnIndex).Name = "Chk" Then

                ListaCanali.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CType(ListaCanali.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, Boolean)
                If CType(ListaCanali.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, Boolean) Then
                    ListaCanali.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Gold
                Else
                    ListaCanali.Rows(e.RowIndex).DefaultCellStyle.BackColor = SystemColors.Window
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Polls shared state: once a close request or IsRightToLeft is seen, the timer stops and the
    ''' form cancels out through EsciAnnullando, clearing the selection settings.
    ''' </summary>
    Private Sub ReloadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadTimer.Tick
        If DisplayState.CloseRequested Or DisplayState.IsRightToLeft Then
            ReloadTimer.Enabled = False
            EsciAnnullando()
        End If

    End Sub
    Private Sub SearchTemplate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestoDaRicercare.TextChanged


    End Sub
    ''' <summary>
    ''' Ignored while AggiornaListaDescrittori fills the list. In channel and calibration mode the
    ''' model takes the chosen item's text and its category from PreviousSoftwareCategories at the
    ''' same index, then groups, calibrations and channels are rebuilt in that order.
    ''' </summary>
    Private Sub ListaDescrittori_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListaDescrittori.SelectedIndexChanged
        If Not enablereload Then
            If ListaDevice.Rows.Count > 0 Then ' lancio due chiamate su primo device se non fissiamo index
                If DisplayState.Settings.SelectChannel And DisplayState.Settings.CalibrationMode Then
                    Dim indexx As Integer = ListaDescrittori.SelectedIndex
                    CalibrationTypeModel = New DisplayState.SoftwareInfo(ListaDescrittori.Items(indexx).ToString, PreviousSoftwareCategories(indexx))
                    AggiornaListaGruppi()
                    AggiornaListaCalibrazioni()
                    AggiornaListaCanali(ListaCanali)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A calibration change alters only the computed addresses, so the channel list is reloaded,
    ''' and only for ELF-oriented devices, which show ActualAddress.
    ''' </summary>
    Private Sub CalibrationComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not enablereload Then
            If DisplayState.Settings.ElfOriented Then
                If ListaDevice.Rows.Count > 0 Then ' lancio due chiamate su primo device se non fissiamo index
                    If DisplayState.Settings.SelectChannel And DisplayState.Settings.CalibrationMode Then
                        ' reset con ricerca e selezione canale autoselezionato
                        AggiornaListaCanali(ListaCanali)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the calibration combo for the model's calibration type; it does nothing for the
    ''' Channels table or when the type is not in CalibrationTypes. The category comes from the
    ''' first matching row, and descriptor types pass their custom extension to the MemoryMap
    ''' lookup.
    ''' </summary>
    Public Sub AggiornaListaCalibrazioni()
        If DisplayState.Settings.TableName = "Channels" Then Exit Sub
        If SetCurrentDatabase(FileDeviceEcu, MdiController.DeviceXmlStore) Then
            SplitDescrittoreTabella.Panel2Collapsed = True
            Dim structs As DataSet = GetCurrentDataSet()
            If structs.Tables.Contains("CalibrationTypes") Then
                Dim rows() As DataRow = structs.Tables("CalibrationTypes").Select("ID = '" & CalibrationTypeModel.GetName() & "'")
                If rows.Length > 0 Then
                    Dim category As LorneNex.SoftwareCategory = CType(CByte(rows(0)("Category")), LorneNex.SoftwareCategory)
                    Dim calibrationTipeName As String = ""
                    If category = LorneNex.SoftwareCategory.Descriptor And structs.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then calibrationTipeName = rows(0)("CustomDescriptorCalibrationExtension").ToString
                    Dim editablecalibration() As DataRow = New DataRow() {}
                    Dim ct As New ECTDbClassLibrary.CalibrationTypeCount()
                    MdiController.DeviceXmlStore.RicavaInsiemi_download_upload_editable_exportable(structs.Tables("MemoryMap"), category, calibrationTipeName, editablecalibration, ct)
                    If ct.EditableCalibrationCount > 0 Then
                        ' The handler is detached while nodes are cleared and selected, so those
                        ' index changes do not reload the channel list; it is attached again after
                        ' the rebuild.
                        RemoveHandler CalibrationComboBox.SelectedIndexChanged, AddressOf CalibrationComboBox_SelectedIndexChanged
                        CalibrationComboBox.Nodes.Clear()
                        Dim allowed As New Dictionary(Of String, Boolean) From {
                        {"cname", False}
                    }
                        ' descriptionnumber counts all returned rows from 1, skipping non-editable
                        ' ones without renumbering, so rows editable, not editable, editable give
                        ' nodes labelled 1 and 3.
                        For descriptionnumber As Integer = 1 To editablecalibration.Length
                            If Not Convert.ToBoolean(editablecalibration(descriptionnumber - 1)("EditableCalibration")) Then
                                Continue For
                            End If
                            Dim calnode As New DevComponents.AdvTree.Node
                            CalibrationComboBox.Nodes.Add(CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, DisplayState.ScaleFactor, calnode, CStr(descriptionnumber), CStr(editablecalibration(descriptionnumber - 1)("DescL" & Trim(Str(DisplayState.LanguageIndex)))), CStr(descriptionnumber), Color.Black, allowed))
                            ' The pending index is applied once the node it refers to has been
                            ' added; until then node 0 is selected. For example, pending 1 with
                            ' two or three entries ends on 1, but with one entry it ends on 0.
                            If Pendent_SelectedGroupTab >= 0 And Pendent_SelectedGroupTab < CalibrationComboBox.Nodes.Count Then
                                CalibrationComboBox.SelectedIndex = Pendent_SelectedGroupTab
                            Else
                                CalibrationComboBox.SelectedIndex = 0
                            End If

                        Next
                        CalibrationComboBox.Refresh()
                        AddHandler CalibrationComboBox.SelectedIndexChanged, AddressOf CalibrationComboBox_SelectedIndexChanged
                        ' The pending index is updated to what was actually selected, so the next
                        ' rebuild keeps the same entry.
                        Pendent_SelectedGroupTab = CalibrationComboBox.SelectedIndex
                    End If

                    ' The calibration panel is shown only when editable calibrations exist; with
                    ' none, the earlier nodes stay in the combo but the panel is hidden.
                    If ct.EditableCalibrationCount > 0 Then
                        SplitDescrittoreTabella.Panel2Collapsed = False
                    Else
                        SplitDescrittoreTabella.Panel2Collapsed = True
                    End If

                End If

            End If

        End If
    End Sub

#Region "Forse da buttare"
    ''' <summary>
    ''' Depth-first search returning the first node, in pre-order, whose tag equals GroupTag;
    ''' Nothing when no node under ParentNode matches.
    ''' </summary>
    Public Function GetNodeByTag(ByVal ParentNode As System.Windows.Forms.TreeNode, ByVal GroupTag As String) As System.Windows.Forms.TreeNode
        For Each nod As System.Windows.Forms.TreeNode In ParentNode.Nodes
            If CType(nod.Tag, String) = GroupTag Then
                Return nod
            Else
                If nod.Nodes.Count > 0 Then
                    Dim nodResult As System.Windows.Forms.TreeNode
                    nodResult = GetNodeByTag(nod, GroupTag)
                    If nodResult IsNot Nothing Then
                        Return nodResult
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends every node below ParentNode to lista in pre-order, parents before their children.
    ''' </summary>
    Public Sub GetNodeCollection(ByVal ParentNode As System.Windows.Forms.TreeNode, ByRef lista As List(Of System.Windows.Forms.TreeNode))
        For Each nod As System.Windows.Forms.TreeNode In ParentNode.Nodes
            lista.Add(nod)
            If nod.Nodes.Count > 0 Then
                GetNodeCollection(nod, lista)
            End If
        Next
    End Sub

#End Region

    Private Sub Tree_gruppi_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_gruppi.AfterSelect
        ' Selections made while AggiornaListaGruppi rebuilds the tree are ignored because the tree
        ' is disabled then. Choosing the root sets the group to Nothing, which the channel filter
        ' treats as no group.
        If Tree_gruppi.Enabled Then
            CurrentTreeSelectedGroups = CType(Tree_gruppi.SelectedNode.Tag, String)
            AggiornaListaCalibrazioni()
            AggiornaListaCanali(ListaCanali)
        End If
    End Sub

    Private Sub CalibrationComboBox_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalibrationComboBox.SelectedIndexChanged

    End Sub
End Class
End Namespace
