''' <summary>
''' A language change (MenuLocalizer.ChangeLanguage, as the timer runs it on the main menu's language message) gives the
''' main form's menus and the open windows' menus the texts of the new language's column (L0 Italian, L1 English).
''' </summary>
Public Class LanguageTests

    <Fact>
    Public Sub MenusTakeTheTextsOfTheChosenLanguage()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            window.Calibration.FormLoaded = True
            Dim main = Global.My.MyProject.Forms.MainForm
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            App.MenuLocalization.MenuLocalizer.ChangeLanguage(0)
            Assert.Equal("Nuova calibrazione principale", main.Newmapenginemenu2.Text)
            Assert.Equal("Vista", main.viewmenu2.Text)
            Assert.Equal("&Apri...", editor.loadfromfilemenu2.Text)
            Assert.Equal(1, App.State.ApplicationState.DefaultLanguageFlag)
            App.MenuLocalization.MenuLocalizer.ChangeLanguage(1)
            Assert.Equal("New main calibration", main.Newmapenginemenu2.Text)
            Assert.Equal("View", main.viewmenu2.Text)
            Assert.Equal("&Open...", editor.loadfromfilemenu2.Text)
            Assert.Equal("L1", App.State.ApplicationState.LanguageCode)
            Assert.Equal(0, App.State.ApplicationState.DefaultLanguageFlag)
        End Using
    End Sub

    ''' <summary>The window's Device panel labels and the map tool bar's captions and tooltips are read from frmWinEditor.</summary>
    <Fact>
    Public Sub DevicePanelAndMapToolBarTakeTheirTexts()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Assert.Equal("Device name", editor.DeviceNameLabel.Text)
            Assert.Equal("Rows", editor.ToolStripVettore.Items("BUTTON12").Text)
            Assert.Equal("Increase the values of the selected cells (+)", editor.ToolStripVettore.Items("BUTTON01").ToolTipText)
        End Using
    End Sub

    <Fact>
    Public Sub WindowsShowTheirTitlesAndTheOptionsTheirRowsInTheChosenLanguage()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.State.ApplicationState.LanguageCode = "L0"
            ' Each window takes its title from its table's WINNAME as it loads.
            Dim windows As Form() = {New PrintSetup.PrinterSetupForm, New DalmeTra.FrmExport, New DalmeTra.FrmCustomizeView, New GraphPropertiesUi.GraphPropertiesForm}
            For Each w In windows
                w.Show()
                w.Close()
            Next
            Assert.Equal({"Stampa", "Esporta", "Opzioni di visualizzazione", "Proprietà del grafico"}, windows.Select(Function(w) w.Text))
            ' Each row of the options window is named by its key's _OPTION text.
            Using options As New DalmeTra.Options
                options.Show()
                Dim grid = options.Controls.OfType(Of DevComponents.DotNetBar.AdvPropertyGrid)().Single()
                Assert.DoesNotContain(grid.PropertySettings, Function(r) r.DisplayName = "")
                Assert.Equal("Campo chiave", grid.PropertySettings("CDFXKeyField").DisplayName)
            End Using
        End Using
    End Sub
End Class
