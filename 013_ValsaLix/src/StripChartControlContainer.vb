' Hosts a Nevron strip chart inside a WinForms user control and plots several named channels
' against time in seconds. AddChannel registers each channel in a dictionary and gives it an
' arrayIndex; that same index selects the channel's line series, its pair of vertical axes and its
' legend item. A caller first calls InizializzaControlloChart and adds the channels. It then
' builds the legend with AddLegendToContainer, creates series and axes through
' Attiva_singolo_track or Attiva_multiplo_track and DefinisciAssi, and finally feeds samples with
' UpdateValue and draws them with Aggiorna_grafici. In pause mode the live feed stops, and a
' cursor line, the arrow keys and plus/minus zoom let the user inspect past points.
Imports Nevron.Chart
Imports Nevron.GraphicsCore
Imports Nevron.Chart.WinForm
Imports IxneLor.FormAndControlModule
Imports LandaVik

''' <summary>
''' Most members assume InizializzaControlloChart has already run, because they dereference the
''' inner chart control and chart panel that it creates.
''' </summary>
Public Class StripChartControlContainer


#Region "Private and Public Variables"

    ''' <summary>
    ''' Raised only for right clicks on the chart, with the coordinates shifted by the inner chart's
    ''' location so they are relative to this container.
    ''' </summary>
    Public Event FromStripChartControl_MyRollingStrip_MouseDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ''' <summary>
    ''' Channel settings keyed by a caller-chosen string; the entry's arrayIndex, not the key, links
    ''' it to its series, axes and legend item.
    ''' </summary>
    Private HashChart_Variables As New Dictionary(Of String, ChartControlStruct)
    ''' <summary>
    ''' Divisor and multiplier used by Zoom_secco and Unzoom_secco, so each zoom step halves or
    ''' doubles the visible span in seconds.
    ''' </summary>
    Private Zoom_Factor As Double = 2

    ''' <summary>
    ''' Pairs one channel's line series with the two custom vertical axes the activation methods
    ''' create for it: MyNAxis_x is docked front-right and MyNAxis_y front-left.
    ''' </summary>
    Private Class NLineSeriesAndAxis
        Public MyNLineSeries As NLineSeries
        Public MyNAxis_x As Nevron.Chart.NAxis
        Public MyNAxis_y As Nevron.Chart.NAxis
        ''' <summary>
        ''' Each construction re-applies and locks the license on the shared Nevron license manager
        ''' before it creates a default series; CreateGraphicSeries then replaces that series with
        ''' one from CreaSerie.
        ''' </summary>
        Public Sub New()
            'generate the license code
            Dim license As Nevron.NLicense = New Nevron.NLicense("YOUR-NEVRON-LICENSE-KEY")

            'set the license
            Nevron.NLicenseManager.Instance.SetLicense(license)

            'lock the license - now it cannot be changed
            Nevron.NLicenseManager.Instance.LockLicense = True

            MyNLineSeries = New NLineSeries()
        End Sub
    End Class

    ''' <summary>
    ''' Per-channel configuration plus the latest sample. Because it is a value type, an entry read
    ''' from the dictionary is a copy, so any change must be written back, as UpdateValue does.
    ''' </summary>
    Private Structure ChartControlStruct
        ''' <summary>
        ''' Zero-based position that AddChannel takes from the dictionary size, so the first channel
        ''' gets 0, the second 1, and so on.
        ''' </summary>
        Public arrayIndex As Integer
        Public CustomTitle As String
        Public CtrlAggiornabile As Boolean
        Public GraphColor As Integer
        Public CustomFormat As String
        Public GraphRightAxisVisible As Boolean
        Public GraphLeftAxisVisible As Boolean
        ''' <summary>
        ''' Lower end of the range that DefinisciAssi gives to both vertical axes of the channel;
        ''' the next field is the upper end.
        ''' </summary>
        Public GraphAxisMinLimit As Double
        Public GraphAxisMaxLimit As Double
        ''' <summary>
        ''' When True, the matching end of the axis range is left free: DefinisciAssi passes the
        ''' negated flag as the fixed-begin or fixed-end argument of the range view.
        ''' </summary>
        Public GraphLeftAxisAutomaticMinLimit As Boolean
        Public GraphLeftAxisAutomaticMaxLimit As Boolean
        ''' <summary>
        ''' When this is an empty string, Aggiorna_grafici skips the channel entirely, neither
        ''' plotting it nor touching its legend text.
        ''' </summary>
        Public dbMisBasePuro_get As String
        ''' <summary>
        ''' When False, Aggiorna_grafici writes "=#" after the title instead of a value and adds no
        ''' point.
        ''' </summary>
        Public CanCommunicate As Boolean
        ''' <summary>
        ''' Latest value, set by AddChannel or UpdateValue and plotted at the next Aggiorna_grafici.
        ''' </summary>
        Public dato_ING_Scaled As Double
    End Structure


    ''' <summary>
    ''' Indexed by arrayIndex; CreateGraphicSeries rebuilds it and Azzera_variabili_StripChart
    ''' empties it.
    ''' </summary>
    Dim ChartNLineSeriesAndAxisArray As New List(Of NLineSeriesAndAxis) 'array of chart series

    ' Variables
    Dim ChartNLineSeriesAndAxisArraymaxItems As Integer = 6500
    ''' <summary>
    ''' Set to the wall-clock time after each update that Aggiorna_grafici draws.
    ''' </summary>
    Private ZeroTime As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Inner chart control, created in InizializzaControlloChart and docked to fill this container.
    ''' </summary>
    Private NStripChartControl As Nevron.Chart.WinForm.NChartControl 'il tuo chart
    ''' <summary>
    ''' Fill dock panel that holds the legend; it exists only after AddLegendToContainer.
    ''' </summary>
    Private ChartNDockPanel As NDockPanel
    Private ChartNCartesianChart As NCartesianChart 'my chart
    ''' <summary>
    ''' Nothing until AddLegendToContainer and again after RemoveLegendFromContainer.
    ''' SetLegendXMargin tolerates Nothing, but the activation methods, SetLegendAttributes and
    ''' Aggiorna_grafici do not.
    ''' </summary>
    Private LegendNLegend As NLegend 'my Legend
    ''' <summary>
    ''' Ticks once per second from InizializzaControlloChart onward to reapply the legend padding;
    ''' StopTimer ends it for good because it also disposes it.
    ''' </summary>
    Dim mytimer As System.Windows.Forms.Timer 'used to refresh time of applied chart Lines
    ''' <summary>
    ''' Full width of the live time window in seconds, and the upper limit for Unzoom_secco.
    ''' </summary>
    Public Property Applied_ChartSecondInterval As Integer
    ''' <summary>
    ''' Must be True for Aggiorna_grafici to plot anything.
    ''' </summary>
    Public Property TrackAttivo As Boolean
    ''' <summary>
    ''' Entering pause resets the zoom span to the full window, so zooming starts from what was on
    ''' screen. Leaving pause keeps the span, but Aggiorna_grafici draws the full window again.
    ''' </summary>
    Public Property InPauseMode As Boolean
        Set(value As Boolean)
            _InPauseMode = value
            If value Then
                CURRENT_ChartSecondInterval = Applied_ChartSecondInterval
            End If
        End Set
        Get
            Return _InPauseMode
        End Get
    End Property
    ''' <summary>
    ''' Integer form of the dock mode last passed to SetLegendAttributes. CreateLegend reads it, so
    ''' calling SetLegendAttributes before AddLegendToContainer decides where a new legend docks.
    ''' </summary>
    Public ReadOnly Property ChartLegendDockMode As Integer
        Get
            Return CInt(LegendDockMode)
        End Get
    End Property
    ''' <summary>
    ''' Index, within the first series' points, of the point under the cursor; SelezionaPunto sets
    ''' it and the arrow keys step it.
    ''' </summary>
    Dim nIndice As Integer
    ''' <summary>
    ''' Span in seconds shown while zooming in pause mode; the zoom methods halve and double it.
    ''' </summary>
    Dim CURRENT_ChartSecondInterval As Integer 'used to pause the chart
    Dim LegendDockMode As Nevron.Chart.PanelDockMode
    ''' <summary>
    ''' Holds the font name given to InizializzaControlloChart; initializePanel uses it for the text
    ''' of legend items.
    ''' </summary>
    Dim FinSelezioni As String
    ''' <summary>
    ''' Holds the default font size given to InizializzaControlloChart; it sizes axis labels, axis
    ''' titles and legend text.
    ''' </summary>
    Dim singleControlFormWidth As Single
    Dim localStripChartMode As Boolean
    Dim multiple_track As Boolean
    ''' <summary>
    ''' A value of 1 gives full-height axes; values above 1 make DefinisciAssi stack each channel's
    ''' axes in its own vertical band.
    ''' </summary>
    Dim multiple_track_count As Integer

    Dim _InPauseMode As Boolean

#End Region 'Variables

#Region "Sub New and Initialize Control"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HashChart_Variables = New Dictionary(Of String, ChartControlStruct)

    End Sub

    ''' <summary>
    ''' Must run once before the other chart methods. It builds the inner chart control, the
    ''' cartesian chart panel and its style, wires the event handlers and starts the one-second
    ''' timer.
    ''' </summary>
    Public Sub InizializzaControlloChart(passed_multiple_track As Boolean, passed_multiple_track_count As Integer, passed_initial_ChartSecondInterval As Integer, passed_defaultFontName As String, passed_defaultFontSize As Single)

        multiple_track = passed_multiple_track
        multiple_track_count = passed_multiple_track_count
        Applied_ChartSecondInterval = passed_initial_ChartSecondInterval

        FinSelezioni = passed_defaultFontName
        singleControlFormWidth = passed_defaultFontSize

        NStripChartControl = New NChartControl
        NStripChartControl.Dock = System.Windows.Forms.DockStyle.None
        NStripChartControl.Visible = False
        ' Registering these as input keys lets them reach the PreviewKeyDown handler, where
        ' Left/Right move the cursor and plus/minus zoom while paused.
        NStripChartControl.InputKeys = New Keys() {Keys.Left, Keys.Right, Keys.Oemplus, Keys.Add, Keys.OemMinus, Keys.OemMinus, Keys.Subtract}
        Me.NStripChartControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.NStripChartControl)
        NStripChartControl.Panels.Clear()

        ' INITIALIZATION CODE

        ChartNCartesianChart = New NCartesianChart
        ' this call initializes the default chart look
        Dim styleSheet As NStyleSheet = NStyleSheet.CreatePredefinedStyleSheet(CType(20, Nevron.Chart.PredefinedStyleSheet))
        UPD_NChartPanel_defaults(ChartNCartesianChart, Nothing, Nothing)
        ' The style sheet is applied to the document only after the chart panel has been added to
        ' the control's panels.
        styleSheet.Apply(NStripChartControl.Document)

        AddHandler NStripChartControl.MouseDown, AddressOf NStripChartControl_MouseDownEvent
        AddHandler NStripChartControl.PreviewKeyDown, AddressOf NStripChartControl_PreviewKeyDown
        AddHandler Me.NStripChartControl.Layout, AddressOf NStripChartControl_Layout
        mytimer = New System.Windows.Forms.Timer()
        AddHandler mytimer.Tick, AddressOf Render_Chart_Periodic_And_refresh
        mytimer.Interval = 1000
        mytimer.Enabled = True
    End Sub

