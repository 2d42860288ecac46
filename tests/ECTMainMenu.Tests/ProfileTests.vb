Imports EcuMainMenuApp

<Collection("Main menu")>
Public Class ProfileTests

    Private Shared Function ProfileFolder(name As String) As String
        Return Path.Combine(MenuSession.Data, "USER", name & ".USR")
    End Function

    <Fact>
    Public Sub CreatedProfileIsExportedAndImportedBack()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("RIG1")
        End Using
        Assert.True(File.Exists(Path.Combine(ProfileFolder("RIG1"), "RIG1.PDBX")))
        Dim archive = Path.Combine(MenuSession.Data, "RIG1.XIP")
        MainMenuStartup.LoadProfileAndDevices("RIG1", archive, True)
        Assert.True(File.Exists(archive))

        Directory.Delete(ProfileFolder("RIG1"), True)
        MainMenuStartup.ImportProfileArchive(archive, False, True)
        Assert.True(File.Exists(Path.Combine(ProfileFolder("RIG1"), "RIG1.PDBX")))
    End Sub

End Class
