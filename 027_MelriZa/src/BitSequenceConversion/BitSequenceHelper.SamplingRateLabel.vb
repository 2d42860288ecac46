' Shows the average sampling rate, with the current device name, in the main form's status bar
' label, and tints it by whether a device name is set.
Imports System.Windows.Forms
Imports LandaVik
Imports App.Devices

Namespace BitSequenceConversion
Partial Module BitSequenceHelper

    Public Sub UpdateSamplingRateLabel()
        Dim s1 As String
        ' This is formatted to two decimals outside the Try, so its errors are not swallowed.
        s1 = StringModule.NUM_to_STRINGA_decimali(MdiController.AverageSampleValue, 2)
        ' Any failure while updating the label is silently ignored.
        Try

            ' The device name follows " Hz" with no separator.
            MdiController.MdiForm.SBL_SAMPLINGRATE.Text = s1 & " Hz" & MdiController.CurrentDeviceName
            If MdiController.CurrentDeviceName = "" Then
                ' The colour is assigned only when it differs.
                If (MdiController.MdiForm.SBL_SAMPLINGRATE.BackColor <> Color.White) Then
                    MdiController.MdiForm.SBL_SAMPLINGRATE.BackColor = Color.White
                End If
            Else
                If (MdiController.MdiForm.SBL_SAMPLINGRATE.BackColor <> Color.Moccasin) Then
                    MdiController.MdiForm.SBL_SAMPLINGRATE.BackColor = Color.Moccasin
                End If

            End If

            MdiController.MdiForm.SBL_SAMPLINGRATE.Visible = True 'Forzatura
            ' Refreshing makes the new text appear immediately.
            MdiController.MdiForm.MainStatusStrip.Refresh()

        Catch
        End Try


    End Sub
End Module
End Namespace
