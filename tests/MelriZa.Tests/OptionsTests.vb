' Tests of the options dialog. Each test registers a DialogDriver handler for the visible
' "ApplicationPropertyGrid" before calling ShowOptionsDialog, so the handler can read or edit the
' grid's selected object once it is shown and then close its form. The first test sets the pot
' grid's column count to 5, checks it was applied, then reapplies the stored options to see 5 read
' back. The second test counts the choices the restore-after-store setting offers.
Imports AppState

<Collection("Displays")>
Public Class OptionsTests

    <Fact>
    Public Sub OptionChangedInTheDialogIsReadBackAtTheNextStart()
        ' The column count is shared state, so it is saved here and restored in Finally, leaving
        ' later tests the original value.
        Dim before = DisplayState.PotSideGridColumnCount
        Try
            ' the options dialog (main window's tool bar): the pot grid's columns set to 5, closed
            DialogDriver.WhenShown(Function(c) c.Name = "ApplicationPropertyGrid" AndAlso c.Visible,
                                   Sub(c)
                                       Dim grid = CType(c, PropertyGrid)
                                       CType(grid.SelectedObject, MelriZa.CustomClass).PotSideGridColumnCount = 5
                                       c.FindForm().Close()
                                   End Sub)
            ZenmeRix.MainModule.ShowOptionsDialog()
            Assert.Equal(5, DisplayState.PotSideGridColumnCount)
            ' the next start begins with the default and reads the user's profile
            DisplayState.PotSideGridColumnCount = 2
            ' The value was just set to 2, so only the stored profile can bring 5 back here.
            CalibrationOptions.ActiveTabTracker.ApplyOptions(True)
            Assert.Equal(5, DisplayState.PotSideGridColumnCount)
        Finally
            DisplayState.PotSideGridColumnCount = before
        End Try
    End Sub

    <Fact>
    Public Sub KnobRestoreOptionOffersItsThreeChoices()
        Dim offered As Integer = -1
        ' the options dialog: the drop-down of the knobs' restore-after-store setting
        DialogDriver.WhenShown(Function(c) c.Name = "ApplicationPropertyGrid" AndAlso c.Visible,
                               Sub(c)
                                   Dim o = CType(c, PropertyGrid).SelectedObject
                                   ' The count comes from the property's type converter, which
                                   ' supplies the drop-down's items. If the handler never runs,
                                   ' offered stays -1 and the check fails.
                                   offered = ComponentModel.TypeDescriptor.GetProperties(o)("RestoreSoftwarePotDefaultValueAfterStore").Converter.GetStandardValues().Count
                                   c.FindForm().Close()
                               End Sub)
        ZenmeRix.MainModule.ShowOptionsDialog()
        Assert.Equal(3, offered)
    End Sub
End Class
