' Normalises the logging form's inputs. A timing text box is snapped to a step grid, trigger
' spinners update _logSettings as they change, and a custom-extension box is filtered. Resizing
' caps the form at its screen's height and shows the scrollbar only while the height is below
' _elapsedCount. Both resizing and scrolling reposition MainLayout through MoveMainLayout.
Imports LandaVik.StringModule

Namespace MelriZa
Partial Public Class FrmLog
    Inherits Form

    Public Sub ControlloIntervallo(ByVal controllo As TextBox)
        Dim lValoreTB As String
        lValoreTB = controllo.Text
        Dim j As Double
        Dim bErr As Boolean = False
        ' The text is read in thousandths, the unit of the SetFastPollInterval step, and any value
        ' below one step is raised to it.
        j = ValVirgoleDouble(lValoreTB, bErr) * 1000
        If j < BitSequenceConversion.BitSequenceHelper.SetFastPollInterval() Then
            j = BitSequenceConversion.BitSequenceHelper.SetFastPollInterval()
        End If
        ' CInt rounds to the nearest whole number of steps, with halves going to even. With a step
        ' of 50, 0.123 gives 123, 2.46 becomes 2, and 100 becomes 0.1 before formatting.
        j = CInt(j / BitSequenceConversion.BitSequenceHelper.SetFastPollInterval()) * BitSequenceConversion.BitSequenceHelper.SetFastPollInterval()
        controllo.Text = NUM_to_STRINGA_decimali_significativi(j / 1000, 3, ".")

    End Sub

    Private Sub OnAlternativeIntervalAfterChanged(sender As Object, e As EventArgs) Handles TAfterAlternativeInterval.ValueChanged
        _logSettings.triggerModeLoggingAlternativeInterval_sAfter = CDbl(TAfterAlternativeInterval.Value)
    End Sub

    Private Sub OnTriggerAfterChanged(sender As Object, e As EventArgs) Handles TAfter.ValueChanged
        _logSettings.triggerModeLogging_sAfter = CDbl(TAfter.Value)
    End Sub

    Private Sub OnTriggerBeforeChanged(sender As Object, e As EventArgs) Handles TBefore.ValueChanged
        _logSettings.triggerModeLogging_sBefore = CDbl(TBefore.Value)
    End Sub


    Private Sub OnCustomTextKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MDFCustomExtension.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' This is the same filter as on Leave, so pressing Enter cleans the text without
            ' leaving the box.
            MDFCustomExtension.Text = MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", "")
        End If
    End Sub

    Private Sub OnCustomTextChanged(sender As Object, e As EventArgs) Handles MDFCustomExtension.Leave
        MDFCustomExtension.Text = MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", "")
    End Sub

    Private Sub OnFormResize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If Me.Height > Screen.FromControl(Me).Bounds.Height Then
            Me.Height = Screen.FromControl(Me).Bounds.Height
        End If
        VScrollBarAdv1.Visible = Me.Height < _elapsedCount
        If Not Me.Height < _elapsedCount Then
            VScrollBarAdv1.Value = 0
            MainLayout.Top = 3
        End If
        MoveMainLayout()
    End Sub

    Sub MoveMainLayout()
        ' There are only two positions: top at 3 for value 0, otherwise bottom-aligned 50 pixels
        ' above the form's lower edge, whatever the scroll value.
        If VScrollBarAdv1.Value = 0 Then
            MainLayout.Top = 3
        Else
            MainLayout.Top = Me.Height - MainLayout.Height - 50
        End If
    End Sub

    Private Sub OnScrollValueChanged(sender As Object, e As System.EventArgs) Handles VScrollBarAdv1.ValueChanged
        MoveMainLayout()
    End Sub

End Class
End Namespace
