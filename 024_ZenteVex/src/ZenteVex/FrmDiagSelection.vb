' Drives a diagnostic output test screen: a tree grid lists devices, a second grid lists the
' actions of one output group (chosen with the INJ, IGN and MFIO buttons) for the selected device,
' and a report grid shows the outcome of a run. Load2 must run first: it fills the device list,
' restores the saved selection and calls SelezioneDevice. SelezioneDevice sets the shared
' ConstantValues.DiagDevicePath and DiagGroupId, which every later definition read and write uses.
' Editing an action cell saves its timing values back to the definition through Salva_record.
' GoCommand runs IniziaTest, which writes timing values and a command to the device, waits, reads
' the status back and reports it through AzioneTest. ChiusuraControllo undoes device writes with
' Reset_ECU_dopo_Diag, saves the selection and raises CloseMe.
Imports VallaLin
Imports ECTDbClassLibrary
Imports GallaNor
Imports ECTDbListClassLibrary
Imports IxneLor.FormAndControlModule
Imports LandaVik
Imports LandaVik.ECTDeviceFunctions
Imports LandaVik.StringModule
Imports GallaNor.TimeModule
Imports GallaNor.EvneZa
Imports AppConstants
Imports AppSession
Imports MenuData
Imports DeviceGridHelpers
Imports UiHelpers
Imports Constants
Imports EcuInterfaceControl
Imports EctClientSupport
Imports MainMenuMessaging
Imports DeviceTools
Imports CalibrationUtilities
Imports AppStartup
Imports DeviceAuthentication

