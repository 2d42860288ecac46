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
            Assert.Equal("Nome dispositivo", editor.DeviceNameLabel.Text)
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

    ''' <summary>
    ''' Texts the editor looks up that its file lacked: the axis sort report at loading (FUEL_MAP's rpm axis 20, 80, 50: the
    ''' axes to sort, whether to keep the calibration, the sort button), the input box's buttons (036 reads them from the
    ''' editor's file), the file dialogs' and the opener's titles.
    ''' </summary>
    <Fact>
    Public Sub SortReportInputBoxAndTitlesHaveTheirTexts()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 20, 80, 50, 40, 80, 1, 2, 3, 4, 5, 6})
            App.State.ApplicationState.LanguageCode = "L0"
            ' Each box of the report is read and answered Yes (keep the calibration).
            Dim shown As New List(Of String)
            Using answer As New Timer With {.Interval = 150}
                AddHandler answer.Tick, Sub()
                                            For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                                shown.Add(DialogDriver.MessageText(box))
                                                box.DialogResult = DialogResult.Yes
                                            Next
                                        End Sub
                answer.Start()
                CalibrationGrid.GridCalibration.ReorderObjectsAndReport(0, True, True)
            End Using
            DialogDriver.WhenShown(Function(c) c.Name = "_comandi_1",
                                   Sub(c)
                                       shown.Add(c.Text)
                                       CType(c, Button).PerformClick()
                                   End Sub)
            InputDialogs.InputBoxHelper.ShowInputBox("", "", "", "", False, False, False, False, 0)
            Assert.Collection(shown, Sub(s) Assert.StartsWith("Gli assi di questi oggetti non sono ordinati:", s),
                                     Sub(s) Assert.StartsWith("Gli assi di questi oggetti non sono monotoni", s),
                                     Sub(s) Assert.StartsWith("Dispositivo ENGINE, descrittore T (38 byte)", s),
                                     Sub(s) Assert.StartsWith("Il pulsante", s),
                                     Sub(s) Assert.Equal("Annulla", s))
            Dim titles = {"DELETE_MAP_TITLE", "OPEN_CDFX_TITLE", "OPEN_ECSX_TITLE", "OPEN_XCALIBRATION_TITLE", "OPEN_XSLT_TITLE", "SAVE_CDFX_TITLE", "SAVE_ECSX_TITLE", "SAVE_PRN_TITLE", "SAVE_XCALIBRATION_TITLE"}
            Assert.DoesNotContain("", titles.Select(Function(id) App.Menus.MenuTextHelper.GetOpenFileCommandText(id, "")).Append(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "WINNAME", Nothing)))
        End Using
    End Sub

    ''' <summary>The main form's item that deletes a calibration file and the editor's options window are named after what they do.</summary>
    <Fact>
    Public Sub DeleteItemAndOptionsWindowAreNamedAfterWhatTheyDo()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.MenuLocalization.MenuLocalizer.ChangeLanguage(1)
            Assert.Equal("Delete a calibration file...", Global.My.MyProject.Forms.MainForm.deletemapmenu2.Text)
            Using options As New DalmeTra.Options
                options.Show()
                Assert.Equal("Editor options", options.Text)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Texts the editor's file lacked, each read where the program shows it: message 172 of 037's descriptor load
    ''' (IDLE_SPEED's scaling relative to limit type 12, which descriptor T has no object of), the truncate button's tooltip (a
    ''' 40-byte table over the 38-byte descriptor) and the S-record area list's title.
    ''' </summary>
    <Fact>
    Public Sub LoadMessageTruncateTooltipAndAreaListTitleHaveTheirTexts()
        Using window As New EngineWindow(New Byte(39) {})
            window.Calibration.CalibrazioneCaricata = True
            AppOptions.CalibrationManager.UpdateSizeLabels(0)
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Assert.Equal("Truncate the table to the descriptor's 38 bytes (removes 2 bytes)", editor.EditorToolTip.GetToolTip(editor.truncal))
            Assert.Equal("Start and end addresses of the S-record area", window.Calibration.VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_TITLE"))
            Dim scalings = window.Device.Tables("CalibrationScalings")
            scalings.Columns.Add("LimitType")
            scalings.Columns.Add("LimitMode")
            scalings.Rows.Add("S2", "2", "1", "0", "0", "1", "0", "12", "0")
            Dim values = window.Device.Tables("CalibrationValues")
            values.Columns.Add(New DataColumn("DescL0") With {.DefaultValue = ""})
            values.Rows(0)("Var_ScalingID") = "S2"
            values.Rows(0)("DescL0") = "Idle speed"
            Dim shown As New List(Of String)
            Using answer As New Timer With {.Interval = 150}
                AddHandler answer.Tick, Sub()
                                            For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                                shown.Add(DialogDriver.MessageText(box))
                                                box.DialogResult = DialogResult.OK
                                            Next
                                        End Sub
                answer.Start()
                Assert.False(window.Calibration.Leggi_descrittore_dtb(False, False, Global.My.MyProject.Forms.MainForm, "All", window.Device, "T", 0, False))
            End Using
            Assert.Equal({"The limits of Idle speed cannot be computed: the limit object they refer to is not in the descriptor."}, shown)
        End Using
    End Sub
End Class
