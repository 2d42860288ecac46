' Activates a calibration window through CalibrationWindowLoader when the control is clicked,
' pressed or focused, and passes keyboard input on as KeyDownPre and KeyUpPre events. Key downs
' are raised from ProcessCmdKey, with modifiers read from the live keyboard state. Key ups are
' raised from ProcessKeyPreview, which also tracks Ctrl and Shift in lctrl and lshift.
Namespace MelriZa
Public Class ScreenContent

    ''' <summary>
    ''' Set once in the constructor, then passed to ActivateWindow and returned by GetwindowIndex.
    ''' </summary>
    Private IdWindow As Short

    Public Event KeyDownPre(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event KeyUpPre(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Event KeyTab()

    ''' <summary>
    ''' Recomputed for every previewed key message, and used to decide whether ProcessKeyPreview
    ''' reports the message as handled.
    ''' </summary>
    Private lctrl As Boolean
    Private lshift As Boolean


    Private Sub ScreenContent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        Global.ControlConfiguration.CalibrationWindowLoader.ActivateWindow(IdWindow)
    End Sub

    Private Sub ScreenContent_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Global.ControlConfiguration.CalibrationWindowLoader.ActivateWindow(IdWindow)
    End Sub

    Private Sub ScreenContent_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        Global.ControlConfiguration.CalibrationWindowLoader.ActivateWindow(IdWindow)
    End Sub

    Private Sub ScreenContent_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub ScreenContent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub


    Public Sub New(ByVal in_windowindex As Short)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        IdWindow = in_windowindex

        ' The scroll bar is visible but starts out disabled.
        VScrollBarO.Enabled = False
        VScrollBarO.Visible = True

        lctrl = False
        lshift = False
    End Sub


    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Builds the key from the message's raw key code and adds each modifier that is held. For
        ' example, Ctrl+S gives Keys.S Or Keys.Control.
        Dim key = CType(msg.WParam.ToInt32(), System.Windows.Forms.Keys)
        If My.Computer.Keyboard.CtrlKeyDown Then key = key Or System.Windows.Forms.Keys.Control
        If My.Computer.Keyboard.ShiftKeyDown Then key = key Or System.Windows.Forms.Keys.Shift
        If My.Computer.Keyboard.AltKeyDown Then key = key Or System.Windows.Forms.Keys.Alt


        Dim kArgs = New KeyEventArgs(key)
        RaiseEvent KeyDownPre(Me, kArgs)

    End Function


    Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
        Dim processed As Boolean = False

        Const WM_KEYDOWN = &H100
        Const WM_KEYUP = &H101

        ' ModifierKeys sets the starting state; the checks below cover the Ctrl or Shift key
        ' itself.
        lctrl = (ModifierKeys And Keys.Control) = Keys.Control
        lshift = (ModifierKeys And Keys.Shift) = Keys.Shift

        Select Case m.Msg
            Case WM_KEYDOWN

                If m.WParam.ToInt32() = Keys.ControlKey Then lctrl = True
                If m.WParam.ToInt32() = Keys.ShiftKey Then lshift = True

                ' KeyDownPre for this key down, with its modifiers, was already raised by
                ' ProcessCmdKey, which also sees the keys that dialog processing (Tab) consumes.
                processed = True
                Exit Select

            Case WM_KEYUP

                Dim key As Integer
                ' A key up of A with Shift held gives Keys.A Or Keys.Shift. The checks below add
                ' the same Shift (&H10000) and Control (&H20000) bits from the tracked flags.
                key = m.WParam.ToInt32() Or ModifierKeys

                ' Releasing the modifier key itself clears its flag, so that key up can be
                ' reported as handled.
                If m.WParam.ToInt32() = Keys.ControlKey Then lctrl = False
                If m.WParam.ToInt32() = Keys.ShiftKey Then lshift = False

                If lshift Then
                    key = key Or &H10000
                End If
                If lctrl Then
                    key = key Or &H20000
                End If


                Dim kArgs = New KeyEventArgs(key)
                RaiseEvent KeyUpPre(Me, kArgs)
                processed = True
                Exit Select
        End Select

        ' Any message that is neither a key down nor a key up goes to the base class handling.
        If processed = False Then processed = MyBase.ProcessKeyPreview(m)

        ' A message counts as handled only while neither Ctrl nor Shift is tracked as held;
        ' otherwise False is returned.
        Return processed And (lctrl = False) And (lshift = False)

    End Function


    Public Function GetwindowIndex() As Short
        GetwindowIndex = IdWindow
    End Function


End Class
End Namespace
