' Manages the calibration editor windows held in the shared Calibrations and CalibrationEditors
' arrays, which are indexed by the same slot number. OpenCalibrationWindow claims a free slot
' through InitializeNextForm and builds a CalibC editor inside a host control that
' GetCalibrationHostControl picks from LayoutMode and the count of non-reference windows. It then
' loads three visibility settings from the XML store and resets the view state;
' SaveMapVisibilitySettings writes those same three settings back. UpdateOnlineStatus caches the
' last status and server accessibility in module fields, and RefreshStaticTables reads the cached
' accessibility to decide whether to query static table start addresses again.
' OnLoadReferenceCalibrationRequested is attached to each new editor's event and opens a second,
' reference window that copies device identity from the window that asked for it.
Imports System.Drawing.Printing
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.Chart.Windows
Imports System.Runtime.CompilerServices
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule
Imports LandaVik
Imports DalmeTra
Imports App.State.ApplicationState
Imports App.Data.StartupModule
Imports AppOptions
Imports BpGridLayout
Imports CalibrationGrid2
Imports DeviceHelpers
Imports App.MenuLocalization
Imports Calibration.Conversion
Imports DeviceSettings
Imports FocusHelpers
Imports CalibrationEditor
Imports CalibrationEditorCore
Imports App.Menus
Imports ReportServices

Namespace App.Security

Module CalibrationWindowManager

