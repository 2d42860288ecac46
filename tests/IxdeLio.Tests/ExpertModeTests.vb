Imports DeviceEditorControlRegistry

' Expert mode (toolbar button): the device's settings may be edited only while it is on.
<Collection("Device editor")>
Public Class ExpertModeTests

    <Fact>
    Public Sub ExpertModeUnlocksTheSettingsAndShowsTheTranslations()
        Using form = EditorForm.Open()
            Assert.False(form.BitRate_App.Enabled)
            Assert.False(form.ModificaDes.Enabled)
            Dim offText = form.ExpertMode.Text
            form.ExpertMode.PerformClick()
            Assert.True(ControlRegistry.ExpertModeActive)
            Assert.True(form.BitRate_App.Enabled)
            Assert.True(form.ModificaDes.Enabled)
            Assert.NotEqual(offText, form.ExpertMode.Text)
            Assert.Equal(100.0F, form.ContenitorePrimaPagina.RowStyles(3).Height)
            form.ExpertMode.PerformClick()
            Assert.False(form.BitRate_App.Enabled)
            Assert.Equal(offText, form.ExpertMode.Text)
            Assert.Equal(0.0F, form.ContenitorePrimaPagina.RowStyles(3).Height)
        End Using
    End Sub
End Class