#End Region 'Sub New and Initialize Control

#Region "Stop timer"

    ''' <summary>
    ''' Once the timer is stopped it cannot be restarted here; from then on only the Layout event
    ''' reapplies the legend padding.
    ''' </summary>
    Public Sub StopTimer()
        mytimer.Stop()
        mytimer.Dispose()
    End Sub

#End Region 'Stop timer

#Region "setLegendXMargin, to avoid legend crash"

    ''' <summary>
    ''' Pads the chart panel, on the side where the legend is docked, by the legend's current height
    ''' or width so the plot does not sit under it. For example, a top legend 40 units tall gives a
    ''' top padding of 40 and zero on the other sides. If the legend is missing, hidden or docked
    ''' elsewhere, or the padding already matches, the method returns with no relayout or refresh,
    ''' so repeated timer and Layout calls do nothing once the layout is stable.
    ''' </summary>
    Public Sub SetLegendXMargin(ByVal localStripChartMode As Boolean)

        If ((LegendNLegend IsNot Nothing)) AndAlso (LegendNLegend.Visible) Then
            If (LegendNLegend.DockMode = PanelDockMode.Top) Then

                Dim legendheight As Integer
                legendheight = CInt(LegendNLegend.Bounds.Height)
                ' Only a change in the legend's size makes the padding differ and triggers the
                ' relayout below.
                If Not (ChartNCartesianChart.Padding.Top.Value = New NLength(legendheight).Value) Then
                    ChartNCartesianChart.Padding = New NMarginsL(New NLength(0, NRelativeUnit.ParentPercentage), New NLength(legendheight), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage))
                Else
                    Exit Sub
                End If
            ElseIf (LegendNLegend.DockMode = PanelDockMode.Right) Then

                Dim legendwidth As Integer
                legendwidth = CInt(LegendNLegend.Bounds.Width)
                If Not (ChartNCartesianChart.Padding.Right.Value = New NLength(legendwidth).Value) Then
                    ChartNCartesianChart.Padding = New NMarginsL(New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(legendwidth), New NLength(0, NRelativeUnit.ParentPercentage))
                Else
                    Exit Sub
                End If
            ElseIf (LegendNLegend.DockMode = PanelDockMode.Bottom) Then

                Dim legendheight As Integer
                legendheight = CInt(LegendNLegend.Bounds.Height)
                If Not (ChartNCartesianChart.Padding.Bottom.Value = New NLength(legendheight).Value) Then
                    ChartNCartesianChart.Padding = New NMarginsL(New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(legendheight))
                Else
                    Exit Sub
                End If
            ElseIf (LegendNLegend.DockMode = PanelDockMode.Left) Then

                Dim legendwidth As Integer
                legendwidth = CInt(LegendNLegend.Bounds.Width)
                If Not (ChartNCartesianChart.Padding.Left.Value = New NLength(legendwidth).Value) Then
                    ChartNCartesianChart.Padding = New NMarginsL(New NLength(legendwidth), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage))
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If


            ' Layout is recomputed from the inside out (legend, chart, dock panel, then the whole
            ' control) before repainting. ChartNDockPanel exists here because only
            ' AddLegendToContainer creates the legend, and it creates this panel too.
            LegendNLegend.RecalcLayout(NStripChartControl.View.Context)
            ChartNCartesianChart.RecalcLayout(NStripChartControl.View.Context)
            ChartNDockPanel.RecalcLayout(NStripChartControl.View.Context)
            NStripChartControl.RecalcLayout()
            NStripChartControl.Refresh()

        End If

    End Sub

#End Region 'setLegendXMargin, to avoid legend crash

#Region "Zoom"

    ''' <summary>
    ''' Shrinks the visible time span by delegating to Zoom_secco.
    ''' </summary>
    Public Sub Zoom_Wider_View()
        Zoom_secco()
    End Sub
    Public Sub Zoom_secco()
        If CShort(CURRENT_ChartSecondInterval) > 1 Then

            Dim Zoom_in_Range_seconds As Integer = CInt(CURRENT_ChartSecondInterval / Zoom_Factor)

            Dim AbsoluteRangeValue As Double

            AbsoluteRangeValue = CDbl(Zoom_in_Range_seconds)

            Dim myConstLine As Nevron.Chart.NAxisConstLine = NStripChartControl.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
            Dim valoreAbsolutoMinimo As Double = myConstLine.Value - (AbsoluteRangeValue / 2)
            Dim valoreAbsolutoMassimo As Double = myConstLine.Value + (AbsoluteRangeValue / 2)

            NStripChartControl.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).View = New Nevron.Chart.NRangeAxisView(New NRange1DD(valoreAbsolutoMinimo, valoreAbsolutoMassimo), True, True)

            CURRENT_ChartSecondInterval = Zoom_in_Range_seconds
            NStripChartControl.Refresh()

        End If

    End Sub
    ''' <summary>
    ''' Enlarges the visible time span by delegating to Unzoom_secco.
    ''' </summary>
    Public Sub Zoom_Narrower_View()
        Unzoom_secco()
    End Sub
    ''' <summary>
    ''' Doubles the span around the cursor line but never beyond Applied_ChartSecondInterval. With a
    ''' 60 s window, 22 becomes 44; the next step would give 88 and is clamped to 60; at 60 nothing
    ''' happens.
    ''' </summary>
    Public Sub Unzoom_secco()

        If (CShort(CURRENT_ChartSecondInterval) < Applied_ChartSecondInterval) Then
            Dim Unzoom_in_Range_seconds As Integer = CShort(CShort(CURRENT_ChartSecondInterval) * Zoom_Factor)
            If Unzoom_in_Range_seconds > Applied_ChartSecondInterval Then Unzoom_in_Range_seconds = CShort(Applied_ChartSecondInterval)
            Dim AbsoluteRangeValue As Double = CDbl(Unzoom_in_Range_seconds)
            Dim myConstLine As Nevron.Chart.NAxisConstLine = NStripChartControl.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
            Dim valoreAbsolutoMinimo As Double = myConstLine.Value - (AbsoluteRangeValue / 2)
            Dim valoreAbsolutoMassimo As Double = myConstLine.Value + (AbsoluteRangeValue / 2)
            NStripChartControl.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).View = New Nevron.Chart.NRangeAxisView(New NRange1DD(valoreAbsolutoMinimo, valoreAbsolutoMassimo), True, True)
            CURRENT_ChartSecondInterval = Unzoom_in_Range_seconds
            NStripChartControl.Refresh()

        End If
    End Sub

