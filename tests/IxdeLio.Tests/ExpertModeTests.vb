' Tests driving the device editor's expert-mode toolbar button. The first toggles it on and off,
' checking the settings controls' Enabled state, the shared ControlRegistry flag, the button's
' text and the fourth row height of the first page's layout. The second registers nested dialog
' handlers before checking TranslationDisabled, then checks the empty English name filled and
' CollapseTranslations set.
Imports DeviceEditorControlRegistry

' Expert mode (toolbar button): the device's settings may be edited only while it is on.
<Collection("Device editor")>
Public Class ExpertModeTests

    <Fact>
    Public Sub ExpertModeUnlocksTheSettingsAndShowsTheTranslations()
        Using form = EditorForm.Open()
            Assert.False(form.BitRate_App.Enabled)
            Assert.False(form.ModificaDes.Enabled)
            ' The off text is kept so the toggle can be shown both to change it and to restore it.
            Dim offText = form.ExpertMode.Text
            form.ExpertMode.PerformClick()
            Assert.True(ControlRegistry.ExpertModeActive)
            Assert.True(form.BitRate_App.Enabled)
            Assert.True(form.ModificaDes.Enabled)
            Assert.NotEqual(offText, form.ExpertMode.Text)
            ' RowStyles(3) is the fourth row; 100 when on and 0 when off is how the translations
            ' area shows and hides.
            Assert.Equal(100.0F, form.ContenitorePrimaPagina.RowStyles(3).Height)
            form.ExpertMode.PerformClick()
            Assert.False(form.BitRate_App.Enabled)
            Assert.Equal(offText, form.ExpertMode.Text)
            Assert.Equal(0.0F, form.ContenitorePrimaPagina.RowStyles(3).Height)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyNamesOfOneLanguageAreAskedForAndCopiedWhenTranslationsAreCollapsed()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            Dim rpm = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(0)
            ' a channel whose English name was left empty
            rpm("VarNameL1") = ""
            ' the master language (the first, Italian), then message 190 (the English names are empty: copy?)
            Dim asked As String = Nothing ' (the question's title)
            ' The Yes handler is registered only inside the OK handler, so it waits for the
            ' message box that follows the language dialog, and it is in place before OK is
            ' pressed.
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Name = "ok",
                                   Sub(ok)
                                       DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                                                              Sub(yes)
                                                                  asked = yes.FindForm().Text
                                                                  CType(yes, Button).PerformClick()
                                                              End Sub)
                                       CType(ok, Button).PerformClick()
                                   End Sub)
            ' Checking the box opens the dialogs, so the handlers must already be registered.
            form.TranslationDisabled.Checked = True
            ' asked stays Nothing unless the message box was shown and answered.
            Assert.NotNull(asked)
            Assert.Equal("Engine speed", CStr(rpm("VarNameL1")))
            Assert.True(CBool(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("CollapseTranslations")))
        End Using
    End Sub
End Class
