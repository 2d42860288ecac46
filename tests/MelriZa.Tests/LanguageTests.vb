Imports App.Devices
Imports AppState

' The displays' own texts (data/lang/ECTDisplays.SDBX) as the program's windows and boxes look them up.
<Collection("Displays")>
Public Class LanguageTests

    <Fact>
    Public Sub OptionsWindowDisplayStatusBarAndMessagesShowTheirTexts()
        ' the options window (main window's tool bar): its title and a category
        Dim title As String = Nothing, category As String = Nothing
        DialogDriver.WhenShown(Function(c) c.Name = "ApplicationPropertyGrid" AndAlso c.Visible,
                               Sub(c)
                                   title = c.FindForm().Text
                                   category = CType(c, DevComponents.DotNetBar.AdvPropertyGrid).PropertySettings("PotSideGridColumnCount").Category
                                   c.FindForm().Close()
                               End Sub)
        ZenmeRix.MainModule.ShowOptionsDialog()
        Assert.Equal("Options", title)
        Assert.Equal("Sliders", category)

        ' a display window's smoothing drop-down
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("TEXTS"))
        DisplaySession.Pump(500)
        Assert.Equal("Smoothing: 0", DirectCast(DisplayState.DisplayForms(w).ContentPanel.Controls("info"), StatusStrip).Items("SMOOTHINGLEVEL").Text)
        CType(DisplayState.DisplayForms(w).ChildForm, Form).Close()
        DisplaySession.Pump(500)

        ' the box of a display whose device is missing (yes: pick another)
        Dim shown As String = Nothing
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "No" AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   Dim box = c.FindForm()
                                   shown = DialogDriver.MessageText(box)
                                   CType(c, Button).PerformClick()
                               End Sub)
        Dialogs.CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.YesNo, 18, {"ENGINE2"})
        Assert.Equal("Device ENGINE2 was not found. Choose another device?", shown)

        ' Italian: the strip chart properties' and the channel picker's column headers
        MdiController.ChangeLanguage(0)
        Try
            Assert.Equal("Minimo automatico", MdiController.GetLocalizedText("frmStripChartProp", "TXT8"))
            Assert.Equal("Nome di origine", MdiController.GetLocalizedText("frmDeviceChannel", "CHANNEL_SOURCENAME_COLUMN"))
        Finally
            MdiController.ChangeLanguage(1)
        End Try
    End Sub

    <Fact>
    Public Sub ChannelPickerShowsTheColumnsItLeavesVisibleWithTheirHeaders()
        ' the channel dialog of a display window's "Measure": its visible columns (the tick box, the
        ' channel's index, source name, and its name and description in the window's language)
        Dim headers As String() = Nothing
        DialogDriver.WhenShown(Function(c) c.Name = "ListaCanali" AndAlso c.Visible,
                               Sub(c)
                                   headers = CType(c, DataGridView).Columns.Cast(Of DataGridViewColumn).Where(Function(x) x.Visible).Select(Function(x) x.HeaderText).OrderBy(Function(x) x).ToArray()
                                   DialogDriver.AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "CancelB").PerformClick()
                               End Sub)
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("PICKER"))
        DisplayState.DisplayForms(w).ExecuteMenuCommand("WINEDITOR_POPUP_MEASURE")
        CType(DisplayState.DisplayForms(w).ChildForm, Form).Close()
        Assert.Equal({"", "Description", "Index", "Name", "Source name"}, headers)
    End Sub
End Class