Namespace ZenteVex
Public Class FrmDiagSelection

    ''' <summary>
    ''' LED codes passed to ValoreReport and AzioneTest. ValoreReport stores the code in hidden
    ''' report column 6 and picks the row image and the Semaforo picture from it. extern_noLed (0)
    ''' leaves both untouched, because only codes above it enter the Select Case.
    ''' </summary>
    Public Const extern_noLed As Short = 0
    Public Const extern_LedVerde As Short = 1
    Public Const extern_LedRosso As Short = 2
    Public Const extern_LedArancio As Short = 3
#Region "dichiarazioni"

    ''' <summary>
    ''' Settings page name derived from the menu id in Load2. Carica_settaggi_diag and
    ''' ChiusuraControllo use it as the key under which the selected device is restored and saved.
    ''' </summary>
    Private m_MenuFolder As String

    Private m_GrigliaAttivata As Boolean

    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo, after the device has been reset and the
    ''' selection saved.
    ''' </summary>
    Public Event CloseMe()

    Private m_NodoInChiusura As Boolean
    ''' <summary>
    ''' True when the selected device row has no children (ChildrenCount zero or below). Set by
    ''' SelezioneDevice and read by MyTimer_Tick to decide whether the first status-bar item is
    ''' shown.
    ''' </summary>
    Private m_DeviceFoglia As Boolean
    ''' <summary>
    ''' Indices matching the column order ApriReport builds. Cells 1 to 3 of the first row take the
    ''' on time, off time and repetition count, 4 holds the LED image, 5 the optional result value
    ''' and 6 the numeric LED code.
    ''' </summary>
    Public Const ReportColonna_Scope As Integer = 0
    Public Const ReportColonna_OnTime As Integer = 1
    Public Const ReportColonna_OffTime As Integer = 2
    Public Const ReportColonna_Times As Integer = 3
    Public Const ReportColonna_StatusImage As Integer = 4
    Public Const ReportColonna_Value As Integer = 5
    Public Const ReportColonna_ImageValue As Integer = 6
#End Region

#Region "INIZIALIZZAZIONI"
    ''' <summary>
    ''' The steps run in a fixed order. The device list is filled before the saved selection is
    ''' restored into it. The action grid is rebuilt empty, and the group is set to INJ (1) before
    ''' SelezioneDevice reads DiagGroupId. The timer starts last.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)

        m_MenuFolder = AppUtilities.ConvertMenuNameToPage(id_menu)


        Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)
        My.Forms.frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)


        ' Fills ListaDevice and hides leaf devices that cannot be tested here. The list is
        ' disabled during the fill, so SelectionChanged does not call SelezioneDevice while rows
        ' are loaded.
        AGGIORNA_LISTA_DIR_DIAG()
        ' Every action control starts disabled; SelezioneDevice and AGGIORNA_LISTA_AZIONI enable
        ' only those the selected device supports.
        GoCommand.Enabled = False
        INJ.Enabled = False
        IGN.Enabled = False
        MFIO.Enabled = False
        DActionsGrid.Enabled = False

        ' With no visible device a localized message box is shown, and loading still continues.
        If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Then
            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
        End If


        'Carica i settaggi per i controlli diag
        Carica_settaggi_diag()

        'Carica la lista dei controlli
        DActionsGrid.Columns.Clear()
        ' Headers come from hidden label texts, so they follow the language loaded by
        ' Carico_lingua_form above. The fourth column has no header and is hidden.
        DActionsGrid.Columns.Add("0", _Testo_102.Text)
        DActionsGrid.Columns.Add("1", _Testo_103.Text)
        DActionsGrid.Columns.Add("2", _Testo_104.Text)
        DActionsGrid.Columns.Add("3", "")

        DActionsGrid.Columns(3).Visible = False
        ' Sorting stays off so rows keep their load order: row 0 stays the hidden first row and
        ' each row header keeps matching its action.
        For Each col As DataGridViewColumn In DActionsGrid.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        'evita errore di datagrid non pronto
        DActionsGrid.Rows.Clear()
        ' Row 0 is hidden and row 1 is the first slot for an action, the same layout
        ' AGGIORNA_LISTA_AZIONI rebuilds.
        DActionsGrid.Rows.Add(2)
        DActionsGrid.Rows(0).Visible = False

        ' Cleared so that, until SelezioneDevice picks a leaf device, every definition read in
        ' this control gets an empty path.
        ConstantValues.DiagDevicePath = ""

        ' INJ (group 1) is the default group; SelezioneDevice may move DiagGroupId to the lowest
        ' group the device defines.
        ConstantValues.DiagGroupId = 1
        ConstantValues.DiagGroupText = INJ.Text
        DActionsGrid.TopLeftHeaderCell.Value = INJ.Text

        SelezioneDevice()

        MyTimer.Enabled = True


    End Sub

    ''' <summary>
    ''' Shutdown sequence. The file-system watcher is switched off first, and the device reset runs
    ''' while DiagDevicePath still names the selected device. The saved selection is cleared, then
    ''' rewritten only when a row is selected and at least one row is visible, so closing with
    ''' nothing selected leaves no saved device. The list and timer are disabled before CloseMe, so
    ''' neither SelectionChanged nor a tick reselects a device afterwards.
    ''' </summary>
    Public Sub ChiusuraControllo()
        My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        'controllo la ecu mantenga i valori originali
        Reset_ECU_dopo_Diag()

        DeviceGridSelection.ClearDeviceSettings(m_MenuFolder, "Device")
        Dim indice As Integer, id As Integer
        If ListaDevice.SelectedRows.Count > 0 Then
            indice = ListaDevice.SelectedRows(0).Index
            If indice >= 0 Then
                ' indice is the grid row, while id is that row's DeviceIndexColumn value, an index
                ' into the Devices table. The file path is built from the grid row, and the saved
                ' id from the table index.
                id = CType(ListaDevice.Rows(indice).Cells("DeviceIndexColumn").Value, Integer)
                Dim DeviceFName As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, indice)

                If DeviceHelpers.CountVisibleRows(ListaDevice) > 0 Then
                    DeviceHelpers.SaveDeviceSettingsFromFile(m_MenuFolder, "Device", DeviceFName, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(id))
                End If
            End If
        End If
        ListaDevice.Enabled = False
        MyTimer.Enabled = False
        If My.Forms.frmMDI.MainToolStripDev.Enabled = False Then My.Forms.frmMDI.MainToolStripDev.Enabled = True
        RaiseEvent CloseMe()
    End Sub
    Public Sub Controlla_tempi()
        Dim NomeAzione As String = Trim(DActionsGrid.Rows(ConstantValues.ActionsGridRow).Cells(ConstantValues.ActionsGridColumn).Value)

        Dim numcolonna As Integer
        numcolonna = ConstantValues.ActionsGridColumn
        If numcolonna = ConstantValues.OffTimeBitsColumn Then
            ' evidenzio in giallo il record dove il tempo è corretto

        End If

    End Sub
    ''' <summary>
    ''' Writes the current action row's on time, off time and repetition count back to the device
    ''' definition. The definition row is found by DiagGroupId and the row's command number, so
    ''' callers must save before changing DiagGroupId. Each field is compared as text with the
    ''' stored value and handled only if it differs. Each changed field triggers its own write of
    ''' the whole data set, so three changed fields cause three writes.
    ''' </summary>
    Public Sub Salva_record()
        Dim NumAzione As Integer
        Dim rigaging As Integer
        Dim isLocked As Boolean
        Dim trovato As Boolean

        rigaging = DActionsGrid.CurrentCell.RowIndex
        ' NumAzione is the command number AGGIORNA_LISTA_AZIONI stored in the hidden command
        ' column; it is the key that matches the definition row.
        NumAzione = DActionsGrid.Rows(rigaging).Cells(ConstantValues.CommandColumn).Value
        Dim DSDiagOut As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False

        ' The read takes the path without its multi-device suffix, while ReadDeviceProperties
        ' below gets the full DiagDevicePath.
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DSDiagOut, CleanMultiDeviceSuffix(ConstantValues.DiagDevicePath), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
            Dim deviceKey As String = ""
            Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceKey)

            ' Selects the definition row by group (DiagGroupId) and Command. If nothing matches,
            ' nothing is saved.
            Dim rows() As DataRow = DSDiagOut.Tables("TabDiagOUT").Select("(ID=" & CStr(ConstantValues.DiagGroupId) & ") AND (COMMAND=" & CStr(NumAzione) & ")")
            If rows.Count > 0 Then
                trovato = True
            End If

            If trovato Then
                ' The comparison is textual, so any difference in spelling triggers a save. The
                ' cell is then overwritten with whatever the definition holds. If
                ' RiduciStringaAULong throws, the empty Catch keeps the old stored value and the
                ' entry is reverted in the grid, but the data set is still written.
                If CStr(rows(0).Item("DiagONTimeBits")) <> CStr(DActionsGrid.Rows(rigaging).Cells(ConstantValues.OnTimeBitsColumn).Value) Then
                    Try
                        rows(0).Item("DiagONTimeBits") = CStr(RiduciStringaAULong(DActionsGrid.Rows(rigaging).Cells(ConstantValues.OnTimeBitsColumn).Value))
                    Catch
                    End Try
                    DActionsGrid.Rows(rigaging).Cells(ConstantValues.OnTimeBitsColumn).Value = rows(0).Item("DiagONTimeBits")
                    ' Writes the whole data set to the device index derived from DiagDevicePath,
                    ' passing back the isLocked, encryption and password flags returned by the
                    ' read.
                    DeviceSetupModule.DevicesXml.MyWrite_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DSDiagOut, DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ConstantValues.DiagDevicePath), False, False, "", isLocked, dbIsEncrypted, isPasswordProtected)
                End If

                ' Same compare, convert, refresh and write sequence for the off time.
                If CStr(rows(0).Item("DiagOFFTimeBits")) <> CStr(DActionsGrid.Rows(rigaging).Cells(ConstantValues.OffTimeBitsColumn).Value) Then
                    Try
                        rows(0).Item("DiagOFFTimeBits") = CStr(RiduciStringaAULong(DActionsGrid.Rows(rigaging).Cells(ConstantValues.OffTimeBitsColumn).Value))
                    Catch
                    End Try
                    DActionsGrid.Rows(rigaging).Cells(ConstantValues.OffTimeBitsColumn).Value = rows(0).Item("DiagOFFTimeBits")
                    DeviceSetupModule.DevicesXml.MyWrite_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DSDiagOut, DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ConstantValues.DiagDevicePath), False, False, "", isLocked, dbIsEncrypted, isPasswordProtected)
                End If

                ' Same sequence for the repetition count.
                If CStr(rows(0).Item("DiagTimes")) <> CStr(DActionsGrid.Rows(rigaging).Cells(ConstantValues.TimesColumn).Value) Then
                    Try
                        rows(0).Item("DiagTimes") = CStr(RiduciStringaAULong(DActionsGrid.Rows(rigaging).Cells(ConstantValues.TimesColumn).Value))
                    Catch
                    End Try
                    DActionsGrid.Rows(rigaging).Cells(ConstantValues.TimesColumn).Value = rows(0).Item("DiagTimes")
                    DeviceSetupModule.DevicesXml.MyWrite_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DSDiagOut, DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ConstantValues.DiagDevicePath), False, False, "", isLocked, dbIsEncrypted, isPasswordProtected)
                End If

            End If
        End If
        DSDiagOut.Dispose()

    End Sub
    ''' <summary>
    ''' Rebuilds ReportGrid's columns when ReportVisibile is True; with False it does nothing.
    ''' Column 4 is an image column for the LED. Column 5 stays hidden until ValoreReport receives a
    ''' result index above -1. Column 6 stays hidden and holds the numeric LED code that decides the
    ''' Semaforo picture.
    ''' </summary>
    Public Sub ApriReport(ByVal TitoloString As String, ByVal ReportVisibile As Boolean)
        If ReportVisibile Then

            Titolo.Text = TitoloString

            ReportGrid.Columns.Clear()
            ReportGrid.Columns.Add("0", DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "TXT101", Nothing))
            ReportGrid.Columns.Add("1", DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "TXT102", Nothing))
            ReportGrid.Columns.Add("2", DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "TXT103", Nothing))
            ReportGrid.Columns.Add("3", DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "TXT104", Nothing))
            Dim colonnaSemaforo As New DataGridViewImageColumn
            colonnaSemaforo.Name = "4"
            colonnaSemaforo.HeaderText = ""
            ReportGrid.Columns.Add(colonnaSemaforo)
            Dim index As Integer
            index = ReportGrid.Columns.Add("5", "")
            ReportGrid.Columns(index).Visible = False
            Dim index2 As Integer
            index2 = ReportGrid.Columns.Add("6", DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "", Nothing))
            ReportGrid.Columns(index2).Visible = False
            ReportGrid.Rows.Clear()
            ' A single hidden row. IniziaTest removes it with Rows.Clear right after this call and
            ' also replaces the yellow Semaforo set below.
            ReportGrid.Rows.Add(1)
            ReportGrid.Rows(0).Visible = False

            For Each col As DataGridViewColumn In ReportGrid.Columns
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            Semaforo.Image = My.Resources._16c_semaforogiallo16x16
        End If

    End Sub

    Public Sub AllineaASX(ByVal riga As Integer, ByVal colonna As Integer)

    End Sub
    ''' <summary>
    ''' Puts Contenuto in the header cell of report row Riga, adding one row when the grid has fewer
    ''' than Riga + 1 rows. Rows.Add appends at the end, so callers must pass consecutive indices
    ''' starting at 0; AzioneTest does so through ReportRowCount. Only a newly added row 0 gets
    ''' cells 0 to 3 from the current action row. For example, group text X and command 4 give X (4)
    ''' in cell 0.
    ''' </summary>
    Public Sub VoceReport(ByVal Riga As Integer, ByVal Contenuto As String, ByVal ReportVisibile As Boolean)
        If ReportVisibile Then
            If (ReportGrid.Rows.Count < Riga + 1) Then
                Dim n As Integer
                n = ReportGrid.Rows.Add(1)
                If Riga = 0 Then
                    ReportGrid.Rows(n).Cells(0).Value = ConstantValues.DiagGroupText & " (" & CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(ConstantValues.CommandColumn).Value) & ")"
                    ReportGrid.Rows(n).Cells(1).Value = CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(ConstantValues.OnTimeBitsColumn).Value)
                    ReportGrid.Rows(n).Cells(2).Value = CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(ConstantValues.OffTimeBitsColumn).Value)
                    ReportGrid.Rows(n).Cells(3).Value = CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(ConstantValues.TimesColumn).Value)
                End If
                ' New rows get an empty image, so the LED column shows nothing instead of the
                ' image column's default for an empty value.
                ReportGrid.Rows(n).Cells(4).Value = My.Resources.emptyimage
            End If
            ReportGrid.Rows(Riga).HeaderCell.Value = Contenuto
            AllineaASX(Riga, 0)
        End If


    End Sub
    ''' <summary>
    ''' Fills the result side of report row Riga, adding the row if missing under the same
    ''' consecutive-index rule as VoceReport. A non-blank Testo goes to cell 0 and resets the LED
    ''' image. A DiagResultST above -1 shows column 5 with RisultatoIntero as text. A Led above
    ''' extern_noLed sets the LED image, stores the code in column 6 and updates Semaforo.
    ''' </summary>
    Public Sub ValoreReport(ByVal Riga As Integer, ByVal Testo As String, ByVal Led As Short, ByVal DiagResultST As Integer, ByVal RisultatoIntero As ULong, ByVal DiagResultResString As String, ByVal ReportVisibile As Boolean)
        If ReportVisibile Then


            If (ReportGrid.Rows.Count < Riga + 1) Then
                Dim n As Integer
                n = ReportGrid.Rows.Add(1)

            End If
            ' Controllo che non sia una riga di visualizzazione dati
            If Trim(Testo) <> "" Then
                ReportGrid.Rows(Riga).Cells(0).Value = Testo
                ReportGrid.Rows(Riga).Cells(4).Value = My.Resources.emptyimage
            End If
            If DiagResultST > -1 Then
                ' The header is set on each call, so all rows show the unit text of the latest
                ' result.
                ReportGrid.Columns(5).HeaderText = DiagResultResString
                ReportGrid.Rows(Riga).Cells(5).Value = RisultatoIntero.ToString.Trim
                ReportGrid.Columns(5).Visible = True
            End If
            If Led > extern_noLed Then
                Select Case Led
                    ' Green only turns Semaforo green when every earlier row from 1 to Riga - 1
                    ' also holds the green code; row 0 is not checked. Example: for Riga = 0 or 1
                    ' the loop runs zero times and Semaforo becomes green. For Riga = 3 with row 2
                    ' red, Semaforo keeps its picture.
                    Case extern_LedVerde
                        ReportGrid.Rows(Riga).Cells(4).Value = My.Resources.ledverdeacceso
                        ReportGrid.Rows(Riga).Cells(6).Value = extern_LedVerde
                        'Aggiorno il semaforo
                        Dim Verde As Boolean = True

                        For iz As Integer = 1 To Riga - 1
                            ' CShort of an empty cell gives 0, so a row that never received a LED
                            ' code counts as not green.
                            If CShort(ReportGrid.Rows(iz).Cells(6).Value) <> extern_LedVerde Then
                                Verde = False
                                Exit For
                            End If
                        Next
                        If Verde = True Then
                            Semaforo.Image = My.Resources._16c_semaforoverde16x16
                        End If

                    ' Red always sets Semaforo red, whatever earlier rows hold.
                    Case extern_LedRosso
                        ReportGrid.Rows(Riga).Cells(4).Value = My.Resources.ledrossoacceso
                        ReportGrid.Rows(Riga).Cells(6).Value = extern_LedRosso
                        'Aggiorno il semaforo
                        Semaforo.Image = My.Resources._16c_semafororosso16x16
                    ' The orange code clears the row's text, shows the red LED image in the row
                    ' and sets Semaforo to yellow.
                    Case extern_LedArancio
                        ReportGrid.Rows(Riga).Cells(0).Value = ""
                        ReportGrid.Rows(Riga).Cells(4).Value = My.Resources.ledrossoacceso
                        ReportGrid.Rows(Riga).Cells(6).Value = extern_LedArancio
                        'Aggiorno il semaforo
                        Semaforo.Image = My.Resources._16c_semaforogiallo16x16
                End Select
            End If
        End If


    End Sub
