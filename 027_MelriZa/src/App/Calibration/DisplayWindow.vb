Imports DevComponents.DotNetBar.Metro.Docking
Imports DevComponents.DotNetBar.Metro.ColorTables
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports System.Drawing.Imaging
Imports System.IO
Imports MelriZa

Namespace App.Calibration
Partial Friend Class DisplayWindow

#Region "VARIABLES DEFINITION"
    Private _imageBox As PictureBox
    Private _dataModified As Boolean
    Dim _captionText As String = ""
    Dim _dirtyMarker As String = ""
    Dim _backgroundLoaded As Boolean = False
    Dim _backgroundImage As Image = Nothing
    ReadOnly MAXNUMBEROFCHARSEDITOR As Long = 20
    ReadOnly _rowHeight As Integer = 17
    Dim _valueWriterTimer As New Timer
    Dim _refreshTimer As New Timer
    Private _isBusy As Boolean
    Private _pendingWrites As New List(Of BookWritingClass)
    Private LastRefreshTicks As Long
    Private AreaStartX As Integer
    Private AreaStartY As Integer
    Private LastWidth As Integer
    Private LastHeight As Integer
    Private _isDragging As Boolean
    Private _dragStartX As Integer
    Private _dragStartY As Integer
    Private _fallbackWidth As Integer
    Private _fallbackHeight As Integer
    Private _lastMouseX As Integer
    Private _lastMouseY As Integer
    Private _sampleCount As Integer = 0
    Private _writeOrders As New List(Of Integer)

    Public Event StateChanged As BarCallbackHandler

    Public WindowIndex As Short
    Public ContentPanel As ScreenContent
    Public ChildForm As Object
    Private OtherContent As ScreenContent
    ReadOnly _dotSize As Short = 3
    ReadOnly _dotSpacing As Short = 3

    Public WithEvents RealTimeStripChartObject As StripChartDisplays.StripChartHost.StripChartPresenter

    Public _log As LogClass
    Public AlignmentGroups As List(Of ControlSlot)
    Private _contextX As Integer
    Private _contextY As Integer
    Private _isAreaSelecting As Boolean
    ReadOnly Margin As Short = 2
    Private SelectedControls As Collection
    Private PendingKeys As Collection
    Public ControlsByKey As Collection
    Private MoveButton As Button
    Private SelectionRect As AppState.DisplayState.CellDrawInfo
    Private ConfirmRect As AppState.DisplayState.CellDrawInfo
    Private HighlightStyle As AppState.DisplayState.CellDrawInfo
    Private ErrorStyle As AppState.DisplayState.CellDrawInfo
    Private ErrorHighlight As PictureBox
    Private _selectionBox As MyPictureBox
    Private AreaConfirmBox As MyPictureBox
    Public _editorsByKey As New Dictionary(Of String, ValueWriterClass)
    Private ChannelSlots As AppState.DisplayState.ChannelSlotInfo()
    Public Title As String
    Public Subtitle As String
    Public IsActive As Boolean
    Public WindowIcon As Icon
    ''' <summary>
    ''' Upper bound -1 gives an empty array instead of Nothing, so Length is 0 before any marker
    ''' exists.
    ''' </summary>
    Private _cells As AppState.DisplayState.DotMarker() = New AppState.DisplayState.DotMarker(-1) {}
    Private _isLoaded As Boolean = False
#End Region


