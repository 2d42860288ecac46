' Opens the About dialog twice through ShowMainDialog and checks its caption and its version label
' against the program assembly. Afterwards the controller must report no dialog open. A new
' WhenShown is armed on each pass because the driver drops its timer after one action.
Imports App.Devices

<Collection("Displays")>
Public Class AboutTests

    <Fact>
    Public Sub AboutShowsTheProgramsNameAndVersionAndClosesAgain()
        ' made at the start from the program's assembly information
        MdiController.AboutDialog = New IxneLor.AboutBox(New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(MelriZa.frmMDI).Assembly))
        Dim title As String = Nothing, version As String = Nothing
        For i = 1 To 2
            ' Only a visible OKButton matches.
            DialogDriver.WhenShown(Function(c) c.Name = "OKButton" AndAlso c.Visible,
                                   Sub(c)
                                       title = c.FindForm().Text
                                       version = c.FindForm().Controls.Find("LabelVersion", True)(0).Text
                                       CType(c, Button).PerformClick()
                                   End Sub)
            ' the main window's "About" (shown again on the second press)
            title = Nothing
            ZenmeRix.MainModule.ShowMainDialog()
            Assert.Equal("About ECT Displays", title)
            Assert.Equal("Version " & GetType(MelriZa.frmMDI).Assembly.GetName().Version.ToString(), version)
        Next
        Assert.False(MdiController.IsDialogOpen)
    End Sub
End Class
