' Lets the user pick a device from a tree grid and download one of its memory areas, as described
' by the device's "TabDownloadAddresses" table. Load2 fills the grid through
' ImpostaFrmMemoryDownLoad, and every selection change runs
' AggiornaSettaggiDeviceFrmMemoryDownLoad, which keeps a single row selected and fills the Tipi
' list with that device's address descriptions. DownloadCommand_Click reads the chosen row's size,
' start address, buffer size and flags through RicavoImpostazioniDeviceDaDatabase, then starts the
' download. The grid's Enabled state gates the SelectionChanged handler, so disabling the grid
' during updates keeps the refresh from re-entering itself. NoEsit, set when the address list is
' rebuilt, tells the timer whether a leaf device is selected.
Imports System.IO
Imports TalvaLor
Imports ECTBaseClassLibrary.ECTDataTableModule
Imports ECTBaseClassLibrary.VarPassingModule
Imports VallaLin
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.ECTDeviceFileEnhancedModule
Imports ECTDbClassLibrary.ECTInstrumentsDBAndDeviceModule
Imports ECTDbListClassLibrary
Imports ECTDbListClassLibrary.ECTDeviceListModule
Imports GallaNor
Imports GallaNor.AddressSModule
Imports LandaVik.ECTDeviceFunctions
Imports IxneLor
Imports IxneLor.FormAndControlModule
Imports TelvaVik
Imports TelvaVik.AlertModule
Imports AppSession
Imports Authorization
Imports CalibrationUtilities
Imports Constants
Imports DeviceAuthentication
Imports DeviceGridHelpers
Imports DeviceTools
Imports EctClientSupport
Imports EcuInterfaceControl
Imports MainMenuMessaging
Imports MemoryDownloadTools
Imports MenuData
Imports UiHelpers

