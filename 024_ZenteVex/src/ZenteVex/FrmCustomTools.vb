' Lists devices from the shared device table in a grid and, for the selected device, lists the
' tools found in a Tools folder next to that device's file. Load2 fills the grid through
' ImpostaFrmCustomTools, which restores the saved selection and calls
' AggiornaSettaggiDevicefrmCustomTools. That method narrows the selection to one row and calls
' AggiornaCustomTools, which rebuilds the tool list. STR_ToolsFullPath is set while scanning and
' read by the Execute click handler to build the program path. The grid's Enabled flag doubles as
' a guard, so selection changes made by code do not start another refresh; ChiusuraControllo saves
' the selected device, stops the timer and raises CloseMe.
Imports System.IO
Imports GallaNor
Imports IxneLor.FormAndControlModule
Imports UiHelpers
Imports MenuData
Imports AppSession
Imports DeviceGridHelpers
Imports DeviceTools
Imports EcuInterfaceControl
Imports MainMenuMessaging
Imports EctClientSupport
Namespace ZenteVex
''' <summary>
''' Controllo utente che elenca i device e i tool personalizzati disponibili per il device selezionato.
''' </summary>
Public Class FrmCustomTools
    ''' <summary>
    ''' Rappresenta l'evento del CloseMe , una chiusura del controllo 
    ''' </summary>
    Public Event CloseMe()


    ''' <summary>
    ''' After AggiornaCustomTools this is empty when there is no Tools folder or it has no
    ''' subfolder. It is the device file's folder when a tool was listed. It is still the Tools
    ''' folder itself when subfolders exist but none holds a matching program, and then the Execute
    ''' button stays disabled.
    ''' </summary>
    Dim STR_ToolsFullPath As String = ""

    ''' <summary>
    ''' Key used together with "Device" to clear, save and restore the selected device for this
    ''' page.
    ''' </summary>
    Dim StrMenu As String

    ''' <summary>
    ''' Only when this is True, consistency checks are enabled and no session is active does the
    ''' timer show and update the first status item; otherwise it hides it.
    ''' </summary>
    Dim ShowError As Boolean

    ''' <summary>
    ''' Carica l'interfaccia e i dati 
    ''' </summary>
    ''' <param name="id_menu">id_menu</param>
    Public Sub Load2(ByVal id_menu As String)
        ' StrMenu must be set before the grid is filled, because ImpostaFrmCustomTools restores
        ' the saved row under this key.
        StrMenu = AppUtilities.ConvertMenuNameToPage(id_menu)
        ' The grid is filled before the language load, and the Boolean result (True when no device
        ' was listed) is ignored here.
        ImpostaFrmCustomTools()
        'carica la lingua 
        Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Name, False)
        frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)
        ' The timer starts only after the grid is filled and the language is loaded.
        MyTimer.Enabled = True
    End Sub

    Public Sub ChiusuraControllo()
        frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
        ' The stored device is cleared first and saved again only when a row is selected, so
        ' closing with no selection leaves no saved device.
        DeviceGridSelection.ClearDeviceSettings(StrMenu, "Device")

        If (ListaDevice.SelectedRows.Count > 0) Then
            Dim index As Integer = ListaDevice.SelectedRows.Item(0).Index
            Dim DeviceColumnValue As String = ListaDevice.Rows(index).Cells("ValueColumn").Value
            Dim Newnamedevice As String = DeviceSetupModule.DevicesXml.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceColumnValue)

            ' The device index is looked up from the resolved path here, while the Execute handler
            ' reads it from DeviceIndexColumn.
            Dim DeviceIndex As Integer = DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(Newnamedevice)

            Global.Constants.DeviceHelpers.SaveDeviceSettingsFromFile(StrMenu, "Device", Newnamedevice, DeviceIndex)
        End If
        ' Disabling the grid keeps SelectionChanged from starting a refresh while the page closes.
        ListaDevice.Enabled = False

        MyTimer.Enabled = False
        If frmMDI.MainToolStripDev.Enabled = False Then
            frmMDI.MainToolStripDev.Enabled = True
        End If
        ' Raised last, after the selection is saved and the timer is stopped.
        RaiseEvent CloseMe()
    End Sub
    Public Function GetIndiceListaSelezionato(ByRef Lista As System.Windows.Forms.ListBox) As Integer

        ' Se l'ho appena reinizializzata il selectedItem
        ' è minore di 0, e lo devo fare esistere!
        GetIndiceListaSelezionato = Lista.SelectedIndex
        ' Fisso un indice per visualizzare
        ' A meno che non ce ne sia uno fissato
        If (GetIndiceListaSelezionato = -1) AndAlso (Lista.Items.Count > 0) Then
            ' Setting SelectedIndex here raises the list's SelectedIndexChanged event before the
            ' function returns 0; an empty list returns -1 unchanged.
            Lista.SelectedIndex = 0
            GetIndiceListaSelezionato = 0
        End If
    End Function


    Public Sub AggiornaSettaggiDevicefrmCustomTools()
        ' The grid stays disabled for the whole refresh so the selection changes below do not
        ' re-enter through SelectionChanged. It is enabled again on both exits.
        ListaDevice.Enabled = False
        DeviceGridSelection.ClearDeviceSettings(StrMenu, "Device")
        Dim index As Integer
        Dim IndListControl As Integer

        If ListaDevice.SelectedRows.Count <> 0 Then
            If (ListaDevice.SelectedRows.Item(0).Index >= 0) Then
                ListaDevice.SelectedRows.Item(0).Selected = True
            End If
            IndListControl = ListaDevice.SelectedRows.Item(0).Index
        ElseIf (ListaDevice.FirstDisplayedScrollingRowIndex >= 0) Then
            ' With no selected row, the first visible cell is made current so its row becomes the
            ' selection to read.
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells(ListaDevice.FirstDisplayedScrollingColumnIndex)
            ListaDevice.SelectedRows.Item(0).Selected = True
            IndListControl = ListaDevice.SelectedRows.Item(0).Index

        End If


        ' Nothing could be selected, so the tool list is left as it was.
        If ListaDevice.SelectedRows.Count = 0 Then
            ListaDevice.Enabled = True
            Exit Sub
        End If

        ' Only the first entry of SelectedRows stays selected. For example, if SelectedRows holds
        ' rows 5 and 2, IndListControl is 5 and row 2 is deselected.
        For Each row As DataGridViewRow In ListaDevice.SelectedRows
            index = row.Index
            If Not (index = IndListControl) Then
                ListaDevice.Rows(index).Selected = False
            End If

        Next
        AggiornaCustomTools(IndListControl)

        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        ListaDevice.Enabled = True
    End Sub

    ''' <summary>
    ''' aggiorna i tools della lista in base alla selezione;
    ''' </summary>
    ''' <param name="IndListControl">Indice della lista come numero del device --></param>
    Public Sub AggiornaCustomTools(ByVal IndListControl As Integer)
        ' The state is reset first, so every early exit leaves an empty tool list and a disabled
        ' Execute button.
        STR_ToolsFullPath = ""
        ExecuteCommand.Enabled = False
        Tools.Items.Clear()

        Dim DeviceIndex As Integer = ListaDevice.Rows(IndListControl).Cells("DeviceIndexColumn").Value 'device index
        Dim DeviceColumnValue As String = ListaDevice.Rows(IndListControl).Cells("ValueColumn").Value ' Value contain device ID
        Dim Newnamedevice As String = DeviceSetupModule.DevicesXml.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceColumnValue)
        ' The path is written with \; Path.GetDirectoryName splits it at the system's separator only.
        Newnamedevice = Newnamedevice.Replace("\"c, Path.DirectorySeparatorChar)

        ' For example, a device file at C:\Dev\A\a.xml gives C:\Dev\A\Tools.
        STR_ToolsFullPath = Path.GetDirectoryName(Newnamedevice) & "\Tools"
        If Not (Directory.Exists((STR_ToolsFullPath))) Then
            STR_ToolsFullPath = ""

            Exit Sub
        End If
        ' Only the immediate subfolders are scanned, each one as a possible tool.
        Dim DirectoryNames() As String = Directory.GetDirectories(STR_ToolsFullPath)
        If DirectoryNames.Length = 0 Then
            STR_ToolsFullPath = ""
            Exit Sub

        End If
        Dim i As Integer
        For i = 0 To DirectoryNames.Length - 1

            ' A subfolder named Flash counts only if it holds Flash.exe or Flash.exe.lnk. If both
            ' are present, two entries are listed.
            If File.Exists(DirectoryNames(i) & "\" & Path.GetFileName(DirectoryNames(i)) & ".exe") Then
                ' The device folder is stored rather than the Tools folder, because the Execute
                ' handler adds "\Tools\" itself.
                STR_ToolsFullPath = Path.GetDirectoryName(Newnamedevice)
                Tools.Items.Add(Path.GetFileName(DirectoryNames(i)) & ".exe")
            End If
            If File.Exists(DirectoryNames(i) & "\" & Path.GetFileName(DirectoryNames(i)) & ".exe.lnk") Then
                STR_ToolsFullPath = Path.GetDirectoryName(Newnamedevice)
                Tools.Items.Add(Path.GetFileName(DirectoryNames(i)) & ".exe.lnk")
            End If
        Next
        ' Clearing the items above resets the selection to -1, so after each rebuild the first
        ' tool is selected.
        If Tools.Items.Count > 0 AndAlso Tools.SelectedIndex = -1 Then Tools.SelectedIndex = 0
        ExecuteCommand.Enabled = Tools.Items.Count > 0

    End Sub

    Private Sub Comando_executeCommand_Click(sender As Object, e As EventArgs) Handles ExecuteCommand.Click
        ' The stored device is replaced by the selected row's device before launching, using the
        ' path that carries the multi-device id when needed.
        DeviceGridSelection.ClearDeviceSettings(StrMenu, "Device")
        If ListaDevice.SelectedRows.Count > 0 Then
            Dim IndListControl As Integer = ListaDevice.SelectedRows.Item(0).Index
            Dim DeviceIndex As Integer = ListaDevice.Rows(IndListControl).Cells("DeviceIndexColumn").Value
            Dim DeviceColumnValue As String = ListaDevice.Rows(IndListControl).Cells("ValueColumn").Value
            Dim Newnamedevice As String = DeviceSetupModule.DevicesXml.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceColumnValue)

            Dim newnamedev As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, IndListControl)
            Global.Constants.DeviceHelpers.SaveDeviceSettingsFromFile(StrMenu, "Device", newnamedev, DeviceIndex)
            ' Both objects are disposed when the block ends, also after a failed launch, because
            ' the Try catches the exception inside the block.
            Using cd As New ControlDisabling(Me, MyTimer), fsd As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)
                Try
                    ' SelectedItem is set whenever the button is enabled; otherwise ToString
                    ' throws and the Catch shows the message.
                    Dim FILENAME As String = Tools.SelectedItem.ToString
                    Dim FILENAMEWITHOUTEXT As String = ""
                    ' The folder name is recovered from the list entry: "Flash.exe.lnk" becomes
                    ' "Flash.exe" and then "Flash", while "Flash.exe" becomes "Flash".
                    If FILENAME.EndsWith(".exe.lnk") Then
                        FILENAMEWITHOUTEXT = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(FILENAME))

                    Else
                        FILENAMEWITHOUTEXT = Path.GetFileNameWithoutExtension(FILENAME)
                    End If
                    ' A program is started by its path in the system's form (a \ path names no file to start under Mono).
                    ExecProcess((STR_ToolsFullPath & "\Tools\" & FILENAMEWITHOUTEXT & "\" & FILENAME).Replace("\"c, Path.DirectorySeparatorChar), LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(newnamedev), True)

                Catch ex As Exception
                    ' After an error the message is shown and the tool strip is still re-enabled
                    ' below.
                    MessageBox.Show(ex.Message)
                End Try

                frmMDI.MainToolStripDev.Enabled = True
            End Using
            Me.BringToFront()
        End If

    End Sub


    ''' <summary>
    ''' Returns True when no device row was added. In that case the grid stays disabled and no tool
    ''' refresh happens.
    ''' </summary>
    Public Function ImpostaFrmCustomTools() As Boolean
        ImpostaFrmCustomTools = False

        ListaDevice.Enabled = False
        ListaDevice.Columns("ValueColumn").HeaderText = DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing)
        ListaDevice.Columns("ELF").HeaderText = DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ELF_NAME", Nothing)
        ListaDevice.Columns("DeviceDescription").HeaderText = DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing)
        Dim Riga As Integer
        Dim DeviceCounter As Integer = 0
        ' Each table row must have the ID, DeviceName, ELFName, Description and ChildrenCount
        ' columns.
        For Riga = 0 To DeviceSetupModule.DeviceListTable.Rows.Count - 1
            Dim id_device As Integer = DeviceSetupModule.DeviceListTable.Rows(Riga).Item("ID")
            Dim NomeDevice As String = DeviceSetupModule.DeviceListTable.Rows(Riga).Item("DeviceName")
            Dim NomeELF As String = DeviceSetupModule.DeviceListTable.Rows(Riga).Item("ELFName")
            Dim DeviceDescription As String = DeviceSetupModule.DeviceListTable.Rows(Riga).Item("Description")
            Dim ChildrenCount As Integer = DeviceSetupModule.DeviceListTable.Rows(Riga).Item("ChildrenCount")
            ' Devices with no children are listed without an ELF name.
            If ChildrenCount = 0 Then
                DeviceCounter += 1
                ' Rows.Add(1) adds one row and returns its index.
                Dim IndListaDevice As Integer = ListaDevice.Rows.Add(1)
                ListaDevice.Rows(IndListaDevice).Cells("DeviceIndexColumn").Value = id_device

                ListaDevice.Rows(IndListaDevice).Cells("ValueColumn").Value = NomeDevice
                ListaDevice.Rows(IndListaDevice).Cells("DeviceDescription").Value = DeviceDescription
            ElseIf ChildrenCount <= 0 Then 'in codesys vi possono essere casi in cui ChildrenCount run-time sia diverso da quello in caricamento (SB1000 vecchio)
                If DeviceSetupModule.DeviceListTable.Rows(Riga).Item("Main") Then
                    DeviceCounter += 1
                    Dim IndListaDevice As Integer = ListaDevice.Rows.Add(1)
                    ListaDevice.Rows(IndListaDevice).Cells("DeviceIndexColumn").Value = id_device

                    ListaDevice.Rows(IndListaDevice).Cells("ValueColumn").Value = NomeDevice
                    ListaDevice.Rows(IndListaDevice).Cells("ELF").Value = NomeELF
                    ListaDevice.Rows(IndListaDevice).Cells("DeviceDescription").Value = DeviceDescription
                End If
            End If

        Next
        If DeviceCounter = 0 Then
            ImpostaFrmCustomTools = True
        Else

            ' The grid is still disabled here, so restoring the saved row does not start a
            ' refresh; the explicit call below does it once.
            DeviceGridSelection.SelectRowByValue(ListaDevice, StrMenu, "Device")
            CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
            ListaDevice.Enabled = True
            AggiornaSettaggiDevicefrmCustomTools()

        End If

    End Function


    Private Sub MyTimer_Tick(sender As Object, e As EventArgs) Handles MyTimer.Tick
        DeviceGridUtilities.CheckF5Pressed()
        DeviceSetupModule.AdjustBlinkInterval(MyTimer)
        ' The Try blocks swallow any error from reaching the first status item.
        If Info.Items.Count > 0 Then
            If ShowError And DeviceSetupModule.ConsistencyCheckEnabled = 1 And (Not MainMenuMessenger.IsSessionActive) Then
                Try
                    Info.Items(0).Visible = True
                Catch

                End Try

                ' Refreshes the status item for the current device id while it is shown.
                MainFormHelper.UpdateDeviceStatusItem(Info, DeviceSetupModule.CurrentDeviceId)
            Else
                Try
                    Info.Items(0).Visible = False
                Catch
                End Try
            End If
        End If


    End Sub
    Private Sub AggiornaSettaggiDeviceButton(sender As Object, e As EventArgs) Handles ListaDevice.SelectionChanged
        ' This is false while the grid is being filled or refreshed, so selection changes made by
        ' code do not refresh it again. Mono's grid clears its selection while the page is
        ' disposed, which raises this event too.
        If ListaDevice.Enabled = True And Not Disposing Then
            AggiornaSettaggiDevicefrmCustomTools()
            ClientHelpers.ForceFocusDataGridView(ListaDevice)
        End If
    End Sub

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Info.SizingGrip = SizeGripBarAllarmi
        ' RowTemplate affects only rows added later, so the height is set before
        ' ImpostaFrmCustomTools adds any row.
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
    End Sub

    Private Sub listaDevice_Mouseup(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        ' The mouse-up event is passed to the helper OnGridMouseDown.
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)

    End Sub
    Private Sub MenuButton_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles Info.ItemClicked

        ' Only status items with tooltip text start the device scan prompt; items with empty
        ' tooltip text are ignored.
        If e.ClickedItem.ToolTipText <> "" Then
            MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If
    End Sub
    Private Sub ListaDevice_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaDevice.CellContentClick

    End Sub
    Private Sub Tools_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Tools.SelectedIndexChanged

    End Sub
End Class
End Namespace