#Region " DECLARATIONS "
    Public IsBusy As Boolean
    ''' <summary>
    ''' 0 makes GetCalibrationHostControl use the vertical split container; any other value makes it
    ''' use the tab control.
    ''' </summary>
    Public LayoutMode As Integer
    Public PendingCount As Integer
    Public ActiveWindowIndex As Integer = -1
    ''' <summary>
    ''' Status code last drawn by UpdateOnlineStatus (1 online, 2 handshake, 4 offline). Together
    ''' with LastServerAccessible, it lets a repeated call with unchanged inputs return before
    ''' redrawing anything.
    ''' </summary>
    Public LastOnlineStatus As Integer
    ''' <summary>
    ''' RefreshStaticTables also reads this field: while it is False, a window whose device has not
    ''' changed keeps its cached static table start address instead of querying it again.
    ''' </summary>
    Public LastServerAccessible As Boolean
    Public RefreshCount As Integer
#End Region

#Region " CALIBRATION WINEDIT MANAGE "
    'Find Calibration window index of not already Loaded calibration window
    Function InitializeNextForm() As Integer


        Dim Ncal As Integer
        Dim i As Integer

        ' UBound gives the last valid index, so a 5-element array is scanned from 0 to 4, and the
        ' first slot whose FormLoaded is False is claimed.
        Ncal = UBound(Calibrations)


        'trova un indice disponibile
        For i = 0 To Ncal
            ' The slot is marked loaded before any window exists for it, so a later call moves on
            ' to the next slot. If no slot is free, the function returns the Integer default 0;
            ' OpenCalibrationWindow scans for a free slot before calling it, so on that path a
            ' free slot is always found.
            If Not (Calibrations(i).FormLoaded) Then
                'finestra trovata
                Calibrations(i).FormLoaded = True ' assume that successively it will be loaded
                Calibrations(i).Initialize()
                InitializeNextForm = i

                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' For each loaded window, refreshes the static table start address of the selected device when
    ''' the window holds a calibration table (TabelType 1) and its device key is registered in
    ''' DevIDVAR. Windows of any other table type only get the info bar refresh. Type 1 windows with
    ''' an empty or unregistered key get neither.
    ''' </summary>
    Sub RefreshStaticTables()
        Dim lastIndex As Short = CShort(UBound(Calibrations))
        Dim i As Short
        Dim deviceData As DataSet
        Dim isEncrypted, isProtected As Boolean
        Dim macroRead As Boolean

        For i = 0 To lastIndex
            If Calibrations(i).FormLoaded Then
                If Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                    If StringaNonNull(Calibrations(i).Device_selezionato_DeviceKey) <> "" Then
                        If Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(Calibrations(i).Device_selezionato_DeviceKey) Then
                            ' Comparing against the path stored at the last lookup means the full
                            ' macro reread happens once per change of selected device, not on
                            ' every call.
                            If Calibrations(i).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica <> Calibrations(i).Device_selezionato_fullPathDeviceName Then
                                deviceData = New DataSet
                                ' The flags are reset before each device is checked, so the
                                ' previous window's values do not carry into this read.
                                isEncrypted = False
                                isProtected = False
                                Calibrations(i).CalibJalvaNoObj.GetDevice_IsEncrypted(Calibrations(i).Device_selezionato_fullPathDeviceName, isEncrypted, isProtected)
                                Dim macroFlag2 As Boolean = False
                                Dim macroFlag3 As Boolean = False
                                Dim macroMessage As String = ""
                                ' The macro is read using the device path with its multi-device
                                ' suffix removed. Device settings are loaded only when this read
                                ' succeeds and the database version check passes.
                                If Calibrations(i).CalibJalvaNoObj.MyRead_DEVICE_MACRO(DeviceManagement, Remotable32Agent, AlterDeviceMode, deviceData, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(Calibrations(i).Device_selezionato_fullPathDeviceName), macroRead, macroFlag2, macroFlag3, macroMessage, Not DeviceAlterFlag, isEncrypted, isProtected, False, True) Then
                                    If CalibrationManager.CheckDatabaseVersion(deviceData, False) Then
                                        Dim deviceKey As String = Calibrations(i).Device_selezionato_DeviceKey
                                        DeviceSettingsLoader.LoadDeviceSettings(i, deviceData, isEncrypted, deviceKey, Calibrations(i).Device_selezionato_fullPathDeviceName)
                                    End If
                                End If
                                ' This runs even when the read or the version check failed, and
                                ' its last argument True forces a fresh query. Storing the path
                                ' afterwards sends the next call for the same device into the
                                ' cheaper branch below.
                                Calibrations(i).ECTCommObj.DevIDVAR(Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress = Calibrations(i).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, Calibrations(i).Device_selezionato_DeviceKey, True, True)
                                Calibrations(i).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = Calibrations(i).Device_selezionato_fullPathDeviceName
                            Else
                                Dim forceRead As Boolean = False
                                If Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(Calibrations(i).Device_selezionato_DeviceKey) Then
                                    ' A read is forced only when the cached address reports not
                                    ' OK; an address that reports OK is queried again without
                                    ' forcing.
                                    If Not Calibrations(i).ECTCommObj.DevIDVAR(Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress.IsOK() Then
                                        forceRead = True
                                    End If
                                End If
                                ' While the server is not accessible, the cached address is left
                                ' untouched. UpdateOnlineStatus resets every address of
                                ' calibration windows when it finds the session online but the
                                ' server unreachable.
                                If LastServerAccessible Then
                                    If Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(Calibrations(i).Device_selezionato_DeviceKey) Then
                                        Calibrations(i).ECTCommObj.DevIDVAR(Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress = Calibrations(i).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, Calibrations(i).Device_selezionato_DeviceKey, True, forceRead)
                                    End If
                                End If
                            End If
                            ' Runs for every type 1 window with a registered key, whichever branch
                            ' was taken above.
                            CalibrationEditors(i).EvidenziaComunicazioneInInfoBar_finestra()
                        End If
                    End If
                Else
                    CalibrationEditors(i).EvidenziaComunicazioneInInfoBar_finestra()
                End If
            End If
        Next
    End Sub


#End Region


#Region " Start Fucntions "

    ''' <summary>
    ''' Creates and shows a new editor window and returns its slot index, or -1 when every slot is
    ''' already loaded. Reference windows (ReferenceCalibrationType True) get no host control and
    ''' are never added to a form container.
    ''' </summary>
    Function OpenCalibrationWindow(ByVal BasicCalibrationContstants As Integer, ByVal Requested_Calibration_Category As LandaVik.LorneNex.SoftwareCategory, ByVal ReferenceCalibrationType As Boolean) As Integer
        Dim retValue As Integer = -1
        Dim SC5xOptions As String = ""
        Dim i As Integer
        Dim IndiceBuonoTrovato As Boolean = False

        ' An online session is switched offline before any new window is created.
        If CalibrationSession.IsOnline Then
            CalibrationFlags.SetOnline(False)
        End If

        IndiceBuonoTrovato = False

        ' This loop only checks that a free slot exists. InitializeNextForm claims the slot later
        ' by repeating the same scan, so it picks this same first free index.
        For i = 0 To CShort(UBound(Calibrations))
            If Not (Calibrations(i).FormLoaded) Then
                IndiceBuonoTrovato = True
                Exit For
            End If
        Next

        If Not (IndiceBuonoTrovato) Then

            Return retValue
        End If


