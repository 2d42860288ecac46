' Lets the user pick a device from a tree grid, a target folder from a directory tree or address
' combo, a descriptor and a calibration entry, and then starts a calibration download, or only an
' MD5 read, for one software category. Load2 sets the menu key and category and calls
' Gestione_frmReceive_inizializzazione. That method fills the device grid, hides rows with nothing
' to download, restores the saved folder and device, and then calls
' Gestione_frmReceive_aggiorna_settaggi. That method reads the selected device's database and
' rebuilds the descriptor list and the calibration list. DesList, IdList and ListDescIndex stay
' parallel to the ListaSourcetab items. Setting a control's Enabled flag to False is used
' throughout as a guard so that its event handlers return early while code changes it.
' ChiusuraControllo saves every selection under ID_Menu and raises CloseMe.
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik.StringModule
Imports LandaVik
Imports LandaVik.LorneNex
Imports ECTDbClassLibrary
Imports ECTDbListClassLibrary.ECTDeviceListModule
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.ECTDeviceFunctions
Imports TalvaLor.AdvancedDataGridViewModule
Imports UiHelpers
Imports EctClientSupport
Imports DeviceGridHelpers
Imports AppSession
Imports Authorization
Imports EcuInterfaceControl
Imports MenuData
Imports DeviceSession
Imports DeviceAuthentication
Imports CalibrationUtilities
Imports CalibrationTransfer
Imports MainMenuMessaging
Imports DeviceTools
Imports Constants

Namespace ZenteVex
''' <summary>
''' The selections are persisted through DevicesXml settings keyed by ID_Menu, so the
''' Load2/ChiusuraControllo pair brackets each use of the form.
''' </summary>
Public Class FrmReceive


#Region "Data Members"

    ''' <summary>
    ''' Assigned in Load2 before initialization; it chooses which per-category counts, authorization
    ''' bit and message text every later step uses.
    ''' </summary>
    Private SoftwareCategoryType As SoftwareCategory
    ''' <summary>
    ''' Holds the descriptions of the listed calibrations in the same order as the ListaSourcetab
    ''' items; the mouse-move handler uses it for tooltips.
    ''' </summary>
    Private DesList As New List(Of String)
    ''' <summary>
    ''' Holds the ID column of each listed MemoryMap row, in the same order as the ListaSourcetab
    ''' items; GetDefaultCalibrationExportFilenameExtension reads it by the saved list position.
    ''' </summary>
    Private IdList As New List(Of String)
    ''' <summary>
    ''' Holds the 1-based position of each listed item inside the filtered row array. For example,
    ''' if only rows 2 and 4 are downloadable, this holds {2, 4}, so list item 1 maps to MemoryMap
    ''' index 3.
    ''' </summary>
    Private ListDescIndex As New List(Of Integer)
    ''' <summary>
    ''' Set in Load2 from the menu name; it is the key segment under which every setting of this
    ''' form is saved and loaded.
    ''' </summary>
    Private ID_Menu As String
    ''' <summary>
    ''' True only between NodeCollapsing and NodeCollapsed.
    ''' </summary>
    Private ExpandFlag As Boolean

    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo, after all settings have been saved.
    ''' </summary>
    Public Event CloseMe()

    ''' <summary>
    ''' True when the row last handled by Gestione_frmReceive_aggiorna_settaggi has ChildrenCount of
    ''' zero or less, meaning it is not a folder; it drives the status item in the timer and the
    ''' main split panel.
    ''' </summary>
    Private DaCopiaDb As Boolean

#End Region

