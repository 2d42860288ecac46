' Lists the devices whose database has a counter-reset table, lets the user pick a reset type for
' the selected device, sends that reset to the device and keeps showing the counter's current
' value. Load2 fills the tree grid, restores the saved selection and calls SelezionaDevice.
' SelezionaDevice fills TipoDiReset from the device's TabCounterReset table, and
' Aggiorna_Parametri_Lettura turns the chosen entry into the reference pair that RefreshValore and
' CurrValueTimer poll. GoCommand runs Reset_CounterReset, which checks the calibration table
' passwords through ConosciParolaDelleTabelle and IndagaPswtabella before writing and then reads
' the value back. The listacmd array maps combo indices to table IDs, and enable_read_param gates
' polling and the status item. ChiusuraControllo saves the selection and raises CloseMe.
#Region " IMPORT DIRETTIVE "

Imports System.Data
Imports GallaNor
Imports LandaVik
Imports System.Math
Imports VallaLin
Imports TelvaVik
Imports TorriRix
Imports ECTDbListClassLibrary
Imports TalvaLor
Imports ECTDbClassLibrary
Imports System.IO.File
Imports IxneLor
Imports AppSession
Imports EcuInterfaceControl
Imports Constants
Imports UiHelpers
Imports MenuData
Imports DeviceGridHelpers
Imports DeviceTools
Imports DeviceAuthentication
Imports AppStartup
Imports MainMenuMessaging
Imports EctClientSupport
Imports CalibrationUtilities

#End Region

