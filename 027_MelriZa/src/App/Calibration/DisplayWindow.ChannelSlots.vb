' Keeps the window's channel slots, which are named groups deciding which resource reads each
' control. It drives slot-by-slot reads of the window's controls, builds the status strip and
' places the error highlight around a control. ReadAllControls walks the slots from index 1 and
' calls ReadControlGroup for each slot whose device entry is OK, then merges the per-slot results
' into one window result. ReadControlGroup scans the cached controls, filters them, and hands
' qualifying ones to BitSequenceHelper.ResolveControlAddresses together with its two counters.
' BuildStatusBar resets ChannelSlots to a single placeholder at index 0, so AddSlot must run after
' it; the lookups and ReadAllControls rely on that layout.
Imports AppState
Imports App.Devices
Imports BitSequenceConversion
Imports ControlConfiguration
Imports DeviceLink
Imports DisplayLogging
Imports VallaLin
Imports MelriZa
Imports GallaNor
Imports LandaVik

Namespace App.Calibration
Partial Friend Class DisplayWindow

#Region "EVENT HANDLER"
#Region "GLOBAL"
    '----------------------------------------------------------------------------------------------
    'EVENT HANDLER GLOBAL
    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------
    'GESTIONE COMMIDS DEL SCREEN (LA COMUNICAZIONE GLOBALE A LIVELLO DI INTERA FINESTRA)
    '----------------------------------------------------------------------------------------
    'CALCOLO STATISTICA VARIABILI DI UN COMMID DELLA FINESTRA
    Private Function ReadControlGroup(ByVal commidid As String, ByVal forzacheck As Boolean) As BitSequenceHelper.ReadResult
        ' Scans every cached control of the window and decides, per control, whether it joins the
        ' read for the requested slot. A null or empty commidid admits controls of every slot.
        ' With forzacheck True the first branch of the filter below drops out, so only controls
        ' whose address is not OK and which are not marked Illeggibile get through.
        Dim tono As String = ""
        Dim flag_commidOK As Boolean
        Dim cnt_letture_eseguibili As Integer = 0
        Dim cnt_letture_eseguite As Integer = 0
        Dim t0 As Long = My.Computer.Clock.TickCount
        Dim numerovarok As Integer = 0
        '*********************************************************************
        'CICLO SU TUTTI I DEVICE DELLA FINESTRA
        '*********************************************************************
        For Each CWCdevice As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            ' Controls that are not updatable, text controls and controls with an empty
            ' DbMisBasePuro name are never counted.
            If CWCdevice.CtrlAggiornabile Then
                'ESCLUDE LE VARIABILI DI TIPO LEGGI/SOSTITUISCI
                '-----------------------------------------------------------------------------------------
                If CWCdevice.tipo = CtrlTypeEnum.CTRL_TIPO_TESTO Then Continue For
                If CWCdevice.DbMisBasePuro_get() <> "" Then
                    ' The device variable is looked up by the control's name on the first server
                    ' node only; a control whose entry has no valid static table start address is
                    ' skipped.
                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(CWCdevice.DbMisBasePuro_get()).StaticTableStartAddress.IsOK Then
                        ' VB gives And precedence over Or, so this reads (Not forzacheck And Not
                        ' ElfOriented) Or (address not OK And not Illeggibile). With forzacheck
                        ' False, every entry that is not ElfOriented passes regardless of address.
                        ' With True, only controls with a bad address that are not marked
                        ' Illeggibile pass.
                        If Not forzacheck And Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(CWCdevice.DbMisBasePuro_get()).ElfOriented Or Not CWCdevice.VarAddressAndSize.AddressIsOk(DisplayState.IsTooltipShown) And Not CWCdevice.VarAddressAndSize.VarSource.Illeggibile Then
                            ' Each control that passes the filter is switched to continuous
                            ' reading and has its last read result cleared before the slot check.
                            ' This also happens to controls that the slot comparison then leaves
                            ' out.
                            CWCdevice.SettaLetturaContinua()
                            CWCdevice.RisultatoUltimaLettura = False
                            '*********************************************************************
                            'verifica che il commid della variabile, cioè la risorsa che la deve leggere
                            'sia quello richiesto, altrimenti la variabile non viene inclusa nella statistica
                            '*********************************************************************
                            If IsNothing(commidid) Then
                                flag_commidOK = True
                            Else
                                If commidid = "" Then
                                    flag_commidOK = True
                                Else
                                    ' The control's CommIdListIndex points into ChannelSlots, and
                                    ' the slot value is compared with commidid case-insensitively,
                                    ' so "abc" matches "ABC".
                                    flag_commidOK = ChannelSlots(CWCdevice.CommIdListIndex).Value.ToUpper() = commidid.ToUpper()
                                End If
                            End If
                            ' This call is the only place in this method where the two counters
                            ' are handed on, so their final values come from
                            ' ResolveControlAddresses.
                            If flag_commidOK Then BitSequenceHelper.ResolveControlAddresses(WindowIndex, CWCdevice, cnt_letture_eseguibili, cnt_letture_eseguite)
                        End If
                    End If
                End If
            End If
        Next
        ' No executable reads gives COMMID_NON_ESEGUITO. Otherwise, any executed read gives
        ' COMMID_PARZIALMENTE_ESEGUITO and zero executed reads gives
        ' COMMID_COMPLETAMENTE_ESEGUITO; for example, 4 executable and 0 executed returns
        ' COMPLETAMENTE.
        If cnt_letture_eseguibili = 0 Then
            'nessuna variabile è stata ricaricata
            Return BitSequenceHelper.ReadResult.COMMID_NON_ESEGUITO
        ElseIf cnt_letture_eseguite > 0 Then
            Return BitSequenceHelper.ReadResult.COMMID_PARZIALMENTE_ESEGUITO
        Else
            Return BitSequenceHelper.ReadResult.COMMID_COMPLETAMENTE_ESEGUITO
        End If
    End Function
    ''' <summary>
    ''' Returns False as soon as one non-text control in scope has an address that is not OK and is
    ''' not marked Illeggibile, using the same address test as ReadControlGroup. An empty commid
    ''' puts every control in scope; otherwise only controls whose DbMisBasePuro name equals commid
    ''' exactly, case-sensitively. A missing or Nothing cache entry, or no control in scope, returns
    ''' True.
    ''' </summary>
    Public Function AreAllReadable(ByVal commid As String) As Boolean
        If DisplayState.ControlCache.ContainsKey(WindowIndex) Then
            If DisplayState.ControlCache(WindowIndex) IsNot Nothing Then
                For Each CommWinClass As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                    If commid = "" Or commid = CommWinClass.DbMisBasePuro_get() Then
                        If CommWinClass.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then
                            If Not CommWinClass.VarAddressAndSize.AddressIsOk(DisplayState.IsTooltipShown) And Not CommWinClass.VarAddressAndSize.VarSource.Illeggibile Then
                                'UNA O PIU' VARIABILI NON GESTITE SECONDO LA MAPPA ELF
                                Return False
                            End If
                        End If
                    End If
                Next
            End If
        End If
        'TUTTE LE VARIABILI SONO OK (O TUTTA LA FINESTRA O NEL CASO DI commid,
        'SOLO DEL SOTTOINSIEME DEL COMMID CHIAMATO)
        Return True
    End Function
    ''' <summary>
    ''' Runs ReadControlGroup for every slot matching commid, or for all slots when commid is empty,
    ''' and folds the per-slot results into one. letturasolovarelf is passed on as forzacheck.
    ''' Returns INDEFINITO when no slot qualifies or no matching slot had an OK entry.
    ''' </summary>
    Public Function ReadAllControls(Optional ByVal commid As String = "", Optional ByVal letturasolovarelf As Boolean = False) As BitSequenceHelper.ReadResult
        Dim Esito As BitSequenceHelper.ReadResult = BitSequenceHelper.ReadResult.INDEFINITO
        ' Index 0 is the placeholder left by BuildStatusBar's ReDim, so the loop starts at 1.
        For CommIDList_idx As Integer = 1 To UBound(ChannelSlots)
            Dim commidcnts As String = ChannelSlots(CommIDList_idx).Value
            If commidcnts <> "" Then
                If commid = "" Or commidcnts.ToUpper() = commid.ToUpper() Then
                    ' Slots whose device entry lacks a valid static table start address are not
                    ' read, but they still reach RefreshControlsByName below.
                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(commidcnts).StaticTableStartAddress.IsOK Then
                        Dim EsitoCalcolo As BitSequenceHelper.ReadResult = ReadControlGroup(commidcnts, letturasolovarelf)
                        Select Case EsitoCalcolo
                            ' For each slot that was not executed or only partly executed, this
                            ' refreshes the window controls, clears the alignment groups when
                            ' present and redraws the selection.
                            Case BitSequenceHelper.ReadResult.COMMID_PARZIALMENTE_ESEGUITO, BitSequenceHelper.ReadResult.COMMID_NON_ESEGUITO
                                DeviceLinkModule.RefreshWindowControls(WindowIndex)
                                AlignmentGroups?.Clear()
                                RefreshSelection(3, False)
                        End Select
                        ' PARZIALMENTE always wins; NON and COMPLETAMENTE are taken only while the
                        ' result is still INDEFINITO, so the first of them sticks. COMPLETAMENTE
                        ' then NON gives COMPLETAMENTE, NON then COMPLETAMENTE gives NON, and any
                        ' PARZIALMENTE gives PARZIALMENTE.
                        Select Case EsitoCalcolo
                            'non c'è neanche un commid eseguibile
                            Case BitSequenceHelper.ReadResult.COMMID_NON_ESEGUITO
                                If Esito = BitSequenceHelper.ReadResult.INDEFINITO Then Esito = BitSequenceHelper.ReadResult.COMMID_NON_ESEGUITO
                            'se esiste almeno un commid indietro tutta la finestra
                            'viene considerata indietro
                            Case BitSequenceHelper.ReadResult.COMMID_PARZIALMENTE_ESEGUITO
                                Esito = BitSequenceHelper.ReadResult.COMMID_PARZIALMENTE_ESEGUITO
                            Case BitSequenceHelper.ReadResult.COMMID_COMPLETAMENTE_ESEGUITO
                                If Esito = BitSequenceHelper.ReadResult.INDEFINITO Then Esito = BitSequenceHelper.ReadResult.COMMID_COMPLETAMENTE_ESEGUITO
                        End Select
                    End If
                    ' Called for every matching non-empty slot, whatever its read result was.
                    RefreshControlsByName(commidcnts, letturasolovarelf)
                End If
            End If
        Next
        Return Esito
    End Function
