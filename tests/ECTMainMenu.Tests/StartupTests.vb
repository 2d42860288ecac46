Imports EcuMainMenuApp

<Collection("Main menu")>
Public Class StartupTests

    Private Shared Function Stored(name As String) As String
        Return CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, name, ""))
    End Function

    <Fact>
    Public Sub DisclaimerClosedWithDoNotShowAgainIsNotShownAtTheNextStart()
        For Each neverAgain In {True, False}
            Using disclaimer As New ECTMainMenu.Disclaimer
                disclaimer.Show()
                disclaimer.NeverMore.Checked = neverAgain
                disclaimer.Close()
            End Using
            ' The start shows the disclaimer for any stored value but 1.
            Assert.Equal(If(neverAgain, "1", "0"), Stored("Disclaimer"))
        Next
        Assert.NotEqual("", Stored("Version"))
    End Sub

    <Fact>
    Public Sub SimulatedInterfaceGrantsNoFeature()
        Dim started = MainMenuStartup.InitializeCommunication()
        Try
            Assert.True(started)
            Authorization.AuthorizationFlags.FeatureFiveEnabled = True
            Authorization.AuthorizationFlags.LoadAuthorizations(False)
            Assert.False(Authorization.AuthorizationFlags.FeatureFiveEnabled)
            Assert.False(Authorization.AuthorizationFlags.FeatureZeroEnabled)
        Finally
            MainMenuStartup.CloseCommunication(started)
        End Try
    End Sub

End Class