#Region " MAIN StartupCode "

        'disabilita toolstripbutton comunicazione......
        My.Forms.MainForm.Start1.SelectionLayout.Visible = False

        ' Reference windows skip the window lock call here and, a few lines below, skip
        ' GetCalibrationHostControl, so their editor is built with a Nothing panel.
        If ReferenceCalibrationType = False Then
            'Enable lock menu of WINMDI
            My.Forms.MainForm.WindowLocks()     ' abilita normalmente le finestre!
        End If

        'indice progressivo oggetto window
        Dim iWindow As Integer

        'cerca indice libero
        iWindow = InitializeNextForm()

        ' The new slot is already marked loaded at this point, so CountNonReferenceWindows, called
        ' by GetCalibrationHostControl, includes the window being opened.
        Calibrations(iWindow).ReferenceCalibrationType = ReferenceCalibrationType
        Calibrations(iWindow).richiesta_esplicita_di_caricamento = True

        'Predisposizione del modello delle mappe - START - 12.05.2011
        Dim curWindowPanel As Control = Nothing
        If ReferenceCalibrationType = False Then
            curWindowPanel = GetCalibrationHostControl()
        End If
        'Predisposizione del modello delle mappe - END - 12.05.2011

        ' crea nuova finestra di calibrazione
        CalibrationEditors(iWindow) = New CalibC(iWindow, curWindowPanel)
        ' This handler lets the editor request its own reference calibration.
        ' OnLoadReferenceCalibrationRequested then calls back into this function with
        ' ReferenceCalibrationType True.
        AddHandler CalibrationEditors(iWindow).LoadReferenceCalibrationEvent, AddressOf OnLoadReferenceCalibrationRequested

        CalibrationEditors(iWindow).Visible = False

        Calibrations(iWindow).NomeInCalibrazione = ""

        'Predisposizione del modello delle mappe - START - 12.05.2011
        If ReferenceCalibrationType = False Then
            'aggiunge la finestra alla collectione delle finestre aperte nella tab calibrazione
            curWindowPanel.Controls.Add(CalibrationEditors(iWindow))
            ' The editor was appended just above, so the last item in Controls is that editor;
            ' Fill docking makes it occupy the whole panel or tab page.
            CType(curWindowPanel.Controls.Item((curWindowPanel.Controls.Count - 1)), Control).Dock = DockStyle.Fill
        End If
        'Predisposizione del modello delle mappe - END - 12.05.2011

        'configura toolstripbuttons di comunicazione
        CalibrationEditors(iWindow).ConfiguraBarra()


        Calibrations(iWindow).Requested_Calibration_Category_assignment = Requested_Calibration_Category

        Calibrations(iWindow).default_Calibration_Category = Requested_Calibration_Category

        ' The reload menu is enabled only when the workspace holds at least one recent entry of
        ' the requested category.
        CalibrationEditors(iWindow).Reloadmenu.Enabled = WorkspaceState.CountRecentByCategory(Requested_Calibration_Category) > 0


        'inizializza flag caricamento completa dati nella finestra
        Calibrations(iWindow).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False

        'inizializza flag resize prima volta finestra
        Calibrations(iWindow).FormWineditorPrimoResize = True

        Calibrations(iWindow).GiaLettaTutta = False


        Dim CONFIG_XML_DB_ClassObj As ECTDbClassLibrary.JalvaNo = DeviceXmlStore
        Dim deviceManagementObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = DeviceManagement
        Dim alteramento_device As LandaVik.LorneNex.AlterDeviceEnum = AlterDeviceMode
        Dim nome_elemento_principale As String = DeviceUtilities.DeviceEditorElement
        Dim nome_gruppo_parametri_in_elmeento_principale As String
        Dim nome_parametro_da_caricare As String
        Dim retIsFileXmlCorrect As Boolean
        retIsFileXmlCorrect = False
        Dim ret As String = "0"
        Dim resMapNameVisible As Integer

        '<<legge e applica settaggi di visualizzazione map name, map info e group tree
        nome_elemento_principale = DeviceUtilities.DeviceEditorElement
        nome_gruppo_parametri_in_elmeento_principale = "Editor"
        nome_parametro_da_caricare = "MapNameVisible"

        retIsFileXmlCorrect = False

        ' Reads one named value from the Editor group of the device editor element. The string
        ' result goes through Val, so text Val cannot read as a number counts as 0.
        ret = CONFIG_XML_DB_ClassObj.Carica_SingoloSettaggio(deviceManagementObj,
                                                             alteramento_device,
                                                             nome_elemento_principale,
                                                             nome_gruppo_parametri_in_elmeento_principale,
                                                             nome_parametro_da_caricare,
                                                             retIsFileXmlCorrect)

        resMapNameVisible = Val(ret)

        ' 0 hides the map name and any other number shows it; a stored "1", for example, gives Val
        ' 1 and MapNameVisible True.
        If resMapNameVisible = 0 Then
            Calibrations(iWindow).MapNameVisible = False
        Else
            Calibrations(iWindow).MapNameVisible = True

        End If

        ' The same lookup is repeated for MapInfoVisible and then GroupsVisible, reusing
        ' resMapNameVisible for each result with the same zero-means-hidden rule.
        CONFIG_XML_DB_ClassObj = DeviceXmlStore
        deviceManagementObj = DeviceManagement
        alteramento_device = AlterDeviceMode
        nome_elemento_principale = DeviceUtilities.DeviceEditorElement
        nome_gruppo_parametri_in_elmeento_principale = "Editor"
        nome_parametro_da_caricare = "MapInfoVisible"

        retIsFileXmlCorrect = False

        ret = CONFIG_XML_DB_ClassObj.Carica_SingoloSettaggio(deviceManagementObj,
                                                             alteramento_device,
                                                             nome_elemento_principale,
                                                             nome_gruppo_parametri_in_elmeento_principale,
                                                             nome_parametro_da_caricare,
                                                             retIsFileXmlCorrect)

        resMapNameVisible = Val(ret)

        If resMapNameVisible = 0 Then
            Calibrations(iWindow).MapInfoVisible = False
        Else
            Calibrations(iWindow).MapInfoVisible = True

        End If

        CONFIG_XML_DB_ClassObj = DeviceXmlStore
        deviceManagementObj = DeviceManagement
        alteramento_device = AlterDeviceMode
        nome_elemento_principale = DeviceUtilities.DeviceEditorElement
        nome_gruppo_parametri_in_elmeento_principale = "Editor"
        nome_parametro_da_caricare = "GroupsVisible"

        retIsFileXmlCorrect = False

        ret = CONFIG_XML_DB_ClassObj.Carica_SingoloSettaggio(deviceManagementObj,
                                                             alteramento_device,
                                                             nome_elemento_principale,
                                                             nome_gruppo_parametri_in_elmeento_principale,
                                                             nome_parametro_da_caricare,
                                                             retIsFileXmlCorrect)

        resMapNameVisible = Val(ret)

        If resMapNameVisible = 0 Then
            Calibrations(iWindow).GroupsVisible = False
        Else
            Calibrations(iWindow).GroupsVisible = True

        End If

        Calibrations(iWindow).finestra_confronto = -1 ' disabilitata


        'disabilita finestra fake
        CalibrationEditors(iWindow).Visible = False


        Dim titolo_finestra As String = ""

        'set winedit variables
        MenuLocalizer.UpdateMainMenuState()
        ' Menus are localized for this slot after the main menu state is updated and before the
        ' calibration menus are refreshed.
        MenuLocalizer.LocalizeCalibrationMenus(iWindow)
        MenuLocalizer.UpdateCalibrationMenus()
        Calibrations(iWindow).FormWineditorPrimoResize = True
        Calibrations(iWindow).StatoDatiModificati = False
        ' TabelType 0 is the value UpdateOnlineStatus treats as no calibration defined. Until it
        ' becomes 1, RefreshStaticTables only refreshes this window's info bar.
        Calibrations(iWindow).BasicCalibrationInfo.TabelType = 0
        Calibrations(iWindow).device_selezionato_nomeELF = ""
        Calibrations(iWindow).device_selezionato_descrizione_IDSymbol = ""
        Calibrations(iWindow).MEMO_indice_oggetto_modificato = 0

        ' These view resets run while the editor is hidden; it is shown again immediately after
        ' them.
        CalibrationManager.ResetCalibrationView(iWindow)
        CalibrationManager.ApplyCustomFonts(iWindow)
        CalibrationGridModule.SetArrayCalibrationView(iWindow, False)
        CalibrationGridModule.ResetInputFields(iWindow)



        'abilita finestra fake
        CalibrationEditors(iWindow).Visible = True



        ' Only these four categories set the status strip label; any other category leaves its
        ' text as the editor created it.
        Select Case Calibrations(iWindow).default_Calibration_Category

            Case LandaVik.LorneNex.SoftwareCategory.Calibration
                CalibrationEditors(iWindow).InfoStatusStrip_CalibrationType.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_MAIN", Nothing)


            Case LandaVik.LorneNex.SoftwareCategory.ECT_LEARN
                CalibrationEditors(iWindow).InfoStatusStrip_CalibrationType.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_LEARN", Nothing)

            Case LandaVik.LorneNex.SoftwareCategory.DeviceSetup
                CalibrationEditors(iWindow).InfoStatusStrip_CalibrationType.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_SETUP", Nothing)

            Case LandaVik.LorneNex.SoftwareCategory.Custom
                CalibrationEditors(iWindow).InfoStatusStrip_CalibrationType.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_CUSTOM", Nothing)

        End Select


        CalibrationEditors(iWindow).InfoStatusStrip_ReferenceCalibrationLabel.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "REFERENCE_LASTCONFIRMEDSTEP", Nothing)

        CalibrationEditors(iWindow).MainNavigationPane.Items("ButtonItemDevice").Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "NAVIGATIONPANEBUTTON_DEVICE", Nothing)
        CalibrationEditors(iWindow).MainNavigationPane.Items("ButtonItemData").Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "NAVIGATIONPANEBUTTON_DATA", Nothing)


        'rem compeltamete caricata
        Calibrations(iWindow).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True


        ' The slot index is stored as the result, and the explicit-load request flag is cleared
        ' only after the complete-load flag has been set.
        retValue = iWindow
        Calibrations(iWindow).richiesta_esplicita_di_caricamento = False

        Call CalibrationCommands.AdjustMinimumWidth()

        'effettua resize nuova finestra
        For iWindow_working As Integer = 0 To UBound(Calibrations)
            If Calibrations(iWindow_working).FormLoaded Then
                CalibrationGridModule.SetArrayCalibrationView(iWindow_working, CalibrationGridModule.IsVectorFlagSet(iWindow_working))
            End If
        Next