#End Region
#Region "COMMID LIST"
    ''' <summary>
    ''' Linear scan from index 0 for the slot whose value equals the control's DbMisBasePuro name,
    ''' case-sensitively. When names repeat the first match wins, and -1 means none.
    ''' </summary>
    Public Function FindSlotIndex(ByVal device As CtrlWinClass) As Integer
        For idx As Integer = 0 To UBound(ChannelSlots)
            If ChannelSlots(idx).Value = device.DbMisBasePuro_get() Then Return idx
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Same scan, by slot name instead of by control.
    ''' </summary>
    Public Function FindSlotIndexByName(ByVal commid As String) As Integer
        For idx As Integer = 0 To UBound(ChannelSlots)
            If ChannelSlots(idx).Value = commid Then Return idx
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Appends one slot by growing the array with ReDim Preserve; names are not checked for
    ''' duplicates. With only the placeholder present, the first call returns 1 and CommIDListCount
    ''' becomes 1, so the count is the number of slots after index 0. CShort fails past 32767.
    ''' </summary>
    Public Function AddSlot(ByVal commid As String, ByVal ordine As Integer) As Integer
        Dim idx As Integer = UBound(ChannelSlots) + 1
        ReDim Preserve ChannelSlots(idx)
        ChannelSlots(idx).Value = commid
        ChannelSlots(idx).Order = ordine
        ChannelSlots(idx).IsEnabled = True
        DisplayState.FormStates(WindowIndex).CommIDListCount = CShort(idx)
        Return idx
    End Function
    ''' <summary>
    ''' Only the upper bound is checked: an index past the end gives False, while a negative index
    ''' still indexes the array and throws.
    ''' </summary>
    Public Function IsSlotEnabled(ByVal idx As Integer) As Boolean
        If Not (idx > UBound(ChannelSlots)) Then
            Return ChannelSlots(idx).IsEnabled
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' No bounds check here; this returns the slot's Key, which SetSlotText writes.
    ''' </summary>
    Public Function GetSlotText(ByVal idx As Integer) As String
        Return ChannelSlots(idx).Key
    End Function
    Public Sub SetSlotText(ByVal idx As Integer, ByVal testo As String)
        ChannelSlots(idx).Key = testo
    End Sub
    ''' <summary>
    ''' Returns the Order given to the slot in AddSlot, not its Value.
    ''' </summary>
    Public Function GetSlotValue(ByVal idx As Integer) As Integer
        Return ChannelSlots(idx).Order
    End Function
