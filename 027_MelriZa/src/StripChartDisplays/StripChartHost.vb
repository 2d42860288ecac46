' Switches a calibration display window between its normal controls and a live strip chart, and
' drives that chart. StripChartPresenter creates one hidden chart container in its constructor.
' ShowStripChart checks the window's controls, hides them, reloads channels with their limits and
' colours, lays out the roll toolbar and chart, starts a snapshot log and attaches toolbar
' handlers; ExitStripChart detaches them and restores the normal view. Window settings live in
' AppState.DisplayState collections indexed by WindowID, whose stored submode decides what
' LayoutChart and CloseChart do. Each successful show needs one exit before the next, since
' handlers are attached and detached only there.
Namespace StripChartDisplays
''' <summary>
''' The module wraps the presenter class and declares no members of its own.
''' </summary>
Module StripChartHost

    ''' <summary>
    ''' One instance serves one display window. WindowID, taken from the parent window, selects that
    ''' window's entries in FormStates, ControlCache and DisplayForms. The container field is the
    ''' single chart this instance shows, hides and feeds.
    ''' </summary>
    Public Class StripChartPresenter

        'CLASSE STRIPCHART

        Public ChannelEntries As New List(Of ChannelEntry)

        'STRUTTURE UTILIZZATE PER IL COMANDO LOGSTORE/SNAPSHOT

        Public Structure ChannelEntry
            ''' <summary>
            ''' Each entry carries only the channel number read back from characters 5 to 8 of a
            ''' sort key. ChannelEntries is rebuilt on every LoadChannels call, in the same sorted
            ''' order in which channels are added to the container, so entry n matches the n-th
            ''' channel added to the chart.
            ''' </summary>
            Dim ChannelNumber As Integer
        End Structure


        'e delegata utilizzata
        Public Delegate Sub MouseDownHandler(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ''' <summary>
        ''' Raised only by OnContainerMouseDown, which passes on mouse-downs from the chart
        ''' container with their original sender and arguments.
        ''' </summary>
        Public Event MouseDown As MouseDownHandler

        'Proprieta!
        Private WithEvents MyStripChartControlContainerObject As ValsaLix.StripChartControlContainer
        ''' <summary>
        ''' TickCount of the last accepted snapshot click. OnSnapshotClick ignores clicks less than
        ''' 300 ms after it. It starts at 0 for a new instance.
        ''' </summary>
        Private LastMillisLOGSTORE_STRIPCHARTSNAPSHOT As Long
        ''' <summary>
        ''' These are defaults only: the constructor replaces both the size and the name before the
        ''' chart is initialised.
        ''' </summary>
        Private CHARTFONT_SIZE As Single = 8.25F
        Private CHARTFONT_NAME As String = "Arial"

        ''' <summary>
        ''' The window that hosts the chart. Its ContentPanel receives the container and holds the
        ''' roll toolbar buttons that this class labels, shows, hides and hooks.
        ''' </summary>
        Private ParentWindow As App.Calibration.DisplayWindow
        ''' <summary>
        ''' The index of the hosting window, used as the key into every AppState.DisplayState
        ''' collection read or written here.
        ''' </summary>
        Private WindowID As Integer


        ''' <summary>
        ''' Builds the chart container, initialises it with the window's saved track mode, track
        ''' count and interval, and adds it to the content panel. Nothing is shown until
        ''' ShowStripChart makes the container visible and LayoutChart positions it.
        ''' </summary>
        Public Sub New(ByVal windowParent As App.Calibration.DisplayWindow)

            MyBase.New()

            'setta il collegamento con gli oggetti della maschera
            ParentWindow = windowParent
            Me.WindowID = ParentWindow.WindowIndex

            ' The chart font family is taken from the MDI main form, and its size from the display
            ' scale factor.
            CHARTFONT_NAME = App.Devices.MdiController.MdiForm.Font.FontFamily.Name
            CHARTFONT_SIZE = GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor)

            '1) Creo nuovo controllo di StripChart
            'e lo aggiungo al controllo WinEditor nella collezione di controlli (STRIPCHART DOCKED IN FORM)
            Me.MyStripChartControlContainerObject = New ValsaLix.StripChartControlContainer()
            ' The container stays hidden until ShowStripChart has validated the window's controls
            ' and loaded its channels. Dock is set to None below, so its position and size come
            ' only from LayoutChart.
            Me.MyStripChartControlContainerObject.Visible = False

            'qui si inizializza il chart

            Me.MyStripChartControlContainerObject.InizializzaControlloChart(AppState.DisplayState.FormStates(WindowID).Multiple_Track, _
                                                       AppState.DisplayState.FormStates(WindowID).Multiple_Track_Count, _
                                                       AppState.DisplayState.FormStates(WindowID).ChartSecondInterval, _
                                                        CHARTFONT_NAME, CHARTFONT_SIZE)

            '2°
            Me.MyStripChartControlContainerObject.Dock = DockStyle.None

            '3°
            'ASSOCIO IL CONTROLLO ALLA MASCHERA NELLA COLLEZIONE
            ParentWindow.ContentPanel.Controls.Add(Me.MyStripChartControlContainerObject)
            Me.MyStripChartControlContainerObject.Refresh()

            Me.WindowID = ParentWindow.WindowIndex

        End Sub

        ''' <summary>
        ''' Collects every updatable MIS or MEM control of this window, prepares its limits and
        ''' scaling, and builds one sort key per control. It then sorts the keys and registers the
        ''' channels with the container in that order. Both the container list and ChannelEntries
        ''' are rebuilt from scratch on each call.
        ''' </summary>
        Public Sub LoadChannels()
            Dim NumCanaliList As Integer
            Dim Chart_MyKey As List(Of String) = New List(Of String)

            ' Controls that are not updatable, or that are of any type other than MIS or MEM, get
            ' no key and never reach the chart.
            For Each canale As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(Me.WindowID).Values

                If canale.CtrlAggiornabile = True Then
                    Select Case canale.tipo
                        Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM
                            ' This runs before the key is built, so the limits and the offset and
                            ' scale pair are already stored on the control when AddChannel reads
                            ' them below.
                            SetDefaultParametersForChart(canale)
                            ' The key puts the write-order part first and the control ID part
                            ' second. Later code reads the ID back as characters 5 to 8, so the
                            ' first part must be exactly four characters long. The string sort
                            ' then orders channels by write order first and by ID second.
                            Chart_MyKey.Add(LandaVik.StringModule.StriZeri(canale.OrdineScritturaPerLogStoreEChart, 4) & LandaVik.StringModule.StriZeri(canale.ID, 4))
                            NumCanaliList += 1
                    End Select
                End If

            Next

            Chart_MyKey.Sort() 'questo serve per la costruzione dell'array puntatore e la necessità di aggiornare sempre y sull'asse giusto (anche nel completeLog) per mettere la label assi corretta


            ' Both lists are emptied before they are rebuilt, so calling LoadChannels again does
            ' not duplicate channels in ChannelEntries or in the container.
            ChannelEntries.Clear()
            Me.MyStripChartControlContainerObject.ClearChannelList()
            ''Imposta il numero del canale e i suoi colori
            ApplyChannelColors(Chart_MyKey)

            Dim t As Integer
            Dim tt As Integer
            Dim found As Boolean

            ' Walks the keys in sorted order. Each ID is resolved back to its control, which
            ' supplies the title, colour, format, scaled limits, axis visibility, automatic limits
            ' and current value passed to AddChannel.
            For t = 0 To Chart_MyKey.Count - 1
                ' Example: for a key whose characters 5 to 8 are 0012, Mid returns that text, Val
                ' turns it into 12 and CInt keeps 12.
                tt = CInt(Val(Mid(Chart_MyKey(t), 5, 4)))
                Dim canaleLog As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindControlByChannel(CShort(Me.WindowID), tt, found)

                ChannelEntries.Add(New ChannelEntry With {.ChannelNumber = tt})

                ' The communication state is asked of server node 0. UpdateChartValues uses the
                ' same node, and the collection key given here is the key it later uses to push
                ' values.
                Me.MyStripChartControlContainerObject.AddChannel(canaleLog.MyKeyInCollection, canaleLog.CustomTitle, canaleLog.DbMisBasePuro_get, canaleLog.CanCommunicate(App.Devices.MdiController.ServerNodes(0)), canaleLog.CtrlAggiornabile, canaleLog.GraphColor, canaleLog.CustomFormat, canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled, canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled, canaleLog.RightAxisIsVisible, canaleLog.LeftAxisIsVisible, canaleLog.GraphAutomaticMinimum, canaleLog.GraphAutomaticMaximum, canaleLog.Dato_ING_Scaled)

            Next

        End Sub

        ''' <summary>
        ''' Assigns colours by position only when every listed channel still has GraphColor 0. As
        ''' soon as any channel has a nonzero colour, all colours are left alone. An empty list does
        ''' nothing.
        ''' </summary>
        Public Sub ApplyChannelColors(ByVal Chart_MyKey As List(Of String))
            Dim HAveColor As Boolean = False
            Dim found As Boolean
            For t As Integer = 0 To Chart_MyKey.Count - 1
                Dim tt As Integer = CInt(Val(Mid(Chart_MyKey(t), 5, 4)))
                Dim canaleLog As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindControlByChannel(CShort(Me.WindowID), tt, found)
                ' One coloured channel is enough to keep every other channel's colour unchanged,
                ' including channels still at 0.
                If canaleLog.GraphColor <> 0 Then
                    HAveColor = True
                    Exit For
                End If
            Next
            Dim foundColorless As Boolean
            If HAveColor = False Then
                For t As Integer = 0 To Chart_MyKey.Count - 1
                    Dim tt As Integer = CInt(Val(Mid(Chart_MyKey(t), 5, 4)))
                    Dim canaleLog As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindControlByChannel(CShort(Me.WindowID), tt, foundColorless)
                    ' The colour index depends only on the position t in the sorted list, so the
                    ' same channel order always produces the same colours.
                    Dim puntatore As Integer = GallaNor.MathModule.NumeroDaAaB(8, 14, 7 + t)
                    ' A result of 8 is changed to 0 before it reaches QBColor, which accepts
                    ' indices 0 to 15.
                    If puntatore = 8 Then puntatore = 0
                    ' The colour is written onto the control itself. AddChannel in LoadChannels
                    ' then picks it up, and the next call to this method finds a nonzero colour
                    ' and keeps it.
                    canaleLog.GraphColor = QBColor(puntatore)
                Next
            End If
        End Sub


        ''' <summary>
        ''' The four legend menu handlers only forward to the matching SetLegendDockMode method.
        ''' They are attached in ShowStripChart and detached in ExitStripChart.
        ''' </summary>
        Public Sub OnLegendTopClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.SetLegendDockModeTop()
        End Sub
        Public Sub OnLegendRightClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.SetLegendDockModeRight()
        End Sub
        Public Sub OnLegendBottomClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.SetLegendDockModeBottom()
        End Sub
        Public Sub OnLegendLeftClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.SetLegendDockModeLeft()
        End Sub


        ''' <summary>
        ''' Puts the window into strip chart mode and returns True. It returns False without showing
        ''' the chart when the window holds a control of another type, holds more updatable channels
        ''' than MAX_NUMERO_GRANDEZZE_STRIPCHART, or holds none at all. apriMascheraDiSettaggio
        ''' decides whether the first two refusals show a message. forceSnapshotMode chooses one
        ''' track per updatable control instead of a single track.
        ''' </summary>
        Public Function ShowStripChart(ByVal apriMascheraDiSettaggio As Boolean, ByVal forceSnapshotMode As Boolean) As Boolean

            Dim j As Integer
            Dim risposta As MsgBoxResult

            ' With a child form, the form gets a 350 by 350 minimum size while the chart is up.
            ' Without one, the panel's VScrollBarO control is hidden instead. ExitStripChart sets
            ' the minimum back to 250 by 200, or shows the scrollbar again.
            If Me.ParentWindow.ChildForm IsNot Nothing Then
                Dim size1 As Size
                size1.Width = 350
                size1.Height = 350
                If Not CalibrationOptions.ActiveTabTracker.UseMetroStyle Then
                    DirectCast(ParentWindow.ChildForm, MelriZa.ChildForm_NATIVE).MinimumSize = size1
                Else
                    DirectCast(ParentWindow.ChildForm, MelriZa.ChildForm_METRO).MinimumSize = size1
                End If
            Else
                ParentWindow.ContentPanel.Controls.Item("VScrollBarO").Visible = False
            End If

            ' The steps from here through StopLogging run before the checks below. They have
            ' therefore already happened even when the method returns False.
            DisplayControl.DisplayWindowManager.HideDisplay(True)

            ParentWindow.ContentPanel.Refresh()
            ParentWindow.ClearSelection()
            ParentWindow.RefreshSelection(3, False)

            ' Any log left from an earlier chart session is closed first, because StartLogging
            ' near the end assigns a new one to ParentWindow._log.
            StopLogging()

            'Calcola il numero di punt_freq (Riquadri Variabili Numeriche, Misure Analogiche, Stati, Contatori, Condizioni Logiche, ODO)
            'che sono visibili e da inviare ai DLL
            For Each dev As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(Me.WindowID).Values
                ' A single control of any other type ends the method with False, whether or not
                ' that control is updatable.
                Select Case dev.tipo
                    Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM

                        If dev.CtrlAggiornabile Then
                            ' Only updatable MIS and MEM controls are counted. Non-updatable
                            ' controls of those types are accepted but do not count toward the
                            ' limit.
                            j = CShort(j + 1)
                        End If

                    Case Else

                        If apriMascheraDiSettaggio Then
                            Dim msg() As String = {}
                            ' Message 58 is looked up in the language data set with an empty
                            ' argument list.
                            risposta = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 58, msg)
                        End If
                        Return False
                End Select

            Next

            ' Example: if the limit were 8 and the window held 9 updatable channels, message 59
            ' would show the limit as formatted by Str, and the method would return False with the
            ' chart still hidden.
            If j > LandaVik.LorneNex.MAX_NUMERO_GRANDEZZE_STRIPCHART Then
                If apriMascheraDiSettaggio Then
                    Dim msg() As String = New String() {Str(LandaVik.LorneNex.MAX_NUMERO_GRANDEZZE_STRIPCHART)}
                    risposta = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 59, msg)
                End If
                Return False
            End If

            ' A window with no updatable channels returns False silently, even when
            ' apriMascheraDiSettaggio is set.
            If j = 0 Then
                Return False
            Else
                ' Every ordinary control of the window is hidden here. ExitStripChart does not
                ' reset their Visible flags itself; it calls ParentWindow.RefreshControls.
                For Each ctrl As Control In ParentWindow.ControlsByKey
                    ctrl.Visible = False
                Next

                Me.MyStripChartControlContainerObject.Visible = True

                ' Button captions are fetched from the language data on every show, so they follow
                ' the language active at that moment.
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON1", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_CONTINUO_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON2", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON3", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON4", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON5", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_LEGENDA_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON10", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON6", Nothing))

                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON7", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON8", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLBUTTON9", Nothing))
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmWinEditor", "ROLLGALLERYTAB", Nothing))

                ParentWindow.ContentPanel.LegendDockModeTop.Text = App.Devices.MdiController.GetLocalizedText("frmWinEditor", "LEGEND_DOCKMODE_TOP", Nothing)
                ParentWindow.ContentPanel.LegendDockModeRight.Text = App.Devices.MdiController.GetLocalizedText("frmWinEditor", "LEGEND_DOCKMODE_RIGHT", Nothing)
                ParentWindow.ContentPanel.LegendDockModeBottom.Text = App.Devices.MdiController.GetLocalizedText("frmWinEditor", "LEGEND_DOCKMODE_BOTTOM", Nothing)
                ParentWindow.ContentPanel.LegendDockModeLeft.Text = App.Devices.MdiController.GetLocalizedText("frmWinEditor", "LEGEND_DOCKMODE_LEFT", Nothing)
                ' All four dock entries are cleared here. The Select below checks the entry that
                ' matches the saved mode, so a saved mode matching none of the four leaves all of
                ' them unchecked.
                ParentWindow.ContentPanel.LegendDockModeTop.Checked = False
                ParentWindow.ContentPanel.LegendDockModeRight.Checked = False
                ParentWindow.ContentPanel.LegendDockModeBottom.Checked = False
                ParentWindow.ContentPanel.LegendDockModeLeft.Checked = False


                ' The zoom buttons start hidden. TogglePauseMode shows them only while the chart
                ' is paused.
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = True

                ' This height uses the toolbar height from before it is set to 35 a few lines
                ' down. LayoutChart, reached through the calls below, sets the final size.
                Me.MyStripChartControlContainerObject.Height = ParentWindow.ContentPanel.ClientSize.Height - ParentWindow.GetTopOffset() - ParentWindow.ContentPanel.RollToolBar_R.Height

                '----------------------------
                ParentWindow.ContentPanel.RollToolBar_R.Enabled = True
                ParentWindow.ContentPanel.RollToolBar_R.Visible = True
                ' The toolbar is 35 high in chart mode; ExitStripChart sets it back to 28.
                ParentWindow.ContentPanel.RollToolBar_R.Height = 35
                ' This must be set before LayoutChart, EnforceMinimumSize and the legend setters
                ' run. Until this submode is active, LayoutChart does nothing and SetLegendXMargin
                ' receives False.
                AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                ' Channels are reloaded before the series are created (and before the timer's
                ' restart pushes their values). The legend is detached before CreateGraphicSeries
                ' and attached again afterwards.
                Me.ReinitializeChannels()
                Me.ApplySecondInterval()
                StripChartUpdater.StripChartRefresher.RestartSingleChartTimer()

                Me.MyStripChartControlContainerObject.RemoveLegendFromContainer()
                Me.MyStripChartControlContainerObject.CreateGraphicSeries()
                Me.MyStripChartControlContainerObject.AddLegendToContainer()


                '#######################################################
                Dim PanelDockMode As Integer = AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode

                ' The Case values are read from the container at run time. The first match both
                ' checks its menu entry and applies that docking to the container.
                Select Case PanelDockMode

                    Case Me.MyStripChartControlContainerObject.PanelDockMode_Top()
                        ParentWindow.ContentPanel.LegendDockModeTop.Checked = True
                        SetLegendDockModeTop()

                    Case Me.MyStripChartControlContainerObject.PanelDockMode_Right()
                        ParentWindow.ContentPanel.LegendDockModeRight.Checked = True
                        SetLegendDockModeRight()

                    Case Me.MyStripChartControlContainerObject.PanelDockMode_Bottom()
                        ParentWindow.ContentPanel.LegendDockModeBottom.Checked = True
                        SetLegendDockModeBottom()

                    Case Me.MyStripChartControlContainerObject.PanelDockMode_Left()
                        ParentWindow.ContentPanel.LegendDockModeLeft.Checked = True
                        SetLegendDockModeLeft()

                End Select

                ' With forceSnapshotMode, the saved track count becomes the number of updatable
                ' controls; otherwise it is forced to 1. In both cases the saved Multiple_Track
                ' flag is passed through unchanged.
                If forceSnapshotMode = True Then

                    AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count = CountTrackableChannels()
                    ''Setto il numero di tracce
                    Me.MyStripChartControlContainerObject.Attiva_multiplo_track(AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
                    Me.LayoutChart()
                Else

                    AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count = 1
                    Me.MyStripChartControlContainerObject.Attiva_singolo_track(AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
                    Me.LayoutChart()

                End If
                ' EnforceMinimumSize calls LayoutChart again after any resize and also refreshes
                ' the window's calibration graphs.
                Me.EnforceMinimumSize()
                Me.MyStripChartControlContainerObject.TrackAttivo = True

                ' A new snapshot log is created on every successful show. StopLogging, called near
                ' the top of this method and again in ExitStripChart, disposes the previous log.
                Me.StartLogging()


                ' Handlers are added on every successful call and removed only in ExitStripChart.
                ' Calling this method twice without an exit in between would attach each handler
                ' twice, so one click would, for example, toggle pause twice.
                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Click, AddressOf OnPropertiesClick
                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Click, AddressOf OnMultiSingleClick
                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Click, AddressOf OnIntervalClick
                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Click, AddressOf OnPauseClick

                AddHandler ParentWindow.ContentPanel.LegendDockModeTop.Click, AddressOf OnLegendTopClick
                AddHandler ParentWindow.ContentPanel.LegendDockModeRight.Click, AddressOf OnLegendRightClick
                AddHandler ParentWindow.ContentPanel.LegendDockModeBottom.Click, AddressOf OnLegendBottomClick
                AddHandler ParentWindow.ContentPanel.LegendDockModeLeft.Click, AddressOf OnLegendLeftClick

                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Click, AddressOf OnExitClick

                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Click, AddressOf OnZoomInClick
                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Click, AddressOf OnZoomOutClick
                AddHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Click, AddressOf OnSnapshotClick
                AddHandler ParentWindow.ContentPanel.RollToolBar_R.Click, AddressOf OnToolbarClick
                AddHandler ParentWindow.ContentPanel.RollToolBar_R.MouseDown, AddressOf OnToolbarMouseDown

                Me.MyStripChartControlContainerObject.Visible = True

                Return True
            End If

        End Function
        ''' <summary>
        ''' The controls are renumbered before LoadChannels reads their write order, so the sort
        ''' keys reflect the current numbering.
        ''' </summary>
        Public Sub ReinitializeChannels()
            ControlConfiguration.CalibrationWindowLoader.RenumberControlOrder(Me.WindowID)
            Me.LoadChannels()
        End Sub


        ''' <summary>
        ''' Creates a fresh snapshot-mode log for this window, builds its parameters from stored Log
        ''' settings plus fixed values, and starts it. The trigger formula starts as 1=2, an
        ''' expression that never holds, and OnSnapshotClick replaces it with 1=1. StopLogging must
        ''' run first, because this method overwrites ParentWindow._log.
        ''' </summary>
        Public Sub StartLogging()

            ParentWindow._log = New MelriZa.LogClass(MelriZa.LogModeEnum.STRIPCHARTSNAPSHOT, "Log") With {.triggerModeLogging_forEver = False}

            ParentWindow._log.triggerModeLogging.SetFormula(AppState.DisplayState.IsTooltipShown, "1=2", True, App.Devices.MdiController.CurrentAlterDeviceMode)

            ParentWindow._log.triggerModeLogging_sBefore = 32
            ParentWindow._log.triggerModeLogging_forEver = False
            ParentWindow._log.triggerModeLogging_sAfter = 0
            ParentWindow._log.triggerModeAlternativeInterval.Enabled = False


            Dim LogStoreCanInfile As Boolean
            Dim idcaninfile As Long
            Dim settingFound As Boolean

            settingFound = False
            ' A non-numeric stored value reads as 0 through Val, which turns the IDCanInFile
            ' option off. Any nonzero number turns it on.
            idcaninfile = CLng(Val(App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Log", "IDCanInFile", settingFound)))
            If idcaninfile = 0 Then
                LogStoreCanInfile = False
            Else
                LogStoreCanInfile = True
            End If

            Dim semiColonReplacement_str_text As String

            settingFound = False
            semiColonReplacement_str_text = App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Log", "semi-colon_replacement", settingFound)

            ' An empty replacement text is replaced with an underscore and saved back, so the next
            ' start reads a stored value.
            If semiColonReplacement_str_text = "" Then
                semiColonReplacement_str_text = "_"
                settingFound = False
                App.Devices.MdiController.DeviceXmlStore.Salva_Settaggi(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Log", "semi-colon_replacement", semiColonReplacement_str_text, settingFound, False)
            End If


            Dim ChannelNameAsPrefixToDeviceName As Boolean
            Dim useDeviceNamePrefix As Long

            settingFound = False
            useDeviceNamePrefix = CLng(Val(App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Log", "DeviceNameAsPrefixToChannelName", settingFound)))
            ' Only exactly 1 enables the device-name prefix. 0, 2 or any other value leaves it
            ' off.
            If useDeviceNamePrefix = 1 Then
                ChannelNameAsPrefixToDeviceName = True
            Else
                ChannelNameAsPrefixToDeviceName = False
            End If

            Dim ChannelNameBool As Boolean
            Dim channelNameSetting As Long

            settingFound = False
            channelNameSetting = CLng(Val(App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Log", "ChannelName", settingFound)))

            ' The meaning is inverted here: 0 sets the custom-title option, and every other number
            ' clears it.
            If channelNameSetting = 0 Then
                ChannelNameBool = True
            Else
                ChannelNameBool = False
            End If

            Dim logisrelative As Long
            Dim filexreltime As Boolean

            settingFound = False
            logisrelative = CLng(Val(App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Log", "TimeFormat", settingFound)))

            If logisrelative <> 0 Then logisrelative = 0
            If logisrelative = 0 Then
                filexreltime = True
            Else
                filexreltime = False
            End If


            Dim autoSaveIntervalValue As String = "0"

            Dim stopAndRestartIntervalValue As String = "0"

            ' This flag is set before Gestione_Log_Start. StopLogging clears it again on every
            ' call.
            AppState.DisplayState.FormStates(Me.WindowID).StatoLogEnable_StripChart = True

            ' Everything not read from the settings above is fixed for chart snapshots: an empty
            ' description, no sound, 0.015 for both log times, EBL on, ETL and MDF off with DAT as
            ' the MDF extension, and no custom file name.
            Dim logParameters As MelriZa.LogClass.LogParameters
            logParameters.formaSetupLog_puntoevirgola_Text = semiColonReplacement_str_text
            logParameters.formaSetupLog_LogDesc_Text = ""
            logParameters.formaSetupLog_Topt_0_Checked = filexreltime
            logParameters.formaSetupLog_channelname_customtitle_option_Checked = ChannelNameBool
            logParameters.formaSetupLog_DeviceNameAsPrefixToChannelName_Checked = ChannelNameAsPrefixToDeviceName
            logParameters.formaSetupLog_AutoSaveIntervalValue_text = autoSaveIntervalValue
            logParameters.formaSetupLog_StopAndRestartIntervalValue_text = stopAndRestartIntervalValue
            logParameters.formaSetupLog_PlaySound = False
            logParameters.formaSetupLog_idcaninfile_Checked = LogStoreCanInfile
            logParameters.formaSetupLog_LogTime_Text = "0.015"
            logParameters.formaSetupLog_LogAlternativeTime_Text = "0.015"
            logParameters.formaSetupLog_EBL_Checked = True
            logParameters.formaSetupLog_ETL_Checked = False
            logParameters.formaSetupLog_MDF_Checked = False
            logParameters.formaSetupLog_MDF_Extension = "DAT"
            logParameters.formaSetupLog_CustomLogFileName = False

            ' The window index is passed for both window arguments.
            ParentWindow._log.Gestione_Log_Start(logParameters, Me.WindowID, Me.WindowID)

        End Sub


        ''' <summary>
        ''' Does nothing to the log when none exists, but always clears the window's
        ''' StatoLogEnable_StripChart flag.
        ''' </summary>
        Public Sub StopLogging()
            If ParentWindow._log IsNot Nothing Then
                'fermo log
                ParentWindow._log.CloseTemporaryFilesForStripChartLog()
                ParentWindow._log.Dispose()
                ParentWindow._log = Nothing
            End If

            AppState.DisplayState.FormStates(Me.WindowID).StatoLogEnable_StripChart = False
        End Sub


        Public Sub StopTimer2()
            Me.MyStripChartControlContainerObject.StopTimer()
        End Sub

        ''' <summary>
        ''' Counts updatable controls of every type in this window. ShowStripChart only proceeds
        ''' when all controls are MIS or MEM, so right after a successful show this equals the
        ''' number of charted channels.
        ''' </summary>
        Public Function CountTrackableChannels() As Integer
            Dim i As Integer = 0
            For Each canale As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(Me.WindowID).Values
                If canale.CtrlAggiornabile Then
                    i += 1
                End If
            Next

            Return i

        End Function
        ''' <summary>
        ''' Places the chart under the roll toolbar across the full client width, and does nothing
        ''' unless the window is in strip chart submode. Example: a panel 400 high with a 35-high
        ''' toolbar gives a chart 340 high, starting at Top 35.
        ''' </summary>
        Public Sub LayoutChart()

            If AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                Me.MyStripChartControlContainerObject.Top = ParentWindow.ContentPanel.RollToolBar_R.Height
                Me.MyStripChartControlContainerObject.Left = 0
                Me.MyStripChartControlContainerObject.Width = ParentWindow.ContentPanel.ClientSize.Width
                Me.MyStripChartControlContainerObject.Height = ParentWindow.ContentPanel.Height - ParentWindow.ContentPanel.RollToolBar_R.Height - 25

                ' The same three container calls follow every resize made here.
                Me.MyStripChartControlContainerObject.ChartRefresh()
                Me.MyStripChartControlContainerObject.Refresh()
                Me.MyStripChartControlContainerObject.VerificaVisibilityAssi()

            End If

        End Sub


        ''' <summary>
        ''' Pushes the current scaled value and the communication state of every updatable MIS or
        ''' MEM control to the container, by collection key. It then advances the chart with the
        ''' frame timer's elapsed milliseconds. The keys must match those given to AddChannel in
        ''' LoadChannels.
        ''' </summary>
        Public Sub UpdateChartValues()

            For Each canale As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(Me.WindowID).Values
                If canale.CtrlAggiornabile Then
                    Select Case canale.tipo
                        Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM
                            Me.MyStripChartControlContainerObject.UpdateValue(canale.MyKeyInCollection, canale.CanCommunicate(App.Devices.MdiController.ServerNodes(0)), canale.Dato_ING_Scaled)

                    End Select
                End If
            Next

            Me.MyStripChartControlContainerObject.Aggiorna_grafici(AppState.DisplayState.FrameTimer.ElapsedMilliseconds)
        End Sub


        Public Sub ResetChartVariables()
            Me.MyStripChartControlContainerObject.Azzera_variabili_StripChart()
        End Sub


        ''' <summary>
        ''' Reads ChartSecondInterval from the window state on every call, so OnIntervalClick stores
        ''' a new value there before calling this.
        ''' </summary>
        Public Sub ApplySecondInterval()
            Dim numberOfSecondInterval As Integer
            numberOfSecondInterval = AppState.DisplayState.FormStates(Me.WindowID).ChartSecondInterval
            Me.MyStripChartControlContainerObject.Applied_ChartSecondInterval = numberOfSecondInterval
        End Sub


        Public Sub EmptyHandler()


        End Sub


        ''' <summary>
        ''' Grows the child form to at least 350 by 350 unless it is minimised. It then shows the
        ''' toolbar, lays out the chart and refreshes the window's calibration graphs. Example: a
        ''' form 300 high and 500 wide becomes 350 high and stays 500 wide. Without a child form,
        ''' only the last three steps run.
        ''' </summary>
        Public Sub EnforceMinimumSize()
            'MODIFICA LE PROPRIETA DEL FORM

            If ParentWindow.ChildForm IsNot Nothing Then
                If CalibrationOptions.ActiveTabTracker.UseMetroStyle = False Then
                    Dim formvv As MelriZa.ChildForm_NATIVE = DirectCast(ParentWindow.ChildForm, MelriZa.ChildForm_NATIVE)
                    If formvv.WindowState <> FormWindowState.Minimized Then
                        If formvv.Height < 350 Then formvv.Height = 350
                        If formvv.Width < 350 Then formvv.Width = 350
                    End If
                Else
                    Dim formvv As MelriZa.ChildForm_METRO = DirectCast(ParentWindow.ChildForm, MelriZa.ChildForm_METRO)
                    If formvv.WindowState <> FormWindowState.Minimized Then
                        If formvv.Height < 350 Then formvv.Height = 350
                        If formvv.Width < 350 Then formvv.Width = 350

                    End If

                End If
            End If
            ParentWindow.ContentPanel.RollToolBar_R.Visible = True
            LayoutChart()

            ParentWindow.RefreshCalibrationGraphs()
        End Sub


        Public Sub SetLastX(ByVal lastx As Double)
            '----setting last x value of stripchart of a fake value----
            Me.MyStripChartControlContainerObject.SetRollingStripLastX(lastx)
        End Sub

        ''' <summary>
        ''' Toggles the view. In strip chart submode it exits. In plain display submode it tries to
        ''' show the chart, passing SafetyExit as the message switch and dragAndDropFromFullEditor
        ''' as the multi-track switch. Any other submode changes nothing, but the form is still
        ''' marked as modified.
        ''' </summary>
        Public Sub CloseChart(ByVal SafetyExit As Boolean, Optional ByVal dragAndDropFromFullEditor As Boolean = False)

            Select Case AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                    ExitStripChart(False)
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    ShowStripChart(SafetyExit, dragAndDropFromFullEditor)
            End Select

            AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
        End Sub

        ''' <summary>
        ''' Returns CustomTitle for MIS and MEM controls, and an empty string for every other type.
        ''' </summary>
        Public Function GetChannelTitle(ByVal CDvv As VallaLin.CtrlWinClass) As String
            Dim kkk As String = ""

            Select Case CDvv.tipo
                Case CtrlTypeEnum.CTRL_TIPO_MIS
                    kkk = CDvv.CustomTitle
                Case CtrlTypeEnum.CTRL_TIPO_MEM
                    kkk = CDvv.CustomTitle
            End Select

            Return kkk
        End Function


        ''' <summary>
        ''' Hides the chart and removes every handler ShowStripChart added. Then, only when
        ''' ForceExit is set or the window is still in strip chart submode, it restores the normal
        ''' display: toolbar off, submode back to display, log stopped, pause undone, gallery
        ''' cleared and controls refreshed. The callers in this class pass False, so the restore
        ''' step depends on the submode.
        ''' </summary>
        Private Sub ExitStripChart(Optional ByVal ForceExit As Boolean = False)

            Me.MyStripChartControlContainerObject.Visible = False
            Me.MyStripChartControlContainerObject.TrackAttivo = False

            'MODIFICA LE PROPRIETA DEL FORM

            Dim size As Size
            If ParentWindow.ChildForm IsNot Nothing Then
                size.Width = 250
                size.Height = 200
                If CalibrationOptions.ActiveTabTracker.UseMetroStyle = False Then
                    DirectCast(ParentWindow.ChildForm, MelriZa.ChildForm_NATIVE).MinimumSize = size
                Else
                    DirectCast(ParentWindow.ChildForm, MelriZa.ChildForm_METRO).MinimumSize = size
                End If

            Else

                ParentWindow.ContentPanel.Controls.Item("VScrollBarO").Visible = True
            End If

            ' RemoveHandler for a delegate that is not attached is ignored, so this list can run
            ' even when ShowStripChart never attached the handlers.
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Click, AddressOf OnPropertiesClick
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Click, AddressOf OnMultiSingleClick
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Click, AddressOf OnIntervalClick
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Click, AddressOf OnPauseClick

            RemoveHandler ParentWindow.ContentPanel.LegendDockModeTop.Click, AddressOf OnLegendTopClick
            RemoveHandler ParentWindow.ContentPanel.LegendDockModeRight.Click, AddressOf OnLegendRightClick
            RemoveHandler ParentWindow.ContentPanel.LegendDockModeBottom.Click, AddressOf OnLegendBottomClick
            RemoveHandler ParentWindow.ContentPanel.LegendDockModeLeft.Click, AddressOf OnLegendLeftClick
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Click, AddressOf OnExitClick

            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Click, AddressOf OnZoomInClick
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Click, AddressOf OnZoomOutClick
            RemoveHandler ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Click, AddressOf OnSnapshotClick
            RemoveHandler ParentWindow.ContentPanel.RollToolBar_R.Click, AddressOf OnToolbarClick
            RemoveHandler ParentWindow.ContentPanel.RollToolBar_R.MouseDown, AddressOf OnToolbarMouseDown


            ' Setting the submode back to display here is what makes later LayoutChart calls do
            ' nothing and what makes CloseChart show the chart on its next call.
            If ForceExit Or AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                ParentWindow.ContentPanel.RollToolBar_R.Enabled = False
                ParentWindow.ContentPanel.RollToolBar_R.Visible = False
                Me.MyStripChartControlContainerObject.Visible = False
                AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                Me.StopLogging() 'fermato LOG

                ' A chart left paused is unpaused here, with the same button changes as leaving
                ' pause in TogglePauseMode, but the track mode is not reapplied.
                If Me.MyStripChartControlContainerObject.InPauseMode = True Then
                    ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False
                    ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False
                    DisableCursor()
                    Me.MyStripChartControlContainerObject.InPauseMode = False
                    ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = True
                    ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = True
                    ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = True
                    ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = True
                    ParentWindow.ContentPanel.RollToolBar_R.RecalcLayout()

                    ParentWindow.ContentPanel.RollToolBar_R.Refresh()
                End If


                ParentWindow.ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Visible = False

                ' 28 is the toolbar height outside chart mode; ShowStripChart raises it to 35.
                ParentWindow.ContentPanel.RollToolBar_R.Height = 28
                ParentWindow.ContentPanel.SnapshotsGalleryContainer.SubItems.Clear()
                ParentWindow.ResetGalleryInfoButtons()

                ParentWindow.RefreshControls(True, True, False)

                AppState.DisplayState.FormStates(Me.WindowID).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()

                AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
            End If
        End Sub
        ''' <summary>
        ''' Makes sure the channel database has MinGraph and MaxGraph columns, computes the chart
        ''' limits, and stores them on the control together with an offset and a scale. It returns
        ''' early when the window's updatable count equals MAX_NUMERO_GRANDEZZE_STRIPCHART, when the
        ''' control is not updatable, or when it is a POT control.
        ''' </summary>
        Private Sub SetDefaultParametersForChart(ByVal canaleLog As VallaLin.CtrlWinClass)
            If Me.CountTrackableChannels() = LandaVik.LorneNex.MAX_NUMERO_GRANDEZZE_STRIPCHART Then
                Exit Sub
            End If
            If canaleLog.CtrlAggiornabile = False Then
                Exit Sub
            End If
            If canaleLog.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                Exit Sub
            End If
            ' This must run before ComputeChartLimits, whose row lookup reads MinGraph and
            ' MaxGraph by name.
            EnsureGraphLimitColumns(canaleLog.DbMisCompleto_get)
            Dim lim_min As Double
            Dim lim_max As Double

            'gestione automatica scala grafici [DA ESTENDERE A DIAGRAMMI DI FUNZIONI E BARGRAPH]
            '-----------------------------------------
            Me.ComputeChartLimits(canaleLog, lim_min, lim_max)

            ' Example: limits of -50 and 150 give offsetd = 50 and scaled = 100 / 200 = 0.5.
            canaleLog.StripChartValues.offsetd = -lim_min
            canaleLog.StripChartValues.scaled = 100 / (lim_max - lim_min)
            canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled = lim_min
            canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled = lim_max
            ' RGB of black is 0, so a colourless channel keeps GraphColor 0 here.
            ' ApplyChannelColors can then still treat the whole set as uncoloured.
            If canaleLog.GraphColor = 0 Then canaleLog.GraphColor = RGB(System.Drawing.Color.Black.R, System.Drawing.Color.Black.G, System.Drawing.Color.Black.B)

        End Sub

        ''' <summary>
        ''' Opens the strip chart properties dialog modally for this window, then rebuilds the chart
        ''' by exiting and showing it again, so that ShowStripChart reloads the channels and
        ''' settings. The remote-session and dialog-open flags are saved first and restored
        ''' afterwards. Editing is enabled in the window state only while the dialog is open.
        ''' Nothing happens when the window has no updatable control.
        ''' </summary>
        Private Sub OpenChartProperties()

            If CountTrackableChannels() = 0 Then Exit Sub

            ' The refresher's ActiveChartCount is given this window's index before the dialog
            ' opens.
            StripChartUpdater.StripChartRefresher.ActiveChartCount = CShort(Me.WindowID)
            Dim remoteSessionOpen As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
            App.Devices.MdiController.IsRemoteSessionOpen = False
            BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()
            AppState.DisplayState.FormStates(Me.WindowID).Modifica_Abilitata = True

            Dim dialogOpen As Boolean = App.Devices.MdiController.IsDialogOpen
            App.Devices.MdiController.IsDialogOpen = True
            My.Forms.FrmStripChartProp2.ShowDialog(My.Forms.frmMDI)
            App.Devices.MdiController.IsDialogOpen = dialogOpen

            AppState.DisplayState.FormStates(Me.WindowID).Modifica_Abilitata = False


            ExitStripChart(False)

            ' Multiple_Track is passed as forceSnapshotMode, so a window saved in multi-track mode
            ' comes back with one track per updatable control.
            ShowStripChart(True, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track)

            ' The remote-session flag is restored only after the chart has been rebuilt.
            App.Devices.MdiController.IsRemoteSessionOpen = remoteSessionOpen
        End Sub

        ''' <summary>
        ''' Checks only the Top entry and saves Top as the window's legend mode. The container is
        ''' reconfigured only when its own mode differs, so choosing the position that is already
        ''' active does not mark the form as modified. The Right, Bottom and Left versions below
        ''' follow the same steps.
        ''' </summary>
        Private Sub SetLegendDockModeTop()

            If ParentWindow.ContentPanel.LegendDockModeTop.Checked = False Then ParentWindow.ContentPanel.LegendDockModeTop.Checked = True
            If ParentWindow.ContentPanel.LegendDockModeBottom.Checked = True Then ParentWindow.ContentPanel.LegendDockModeBottom.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeRight.Checked = True Then ParentWindow.ContentPanel.LegendDockModeRight.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeLeft.Checked = True Then ParentWindow.ContentPanel.LegendDockModeLeft.Checked = False


            If AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Top() Then
                AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode = Me.MyStripChartControlContainerObject.PanelDockMode_Top()
            End If

            If Me.MyStripChartControlContainerObject.ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Top() Then
                Me.MyStripChartControlContainerObject.SetLegendAttributes(AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode)
                AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
                ' SetLegendXMargin receives True only while the window is in strip chart submode.
                Me.MyStripChartControlContainerObject.SetLegendXMargin(AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART)

            End If


        End Sub
        Private Sub SetLegendDockModeRight()

            If ParentWindow.ContentPanel.LegendDockModeRight.Checked = False Then ParentWindow.ContentPanel.LegendDockModeRight.Checked = True
            If ParentWindow.ContentPanel.LegendDockModeBottom.Checked = True Then ParentWindow.ContentPanel.LegendDockModeBottom.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeTop.Checked = True Then ParentWindow.ContentPanel.LegendDockModeTop.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeLeft.Checked = True Then ParentWindow.ContentPanel.LegendDockModeLeft.Checked = False
            If AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Right() Then
                AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode = Me.MyStripChartControlContainerObject.PanelDockMode_Right()
            End If

            If Me.MyStripChartControlContainerObject.ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Right() Then

                Me.MyStripChartControlContainerObject.SetLegendAttributes(AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode)
                AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
                Me.MyStripChartControlContainerObject.SetLegendXMargin(AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART)
            End If


        End Sub
        Private Sub SetLegendDockModeBottom()

            If ParentWindow.ContentPanel.LegendDockModeBottom.Checked = False Then ParentWindow.ContentPanel.LegendDockModeBottom.Checked = True
            If ParentWindow.ContentPanel.LegendDockModeTop.Checked = True Then ParentWindow.ContentPanel.LegendDockModeTop.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeRight.Checked = True Then ParentWindow.ContentPanel.LegendDockModeRight.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeLeft.Checked = True Then ParentWindow.ContentPanel.LegendDockModeLeft.Checked = False

            If AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Bottom() Then
                AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode = Me.MyStripChartControlContainerObject.PanelDockMode_Bottom()
            End If

            If Me.MyStripChartControlContainerObject.ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Bottom() Then
                Me.MyStripChartControlContainerObject.SetLegendAttributes(AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode)
                AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
                Me.MyStripChartControlContainerObject.SetLegendXMargin(AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART)
            End If


        End Sub
        Private Sub SetLegendDockModeLeft()
            If ParentWindow.ContentPanel.LegendDockModeLeft.Checked = False Then ParentWindow.ContentPanel.LegendDockModeLeft.Checked = True
            If ParentWindow.ContentPanel.LegendDockModeBottom.Checked = True Then ParentWindow.ContentPanel.LegendDockModeBottom.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeTop.Checked = True Then ParentWindow.ContentPanel.LegendDockModeTop.Checked = False
            If ParentWindow.ContentPanel.LegendDockModeRight.Checked = True Then ParentWindow.ContentPanel.LegendDockModeRight.Checked = False

            If AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Left() Then
                AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode = Me.MyStripChartControlContainerObject.PanelDockMode_Left()
            End If

            If Me.MyStripChartControlContainerObject.ChartLegendDockMode <> Me.MyStripChartControlContainerObject.PanelDockMode_Left() Then
                Me.MyStripChartControlContainerObject.SetLegendAttributes(AppState.DisplayState.FormStates(Me.WindowID).ChartLegendDockMode)
                AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
                Me.MyStripChartControlContainerObject.SetLegendXMargin(AppState.DisplayState.FormStates(Me.WindowID).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART)
            End If

        End Sub


        ''' <summary>
        ''' Switches the container between running and paused, and only does so when ActivateWindow
        ''' succeeds for this window. Pausing hides the snapshot, track, interval and properties
        ''' buttons, turns the cursor on and shows the zoom buttons. Resuming reverses this and
        ''' reapplies single or multi track from the saved state. Both directions apply the saved
        ''' interval again.
        ''' </summary>
        Private Sub TogglePauseMode()

            'solo se dispositivo selezionato
            If ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowID) = False Then Exit Sub

            'DISABILITA CONTROLLI (NEL FORM)

            If Me.MyStripChartControlContainerObject.InPauseMode = False Then
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = False
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = False
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = False
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = False
                Me.MyStripChartControlContainerObject.InPauseMode = True
                Me.MyStripChartControlContainerObject.AbilitaCursore()

                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = True

                ' RecalcLayout runs after all the visibility changes, and only then is the toolbar
                ' repainted.
                ParentWindow.ContentPanel.RollToolBar_R.RecalcLayout()

                ParentWindow.ContentPanel.RollToolBar_R.Refresh()

                ' Entering pause resets the container's interval to the window's saved value.
                Me.MyStripChartControlContainerObject.Applied_ChartSecondInterval = AppState.DisplayState.FormStates(Me.WindowID).ChartSecondInterval

            Else

                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False

                ParentWindow.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False

                DisableCursor()
                Me.MyStripChartControlContainerObject.InPauseMode = False
                Me.MyStripChartControlContainerObject.Applied_ChartSecondInterval = AppState.DisplayState.FormStates(Me.WindowID).ChartSecondInterval

                ' Resuming reapplies the saved Multiple_Track and Multiple_Track_Count without
                ' recounting channels. OnMultiSingleClick cannot change them while the chart is
                ' paused.
                If AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track = True Then

                    Me.MyStripChartControlContainerObject.Attiva_multiplo_track(AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
                    Me.LayoutChart()
                Else
                    Me.MyStripChartControlContainerObject.Attiva_singolo_track(AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
                    Me.LayoutChart()
                End If

                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = True
                ParentWindow.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = True

                ParentWindow.ContentPanel.RollToolBar_R.RecalcLayout()

                ParentWindow.ContentPanel.RollToolBar_R.Refresh()
            End If
        End Sub


        Private Sub DisableCursor()
            'riabilita aggiornamento continuo
            Me.MyStripChartControlContainerObject.DisabilitaCursore()
        End Sub
        ''' <summary>
        ''' Acts only when the database file exists. It loads that file as the window's current
        ''' database, looks for MinGraph and MaxGraph in its Channels table, and adds whichever of
        ''' the two columns is missing.
        ''' </summary>
        Private Sub EnsureGraphLimitColumns(ByVal dbs As String)

            Dim limitizero As Boolean
            Dim limitimax As Boolean

            If System.IO.File.Exists(LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(dbs)) = True Then

                Dim idxz As Integer
                Dim nzx As Integer
                Dim CHANtabella As DataTable

                If AppState.DisplayState.FormStates(Me.WindowID).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, dbs, App.Devices.MdiController.DeviceXmlStore) Then
                    CHANtabella = AppState.DisplayState.FormStates(Me.WindowID).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels")
                    nzx = CShort(Val(CHANtabella.Columns.Count))

                    limitizero = False
                    limitimax = False
                    For idxz = 0 To nzx - 1
                        If CHANtabella.Columns(idxz).ColumnName = "MinGraph" Then

                            limitizero = True

                        End If
                        If CHANtabella.Columns(idxz).ColumnName = "MaxGraph" Then

                            limitimax = True

                        End If
                    Next
                End If

                ' If the first load failed, both flags are still False, so the load is tried again
                ' before any column is added. If it fails again, nothing is added.
                If limitizero = False Or limitimax = False Then

                    If AppState.DisplayState.FormStates(Me.WindowID).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, dbs, App.Devices.MdiController.DeviceXmlStore) Then
                        CHANtabella = AppState.DisplayState.FormStates(Me.WindowID).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels")
                        If limitizero = False Then
                            CHANtabella.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("MinGraph", 7, Nothing))
                        End If
                        If limitimax = False Then
                            CHANtabella.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("MaxGraph", 7, Nothing))
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the chart limits through the two ByRef arguments. Limits already on the control
        ''' that differ by more than 0.01 are kept as they are. Otherwise the range runs from 0 to
        ''' MAXBYTEWORD of the variable's size, and a single matching row in the Channels table can
        ''' override either bound with MinGraph or MaxGraph. The final bounds are written back onto
        ''' the control.
        ''' </summary>
        Private Sub ComputeChartLimits(ByVal canaleLog As VallaLin.CtrlWinClass, ByRef etichettaInferiorevv As Double, ByRef etichettaSuperiorevv As Double)

            ' Example: stored limits of 0 and 0.005 differ by less than 0.01, so they count as
            ' unset, and the defaults and database values are used instead.
            If (Math.Abs(canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled - canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled)) > 0.01 Then
                'i limiti sono stati scelti esplicitamente dall'utente, non ha senso cambiarli in relazione
                'alla gamma di default
                etichettaInferiorevv = canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                etichettaSuperiorevv = canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled
            Else
                etichettaInferiorevv = 0
                ' The size comes from CustomSize when that is 0 or more, otherwise from DtbNByte
                ' when that is 0 or more, otherwise 1 is used. The same cascade is repeated below
                ' for a range that is too narrow.
                If canaleLog.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) >= 0 Then
                    etichettaSuperiorevv = GallaNor.EvneZa.MAXBYTEWORD(CByte(canaleLog.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)))
                ElseIf canaleLog.DtbNByte >= 0 Then
                    etichettaSuperiorevv = GallaNor.EvneZa.MAXBYTEWORD(CByte(canaleLog.DtbNByte))
                Else
                    etichettaSuperiorevv = GallaNor.EvneZa.MAXBYTEWORD(1)
                End If

                'cerca i limiti nel db e controlla che siano al di sotto degli estremi posibili, se sono fuori ripristina gli estremi, altrimento
                'usa quelli appena letti
                If (System.IO.File.Exists(LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(canaleLog.DbMisCompleto_get))) Then
                    If AppState.DisplayState.FormStates(Me.WindowID).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, canaleLog.DbMisCompleto_get, App.Devices.MdiController.DeviceXmlStore) Then
                        Dim CHANtabella As DataTable
                        CHANtabella = AppState.DisplayState.FormStates(Me.WindowID).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels")

                        Dim view As DataView
                        view = AppState.DisplayState.FormStates(Me.WindowID).CurrentChannelBaseView(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(canaleLog.DbMisBasePuro_get).ElfOriented)
                        Dim foundRows1() As DataRowView 'lista tag indice sym uguali al nome indice
                        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(canaleLog.DbMisBasePuro_get).ElfOriented = True Then
                            Dim ffilterr As String
                            ' Single quotes in the factory name are doubled so that the name stays
                            ' a single string literal inside the RowFilter expression.
                            Dim factoryNameFilter As String = Replace(canaleLog.VarAddressAndSize.VarSource.FactoryName, "'", "''")
                            ' POT controls match rows with an odd Type; every other control
                            ' matches rows with an even Type.
                            If canaleLog.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                ffilterr = "(FactoryName = '" & factoryNameFilter & "') AND (Type % 2 = 1)"
                            Else
                                ffilterr = "(FactoryName = '" & factoryNameFilter & "') AND ((Type % 2 = 0))"
                            End If
                            ' The Validated condition is added only when that column exists. The
                            ' Open condition is added only when that column exists and the
                            ' database is flagged as encrypted.
                            If CHANtabella.Columns.Contains("Validated") Then ffilterr = ffilterr & " AND (Validated=true)"
                            If CHANtabella.Columns.Contains("Open") Then
                                If AppState.DisplayState.FormStates(Me.WindowID).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted = True Then
                                    ffilterr = ffilterr & " AND (Open = True)"
                                End If

                            End If
                            view.RowFilter = ffilterr
                            view.Sort = "FactoryName"
                            ' FindRows searches on the column named in Sort, so Sort must name the
                            ' same field whose value is passed here.
                            foundRows1 = view.FindRows(New Object() {canaleLog.VarAddressAndSize.VarSource.FactoryName})
                            GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(foundRows1, "FactoryName", canaleLog.VarAddressAndSize.VarSource.FactoryName, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(canaleLog.DbMisBasePuro_get).ElfOriented)
                        Else
                            Dim ffilterr As String
                            ' Str gives non-negative numbers a leading space, and the same Str
                            ' form is used as the FindRows key below.
                            ffilterr = "TabAdr=" & Str(canaleLog.VarAddressAndSize.VarSource.StaticTableIndex)
                            If CHANtabella.Columns.Contains("Open") Then
                                If AppState.DisplayState.FormStates(Me.WindowID).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted = True Then
                                    ffilterr = ffilterr & " AND (Open = True)"
                                End If
                            End If

                            view.RowFilter = ffilterr
                            view.Sort = "TabAdr"
                            foundRows1 = view.FindRows(New Object() {Str(canaleLog.VarAddressAndSize.VarSource.StaticTableIndex)})
                        End If

                        ' Zero or several matching rows leave the default range in place. Each
                        ' bound is taken from the row only when its cell is not DBNull.
                        If foundRows1.Length = 1 Then
                            If Not IsDBNull(foundRows1(0).Item("MinGraph")) Then
                                canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled = Val(foundRows1(0).Item("MinGraph"))
                                etichettaInferiorevv = canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                            End If

                            If Not IsDBNull(foundRows1(0).Item("MaxGraph")) Then
                                canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled = Val(foundRows1(0).Item("MaxGraph"))
                                etichettaSuperiorevv = canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                            End If

                            ' Example: MinGraph 100 with MaxGraph 100 gives a span of 0, which is
                            ' below 0.01, so both bounds fall back to the defaults, including the
                            ' one just read from the row.
                            If (etichettaSuperiorevv - etichettaInferiorevv) < 0.01 Then
                                'gammma sbagliata, usa i valori di default
                                etichettaInferiorevv = 0
                                If canaleLog.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) >= 0 Then
                                    etichettaSuperiorevv = GallaNor.EvneZa.MAXBYTEWORD(CByte(canaleLog.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)))
                                ElseIf canaleLog.DtbNByte >= 0 Then
                                    etichettaSuperiorevv = GallaNor.EvneZa.MAXBYTEWORD(CByte(canaleLog.DtbNByte))
                                Else
                                    etichettaSuperiorevv = GallaNor.EvneZa.MAXBYTEWORD(1)
                                End If
                            End If
                        End If
                    End If
                End If
                ' The bounds are written back on every path through this branch. When the span
                ' exceeds 0.01, the next call therefore takes the first branch and keeps them
                ' unchanged.
                canaleLog.Custom_TEXTCONTROL_LimMinimum_ING_scaled = etichettaInferiorevv
                canaleLog.Custom_TEXTCONTROL_LimMaximum_ING_scaled = etichettaSuperiorevv
            End If
        End Sub

        ''' <summary>
        ''' Goes through CloseChart, which exits because the window is in strip chart submode
        ''' whenever this handler is attached.
        ''' </summary>
        Private Sub OnExitClick(ByVal sender As Object, ByVal e As System.EventArgs)
            'uscita dalla visualizzazione di StripChart

            Me.CloseChart(False, False)

            AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
        End Sub
        ''' <summary>
        ''' Fires the log trigger by replacing the never-true formula with 1=1. Clicks less than 300
        ''' ms after the last accepted click are ignored.
        ''' </summary>
        Private Sub OnSnapshotClick(ByVal sender As Object, ByVal e As System.EventArgs)

            ' TickCount is an Int32 that wraps around. Masking the Long difference with &HFFFFFFFF
            ' keeps its low 32 bits, so a wrapped difference stays small. Example: a last value of
            ' 2147483600 and a current value of -2147483600 give -4294967200, whose low 32 bits
            ' are 96; that is below 300, so the click is dropped.
            If ((Environment.TickCount - LastMillisLOGSTORE_STRIPCHARTSNAPSHOT) And &HFFFFFFFFL) < 300 Then
                Exit Sub
            End If


            If ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowID) = False Then Exit Sub

            ParentWindow._log.triggerModeLogging.SetFormula(AppState.DisplayState.IsTooltipShown, "1=1", True, App.Devices.MdiController.CurrentAlterDeviceMode)

            ' The time is recorded only after ActivateWindow succeeds, so rejected clicks do not
            ' restart the 300 ms window.
            LastMillisLOGSTORE_STRIPCHARTSNAPSHOT = Environment.TickCount

        End Sub

        ''' <summary>
        ''' The Handles clause needs the container field to be declared WithEvents.
        ''' </summary>
        Public Sub OnContainerMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyStripChartControlContainerObject.FromStripChartControl_MyRollingStrip_MouseDownEvent
            RaiseEvent MouseDown(sender, e)
        End Sub

        ''' <summary>
        ''' Mouse-downs on the roll toolbar go to the window's display form handler, not to this
        ''' class's MouseDown event.
        ''' </summary>
        Private Sub OnToolbarMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            AppState.DisplayState.DisplayForms(Me.WindowID).OnMouseDown(sender, e)
        End Sub

        ''' <summary>
        ''' The ActivateWindow call is the only effect here; nothing follows it.
        ''' </summary>
        Private Sub OnToolbarClick(ByVal sender As Object, ByVal e As System.EventArgs)
            If ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowID) = False Then Exit Sub 'solo se device attivo
        End Sub

        ''' <summary>
        ''' The zoom buttons are visible only while the chart is paused, as set by TogglePauseMode.
        ''' </summary>
        Private Sub OnZoomInClick(ByVal sender As Object, ByVal e As System.EventArgs)

            Me.MyStripChartControlContainerObject.Zoom_Wider_View()
        End Sub
        Private Sub OnZoomOutClick(ByVal sender As Object, ByVal e As System.EventArgs)

            Me.MyStripChartControlContainerObject.Zoom_Narrower_View()
        End Sub
        Private Sub OnPropertiesClick(ByVal sender As Object, ByVal e As System.EventArgs)

            If ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowID) = False Then Exit Sub 'solo se device attivo
            OpenChartProperties()

        End Sub

        ''' <summary>
        ''' Toggles between one track per updatable control and a single track. It is ignored while
        ''' paused or when ActivateWindow fails. The remote-session flag is cleared around the
        ''' change and restored at the end.
        ''' </summary>
        Private Sub OnMultiSingleClick(ByVal sender As Object, ByVal e As System.EventArgs)

            If ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowID) = False Then Exit Sub 'solo se device attivo
            If Me.MyStripChartControlContainerObject.InPauseMode Then Exit Sub

            Dim remoteSessionOpen As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
            App.Devices.MdiController.IsRemoteSessionOpen = False
            BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()

            ' Multi-track is chosen only from single-track mode with more than one displayed
            ' channel. Every other case, including multi-track already on, switches to a single
            ' track. Example: single-track mode with 1 displayed channel stays single-track.
            If Not AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track And Me.MyStripChartControlContainerObject.TotCanaliVisualizzati() > 1 Then
                AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track = True
                AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count = CountTrackableChannels()
                Me.MyStripChartControlContainerObject.Attiva_multiplo_track(AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
                Me.LayoutChart()
            Else
                AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track = False
                AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count = 1
                Me.MyStripChartControlContainerObject.Attiva_singolo_track(AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
                Me.LayoutChart()
            End If

            Me.MyStripChartControlContainerObject.TrackAttivo = True
            AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
            App.Devices.MdiController.IsRemoteSessionOpen = remoteSessionOpen

        End Sub

        ''' <summary>
        ''' Offers intervals of 2, 4, 8 and so on up to 256 in a modal list, preselecting this
        ''' window's current value or the nearest entry. On a single selection, it saves the chosen
        ''' value to the window state and applies it to the container.
        ''' </summary>
        Private Sub OnIntervalClick(ByVal sender As Object, ByVal e As System.EventArgs)

            If ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowID) = False Then Exit Sub 'solo se device attivo

            ' The refresher's interval is loaded from this window's state first, and the
            ' preselection below compares against this value.
            StripChartUpdater.StripChartRefresher.ChartRefreshInterval = CShort(AppState.DisplayState.FormStates(Me.WindowID).ChartSecondInterval)

            Dim j As Short

            Dim PopUp_interv As New MelriZa.ListContainer

            PopUp_interv.SetTitle(ParentWindow.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Text)

            PopUp_interv.ListContainer_Style = PopUp_interv.NORMAL_LIST


            PopUp_interv.ClearList()
            Dim DefFound As Boolean = False

            For j = 1 To 8

                ' 2 ^ j is a Double. Str turns it into the caption with a leading space, and Val
                ' parses that caption back after the dialog closes.
                PopUp_interv.AddItem(Str(2 ^ j), j, "")
                ' Index j - 1 is the zero-based list position of 2 ^ j. Example: a saved interval
                ' of 16 matches at j = 4 and selects index 3.
                If 2 ^ j = StripChartUpdater.StripChartRefresher.ChartRefreshInterval Then PopUp_interv.ListContainer_FirstSelectedIndex = j - 1 : DefFound = True

            Next

            Dim closestIndex As Short
            Dim closestValue As Integer

            ' Starting the distance at 256 means an interval 256 or more away from every entry
            ' leaves closestIndex at its default of 0, which is the entry 2.
            Dim closestDistance As Integer = 256

            If DefFound = False Then
                For j = 1 To 8

                    closestValue = CInt(2 ^ j)

                    ' The strict comparison keeps the smaller entry on ties. Example: 10 is 2 from
                    ' 8 and 6 from 16, so index 2 (entry 8) is chosen. 12 is 4 from both 8 and 16,
                    ' and also picks 8.
                    If Math.Abs(closestValue - StripChartUpdater.StripChartRefresher.ChartRefreshInterval) < closestDistance Then

                        closestIndex = CShort(j - 1) : closestDistance = Math.Abs(closestValue - StripChartUpdater.StripChartRefresher.ChartRefreshInterval)

                    End If

                Next
                PopUp_interv.ListContainer_FirstSelectedIndex = closestIndex
            End If

            Dim dialogOpen As Boolean = App.Devices.MdiController.IsDialogOpen
            App.Devices.MdiController.IsDialogOpen = True
            PopUp_interv.ShowDialog(My.Forms.frmMDI)
            App.Devices.MdiController.IsDialogOpen = dialogOpen

            ' Only exactly one selected item is applied; any other selection count just disposes
            ' the list.
            If PopUp_interv.ListContainer_SelectedCount = 1 Then

                Dim remoteSessionOpen As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
                App.Devices.MdiController.IsRemoteSessionOpen = False
                BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()

                StripChartUpdater.StripChartRefresher.ChartRefreshInterval = CShort(Val(PopUp_interv.ListContainer_SelectedString(0)))

                PopUp_interv.Dispose()
                ' The value is stored in the window state before ApplySecondInterval, which reads
                ' it from there.
                AppState.DisplayState.FormStates(Me.WindowID).ChartSecondInterval = StripChartUpdater.StripChartRefresher.ChartRefreshInterval
                ApplySecondInterval()

                ' EnforceMinimumSize also lays out the chart again and refreshes the calibration
                ' graphs.
                EnforceMinimumSize()
                AppState.DisplayState.DisplayForms(Me.WindowID).DataModified = True
                App.Devices.MdiController.IsRemoteSessionOpen = remoteSessionOpen
            Else
                PopUp_interv.Dispose()
            End If

        End Sub


        ''' <summary>
        ''' Pausing and resuming both go through TogglePauseMode.
        ''' </summary>
        Private Sub OnPauseClick(ByVal sender As Object, ByVal e As System.EventArgs)
            TogglePauseMode()
        End Sub


    End Class


End Module
End Namespace
