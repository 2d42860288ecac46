' Updates the main MDI form's status bar for the connection mode: online, item 1 shows the first
' server node's IP; offline, item 1 is hidden; items 3 and 4 are hidden in both modes.
Imports AppSession
Imports EcuInterfaceControl

Namespace DeviceSession
Module StatusBarUpdater
   Public Sub UpdateStatusBar()

        If (MainFormHelper.IsOnlineMode) Then
            Dim addressIP As String = ""
            ' Without a communication object the item still shows, reading just "IP: ".
            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj Is Nothing Then
                addressIP = DeviceSetupModule.ServerNodes(0).ECTCommObj.Server_IP
            End If
            My.Forms.frmMDI.StatusBar.Items(1).Text = ("IP: " & Trim(addressIP))
            My.Forms.frmMDI.StatusBar.Items(1).Visible = True
            My.Forms.frmMDI.StatusBar.Items(3).Visible = False
            My.Forms.frmMDI.StatusBar.Items(4).Visible = False


        Else
            My.Forms.frmMDI.StatusBar.Items(1).Visible = False
            My.Forms.frmMDI.StatusBar.Items(3).Visible = False
            My.Forms.frmMDI.StatusBar.Items(4).Visible = False
        End If
    End Sub
End Module
End Namespace
