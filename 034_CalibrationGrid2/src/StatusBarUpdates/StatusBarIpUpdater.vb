' Shows the server IP of the communicating calibration in status bar item 1 while the session is
' online, and hides that item otherwise.
Namespace StatusBarUpdates
Module StatusBarIpUpdater
    Sub UpdateIpStatus()
        Dim k As Integer
        Dim myIP As String
        Dim myTXT As String

        k = CalibrationEditor.CalibrationHelpers.FindCommunicatingForm()
        ' -1 means no communicating form was found, so the item is hidden, as it is when the
        ' session is offline.
        If k <> -1 Then
            If CalibrationEditorCore.CalibrationSession.IsOnline Then
                'impostazione dell'IP con setup della connessione
                myIP = ""
                ' With no comm object, myIP stays empty and the item shows just "IP: ".
                If Not App.State.ApplicationState.Calibrations(k).ECTCommObj Is Nothing Then myIP = App.State.ApplicationState.Calibrations(k).ECTCommObj.Server_IP
                myTXT = "IP: " & Trim(myIP)
                My.Forms.MainForm.StatusBar.Items(1).Text = myTXT   'stato SW/IP
                My.Forms.MainForm.StatusBar.Items(1).Visible = True
            Else
                My.Forms.MainForm.StatusBar.Items(1).Visible = False
            End If
        Else
            My.Forms.MainForm.StatusBar.Items(1).Visible = False
        End If
    End Sub
End Module
End Namespace