#End Region
#Region "STATUS BAR"
    ''' <summary>
    ''' Reuses the "info" status strip if present, or else creates one docked at the bottom, with
    ''' grip and sizing grip hidden for embedded windows. It then clears ChannelSlots and the
    ''' strip's items and rebuilds the items in a fixed order: zoom label, zoom value, three
    ''' indicator icons, three log images and the smoothing drop-down.
    ''' </summary>
    Public Sub BuildStatusBar()
        Dim trovata As Boolean = False
        Dim zoomLabel, zoomValue As ToolStripLabel
        Dim rapportoUnitario As Boolean
        Dim outsideLabel, stackedLabel, dynamicLabel As ToolStripLabel
        Dim clockImage, framesImage, pageImage As Image
        Dim smoothingButton As ToolStripDropDownButton
        For Each ctl As Control In ContentPanel.Controls
            If ctl.Name = "info" Then
                trovata = True
                If GetChildKind() = CalibrationWindowLoader.WindowResult.Embedded Then
                    DirectCast(ctl, StatusStrip).GripStyle = ToolStripGripStyle.Hidden
                    DirectCast(ctl, StatusStrip).SizingGrip = False
                End If
                Exit For
            End If
        Next
        Dim grip As ToolStripGripStyle
        Dim sizing As Boolean
        Dim statusBar As StatusStrip
        If Not trovata Then
            grip = ToolStripGripStyle.Visible
            sizing = True
            If GetChildKind() = CalibrationWindowLoader.WindowResult.Embedded Then
                grip = ToolStripGripStyle.Hidden
                sizing = False
            End If
            statusBar = New StatusStrip With {.Name = "info", .Dock = DockStyle.Bottom, .Enabled = True, .Visible = True, .ShowItemToolTips = True, .GripStyle = grip, .SizingGrip = sizing}
            ContentPanel.Controls.Add(statusBar)
            DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
            ContentPanel.Refresh()
        End If
        ' Discards every slot and keeps only the placeholder at index 0, so slots added before
        ' this call are lost and AddSlot has to follow it.
        ReDim ChannelSlots(0)
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Clear()
        zoomLabel = New ToolStripLabel With {.Name = "ZOOMRATIOLABEL", .Text = Trim(MdiController.GetLocalizedText("StatusBar_frmWinEditor", "ZOOMRATIO", Nothing)), .AutoSize = True, .Alignment = ToolStripItemAlignment.Left}
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(zoomLabel)
        ' The zoom ratio is shown with 4 significant decimals and "." as separator.
        zoomValue = New ToolStripLabel With {.Name = "ZOOMRATIO", .Text = StringModule.NUM_to_STRINGA_decimali_significativi(DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 4, "."), .AutoSize = True, .BackColor = Color.White, .Alignment = ToolStripItemAlignment.Left}
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(zoomValue)
        ' The zoom label and value are hidden when the ratio equals 1.0 within 1e-8; for example,
        ' 1.000000005 hides them and 1.25 shows them.
        rapportoUnitario = MathModule.UguaglianzaTollerante(DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1.0, 0.00000001)
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIO").Visible = Not rapportoUnitario
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIOLABEL").Visible = Not rapportoUnitario
        ' The three indicator icons are added hidden; only the dynamic-change one gets a click
        ' handler.
        outsideLabel = New ToolStripLabel With {.Name = "outsidecontrolsimage", .Image = My.Resources.outside, .AutoSize = True, .Visible = False, .ToolTipText = MdiController.GetLocalizedText("ToolTip", "SOMECONTROLSAREOUTSIDEBOUNDARIES", Nothing)}
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(outsideLabel)
        stackedLabel = New ToolStripLabel With {.Name = "stackedcontrolsimage", .Image = My.Resources.layers, .AutoSize = True, .Visible = False, .ToolTipText = MdiController.GetLocalizedText("ToolTip", "SOMECONTROLSARESTACKED", Nothing)}
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(stackedLabel)
        dynamicLabel = New ToolStripLabel With {.Name = "dynamicchangeimage", .Image = My.Resources.dynamicchange16, .AutoSize = True, .Visible = False, .ToolTipText = MdiController.GetLocalizedText("ToolTip", "DYNAMICCHANGEISENABLED", Nothing)}
        AddHandler dynamicLabel.Click, AddressOf OnDynamicChangeClick
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(dynamicLabel)
        clockImage = Nothing
        framesImage = Nothing
        pageImage = Nothing
        ' GetClockImages assigns images only when logging is enabled for the window, so otherwise
        ' all three stay Nothing. An item is added for each image even when it is Nothing, which
        ' keeps the positions below fixed.
        GetClockImages(clockImage, framesImage, pageImage)
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(clockImage)
        ' Because the items were cleared first, the positions are fixed: after two zoom labels and
        ' three icons, clock is 5, frames 6 and page 7. These values go to ClockItemIndex,
        ' FrameDelay and MinWidth.
        CalibrationWindowLoader.ClockItemIndex = DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(framesImage)
        CalibrationWindowLoader.FrameDelay = DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(pageImage)
        CalibrationWindowLoader.MinWidth = DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
        smoothingButton = New ToolStripDropDownButton With {.Name = "SMOOTHINGLEVEL", .Text = Trim(MdiController.GetLocalizedText("StatusBar_frmWinEditor", "SMOOTHINGLEVEL", Nothing)) & ": " & DisplayState.FormStates(WindowIndex).SmoothingLevel.ToString()}
        ' Eleven entries, 0 through 10, share one click handler that reads the level from the
        ' entry's text.
        For livello As Integer = 0 To 10
            Dim voce As ToolStripItem = smoothingButton.DropDownItems.Add(livello.ToString())
            AddHandler voce.Click, AddressOf OnSmoothingLevelClick
        Next
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items.Add(smoothingButton)
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
    End Sub
    Private Sub OnDynamicChangeClick(ByVal sender As Object, ByVal e As EventArgs)
        ' DisableFreedomEditors is called only when HasEnabledValueWriter returns True.
        If HasEnabledValueWriter() Then DisableFreedomEditors(Nothing, Nothing, True)
    End Sub
    Private Sub OnSmoothingLevelClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim livello As String = DirectCast(sender, ToolStripItem).Text
        ' The text is one of "0" to "10" written by BuildStatusBar, so CInt gets a valid number.
        ' The label is then rebuilt from the stored SmoothingLevel, not from the clicked text.
        CalibrationWindowLoader.SetSmoothingLevel(WindowIndex, CInt(livello))
        DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("SMOOTHINGLEVEL").Text = Trim(MdiController.GetLocalizedText("StatusBar_frmWinEditor", "SMOOTHINGLEVEL", Nothing)) & ": " & DisplayState.FormStates(WindowIndex).SmoothingLevel.ToString()
    End Sub
    ''' <summary>
    ''' Chooses the clock, frames and page images for the status strip. Nothing is assigned unless
    ''' LogEnable is set, so callers pass initialised values. In calibration mode with objects, only
    ''' the first cached control decides: a curve or map control suppresses the log icons, while any
    ''' other type, or any other mode, shows them.
    ''' </summary>
    Public Sub GetClockImages(ByRef clockImage As Image, ByRef framesImage As Image, ByRef pageImage As Image)
        Dim mostraLog As Boolean = False
        Dim soloGrafici As Boolean = False
        If DisplayState.FormStates(WindowIndex).LogEnable Then
            If Not DisplayState.DisplayForms(WindowIndex).IsActive Then
                Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' With zero objects in calibration mode neither flag is set, so clock and
                        ' frames keep their incoming values and only the page image is assigned.
                        If DisplayState.FormStates(WindowIndex).QuantitaOggettiFinestra > 0 Then
                            For Each CWCdevice As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                                Select Case CWCdevice.tipo
                                    Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                        soloGrafici = True
                                        mostraLog = False
                                    Case Else
                                        mostraLog = True
                                End Select
                                ' Leaves after the first control, so later controls never change
                                ' the decision.
                                Exit For
                            Next
                        End If
                    Case Else
                        mostraLog = True
                End Select
                If mostraLog Then
                    ' In this branch the clock shows the general log state. The frames image
                    ' appears only when AutoLogIconsEnabled is set, and it then reflects the
                    ' manual log state.
                    If LogManager.GeneralLogActive Then
                        clockImage = My.Resources.ClockWorking
                    Else
                        clockImage = My.Resources.ClockStill
                    End If
                    If LogManager.AutoLogIconsEnabled Then
                        If LogManager.ManualLogActive Then
                            framesImage = My.Resources.fotogrammiATTIVO2
                        Else
                            framesImage = My.Resources.fotogrammi2
                        End If
                    Else
                        framesImage = Nothing
                    End If
                ElseIf soloGrafici Then
                    clockImage = Nothing
                    framesImage = Nothing
                End If
                ' In this branch the page image is assigned in every case.
                pageImage = My.Resources.page
            Else
                Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        If DisplayState.FormStates(WindowIndex).QuantitaOggettiFinestra > 0 Then
                            For Each CWCdevice As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                                Select Case CWCdevice.tipo
                                    Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                        mostraLog = False
                                    Case Else
                                        mostraLog = True
                                End Select
                                Exit For
                            Next
                        End If
                    Case Else
                        mostraLog = True
                End Select
                ' In this branch the clock follows FixedAreaLogActive, and the frames and page
                ' images are always cleared.
                If mostraLog Then
                    If LogManager.FixedAreaLogActive Then
                        clockImage = My.Resources.ClockWorking
                    Else
                        clockImage = My.Resources.ClockStill
                    End If
                Else
                    clockImage = Nothing
                End If
                framesImage = Nothing
                pageImage = Nothing
            End If
        End If
    End Sub
