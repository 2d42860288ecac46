' Dialog for choosing a sampling mode (disabled, custom speed or max speed) and a refresh time.
' The constructor seeds the fields through SetMyTime, which also sets the radio buttons and the
' time input. The control handlers keep MyTime and MySamplingType in step with what the user
' changes. OK raises NewTime with both values, while Cancel and Escape close without raising it.
Namespace MelriZa
Public Class frmSetRefreshInterval
    Public Event NewTime(ByVal MySamplingType_Out As LandaVik.LorneNex.SamplingTypes, ByVal MyTime_Out As Double)

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        RaiseEvent NewTime(MySamplingType, MyTime)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmSetRefreshInterval_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Loads the localized texts for this form; KeyPreview lets the form's KeyDown handler see
        ' Escape even when a child control has focus.
        IxneLor.FormAndControlModule.Carico_lingua_form(Global.App.Devices.MdiController.LanguageDataSet, Global.AppState.DisplayState.TitleText, Me, Me.Name, False)
        Me.KeyPreview = True
    End Sub

    Private Sub frmSetRefreshInterval_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = e.KeyCode
        Dim Modifier As Integer = e.KeyData \ &H10000
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                uscita_SetCalibrationArrayRefreshInterval()
        End Select
    End Sub

    Public Sub uscita_SetCalibrationArrayRefreshInterval()
        Me.Close()
    End Sub


    Public Sub SetMyTime(ByVal MySamplingType_in As LandaVik.LorneNex.SamplingTypes, ByVal MyTime_in As Double)
        MySamplingType = MySamplingType_in
        MyTime = MyTime_in

        ' Clamps to the input's bounds before assigning, so Value never leaves the control's
        ' range; with bounds 1..100, an input of 250 becomes 100.
        If MyTime < TimeInput.MinValue Then
            MyTime = TimeInput.MinValue
        ElseIf MyTime > TimeInput.MaxValue Then
            MyTime = TimeInput.MaxValue
        End If

        ' Setting Value raises TimeInput_ValueChanged, which writes MyTime back from the control.
        TimeInput.Value = MyTime


        ' Checking a radio button also fires its CheckedChanged handler, which sets the same type
        ' and enabled state again; the time is editable only for customspeed.
        Select Case MySamplingType
            Case LandaVik.LorneNex.SamplingTypes.disabled
                disabled.Checked = True
                TimeInput.Enabled = False
            Case LandaVik.LorneNex.SamplingTypes.customspeed
                customspeed.Checked = True
                TimeInput.Enabled = True
            Case LandaVik.LorneNex.SamplingTypes.maxspeed
                maxspeed.Checked = True
                TimeInput.Enabled = False
        End Select
    End Sub

    Public Sub New(ByVal MySamplingType_in As LandaVik.LorneNex.SamplingTypes, ByVal myTime_in As Double)
        InitializeComponent()
        SetMyTime(MySamplingType_in, myTime_in)
    End Sub

    ''' <summary>
    ''' Current selection, sent by OK_Button_Click through NewTime.
    ''' </summary>
    Private MyTime As Double
    Private MySamplingType As LandaVik.LorneNex.SamplingTypes

    Private Sub TimeInput_ValueChanged(sender As Object, e As EventArgs) Handles TimeInput.ValueChanged
        MyTime = Val(TimeInput.Value)
    End Sub

    Private Sub maxspeed_CheckedChanged(sender As Object, e As EventArgs) Handles maxspeed.CheckedChanged
        MySamplingType = LandaVik.LorneNex.SamplingTypes.maxspeed
        TimeInput.Enabled = False
    End Sub

    Private Sub customspeed_CheckedChanged(sender As Object, e As EventArgs) Handles customspeed.CheckedChanged
        MySamplingType = LandaVik.LorneNex.SamplingTypes.customspeed
        TimeInput.Enabled = True
    End Sub

    Private Sub disabled_CheckedChanged(sender As Object, e As EventArgs) Handles disabled.CheckedChanged
        MySamplingType = LandaVik.LorneNex.SamplingTypes.disabled
        TimeInput.Enabled = False
    End Sub

End Class
End Namespace
