' Wraps a DevComponents circular gauge as a display control that shows a live value on a value
' pointer. When user change is enabled, the user can also move a second pointer by mouse, wheel or
' +/- keys, and the chosen value is reported. Let_Gauge_MinMaxValuesRangesUnitTicks must run
' first: it stores the configuration object, sets scale limits, tick intervals, colored ranges and
' texts, and starts the 15 ms timer. Let_Gauge_Pointer_Value then pushes each external value,
' divided by Divider, onto both pointers and recolors the state indicator. A user move stores a
' pending value in LastValueOfNewValue; the next timer tick raises it once through
' MyGauge_PointerChanged_Event, clears it, and makes incoming external values be ignored for 150
' ms.
Imports DevComponents
Imports DevComponents.Instrumentation

Namespace MelriZa
Partial Public Class Controllo_tipo_CircularGauge
    Implements ControlTypes.IGaugeControl, IDisplayControl

    Public Event MyGauge_MouseDown_Event(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MyGauge_DoubleClick_Event(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Carries this control's key and the new value in unscaled units, i.e. the change pointer's
    ''' gauge value times Divider.
    ''' </summary>
    Public Event MyGauge_PointerChanged_Event(ByVal MyCtrlWinKey As String, ByVal newvalue As Double)


#Region "Timer ridisegno in background"
    ''' <summary>
    ''' Ticks every 15 ms once started. The constructor does not start it;
    ''' Let_Gauge_MinMaxValuesRangesUnitTicks always starts it, and Let_Gauge_Pointer_Value restarts
    ''' it only when user change is enabled.
    ''' </summary>
    Dim MyTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Restarted each time a user change is reported, and started in the constructor.
    ''' Let_Gauge_Pointer_Value drops values arriving within 150 ms of the last restart, so a
    ''' pointer the user just set is not overwritten at once.
    ''' </summary>
    Dim MyTimerWatch As Stopwatch
    Private Sub MyTimer_tick(ByVal obj As Object, ByVal e As System.EventArgs)
        ' si muove da solo
        RefreshGaugePointerValue()

    End Sub

    ''' <summary>
    ''' Reports a pending value only when user change is enabled, both the last external value and
    ''' the pending value are set, and they differ by at least 0.0001. Example: last external 500
    ''' and pending 520 raise the event with 520 and clear the pending value. Pending 500.00005
    ''' against 500 stays pending without being raised.
    ''' </summary>
    Private Sub RefreshGaugePointerValue()

        If MyCircularGauge.GetPointer("MyChangePointer").AllowUserChange = False Then Exit Sub
        If Double.IsNaN(LastValueOfActualValue) Then Exit Sub
        If Double.IsNaN(LastValueOfNewValue) Then Exit Sub

        If Math.Abs(LastValueOfActualValue - LastValueOfNewValue) < 0.0001 Then Exit Sub


        ' finita l'attesa quindi rilegge valore programmabile dal puntatore
        MyTimerWatch.Restart()

        ' Each pending value is reported once, then cleared.
        Dim newvalue As Double = LastValueOfNewValue
        LastValueOfNewValue = Double.NaN
        RaiseEvent MyGauge_PointerChanged_Event(MyCtrlWinKey, newvalue)

    End Sub

#End Region

#Region "Nascondi trasparenza all'inizio e sfondo"

    ''' <summary>
    ''' Adds extended window style 0x20 (WS_EX_TRANSPARENT), so what lies beneath is painted before
    ''' this control, supporting the transparent BackColor set in the constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or &H20
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' While BackColor is Transparent no background is painted and whatever lies behind shows
    ''' through; any other color is painted normally.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not Me.BackColor = Color.Transparent Then MyBase.OnPaintBackground(e)
    End Sub
#End Region

    Private Sub MyGauge_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyCircularGauge.MouseDown
        RaiseEvent MyGauge_MouseDown_Event(sender, e)
    End Sub

#Region "Gestione cambiamento"

    ''' <summary>
    ''' Releasing the mouse drops a pending user value that the timer has not yet reported.
    ''' </summary>
    Private Sub MyGauge_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyCircularGauge.MouseUp
        LastValueOfNewValue = Double.NaN
    End Sub

    Private Sub MyGauge_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyCircularGauge.MouseMove
    End Sub

    Private Sub MyGauge_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyCircularGauge.MouseLeave
        ' Leaving the gauge with the mouse also drops an unreported pending value.
        LastValueOfNewValue = Double.NaN
    End Sub

    Private Sub MyGauge_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyCircularGauge.Leave
        ' Losing focus likewise drops an unreported pending value.
        LastValueOfNewValue = Double.NaN
    End Sub

#End Region

    Private Sub MyGauge_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyCircularGauge.DoubleClick
        RaiseEvent MyGauge_DoubleClick_Event(sender, e)
    End Sub



    ''' <summary>
    ''' Key given at construction, returned by CtrlWinKey and sent with every pointer-changed event.
    ''' </summary>
    Dim MyCtrlWinKey As String
    ''' <summary>
    ''' Last accepted external value in unscaled units; it is NaN until Let_Gauge_Pointer_Value
    ''' accepts one, and the timer reports nothing while it is NaN.
    ''' </summary>
    Dim LastValueOfActualValue As Double = Double.NaN
    ''' <summary>
    ''' Pending user-chosen value in unscaled units (change pointer times Divider); NaN means
    ''' nothing is pending.
    ''' </summary>
    Dim LastValueOfNewValue As Double = Double.NaN
    ''' <summary>
    ''' Gauge pointer values are the unscaled value divided by this; a value of 1 hides the divider
    ''' text.
    ''' </summary>
    Dim myDivider As Integer = 1
    Dim mySizeRatio As Single
    ''' <summary>
    ''' Step for one plain increment: the difference between BintoingDouble_X results for inputs 1
    ''' and 0. It is set during configuration and is zero before it.
    ''' </summary>
    Dim DeltaAnalog As Double

    Dim phyClicks As Stopwatch = New Stopwatch

    ''' <summary>
    ''' Stores the key and size ratio and creates the 15 ms timer without starting it. The control
    ''' starts hidden with a transparent background, and has no configuration until
    ''' Let_Gauge_MinMaxValuesRangesUnitTicks runs.
    ''' </summary>
    Public Sub New(ByVal IN_CtrlWinKey As String, ByVal IN_sizeratio As Single)

        InitializeComponent()
        MyCtrlWinKey = IN_CtrlWinKey
        mySizeRatio = IN_sizeratio

        ' Add any initialization after the InitializeComponent() call.
        MyTimer = New Timer
        MyTimer.Interval = 15
        AddHandler MyTimer.Tick, AddressOf MyTimer_tick
        MyTimerWatch = New Stopwatch

        MyTimerWatch.Start()
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        phyClicks = New Stopwatch
        phyClicks.Start()

        ' SupportsTransparentBackColor must already be set at this point, otherwise WinForms
        ' rejects a transparent BackColor.
        Me.BackColor = Color.Transparent
        Me.Visible = False

        myCtrlWin = Nothing

    End Sub

    ''' <summary>
    ''' Set by Let_Gauge_MinMaxValuesRangesUnitTicks; while it is Nothing, Let_Gauge_Pointer_Value
    ''' ignores every value.
    ''' </summary>
    Dim myCtrlWin As VallaLin.CtrlWinClass = Nothing
#Region "Interface methods for generic control...."

    Public ReadOnly Property CtrlWinKey() As String Implements ControlTypes.IGaugeControl.CtrlWinKey
        Get
            Return MyCtrlWinKey
        End Get
    End Property

    ''' <summary>
    ''' Setting shows a "*N" label, e.g. 10 gives "*10", and hides it when the value is 1. Pointer
    ''' values and Incrementa/Decrementa steps divide by this.
    ''' </summary>
    Property Divider() As Integer Implements ControlTypes.IGaugeControl.Divider
        Set(ByVal value As Integer)
            myDivider = value
            MyCircularGauge.GaugeItems("MyDivider").Visible = Not (myDivider = 1)
            CType(MyCircularGauge.GaugeItems("MyDivider"), GaugeText).Text = "*" & CStr(myDivider).Trim
        End Set
        Get
            Return myDivider
        End Get
    End Property

    ''' <summary>
    ''' Scaled positions and sizes last set through the properties below, -1 until first set. Each
    ''' getter passes the stored value and the live one to SelectSecond and divides the result by
    ''' the size ratio.
    ''' </summary>
    Private ReadOnly_Left As Single = -1, ReadOnly_Top As Single = -1, ReadOnly_Width As Single = -1, ReadOnly_Height As Single = -1
    ''' <summary>
    ''' Example with size ratio 1.5: setting 100 stores 150 and moves Left to 150. The live Left is
    ''' written only when it differs.
    ''' </summary>
    Property ControlLeft() As Single Implements IDisplayControl.ControlLeft
        Set(ByVal value As Single)
            ReadOnly_Left = value * mySizeRatio
            If Left <> CInt(value * mySizeRatio) Then Left = CInt(value * mySizeRatio)
        End Set
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(ReadOnly_Left, Left) / mySizeRatio

        End Get
    End Property

    Property ControlTop() As Single Implements IDisplayControl.ControlTop
        Set(ByVal value As Single)
            ReadOnly_Top = value * mySizeRatio
            If Top <> CInt(value * mySizeRatio) Then Top = CInt(value * mySizeRatio)
        End Set
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(ReadOnly_Top, Top) / mySizeRatio
        End Get
    End Property

    Property ControlWidth() As Single Implements IDisplayControl.ControlWidth
        Set(ByVal value As Single)
            ReadOnly_Width = value * mySizeRatio
            If Width <> CInt(value * mySizeRatio) Then Width = CInt(value * mySizeRatio)
        End Set
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(ReadOnly_Width, Width) / mySizeRatio
        End Get
    End Property

    Property ControlHeight() As Single Implements IDisplayControl.ControlHeight
        Set(ByVal value As Single)
            ReadOnly_Height = value * mySizeRatio
            If Height <> CInt(value * mySizeRatio) Then Height = CInt(value * mySizeRatio)
        End Set
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(ReadOnly_Height, Height) / mySizeRatio
        End Get
    End Property


#Region "GESTIONE PROPRIETA' per anteprime di GRAFICA"
    ''' <summary>
    ''' Same scheme as above, applied to the inner gauge's position within this control.
    ''' </summary>
    Dim myControlLeft As Single = -1, myControlTop As Single = -1

    Property MyGauge_Left() As Single Implements ControlTypes.IGaugeControl.MyGauge_Left
        Set(ByVal value As Single)
            myControlLeft = value * mySizeRatio
            MyCircularGauge.Left = CInt(value * mySizeRatio)
        End Set
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(myControlLeft, MyCircularGauge.Left) / mySizeRatio
        End Get
    End Property
    Property MyGauge_Top() As Single Implements ControlTypes.IGaugeControl.MyGauge_Top
        Set(ByVal value As Single)
            myControlTop = value * mySizeRatio
            MyCircularGauge.Top = CInt(value * mySizeRatio)
        End Set
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(myControlTop, MyCircularGauge.Top) / mySizeRatio

        End Get
    End Property


    ''' <summary>
    ''' Sizes scale the same way but keep no stored copy, and both directions round with CInt. With
    ''' ratio 1.5, a width of 101 becomes 152 (151.5 rounded to even) and reads back as 101.
    ''' </summary>
    Property MyGauge_Size() As System.Drawing.Size Implements ControlTypes.IGaugeControl.MyGauge_Size
        Set(ByVal value As System.Drawing.Size)
            MyCircularGauge.Size = New Size(CInt(value.Width * mySizeRatio), CInt(value.Height * mySizeRatio))
        End Set
        Get
            Return New Size(CInt(MyCircularGauge.Size.Width / mySizeRatio), CInt(MyCircularGauge.Size.Height / mySizeRatio))
        End Get
    End Property

    Public Property MyGauge_ValueText() As String Implements ControlTypes.IGaugeControl.MyGauge_ValueText
        Set(ByVal value As String)
            CType(MyCircularGauge.GaugeItems("MyValue"), GaugeText).Text = value
        End Set
        Get
            Return CType(MyCircularGauge.GaugeItems("MyValue"), GaugeText).Text
        End Get
    End Property

    ''' <summary>
    ''' Enabling shows the change pointer and lets the user move it. Disabling hides it, and the
    ''' timer tick, wheel and keys then do nothing.
    ''' </summary>
    Public Property AllowUserChange() As Boolean Implements ControlTypes.IGaugeControl.AllowUserChange
        Set(ByVal value As Boolean)
            MyCircularGauge.GetPointer("MyChangePointer").AllowUserChange = value
            MyCircularGauge.GetPointer("MyChangePointer").Visible = value
        End Set
        Get
            Return MyCircularGauge.GetPointer("MyChangePointer").AllowUserChange
        End Get
    End Property

#End Region

#End Region

    Public Sub Let_Gauge_MinMaxValuesRangesUnitTicks(ByVal in_contro As VallaLin.CtrlWinClass, ByVal minvalue As Double, ByVal maxvalue As Double, ByVal divider As Integer, ByVal DampeningSweepTime As Double, ByVal minor As Double, ByVal major As Double) Implements ControlTypes.IGaugeControl.Let_Gauge_MinMaxValuesRangesUnitTicks
        ' The timer is stopped while rebuilding so no tick fires mid-update, and it is restarted
        ' at the end whatever AllowUserChange is.
        MyTimer.Stop()
        myCtrlWin = in_contro

        With MyCircularGauge

            Dim myformat As String = myCtrlWin.CustomFormat
            ' Uses the size and signedness from the configuration; DeltaAnalog becomes the
            ' smallest step for Incrementa and Decrementa.
            Dim min_actual_xvalue = myCtrlWin.CustomScaling.BintoingDouble_X(0, myCtrlWin.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), GallaNor.EvneZa.IsSigned(myCtrlWin.RepresentationAndControlType))
            Dim max_actual_xvalue = myCtrlWin.CustomScaling.BintoingDouble_X(1, myCtrlWin.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), GallaNor.EvneZa.IsSigned(myCtrlWin.RepresentationAndControlType))
            DeltaAnalog = max_actual_xvalue - min_actual_xvalue


            .CircularScales.Item(0).Labels.FormatString = myformat
            .CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = DampeningSweepTime
            .CircularScales.Item(0).MinValue = minvalue
            .CircularScales.Item(0).MaxValue = maxvalue
            ' Clears old ranges so repeated configuration does not stack them. Red, yellow and
            ' green ranges are then added in that order, one per entry of each list.
            .CircularScales.Item(0).Ranges.Clear()

            If myCtrlWin.RedAlertRangesValuesArray.Count > 0 Then

                For Each myrange In myCtrlWin.RedAlertRangesValuesArray
                    Dim red_range As DevComponents.Instrumentation.GaugeRange = New GaugeRange(.CircularScales.Item(0))
                    With red_range
                        .FillColor.Color1 = Color.Red
                        .FillColor.Color2 = Color.OrangeRed
                        .FillColor.GradientFillType = CType(2, GradientFillType)

                        ' Range limits are in unscaled units and are divided by the divider
                        ' argument to match the scale, e.g. 0 to 500 with divider 10 draws 0 to
                        ' 50.
                        .StartValue = myrange.Mimimum / divider
                        .EndValue = myrange.Maximum / divider
                        .StartWidth = 0.09
                        .EndWidth = 0.09
                        .ScaleOffset = -0.02
                        .Visible = True
                    End With
                    .CircularScales.Item(0).Ranges.Add(red_range)
                Next

            End If

            If myCtrlWin.YellowAlertRangesValuesArray.Count > 0 Then

                For Each myrange In myCtrlWin.YellowAlertRangesValuesArray
                    Dim Yellow_range As DevComponents.Instrumentation.GaugeRange = New GaugeRange(.CircularScales.Item(0))
                    With Yellow_range
                        .FillColor.Color1 = Color.Yellow
                        .FillColor.Color2 = Color.LightYellow
                        .FillColor.GradientFillType = CType(2, GradientFillType)

                        .StartValue = myrange.Mimimum / divider
                        .EndValue = myrange.Maximum / divider
                        .StartWidth = 0.09
                        .EndWidth = 0.09
                        .ScaleOffset = -0.02
                        .Visible = True
                    End With

                    .CircularScales.Item(0).Ranges.Add(Yellow_range)
                Next
            End If

            If myCtrlWin.OkRangesValuesArray.Count > 0 Then

                For Each myrange In myCtrlWin.OkRangesValuesArray
                    Dim Green_range As DevComponents.Instrumentation.GaugeRange = New GaugeRange(.CircularScales.Item(0))
                    With Green_range
                        .FillColor.Color1 = Color.Green
                        .FillColor.Color2 = Color.LightGreen
                        .FillColor.GradientFillType = CType(2, GradientFillType)

                        .StartValue = myrange.Mimimum / divider
                        .EndValue = myrange.Maximum / divider
                        .StartWidth = 0.09
                        .EndWidth = 0.09
                        .ScaleOffset = -0.02
                        .Visible = True
                    End With
                    .CircularScales.Item(0).Ranges.Add(Green_range)
                Next
            End If

            ' The comparisons read as (Text = CustomTitle) = False, so the title is written only
            ' when it differs; the unit text below uses the same pattern.
            If CType(.GaugeItems("MyName"), GaugeText).Text = myCtrlWin.CustomTitle = False Then
                CType(.GaugeItems("MyName"), GaugeText).Text = myCtrlWin.CustomTitle
            End If
            ' The unit text is updated and shown only when UMisEn is Enabilitato; otherwise it is
            ' hidden.
            If myCtrlWin.UMisEn = Enumerators.abilitazione.Enabilitato Then
                If CType(.GaugeItems("MyUnit"), GaugeText).Text = myCtrlWin.CustomAuxiliaryText = False Then
                    CType(.GaugeItems("MyUnit"), GaugeText).Text = myCtrlWin.CustomAuxiliaryText
                End If
                If CType(.GaugeItems("MyUnit"), GaugeText).Visible = False Then
                    CType(.GaugeItems("MyUnit"), GaugeText).Visible = True
                End If
            Else
                If CType(.GaugeItems("MyUnit"), GaugeText).Visible = True Then
                    CType(.GaugeItems("MyUnit"), GaugeText).Visible = False
                End If
            End If


            .CircularScales.Item(0).MinorTickMarks.Interval = minor
            .CircularScales.Item(0).MajorTickMarks.Interval = major

            Dim MyStateIndicator As StateIndicator = CType(.GaugeItems("MyStateIndicator"), StateIndicator)
            ' The indicator is shown, reset to white, only when at least one range list is
            ' non-empty; SetIndicator colors it later by value.
            If myCtrlWin.RedAlertRangesValuesArray.Count > 0 Or myCtrlWin.YellowAlertRangesValuesArray.Count > 0 Or myCtrlWin.OkRangesValuesArray.Count > 0 Then
                MyStateIndicator.BackColor.Color1 = Color.White
                MyStateIndicator.BackColor.Color2 = Color.White
                If MyStateIndicator.Visible = False Then MyStateIndicator.Visible = True
            Else

                If MyStateIndicator.Visible = True Then MyStateIndicator.Visible = False
            End If

        End With  'MyCircularGauge

        MyTimer.Start()

    End Sub

    ''' <summary>
    ''' Does nothing until configured, or within 150 ms of the last timer-watch restart. Otherwise
    ''' the value pointer jumps to actualvalue / Divider and the change pointer is moved to the same
    ''' place. The indicator is judged on the unscaled value. Example: 500 with Divider 10 puts both
    ''' pointers at 50.
    ''' </summary>
    Public Sub Let_Gauge_Pointer_Value(ByVal actualvalue As Double) Implements ControlTypes.IGaugeControl.Let_Gauge_Pointer_Value
        If myCtrlWin Is Nothing Then Exit Sub
        If MyTimerWatch.ElapsedMilliseconds < 150 Then Exit Sub


        ' Stopped during the update and restarted only when user change is enabled, so a read-only
        ' gauge has no ticking timer after its first accepted value.
        MyTimer.Stop()


        ' Recorded before the pointers move, so the tick compares the pending user value against
        ' the latest external one.
        LastValueOfActualValue = actualvalue
        Dim newvalueofpointer As Double = actualvalue / Divider

        If Not MyCircularGauge.GetPointerValue("MyValuePointer") = newvalueofpointer Then

            With MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer")
                Dim oldDampeningSweepTime As Double = .DampeningSweepTime
                ' Zero damping makes the pointer jump straight to the value; the previous sweep
                ' time is put back for later moves.
                .DampeningSweepTime = 0
                .Value = newvalueofpointer
                .DampeningSweepTime = oldDampeningSweepTime
            End With


        End If


        SetIndicator(actualvalue)

        ' Keeps the change pointer on the live value, so a user move starts from where the gauge
        ' currently reads.
        If Not MyCircularGauge.GetPointerValue("MyChangePointer") = newvalueofpointer Then
            MyCircularGauge.SetPointerValue("MyChangePointer", newvalueofpointer)
        End If


        If MyCircularGauge.GetPointer("MyChangePointer").AllowUserChange = True Then
            MyTimer.Start()
        End If
        ' cosi parte il timer



    End Sub

    ''' <summary>
    ''' Takes an unscaled value and checks it against red, then yellow, then green ranges, inclusive
    ''' at both ends. Within one color the first match wins, but a later color overrides an earlier
    ''' one: 50 inside red 40–60 and green 0–100 ends green. With no match the indicator turns white
    ''' and the value border is black, width 1.
    ''' </summary>
    Private Sub SetIndicator(ByVal intnvalue As Double)
        Dim bcolor As Color = Color.Black
        Dim wborder As Integer = 1

        Dim MyStateIndicator As StateIndicator = CType(MyCircularGauge.GaugeItems("MyStateIndicator"), StateIndicator)

        If myCtrlWin.RedAlertRangesValuesArray.Count > 0 Or myCtrlWin.YellowAlertRangesValuesArray.Count > 0 Or myCtrlWin.OkRangesValuesArray.Count > 0 Then

            Dim scolor As Color = Color.White
            Dim hcolor As Color = Color.White
            ' A matching range sets the border to 1% of gauge height, rounded by CInt and at least
            ' 1: height 250 gives 2, height 40 gives 1.
            Dim border_offset As Integer = CInt(MyCircularGauge.Height / 100)
            If border_offset = 0 Then border_offset = 1

            For K As Integer = 0 To myCtrlWin.RedAlertRangesValuesArray.Count - 1
                If intnvalue <= myCtrlWin.RedAlertRangesValuesArray(K).Maximum And intnvalue >= myCtrlWin.RedAlertRangesValuesArray(K).Mimimum Then
                    scolor = Color.Red
                    hcolor = Color.LightCoral
                    bcolor = scolor
                    wborder = border_offset
                    Exit For
                End If
            Next
            For K As Integer = 0 To myCtrlWin.YellowAlertRangesValuesArray.Count - 1
                If intnvalue <= myCtrlWin.YellowAlertRangesValuesArray(K).Maximum And intnvalue >= myCtrlWin.YellowAlertRangesValuesArray(K).Mimimum Then
                    scolor = Color.Gold
                    hcolor = Color.LightGoldenrodYellow
                    bcolor = Color.Orange
                    wborder = border_offset
                    Exit For
                End If
            Next
            For K As Integer = 0 To myCtrlWin.OkRangesValuesArray.Count - 1
                If intnvalue <= myCtrlWin.OkRangesValuesArray(K).Maximum And intnvalue >= myCtrlWin.OkRangesValuesArray(K).Mimimum Then
                    scolor = Color.Green
                    hcolor = Color.LightGreen
                    bcolor = scolor
                    wborder = border_offset
                    Exit For
                End If
            Next


            ' Colors and border are written only when they differ from the current ones.
            If MyStateIndicator.BackColor.Color1 = scolor Then
            Else
                MyStateIndicator.BackColor.Color1 = scolor
            End If
            If MyStateIndicator.BackColor.Color2 = hcolor Then
            Else
                MyStateIndicator.BackColor.Color2 = hcolor
            End If

        End If

        If CType(MyCircularGauge.GaugeItems("MyValue"), GaugeText).BackColor.BorderColor = bcolor Then
        Else
            CType(MyCircularGauge.GaugeItems("MyValue"), GaugeText).BackColor.BorderColor = bcolor
        End If


        If CType(MyCircularGauge.GaugeItems("MyValue"), GaugeText).BackColor.BorderWidth = wborder Then
        Else
            CType(MyCircularGauge.GaugeItems("MyValue"), GaugeText).BackColor.BorderWidth = wborder
        End If


    End Sub


    ''' <summary>
    ''' On each pointer change the gauge reports, the value pointer is copied from the change
    ''' pointer without damping. The indicator is then rechecked, and a pending value is stored for
    ''' the timer to report.
    ''' </summary>
    Private Sub MyCircularGauge_PointerChanged(ByVal sender As Object, ByVal e As Instrumentation.PointerChangedEventArgs) Handles MyCircularGauge.PointerChanged
        Dim prec As Double = MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime
        MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = 0
        MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").Value = MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyChangePointer").Value
        MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = prec
        ' Multiplying by Divider converts back to the unscaled units the ranges use.
        SetIndicator(MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").Value * Divider)

        LastValueOfNewValue = MyCircularGauge.GetPointerValue("MyChangePointer") * Divider

    End Sub

    ''' <summary>
    ''' A positive delta increments and a negative one decrements by one step, larger with Shift
    ''' held; a zero delta does nothing.
    ''' </summary>
    Private Sub MyCircularGauge_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyCircularGauge.MouseWheel
        If MyCircularGauge.GetPointer("MyChangePointer").AllowUserChange = False Then Exit Sub
        If e.Delta > 0 Then Incrementa(My.Computer.Keyboard.ShiftKeyDown)
        If e.Delta < 0 Then Decrementa(My.Computer.Keyboard.ShiftKeyDown)
    End Sub


#Region "INCREMENTA-DECREMENTA da UP-DOWN-LEFT-RIGHT e + e -"

    ''' <summary>
    ''' Always reports Horizontal; assigned values are ignored.
    ''' </summary>
    Public Property GaugeOrientation() As System.Windows.Forms.Orientation Implements ControlTypes.IGaugeControl.GaugeOrientation
        Get
            Return Orientation.Horizontal
        End Get
        Set(ByVal Value As Orientation)

        End Set
    End Property

    ''' <summary>
    ''' Changing the ratio neither moves nor resizes the control; only later sets and gets use the
    ''' new ratio.
    ''' </summary>
    Public Property SizeRatio() As Single Implements MelriZa.IDisplayControl.SizeRatio
        Get
            Return Me.mySizeRatio
        End Get
        Set(ByVal Value As Single)
            Me.mySizeRatio = Value
        End Set
    End Property


#Region "INCREMENTA-DECREMENTA da  e +  -"


    ''' <summary>
    ''' Without Shift the step is DeltaAnalog. With Shift it is 1% of the scale span in unscaled
    ''' units, never below DeltaAnalog. Example: scale 0 to 100, Divider 10, DeltaAnalog 0.5: a
    ''' plain step moves the pointers by 0.05, and a Shift step of 10 moves them by 1. Both pointers
    ''' move together, the value pointer without damping, and the result becomes the pending value.
    ''' </summary>
    Public Sub Incrementa(ByVal shift As Boolean)

        Dim step_actual_value = Me.DeltaAnalog
        If shift Then
            step_actual_value = (Me.MyCircularGauge.CircularScales.Item(0).MaxValue - Me.MyCircularGauge.CircularScales.Item(0).MinValue) * Me.Divider / 100.0
            If step_actual_value < Me.DeltaAnalog Then step_actual_value = Me.DeltaAnalog
        End If
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyChangePointer").Value += step_actual_value / Divider
        Dim prec As Double = Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = 0
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").Value += step_actual_value / Divider
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = prec
        Me.SetIndicator(Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").Value * Me.Divider)
        LastValueOfNewValue = MyCircularGauge.GetPointerValue("MyChangePointer") * Me.Divider
    End Sub

    ''' <summary>
    ''' Mirror of Incrementa, subtracting the same step from both pointers.
    ''' </summary>
    Public Sub Decrementa(ByVal shift As Boolean)
        Dim step_actual_value = Me.DeltaAnalog
        If shift Then
            step_actual_value = (Me.MyCircularGauge.CircularScales.Item(0).MaxValue - Me.MyCircularGauge.CircularScales.Item(0).MinValue) * Me.Divider / 100.0
            If step_actual_value < Me.DeltaAnalog Then step_actual_value = Me.DeltaAnalog
        End If
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyChangePointer").Value -= step_actual_value / Divider
        Dim prec As Double = Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = 0
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").Value -= step_actual_value / Divider
        Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").DampeningSweepTime = prec
        Me.SetIndicator(Me.MyCircularGauge.CircularScales.Item(0).Pointers.Item("MyValuePointer").Value * Me.Divider)
        LastValueOfNewValue = MyCircularGauge.GetPointerValue("MyChangePointer") * Me.Divider
    End Sub


#End Region

    ''' <summary>
    ''' Acts only while user change is enabled; any other key code is ignored.
    ''' </summary>
    Public Sub Processkey(ByVal keyvalue As Integer) Implements ControlTypes.IGaugeControl.Processkey
        If Me.MyCircularGauge.GetPointer("MyChangePointer").AllowUserChange Then
            Select Case keyvalue
                Case 107, 187 'Keys.Add, Keys.Oemplus
                    Me.Incrementa(My.Computer.Keyboard.ShiftKeyDown)
                Case 109, 189 'Keys.Subtract, Keys.OemMinus
                    Me.Decrementa(My.Computer.Keyboard.ShiftKeyDown)
            End Select
        End If
    End Sub




#End Region

End Class
End Namespace
