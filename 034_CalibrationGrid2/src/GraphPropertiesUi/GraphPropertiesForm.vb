' Edits the chart display settings: six colors and the highlighted-line thickness. Load copies the
' shared GraphSettings into the HL field and shows each color as a label swatch. The color buttons
' and the thickness box change only HL. The OK button writes HL back to GraphSettings, saves each
' value through DeviceXmlStore, pushes the background and four line colors to the live chart, and
' raises a change notification before closing. Escape, the second button and a timer watching a
' shared flag all close the form without those save steps.
Namespace GraphPropertiesUi
Friend Class GraphPropertiesForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Working copy of the graph settings for the life of the form. Load fills it, and the edit and
    ''' save handlers read it, so Load must run before any of them.
    ''' </summary>
    Dim HL As GallaNor.EvneZa.Graph_variables

    ''' <summary>
    ''' Escape closes through CloseForm, the same path as the second button, so none of the OK
    ''' handler's save steps run.
    ''' </summary>
    Private Sub GraphPropertiesForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                CloseForm()
        End Select
    End Sub

    Private Sub GraphPropertiesForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Loads the form's localized captions for the current language, keyed by the form name,
        ' before any values are filled in.
        IxneLor.FormAndControlModule.Carico_lingua_form(App.Data.StartupModule.SettingsDataSet, App.State.ApplicationState.LanguageCode, Me, Me.Name, False)

        'legge il valore corrente
        HL = App.Data.StartupModule.GraphSettings

        'setta i valori
        Label_background_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.background_color)
        Label_Grid_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.Grid_color)
        Label_NormalLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.llines_color)
        Label_HighlightedLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.hline_color)
        Label_Cursor_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.cursor_color)
        label_CurrentValue_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.currentvalue_color)
        ' Str puts a leading space before non-negative numbers, so Trim is needed to give plain
        ' text such as "3".
        spessore.Text = Trim(Str(HL.hline_thickness))

        ' Row 1 of GrigliaComandi is collapsed to zero height, hiding its contents while the row
        ' itself stays in the layout.
        GrigliaComandi.RowStyles(1).Height = 0

    End Sub

    ''' <summary>
    ''' Runs on every keystroke. Typing "12" into an empty box: "1" gives 1, which is kept; "12"
    ''' gives 12, which is rejected, so the text goes back to "1". Clearing the box gives 0, which
    ''' is rejected, so the box cannot be left empty.
    ''' </summary>
    Private Sub spessore_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles spessore.TextChanged
        Dim valore As Double

        valore = Val(Me.spessore.Text)

        ' Val reads only the leading number, so "3abc" gives 3 and "" gives 0. Only values
        ' strictly between 0.5 and 10 are kept. CShort rounds half to even, so 2.5 stores 2, 3.5
        ' stores 4 and 9.7 stores 10.
        If valore > 0.5 And valore < 10 Then
            HL.hline_thickness = CShort(valore)
        Else
            ' Puts back the last accepted value. Setting Text here can raise this handler again,
            ' this time with that value.
            Me.spessore.Text = Trim(Str(HL.hline_thickness))
        End If

    End Sub

    Private Sub spessore_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles spessore.Enter
    End Sub

    Private Sub spessore_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles spessore.Leave

        ' On leaving the box, the text is replaced by the stored whole number, so a typed "2.5"
        ' shows as "2" and "3abc" shows as "3".
        spessore.Text = Trim(Str(HL.hline_thickness))

    End Sub

    ''' <summary>
    ''' Shared close path for Escape, the second button and the timer.
    ''' </summary>
    Public Sub CloseForm()
        Me.Close()
    End Sub

    Private Sub _Command1_0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Command1_0.Click

        ' GraphSettings is assigned first because the chart updates below read from it, not from
        ' HL.
        App.Data.StartupModule.GraphSettings = HL

        ' Each of the seven values is saved to the chart base file under section "EditorGraph"
        ' with its own key. The other arguments come from StartupModule, and all seven calls pass
        ' the same two False flags.
        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "BackColor", HL.background_color, False, False)
        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "GridColor", HL.Grid_color, False, False)
        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "LinesColor", HL.llines_color, False, False)
        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "HLineColor", HL.hline_color, False, False)
        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "CursorColor", HL.cursor_color, False, False)
        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "CurrentValueColor", HL.currentvalue_color, False, False)

        App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.ChartBaseFile, "EditorGraph", "HLineThickness", HL.hline_thickness, False, False)

        ' Only the editor at index RowCount in CalibrationEditors gets the new background. Its
        ' StripGrafico is cast to Control to reach BackColor.
        CType(App.State.ApplicationState.CalibrationEditors(App.State.ApplicationState.RowCount).StripGrafico, System.Windows.Forms.Control).BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(App.Data.StartupModule.GraphSettings.background_color)

        ' The four line colors go into StripChartHelper's shared fields. Grid color and thickness
        ' are saved above but not pushed here.
        CalibrationViewHelper.StripChartHelper._cursorColor = App.Data.StartupModule.GraphSettings.cursor_color
        CalibrationViewHelper.StripChartHelper._currentValueColor = App.Data.StartupModule.GraphSettings.currentvalue_color
        CalibrationViewHelper.StripChartHelper._hlineColor = App.Data.StartupModule.GraphSettings.hline_color
        CalibrationViewHelper.StripChartHelper._llinesColor = App.Data.StartupModule.GraphSettings.llines_color

        ' Sent only after all shared values above are in place, so listeners see the new settings.
        CalibrationMessaging.CalibrationBridge.NotifyDisplayGraphicParametersChanged()

        Me.Close()
    End Sub

    Private Sub _Command1_1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Command1_1.Click
        CloseForm()
    End Sub

    ''' <summary>
    ''' Seeds the picker with the current color and shows it modally over MainForm. On return, the
    ''' picked color is stored in HL and shown on the swatch. The other five color handlers take the
    ''' same steps for their own field and label.
    ''' </summary>
    Private Sub Command_background_color_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_background_color.Click
        Dim ShowOK As Boolean
        _pickerDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.background_color)
        ShowOK = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        ' IsFileDialogOpen is set while the dialog is shown and then put back to its earlier value
        ' rather than cleared, so a flag already set by an outer caller stays set.
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _pickerDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = ShowOK
        ' The dialog's Color is read whether or not the dialog was confirmed. Only a non-negative
        ' integer from GetIntColorFromNET is stored.
        If IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color) >= 0 Then
            HL.background_color = IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color)
            Label_background_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.background_color)
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the background handler, for the grid color and its swatch.
    ''' </summary>
    Private Sub Command_Grid_color_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_Grid_color.Click
        Dim ShowOK As Boolean
        _pickerDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.Grid_color)
        ShowOK = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _pickerDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = ShowOK
        If IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color) >= 0 Then
            HL.Grid_color = IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color)
            Label_Grid_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.Grid_color)
        End If
    End Sub

    ''' <summary>
    ''' Same steps, for the normal line color kept in llines_color.
    ''' </summary>
    Private Sub Command_NormalLine_Color_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_NormalLine_Color.Click
        Dim ShowOK As Boolean
        _pickerDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.llines_color)
        ShowOK = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _pickerDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = ShowOK
        If IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color) >= 0 Then
            HL.llines_color = IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color)
            Label_NormalLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.llines_color)
        End If
    End Sub

    ''' <summary>
    ''' Same steps, for the highlighted line color kept in hline_color.
    ''' </summary>
    Private Sub Command_HighlightedLine_Color_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_HighlightedLine_Color.Click
        Dim ShowOK As Boolean
        _pickerDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.hline_color)
        ShowOK = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _pickerDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = ShowOK

        If IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color) >= 0 Then
            HL.hline_color = IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color)
            Label_HighlightedLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.hline_color)
        End If
    End Sub

    ''' <summary>
    ''' Same steps, for the cursor color.
    ''' </summary>
    Private Sub Command_Cursor_Color_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_Cursor_Color.Click
        Dim ShowOK As Boolean
        _pickerDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.cursor_color)
        ShowOK = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _pickerDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = ShowOK
        If IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color) >= 0 Then
            HL.cursor_color = IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color)
            Label_Cursor_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.cursor_color)
        End If
    End Sub

    ''' <summary>
    ''' Same steps, for the current-value color and its label.
    ''' </summary>
    Private Sub Command_CurrentValue_Color_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_CurrentValue_Color.Click
        Dim ShowOK As Boolean
        _pickerDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.currentvalue_color)
        ShowOK = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _pickerDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = ShowOK
        If IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color) >= 0 Then
            HL.currentvalue_color = IxneLor.FormAndControlModule.GetIntColorFromNET(_pickerDialog.Color)
            label_CurrentValue_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(HL.currentvalue_color)
        End If
    End Sub

    ''' <summary>
    ''' Timer1 polls this flag. Once CalibrationFlagFour is True, the form closes through CloseForm,
    ''' so the OK handler's save steps do not run.
    ''' </summary>
    Private Sub Timer_Comandi_Shortcut_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        If CalibrationMessaging.CalibrationBridge.CalibrationFlagFour = True Then
            CloseForm()
        End If
    End Sub
End Class
End Namespace