#End Region


#Region " navigation pane "


        ' The splitter handler is attached after the editor is built and shown; checking
        ' ButtonItemData makes the data pane the starting selection.
        AddHandler CalibrationEditors(iWindow).MainSplitContainer1.SplitterMoved, AddressOf CalibrationEditors(iWindow).OnMainSplitterMoved


        CType(CalibrationEditors(iWindow).MainNavigationPane.Items("ButtonItemData"), DevComponents.DotNetBar.ButtonItem).Checked = True
#End Region

        Return retValue
    End Function

    ''' <summary>
    ''' Counts loaded windows that are not reference windows. When GetCalibrationHostControl calls
    ''' this during an open, the new window is already counted, so a result of 1 means it is the
    ''' only one.
    ''' </summary>
    Function CountNonReferenceWindows() As Integer
        Dim retValue As Integer = 0

        For i As Integer = 0 To UBound(Calibrations)
            If Not (Calibrations(i).ReferenceCalibrationType) Then

                If Calibrations(i).FormLoaded Then
                    retValue += 1
                End If
            End If
        Next
        Return retValue
    End Function

    ''' <summary>
    ''' Writes the three visibility flags of one window under the same Editor group and names that
    ''' OpenCalibrationWindow reads back. Each flag is turned into a number by BoolToInt01 and then
    ''' into text; on the next open, Val reads 0 as hidden and any other number as shown.
    ''' </summary>
    Sub SaveMapVisibilitySettings(ByVal iWindow As Integer)
        Dim CONFIG_XML_DB_ClassObj As ECTDbClassLibrary.JalvaNo = DeviceXmlStore
        Dim deviceManagementObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = DeviceManagement
        Dim alteramento_device As LandaVik.LorneNex.AlterDeviceEnum = AlterDeviceMode
        Dim nome_elemento_principale As String = DeviceUtilities.DeviceEditorElement
        Dim nome_gruppo_parametri_in_elmeento_principale As String
        Dim nome_parametro_da_caricare As String
        Dim valore_parametro As String
        Dim retIsFileXmlCorrect As Boolean

        nome_elemento_principale = DeviceUtilities.DeviceEditorElement
        nome_gruppo_parametri_in_elmeento_principale = "Editor"
        nome_parametro_da_caricare = "MapNameVisible"
        valore_parametro = CStr(BoolToInt01(Calibrations(iWindow).MapNameVisible))
        retIsFileXmlCorrect = False
        ' The validity flag and the return value of the save are not checked afterwards, so a
        ' failed write leaves the in-memory flags as they are.
        CONFIG_XML_DB_ClassObj.Salva_Settaggi(deviceManagementObj,
                                                   alteramento_device,
                                                   nome_elemento_principale,
                                                   nome_gruppo_parametri_in_elmeento_principale,
                                                   nome_parametro_da_caricare,
                                                   valore_parametro,
                                                   retIsFileXmlCorrect,
                                                   False)

        CONFIG_XML_DB_ClassObj = DeviceXmlStore
        deviceManagementObj = DeviceManagement
        alteramento_device = AlterDeviceMode
        nome_elemento_principale = DeviceUtilities.DeviceEditorElement
        nome_gruppo_parametri_in_elmeento_principale = "Editor"
        nome_parametro_da_caricare = "MapInfoVisible"
        valore_parametro = CStr(BoolToInt01(Calibrations(iWindow).MapInfoVisible))
        retIsFileXmlCorrect = False
        CONFIG_XML_DB_ClassObj.Salva_Settaggi(deviceManagementObj,
                                                   alteramento_device,
                                                   nome_elemento_principale,
                                                   nome_gruppo_parametri_in_elmeento_principale,
                                                   nome_parametro_da_caricare,
                                                   valore_parametro,
                                                   retIsFileXmlCorrect,
                                                   False)

        CONFIG_XML_DB_ClassObj = DeviceXmlStore
        deviceManagementObj = DeviceManagement
        alteramento_device = AlterDeviceMode
        nome_elemento_principale = DeviceUtilities.DeviceEditorElement
        nome_gruppo_parametri_in_elmeento_principale = "Editor"
        nome_parametro_da_caricare = "GroupsVisible"
        valore_parametro = CStr(BoolToInt01(Calibrations(iWindow).GroupsVisible))
        retIsFileXmlCorrect = False
        CONFIG_XML_DB_ClassObj.Salva_Settaggi(deviceManagementObj,
                                                 alteramento_device,
                                                 nome_elemento_principale,
                                                 nome_gruppo_parametri_in_elmeento_principale,
                                                 nome_parametro_da_caricare,
                                                 valore_parametro,
                                                 retIsFileXmlCorrect,
                                                 False)
    End Sub

