' Turns mouse and keyboard input on the calibration display's widgets into selection, context-menu
' or edit actions. The widgets are measure, potentiometer, LED and gauge controls. Each child
' control's handler climbs a fixed number of Parent levels to reach its widget and reads the
' widget's CtrlWinKey. It then resolves that key to a VallaLin.CtrlWinClass with FindCtrlByKey and
' passes the result to SelectControl, TryShowContextMenu or BeginEdit. Most entry points do
' nothing until this window's FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE (or IsEditorReady) reports
' the editor as loaded. The file also creates, resizes and removes the command image, which is
' kept at CommandIndex inside a measure widget's Controls.
Imports DevComponents.DotNetBar.SuperGrid
Imports winForm = System.Windows.Forms
Imports DevComponents.Instrumentation
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports System.Collections.ObjectModel
Imports MelriZa

Namespace App.Calibration
Partial Friend Class DisplayWindow

    ''' <summary>
    ''' Opens the editor for an already-resolved control record; a Nothing record is ignored.
    ''' </summary>
    Public Sub RefreshControl(ByVal b As VallaLin.CtrlWinClass)

        If b IsNot Nothing Then

            Call BeginEdit(b)

        End If

    End Sub

    ''' <summary>
    ''' The sender must be a Controllo_tipo_misura, or CType throws. When the key resolves to no
    ''' record, no editor is opened.
    ''' </summary>
    Public Sub HandleMeasureClick(ByVal oMis As Object, ByVal e As System.EventArgs)

        Dim ppMyKey As String = CType(oMis, Controllo_tipo_misura).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)

        If ppMyCtrlWinClass IsNot Nothing Then

            Call BeginEdit(ppMyCtrlWinClass)

        End If

    End Sub

    ''' <summary>
    ''' Passes a key code to the gauge widget, but only when exactly one control in this window is
    ''' selected and that control is a gauge.
    ''' </summary>
    Public Sub ProcessKeyForSelection(ByVal b As Integer)

        If AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then

            Exit Sub

        End If

        Dim cntrl As DevComponents.Instrumentation.GaugeControl = New DevComponents.Instrumentation.GaugeControl
        Dim gauge_selezionato As Boolean
        Dim cont As Integer = 0
        Dim ctrlwincls As VallaLin.CtrlWinClass = New VallaLin.CtrlWinClass

        ' Selection rule: any second selected control clears the flag and ends the loop. For
        ' example, with a selected gauge and a selected potentiometer, the gauge first sets the
        ' flag to True, then cont reaches 2 at the potentiometer and the flag drops to False. A
        ' single selected non-gauge control leaves the flag False.
        For Each ctrlwinItem As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values

            If ctrlwinItem.Selected Then

                cont = cont + 1

                If cont > 1 Then

                    gauge_selezionato = False
                    Exit For

                End If

                If (ctrlwinItem.tipo = CtrlTypeEnum.CTRL_TIPO_GAUGE) Then

                    gauge_selezionato = True
                    ctrlwincls = ctrlwinItem

                End If

            End If

        Next

        If gauge_selezionato = False Then Exit Sub

        Try

            ' The widget is looked up by the record's collection key and cast to IGaugeControl.
            ' Any exception from the lookup, the cast or Processkey is caught and ignored here.
            Dim cpm As ControlTypes.IGaugeControl = CType(ControlsByKey.Item(ctrlwincls.MyKeyInCollection), ControlTypes.IGaugeControl)
            cpm.Processkey(b)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Moves the cursor pointer of the single selected potentiometer in response to a key, keeping
    ''' it inside the scale's range. It applies the same one-selected-control rule as
    ''' ProcessKeyForSelection, but checks for CTRL_TIPO_POT.
    ''' </summary>
    Public Sub AdjustGaugePointer(ByVal b As Integer)

        If AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim cntrl As DevComponents.Instrumentation.GaugeControl
        Dim gauge_selezionato As Boolean
        Dim cont As Integer = 0
        Dim ctrlwincls As VallaLin.CtrlWinClass = New VallaLin.CtrlWinClass

        For Each ctrlwinItem As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values

            If ctrlwinItem.Selected Then

                cont = cont + 1

                If cont > 1 Then

                    gauge_selezionato = False
                    Exit For

                End If

                If (ctrlwinItem.tipo = CtrlTypeEnum.CTRL_TIPO_POT) Then

                    gauge_selezionato = True
                    ctrlwincls = ctrlwinItem

                End If

            End If

        Next

        If gauge_selezionato = False Then Exit Sub

        ' A record whose DtbELFVarType is 3 leaves the pointer untouched.
        If ctrlwincls.DtbELFVarType = 3 Then Exit Sub

        Try

            ' The gauge that is moved is the potentiometer widget's MyCursor. If the key is
            ' missing or the widget is of another type, the message is sent to SuperDebugPrint and
            ' the key is dropped.
            cntrl = CType(ControlsByKey.Item(ctrlwincls.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor

        Catch ex As Exception

            Call GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            Exit Sub

        End Try

        Dim stepSMALL As Double, stepLARGE As Double
        ' Both step sizes are handed to ComputeScalingLimits for this window and record; the large
        ' step is passed first.
        DeviceLink.DeviceLinkModule.ComputeScalingLimits(WindowIndex, ctrlwincls, stepLARGE, stepSMALL)

        ' Add and Subtract move by stepLARGE, while PageUp and PageDown move by stepSMALL. Only
        ' the pointer at index DisplayMode is moved; the pointer at StatusCode is then copied from
        ' it, so the two always end a keypress equal. Keys other than these four do nothing.
        Select Case b

            Case winForm.Keys.Add

                ' Add refuses a step that would pass the maximum; it does not clamp. Both sides
                ' are rounded with RoundToLong. With value 95, stepLARGE 10 and max 100, 105 >
                ' 100, so the pointer stays at 95.
                If RoundToLong(cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value + stepLARGE) > RoundToLong(cntrl.LinearScales(0).MaxValue) Then Exit Sub
                cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value + stepLARGE
                cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.StatusCode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value

            Case winForm.Keys.Subtract

                ' Subtract is the mirror image: a step whose rounded result falls below the
                ' rounded minimum is refused and nothing moves.
                If RoundToLong(cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value - stepLARGE) < RoundToLong(cntrl.LinearScales(0).MinValue) Then Exit Sub
                cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value - stepLARGE
                cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.StatusCode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value

            Case winForm.Keys.PageUp

                ' PageUp clamps instead of refusing. With value 98, stepSMALL 5 and max 100, 103 >
                ' 100, so the pointer is set to the rounded maximum, 100. A value of 90 would move
                ' to 95.
                If RoundToLong(cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value + stepSMALL) > RoundToLong(cntrl.LinearScales(0).MaxValue) Then

                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value = RoundToLong(cntrl.LinearScales(0).MaxValue)
                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.StatusCode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value

                Else

                    If RoundToLong(cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value + stepSMALL) > RoundToLong(cntrl.LinearScales(0).MaxValue) Then Exit Sub
                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value + stepSMALL
                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.StatusCode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value

                End If

            Case winForm.Keys.PageDown

                ' PageDown clamps to the rounded minimum when the small step would go below it.
                If RoundToLong(cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value - stepSMALL) < RoundToLong(cntrl.LinearScales(0).MinValue) Then

                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value = RoundToLong(cntrl.LinearScales(0).MinValue)
                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.StatusCode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value

                Else

                    If RoundToLong(cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value - stepSMALL) < RoundToLong(cntrl.LinearScales(0).MinValue) Then Exit Sub
                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value - stepSMALL
                    cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.StatusCode).Value = cntrl.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode).Value

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Handles a mouse-down on a potentiometer's gauge, which sits two TableLayoutPanels below the
    ''' Controllo_tipo_potenziometro. Nothing happens while HasEnabledValueWriter is True. A right
    ''' button shows the context menu without changing the selection; any other button selects this
    ''' control.
    ''' </summary>
    Public Sub OnGaugeMouseDown(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        If HasEnabledValueWriter() = True Then Exit Sub

        Dim PP_cntrl_evento As DevComponents.Instrumentation.GaugeControl = CType(cntl_padre, DevComponents.Instrumentation.GaugeControl)
        Dim tbl_liv2 As winForm.TableLayoutPanel = CType(PP_cntrl_evento.Parent, winForm.TableLayoutPanel)
        Dim tbl_liv1 As winForm.TableLayoutPanel = CType(tbl_liv2.Parent, winForm.TableLayoutPanel)
        Dim MyCtrlPotObj As Controllo_tipo_potenziometro = CType(tbl_liv1.Parent, Controllo_tipo_potenziometro)
        Dim ppMyKey As String = MyCtrlPotObj.CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)

        If e.Button = winForm.MouseButtons.Right Then

            Call TryShowContextMenu()

        Else

            Call SelectControl(ppMyCtrlWinClass, True)

        End If

    End Sub

    ''' <summary>
    ''' The TextBox's parent is the inner TableLayoutPanel. From there the chain
    ''' ForwardMouseFromPanel, then ForwardMouseFromParentPanel, climbs two more levels to reach the
    ''' potentiometer widget.
    ''' </summary>
    Public Sub OnTextBoxMouseDown(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call ForwardMouseFromPanel(CType(cntl_padre, winForm.TextBox).Parent, e)

    End Sub

    Public Sub OnLabelMouseDown(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call ForwardMouseFromPanel(CType(cntl_padre, DevComponents.DotNetBar.LabelX).Parent, e)

    End Sub

    ''' <summary>
    ''' cntl_padre must be the inner TableLayoutPanel; its parent, the outer panel, is passed on.
    ''' </summary>
    Public Sub ForwardMouseFromPanel(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call ForwardMouseFromParentPanel(CType(cntl_padre, winForm.TableLayoutPanel).Parent, e)

    End Sub

    ''' <summary>
    ''' A DataGridView sits directly in the outer panel, so it skips the first hop.
    ''' </summary>
    Public Sub OnGridMouseDown(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call ForwardMouseFromParentPanel(CType(cntl_padre, winForm.DataGridView).Parent, e)

    End Sub

    ''' <summary>
    ''' cntl_padre must be the outer TableLayoutPanel; its parent is the potentiometer widget.
    ''' </summary>
    Public Sub ForwardMouseFromParentPanel(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call HandlePotentiometerMouse(CType(cntl_padre, winForm.TableLayoutPanel).Parent, e)

    End Sub

    ''' <summary>
    ''' On a right click with nothing selected, this control is selected first so the context menu
    ''' has a target. The menu is shown only when TryGetControl finds a control registered under the
    ''' record's key. Any other button just selects the control.
    ''' </summary>
    Public Sub HandlePotentiometerMouse(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If IsEditorReady() = False Then Exit Sub

        Dim ppMyKey As String = CType(b, Controllo_tipo_potenziometro).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)

        If e.Button = winForm.MouseButtons.Right Then

            If CountSelected() = 0 Then Call SelectControl(ppMyCtrlWinClass, True)

            Dim cntl As New Control
            Dim presente As Boolean
            Call TryGetControl(ppMyCtrlWinClass.MyKeyInCollection, presente, cntl)
            If presente = True Then Call TryShowContextMenu()

        Else

            Call SelectControl(ppMyCtrlWinClass, True)
        End If

    End Sub

    ''' <summary>
    ''' The PictureBox sits directly in the LED widget, so a single hop reaches it.
    ''' </summary>
    Public Sub OnPictureBoxMouseDown(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call HandleLedMouse(CType(cntl_padre, winForm.PictureBox).Parent, e)

    End Sub

    ''' <summary>
    ''' Follows the same right-click and left-click rules as HandlePotentiometerMouse, for a
    ''' Controllo_tipo_led.
    ''' </summary>
    Public Sub HandleLedMouse(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If IsEditorReady() = False Then Exit Sub

        Dim ppMyKey As String = CType(b, Controllo_tipo_led).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)

        If e.Button = winForm.MouseButtons.Right Then

            If CountSelected() = 0 Then Call SelectControl(ppMyCtrlWinClass, True)

            Dim cntl As New Control
            Dim presente As Boolean
            Call TryGetControl(ppMyCtrlWinClass.MyKeyInCollection, presente, cntl)
            If presente = True Then Call TryShowContextMenu()

        Else

            Call SelectControl(ppMyCtrlWinClass, True)
        End If

    End Sub

    ''' <summary>
    ''' A GaugeControl's direct parent must implement ControlTypes.IGaugeControl.
    ''' </summary>
    Public Sub OnGaugeControlMouseDown(ByVal cntl_padre As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Call HandleGaugeMouse(CType(cntl_padre, DevComponents.Instrumentation.GaugeControl).Parent, e)

    End Sub

    ''' <summary>
    ''' Follows the same select-then-menu rule as the other widget mouse handlers, with the key read
    ''' through the IGaugeControl interface.
    ''' </summary>
    Public Sub HandleGaugeMouse(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If IsEditorReady() = False Then Exit Sub

        Dim ppMyKey As String = CType(b, ControlTypes.IGaugeControl).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)

        If e.Button = winForm.MouseButtons.Right Then

            If CountSelected() = 0 Then Call SelectControl(ppMyCtrlWinClass, True)

            Dim cntl As New Control
            Dim presente As Boolean
            Call TryGetControl(ppMyCtrlWinClass.MyKeyInCollection, presente, cntl)
            If presente = True Then

                Call TryShowContextMenu()

            End If

        Else

            Call SelectControl(ppMyCtrlWinClass, True)

        End If

    End Sub

    ''' <summary>
    ''' The click chain mirrors the mouse-down chain. This GaugeControl is two panels below a
    ''' potentiometer widget and ends in HandlePotentiometerClick, which opens the editor instead of
    ''' selecting.
    ''' </summary>
    Public Sub OnGaugeControlClick(ByVal gaug As Object, ByVal e As System.EventArgs)

        Call ForwardClickFromPanel(CType(gaug, DevComponents.Instrumentation.GaugeControl).Parent, e)

    End Sub

    Public Sub OnTextBoxClick(ByVal txt As Object, ByVal e As System.EventArgs)

        Call ForwardClickFromPanel(CType(txt, winForm.TextBox).Parent, e)

    End Sub

    Public Sub OnLabelClick(ByVal cntl_padre As Object, ByVal e As System.EventArgs)

        Call ForwardClickFromPanel(CType(cntl_padre, DevComponents.DotNetBar.LabelX).Parent, e)

    End Sub

    Public Sub ForwardClickFromPanel(ByVal cntl_padre As Object, ByVal e As System.EventArgs)

        Call ForwardClickFromParentPanel(CType(cntl_padre, winForm.TableLayoutPanel).Parent, e)

    End Sub

    Public Sub OnGridClick(ByVal cntl_padre As Object, ByVal e As System.EventArgs)

        Call ForwardClickFromParentPanel(CType(cntl_padre, winForm.DataGridView).Parent, e)

    End Sub

    Public Sub ForwardClickFromParentPanel(ByVal cntl_padre As Object, ByVal e As System.EventArgs)

        Call HandlePotentiometerClick(CType(cntl_padre, winForm.TableLayoutPanel).Parent, e)

    End Sub

    ''' <summary>
    ''' A click opens the editor through BeginEdit; the mouse-down handlers only select.
    ''' </summary>
    Public Sub HandlePotentiometerClick(ByVal b As Object, ByVal e As System.EventArgs)

        If AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim ppMyKey As String = CType(b, Controllo_tipo_potenziometro).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)
        Call BeginEdit(ppMyCtrlWinClass)

    End Sub

    Public Sub OnPictureBoxClick(ByVal cntl_padre As Object, ByVal e As System.EventArgs)

        Call HandleLedClick(CType(cntl_padre, winForm.PictureBox).Parent, e)

    End Sub

    ''' <summary>
    ''' An LED click opens the editor for the LED's record through BeginEdit.
    ''' </summary>
    Public Sub HandleLedClick(ByVal b As Object, ByVal e As System.EventArgs)

        If AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim ppMyKey As String = CType(b, Controllo_tipo_led).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)
        Call BeginEdit(ppMyCtrlWinClass)

    End Sub

    ''' <summary>
    ''' Here the GaugeControl's parent must implement IGaugeControl; a potentiometer widget is not
    ''' expected.
    ''' </summary>
    Public Sub OnSlideGaugeClick(ByVal cntl_padre As Object, ByVal e As System.EventArgs)

        Call HandleCommandClick(CType(cntl_padre, DevComponents.Instrumentation.GaugeControl).Parent, e)

    End Sub

    Public Sub HandleCommandClick(ByVal b As Object, ByVal e As System.EventArgs)

        If AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim ppMyKey As String = CType(b, ControlTypes.IGaugeControl).CtrlWinKey
        Dim ppMyCtrlWinClass As VallaLin.CtrlWinClass
        Dim PPsearched As Boolean = False
        ppMyCtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(ppMyKey, PPsearched)
        Call BeginEdit(ppMyCtrlWinClass)

    End Sub

    ''' <summary>
    ''' Returns the command image stored at ctrlmisura.CommandIndex and creates it when that slot is
    ''' empty. An existing command gets its height from CommandSize and its width from the height
    ''' times the aspect ratio of the image chosen by CommandImage_Type. Types other than 0 and 1
    ''' leave the width unchanged.
    ''' </summary>
    Public Function GetOrCreateCommand(ByVal ctrlmisura As Controllo_tipo_misura, ByVal ctrlwincls As VallaLin.CtrlWinClass) As Controllo_Command

        If ctrlmisura.Controls.Count = ctrlmisura.CommandIndex Then

            ' The slot is empty when Count equals CommandIndex. Add then appends at exactly that
            ' index, so the cast on the next line finds the new command. A newly created command
            ' is not sized in this call.
            ctrlmisura.Controls.Add(New Controllo_Command(AppState.DisplayState.FormStates(ctrlwincls.windowindex).BackGroungControls_Ratio))
            Dim ppObj As Controllo_Command = CType(ctrlmisura.Controls.Item(ctrlmisura.CommandIndex), Controllo_Command)
            ppObj.Anchor = winForm.AnchorStyles.None
            ppObj.Cursor = winForm.Cursors.Default
            ppObj.SizeMode = winForm.PictureBoxSizeMode.Zoom
            ppObj.TabStop = False
            ppObj.Visible = True
            ' This MouseDown subscription is undone in UpdateCommandVisibility before the command
            ' is disposed.
            AddHandler ppObj.MouseDown, AddressOf OnCommandImageMouseDown

        Else

            ' The first sizing always writes the width and then marks the record as sized. Later
            ' calls write the width only when it differs from the computed value.
            If ctrlwincls.CommandSizeIsDefined = False Then

                Dim commandObj As Controllo_Command = CType(ctrlmisura.Controls.Item(ctrlmisura.CommandIndex), Controllo_Command)
                commandObj.ControlHeight = ctrlwincls.CommandSize

                Select Case ctrlwincls.CommandImage_Type

                    Case 0

                        ' Width is the height scaled by the image's aspect ratio. For an image 60
                        ' wide and 30 high the ratio is 2.0, so a height of 40 gives a width of
                        ' 80.
                        commandObj.ControlWidth = CInt(commandObj.ControlHeight * ResourceAspect(My.Resources.pressedQ))

                    Case 1

                        commandObj.ControlWidth = CInt(commandObj.ControlHeight * ResourceAspect(My.Resources.qon))

                End Select

                ctrlwincls.CommandSizeIsDefined = True

            Else

                Dim commandObj As Controllo_Command = CType(ctrlmisura.Controls.Item(ctrlmisura.CommandIndex), Controllo_Command)
                commandObj.ControlHeight = ctrlwincls.CommandSize

                Select Case ctrlwincls.CommandImage_Type

                    Case 0

                        If commandObj.ControlWidth <> CInt(commandObj.ControlHeight * ResourceAspect(My.Resources.pressedQ)) Then commandObj.ControlWidth = CInt(commandObj.ControlHeight * ResourceAspect(My.Resources.pressedQ))

                    Case 1

                        If commandObj.ControlWidth <> CInt(commandObj.ControlHeight * ResourceAspect(My.Resources.qon)) Then commandObj.ControlWidth = CInt(commandObj.ControlHeight * ResourceAspect(My.Resources.qon))

                End Select

            End If

        End If

        Return CType(ctrlmisura.Controls.Item(ctrlmisura.CommandIndex), Controllo_Command)

    End Function

    ''' <summary>
    ''' The / operator here gives a Double, so 3 by 2 yields 1.5, not 1. Each read of a My.Resources
    ''' image property creates a new Image, so the one passed in belongs to this call and is
    ''' disposed once its size is read.
    ''' </summary>
    Private Function ResourceAspect(ByVal img As System.Drawing.Image) As Double

        Try
            Return img.Width / img.Height
        Finally
            img.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Shows the command when the record enables it, creating it if needed. Otherwise it detaches
    ''' and disposes the command, but only when the command is the widget's last child at
    ''' CommandIndex.
    ''' </summary>
    Public Sub UpdateCommandVisibility(ByVal ctrlwincls As VallaLin.CtrlWinClass)
        Dim PPsearched As Boolean

        Dim ppCtrl As Controllo_tipo_misura = GetMeasureControl(ctrlwincls.MyKeyInCollection, PPsearched)

        If ctrlwincls.CommandEnabled = True Then

            Dim command As Controllo_Command = GetOrCreateCommand(ppCtrl, ctrlwincls)
            command.Visible = True


        Else

            ' Count equal to CommandIndex + 1 means the command slot holds a control. When Count
            ' equals CommandIndex, there is nothing to remove.
            If ppCtrl.Controls.Count = ppCtrl.CommandIndex + 1 Then

                Dim removedCommand As Controllo_Command = CType(ppCtrl.Controls.Item(ppCtrl.CommandIndex), Controllo_Command)
                ' The handler is removed, then the child is detached from the widget, and only
                ' after that is it disposed.
                RemoveHandler removedCommand.MouseDown, AddressOf OnCommandImageMouseDown
                ppCtrl.Controls.RemoveAt(ppCtrl.CommandIndex)
                removedCommand.Dispose()

            End If



        End If

    End Sub


End Class

End Namespace