Namespace ZenteVex
Public Class FrmCounterReset

    ''' <summary>
    ''' Raised only at the end of ChiusuraControllo, after the selection has been saved and both the
    ''' grid and MyTimer have been disabled.
    ''' </summary>
    Public Event CloseMe()



    ''' <summary>
    ''' Polls the device on every tick; Reset_CounterReset turns this timer off while it writes and
    ''' reads back, and turns it on again afterwards.
    ''' </summary>
    Private Sub CurrValueTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrValueTimer.Tick
        RefreshValore()
    End Sub
    ''' <summary>
    ''' Device key set by Aggiorna_Parametri_Lettura. When it is empty, RefreshValore shows "#" and
    ''' tries to rebuild the reference.
    ''' </summary>
    Dim Sub_ReferenceSTR As String 'viene spostato in modalità READ per il refresh
    ''' <summary>
    ''' ASCII address text produced from XA_Address after sp.Sproteggi succeeds; it is passed with
    ''' the device key to the static-table read.
    ''' </summary>
    Dim Sub_ReferenceValue As String
    ''' <summary>
    ''' True only when the selected row has ChildrenCount &lt;= 0. SelezionaDevice clears it first
    ''' thing, and MyTimer_Tick also uses it to decide whether the status item is shown.
    ''' </summary>
    Dim enable_read_param As Boolean
    ''' <summary>
    ''' Reads the value only when both a reference and enable_read_param are set; otherwise it shows
    ''' "#" and asks Aggiorna_Parametri_Lettura to rebuild the reference, which calls back into this
    ''' method when it succeeds.
    ''' </summary>
    Public Sub RefreshValore()
        Dim i As ULong
        If Sub_ReferenceSTR <> "" And enable_read_param = True Then
            ' The read fills i through its last argument; a False return leaves the display at
            ' "#".
            If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(MainFormHelper.IsOnlineMode, Sub_ReferenceSTR, Sub_ReferenceValue, i) Then
                ' Str puts a leading space before non-negative numbers, so a value of 42 is shown
                ' as " 42".
                CurrValue.Text = Str(i)
            Else
                CurrValue.Text = "#"
            End If
        Else
            CurrValue.Text = "#"
            Aggiorna_Parametri_Lettura()
        End If

    End Sub

    ''' <summary>
    ''' Order matters here: the grid must be filled before the saved selection is restored, the
    ''' selection must exist before SelezionaDevice reads it, and MyTimer starts only after
    ''' everything is loaded. dsn, derived from the menu id, is the key for the saved device setting
    ''' in both loading and ChiusuraControllo.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)
        dsn = AppUtilities.ConvertMenuNameToPage(id_menu)

        FormAndControlModule.Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)
        ' si prende in cura anche del titolo del pop Up window
        My.Forms.frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)
        ' Starts the ID map with a single slot; CaricaTipiDiCounterResetDisponibili grows it as
        ' items are added.
        ReDim listacmd(0)


        AGGIORNA_LISTA_DIR_CounterReset()

        ' With no visible device, message 99 is shown and GoCommand is disabled, but loading
        ' continues with the empty grid.
        If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Then 'Se non riesco ad estrarre nessun device allora esco dal tool grafico e apro la finestra MainMenu
            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
            GoCommand.Enabled = False
        End If

        ' Allineamento con i parametri salvaguardati sulla tabella SettaggiApplicazione
        Carica_settaggi_counterreset()
        SelezionaDevice()

        MyTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' tenta di caricare la selezione dell'utente
    ''' </summary>
    ''' <remarks></remarks>
    Sub Carica_settaggi_counterreset()
        ' Restores the device saved under dsn and "Device" by selecting it in the tree through a
        ' local reference that is then assigned back.
        Dim lr As AdvancedDataGridView.TreeGridView

        lr = ListaDevice
        DeviceGridSelection.SelectDeviceInTree(lr, dsn, "Device")
        ListaDevice = lr
    End Sub


    ''' <summary>
    ''' Page name derived from the menu id; used as the key for saving and restoring the selected
    ''' device.
    ''' </summary>
    Private dsn As String 'avere la disposizione più velocemente tutte le info sul datasource lo facciamo per ora qui


    ''' <summary>
    ''' Parallel to TipoDiReset.Items: listacmd(n) holds the TabCounterReset ID shown as item n.
    ''' Lookups always use SelectedIndex, so slots beyond the current item count are not read.
    ''' </summary>
    Dim listacmd() As String
    ''' <summary>
    ''' Disables GoCommand and polling first; they come back on only when a leaf device loads and
    ''' offers at least one reset type. Nothing is read when the grid is disabled (as during
    ''' AGGIORNA_LISTA_DIR_CounterReset) or has no visible rows.
    ''' </summary>
    Sub SelezionaDevice()
        enable_read_param = False
        GoCommand.Enabled = False
        Dim isLocked As Boolean
        If ListaDevice.Enabled AndAlso Not (DeviceHelpers.CountVisibleRows(ListaDevice) = 0) Then
            Dim k As Integer = 0
            Try
                ' If the cell cannot be converted, the error is only logged and k stays 0, so the
                ' first Devices row is used.
                k = CInt(ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

            ' k indexes the Devices table, not the grid; rows with a blank DeviceName are skipped.
            If ListaDevice.SelectedRows.Count <> 0 AndAlso Trim(CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(k)("DeviceName"))) <> "" Then
                Dim ChildrenCount = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(k)("ChildrenCount"))
                ' A row with children is a group node, so no reading or reset applies to it.
                enable_read_param = ChildrenCount <= 0
                If ChildrenCount <= 0 Then '2021.04.19 supporto multi device id aggiunto
                    ' The full path may carry a multi-device suffix; it is stripped for
                    ' MyRead_DEVICE_MACRO but kept for ReadDeviceProperties.
                    Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

                    Dim dsx As New DataSet
                    Dim signatureExists As Boolean = False
                    Dim signatureIsOk As Boolean = False
                    Dim signatureValue As String = ""
                    Dim dbIsEncrypted As Boolean = False
                    Dim isPasswordProtected As Boolean = False
                    ' Loads the device database into dsx and reports lock, signature and
                    ' encryption state through ByRef flags; if loading fails, the reset controls
                    ' stay disabled.
                    If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, dsx, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
                        Dim deviceKey As String = ""
                        DeviceCalibrationBridge.ReadDeviceProperties(dsx, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, deviceKey)
                        Dim lettura As DataTable
                        lettura = dsx.Tables("TabCounterReset")
                        CaricaTipiDiCounterResetDisponibili(lettura)

                        ' An empty combo means the table had no IDs with localized text, so
                        ' nothing can be reset.
                        If TipoDiReset.Items.Count = 0 Then
                            TipoDiReset.Enabled = False
                            GoCommand.Enabled = False
                        Else
                            TipoDiReset.Enabled = True
                            GoCommand.Enabled = True
                        End If

                    Else
                        TipoDiReset.Enabled = False
                        GoCommand.Enabled = False
                    End If
                    ' dsx is released before Aggiorna_Parametri_Lettura, which loads its own copy
                    ' of the database.
                    dsx.Dispose()


                    Aggiorna_Parametri_Lettura()


                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Adds one item per table row whose ID has localized text under "frmCounterReset". Rows
    ''' without text are skipped, so item and row positions can differ: for IDs A, B, C where only B
    ''' lacks text, the items are tA and tC, with listacmd(0) = A and listacmd(1) = C. A null or
    ''' empty table leaves the combo empty.
    ''' </summary>
    Public Sub CaricaTipiDiCounterResetDisponibili(ByRef tabelladtb As DataTable)
        TipoDiReset.Items.Clear()
        Dim CampoMemoria As String
        Dim Trovato As Boolean
        If (tabelladtb IsNot Nothing) AndAlso (tabelladtb.Rows.Count <> 0) Then
            Dim conta As Integer = tabelladtb.Rows.Count
            For index = 1 To conta
                CampoMemoria = CStr(tabelladtb.Rows(index - 1)("ID"))
                Dim testo As String = GallaNor.EvneZa.GetMenuItem(MenuItems.MainMenuData, "frmCounterReset", DeviceSetupModule.LanguageCode, CampoMemoria, "", Nothing, Trovato)
                If Trovato Then
                    Dim indice As Integer = TipoDiReset.Items.Add(testo)
                    ' Grows the map only when the new index exceeds its upper bound, keeping the
                    ' existing entries.
                    If UBound(listacmd) < indice Then
                        ReDim Preserve listacmd(indice)
                    End If
                    listacmd(indice) = CampoMemoria

                End If
            Next

            ' Selecting the first item raises SelectedIndexChanged and TextChanged, and each of
            ' them runs Aggiorna_Parametri_Lettura.
            If TipoDiReset.Items.Count > 0 Then
                TipoDiReset.SelectedIndex = 0
                TipoDiReset.Text = TipoDiReset.Items.Item(0).ToString
            End If

        End If
    End Sub


    ''' <summary>
    ''' Stops the file watcher first, then clears the saved device for dsn and saves the currently
    ''' selected row, if there is one. Disabling ListaDevice keeps SelectionChanged from calling
    ''' SelezionaDevice again, and MyTimer is stopped before CloseMe is raised.
    ''' </summary>
    Sub ChiusuraControllo()

        My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        ' Aggiorno la scelta sul database e trasporto le modifiche in resident database
        DeviceGridSelection.ClearDeviceSettings(dsn, "Device")


        If ListaDevice.SelectedRows.Count > 0 Then
            Dim RiadaSelezionarw As Integer = ListaDevice.SelectedRows(0).Index
            If RiadaSelezionarw >= 0 Then

                ' Converts the grid row to the Devices table index that GetIdUnicoDaRiga expects.
                Dim indexcolumncell As Integer = CInt(ListaDevice.Rows(RiadaSelezionarw).Cells("DeviceIndexColumn").Value)

                Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, RiadaSelezionarw)
                ' The selection is saved only while the grid still has a visible row.
                If DeviceHelpers.CountVisibleRows(ListaDevice) > 0 Then
                    DeviceHelpers.SaveDeviceSettingsFromFile(dsn, "Device", DeviceFileFullPathWithMultiDeviceIDIFRequired, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(indexcolumncell))
                End If
            End If
        End If


        ' From here on the grid's events no longer reach SelezionaDevice.
        ListaDevice.Enabled = False
        MyTimer.Enabled = False

        If My.Forms.frmMDI.MainToolStripDev.Enabled = False Then
            My.Forms.frmMDI.MainToolStripDev.Enabled = True
        End If


        RaiseEvent CloseMe()

    End Sub

    ''' <summary>
    ''' Reloads the device database, finds the TabCounterReset row with ID campo_reset and turns its
    ''' XA_Address into the value to write. The write happens only when sp.Sproteggi accepts the
    ''' buffer and the calibration passwords match. After the write it waits one second and reads
    ''' back: a reading of 0 shows message 181, while a nonzero reading or a failed read shows 182.
    ''' A password mismatch shows 183.
    ''' </summary>
    Public Sub Reset_CounterReset(ByRef campo_reset As String)
        Dim isLocked As Boolean
        Dim i As ULong
        Dim deviceKey As String = ""
        Dim dsx As DataSet
        Dim StTb() As Byte = {}
        Dim StTbC As String
        Dim sp As New GallaNor.BlowFishEncryptionWith1252Encoding
        ' Needs a selected grid row, because SelectedRows(0) throws when none is selected; the
        ' cell value is the Devices table index.
        Dim RiadaSelezionarw As Integer = CInt(ListaDevice.Rows(ListaDevice.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)
        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(RiadaSelezionarw)("ChildrenCount")) <= 0 Then
            Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

            dsx = New DataSet

            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False
            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, dsx, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then


                DeviceCalibrationBridge.ReadDeviceProperties(dsx, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, deviceKey)

                ' The map switch field content is discarded here; IndagaPswtabella fetches it
                ' again for ApriMappa.
                DeviceSetupModule.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(dsx)
                Dim cpVersion As String = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion

                Dim lettura As DataTable
                lettura = dsx.Tables("TabCounterReset")
                'indirizzo del campo nelle tabelle 
                If lettura.Rows.Count = 0 Then
                    Exit Sub
                End If
                Dim configurazioneTraduzione As DataRow()
                ' campo_reset is placed between single quotes in a DataTable filter expression; in
                ' practice it comes from listacmd, so it is an ID taken from this same table.
                configurazioneTraduzione = lettura.Select("ID ='" & campo_reset & "'")
                If configurazioneTraduzione.Length > 0 Then
                    ' Only the first matching row is used if the same ID appears more than once.
                    StTbC = CStr(configurazioneTraduzione(0).Item("XA_Address")) 'indirizzo dove andrebbe fatto reset

                    Dim StTbOrigin = StTbC
                    If StTbC <> "" Then
                        ' The conversion can rewrite StTbC through its ByRef argument. When it
                        ' does, the normalized text is stored back into XA_Address, and into
                        ' StAddress when that column exists, in the in-memory dataset only.
                        sp.ConvertiStringaASCIIOppureHexInBuffer(StTbC, StTb)
                        If StTbOrigin <> StTbC Then
                            configurazioneTraduzione(0).Item("XA_Address") = StTbC 'update delle variazione nel dt
                            If lettura.Columns.Contains("StAddress") Then
                                configurazioneTraduzione(0).Item("StAddress") = StTbC 'modificato per i DCP5
                            End If
                        End If
                        Dim ToWrite As Boolean
                        ' When Sproteggi returns False, the method ends silently with no write and
                        ' no message.
                        ToWrite = sp.Sproteggi(StTb)
                        If ToWrite Then
                            sp.ConvertiBufferInStringaASCII(StTb, StTbC)

                            Dim StValue As String = StTbC
                            ' The write is allowed only if every downloadable calibration passes
                            ' the password check.
                            If ConosciParolaDelleTabelle(dsx, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, RiadaSelezionarw) Then
                                CurrValueTimer.Enabled = False

                                ' The write is enclosed between SCO_EnWren and SCO_DisWren.
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_EnWren()
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_WriteCAN_St_Versioni(MainFormHelper.IsOnlineMode, deviceKey, StValue, 0UL)
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_DisWren()

                                ' Waits one second between the write and the read-back.
                                GallaNor.TimeModule.msPause(1000)

                                If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(MainFormHelper.IsOnlineMode, deviceKey, StValue, i) Then


                                    ' A reading of 0 after the write confirms the reset (message
                                    ' 181); any other value reports that the reset failed (182).
                                    If i = 0 Then
                                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 181, Nothing)
                                    Else
                                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 182, Nothing)
                                    End If
                                Else
                                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 182, Nothing)
                                End If

                                ' Polling resumes only on the path where it was stopped, so it is
                                ' never left off after a successful password check.
                                CurrValueTimer.Enabled = True
                            Else
                                ' Message 183 is shown when a calibration password check fails.
                                AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 183, Nothing)
                            End If

                        End If
                    End If

                End If


            End If
            dsx.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Gets the calibration rows from the cached MemoryMap table and checks each row marked
    ''' DownloadableCalibration, stopping at the first failure. It returns True when no row is
    ''' downloadable or the list is empty.
    ''' </summary>
    Public Function ConosciParolaDelleTabelle(ByVal dtb As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal IndiceDevice As Integer) As Boolean

        'indirizzo del campo nelle tabelle 
        Dim lettura As DataRow() = {}

        ' Receives the calibration counts from the same call; this method does not read them.
        Dim SelectedCalibrationCount As New ECTDbClassLibrary.CalibrationTypeCount()
        DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(DeviceGridSelection.CachedDataSet.Tables("MemoryMap"), LandaVik.LorneNex.SoftwareCategory.Calibration, "", lettura, SelectedCalibrationCount)

        Dim RigheMainCalibrazioniTOT() As DataRow = lettura
        Dim Codice_di_programmazione_ha_funzionato = True
        ' index is 1-based, so IndagaPswtabella addresses row index - 1 for the calibration being
        ' checked.
        For index = 1 To RigheMainCalibrazioniTOT.Length
            If Convert.ToBoolean(RigheMainCalibrazioniTOT(index - 1)("DownloadableCalibration")) Then
                If IndagaPswtabella(dtb, databaseIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, IndiceDevice, index, RigheMainCalibrazioniTOT) = False Then
                    Codice_di_programmazione_ha_funzionato = False
                    Exit For
                End If
            End If
        Next
        Return Codice_di_programmazione_ha_funzionato
    End Function