Namespace ZenteVex
Public Class FrmMemoryDownload
    ''' <summary>
    ''' Page key derived from the menu id in Load2; it names where the selected device is saved and
    ''' restored.
    ''' </summary>
    Private MenuPage As String
    ''' <summary>
    ''' True when the device last loaded into Tipi has no children (ChildrenCount &lt;= 0), so it is
    ''' a leaf that can be downloaded from.
    ''' </summary>
    Private NoEsit As Boolean

    Event CloseMe()

    ''' <summary>
    ''' Builds and selects the device list first, so the grid exists before the form is localized,
    ''' and only then starts the timer that polls for F5 and updates the status strip.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)
        MenuPage = AppUtilities.ConvertMenuNameToPage(id_menu)

        ImpostaFrmMemoryDownLoad()

        Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)

        My.Forms.frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)
        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on closing: saves the selected device under MenuPage so ImpostaFrmMemoryDownLoad can
    ''' select it again, stops the timer and the main file watcher, re-enables the device toolbar,
    ''' and finally raises CloseMe.
    ''' </summary>
    Public Sub ChiusuraControllo()
        Dim CurrentDeviceFile As String
        Dim CurrentDeviceID As Integer
        Dim CurrentChildNum As Integer
        Dim CurrentMultiDeviceID As String

        My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
        DeviceGridSelection.ClearDeviceSettings(MenuPage, "Device")
        ' The device is saved only when there is at least one visible row and a selection;
        ' otherwise only the cleared settings remain.
        If DeviceHelpers.CountVisibleRows(ListaDevice) > 0 And ListaDevice.SelectedRows.Count > 0 Then
            CurrentChildNum = ListaDevice.SelectedRows(0).Index
            CurrentDeviceID = ListaDevice.Rows(CurrentChildNum).Cells("DeviceIndexColumn").Value
            CurrentDeviceFile = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, CurrentChildNum)
            DeviceHelpers.SaveDeviceSettingsFromFile(MenuPage, "Device", CurrentDeviceFile, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(CurrentDeviceID))
        End If
        ListaDevice.Enabled = False
        Me.MyTimer.Enabled = False
        If My.Forms.frmMDI.MainToolStripDev.Enabled = False Then
            My.Forms.frmMDI.MainToolStripDev.Enabled = True
        End If
        RaiseEvent CloseMe()
    End Sub

    ''' <summary>
    ''' Returns the selected index of a list box, selecting the first item when nothing is selected;
    ''' it returns -1 only for an empty list.
    ''' </summary>
    Function GetIndiceListaSelezionato(ByRef Lista As ListBox) As Integer
        Dim Index As Integer

        Index = Lista.SelectedIndex
        'se non c'è niente di selezionato ed è stata passata 
        'una lista non vuota selezioniamo il primo elemento:
        If Index = -1 AndAlso Lista.Items.Count > 0 Then
            Lista.SelectedIndex = 0
            Index = 0
        End If
        Return Index
    End Function

    ''' <summary>
    ''' Makes sure exactly one grid row is selected, then reloads the address types for it. The grid
    ''' is disabled first so that selection changes made here do not retrigger
    ''' ListaDevice_SelectionChanged.
    ''' </summary>
    Public Sub AggiornaSettaggiDeviceFrmMemoryDownLoad()
        Dim IndexScan As Integer
        Dim CurrentChildNum As Integer

        ListaDevice.Enabled = False
        DeviceGridSelection.ClearDeviceSettings(MenuPage, "Device")

        If ListaDevice.SelectedRows.Count <> 0 Then
            If ListaDevice.SelectedRows(0).Index >= 0 Then
                ListaDevice.SelectedRows(0).Selected = True
            End If
            CurrentChildNum = ListaDevice.SelectedRows(0).Index
        ElseIf ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
            ' With no selection, setting the current cell to the first displayed row selects that
            ' row, so SelectedRows(0) exists on the next line.
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells(ListaDevice.FirstDisplayedScrollingColumnIndex)
            ListaDevice.SelectedRows(0).Selected = True
            'Assegnare False a Selected della riga c'è nel foreach per cui inserire la riga successiva
            'dentro il ciclo avrebbe deselezionato la riga correttamente selezionata qui sopra
            CurrentChildNum = ListaDevice.SelectedRows(0).Index
        End If

        ' SelectedRows.Count is used as a Boolean here: any nonzero count is True. With no rows at
        ' all the grid stays disabled.
        If ListaDevice.SelectedRows.Count Then

            ' Clears every other selected row so that only CurrentChildNum stays selected, for
            ' example rows 2 and 5 selected with CurrentChildNum 2 leaves only row 2.
            For Each Row As DataGridViewRow In ListaDevice.SelectedRows
                IndexScan = Row.Index
                If IndexScan <> CurrentChildNum Then
                    ListaDevice.Rows(IndexScan).Selected = False
                End If
            Next
            Call AggiornaSettaggiTipiFrmMemoryDownLoad(CurrentChildNum)

            CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
            ListaDevice.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Fills Tipi with the "Description" of each row of the device's TabDownloadAddresses table and
    ''' enables DownloadCommand only when at least one entry was added.
    ''' </summary>
    Public Sub AggiornaSettaggiTipiFrmMemoryDownLoad(ByVal IndListControl As Integer)
        Dim MyDataSet As DataSet
        Dim DevicePosit As Integer
        Dim k As Integer
        Dim isLocked As Boolean
        Dim TabDownloadInd As System.Data.DataTable
        Dim CurrentDeviceFile As String
        Dim CurrentDeviceID As Integer
        Dim ChildCount As Integer
        Dim signatureValue As String
        Dim NdvOrd As Integer
        Dim isPasswordProtected As Boolean
        Dim dbIsEncrypted As Boolean
        Dim ArrRowsMemoryAddr As DataRow()

        DownloadCommand.Enabled = False

        CurrentDeviceFile = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, IndListControl)
        CurrentDeviceID = DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(CurrentDeviceFile)

        Tipi.Items.Clear()
        ChildCount = DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(CurrentDeviceID).Item("ChildrenCount")
        ' A parent node (ChildrenCount > 0) has no addresses of its own, so the list stays empty
        ' and the button stays disabled.
        NoEsit = (ChildCount <= 0)
        If Not NoEsit Then
            DownloadCommand.Enabled = False
            Exit Sub
        End If
        MyDataSet = New DataSet
        isLocked = False
        isPasswordProtected = False
        signatureValue = ""
        dbIsEncrypted = False
        ' Reads the device database into MyDataSet. When the read fails, Tipi stays empty and the
        ' button ends up disabled.
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, MyDataSet, CleanMultiDeviceSuffix(CurrentDeviceFile), isLocked, False, False, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
            Dim myKey As String = ""
            'carica in .Frntdecider le colonne correzte con i nomi anagr/dati
            DeviceCalibrationBridge.ReadDeviceProperties(MyDataSet, dbIsEncrypted, CurrentDeviceFile, myKey)

            If MyDataSet.Tables.Contains("TabDownloadAddresses") Then
                TabDownloadInd = MyDataSet.Tables("TabDownloadAddresses")
                If TabDownloadInd.Rows.Count > 0 Then
                    For k = 0 To TabDownloadInd.Rows.Count - 1
                        Tipi.Items.Add(TabDownloadInd.Rows(k)("Description"))
                    Next
                    ' Selects the first type when nothing is selected yet, so a download can start
                    ' without another click.
                    Tipi.SelectedIndex = GetIndiceListaSelezionato(Tipi)
                End If
            End If
        End If
        MyDataSet.Dispose()
        DownloadCommand.Enabled = (Tipi.Items.Count > 0)
    End Sub
    ''' <summary>
    ''' Returns every setting the download needs through ByRef parameters, taken from the selected
    ''' grid row and the selected Tipi entry. Nothing is assigned for a parent node, a failed read
    ''' or an out-of-range type, so the caller's defaults stay in place.
    ''' </summary>
    Sub RicavoImpostazioniDeviceDaDatabase(ByRef CpVersion As Integer, ByRef DeviceKey As String, ByRef Indirizzo_assoluto As AddressS, ByRef LenT As Int64, ByRef ComparisonFlag As Boolean, ByRef EsisteCampoASCII As Boolean, ByRef NomeDiDefault As String, ByRef bytes As Integer, ByRef MaxDownloadBuffer As Integer, ByRef LowSpeed As Boolean)
        Dim isLocked As Boolean
        Dim Tipo As Integer
        Dim CurrentChildNum As Integer
        Dim CurrentTipo As String
        Dim CurrentDeviceID As Integer
        Dim CurrentDeviceFile As String
        Dim MyDataSet As DataSet
        Dim dbIsEncrypted As Boolean
        Dim Tipo2 As String
        Dim signatureValue As String
        Dim ChildCount As Integer
        Dim TabDownloader As DataTable
        Dim Selez As ListBox
        Dim i As Integer
        Dim ASCII As Boolean
        Dim kk As Int32
        Dim isPasswordProtected As Boolean

        CurrentChildNum = ListaDevice.SelectedRows(0).Index
        CurrentTipo = ListaDevice.Rows(CurrentChildNum).Cells("ValueColumn").Value
        CurrentDeviceID = ListaDevice.Rows(CurrentChildNum).Cells("DeviceIndexColumn").Value
        ChildCount = DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(CurrentDeviceID).Item("ChildrenCount")
        If ChildCount <= 0 Then
            CurrentDeviceFile = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, CurrentChildNum)
            MyDataSet = New DataSet
            isLocked = False
            signatureValue = ""
            dbIsEncrypted = False
            isPasswordProtected = False
            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, MyDataSet, CleanMultiDeviceSuffix(CurrentDeviceFile), isLocked, False, False, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
                TabDownloader = MyDataSet.Tables("TabCan")
                ' Older databases may lack the LowSpeedDownload column. It is added to the open
                ' dataset and row 0 is set to False, so the read that follows never sees a missing
                ' column.
                If Not TabDownloader.Columns.Contains("LowSpeedDownload") Then
                    Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(MyDataSet, "TabCan", "LowSpeedDownload", 1, Nothing)
                    TabDownloader.Rows(0)("LowSpeedDownload") = False
                End If
                LowSpeed = TabDownloader.Rows(0)("LowSpeedDownload")

                'carica in .Frntdecider le colonne correzte con i nomi anagrafici
                DeviceCalibrationBridge.ReadDeviceProperties(MyDataSet, dbIsEncrypted, CurrentDeviceFile, DeviceKey)
                ' DeviceKey is filled by ReadDeviceProperties just above, and it selects this
                ' device's entry in the first server node's device map.
                CpVersion = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR.Item(DeviceKey).CpVersion
                TabDownloader = MyDataSet.Tables("TabDownloadAddresses")
                ' The index of the selected type, which is also the row of TabDownloadAddresses
                ' that is used; when nothing is selected, the first type is chosen.
                Selez = Tipi : Tipo = GetIndiceListaSelezionato(Selez) : Tipi = Selez
                ' Protects against a list index beyond the table, for example index 3 with only 3
                ' rows.
                If TabDownloader.Rows.Count > Tipo Then
                    LenT = TabDownloader.Rows(Tipo)("Size")
                    NomeDiDefault = TabDownloader.Rows(Tipo)("Type")

                    Dim myAddress As New AddressS
                    ' Sets up the static table start address for this device before the row's
                    ' XA_StartAddress is converted into an absolute address on the next line.
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, DeviceKey, False, True)
                    Indirizzo_assoluto = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, DeviceKey, "", "", TabDownloader.Rows(Tipo), "XA_StartAddress", kk)


                    If TabDownloader.Columns.Contains("MaxDownloadBuffer") Then
                        MaxDownloadBuffer = TabDownloader.Rows(Tipo)("MaxDownloadBuffer")
                        ' A stored size of zero or less becomes 1024 with an audible beep; a
                        ' database without the column uses 8192.
                        If MaxDownloadBuffer <= 0 Then
                            MaxDownloadBuffer = 1024
                            Beep()
                        End If
                    Else
                        MaxDownloadBuffer = 8192
                    End If

                    EsisteCampoASCII = TabDownloader.Columns.Contains("ASCII")
                    If EsisteCampoASCII Then
                        ' The ASCII column value is returned through bytes, which the caller
                        ' receives in its tipo variable and passes on to the download.
                        bytes = CShort(TabDownloader.Rows(Tipo)("ASCII"))
                    Else
                        bytes = 0
                    End If
                    ComparisonFlag = TabDownloader.Rows(Tipo)("Comparison")
                End If
            End If

            MyDataSet.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Runs the download only when the user did not cancel resuming communication and the device
    ''' configuration opens. Without a feature license it shows the authorization failure only if an
    ''' interface is connected or the device is in the application line; otherwise it does nothing.
    ''' </summary>
    Private Sub DownloadCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadCommand.Click
        Dim tipo As Integer
        Dim len_totale As Int64
        Dim ComparisonFlag As Boolean
        Dim ASCII As Boolean
        Dim Ind_corrente_assoluto As New AddressS
        Dim CpVersion As Integer
        Dim DeviceKey As String = ""
        Dim EsisteCampoASCII As Boolean
        Dim MaxDownloadBuffer As Integer
        Dim LowSpeed As Boolean
        Dim fileNameOriginal As String = ""

        If Not MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            If DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then
                Call AuthorizationBits.LoadAuthorization(True)
                If Not AuthorizationBits.FeatureLicensed Then

                    If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId) Then
                        Dim arrParam(0) As String
                        arrParam(0) = "Memory download"
                        DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, arrParam)
                    End If
                Else
                    ' The form, the timer and the main file watcher are disabled inside Using
                    ' blocks, so their disposal runs even if reading the settings or downloading
                    ' throws.
                    Using ControlDisabling = New ControlDisabling(Me, MyTimer)
                        Using FSW = New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)

                            My.Forms.frmMDI.MainToolStripDev.Enabled = False

                            RicavoImpostazioniDeviceDaDatabase(CpVersion, DeviceKey, Ind_corrente_assoluto, len_totale, ComparisonFlag, EsisteCampoASCII, fileNameOriginal, tipo, MaxDownloadBuffer, LowSpeed)
                            Dim Risposta As MsgBoxResult = MsgBoxResult.Yes
                            ' When the address row gives no "Type" name, the user is asked to
                            ' confirm (message 83) and a random name without an extension is used
                            ' instead. Answering No skips the download.
                            If fileNameOriginal.Trim = "" Then
                                Risposta = AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 83, Nothing)
                                fileNameOriginal = Path.GetFileNameWithoutExtension(Path.GetRandomFileName())
                            End If
                            If Risposta = MsgBoxResult.Yes Then
                                ' Empty array handed to the download routine as its data buffer
                                ' argument.
                                Dim arrDataModified(-1) As Byte
                                MemoryDownloadModule.DownloadMemoryWithProgress(CpVersion, DeviceKey, Ind_corrente_assoluto.ReadOnlyAddressValue, len_totale, ComparisonFlag, EsisteCampoASCII, fileNameOriginal, tipo, MaxDownloadBuffer, LowSpeed, arrDataModified, False)
                            End If
                            My.Forms.frmMDI.MainToolStripDev.Enabled = True
                        End Using
                    End Using

                    Me.BringToFront()
                End If
            End If
        End If


    End Sub



    ''' <summary>
    ''' Loads the device tree, keeps parent nodes and only those leaf devices whose
    ''' "DownloadAddresses" flag is set, removes the hidden rows, then restores the saved selection.
    ''' It returns True only when at least one visible row remains.
    ''' </summary>
    Public Function ImpostaFrmMemoryDownLoad() As Boolean
        Dim i As Integer
        Dim CurrentDeviceID As Integer
        Dim CH_count As Integer
        Dim VersionDevice As Double

        ImpostaFrmMemoryDownLoad = False
        ListaDevice.Enabled = False

        CaricaListDeviceInExpandableDataGridView(My.Forms.frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice, MainMenuMessenger.GetProgrammerWindowName(), ListaDevice, 0, DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing),
            DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing),
            DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), New String() {"DownloadAddresses"}, New Object() {False}, False, Nothing)


        For i = 0 To ListaDevice.Rows.Count - 1
            CurrentDeviceID = ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value
            CH_count = DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(CurrentDeviceID).Item("ChildrenCount")
            ' Equivalent to CH_count <= 0, which is the same leaf test used in the other methods.
            If CH_count = 0 Or CH_count < 0 Then
                ListaDevice.Rows(i).Visible = DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(CurrentDeviceID).Item("DownloadAddresses")
            Else
                ListaDevice.Rows(i).Visible = True
            End If
        Next

        ' Hidden rows are removed before selection so that the restored selection and the row
        ' counts only involve downloadable devices.
        EliminaNodiRigheInvisibili(ListaDevice)

        If DeviceHelpers.CountVisibleRows(ListaDevice) Then
            Call DeviceGridSelection.SelectDeviceInTree(ListaDevice, MenuPage, "Device")

            CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
            ListaDevice.Enabled = True
            ' Called after the grid is re-enabled, because it disables the grid again while it
            ' works and re-enables it only when a row ends up selected.
            Call AggiornaSettaggiDeviceFrmMemoryDownLoad()
            ImpostaFrmMemoryDownLoad = True
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Runs while the form is open: handles F5, keeps the blink interval in step, and shows the
    ''' first status item only for a leaf device when the consistency check is 1 and no session is
    ''' active.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        Call DeviceGridUtilities.CheckF5Pressed()
        Call DeviceSetupModule.AdjustBlinkInterval(MyTimer)
        If Info.Items.Count Then
            If NoEsit And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then
                ' Errors from toggling the first status item are ignored, so a tick never stops on
                ' them.
                Try
                    Info.Items(0).Visible = True
                Catch ex As Exception

                End Try
                Call MainFormHelper.UpdateDeviceStatusItem(Info, DeviceSetupModule.CurrentDeviceId)
            Else
                Try
                    Info.Items(0).Visible = False
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub
    Private Sub ListaDevice_NodeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The form stays disabled with a wait cursor while a node collapses; NodeCollapsed restores
    ''' both afterwards.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        ' Ignores the selection changes made while the grid is disabled, which is how the refresh
        ' methods avoid running themselves again.
        If ListaDevice.Enabled Then
            Call AggiornaSettaggiDeviceFrmMemoryDownLoad()
            Call ClientHelpers.ForceFocusTreeGridView(ListaDevice)
            Call DeviceGridUtilities.AttachDeviceGrid(ListaDevice)
        End If

    End Sub
    Public Sub New()
        InitializeComponent()
        ' Row height is applied after InitializeComponent, so it overrides the designer value for
        ' every row created from the template.
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
    End Sub

    Private Sub ListaDevice_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        Call DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub

    Private Sub Info_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        ' Only status items that have tooltip text start a device scan.
        If Not e.ClickedItem.ToolTipText = "" Then
            Call MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If
    End Sub

End Class
End Namespace