#Region "FrmReceive_Initialization"

    ''' <summary>
    ''' Fills the drive rows of the directory tree before anything else can select a path in it, and
    ''' applies the shared row height to the device grid.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        AppUtilities.AddDriveRows(TreeDirectoryControl)

        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight

    End Sub

    ''' <summary>
    ''' Forwards the mouse event on the device grid to the shared grid helper.
    ''' </summary>
    Private Sub ListaDevice_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub

    ''' <summary>
    ''' Only status-strip items that have a tooltip text start the device-scan prompt; items with an
    ''' empty tooltip are ignored.
    ''' </summary>
    Private Sub info_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles info.ItemClicked
        If e.ClickedItem.ToolTipText <> "" Then
            Call MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If
    End Sub

    Private Sub TreeDirectoryControl_BeforeExpand(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridBeforeExpandEventArgs) Handles TreeDirectoryControl.BeforeExpand
        AppUtilities.OnGridBeforeExpand(sender, e)
    End Sub

    ''' <summary>
    ''' Activating a cell passes the active row's tag, the folder path, into the common
    ''' node-selection routine.
    ''' </summary>
    Private Sub TreeDirectoryControl_CellActivated(sender As Object, e As GridCellActivatedEventArgs) Handles TreeDirectoryControl.CellActivated
        Call TreeDirectoryControl_NodeSelected_sub(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
    End Sub

    ''' <summary>
    ''' Disabling the tree on entry makes repeated calls return at once, because setting the text,
    ''' saving settings and refreshing the grid can raise tree events that lead back here. The tree
    ''' is re-enabled only after the refresh.
    ''' </summary>
    Private Sub TreeDirectoryControl_NodeSelected_sub(selectedDevice As String)
        If Not TreeDirectoryControl.Enabled Then
            Exit Sub
        End If
        TreeDirectoryControl.Enabled = False
        indirizzo.Text = selectedDevice
        Call Validazione_indirizzo()

        ' Rerunning the settings update saves the new folder into the Directory and DirectoryH
        ' history settings and reloads the device-dependent lists.
        Gestione_frmReceive_aggiorna_settaggi(SoftwareCategoryType)
        AppUtilities.RefreshGrid(TreeDirectoryControl)

        TreeDirectoryControl.Enabled = True

        ' A failure to give the tree focus is only logged, because the selection has already been
        ' applied.
        Try
            TreeDirectoryControl.Focus()

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub
    Private Sub TreeDirectoryControl_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeDirectoryControl.KeyDown
        AppUtilities.OnGridKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' Each time the tree becomes visible, it re-selects the path currently typed in the address
    ''' combo, so the two stay in step.
    ''' </summary>
    Private Sub TreeDirectoryControl_VisibleChanged(sender As Object, e As EventArgs) Handles TreeDirectoryControl.VisibleChanged
        If TreeDirectoryControl.Visible Then
            AppUtilities.SelectGridPath(TreeDirectoryControl, indirizzo.Text)
        End If
    End Sub

    ''' <summary>
    ''' On Enter, the typed path is pushed into the tree only if the folder exists and the tree can
    ''' select it. Validation runs in every case, so a path that does not exist turns the combo red.
    ''' </summary>
    Private Sub indirizzo_KeyDown(sender As Object, e As KeyEventArgs) Handles indirizzo.KeyDown
        ' se cambia direttamente il testo dell'indirizzo aggiorna l'albero
        If Not indirizzo.Enabled Then
            Exit Sub
        End If

        If (e.KeyCode = Keys.Enter) Then
            Dim dp As String = indirizzo.Text

            If Directory.Exists(dp) Then
                If AppUtilities.SelectGridPath(TreeDirectoryControl, dp) Then
                    Call TreeDirectoryControl_NodeSelected_sub(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
                End If
            End If
            Call Validazione_indirizzo()
        End If
    End Sub

    ''' <summary>
    ''' When the combo loses focus, its text is reset to the tree's active path if they differ
    ''' ignoring case. For example, "c:\data" and "C:\DATA" count as equal and are left alone.
    ''' </summary>
    Private Sub indirizzo_LostFocus(sender As Object, e As EventArgs) Handles indirizzo.LostFocus
        ' se perde il focus riprende il path selezionato nell'albero
        If Not indirizzo.Enabled Then
            Exit Sub
        End If
        If indirizzo.Text.ToUpper <> AppUtilities.FindActiveRowTag(TreeDirectoryControl).ToUpper Then
            indirizzo.Text = AppUtilities.FindActiveRowTag(TreeDirectoryControl)
            Call Validazione_indirizzo()
        End If
    End Sub

    ''' <summary>
    ''' Validating again after the control validates keeps the background colour and the watcher
    ''' path consistent with the final text.
    ''' </summary>
    Private Sub indirizzo_Validated(sender As Object, e As EventArgs) Handles indirizzo.Validated
        If Not indirizzo.Enabled Then
            Exit Sub
        End If
        Call Validazione_indirizzo()
    End Sub

    ''' <summary>
    ''' Picking an entry from the history dropdown behaves like pressing Enter on that path. A
    ''' SelectedIndex of -1, meaning no item, is ignored.
    ''' </summary>
    Private Sub indirizzo_SelectedValueChanged(sender As Object, e As EventArgs) Handles indirizzo.SelectedValueChanged
        If Not indirizzo.Enabled Then
            Exit Sub
        End If
        If CType(sender, ComboBox).SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim dp As String = CStr(CType(sender, ComboBox).Items(CType(sender, ComboBox).SelectedIndex))

        If Directory.Exists(dp) Then
            If AppUtilities.SelectGridPath(TreeDirectoryControl, dp) Then
                Call TreeDirectoryControl_NodeSelected_sub(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
            End If
        End If
        Call Validazione_indirizzo()
    End Sub

    ''' <summary>
    ''' Returns True only when the combo text equals the tree's active tag ignoring case. In that
    ''' case it also points the shared file system watcher at the upper-cased path. The Using block
    ''' keeps the watcher disabled while its Path changes and restores it on exit, and an invalid
    ''' path is swallowed. Any mismatch paints the combo red and returns False.
    ''' </summary>
    Public Function Validazione_indirizzo() As Boolean

        'Cambia il colore di fondo del testo se non è una directory valida 
        If indirizzo.Text.ToUpper = AppUtilities.FindActiveRowTag(TreeDirectoryControl).ToUpper Then
            indirizzo.BackColor = Color.White
            Using fsDis As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)
                Try 'ATTENZIONE: il path potrebbe essere diventato invalido nel frattempo.
                    frmMDI.MyFileSystemWatcher.Path = indirizzo.Text.ToUpper
                Catch
                End Try
            End Using
            Return True
        Else
            indirizzo.BackColor = Color.Red
            Return False
        End If
    End Function

    ''' <summary>
    ''' The order matters. ID_Menu and SoftwareCategoryType must be set before
    ''' Gestione_frmReceive_inizializzazione, because that method loads settings by ID_Menu and
    ''' filters devices by category. The timer is started last, once the lists are ready.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String, SelectedDescriptorCategory As SoftwareCategory)

        Me.ID_Menu = AppUtilities.ConvertMenuNameToPage(id_menu)

        Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)

        ' The form title is looked up by the original menu name, not the converted page name
        ' stored in ID_Menu.
        frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)   'Titolo della maschera in Alto a sinistra

        ' setta il tipo e carica i descrittori
        SoftwareCategoryType = SelectedDescriptorCategory

        Gestione_frmReceive_inizializzazione()

        InfoLabel.Text = DeviceGridUtilities.GetLocalizedMenuItem("ToolTip", "F5", Nothing)

        ' Selezione Lista Devices 
        Me.BringToFront()
        ' Failure to select the device grid is only logged; loading has already finished at this
        ' point.
        Try
            ListaDevice.Select()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Disables the watcher events, the address combo and the tree first. This makes their handlers
    ''' return early while their values are read and saved.
    ''' </summary>
    Public Sub ChiusuraControllo()

        frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        indirizzo.Enabled = False

        TreeDirectoryControl.Enabled = False

        ' Salvataggio impostazioni      

        Dim deviceaddress As String = indirizzo.Text


        Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "Directory", deviceaddress, False, False)

        Dim ListaF As List(Of String)
        Dim sFolder As String

        ' carica Db per path gerarchia in memoria
        ListaF = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "DirectoryH", False), deviceaddress)
        sFolder = ClientHelpers.BuildPathHistoryString(ListaF)


        Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "DirectoryH", sFolder, False, False)

        Call ClientHelpers.FillAddressCombo(indirizzo, ListaF)

        Dim iSel As Integer
        Dim nSelNumDevice As Integer


        ' The device is saved only when a grid row is selected. Its DeviceIndexColumn value is the
        ' row number in the Devices table, which is used to get the unique ID.
        If ListaDevice.SelectedRows.Count > 0 Then

            iSel = ListaDevice.SelectedRows(0).Index
            If iSel >= 0 Then
                nSelNumDevice = CInt(ListaDevice.Rows(iSel).Cells("DeviceIndexColumn").Value)
                Dim SelDevice As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, iSel)

                If ListaDevice.SelectedRows.Count > 0 Then
                    Call DeviceHelpers.SaveDeviceSettingsFromFile(ID_Menu, "Device", SelDevice, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(nSelNumDevice))
                End If
            End If
        End If

        ' Only the first checked index of each list is saved; the ItemCheck handlers keep each
        ' list to a single checked item.
        If ListaSourcetab.CheckedItems.Count > 0 Then

            Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "listaSourceTab", ListaSourcetab.CheckedIndices.Item(0), False, False)

        End If

        If DescriptorsList.CheckedIndices.Count > 0 Then

            Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "Descriptor", DescriptorsList.CheckedIndices.Item(0), False, False)

        End If


        ' disattiva griglia devices
        ListaDevice.Enabled = False

        ' Disattivazione timer 
        MyTimer.Enabled = False
        If Not frmMDI.MainToolStripDev.Enabled Then
            frmMDI.MainToolStripDev.Enabled = True
        End If

        RaiseEvent CloseMe()
    End Sub
#End Region

#Region "Gestione_LEGGI"

    ''' <summary>
    ''' Does nothing unless a grid row is selected and that row's ChildrenCount is zero or less.
    ''' DestinationID is 1-based: it is 1 when no calibration is checked, otherwise the MemoryMap
    ''' index of the checked item plus one. For example, ListDescIndex 3 gives index 2 and
    ''' DestinationID 3. OnlyGetMD5 is passed through unchanged to the transfer call.
    ''' </summary>
    Public Sub RicezioneCalibrazione_LetturaDatiDaUIEStart(ByVal SelectedDescriptorCategory As SoftwareCategory, Optional OnlyGetMD5 As Boolean = False)
        If ListaDevice.Rows.Count = 0 Then
            Exit Sub
        End If
        If ListaDevice.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Dim iSel As Integer = ListaDevice.SelectedRows(0).Index
        Dim nSelNumDevice As Integer = CInt(ListaDevice.Rows(iSel).Cells("DeviceIndexColumn").Value)
        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(nSelNumDevice)("ChildrenCount")) > 0 Then
            'It is folder
            Exit Sub
        End If


        Dim DestinationID = 1
        If ListaSourcetab.CheckedIndices.Count > 0 Then
            DestinationID = IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(ListaSourcetab) + 1
        End If

        ' Stays empty when the descriptor list has no items or none is checked; the transfer call
        ' then receives an empty descriptor name.
        Dim SelectedDescriptorName As String = ""
        If DescriptorsList.Items.Count > 0 Then
            If DescriptorsList.CheckedIndices.Count > 0 Then
                SelectedDescriptorName = DescriptorsList.Items.Item(DescriptorsList.CheckedIndices.Item(0)).ToString
            End If
        End If

        Dim SelDevice As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, iSel)

        Dim DefaultCalibrationExportFilenameExtension As String = GetDefaultCalibrationExportFilenameExtension()

        ' The destination folder is the tree's active tag with escaped backslashes restored; the
        ' combo text is not used here.
        CalibrationTransferModule.DownloadCalibration(ID_Menu, OnlyGetMD5, nSelNumDevice, SelectedDescriptorCategory, DestinationID, SelectedDescriptorName, "", SelDevice, Progresso,
            AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl)), DefaultCalibrationExportFilenameExtension)

    End Sub

    ''' <summary>
    ''' Reads the saved ListaSourceTab position, where Val turns an empty or non-numeric value into
    ''' 0. It returns the IdList entry at that position when the position is within the list's item
    ''' count, otherwise an empty string. For example, a saved "2" with three items returns
    ''' IdList(2).
    ''' </summary>
    Private Function GetDefaultCalibrationExportFilenameExtension() As String
        Dim sCalibrationExportFilenameExtension As String = ""
        Dim intDestinationID As Integer = -1
        Try
            intDestinationID = Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "ListaSourceTab", False))
        Catch ex As Exception

        End Try

        If intDestinationID >= 0 And intDestinationID < Me.ListaSourcetab.Items.Count Then
            sCalibrationExportFilenameExtension = IdList.Item(intDestinationID)
        End If

        Return sCalibrationExportFilenameExtension
    End Function

    ''' <summary>
    ''' Runs three gates before transferring: the resume-communication prompt, opening the device
    ''' configuration, and a fresh authorization load. Each category checks one feature bit and
    ''' turns the Receive button off when that bit is missing.
    ''' </summary>
    Private Sub ReceiveCommand_Click(sender As Object, e As EventArgs) Handles ReceiveCommand.Click
        If MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            Exit Sub
        End If
        If Not DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then
            Exit Sub
        End If

        AuthorizationBits.LoadAuthorization(True)
        StatusBarUpdater.UpdateStatusBar()

        Select Case SoftwareCategoryType
            Case SoftwareCategory.Main
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureSettings

                ' Without the feature, the failure message appears only when the interface is
                ' connected or the device is in the application line; otherwise the click ends
                ' silently.
                If Not AuthorizationBits.FeatureSettings Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da As String() = {"Read Main Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da)
                    Exit Sub
                End If
            Case SoftwareCategory.Learn
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureDiagnostics
                If Not AuthorizationBits.FeatureDiagnostics Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da2 As String() = {"Read Learn Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da2)
                    Exit Sub
                End If
            Case SoftwareCategory.Setup
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureUsers
                If Not AuthorizationBits.FeatureUsers Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da3 As String() = {"Read Setup Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da3)
                    Exit Sub
                End If
            Case SoftwareCategory.Custom
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureAdvanced
                If Not AuthorizationBits.FeatureAdvanced Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da4 As String() = {"Read Custom Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da4)
                    Exit Sub
                End If
        End Select

        ' The transfer runs only in online mode. The Using scopes disable the form with its timer
        ' and the file watcher for the whole download and restore them on exit. The main tool
        ' strip is switched off by hand around the call.
        If MainFormHelper.IsOnlineMode Then
            Using CD As New ControlDisabling(Me, MyTimer)
                Using FSD As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)

                    frmMDI.MainToolStripDev.Enabled = False

                    RicezioneCalibrazione_LetturaDatiDaUIEStart(SoftwareCategoryType, False)

                    frmMDI.MainToolStripDev.Enabled = True

                End Using
            End Using
        End If

    End Sub
#End Region

#Region "JDE_GESTIONE_DESCRITTORI"
    ''' <summary>
    ''' Setting SelectedIndex to the clicked index before calling CheckOnlySelectedItem lets the
    ''' helper keep that item. Disabling the list makes the ItemCheck events raised by the helper's
    ''' own changes return early.
    ''' </summary>
    Private Sub DescriptorsList_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles DescriptorsList.ItemCheck
        ' Elemento una lista deve essere checked
        ' questo Evento viene chiamato prima che lo stato cambi quindi devo cambiarlo alla fine di questo evento
        If Not DescriptorsList.Enabled Then
            Exit Sub
        End If
        If DescriptorsList.Items.Count <= 0 Then
            Exit Sub
        End If
        DescriptorsList.Enabled = False
        DescriptorsList.SelectedIndex = e.Index
        Call AppUtilities.CheckOnlySelectedItem(DescriptorsList)
        DescriptorsList.Enabled = True

        Call ClientHelpers.ForceFocusCheckedListBox(DescriptorsList)
    End Sub

    ''' <summary>
    ''' Persists the first checked descriptor index as text and then reruns the settings update,
    ''' which rebuilds the calibration list for that descriptor.
    ''' </summary>
    Private Sub DescriptorsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DescriptorsList.SelectedIndexChanged
        If Not DescriptorsList.Enabled Then
            Exit Sub
        End If
        If DescriptorsList.CheckedIndices.Count > 0 Then
            Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "Descriptor", CStr(DescriptorsList.CheckedIndices.Item(0)), False, False)
        End If
        Gestione_frmReceive_aggiorna_settaggi(SoftwareCategoryType)
    End Sub

    ''' <summary>
    ''' Besides the Enabled guard, this handler detaches itself while the helper unchecks the other
    ''' items, so those changes do not re-enter it. It then saves the selected index as the
    ''' ListaSourceTab setting.
    ''' </summary>
    Private Sub ListaSourcetab_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListaSourcetab.ItemCheck
        ' Elemento sorgente tab una lista deve essere checked
        ' questo Evento viene chiamato prima che lo stato cambi quindi devo cambiarlo alla fine di questo evento
        If Not ListaSourcetab.Enabled Then
            Exit Sub
        End If
        If ListaSourcetab.Items.Count <= 0 Then
            Exit Sub
        End If
        ListaSourcetab.Enabled = False
        ListaSourcetab.SelectedIndex = e.Index
        RemoveHandler ListaSourcetab.ItemCheck, AddressOf ListaSourcetab_ItemCheck
        Call AppUtilities.CheckOnlySelectedItem(ListaSourcetab)
        AddHandler ListaSourcetab.ItemCheck, AddressOf ListaSourcetab_ItemCheck
        Dim sPos_corrente As String = CStr(ListaSourcetab.SelectedIndex)
        Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "ListaSourceTab", sPos_corrente, False, False)
        ListaSourcetab.Enabled = True
        Call ClientHelpers.ForceFocusCheckedListBox(ListaSourcetab)
    End Sub

    ''' <summary>
    ''' On each tick, the first status item is shown only when the current row is not a folder,
    ''' ConsistencyCheckEnabled equals 1 and no messenger session is active. A failure to show or
    ''' hide the item is ignored.
    ''' </summary>
    Private Sub TimerCount(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        DeviceGridUtilities.CheckF5Pressed()

        Call DeviceSetupModule.AdjustBlinkInterval(MyTimer)

        If info.Items.Count > 0 Then
            If DaCopiaDb And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then
                Try
                    info.Items(0).Visible = True
                Catch
                End Try
                Call MainFormHelper.UpdateDeviceStatusItem(info, DeviceSetupModule.CurrentDeviceId)

            Else
                Try
                    info.Items(0).Visible = False
                Catch
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Disables the whole form and shows a wait cursor while a node collapses; NodeCollapsed undoes
    ''' both.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(sender As Object, e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        ExpandFlag = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub ListaDevice_NodeCollapsed(sender As Object, e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        ExpandFlag = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Selection changes are handled only while the grid is enabled. Initialization and closing
    ''' disable the grid, so selecting a row from code there does not reload the lists.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        If ListaDevice.Enabled Then
            Gestione_frmReceive_aggiorna_settaggi(SoftwareCategoryType)
            Call ClientHelpers.ForceFocusTreeGridView(ListaDevice)
            Call DeviceGridUtilities.AttachDeviceGrid(ListaDevice)
        End If
    End Sub
    ''' <summary>
    ''' EmptyFlag is True when at least one downloadable calibration exists for the category, and
    ''' only then is the descriptor list reloaded. With none, the list keeps its previous items. The
    ''' list is disabled meanwhile so that its handlers ignore the changes.
    ''' </summary>
    Sub Gestione_frmReceive_aggiorna_lista_descrittori(ByVal SelectedDescriptorCategory As SoftwareCategory, ByVal deviceDb As DataSet)

        Dim EmptyFlag As Boolean

        DescriptorsList.Enabled = False

        'verifica se ci sono descrittori disponibili dalla selezione
        Dim dataRowsFiltered() As DataRow = {}
        Dim calibrationTypeCnt As New CalibrationTypeCount
        DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(deviceDb.Tables.Item("MemoryMap"), SelectedDescriptorCategory, "", dataRowsFiltered, calibrationTypeCnt)
        If calibrationTypeCnt.DownloadableCalibrationCount > 0 Then
            EmptyFlag = True
        Else
            EmptyFlag = False
        End If

        If EmptyFlag Then
            Call CARICA_DESCRITTORI_UI(deviceDb, SelectedDescriptorCategory)
            Call AppUtilities.CheckOnlySelectedItem(DescriptorsList)
        End If

        DescriptorsList.Enabled = True

    End Sub
    ''' <summary>
    ''' Runs on every folder, device or descriptor change. It saves the folder and its history,
    ''' picks a grid row, reads that device's database, and rebuilds the calibration list and the
    ''' panel layout from it.
    ''' </summary>
    Sub Gestione_frmReceive_aggiorna_settaggi(ByVal SelectedDescriptorCategory As SoftwareCategory)

        Dim isLocked As Boolean
        Dim ListaF As List(Of String)
        Dim sFolder As String


        Dim deviceaddress As String = indirizzo.Text
        Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "Directory", deviceaddress, False, False)

        ' carica Db per path gerarchia in memoria 
        ListaF = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "DirectoryH", False), deviceaddress)
        sFolder = ClientHelpers.BuildPathHistoryString(ListaF)

        Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "DirectoryH", sFolder, False, False)
        Call ClientHelpers.FillAddressCombo(indirizzo, ListaF)


        ' Clears the saved device for this menu; ChiusuraControllo writes it back when the form
        ' closes.
        DeviceGridSelection.ClearDeviceSettings(ID_Menu, "Device")

        Call AppUtilities.CheckOnlySelectedItem(DescriptorsList)
        Dim i As Integer = -1
        If ListaDevice.SelectedRows.Count <> 0 Then
            i = ListaDevice.SelectedRows(0).Index
        End If
        ' Returns when no row is displayed, even if a row is selected. If nothing is selected, the
        ' first displayed row is used in its place.
        If ListaDevice.FirstDisplayedScrollingRowIndex < 0 Then
            Exit Sub
        End If
        If i = -1 Then
            If ListaDevice.FirstDisplayedScrollingRowIndex < 0 Then
                Exit Sub
            End If
            i = ListaDevice.FirstDisplayedScrollingRowIndex
        End If


        Dim nSelNumDevice As Integer = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
        Dim nChildCount As Integer = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(nSelNumDevice)("ChildrenCount"))
        ' A row with ChildrenCount greater than zero is a folder; DaCopiaDb records this for the
        ' timer and for the split panel below.
        If nChildCount > 0 Then
            ' è una folder
            DaCopiaDb = False
        Else
            DaCopiaDb = True
        End If

        Dim SelDevice As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i)
        Dim db2 As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False
        ' If the device database cannot be read, the else branch collapses the calibration panel
        ' and the lists keep their previous contents.
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, db2, CleanMultiDeviceSuffix(SelDevice), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
            Dim deviceKey As String = ""
            DeviceCalibrationBridge.ReadDeviceProperties(db2, dbIsEncrypted, SelDevice, deviceKey)
            'Selezione Automatica Descrittore
            Call Gestione_frmReceive_aggiorna_lista_descrittori(SelectedDescriptorCategory, db2)

            'verifica se ci sono descrittori disponibili dalla selezione

            Dim DefaultCalibrationExportFilenameExtension As String = ""
            ' Only the Custom category derives a filename extension, from the selected
            ' descriptor's name, and uses it to filter the MemoryMap rows. Other categories filter
            ' with an empty extension.
            If SelectedDescriptorCategory = SoftwareCategory.Custom Then
                If DescriptorsList.SelectedIndex >= 0 Then
                    Dim DefaultFileNameWithoutExtension As String = Trim(DescriptorsList.Items.Item(DescriptorsList.SelectedIndex).ToString)
                    GetDefaultCalibrationExtensionBasedOnDescriptorName(db2, SelectedDescriptorCategory, DefaultFileNameWithoutExtension, DefaultCalibrationExportFilenameExtension)
                End If
            End If
            Dim dataRowsFiltered() As DataRow = {}
            Dim calibrationTypeCnt As New CalibrationTypeCount
            DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(db2.Tables.Item("MemoryMap"), SelectedDescriptorCategory, DefaultCalibrationExportFilenameExtension, dataRowsFiltered, calibrationTypeCnt)
            Dim downloadCalibrationCnt As Integer = calibrationTypeCnt.DownloadableCalibrationCount
            If downloadCalibrationCnt > 0 Then

                ' Remembers the checked position before clearing, so that the same position is
                ' checked again if the new list is long enough.
                Dim destid As Integer = AppUtilities.KeepSingleCheckedItem(ListaSourcetab)

                ListaSourcetab.Items.Clear()
                DesList.Clear()
                IdList.Clear()
                ListDescIndex.Clear()

                ' Crea solo quelle disponibili nell'effettivo db utilizzato 
                Dim Des As String
                Dim sDescrizione As String
                ' i2 counts the filtered rows from 1, and rows whose DownloadableCalibration is
                ' false are skipped. For example, with rows 1 and 3 downloadable the labels read
                ' "#1 ..." and "#3 ...", and ListDescIndex becomes {1, 3}.
                For i2 = 1 To dataRowsFiltered.Length
                    If Convert.ToBoolean(dataRowsFiltered(i2 - 1).Item("DownloadableCalibration")) Then
                        sDescrizione = ""
                        Dim uniqueid As String = StringaNonNull(dataRowsFiltered(i2 - 1).Item("ID"))
                        Try
                            ' The column name is built from the default language. For example,
                            ' language 2 reads column "DescL2"; a missing column is logged and the
                            ' description stays empty.
                            sDescrizione = StringaNonNull(dataRowsFiltered(i2 - 1).Item("DescL" + Trim(Str(DeviceSetupModule.DefaultLanguage))))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                        ' Str puts a leading space before a positive number, so the Trim keeps
                        ' labels in the form "#3 text (ID)".
                        Des = "#" + Str(i2).Trim + " " + sDescrizione + " (" + uniqueid + ")"

                        ListaSourcetab.Items.Add(Des)
                        DesList.Add(sDescrizione)        'Descrizione del descrittore
                        IdList.Add(uniqueid)
                        ListDescIndex.Add(i2)
                    End If
                Next
                ListeSplitContainer.Panel2Collapsed = False

                If destid >= 0 Then
                    If ListaSourcetab.Items.Count > destid Then
                        ListaSourcetab.SetItemChecked(destid, True)
                    End If
                End If
                ' Called again after rebuilding, so at most one item remains checked.
                destid = AppUtilities.KeepSingleCheckedItem(ListaSourcetab)


                ReceiveCommand.Visible = True
                ReceiveCommand.Enabled = True

            Else
                ListeSplitContainer.Panel2Collapsed = True
                ReceiveCommand.Visible = True
                ReceiveCommand.Enabled = True

            End If
            ' The flag ends True whenever the descriptor list has items, in any category. The
            ' later If covers the Custom case as well.
            Dim isNotVisibleSplitContainerFlag As Boolean = False
            If SelectedDescriptorCategory = SoftwareCategory.Custom Then
                If DescriptorsList.Items.Count > 0 Then
                    isNotVisibleSplitContainerFlag = True
                End If
            Else
                isNotVisibleSplitContainerFlag = False
            End If

            If DescriptorsList.Items.Count > 0 Then
                isNotVisibleSplitContainerFlag = True
            End If

            ' In VB, And binds tighter than Or, so the panel collapses when the row is a folder,
            ' or when there is no download and no descriptor. For example, DaCopiaDb True, count 0
            ' and two descriptors leaves the panel shown.
            MainSplitContainer.Panel2Collapsed = If(Not DaCopiaDb Or downloadCalibrationCnt = 0 And isNotVisibleSplitContainerFlag = False, True, False)
        Else
            MainSplitContainer.Panel2Collapsed = True
        End If

        ' The temporary dataset is disposed on every path that reaches the end, whether or not the
        ' read succeeded.
        db2.Dispose()
    End Sub
    ''' <summary>
    ''' Builds the form for the current category. The MD5 row is 80 high when Md5CheckEnabled is 1
    ''' and 0 otherwise, which hides it. The input controls stay disabled until loading ends, so
    ''' their handlers ignore the programmatic changes.
    ''' </summary>
    Sub Gestione_frmReceive_inizializzazione()

        Dim ListaF As List(Of String)
        Dim sDirectory As String

        If DeviceSetupModule.Md5CheckEnabled = 1 Then
            Read_MD5_Layout.RowStyles(1).Height = 80

        Else
            Read_MD5_Layout.RowStyles(1).Height = 0

        End If

        AuthorizationBits.LoadAuthorization(True)
        StatusBarUpdater.UpdateStatusBar()

        ' bisogna caricare qualunque cosa in elenco device altrimenti quando aggiorno il db l'inteerfaccia grafica smette di funzionare
        ListaDevice.Enabled = False

        TreeDirectoryControl.Enabled = False

        indirizzo.Enabled = False

        ListaSourcetab.Enabled = False

        ReceiveCommand.Enabled = True


        Dim EnableCfgFieldID As String = ""
        Dim EnableCfgDefaultValue As Integer = 0

        ' Each category passes its own downloadable-count field to the grid loader, with 0 as the
        ' default value.
        Select Case SoftwareCategoryType
            Case SoftwareCategory.Main
                EnableCfgFieldID = "DownloadableMainCalibrationCount"
                EnableCfgDefaultValue = 0
            Case SoftwareCategory.Learn
                EnableCfgFieldID = "DownloadableLearnCalibrationCount"
                EnableCfgDefaultValue = 0
            Case SoftwareCategory.Setup
                EnableCfgFieldID = "DownloadableSetupCalibrationCount"
                EnableCfgDefaultValue = 0
            Case SoftwareCategory.Custom
                EnableCfgFieldID = "DownloadableCustomCalibrationCount"
                EnableCfgDefaultValue = 0
        End Select

        CaricaListDeviceInExpandableDataGridView(frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice, MainMenuMessenger.GetProgrammerWindowName(), ListaDevice, 0, DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), {EnableCfgFieldID}, {EnableCfgDefaultValue}, False, Nothing)

        Dim i As Integer
        ' A non-folder row (ChildrenCount zero or negative) is hidden when its category's
        ' downloadable count or its descriptor count is zero. Folder rows are forced visible, and
        ' hidden rows are then removed as nodes.
        For i = 0 To ListaDevice.Rows.Count - 1
            Dim nSelNumDevice As Integer = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
            Dim nChildCount As Integer = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(nSelNumDevice)("ChildrenCount"))

            If (nChildCount = 0 Or nChildCount < 0) Then
                'It is file or device row
                'check if file or device row has a child with macro available for upload
                Select Case SoftwareCategoryType
                    Case SoftwareCategory.Main
                        If (DeviceSetupModule.DevicesXml.GetDevice_DownloadableMainCalibrationCount(nSelNumDevice) = 0 Or DeviceSetupModule.DevicesXml.GetDevice_MainCalibrationDescriptorsCount(nSelNumDevice) = 0) Then
                            ListaDevice.Rows(i).Visible = False
                        End If
                    Case SoftwareCategory.Learn
                        If (DeviceSetupModule.DevicesXml.GetDevice_DownloadableLearnCalibrationCount(nSelNumDevice) = 0 Or DeviceSetupModule.DevicesXml.GetDevice_LearnCalibrationDescriptorsCount(nSelNumDevice) = 0) Then
                            ListaDevice.Rows(i).Visible = False
                        End If
                    Case SoftwareCategory.Setup
                        If (DeviceSetupModule.DevicesXml.GetDevice_DownloadableSetupCalibrationCount(nSelNumDevice) = 0 Or DeviceSetupModule.DevicesXml.GetDevice_SetupCalibrationDescriptorsCount(nSelNumDevice) = 0) Then
                            ListaDevice.Rows(i).Visible = False
                        End If
                    Case SoftwareCategory.Custom
                        If (DeviceSetupModule.DevicesXml.GetDevice_DownloadableCustomCalibrationCount(nSelNumDevice) = 0 Or DeviceSetupModule.DevicesXml.GetDevice_CustomCalibrationDescriptorsCount(nSelNumDevice) = 0) Then
                            ListaDevice.Rows(i).Visible = False
                        End If
                    Case Else
                End Select
            Else
                ListaDevice.Rows(i).Visible = True
            End If
        Next
        Call EliminaNodiRigheInvisibili(ListaDevice)

        'refresh the data row
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' With no visible rows, Receive is disabled and the method returns here. The grid, tree,
        ' combo and list stay disabled because the re-enabling steps below are skipped.
        If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Then
            ReceiveCommand.Enabled = False
            Exit Sub
        End If

        'Legge il path dove risiede il DB per leggere se dopo inizializzazione ha chiuso ed è rimasto in uno qualunque path
        sDirectory = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "Directory", False)

        ' The address history is loaded into the combo only when the saved DirectoryH value is not
        ' empty.
        If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "DirectoryH", False) <> "" Then
            ' carica Db per path gerarchia in memoria 
            ListaF = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "DirectoryH", False), "")

            Call ClientHelpers.FillAddressCombo(Me.indirizzo, ListaF)
        End If


        Try
            If Directory.Exists(sDirectory) Then
                Call AppUtilities.SelectGridPath(TreeDirectoryControl, sDirectory)

                indirizzo.Text = sDirectory
            Else
                'Controllo se esiste almeno uno dei drive
                For Each enumerator As DriveInfo In System.IO.DriveInfo.GetDrives()
                    If Directory.Exists(enumerator.Name) Then
                        Call AppUtilities.SelectGridPath(TreeDirectoryControl, enumerator.Name)

                        indirizzo.Text = enumerator.Name


                        Exit For
                    End If
                Next
            End If
            Call Validazione_indirizzo()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try


        ' Re-selects the saved device and reads its database once to load its properties. The
        ' settings update further down reads it again for the lists.
        Call DeviceGridSelection.SelectDeviceInTree(ListaDevice, ID_Menu, "Device")

        Dim isLocked As Boolean
        If ListaDevice.SelectedRows.Count > 0 Then
            Dim iSel As Integer = ListaDevice.SelectedRows(0).Index
            Dim nSelNumDevice As Integer = CInt(ListaDevice.Rows(iSel).Cells("DeviceIndexColumn").Value)
            Dim sDeviceAddress As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, iSel)
            Dim db As New DataSet
            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False
            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, db, CleanMultiDeviceSuffix(sDeviceAddress), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
                Dim deviceKey As String = ""
                DeviceCalibrationBridge.ReadDeviceProperties(db, dbIsEncrypted, sDeviceAddress, deviceKey)
            End If
            db.Dispose()
        End If

        ' The calibration panel starts collapsed when the list has at most one item.
        ListeSplitContainer.Panel2Collapsed = If(ListaSourcetab.Items.Count <= 1, True, False)

        'refresh the data row
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' attivazione griglia devices
        ListaDevice.Enabled = True

        TreeDirectoryControl.Enabled = True

        indirizzo.Enabled = True

        ListaSourcetab.Enabled = True

        ' The settings update runs after the controls are re-enabled. Attivo then re-checks the
        ' saved calibration position in the rebuilt list.
        Call Gestione_frmReceive_aggiorna_settaggi(SoftwareCategoryType)

        Call Attivo()

    End Sub

    ''' <summary>
    ''' Val of an empty or missing setting is 0, and Trim(Str(0)) is "0", so the first item is
    ''' checked in that case. Only a stored -1 leaves the list unchanged. A position beyond the list
    ''' length is skipped, and then the list is reduced to a single checked item.
    ''' </summary>
    Private Sub Attivo()

        '----SELEZIONE SOURCETAB----
        ' seleziona la lista source TAb
        Dim sourcetab As String
        sourcetab = Trim(Str(Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, ID_Menu, "listaSourceTab", False))))
        If sourcetab = "" Then
            Exit Sub
        ElseIf sourcetab = "-1" Then
            Exit Sub
        End If
        If ListaSourcetab.Items.Count <= 0 Then
            Exit Sub
        End If
        If ListaSourcetab.Items.Count > Val(sourcetab) Then
            ListaSourcetab.SetItemChecked(Val(sourcetab), True)
        End If
        AppUtilities.KeepSingleCheckedItem(ListaSourcetab)
        '----FINE SELEZIONE SOURCETAB----

    End Sub

    ''' <summary>
    ''' The local DesList shadows the field of the same name, so loading descriptors does not change
    ''' the tooltip list. D, as left by FillCalibrationIds, is checked and selected when it is in
    ''' range; -1 leaves nothing checked.
    ''' </summary>
    Public Sub CARICA_DESCRITTORI_UI(ByVal db As DataSet, ByVal Categoria As Integer)

        Dim DesList As New List(Of String)
        Dim D As Integer

        Call CalibrationTransferModule.FillCalibrationIds(ID_Menu, db, Categoria, "", DesList, D)

        ' Inizializza e carica lista 
        DescriptorsList.Items.Clear()
        For Each item As String In DesList
            DescriptorsList.Items.Add(item)
        Next
        ' Collapses the descriptor panel when no descriptor was loaded.
        ListeSplitContainer.Panel1Collapsed = If(DescriptorsList.Items.Count = 0, True, False)
        ' Seleziona l'elemento salvato nella lista Descrittori
        If D <> -1 Then
            If DescriptorsList.Items.Count > 0 Then
                If DescriptorsList.Items.Count > D Then
                    DescriptorsList.SetItemChecked(D, True)
                    DescriptorsList.SelectedIndex = D
                End If
                AppUtilities.KeepSingleCheckedItem(DescriptorsList)
            End If
        End If

    End Sub