#Region "CONSTRUCTOR"
    'CONSTRUCTOR PER ECT_ZOOM SELECT FORM
    Public Sub New(ByVal b As ChildForm_METRO, ByVal mycont As ScreenContent, ByVal MyIndex As Short)
        ChildForm = b
        ContentPanel = mycont
        WindowIndex = MyIndex

        'dichiarazione del rapporto con gli eventi della classe che devono gestire gli eventi per così rimuovere la necessità di avare uno zoomform separato
        AddHandler DirectCast(ChildForm, ChildForm_METRO).Click, AddressOf OnItemActivated

        ' ChildForm is kept as Object, so each handler here needs the cast to the concrete form
        ' type.
        AddHandler DirectCast(ChildForm, ChildForm_METRO).FormClosing, AddressOf OnFormClosing

        'i seguenti due listeners intercettano in modo certo attivazione e disattivazione della form stabilendo se intercettare PAGE UP/DOWN
        AddHandler DirectCast(ChildForm, ChildForm_METRO).Activated, AddressOf OnDisplayItemClick
        AddHandler DirectCast(ChildForm, ChildForm_METRO).Deactivate, AddressOf HandleDeactivate

        AddHandler DirectCast(ChildForm, ChildForm_METRO).KeyUp, AddressOf HandleKeyUp
        AddHandler DirectCast(ChildForm, ChildForm_METRO).KeyDown, AddressOf HandleKeyDown

        AddHandler ContentPanel.DoubleClick, AddressOf OnAutoRefreshTick
        AddHandler ContentPanel.Paint, AddressOf OnPaintStripChart
        AddHandler ContentPanel.MouseDown, AddressOf OnMouseDown
        AddHandler ContentPanel.MouseUp, AddressOf OnMouseUp
        AddHandler ContentPanel.MouseMove, AddressOf HandleMouseDown
        AddHandler ContentPanel.MouseWheel, AddressOf OnMouseWheel

        ' Key handlers are attached to the form, to the Pre events and to the normal key events,
        ' so they can be reached from several sources.
        AddHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp

        AddHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUp, AddressOf HandleKeyUp

        AddHandler ContentPanel.MouseHover, AddressOf HandleShown

        ApplyCustomFontSize(mycont)

        LoadBackgroundImage()

        'reinizializza le variabili dell'HOLDTIMER
        _isBusy = False
        _pendingWrites.Clear()

        'Attacca il timer interno relativo alla gestione della gestione della selezione che serve anche a non inficiare le prestazioni del software 
        _valueWriterTimer.Enabled = False
        ' The writer timer starts off at 15 ms; the 350 ms refresh timer starts at once. Both are
        ' Windows Forms timers and tick on the UI thread.
        _valueWriterTimer.Interval = 15
        AddHandler _valueWriterTimer.Tick, AddressOf OnValueWriterTick
        _refreshTimer.Interval = 350
        AddHandler _refreshTimer.Tick, AddressOf HandleSizeChanged

        _refreshTimer.Enabled = True
    End Sub

    'CONSTRUCTOR PER COMPONENT_NATIVE SELECT FORM
    Public Sub New(ByVal b As ChildForm_NATIVE, ByVal mycont As ScreenContent, ByVal MyIndex As Short)
        ChildForm = b
        ContentPanel = mycont
        WindowIndex = MyIndex

        'dichiarazione del rapporto con gli eventi della classe che devono gestire gli eventi per così rimuovere la necessità di avare uno zoomform separato
        AddHandler DirectCast(ChildForm, ChildForm_NATIVE).Click, AddressOf OnItemActivated

        AddHandler DirectCast(ChildForm, ChildForm_NATIVE).FormClosing, AddressOf OnFormClosing

        'i seguenti due listeners intercettano in modo certo attivazione e disattivazione della form stabilendo se intercettare PAGE UP/DOWN
        AddHandler DirectCast(ChildForm, ChildForm_NATIVE).Activated, AddressOf OnDisplayItemClick
        AddHandler DirectCast(ChildForm, ChildForm_NATIVE).Deactivate, AddressOf HandleDeactivate

        AddHandler DirectCast(ChildForm, ChildForm_NATIVE).KeyUp, AddressOf HandleKeyUp
        AddHandler DirectCast(ChildForm, ChildForm_NATIVE).KeyDown, AddressOf HandleKeyDown


        AddHandler ContentPanel.DoubleClick, AddressOf OnAutoRefreshTick
        AddHandler ContentPanel.Paint, AddressOf OnPaintStripChart
        AddHandler ContentPanel.MouseDown, AddressOf OnMouseDown
        AddHandler ContentPanel.MouseUp, AddressOf OnMouseUp
        AddHandler ContentPanel.MouseMove, AddressOf HandleMouseDown
        AddHandler ContentPanel.MouseWheel, AddressOf OnMouseWheel

        AddHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp

        AddHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUp, AddressOf HandleKeyUp

        AddHandler ContentPanel.MouseHover, AddressOf HandleShown

        ApplyCustomFontSize(mycont)

        LoadBackgroundImage()

        'reinizializza le variabili dell'HOLDTIMER
        _isBusy = False
        _pendingWrites.Clear()

        'Attacca il timer interno relativo alla gestione della gestione della selezione che serve anche a non inficiare le prestazioni del software 
        _valueWriterTimer.Enabled = False
        _valueWriterTimer.Interval = 15
        AddHandler _valueWriterTimer.Tick, AddressOf OnValueWriterTick
        _refreshTimer.Interval = 350
        AddHandler _refreshTimer.Tick, AddressOf HandleSizeChanged

        _refreshTimer.Enabled = True
    End Sub

    'constructor for screen content
    Public Sub New(ByVal b As ScreenContent, ByVal mycont As ScreenContent, ByVal MyIndex As Short)
        ' With this constructor ChildForm stays Nothing and only Click of the other content is
        ' wired.
        OtherContent = b
        ContentPanel = mycont
        WindowIndex = MyIndex

        AddHandler OtherContent.Click, AddressOf OnItemActivated

        AddHandler ContentPanel.DoubleClick, AddressOf OnAutoRefreshTick
        AddHandler ContentPanel.Paint, AddressOf OnPaintStripChart
        AddHandler ContentPanel.MouseDown, AddressOf OnMouseDown
        AddHandler ContentPanel.MouseUp, AddressOf OnMouseUp
        AddHandler ContentPanel.MouseMove, AddressOf HandleMouseDown
        AddHandler ContentPanel.MouseWheel, AddressOf OnMouseWheel

        AddHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp

        AddHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUp, AddressOf HandleKeyUp

        AddHandler ContentPanel.MouseHover, AddressOf HandleShown

        ' The content panel must contain a VScrollBar named VScrollBarO, otherwise this
        ' constructor fails.
        AddHandler DirectCast(ContentPanel.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged

        ApplyCustomFontSize(mycont)

        LoadBackgroundImage()

        'reinizializza le variabili dell'HOLDTIMER
        _isBusy = False
        _pendingWrites.Clear()

        'Attacca il timer interno relativo alla gestione della gestione della selezione che serve anche a non inficiare le prestazioni del software 
        _valueWriterTimer.Enabled = False
        _valueWriterTimer.Interval = 15
        AddHandler _valueWriterTimer.Tick, AddressOf OnValueWriterTick
        _refreshTimer.Interval = 350
        AddHandler _refreshTimer.Tick, AddressOf HandleSizeChanged

        _refreshTimer.Enabled = True
    End Sub

#End Region


#Region "relative to image for screen content"
    'sub routine for loading the background for the screenforms
    Public Sub LoadBackgroundImage()
        ' Cleared first so a missing folder or a failed load leaves no background rather than an
        ' older one.
        _backgroundImage = Nothing 'non c'è un immagine di default salvata nelle risorse del programma

        ' FormStates must already hold an entry for WindowIndex before any constructor runs.
        Dim wanted_path_of_file As String = Trim(AppState.DisplayState.FormStates(WindowIndex).Databasepath)
        Dim wanted_name_of_file As String = Trim(AppState.DisplayState.FormStates(WindowIndex).DatabaseName)
        Dim wanted_extension_of_file As String = Trim(AppState.DisplayState.FormStates(WindowIndex).DatabaseExtension)
        Dim bathPathJPG As String = Path.Combine(wanted_path_of_file, "background")
        ' Any error, such as a missing background folder, is swallowed and the window runs without
        ' a background.
        Try
            Dim x As New DirectoryInfo(bathPathJPG)
            ' The pattern matches both .jpg and .jpeg; only the first file returned is used.
            Dim FilesBackground As FileInfo() = x.GetFiles("*.jp*g")
            If FilesBackground.Length > 0 Then
                ' Image.FromFile keeps the file open while the image is alive.
                _backgroundImage = Image.FromFile(FilesBackground(0).FullName)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ApplyCustomFontSize(ByVal b As Control)
        Dim customFontSize As Single = GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor)

        Dim ControlCol As New ControlsCollection(b)
        For Each ctrl As Control In ControlCol.Controls
            Dim typo As Type = ctrl.GetType
            Dim myproperty As Reflection.PropertyInfo = typo.GetProperty("Font")
            If Not myproperty Is Nothing Then
                ' Fonts are only ever enlarged: with a custom size of 10, a control at 8.25
                ' becomes 10 and one at 12 is left alone. The new font is built from family and
                ' size only, so it has regular style.
                If customFontSize > ctrl.Font.Size Then ctrl.Font = New System.Drawing.Font(ctrl.Font.FontFamily, customFontSize)
            End If
        Next
    End Sub

