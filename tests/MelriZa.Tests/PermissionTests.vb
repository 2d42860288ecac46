Imports App.Devices
Imports AppState
Imports hMt90rerO9e4DGddxWvK

<Collection("Displays")>
Public Class PermissionTests

    ' The simulated interface's permission key set by the test (pairs of the program's byte number
    ' and value; the program reads the key into its bytes 1 to 31), then read as the program does.
    Private Shared Sub Grant(ParamArray bytes As Integer())
        Dim key(31) As Byte
        For i = 0 To bytes.Length - 1 Step 2
            key(bytes(i) - 1) = CByte(bytes(i + 1))
        Next
        Using f As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-server.bin"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            f.Position = 8
            f.Write(key, 0, 32)
        End Using
        Assert.True(ManageAuthorizations.LoadPermissions(True))
    End Sub

    <Fact>
    Public Sub EditingADisplayNeedsTheInterfacesManagerRight()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("LOCKED"))
        Try
            ' the simulated interface grants nothing: the window's "Edit" is refused
            Grant()
            DisplayState.DisplayForms(w).ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            Assert.False(DisplayState.FormStates(w).Modifica_Abilitata)
            ' the manager page's first bit (byte 3)
            Grant(3, 1)
            DisplayState.DisplayForms(w).ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            Assert.True(DisplayState.FormStates(w).Modifica_Abilitata)
        Finally
            Grant()
        End Try
    End Sub

    <Fact>
    Public Sub PermissionBitsOfTheKeyGiveTheirRights()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Try
            ' byte 1: bit 0 read, bit 1 write, bit 7 both
            Grant(1, 2)
            Assert.False(ManageAuthorizations.CanReadData)
            Assert.True(ManageAuthorizations.CanWriteData)
            Grant(1, &H80)
            Assert.True(ManageAuthorizations.CanReadData AndAlso ManageAuthorizations.CanWriteData)
            ' byte 3: bit 7 manager as bit 0
            Grant(3, &H80)
            Assert.True(ManageAuthorizations.SD_ManagerLog)
            ' byte 12: bit 0 export, bit 2 mail, bit 7 both
            Grant(12, 4)
            Assert.True(ManageAuthorizations.CanSendMail)
            Assert.False(ManageAuthorizations.CanExportData)
            Grant(12, &H80)
            Assert.True(ManageAuthorizations.CanSendMail AndAlso ManageAuthorizations.CanExportData)
            Assert.False(ManageAuthorizations.CanWriteData OrElse ManageAuthorizations.SD_ManagerLog)
        Finally
            Grant()
        End Try
    End Sub
End Class