#End Region


    ''' <summary>
    ''' Update the on line status roter in mdi up bar.
    ''' </summary>
    Sub UpdateOnlineStatus(ByRef curstatus As Integer)

        Dim StrMessage As String = ""
        Dim MDI_ONLINE_Mode As Integer
        Dim curServerOnline As Boolean

        ' Server accessibility is taken from the window that FindCommunicatingForm returns. With
        ' no such window (-1), the status icon is hidden and the server counts as accessible, so
        ' an online status shows as plain online.
        Dim curWindowIndex As Integer = CalibrationHelpers.FindCommunicatingForm()
        If curWindowIndex > -1 Then
            curServerOnline = Calibrations(curWindowIndex).ECTCommObj.SCO_ServerIsAccessible()
            My.Forms.MainForm.Line.Visible = True
        Else
            My.Forms.MainForm.Line.Visible = False
            curServerOnline = True
        End If

        ' Nothing is redrawn when both inputs match the previous call. The cached values are
        ' updated only at the end, after the icon and tooltip have been set.
        If LastOnlineStatus = curstatus And LastServerAccessible = curServerOnline Then
            Exit Sub
        End If

        ' Maps the status code to an icon mode: 1 gives 1, or 4 when the server is unreachable; 2
        ' gives 2; and 4 gives 3. Any other code leaves the mode at 0, which GetStatusImage draws
        ' as yellow, and leaves the tooltip text at its initial value.
        Select Case curstatus
            Case 1 ' ONLINE
                If curServerOnline Then
                    MDI_ONLINE_Mode = 1
                Else
                    ' Example: status 1 with the server unreachable gives mode 4, so the lock
                    ' image is shown while the tooltip still carries the online text. Every loaded
                    ' window with TabelType 1 also has the static table start address of each of
                    ' its devices reset.
                    MDI_ONLINE_Mode = 4 'forced offline due to remote server

                    For i As Integer = 0 To CShort(UBound(Calibrations))

                        If Calibrations(i).FormLoaded Then

                            Select Case Calibrations(i).BasicCalibrationInfo.TabelType
                                Case 0 ' nessuna calibrazione definita per questa finestra
                                Case 1 'Calibrazione

                                    For Each kvp_DeviceKeyFromDevID As KeyValuePair(Of String, GallaNor.DeviceMapClass) In Calibrations(i).ECTCommObj.DevIDVAR
                                        kvp_DeviceKeyFromDevID.Value.StaticTableStartAddress.Initialize()
                                    Next

                                Case 2 'confronto

                                Case Else


                            End Select


                        End If

                    Next

                End If
                StrMessage = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_ONLINE", Nothing)
            Case 2 ' HANDSHAKE
                MDI_ONLINE_Mode = 2
                StrMessage = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_HANDSHAKE", Nothing)
            Case 4 ' OFFLINE
                MDI_ONLINE_Mode = 3
                StrMessage = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_OFFLINE", Nothing)
        End Select

        My.Forms.MainForm.Line.Image = GetStatusImage(MDI_ONLINE_Mode)
        My.Forms.MainForm.Line.Tooltip = StrMessage

        LastOnlineStatus = curstatus
        LastServerAccessible = curServerOnline

    End Sub

    ''' <summary>
    ''' Modes 1, 2 and 3 pick the green, yellow and red resources; mode 4 picks the lock image; any
    ''' other value falls back to the yellow image.
    ''' </summary>
    Function GetStatusImage(ByVal colore_selected_integer As Integer) As System.Drawing.Image
        Dim retIMG As System.Drawing.Image
        Select Case colore_selected_integer
            Case 2 ' handshake
                retIMG = My.Resources.semaforogiallo16x16
            Case 1 ' online
                retIMG = My.Resources.semaforoverde16x16
            Case 3 ' offline
                retIMG = My.Resources.semafororosso16x16
            Case 4 ' offline frozen
                retIMG = My.Resources.orangelock

            Case Else
                retIMG = My.Resources.semaforogiallo16x16
        End Select

        Return retIMG
    End Function


    ''' <summary>
    ''' A blank device name means not ready. Devices that are not ELF-oriented are always ready, and
    ''' ELF-oriented ones only once their descriptors are validated. The device name is used as a
    ''' DevIDVAR key here without the ContainsKey check that RefreshStaticTables performs.
    ''' </summary>
    Function IsDeviceDescriptorReady(ByVal window_index As Integer) As Boolean
        Dim retValue As Boolean = False
        If StringaNonNull(Calibrations(window_index).BasicCalibrationInfo.Devicename) <> "" Then
            If Calibrations(window_index).ECTCommObj.DevIDVAR(Calibrations(window_index).BasicCalibrationInfo.Devicename).ElfOriented Then
                retValue = Calibrations(window_index).ECTCommObj.DevIDVAR(Calibrations(window_index).BasicCalibrationInfo.Devicename).DescriptorsAreValidated
            Else
                retValue = True
            End If
        Else
            retValue = False
        End If
        Return retValue
    End Function


    ''' <summary>
    ''' With one non-reference window, returns splitter Panel1 with Panel2 collapsed, or tab page 0
    ''' after removing a second tab if one exists. With more, returns Panel2, or tab page 1 after
    ''' adding it when only one tab exists, so a third window shares the second host.
    ''' </summary>
    Function GetCalibrationHostControl() As Control
        Dim retCalibWinCtrl As Control

        If CountNonReferenceWindows() = 1 Then

            If LayoutMode = 0 Then
                'VERTICALE

                My.Forms.MainForm.CalibTab.Visible = False
                retCalibWinCtrl = My.Forms.MainForm.CalibSplitter.Panel1
                My.Forms.MainForm.CalibSplitter.Panel1Collapsed = False
                My.Forms.MainForm.CalibSplitter.Panel2Collapsed = True
                My.Forms.MainForm.CalibSplitter.Visible = True
            Else
                'ORIZZONTALE

                My.Forms.MainForm.CalibSplitter.Visible = False

                If My.Forms.MainForm.CalibTab.TabPages.Count = 2 Then
                    My.Forms.MainForm.CalibTab.TabPages.RemoveAt(1)
                End If

                retCalibWinCtrl = CType(My.Forms.MainForm.CalibTab.TabPages(0), Control)

                My.Forms.MainForm.CalibTab.SelectedTab = My.Forms.MainForm.CalibTab.TabPages(0)

                My.Forms.MainForm.CalibTab.Visible = True

            End If

        Else

            If LayoutMode = 0 Then
                'VERTICALE

                My.Forms.MainForm.CalibTab.Visible = False
                retCalibWinCtrl = My.Forms.MainForm.CalibSplitter.Panel2
                My.Forms.MainForm.CalibSplitter.Panel1Collapsed = False
                My.Forms.MainForm.CalibSplitter.Panel2Collapsed = False

                If My.Forms.MainForm.WindowState <> FormWindowState.Minimized Then
                    ' The splitter is centred: with a width of 800 and a splitter width of 4, the
                    ' distance becomes 400 + 2 = 402. This is skipped while the main form is
                    ' minimized.
                    My.Forms.MainForm.CalibSplitter.SplitterDistance = CInt(((My.Forms.MainForm.CalibSplitter.Width / 2) + (My.Forms.MainForm.CalibSplitter.SplitterWidth / 2)))
                End If
                My.Forms.MainForm.CalibSplitter.Visible = True
            Else
                'ORIZZONTALE

                My.Forms.MainForm.CalibSplitter.Visible = False

                If My.Forms.MainForm.CalibTab.TabPages.Count = 1 Then
                    My.Forms.MainForm.CalibTab.TabPages.Add(New TabPage)
                End If


                retCalibWinCtrl = CType(My.Forms.MainForm.CalibTab.TabPages(1), Control)

                My.Forms.MainForm.CalibTab.SelectedTab = My.Forms.MainForm.CalibTab.TabPages(1)

                My.Forms.MainForm.CalibTab.Visible = True

            End If

        End If

        Return retCalibWinCtrl
    End Function


    ''' <summary>
    ''' Sets the navigation pane 5 pixels narrower than the space available to it: the full split
    ''' container width when Panel2 is collapsed, otherwise the splitter distance. For example, a
    ''' distance of 300 gives a width of 295. A minimized main form, a negative index, or a missing
    ''' editor or split container leaves the width unchanged.
    ''' </summary>
    Sub ResizeNavigationPane(ByVal iToJump As Integer)
        If My.Forms.MainForm.WindowState <> FormWindowState.Minimized Then
            If iToJump >= 0 Then
                If Not (CalibrationEditors(iToJump) Is Nothing) Then
                    If Not (CalibrationEditors(iToJump).MainSplitContainer1 Is Nothing) Then
                        If CalibrationEditors(iToJump).MainSplitContainer1.Panel2Collapsed Then
                            CalibrationEditors(iToJump).MainNavigationPane.Width = (CalibrationEditors(iToJump).MainSplitContainer1.Width - 5)
                        Else
                            CalibrationEditors(iToJump).MainNavigationPane.Width = (CalibrationEditors(iToJump).MainSplitContainer1.SplitterDistance - 5)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the first root node, if the tree has any, then tries to give the tree focus. Any
    ''' exception is only passed to SuperDebugPrint, so a failure here does not reach the caller.
    ''' </summary>
    Sub ResetDeviceTree(ByVal iWindow As Integer)
        Try
            If CalibrationEditors(iWindow).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                CalibrationEditors(iWindow).ElencoGruppiEOggettiTreeDEV.SelectedNode = CalibrationEditors(iWindow).ElencoGruppiEOggettiTreeDEV.Nodes(0)
            End If

            With CalibrationEditors(iWindow)
                FocusUtilities.TryFocusAdvTree(.ElencoGruppiEOggettiTreeDEV)
            End With


        Catch ex As Exception
            SuperDebugPrint(ex.Message)

        End Try


    End Sub
    ''' <summary>
    ''' Opens a reference window for the requesting window's category and copies that window's
    ''' device path, descriptor, symbol description, table type and memory map index into it, then
    ''' reopens the calibration there. On success the requesting window records the new slot and
    ''' swaps its load and unload menu states; otherwise it is marked as having no reference loaded.
    ''' In both cases the device tree, menus and reference label are refreshed.
    ''' </summary>
    Sub OnLoadReferenceCalibrationRequested(ByVal iWindow As Integer)
        ' load the current device's  reference calibration 
        Dim Res_str As String = ""
        Dim new_editor_window_idx As Integer
        ' Each category passes its own constant as the first argument together with the True
        ' reference flag.
        Select Case Calibrations(iWindow).Requested_Calibration_Category
            Case LandaVik.LorneNex.SoftwareCategory.Calibration
                new_editor_window_idx = OpenCalibrationWindow(400601, LandaVik.LorneNex.SoftwareCategory.Calibration, True)
            Case LandaVik.LorneNex.SoftwareCategory.DeviceSetup
                new_editor_window_idx = OpenCalibrationWindow(400602, LandaVik.LorneNex.SoftwareCategory.DeviceSetup, True)
            Case LandaVik.LorneNex.SoftwareCategory.ECT_LEARN
                new_editor_window_idx = OpenCalibrationWindow(400603, LandaVik.LorneNex.SoftwareCategory.ECT_LEARN, True)
            Case LandaVik.LorneNex.SoftwareCategory.Custom
                new_editor_window_idx = OpenCalibrationWindow(400604, LandaVik.LorneNex.SoftwareCategory.Custom, True)

        End Select

        ' A -1 result means every slot was already loaded; the handler then stops without touching
        ' either window.
        If new_editor_window_idx < 0 Then
            Exit Sub
        End If

        Calibrations(new_editor_window_idx).Device_della_calibrazione_fullPathDeviceName = Calibrations(iWindow).Device_selezionato_fullPathDeviceName
        Calibrations(new_editor_window_idx).descriptorName = Calibrations(iWindow).descriptorName
        Calibrations(new_editor_window_idx).Requested_Calibration_Category_assignment = Calibrations(iWindow).Requested_Calibration_Category

        Calibrations(new_editor_window_idx).device_selezionato_descrizione_IDSymbol = Calibrations(iWindow).device_selezionato_descrizione_IDSymbol

        Calibrations(new_editor_window_idx).BasicCalibrationInfo.TabelType = Calibrations(iWindow).BasicCalibrationInfo.TabelType
        Calibrations(new_editor_window_idx).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = Calibrations(iWindow).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex
        ' The selected-device path is copied as well as the calibration device path, and both come
        ' from the requesting window's selected device.
        Calibrations(new_editor_window_idx).Device_selezionato_fullPathDeviceName = Calibrations(iWindow).Device_selezionato_fullPathDeviceName


        ' The reference window reads its calibration from the fields copied above, so those
        ' assignments must come before this call.
        If CalibrationGridModule.ReopenCalibration(new_editor_window_idx, False) Then
            Calibrations(iWindow).ReferenceCalibrationIndex = new_editor_window_idx
            Calibrations(iWindow).ReferenceCalibrationLoaded = True
            CalibrationEditors(iWindow).loadreferencecalibrationmenu.Enabled = False
            CalibrationEditors(iWindow).unloadreferencecalibrationmenu.Enabled = True

        Else
            Calibrations(iWindow).ReferenceCalibrationLoaded = False
            CalibrationEditors(iWindow).loadreferencecalibrationmenu.Enabled = True
            CalibrationEditors(iWindow).unloadreferencecalibrationmenu.Enabled = False
        End If


        ' These refreshes run whether or not the reopen succeeded, so the tree and menus always
        ' match the final ReferenceCalibrationLoaded value.
        ComparisonModule.RefreshDeviceTree(iWindow)
        ComparisonModule.RefreshCalibrationMenus(False)
        MenuLocalizer.UpdateReferenceCalibrationLabel(iWindow)

    End Sub


End Module
End Namespace