#End Region


    'accende il log globale
    Public Sub EnableLogging()
        ' The data is marked modified even when logging was already on.
        AppState.DisplayState.FormStates(WindowIndex).LogEnable = True
        DataModified = True
    End Sub

    'spegne il log globale
    Public Sub DisableLogging()
        ' The data is marked modified even when logging was already off.
        AppState.DisplayState.FormStates(WindowIndex).LogEnable = False
        DataModified = True
    End Sub

    'subroutine for copying data from one row of datatable to other with same name of field
    Public Sub CopyMatchingColumns(ByVal MySourceDataRow As DataRow, ByRef MyDestinationDataRow As DataRow)
        For Each MyCol As DataColumn In MySourceDataRow.Table.Columns
            ' Columns missing in the destination are skipped; destination-only columns keep their
            ' values.
            If MyDestinationDataRow.Table.Columns.Contains(MyCol.ColumnName) Then
                MyDestinationDataRow(MyCol.ColumnName) = MySourceDataRow(MyCol.ColumnName)
            End If
        Next
    End Sub

    'indica se la chiusura del form da tastiera è abilitata oppure no
    Public Function Keyboard_Form_Closing_Abilitata() As Boolean
        ' Keyboard closing needs both the fully-loaded flag of this window and no value writer
        ' currently enabled; while an edit is open the form stays open.
        Return AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE And Not HasEnabledValueWriter()
    End Function

