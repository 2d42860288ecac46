''' <summary>
''' The main menu's language message (WM_ECTDN_LANGUAGE, registered as the main form's load registers the messages) reaches
''' the editor's message window (ClsWindowMessaging); the editor's periodic update (CalibrationSession.RunPeriodicUpdate)
''' then switches its texts to that language.
''' </summary>
Public Class WindowMessageTests

    <Fact>
    Public Sub LanguageMessageSwitchesTheTexts()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            window.Calibration.FormLoaded = True
            GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
            Assert.NotEqual(0, LandaVik.LorneNex.WM_ECTDN_LANGUAGE)
            Using messages As New DalmeTra.ClsWindowMessaging
                ' Language 0 (Italian), as the main menu sends it.
                Dim m = Message.Create(messages.Handle, LandaVik.LorneNex.WM_ECTDN_LANGUAGE, New IntPtr(0), IntPtr.Zero)
                GetType(DalmeTra.ClsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(messages, {m})
            End Using
            CalibrationEditorCore.CalibrationSession.RunPeriodicUpdate()
            Assert.Equal("L0", App.State.ApplicationState.LanguageCode)
            Assert.Equal("&Importa", App.State.ApplicationState.CalibrationEditors(0).importmenu.Text)
        End Using
    End Sub
End Class