#End Region
#End Region
#Region "SELECTION RECTANGLE"
    ''' <summary>
    ''' Places ErrorHighlight around the given control, grown by Margin on every side. It hides the
    ''' highlight when the control is missing, not updatable or not visible. Here the Bounds fields
    ''' Right and Bottom carry width and height, not edge coordinates.
    ''' </summary>
    Public Sub MoveHighlight(ByVal _commidpointer As CtrlWinClass)
        Dim lista_backup_posizione_e_misura As Bounds
        '-------------------------------------------------------------------------
        'Backup della posizione attuale
        '-------------------------------------------------------------------------
        If ErrorHighlight.Visible Then
            ' The current bounds are saved only while the highlight is visible. Otherwise the
            ' saved values keep their defaults, so almost any new rectangle counts as a change.
            lista_backup_posizione_e_misura.Left = ErrorHighlight.Left
            lista_backup_posizione_e_misura.Top = ErrorHighlight.Top
            lista_backup_posizione_e_misura.Right = ErrorHighlight.Width
            lista_backup_posizione_e_misura.Bottom = ErrorHighlight.Height
        End If
        Dim lista_attuale_posizione_e_misura As Bounds
        '-------------------------------------------------------------------------
        'calcolo dati selettore
        Dim esiste_e_ha_firma_di_control_list_corrispondente As Boolean
        Dim knobct As New Control
        ' TryGetControl looks the control up by its key and reports through the flag whether it
        ' exists with a matching entry; knobct is read only when the flag is True.
        TryGetControl(_commidpointer.MyKeyInCollection, esiste_e_ha_firma_di_control_list_corrispondente, knobct)
        If esiste_e_ha_firma_di_control_list_corrispondente Then

            If _commidpointer.CtrlAggiornabile And knobct.Visible Then
                ' Example: a control at Left 100, Top 50 with size 40x20 and a Margin of 3 gives
                ' Left 97, Top 47, width 46 and height 26.
                lista_attuale_posizione_e_misura.Top = knobct.Top - Margin
                lista_attuale_posizione_e_misura.Left = knobct.Left - Margin
                lista_attuale_posizione_e_misura.Bottom = knobct.Height + Margin * 2
                lista_attuale_posizione_e_misura.Right = knobct.Width + Margin * 2
                ' The highlight is moved only when the rectangle differs, so repeated calls for an
                ' unchanged control leave it as it is.
                If lista_attuale_posizione_e_misura.Left <> lista_backup_posizione_e_misura.Left _
                Or lista_attuale_posizione_e_misura.Top <> lista_backup_posizione_e_misura.Top _
                Or lista_attuale_posizione_e_misura.Right <> lista_backup_posizione_e_misura.Right _
                Or lista_attuale_posizione_e_misura.Bottom <> lista_backup_posizione_e_misura.Bottom Then

                    ' It is hidden while the four properties change and shown again after
                    ' SendToBack. It therefore reappears once at the new place, behind the sibling
                    ' controls, so it frames the control instead of covering it.
                    ErrorHighlight.Visible = False
                    ErrorHighlight.Top = lista_attuale_posizione_e_misura.Top
                    ErrorHighlight.Left = lista_attuale_posizione_e_misura.Left
                    ErrorHighlight.Height = lista_attuale_posizione_e_misura.Bottom
                    ErrorHighlight.Width = lista_attuale_posizione_e_misura.Right

                    'riporta il rettangolo di selezione UNO strato sotto le gadget
                    ErrorHighlight.SendToBack()
                    ErrorHighlight.Visible = True
                End If
            Else
                ErrorHighlight.Visible = False
            End If
        Else
            ErrorHighlight.Visible = False
        End If
        'FINE RETTANGOLO SELETTORE
    End Sub
#End Region
End Class
End Namespace
