' Handles the window-level behaviour of one calibration display: its background colour while
' logging blinks, the ON, OFF or incomplete state of command controls, the title and window state
' of whichever host form carries it, closing, and mouse input for area selection and context
' menus. Most methods read or write the per-window entry DisplayState.FormStates(WindowIndex),
' which this window shares with the loader and the log manager. Mouse positions are stored
' unzoomed, divided by BackGroungControls_Ratio, while the on-screen selection box uses raw
' pixels. OnMouseDown starts a selection that OnMouseUp completes before SelectControlsInArea
' runs. Closing pauses device polling and the device timer, asks about saving, and restores both
' whether or not the close goes ahead.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Collections.Generic
Imports VallaLin
Imports ECTDbClassLibrary
Imports DevComponents.DotNetBar
Imports LandaVik
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule
Imports GallaNor.TimeModule
Imports GallaNor.ProgressBarModule
Imports ECTBaseClassLibrary.ControlsModule.MyButton
Imports ECTBaseClassLibrary.SoundModule
Imports ECTBaseClassLibrary.TimerModule
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Layout
Imports MelriZa
Imports DisplayLogging
Imports AppState
Imports ControlConfiguration
Imports CalibrationOptions
Imports ZenmeRix
Imports App.Devices
Imports BitSequenceConversion
Imports DisplayControl
Imports DeviceLink