#End Region 'Zoom

#Region "Set and Start Rolling Strip"
    ''' <summary>
    ''' Collapses the time axis to a single point: the view's begin and end are both the given
    ''' seconds value.
    ''' </summary>
    Public Sub SetRollingStripLastX(ByVal delta_Secondi_da_Inizio As Double)

        NStripChartControl.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).View = New Nevron.Chart.NRangeAxisView(New NRange1DD(delta_Secondi_da_Inizio, delta_Secondi_da_Inizio), True, True)

    End Sub

    ''' <summary>
    ''' Rebuilds one line series per channel from scratch. The list and the chart's series are
    ''' emptied; then, for each channel, a slot is appended and replaced at arrayIndex by a new
    ''' series from CreaSerie in the channel's color. Writing at arrayIndex needs the index to be
    ''' below the list's current count, which holds when the dictionary returns channels in the
    ''' order AddChannel numbered them. If a legend exists, its item at the same index gets the same
    ''' fill, so initializePanel must have created one item per channel.
    ''' </summary>
    Public Sub CreateGraphicSeries()

        If ChartNLineSeriesAndAxisArray Is Nothing Then

        Else

            If ChartNLineSeriesAndAxisArray.Count > 0 Then
                ChartNLineSeriesAndAxisArray.Clear()
            End If

        End If

        CType(ChartNCartesianChart, NChart).Series.Clear()

        For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

            Dim NGraphicValue As ChartControlStruct = chartElem.Value

            Dim mygv_IND_index As Integer = NGraphicValue.arrayIndex
            ' This entry only makes the list longer; the assignment below overwrites the slot at
            ' arrayIndex.
            ChartNLineSeriesAndAxisArray.Add(New NLineSeriesAndAxis())

            Dim GraphicColor As System.Drawing.Color = GetNETColorFromInt(NGraphicValue.GraphColor)

            ChartNLineSeriesAndAxisArray(mygv_IND_index) = New NLineSeriesAndAxis With {.MyNLineSeries = CreaSerie(GraphicColor)}
            CType(ChartNCartesianChart, NChart).Series.Add(ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNLineSeries)

            If Not LegendNLegend Is Nothing Then
                CType(LegendNLegend.Data.Items.Item(mygv_IND_index), Nevron.Chart.NLegendItemCellData).MarkFillStyle = New NColorFillStyle(GraphicColor)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Moves the live chart to the given time, in milliseconds since start. The time axis shows the
    ''' last Applied_ChartSecondInterval seconds. Each active channel gets a point at that time with
    ''' its latest value and loses points older than the window minus half a second. Example: with a
    ''' 60 s window and an argument of 125000, the view is 65 to 125 and points with X below 64.5
    ''' are removed. Nothing happens while paused, when TrackAttivo is False, or before series
    ''' exist.
    ''' </summary>
    Public Sub Aggiorna_grafici(ByVal Millisecondi_Inizio_Grafici_RealTime As Double)

        If Not InPauseMode AndAlso TrackAttivo AndAlso ChartNLineSeriesAndAxisArray IsNot Nothing AndAlso ChartNLineSeriesAndAxisArray.Count <> 0 Then

            Dim secondiAttuali As Double = Millisecondi_Inizio_Grafici_RealTime / 1000
            Dim indiceChart As Integer = 0

            ' The view always ends at the current time, which makes the strip roll forward on each
            ' call.
            NStripChartControl.Charts(indiceChart).Axis(Nevron.Chart.StandardAxis.PrimaryX).View = New Nevron.Chart.NRangeAxisView(New NRange1DD(secondiAttuali - Applied_ChartSecondInterval, secondiAttuali), True, True)

            For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

                Dim NGraphicValue As ChartControlStruct = chartElem.Value

                If NGraphicValue.dbMisBasePuro_get <> "" Then

                    Dim Title As String = NGraphicValue.CustomTitle
                    Dim mygv_IND_index As Integer = NGraphicValue.arrayIndex

                    If NGraphicValue.CanCommunicate Then

                        Dim valore As Double = NGraphicValue.dato_ING_Scaled
                        ' The legend must exist here; its item shows the title, "=" and the value
                        ' formatted with the channel's CustomFormat.
                        CType(LegendNLegend.Data.Items(mygv_IND_index), Nevron.Chart.NLegendItemCellData).Text = Title & "=" & StringModule.NUM_to_STRINGA_formato(valore, NGraphicValue.CustomFormat)

                        Dim nuovoPunto As New NDataPoint(secondiAttuali, valore)
                        CType(NStripChartControl.Charts(indiceChart).Series(mygv_IND_index), NLineSeries).AddDataPoint(nuovoPunto)

                        ' remove the points that are out of the visible time window
                        While CDbl(CType(NStripChartControl.Charts(indiceChart).Series(mygv_IND_index), NLineSeries).XValues(0)) < secondiAttuali - Applied_ChartSecondInterval - 0.5
                            ' Points are trimmed oldest-first from index 0 because they are
                            ' appended in time order; the point just added sits at the current
                            ' time, so it is kept whenever the window is not negative.
                            CType(NStripChartControl.Charts(indiceChart).Series(mygv_IND_index), NLineSeries).RemoveDataPointAt(0)
                        End While

                    Else
                        ' No point is added at this time, so the series holds no sample for it.
                        CType(LegendNLegend.Data.Items(mygv_IND_index), Nevron.Chart.NLegendItemCellData).Text = Title & "=#"
                    End If

                End If

            Next

            NStripChartControl.Refresh()
            ZeroTime = DateTime.Now

        End If

    End Sub

    ''' <summary>
    ''' Removes every series from the chart and empties the list. Channels and legend items remain,
    ''' so CreateGraphicSeries must run again before Aggiorna_grafici plots anything.
    ''' </summary>
    Public Sub Azzera_variabili_StripChart()
        CType(ChartNCartesianChart, NChart).Series.Clear()
        If ChartNLineSeriesAndAxisArray IsNot Nothing Then
            ChartNLineSeriesAndAxisArray.Clear()
        End If
    End Sub

#End Region 'Set and Start Rolling Strip

