' Lets the user pick a device in ListaDeviceSuperGrid and a descriptor in ListaDescrittori, then
' open a calibration from a file, create a new one, or pick a slot read from the line in
' CalibrationComboBox. Opener_Load runs SISTEMA_SETTAGGI to fill the grid and restore the saved
' device and mode, applies the mode through OptFile_CheckedChanged_Code, and only then attaches
' the OptFile and combo handlers. Choosing a device flows through SelectActiveDevice,
' Azione_su_ListaDeviceSuperGrid and CaricaDeviceSelezionato, which reloads the descriptors and
' rebuilds the slot list. UpdateLoadControls recomputes which controls are enabled after each
' change. Per-window state lives in ApplicationState.Calibrations(windowIndex), and
' aggiornamento_lista_tabelle_in_corso makes the combo handler ignore selections made while a list
' is rebuilt. Timer1 polls the online state, refreshes the info strip and closes the form when
' either of two shared flags is raised.
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik.LorneNex
Imports App.State
Imports App.Data
Imports CalibrationGrid2

Namespace DalmeTra
Public Class Opener
    ''' <summary>
    ''' Holds a calibration's name, size and date as a single value.
    ''' </summary>
    Public Structure CalibrationlistType
        Dim CalName As String
        Dim CalSize As Integer
        Dim CalDate As String
    End Structure
    ''' <summary>
    ''' Descriptor name loaded from settings in SelectActiveDevice. AggiornaListaDescrittori selects
    ''' the descriptor with this exact name, or the first one if none matches.
    ''' </summary>
    Private defaultDescriptorName As String
    ''' <summary>
    ''' True only while AggiornaListaDescrittori is refilling the descriptor list.
    ''' </summary>
    Private updatingDescriptorList As Boolean
    ''' <summary>
    ''' Online state seen at the last timer tick, first captured in Opener_Load. Timer1_Tick
    ''' compares it with the current state to detect a switch between online and offline.
    ''' </summary>
    Private previousOnlineState As Boolean
    ''' <summary>
    ''' Line status from the last info strip update. When it goes from False to True,
    ''' EvidenziaComunicazioneInInfoBar_finestra reloads the calibration names from the line.
    ''' </summary>
    Private lineStateOk As Boolean
    ''' <summary>
    ''' Holds the last OldCyclePhase computed by the info strip update: 1 after the online branch
    ''' with a valid static table address, otherwise 0.
    ''' </summary>
    Private lastCyclePhase As Integer
    ''' <summary>
    ''' While True, SelectActiveDevice returns at once, so grid activations stop loading devices.
    ''' </summary>
    Private suppressDeviceSelection As Boolean
    ''' <summary>
    ''' Index of this form's entry in ApplicationState.Calibrations and
    ''' ApplicationState.CalibrationEditors. Several methods do nothing when it is negative.
    ''' </summary>
    Private windowIndex As Integer
    ''' <summary>
    ''' Stores the window index and scales the designer size and layout rows by the application
    ''' scale factors.
    ''' </summary>
    Public Sub New(ByVal in_myWindowIndex As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowIndex = in_myWindowIndex

        ' Example: a 400 x 300 designer size with ScaleX 1.25 and ScaleY 1.5 becomes 500 x 450.
        ' CInt rounds fractional results.
        Dim originalSize As System.Drawing.Size = Me.Size
        Me.Size = New Size(CInt(originalSize.Width * ApplicationState.ScaleX), CInt(originalSize.Height * ApplicationState.ScaleY))

        ' Row 0 keeps the fixed value 100. Rows 1 to 3 are scaled, so with ScaleY 1.5 they become
        ' 90, 135 and 52.5. UpdateLayoutForVisibleRows later sets rows 1 and 2 back to these same
        ' values, or to 0.
        Me.GeneraleLayout.RowStyles(0).Height = 100
        Me.GeneraleLayout.RowStyles(1).Height = 60 * ApplicationState.ScaleY
        Me.GeneraleLayout.RowStyles(2).Height = 90 * ApplicationState.ScaleY
        Me.GeneraleLayout.RowStyles(3).Height = 35 * ApplicationState.ScaleY
    End Sub
    ''' <summary>
    ''' Rebuilds CalibrationComboBox with placeholder entries only and reads no names from the
    ''' device. For map calibrations each editable slot becomes "NC n"; every other category gets a
    ''' single "NC". The in-progress flag stays set for the whole rebuild, so
    ''' CalibrationComboBox_SelectedIndexChanged ignores the selection changes made here. The final
    ''' UpdateLoadControls call decides whether RefreshButton, which is disabled at the start, is
    ''' enabled again.
    ''' </summary>
    Private Sub Aggiorna_lista_tabelle(ByVal finestra As Integer)
        RefreshButton.Enabled = False
        ApplicationState.Calibrations(finestra).aggiornamento_lista_tabelle_in_corso = True
        ' Sets the memory slot index to -1, so no slot counts as chosen while the list is rebuilt.
        ApplicationState.Calibrations(finestra).ProgressiveMemoryMapCalibration1BasedIndex = -1

        If ApplicationState.Calibrations(finestra).default_Calibration_Category = SoftwareCategory.MapCalibration Then

            Dim DtbCalibrazioniCustom() As DataRow
            ' Starts from a zero-length array, so the loop below runs zero times when no rows come
            ' back.
            ReDim DtbCalibrazioniCustom(-1)
            CalibrationGridModule.UpdateEditableCalibrationCount(finestra, ApplicationState.Calibrations(finestra).default_Calibration_Category, DtbCalibrazioniCustom)
            ' The array has GetMaxOnLineEditorEnabledCalibrationCount + 1 elements. Element 0 is
            ' the blank entry and elements 1 to max are the slots. The number of editable rows
            ' must therefore not exceed that maximum.
            Dim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount()) As DevComponents.AdvTree.Node
            Dim indice As Integer
            ' Svuotiamo la lista programmatore precedente
            Call CalibrationComboBox.Nodes.Clear()
            'aggiunge il "nessun programmatore"
            Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))

            Dim le As Integer = DtbCalibrazioniCustom.Length
            ' Only editable rows get a node, and their numbers count editable rows only. Example:
            ' rows with EditableCalibration True, False, True give the nodes "", "NC 1" and "NC
            ' 2".
            For time23 As Integer = 1 To le

                If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then
                    indice = indice + 1
                    Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(indice), "NC " & CStr(indice), "", "", System.Drawing.Color.Black, Nothing))
                Else
                    ' non la tratta
                End If

            Next
            ' Passing through -1 and an empty text before selecting 0 leaves the blank entry
            ' shown, even if index 0 was already selected. The combo handler also ignores index 0.
            CalibrationComboBox.SelectedIndex = -1
            CalibrationComboBox.Text = ""
            CalibrationComboBox.Refresh()
            CalibrationComboBox.SelectedIndex = 0
            ' IsCalibrationListEnabled needs this flag to be True. Clearing it keeps the combo
            ' disabled after the UpdateLoadControls call below, and no method in this class sets
            ' it back to True.
            CalibrationGridModule.ColumnFlags(finestra) = False

        Else
            ' For categories other than map calibration the list is fixed: a blank entry and one
            ' "NC" placeholder.
            Dim listanodi(1) As DevComponents.AdvTree.Node
            Call CalibrationComboBox.Nodes.Clear()
            Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
            Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(1), "NC", "", "", System.Drawing.Color.Black, Nothing))
            CalibrationComboBox.SelectedIndex = -1
            CalibrationComboBox.Text = ""
            CalibrationComboBox.Refresh()
            CalibrationComboBox.SelectedIndex = 0
            CalibrationGridModule.ColumnFlags(finestra) = False
        End If


        ' The flag is cleared before UpdateLoadControls, so the combo handler reacts normally
        ' again afterwards.
        ApplicationState.Calibrations(finestra).aggiornamento_lista_tabelle_in_corso = False
        UpdateLoadControls(finestra)

    End Sub

    ''' <summary>
    ''' Switches the window between file mode (TabelType 0) and line mode (TabelType 1) and rebuilds
    ''' the placeholder slot list for that mode. Opener_Load calls it with the saved mode, and
    ''' OptFile_CheckedChanged calls it when the option changes. In line mode the mode is saved to
    ''' the "Editor"/"Mode" setting. In file mode it is saved only once the editor has finished
    ''' loading, after the selected device has been reloaded.
    ''' </summary>
    Public Sub OptFile_CheckedChanged_Code(ByVal FileMode As Boolean)
        Dim CurrentCommandButtonEnabled As Boolean

        If (windowIndex < 0) Then
            Exit Sub
        End If

        ' The main form's tool bar (MainToolStripDev) is disabled during the switch and set back to its entry
        ' value at the end; there is no early exit between the two.
        CurrentCommandButtonEnabled = My.Forms.MainForm.MainToolStripDev.Enabled
        My.Forms.MainForm.MainToolStripDev.Enabled = False


        Dim finestra As Integer
        finestra = windowIndex
        ' Clears the name under calibration on every mode switch, in both directions.
        ApplicationState.Calibrations(finestra).NomeInCalibrazione = ""
        If FileMode Then
            ' When online, the form's communication is reset on entering file mode. Line mode
            ' initialises it instead, further down.
            If AppSettings.CalibrationSession.IsOnline Then

                DialogGuard.CalibrationHelpers.ResetFormCommunication(finestra)
            End If
            ' If OptFile is not yet checked, this assignment raises CheckedChanged. Once
            ' Opener_Load has attached the handler and OptFile is enabled, that runs this method
            ' again with True.
            If Not OptFile.Checked Then
                OptFile.Checked = True
            End If
            ' File mode drops any slot extension and memory index picked earlier from the line.
            ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = 0 ' caricamento automatico da file
            ApplicationState.Calibrations(finestra).BasicCalibrationInfo.CalibrationExtensionWithoutStartingDot = ""
            ApplicationState.Calibrations(finestra).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = 0

            ' Enabled only when the grid has an active row.
            LoadCalibrationFromFile.Enabled = SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra)
            Aggiorna_lista_tabelle(finestra)


        Else
            ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = 1 ' caricamento da linea
            LoadCalibrationFromFile.Enabled = SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra)
            ' limitiamo la funzione al mode tool o to file ma non alle to line
            ' per solo visualizzazione tabelle

            If Not AppSettings.CalibrationSession.IsOnline Then
                ' When offline, the session's wait state is cleared before line mode is set up.
                AppSettings.CalibrationSession.SetWaitState(False)
            End If
            If AppSettings.CalibrationSession.IsOnline Then
                DialogGuard.CalibrationHelpers.InitFormCommunication(finestra, False)
            End If

            If Not OptLine.Checked Then
                OptLine.Checked = True
            End If
            Aggiorna_lista_tabelle(finestra)
            If AppSettings.CalibrationSession.IsOnline Then

                ' Aggiorna_lista_tabelle has just set ColumnFlags to False and called
                ' UpdateLoadControls, so the combo is disabled at this point. When online, the
                ' slot names are then requested from the device for the current descriptor.
                If Not CalibrationComboBox.Enabled Then
                    Call OnLineCalibrationNamesRefreshCode(windowIndex, ApplicationState.Calibrations(windowIndex).descriptorName)
                    UpdateLoadControls(windowIndex)
                End If


            End If

            ' Str adds a leading space to non-negative numbers, so Str(1) is " 1" and Trim stores
            ' "1". SISTEMA_SETTAGGI reads this value back with Val.
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.SettingsFileName, "Editor", "Mode", Trim(Str(ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType)), False, False)


        End If

        ' The forced device action runs only after the editor has fully loaded. It reloads the
        ' selected device even if it has not changed, and then saves mode "0".
        If FileMode And ApplicationState.Calibrations(finestra).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then
            Me.Azione_su_ListaDeviceSuperGrid(finestra, True, True)
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.SettingsFileName, "Editor", "Mode", Trim(Str(ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType)), False, False)
        End If
        UpdateLoadControls(finestra)


        ' The info strip is updated before the tool bar is restored, so it shows the new mode
        ' right away.
        EvidenziaComunicazioneInInfoBar_finestra()
        My.Forms.MainForm.MainToolStripDev.Enabled = CurrentCommandButtonEnabled

    End Sub
    ''' <summary>
    ''' Sets which load controls are enabled from three inputs: whether descriptors exist, whether
    ''' the grid has an active row, and the requested category. With no descriptors every load
    ''' control is disabled. Otherwise OptFile is enabled, and OptLine and RefreshButton also need
    ''' an active row and a requested category other than 5. The method also hides the name editor
    ''' for category 5, and in file mode it clears the slot extension and index.
    ''' </summary>
    Private Sub UpdateLoadControls(ByVal finestra As Integer)

        If ListaDescrittori.Items.Count = 0 Then
            OptFile.Enabled = False
            LoadCalibrationFromFile.Enabled = False
            OptLine.Enabled = False
            CalibrationComboBox.Enabled = False
            RefreshButton.Enabled = False
        Else
            OptFile.Enabled = True

            LoadCalibrationFromFile.Enabled = SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra)
            Dim on_line_select As Boolean = (((CInt(ApplicationState.Calibrations(finestra).Requested_Calibration_Category) <> 5)) And SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra))
            ' Assigns only on a change, which avoids repeated enable and redraw work on every
            ' call.
            If OptLine.Enabled <> on_line_select Then
                OptLine.Enabled = on_line_select
            End If

            Dim refreshbuttonenabled As Boolean = (((CInt(ApplicationState.Calibrations(finestra).Requested_Calibration_Category) <> 5)) And SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra))
            If RefreshButton.Enabled <> refreshbuttonenabled Then
                RefreshButton.Enabled = refreshbuttonenabled
                ' The editor's ModificaNomeEData control follows RefreshButton and is updated only
                ' when the button's state changes.
                ApplicationState.CalibrationEditors(finestra).ModificaNomeEData.Enabled = refreshbuttonenabled
            End If

            ' True only in active line mode with ColumnFlags set; see IsCalibrationListEnabled.
            CalibrationComboBox.Enabled = IsCalibrationListEnabled(finestra)

            ' Category 5 collapses row 1 of LayoutCaricamenti to height 0. Any other category
            ' gives row 1 the same height as row 0.
            If ApplicationState.Calibrations(finestra).Requested_Calibration_Category = 5 Then
                LayoutCaricamenti.RowStyles(1).Height = 0
            Else
                LayoutCaricamenti.RowStyles(1).Height = LayoutCaricamenti.RowStyles(0).Height
            End If
            Dim enabledesc As Boolean
            enabledesc = SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra)
            If (ApplicationState.Calibrations(finestra).Requested_Calibration_Category = 5) Then
                ApplicationState.CalibrationEditors(finestra).ModificaNomeEData.Visible = False
                ApplicationState.Calibrations(finestra).MapNameVisible = False
            Else
                ApplicationState.CalibrationEditors(finestra).ModificaNomeEData.Visible = True
                ApplicationState.Calibrations(finestra).MapNameVisible = True
            End If
            ' In file mode the slot extension and memory index are cleared on every call, so no
            ' line slot carries over into a file load.
            If ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = 0 Then


                ApplicationState.Calibrations(finestra).BasicCalibrationInfo.CalibrationExtensionWithoutStartingDot = ""
                ApplicationState.Calibrations(finestra).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = 0


            End If

        End If

    End Sub
    ''' <summary>
    ''' Reloads the slot names from the line; see RefreshCode.
    ''' </summary>
    Private Sub RefreshButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshButton.Click
        RefreshCode()
    End Sub
    ''' <summary>
    ''' If line mode is not selected, this only checks OptLine. When it is already selected, it
    ''' resets the combo to the blank entry, reloads the names for the current descriptor and
    ''' recomputes the controls. Negative window indexes are ignored.
    ''' </summary>
    Public Sub RefreshCode()

        If Not OptLine.Checked Then
            OptLine.Checked = True
        Else

            If windowIndex < 0 Then
                Exit Sub
            End If
            If CalibrationComboBox.Nodes.Count > 0 Then
                CalibrationComboBox.SelectedIndex = 0
            End If
            Call OnLineCalibrationNamesRefreshCode(windowIndex, ApplicationState.Calibrations(windowIndex).descriptorName)

            UpdateLoadControls(windowIndex)
        End If

    End Sub
    ''' <summary>
    ''' Hides the form while CalibrationGridModule.ReopenCalibration opens a calibration from file,
    ''' without marking it as new. On success it updates the menus, stops the timer and closes. On
    ''' failure it shows the form again, and the user can retry.
    ''' </summary>
    Private Sub LoadCalibrationFromFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LoadCalibrationFromFile.Click
        Dim finestra As Integer = windowIndex

        If Not OptFile.Checked Then
            OptFile.Checked = True
        End If
        Me.Visible = False

        ApplicationState.Calibrations(finestra).NewToBeSaved = False
        ' The chosen descriptor is copied into the window state before ReopenCalibration runs.
        ApplicationState.Calibrations(finestra).descriptorName = ListaDescrittori.Text

        If CalibrationGridModule.ReopenCalibration(finestra, False) Then
            App.MenuLocalization.MenuLocalizer.UpdateCalibrationMenus()
            App.MenuLocalization.MenuLocalizer.UpdateMainMenuState()
            Timer1.Enabled = False
            Me.Close()

        Else
            Me.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Runs the mode switch only while OptFile is enabled. When UpdateLoadControls has disabled the
    ''' option because there are no descriptors, toggling it does not rebuild anything. Opener_Load
    ''' attaches this handler and Opener_FormClosing detaches it.
    ''' </summary>
    Private Sub OptFile_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If OptFile.Enabled Then
            OptFile_CheckedChanged_Code(OptFile.Checked)
        End If

    End Sub

    ''' <summary>
    ''' Loads the real slot list for the window's default category from the device and fills
    ''' CalibrationComboBox with names, extensions and memory indexes. Categories outside the four
    ''' cases leave the list as it was. This method leaves RefreshButton disabled, and its callers
    ''' in this class then call UpdateLoadControls, which enables it again.
    ''' </summary>
    Public Sub Aggiorna_lista_tabelle_puro(ByVal finestra As Integer, ByVal NomeDescrittoreDefault As String)
        RefreshButton.Enabled = False
        ApplicationState.Calibrations(finestra).descriptorName = NomeDescrittoreDefault
        ' Raised for the whole rebuild, so the combo handler does not treat the loader's node
        ' changes as a user choice.
        ApplicationState.Calibrations(finestra).aggiornamento_lista_tabelle_in_corso = True


        Select Case ApplicationState.Calibrations(finestra).default_Calibration_Category

            Case SoftwareCategory.MapCalibration

                LoadMapCalibrationList(finestra)
            Case SoftwareCategory.SetupCalibration

                LoadSetupCalibrationList(finestra)


            Case SoftwareCategory.LearnCalibration

                LoadLearnCalibrationList(finestra)
            Case SoftwareCategory.MultiMapCalibration

                LoadMultiMapCalibrationList(finestra)

        End Select
        ' Column widths depend on whether any slot has an extension name, so they are recomputed
        ' after each load.
        ResizeComboBox()

        ApplicationState.Calibrations(finestra).aggiornamento_lista_tabelle_in_corso = False

    End Sub

    ''' <summary>
    ''' Builds the multi-map slot list. Slots come from the editable rows, names come from
    ''' LoadCategoryFourCalibrations, and the list is stored as ListaInfoCalibrazioniCustomInBase0.
    ''' Node 0 is blank, and node n takes the nth editable slot's extension text from
    ''' CategoryAndExtCalibration1BasedArray(n).
    ''' </summary>
    Private Sub LoadMultiMapCalibrationList(ByVal finestra As Integer)

        Dim DtbCalibrazioniCustom() As DataRow
        Dim ListaInfoCalibrazioniCustom As List(Of TalvaLor.Calibration.CalibrationInfo)
        Dim listanodi() As DevComponents.AdvTree.Node
        Dim CorrectPosition As Integer
        ReDim DtbCalibrazioniCustom(-1)
        CalibrationGridModule.UpdateEditableCalibrationCount(finestra, SoftwareCategory.MultiMapCalibration, DtbCalibrazioniCustom)

        CalibrationComboBox.Nodes.Clear()

        CalibrationGridModule.ColumnFlags(finestra) = False


        ' An active row is needed here. With a row index below 0 the combo is only redrawn and
        ' stays empty after the Clear above.
        If CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridContainer).RowIndex >= 0 Then
            ListaInfoCalibrazioniCustom = New List(Of TalvaLor.Calibration.CalibrationInfo)

            CalibrationGridModule.LoadCategoryFourCalibrations(finestra, False, ListaInfoCalibrazioniCustom)

            ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())
            Call CalibrationComboBox.Nodes.Clear()
            Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
            CorrectPosition = 0
            ' Editable slots are matched to device entries by position. Example: with three
            ' editable slots and two entries read, nodes 1 and 2 show the read names and node 3
            ' shows "NC  3", with two spaces because Str(3) is " 3".
            For time23 As Integer = 1 To DtbCalibrazioniCustom.Length

                If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then

                    CorrectPosition = CorrectPosition + 1
                    If CorrectPosition > ListaInfoCalibrazioniCustom.Count Then
                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), "NC " & Str(CorrectPosition), ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), "", System.Drawing.Color.Black, Nothing))

                    Else
                        ' The node also carries the entry's
                        ' ProgressiveMemoryMapCalibration1BasedIndex as text. Placeholder nodes
                        ' pass an empty string there instead.
                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName, ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), Convert.ToString(ListaInfoCalibrazioniCustom(CorrectPosition - 1).ProgressiveMemoryMapCalibration1BasedIndex), System.Drawing.Color.Black, Nothing))
                        ' The node turns red when PULISCI_STRINGA(name, False, False) differs from
                        ' the name, and white otherwise.
                        If ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName <> LandaVik.StringModule.PULISCI_STRINGA(ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName, False, False) Then
                            listanodi(CorrectPosition).Style.BackColor = System.Drawing.Color.Red

                        Else
                            listanodi(CorrectPosition).Style.BackColor = System.Drawing.Color.White
                        End If

                    End If

                Else
                    ' non la tratta
                End If

            Next
            ' Keeps the entries read from the device in the window state for other code to use.
            ApplicationState.Calibrations(finestra).ListaInfoCalibrazioniCustomInBase0 = ListaInfoCalibrazioniCustom

            ' If the combo is still empty, it is rebuilt with placeholders only. Here
            ' Convert.ToString gives "NC 3" with a single space.
            If CalibrationComboBox.Nodes.Count = 0 Then
                ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())

                Call CalibrationComboBox.Nodes.Clear()
                Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
                CorrectPosition = 0
                For time23 As Integer = 1 To DtbCalibrazioniCustom.Length

                    If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then

                        CorrectPosition = CorrectPosition + 1

                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), "NC " & Convert.ToString(CorrectPosition), ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), "", System.Drawing.Color.Black, Nothing))

                    Else
                        ' non la tratta
                    End If

                Next
            End If

            CalibrationComboBox.Refresh()
            ' Shows the text of node 0, the blank entry, in the combo box.
            CalibrationComboBox.Text = CalibrationComboBox.Nodes.Item(0).Cells(0).Text
        Else


            CalibrationComboBox.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Same procedure as the multi-map loader, but names come from LoadCategoryTwoCalibrations and
    ''' are stored as ListaInfoCalibrazioniLearnInBase0. Unlike the other loaders, the nodes are
    ''' cleared only inside the active-row branch, so without an active row the previous nodes
    ''' remain.
    ''' </summary>
    Private Sub LoadLearnCalibrationList(ByVal finestra As Integer)

        Dim DtbCalibrazioniCustom() As DataRow
        Dim ListaInfoCalibrazioniCustom As List(Of TalvaLor.Calibration.CalibrationInfo)


        Dim listanodi() As DevComponents.AdvTree.Node
        Dim CorrectPosition As Integer

        ReDim DtbCalibrazioniCustom(-1)
        CalibrationGridModule.UpdateEditableCalibrationCount(finestra, SoftwareCategory.LearnCalibration, DtbCalibrazioniCustom)


        CorrectPosition = 0
        CalibrationGridModule.ColumnFlags(finestra) = False


        If CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridContainer).RowIndex >= 0 Then
            ListaInfoCalibrazioniCustom = New List(Of TalvaLor.Calibration.CalibrationInfo)
            CalibrationGridModule.LoadCategoryTwoCalibrations(finestra, False, ListaInfoCalibrazioniCustom)


            ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())
            Call CalibrationComboBox.Nodes.Clear()
            Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
            ' Example: editable flags True, False, True with one entry read give a blank node, the
            ' read name, and "NC  2".
            For time23 As Integer = 1 To DtbCalibrazioniCustom.Length

                If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then

                    CorrectPosition = CorrectPosition + 1
                    If CorrectPosition > ListaInfoCalibrazioniCustom.Count Then
                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), "NC " & Str(CorrectPosition), ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), "", System.Drawing.Color.Black, Nothing))
                    Else

                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName, ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), Convert.ToString(ListaInfoCalibrazioniCustom(CorrectPosition - 1).ProgressiveMemoryMapCalibration1BasedIndex), System.Drawing.Color.Black, Nothing))
                        If ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName <> LandaVik.StringModule.PULISCI_STRINGA(ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName, False, False) Then
                            listanodi(CorrectPosition).Style.BackColor = System.Drawing.Color.Red

                        Else
                            listanodi(CorrectPosition).Style.BackColor = System.Drawing.Color.White
                        End If


                    End If

                Else
                    ' non la tratta
                End If

            Next

            ' Stores the learn entries read from the device in the window state.
            ApplicationState.Calibrations(finestra).ListaInfoCalibrazioniLearnInBase0 = ListaInfoCalibrazioniCustom

            ' Placeholder rebuild used when the combo is still empty, with "NC n" labels numbered
            ' by Convert.ToString.
            If CalibrationComboBox.Nodes.Count = 0 Then
                ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())
                Call CalibrationComboBox.Nodes.Clear()
                Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
                CorrectPosition = 0
                For time23 As Integer = 1 To DtbCalibrazioniCustom.Length

                    If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then

                        CorrectPosition = CorrectPosition + 1

                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), "NC " & Convert.ToString(CorrectPosition), ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), "", System.Drawing.Color.Black, Nothing))

                    Else
                        ' non la tratta
                    End If

                Next
            End If

            CalibrationComboBox.Refresh()
            CalibrationComboBox.Text = CalibrationComboBox.Nodes.Item(0).Cells(0).Text
        Else
            CalibrationComboBox.Refresh()
        End If


    End Sub


    ''' <summary>
    ''' Builds a list with at most one slot. It is filled only when the device database, looked up
    ''' by the selected device's full path, has a setup table. The first entry read becomes node 1
    ''' and is stored as ListaInfoCalibrazioniSetupInBase0. When there is no setup table the combo
    ''' stays cleared.
    ''' </summary>
    Private Sub LoadSetupCalibrationList(ByVal finestra As Integer)

        Dim DtbCalibrazioniCustom() As DataRow
        Dim ListaInfoCalibrazioniCustom As List(Of TalvaLor.Calibration.CalibrationInfo)

        Dim listanodi() As DevComponents.AdvTree.Node
        ReDim DtbCalibrazioniCustom(-1)

        CalibrationGridModule.UpdateEditableCalibrationCount(finestra, SoftwareCategory.SetupCalibration, DtbCalibrazioniCustom)
        CalibrationGridModule.ColumnFlags(finestra) = False
        ReDim listanodi(1)
        Call CalibrationComboBox.Nodes.Clear()

        If CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridContainer).RowIndex >= 0 Then
            ' Turns the selected device's full path name into its index in the device store.
            ' DtbHaTabellaSetup is then checked for that index.
            Dim Indice_DeviceCorrente_InDatabase As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(finestra).Device_selezionato_fullPathDeviceName)

            If ApplicationState.Calibrations(finestra).CalibJalvaNoObj.DtbHaTabellaSetup(Indice_DeviceCorrente_InDatabase) Then

                ListaInfoCalibrazioniCustom = New List(Of TalvaLor.Calibration.CalibrationInfo)
                CalibrationGridModule.ReadCalibrationList(finestra, False, ListaInfoCalibrazioniCustom)
                ' Only the first entry read is shown, even when ReadCalibrationList returns more.
                If ListaInfoCalibrazioniCustom.Count > 0 Then
                    ReDim listanodi(1)
                    Call CalibrationComboBox.Nodes.Clear()
                    Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
                    Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(1), ListaInfoCalibrazioniCustom(0).ECURetrievedName, ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(1), Convert.ToString(ListaInfoCalibrazioniCustom(0).ProgressiveMemoryMapCalibration1BasedIndex), System.Drawing.Color.Black, Nothing))
                End If

                ApplicationState.Calibrations(finestra).ListaInfoCalibrazioniSetupInBase0 = ListaInfoCalibrazioniCustom


                ' When nothing was read, a blank entry and one "NC" placeholder with slot 1's
                ' extension are added, so the list is never left empty in this branch.
                If CalibrationComboBox.Nodes.Count = 0 Then
                    ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())
                    Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
                    Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(1), "NC", ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(1), "", System.Drawing.Color.Black, Nothing))

                End If


                CalibrationComboBox.Refresh()
                CalibrationComboBox.Text = CalibrationComboBox.Nodes.Item(0).Cells(0).Text
            Else
                CalibrationComboBox.Refresh()
            End If

        Else
            CalibrationComboBox.Refresh()
        End If


    End Sub
    ''' <summary>
    ''' Same procedure as the other loaders, but names come from LoadCalibrationByCategory and are
    ''' stored as ListaInfoCalibrazioniMainInBase0. EvidenziaComunicazioneInInfoBar_finestra later
    ''' overwrites this stored list and the node texts when the line comes back. The placeholder
    ''' fallback below leaves the extension column empty.
    ''' </summary>
    Private Sub LoadMapCalibrationList(ByVal finestra As Integer)

        Dim DtbCalibrazioniCustom() As DataRow
        Dim listanodi() As DevComponents.AdvTree.Node
        Dim ListaInfoCalibrazioniCustom As List(Of TalvaLor.Calibration.CalibrationInfo)
        ReDim DtbCalibrazioniCustom(-1)


        CalibrationGridModule.UpdateEditableCalibrationCount(finestra, SoftwareCategory.MapCalibration, DtbCalibrazioniCustom)
        Call CalibrationComboBox.Nodes.Clear()

        CalibrationGridModule.ColumnFlags(finestra) = False
        If CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridContainer).RowIndex >= 0 Then
            Dim CorrectPosition As Integer
            ListaInfoCalibrazioniCustom = New List(Of TalvaLor.Calibration.CalibrationInfo)
            CalibrationGridModule.LoadCalibrationByCategory(finestra, False, ListaInfoCalibrazioniCustom)
            ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())
            Call CalibrationComboBox.Nodes.Clear()
            Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
            CorrectPosition = 0
            For time23 As Integer = 1 To DtbCalibrazioniCustom.Length

                If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then

                    CorrectPosition = CorrectPosition + 1
                    ' Slots beyond the number of entries read keep an "NC n" label, built with Str
                    ' so the label has two spaces, with the slot's extension text.
                    If CorrectPosition > ListaInfoCalibrazioniCustom.Count Then
                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), "NC " & Str(CorrectPosition), ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), "", System.Drawing.Color.Black, Nothing))

                    Else
                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName, ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(CorrectPosition), Convert.ToString(ListaInfoCalibrazioniCustom(CorrectPosition - 1).ProgressiveMemoryMapCalibration1BasedIndex), System.Drawing.Color.Black, Nothing))
                        If ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName <> LandaVik.StringModule.PULISCI_STRINGA(ListaInfoCalibrazioniCustom(CorrectPosition - 1).ECURetrievedName, False, False) Then
                            listanodi(CorrectPosition).Style.BackColor = System.Drawing.Color.Red

                        Else
                            listanodi(CorrectPosition).Style.BackColor = System.Drawing.Color.White

                        End If
                    End If


                Else
                    ' non la tratta
                End If

            Next


            ' The info strip reload in EvidenziaComunicazioneInInfoBar_finestra replaces this same
            ' list.
            ApplicationState.Calibrations(finestra).ListaInfoCalibrazioniMainInBase0 = ListaInfoCalibrazioniCustom

            If CalibrationComboBox.Nodes.Count = 0 Then
                ReDim listanodi(ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount())
                Call CalibrationComboBox.Nodes.Clear()
                Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(0), "", "", "", System.Drawing.Color.Black, Nothing))
                CorrectPosition = 0
                For time23 As Integer = 1 To DtbCalibrazioniCustom.Length

                    If CBool(DtbCalibrazioniCustom(time23 - 1).Item("EditableCalibration")) Then

                        CorrectPosition = CorrectPosition + 1

                        Call CalibrationComboBox.Nodes.Add(TalvaLor.CalibrationModule.AggiungiNodoCalibrazione(CalibrationComboBox, ApplicationState.NodeStyle, listanodi(CorrectPosition), "NC " & Convert.ToString(CorrectPosition), "", "", System.Drawing.Color.Black, Nothing))

                    Else
                        ' non la tratta
                    End If

                Next
            End If
            CalibrationComboBox.Refresh()
            CalibrationComboBox.Text = CalibrationComboBox.Nodes.Item(0).Cells(0).Text
        Else

            CalibrationComboBox.Refresh()
        End If

    End Sub


    ''' <summary>
    ''' True only when the session is online, OptLine is checked, the requested category is not 5
    ''' and the grid has an active row. VB's And evaluates every operand, even after one is False.
    ''' </summary>
    Private Function IsLineModeActive(ByVal finestra As Integer) As Boolean

        Return (AppSettings.CalibrationSession.IsOnline And OptLine.Checked And Not (CInt(ApplicationState.Calibrations(finestra).Requested_Calibration_Category) = 5) And SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra))

    End Function
    ''' <summary>
    ''' Adds the ColumnFlags condition to active line mode. Every list builder here sets that flag
    ''' to False, so this stays False until the flag is set True elsewhere.
    ''' </summary>
    Private Function IsCalibrationListEnabled(ByVal finestra As Integer) As Boolean

        Return IsLineModeActive(finestra) And CalibrationGridModule.ColumnFlags(finestra)

    End Function


    ''' <summary>
    ''' True exactly when the grid has an active row. The finestra argument is not used.
    ''' </summary>
    Public Function SelezioneDeviceReale_da_ListaDeviceSuperGrid(ByVal finestra As Integer) As Boolean

        SelezioneDeviceReale_da_ListaDeviceSuperGrid = False

        If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow Is Nothing Then
            Exit Function
        End If
        SelezioneDeviceReale_da_ListaDeviceSuperGrid = True

    End Function
    ''' <summary>
    ''' Fills the device grid, then restores the last used device and mode from settings. The ByRef
    ''' index starts at -1 and becomes the matching grid row when one is found. The grid's
    ''' SelectionChanged and RowActivated handlers are attached only at the end, so the programmatic
    ''' selection made here does not trigger them. SelectActiveDevice is called explicitly instead.
    ''' </summary>
    Public Sub SISTEMA_SETTAGGI(ByVal finestra As Integer, ByRef IndiceDeviceCorrenteInLista As Integer)

        Dim FileNameSelezionatoDaLinea As String

        IndiceDeviceCorrenteInLista = -1
        CaricaListaDeviceInSuperGrid(finestra)

        Dim TabelType As Integer
        Dim mode As String

        ' mode starts empty and is then used below as the saved device name with its multi-device
        ' ID, both for the match and for extracting the ID.
        mode = ""


        ' Despite its name, TabelType holds the device index returned here, and the match below
        ' uses that index as its upper bound.
        TabelType = DeviceHelpers.DeviceUtilities.ResolveDeviceIndex("Editor", "Device", mode)
        FileNameSelezionatoDaLinea = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(TabelType) ' cercare best match nella lista devices		


        Dim temp_ID_MultiId As String
        temp_ID_MultiId = StartupModule.DeviceXmlStore.InsertMultiDeviceId(FileNameSelezionatoDaLinea, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(mode))

        Dim FILE_TABELLA_TROVATA As Boolean

        FILE_TABELLA_TROVATA = False


        ' IndiceDeviceCorrenteInLista aggiornato in base alle modifiche di lista device

        Cerca_Migliore_Match_Device(IndiceDeviceCorrenteInLista, mode, TabelType, FILE_TABELLA_TROVATA)
        ' Without a match the grid selection is left unchanged and no device is loaded here.
        If FILE_TABELLA_TROVATA Then

            Try
                ' Only a visible row is selected. The active cell goes to the multi-ID column when
                ' that column is shown, and to ValueColumn otherwise. Any exception is only
                ' written to the debug output, and SelectActiveDevice still runs.
                If CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(IndiceDeviceCorrenteInLista), GridRow).Visible Then
                    Me.ListaDeviceSuperGrid.PrimaryGrid.ClearSelectedRows()
                    Me.ListaDeviceSuperGrid.PrimaryGrid.ClearSelectedCells()

                    CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(IndiceDeviceCorrenteInLista), GridRow).IsSelected = True


                    If CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Columns.Item("DeviceMultiIDColumn"), GridColumn).Visible Then

                        Me.ListaDeviceSuperGrid.PrimaryGrid.SetActiveCell(CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(IndiceDeviceCorrenteInLista), GridRow).Cells("DeviceMultiIDColumn"))

                    Else
                        Me.ListaDeviceSuperGrid.PrimaryGrid.SetActiveCell(CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(IndiceDeviceCorrenteInLista), GridRow).Cells("ValueColumn"))

                    End If

                End If

            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

            SelectActiveDevice()

        End If
        Dim valoreletto As Integer
        ' Category 5 always starts in file mode. Otherwise the saved "Editor"/"Mode" value is
        ' used, and Val of a missing or non-numeric value is 0, which also means file mode.
        ' Example: "1" selects line mode.
        If ApplicationState.Calibrations(finestra).Requested_Calibration_Category = 5 Then
            valoreletto = 0
        Else
            valoreletto = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.SettingsFileName, "Editor", "Mode", False)))

        End If
        ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = valoreletto
        UpdateLoadControls(finestra)

        AddHandler ListaDeviceSuperGrid.SelectionChanged, AddressOf Me.ListaDeviceSuperGrid_SelectionChanged

        AddHandler ListaDeviceSuperGrid.RowActivated, AddressOf Me.ListaDeviceSuperGrid_RowActivated


        ' The grid is redrawn once the handlers are attached, and again after it is made visible.
        ListaDeviceSuperGrid.Refresh()


        ListaDeviceSuperGrid.Visible = True
        ListaDeviceSuperGrid.Refresh()

    End Sub
    ''' <summary>
    ''' Searches the grid rows for the device whose file name, with its multi-device ID, matches
    ''' DeviceNameWithMultId, ignoring case. The ByRef outputs change only on a match, so callers
    ''' must set their defaults beforehand. A negative SelectedIndex skips the search.
    ''' </summary>
    Private Sub Cerca_Migliore_Match_Device(ByRef SinglePointedRecord_DevIndex As Integer _
          , ByVal DeviceNameWithMultId As String, ByVal SelectedIndex As Integer, ByRef logicalSinglePointedRecord_Present As Boolean)
        Dim IndicepuntatoInSuperGrid As Integer
        Dim DAL_DB_DevName As String
        If SelectedIndex >= 0 Then
            ' Rows must be in ascending DeviceIndexColumn order, because the scan stops at the
            ' first row whose index exceeds SelectedIndex. Example: with SelectedIndex 7 and rows
            ' indexed 3, 7, 7, 9, the first three rows are compared and the scan ends at 9.
            For IndicepuntatoInSuperGrid = 0 To CType(ListaDeviceSuperGrid.PrimaryGrid.Rows, Primitives.CustomCollection(Of GridElement)).Count - 1

                Dim TheRecordAccordingToDatabaseIndex = CType(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(IndicepuntatoInSuperGrid), GridRow).Cells("DeviceIndexColumn").Value, Integer)

                Dim IndicepuntatoConMultId As String = CType(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(IndicepuntatoInSuperGrid), GridRow).Cells("ValueColumn").Value, String)


                Dim DAL_DB_DevNameWithMultId As String
                DAL_DB_DevName = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(TheRecordAccordingToDatabaseIndex) ' cercare best match nella lista devices		
                ' Builds the candidate name by inserting the multi-device ID taken from the row's
                ' ValueColumn text.
                DAL_DB_DevNameWithMultId = StartupModule.DeviceXmlStore.InsertMultiDeviceId(DAL_DB_DevName, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(IndicepuntatoConMultId))

                If TheRecordAccordingToDatabaseIndex > SelectedIndex Then
                    Exit For
                End If
                ' For a multi-device record with no children, the ID in the row's
                ' DeviceMultiIDColumn is inserted as well before the names are compared. A
                ' multi-device record with children can never match.
                If StartupModule.DeviceXmlStore.GetDevice_MultiDevice(TheRecordAccordingToDatabaseIndex) Then
                    Dim ChildrenCount As Integer = StartupModule.DeviceXmlStore.GetDevice_ChildrenCount(TheRecordAccordingToDatabaseIndex)
                    If ChildrenCount <= 0 Then
                        Dim App_ElvenoId As Integer
                        App_ElvenoId = StartupModule.DeviceXmlStore.GetDevice_ToEcu_App_ELVENO_Id(TheRecordAccordingToDatabaseIndex)
                        Dim temp_multiId As String
                        temp_multiId = CType(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(IndicepuntatoInSuperGrid), GridRow).Cells("DeviceMultiIDColumn").Value, String)

                        Dim DAL_DB_DevNameWithProperMultId As String
                        DAL_DB_DevNameWithProperMultId = StartupModule.DeviceXmlStore.InsertMultiDeviceId(DAL_DB_DevNameWithMultId, temp_multiId)
                        ' Only the file-name part is compared, in upper case. Example: "dev#2"
                        ' matches "C:\x\DEV#2".
                        If System.IO.Path.GetFileName(DAL_DB_DevNameWithProperMultId).ToUpper = DeviceNameWithMultId.ToUpper Then
                            SinglePointedRecord_DevIndex = CShort(IndicepuntatoInSuperGrid)
                            logicalSinglePointedRecord_Present = True
                            Exit For
                        End If
                    End If
                Else
                    If System.IO.Path.GetFileName(DAL_DB_DevNameWithMultId).ToUpper = DeviceNameWithMultId.ToUpper Then
                        SinglePointedRecord_DevIndex = CShort(IndicepuntatoInSuperGrid)
                        logicalSinglePointedRecord_Present = True
                        Exit For
                    End If
                End If


            Next

        End If

    End Sub
    ''' <summary>
    ''' Refills the device grid through MacroAggiornaListaDevice, filtered by the search box text
    ''' and showing the five listed columns. It then locates the row of the last used device and
    ''' adjusts the layout to the number of visible rows. The grid is hidden while it is filled.
    ''' </summary>
    Public Sub CaricaListaDeviceInSuperGrid(ByVal finestra As Integer)


        ListaDeviceSuperGrid.Visible = False
        ListaDeviceSuperGrid.Refresh()
        ' la  lista delle colonne indica quali colonne debbano essere visibili lasciato per compatibilita
        Dim ColList As List(Of String)
        ColList = New List(Of String)
        ColList.Add("ValueColumn")
        ColList.Add("DeviceVersionColumn")
        ColList.Add("DeviceMultiIDColumn")
        ColList.Add("EncryptionColumn")
        ColList.Add("DescriptionColumn")


        Dim sw As Stopwatch = New Stopwatch

        sw.Start()

        ApplicationState.Calibrations(finestra).JalvaNoObj.MacroAggiornaListaDevice(CalibrationMessaging.CalibrationBridge.GetCalibrationWindowName(), ListaDeviceSuperGrid, StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, True, SearchTextBox.Text, ColList, StartupModule.AlterDeviceMode, Me.Cursor, True, False, True, ApplicationState.Calibrations(finestra).default_Calibration_Category, AppSettings.CalibrationSession.AppVersion)


        sw.Restart()

        ListaDeviceSuperGrid.Visible = True
        sw.Restart()

        ' Runs after the grid is visible again, and before UpdateLayoutForVisibleRows counts the
        ' visible rows.
        ApplicationState.Calibrations(finestra).JalvaNoObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)

        sw.Restart()
        UpdateLayoutForVisibleRows()

        sw.Stop()
    End Sub

    ''' <summary>
    ''' Updates the info strip: colours, text and tooltip for the selected device's connection, the
    ''' modified marker, the session label, and a reload of slot names when the line recovers. It
    ''' exits early if there is no device key, the key is unknown to DevIDVAR, or a write operation
    ''' is in progress. Controls are updated only when their value changes, and the strip is redrawn
    ''' only if something changed. Timer1_Tick calls it on every tick.
    ''' </summary>
    Public Sub EvidenziaComunicazioneInInfoBar_finestra()

        Dim Change As Boolean
        Dim warnerror As String
        Dim bitratewarn As String

        Dim sessionstring As String
        Dim sessionstringtooltip As String
        Dim finestra As Integer
        Dim StringaVuota As String

        finestra = windowIndex

        sessionstring = ""
        sessionstringtooltip = ""
        Dim DefaultInfoStripColor As System.Drawing.Color
        Dim DefaultInfoStripColor_ForeColor As System.Drawing.Color
        DefaultInfoStripColor = System.Drawing.Color.WhiteSmoke
        DefaultInfoStripColor_ForeColor = System.Drawing.Color.Black

        If ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey Is Nothing Then
            Exit Sub
        End If
        If ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey = "" Then
            Exit Sub

        End If
        If ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR.ContainsKey(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey) = False Then
            Exit Sub
        End If


        If StartupModule.ActiveCalibrationModifier.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone Then
            Exit Sub
        End If

        Dim OldCyclePhase As Integer
        OldCyclePhase = 0
        Dim OldColorIsOneLine As Boolean
        ' Remembers the previous line state, so that a change from bad to good can be detected at
        ' the end.
        OldColorIsOneLine = lineStateOk
        Dim calTableslNo0OnetableNascosto As Integer
        calTableslNo0OnetableNascosto = ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType
        Select Case calTableslNo0OnetableNascosto
            ' In file mode the line is treated as good. The text is the table file name without
            ' extension, and the tooltip is the full path.
            Case 0 ' automatic file

                lineStateOk = True
                OldColorIsOneLine = True
                DefaultInfoStripColor = System.Drawing.Color.WhiteSmoke
                DefaultInfoStripColor_ForeColor = System.Drawing.Color.Black
                sessionstring = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ApplicationState.Calibrations(finestra).file_tabella)
                sessionstringtooltip = ApplicationState.Calibrations(finestra).file_tabella

            Case Else ' Line or still nothing set
                ' Line mode that is not active shows no text and leaves the tooltip empty.
                If Not IsLineModeActive(finestra) Then
                    lineStateOk = True
                    DefaultInfoStripColor = System.Drawing.Color.WhiteSmoke
                    DefaultInfoStripColor_ForeColor = System.Drawing.Color.Black
                    sessionstring = ""

                Else

                    StringaVuota = ""

                    ' Devices that use extended CAN IDs get " (29BIT)" appended after the two IDs.
                    If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).App_Extended_CAN_Id_Flag Then

                        StringaVuota = ""
                    Else
                        StringaVuota = " (29BIT)"

                    End If

                    Dim SequenceErrorDeviodeId As String
                    Dim SucbType As String
                    ' A source error above Application puts "FW error: " and its details in the
                    ' tooltip and uses "?FW" as the marker in the text. Otherwise the tooltip is
                    ' empty and the marker is "?".
                    If (ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).SourceError > ECUsAndFWVersion.VersionsSource.Application) Then
                        SequenceErrorDeviodeId = "FW error: "
                        Select Case ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).SourceError

                            Case ECUsAndFWVersion.VersionsSource.device_part_number
                                SequenceErrorDeviodeId = SequenceErrorDeviodeId + vbCrLf & "DEV FW ID:" & ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).SourceIDValue & vbCrLf & "ECU FW ID:" & ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).SourceErrorText
                            Case ECUsAndFWVersion.VersionsSource.sw_part_number

                                SequenceErrorDeviodeId = SequenceErrorDeviodeId & "DEV FW ID ?"
                        End Select

                        SucbType = "?FW"
                    Else
                        SequenceErrorDeviodeId = ""
                        SucbType = "?"

                    End If

                    If AppSettings.CalibrationSession.IsOnline Then
                        ' With a valid static table address, the text starts "ID <->". When the
                        ' address is not valid, the strip is always yellow on red and the text
                        ' uses the "?" or "?FW" marker instead.
                        If ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).StaticTableStartAddress.IsOK() Then

                            If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineState_Application Then
                                ' A "!" is placed on both sides of the line string when the line
                                ' state is bad. When it is good, ApplicationState.CurrentFileName
                                ' is set to the line string.
                                warnerror = "!"
                            Else
                                warnerror = ""
                                ApplicationState.CurrentFileName = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application
                            End If

                            ' The same for the bitrate. A good state copies the bitrate into
                            ' ApplicationState.SelectedIndex, and CaricaDeviceSelezionato compares
                            ' that value before waiting for a bitrate change.
                            If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRateState_Application Then
                                bitratewarn = "!"
                            Else
                                bitratewarn = ""
                                ApplicationState.SelectedIndex = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application


                            End If

                            ' Either bad state turns the strip yellow with red text and sets
                            ' lineStateOk to False.
                            If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineState_Application _
                                Or Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRateState_Application Then
                                lineStateOk = False
                                DefaultInfoStripColor = System.Drawing.Color.Yellow
                                DefaultInfoStripColor_ForeColor = System.Drawing.Color.Red

                            Else
                                lineStateOk = True
                                DefaultInfoStripColor = System.Drawing.Color.WhiteSmoke
                                DefaultInfoStripColor_ForeColor = System.Drawing.Color.Black

                            End If

                            Dim strLineataSeparat As String
                            strLineataSeparat = "<->"

                            OldCyclePhase = 1
                            Dim strpref As String

                            strpref = ""
                            ' The bitrate is shown only for lines other than Edc16. Example: line
                            ' string "X" in a bad state and bitrate 500 in a good state end the
                            ' text with ",!X!,500".
                            If Not Trim(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application) = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.Edc16) Then
                                strpref = "," & bitratewarn & Trim(CStr(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application)) & bitratewarn
                            End If

                            ' Each CAN ID is formatted as "0x" plus its hex digits before being
                            ' passed to F_CANK_Id. The answer ID follows the request ID, separated
                            ' by a comma.
                            sessionstring = "ID " & strLineataSeparat & " " & ApplicationState.Calibrations(finestra).CalibJalvaNoObj.F_CANK_Id("0x" & Hex$(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DB_AskBaseCANId_Application)) & "," & ApplicationState.Calibrations(finestra).CalibJalvaNoObj.F_CANK_Id("0x" & Hex$(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DB_AnswerBaseCANId_Application)) & StringaVuota & "," & warnerror & Trim(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application) & warnerror & strpref
                            sessionstringtooltip = SequenceErrorDeviodeId


                        Else
                            lineStateOk = False
                            DefaultInfoStripColor = System.Drawing.Color.Yellow
                            DefaultInfoStripColor_ForeColor = System.Drawing.Color.Red

                            If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineState_Application Then
                                warnerror = "!"
                            Else
                                warnerror = ""
                                ApplicationState.CurrentFileName = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application
                            End If

                            If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRateState_Application Then
                                bitratewarn = "!"
                            Else
                                bitratewarn = ""
                                ApplicationState.SelectedIndex = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application

                            End If

                            Dim strpref As String
                            strpref = ""
                            If Not Trim(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application) = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.Edc16) Then
                                strpref = "," & bitratewarn & Trim(CStr(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application)) & bitratewarn
                            End If

                            sessionstring = "ID  " & SucbType & "  " & ApplicationState.Calibrations(finestra).CalibJalvaNoObj.F_CANK_Id("0x" & Hex$(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DB_AskBaseCANId_Application)) & "," & ApplicationState.Calibrations(finestra).CalibJalvaNoObj.F_CANK_Id("0x" & Hex$(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DB_AnswerBaseCANId_Application)) & StringaVuota & "," & warnerror & Trim(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application) & warnerror & strpref
                            sessionstringtooltip = SequenceErrorDeviodeId
                        End If

                    Else

                        ' Offline branch: builds the same text with the "?" or "?FW" marker, and
                        ' colours the strip by the line and bitrate states.
                        If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineState_Application Then
                            warnerror = "!"
                        Else
                            warnerror = ""
                            ApplicationState.CurrentFileName = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application
                        End If

                        If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRateState_Application Then
                            bitratewarn = "!"
                        Else
                            bitratewarn = ""
                            ApplicationState.SelectedIndex = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application


                        End If

                        If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineState_Application Or Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRateState_Application Then
                            lineStateOk = False
                            DefaultInfoStripColor = System.Drawing.Color.Yellow
                            DefaultInfoStripColor_ForeColor = System.Drawing.Color.Red
                        Else
                            lineStateOk = True
                            DefaultInfoStripColor = System.Drawing.Color.WhiteSmoke
                            DefaultInfoStripColor_ForeColor = System.Drawing.Color.Black

                        End If

                        Dim strpref As String
                        strpref = ""
                        If Not Trim(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application) = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.Edc16) Then
                            strpref = "," & bitratewarn & Trim(CStr(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application)) & bitratewarn
                        End If


                        sessionstring = "ID  " & SucbType & "  " & ApplicationState.Calibrations(finestra).CalibJalvaNoObj.F_CANK_Id("0x" & Hex$(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DB_AskBaseCANId_Application)) & "," & ApplicationState.Calibrations(finestra).CalibJalvaNoObj.F_CANK_Id("0x" & Hex$(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DB_AnswerBaseCANId_Application)) & StringaVuota & "," & warnerror & Trim(ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application) & warnerror & strpref
                        sessionstringtooltip = SequenceErrorDeviodeId

                    End If

                End If

        End Select

        ' lastCyclePhase keeps 1 only after the online branch with a valid address; every other
        ' path stores 0.
        If Not OldCyclePhase = lastCyclePhase Then
            lastCyclePhase = OldCyclePhase
        End If

        Dim SinglePointedDevieCode As String
        SinglePointedDevieCode = ""
        ' "!" is shown while the window's table has unsaved modifications.
        If ApplicationState.GetTableModified(finestra) Then
            SinglePointedDevieCode = "!"
        End If
        If Not (InfoStatusStrip_Changed.Text = SinglePointedDevieCode) Then
            InfoStatusStrip_Changed.Text = SinglePointedDevieCode
            Change = True
        End If
        If Not (InfoStatusStrip_Name.BackColor = DefaultInfoStripColor) Then
            InfoStatusStrip_Name.BackColor = DefaultInfoStripColor
            Change = True
        End If
        If Not (InfoStatusStrip_Name.ForeColor = DefaultInfoStripColor_ForeColor) Then
            InfoStatusStrip_Name.ForeColor = DefaultInfoStripColor_ForeColor
            Change = True
        End If

        If ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey = "" Then
            InfoStatusStrip_Name.Visible = True

        Else
            If ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR.ContainsKey(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey) Then
                ' When online, the name label is hidden if the bitrate, data bitrate or line
                ' string is missing, or if an explicit load was requested and the editor has not
                ' finished loading.
                If AppSettings.CalibrationSession.IsOnline And (ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey = "" Or ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).BitRate_Application = 0 Or ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).DataBitRate_Application = 0 Or ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey).LineString_Application = "" Or (ApplicationState.Calibrations(finestra).richiesta_esplicita_di_caricamento And Not ApplicationState.Calibrations(finestra).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE)) Then
                    InfoStatusStrip_Name.Visible = False
                Else
                    InfoStatusStrip_Name.Visible = True
                End If
            Else
                InfoStatusStrip_Name.Visible = True
            End If
        End If
        If Not (InfoStatusStrip_Name.Text = sessionstring) Then
            InfoStatusStrip_Name.Text = sessionstring

            Change = True
        End If

        If Not (InfoStatusStrip_Name.ToolTipText = sessionstringtooltip) Then
            InfoStatusStrip_Name.ToolTipText = sessionstringtooltip

            Change = True
        End If
        ' The device key is stored in the label's Tag, and ShowElfTip uses it to find the device
        ' when the label is clicked.
        If Not (CStr(InfoStatusStrip_Name.Tag) = ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey) Then
            InfoStatusStrip_Name.Tag = ApplicationState.Calibrations(finestra).Device_selezionato_DeviceKey
        End If
        ' A session with StartTick above 0 shows device, category name, extension and absolute
        ' slot index, separated by commas, on a gold label.
        If ApplicationState.Calibrations(finestra).SessionDataLocalCopy.StartTick > 0 Then
            Dim mystring As String
            mystring = (CStr(ApplicationState.Calibrations(finestra).SessionDataLocalCopy.FullDeviceNameWithMultiIDAndElf)).Trim & "," & GallaNor.ECTCalibrationMethods.CalibrationCategoryName(ApplicationState.Calibrations(finestra).SessionDataLocalCopy.CalibrationCategory) & "," & (CStr(ApplicationState.Calibrations(finestra).SessionDataLocalCopy.CalibrationExtensionWithoutStartingDot)).Trim & "," & CStr(ApplicationState.Calibrations(finestra).SessionDataLocalCopy.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex).Trim
            If Not InfoStatusStrip_SessionLabel.Text = mystring Then
                separatornamesession.Text = "-"
                InfoStatusStrip_SessionLabel.BackColor = System.Drawing.Color.Gold
                InfoStatusStrip_SessionLabel.Text = mystring
                Change = True
            End If
        Else
            If Not (InfoStatusStrip_SessionLabel.Text = "") Then
                separatornamesession.Text = ""
                InfoStatusStrip_SessionLabel.Text = ""
                Change = True
            End If
        End If


        ' Runs only when the line has just become good and the slot list is enabled. The names are
        ' read again and written into nodes 1 to n in order, so the combo must hold at least n + 1
        ' nodes.
        If lineStateOk Then

            If Not OldColorIsOneLine Then

                If IsCalibrationListEnabled(finestra) Then
                    Dim listaricaricata As List(Of TalvaLor.Calibration.CalibrationInfo)
                    listaricaricata = New List(Of TalvaLor.Calibration.CalibrationInfo)
                    ' The load result becomes the new line state. A failed reload leaves it False,
                    ' so the next tick tries again.
                    lineStateOk = CalibrationGridModule.LoadCalibrationByCategory(finestra, True, listaricaricata)
                    If lineStateOk Then

                        Dim i As Integer
                        For i = 1 To listaricaricata.Count
                            Me.CalibrationComboBox.Nodes.Item(i).Cells(0).Text = listaricaricata(i - 1).ECURetrievedName
                            If listaricaricata(i - 1).ECURetrievedName <> LandaVik.StringModule.PULISCI_STRINGA(listaricaricata(i - 1).ECURetrievedName, False, False) Then
                                CalibrationComboBox.Nodes.Item(i).Style.BackColor = System.Drawing.Color.Red

                            Else
                                CalibrationComboBox.Nodes.Item(i).Style.BackColor = System.Drawing.Color.White
                            End If

                        Next
                        ApplicationState.Calibrations(finestra).ListaInfoCalibrazioniMainInBase0 = listaricaricata
                    End If


                End If
            End If

        End If
        If Change Then
            InfoStatusStrip.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Clicking the connection label opens ShowElfTip only when the label has a tooltip, that is, a
    ''' firmware error description.
    ''' </summary>
    Private Sub InfoStatusStrip_Name_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InfoStatusStrip_Name.Click
        Dim infolo As System.Windows.Forms.ToolStripStatusLabel
        infolo = CType(eventSender, System.Windows.Forms.ToolStripStatusLabel)

        If Not infolo.ToolTipText = "" Then
            Call ShowElfTip(infolo)
        End If

    End Sub

    ''' <summary>
    ''' For devices marked ElfOriented, shows message 300 with the tooltip text as a yes/no
    ''' question. On Yes it scans for the device whose key is stored in the label's Tag. A failed
    ''' scan shows message 301. A successful scan shows message 302 if it found a device that is not
    ''' selected, otherwise message 303, each with the scan's error text.
    ''' </summary>
    Public Sub ShowElfTip(ByVal infolo As System.Windows.Forms.ToolStripStatusLabel)

        Dim keypreso As Object
        Dim finestra As Integer
        Dim MessaggioErrore As String
        Dim MyMsgBoxResult As MsgBoxResult

        finestra = windowIndex
        keypreso = infolo.Tag
        ' The Tag must hold a key present in DevIDVAR, because it is looked up directly.
        If Not ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(CType(keypreso, String)).ElfOriented Then Exit Sub
        If Not infolo.ToolTipText = "" Then

            Dim tempstring1(0) As String

            tempstring1(0) = infolo.ToolTipText
            MyMsgBoxResult = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 300, tempstring1)
            If MyMsgBoxResult = MsgBoxResult.Yes Then
                MessaggioErrore = ""
                Dim resultoci As Integer
                resultoci = 0
                Dim unselecteddeviceFound As Boolean
                If Not StartupModule.DeviceScanner.ScanForDevices(ApplicationState.Calibrations(finestra).ECTCommObj, StartupModule.DeviceXmlStore, CalibrationMessaging.CalibrationBridge.GetCalibrationWindowName(), StartupModule.AlterDeviceMode, CStr(keypreso), MessaggioErrore, resultoci, unselecteddeviceFound) Then
                    App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Exclamation, 301, Nothing)
                Else
                    If unselecteddeviceFound Then
                        MyMsgBoxResult = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Exclamation, 302, New String() {MessaggioErrore})
                    Else
                        MyMsgBoxResult = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Exclamation, 303, New String() {MessaggioErrore})

                    End If
                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the device of the grid's active row and enables the controls that need one. The device
    ''' name is ValueColumn, plus "#" and the multi-ID when there is one: "DEV" with multi-ID "2"
    ''' becomes "DEV#2". It always finishes with UpdateLoadControls, which may disable the file
    ''' button again, for example when there are no descriptors.
    ''' </summary>
    Public Sub Azione_su_ListaDeviceSuperGrid(ByVal finestra As Integer, Optional ByVal ForzaAggiornamento As Boolean = False, Optional ByVal Passaggio_OnOff_OffOn_Line As Boolean = False)

        Dim ttcs As String


        If Not (ListaDeviceSuperGrid.PrimaryGrid.ActiveRow Is Nothing) Then
            NewCalib.Enabled = True
            LoadCalibrationFromFile.Enabled = True
            ListaDescrittori.Enabled = True

            Dim myrow As GridRow
            myrow = CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridRow)

            Dim the_ID_DatabaseKey As Integer
            Dim MultiID As String
            the_ID_DatabaseKey = CType(myrow.Cells("DeviceIndexColumn").Value, Integer)
            ttcs = CType(myrow.Cells("ValueColumn").Value, String)
            MultiID = CType(myrow.Cells("DeviceMultiIDColumn").Value, String)
            If Not MultiID = "" Then
                ttcs = ttcs & "#" & MultiID
            End If

            ' With ForzaAggiornamento set, the device is reloaded even if nothing about it
            ' changed.
            CaricaDeviceSelezionato(finestra, ForzaAggiornamento, the_ID_DatabaseKey, ttcs)
        End If
        UpdateLoadControls(finestra)

    End Sub

    ''' <summary>
    ''' Applies the device at row tti of the Devices table to the window state and reloads its
    ''' descriptors and slot list. It stops silently if the device file does not exist. Work is done
    ''' only if forced, if the path, ELF name or description differs from the stored ones, or if no
    ''' descriptors are loaded. Paths and descriptions are compared without regard to case.
    ''' </summary>
    Private Sub CaricaDeviceSelezionato(ByVal finestra As Integer, ByVal ForzaAggiornamento As Boolean, ByVal tti As Integer, ByVal ttcs As String)

        Dim new_selectdevice_del_frmeditor As String
        Dim NewdeviceDescription As String

        new_selectdevice_del_frmeditor = UCase(Trim(CStr(ApplicationState.Calibrations(finestra).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(tti).Item("ELFName"))))
        NewdeviceDescription = UCase(Trim(CStr(ApplicationState.Calibrations(finestra).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(tti).Item("Description"))))


        Dim nomefilecartriferimento As String = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(CInt(tti))
        If Not System.IO.File.Exists(nomefilecartriferimento) Then
            Exit Sub
        End If

        ' The path checked for existence has no multi-device ID. The stored path has the ID from
        ' ttcs inserted, and CleanMultiDeviceSuffix removes it again before the macro read below.
        nomefilecartriferimento = StartupModule.DeviceXmlStore.InsertMultiDeviceId(nomefilecartriferimento, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(ttcs))


        If ForzaAggiornamento Or Not (ApplicationState.Calibrations(finestra).Device_selezionato_fullPathDeviceName.ToUpper = nomefilecartriferimento.ToUpper) Or Not (ApplicationState.Calibrations(finestra).device_selezionato_nomeELF = new_selectdevice_del_frmeditor) Or Not (ApplicationState.Calibrations(finestra).device_selezionato_descrizione_IDSymbol.ToUpper = NewdeviceDescription.ToUpper) Or ListaDescrittori.Items.Count = 0 Then
            Dim Index_Dispositivo As Integer

            Index_Dispositivo = tti
            If Not (Index_Dispositivo < 0) Then
                Dim IsEncrypted As Boolean
                Dim IsChecksummedEncrypted As Boolean
                IsEncrypted = False
                IsChecksummedEncrypted = False
                ApplicationState.Calibrations(finestra).CalibJalvaNoObj.GetDevice_IsEncrypted(Index_Dispositivo, IsEncrypted, IsChecksummedEncrypted)
                ApplicationState.Calibrations(finestra).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = IsEncrypted
                ApplicationState.Calibrations(finestra).Device_selezionato_fullPathDeviceName = nomefilecartriferimento
                ApplicationState.Calibrations(finestra).device_selezionato_nomeELF = UCase(Trim(CStr(ApplicationState.Calibrations(finestra).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(Index_Dispositivo).Item("ELFName"))))
                ApplicationState.Calibrations(finestra).device_selezionato_descrizione_IDSymbol = Trim$(CStr(ApplicationState.Calibrations(finestra).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(Index_Dispositivo).Item("Description")))
                ' FileDate must be convertible with CDate, or this assignment throws.
                ApplicationState.Calibrations(finestra).device_selezionato_data = CDate(ApplicationState.Calibrations(finestra).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(Index_Dispositivo).Item("FileDate"))


                If SelezioneDeviceReale_da_ListaDeviceSuperGrid(finestra) Then
                    ' Saves the device as the "Editor"/"Device" setting, which SISTEMA_SETTAGGI
                    ' reads back when the form opens.
                    DeviceHelpers.DeviceUtilities.SaveDeviceSettings("Editor", "Device", nomefilecartriferimento)
                End If
                Dim fortemp As System.Windows.Forms.Cursor
                fortemp = System.Windows.Forms.Cursor.Current
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim descrittoriList As DataSet
                descrittoriList = New DataSet
                Dim Logical_Elf_Present As Boolean = False

                Dim logicalSinglePointedRecord_Present As Boolean = False
                Dim FileName As String = ""

                ' Descriptors and device settings are loaded only if the macro read succeeds.
                ' Otherwise the old descriptor list stays, while the device fields above are
                ' already updated.
                If StartupModule.DeviceXmlStore.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, descrittoriList, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(nomefilecartriferimento), Logical_Elf_Present, logicalSinglePointedRecord_Present, False, FileName, Not StartupModule.DeviceAlterFlag, IsEncrypted, IsChecksummedEncrypted, False, True) Then
                    DeviceSettings.DeviceSettingsLoader.LoadDeviceSettings(finestra, descrittoriList, IsEncrypted, ttcs, ApplicationState.Calibrations(finestra).Device_selezionato_fullPathDeviceName)
                    AggiornaListaDescrittori(descrittoriList)
                End If

                descrittoriList.Dispose()

                ApplicationState.Calibrations(finestra).BasicCalibrationInfo.Devicename = ttcs
                ' ttcs must be a key in DevIDVAR, because it is used directly for this lookup.
                ApplicationState.Calibrations(finestra).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).BasicCalibrationInfo.Devicename).ElfOriented
                If AppSettings.CalibrationSession.IsOnline Then
                    If ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = 1 Then
                        ' When online in line mode, a saved bitrate above 0 that differs from the
                        ' device's bitrate makes the UI thread wait 2000 ms before the slot list
                        ' is rebuilt.
                        If Not (ApplicationState.SelectedIndex <= 0) Then
                            If Not ApplicationState.SelectedIndex = ApplicationState.Calibrations(finestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(finestra).BasicCalibrationInfo.Devicename).BitRate_Application Then
                                Threading.Thread.Sleep(2000)
                            End If
                        End If
                    End If
                End If
                ' Caricamento tabelle linea/file automatico


                Aggiorna_lista_tabelle(finestra)

                System.Windows.Forms.Cursor.Current = fortemp

            End If

        End If

    End Sub
    Private Sub Opener_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ''' <summary>
    ''' Stops the timer and detaches the four handlers that were attached at run time in Opener_Load
    ''' and SISTEMA_SETTAGGI.
    ''' </summary>
    Private Sub Opener_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False

        RemoveHandler ListaDeviceSuperGrid.SelectionChanged, AddressOf Me.ListaDeviceSuperGrid_SelectionChanged

        RemoveHandler ListaDeviceSuperGrid.RowActivated, AddressOf Me.ListaDeviceSuperGrid_RowActivated


        RemoveHandler OptFile.CheckedChanged, AddressOf OptFile_CheckedChanged

        RemoveHandler CalibrationComboBox.SelectedIndexChanged, AddressOf Me.CalibrationComboBox_SelectedIndexChanged


    End Sub


    ''' <summary>
    ''' Escape stops the timer and closes the form without loading anything.
    ''' </summary>
    Private Sub Opener_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Timer1.Enabled = False
                Me.Close()


        End Select

    End Sub
    ''' <summary>
    ''' The order is required. SISTEMA_SETTAGGI fills the grid and restores the device and mode, and
    ''' the saved mode is applied next. The OptFile and combo handlers are attached only afterwards,
    ''' so this setup does not start a mode switch or a slot load. The online state is captured
    ''' before SelectActiveDevice and the timer start, so the first tick does not see a change.
    ''' </summary>
    Private Sub Opener_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Timer1.Enabled = False

        ' Loads the form's texts for the current language under the "frmWinEditor" key.
        Call IxneLor.FormAndControlModule.Carico_lingua_form(StartupModule.SettingsDataSet, ApplicationState.LanguageCode, Me, "frmWinEditor", False)
        Dim oo As Integer
        SISTEMA_SETTAGGI(windowIndex, oo)
        OptFile_CheckedChanged_Code(ApplicationState.Calibrations(windowIndex).BasicCalibrationInfo.TabelType = 0)

        AddHandler OptFile.CheckedChanged, AddressOf OptFile_CheckedChanged

        AddHandler CalibrationComboBox.SelectedIndexChanged, AddressOf Me.CalibrationComboBox_SelectedIndexChanged
        ToolTip1.SetToolTip(CalibrationComboBox, App.Menus.MenuTextHelper.GetMenuItemText("ToolTip", "CALIBRATIONLIST", Nothing))
        ToolTip1.SetToolTip(LoadCalibrationFromFile, App.Menus.MenuTextHelper.GetMenuItemText("ToolTip", "BROWSEFORCALIBRATION", Nothing))
        ToolTip1.SetToolTip(NewCalib, App.Menus.MenuTextHelper.GetMenuItemText("ToolTip", "NEWCALIBRATION", Nothing))
        previousOnlineState = AppSettings.CalibrationSession.IsOnline
        SelectActiveDevice()
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Loads the slot the user picked in the line list. Nothing happens when a calibration is
    ''' already loaded, when the blank entry is picked, when the editor has not fully loaded, or
    ''' while a list is being rebuilt. The node's cindex cell must parse as an integer. If it does
    ''' not, or SetCalibrationMemoryIndex fails, the form stays open. On success the handler
    ''' detaches itself before closing, so the close cannot start a second load.
    ''' </summary>
    Public Sub CalibrationComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim finestra As Integer
        If windowIndex < 0 Then
            Exit Sub
        End If
        finestra = windowIndex
        If ApplicationState.Calibrations(finestra).CalibrazioneCaricata Then
            Exit Sub
        End If

        Dim NewcalibEntry As Integer
        Dim indexmax As Integer
        NewcalibEntry = CalibrationComboBox.SelectedIndex
        ' Count of all nodes, including the blank entry. Example: a blank entry and three slots
        ' give 4.
        indexmax = CalibrationComboBox.Nodes.Count


        If NewcalibEntry <= 0 Then
            Exit Sub
        End If
        If Not ApplicationState.Calibrations(finestra).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then
            Exit Sub

        End If
        If ApplicationState.Calibrations(finestra).aggiornamento_lista_tabelle_in_corso Then
            Exit Sub
        End If

        Dim new_selectdevice_del_frmeditor_family_id As Integer



        ' The window index itself is passed as the family ID.
        new_selectdevice_del_frmeditor_family_id = finestra

        If Not CalibrationGridModule.IsLoaded Then

            Dim nametext As String
            Dim IDtext As String
            nametext = CalibrationComboBox.Nodes.Item(NewcalibEntry).Cells("cname").Text
            IDtext = CalibrationComboBox.Nodes.Item(NewcalibEntry).Cells("cindex").Text

            Dim ValueIntProgressive As Integer
            ValueIntProgressive = -1
            If Integer.TryParse(IDtext, ValueIntProgressive) Then


                ApplicationState.Calibrations(finestra).descriptorName = ListaDescrittori.Text
                Me.Visible = False
                If Not AppOptions.CalibrationManager.SetCalibrationMemoryIndex(new_selectdevice_del_frmeditor_family_id, ValueIntProgressive, indexmax, nametext, False) Then
                    Me.Visible = True
                Else


                    ApplicationState.Calibrations(finestra).NewToBeSaved = False

                    RemoveHandler CalibrationComboBox.SelectedIndexChanged, AddressOf Me.CalibrationComboBox_SelectedIndexChanged

                    Timer1.Enabled = False
                    Me.Close()


                End If


            Else
                Me.Visible = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the slot list with names read from the device, but only once the window's device
    ''' descriptor is ready. Otherwise the current list stays.
    ''' </summary>
    Public Sub OnLineCalibrationNamesRefreshCode(ByVal myWindowIndex As Integer, ByVal NomeDescrittoreDefault As String)

        Dim finestra As Integer
        finestra = myWindowIndex

        If App.Security.CalibrationWindowManager.IsDeviceDescriptorReady(finestra) Then

            Aggiorna_lista_tabelle_puro(finestra, NomeDescrittoreDefault)

        End If
    End Sub

    ''' <summary>
    ''' Sizes the three combo columns from the control width. The width is reduced by 20, raised to
    ''' at least 100, then reduced by 20 again. Example: width 300 gives 260. If any slot has an
    ''' extension name, columns 0 and 1 get CInt(260 * 2/3) = 173 and CInt(260 / 3) = 87. Otherwise
    ''' column 0 gets all 260 and column 1 is hidden. Column 2 is always 20. A width of 90 gives 80.
    ''' </summary>
    Public Sub ResizeComboBox()
        Dim columnWidth As Integer

        CalibrationComboBox.ColumnsVisible = False

        columnWidth = CalibrationComboBox.Width - 20
        If columnWidth < 100 Then columnWidth = 100
        columnWidth = columnWidth - 20
        If windowIndex < 0 Then
            CalibrationComboBox.Columns.Item(0).Width.Absolute = CInt(columnWidth * 1)
            CalibrationComboBox.Columns.Item(1).Width.Absolute = 0
            CalibrationComboBox.Columns.Item(2).Width.Absolute = 20


        Else
            Dim finestra As Integer
            finestra = windowIndex
            Dim hasName As Boolean = False
            For i As Integer = 1 To ApplicationState.Calibrations(finestra).GetMaxOnLineEditorEnabledCalibrationCount()
                If ApplicationState.Calibrations(finestra).CategoryAndExtCalibration1BasedArray(i) <> "" Then
                    hasName = True
                End If
            Next
            If hasName Then
                CalibrationComboBox.Columns.Item(0).Width.Absolute = CInt(columnWidth * (2 / 3))
                CalibrationComboBox.Columns.Item(1).Width.Absolute = CInt(columnWidth * (1 / 3))
                CalibrationComboBox.Columns.Item(2).Width.Absolute = 20

            Else
                CalibrationComboBox.Columns.Item(0).Width.Absolute = CInt(columnWidth * 1)
                CalibrationComboBox.Columns.Item(1).Width.Absolute = 0
                CalibrationComboBox.Columns.Item(2).Width.Absolute = 20


            End If


        End If

    End Sub
    ''' <summary>
    ''' Runs periodically while the form is open. It enables the grid again, reloads the device when
    ''' the session switches between online and offline, and refreshes the info strip. It closes the
    ''' form when either shared flag is raised, clearing the flag first so that it acts only once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        If Not (ListaDeviceSuperGrid.Enabled) Then

            ListaDeviceSuperGrid.Enabled = True
        End If

        If Not (AppSettings.CalibrationSession.IsOnline = previousOnlineState) Then
            Azione_su_ListaDeviceSuperGrid(windowIndex, False, False)
            previousOnlineState = AppSettings.CalibrationSession.IsOnline
        End If

        EvidenziaComunicazioneInInfoBar_finestra()
        If CalibrationMessaging.CalibrationBridge.CalibrationFlagThree Then
            CalibrationMessaging.CalibrationBridge.CalibrationFlagThree = False
            Timer1.Enabled = False
            Me.Close()
        End If

        If AppSettings.CalibrationSession.OpenerFormFound Then
            AppSettings.CalibrationSession.OpenerFormFound = False
            Timer1.Enabled = False
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' Fills the descriptor list with the IDs from the CalibrationTypes table whose Category equals
    ''' the requested category, and mirrors them into the window's DescriptorList. It then selects
    ''' the saved default descriptor, or the first one if there is no match. Without that table only
    ''' the disabling at the top happens.
    ''' </summary>
    Public Sub AggiornaListaDescrittori(ByVal dbdevice As DataSet)
        Dim finestra As Integer
        finestra = windowIndex
        CalibrationComboBox.Enabled = False
        ListaDescrittori.Enabled = False
        ' UpdateLoadControls recomputes CalibrationComboBox.Enabled here, so the combo's state
        ' depends on IsCalibrationListEnabled rather than on the line above.
        UpdateLoadControls(windowIndex)


        If dbdevice.Tables.Contains("CalibrationTypes") Then
            updatingDescriptorList = True

            ListaDescrittori.Items.Clear()
            ApplicationState.Calibrations(finestra).DescriptorList.Clear()
            Dim descriptorRows() As DataRow
            ReDim descriptorRows(-1)

            ' Example: a requested category whose value is 2 gives the filter "Category=2".
            descriptorRows = dbdevice.Tables("CalibrationTypes").Select("Category=" & CStr(CInt(ApplicationState.Calibrations(windowIndex).Requested_Calibration_Category)))

            For i As Integer = 0 To descriptorRows.Length - 1
                Dim newrow As DataRow = descriptorRows(i)
                ListaDescrittori.Items.Add(newrow.Item("ID"))
                ApplicationState.Calibrations(finestra).DescriptorList.Add(newrow.Item("ID").ToString)
            Next

            If ListaDescrittori.Items.Count = 0 Then
                ListaDescrittori.Enabled = False
                CalibrationComboBox.Enabled = False
            Else
                Dim trovato As Boolean = False
                For i As Integer = 0 To ListaDescrittori.Items.Count - 1
                    If ListaDescrittori.Items.Item(i).ToString = defaultDescriptorName Then
                        ' Setting SelectedIndex raises ListaDescrittori_SelectedIndexChanged,
                        ' which saves the descriptor setting and, in line mode, reloads the slot
                        ' names.
                        ListaDescrittori.SelectedIndex = i
                        ListaDescrittori.Text = ListaDescrittori.Items.Item(i).ToString
                        trovato = True
                        Exit For
                    End If
                Next
                If trovato = False Then

                    ListaDescrittori.SelectedIndex = 0
                    ListaDescrittori.Text = ListaDescrittori.Items.Item(0).ToString

                End If

                ListaDescrittori.Enabled = True
                CalibrationComboBox.Enabled = True

            End If

            UpdateLoadControls(windowIndex)



            updatingDescriptorList = False
        End If
    End Sub
    ''' <summary>
    ''' Keeps the window's descriptor name equal to whatever text the list shows.
    ''' </summary>
    Private Sub ListaDescrittori_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListaDescrittori.TextChanged
        ApplicationState.Calibrations(windowIndex).descriptorName = ListaDescrittori.Text
    End Sub

    ''' <summary>
    ''' Enter calls the combo handler with the combo's current selection. The descriptor's own value
    ''' plays no part.
    ''' </summary>
    Private Sub ListaDescrittori_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            CalibrationComboBox_SelectedIndexChanged(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Like LoadCalibrationFromFile_Click, but opens a new calibration through
    ''' ReopenCalibration(finestra, True) with NewToBeSaved set. If opening fails, the flag is
    ''' reset.
    ''' </summary>
    Private Sub NewCalib_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewCalib.Click
        Dim finestra As Integer = windowIndex
        If Not OptFile.Checked Then
            OptFile.Checked = True
        End If
        Me.Visible = False

        ApplicationState.Calibrations(finestra).NewToBeSaved = True

        If CalibrationGridModule.ReopenCalibration(finestra, True) Then
            App.MenuLocalization.MenuLocalizer.UpdateCalibrationMenus()
            App.MenuLocalization.MenuLocalizer.UpdateMainMenuState()
            Timer1.Enabled = False
            Me.Close()
        Else
            Me.Visible = True
            ApplicationState.Calibrations(finestra).NewToBeSaved = False
        End If

    End Sub


    ''' <summary>
    ''' Stores the chosen descriptor under the "&lt;category name&gt;Descriptor" setting of the
    ''' default category. SelectActiveDevice reads the same key into defaultDescriptorName. In line
    ''' mode the slot names are reloaded for the new descriptor. Clearing the list gives index -1,
    ''' which is skipped.
    ''' </summary>
    Private Sub ListaDescrittori_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListaDescrittori.SelectedIndexChanged
        Dim finestra As Integer
        If (ListaDescrittori.SelectedIndex >= 0) Then
            finestra = windowIndex


            Dim NomeDescrittoreScelto As String

            NomeDescrittoreScelto = ListaDescrittori.Text
            ApplicationState.Calibrations(finestra).descriptorName = NomeDescrittoreScelto


            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.SettingsFileName, "Editor", CStr(GallaNor.ECTCalibrationMethods.CalibrationCategoryName(CInt(ApplicationState.Calibrations(finestra).default_Calibration_Category))) & "Descriptor", NomeDescrittoreScelto, False, False)


            ApplicationState.Calibrations(finestra).descriptorName = NomeDescrittoreScelto

            If OptLine.Checked Then
                RefreshCode()
            Else

            End If
        End If
    End Sub
    Private Sub CalibrationComboBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CalibrationComboBox.TextChanged

    End Sub
    Private Sub SuperGridControl1_Scroll(ByVal sender As Object, ByVal e As GridScrollEventArgs)
        ListaDeviceSuperGrid.Refresh()
    End Sub
    Private Sub SuperGridControl1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim finestra As Integer

        finestra = windowIndex
        If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow Is Nothing Then
            Exit Sub

        End If

        Dim row_doubleclick_index As Integer
        row_doubleclick_index = ListaDeviceSuperGrid.PrimaryGrid.ActiveRow.RowIndex
        Dim tempdeviceselectionindex As Integer

        tempdeviceselectionindex = ApplicationState.Calibrations(finestra).CalibJalvaNoObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        If Not (tempdeviceselectionindex < 0) Then

        End If

    End Sub
    ''' <summary>
    ''' Loads the grid's active row as the current device. It does nothing for a negative window,
    ''' when suppressDeviceSelection is set, or before the editor has fully loaded. When the active
    ''' row has index -1, the first row is selected if it is visible. The default descriptor is read
    ''' before the device action, so AggiornaListaDescrittori can preselect it.
    ''' </summary>
    Private Sub SelectActiveDevice()
        Dim finestra As Integer

        If windowIndex < 0 Then
            Exit Sub
        End If
        If suppressDeviceSelection Then
            Exit Sub
        End If
        If Not ApplicationState.Calibrations(windowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then
            Exit Sub
        End If
        finestra = windowIndex

        If Not (ListaDeviceSuperGrid.PrimaryGrid.ActiveRow Is Nothing) Then


            Dim myrow As GridRow
            myrow = CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridRow)

            If myrow.RowIndex = -1 Then ' forza prima riga
                If ListaDeviceSuperGrid.PrimaryGrid.Rows.Item(0).Visible Then
                    Me.ListaDeviceSuperGrid.PrimaryGrid.ClearSelectedRows()
                    Me.ListaDeviceSuperGrid.PrimaryGrid.ClearSelectedCells()
                    CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(0), GridRow).IsSelected = True
                    If CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Columns.Item("DeviceMultiIDColumn"), GridColumn).Visible Then

                        Me.ListaDeviceSuperGrid.PrimaryGrid.SetActiveCell(CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(0), GridRow).Cells("DeviceMultiIDColumn"))

                    Else
                        Me.ListaDeviceSuperGrid.PrimaryGrid.SetActiveCell(CType(Me.ListaDeviceSuperGrid.PrimaryGrid.Rows(0), GridRow).Cells("ValueColumn"))

                    End If

                End If

            End If
            Dim the_ID_DatabaseKey As Integer
            Dim MultiID As String

            Dim ttcs As String
            the_ID_DatabaseKey = CType(myrow.Cells("DeviceIndexColumn").Value, Integer)
            ttcs = CType(myrow.Cells("ValueColumn").Value, String)
            MultiID = CType(myrow.Cells("DeviceMultiIDColumn").Value, String)
            If Not MultiID = "" Then
                ttcs = ttcs & "#" & MultiID
            End If
            Dim ttx As String
            ttx = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(CInt(the_ID_DatabaseKey))
            ttx = StartupModule.DeviceXmlStore.InsertMultiDeviceId(ttx, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(ttcs))

            ' This must run before Azione_su_ListaDeviceSuperGrid, whose descriptor reload reads
            ' defaultDescriptorName.
            defaultDescriptorName = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.SettingsFileName, "Editor", CStr(GallaNor.ECTCalibrationMethods.CalibrationCategoryName(CInt(ApplicationState.Calibrations(finestra).default_Calibration_Category))) & "Descriptor", False)

            Azione_su_ListaDeviceSuperGrid(finestra)
            ' A failure to focus the grid is only written to the debug output.
            Try
                ListaDeviceSuperGrid.Select()
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        End If

    End Sub
    Private Sub ListaDeviceSuperGrid_Scroll(ByVal sender As Object, ByVal e As GridScrollEventArgs) Handles ListaDeviceSuperGrid.Scroll
        ListaDeviceSuperGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Attached in SISTEMA_SETTAGGI. It is detached while searching and when the form closes.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_RowActivated(ByVal sender As System.Object, ByVal e As GridRowActivatedEventArgs)
        SelectActiveDevice()

    End Sub

    ''' <summary>
    ''' Filters the grid by the search text. RowActivated is detached during filtering so the row
    ''' changes do not reload devices repeatedly, and SelectActiveDevice runs once explicitly
    ''' instead. Focus and caret position are restored afterwards, so typing at position 3 keeps the
    ''' caret at 3.
    ''' </summary>
    Private Sub SearchTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchTextBox.TextChanged
        Dim cursorPosition As Integer = SearchTextBox.SelectionStart


        RemoveHandler ListaDeviceSuperGrid.RowActivated, AddressOf Me.ListaDeviceSuperGrid_RowActivated


        StartupModule.DeviceXmlStore.SearchDevice(Me.ListaDeviceSuperGrid, Me.SearchTextBox.Text)

        UpdateLayoutForVisibleRows()

        SelectActiveDevice()

        AddHandler ListaDeviceSuperGrid.RowActivated, AddressOf Me.ListaDeviceSuperGrid_RowActivated

        SearchTextBox.Focus()
        SearchTextBox.SelectionStart = cursorPosition
    End Sub

    ''' <summary>
    ''' When no grid row is visible, layout rows 1 and 2 collapse and the info strip is hidden.
    ''' Otherwise they get the same scaled heights as in the constructor.
    ''' </summary>
    Private Sub UpdateLayoutForVisibleRows()
        If StartupModule.DeviceXmlStore.VisibleRowCount(ListaDeviceSuperGrid) > 0 Then
            Me.GeneraleLayout.RowStyles(1).Height = 60 * ApplicationState.ScaleY
            Me.GeneraleLayout.RowStyles(2).Height = 90 * ApplicationState.ScaleY
            Me.InfoStatusStrip.Visible = True
        Else
            Me.GeneraleLayout.RowStyles(1).Height = 0
            Me.GeneraleLayout.RowStyles(2).Height = 0
            Me.InfoStatusStrip.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Drops display ranges that start in column 1 when the cell in that column at the range's
    ''' first row is empty.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_UpdateCellDisplayRanges(ByVal sender As Object, ByVal e As GridUpdateCellDisplayRangesEventArgs) Handles ListaDeviceSuperGrid.UpdateCellDisplayRanges

        Dim panel As GridPanel = e.GridEventArgs.GridPanel
        Dim cols As GridColumnCollection = panel.Columns
        '    cell range is a single column
        Const column As Integer = 1
        ' Iterating from the end lets ranges be removed without skipping the ones not yet checked.
        For i As Integer = e.CellRanges.Count - 1 To 0 Step -1
            Dim range As CellRange = e.CellRanges(i)
            If range.ColumnStart = column Then
                If CType(CType(panel.Rows(range.RowStart), GridRow).Cells.Item(column).Value, String) = "" Then
                    e.CellRanges.Remove(range)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' After every selection change, the device store's EnsureOneRowIsSelected is applied to the
    ''' grid.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_SelectionChanged(ByVal sender As System.Object, ByVal e As GridEventArgs)
        StartupModule.DeviceXmlStore.EnsureOneRowIsSelected(ListaDeviceSuperGrid)

    End Sub

End Class
End Namespace