#End Region

#Region "MOUSE HOVER"

    ''' <summary>
    ''' Maps the mouse point to an item index and shows that item's description. Indices outside
    ''' DesList, including -1 when the pointer is below the last item, hide the tooltip. Any
    ''' exception is ignored.
    ''' </summary>
    Private Sub ListaSourcetab_MouseMove(sender As Object, e As MouseEventArgs) Handles ListaSourcetab.MouseMove
        Try
            Dim checklistbox As ListBox = sender
            Dim ind As Integer = -1
            If (DesList.Count >= 0) Then
                If checklistbox.ItemHeight <> 0 Then
                    ind = checklistbox.IndexFromPoint(New Point(e.X, e.Y))
                End If

                If (ind >= 0) And (ind < DesList.Count) Then 'quando esce dalla checklist
                    If ToolTip1.GetToolTip(checklistbox) <> DesList(ind) Then
                        ToolTip1.SetToolTip(checklistbox, DesList.Item(ind))
                    End If
                Else
                    ToolTip1.Hide(checklistbox)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "CMD2 - Lettura Codice Identificativo Calibrazione"
    ''' <summary>
    ''' Uses the same gates and authorization checks as ReceiveCommand_Click but calls the transfer
    ''' with OnlyGetMD5 True.
    ''' </summary>
    Private Sub CheckMD5Command_Click(sender As Object, e As EventArgs) Handles CheckMD5Command.Click
        If MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            Exit Sub
        End If
        If Not DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then
            Exit Sub
        End If

        AuthorizationBits.LoadAuthorization(True)
        StatusBarUpdater.UpdateStatusBar()

        Select Case SoftwareCategoryType
            Case SoftwareCategory.Main
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureSettings

                If Not AuthorizationBits.FeatureSettings Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da As String() = {"Read Main Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da)
                    Exit Sub
                End If
            Case SoftwareCategory.Learn
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureDiagnostics
                If Not AuthorizationBits.FeatureDiagnostics Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da2 As String() = {"Read Learn Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da2)
                    Exit Sub
                End If
            Case SoftwareCategory.Setup
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureUsers
                If Not AuthorizationBits.FeatureUsers Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da3 As String() = {"Read Setup Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da3)
                    Exit Sub
                End If
            Case SoftwareCategory.Custom
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And AuthorizationBits.FeatureAdvanced
                If Not AuthorizationBits.FeatureAdvanced Then
                    If Not (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId)) Then
                        Exit Sub
                    End If
                    Dim Da4 As String() = {"Read Custom Calibration"}
                    DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, Da4)
                    Exit Sub
                End If
        End Select

        If MainFormHelper.IsOnlineMode Then
            Using CD As New ControlDisabling(Me, MyTimer)
                Using FSD As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)
                    frmMDI.MainToolStripDev.Enabled = False

                    RicezioneCalibrazione_LetturaDatiDaUIEStart(SoftwareCategoryType, True)

                    frmMDI.MainToolStripDev.Enabled = True

                End Using
            End Using
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Turns the checked list position into a 0-based MemoryMap index through ListDescIndex. For
    ''' example, ListDescIndex {1, 3} with the second item checked and selected returns 2.
    ''' </summary>
    Public Function IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(ByVal ListaSorgente As System.Windows.Forms.CheckedListBox) As Integer
        'Restituisce l'indice assoluto su MemoryMap in base zero partendo dall'indice della riga in listaSorgente
        Dim i As Integer

        ' With a single item, that item's index is returned whether it is checked or not.
        If ListaSorgente.Items.Count = 1 Then
            i = ListDescIndex(0) - 1
            Return i
        End If

        ' The item that is both checked and selected comes first; otherwise the first checked item
        ' is used.
        For intItemCnt As Integer = 0 To ListaSorgente.Items.Count - 1
            If ListaSorgente.CheckedIndices.Contains(intItemCnt) And intItemCnt = ListaSorgente.SelectedIndex Then
                i = ListDescIndex(intItemCnt) - 1
                Return i
            End If

        Next

        For intItemCnt As Integer = 0 To ListaSorgente.Items.Count - 1
            If ListaSorgente.CheckedIndices.Contains(intItemCnt) Then
                i = ListDescIndex(intItemCnt) - 1
                Exit For
            End If
        Next

        ' When nothing is checked, i keeps its default value and 0 is returned.
        Return i

    End Function

End Class
End Namespace