#Region "SAMPLING VALUES FORM"
    Public Sub ShowSamplingValueList()
        Dim Visualizza As New frmSamplingValueList(WindowIndex)
        ' Modal with frmMDI as owner; returns only when the list is closed.
        Visualizza.ShowDialog(My.Forms.frmMDI)
        Visualizza.Dispose()
    End Sub
#End Region

    Public Sub ShowRefreshIntervalDialog()

        Dim LastVariableReadingType As LandaVik.LorneNex.SamplingTypes = 0
        Dim LastVariableReadingTimeLongShortCustomCustomTimeInSeconds As Double = 0
        Dim Nchanged As Integer = 0
        For Each acc As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            If acc.CtrlAggiornabile And (acc.Selected Or acc.tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA Or acc.tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA) Then
                Nchanged = Nchanged + 1
                If Nchanged = 1 Then
                    LastVariableReadingType = acc.SamplingType
                    LastVariableReadingTimeLongShortCustomCustomTimeInSeconds = acc.MinimumSamplingIntervalInSeconds
                Else

                    ' Mixed settings: if any qualifying control differs in type or interval from
                    ' the first one, the dialog starts from 0 and 0 instead of a shared value.
                    If LastVariableReadingType <> acc.SamplingType Or LastVariableReadingTimeLongShortCustomCustomTimeInSeconds <> acc.MinimumSamplingIntervalInSeconds Then
                        LastVariableReadingType = 0
                        LastVariableReadingTimeLongShortCustomCustomTimeInSeconds = 0
                        Exit For
                    End If
                End If
            End If
        Next
        ' Nothing selected and no type 104 or 105 control means no dialog at all.
        If Nchanged = 0 Then Exit Sub
        Dim Visualizza As New frmSetRefreshInterval(LastVariableReadingType, LastVariableReadingTimeLongShortCustomCustomTimeInSeconds)
        ' New values come back through the NewTime event, not through the dialog result.
        AddHandler Visualizza.NewTime, AddressOf ShowNewTimeInEveryVariable
        Visualizza.ShowDialog(My.Forms.frmMDI)
        RemoveHandler Visualizza.NewTime, AddressOf ShowNewTimeInEveryVariable
        Visualizza.Dispose()

        ' The sampling rates text is rebuilt after every close of the dialog, whether or not a
        ' value changed.
        ControlConfiguration.CalibrationWindowLoader.BuildSamplingRatesText()
    End Sub

    'subrotuine che modifica l'intervallo di lettura dalla finestra del modulo di programmazione: cambia i parametri e aggiorna il timer all'interno della classe di comunicazione in modo tale che si aggiorni poi in tempo reale
    Private Sub ShowNewTimeInEveryVariable(ByVal b As LandaVik.LorneNex.SamplingTypes, ByVal c As Double)

        For Each item As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            ' Same filter as the dialog's preselection, but type 1 controls are never changed
            ' here.
            If item.CtrlAggiornabile And (item.Selected Or item.tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA Or item.tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA) And item.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then
                If item.MinimumSamplingIntervalInSeconds <> c Then
                    item.MinimumSamplingIntervalInSeconds = c
                    DataModified = True
                End If

                ' SettaLetturaContinua runs only when the sampling type really changes; an
                ' interval change alone does not call it.
                If item.SamplingType <> b Then
                    item.SamplingType = b
                    item.SettaLetturaContinua()
                    'decido qui di salvare il file dal momento che variando il tipo di variabile si deve andare a rileggere possibilmente tutte le variabili
                    DataModified = True
                End If
            End If
        Next

    End Sub


    Public Sub RefreshCalibrationGraphs()

        Select Case AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                For Each accessorio As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                    Select Case accessorio.tipo

                        Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                            ' ControlsByKey is a Collection, so index 1 is its first item; this
                            ' runs once for every type 104 or 105 control found, and only in
                            ' calibration submode.
                            CType(ControlsByKey(1), Controllo_tipo_CalibrationArray).RefreshGraphs()

                    End Select

                Next


        End Select

    End Sub


