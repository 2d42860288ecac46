' Wraps a linear gauge in a WinForms user control that shows a live value and, when user change is
' allowed, lets the operator pick a new one by dragging, with the wheel or with keys.
' Let_Gauge_MinMaxValuesRangesUnitTicks must run first: it stores the CtrlWinClass, sets the scale
' and draws the colored bands, and until then Let_Gauge_Pointer_Value ignores every value. Live
' values move both pointers. Operator moves go into valuetobeset, and a 15 ms timer calls
' check_change, which raises MyGauge_PointerChanged_Event once per pending value. Layout
' properties scale by icona_sizeratio, and size or orientation changes re-lay out the text label
' and resize its font.
Imports System.Math
Imports VallaLin
Imports GallaNor
Imports DevComponents.Instrumentation
Namespace MelriZa
''' <summary>
''' Holds two pointers on scale 0. MyValuePointer shows the value and its color. MyChangePointer is
''' the one the operator moves, and it is visible only while user change is allowed.
''' </summary>
Public Class Controllo_tipo_LinearGauge
    Inherits System.Windows.Forms.UserControl
    Implements ControlTypes.IGaugeControl
    Implements IDisplayControl

#Region "icona"
    Public Event MyGauge_MouseDown_Event(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MyGauge_DoubleClick_Event(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

    ''' <summary>
    ''' Factor between the unscaled layout units used by callers and pixels: setters multiply by it
    ''' and getters divide by it.
    ''' </summary>
    Dim icona_sizeratio As Single

    Dim icona_ctrlWinKey As String

    ''' <summary>
    ''' Configuration set by Let_Gauge_MinMaxValuesRangesUnitTicks. While it is Nothing,
    ''' Let_Gauge_Pointer_Value returns at once, which also keeps check_colore from reading its
    ''' range arrays.
    ''' </summary>
    Dim Val_ctrlwin As CtrlWinClass

    ''' <summary>
    ''' Polls for pending operator changes every 15 ms. It runs only while MyChangePointer allows
    ''' user change, and it is stopped while a live value is being applied.
    ''' </summary>
    Dim action_timer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Time since the last change was reported. Let_Gauge_Pointer_Value drops live values arriving
    ''' within 150 ms of it. Because the watch starts in the constructor, values in the first 150 ms
    ''' after construction are dropped too.
    ''' </summary>
    Dim joystickWatch As System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Last live value in caller units. check_change compares the pending value against it, and NaN
    ''' means nothing has been shown yet.
    ''' </summary>
    Dim actualvalue As Double = Double.NaN
    ''' <summary>
    ''' Operator's pending value in caller units (pointer value times Divider). NaN means nothing is
    ''' pending.
    ''' </summary>
    Dim valuetobeset As Double = Double.NaN
    ''' <summary>
    ''' Starts at 1, so by default the divide in Let_Gauge_Pointer_Value and the multiplies in the
    ''' change paths leave values unchanged.
    ''' </summary>
    Dim gaugeDivider As Integer = 1
    Dim watch As New System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Unscaled pixel positions last written by the layout setters, -1.0 until a setter runs. Each
    ''' getter passes its field with the live pixel value to SelectSecond, then divides the result
    ''' by icona_sizeratio.
    ''' </summary>
    Dim BaseGauge_startLeft As Single = -1.0
    Dim BaseGauge_startTop As Single = -1.0
    Dim BaseGauge_startWidth As Single = -1.0
    Dim BaseGauge_startHeight As Single = -1.0
    Dim MyGauge_startLeft As Single = -1.0
    Dim MyGauge_startTop As Single = -1.0

    Public Sub New(ByVal IN_CtrlWinKey As String, ByVal IN_sizeratio As Single)
        InitializeComponent()
        icona_sizeratio = IN_sizeratio

        icona_ctrlWinKey = IN_CtrlWinKey

        ' The timer is created here but not started. Only Let_Gauge_MinMaxValuesRangesUnitTicks or
        ' Let_Gauge_Pointer_Value starts it, and only when user change is allowed.
        action_timer = New System.Windows.Forms.Timer
        action_timer.Interval = 15
        AddHandler action_timer.Tick, AddressOf action_timer_Tick

        joystickWatch = New System.Diagnostics.Stopwatch
        joystickWatch.Start()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        watch = New System.Diagnostics.Stopwatch
        watch.Start()
        Me.BackColor = Color.Transparent
        ' The control stays hidden here. Showing it is left to the code that creates and places
        ' it.
        Me.Visible = False
        Val_ctrlwin = Nothing
        custometer_Title = ""
        custometer_auxtext = ""
        ' Starts horizontal to match the defaults of reposition_labels and reposition_valutext.
        ' Setting GaugeOrientation later also re-lays out the scale.
        MyLinearGauge.LinearScales(0).Orientation = Orientation.Horizontal
        Exit Sub
    End Sub
    Private Sub action_timer_Tick(b As Object, e As System.EventArgs)
        check_change()

    End Sub
    ''' <summary>
    ''' Runs on each timer tick and reports an operator change only when all four guards pass. For
    ''' example, actualvalue 10 with valuetobeset 10.00005 differs by less than 0.0001 and is not
    ''' reported. A live update that sets valuetobeset to actualvalue produces no event.
    ''' </summary>
    Private Sub check_change()
        If MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange = False Then
            Exit Sub
        End If
        If Double.IsNaN(actualvalue) Then ''!! aggiunto 28.09
            Exit Sub
        End If
        If Double.IsNaN(valuetobeset) Then
            Exit Sub
        End If
        If Abs((actualvalue) - valuetobeset) < 0.0001 Then
            Exit Sub
        End If

        ' Restarting this watch makes Let_Gauge_Pointer_Value ignore live values for 150 ms after
        ' each raise, so the incoming value does not snap the pointer back while the operator is
        ' still moving it.
        ' Each pending value is reported once, then cleared.
        Dim newvalue As Double = valuetobeset
        valuetobeset = Double.NaN
        joystickWatch.Restart()
        RaiseEvent MyGauge_PointerChanged_Event(icona_ctrlWinKey, newvalue)

    End Sub
    Public Event MyGauge_PointerChanged_Event(ByVal MyCtrlWinKey As String, ByVal newvalue As Double)

    ''' <summary>
    ''' Adds extended window style bit &amp;H20 to the control's window. This works together with
    ''' the transparent back color and the background skip in OnPaintBackground.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or &H20
            Return cp
        End Get
    End Property
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs) '1 luglio 2021
        ' With a transparent back color the base background paint is skipped, so whatever lies
        ' behind the control stays visible.
        If Me.BackColor <> Color.Transparent Then
            MyBase.OnPaintBackground(e)
        End If
    End Sub
    Private Sub MyGauge_MouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyLinearGauge.MouseDown
        RaiseEvent MyGauge_MouseDown_Event(b, e)
    End Sub
    ''' <summary>
    ''' Releasing the mouse, leaving the gauge or losing focus clears valuetobeset. A drag value
    ''' that the 15 ms tick has not yet reported is dropped, not sent.
    ''' </summary>
    Private Sub MyGauge_MouseUp(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyLinearGauge.MouseUp
        valuetobeset = Double.NaN
    End Sub
    Private Sub MyGauge_MouseMove(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyLinearGauge.MouseMove
    End Sub
    Private Sub MyGauge_MouseLeave(ByVal b As Object, ByVal e As System.EventArgs) Handles MyLinearGauge.MouseLeave
        valuetobeset = Double.NaN
    End Sub
    Private Sub MyGauge_LeaveEvent(ByVal b As Object, ByVal e As System.EventArgs) Handles MyLinearGauge.Leave
        valuetobeset = Double.NaN
    End Sub
    Private Sub MyGauge_DoubleClick(ByVal b As Object, ByVal e As System.EventArgs) Handles MyLinearGauge.DoubleClick
        RaiseEvent MyGauge_DoubleClick_Event(b, e)
    End Sub

#Region "posizionamento, controlli e values"
    Public ReadOnly Property CtrlWinKey() As String Implements ControlTypes.IGaugeControl.CtrlWinKey
        Get
            Return icona_ctrlWinKey
        End Get

    End Property
    ''' <summary>
    ''' Reads gaugeDivider. Let_Gauge_Pointer_Value divides incoming values by it, and the change
    ''' paths multiply pointer values by it before storing them in valuetobeset.
    ''' </summary>
    Public Property Divider() As Integer Implements ControlTypes.IGaugeControl.Divider
        Get
            Return gaugeDivider

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Public Property ControlLeft As Single Implements IDisplayControl.ControlLeft
        Get
            ' Dividing by icona_sizeratio returns caller units. With ratio 1.5 and a result of
            ' 150, the getter gives 100.
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(BaseGauge_startLeft, Me.Left) / icona_sizeratio
        End Get
        Set(ByVal value As Single)
            ' Stores the pixel value and moves the control only when the rounded pixel position
            ' differs. For example, value 100 at ratio 1.5 stores 150 and sets Left to 150.
            BaseGauge_startLeft = value * icona_sizeratio
            If Me.Left <> CInt(value * icona_sizeratio) Then Me.Left = CInt(value * icona_sizeratio)
        End Set
    End Property
    Public Property ControlTop() As Single Implements IDisplayControl.ControlTop
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(BaseGauge_startTop, Me.Top) / icona_sizeratio
        End Get
        Set(ByVal value As Single)
            BaseGauge_startTop = value * icona_sizeratio
            If Me.Top <> CInt(value * icona_sizeratio) Then Me.Top = CInt(value * icona_sizeratio)
        End Set
    End Property
    Public Property ControlWidth() As Single Implements IDisplayControl.ControlWidth
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(BaseGauge_startWidth, Me.Width) / icona_sizeratio
        End Get
        Set(ByVal value As Single)
            BaseGauge_startWidth = value * icona_sizeratio
            If Me.Width <> CInt(value * icona_sizeratio) Then Me.Width = CInt(value * icona_sizeratio)
        End Set
    End Property
    Public Property ControlHeight() As Single Implements IDisplayControl.ControlHeight
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(BaseGauge_startHeight, Me.Height) / icona_sizeratio
        End Get
        Set(ByVal value As Single)
            BaseGauge_startHeight = value * icona_sizeratio
            If Me.Height <> CInt(value * icona_sizeratio) Then Me.Height = CInt(value * icona_sizeratio)
        End Set
    End Property

    'posizione della GAuge
    Public Property MyGauge_Left As Single Implements ControlTypes.IGaugeControl.MyGauge_Left
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(MyGauge_startLeft, MyLinearGauge.Left) / icona_sizeratio
        End Get
        Set(ByVal value As Single)
            MyGauge_startLeft = value * icona_sizeratio
            ' Moves the inner gauge inside this control, then re-lays out DataLabel, because the
            ' label's bounds are fractions of the gauge size.
            MyLinearGauge.Left = CInt(value * icona_sizeratio)
            reposition_labels()
        End Set
    End Property
    Public Property MyGauge_Top As Single Implements ControlTypes.IGaugeControl.MyGauge_Top
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(MyGauge_startTop, MyLinearGauge.Top) / icona_sizeratio
        End Get
        Set(ByVal value As Single)
            MyGauge_startTop = value * icona_sizeratio
            MyLinearGauge.Top = CInt(value * icona_sizeratio)
            reposition_labels()
        End Set
    End Property
    Public Property MyGauge_Size As Size Implements ControlTypes.IGaugeControl.MyGauge_Size
        Get
            ' CInt rounds half to even, so a 301-pixel width at ratio 2 gives 150.5 and returns
            ' 150, and the value read back can differ from the value set.
            Dim size As New Size(CInt(MyLinearGauge.Size.Width / icona_sizeratio), CInt(MyLinearGauge.Size.Height / icona_sizeratio))
            Return size
        End Get
        Set(ByVal value As Size)
            MyLinearGauge.Size = New Size(CInt(value.Width * icona_sizeratio), CInt(value.Height * icona_sizeratio))

            reposition_labels()
        End Set
    End Property
    ''' <summary>
    ''' Places DataLabel as a fraction of the gauge size. Horizontal puts it in the lower half: a
    ''' 200x100 gauge gives Left 2, Width 196, Top 51 and Height 45. Vertical puts it in the bottom
    ''' 30%: height 300 gives Top 210 and Height 87.
    ''' </summary>
    Private Sub reposition_labels()
        If MyLinearGauge.LinearScales(0).Orientation = Orientation.Horizontal Then
            DataLabel.Left = CInt(0.01 * MyLinearGauge.Size.Width)
            DataLabel.Width = CInt(0.98 * MyLinearGauge.Size.Width)
            DataLabel.Top = CInt(0.51 * MyLinearGauge.Size.Height)
            DataLabel.Height = CInt(0.45 * MyLinearGauge.Size.Height)
            DataLabel.Refresh()
        Else
            DataLabel.Left = CInt(0.02 * MyLinearGauge.Size.Width)
            DataLabel.Width = CInt(0.96 * MyLinearGauge.Size.Width)
            DataLabel.Top = MyLinearGauge.Size.Height - CInt(0.3 * MyLinearGauge.Size.Height)
            DataLabel.Height = CInt(0.29 * MyLinearGauge.Size.Height)
            DataLabel.Refresh()
        End If

    End Sub
#End Region


    Dim printvalue As String

    Public Property MyGauge_ValueText() As String Implements ControlTypes.IGaugeControl.MyGauge_ValueText
        Get
            Return printvalue
        End Get
        Set(ByVal Value As String)

            printvalue = Value
            reposition_valutext()


        End Set
    End Property
    ''' <summary>
    ''' Builds the display text from title, value and optional aux text. Horizontal joins them with
    ''' spaces (Temp, 25, C gives "Temp 25 C"), and vertical stacks them on separate lines. The same
    ''' text goes to the gauge's MyValue item and to DataLabel, and GaugeOrientation hides MyValue
    ''' in both orientations.
    ''' </summary>
    Private Sub reposition_valutext()
        Dim strtemp As String

        If MyLinearGauge.LinearScales(0).Orientation = Orientation.Horizontal Then
            strtemp = custometer_Title & " " & printvalue
            If custometer_auxtext <> "" Then strtemp &= " " & custometer_auxtext
        Else
            strtemp = custometer_Title & Environment.NewLine & printvalue
            If custometer_auxtext <> "" Then strtemp &= Environment.NewLine & custometer_auxtext
        End If

        CType(MyLinearGauge.GaugeItems("MyValue"), GaugeText).Text = strtemp

        DataLabel.Text = strtemp

    End Sub

    Public Property AllowUserChange() As Boolean Implements ControlTypes.IGaugeControl.AllowUserChange
        Get
            Return MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange
        End Get
        Set(ByVal Value As Boolean)
            ' Turning user change off also hides the change pointer, and the timer and key and
            ' wheel handlers then ignore input.
            MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange = Value
            MyLinearGauge.GetPointer("MyChangePointer").Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' Difference between the two BintoingDouble_X results, set during configuration. Incrementa
    ''' and Decrementa use it as their base step and as the floor for the shifted step.
    ''' </summary>
    Private maxmindif As Double
    Private custometer_Title As String
    Private custometer_auxtext As String
    Public Sub Let_Gauge_MinMaxValuesRangesUnitTicks(ByVal in_contro As CtrlWinClass, ByVal minvalue As Double, ByVal maxvalue As Double, ByVal divider As Integer, ByVal DampeningSweepTime As Double, ByVal minor As Double, ByVal major As Double) Implements ControlTypes.IGaugeControl.Let_Gauge_MinMaxValuesRangesUnitTicks
        ' The timer is stopped while ranges and scale limits are rebuilt and restarted at the end
        ' only if user change is allowed.
        action_timer.Stop()

        Val_ctrlwin = in_contro

        With MyLinearGauge
            Dim unit As String
            unit = Val_ctrlwin.CustomFormat
            Dim minval As Double = Val_ctrlwin.CustomScaling.BintoingDouble_X(0, Val_ctrlwin.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), IsSigned(Val_ctrlwin.RepresentationAndControlType))
            Dim maxval As Double = Val_ctrlwin.CustomScaling.BintoingDouble_X(1, Val_ctrlwin.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), IsSigned(Val_ctrlwin.RepresentationAndControlType))
            ' Scale limits use the divider parameter, not the Divider property, while incoming
            ' values are divided by Divider. The two agree only when the caller passes the same
            ' number.
            maxmindif = maxval - minval

            .LinearScales(0).Labels.FormatString = unit
            ' A zero sweep time makes the value pointer jump straight to each new value with no
            ' animation.
            .LinearScales(0).Pointers("MyValuePointer").DampeningSweepTime = 0
            .LinearScales(0).MinValue = minvalue * divider
            .LinearScales(0).MaxValue = maxvalue * divider

            ' Existing ranges are cleared first so repeated configuration calls do not stack
            ' bands.
            .LinearScales(0).Ranges.Clear()

            ' Each range is added twice, once placed Far and once placed Near, so the band appears
            ' on both sides of the scale. Red, yellow and ok bands are added in that order.
            If Val_ctrlwin.RedAlertRangesValuesArray.Count > 0 Then
                For Each whichele As CtrlWinClass.ValueRange In Val_ctrlwin.RedAlertRangesValuesArray
                    Dim range As New GaugeRange(.LinearScales(0))

                    With range
                        .FillColor.Color1 = Color.Red
                        .FillColor.Color2 = Color.OrangeRed
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = whichele.Mimimum
                        .EndValue = whichele.Maximum
                        .StartWidth = 0.2
                        .EndWidth = 0.2
                        .Placement = DisplayPlacement.Far
                        .Visible = True
                    End With

                    .LinearScales(0).Ranges.Add(range)
                    range = New GaugeRange(.LinearScales(0))

                    With range
                        .FillColor.Color1 = Color.Red
                        .FillColor.Color2 = Color.OrangeRed
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = whichele.Mimimum
                        .EndValue = whichele.Maximum
                        .StartWidth = 0.2
                        .EndWidth = 0.2
                        .Placement = DisplayPlacement.Near
                        .Visible = True
                    End With

                    .LinearScales(0).Ranges.Add(range)
                Next
            End If

            If Val_ctrlwin.YellowAlertRangesValuesArray.Count > 0 Then
                For Each whichele As CtrlWinClass.ValueRange In Val_ctrlwin.YellowAlertRangesValuesArray
                    Dim range As New GaugeRange(.LinearScales(0))

                    With range
                        .FillColor.Color1 = Color.Yellow
                        .FillColor.Color2 = Color.LightYellow
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = whichele.Mimimum
                        .EndValue = whichele.Maximum
                        .StartWidth = 0.2
                        .EndWidth = 0.2
                        .Placement = DisplayPlacement.Far
                        .Visible = True
                    End With

                    .LinearScales(0).Ranges.Add(range)
                    range = New GaugeRange(.LinearScales(0))

                    With range
                        .FillColor.Color1 = Color.Yellow
                        .FillColor.Color2 = Color.LightYellow
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = whichele.Mimimum
                        .EndValue = whichele.Maximum
                        .StartWidth = 0.2
                        .EndWidth = 0.2
                        .Placement = DisplayPlacement.Near
                        .Visible = True
                    End With

                    .LinearScales(0).Ranges.Add(range)
                Next
            End If

            If Val_ctrlwin.OkRangesValuesArray.Count > 0 Then
                For Each whichele As CtrlWinClass.ValueRange In Val_ctrlwin.OkRangesValuesArray
                    Dim range As New GaugeRange(.LinearScales(0))

                    With range
                        .FillColor.Color1 = Color.Green
                        .FillColor.Color2 = Color.LightGreen
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = whichele.Mimimum
                        .EndValue = whichele.Maximum
                        .StartWidth = 0.2
                        .EndWidth = 0.2
                        .Placement = DisplayPlacement.Far
                        .Visible = True
                    End With

                    .LinearScales(0).Ranges.Add(range)
                    range = New GaugeRange(.LinearScales(0))

                    With range
                        .FillColor.Color1 = Color.Green
                        .FillColor.Color2 = Color.LightGreen
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = whichele.Mimimum
                        .EndValue = whichele.Maximum
                        .StartWidth = 0.2
                        .EndWidth = 0.2
                        .Placement = DisplayPlacement.Near
                        .Visible = True
                    End With

                    .LinearScales(0).Ranges.Add(range)

                Next
            End If


            custometer_Title = Val_ctrlwin.CustomTitle
            ' The aux text is replaced only when UMisEn is 1. Otherwise it keeps its earlier
            ' value, which is empty after construction.
            If Val_ctrlwin.UMisEn = 1 Then
                custometer_auxtext = Val_ctrlwin.CustomAuxiliaryText
            End If

            .LinearScales(0).MinorTickMarks.Interval = minor
            .LinearScales(0).MajorTickMarks.Interval = major
        End With

        If MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange = True Then

            action_timer.Start()

        End If
    End Sub

    Public Sub Let_Gauge_Pointer_Value(actualIngValue As Double) Implements ControlTypes.IGaugeControl.Let_Gauge_Pointer_Value
        If Val_ctrlwin Is Nothing Then
            Exit Sub

        End If
        ' Live values arriving within 150 ms of a reported change are dropped, so the pointer
        ' stays where the operator left it.
        If (joystickWatch.ElapsedMilliseconds) < 150 Then
            Exit Sub
        End If
        action_timer.Stop()

        ' actualvalue keeps the caller-unit value, while the pointers get it divided by Divider.
        ' Each pointer is written only when its value differs.
        actualvalue = actualIngValue
        Dim newvalue As Double = (actualIngValue) / Divider
        If Not (MyLinearGauge.GetPointerValue("MyValuePointer") = newvalue) Then MyLinearGauge.SetPointerValue("MyValuePointer", newvalue)

        check_colore((newvalue))
        ' Both pointers are synced to the live value. If this write raises PointerChanged,
        ' valuetobeset becomes actualvalue, and check_change then sees no difference.
        If Not (MyLinearGauge.GetPointerValue("MyChangePointer") = newvalue) Then MyLinearGauge.SetPointerValue("MyChangePointer", newvalue)

        If MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange = True Then
            action_timer.Start()

        End If
    End Sub
    ''' <summary>
    ''' Chooses the value pointer's gradient from the range lists, with blue as the default when no
    ''' range matches. The lists are checked red, yellow, then ok, and a later match overwrites an
    ''' earlier one. For example, 50 inside red 40–60 and ok 0–100 ends up green. Colors are written
    ''' only when they change.
    ''' </summary>
    Private Sub check_colore(ByVal b As Double)
        Dim col1 As Color = Color.DodgerBlue
        Dim col2 As Color = Color.AliceBlue
        If Val_ctrlwin.RedAlertRangesValuesArray.Count > 0 Or Val_ctrlwin.YellowAlertRangesValuesArray.Count > 0 Or Val_ctrlwin.OkRangesValuesArray.Count > 0 Then
            For Each whichele As CtrlWinClass.ValueRange In Val_ctrlwin.RedAlertRangesValuesArray
                If ((b <= whichele.Maximum) And (b >= whichele.Mimimum)) Then
                    col1 = Color.Red
                    col2 = Color.LightCoral
                    Exit For
                End If
            Next
            For Each whichele As CtrlWinClass.ValueRange In Val_ctrlwin.YellowAlertRangesValuesArray
                If ((b <= whichele.Maximum) And (b >= whichele.Mimimum)) Then
                    col1 = Color.Gold
                    col2 = Color.LightGoldenrodYellow
                    Exit For
                End If
            Next
            For Each whichele As CtrlWinClass.ValueRange In Val_ctrlwin.OkRangesValuesArray
                If ((b <= whichele.Maximum) And (b >= whichele.Mimimum)) Then
                    col1 = Color.Green
                    col2 = Color.LightGreen
                    Exit For
                End If
            Next

        End If
        If MyLinearGauge.GetPointer("MyValuePointer").FillColor.Color1 <> col1 Then MyLinearGauge.GetPointer("MyValuePointer").FillColor.Color1 = col1
        If MyLinearGauge.GetPointer("MyValuePointer").FillColor.Color2 <> col2 Then MyLinearGauge.GetPointer("MyValuePointer").FillColor.Color2 = col2

    End Sub
    ''' <summary>
    ''' On an operator drag, the value pointer follows the change pointer and is recolored. The new
    ''' position, times Divider, becomes the pending value that check_change reports on the next
    ''' tick.
    ''' </summary>
    Private Sub gauge_PointerChanged(ByVal b As Object, ByVal e As PointerChangedEventArgs) Handles MyLinearGauge.PointerChanged
        MyLinearGauge.LinearScales(0).Pointers("MyValuePointer").Value = MyLinearGauge.LinearScales(0).Pointers("MyChangePointer").Value
        check_colore(MyLinearGauge.LinearScales(0).Pointers("MyValuePointer").Value)
        valuetobeset = MyLinearGauge.GetPointerValue("MyChangePointer") * Divider 'variabili messe da parte
    End Sub

    Private Sub MyLinearGauge_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyLinearGauge.MouseWheel
        If MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange = False Then
            Exit Sub
        End If
        ' A positive wheel delta steps up and a negative one steps down, and Shift selects the
        ' larger step. A zero delta does nothing.
        If e.Delta > 0 Then
            Incrementa(My.Computer.Keyboard.ShiftKeyDown)
        ElseIf e.Delta < 0 Then
            Decrementa(My.Computer.Keyboard.ShiftKeyDown)
        End If
        Exit Sub

    End Sub

    Public Property GaugeOrientation As System.Windows.Forms.Orientation Implements ControlTypes.IGaugeControl.GaugeOrientation
        Get
            Return MyLinearGauge.LinearScales(0).Orientation
        End Get
        Set(value As System.Windows.Forms.Orientation)
            MyLinearGauge.LinearScales(0).Orientation = value
            ' Both orientations hide the gauge's MyValue text, leaving DataLabel to show the text.
            ' The scale size and location are fractions of the gauge.
            If value = Orientation.Horizontal Then
                MyLinearGauge.LinearScales(0).Size = New SizeF(0.99, 0.46)
                MyLinearGauge.LinearScales(0).Location = New PointF(0.5, 0.25)
                MyLinearGauge.GaugeItems("MyValue").Visible = False
            Else
                MyLinearGauge.LinearScales(0).Size = New SizeF(0.9, 0.69)
                MyLinearGauge.LinearScales(0).Location = New PointF(0.5, 0.35)
                MyLinearGauge.GaugeItems("MyValue").Visible = False
            End If
            reposition_labels()
            reposition_valutext()
        End Set
    End Property
    Public Property SizeRatio As Single Implements IDisplayControl.SizeRatio
        Get
            Return icona_sizeratio
        End Get
        Set(value As Single)
            icona_sizeratio = value
        End Set
    End Property
    Dim sub_resize As Integer
    ''' <summary>
    ''' The step is maxmindif, or with Shift 1% of the scale span if that is larger. For example, a
    ''' 0–1000 scale with Divider 1 and maxmindif 2 steps 10 with Shift and 2 without. Both pointers
    ''' move by step times Divider, and the result is stored as the pending value.
    ''' </summary>
    Public Sub Incrementa(ByVal shift As Boolean)
        Dim val2increase As Double = maxmindif
        If shift = True Then
            val2increase = (MyLinearGauge.LinearScales(0).MaxValue - MyLinearGauge.LinearScales(0).MinValue) * Divider / 100
            If val2increase < maxmindif Then
                val2increase = maxmindif
            End If
        End If
        MyLinearGauge.LinearScales(0).Pointers("MyChangePointer").Value += (val2increase * Divider)
        MyLinearGauge.LinearScales(0).Pointers("MyValuePointer").Value += (val2increase * Divider)
        check_colore(MyLinearGauge.LinearScales(0).Pointers("MyValuePointer").Value)
        valuetobeset = MyLinearGauge.GetPointerValue("MyChangePointer") * Divider 'variabili messe da parte
    End Sub
    ''' <summary>
    ''' Mirrors Incrementa with the same step rules, subtracting from both pointers.
    ''' </summary>
    Public Sub Decrementa(ByVal shift As Boolean)
        Dim val2increase As Double = maxmindif
        If shift = True Then
            val2increase = (MyLinearGauge.LinearScales(0).MaxValue - MyLinearGauge.LinearScales(0).MinValue) * Divider / 100
            If val2increase < maxmindif Then
                val2increase = maxmindif
            End If
        End If
        MyLinearGauge.LinearScales(0).Pointers("MyChangePointer").Value -= (val2increase * Divider)
        MyLinearGauge.LinearScales(0).Pointers("MyValuePointer").Value -= (val2increase * Divider)
        check_colore(MyLinearGauge.LinearScales(0).Pointers("MyValuePointer").Value)
        valuetobeset = MyLinearGauge.GetPointerValue("MyChangePointer") * Divider 'variabili messe da parte
    End Sub

    ''' <summary>
    ''' Picks a font size from the gauge's height (vertical) or width (horizontal). For example,
    ''' vertical height 180 gives 8 and horizontal width 320 gives 13. Fonts are rebuilt only when
    ''' the size changes. Since sub_resize starts at 0, the first resize always sets them.
    ''' </summary>
    Private Sub Controllo_tipo_LinearGauge_SizeChanged(sender As Object, e As System.EventArgs) Handles MyBase.SizeChanged
        Dim largest_sub_resize As Integer = sub_resize
        If MyLinearGauge.LinearScales(0).Orientation = Orientation.Vertical Then
            If MyLinearGauge.Size.Height < 150 Then
                sub_resize = 6
            ElseIf MyLinearGauge.Size.Height < 175 Then
                sub_resize = 7
            ElseIf MyLinearGauge.Size.Height < 200 Then
                sub_resize = 8
            ElseIf MyLinearGauge.Size.Height < 250 Then
                sub_resize = 9
            ElseIf MyLinearGauge.Size.Height < 300 Then
                sub_resize = 10
            ElseIf MyLinearGauge.Size.Height < 350 Then
                sub_resize = 11
            Else
                sub_resize = 12
            End If
        Else
            If MyLinearGauge.Size.Width <= 150 Then
                sub_resize = 8
            ElseIf MyLinearGauge.Size.Width <= 200 Then
                sub_resize = 10
            ElseIf MyLinearGauge.Size.Width <= 250 Then
                sub_resize = 11
            ElseIf MyLinearGauge.Size.Width <= 300 Then
                sub_resize = 12
            ElseIf MyLinearGauge.Size.Width <= 350 Then
                sub_resize = 13
            ElseIf MyLinearGauge.Size.Width <= 400 Then
                sub_resize = 14
            Else
                sub_resize = 14
            End If

        End If

        If largest_sub_resize <> sub_resize Then
            CType(MyLinearGauge.GaugeItems("MyValue"), GaugeText).Font = New System.Drawing.Font(CType(MyLinearGauge.GaugeItems("MyValue"), GaugeText).Font.FontFamily, CSng(sub_resize))
            DataLabel.Font = New System.Drawing.Font(DataLabel.Font.FontFamily, CSng(sub_resize))
        End If

    End Sub
    ''' <summary>
    ''' Acts only while user change is allowed. Codes 107 and 187 step up, 109 and 189 step down,
    ''' and Shift gives the larger step.
    ''' </summary>
    Public Sub Processkey(keyvalue As Integer) Implements ControlTypes.IGaugeControl.Processkey
        If MyLinearGauge.GetPointer("MyChangePointer").AllowUserChange = True Then
            Select Case keyvalue
                Case 107, 187
                    Incrementa(My.Computer.Keyboard.ShiftKeyDown)
                Case 109, 189
                    Decrementa(My.Computer.Keyboard.ShiftKeyDown)
            End Select
        End If
    End Sub
End Class
End Namespace