Namespace App.Calibration

    Partial Friend Class DisplayWindow

        ''' <summary>
        ''' Chooses the panel colour. It is WhiteSmoke unless blinking logging is active for this
        ''' window. In that case a colour from LogManager.SpareCounter is used, except in
        ''' calibration mode when the first cached control is a curve or map calibration control.
        ''' </summary>
        Public Sub RefreshBackColor()

            Dim local_controlli_disegnabili As Boolean


            If LogManager.LogBlinkOn And DisplayState.FormStates(WindowIndex).LogEnable Then
                local_controlli_disegnabili = False
                ' Only calibration mode can mark the controls as drawable; any other mode leaves
                ' the flag False and takes the counter colour.
                Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        If DisplayState.FormStates(WindowIndex).QuantitaOggettiFinestra > 0 Then
                            For Each myctrlwc As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                                Select Case myctrlwc.tipo
                                    Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                        local_controlli_disegnabili = True
                                End Select
                                ' The loop leaves after the first control enumerated, so only that
                                ' control's type decides the colour, whatever the other cached
                                ' controls are.
                                Exit For
                            Next
                        End If

                End Select
                If local_controlli_disegnabili Then
                    ContentPanel.BackColor = System.Drawing.Color.WhiteSmoke
                Else
                    ' The colour follows LogManager.SpareCounter, so it changes between calls
                    ' whenever the counter does.
                    ContentPanel.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(LogManager.SpareCounter)
                End If
            Else
                ContentPanel.BackColor = System.Drawing.Color.WhiteSmoke
            End If


            ' Forces an immediate repaint so the new colour shows without waiting for the next
            ' paint message.
            ContentPanel.Refresh()

        End Sub


        ''' <summary>
        ''' Classifies a command control as VOCE_ON, VOCE_OFF or VOCE_INCOMPLETA. On every return
        ''' path the same result is first passed to UpdateCommandImage, so the control's image
        ''' always matches the returned value. Disabled controls and calls from the multi path are
        ''' always incomplete.
        ''' </summary>
        Public Function EvaluateControlState(ByVal myctrl As VallaLin.CtrlWinClass, ByVal mytesto As String, ByVal called_from_multi As Boolean) As BitOperation

            Dim word_value As Integer
            Dim valore_ESA As Double
            Dim valore_ESA_ON As Double
            Dim valore_ESA_OFF As Double
            Dim answer_bitseq As Boolean
            Dim valore_word_value_esa As UInt32
            Dim bitposition As Byte
            Dim bitsequence() As String

            If myctrl.CommandEnabled = True Then
                If called_from_multi = True Then
                    UpdateCommandImage(myctrl, BitOperation.VOCE_INCOMPLETA)
                    Return BitOperation.VOCE_INCOMPLETA
                Else
                    ' RepresentationAndControlType selects how mytesto and the ON/OFF command
                    ' values are parsed; any value not listed below is reported incomplete.
                    word_value = myctrl.RepresentationAndControlType
                    'quando multi devo prendere la colonna stato tramite esa_to_bin
                    If myctrl.BitSequence = "" Then
                        Select Case word_value
                            Case 0, 256, 512, 1280
                                ' The text and both command values are parsed by
                                ' ValTollerante_BinEsaDecSeparatori, so the comparison below is
                                ' numeric and not textual.
                                valore_ESA = ValTollerante_BinEsaDecSeparatori(mytesto, False)
                                valore_ESA_ON = ValTollerante_BinEsaDecSeparatori(myctrl.CommandValue_ON, False)
                                valore_ESA_OFF = ValTollerante_BinEsaDecSeparatori(myctrl.CommandValue_OFF, False)
                            Case 768
                                ' For 768 each string is first turned from binary to hexadecimal
                                ' with BIN_TO_ESA and then parsed, so all three values are
                                ' compared in the same form.
                                valore_ESA = ValTollerante_BinEsaDecSeparatori(LandaVik.StringModule.BIN_TO_ESA(mytesto), False)
                                valore_ESA_ON = ValTollerante_BinEsaDecSeparatori(LandaVik.StringModule.BIN_TO_ESA(myctrl.CommandValue_ON), False)
                                valore_ESA_OFF = ValTollerante_BinEsaDecSeparatori(LandaVik.StringModule.BIN_TO_ESA(myctrl.CommandValue_OFF), False)
                            Case Else
                                UpdateCommandImage(myctrl, BitOperation.VOCE_INCOMPLETA)
                                Return BitOperation.VOCE_INCOMPLETA
                        End Select

                        ' ON is tested first, so a value equal to both the ON and the OFF value
                        ' reports ON.
                        If valore_ESA = valore_ESA_ON Then
                            UpdateCommandImage(myctrl, BitOperation.VOCE_ON)
                            Return BitOperation.VOCE_ON
                        Else
                            ' A blank OFF value makes every value that is not ON count as OFF, so
                            ' such a control never reports incomplete at this point.
                            If valore_ESA = valore_ESA_OFF Or myctrl.CommandValue_OFF.Trim = "" Then
                                UpdateCommandImage(myctrl, BitOperation.VOCE_OFF)
                                Return BitOperation.VOCE_OFF
                            Else
                                UpdateCommandImage(myctrl, BitOperation.VOCE_INCOMPLETA)
                                Return BitOperation.VOCE_INCOMPLETA
                            End If
                        End If


                    Else
                        ' With a bit sequence present, type 1024 is never evaluated and is
                        ' reported incomplete.
                        If word_value = 1024 Then
                            UpdateCommandImage(myctrl, BitOperation.VOCE_INCOMPLETA)
                            Return BitOperation.VOCE_INCOMPLETA
                        Else
                            ' The original hex data is read as an unsigned word by prefixing 0x.
                            ' The bit positions are tested against this word, not against mytesto.
                            valore_word_value_esa = ValEsa("0x" & myctrl.DatoHex_Originale)
                            answer_bitseq = True
                            Try
                                ' BitSequence is a comma-separated list of positions such as
                                ' "3,7". Every listed position must pass Bit_on for the result to
                                ' be ON, and the first failing one ends the loop.
                                bitsequence = Split(myctrl.BitSequence, ",")
                                For Each sequenceposition As String In bitsequence
                                    ' A position that is not a number or lies outside 0 to 255
                                    ' makes CType throw, and the Catch below turns that into OFF.
                                    bitposition = CType(sequenceposition, Byte)
                                    If Not Bit_on(valore_word_value_esa, bitposition) Then
                                        answer_bitseq = False
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                ' Any parse failure is logged and reported as OFF, not as
                                ' incomplete.
                                answer_bitseq = False
                            End Try
                            If answer_bitseq Then
                                UpdateCommandImage(myctrl, BitOperation.VOCE_ON)
                                Return BitOperation.VOCE_ON
                            Else
                                UpdateCommandImage(myctrl, BitOperation.VOCE_OFF)
                                Return BitOperation.VOCE_OFF
                            End If
                        End If
                    End If
                End If
            Else
                UpdateCommandImage(myctrl, BitOperation.VOCE_INCOMPLETA)
                Return BitOperation.VOCE_INCOMPLETA
            End If


        End Function


        ''' <summary>
        ''' Drops the alignment groups and then the edit state, so no grouping from earlier editing
        ''' remains.
        ''' </summary>
        Public Sub ResetControlSlots()


            AlignmentGroups.Clear()
            ClearEditState()
        End Sub


        ''' <summary>
        ''' Builds a placeholder text whose length follows CustomFormat. Types 512 and 1280 give D
        ''' characters, 1024 gives M characters, 768 gives a digit-and-dot pattern, and other types
        ''' give the format itself.
        ''' </summary>
        Public Function BuildPlaceholderText(myctrl As VallaLin.CtrlWinClass) As String

            Dim totdheader As Integer
            Dim headercalcolato As String = ""

            Select Case myctrl.tipo

            End Select

            Select Case myctrl.RepresentationAndControlType
                Case 512, 1280
                    headercalcolato = New String("D", myctrl.CustomFormat.Length)
                Case 1024
                    headercalcolato = New String("M", myctrl.CustomFormat.Length)
                Case 768
                    ' Every 10 format characters become 8 zeros and 2 dots, with all zeros first.
                    ' A 20-character format gives 2, so 16 zeros followed by 4 dots. CInt rounds
                    ' half to even, so lengths 15 and 25 both give 2.
                    totdheader = CInt(myctrl.CustomFormat.Length / 10)
                    headercalcolato = headercalcolato &
                        New String("0", totdheader * 8) +
                        New String(".", totdheader * 2)
                Case Else
                    headercalcolato = myctrl.CustomFormat
            End Select

            Return headercalcolato

        End Function


        ''' <summary>
        ''' Opens the file whose path is held in the clicked ButtonItem's Tag with the charting
        ''' tool. A Tag that is Nothing or names no existing file does nothing, because File.Exists
        ''' returns False.
        ''' </summary>
        Public Sub OpenTaggedFile(ByVal b As Object, ByVal e As EventArgs)

            Dim myButtonItem As ButtonItem
            Dim mytag As String


            myButtonItem = CType(b, ButtonItem)
            mytag = myButtonItem.Tag

            If System.IO.File.Exists(mytag) Then
                LogManager.LaunchChartingTool(Virgolette() + mytag + Virgolette())
            End If

        End Sub

        Private Sub OnDisplayItemClick(ByVal b As Object, ByVal e As EventArgs)
            ' Clicking the display's item makes this window the active one in the loader.
            CalibrationWindowLoader.ActivateWindow(Me.WindowIndex)
        End Sub

        ''' <summary>
        ''' When the loader is active and this window is not in calibration mode, edit mode is
        ''' switched on if needed. The stored mouse rectangle is then rescaled from the loader's
        ''' current ScaleFactor to this window's ratio, and the selection box is drawn from it.
        ''' Otherwise an existing selection is only refreshed.
        ''' </summary>
        Public Sub UpdateLayout()
            If CalibrationWindowLoader.IsActive And (DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione <> DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                If Not DisplayState.FormStates(Me.WindowIndex).Modifica_Abilitata Then
                    ToggleEditMode()
                End If
                'semplifico operazione con un metodo
                Dim MOUSE_DOWN_X_px As Single
                Dim MOUSE_DOWN_Y_px As Single
                Dim MOUSE_UP_X_px As Single
                Dim MOUSE_UP_Y_px As Single
                ' Dividing by the old ScaleFactor must happen before ScaleFactor is overwritten
                ' below. With an old factor of 2 and a new ratio of 1.5, a down X of 200 becomes
                ' 100 and then 150.
                MOUSE_DOWN_X_px = Divide(CalibrationWindowLoader.Mode.MOUSE_DOWN_X_px, CalibrationWindowLoader.ScaleFactor)
                MOUSE_DOWN_Y_px = Divide(CalibrationWindowLoader.Mode.MOUSE_DOWN_Y_px, CalibrationWindowLoader.ScaleFactor)
                MOUSE_UP_X_px = Divide(CalibrationWindowLoader.Mode.MOUSE_UP_X_px, CalibrationWindowLoader.ScaleFactor)
                MOUSE_UP_Y_px = Divide(CalibrationWindowLoader.Mode.MOUSE_UP_Y_px, CalibrationWindowLoader.ScaleFactor)

                CalibrationWindowLoader.ScaleFactor = DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio
                ' CInt rounds each rescaled value to a whole pixel, half to even.
                CalibrationWindowLoader.Mode.MOUSE_DOWN_X_px = CInt(Multiply(MOUSE_DOWN_X_px, CalibrationWindowLoader.ScaleFactor))
                CalibrationWindowLoader.Mode.MOUSE_DOWN_Y_px = CInt(Multiply(MOUSE_DOWN_Y_px, CalibrationWindowLoader.ScaleFactor))
                CalibrationWindowLoader.Mode.MOUSE_UP_X_px = CInt(Multiply(MOUSE_UP_X_px, CalibrationWindowLoader.ScaleFactor))
                CalibrationWindowLoader.Mode.MOUSE_UP_Y_px = CInt(Multiply(MOUSE_UP_Y_px, CalibrationWindowLoader.ScaleFactor))

                Me._selectionBox.Left = CalibrationWindowLoader.Mode.MOUSE_DOWN_X_px
                Me._selectionBox.Top = CalibrationWindowLoader.Mode.MOUSE_DOWN_Y_px
                Me._selectionBox.Width = CalibrationWindowLoader.Mode.MOUSE_UP_X_px - CalibrationWindowLoader.Mode.MOUSE_DOWN_X_px
                Me._selectionBox.Height = CalibrationWindowLoader.Mode.MOUSE_UP_Y_px - CalibrationWindowLoader.Mode.MOUSE_DOWN_Y_px
                SetTopPictureBoxVisible(True)
            Else
                If CountSelected() > 0 Then
                    RefreshSelection(3, False)
                End If
            End If
        End Sub

        Private Sub OnReloadClick(ByVal b As Object, ByVal e As EventArgs)
            ReloadDisplay()
        End Sub

        ''' <summary>
        ''' When the loader is active, all loaded windows are refreshed. Otherwise open value
        ''' editors are closed, and unless a display is being shown, the selection is cleared and
        ''' then refreshed.
        ''' </summary>
        Public Sub ReloadDisplay()
            If CalibrationWindowLoader.IsActive Then
                CalibrationWindowLoader.RefreshLoadedWindows()
            Else
                DisableFreedomEditors(Nothing, Nothing, True)
                If Not DisplayState.IsShowingDisplay Then
                    ClearSelection()
                    RefreshSelection(3, False)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Applies the state to the host form, cast to the metro or native child form as
        ''' ActiveTabTracker.UseMetroStyle says. A failed cast is logged and ignored, and without a
        ''' ChildForm nothing happens.
        ''' </summary>
        Public Sub SetWindowState(ByVal b As System.Windows.Forms.FormWindowState)

            If ChildForm IsNot Nothing Then
                Try
                    If ActiveTabTracker.UseMetroStyle Then
                        DirectCast(Me.ChildForm, MelriZa.ChildForm_METRO).WindowState = b
                    Else
                        DirectCast(Me.ChildForm, MelriZa.ChildForm_NATIVE).WindowState = b
                    End If

                Catch ex As Exception

                    SuperDebugPrint(ex.Message)
                End Try

            End If
        End Sub


        ''' <summary>
        ''' Reads the state from the host form the same way SetWindowState writes it, and returns
        ''' Normal when there is no ChildForm or the cast fails.
        ''' </summary>
        Public Function GetWindowState() As System.Windows.Forms.FormWindowState

            If ChildForm IsNot Nothing Then
                Try
                    If ActiveTabTracker.UseMetroStyle Then
                        Return DirectCast(Me.ChildForm, MelriZa.ChildForm_METRO).WindowState
                    Else
                        Return DirectCast(Me.ChildForm, MelriZa.ChildForm_NATIVE).WindowState
                    End If

                Catch ex As Exception

                    SuperDebugPrint(ex.Message)
                End Try

            End If
            Return Windows.Forms.FormWindowState.Normal
        End Function

        Public Sub SetDocumentName(ByVal mynomefile As String)

            ' Stores the normalized name as the caption, then rebuilds the title with an empty
            ' suffix so the new caption shows at once.
            _captionText = ControlConfiguration.CalibrationWindowLoader.NormalizeDevicePath(mynomefile)
            UpdateTitle("")

        End Sub

        ''' <summary>
        ''' Composes the title from the dirty marker, the caption and myFirstText. It is set on
        ''' ChildForm if present, else on OtherContent, else on nothing.
        ''' </summary>
        Public Sub UpdateTitle(ByVal myFirstText As String)

            If CheckDev() Then
                ' In dev mode the window index is appended. Str puts a leading space before
                ' positive numbers, so index 3 gives " I: 3".
                myFirstText = myFirstText + " I:" + Str(WindowIndex)
            End If

            If Not ChildForm Is Nothing Then
                If ActiveTabTracker.UseMetroStyle Then
                    CType(ChildForm, MelriZa.ChildForm_METRO).Text = _dirtyMarker + _captionText + myFirstText
                Else
                    CType(ChildForm, MelriZa.ChildForm_NATIVE).Text = _dirtyMarker + _captionText + myFirstText
                End If
            Else
                If Not OtherContent Is Nothing Then
                    OtherContent.Text = _dirtyMarker + _captionText + myFirstText
                End If
            End If

        End Sub


        ''' <summary>
        ''' Returns the stored caption whenever a ChildForm or OtherContent hosts the window,
        ''' whatever the style, and an empty string when neither does.
        ''' </summary>
        Public Function GetDocumentName() As String
            If Not ChildForm Is Nothing Then
                If ActiveTabTracker.UseMetroStyle Then
                    Return _captionText
                Else
                    Return _captionText
                End If
            Else
                If Not OtherContent Is Nothing Then
                    Return _captionText
                Else
                    Return ""
                End If
            End If

        End Function

        Public Sub OnItemActivated(ByVal b As Object, ByVal e As EventArgs)
            ' Activating the item makes this window the active one in the loader.
            CalibrationWindowLoader.ActivateWindow(Me.WindowIndex)
        End Sub

        ''' <summary>
        ''' Handles closing. The refresh timer, polling and device timer are stopped, pending bit
        ''' checks are awaited, and the user is asked about saving. If the close is cancelled the
        ''' refresh timer restarts; otherwise the window's state is reset and its background image
        ''' released. Polling and the device timer return to their earlier values in both cases.
        ''' </summary>
        Public Sub OnFormClosing(ByVal b As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
            Dim precedenteworkingdevs As Boolean
            Dim precedentedevtimerenable As Boolean
            Dim old_timer_enabled As Boolean
            Dim logenable As Boolean
            Dim log_idprec As Boolean

            Me._refreshTimer.Enabled = False
            ' The earlier polling and timer states are kept so the end of this method can restore
            ' them instead of forcing them on.
            precedenteworkingdevs = MainModule.PollingActive
            MainModule.PollingActive = False
            'disabilito e poi riabilito per evitare strane concomitanze (stavo spegnendo e scriveva bytes nel file anche se nel frattempo ero gia al pannello di login
            precedentedevtimerenable = MdiController.MdiForm.GetDeviceTimer().Enabled
            MdiController.MdiForm.GetDeviceTimer().Enabled = False

            Call msPause(10)

            BitSequenceHelper.WaitForPendingCheck()

            ' The loader's visibility and lock flags are recomputed from how many general and
            ' fixed-area log displays are counted.
            CalibrationWindowLoader.IsVisible = LogManager.CountLogDisplays(LogModeEnum.GENERAL) > 0
            CalibrationWindowLoader.IsLocked = LogManager.CountLogDisplays(LogModeEnum.FIXEDAREA) > 0

            ' Both values are read here, before Azzera and the assignments below change this form
            ' state, because RequestLogUpdate needs them afterwards.
            logenable = DisplayState.FormStates(Me.WindowIndex).LogEnable
            log_idprec = DisplayState.DisplayForms(Me.WindowIndex).IsActive


            DisableFreedomEditors(Nothing, Nothing, True)
            ClearSelection()

            DisplayWindowManager.HideDisplay(True)
            BitSequenceHelper.IsLearnMode = False

            Dim annulloesce As Boolean = True

            'When the form is closing ask to the user if he is sure
            ConfirmSaveBeforeChange(annulloesce, e.Cancel)

            ' ConfirmSaveBeforeChange can set e.Cancel. When it does, the window stays open and
            ' the refresh timer stopped at the start is enabled again.
            If e.Cancel Then
                CalibrationWindowLoader.RefreshLearnState()
                e.Cancel = True
                Me._refreshTimer.Enabled = True
            Else
                ResetWindow(False)

                DisplayState.FormStates(Me.WindowIndex).Current_X_Position = 0
                DisplayState.FormStates(Me.WindowIndex).Current_Y_Position = 0
                CalibrationWindowLoader.ResetPendingState()
                ' The image is detached from the panel before it is disposed, so the panel is not
                ' left holding a disposed image.
                If Not _backgroundImage Is Nothing Then
                    Me.ContentPanel.BackgroundImage = Nothing
                    _backgroundImage.Dispose()
                End If

                DataModified = False

                DisplayState.FormStates(Me.WindowIndex).ultimo_dtb_aperto = ""

                ' old_timer_enabled is False here, so ShowSplashLogo receives False from this
                ' path.
                old_timer_enabled = False
                DisplayState.FormStates(Me.WindowIndex).Azzera()
                DisplayState.FormStates(Me.WindowIndex).Loaded = False
                DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_INDEFINITA
                DisplayState.FormStates(Me.WindowIndex).Loaded = False

                CalibrationWindowLoader.ShowSplashLogo(old_timer_enabled)

                CalibrationWindowLoader.RefreshLearnState()
                If logenable Then
                    LogManager.RequestLogUpdate(log_idprec)
                End If


                DeviceLinkModule.ReconnectIfNeeded()

            End If

            ' Both the cancel path and the close path reach this point, restoring polling and the
            ' device timer to the values read at the start.
            MainModule.PollingActive = precedenteworkingdevs
            MdiController.MdiForm.GetDeviceTimer().Enabled = precedentedevtimerenable

        End Sub

        '******************* di fatto è il doppioclick sulla command list (da mouse, non da tastiera) ******************************

        Public Sub OnAutoRefreshTick(ByVal b As Object, ByVal e As EventArgs)
            ' Does nothing while the display is locked or a value writer is enabled. Otherwise it
            ' toggles edit mode, and only in calibration or display mode.
            If DisplayState.IsLocked Then
                Exit Sub
            End If
            If HasEnabledValueWriter() Then
                Exit Sub
            End If
            Select Case DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    ToggleEditMode()
            End Select

        End Sub


        Public Sub OnPaintStripChart(ByVal b As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

            ' The chart is laid out on paint only in strip-chart mode; other modes ignore the
            ' event.
            Select Case DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                    RealTimeStripChartObject.LayoutChart()

            End Select

        End Sub


        'get ratio from given real number to adapt it to screen resolution
        Function ToUnzoomedCoordinate(ByVal mynumbertoconvert As Single) As Single

            ' Converts a screen coordinate to unzoomed form by dividing by this window's ratio, so
            ' with ratio 2, 300 px gives 150. A zero ratio gives infinity or NaN from Single
            ' division, not an exception.
            Return mynumbertoconvert / DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio

        End Function

        ''' <summary>
        ''' Try to convert rapportare a getRatio
        ''' </summary>
        Function Divide(ByVal mysourcenumber As Single, ByVal myscreenratio As Single) As Single

            ' Same division as ToUnzoomedCoordinate but with an explicit ratio. UpdateLayout uses
            ' it while the old ScaleFactor still applies.
            Return mysourcenumber / myscreenratio

        End Function

        ''' <summary>
        ''' Try to convert rapportare a setRatio
        ''' </summary>
        Function ToZoomedCoordinate(ByVal mysourcenumber As Single) As Single

            ' Inverse of ToUnzoomedCoordinate: with ratio 2, 150 gives 300.
            Return mysourcenumber * DisplayState.FormStates(Me.WindowIndex).BackGroungControls_Ratio

        End Function

        ''' <summary>
        ''' Try to convert rapportare a setRatio
        ''' </summary>
        Function Multiply(ByVal mysourcenumber As Single, ByVal myscreenratio As Single) As Single

            ' Explicit-ratio counterpart of ToZoomedCoordinate, used by UpdateLayout with the new
            ' ScaleFactor.
            Return mysourcenumber * myscreenratio

        End Function

        ''' <summary>
        ''' Keeps both the raw click point and its unzoomed version. The raw point places the
        ''' on-screen selection box. The unzoomed point is stored in the form state and used for
        ''' editing points and the context menu.
        ''' </summary>
        Public Sub OnMouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            Dim mousedownpoint_adapted As Point
            Dim mousedownpoint As Point

            mousedownpoint = New Point(e.X, e.Y)
            ' The Single results become Integer for Point, so they are rounded to whole numbers.
            mousedownpoint_adapted = New Point(Me.ToUnzoomedCoordinate(e.X), Me.ToUnzoomedCoordinate(e.Y))

            Call CalibrationWindowLoader.ActivateWindow(Me.WindowIndex)


            ' Any open value editor is closed before the click is handled, so a click on the panel
            ' ends editing.
            If HasEnabledValueWriter() Then
                DisableFreedomEditors(Nothing, Nothing, False)
            End If

            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If Not (DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART) Then
                    ' In editing layout mode the click places an editing point instead of starting
                    ' an area selection.
                    If CalibrationWindowLoader.IsActive And (DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione <> DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                        PlaceEditingPoint(mousedownpoint_adapted.X, mousedownpoint_adapted.Y)
                    Else
                        ' No selection starts while the loader is busy.
                        If CalibrationWindowLoader.IsBusy Then
                            Exit Sub
                        End If
                        _isAreaSelecting = True
                        ' Both corners start at the click point; OnMouseUp later replaces the
                        ' second one with the release point.
                        DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto1_areasel = mousedownpoint_adapted.X
                        DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto1_areasel = mousedownpoint_adapted.Y
                        DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto2_areasel = mousedownpoint_adapted.X
                        DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto2_areasel = mousedownpoint_adapted.Y
                        Me._selectionBox.Left = mousedownpoint.X
                        Me._selectionBox.Top = mousedownpoint.Y
                        Me._selectionBox.Width = 0
                        Me._selectionBox.Height = 0
                        Me._selectionBox.SendToBack()
                        Me._selectionBox.Show()
                    End If
                End If

            ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then

                ' The context menu opens only when no area selection is in progress, the loader is
                ' neither active nor busy, and activating this window succeeds.
                If (Not _isAreaSelecting) And (Not CalibrationWindowLoader.IsActive) And Not CalibrationWindowLoader.IsBusy Then
                    If Not CalibrationWindowLoader.ActivateWindow(Me.WindowIndex) Then
                        Exit Sub
                    End If
                    Select Case DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione
                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                            ' The unzoomed click position is stored before PrepareContextMenu
                            ' runs, so it is set when the menu is prepared and shown.
                            Me._contextX = mousedownpoint_adapted.X
                            Me._contextY = mousedownpoint_adapted.Y
                            PrepareContextMenu()
                            ShowContextMenu()
                    End Select
                End If
            End If
        End Sub


        Public Sub OnMouseUp(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            CalibrationWindowLoader.ActivateWindow(Me.WindowIndex)

            ' Completes an area selection started in OnMouseDown. The second corner is stored
            ' unzoomed, loaded windows are refreshed, and only then are controls in the area
            ' selected. A release with no selection in progress only activates the window.
            If Me._isAreaSelecting Then
                Me._isAreaSelecting = False
                DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto2_areasel = CInt(ToUnzoomedCoordinate(e.X))
                DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto2_areasel = CInt(ToUnzoomedCoordinate(e.Y))

                CalibrationWindowLoader.RefreshLoadedWindows()
                SelectControlsInArea()

            End If
        End Sub

        Public Sub OnMouseWheel(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Only records the wheel delta in shared display state; no scrolling or zooming
            ' happens here.
            DisplayState.MouseWheelDelta = e.Delta
        End Sub


    End Class

End Namespace
