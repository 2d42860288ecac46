' Runs the window property editor's device and channel picker for the current display window.
' Before the dialog opens, ApplyWindowProperties seeds the shared DisplayState.Settings and a
' single PageRecords(0) entry from the window's tipo, the number of selected controls and the
' edited grid row. These values are the inputs and outputs of FrmDeviceChannel. After the dialog
' closes, a changed device name or caption rebinds the window to the chosen device, reloads its
' macro data and colours, writes the channel or title back, and refreshes the grids and the
' selection. Timers are stopped and the modal flag is set only for the dialog, and both are
' restored afterwards.
Imports System.IO
Imports LandaVik
Imports IxneLor
Imports TalvaLor
Imports ECTDbClassLibrary
Imports GallaNor
Imports VallaLin
Imports IxneLor.FormAndControlModule
Imports AppState
Imports DisplayControl
Imports App.Devices
Imports ControlConfiguration
Imports StreamCopy
Imports CalibrationLoading
Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' A rowIndex of 3 selects the title-row path, where the picked channel becomes CustomTitle.
    ''' Any other value updates the channel shown in row 1. The other settings are prepared here,
    ''' and the dialog's result is read back after ShowDialog.
    ''' </summary>
    Private Sub ApplyWindowProperties(ByVal rowIndex As Integer)
        Dim macroFlag As Boolean
        ' This index is captured once and used for every DisplayForms access below. The final call
        ' to Aggiorna_ControdaModificare_Da_Interfaccia_Properties asks for the active index
        ' again.
        Dim windowIndex As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        DisplayState.Settings.StatusMessage = CalibrationLoader.SharedMessage
        DisplayState.Settings.StatusCounter = CalibrationLoader.SharedCounter
        ' The filter is cleared before the dialog opens and again at the end, so the picker starts
        ' unfiltered and no filter is left behind.
        DisplayState.Settings.FilterText = ""
        DisplayState.Settings.FilterIndex = 0
        DisplayState.Settings.IsSelectionRequest = True
        ' The device information is saved under the upper-cased file name, without extension, of
        ' the window's DbMisBase path.
        AppUtilities.SaveDeviceInformation(UCase(Path.GetFileNameWithoutExtension(DisplayWindowManager.CurrentWindow.DbMisBase_get())))
        ' A one-element array (upper bound 0) is created, so exactly one record is exchanged with
        ' the dialog. Reset clears any earlier contents.
        DisplayState.PageRecords = New DisplayState.PageRecord(0) {}
        DisplayState.PageRecords(0).Reset()
        Dim previousDeviceName, previousCaption As String
        Dim previousModalState As Boolean
        ' With more than one control selected, no channel is pre-filled (Group -1) and both
        ' channel and calibration selection are off. Only the device can change, and the channel
        ' write-back further down is skipped.
        If DisplayState.DisplayForms(windowIndex).CountSelected() > 1 Then
            DisplayState.PageRecords(0).Caption = ""
            DisplayState.PageRecords(0).Group = -1
            DisplayState.Settings.ChannelSelectionEnabled = False
            DisplayState.Settings.CalibrationSelectionEnabled = False
            DisplayState.Settings.SelectionCategory = ""
        Else
            ' Each channel or calibration kind pre-fills the record with the window's current
            ' FactoryName and StaticTableIndex. The kinds differ only in SelectionCategory and in
            ' whether calibration selection is enabled.
            Select Case DisplayWindowManager.CurrentWindow.tipo
                Case 2, 4 To 6
                    DisplayState.PageRecords(0).Caption = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
                    DisplayState.PageRecords(0).Group = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex
                    DisplayState.Settings.ChannelSelectionEnabled = True
                    DisplayState.Settings.CalibrationSelectionEnabled = False
                    DisplayState.Settings.SelectionCategory = "Channels"
                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                    DisplayState.PageRecords(0).Caption = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
                    DisplayState.PageRecords(0).Group = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex
                    DisplayState.Settings.ChannelSelectionEnabled = True
                    DisplayState.Settings.CalibrationSelectionEnabled = True
                    ' Calibration kinds also pass the descriptor name and category from the
                    ' FormStates entry at the window's own windowindex.
                    DisplayState.Settings.CalibrationInfo = New DisplayState.SoftwareInfo(DisplayState.FormStates(DisplayWindowManager.CurrentWindow.windowindex).Base.CalibrationDescriptorName, DisplayState.FormStates(DisplayWindowManager.CurrentWindow.windowindex).Base.CalibrationCategory)
                    DisplayState.Settings.SelectionCategory = "CalibrationValues"
                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA
                    DisplayState.PageRecords(0).Caption = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
                    DisplayState.PageRecords(0).Group = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex
                    DisplayState.Settings.ChannelSelectionEnabled = True
                    DisplayState.Settings.CalibrationSelectionEnabled = True
                    DisplayState.Settings.CalibrationInfo = New DisplayState.SoftwareInfo(DisplayState.FormStates(DisplayWindowManager.CurrentWindow.windowindex).Base.CalibrationDescriptorName, DisplayState.FormStates(DisplayWindowManager.CurrentWindow.windowindex).Base.CalibrationCategory)
                    DisplayState.Settings.SelectionCategory = "CalibrationCurves"
                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                    DisplayState.PageRecords(0).Caption = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
                    DisplayState.PageRecords(0).Group = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex
                    DisplayState.Settings.ChannelSelectionEnabled = True
                    DisplayState.Settings.CalibrationSelectionEnabled = True
                    DisplayState.Settings.CalibrationInfo = New DisplayState.SoftwareInfo(DisplayState.FormStates(DisplayWindowManager.CurrentWindow.windowindex).Base.CalibrationDescriptorName, DisplayState.FormStates(DisplayWindowManager.CurrentWindow.windowindex).Base.CalibrationCategory)
                    DisplayState.Settings.SelectionCategory = "CalibrationMaps"
                ' Other kinds start with nothing selected. Only the title row (rowIndex 3) turns
                ' channel selection on.
                Case Else
                    DisplayState.PageRecords(0).Caption = ""
                    DisplayState.PageRecords(0).Group = -1
                    DisplayState.Settings.ChannelSelectionEnabled = False
                    DisplayState.Settings.CalibrationSelectionEnabled = False
                    DisplayState.Settings.SelectionCategory = ""
                    If rowIndex = 3 Then
                        DisplayState.Settings.ChannelSelectionEnabled = True
                        DisplayState.Settings.CalibrationSelectionEnabled = False
                        DisplayState.Settings.SelectionCategory = "Channels"
                        ' On an ElfOriented device, the current title text becomes the caption
                        ' unless it starts with "*" or "0x".
                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Then
                            Dim titleValue As String = CStr(GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value)
                            If Not titleValue.StartsWith("*") And Not titleValue.StartsWith("0x") Then DisplayState.PageRecords(0).Caption = titleValue
                        Else
                            Dim titleValue As String = CStr(GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value)
                            ' On a non-ELF device, a title such as "*12" becomes Group 12: Replace
                            ' gives "12" and Val gives 12. Any other text leaves Group at -1.
                            If titleValue.StartsWith("*") Then
                                DisplayState.PageRecords(0).Caption = ""
                                DisplayState.PageRecords(0).Group = CInt(Val(titleValue.Replace("*", "")))
                            End If
                        End If
                    End If
            End Select
        End If
        ' IsLineVariable is true only for CTRL_TIPO_POT windows.
        DisplayState.Settings.IsLineVariable = (DisplayWindowManager.CurrentWindow.tipo = CtrlTypeEnum.CTRL_TIPO_POT)
        ' These snapshots, taken before the dialog, are compared afterwards to detect whether the
        ' user changed anything.
        previousDeviceName = DisplayState.Settings.SelectedDeviceName
        previousCaption = DisplayState.PageRecords(0).Caption
        DisabilitaTimer()
        ' The previous modal flag is saved and restored rather than reset to False, so an outer
        ' modal state survives the dialog.
        previousModalState = MdiController.IsModalSelectionActive
        MdiController.IsModalSelectionActive = True
        ' PendingCount is set to the window's windowindex just before the dialog is shown.
        DisplayState.PendingCount = DisplayWindowManager.CurrentWindow.windowindex
        FrmDeviceChannel.ShowDialog(Me)
        MdiController.IsModalSelectionActive = previousModalState
        AbilitaTimer()
        ' Work continues only if a device is selected and either its name differs (ignoring case)
        ' or the caption differs (case-sensitive). For example, "ecu1" against "ECU1" with an
        ' unchanged caption is treated as no change.
        If DisplayState.Settings.SelectedDeviceName <> "" And (UCase(DisplayState.Settings.SelectedDeviceName) <> UCase(previousDeviceName) Or StrComp(DisplayState.PageRecords(0).Caption, previousCaption, CompareMethod.Binary) <> 0) Then
            _modified = True
            DisplayWindowManager.SlotFlagsA(0) = False
            Dim baseFormPath As String = ""
            Dim fullFormPath As String = ""
            Dim description As String = ""
            ' The three ByRef arguments receive the base form path, the full form path and the
            ' description for the selected form device name. They start as "" so the values are
            ' defined even if nothing is filled in.
            MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(DisplayState.Settings.SelectedFormDeviceName, baseFormPath, fullFormPath, description)
            DisplayWindowManager.CurrentWindow.DbMis_set(baseFormPath, fullFormPath, description)
            ' The macro data and colours are reloaded only when the device itself changed, not
            ' when only the caption did.
            If UCase(DisplayState.Settings.SelectedDeviceName) <> UCase(previousDeviceName) Then
                Dim basePureName As String = ""
                Dim ds As New DataSet()
                Dim readFlag1 As Boolean = False
                Dim readFlag2 As Boolean = False
                Dim readText As String = ""
                Dim elfOriented As Boolean = False
                Dim readFlag4 As Boolean = False
                ' Main device properties, the pure base name and the colours are applied only if
                ' reading the device macro for the cleaned DbMisCompleto name succeeds. The
                ' DataSet is disposed either way.
                If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, ds, ECTDeviceFunctions.CleanMultiDeviceSuffix(DisplayWindowManager.CurrentWindow.DbMisCompleto_get()), macroFlag, readFlag1, readFlag2, readText, False, elfOriented, readFlag4, False, True) Then
                    Dim found As Boolean = False
                    DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, found, True, True, ds, elfOriented, DisplayWindowManager.CurrentWindow.DbMisCompleto_get(), basePureName)
                    DisplayWindowManager.CurrentWindow.DbMisBasePuro_set(basePureName)
                    CalibrationWindowLoader.ApplyTitleColors(ds, DisplayWindowManager.CurrentWindow)
                    CalibrationWindowLoader.ApplyValueColors(ds, DisplayWindowManager.CurrentWindow)
                End If
                ds.Dispose()
                ' Each colour row (3, 5, 7 and 9) is refreshed only when enabled. A colour
                ' conversion failure is just logged, and the row is still made visible.
                If EnabledRow(ColorGrid, 3) Then
                    Try
                        ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueForecolor)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                    ColorGrid.Rows(3).Visible = True
                End If
                If EnabledRow(ColorGrid, 5) Then
                    Try
                        ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                    ColorGrid.Rows(5).Visible = True
                End If
                If EnabledRow(ColorGrid, 7) Then
                    Try
                        ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                    ColorGrid.Rows(7).Visible = True
                End If
                If EnabledRow(ColorGrid, 9) Then
                    Try
                        ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                    ColorGrid.Rows(9).Visible = True
                End If
                ' These three fields are zeroed whenever the device changes.
                DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0.0F
                DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0.0F
                DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0.0F
            End If
            ' The channel or title is written back only for a single selection, which matches the
            ' earlier case where the dialog had a channel to edit.
            If DisplayState.DisplayForms(windowIndex).CountSelected() = 1 Then
                Select Case DisplayWindowManager.CurrentWindow.tipo
                    ' The picked caption and group become FactoryName, StaticTableIndex and
                    ' DtbChannelIndex. They are then pushed to the selection, and the properties
                    ' UI is refreshed. POT windows also reload their correction settings.
                    Case 2, 4 To 6, 103 To 105
                        DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName = DisplayState.PageRecords(0).Caption
                        DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex = DisplayState.PageRecords(0).Group
                        DisplayWindowManager.CurrentWindow.DtbChannelIndex = DisplayState.PageRecords(0).Group
                        DisplayState.DisplayForms(windowIndex).ApplySettingsToSelection(DisplayWindowManager.CurrentWindow)
                        Aggiorna_interfaccia_properties_da_controdamodificare(windowIndex, False)
                        If DisplayWindowManager.CurrentWindow.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione(True, DisplayWindowManager.CurrentWindow)
                    Case Else
                        If rowIndex = 3 Then
                            Dim title As String
                            ' Non-ELF titles are stored in the "*n" form that is parsed before the
                            ' dialog. For example, Group 12 gives Str " 12", which Trim makes
                            ' "12", so the title is "*12". ELF titles store the caption.
                            If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Then
                                title = "*" & Trim(Str(DisplayState.PageRecords(0).Group))
                            Else
                                title = DisplayState.PageRecords(0).Caption
                            End If
                            DisplayWindowManager.CurrentWindow.CustomTitle = title
                            DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex = DisplayState.PageRecords(0).Group
                            DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName = DisplayState.PageRecords(0).Caption
                            ' Only ELF devices copy the record's Column into CustomSize, indexed
                            ' by IsTooltipShown.
                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Then DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = DisplayState.PageRecords(0).Column
                            DisplayState.DisplayForms(windowIndex).ApplySettingsToSelection(DisplayWindowManager.CurrentWindow)
                            Aggiorna_interfaccia_properties_da_controdamodificare(windowIndex, False)
                        End If
                End Select
            End If
            ' Row 0 shows the new base file name without its extension.
            GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = Path.GetFileNameWithoutExtension(DisplayWindowManager.CurrentWindow.DbMisBase_get())
            ' When channel selection is on, the title path shows CustomTitle in both the value and
            ' the Tag.
            If DisplayState.Settings.ChannelSelectionEnabled Then
                If rowIndex = 3 Then
                    GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomTitle
                    GeneralGrid.Rows(3).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.CustomTitle
                Else
                    ' The channel path shows FactoryName in row 1. Non-ELF devices get an index
                    ' suffix, for example "name [7]". The Tag keeps only the bare name.
                    Dim indexSuffix As String = ""
                    If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Then indexSuffix = " [" & Trim(Str(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
                    GeneralGrid.Rows(1).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName & indexSuffix
                    GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
                End If
            End If
            ' The selection is refreshed in two steps, and then the edited properties are copied
            ' back to the control at the active window index.
            DisplayState.DisplayForms(windowIndex).RefreshSelection(True)
            DisplayState.DisplayForms(windowIndex).RefreshSelection(1, False)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())
        End If
        ' The filter is cleared on every exit, whether or not anything changed.
        DisplayState.Settings.FilterText = ""
        DisplayState.Settings.FilterIndex = 0
    End Sub

End Class
End Namespace
