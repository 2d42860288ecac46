' Lets the user pick a device from a tree grid and reset its stored diagnostic data over the
' device link, in one of three ways chosen by the device's data. Load2 fills the grid and keeps
' only leaf devices whose DiagReset flag is set. CMD1_Click checks the selection and hands the
' device file path to ResetDiag_Main, which reads the TabDiagReset table and dispatches to
' ResetDiag_012, ResetDiag_X or ResetDiag_Euro96. Each of those routines asks for confirmation,
' reads the device data again, resolves the addresses it writes to, and reports the outcome. The
' selection handler and timer share one flag that drives a status item in Info, and
' ChiusuraControllo saves the selection and raises CloseMe when the form is closed.
Imports System.ComponentModel
Imports TalvaLor.AdvancedDataGridViewModule
Imports ECTDbListClassLibrary
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports UiHelpers
Imports MenuData
Imports AppSession
Imports DeviceGridHelpers
Imports MainMenuMessaging
Imports Constants
Imports DeviceTools
Imports EcuInterfaceControl
Imports DeviceAuthentication
Imports AppStartup
Imports EctClientSupport
Imports CalibrationUtilities

Namespace ZenteVex
''' <summary>
''' Parent rows are groups (ChildrenCount above 0) and are never reset; only leaf rows reach the
''' reset routines.
''' </summary>
Public Class FrmResetDiagnostica
    ''' <summary>
    ''' Page key derived from the menu id in Load2; it keys the saved device selection that Load2
    ''' restores and ChiusuraControllo clears and rewrites.
    ''' </summary>
    Private RID As String
    ''' <summary>
    ''' True from NodeCollapsing until NodeCollapsed; it is only set in this class.
    ''' </summary>
    Private InList As Boolean = False

    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo, after the selection is saved and the main
    ''' toolstrip is re-enabled.
    ''' </summary>
    Public Event CloseMe()

    ''' <summary>
    ''' True only while the selected row is a leaf device (ChildrenCount 0 or less); the timer reads
    ''' it to decide whether the first Info item is shown.
    ''' </summary>
    Private attiva_faccina_risposta As Boolean

    ''' <summary>
    ''' Must run before the form is used, since it sets RID, which both the selection restore and
    ''' ChiusuraControllo depend on.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)
        RID = AppUtilities.ConvertMenuNameToPage(id_menu)
        Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)


        frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)
        ' The grid stays disabled while it is filled and filtered, and is enabled again only after
        ' the saved selection is restored.
        Me.ListaDevice.Enabled = False
        ' The extra column list {"DiagReset"} with default {False} makes the flag available in the
        ' Devices table rows that the loop below reads.
        CaricaListDeviceInExpandableDataGridView(frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice, MainMenuMessenger.GetProgrammerWindowName(), ListaDevice, 0, DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), {"DiagReset"}, New Object() {False}, False, Nothing)

        'enable buttons of applicazione
        CMD1.Enabled = True

        'hide devices not aplicable
        Dim RowCount As Integer
        Dim i As Integer
        Dim DeviceCollectionIndex As Integer
        ' DeviceIndexColumn holds the row index of the device in the Devices table, so each grid
        ' row is looked up there by that index, not by its own position.
        RowCount = ListaDevice.Rows.Count - 1
        For i = 0 To RowCount
            DeviceCollectionIndex = CType(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value, Integer)
            Dim DeviceChildrenCount As Integer
            DeviceChildrenCount = CType(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceCollectionIndex)("ChildrenCount"), Integer)

            ' Leaf devices (ChildrenCount 0 or negative) stay visible only if their DiagReset flag
            ' is True; group rows are always kept so the tree structure survives.
            If DeviceChildrenCount = 0 Or DeviceChildrenCount < 0 Then
                ListaDevice.Rows(i).Visible = CBool(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceCollectionIndex)("DiagReset"))
            Else
                ' Group rows are kept even if none of their children qualify; the pruning call
                ' below runs after this loop.
                ListaDevice.Rows(i).Visible = True

            End If
        Next

        ' Pruning must follow the visibility loop; the visible count checked next is taken after
        ' it.
        EliminaNodiRigheInvisibili(ListaDevice)
        ' With no visible devices, message 99 is shown and CMD1 is turned off, so the reset cannot
        ' start on an empty list.
        If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Then
            AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
            CMD1.Enabled = False
        End If


        ' Selects the device saved under RID for this page, if one was stored by an earlier
        ' ChiusuraControllo.
        DeviceGridSelection.SelectDeviceInTree(ListaDevice, RID, "Device")
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        Me.ListaDevice.Enabled = True

        Gestione_frmResetDiagnostica_aggiorna_settaggi()
        ' The timer starts last, once the grid is filled and a selection exists, since its tick
        ' reads that state.
        MyTimer.Enabled = True
    End Sub


    Private Sub ExpandableDataGridViewListaDevice_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        Gestione_frmResetDiagnostica_aggiorna_settaggi()
    End Sub

    ''' <summary>
    ''' Order matters: the file watcher and timer are stopped first so nothing refreshes the grid
    ''' while the selection is read and saved.
    ''' </summary>
    Public Sub ChiusuraControllo()
        Dim CurrentSelectedRowIndex As Integer
        Dim DeviceCollectionIndex As Integer
        Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String

        frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        MyTimer.Enabled = False

        ' The old saved selection is cleared before anything is written, so when no row is
        ' selected or no row is visible, no entry remains for this page.
        DeviceGridSelection.ClearDeviceSettings(RID, "Device")

        'save current device selection (file.ini file)
        If (ListaDevice.SelectedRows.Count > 0) Then
            CurrentSelectedRowIndex = ListaDevice.SelectedRows(0).Index
            If (CurrentSelectedRowIndex >= 0) Then
                DeviceCollectionIndex = CType(ListaDevice.Rows(CurrentSelectedRowIndex).Cells("DeviceIndexColumn").Value, Integer)
                DeviceFileFullPathWithMultiDeviceIDIFRequired = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, CurrentSelectedRowIndex)
                ' The file path is still computed when no rows are visible, but it is only saved
                ' when at least one row is visible.
                If (DeviceHelpers.CountVisibleRows(ListaDevice) > 0) Then
                    DeviceHelpers.SaveDeviceSettingsFromFile(RID, "Device", DeviceFileFullPathWithMultiDeviceIDIFRequired, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(DeviceCollectionIndex))
                End If

            End If
        End If

        ' Re-enables the main toolstrip before CloseMe, so the main form is usable again whoever
        ' handles the event.
        If Not frmMDI.MainToolStripDev.Enabled Then frmMDI.MainToolStripDev.Enabled = True

        RaiseEvent CloseMe()

    End Sub

    ''' <summary>
    ''' Returns False on every path; the user learns the outcome from the messages of the routine it
    ''' dispatches to, and CMD1_Click does not read the result.
    ''' </summary>
    Function ResetDiag_Main(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String) As Boolean
        Dim isLocked As Boolean
        Dim ModeValue As String = ""

        ResetDiag_Main = False

        Dim ds As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False
        ' The multi-device suffix is stripped only for reading the file; the full path with suffix
        ' is still passed on to ReadDeviceProperties and to the chosen routine.
        Dim DeviceFileFullPath As String = ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired)
        ' If the device data cannot be read, nothing is dispatched and no message is shown here.
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, ds, DeviceFileFullPath, isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then

            'read ChParam data from dataset 
            Dim DevID As String = ""
            ' Fills DevID from the dataset; DevID is not used further in this method, since each
            ' reset routine reads the device data again and gets its own DevID.
            DeviceCalibrationBridge.ReadDeviceProperties(ds, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, DevID)

            If (ds.Tables.Contains("TabDiagReset")) Then
                Dim MyTable As DataTable
                MyTable = ds.Tables("TabDiagReset")
                If (MyTable.Rows.Count > 0) Then
                    ' When the Mode column is missing ModeValue stays empty, which falls to Case
                    ' Else below.
                    If (MyTable.Columns.Contains("Mode")) Then ModeValue = CType(MyTable.Rows(0)("Mode"), String)

                    ' Example: Mode "012" runs the polled single-byte reset, "X" the
                    ' request/response reset, and any other value, including an empty one, the
                    ' Euro96 per-item clear.
                    Select Case ModeValue

                        Case "012"
                            ResetDiag_012(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                        Case "X"
                            ResetDiag_X(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                        Case Else
                            ResetDiag_Euro96(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                    End Select
                End If


            End If
        End If
        ds.Dispose()

    End Function

    ''' <summary>
    ''' All checks happen before anything is disabled, so an early exit leaves the form and main
    ''' window untouched.
    ''' </summary>
    Private Sub CMD1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD1.Click
        Dim CurrentSelectedRowIndex As Integer
        Dim DeviceCollectionIndex As Integer
        ' No selected row: nothing to reset. MultiSelect is off, so index 0 is the only one.
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        CurrentSelectedRowIndex = ListaDevice.SelectedRows(0).Index
        DeviceCollectionIndex = CType(ListaDevice.Rows(CurrentSelectedRowIndex).Cells("DeviceIndexColumn").Value, Integer)
        ' ChildrenCount is read from the Devices table row that DeviceIndexColumn points to; a
        ' positive count means a group row, which is ignored.
        Dim DevicesSelectCount As Integer = CType(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceCollectionIndex)("ChildrenCount"), Integer)

        If DevicesSelectCount > 0 Then Exit Sub
        ' Cancel in the resume-communication prompt stops here, before the device configuration is
        ' opened.
        If MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then Exit Sub
        ' The reset goes ahead only if the device configuration opens successfully for the
        ' selected grid row.
        If DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) = False Then Exit Sub

        Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, CurrentSelectedRowIndex)

        ' Both Using objects are disposed even when the reset throws, so the control, timer and
        ' file watcher come back on. An error of the reset is shown, and the main form comes back.
        Using ControlDisabler As New ControlDisabling(Me, MyTimer), WatcherDisabler As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)
            ' The main form is disabled inside the Using block, so the Using objects restore this
            ' form, the timer and the watcher on every exit, while EnableMainForm runs after the
            ' Try whether or not the reset threw.
            MainFormState.DisableMainForm()
            Try
                ResetDiag_Main(DeviceFileFullPathWithMultiDeviceIDIFRequired)
            Catch ex As Exception
                AppUtilities.ShowMessageBox(frmMDI, "Error: '" & ex.Message & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
            End Try
            MainFormState.EnableMainForm()
        End Using
    End Sub

    Public Sub Gestione_frmResetDiagnostica_aggiorna_settaggi()


    End Sub

    ''' <summary>
    ''' Runs for as long as the form is loaded: it checks for F5, adapts its own interval, and keeps
    ''' the first Info item in step with the current selection.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        DeviceGridUtilities.CheckF5Pressed()


        ' The interval can change while the timer is running, so the tick rate follows the shared
        ' blink setting.
        DeviceSetupModule.AdjustBlinkInterval(MyTimer)

        'gestione visualizzazione check delle gestioni
        If Info.Items.Count > 0 Then
            ' The item is shown only if a leaf device is selected, ConsistencyCheckEnabled equals
            ' 1 and no session is active; any other combination hides it.
            If attiva_faccina_risposta And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then
                Try
                    ' Errors from setting the visibility are swallowed, so the tick always goes on
                    ' to the status update.
                    Info.Items(0).Visible = True
                Catch
                End Try
                MainFormHelper.UpdateDeviceStatusItem(Info, DeviceSetupModule.CurrentDeviceId)
            Else
                Try
                    Info.Items(0).Visible = False
                Catch
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes what NodeCollapsing set: the flag is cleared, the cursor is reset and the form is
    ''' enabled again.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        InList = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The form is disabled with a wait cursor for the length of the collapse, so no click lands on
    ''' rows while they are being removed.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        InList = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Reloads the selected leaf device's data so its properties are current; group rows only
    ''' update the timer flag.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        Dim SelectedRowIndex As Integer
        Dim DeviceCollectionIndex As Integer
        Dim DeviceChildrenCount As Integer
        Dim isLocked As Boolean
        Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String
        Dim DeviceFileFullPath As String

        ' Cleared first, so an empty selection or a group row leaves the status item hidden at the
        ' next tick.
        attiva_faccina_risposta = False
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub

        If DeviceHelpers.CountVisibleRows(ListaDevice) > 0 Then

            SelectedRowIndex = ListaDevice.SelectedRows(0).Index
            DeviceCollectionIndex = CType(ListaDevice.Rows(SelectedRowIndex).Cells("DeviceIndexColumn").Value, Integer)
            DeviceChildrenCount = CType(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceCollectionIndex)("ChildrenCount"), Integer)

            ' Set before the early exit, so a group row leaves it False while a leaf row makes it
            ' True even when its file is missing.
            attiva_faccina_risposta = (DeviceChildrenCount <= 0)
            ' Group rows leave here, so they skip the focus call and AttachDeviceGrid below.
            If DeviceChildrenCount > 0 Then Exit Sub

            DeviceFileFullPathWithMultiDeviceIDIFRequired = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, SelectedRowIndex)
            DeviceFileFullPath = ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired)

            ' A missing device file skips the data read, but focus and the grid attach still
            ' happen.
            If IO.File.Exists(DeviceFileFullPath) Then

                Dim DsDati As New DataSet
                Dim signatureExists As Boolean = False
                Dim signatureIsOk As Boolean = False
                Dim signatureValue As String = ""
                Dim dbIsEncrypted As Boolean = False
                Dim isPasswordProtected As Boolean = False


                If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DsDati, DeviceFileFullPath, isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
                    Dim DevID As String = ""
                    DeviceCalibrationBridge.ReadDeviceProperties(DsDati, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, DevID)
                End If
                DsDati.Dispose()
            End If


            ClientHelpers.ForceFocusTreeGridView(ListaDevice)
        End If
        ' Runs for every leaf selection and also when a row is selected but no row is visible.
        DeviceGridUtilities.AttachDeviceGrid(ListaDevice)

    End Sub

    ''' <summary>
    ''' Euro96 mode clears a table of ItemCount records, each 48 bytes long, starting at the address
    ''' in column XA_Address. Each record is then read back and retried until it reads as zero.
    ''' Records that still read nonzero after the retries are listed in message 97.
    ''' </summary>
    Public Sub ResetDiag_Euro96(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String)
        Dim isLocked As Boolean
        Dim index As Integer
        Dim cpversion As String
        Dim cp_addressingmode_eeprom As Boolean
        Dim DevID As String = ""
        Dim AddressAbs As New AddressS
        Dim msg_err As String = ""
        Dim AddressAbs2 As New AddressS
        Dim MessageData() As Byte = {}
        Dim temp_uint As ULong
        Dim i As Integer
        Dim j As Integer
        Dim NumberOfItems As Integer

        Dim IndirizzoEEPROMlimiteinferioreTabella2 As Integer
        Dim MB_non_rispondono() As Integer
        ' A 300 ms pause after the writes of each record and before the read-back.
        Const MilisecondiAttesaTraDueScritture As Integer = 300

        Dim ar() As String

        ' Any runtime error from here on jumps to errore, which shows the error and resumes at
        ' fine, where the progress form is closed.
        On Error GoTo errore
        ' Message 96 is a Yes/No prompt; any answer but Yes ends the routine before the device
        ' data is read.
        If AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) <> MsgBoxResult.Yes Then Exit Sub

        Dim ds As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False
        Dim DeviceFileFullPath As String = ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired)
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, ds, DeviceFileFullPath, isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then 'legge dati da dispositivo o , se non possibile, da file


            'read ChParam data from dataset 
            DeviceCalibrationBridge.ReadDeviceProperties(ds, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, DevID)

            cpversion = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).CpVersion

            ' The device must answer this query before any address is resolved; if it does not, a
            ' communication message is shown and nothing is written.
            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, DevID, False, True).IsOK Then
                DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DevID, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)
                ds.Dispose()
                Exit Sub
            End If

            'leggere adddress con tabella ds.tables("TabDiagReset") alla riga 0 
            Dim MyTab As DataTable
            MyTab = ds.Tables("TabDiagReset")
            If MyTab.Rows.Count = 0 Then
                ds.Dispose()
                Exit Sub
            End If

            ' Resolves the address in column XA_Address of row 0 of TabDiagReset to an absolute
            ' address, used as the base of record 0.
            AddressAbs = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, DevID, "", "", MyTab.Rows(0), "XA_Address", IndirizzoEEPROMlimiteinferioreTabella2)
            ' Val reads the leading number of the text, so "12x" gives 12 and text with no leading
            ' number gives 0; a value above the Short range raises an error that errore handles.
            NumberOfItems = CShort(Val(MyTab.Rows(0)("ItemCount")))

            ' A bad address or a zero or negative count stops here, before the progress form is
            ' created or anything is written.
            If (Not AddressAbs.IsOK) Or (NumberOfItems <= 0) Then
                ds.Dispose()
                Exit Sub
            End If
        End If

        ds.Dispose()

        ' The progress bar runs from 0 to NumberOfItems - 1, one step for each record index.
        Dim BarForm As New BarForm("")
        BarForm.Show()
        BarForm.SetMax(NumberOfItems - 1, False)
        BarForm.UpdateNumber(index, -1)
        BarForm.Refresh()
        Application.DoEvents()


        Dim IsCollegato As Boolean = False

        ' Index 0 is a placeholder; failed record indexes are stored from index 1 on, so UBound
        ' above 0 means at least one failure.
        ReDim MB_non_rispondono(0)

        ' IsCollegato is true when the previous item did not read back as zero. The loop then
        ' steps index back to retry that item, up to four retries counted by j. On the fifth pass
        ' j returns to 0, the current index is recorded in MB_non_rispondono and the loop goes on.
        ' One pass more than the items only retries or records the last item, then ends the loop.
        For index = 0 To NumberOfItems
            If IsCollegato Then
                j = j + 1
                If j < 5 Then
                    index = index - 1
                Else
                    j = 0
                    ReDim Preserve MB_non_rispondono(UBound(MB_non_rispondono) + 1)
                    MB_non_rispondono(UBound(MB_non_rispondono)) = index
                End If
            Else
                j = 0
            End If
            If index = NumberOfItems Then Exit For
            ' Example: with base A, record 2 starts at A+96; its first byte gets a 1-byte 0, and
            ' the loop below writes 2-byte zeros at A+104 through A+134, covering offsets 8 to 39
            ' of the record.
            temp_uint = CType(AddressAbs.ReadOnlyAddressValue + 48 * index, ULong)
            DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DevID, temp_uint, 0, 1, DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).LSBMSB)

            For i = 0 To 15
                temp_uint = CType(AddressAbs.ReadOnlyAddressValue + 48 * index + 8 + 2 * i, ULong)
                DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DevID, temp_uint, 0, 2, DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).LSBMSB)
            Next

            ' The pause comes after the writes and before the read-back, so the device has time
            ' before its memory is checked.
            Call msPause(MilisecondiAttesaTraDueScritture)

            IsCollegato = False

            temp_uint = CType(AddressAbs.ReadOnlyAddressValue + 48 * index, ULong)
            ' The first byte must come back as a 1-byte read whose value (MessageData(1)) is 0;
            ' otherwise the record is marked for a retry.
            If CType(DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(MainFormHelper.IsOnlineMode, DevID, temp_uint, 1, MessageData, cp_addressingmode_eeprom), ULong) <> 1 Or MessageData(1) <> 0 Then
                IsCollegato = True
            End If
            ' Eight 4-byte reads at offsets 8, 12, ... 36 cover the same 32 bytes the sixteen
            ' 2-byte writes cleared.
            For i = 0 To 7
                temp_uint = CType(AddressAbs.ReadOnlyAddressValue + 48 * index + 8 + 2 * 2 * i, ULong)
                ' A read that does not return 4 bytes, or an item already marked, marks the item and
                ' ends the checks for it.
                If (CType(DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(MainFormHelper.IsOnlineMode, DevID, temp_uint, 4, MessageData, cp_addressingmode_eeprom), ULong) <> 4) Or IsCollegato Then IsCollegato = True : Exit For
                ' Each of the four returned bytes, MessageData(1) to MessageData(4), must be zero
                ' for the record to count as cleared.
                If (MessageData(1) <> 0 Or MessageData(2) <> 0) Then
                    IsCollegato = True
                End If

                If (MessageData(3) <> 0 Or MessageData(4) <> 0) Then
                    IsCollegato = True
                End If
            Next


            BarForm.UpdateNumber(index, -1)
        Next
        ' Str puts a leading space before positive numbers, so failed records 2 and 5 give " 2, 5"
        ' as the single argument of message 97.
        If UBound(MB_non_rispondono) > 0 Then
            For index = 1 To UBound(MB_non_rispondono)
                msg_err = msg_err & Str(MB_non_rispondono(index))
                If index < UBound(MB_non_rispondono) Then
                    msg_err = msg_err & ","
                End If
            Next
            ar = {msg_err}
            AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 97, ar)

        End If

        GoTo fine
' Reached only through On Error; the Resume clears the error state and continues at fine.
errore:
        AppUtilities.ShowMessageBox(frmMDI, "Error: '" & Err.Description & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
        Resume fine
fine:

        ' Closes and disposes the progress form on both the normal path and the error path.
        If BarForm IsNot Nothing Then
            BarForm.Close()
            BarForm.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' 012 mode writes the value 1 as one byte to the address in column XA_Address, then polls that
    ''' byte for up to 2000 ms until it reads 2. The outcome is shown as message 101 when the byte
    ''' reaches 2 and 102 when the time runs out.
    ''' </summary>
    Public Sub ResetDiag_012(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String)
        Dim isLocked As Boolean
        Dim cpversion As String
        Dim cp_addressingmode_eeprom As Boolean
        Dim DevID As String = ""
        Dim temp As New AddressS
        Dim AddressAbs As New AddressS
        Dim AddressAbs2 As New AddressS
        Dim MessageData() As Byte = {}

        Dim IndirizzoEEPROMlimiteinferioreTabella2 As Integer
        Dim Stop_Attesa As Boolean

        On Error GoTo errore

        If AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) <> MsgBoxResult.Yes Then Exit Sub

        Dim ds As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False
        Dim DeviceFileFullPath As String = ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired)
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, ds, DeviceFileFullPath, isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then 'legge dati da dispositivo o , se non possibile, da file

            'read ChParam data from dataset 
            DeviceCalibrationBridge.ReadDeviceProperties(ds, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, DevID)

            cpversion = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).CpVersion

            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, DevID, False, True).IsOK Then
                DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DevID, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)
                ds.Dispose()
                Exit Sub
            End If

            Dim MyTab As DataTable
            MyTab = ds.Tables("TabDiagReset")
            If MyTab.Rows.Count = 0 Then
                ds.Dispose()
                Exit Sub
            End If

            AddressAbs = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, DevID, "", "", MyTab.Rows(0), "XA_Address", IndirizzoEEPROMlimiteinferioreTabella2)

            If Not AddressAbs.IsOK Then
                ds.Dispose()
                Exit Sub
            End If
        End If

        ds.Dispose()

        ' Runs after ds is disposed; only AddressAbs and DevID from the read above are used.
        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DevID, AddressAbs.ReadOnlyAddressValue, 1, 1, DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).LSBMSB)
        Stop_Attesa = False

        ' The 2000 ms limit is measured from just after the write.
        Dim Stopwatch As New Stopwatch
        Stopwatch.Start()

        Do
            ' Success needs a read returning exactly 1 byte whose value, in MessageData(1), is 2;
            ' any other read repeats the loop until the time runs out.
            If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(MainFormHelper.IsOnlineMode, DevID, AddressAbs.ReadOnlyAddressValue, 1, MessageData, cp_addressingmode_eeprom) = 1 And MessageData(1) = 2 Then

                Stop_Attesa = True : Exit Do
            End If

        Loop While Stopwatch.ElapsedMilliseconds < 2000

        ' Stop_Attesa is set only by a successful poll, so a timeout gives message 102.
        If Stop_Attesa Then
            AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 101, Nothing)
        Else
            AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 102, Nothing)
        End If

        GoTo fine