#End Region

#Region "AVVIO TEST"

    ''' <summary>
    ''' Runs one diagnostic action on the device. It resets the report and reads the definition row
    ''' for DiagGroupId and the current row's command. It writes repetitions, off time and on time
    ''' to the device variables named by their static-table indices, then the command value. It
    ''' waits for the computed duration, then reads the status and optional result value into the
    ''' report. A failed address resolution shows a communication message and stops the chain, so
    ''' the command is sent only after all three timing values were written.
    ''' </summary>
    Public Sub IniziaTest()
        Dim deviceid As String = ""

        MyTimer.Enabled = False

        ' ReportRowCount is the number of report rows AzioneTest has filled; resetting it makes
        ' the first result land in row 0.
        ConstantValues.ReportRowCount = 0


        Dim isLocked As Boolean
        Dim trovato As Boolean
        Dim rigaging As Integer
        Dim colonnaging As Integer
        Dim NumAzione As Integer
        Dim NumStato As Integer
        rigaging = DActionsGrid.CurrentCell.RowIndex
        colonnaging = DActionsGrid.CurrentCell.ColumnIndex
        NumAzione = DActionsGrid.Rows(rigaging).Cells(ConstantValues.CommandColumn).Value
        ' NumStato is the action's Output number from the row header; it appears only in the
        ' report title.
        NumStato = DActionsGrid.Rows(rigaging).HeaderCell.Value
        ApriReport(ConstantValues.DiagGroupText & " (" & Trim(Str(NumStato)) & ")", True)
        ' Clearing the row ApriReport added means VoceReport creates row 0 fresh, which also fills
        ' its command and timing cells.
        ReportGrid.Rows.Clear()

        Semaforo.Image = My.Resources.emptyimage
        ReportGrid.Refresh()
        Semaforo.Refresh()

        Dim DSDiagOut As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False

        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DSDiagOut, CleanMultiDeviceSuffix(ConstantValues.DiagDevicePath), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
            Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceid)

            Dim DiagOutTable As DataTable
            DiagOutTable = DSDiagOut.Tables("TabDiagOUT")
            Dim rows() As DataRow
            rows = DiagOutTable.Select("(ID=" & CStr(ConstantValues.DiagGroupId) & ") AND (COMMAND=" & CStr(NumAzione) & ")")
            If rows.Count > 0 Then
                trovato = True
            End If

            Dim c As New CtrlWinClass()
            Dim DiagResultResString As String = ""

            If trovato Then
                Dim NumCommand As Integer
                Dim NumCommandOffset As Integer
                Dim NumCommandST As Integer
                Dim NumTimeON As UInteger
                Dim NumTimeOFF As UInteger
                Dim NumTimes As UInteger
                Dim NumTimeONST As Integer
                Dim NumTimeOFFST As Integer
                Dim NumDiagTimesST As Integer
                Dim NumStatusST As Integer
                Dim NumDiagResultST As Integer

                NumCommand = CInt(NumAzione)
                NumCommandOffset = CInt(rows(0).Item("CommandOffset"))
                NumCommandST = CInt(rows(0).Item("CommandST"))
                NumTimeON = CUInt(rows(0).Item("DiagONTimeBits"))
                NumTimeONST = CInt(rows(0).Item("DiagONTimeBitsST"))
                NumDiagTimesST = CInt(rows(0).Item("DiagTimesST"))
                NumTimes = CUInt(rows(0).Item("DiagTimes"))
                NumTimeOFFST = CInt(rows(0).Item("DiagOFFTimeBitsST"))

                NumTimeOFF = CUInt(rows(0).Item("DiagOFFTimeBits"))
                NumStatusST = CInt(rows(0).Item("DiagStatusST"))
                ' Without the optional DiagResultST column, NumDiagResultST is -1, which skips the
                ' result read below and keeps report column 5 hidden.
                If DiagOutTable.Columns.Contains("DiagResultST") Then
                    NumDiagResultST = CInt(rows(0).Item("DiagResultST"))
                Else
                    NumDiagResultST = -1 'colonna non presente, forzo ad essere non visibile!
                End If

                If DiagOutTable.Columns.Contains("DiagResultRes") Then
                    DiagResultResString = CStr(rows(0).Item("DiagResultRes"))
                Else
                    DiagResultResString = ""
                End If

                Dim Moltiplicatore As Double
                Dim Moltiplicatore2 As Double
                Dim TempoAttesaLettura As Double
                ' Val returns 0 for text that does not start with a number, which removes that
                ' part from the wait.
                Moltiplicatore = Val(rows(0).Item("DiagONTimeMult"))
                Moltiplicatore2 = Val(rows(0).Item("DiagOFFTimeMult"))
                ' Wait before reading back, in milliseconds since it is compared with
                ' ElapsedMilliseconds: on time for every repetition, plus off time between
                ' repetitions, plus 200. Example: on 10 × 1.0 × 3 = 30, off 20 × 0.5 × 2 = 20,
                ' total 30 + 20 + 200 = 250.
                TempoAttesaLettura = NumTimeON * Moltiplicatore * NumTimes
                TempoAttesaLettura = TempoAttesaLettura + (NumTimeOFF * Moltiplicatore2 * (NumTimes - 1))
                TempoAttesaLettura = TempoAttesaLettura + 200
                Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceid)
                Dim PorTotocolversion As Integer = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).CpVersion

                Dim LetturaStatoFinale As Integer
                Dim LetturaStatoFinaleDiagValue As ULong
                Dim NumAzioneLettura As ULong
                Dim LedRisultato As Short

                'Write Times
                c.DbMisBasePuro_set(deviceid)
                ' The real address is resolved from the static-table index into c; IsOK on the
                ' resulting full address decides whether the write goes ahead.
                c.VarAddressAndSize.VarSource.Type = CType(2, LandaVik.LorneNex.AddressType)
                c.VarAddressAndSize.VarSource.StaticTableIndex = NumDiagTimesST
                DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainFormHelper.IsOnlineMode, c)
                If Not c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK() Then

                    'msgbox (Indirizzo sorgente non valido)
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceid, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_DiagTimes_Address", DeviceSetupModule.LanguageCode, Nothing), False)

                Else
                    ' Writes NumTimes with the variable's designed size and the device's LSBMSB
                    ' setting, then pauses 100 ms before the next resolution. NumeroScrittureEcu
                    ' counts every write so Reset_ECU_dopo_Diag knows the device was written to.
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceid, c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue(), NumTimes, c.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).LSBMSB)
                    NumeroScrittureEcu += 1
                    'Pause (100)
                    msPause(100)

                    'Write TimeOFF
                    c.VarAddressAndSize.VarSource.Type = CType(2, LandaVik.LorneNex.AddressType)
                    ' Same resolve-then-write step for the off time; a failed address stops here
                    ' and nothing further is written.
                    c.VarAddressAndSize.VarSource.StaticTableIndex = NumTimeOFFST
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainFormHelper.IsOnlineMode, c)
                    If Not c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK() Then

                        'msgbox (Indirizzo sorgente non valido)
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceid, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_DiagOFFTimeBits_Address", DeviceSetupModule.LanguageCode, Nothing), False)
                    Else
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceid, c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue(), NumTimeOFF, c.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).LSBMSB)
                        NumeroScrittureEcu += 1
                        'Pause (100)
                        msPause(100)

                        'Write TimeON
                        c.VarAddressAndSize.VarSource.Type = CType(2, LandaVik.LorneNex.AddressType)
                        ' Same step for the on time.
                        c.VarAddressAndSize.VarSource.StaticTableIndex = NumTimeONST
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainFormHelper.IsOnlineMode, c)
                        If Not c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK() Then

                            'msgbox (Indirizzo sorgente non valido)
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceid, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_DiagONTimeBits_Address", DeviceSetupModule.LanguageCode, Nothing), False)
                        Else
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceid, c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue(), NumTimeON, c.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).LSBMSB)
                            NumeroScrittureEcu += 1

                            'Pause (100)
                            msPause(100)


                            c.VarAddressAndSize.VarSource.Type = CType(2, LandaVik.LorneNex.AddressType)
                            ' The command goes last, after all timing values are in place. The
                            ' value written is the command number plus CommandOffset, e.g. command
                            ' 4 with offset 16 writes 20.
                            c.VarAddressAndSize.VarSource.StaticTableIndex = NumCommandST
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainFormHelper.IsOnlineMode, c)
                            If Not c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK() Then

                                'msgbox (Indirizzo sorgente non valido)
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceid, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_CommandVariable_Address", DeviceSetupModule.LanguageCode, Nothing), False)
                            Else
                                'write command
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceid, c.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue(), NumCommand + NumCommandOffset, c.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).LSBMSB)
                                NumeroScrittureEcu += 1

                                'on read status
                                LetturaStatoFinale = 0
                                ' LetturaStatoFinale starts at 0, so a status read of 0 adds no
                                ' row in the branch below, and a non-zero status adds one red row.
                                LetturaStatoFinaleDiagValue = 0

                                ' The Do loop below spins on the calling thread until
                                ' ElapsedMilliseconds exceeds TempoAttesaLettura, so no window
                                ' messages are handled during the wait.
                                Dim timeON As New System.Diagnostics.Stopwatch
                                timeON.Start()

                                Do
                                Loop Until (timeON.ElapsedMilliseconds > TempoAttesaLettura)

                                ' Salvo il risultato del test

                                If NumDiagResultST > -1 Then
                                    ' The optional result value is read first into
                                    ' LetturaStatoFinaleDiagValue; if the read returns False it
                                    ' stays 0.
                                    If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(MainFormHelper.IsOnlineMode, deviceid, Trim(Str(NumDiagResultST)), NumAzioneLettura) = True Then
                                        LetturaStatoFinaleDiagValue = NumAzioneLettura
                                    End If
                                End If

                                ' NumAzioneLettura is reused for the status read, so it is reset
                                ' after holding the result value.
                                NumAzioneLettura = 0
                                If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(MainFormHelper.IsOnlineMode, deviceid, Trim(Str(NumStatusST)), NumAzioneLettura) Then
                                    If NumAzioneLettura <> LetturaStatoFinale Then
                                        If NumAzioneLettura = 0 Then
                                            LedRisultato = extern_LedVerde
                                        Else
                                            LedRisultato = extern_LedRosso
                                        End If

                                        ' Textmsg turns the status into one of the message label
                                        ' texts; codes outside 0 to 6 show as the number followed
                                        ' by " ?".
                                        AzioneTest(Trim(Textmsg(NumAzioneLettura)), LedRisultato, NumDiagResultST, LetturaStatoFinaleDiagValue, DiagResultResString)

                                        LetturaStatoFinale = NumAzioneLettura
                                    End If
                                End If
                                ' Adds a green row when no row was added yet, for a status of 0 or
                                ' a failed read. Example: status 0 gives row 0 green with
                                ' Textmsg(0) and a green Semaforo. Status 3 gives row 0 red with
                                ' Textmsg(3) and a red Semaforo.
                                If ConstantValues.ReportRowCount = 0 Then AzioneTest(Trim(Textmsg(CShort(NumAzioneLettura))), extern_LedVerde, NumDiagResultST, LetturaStatoFinaleDiagValue, DiagResultResString)
                                ' A closing row with the _Textmsg_6 text, no LED and no result
                                ' value; extern_noLed leaves Semaforo as the previous row set it.
                                AzioneTest(Trim(_Textmsg_6.Text), extern_noLed, -1, 0, "")
                            End If
                        End If
                    End If
                End If

            End If
        End If
        DSDiagOut.Dispose()
        MyTimer.Enabled = True
    End Sub
