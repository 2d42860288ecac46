' A WinForms user control that shows up to three text parts (a title, a read-only value box and an
' auxiliary text), with their geometry given in logical units scaled by SizeRatio. The cached
' geometry properties multiply the logical value by SizeRatio, keep that scaled figure in a field,
' and write the rounded integer to the control only when it differs. Their getters pass the cached
' field and the live pixel value to CalibrationWindowLoader.SelectSecond and divide the result by
' SizeRatio. Focus and double-click handlers hide the caret and move the selection to the end of
' the text. Wheel events from the control and each part only record their delta in the shared
' AppState.DisplayState.
Imports GallaNor

Namespace MelriZa
Public Class Controllo_tipo_misura
    Implements IDisplayControl

    Public Sub New(ByVal IN_ctrlWinKey As String, ByVal IN_SizeRatio As Single)

        InitializeComponent()

        ' SizeRatio is assigned first because the value box below is built with it, and every
        ' scaled member divides or multiplies by it.
        Me.SizeRatio = IN_SizeRatio
        Me.m_CtrlWinKey = IN_ctrlWinKey
        ' The value box is created here with the current ratio and added to Controls, so it is
        ' hosted inside this control like the other parts.
        Me.MyValue = New Controllo_tipo_TextBox(Me.SizeRatio)
        Me.Controls.Add(MyValue)

        Me.MyValue.Anchor = AnchorStyles.None
        CType(Me.MyValue, System.Windows.Forms.TextBoxBase).BackColor = System.Drawing.Color.White
        Me.MyValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MyValue.Cursor = System.Windows.Forms.Cursors.Default
        ' Location and size here are raw pixels, not multiplied by SizeRatio; only MyValueWidth
        ' later rescales the width.
        Me.MyValue.Location = New System.Drawing.Point(18, -1)
        Me.MyValue.Margin = New System.Windows.Forms.Padding(0)
        ' A multiline TextBox does not force its height to fit its font, so the 20-pixel height
        ' set below holds; WordWrap False keeps the value on one line.
        CType(Me.MyValue, System.Windows.Forms.TextBox).Multiline = True
        Me.MyValue.Name = "MyValue"
        Me.MyValue.ReadOnly = True
        Me.MyValue.ShortcutsEnabled = False
        Me.MyValue.Size = New System.Drawing.Size(138, 20)
        Me.MyValue.TabIndex = 14
        Me.MyValue.TabStop = False
        Me.MyValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        ' The value box starts hidden and is shown only through MyValueVisible.
        Me.MyValue.Visible = False
        Me.MyValue.WordWrap = False

        ' Both public bytes start at 255, the largest Byte value.
        Comandi_image_type = 255
        comando_image_index = 255

        ' The whole control starts hidden until a caller makes it visible.
        Me.Visible = False

    End Sub

    Public Property SizeRatio() As Single Implements IDisplayControl.SizeRatio

    ''' <summary>
    ''' TextBox.Select clamps a length that runs past the end, so Select(len, len) leaves an empty
    ''' selection with the caret after the last character; for "12.5 " it is Select(5, 5).
    ''' </summary>
    Private Sub MyTitle_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTitle.Enter
        Dim PosChar As Integer
        PosChar = MyTitle.Text.Length
        MyTitle.Select(PosChar, PosChar)
    End Sub
    ''' <summary>
    ''' A double-click normally selects a word; resetting to the end right after undoes that
    ''' highlight.
    ''' </summary>
    Private Sub MyTitle_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTitle.DoubleClick
        Dim PosChar As Integer
        PosChar = MyTitle.Text.Length
        MyTitle.Select(PosChar, PosChar)
    End Sub

    Private Sub MyValue_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyValue.Enter
        Dim PosChar As Integer
        PosChar = MyValue.Text.Length
        MyValue.Select(PosChar, PosChar)
    End Sub
    Private Sub MyValue_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyValue.DoubleClick
        Dim PosChar As Integer
        PosChar = MyValue.Text.Length
        MyValue.Select(PosChar, PosChar)
    End Sub

    Private Sub MyAuxiliaryText_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyAuxiliaryText.Enter
        Dim PosChar As Integer
        PosChar = MyAuxiliaryText.Text.Length
        MyAuxiliaryText.Select(PosChar, PosChar)
    End Sub
    Private Sub MyAuxiliaryText_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyAuxiliaryText.DoubleClick
        Dim PosChar As Integer
        PosChar = MyAuxiliaryText.Text.Length
        MyAuxiliaryText.Select(PosChar, PosChar)
    End Sub

    ''' <summary>
    ''' Holds the value text without the trailing space that MyValue displays.
    ''' </summary>
    Dim m_MyValueText As String
    Dim m_CtrlWinKey As String
    Public comando_image_index As Byte
    Public Comandi_image_type As Byte

    Public Property MyValueText() As String
        Get
            MyValueText = m_MyValueText
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the unpadded cached text, so setting the same value again does
            ' not rewrite the box; VB string "=" treats an unset (Nothing) field as equal to "",
            ' so a first empty value is not written either.
            If Not m_MyValueText = Value Then
                m_MyValueText = Value
                ' For "3.20" the box shows "3.20 ", leaving one blank character at the right edge
                ' of the right-aligned text.
                MyValue.Text = Value & " "
            End If
        End Set
    End Property

    Public CommandIndex As Integer = 3

    ''' <summary>
    ''' These hold the last requested geometry in scaled pixels, before integer rounding, and stay
    ''' -1 until the matching setter runs.
    ''' </summary>
    Dim m_ControlLeft As Single = -1
    Dim m_ControlTop As Single = -1
    Dim m_ControlWidth As Single = -1
    Dim m_ControlHeight As Single = -1

    Public Property ControlLeft() As Single Implements IDisplayControl.ControlLeft
        Get
            ' With SizeRatio 1.5, setting 7 stores 10.5 but places the control at CInt(10.5) = 10
            ' (banker's rounding), so this getter returns 7 or about 6.67 depending on which value
            ' SelectSecond yields.
            ControlLeft = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlLeft, Me.Left) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlLeft = Value * SizeRatio
            ' The assignment is skipped when the rounded pixel value is already in place, so an
            ' unchanged value causes no move.
            If Not Me.Left = CInt(Value * SizeRatio) Then Me.Left = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property ControlTop() As Single Implements IDisplayControl.ControlTop
        Get
            ControlTop = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlTop, Me.Top) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlTop = Value * SizeRatio
            If Not Me.Top = CInt(Value * SizeRatio) Then Me.Top = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property ControlWidth() As Single Implements IDisplayControl.ControlWidth
        Get
            ControlWidth = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlWidth, Me.Width) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlWidth = Value * SizeRatio
            If Not Me.Width = CInt(Value * SizeRatio) Then Me.Width = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property ControlHeight() As Single Implements IDisplayControl.ControlHeight
        Get
            ControlHeight = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlHeight, Me.Height) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlHeight = Value * SizeRatio
            If Not Me.Height = CInt(Value * SizeRatio) Then Me.Height = CInt(Value * SizeRatio)
        End Set
    End Property

    Private Sub MyAuxiliaryText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyAuxiliaryText.GotFocus
        ' Every part is read-only display text, so each one hides its caret as soon as it takes
        ' focus.
        AppState.DisplayState.HideCaret(CInt(CType(sender, Control).Handle))
    End Sub

    Private Sub MyValue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyValue.GotFocus
        AppState.DisplayState.HideCaret(CInt(CType(sender, Control).Handle))
    End Sub

    Private Sub MyTitle_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTitle.GotFocus
        AppState.DisplayState.HideCaret(CInt(CType(sender, Control).Handle))
    End Sub

    ''' <summary>
    ''' The wheel delta is only stored in shared state; nothing in this control scrolls or changes a
    ''' value in response.
    ''' </summary>
    Private Sub Rip_srv_by_mouse_wheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyAuxiliaryText.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub
    Private Sub Rip_srv_by_mouse_wheel_value(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyValue.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub
    Private Sub Rip_srv_by_mouse_wheel_text(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyTitle.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub
    ''' <summary>
    ''' The control itself records the delta too, so the delta is stored whether the pointer is over
    ''' a part or over the control's own surface.
    ''' </summary>
    Private Sub MyMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub

    ''' <summary>
    ''' Visibility and text setters write only on change, the same pattern the geometry setters use.
    ''' </summary>
    Public Sub MyTitleVisible(ByVal VisibleParam As Boolean)
        If Not MyTitle.Visible = VisibleParam Then MyTitle.Visible = VisibleParam
    End Sub

    Public Sub MyTitleText(ByVal TextParam As String)
        If Not MyTitle.Text = TextParam Then MyTitle.Text = TextParam
    End Sub

    ''' <summary>
    ''' Same cached scaled-pixel scheme as the control geometry, applied to the title part.
    ''' </summary>
    Dim m_MyTitleWidth As Single = -1
    Dim m_MyTitleHeight As Single = -1
    Dim m_MyTitleTop As Single = -1
    Dim m_MyTitleLeft As Single = -1

    Public Property MyTitleWidth() As Single
        Get
            MyTitleWidth = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_MyTitleWidth, MyTitle.Width) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_MyTitleWidth = Value * SizeRatio
            If Not MyTitle.Width = CInt(Value * SizeRatio) Then MyTitle.Width = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property MyTitleHeight() As Single
        Get
            MyTitleHeight = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_MyTitleHeight, MyTitle.Height) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_MyTitleHeight = Value * SizeRatio
            If Not MyTitle.Height = CInt(Value * SizeRatio) Then MyTitle.Height = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property MyTitleTop() As Single
        Get
            MyTitleTop = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_MyTitleTop, MyTitle.Top) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_MyTitleTop = Value * SizeRatio
            If Not MyTitle.Top = CInt(Value * SizeRatio) Then MyTitle.Top = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property MyTitleLeft() As Single
        Get
            MyTitleLeft = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_MyTitleLeft, MyTitle.Left) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_MyTitleLeft = Value * SizeRatio
            If Not MyTitle.Left = CInt(Value * SizeRatio) Then MyTitle.Left = CInt(Value * SizeRatio)
        End Set
    End Property

    ''' <summary>
    ''' Set once in the constructor; nothing in this control changes it afterwards.
    ''' </summary>
    Public ReadOnly Property CtrlWinKey() As String
        Get
            Return m_CtrlWinKey
        End Get
    End Property

    ''' <summary>
    ''' The font goes through ScaleFont with SizeRatio before the comparison, and the title receives
    ''' a FontCopy rather than the caller's object, only when FontsEqual reports a difference.
    ''' </summary>
    Public Sub MyTitleFont(ByVal FontParam As Font)
        Call Dialogs.CommonHelpers.ScaleFont(FontParam, SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(MyTitle.Font, FontParam) Then MyTitle.Font = FontCopy(FontParam)
    End Sub

    Public Sub MyValueVisible(ByVal VisibleParam As Boolean)
        If Not MyValue.Visible = VisibleParam Then MyValue.Visible = VisibleParam
    End Sub

    Dim m_MyValueWidth As Single = -1

    ''' <summary>
    ''' Only the value box's width is adjustable here; its height and position stay as the
    ''' constructor set them.
    ''' </summary>
    Public Property MyValueWidth() As Single
        Get
            MyValueWidth = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_MyValueWidth, MyValue.Width) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_MyValueWidth = Value * SizeRatio
            If Not MyValue.Width = CInt(Value * SizeRatio) Then MyValue.Width = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Sub MyValueFont(ByVal FontParam As Font)
        Call Dialogs.CommonHelpers.ScaleFont(FontParam, SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(MyValue.Font, FontParam) Then MyValue.Font = FontCopy(FontParam)
    End Sub

    Public Sub MyAuxiliaryTextVisible(ByVal VisibleParam As Boolean)
        If Not MyAuxiliaryText.Visible = VisibleParam Then MyAuxiliaryText.Visible = VisibleParam
    End Sub

    Public Sub MyAuxiliaryTextText(ByVal TextParam As String)
        If Not MyAuxiliaryText.Text = TextParam Then MyAuxiliaryText.Text = TextParam
    End Sub

    Dim m_MyAuxiliaryTextWidth As Single = -1

    Public Property MyAuxiliaryTextWidth() As Single
        Get
            MyAuxiliaryTextWidth = ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_MyAuxiliaryTextWidth, MyAuxiliaryText.Width) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_MyAuxiliaryTextWidth = Value * SizeRatio
            If Not MyAuxiliaryText.Width = CInt(Value * SizeRatio) Then MyAuxiliaryText.Width = CInt(Value * SizeRatio)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the width property, the auxiliary text's height, top and left are write-only methods
    ''' with no cached field: they scale and round the same way, and nothing can read them back in
    ''' logical units.
    ''' </summary>
    Public Sub MyAuxiliaryTextHeight(ByVal HeightParam As Single)
        If Not MyAuxiliaryText.Height = CInt(HeightParam * SizeRatio) Then MyAuxiliaryText.Height = CInt(HeightParam * SizeRatio)
    End Sub

    Public Sub MyAuxiliaryTextTop(ByVal TopParam As Single)
        If Not MyAuxiliaryText.Top = CInt(TopParam * SizeRatio) Then MyAuxiliaryText.Top = CInt(TopParam * SizeRatio)
    End Sub

    Public Sub MyAuxiliaryTextLeft(ByVal LeftParam As Single)
        If Not MyAuxiliaryText.Left = CInt(LeftParam * SizeRatio) Then MyAuxiliaryText.Left = CInt(LeftParam * SizeRatio)
    End Sub

    ''' <summary>
    ''' Same scale, compare and copy sequence as MyTitleFont, applied to the auxiliary text.
    ''' </summary>
    Public Sub MyAuxiliaryTextFont(ByVal FontParam As Font)
        Call Dialogs.CommonHelpers.ScaleFont(FontParam, SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(MyAuxiliaryText.Font, FontParam) Then MyAuxiliaryText.Font = FontCopy(FontParam)
    End Sub

End Class
End Namespace
