' A dialog that shows a word of up to 29 bits as checkboxes X00 to X28 and as eight hex digits,
' with the caller's value split into a low 11-bit part and a high 18-bit part. The constructor
' loads both parts into the boxes, and toggling any of X11 to X28 rebuilds the high part and
' refreshes the hex display. OK recomputes the high part before closing, and the caller reads it
' with Get_b18. A timer polls a shared close-request flag, is restarted on power resume, and is
' stopped on closing.
Namespace IxdeLio
Public Class FrmBits


    Sub New(ByVal b18 As Int32, ByVal b11 As Int32)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Call DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)
        Call IxneLor.FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmBits", True)

        ' Raised while boxes are filled so that CheckedChanged does not recompute msb18Bits from a
        ' half-loaded set of boxes.
        dbQUANDO_CARICO = True

        msb18Bits = b18
        lsb11Bits = b11


        X00.Checked = (lsb11Bits And 1) > 0
        X01.Checked = (lsb11Bits And 2) > 0
        X02.Checked = (lsb11Bits And 4) > 0
        X03.Checked = (lsb11Bits And 8) > 0
        X04.Checked = (lsb11Bits And 16) > 0
        X05.Checked = (lsb11Bits And 32) > 0
        X06.Checked = (lsb11Bits And 64) > 0
        X07.Checked = (lsb11Bits And 128) > 0
        X08.Checked = (lsb11Bits And 256) > 0
        X09.Checked = (lsb11Bits And 512) > 0
        X10.Checked = (lsb11Bits And 1024) > 0

        ' Shifting the high part left by 11 lines its bit 0 up with X11. For example, b18 = 5
        ' gives 10240, which sets X11 (2048) and X13 (8192).
        Dim MSB18_MOD2048 As Int32 = msb18Bits << 11

        X11.Checked = (MSB18_MOD2048 And 2048) > 0
        X12.Checked = (MSB18_MOD2048 And 4096) > 0
        X13.Checked = (MSB18_MOD2048 And 8192) > 0
        X14.Checked = (MSB18_MOD2048 And 16384) > 0
        X15.Checked = (MSB18_MOD2048 And 32768) > 0
        X16.Checked = (MSB18_MOD2048 And 65536) > 0
        X17.Checked = (MSB18_MOD2048 And 131072) > 0
        X18.Checked = (MSB18_MOD2048 And 262144) > 0
        X19.Checked = (MSB18_MOD2048 And 524288) > 0
        X20.Checked = (MSB18_MOD2048 And 1048576) > 0
        X21.Checked = (MSB18_MOD2048 And 2097152) > 0
        X22.Checked = (MSB18_MOD2048 And 4194304) > 0
        X23.Checked = (MSB18_MOD2048 And 8388608) > 0
        X24.Checked = (MSB18_MOD2048 And 16777216) > 0
        X25.Checked = (MSB18_MOD2048 And 33554432) > 0
        X26.Checked = (MSB18_MOD2048 And 67108864) > 0
        X27.Checked = (MSB18_MOD2048 And 134217728) > 0
        X28.Checked = (MSB18_MOD2048 And 268435456) > 0

        ' Runs once here because the change handler was muted during loading.
        Call CreaHex()

        dbQUANDO_CARICO = False
    End Sub


    ''' <summary>
    ''' Returns whatever msb18Bits holds at the time of the call, including edits made through the
    ''' checkboxes.
    ''' </summary>
    Public Function Get_b18() As Int32
        Return msb18Bits
    End Function


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        msb18Bits = MSB18CALC()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The timer is started only on Load, so the close-request polling begins once the form is
        ' shown.
        MainTimerAsTimersTimer.Enabled = True
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf OnPowerChange
    End Sub


    Private Sub OnPowerChange(ByVal s As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        Select Case e.Mode
            Case Microsoft.Win32.PowerModes.Resume
                ' Stopping and then starting resets the timer after the machine resumes.
                MainTimerAsTimersTimer.Stop()
                MainTimerAsTimersTimer.Start()
        End Select
    End Sub

    Private dbQUANDO_CARICO As Boolean
    Private msb18Bits As Int32
    Private lsb11Bits As Int32

    Public Sub CreaHex()
        Dim xp As Int32

        ' Rebuilds the full word from both parts. For example, msb18Bits = 5 and lsb11Bits = 3
        ' give 10240 Or 3 = 10243, which is hex 2803.
        xp = msb18Bits << 11
        Dim TotaI As Int32
        TotaI = xp Or lsb11Bits

        ' Hex$ of an Int32 yields at most eight digits, and the padding makes it exactly eight, so
        ' every Substring below stays in range ("2803" becomes "00002803").
        Dim Valore_hex As String = Hex$(TotaI).PadLeft(8, "0"c)

        'Visualizza risultato
        HEX0.Text = Valore_hex.Substring(7, 1)
        ' HEX0 holds the least significant digit, so the string is read from its right end; in the
        ' example HEX0 = "3", HEX1 = "0", HEX2 = "8" and HEX3 = "2".
        HEX1.Text = Valore_hex.Substring(6, 1)
        HEX2.Text = Valore_hex.Substring(5, 1)
        HEX3.Text = Valore_hex.Substring(4, 1)
        HEX4.Text = Valore_hex.Substring(3, 1)
        HEX5.Text = Valore_hex.Substring(2, 1)
        HEX6.Text = Valore_hex.Substring(1, 1)
        HEX7.Text = Valore_hex.Substring(0, 1)
    End Sub


    Public Function MSB18CALC() As Int32
        ' CInt(True) is -1 in VB, so Math.Abs turns each checked box into 1 and each unchecked box
        ' into 0.
        Dim Peso11 As Int32 = Math.Abs(CInt(X11.Checked))
        Dim Peso12 As Int32 = Math.Abs(CInt(X12.Checked))
        Dim Peso13 As Int32 = Math.Abs(CInt(X13.Checked))
        Dim Peso14 As Int32 = Math.Abs(CInt(X14.Checked))
        Dim Peso15 As Int32 = Math.Abs(CInt(X15.Checked))
        Dim Peso16 As Int32 = Math.Abs(CInt(X16.Checked))
        Dim Peso17 As Int32 = Math.Abs(CInt(X17.Checked))
        Dim Peso18 As Int32 = Math.Abs(CInt(X18.Checked))
        Dim Peso19 As Int32 = Math.Abs(CInt(X19.Checked))

        Dim Peso20 As Int32 = Math.Abs(CInt(X20.Checked))
        Dim Peso21 As Int32 = Math.Abs(CInt(X21.Checked))
        Dim Peso22 As Int32 = Math.Abs(CInt(X22.Checked))
        Dim Peso23 As Int32 = Math.Abs(CInt(X23.Checked))
        Dim Peso24 As Int32 = Math.Abs(CInt(X24.Checked))
        Dim Peso25 As Int32 = Math.Abs(CInt(X25.Checked))
        Dim Peso26 As Int32 = Math.Abs(CInt(X26.Checked))
        Dim Peso27 As Int32 = Math.Abs(CInt(X27.Checked))
        Dim Peso28 As Int32 = Math.Abs(CInt(X28.Checked))

        ' 2 ^ n is a Double, so each product is converted back with CInt before the Or. Only bits
        ' 11 to 28 can be set here.
        Dim Valore As Int32 = CInt(Peso11 * 2 ^ 11) Or CInt(Peso12 * 2 ^ 12) Or CInt(Peso13 * 2 ^ 13) Or CInt(Peso14 * 2 ^ 14) Or CInt(Peso15 * 2 ^ 15) Or CInt(Peso16 * 2 ^ 16) Or CInt(Peso17 * 2 ^ 17) Or CInt(Peso18 * 2 ^ 18) Or CInt(Peso19 * 2 ^ 19) Or CInt(Peso20 * 2 ^ 20) Or CInt(Peso21 * 2 ^ 21) Or CInt(Peso22 * 2 ^ 22) Or CInt(Peso23 * 2 ^ 23) Or CInt(Peso24 * 2 ^ 24) Or CInt(Peso25 * 2 ^ 25) Or CInt(Peso26 * 2 ^ 26) Or CInt(Peso27 * 2 ^ 27) Or CInt(Peso28 * 2 ^ 28)

        ' Shifting right by 11 gives an 18-bit value from 0 to 262143. For example, X11 and X13
        ' checked gives 10240 >> 11 = 5.
        Return Valore >> 11
    End Function


    ''' <summary>
    ''' Only X11 to X28 are wired here, so toggling X00 to X10 changes neither lsb11Bits nor the hex
    ''' display.
    ''' </summary>
    Private Sub All_Checked_changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles X24.CheckedChanged, X12.CheckedChanged, X28.CheckedChanged, X27.CheckedChanged, X26.CheckedChanged, X25.CheckedChanged, X23.CheckedChanged, X22.CheckedChanged, X21.CheckedChanged, X20.CheckedChanged, X19.CheckedChanged, X18.CheckedChanged, X17.CheckedChanged, X16.CheckedChanged, X15.CheckedChanged, X14.CheckedChanged, X13.CheckedChanged, X11.CheckedChanged

        If dbQUANDO_CARICO = False Then
            msb18Bits = MSB18CALC()
            CreaHex()
        End If

    End Sub


    Private Sub MainTimerAsTimersTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTimerAsTimersTimer.Tick
        Try

            ' Closes this dialog when the shared flag asks for it, and the check repeats on every
            ' tick.
            If WindowMessaging.WindowMessageStateModule._closeRequested Then
                Close()
            End If

        Catch ex As Exception
            ' Any exception is only logged, so the timer keeps ticking.
            Call GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
        End Try
    End Sub

    Private Sub FrmBits_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MainTimerAsTimersTimer.Stop()
        ' SystemEvents is static and keeps a reference to each handler, so the subscription made
        ' in Form_Load is removed here.
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf OnPowerChange
    End Sub
End Class
End Namespace
