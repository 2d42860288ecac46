' Builds the calibration window's runtime controls from CtrlWinClass descriptors and routes their
' mouse and double-click events. CreateControl picks a concrete control class from the
' descriptor's tipo, wires each child's events, registers the control in ControlsByKey under
' MyKeyInCollection and adds it to ContentPanel. Child handlers cast sender to its Parent and
' forward to the composite's handler. That handler looks the descriptor up again by CtrlWinKey
' through CalibrationWindowLoader.FindCtrlByKey. Left clicks select a control, open inline editors
' or run commands, while right clicks select only when nothing is selected and then try to open
' the context menu. GetCalibrationPassages collects the pending calibration passages from the
' window state and from potentiometer controls.
Imports VallaLin
Imports MelriZa
Imports LandaVik
Imports AppState
Imports App.Devices
Imports ControlConfiguration

Namespace App.Calibration
Partial Class DisplayWindow

#Region "GEST.   SCREENS"

#End Region

#Region "GEST.   CUSTOM_CONTROLS"

#End Region

#Region "FUNZIONI ESTERNE PER GESTIONE FORMAZIONE CONTROLLI"
    ''' <summary>
    ''' Collects every calibration passage whose ECTObjectGUID is non-blank after Trim. The
    ''' window-level passage comes first, then one per qualifying potentiometer in ControlCache
    ''' order. When nothing qualifies the result is an empty list, not Nothing.
    ''' </summary>
    Public Function GetCalibrationPassages() As List(Of GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione)
        Dim retList As List(Of GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione) = New List(Of GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione)()

        '------------ controllo suddisplay 
        If CStr(DisplayState.FormStates(WindowIndex).CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
            retList.Add(DisplayState.FormStates(WindowIndex).CalibrazionePassaggio)
        End If

        '------------ controllo su controlli realtime
        For Each ctrl As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            ' Only controls flagged CtrlAggiornabile are checked, and among those only
            ' CTRL_TIPO_POT, so other types are skipped even if they carry a passage.
            If ctrl.CtrlAggiornabile = True Then
                Select Case ctrl.tipo
                    Case CtrlTypeEnum.CTRL_TIPO_POT '-------- potenziometro
                        If CStr(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
                            retList.Add(ctrl.CalibrazionePassaggio)
                        End If
                End Select
            End If
        Next

        Return retList
    End Function
#End Region

#Region "GEST.   CONTROLS"
    ''' <summary>
    ''' Creates the visual control for one descriptor and registers it in ControlsByKey under
    ''' ctrlKey.MyKeyInCollection before adding it to ContentPanel. Every later handler maps the
    ''' control back to its descriptor through the control's CtrlWinKey, so this key pairing must
    ''' hold. Several descriptor kinds fall into empty branches and get no control here.
    ''' </summary>
    Public Sub CreateControl(ByVal ctrlKey As CtrlWinClass)
        ' Crea Controllo
        Select Case ctrlKey.tipo 'i controlli vengono creati "semilavorati" e verranno compilati in seconda battuta
            ' Text, measure, memory and calibration descriptors all use Controllo_tipo_misura.
            ' Unlike the other branches, this one sets no Left or Top.
            Case CtrlTypeEnum.CTRL_TIPO_TESTO, CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE 'measure text box
                Dim UnionCntrl As New Controllo_tipo_misura(ctrlKey.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                With UnionCntrl
                    .TabStop = False
                    ' Child controls raise their own DoubleClick and MouseDown events, so each
                    ' child is wired separately. Its handler climbs to Parent to reach the
                    ' composite.
                    AddHandler .DoubleClick, AddressOf OnMeasureDoubleClick
                    AddHandler .MyTitle.DoubleClick, AddressOf OnTitleTextDoubleClick
                    AddHandler .MyValue.DoubleClick, AddressOf OnValueTextDoubleClick
                    AddHandler .MyAuxiliaryText.DoubleClick, AddressOf OnAuxiliaryTextDoubleClick

                    AddHandler .MouseDown, AddressOf OnMeasureMouseDown
                    AddHandler .MyTitle.MouseDown, AddressOf OnTitleTextMouseDown
                    AddHandler .MyValue.MouseDown, AddressOf OnValueTextMouseDown
                    AddHandler .MyAuxiliaryText.MouseDown, AddressOf OnAuxiliaryTextMouseDown

                    Me.ControlsByKey.Add(UnionCntrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                    Me.ContentPanel.Controls.Add(UnionCntrl)
                End With
            Case CtrlTypeEnum.CTRL_TIPO_LED 'led
                Dim UnionCntrl As New Controllo_tipo_led(ctrlKey.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                With UnionCntrl
                    .coloreled_interno = -1
                    .TabStop = False
                    ' Position is the unzoomed coordinate divided by an MdiController value and
                    ' converted with CInt. CInt rounds to nearest with halves to even, so 12.5
                    ' becomes 12 and 13.5 becomes 14.
                    .Left = CInt(ctrlKey.ControlUnzoomedXPosition / MdiController.DefaultPageRows)
                    .Top = CInt(ctrlKey.ControlUnzoomedYPosition / MdiController.DefaultColumnCount)

                    AddHandler .MyTitle.DoubleClick, AddressOf OnLedTitleDoubleClick
                    AddHandler .MouseDown, AddressOf HandleLedMouse
                    AddHandler .MyLed.MouseDown, AddressOf OnPictureBoxMouseDown
                    AddHandler .DoubleClick, AddressOf HandleLedClick
                    AddHandler .MyLed.DoubleClick, AddressOf OnPictureBoxClick
                    AddHandler .MyTitle.MouseDown, AddressOf OnLedTitleMouseDown

                    Me.ControlsByKey.Add(UnionCntrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                    Me.ContentPanel.Controls.Add(UnionCntrl)
                End With
            Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP  ' GEST. MemoryDump
                Dim UnionCntrl As New Controllo_tipo_memorydump(ctrlKey.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                With UnionCntrl
                    .TabStop = False
                    .Left = CInt(ctrlKey.ControlUnzoomedXPosition / MdiController.DefaultPageRows)
                    .Top = CInt(ctrlKey.ControlUnzoomedYPosition / MdiController.DefaultColumnCount)
                    With .MyMemoryDumpTitle
                        .Text = ctrlKey.CustomTitle
                    End With
                    AddHandler .DoubleClick, AddressOf OnMemoryDumpDoubleClick
                    AddHandler .MyLayout.DoubleClick, AddressOf OnLayoutDoubleClick
                    AddHandler .MyMemoryDumpTitle.DoubleClick, AddressOf OnTitleLabelDoubleClick
                    AddHandler .MyDump.DoubleClick, AddressOf OnDumpGridDoubleClick

                    AddHandler .MouseDown, AddressOf OnMemoryDumpMouseDown
                    AddHandler .MyLayout.MouseDown, AddressOf OnLayoutMouseDown
                    AddHandler .MyMemoryDumpTitle.MouseDown, AddressOf OnTitleLabelMouseDown
                    AddHandler .MyDump.MouseDown, AddressOf OnMemoryDumpGridMouseDown
                    Me.ControlsByKey.Add(UnionCntrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                    Me.ContentPanel.Controls.Add(UnionCntrl)
                End With
            Case CtrlTypeEnum.CTRL_TIPO_POT  ' potenziometro
                ctrlKey.LastF4ValorePotComeStringa_ING = "NONE" ' valore inizialmente non definito

                Dim UnionCntrl As New Controllo_tipo_potenziometro(ctrlKey.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                With UnionCntrl
                    .TabStop = False
                    .Left = CInt(ctrlKey.ControlUnzoomedXPosition / MdiController.DefaultPageRows)
                    .Top = CInt(ctrlKey.ControlUnzoomedYPosition / MdiController.DefaultColumnCount)
                    With .MyPotTitle
                        .Text = ctrlKey.CustomTitle
                    End With
                    ' A non-zero UMisEn appends CustomAuxiliaryText after a space to the "0.0"
                    ' placeholder. With UMisEn zero the placeholder is bare.
                    If ctrlKey.UMisEn <> 0 Then
                        .MyValueText = "0.0 " & ctrlKey.CustomAuxiliaryText
                    Else
                        .MyValueText = "0.0"
                    End If

                    AddHandler .DoubleClick, AddressOf HandlePotentiometerClick
                    AddHandler .MyLayout.DoubleClick, AddressOf ForwardClickFromParentPanel
                    AddHandler .MySideGrid.DoubleClick, AddressOf OnGridClick
                    AddHandler .MyCursorLayout.DoubleClick, AddressOf ForwardClickFromPanel
                    AddHandler .MyPotTitle.DoubleClick, AddressOf OnLabelClick
                    AddHandler ._potValueBox.DoubleClick, AddressOf OnTextBoxClick
                    AddHandler .MyCursor.DoubleClick, AddressOf OnGaugeControlClick

                    AddHandler .MouseDown, AddressOf HandlePotentiometerMouse
                    AddHandler .MyLayout.MouseDown, AddressOf ForwardMouseFromParentPanel
                    AddHandler .MySideGrid.MouseDown, AddressOf OnGridMouseDown
                    AddHandler .MyCursorLayout.MouseDown, AddressOf ForwardMouseFromPanel
                    AddHandler .MyPotTitle.MouseDown, AddressOf OnLabelMouseDown
                    AddHandler ._potValueBox.MouseDown, AddressOf OnTextBoxMouseDown
                    AddHandler .MyCursor.MouseDown, AddressOf OnGaugeMouseDown

                    Me.ControlsByKey.Add(UnionCntrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                    Me.ContentPanel.Controls.Add(UnionCntrl)

                    ' The duplicate check runs only after the potentiometer is in ControlsByKey
                    ' and ContentPanel. On a duplicate opened variable, the link is disabled,
                    ' ReconnectIfNeeded runs, potentiometers are locked and a dataset-driven
                    ' warning is shown.
                    If DeviceLink.DeviceLinkModule.LinkEnabled Then
                        If Access.PotentiometerCalibrationModule.HasDuplicateOpenedVariable() Then
                            DeviceLink.DeviceLinkModule.LinkEnabled = False
                            DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
                            ZenmeRix.MainModule.SetPotentiometerLocked()
                            Global.Dialogs.CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.Exclamation, 97, Nothing)
                        End If
                    End If

                End With
            Case CtrlTypeEnum.CTRL_TIPO_GAUGE  ' GEST. linear or circular gauge
                ' Only LinearGauge selects the linear class; any other GaugeType value builds a
                ' circular gauge. The circular gauge is placed through ControlLeft and ControlTop
                ' and gets no orientation.
                If ctrlKey.GaugeType = CtrlWinClass.GaugeTypeEnum.LinearGauge Then
                    Dim UnionCntrl As New Controllo_tipo_LinearGauge(ctrlKey.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                    With UnionCntrl
                        .TabStop = False
                        .Left = CInt(ctrlKey.ControlUnzoomedXPosition / MdiController.DefaultPageRows)
                        .Top = CInt(ctrlKey.ControlUnzoomedYPosition / MdiController.DefaultColumnCount)
                        .AllowUserChange = ctrlKey.Gauge_AllowUserChange
                        .GaugeOrientation = ctrlKey.GaugeOrientation

                        AddHandler .MouseDown, AddressOf OnGaugeControlMouseDown
                        ' The composite's own MouseDown and the inner gauge's event share one
                        ' handler, so a click anywhere on the gauge is treated the same.
                        AddHandler .MyGauge_MouseDown_Event, AddressOf OnGaugeControlMouseDown
                        AddHandler .DoubleClick, AddressOf HandleCommandClick
                        AddHandler .MyGauge_DoubleClick_Event, AddressOf OnGaugeDoubleClick
                        ' User pointer moves reach OnPointerChanged, which writes the new value
                        ' through the write queue.
                        AddHandler .MyGauge_PointerChanged_Event, AddressOf OnPointerChanged

                        Me.ControlsByKey.Add(UnionCntrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                        Me.ContentPanel.Controls.Add(UnionCntrl)
                    End With
                Else
                    Dim UnionCntrl As New Controllo_tipo_CircularGauge(ctrlKey.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                    With UnionCntrl
                        .TabStop = False
                        .ControlLeft = CInt(ctrlKey.ControlUnzoomedXPosition / MdiController.DefaultPageRows)
                        .ControlTop = CInt(ctrlKey.ControlUnzoomedYPosition / MdiController.DefaultColumnCount)
                        .AllowUserChange = ctrlKey.Gauge_AllowUserChange

                        AddHandler .MouseDown, AddressOf OnGaugeControlMouseDown
                        AddHandler .MyGauge_MouseDown_Event, AddressOf OnGaugeControlMouseDown
                        AddHandler .DoubleClick, AddressOf HandleCommandClick
                        AddHandler .MyGauge_DoubleClick_Event, AddressOf OnGaugeDoubleClick
                        AddHandler .MyGauge_PointerChanged_Event, AddressOf OnPointerChanged

                        Me.ControlsByKey.Add(UnionCntrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                        Me.ContentPanel.Controls.Add(UnionCntrl)
                    End With
                End If
            ' These kinds have empty branches, so CreateControl creates and registers nothing for
            ' them.
            Case CtrlTypeEnum.FRAME 'sxframe 
            Case CtrlTypeEnum.FIXED_TEXT 'scritta fissa
            Case CtrlTypeEnum.RECTANGLE 'rettangolo
            Case CtrlTypeEnum.ELLIPSE 'ellissie
            Case CtrlTypeEnum.CTRL_PUSHBUTTON 'bottone
            Case CtrlTypeEnum.VXD_TABLE ' GEST.  VxD Table
            Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA ' 25-11-2023   GEST.  Custom Control Bar Graph
                ' Calibration arrays receive WindowIndex in the constructor, and their key is
                ' assigned afterwards through CtrlWinKey. They are docked to the top with Left and
                ' Top zeroed, so descriptor coordinates are not used.
                ' UpdateCalibrationArrays(True) runs after each one is added.
                Dim UnionCtrl As New Controllo_tipo_CalibrationArray(Me.WindowIndex, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)
                UnionCtrl.CtrlWinKey = ctrlKey.MyKeyInCollection
                UnionCtrl.Left = 0
                UnionCtrl.Top = 0
                AddHandler UnionCtrl.CalibrationArray_MouseDown_SWFMEA, AddressOf OnCalibrationArrayMouseDown
                AddHandler UnionCtrl.KeyDownPre, AddressOf OnCalibrationArrayKeyDown

                UnionCtrl.Dock = DockStyle.Top
                Me.ControlsByKey.Add(UnionCtrl, ctrlKey.MyKeyInCollection, Nothing, Nothing)
                Me.ContentPanel.Controls.Add(UnionCtrl)
                UpdateCalibrationArrays(True)
        End Select
    End Sub
#End Region


#Region "Handler dei Controlli"  

    ''' <summary>
    ''' VA is used as the descriptor key. The new value is formatted with "." as decimal separator
    ''' and queued for the control. WritePendingCalibration is then called again and again until it
    ''' returns False.
    ''' </summary>
    Private Sub OnPointerChanged(ByVal VA As String, ByVal NewVal As Double)
        Dim found As Boolean 'esito assegnazione valore
        Dim Ctrl As CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(VA, found)
        ' An unknown key leaves the refresh timer running and writes nothing.
        If Not (found) Then Exit Sub
        'setta il valore sul control
        Dim ValoreTestoDaInviare = StringModule.NUM_to_STRINGA_decimali_significativi(NewVal, 10, ".")

        ' The refresh timer is disabled before queueing, and this method never re-enables it.
        _refreshTimer.Enabled = False

        QueueWrite(Ctrl, ValoreTestoDaInviare)

        While (True)
            If WritePendingCalibration() Then
            Else
                Exit While
            End If
        End While

    End Sub


    ''' <summary>
    ''' Grid clicks climb grid, then layout, then memory dump composite. This level alone wraps the
    ''' chain in Try, so a failed cast or any exception from the forwarded handlers is swallowed.
    ''' </summary>
    Public Sub OnMemoryDumpGridMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            OnLayoutMouseDown(DirectCast(sender, DataGridView).Parent, e)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnTitleLabelMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OnLayoutMouseDown(DirectCast(sender, DevComponents.DotNetBar.LabelX).Parent, e)
    End Sub

    Public Sub OnLayoutMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OnMemoryDumpMouseDown(DirectCast(sender, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' A right click selects this control only when the selection is empty, so an existing
    ''' selection survives for the context menu. The menu is attempted only if TryGetControl finds a
    ''' control for the key. Any other button simply selects.
    ''' </summary>
    Public Sub OnMemoryDumpMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not (IsEditorReady()) Then Exit Sub  '06-01-2014
        Dim CtrlKey As String = DirectCast(sender, Controllo_tipo_memorydump).CtrlWinKey
        Dim Ctrl As CtrlWinClass, Found As Boolean = False
        Ctrl = CalibrationWindowLoader.FindCtrlByKey(CtrlKey, Found)

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If CountSelected() = 0 Then SelectControl(Ctrl, True)
            'new way to make every change 
            Dim cntCTRL As New Control
            Dim controlFound As Boolean = False
            TryGetControl(Ctrl.MyKeyInCollection, controlFound, cntCTRL)
            If controlFound Then
                TryShowContextMenu()
            End If
        Else
            SelectControl(Ctrl, True)
        End If

    End Sub

    Public Sub OnDumpGridDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        OnLayoutDoubleClick(DirectCast(sender, DataGridView).Parent, e)

    End Sub

    Public Sub OnTitleLabelDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        OnLayoutDoubleClick(DirectCast(sender, DevComponents.DotNetBar.LabelX).Parent, e)
    End Sub

    Public Sub OnLayoutDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        OnMemoryDumpDoubleClick(DirectCast(sender, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' Double-clicking a memory dump jumps straight to BeginEdit for its descriptor. When the
    ''' window is not fully loaded, it does nothing.
    ''' </summary>
    Public Sub OnMemoryDumpDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (DisplayState.FormStates(Me.WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then Exit Sub

        Dim CtrlKey As String = DirectCast(sender, Controllo_tipo_memorydump).CtrlWinKey
        Dim Ctrl As CtrlWinClass, Found As Boolean = False
        Ctrl = CalibrationWindowLoader.FindCtrlByKey(CtrlKey, Found)

        BeginEdit(Ctrl)


    End Sub

    ''' <summary>
    ''' Exits when the window is not fully loaded or any value writer is enabled. With editing off
    ''' on page 0 it does nothing. On other pages it first switches edit mode on through
    ''' ToggleEditMode. For example, Modifica_Abilitata False with CurrentPage 3 toggles edit mode,
    ''' then selects the control and calls RefreshSelection(2, False).
    ''' </summary>
    Public Sub BeginEdit(ByVal Ctrl As CtrlWinClass)
        If Not (DisplayState.FormStates(Me.WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then Exit Sub
        If HasEnabledValueWriter() Then Exit Sub

        If Not (DisplayState.FormStates(Me.WindowIndex).Modifica_Abilitata) And DisplayState.CurrentPage = 0 Then Exit Sub  '06-01-2014

        If Not (DisplayState.FormStates(Me.WindowIndex).Modifica_Abilitata) Then
            ToggleEditMode()
        End If

        SelectControl(Ctrl, True)

        RefreshSelection(2, False)

    End Sub
    ''' <summary>
    ''' The click counts only inside a box centred on the picture. For CommandImage_Type 0, both
    ''' half-sizes are CommandSize/2. Otherwise the horizontal half-size is scaled by 0.48. Example:
    ''' Width 100, CommandSize 40, e.X 65 gives offset 15. Type 0 allows 20, so the click is
    ''' accepted; another type allows 9.6, so it is rejected.
    ''' </summary>
    Public Sub OnCommandImageMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim unionctrl As Controllo_tipo_misura = DirectCast(CType(sender, PictureBox).Parent, Controllo_tipo_misura)
        Dim CtrlKey As String = unionctrl.CtrlWinKey
        Dim Ctrl As CtrlWinClass, Found As Boolean = False
        Ctrl = CalibrationWindowLoader.FindCtrlByKey(CtrlKey, Found)


        ' Clicks outside the box exit without reaching OnMeasureMouseDown, so they neither select
        ' nor open menus.
        If Ctrl.CommandImage_Type = 0 Then
            If Math.Abs(e.X - CType(sender, PictureBox).Width / 2) > (Ctrl.CommandSize / 2) * 1 Then Exit Sub
            If Math.Abs(e.Y - CType(sender, PictureBox).Height / 2) > (Ctrl.CommandSize / 2) * 1 Then Exit Sub
        Else
            If Math.Abs(e.X - CType(sender, PictureBox).Width / 2) > (Ctrl.CommandSize / 2) * 0.48 Then Exit Sub
            If Math.Abs(e.Y - CType(sender, PictureBox).Height / 2) > (Ctrl.CommandSize / 2) * 1 Then Exit Sub
        End If


        If e.Button = Windows.Forms.MouseButtons.Left Then
            ExecuteCommand(Ctrl)  ' 06-01-2014
        End If

        ' Inside the box, every button is forwarded, so a left click both executes the command and
        ' selects the control.
        OnMeasureMouseDown(CType(sender, PictureBox).Parent, e)


    End Sub


    ''' <summary>
    ''' Runs only when all guards pass and CommandEnabled is True. It does not check Frozen or
    ''' CanWriteData, unlike CanEditInline. Any enabled value writer is closed first so its edit
    ''' does not compete with the command write.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal Ctrl As CtrlWinClass) ' 06-01-2014
        If Not (DisplayState.FormStates(Me.WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then Exit Sub
        If CalibrationWindowLoader.IsActive Then Exit Sub
        If CalibrationWindowLoader.IsBusy Then Exit Sub
        If Not (hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanSendMail) Then Exit Sub
        If Not (DisplayState.IsTooltipShown) Then Exit Sub
        If Not (Ctrl.RisultatoUltimaLettura) Then Exit Sub 'se non è riuscita a fare la lettura di init in precedenza
        If Ctrl.CommandEnabled Then
            '------------------- 
            If HasEnabledValueWriter() Then
                DisableFreedomEditors(Ctrl, Nothing, False)
            End If

            ' Without a BitSequence, the written value is the opposite of
            ' LastAssignedSwitchStatus: ON queues CommandValue_OFF and OFF queues CommandValue_ON.
            ' Any other status queues nothing.
            If Ctrl.BitSequence = "" Then
                Dim sDissembledValue As String
                ' The first test compares OFF without Trim, so an OFF made only of spaces still
                ' takes the toggle path. Only an empty OFF after Trim reaches the push-style
                ' branch that always writes ON.
                If Ctrl.CommandValue_ON <> "" And Ctrl.CommandValue_OFF <> "" Then
                    If Ctrl.LastAssignedSwitchStatus = BitOperation.VOCE_ON Then
                        sDissembledValue = Ctrl.CommandValue_OFF
                        QueueWrite(Ctrl, sDissembledValue)
                    ElseIf Ctrl.LastAssignedSwitchStatus = BitOperation.VOCE_OFF Then
                        sDissembledValue = Ctrl.CommandValue_ON
                        QueueWrite(Ctrl, sDissembledValue)
                    Else 'e' un bottone
                    End If
                ElseIf Ctrl.CommandValue_ON <> "" And Ctrl.CommandValue_OFF.Trim() = "" Then  ' 23-03-2017
                    sDissembledValue = Ctrl.CommandValue_ON
                    QueueWrite(Ctrl, sDissembledValue)
                End If
            Else
                ' With a BitSequence, the current ON state clears those bits and the OFF state
                ' sets them; any other status writes nothing.
                Dim bitValues As String = Ctrl.BitSequence
                If Ctrl.LastAssignedSwitchStatus = BitOperation.VOCE_ON Then
                    WriteBitFlags(Ctrl, bitValues, BitOperation.ClearBits)
                ElseIf Ctrl.LastAssignedSwitchStatus = BitOperation.VOCE_OFF Then
                    WriteBitFlags(Ctrl, bitValues, BitOperation.SetBits)
                End If
            End If
        End If


    End Sub

    Public Sub OnTitleTextMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OnMeasureMouseDown(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014

    End Sub

    Public Sub OnAuxiliaryTextMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OnMeasureMouseDown(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014

    End Sub
    Public Sub OnValueTextMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OnMeasureMouseDown(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014
    End Sub

    Public Sub OnLedTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' LED titles forward to HandleLedMouse on their parent, the LED composite.
        HandleLedMouse(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014
    End Sub

    ''' <summary>
    ''' Only the right button does anything here; other buttons leave selection unchanged.
    ''' </summary>
    Public Sub OnCalibrationArrayMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not (IsEditorReady()) Then Exit Sub  '06-01-2014

        If (e.Button = Windows.Forms.MouseButtons.Right) Then  '06-01-2014
            TryShowContextMenu()
        End If

    End Sub

    ''' <summary>
    ''' A right click behaves as in OnMemoryDumpMouseDown. Other buttons always end by selecting the
    ''' control, except when this control's editor text box is visible. When no value writer is
    ''' enabled, a click only selects and opens no inline editor.
    ''' </summary>
    Public Sub OnMeasureMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not (DisplayState.FormStates(Me.WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then Exit Sub

        Dim CtrlKey As String = DirectCast(sender, Controllo_tipo_misura).CtrlWinKey
        Dim Ctrl As CtrlWinClass, Found As Boolean = False
        Ctrl = CalibrationWindowLoader.FindCtrlByKey(CtrlKey, Found)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If CountSelected() = 0 Then SelectControl(Ctrl, True)
            'new way to make every change 
            Dim cntCTRL As New Control
            Dim controlFound As Boolean = False
            TryGetControl(Ctrl.MyKeyInCollection, controlFound, cntCTRL)

            If controlFound Then
                TryShowContextMenu()
            End If
        Else


            '-----------------------------------------------
            '  aggiunta di una modifica per scrivere il valore appena visualizzato di tipo misura
            '--------------------------------------------
            If HasEnabledValueWriter() Then
                Dim flag_Textbox_in_Edit As Boolean = False
                ' The editor is looked up by MyKeyInCollection, and a missing key counts as not
                ' editing.
                If _editorsByKey.ContainsKey(Ctrl.MyKeyInCollection) Then
                    Dim custTB As TextBox
                    custTB = _editorsByKey.Item(Ctrl.MyKeyInCollection).EditFreedomTextBox
                    flag_Textbox_in_Edit = custTB.Visible
                End If

                ' Returning here keeps a click inside an open editor from closing it or changing
                ' the selection.
                If flag_Textbox_in_Edit Then
                    Exit Sub
                End If

                ' Other editors are closed before the new one opens, with Ctrl passed in the
                ' second position this time, unlike ExecuteCommand.
                DisableFreedomEditors(Nothing, Ctrl, False)
                If CanEditInline(Ctrl) Then
                    ShowEditorForControl(Ctrl)
                End If
            End If
            '-----------------------------------
            SelectControl(Ctrl, True)
        End If

    End Sub

    Public Sub OnTitleTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        OnMeasureDoubleClick(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014

    End Sub

    Public Sub OnAuxiliaryTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        OnMeasureDoubleClick(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014
    End Sub

    Public Sub OnLedTitleDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        HandleLedClick(DirectCast(sender, TextBox).Parent, e)  ' 06-01-2014
    End Sub


    ''' <summary>
    ''' A value double-click goes to EditMeasureValue, while title and auxiliary double-clicks go to
    ''' OnMeasureDoubleClick.
    ''' </summary>
    Public Sub OnValueTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CtrlKey As String = DirectCast(DirectCast(sender, TextBox).Parent, Controllo_tipo_misura).CtrlWinKey  ' 06-01-2014
        Dim Ctrl As CtrlWinClass, Found As Boolean = False
        Ctrl = CalibrationWindowLoader.FindCtrlByKey(CtrlKey, Found)

        EditMeasureValue(Ctrl)
    End Sub


    ''' <summary>
    ''' Returns True only when every guard passes, CommandEnabled is False, tipo is MIS, MEM or
    ''' CALIBRAZIONE, and BitSequence is empty. CTRL_TIPO_TESTO shares the measure control but never
    ''' qualifies here.
    ''' </summary>
    Public Function CanEditInline(ByVal Ctrl As CtrlWinClass) As Boolean
        If Not (DisplayState.FormStates(Me.WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then Return False
        If DisplayState.FormStates(WindowIndex).Frozen Then Return False
        If Not (hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanWriteData) Then Return False
        If CalibrationWindowLoader.IsActive Then Return False
        If CalibrationWindowLoader.IsBusy Then Return False
        If Not (hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanSendMail) Then Return False
        If Not (DisplayState.IsTooltipShown) Then Return False
        If Not (Ctrl.RisultatoUltimaLettura) Then Return False  'se non è riuscita a fare la lettura di init in precedenza
        If Ctrl.CommandEnabled Then   'se il comando è abilitato non si puo forzare un nuovo valore
            Return False
        End If

        Select Case Ctrl.tipo
            Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE  'caso del measure
                If Ctrl.BitSequence = "" Then
                    Return True
                End If
            Case Else

        End Select

        Return False
    End Function

    ''' <summary>
    ''' Acts as a toggle for one control. If the control can be edited inline and has no enabled
    ''' writer, its editor opens. If a writer is enabled, DisableFreedomEditors closes it. If inline
    ''' editing is not allowed, the control is refreshed instead. The early guards repeat part of
    ''' CanEditInline, so when one of them fails even RefreshControl is skipped.
    ''' </summary>
    Public Sub EditMeasureValue(ByVal Ctrl As CtrlWinClass)
        If Not (DisplayState.FormStates(Me.WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then Exit Sub
        If DisplayState.FormStates(WindowIndex).Frozen Then Exit Sub
        If Not (hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanWriteData) Then Exit Sub
        If CalibrationWindowLoader.IsActive Then Exit Sub
        If CalibrationWindowLoader.IsBusy Then Exit Sub

        Dim isWriterEnabled As Boolean
        Dim myValueWriterClass As ValueWriterClass = Nothing
        ' A key missing from _editorsByKey is treated the same as a disabled writer.
        If Not (_editorsByKey.TryGetValue(Ctrl.MyKeyInCollection, myValueWriterClass)) Then
            isWriterEnabled = False
        Else
            isWriterEnabled = myValueWriterClass.Enabled

        End If

        If CanEditInline(Ctrl) Then
            If Not isWriterEnabled Then
                ShowEditorForControl(Ctrl)
            Else
                DisableFreedomEditors(Ctrl, Nothing, False)
            End If
        Else
            RefreshControl(Ctrl)
        End If
    End Sub

#End Region

End Class
End Namespace