errore:
        AppUtilities.ShowMessageBox(frmMDI, "Error: '" & Err.Description & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
        Resume fine
fine:

    End Sub

    ''' <summary>
    ''' X mode reads a request address, value and size and a response address, value, size and
    ''' timeout from row 0 of TabDiagReset, checking each field and stopping with a message at the
    ''' first bad one. It then writes the request and polls the response address until it holds the
    ''' expected value or the timeout passes. Errors here are caught by Try/Catch, not On Error.
    ''' </summary>
    Public Sub ResetDiag_X(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String)
        Dim isLocked As Boolean
        Dim DevID As String = ""
        Dim cpversion As Integer
        Dim AddressAbs As New AddressS
        Dim AddressAbs2 As New AddressS
        Dim Stop_Attesa As Boolean


        Dim LowLimitEEpromAddress As Integer
        Dim Attesting_Millisecs As Long
        Dim TotalValue As ULong

        Dim RequestSize As Integer, ResponseSize As Integer, ResponseValue As Integer, CheckString As Boolean
        Dim RequestValue As UInt32
        ' The whole reset is inside this If, so any answer but Yes returns without reading the
        ' device data.
        If AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) = MsgBoxResult.Yes Then

            Dim ds As New DataSet
            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False
            Dim DeviceFileFullPath As String = ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired)
            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, ds, DeviceFileFullPath, isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected,
                                                                 False, True) Then  'legge dati da dispositivo o , se non possibile, da file

                'read ChParam data from dataset 
                DeviceCalibrationBridge.ReadDeviceProperties(ds, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, DevID)

                cpversion = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).CpVersion

                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, DevID, False, True).IsOK Then
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DevID, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)
                    ds.Dispose()
                    Exit Sub
                End If


                Dim MyTab As DataTable
                MyTab = ds.Tables("TabDiagReset")
                If MyTab.Rows.Count = 0 Then
                    ds.Dispose()
                    MsgBox("TabDiagReset table is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                End If


                ' The request and response addresses are resolved from their own columns,
                ' XA_RequestAddress and XA_ResponseAddress.
                AddressAbs = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, DevID, "", "", MyTab.Rows(0), "XA_RequestAddress", LowLimitEEpromAddress)

                If Not AddressAbs.IsOK Then
                    ds.Dispose()
                    MsgBox("Undefined request address.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                End If

                ' Every required column is checked for existence before it is parsed, so a missing
                ' column gives its own message rather than an exception.
                If Not MyTab.Columns.Contains("RequestValue") Then
                    ds.Dispose()
                    MsgBox("RequestValue field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ' CheckString is passed to the parser and is also set True by any
                        ' exception; a True value stops the reset with a message naming the field.
                        RequestValue = ValTollerante_BinEsaDecSeparatori(StringaNonNull(MyTab.Rows(0), "RequestValue"), CheckString)
                    Catch ex As Exception
                        CheckString = True
                    End Try
                    If CheckString Then
                        ds.Dispose()
                        MsgBox("Wrong value for RequestValue.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

                If Not MyTab.Columns.Contains("RequestSize") Then
                    ds.Dispose()
                    MsgBox("RequestSize field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        RequestSize = ValVirgoleDouble(StringaNonNull(MyTab.Rows(0), "RequestSize"), CheckString)
                    Catch ex As Exception
                        CheckString = True
                    End Try
                    ' The size must be a whole number from 1 to 4, so the request fits the 4-byte
                    ' value; for example "2" passes while "2.5" or "5" is rejected.
                    If RequestSize < 1 Or RequestSize > 4 Or Not IsLong(StringaNonNull(MyTab.Rows(0), "RequestSize")) Or CheckString Then
                        ds.Dispose()
                        MsgBox("Wrong value for RequestSize.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

                Try
                    ' Resolved inside Try, so an exception here sets CheckString and ends the
                    ' routine without a message.
                    AddressAbs2 = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, DevID, "", "", MyTab.Rows(0), "XA_ResponseAddress", LowLimitEEpromAddress)
                Catch ex As Exception
                    CheckString = True
                End Try

                ' Unlike the other fields, a bad response address exits without a message.
                If Not AddressAbs2.IsOK Or CheckString Then
                    ds.Dispose()
                    Exit Sub
                End If

                If Not MyTab.Columns.Contains("ResponseValue") Then
                    ds.Dispose()
                    MsgBox("ResponseValue field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ResponseValue = ValTollerante_BinEsaDecSeparatori(StringaNonNull(MyTab.Rows(0), "ResponseValue"), CheckString)
                    Catch ex As Exception
                        CheckString = True
                    End Try
                    If CheckString Then
                        ds.Dispose()
                        MsgBox("Wrong value for ResponseValue.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

                If Not MyTab.Columns.Contains("ResponseSize") Then
                    ds.Dispose()
                    MsgBox("ResponseSize field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ResponseSize = ValVirgoleDouble(StringaNonNull(MyTab.Rows(0), "ResponseSize"), CheckString)
                    Catch ex As Exception
                        CheckString = True
                    End Try
                    If ResponseSize < 1 Or ResponseSize > 4 Or Not IsLong(StringaNonNull(MyTab.Rows(0), "ResponseSize")) Or CheckString Then
                        ds.Dispose()
                        MsgBox("Wrong value for ResponseSize.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

                If Not MyTab.Columns.Contains("TimeOut_ms") Then
                    ds.Dispose()
                    MsgBox("TimeOut_ms field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Dim TimeOut_ms As Long
                    Try
                        ' The timeout is parsed as a number and converted to Long, giving the poll
                        ' time in milliseconds.
                        TimeOut_ms = CType(ValVirgoleDouble(StringaNonNull(MyTab.Rows(0), "TimeOut_ms"), CheckString), Long)
                    Catch ex As Exception
                        CheckString = True
                    End Try
                    If CheckString Then
                        ds.Dispose()
                        MsgBox("Wrong value for TimeOut_ms.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    Else
                        Attesting_Millisecs = TimeOut_ms
                    End If
                End If

            End If

            ds.Dispose()

            Try
                ' Writes RequestValue using RequestSize bytes and the device's byte order to the
                ' request address; the poll below starts right after it.
                DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DevID, AddressAbs.ReadOnlyAddressValue, CType(RequestValue, UInt32), RequestSize, DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DevID).LSBMSB)

                Stop_Attesa = False
                Dim elapsed_time = New Stopwatch

                elapsed_time.Start()

                ' Do...Loop While runs the body at least once, so a TimeOut_ms of 0 still gives
                ' one read of the response.
                Do
                    If (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_indirizzo_assoluto(MainFormHelper.IsOnlineMode, DevID, AddressAbs2.ReadOnlyAddressValue, ResponseSize, TotalValue)) Then

                        If (TotalValue = ResponseValue) Then
                            Stop_Attesa = True
                            Exit Do
                        End If
                    End If
                Loop While elapsed_time.ElapsedMilliseconds < Attesting_Millisecs

                ' 101 is shown when the response matched and 102 when the time ran out, as in
                ' ResetDiag_012.
                If Stop_Attesa Then
                    AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 101, Nothing)
                Else
                    AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 102, Nothing)
                End If


            Catch ex As Exception
                AppUtilities.ShowMessageBox(frmMDI, "Error: '" & Err.Description & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The row height must be set after InitializeComponent, once the grid exists, and before Load2
    ''' fills rows from the template.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
    End Sub


    ''' <summary>
    ''' The button-release event of the grid is forwarded to the shared grid mouse handler.
    ''' </summary>
    Private Sub ListaDevice_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub

    ''' <summary>
    ''' Only items that carry tooltip text start the device scan prompt; items without it do
    ''' nothing.
    ''' </summary>
    Private Sub Info_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        If e.ClickedItem.ToolTipText <> "" Then MainFormHelper.PromptDeviceScan(e.ClickedItem)
    End Sub

End Class
End Namespace