#End Region

#Region "TRATTAMENTO DELL'AZIONE ESEGUITA"


    ''' <summary>
    ''' Adds one report line. The counter is incremented first and its old value is the row index,
    ''' so calls fill rows 0, 1, 2 in turn. The text goes to the row header through VoceReport.
    ''' ValoreReport gets an empty Testo, so it only sets the LED, Semaforo and result cells.
    ''' </summary>
    Public Sub AzioneTest(ByVal stringa As String, ByVal Led As Short, ByVal DiagResultST As Integer, ByVal RisultatoIntero As ULong, ByVal DiagResultResString As String)
        ConstantValues.ReportRowCount = ConstantValues.ReportRowCount + 1
        VoceReport((ConstantValues.ReportRowCount - 1), stringa, True)
        ValoreReport((ConstantValues.ReportRowCount - 1), "", Led, DiagResultST, RisultatoIntero, DiagResultResString, True)
    End Sub
#End Region

#Region "gestione eventi"

    Private Sub DActionsGrid_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DActionsGrid.Enter
        m_GrigliaAttivata = True
    End Sub

    Private Sub DActionsGrid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellLeave
        Controlla_tempi()

    End Sub
    ''' <summary>
    ''' Reselection happens only while GoCommand is disabled, that is while no action list is
    ''' loaded; once AGGIORNA_LISTA_AZIONI has filled the grid, the tick leaves the selection alone.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        'Reselects each 500msec the device in the table, otherwise DoEvents procedure (and other actions) reset it.
        If ListaDevice.Enabled = True Then
            If ListaDevice.Rows.Count > 0 Then
                If GoCommand.Enabled = False Then
                    SelezioneDevice()
                End If
            End If
        End If
        DeviceGridUtilities.CheckF5Pressed()
        DeviceSetupModule.AdjustBlinkInterval(MyTimer)

        'Timer di aggiornamento della barra di status
        If (Info.Items.Count > 0) Then
            ' The first status-bar item is shown and refreshed only for a leaf device, with the
            ' consistency check setting equal to 1 and no main-menu session active; otherwise it
            ' is hidden. The Try blocks ignore failures when setting its visibility.
            If m_DeviceFoglia And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then
                Try
                    Info.Items.Item(0).Visible = True
                Catch
                End Try

                MainFormHelper.UpdateDeviceStatusItem(Info, DeviceSetupModule.CurrentDeviceId)
            Else
                Try
                    Info.Items.Item(0).Visible = False
                Catch

                End Try
            End If
        End If

    End Sub
    Private Sub ListaDevice_NodeCollapsed(ByVal sender As System.Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        m_NodoInChiusura = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Collapsing disables the form and shows the wait cursor, and NodeCollapsed restores both, so
    ''' the pair brackets each collapse.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(ByVal sender As System.Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        m_NodoInChiusura = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub
    ''' <summary>
    ''' Reacts only while the list is enabled. AGGIORNA_LISTA_DIR_DIAG and ChiusuraControllo disable
    ''' it, so selection changes during loading or closing do not reload actions.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        'Riseleziona il valore in griglia se è abilitata.
        If (ListaDevice.Enabled = True) Then
            SelezioneDevice()
            ClientHelpers.ForceFocusTreeGridView(ListaDevice)
            DeviceGridUtilities.AttachDeviceGrid(ListaDevice)

        End If
    End Sub
#End Region

#Region "ROUTINE A BLOCCHI"

    ''' <summary>
    ''' Recomputes everything that depends on the selected device row. The action controls are
    ''' disabled first, so each early exit leaves them off: list disabled, no visible row, no
    ''' selection, or a family row. The last three of these also clear DiagDevicePath. For a leaf
    ''' device it sets DiagDevicePath, enables the buttons of the groups the definition has rows
    ''' for, and rebuilds the action list.
    ''' </summary>
    Public Sub SelezioneDevice()
        m_DeviceFoglia = False
        GoCommand.Enabled = False

        INJ.Enabled = False
        IGN.Enabled = False
        MFIO.Enabled = False
        DActionsGrid.Enabled = False
        Dim isLocked As Boolean
        If ListaDevice.Enabled = True Then

            Dim IDPointer As Integer
            Dim FigliPresenti As Integer
            If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Then
                ConstantValues.DiagDevicePath = ""
                Exit Sub
            End If
            If ListaDevice.SelectedRows.Count = 0 Then
                ConstantValues.DiagDevicePath = ""
                Exit Sub
            End If

            ' IDPointer is the hidden DeviceIndexColumn value, used as a row index into the
            ' Devices table rather than as a grid position.
            IDPointer = CInt(ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value)

            FigliPresenti = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(IDPointer).Item("ChildrenCount"))
            m_DeviceFoglia = (FigliPresenti <= 0)
            ' A node with children is a family, not a testable device. The empty DiagDevicePath
            ' makes the action list load nothing.
            If FigliPresenti > 0 Then
                ConstantValues.DiagDevicePath = ""
                Exit Sub
            End If
            ' DiagDevicePath is the device path read by every later definition read and write in
            ' this control.
            ConstantValues.DiagDevicePath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

            Dim DSDiagOut As New DataSet
            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False

            ' A failed read leaves every group button disabled. The action list is still rebuilt
            ' below, where the same read fails and the grid stays without actions.
            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DSDiagOut, CleanMultiDeviceSuffix(ConstantValues.DiagDevicePath), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then

                Dim deviceKey As String = ""
                Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceKey)

                Dim DiagOutTable As DataTable
                If DSDiagOut.Tables.Contains("TabDiagOUT") = True Then
                    DiagOutTable = DSDiagOut.Tables("TabDiagOUT")
                    If DiagOutTable.Rows.Count > 0 Then
                        Dim rows() As DataRow
                        ' Checked from 3 down to 1, so DiagGroupId ends on the lowest group present,
                        ' and INJ is preferred when it exists. Each button is enabled only if its
                        ' group has rows.
                        rows = DiagOutTable.Select("ID = 3")
                        If rows.Count > 0 Then
                            MFIO.Enabled = True
                            ConstantValues.DiagGroupId = 3
                        End If
                        rows = DiagOutTable.Select("ID = 2")
                        If rows.Count > 0 Then
                            IGN.Enabled = True
                            ConstantValues.DiagGroupId = 2
                        End If
                        rows = DiagOutTable.Select("ID = 1")
                        If rows.Count > 0 Then
                            INJ.Enabled = True
                            ConstantValues.DiagGroupId = 1
                        End If
                    End If
                End If
            End If
            DSDiagOut.Dispose()
            ' The label is cleared here and set again by EvidenziaDevice only if
            ' AGGIORNA_LISTA_AZIONI loads an action.
            Device.Text = ""
            AGGIORNA_LISTA_AZIONI()
        End If
    End Sub

#End Region

#Region "gestione pulsanti"

    ''' <summary>
    ''' Runs only for a real action row: row 0 is the hidden row, and an empty header means the slot
    ''' has no action. The user can cancel at the communication prompt, and the run also stops if
    ''' the device configuration cannot be opened. The Using blocks disable this control with its
    ''' timer and the file-system watcher during IniziaTest, and undo that when they end.
    ''' </summary>
    Private Sub GoCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GoCommand.Click
        If DActionsGrid.CurrentCell.RowIndex > 0 And Trim(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).HeaderCell.Value) <> "" Then
            If MsgBoxResult.Cancel = MainFormHelper.AskResumeCommunication(False) Then Exit Sub
            If False = DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then Exit Sub
            Using New ControlDisabling(Me, MyTimer)
                Using New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    MainFormState.DisableMainForm()
                    Call IniziaTest()
                    MainFormState.EnableMainForm()
                End Using
            End Using
        End If
    End Sub

#End Region


#Region "gestione grafica"

    ''' <summary>
    ''' Rebuilds the action grid for DiagDevicePath and DiagGroupId. It resets the grid to the
    ''' two-row layout and the stored current cell to row 1, column 1, then loads matching
    ''' definition rows. With more than one definition row, only rows of the current group are
    ''' taken, sorted by Output. With exactly one row, that row is used whatever its group.
    ''' GoCommand and the grid are enabled only when at least one row was loaded.
    ''' </summary>
    Public Sub AGGIORNA_LISTA_AZIONI()

        GoCommand.Enabled = False
        DActionsGrid.Enabled = False

        DActionsGrid.Columns.Clear()
        DActionsGrid.Columns.Add("0", _Testo_102.Text)
        DActionsGrid.Columns.Add("1", _Testo_103.Text)
        DActionsGrid.Columns.Add("2", _Testo_104.Text)
        DActionsGrid.Columns.Add("3", "")

        DActionsGrid.Columns(3).Visible = False
        Dim isLocked As Boolean
        Dim NumAzione As Short
        For Each col As DataGridViewColumn In DActionsGrid.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        'evita errore di datagrid non pronto
        DActionsGrid.Rows.Clear()
        DActionsGrid.Rows.Add(2)
        DActionsGrid.Rows(0).Visible = False
        ' ActionsGridRow and ActionsGridColumn mirror the grid's current cell;
        ' DActionsGrid_CellEnter keeps them up to date afterwards.
        ConstantValues.ActionsGridRow = 1
        ConstantValues.ActionsGridColumn = 1

        Dim DSDiagOut As New DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False

        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DSDiagOut, CleanMultiDeviceSuffix(ConstantValues.DiagDevicePath), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then

            Dim deviceKey As String = ""
            Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceKey)

            Dim DiagOutTable As DataTable
            Dim Rows() As DataRow = New DataRow() {}
            If DSDiagOut.Tables.Contains("TabDiagOUT") = True Then
                DiagOutTable = DSDiagOut.Tables("TabDiagOUT")
                If DiagOutTable.Rows.Count > 1 Then
                    ' Str puts a leading space before a positive number, which the filter
                    ' expression accepts.
                    Rows = DiagOutTable.Select("ID=" & Str(ConstantValues.DiagGroupId), "Output ASC")
                ElseIf DiagOutTable.Rows.Count = 1 Then
                    ReDim Rows(0)
                    Rows(0) = DiagOutTable.Rows(0)
                End If
            End If


            If Rows.Length > 0 Then
                Dim comando As String, DiagOFFtimeres As String
                ' The on and off time units shown in the column headers are taken from the first
                ' loaded row only.
                comando = CStr(Rows(0).Item("DiagONTimeRes"))
                DActionsGrid.Columns(ConstantValues.OnTimeBitsColumn).HeaderText = _Testo_102.Text & " (" & comando & ")"
                DiagOFFtimeres = CStr(Rows(0).Item("DiagOFFTimeRes"))
                DActionsGrid.Columns(ConstantValues.OffTimeBitsColumn).HeaderText = _Testo_103.Text & " (" & DiagOFFtimeres & ")"

                ' NumAzione counts grid rows from 1, so the first action fills the existing row 1
                ' and each later action appends a row. Example: three definition rows fill grid
                ' rows 1 to 3, adding rows 2 and 3. The header holds the Output number, and the
                ' hidden command column holds the Command key used by Salva_record and IniziaTest.
                For g As Integer = 1 To Rows.Count
                    NumAzione += 1
                    If NumAzione > DActionsGrid.Rows.Count - 1 Then DActionsGrid.Rows.Add(1)
                    DActionsGrid.Rows(NumAzione).HeaderCell.Value = Trim(Str(Rows(g - 1).Item("Output")))
                    DActionsGrid.Rows(NumAzione).Cells(ConstantValues.OnTimeBitsColumn).Value = Trim(Str(Rows(g - 1).Item("DiagONTimeBits")))
                    DActionsGrid.Rows(NumAzione).Cells(ConstantValues.OffTimeBitsColumn).Value = Trim(Str(Rows(g - 1).Item("DiagOFFTimeBits")))
                    DActionsGrid.Rows(NumAzione).Cells(ConstantValues.TimesColumn).Value = Trim(Str(Rows(g - 1).Item("DiagTimes")))
                    DActionsGrid.Rows(NumAzione).Cells(ConstantValues.CommandColumn).Value = CStr(Rows(g - 1).Item("Command"))
                Next
                GoCommand.Enabled = True
                DActionsGrid.Enabled = True
                EvidenziaDevice()

            End If
        End If
        DSDiagOut.Dispose()

    End Sub

    ''' <summary>
    ''' Loads the device tree into ListaDevice and sets each row's visibility. Family rows
    ''' (ChildrenCount above 0) are shown. A leaf is hidden when DtbHaDiagOut is False, and a leaf
    ''' with a readable definition is shown only if its TabDiagOUT table has a DiagONTimeMult
    ''' column. When the definition cannot be read, the row keeps the visibility set by the loader.
    ''' The list stays disabled for the whole pass.
    ''' </summary>
    Public Sub AGGIORNA_LISTA_DIR_DIAG()

        ListaDevice.Enabled = False
        CaricaListDeviceInExpandableDataGridView(My.Forms.frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice, MainMenuMessenger.GetProgrammerWindowName(), ListaDevice, 0, _
            DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), _
            DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), _
            DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), _
            DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), _
            New String() {"DiagOut"}, _
            New Object() {False}, False, Nothing)

        Dim DeviceHaDiagOut As Boolean
        Dim isLocked As Boolean
        Dim i As Integer, DeviceIndex As Integer, DevRelatedProgrammID As Integer
        'scorro tutta la lista ed evidenzio i device (e le famiglie) disponibili
        For i = 0 To ListaDevice.Rows.Count - 1
            DeviceIndex = CType(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value, Integer)
            DevRelatedProgrammID = CType(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount"), Integer)
            ' Zero and negative counts both mean a leaf device, matching the test in
            ' SelezioneDevice.
            If DevRelatedProgrammID = 0 Or DevRelatedProgrammID < 0 Then
                'Controllo se il dispositivo è gestibile da questo controllo
                DeviceHaDiagOut = DeviceSetupModule.DevicesXml.DtbHaDiagOut(DeviceIndex)

                If DeviceHaDiagOut Then

                    'devo aprire il dataset device, controllare se IE9, e verificare sulla base 
                    'dei DATI FIXED se i valori massimi e minimi sono correttamente inseriti per
                    'la gestione degli output-STATUS-DISPLAY!
                    Dim ds As New DataSet
                    Dim DeviceName As String = CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("DeviceName"))
                    ' Here the definition path is built from the device name, not from the grid
                    ' row as in SelezioneDevice.
                    Dim DeviceIDInForm As String = DeviceSetupModule.DevicesXml.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceName)

                    Dim signatureExists As Boolean = False
                    Dim signatureIsOk As Boolean = False
                    Dim signatureValue As String = ""
                    Dim dbIsEncrypted As Boolean = False
                    Dim isPasswordProtected As Boolean = False

                    If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, ds, CleanMultiDeviceSuffix(DeviceIDInForm), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then

                        'sto verificando che DIAG_OUT abbia necessariamente (o che che almeno una delle sue variabili)
                        'sia un IE9.
                        If ds.Tables("TabDiagOUT").Columns.Contains("DiagONTimeMult") Then
                            ListaDevice.Rows(i).Visible = True
                        Else
                            ListaDevice.Rows(i).Visible = False
                        End If
                    End If
                    ds.Dispose()
                Else
                    ListaDevice.Rows(i).Visible = False
                End If
            Else
                ListaDevice.Rows(i).Visible = True
            End If
        Next
        ' FirstDisplayedScrollingRowIndex is -1 when no row is displayed, so the current cell is
        ' set only otherwise. Under Mono the index can name a row the list no longer holds.
        If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 AndAlso ListaDevice.FirstDisplayedScrollingRowIndex < ListaDevice.Rows.Count Then
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells("ValueColumn")
        End If

        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)


        ListaDevice.Enabled = True
    End Sub

    ''' <summary>
    ''' Reselects in the tree the device that ChiusuraControllo saved under m_MenuFolder.
    ''' </summary>
    Public Sub Carica_settaggi_diag()
        Call DeviceGridSelection.SelectDeviceInTree(ListaDevice, m_MenuFolder, "Device")
    End Sub
    ''' <summary>
    ''' Writes the fixed value 255 to the command variable of the selected device. This happens only
    ''' when a device path is set and at least one device write happened since the form loaded. The
    ''' command variable comes from the first TabDiagOUT row, whatever group was used. Address
    ''' resolution is retried for up to 2000 ms before a communication message is shown.
    ''' </summary>
    Public Sub Reset_ECU_dopo_Diag()
        Dim deviceid As String = ""
        Dim isLocked As Boolean

        If ConstantValues.DiagDevicePath <> "" Then
            If NumeroScrittureEcu = 0 Then

            Else
                Dim DSDiagOut As New DataSet
                Dim signatureExists As Boolean = False
                Dim signatureIsOk As Boolean = False
                Dim signatureValue As String = ""
                Dim dbIsEncrypted As Boolean = False
                Dim isPasswordProtected As Boolean = False

                If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DSDiagOut, CleanMultiDeviceSuffix(ConstantValues.DiagDevicePath), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
                    Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceid)

                    If DSDiagOut.Tables.Contains("TabDiagOUT") = True Then
                        Dim DiagOutTable As DataTable
                        DiagOutTable = DSDiagOut.Tables("TabDiagOUT")
                        Dim CommVarAddress As New CtrlWinClass()
                        If DiagOutTable.Rows.Count > 0 Then
                            Dim VarCOMMIndex As Integer
                            VarCOMMIndex = CInt(DiagOutTable.Rows(0).Item("CommandST"))

                            Call DeviceCalibrationBridge.ReadDeviceProperties(DSDiagOut, dbIsEncrypted, ConstantValues.DiagDevicePath, deviceid)


                            Dim PorTotocolversion As Integer = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).CpVersion
                            'Write Command
                            'Set Source Class
                            CommVarAddress.DbMisBasePuro_set(deviceid)
                            CommVarAddress.VarAddressAndSize.VarSource.Type = CType(2, LandaVik.LorneNex.AddressType)
                            CommVarAddress.VarAddressAndSize.VarSource.StaticTableIndex = VarCOMMIndex
                            Dim retryWatch As System.Diagnostics.Stopwatch
                            retryWatch = New System.Diagnostics.Stopwatch
                            retryWatch.Start()
                            ' Loop While tests after each attempt, so at least one resolution is
                            ' always tried.
                            Do
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainFormHelper.IsOnlineMode, CommVarAddress)
                            Loop While Not CommVarAddress.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK() AndAlso retryWatch.ElapsedMilliseconds < 2000
                            If Not CommVarAddress.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK() Then
                                'msgbox (Indirizzo sorgente non valido)
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceid, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_DiagCommand_Address", DeviceSetupModule.LanguageCode, Nothing), False)
                            Else
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceid, CommVarAddress.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue(), 255, CommVarAddress.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceid).LSBMSB)
                                NumeroScrittureEcu += 1

                                'Pause (100)
                                msPause(100)
                            End If

                        End If
                    End If
                End If
                DSDiagOut.Dispose()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows the current action in the Device label as group text plus Output number, e.g. group
    ''' text X and header 5 give X (5). Row 0 and rows without a header clear the label; with no
    ''' current cell the label is left unchanged.
    ''' </summary>
    Public Sub EvidenziaDevice()
        If DActionsGrid.CurrentCell Is Nothing = False Then
            Dim NumStato As Integer
            Dim rigaging As Integer
            rigaging = DActionsGrid.CurrentCell.RowIndex
            If DActionsGrid.CurrentCell.RowIndex > 0 And Trim(DActionsGrid.Rows(rigaging).HeaderCell.Value) <> "" Then
                NumStato = CInt(DActionsGrid.Rows(rigaging).HeaderCell.Value)
                Device.Text = ConstantValues.DiagGroupText & " (" & Trim(Str(NumStato)) & ")"
            Else
                Device.Text = ""
            End If
        End If

    End Sub
#End Region

#Region "COMMANDI"
    ''' <summary>
    ''' Maps a status code to the text of one of seven hidden labels, so the messages follow the
    ''' loaded language. Any other code returns the number followed by " ?", e.g. 9 gives "9 ?".
    ''' </summary>
    Public Function Textmsg(ByVal indice As Integer) As String
        Select Case indice
            Case 0
                Textmsg = _Textmsg_0.Text
            Case 1
                Textmsg = _Textmsg_1.Text
            Case 2
                Textmsg = _Textmsg_2.Text
            Case 3
                Textmsg = _Textmsg_3.Text
            Case 4
                Textmsg = _Textmsg_4.Text
            Case 5
                Textmsg = _Textmsg_5.Text
            Case 6
                Textmsg = _Textmsg_6.Text
            Case Else
                Textmsg = indice.ToString & " ?"
        End Select
    End Function
#End Region


    ''' <summary>
    ''' Row heights come from the shared setting and are set after InitializeComponent has created
    ''' the grids.
    ''' </summary>
    Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
        DActionsGrid.RowTemplate.Height = DeviceSetupModule.RowHeight

    End Sub

    ''' <summary>
    ''' The write counter starts at zero on load, so Reset_ECU_dopo_Diag only counts writes made
    ''' after that.
    ''' </summary>
    Private Sub FrmDiagSelection_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        NumeroScrittureEcu = 0
    End Sub

    ''' <summary>
    ''' Number of values written to the device by IniziaTest and Reset_ECU_dopo_Diag; while it is 0,
    ''' Reset_ECU_dopo_Diag writes nothing.
    ''' </summary>
    Private NumeroScrittureEcu As Integer

    Private Sub ListaDevice_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)

    End Sub
    ''' <summary>
    ''' Only items with tooltip text open the device scan prompt.
    ''' </summary>
    Private Sub Info_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        If e.ClickedItem.ToolTipText <> "" Then
            MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If

    End Sub

    ''' <summary>
    ''' Clicking the group already shown does nothing. Otherwise the group id and title change, the
    ''' label is cleared, and the action list is reloaded for the new group.
    ''' </summary>
    Private Sub INJ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles INJ.Click
        If ConstantValues.DiagGroupId <> 1 Then
            ' Saves the row being edited before DiagGroupId changes, so Salva_record looks the row
            ' up in the group it belongs to.
            Salva_record()
            ConstantValues.DiagGroupId = 1
            ConstantValues.DiagGroupText = INJ.Text
            DActionsGrid.TopLeftHeaderCell.Value = INJ.Text
            Device.Text = ""
            AGGIORNA_LISTA_AZIONI()


        End If
    End Sub

    ''' <summary>
    ''' Same switch for group 2.
    ''' </summary>
    Private Sub IGN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IGN.Click
        If ConstantValues.DiagGroupId <> 2 Then
            Salva_record()
            ConstantValues.DiagGroupId = 2
            ConstantValues.DiagGroupText = IGN.Text

            DActionsGrid.TopLeftHeaderCell.Value = IGN.Text
            Device.Text = ""
            AGGIORNA_LISTA_AZIONI()

        End If
    End Sub

    ''' <summary>
    ''' Same switch for group 3.
    ''' </summary>
    Private Sub MFIO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MFIO.Click
        If ConstantValues.DiagGroupId <> 3 Then
            Salva_record()
            ConstantValues.DiagGroupId = 3

            ConstantValues.DiagGroupText = MFIO.Text

            DActionsGrid.TopLeftHeaderCell.Value = MFIO.Text
            Device.Text = ""
            AGGIORNA_LISTA_AZIONI()
        End If
    End Sub

    ''' <summary>
    ''' Each finished cell edit saves the current row at once through Salva_record.
    ''' </summary>
    Private Sub DActionsGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellEndEdit
        Salva_record()

    End Sub

    ''' <summary>
    ''' Keeps the Device label and the shared current-cell position in step with the grid.
    ''' </summary>
    Private Sub DActionsGrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellEnter
        EvidenziaDevice()
        ConstantValues.ActionsGridRow = DActionsGrid.CurrentCell.RowIndex
        ConstantValues.ActionsGridColumn = DActionsGrid.CurrentCell.ColumnIndex
    End Sub

    Private Sub DActionsGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DActionsGrid.Leave
        Controlla_tempi()
    End Sub

    Private Sub ReportGrid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportGrid.CellContentClick

    End Sub

    Private Sub Device_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Device.Click

    End Sub

    Private Sub DActionsGrid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellContentClick

    End Sub

End Class
End Namespace