#Region "GESTIONE MODIFICA REAL TIME DEI CONTROLLI DEL TIPO ""TIPI DOUBLE SOUBLE"""
    Private Sub OnSliderFreedomChanged(ByVal sender As Object)
        '10/01/2012
        'gestione mirata a far si che il valore di refreshinterval dedicato alla modifica SLIDINGFREEDOM dei controlli del tipo DOUBLE vengano modificati in tempo reale

        Dim sliderctrl As Controllo_SliderDouble2 = DirectCast(sender, Control).Parent
        ' The sender's parent must be a Controllo_SliderDouble2, otherwise the conversion throws.
        ' The binary slider value is the one written to the device.
        ApplySliderValue(sliderctrl, sliderctrl.GetSlidingFreedomValueBin)

    End Sub

    'imposta il controllo del pulsante SUM per i controlli tipodouble
    Sub ApplySliderValue(ByVal sender As Controllo_SliderDouble2, ByVal valuechanged As Integer)
        Dim controldouble_tempValue As Double = sender.GetSlidingFreedomValueDouble

        Dim mycontrollo_isapermittedrealtimechange As Boolean = False
        Dim MyControllo As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(sender.ControlKey, mycontrollo_isapermittedrealtimechange)

        DisableFreedomEditors(Nothing, MyControllo, False)

        ShowEditorForControl(MyControllo)

        ' FindCtrlByKey reports through its ByRef flag whether this control may change in real
        ' time; without it the slider moves but nothing is written.
        If mycontrollo_isapermittedrealtimechange Then
            ' With no editor registered under this key the value is not written either.
            If _editorsByKey.ContainsKey(sender.ControlKey) Then
                'il testo passato formattato viene settato come valore e pronto quindi a entrare in area consolle
                Dim tempData As TextBox = _editorsByKey.Item(sender.ControlKey).EditFreedomTextBox

                'Questo è il nuovo codice che gestisce tutti i casi passati in oggetto
                MyControllo.Valore_FLOAT_DaDevice = controldouble_tempValue

                ' The unsigned value is taken from the first server node's ForcePositive, then
                ' stored as hex text, e.g. 255 becomes "FF".
                MyControllo.Valore_ULONG_DaDevice = App.Devices.MdiController.ServerNodes(0).ECTCommObj.ForcePositive(valuechanged, MyControllo)
                MyControllo.DatoHex_Interpretato = Hex(MyControllo.Valore_ULONG_DaDevice)
                'dal momento che lo slider variable rappresenta solo la modifica relativa e non assoluta è come se lo slider sulla finestra principale rappresentasse il getsliderDouble
                Select Case MyControllo.tipo
                    ' Only types 2, 103 and 11 reformat the text; for any other type the editor
                    ' keeps its previous text, and that text is what gets queued below.
                    Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                        Dim mytext As String = FormatValue(MyControllo)
                        tempData.Text = mytext
                        tempData.SelectionStart = tempData.TextLength
                    Case CtrlTypeEnum.CTRL_TIPO_MEM
                        Dim mytext As String = FormatValueWithFallback(MyControllo)
                        tempData.Text = mytext
                        tempData.SelectionStart = tempData.TextLength
                End Select

                ' By default the value is written at once only with one item per page; a control
                ' with custom slider management decides this itself through
                ' SliderChangeInstantlyApplied.
                Dim previewChangeClick As Boolean = AppState.DisplayState.ItemsPerPage = 1

                If MyControllo.CustomSliderManagement Then
                    previewChangeClick = MyControllo.SliderChangeInstantlyApplied
                End If
                If previewChangeClick Then
                    ' Modifica del 28/07/2013
                    Dim newvalue_to_set As String = tempData.Text
                    ' The queued text is exactly what the editor shows, so the device gets the
                    ' formatted value.
                    QueueWrite(MyControllo, newvalue_to_set)
                End If
            End If
        End If
    End Sub



    'SET value of SLIDER for realtime of the variable value procedure
    Sub SetEditText(ByVal controlData As VallaLin.CtrlWinClass, ByVal NewValue As String)
        ' Controls without a registered editor are ignored.
        If _editorsByKey.ContainsKey(controlData.MyKeyInCollection) Then
            Dim MyassociatedTextBox As TextBox = _editorsByKey.Item(controlData.MyKeyInCollection).EditFreedomTextBox

            MyassociatedTextBox.Text = NewValue
            ' The caret is moved to the end so further typing appends.
            MyassociatedTextBox.SelectionStart = MyassociatedTextBox.Text.Length
        End If
    End Sub

    'Set the slider free control's value from external to it 
    Sub SetSliderValue(ByVal controlData As VallaLin.CtrlWinClass, NewValue As Double)
        If _editorsByKey.ContainsKey(controlData.MyKeyInCollection) Then
            Dim Myassociatedcontrol As Controllo_SliderDouble2 = _editorsByKey.Item(controlData.MyKeyInCollection).EditFreedomSlider
            ' A hidden slider is not updated and keeps its old value.
            If Myassociatedcontrol.Visible Then
                Myassociatedcontrol.SetSlidingFreedomValueDouble(NewValue)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