#Region " OnChange della lista "

    ''' <summary>
    ''' Both handlers rebuild the read reference, so a single code-driven selection can run
    ''' Aggiorna_Parametri_Lettura twice.
    ''' </summary>
    Private Sub TipoDiReset_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TipoDiReset.SelectedIndexChanged
        Aggiorna_Parametri_Lettura()
    End Sub


    Private Sub TipoDiReset_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TipoDiReset.TextChanged
        Aggiorna_Parametri_Lettura()
    End Sub
    ''' <summary>
    ''' Reloads the selected device's database, looks up the selected type's ID through listacmd and
    ''' processes its XA_Address the same way Reset_CounterReset does. On success it stores the
    ''' device key and address text and refreshes at once; an empty address or a Sproteggi failure
    ''' clears the pair. Early exits (non-leaf device, failed load, empty table, no selection,
    ''' unknown ID) leave the previous pair as it was.
    ''' </summary>
    Public Sub Aggiorna_Parametri_Lettura()
        Dim isLocked As Boolean
        Dim deviceKey As String = ""
        Dim StTb() As Byte
        Dim StTbC As String
        Dim sp As New GallaNor.BlowFishEncryptionWith1252Encoding
        If DeviceHelpers.CountVisibleRows(ListaDevice) <> 0 AndAlso ListaDevice.SelectedRows.Count <> 0 Then
            ' Unlike SelezionaDevice, a bad cell value here is not caught.
            Dim RiadaSelezionarw As Integer = CInt(ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value)
            If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(RiadaSelezionarw)("ChildrenCount")) <= 0 Then
                Dim DeviceFileFullPathWithMultiDeviceIDIFRequired As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

                Dim dsx As New DataSet
                Dim signatureExists As Boolean = False
                Dim signatureIsOk As Boolean = False
                Dim signatureValue As String = ""
                Dim dbIsEncrypted As Boolean = False
                Dim isPasswordProtected As Boolean = False
                If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, dsx, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
                    DeviceCalibrationBridge.ReadDeviceProperties(dsx, dbIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, deviceKey)
                    Dim cpVersion As String = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion

                    Dim lettura As DataTable
                    lettura = dsx.Tables("TabCounterReset")
                    ' Also handles a database without a TabCounterReset table.
                    If (lettura Is Nothing) OrElse lettura.Rows.Count = 0 Then
                        Exit Sub
                    End If
                    ' SelectedIndex is -1 while the combo is being cleared or has no items, and
                    ' listacmd must not be indexed with it.
                    If TipoDiReset.SelectedIndex < 0 Then
                        Exit Sub
                    End If
                    Dim configurazione() As DataRow = lettura.Select("ID='" & listacmd(TipoDiReset.SelectedIndex) & "'")
                    If configurazione.Length > 0 Then
                        StTbC = CStr(configurazione(0)("XA_Address"))
                        Dim SubReferenceStrStart As String = StTbC
                        If StTbC <> "" Then

                            ' The buffer is allocated before the ByRef conversion fills it.
                            ReDim StTb(0)
                            sp.ConvertiStringaASCIIOppureHexInBuffer(StTbC, StTb)
                            If SubReferenceStrStart <> StTbC Then
                                configurazione(0)("XA_Address") = StTbC 'update delle variazione nel dt
                                If lettura.Columns.Contains("StAddress") Then
                                    configurazione(0)("StAddress") = StTbC 'modificato per i DCP5
                                End If
                            End If

                            If sp.Sproteggi(StTb) Then
                                sp.ConvertiBufferInStringaASCII(StTb, StTbC)
                                ' The key passed to the static-table read is the device key, and
                                ' the address text goes with it as the value.
                                Sub_ReferenceSTR = deviceKey
                                Sub_ReferenceValue = StTbC

                                RefreshValore()
                            Else
                                Sub_ReferenceSTR = ""
                                Sub_ReferenceValue = ""
                            End If
                        Else
                            Sub_ReferenceSTR = ""
                            Sub_ReferenceValue = ""
                        End If

                    End If

                End If
                ' Reached only when the load path does not exit early.
                dsx.Dispose()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Serve per trovare se la password delle tabelle configurazione, calibrazione e CounterReset coincide
    ''' </summary>
    ''' <param name="db"></param>
    ''' <param name="indiceProgressivoCalibrazione"></param>
    ''' <param name="RigheMainCalibrazioniTOT"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IndagaPswtabella(ByVal db As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal IndiceDevice As Integer, _
                                   ByRef indiceProgressivoCalibrazione As Integer, ByVal RigheMainCalibrazioniTOT() As DataRow) As Boolean

        ' Gets the calibration table start and the address of calibration n, then asks
        ' CheckEuroCondition whether a TSDS password address applies. If one does, the table start
        ' is the calibration address minus (calibration start - TSDS address): for example, a
        ' start of 0x1000 and a TSDS address of 0x0800 give an offset of 0x0800, so an address of
        ' 0x1200 gives 0x0A00. The signature is then checked at that address. It returns True when
        ' no TSDS address applies or the check passes, and False on any address failure, a missing
        ' TSDS address (message 32) or a failed check.
        Dim indirizzo_relativo As Integer
        Dim indirizzo_inizio_tabella As AddressS = New AddressS

        ' inizializzazione
        IndagaPswtabella = False

        Dim deviceKey As String = ""
        ' deviceKey is rebuilt from the dataset passed in, so this method does not depend on the
        ' caller's copy of it.
        DeviceCalibrationBridge.ReadDeviceProperties(db, databaseIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, deviceKey)
        ' The map switch value is needed later by ApriMappa when the password matches.
        Dim ObjectCalibration As String = DeviceSetupModule.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(db)
        Dim cpVersion As String = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion
        Dim Codice_DCP As String = DeviceSetupModule.ServerNodes(0).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(db)
        ' recupera l'indirizzo assoluto di inizio tabella di Calibration
        If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, deviceKey, False, True).IsOK Then

            ' indirizzo assoluto di inizio tabella Calibration
            Dim indirizzo_inizio_calibrazione As AddressS = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, deviceKey, "", "", RigheMainCalibrazioniTOT(0), "XA_AMMStartAddress", indirizzo_relativo)

            If indirizzo_inizio_calibrazione.IsOK Then


                Dim NumeroCalibrazionePerCalcoloPsw As Integer

                ' An index of 0 is changed to 1, and the caller's variable is updated too because
                ' the parameter is ByRef, so both 0 and 1 address the first row.
                If indiceProgressivoCalibrazione = 0 Then
                    indiceProgressivoCalibrazione = 1
                    NumeroCalibrazionePerCalcoloPsw = 1 'per DCP5
                Else
                    NumeroCalibrazionePerCalcoloPsw = indiceProgressivoCalibrazione
                End If
                ' recupera indirizzo assoluto del campo Password in oggetto Calibration
                Dim indirizzo_assoluto_PSW_tav As AddressS = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormHelper.IsOnlineMode, deviceKey, "", "", RigheMainCalibrazioniTOT(NumeroCalibrazionePerCalcoloPsw - 1), "XA_AMMStartAddress", indirizzo_relativo)

                If indirizzo_assoluto_PSW_tav.IsOK Then
                    Dim indirizzoPSWpresenteNelTSDS As New AddressS
                    ' Returns the flag and fills indirizzoPSWpresenteNelTSDS with the address used
                    ' in the offset computation.
                    Dim NoDCPInfo As Boolean = DeviceSetupModule.ServerNodes(0).ECTCommObj.CheckEuroCondition(RigheMainCalibrazioniTOT(NumeroCalibrazionePerCalcoloPsw - 1), deviceKey, GallaNor.EvneZa.GetMapDcpOrLegacyDefault(Codice_DCP), indirizzoPSWpresenteNelTSDS)
                    Dim PswCoincide As Boolean
                    If NoDCPInfo Then
                        If Not indirizzoPSWpresenteNelTSDS.IsOK Then
                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 32, Nothing)
                            Exit Function
                        End If

                        ' The offset is the distance between the calibration start and the TSDS
                        ' password address.
                        Dim indirizzoPswfinaleAbsoluto As Long =
                            CLng(indirizzo_inizio_calibrazione.ReadOnlyAddressValue) - _
                            CLng(indirizzoPSWpresenteNelTSDS.ReadOnlyAddressValue)

                        ' When the calibration address is below the offset, the subtraction would
                        ' go negative, so the table start is reset with Initialize instead.
                        If indirizzo_assoluto_PSW_tav.ReadOnlyAddressValue >= indirizzoPswfinaleAbsoluto Then
                            indirizzo_inizio_tabella.SetAddress(CULng(indirizzo_assoluto_PSW_tav.ReadOnlyAddressValue - indirizzoPswfinaleAbsoluto))
                        Else
                            indirizzo_inizio_tabella.Initialize()
                        End If

                    End If

                    PswCoincide = False

                    ' AndAlso runs the signature check only when NoDCPInfo is True; a passing
                    ' check also opens the map for this calibration.
                    If NoDCPInfo AndAlso DeviceVerifier.VerifyDeviceSignature(deviceKey, indirizzo_inizio_tabella.ReadOnlyAddressValue, CShort(indiceProgressivoCalibrazione)) Then
                        PswCoincide = True

                        DeviceSetupModule.ServerNodes(0).ECTCommObj.ApriMappa(deviceKey, ObjectCalibration, indiceProgressivoCalibrazione, MainFormHelper.IsOnlineMode)

                    End If
                    ' Truth table: NoDCPInfo False gives True; NoDCPInfo True gives True only when
                    ' the signature matched.
                    If (Not NoDCPInfo) Or PswCoincide Then
                        IndagaPswtabella = True
                    End If

                    db.Dispose()
                End If

            End If
        End If ' fine recupero indirizzo_inizio_tabella in Calibration
    End Function 'IndagaPswtabella

#End Region

    ''' <summary>
    ''' Disables the grid while it is filled, so SelectionChanged does not call SelezionaDevice on
    ''' partial data. Leaf rows (ChildrenCount &lt;= 0) stay visible only if their database has a
    ''' counter-reset table, while parent rows are kept; invisible rows are then removed.
    ''' </summary>
    Public Sub AGGIORNA_LISTA_DIR_CounterReset()
        ListaDevice.Enabled = False
        ECTDeviceListModule.CaricaListDeviceInExpandableDataGridView(My.Forms.frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice, MainMenuMessenger.GetProgrammerWindowName(), ListaDevice, 0, DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), New String() {"CounterReset"}, New Object() {False}, False, Nothing)
        For n As Integer = 0 To ListaDevice.Rows.Count - 1
            Dim IndexColumnCellRowNow As Integer = CInt(ListaDevice.Rows(n).Cells("DeviceIndexColumn").Value)
            Dim ChildrenCount As Integer = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(IndexColumnCellRowNow)("ChildrenCount"))
            ' Treats 0 and negative child counts the same way, matching the <= 0 checks elsewhere
            ' in this form.
            If ChildrenCount = 0 Or ChildrenCount < 0 Then
                ListaDevice.Rows(n).Visible = DeviceSetupModule.DevicesXml.DtbHaCounterReset(IndexColumnCellRowNow)
            Else
                ListaDevice.Rows(n).Visible = True
            End If
        Next
        ' Removes the hidden rows from the tree before the scroll bar is recalculated.
        AdvancedDataGridViewModule.EliminaNodiRigheInvisibili(ListaDevice)
        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        ListaDevice.Enabled = True
    End Sub

    Private Sub ListaDevice_NodeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The form stays disabled with a wait cursor until NodeCollapsed restores it.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        Me.Enabled = False
        Cursor = Cursors.WaitCursor
    End Sub


    ''' <summary>
    ''' Ignored while the grid is disabled during filling and closing.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        If ListaDevice.Enabled Then
            SelezionaDevice()
            ClientHelpers.ForceFocusTreeGridView(ListaDevice)
            DeviceGridUtilities.AttachDeviceGrid(ListaDevice)
        End If
    End Sub


    ''' <summary>
    ''' Proceeds only if communication is not cancelled, the device configuration opens and a reset
    ''' type is selected. The Using blocks disable this form's controls and MyTimer, and the main
    ''' window's file watcher, for the duration of the reset.
    ''' </summary>
    Private Sub GoCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GoCommand.Click
        If MainFormHelper.AskResumeCommunication(False) <> MsgBoxResult.Cancel Then
            If DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then
                If TipoDiReset.SelectedIndex >= 0 Then
                    Using MyControlDisabling = New ControlDisabling(Me, MyTimer)
                        Using MyDisabling = New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                            MainFormState.DisableMainForm()
                            Reset_CounterReset(listacmd(TipoDiReset.SelectedIndex))
                            MainFormState.EnableMainForm()
                        End Using
                    End Using
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks for F5 and adjusts the blink interval on every tick; the first status item is shown
    ''' only for a leaf device when ConsistencyCheckEnabled is 1 and no session is active, and
    ''' errors from toggling it are ignored.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        DeviceGridUtilities.CheckF5Pressed()
        DeviceSetupModule.AdjustBlinkInterval(MyTimer)

        If Info.Items.Count > 0 Then
            If enable_read_param And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then 'condizione di show messages
                Try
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
    ''' Applies the configured row height before any rows are loaded.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight

    End Sub

    Private Sub ListaDevice_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub

    ''' <summary>
    ''' Only items with tooltip text, such as the stop icon, start a device scan.
    ''' </summary>
    Private Sub Info_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        If e.ClickedItem.ToolTipText <> "" Then ''Test per l'icona dello stop
            MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If
    End Sub

End Class
End Namespace
