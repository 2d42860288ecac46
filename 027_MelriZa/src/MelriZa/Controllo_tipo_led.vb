' A Windows Forms user control that fills the IDisplayControl contract with a title and a LED
' child control. Callers give positions and sizes in unscaled units, and each setter multiplies
' them by the size ratio before writing pixels. Each coordinate keeps a cached scaled value next
' to the live pixel value, and the getter passes both to CalibrationWindowLoader.SelectSecond
' before dividing by the ratio. Mouse wheel deltas from all three surfaces go into shared
' DisplayState. The ratio has to be set before any setter runs.
Imports GallaNor
Imports ControlConfiguration
Imports Dialogs
Imports AppState


Namespace MelriZa
Public Class Controllo_tipo_led

    Implements IDisplayControl

    ''' <summary>
    ''' The ratio is stored before anything else so that later setters scale by it. The key is kept
    ''' only for the read-only CtrlWinKey.
    ''' </summary>
    Sub New(ByVal IN_ctrlWinKey As String, ByVal IN_sizeratio As Single)

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        Me.SizeRatio = IN_sizeratio
        LB_CtrlWinKey = IN_ctrlWinKey

        'inizializzo visibile a false così da poter forzare il refresh iniziale
        Me.Visible = False

    End Sub

#Region "Size Ratio"

    ''' <summary>
    ''' This is the divisor in every getter and the multiplier in every setter. Changing it later
    ''' does not move or resize anything already placed. A zero ratio makes the getters divide by
    ''' zero, which gives an infinite or NaN Single.
    ''' </summary>
    Private sbe_size_ratio_factor As Single

    Public Property SizeRatio() As Single Implements IDisplayControl.SizeRatio
        Get
            Return sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)
            sbe_size_ratio_factor = value
        End Set
    End Property

#End Region

#Region "Borders & Dimensions"

    Private LB_CtrlWinKey As String

    Public ReadOnly Property CtrlWinKey() As String
        Get
            Return LB_CtrlWinKey
        End Get
    End Property

    ''' <summary>
    ''' The cache starts at -1 and holds value times ratio, not rounded, once ControlLeft has been
    ''' set. The other ConvertFactor fields follow the same pattern for their own coordinate.
    ''' </summary>
    Private LeftConvertFactor As Single = -1

    ''' <summary>
    ''' With a ratio of 1.5, setting 100 stores 150 and moves Left to 150. The getter then divides
    ''' SelectSecond(150, 150) by 1.5 and returns 100.
    ''' </summary>
    Public Property ControlLeft() As Single Implements IDisplayControl.ControlLeft
        Get
            Return CalibrationWindowLoader.SelectSecond(LeftConvertFactor, Me.Left) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            LeftConvertFactor = value * sbe_size_ratio_factor

            ' Writing only on change avoids needless moves of the control. CInt rounds half to
            ' even: 5 at a ratio of 0.5 gives 2.5, so Left becomes 2 while the cache keeps 2.5.
            If Me.Left <> CInt(value * sbe_size_ratio_factor) Then Me.Left = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private TopConvertFactor As Single = -1

    Public Property ControlTop() As Single Implements IDisplayControl.ControlTop
        Get
            Return CalibrationWindowLoader.SelectSecond(TopConvertFactor, Me.Top) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            TopConvertFactor = value * sbe_size_ratio_factor

            If Me.Top <> CInt(value * sbe_size_ratio_factor) Then Me.Top = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private WidthConvertFactor As Single = -1

    Public Property ControlWidth() As Single Implements IDisplayControl.ControlWidth
        Get
            Return CalibrationWindowLoader.SelectSecond(WidthConvertFactor, Me.Width) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            WidthConvertFactor = value * sbe_size_ratio_factor

            If Me.Width <> CInt(value * sbe_size_ratio_factor) Then Me.Width = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private HeigtConvertFactor As Single = -1

    Public Property ControlHeight() As Single Implements IDisplayControl.ControlHeight
        Get
            Return CalibrationWindowLoader.SelectSecond(HeigtConvertFactor, Me.Height) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            HeigtConvertFactor = value * sbe_size_ratio_factor

            If Me.Height <> CInt(value * sbe_size_ratio_factor) Then Me.Height = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property


#End Region

#Region "MyTitle"

    Private MyTitleWidthConvertFactor As Single = -1

    ''' <summary>
    ''' The title coordinates use the same scaled cache scheme as the control's own bounds, but they
    ''' apply to the MyTitle child.
    ''' </summary>
    Public Property MyTitleWidth() As Single
        Get
            Return CalibrationWindowLoader.SelectSecond(MyTitleWidthConvertFactor, MyTitle.Width) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            MyTitleWidthConvertFactor = value * sbe_size_ratio_factor

            If MyTitle.Width <> CInt(value * sbe_size_ratio_factor) Then MyTitle.Width = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private MyTitleLeftConvertFactor As Single = -1

    Public Property MyTitleLeft() As Single
        Get
            Return CalibrationWindowLoader.SelectSecond(MyTitleLeftConvertFactor, MyTitle.Left) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            MyTitleLeftConvertFactor = value * sbe_size_ratio_factor

            If MyTitle.Left <> CInt(value * sbe_size_ratio_factor) Then MyTitle.Left = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private MyTitleTopConvertFactor As Single = -1

    Public Property MyTitleTop() As Single
        Get
            Return CalibrationWindowLoader.SelectSecond(MyTitleTopConvertFactor, MyTitle.Top) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            MyTitleTopConvertFactor = value * sbe_size_ratio_factor

            If MyTitle.Top <> CInt(value * sbe_size_ratio_factor) Then MyTitle.Top = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private MyTitleHeightConvertFactor As Single = -1

    Public Property MyTitleHeight() As Single
        Get
            Return CalibrationWindowLoader.SelectSecond(MyTitleHeightConvertFactor, MyTitle.Height) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            MyTitleHeightConvertFactor = value * sbe_size_ratio_factor

            If MyTitle.Height <> CInt(value * sbe_size_ratio_factor) Then MyTitle.Height = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    ''' <summary>
    ''' ScaleFont is called with the ratio first. After that, the title font is replaced with a
    ''' FontCopy of the parameter only when FontsEqual reports a difference.
    ''' </summary>
    Public Sub MyTitleFont(ByVal FontParam As Font)

        CommonHelpers.ScaleFont(FontParam, sbe_size_ratio_factor)

        If Not CommonHelpers.FontsEqual(MyTitle.Font, FontParam) Then MyTitle.Font = FontModule.FontCopy(FontParam)

    End Sub

#End Region

#Region "MyLed"
    Private MyLedLeftConvertFactor As Single = -1

    Public Property MyLedLeft() As Single
        Get
            Return CalibrationWindowLoader.SelectSecond(MyLedLeftConvertFactor, MyLed.Left) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            MyLedLeftConvertFactor = value * sbe_size_ratio_factor

            If MyLed.Left <> CInt(value * sbe_size_ratio_factor) Then MyLed.Left = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    Private MyLedTopConvertFactor As Single = -1

    Public Property MyLedTop() As Single
        Get
            Return CalibrationWindowLoader.SelectSecond(MyLedTopConvertFactor, MyLed.Top) / sbe_size_ratio_factor
        End Get
        Set(ByVal value As Single)

            MyLedTopConvertFactor = value * sbe_size_ratio_factor

            If MyLed.Top <> CInt(value * sbe_size_ratio_factor) Then MyLed.Top = CInt(value * sbe_size_ratio_factor)

        End Set
    End Property

    ''' <summary>
    ''' Unlike the coordinates, the size has no cache, so a round trip can drift. At a ratio of 1.5,
    ''' a width of 3 becomes 4.5, which rounds to 4 pixels, and reading it back gives CInt(4 / 1.5)
    ''' = 3.
    ''' </summary>
    Public Property MyLedSize() As System.Drawing.Size

        Get
            Dim miacSize As System.Drawing.Size
            miacSize.Width = CInt(MyLed.Width / sbe_size_ratio_factor)
            miacSize.Height = CInt(MyLed.Height / sbe_size_ratio_factor)
            Return miacSize
        End Get

        Set(ByVal value As System.Drawing.Size)

            If MyLed.Width <> CInt(value.Width * sbe_size_ratio_factor) Then MyLed.Width = CInt(value.Width * sbe_size_ratio_factor)
            If MyLed.Height <> CInt(value.Height * sbe_size_ratio_factor) Then MyLed.Height = CInt(value.Height * sbe_size_ratio_factor)

        End Set

    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' When the title gets focus, its caret is hidden by passing the title's window handle,
    ''' converted to an integer, to DisplayState.
    ''' </summary>
    Private Sub MyTitle_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTitle.GotFocus

        DisplayState.HideCaret(CInt(CType(sender, Control).Handle))

    End Sub

    ''' <summary>
    ''' The LED, the title and the control itself all write the raw wheel delta to the same shared
    ''' field. The last event wins, and nothing here resets the field.
    ''' </summary>
    Private Sub MyLed_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyLed.MouseWheel

        DisplayState.DLLMouseWheelDelta = e.Delta

    End Sub

    Private Sub MyTitle_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyTitle.MouseWheel

        DisplayState.DLLMouseWheelDelta = e.Delta

    End Sub

    Private Sub Controllo_tipo_led_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel

        DisplayState.DLLMouseWheelDelta = e.Delta

    End Sub

#End Region

    Public coloreled_interno As Int16


End Class
End Namespace
