Imports ECTDbClassLibrary.dbPubClass
Imports LandaVik.CSharpUt
Imports LandaVik.LorneNex
Imports ECTCommLibrary.CtrlWinClass
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.Editors
Imports DevComponents.DotNetBar2.ColorPicker
Imports ECTBaseClassLibrary.ECTBaseUtilities
Imports AppState
Imports ControlConfiguration
Imports MelriZa
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar.Rendering
Imports DevComponents.WinForms.Drawing
Imports System.Threading.Thread
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.Gui
Imports Nevron.Gui.WinForm

Namespace App.Calibration
Partial Friend Class DisplayWindow

#Region "Creazione dei campi autoportanti gestiti dalla cache per la singola finestra"
#Region "Controls associated to locally handled fields"

    ''' <summary>
    ''' Lays out a memory-dump table. In real-time charts it uses a fixed ratio of 1 and the full
    ''' row width. Elsewhere it scales by the window's background ratio.
    ''' </summary>
    Private Sub ConfigureMemoryDump(ByVal oFieldData As CtrlWinClass, ByVal IsUpLoading As Boolean, ByVal Bordo As Single, ByVal ControlCompleteWidth As Single)

        'Set control parameters depending on other cache values

        Dim convalidationRequired As Boolean = False
        Dim oControl As Controllo_tipo_memorydump = GetMemoryDumpControl(oFieldData.MyKeyInCollection, convalidationRequired)

        oControl.MyMemoryDumpTitle.Text = oFieldData.CustomTitle

        ' Real-time chart windows draw controls unscaled. Other windows scale them by this
        ' window's BackGroungControls_Ratio.
        If GetChildKind() <> CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            oControl.SizeRatio = DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio
        Else
            oControl.SizeRatio = 1.0F
        End If

        Dim titolo1H As Single = 0
        Dim titolo1W As Single = 0

        'Chiamata UFFICIALE PER IL RIDIMENSIONAMENTO DEL CONTROLLO
        MeasureTextSize(oFieldData.ControlFont, oFieldData.CustomTitle, titolo1W, titolo1H)
        ' The title row is the measured text height plus the border. Text 14 high with Bordo 4
        ' gives 18.
        oControl.MyMemoryDumpTitleHeight = titolo1H + Bordo
        'Size della riga in cui c'è il titolo
        oControl.MyLayoutRowStyles0Height = titolo1H + Bordo

        If GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            'RIDIMENSIONO E POSIZIONO LA TABELLA DELLA CACHE ACCORDINGLY
            If oControl.ControlWidth <> ControlCompleteWidth Then oControl.ControlWidth = ControlCompleteWidth
            'Posiziono il display costruito nella pagina
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left

            'Altra chiamata per migliorare il riusltato
            MeasureTextSize(oFieldData.ControlFont, oFieldData.CustomTitle, titolo1W, titolo1H)
            ' The title is measured again after the width change, and both the title height and
            ' the row height are updated from that measurement.
            oControl.MyMemoryDumpTitleHeight = titolo1H + Bordo
            'Size della riga in cui c'è il titolo
            oControl.MyLayoutRowStyles0Height = titolo1H + Bordo
        Else
            oFieldData.LarghezzaTesto1 = 0
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        End If

        'Azzero la descrizione lunga del campo
        oFieldData.CustomDescription = ""

        ' The refresh runs after CustomDescription has been emptied, so it sees an empty
        ' description.
        RefreshMemoryDump(oFieldData, IsUpLoading)

        'Visualizzo il controllo con le label
        If Not oControl.Visible Then oControl.Visible = True

    End Sub

    ''' <summary>
    ''' Sets up a potentiometer: its title, value text, slider, cursor colours and scale. For
    ''' password-protected fields it also sets up the linked side table.
    ''' </summary>
    Private Sub ConfigurePotentiometer(ByVal oFieldData As CtrlWinClass, ByVal IsUpLoading As Boolean, Optional ByVal IsSideGridMapDisplayed As Boolean = False)

        Dim convalidationRequired As Boolean = False
        Dim oControl As Controllo_tipo_potenziometro = GetPotentiometerControl(oFieldData.MyKeyInCollection, convalidationRequired)

        'PotControl
        oControl.MyPotTitle.Text = Me.BuildLabelText(oFieldData, oFieldData.CustomTitle)

        'Scrive l'UM per tutti i valori
        If IsUpLoading Then
            ' On upload the value text is always rewritten. Otherwise it is written only when the
            ' box has no text, so a value already on screen is kept.
            SetPotentiometerText(oControl, PassThrough(""))
        Else
            If String.IsNullOrEmpty(oControl._potValueBox.Text) Then
                SetPotentiometerText(oControl, PassThrough(""))
            End If
        End If

        'Settaggio SLIDER
        SetPotentiometerOrientation(oFieldData, oFieldData.PotSliderOrientation)

        oFieldData.LarghezzaTesto1 = 0
        oFieldData.LarghezzaTestoV = 0

        ' Slider IDs below 7 get a gold-to-orange cursor, and all others a light-yellow-to-yellow
        ' one.
        If oFieldData.PotSliderID < 7 Then
            oControl.MyCursor.Frame.BackColor.Color1 = System.Drawing.Color.Gold
            oControl.MyCursor.Frame.BackColor.Color2 = System.Drawing.Color.Orange
        Else
            oControl.MyCursor.Frame.BackColor.Color1 = System.Drawing.Color.LightYellow
            oControl.MyCursor.Frame.BackColor.Color2 = System.Drawing.Color.Yellow
        End If

        If Not GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            oControl.SizeRatio = DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio
        Else
            oControl.SizeRatio = 1.0F
        End If
        ' Only fields that need a calibration password get a bit position and a linked side table.
        If DeviceLink.DeviceLinkModule.HasCalibrationPassword(oFieldData) Then
            oControl.Bp_3d_corrente = Access.PotentiometerCalibrationModule.FindNearestBreakPoint3Index(oFieldData)

            'se non abbiamo caricato ancora i dati significativi del controllo leggiamoli
            If Not oControl.TabellaCollegatacaricataCorrettamente Or IsSideGridMapDisplayed Then
                ' The result is stored, so a load that returned False is tried again on the next
                ' call. When the side grid map is shown, the table is reloaded every time.
                oControl.TabellaCollegatacaricataCorrettamente = Access.PotentiometerCalibrationModule.LoadTableIntoGrid(oFieldData.windowindex, oFieldData, oControl, oControl.MySideGrid)
            End If

            If oFieldData.StoreMapVisibility Then 'se la memorydump-mappa è visibile
                ' The side grid needs at least one column before use. The last edited values and
                ' cell are reset to row 0, column 0.
                If oControl.MySideGrid.Columns.Count = 0 Then
                    oControl.MySideGrid.Columns.Add("0", "")
                End If
                oControl.Lastdato1 = ""
                oControl.Lastdato2 = ""
                oControl.UltimaRigaModificata = 0
                oControl.UltimaColonnaModificata = 0
            End If
        End If

        'Scrive sul potenziometro le label che sono prese da livelli alti
        UpdateControlCaption(oFieldData, oControl)

        If GetChildKind() <> CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            'Posiziono il display costruito nella pagina
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Else
            'Posiziono il display costruito nella pagina
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        End If


        'Visualizzo il controllo con le label
        If Not oControl.Visible Then oControl.Visible = True

    End Sub

    Private Sub ConfigureLed(ByVal oFieldData As CtrlWinClass, ByVal Bordo As Single, ByVal ControlCompleteWidth As Single, ByVal Adapter_1_textWidth As Single)

        ' Colour and size are applied to the field before its control is fetched and laid out.
        SetLedColor(oFieldData, oFieldData.LedColorID)

        SetLedSize(oFieldData, oFieldData.LedOrGaugeOrCustomControlSize)

        Dim convalidationRequired As Boolean = False
        Dim oControl As Controllo_tipo_led = GetLedc(oFieldData.MyKeyInCollection, convalidationRequired)

        If Not GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            oControl.SizeRatio = DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio
        Else
            oControl.SizeRatio = 1.0F
        End If

        If GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            'Rideminsiono il campo sulla base della lunghezza della label da visualizzare
            Dim desideredControlHeight As Single = oFieldData.LedOrGaugeOrCustomControlSize
            oControl.MyTitle.Text = oFieldData.CustomDescription
            'Titolo allieato a sinistrain modo che appaia quasi ridosso del led
            oControl.MyTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
            If oControl.ControlWidth <> ControlCompleteWidth Then oControl.ControlWidth = ControlCompleteWidth

            Dim titolo1H As Single = 0
            Dim titolo1W As Single = 0
            'DESCRIPTION SOLO LA CUSTOM DESCRIPTION
            'non stiamo piu kla scritta che viene intestata sul campo a costruirla per visualizzarla
            MeasureTextSize(oFieldData.ControlFont, oFieldData.CustomDescription, titolo1W, titolo1H)

            oControl.MyTitleWidth = Adapter_1_textWidth
            ' The height is never less than the description text plus the border. A size of 12
            ' with text 16 high and Bordo 4 gives 20.
            If desideredControlHeight < titolo1H + Bordo Then desideredControlHeight = titolo1H + Bordo
            oControl.ControlHeight = desideredControlHeight

            oControl.MyTitleLeft = 0
            oControl.MyTitleTop = 0
            oControl.MyTitleHeight = desideredControlHeight
            ' The LED sits at the right end of the row. A width of 200 and a size of 16 put it at
            ' 184.
            oControl.MyLedLeft = ControlCompleteWidth - oFieldData.LedOrGaugeOrCustomControlSize

            If Not oControl.MyTitle.Visible Then oControl.MyTitle.Visible = True
        Else
            ' Outside real-time charts the LED control is a bare square of the configured size,
            ' and its title is hidden.
            oControl.ControlWidth = oFieldData.LedOrGaugeOrCustomControlSize
            oControl.ControlHeight = oFieldData.LedOrGaugeOrCustomControlSize
            oControl.MyLedLeft = 0
            oControl.MyLedTop = 0
            oControl.MyLedSize = New System.Drawing.Size(oFieldData.LedOrGaugeOrCustomControlSize, oFieldData.LedOrGaugeOrCustomControlSize)
            If oControl.MyTitle.Visible Then oControl.MyTitle.Visible = False
            oControl.Refresh()
        End If

        If GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            'Posiziono il display costruito nella pagina
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Else
            'Posiziono il display costruito nella pagina
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        End If

        'Visualizzo il controllo con le label
        If Not oControl.Visible Then oControl.Visible = True

    End Sub

    ''' <summary>
    ''' Makes the control stored under the field key match oFieldData.GaugeType. A circular control
    ''' for a linear field, or the reverse, is removed and rebuilt with its handlers under the same
    ''' key and index. Otherwise the existing control is only rescaled, moved and updated.
    ''' </summary>
    Private Sub ConfigureGauge(ByRef oFieldData As CtrlWinClass, ByVal Adapter_1_textWidth As Single, ByVal ControlCompleteWidth As Single)

        'Si differenza la creazione del gauge in LinearGauge e CircularGauge
        Dim convalidationRequired As Boolean = False
        Dim oControl As System.Windows.Forms.Control = GetPlainControl(oFieldData.MyKeyInCollection, convalidationRequired)

        If TypeOf (oControl) Is Controllo_tipo_CircularGauge And oFieldData.GaugeType = VallaLin.CtrlWinClass.GaugeTypeEnum.LinearGauge Then 'solo gauge circolare -linear

            'recuperiamo index del gauge circolare da dismettere
            Dim indice As Integer = ContentPanel.Controls.IndexOf(oControl)
            'eliminiamo il gauge circolare
            ContentPanel.Controls.Remove(oControl) 'eliminiamo il controllo
            ' The key must leave the Collection before the replacement is added under the same key
            ' further down, because Collection.Add raises an error when the key already exists.
            ControlsByKey.Remove(oFieldData.MyKeyInCollection)
            oControl.Dispose()

            'creiamo il gauge lineare al posto del circolare
            Dim MyGauge As Controllo_tipo_LinearGauge
            Dim miCircularGauge As New Controllo_tipo_LinearGauge(oFieldData.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)

            miCircularGauge.TabStop = False
            miCircularGauge.AllowUserChange = oFieldData.Gauge_AllowUserChange
            ' Only the linear gauge gets an orientation at creation. The circular branch below
            ' sets none.
            miCircularGauge.GaugeOrientation = oFieldData.GaugeOrientation
            MyGauge = miCircularGauge

            If Not GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
                'Posizionamento del controllo
                'posizioniamo il controllo grafico disegnandoci sopra
                MyGauge.ControlLeft = CInt(oFieldData.ControlUnzoomedXPosition / App.Devices.MdiController.DefaultPageRows)
                MyGauge.ControlTop = CInt(oFieldData.ControlUnzoomedYPosition / App.Devices.MdiController.DefaultColumnCount)
            Else
                MyGauge.ControlLeft = 0
                MyGauge.ControlTop = 0
            End If

            'Se il precedente controluse non era alla stessa dimensione
            If DirectCast(MyGauge, IDisplayControl).ControlWidth <> oFieldData.LedOrGaugeOrCustomControlSize Then
                'Aggiorniamone larghezza e altezza
                'potrebbe essere stato fatto lo zoom 
                DirectCast(MyGauge, IDisplayControl).ControlWidth = oFieldData.LedOrGaugeOrCustomControlSize
                DirectCast(MyGauge, IDisplayControl).ControlHeight = oFieldData.LedOrGaugeOrCustomControlSize
            End If

            'Aggiungiamo evenhandler al mouse down del controllo
            AddHandler MyGauge.MouseDown, AddressOf OnGaugeMouseDown
            'aggiungiamo l'evento tramite cui gestire il pushbuttons
            AddHandler MyGauge.MyGauge_MouseDown_Event, AddressOf OnGaugeControlMouseDown
            AddHandler MyGauge.DoubleClick, AddressOf HandleCommandClick
            AddHandler MyGauge.MyGauge_DoubleClick_Event, AddressOf OnGaugeDoubleClick
            AddHandler MyGauge.MyGauge_PointerChanged_Event, AddressOf OnPointerChanged
            MyGauge.Visible = True 'si rende visibile

            'aggiungiamo il controllo alla collection che lo utilizzerà
            ControlsByKey.Add(MyGauge, oFieldData.MyKeyInCollection)

            'tutti i controlli nella collection vengono resi Controlli grafici del Miscontainer
            ContentPanel.Controls.Add(MyGauge)
            ' Restores the stacking order of the control being replaced. Controls.Add alone would
            ' put the new gauge at index 0, which is the front.
            ContentPanel.Controls.SetChildIndex(MyGauge, indice)
            ' From here on the method works on the new gauge, so the tick, sizing and anchor steps
            ' below apply to it and not to the removed one.
            oControl = MyGauge

        ElseIf TypeOf (oControl) Is Controllo_tipo_LinearGauge And oFieldData.GaugeType = VallaLin.CtrlWinClass.GaugeTypeEnum.CircularGauge Then 'solo gauge lineare - circular

            'recuperiamo index del gauge lineare da dismettere
            Dim indice As Integer = ContentPanel.Controls.IndexOf(oControl)
            'eliminiamo il gauge lineare
            ContentPanel.Controls.Remove(oControl) 'eliminiamo il controllo
            ControlsByKey.Remove(oFieldData.MyKeyInCollection)
            oControl.Dispose()

            'creiamo il gauge circolare al posto del lineare
            Dim miCircularGauge As New Controllo_tipo_CircularGauge(oFieldData.MyKeyInCollection, DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio)

            miCircularGauge.TabStop = False
            miCircularGauge.AllowUserChange = oFieldData.Gauge_AllowUserChange
            If Not GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
                'Posizionamento del controllo
                'posizioniamo il controllo grafico disegnandoci sopra
                miCircularGauge.ControlLeft = CInt(oFieldData.ControlUnzoomedXPosition / App.Devices.MdiController.DefaultPageRows)
                miCircularGauge.ControlTop = CInt(oFieldData.ControlUnzoomedYPosition / App.Devices.MdiController.DefaultColumnCount)
            Else
                miCircularGauge.ControlLeft = 0
                miCircularGauge.ControlTop = 0
            End If

            'Se il precedente controluse non era alla stessa dimensione
            If DirectCast(miCircularGauge, IDisplayControl).ControlWidth <> oFieldData.LedOrGaugeOrCustomControlSize Then
                'Aggiorniamone larghezza e altezza
                'potrebbe essere stato fatto lo zoom 
                DirectCast(miCircularGauge, IDisplayControl).ControlWidth = oFieldData.LedOrGaugeOrCustomControlSize
                DirectCast(miCircularGauge, IDisplayControl).ControlHeight = oFieldData.LedOrGaugeOrCustomControlSize
            End If

            'Aggiungiamo evenhandler al mouse down del controllo
            AddHandler miCircularGauge.MouseDown, AddressOf OnGaugeMouseDown
            'aggiungiamo l'evento tramite cui gestire il pushbuttons
            AddHandler miCircularGauge.MyGauge_MouseDown_Event, AddressOf OnGaugeControlMouseDown

            AddHandler miCircularGauge.DoubleClick, AddressOf HandleCommandClick
            AddHandler miCircularGauge.MyGauge_DoubleClick_Event, AddressOf OnGaugeDoubleClick
            AddHandler miCircularGauge.MyGauge_PointerChanged_Event, AddressOf OnPointerChanged
            miCircularGauge.Visible = True 'si rende visibile

            'aggiungiamo il controllo alla collection che lo utilizzerà
            ControlsByKey.Add(miCircularGauge, oFieldData.MyKeyInCollection)

            'tutti i controlli nella collection vengono resi Controlli grafici del Miscontainer
            ContentPanel.Controls.Add(miCircularGauge)
            ContentPanel.Controls.SetChildIndex(miCircularGauge, indice)
            oControl = miCircularGauge
        Else


            'Posizionamento del controllo
            If Not GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then

                DirectCast(oControl, IDisplayControl).SizeRatio = DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio

                DirectCast(oControl, IDisplayControl).ControlLeft = CInt(oFieldData.ControlUnzoomedXPosition / App.Devices.MdiController.DefaultPageRows)
                DirectCast(oControl, IDisplayControl).ControlTop = CInt(oFieldData.ControlUnzoomedYPosition / App.Devices.MdiController.DefaultColumnCount)
            Else
                DirectCast(oControl, IDisplayControl).SizeRatio = 1.0F
            End If

            ' The size set here is overwritten by the width and height assignments later in this
            ' method.
            SetControlSize(oFieldData, oFieldData.LedOrGaugeOrCustomControlSize)

            DirectCast(oControl, ControlTypes.IGaugeControl).AllowUserChange = oFieldData.Gauge_AllowUserChange
            If oFieldData.GaugeType = VallaLin.CtrlWinClass.GaugeTypeEnum.LinearGauge Then
                If DirectCast(oControl, ControlTypes.IGaugeControl).GaugeOrientation <> oFieldData.GaugeOrientation Then DirectCast(oControl, ControlTypes.IGaugeControl).GaugeOrientation = oFieldData.GaugeOrientation
            End If

        End If

        ' Ticks are computed only after the control under the key has its final type, whether it
        ' was replaced or kept.
        BitSequenceConversion.BitSequenceHelper.ComputeGaugeTicks(oFieldData.windowindex, oFieldData)

        If GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            Dim desideredControlHeight As Integer = oFieldData.LedOrGaugeOrCustomControlSize
            Dim imposedWidth As Single = 0
            Dim imposedHeight As Single = 0

            If oFieldData.GaugeType = VallaLin.CtrlWinClass.GaugeTypeEnum.LinearGauge Then
                If oFieldData.GaugeOrientation = VallaLin.CtrlWinClass.GaugeOrientationEnum.Horizontal Then
                    ' In real-time charts a horizontal linear gauge gets one third of the size as
                    ' imposedWidth. A size of 90 gives 30, and CInt rounds halves to even.
                    imposedWidth = CInt(desideredControlHeight / 3)
                    imposedHeight = desideredControlHeight
                Else
                    imposedWidth = desideredControlHeight
                    imposedHeight = CInt(desideredControlHeight / 3)
                End If
            Else
                imposedWidth = desideredControlHeight
                imposedHeight = desideredControlHeight
            End If

            If DirectCast(oControl, IDisplayControl).ControlWidth <> ControlCompleteWidth Then DirectCast(oControl, IDisplayControl).ControlWidth = ControlCompleteWidth

            If imposedWidth < Adapter_1_textWidth Then imposedWidth = Adapter_1_textWidth
            ' The control height takes imposedWidth, raised to at least Adapter_1_textWidth. For
            ' example, a size of 90 on a circular gauge with a text width of 120 gives a height of
            ' 120.
            DirectCast(oControl, IDisplayControl).ControlHeight = imposedWidth
            ' Right-aligns the gauge inside the full-width row. With a width of 200 and a size of
            ' 90, the gauge left is 110.
            DirectCast(oControl, ControlTypes.IGaugeControl).MyGauge_Left = ControlCompleteWidth - oFieldData.LedOrGaugeOrCustomControlSize
        Else
            'Rideminsiono il campo sulla base della lunghezza della label da visualizzare
            If oFieldData.GaugeType = VallaLin.CtrlWinClass.GaugeTypeEnum.LinearGauge Then
                If oFieldData.GaugeOrientation = VallaLin.CtrlWinClass.GaugeOrientationEnum.Horizontal Then
                    DirectCast(oControl, IDisplayControl).ControlWidth = oFieldData.LedOrGaugeOrCustomControlSize
                    ' Outside real-time charts a horizontal linear gauge is full size wide and one
                    ' third as tall. A size of 100 gives 100 by 33.
                    DirectCast(oControl, IDisplayControl).ControlHeight = CInt(oFieldData.LedOrGaugeOrCustomControlSize / 3)
                Else
                    DirectCast(oControl, IDisplayControl).ControlWidth = CInt(oFieldData.LedOrGaugeOrCustomControlSize / 3)
                    DirectCast(oControl, IDisplayControl).ControlHeight = oFieldData.LedOrGaugeOrCustomControlSize
                End If
            Else
                DirectCast(oControl, IDisplayControl).ControlWidth = oFieldData.LedOrGaugeOrCustomControlSize
                DirectCast(oControl, IDisplayControl).ControlHeight = oFieldData.LedOrGaugeOrCustomControlSize
            End If
            DirectCast(oControl, ControlTypes.IGaugeControl).MyGauge_Left = 0
            DirectCast(oControl, ControlTypes.IGaugeControl).MyGauge_Top = 0
            oControl.Refresh()
        End If


        ' For a linear gauge the orientation is set again after resizing, whichever branch ran
        ' above.
        If oFieldData.GaugeType = VallaLin.CtrlWinClass.GaugeTypeEnum.LinearGauge Then
            DirectCast(oControl, ControlTypes.IGaugeControl).GaugeOrientation = oFieldData.GaugeOrientation
        End If

        If GetChildKind() = CalibrationWindowLoader.WindowResult.RealTimeCharts Then
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Else
            oControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        End If

        'Visualizzo il controllo con le label
        If Not oControl.Visible Then oControl.Visible = True

    End Sub

    ''' <summary>
    ''' If the value fore and back colours are equal, both are replaced by the values held in
    ''' DisplayState.TimerInterval and DisplayState.RetryCount before any colour is applied.
    ''' </summary>
    Public Sub ApplyColors(ByVal oFieldData As CtrlWinClass)

        'CAPTION ONLY - IN AND VALUE

        'Non faccio la verifica if (mycacheobject.Item(keyWnd).DefaultValueBackColor <> 0) perchè anche se si avesse colore nero allora verrebbe sempre 
        'settato sul controllo, invece selezionando il colore nero il default allora la condizione non verrebbe soddisfatta e non lo si
        'metterebbe nero sul controllo 

        If oFieldData.CustomValueForecolor = oFieldData.CustomValueBackcolor Then
            oFieldData.CustomValueForecolor = DisplayState.TimerInterval
            oFieldData.CustomValueBackcolor = DisplayState.RetryCount
        End If

        SetForeColor(oFieldData, oFieldData.CustomValueForecolor)

        SetBackColor(oFieldData, oFieldData.CustomValueBackcolor)

        SetTitleForeColor(oFieldData, oFieldData.CustomTitleForeColor)

        SetTitleBackColor(oFieldData, oFieldData.CustomTitleBackColor)

    End Sub

    'QUESTO E' IL PROGRAMMA PRINCIPALE IN CUI SI MODIFICA ANCHE IL TIPO DI CONTROLLO
    Public Sub RefreshCalibrationArray(ByVal oFieldData As CtrlWinClass, ByRef FirstUpload As Boolean)

        ' Only calibration arrays and PWM calibration arrays are handled. Any other field type
        ' leaves this method with no effect.
        Select Case oFieldData.tipo 'in base al tipo di campo lo visualizziamo

            Case MelriZa.CtrlTypeEnum.CalibrationArray, MelriZa.CtrlTypeEnum.PwmCalibrationArray

                Dim convalidationRequired As Boolean = False
                Dim oControl As Controllo_tipo_CalibrationArray = GetCalibrationArrayControl(oFieldData.MyKeyInCollection, convalidationRequired)
                ' The window title built for the field is what gets passed to the refresh from the
                ' control unit.
                Dim dato2DaLeggere As String = CalibrationWindowLoader.GetWindowTitle(oFieldData)

                oControl.Refreshdacentralina(dato2DaLeggere, FirstUpload)
                'DESCRIPTION! NO CAPTION
                'titoliarraycalibrazione!
                'Description andrà gestita nella TabelladiCalibrazionediQualsiasiTipo per non creare confusione
                If oControl.Stability = ArrayStabilitylevels.ValidStable Then
                    ' The read time advances only when the array is stable. Environment.TickCount
                    ' counts milliseconds and turns negative after about 24.9 days, so differences
                    ' between readings stay correct but direct comparisons do not.
                    oFieldData.LatestReadTime = System.Environment.TickCount
                End If

                If Not oControl.Visible Then oControl.Visible = True

        End Select

    End Sub
#End Region
#End Region

End Class
End Namespace