#Region "Activation/selection of single track"

    ''' <summary>
    ''' Rebuilds the series (unless paused, when the current ones are kept), gives each channel a
    ''' right and a left vertical axis, and shows the chart. The legend from AddLegendToContainer
    ''' must exist, because it is made visible here.
    ''' </summary>
    Public Sub Attiva_singolo_track(ByVal local_multiple_track As Boolean, ByVal local_multiple_track_count As Integer)

        ' This displays only the series chart of the selected variable (HashChart_Variables contains variables to display on the chart)

        multiple_track = local_multiple_track
        multiple_track_count = local_multiple_track_count

        LegendNLegend.Visible = True

        If Not Me.InPauseMode Then
            CreateGraphicSeries()
        End If

        ' Keeps the first five axes and removes the rest, which are the custom axes added by an
        ' earlier activation call, so repeated activation does not pile up axes.
        While (CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes.Count > 5) 'remove axes
            CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes.RemoveAt(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes.Count - 1)
        End While

        ' The first axis' linear scale configurator is reused for the X axis; its label font keeps
        ' its name but takes the size from singleControlFormWidth.
        Dim mynlscfg_TimeAxes As NLinearScaleConfigurator = CType(CType(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes(0), Nevron.Chart.NCartesianAxis).ScaleConfigurator, NLinearScaleConfigurator)
        CType(mynlscfg_TimeAxes, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.TextStyle = New NTextStyle(New Font(CType(mynlscfg_TimeAxes, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.TextStyle.FontStyle.Name, singleControlFormWidth))
        CType(ChartNCartesianChart, Nevron.Chart.NChart).Axis(Nevron.Chart.StandardAxis.PrimaryX).ScaleConfigurator = mynlscfg_TimeAxes


        For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

            Dim chartControlStruct As ChartControlStruct = chartElem.Value

            Dim myArrayIndex As Integer = chartControlStruct.arrayIndex

            'Right VERTICAL axis
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_x = CType(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes, Nevron.Chart.NCartesianAxisCollection).AddCustomAxis(Nevron.Chart.AxisOrientation.Vertical, Nevron.Chart.AxisDockZone.FrontRight)
            ' An axis is shown when its channel flag asks for it or when there is more than one
            ' track; DefinisciAssi sets the final visibility later.
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_x.Visible = (chartControlStruct.GraphRightAxisVisible) Or (multiple_track_count > 1)

            'Left VERTICAL  axix
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_y = CType(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes, Nevron.Chart.NCartesianAxisCollection).AddCustomAxis(Nevron.Chart.AxisOrientation.Vertical, Nevron.Chart.AxisDockZone.FrontLeft)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_y.Visible = (chartControlStruct.GraphLeftAxisVisible) Or (multiple_track_count > 1)

            ' The series is detached from the primary Y axis and scaled by its own two vertical
            ' axes, so each channel keeps its own value range.
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNLineSeries.DisplayOnAxis(Nevron.Chart.StandardAxis.PrimaryY, False)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNLineSeries.DisplayOnAxis(ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_y.AxisId, True)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNLineSeries.DisplayOnAxis(ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_x.AxisId, True)

        Next

        NStripChartControl.Visible = True
        NStripChartControl.Refresh()

    End Sub


#End Region 'Activation/selection of single track

#Region "Activation/selection of multiple track"

    ''' <summary>
    ''' Same steps as Attiva_singolo_track: rebuild the series unless paused, drop custom axes
    ''' beyond the first five, resize the X-axis font, then bind a right and a left vertical axis to
    ''' each channel's series.
    ''' </summary>
    Public Sub Attiva_multiplo_track(ByVal local_multiple_track As Boolean, ByVal local_multiple_track_count As Integer)

        multiple_track = local_multiple_track
        multiple_track_count = local_multiple_track_count

        LegendNLegend.Visible = True

        If Not Me.InPauseMode Then
            CreateGraphicSeries()
        End If

        ' Repeated calls would otherwise keep adding two axes per channel.
        While (CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes.Count > 5) 'remove axes
            CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes.RemoveAt(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes.Count - 1)
        End While

        Dim mynlscfg_TimeAxes As NLinearScaleConfigurator = CType(CType(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes(0), Nevron.Chart.NCartesianAxis).ScaleConfigurator, NLinearScaleConfigurator)
        CType(mynlscfg_TimeAxes, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.TextStyle = New NTextStyle(New Font(CType(mynlscfg_TimeAxes, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.TextStyle.FontStyle.Name, singleControlFormWidth))
        CType(ChartNCartesianChart, Nevron.Chart.NChart).Axis(Nevron.Chart.StandardAxis.PrimaryX).ScaleConfigurator = mynlscfg_TimeAxes


        For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

            Dim chartControlStruct As ChartControlStruct = chartElem.Value

            Dim myArrayIndex As Integer = chartControlStruct.arrayIndex

            'Right VERTICAL axis
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_x = CType(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes, Nevron.Chart.NCartesianAxisCollection).AddCustomAxis(Nevron.Chart.AxisOrientation.Vertical, Nevron.Chart.AxisDockZone.FrontRight)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_x.Visible = (chartControlStruct.GraphRightAxisVisible) Or (multiple_track_count > 1)

            'Left VERTICAL  axix
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_y = CType(CType(ChartNCartesianChart, Nevron.Chart.NCartesianChart).Axes, Nevron.Chart.NCartesianAxisCollection).AddCustomAxis(Nevron.Chart.AxisOrientation.Vertical, Nevron.Chart.AxisDockZone.FrontLeft)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_y.Visible = (chartControlStruct.GraphLeftAxisVisible) Or (multiple_track_count > 1)

            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNLineSeries.DisplayOnAxis(Nevron.Chart.StandardAxis.PrimaryY, False)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNLineSeries.DisplayOnAxis(ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_y.AxisId, True)
            ChartNLineSeriesAndAxisArray(myArrayIndex).MyNLineSeries.DisplayOnAxis(ChartNLineSeriesAndAxisArray(myArrayIndex).MyNAxis_x.AxisId, True)

        Next

        NStripChartControl.Visible = True
        NStripChartControl.Refresh()

    End Sub

#End Region 'Activation/selection of multiple track

#Region "Axes"

    ''' <summary>
    ''' Positions and styles both vertical axes of every channel. With one track each axis spans the
    ''' full height; with more, the height is split into equal bands separated by a 15-pixel gap
    ''' given as a percent of control height. Example: a height of 300 gives a 5% gap, and three
    ''' series give bands of (100 − 2·5)/3 = 30%, at 0–30, 35–65 and 70–100. The two arguments
    ''' matter only for a single track, where they are ANDed with each channel's flags.
    ''' </summary>
    Public Sub DefinisciAssi(ByVal showRightAxis As Boolean, ByVal showLeftAxis As Boolean)

        ' Start percents
        Dim startPercentRightAxis As Boolean = False
        Dim startPercentLeftAxis As Boolean = False


        Dim StartPercent As Single = 0
        Dim EndPercent As Single = 0
        ' 15 pixels converted to a percentage of the chart control's height.
        Dim percentage_interval_betwen_axis As Single = CSng(100 * (15 / NStripChartControl.Height))

        Dim size_one_axis_percentage As Single = (100 - (percentage_interval_betwen_axis * (ChartNLineSeriesAndAxisArray.Count - 1))) / ChartNLineSeriesAndAxisArray.Count

        If multiple_track_count = 1 Then
            StartPercent = 0
            EndPercent = 100
            startPercentRightAxis = True
            startPercentLeftAxis = True
        End If

        For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

            Dim NGraphicValue As ChartControlStruct = chartElem.Value

            Dim mygv_IND_index As Integer = NGraphicValue.arrayIndex

            Dim GraphicColor As System.Drawing.Color = GetNETColorFromInt(NGraphicValue.GraphColor)
            Dim RIGHT_AxisIsVisible As Boolean = NGraphicValue.GraphRightAxisVisible
            Dim LEFT_AxisIsVisible As Boolean = NGraphicValue.GraphLeftAxisVisible

            ' Bands are computed only for counts above 1. A count of 0 leaves both percents at 0
            ' yet still takes the multi-track branches for title and visibility below.
            If multiple_track_count > 1 Then

                ' Index 0 starts at the bottom of the range and every later index starts after the
                ' previous end, so bands follow the iteration order.
                If mygv_IND_index = 0 Then
                    StartPercent = 0
                Else
                    StartPercent = EndPercent + percentage_interval_betwen_axis
                End If

                EndPercent = StartPercent + size_one_axis_percentage

                ' Keeps the last band within the chart height.
                If EndPercent > 100 Then EndPercent = 100

            End If

            Dim titolo As String

            ' Axis titles appear only when there are several tracks.
            If multiple_track_count = 1 Then
                titolo = ""
            Else
                titolo = NGraphicValue.CustomTitle
            End If

            'define single x RIGHT  axis position on chart

            ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_x.View = New Nevron.Chart.NRangeAxisView(New NRange1DD(NGraphicValue.GraphAxisMinLimit, NGraphicValue.GraphAxisMaxLimit), Not (NGraphicValue.GraphLeftAxisAutomaticMinLimit), Not (NGraphicValue.GraphLeftAxisAutomaticMaxLimit))

            ' Both axes have just received the channel's min–max range; definisciSingoloAsse now
            ' replaces their scale and anchor.
            definisciSingoloAsse(ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_x, AxisDockZone.FrontRight, startPercentRightAxis, StartPercent, EndPercent, titolo, GraphicColor, RIGHT_AxisIsVisible, startPercentLeftAxis)

            ' This overrides the visibility set inside definisciSingoloAsse: a single track needs
            ' both the argument and the channel flag, while several tracks always show the axis.
            If multiple_track_count = 1 Then
                ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_x.Visible = showRightAxis And RIGHT_AxisIsVisible
            Else
                ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_x.Visible = True
            End If

            'define single y LEFT  axis position on chart
            ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_y.View = New Nevron.Chart.NRangeAxisView(New NRange1DD(NGraphicValue.GraphAxisMinLimit, NGraphicValue.GraphAxisMaxLimit), Not (NGraphicValue.GraphLeftAxisAutomaticMinLimit), Not (NGraphicValue.GraphLeftAxisAutomaticMaxLimit))

            ' The left axis uses the same band, title and color as the right one.
            definisciSingoloAsse(ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_y, AxisDockZone.FrontLeft, startPercentRightAxis, StartPercent, EndPercent, titolo, GraphicColor, LEFT_AxisIsVisible, startPercentLeftAxis)

            If multiple_track_count = 1 Then
                ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_y.Visible = showLeftAxis And LEFT_AxisIsVisible
            Else
                ChartNLineSeriesAndAxisArray(mygv_IND_index).MyNAxis_y.Visible = True
            End If

        Next

    End Sub

    ''' <summary>
    ''' Gives an axis a new linear scale drawn in the channel color, with a ruler 3 wide and Arial
    ''' labels and title at singleControlFormWidth, all rotated 90 degrees. It then docks the axis
    ''' in the given zone between the two height percentages computed by DefinisciAssi.
    ''' </summary>
    Private Sub definisciSingoloAsse(ByVal NAxis As NAxis, ByVal ZoneR_O_L_pos As AxisDockZone, ByVal startPercent As Boolean, ByVal StartPercentValue As Single, ByVal EndPercentValue As Single, ByVal ChartTitle As String, ByVal GraphicColor As System.Drawing.Color, ByVal AxisIsVisible As Boolean, startPercentLeftAxis As Boolean)

        ' linear scale used by the axis
        Dim linearScaleConfiguratorX As NLinearScaleConfigurator = New NLinearScaleConfigurator

        ' set tick style at chart wall
        linearScaleConfiguratorX.MajorGridStyle.SetShowAtWall(CType(1, ChartWallType), True)

        ' Axis Ruler style
        linearScaleConfiguratorX.RulerStyle.BorderStyle = New NStrokeStyle(3, GraphicColor)
        CType(linearScaleConfiguratorX, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.TextStyle = New NTextStyle(New Font("Arial", singleControlFormWidth), GraphicColor)

        ' Vertical label orientation 
        CType(linearScaleConfiguratorX, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.Angle = New NScaleLabelAngle(90)
        CType(linearScaleConfiguratorX, Nevron.Chart.NStandardScaleConfigurator).LabelStyle.Offset = New NLength(-1)

        ' axis title
        linearScaleConfiguratorX.Title.Text = ChartTitle

        linearScaleConfiguratorX.Title.TextStyle = New NTextStyle(New Font("Arial", singleControlFormWidth), GraphicColor)

        If startPercentLeftAxis Then
            linearScaleConfiguratorX.Title.Angle = New NScaleLabelAngle(90)
            linearScaleConfiguratorX.Title.RulerAlignment = CType(0, Nevron.HorzAlign)
            linearScaleConfiguratorX.Title.RulerOffset = New NLength(0)
            linearScaleConfiguratorX.Title.Offset = New NLength(-1)
        Else
            linearScaleConfiguratorX.Title.Angle = New NScaleLabelAngle(90)
            linearScaleConfiguratorX.Title.RulerAlignment = CType(0, Nevron.HorzAlign)
            linearScaleConfiguratorX.Title.RulerOffset = New NLength(0)
            linearScaleConfiguratorX.Title.Offset = New NLength(-1)
        End If

        ' axis major ticks color
        linearScaleConfiguratorX.OuterMajorTickStyle.LineStyle.Color = GraphicColor
        linearScaleConfiguratorX.InnerMajorTickStyle.LineStyle.Color = GraphicColor

        ' apply axis configuration
        NAxis.ScaleConfigurator = linearScaleConfiguratorX

        Dim dockAxisAnchor As NDockAxisAnchor

        ' The boolean passed to the anchor constructor is the startPercent argument, which
        ' DefinisciAssi sets True only for a single track.
        dockAxisAnchor = New NDockAxisAnchor(ZoneR_O_L_pos, startPercent)

        dockAxisAnchor.BeforeSpace = New NLength(0, NGraphicsUnit.Point)
        dockAxisAnchor.AfterSpace = New NLength(1, NGraphicsUnit.Point)

        dockAxisAnchor.BeginPercent = StartPercentValue
        dockAxisAnchor.EndPercent = EndPercentValue

        ' dock the vertical axis
        NAxis.Anchor = dockAxisAnchor ' to make single axes visible vertically on different heights

        'set axis visible/invisible
        NAxis.Visible = AxisIsVisible

    End Sub

    ''' <summary>
    ''' Counts the series on the first chart; after CreateGraphicSeries there is one per channel.
    ''' </summary>
    Public Function TotCanaliVisualizzati() As Integer
        Return NStripChartControl.Charts(0).Series.Count
    End Function

#End Region 'Axes

#Region "legend"

    ''' <summary>
    ''' Stores the dock mode, which CreateLegend later reads through ChartLegendDockMode, and
    ''' applies it with an expand mode to the existing legend. Top, bottom and unrecognised values
    ''' share one expand mode; left and right get the other. A legend must exist. The padding
    ''' follows on the next timer tick or Layout event through SetLegendXMargin.
    ''' </summary>
    Public Sub SetLegendAttributes(ByVal local_chartLegendDockMode As Integer)

        LegendDockMode = CType(local_chartLegendDockMode, PanelDockMode)

        Select Case local_chartLegendDockMode

            Case PanelDockMode.Top
                LegendNLegend.DockMode = CType(local_chartLegendDockMode, PanelDockMode)
                LegendNLegend.Data.ExpandMode = CType(4, LegendExpandMode)

            Case PanelDockMode.Bottom
                LegendNLegend.DockMode = CType(local_chartLegendDockMode, PanelDockMode)
                LegendNLegend.Data.ExpandMode = CType(4, LegendExpandMode)

            Case PanelDockMode.Left
                LegendNLegend.DockMode = CType(local_chartLegendDockMode, PanelDockMode)
                LegendNLegend.Data.ExpandMode = CType(0, LegendExpandMode)

            Case PanelDockMode.Right
                LegendNLegend.DockMode = CType(local_chartLegendDockMode, PanelDockMode)
                LegendNLegend.Data.ExpandMode = CType(0, LegendExpandMode)

            Case Else
                LegendNLegend.DockMode = CType(local_chartLegendDockMode, PanelDockMode)
                LegendNLegend.Data.ExpandMode = CType(4, LegendExpandMode)

        End Select

        LegendNLegend.Refresh()

    End Sub

    ''' <summary>
    ''' Returns the integer that SetLegendAttributes expects for a top-docked legend; the three
    ''' functions below do the same for bottom, left and right.
    ''' </summary>
    Public Function PanelDockMode_Top() As Integer
        Return CInt(PanelDockMode.Top)
    End Function

    Public Function PanelDockMode_Bottom() As Integer
        Return CInt(PanelDockMode.Bottom)
    End Function

    Public Function PanelDockMode_Left() As Integer
        Return CInt(PanelDockMode.Left)
    End Function

    Public Function PanelDockMode_Right() As Integer
        Return CInt(PanelDockMode.Right)
    End Function

#End Region 'legend

#Region "Nevron Chart methods"

#Region "isolated Timer eventHandler, separate from data refresh on chart"

#Region "upDate the Chart giving actual time"

    ''' <summary>
    ''' The timer only reapplies the legend padding; Aggiorna_grafici draws data, not this handler.
    ''' </summary>
    Private Sub Render_Chart_Periodic_And_refresh(sender As Object, e As EventArgs)
        SetLegendXMargin(localStripChartMode)
    End Sub

#End Region
#End Region

#Region "Chart elements methods"


    ''' <summary>
    ''' Registers a channel under a unique key; a duplicate key makes Dictionary.Add throw and
    ''' nothing is stored. The channel takes the next arrayIndex, so keys added as A, B, C get 0, 1,
    ''' 2. Series, axes and legend items are not created here; AddLegendToContainer and the
    ''' activation methods create them, so channels must be added before those run.
    ''' </summary>
    Public Sub AddChannel(ByVal MyKeyInCollection As String,
                          ByVal CustomTitle As String,
                          ByVal dbMisBasePuro_get As String,
                          ByVal CanCommunicate As Boolean,
                          ByVal CtrlAggiornabile As Boolean,
                          ByVal GraphColor As Integer,
                          ByVal CustomFormat As String,
                          ByVal Custom_TEXTCONTROL_LimMinimum_ING_scaled As Double,
                          ByVal Custom_TEXTCONTROL_LimMaximum_ING_scaled As Double,
                          ByVal RightAxisIsVisible As Boolean,
                          ByVal LeftAxisIsVisible As Boolean,
                          ByVal GraphAutomaticMinimum As Boolean,
                          ByVal GraphAutomaticMaximum As Boolean,
                          ByVal dato_ing_scaled As Double)

        Dim mystruct As New ChartControlStruct

        mystruct.arrayIndex = HashChart_Variables.Count
        mystruct.CustomTitle = CustomTitle
        mystruct.dbMisBasePuro_get = dbMisBasePuro_get
        mystruct.CanCommunicate = CanCommunicate
        mystruct.CtrlAggiornabile = CtrlAggiornabile
        mystruct.GraphColor = GraphColor
        mystruct.CustomFormat = CustomFormat

        mystruct.GraphAxisMinLimit = Custom_TEXTCONTROL_LimMinimum_ING_scaled
        mystruct.GraphAxisMaxLimit = Custom_TEXTCONTROL_LimMaximum_ING_scaled
        mystruct.GraphRightAxisVisible = RightAxisIsVisible
        mystruct.GraphLeftAxisVisible = LeftAxisIsVisible
        mystruct.GraphLeftAxisAutomaticMinLimit = GraphAutomaticMinimum
        mystruct.GraphLeftAxisAutomaticMaxLimit = GraphAutomaticMaximum

        mystruct.dato_ING_Scaled = dato_ing_scaled

        HashChart_Variables.Add(MyKeyInCollection, mystruct)

    End Sub

    ''' <summary>
    ''' Calls DefinisciAssi and, for a single track, decides whether the axes fit. Each visible left
    ''' or right axis adds 17 to a base of 22, and the sum is doubled. Two channels with both axes
    ''' visible count 4, giving (22 + 68) × 2 = 180, so the axes follow their flags only if the
    ''' chart is wider than 180 pixels; otherwise every axis is hidden. Multi-track mode always
    ''' passes True.
    ''' </summary>
    Public Sub VerificaVisibilityAssi()

        If multiple_track Then
            DefinisciAssi(True, True)
        Else
            Dim asse_visibile_PosSingolo As Integer = 0
            For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables
                Dim NGraphicValue As ChartControlStruct = chartElem.Value
                If NGraphicValue.GraphLeftAxisVisible Then
                    asse_visibile_PosSingolo += 1
                End If
                If NGraphicValue.GraphRightAxisVisible Then
                    asse_visibile_PosSingolo += 1
                End If
            Next

            Dim valore_dimensione_tocca_validando As Integer = (22 + (17 * asse_visibile_PosSingolo)) * 2

            If valore_dimensione_tocca_validando < RollingChartWidth() Then
                DefinisciAssi(True, True)
            Else
                DefinisciAssi(False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the newest sample and communication state for an existing key (an unknown key throws
    ''' KeyNotFoundException); the next Aggiorna_grafici draws it.
    ''' </summary>
    Public Sub UpdateValue(ByVal myKeyInCollection As String, ByVal cancommunicate As Boolean, ByVal dato_ING_Scaled As Double)

        Dim mynewstruct As ChartControlStruct = HashChart_Variables.Item(myKeyInCollection)
        mynewstruct.CanCommunicate = cancommunicate
        mynewstruct.dato_ING_Scaled = dato_ING_Scaled
        ' Writing back is needed because the structure read above is a copy.
        HashChart_Variables.Item(myKeyInCollection) = mynewstruct

    End Sub

    ''' <summary>
    ''' Forgets every channel; series, axes and legend items stay until rebuilt, and the next
    ''' AddChannel starts again at arrayIndex 0.
    ''' </summary>
    Public Sub ClearChannelList()
        HashChart_Variables.Clear()
    End Sub

    ''' <summary>
    ''' The chart panel is refreshed through its NImageMapDockPanel type.
    ''' </summary>
    Public Sub ChartRefresh()
        'force update
        CType(ChartNCartesianChart, Nevron.Chart.NImageMapDockPanel).Refresh()

    End Sub

    Private Function RollingChartWidth() As Integer
        Return NStripChartControl.Width
    End Function

#End Region 'Chart elements methods


    ''' <summary>
    ''' Empties the control's panels, then adds the optional title docked on top and the chart
    ''' filling the rest, with zero dock margins and padding and margins of 2. The bounds mode is
    ''' changed only while it still equals the value cast from 0, and the choice depends on whether
    ''' the chart is 3D or not cartesian. InizializzaControlloChart passes no title and no legend.
    ''' </summary>
    Private Sub UPD_NChartPanel_defaults(ByVal nChart As NChart, ByVal nTitle As NLabel, ByVal nLegend As NLegend)

        ' add the given panels in the target panel collection

        NStripChartControl.Panels.Clear()

        If Not nTitle Is Nothing Then
            NStripChartControl.Panels.Add(nTitle)


            nTitle.DockMode = PanelDockMode.Top
            nTitle.Padding = New NMarginsL(5, 8, 5, 4)

        End If

        If Not nChart Is Nothing Then
            NStripChartControl.Panels.Add(nChart)

            If (nChart.BoundsMode = CType(0, BoundsMode)) Then
                If ((nChart.Enable3D) OrElse Not (TypeOf nChart Is NCartesianChart)) Then
                    nChart.BoundsMode = CType(1, BoundsMode)
                Else
                    nChart.BoundsMode = CType(2, BoundsMode)
                End If
            End If

            nChart.DockMode = PanelDockMode.Fill
            nChart.DockMargins = New NMarginsL(New NLength(0), New NLength(0), New NLength(0), New NLength(0))

            nChart.Padding = New NMarginsL(New NLength(0), New NLength(0), New NLength(0), New NLength(0))
            nChart.Margins = New NMarginsL(New NLength(2), New NLength(2), New NLength(2), New NLength(2))

        End If

    End Sub

#Region "Add a panel in chart layout"

    ''' <summary>
    ''' Detaches the first legend found among each top-level panel's children and forgets it;
    ''' AddLegendToContainer must run again before methods that use LegendNLegend.
    ''' </summary>
    Public Sub RemoveLegendFromContainer()

        For Each dockPanel As NDockPanel In NStripChartControl.Panels
            For Each childPanel As NDockPanel In dockPanel.ChildPanels
                If TypeOf childPanel Is NLegend Then
                    dockPanel.ChildPanels.Remove(childPanel)
                    LegendNLegend = Nothing
                    Exit For
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Adds a fill dock panel next to the chart, creates the legend inside it with one item per
    ''' current channel, and applies the legend padding. Channels must be registered first, because
    ''' CreateGraphicSeries and Aggiorna_grafici address legend items by arrayIndex.
    ''' </summary>
    Public Sub AddLegendToContainer()

        'legend set into a panel
        ChartNDockPanel = New Nevron.Chart.NDockPanel
        ChartNDockPanel.DockMode = PanelDockMode.Fill                   ' use the panel to fill the remaining space
        ChartNDockPanel.Margins = New NMarginsL(0, 0, 0, 0)
        ChartNDockPanel.PositionChildPanelsInContentBounds = True
        NStripChartControl.Panels.Add(ChartNDockPanel)

        initializePanel(ChartNDockPanel)
        SetLegendXMargin(localStripChartMode)

    End Sub
    ''' <summary>
    ''' Creates the legend and adds one item per channel in dictionary order, each titled with
    ''' CustomTitle, marked in the channel color and written in the font name and size given to
    ''' InizializzaControlloChart.
    ''' </summary>
    Private Sub initializePanel(ByVal thispanel As Nevron.Chart.NDockPanel)

        LegendNLegend = CreateLegend(thispanel, "") ' use the panel to create the legend

        ' generate legend items
        ' initialize legend values
        LegendNLegend.Data.Items.Clear()

        For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

            Dim NGraphicValue As ChartControlStruct = chartElem.Value

            Dim GraphicColor As System.Drawing.Color = GetNETColorFromInt(NGraphicValue.GraphColor)

            Dim Title As String = NGraphicValue.CustomTitle
            Dim LegendItem As New Nevron.Chart.NLegendItemCellData
            LegendItem.Text = Title
            LegendItem.MarkShape = CType(1, Nevron.Chart.LegendMarkShape)
            LegendItem.MarkFillStyle = New NColorFillStyle(GraphicColor)
            LegendItem.TextStyle.FontStyle = New Nevron.GraphicsCore.NFontStyle(FinSelezioni, singleControlFormWidth)

            LegendNLegend.Data.Items.Add(LegendItem)

        Next

    End Sub

    ''' <summary>
    ''' Builds a legend docked by ChartLegendDockMode. Top and bottom get one expand mode; left,
    ''' right and any other mode get the other. The legend is then added as a child of the target
    ''' panel.
    ''' </summary>
    Private Function CreateLegend(ByVal target As NDockPanel, ByVal title As String) As NLegend

        Dim legend As New NLegend
        legend.Header.Text = title
        legend.Mode = CType(2, LegendMode)
        legend.DockMode = CType(Me.ChartLegendDockMode, PanelDockMode)
        Select Case ChartLegendDockMode
            Case PanelDockMode.Top
                legend.Data.ExpandMode = CType(4, LegendExpandMode)
            Case PanelDockMode.Bottom
                legend.Data.ExpandMode = CType(4, LegendExpandMode)
            Case PanelDockMode.Left
                legend.Data.ExpandMode = CType(0, LegendExpandMode)
            Case PanelDockMode.Right
                legend.Data.ExpandMode = CType(0, LegendExpandMode)
            Case Else
                legend.Data.ExpandMode = CType(0, LegendExpandMode)
        End Select

        legend.Margins = New NMarginsL(0, 0, 0, 0)
        target.ChildPanels.Add(legend)
        Return legend

    End Function


    ''' <summary>
    ''' Makes a solid line series in the given color, 2 pixels wide, with data labels hidden. Both
    ''' the value and X lists are preallocated to 6500 entries as a size hint. Setting UseXValues to
    ''' True plots each point at its time stamp rather than at its position in the list.
    ''' </summary>
    Private Function CreaSerie(ByVal GraphicColor As System.Drawing.Color) As NLineSeries 'CREAZIONE ISTRUZIONI GRAPHIC, creazione delle caratteristiche

        Dim myAreaSeries As NLineSeries
        myAreaSeries = New NLineSeries()

        ' pre-allocating the capacity of a series improves performance
        ' it also indicates a hint of the max expected size
        myAreaSeries.Values.Capacity = ChartNLineSeriesAndAxisArraymaxItems
        DirectCast(myAreaSeries, NXYScatterSeries).XValues.Capacity = ChartNLineSeriesAndAxisArraymaxItems

        myAreaSeries.DataLabelStyle.Visible = False      ' set to true to show labels on Cartesian  curve points
        myAreaSeries.MultiLineMode = CType(0, MultiLineMode)
        myAreaSeries.LineSegmentShape = CType(0, LineSegmentShape)
        myAreaSeries.BorderStyle.Color = GraphicColor
        myAreaSeries.BorderStyle.Width = New NLength(2, NGraphicsUnit.Pixel)
        myAreaSeries.BorderStyle.Pattern = LinePattern.Solid

        ' use x values
        DirectCast(myAreaSeries, NXYScatterSeries).UseXValues = True
        ' return the series
        Return myAreaSeries

    End Function

#End Region 'Add a panel in chart layout

#Region "cursor"

    Public Sub AbilitaCursore()

        Dim myConstLine As Nevron.Chart.NAxisConstLine = NStripChartControl.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Add()
        myConstLine.Value = NStripChartControl.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ViewRange.End + 1
        myConstLine.StrokeStyle.Color = Color.Red
        myConstLine.StrokeStyle.Width = New NLength(3)
        ' Fills the line with a partly transparent red.
        myConstLine.FillStyle = New NColorFillStyle(New NArgbColor(CByte(125), Color.Red))

        Dim posizioneCentrale As Single = CSng((NStripChartControl.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ViewRange.Begin + NStripChartControl.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ViewRange.End) / 2)
        PosizionaCursoreSuValore(posizioneCentrale)

    End Sub

    ''' <summary>
    ''' Removes every constant line, including the cursor, which leaves the zoom methods no line to
    ''' centre on.
    ''' </summary>
    Public Sub DisabilitaCursore()

        NStripChartControl.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Clear()

    End Sub

    ''' <summary>
    ''' Passes the mouse event on to users of the container.
    ''' </summary>
    Private Sub OnMyRollingStrip_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent FromStripChartControl_MyRollingStrip_MouseDownEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Every layout pass of the inner chart reapplies the legend padding.
    ''' </summary>
    Private Sub NStripChartControl_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs)
        SetLegendXMargin(localStripChartMode)
    End Sub

    ''' <summary>
    ''' Handles the keys registered in InizializzaControlloChart, each only in pause mode. Left and
    ''' Right step nIndice through the first series' X values and move the cursor; with 10 points
    ''' the index stays between 1 and 8. The plus keys zoom in and the minus keys zoom out.
    ''' </summary>
    Private Sub NStripChartControl_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)

        Select Case e.KeyCode

            Case Keys.Left
                If InPauseMode AndAlso nIndice > 1 Then
                    nIndice -= 1
                    Dim valoreX As Single = CSng(CType(NStripChartControl.Charts(0).Series(0), NLineSeries).XValues(nIndice))
                    AggiornaCursore(valoreX)
                End If

            Case Keys.Right
                If InPauseMode AndAlso nIndice < CType(NStripChartControl.Charts(0).Series(0), NLineSeries).XValues.Count - 1 - 1 Then
                    nIndice += 1
                    Dim valoreX As Single = CSng(CType(NStripChartControl.Charts(0).Series(0), NLineSeries).XValues(nIndice))
                    AggiornaCursore(valoreX)
                End If

            Case Keys.Oemplus
                If InPauseMode Then
                    Zoom_secco()
                End If

            Case Keys.Add
                If InPauseMode Then
                    Zoom_secco()
                End If

            Case Keys.OemMinus
                If InPauseMode Then
                    Unzoom_secco()
                End If

            Case Keys.Subtract
                If InPauseMode Then
                    Unzoom_secco()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' A right click is forwarded with its coordinates shifted into container space; a left click
    ''' in pause mode selects the nearest point; other clicks do nothing.
    ''' </summary>
    Public Sub NStripChartControl_MouseDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = MouseButtons.Right Then
            Dim mouseArgs As New MouseEventArgs(e.Button, e.Clicks, e.X + NStripChartControl.Location.X, e.Y + NStripChartControl.Location.Y, e.Delta)
            OnMyRollingStrip_MouseDown(sender, mouseArgs)
            Return
        End If

        If e.Button = MouseButtons.Left AndAlso InPauseMode Then
            SelezionaPunto(e.X, e.Y)
        End If

    End Sub

    ''' <summary>
    ''' Removes the per-point data label styles from every series on the first chart.
    ''' </summary>
    Private Sub ClearDataLabels()
        For i As Integer = 0 To NStripChartControl.Charts(0).Series.Count - 1
            CType(NStripChartControl.Charts(0).Series(i), NLineSeries).DataLabelStyles.Clear()
        Next
    End Sub

    ''' <summary>
    ''' Moves the cursor line to the given X, then writes into each channel's legend item the first
    ''' value where its series crosses that X, formatted with CustomFormat. Channels with no
    ''' crossing keep their current legend text.
    ''' </summary>
    Private Sub AggiornaCursore(ByVal valoreX As Double)

        ClearDataLabels()

        NStripChartControl.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0).Value = valoreX

        For Each chartElem As KeyValuePair(Of String, ChartControlStruct) In Me.HashChart_Variables

            Dim NGraphicValue As ChartControlStruct = chartElem.Value
            GetNETColorFromInt(NGraphicValue.GraphColor)
            Dim mygv_IND_index As Integer = NGraphicValue.arrayIndex

            Dim intersezioni As List(Of Double) = CType(NStripChartControl.Charts(0).Series(mygv_IND_index), NLineSeries).IntersectWithXValue(valoreX)
            If intersezioni.Count > 0 Then
                CType(LegendNLegend.Data.Items(mygv_IND_index), Nevron.Chart.NLegendItemCellData).Text = NGraphicValue.CustomTitle & "=" & StringModule.NUM_to_STRINGA_formato(intersezioni(0), NGraphicValue.CustomFormat)
            End If

        Next

        NStripChartControl.Refresh()

    End Sub

    ''' <summary>
    ''' Converts a time value through model space to client coordinates, then selects the point
    ''' there as if the user had clicked it.
    ''' </summary>
    Private Sub PosizionaCursoreSuValore(ByVal valoreX As Single)

        Dim modelPoint As NVector3DF = CType(ChartNCartesianChart, NChart).Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(CDbl(valoreX))
        Dim clientPoint As New NVector3DF()
        CType(ChartNCartesianChart, NChart).TransformModelToClient(NStripChartControl.View.Context, modelPoint, clientPoint)
        SelezionaPunto(CInt(clientPoint.X), CInt(clientPoint.Y))

    End Sub

    ''' <summary>
    ''' Simulates a left click at client coordinates. If the hit test finds a point, its index is
    ''' stored for arrow-key stepping and the cursor moves there; otherwise only the data labels are
    ''' cleared.
    ''' </summary>
    Private Sub SelezionaPunto(ByVal x As Integer, ByVal y As Integer)

        Dim indicePunto As Integer
        Dim valoreX As Double
        Dim mouseArgs As New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)

        If TrovaPuntoPiuVicino(mouseArgs, NStripChartControl.HitTest(mouseArgs.X, mouseArgs.Y), indicePunto, valoreX) Then
            nIndice = indicePunto
            AggiornaCursore(valoreX)
        Else
            ClearDataLabels()
        End If

    End Sub

    ''' <summary>
    ''' Finds the first series' point nearest the click and returns True with its index and the X
    ''' for the cursor. If the hit element equals the value cast from 2, the hit object's parent is
    ''' treated as a line series; the nearer of the hit point and its successor is chosen and its X
    ''' is looked up in the first series within 0.01, and no match returns False. Otherwise the
    ''' click's X is converted to scale units and the first series is scanned for the smallest
    ''' distance.
    ''' </summary>
    Private Function TrovaPuntoPiuVicino(ByVal e As MouseEventArgs, ByVal hitResult As NHitTestResult, ByRef indicePunto As Integer, ByRef valoreX As Double) As Boolean

        Dim trovato As Boolean = False
        indicePunto = -1
        valoreX = 0

        Dim elemento As ChartElement = hitResult.ChartElement
        Dim indiceHit As Integer

        If elemento = CType(2, ChartElement) Then

            CalcolaIndicePuntoPiuVicino(e, hitResult, indiceHit)
            ' This X comes from whichever series was hit; matching it by value maps it to an index
            ' in the first series.
            Dim xTrovato As Double = CDbl(CType(hitResult.Object.ParentNode, NLineSeries).XValues(indiceHit))

            For i As Integer = 0 To CType(NStripChartControl.Charts(0).Series(0), NLineSeries).GetDataPointCount() - 1
                If Math.Abs(CDbl(CType(NStripChartControl.Charts(0).Series(0), NLineSeries).XValues(i)) - xTrovato) < 0.01 Then
                    indicePunto = i
                    valoreX = xTrovato
                    trovato = True
                    Exit For
                End If
            Next

        Else

            Dim distanzaMinima As Double = Double.MaxValue
            Dim clientPoint As New NVector3DF()
            Dim modelPoint As New NVector3DF()
            clientPoint.X = e.X
            ' Only the click's X is set, because the search below compares time values alone.
            CType(ChartNCartesianChart, NChart).TransformClientToModel(NStripChartControl.View.Context, clientPoint, modelPoint)
            Dim xScala As Double = CType(ChartNCartesianChart, NChart).Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformModelToScale(modelPoint.X, False)

            For i As Integer = 0 To CType(NStripChartControl.Charts(0).Series(0), NLineSeries).GetDataPointCount() - 1
                If Math.Abs(CDbl(CType(NStripChartControl.Charts(0).Series(0), NLineSeries).XValues(i)) - xScala) < distanzaMinima Then
                    distanzaMinima = Math.Abs(CDbl(CType(NStripChartControl.Charts(0).Series(0), NLineSeries).XValues(i)) - xScala)
                    indicePunto = i
                    ' The cursor goes to the clicked position itself, while indicePunto gets the
                    ' nearest point; an empty first series leaves trovato False.
                    valoreX = xScala
                    trovato = True
                End If
            Next

        End If

        Return trovato

    End Function

    ''' <summary>
    ''' Refines the hit point index. When the hit point has a successor, both are projected to
    ''' client coordinates at model Y 0 and the one nearer the mouse wins: a hit at index 5 with the
    ''' mouse nearer point 6 gives 6. A hit on the last point keeps its index.
    ''' </summary>
    Private Sub CalcolaIndicePuntoPiuVicino(ByVal e As MouseEventArgs, ByVal hitResult As NHitTestResult, ByRef indicePunto As Integer)

        Dim chart As NChart = NStripChartControl.Charts(0)
        Dim serieHit As NLineSeries = CType(hitResult.Object.ParentNode, NLineSeries)
        Dim numeroPunti As Integer = serieHit.GetDataPointCount()
        Dim scalePoint As New NVector3DF()
        Dim modelPoint As New NVector3DF()
        Dim clientPoint As New NVector3DF()

        indicePunto = hitResult.DataPointIndex

        Dim punti(1) As NPointF
        punti(0).X = CSng(serieHit.XValues(hitResult.DataPointIndex))

        If hitResult.DataPointIndex < numeroPunti - 1 Then

            punti(1).X = CSng(serieHit.XValues(hitResult.DataPointIndex + 1))

            Dim distanzaMinima As Double = Double.MaxValue

            For i As Integer = 0 To 1
                scalePoint.X = punti(i).X
                scalePoint.Y = 0
                scalePoint.Z = 0

                modelPoint.X = chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(False, CDbl(scalePoint.X))
                modelPoint.Y = chart.Axis(Nevron.Chart.StandardAxis.PrimaryY).TransformScaleToModel(False, CDbl(scalePoint.Y))
                ' Both candidates share model Y 0 before projection, so they differ only in X.
                modelPoint.Y = 0

                If chart.TransformModelToClient(NStripChartControl.View.Context, modelPoint, clientPoint) Then
                    Dim distanza As Double = Math.Sqrt((clientPoint.X - e.X) ^ 2 + (clientPoint.Y - e.Y) ^ 2)
                    If distanza < distanzaMinima Then
                        distanzaMinima = CInt(distanza)
                        indicePunto = hitResult.DataPointIndex + i
                    End If
                End If
            Next

        End If

    End Sub

#End Region 'cursor

#End Region 'Nevron Chart methods

End Class
