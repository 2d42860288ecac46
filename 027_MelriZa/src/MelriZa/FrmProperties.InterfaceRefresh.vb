' Refreshes the properties form's grids for whatever is selected on a display window, and keeps
' the form's shared state in step with that selection.
' Ridefinisci_properties_da_controdamodificare is the entry point. It clears the difference flags
' in DisplayWindowManager, rebuilds the grids through
' Aggiorna_interfaccia_properties_da_controdamodificare, stores a clone of CurrentWindow in
' _controlWindow and reselects the tab named by CurrentDisplayName. With one control selected, the
' grids are laid out and filled by control type. With several selected, CurrentWindow becomes a
' merged view whose differing properties are reset to neutral values and flagged.
' VerificaIndirizzoMemAddressinFaseDiModifca re-resolves an edited memory address and retitles the
' window, and two handlers react to the form closing and to the Escape key.
Imports System.IO
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Metro
Imports System.Threading.Thread

Imports TalvaLor
Imports ECTBaseClassLibrary.Base_group
Imports GallaNor
Imports GallaNor.FontModule
Imports GallaNor.ControlModule
Imports LorneDor.DevDataTxtConst
Imports VallaLin
Imports LandaVik
Imports IxneLor

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits MetroForm

    ''----------------------------------------------------
    ' VerificaIndirizzoMemAddressinFaseDiModifca()
    ''----------------------------------------------------
    Public Sub VerificaIndirizzoMemAddressinFaseDiModifca(ByVal finestra As Integer)
        ' Only a single-selection edit is re-resolved, so two or more selected controls leave
        ' everything unchanged. A count of zero still passes this check.
        If AppState.DisplayState.DisplayForms(finestra).CountSelected() > 1 Then Exit Sub
        Select Case DisplayControl.DisplayWindowManager.CurrentWindow.tipo
            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP

                ' Row 3 of GeneralGrid holds the address text as the user typed it. It is read as
                ' a string and handed to the resolver below.
                Dim Address As String = CStr(GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value)
                Dim OldDimension As Integer
                ' The size is read for the current tooltip state so that it can be written back
                ' once the address has been resolved.
                OldDimension = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                ' Resolves the typed address against the window's variable database. It uses the
                ' communication object of the first server node only, and the last argument is
                ' passed as 0.
                DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.CalcolaIndirizzoASize(App.Devices.MdiController.ServerNodes(0).ECTCommObj, DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get(), AppState.DisplayState.IsTooltipShown, Address, 0)

                ' Writes the saved size back, so that resolving the address leaves the size as it
                ' was. In variable mode the designed size is set to the same saved value as well.
                DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = OldDimension
                If DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.VariableMode Then DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = OldDimension
                ' The title and the text widths change only when the resolved address is accepted.
                ' Otherwise the window keeps its old title.
                If DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.AddressIsOk(AppState.DisplayState.IsTooltipShown) Then
                    Select Case DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.Type
                        Case LorneNex.AddressType.StaticAddressMode
                            ' Static addresses show the hex address followed by the table index
                            ' after an asterisk. For example, address 0x1A2B with index 3 gives
                            ' "0x1A2B(*3)".
                            DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle = "0x" & Hex(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue()) + "(*" & Trim(Str(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) + ")"
                            ' Each of the three address modes zeroes the same three stored text
                            ' widths after setting the title.
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
                        Case LorneNex.AddressType.FirmwareAddressMode
                            ' Firmware addresses show the hex address followed by the trimmed
                            ' factory name in parentheses, as in "0x1A2B(name)".
                            DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle = "0x" & Hex(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue()) + "(" & Trim(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName) + ")"
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
                        Case LorneNex.AddressType.VariableMode
                            ' In variable mode the title is replaced only if it already starts
                            ' with 0x, in either case. A title made of other text is left alone,
                            ' and the new title has no suffix.
                            If DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle.ToUpper.StartsWith("0X") Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle = "0x" & Hex(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue())
                            End If
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
                    End Select
                End If
        End Select
    End Sub

    ''----------------------------------------------------
    ' SetPropGridCommonProperties()
    ''----------------------------------------------------
    Public Sub SetPropGridCommonProperties(ByVal Grid As DBDataGridView)
        ' Gives every property grid the same look and behaviour. The grid must already contain
        ' columns at ButtonColumnIndex and _valueColumnIndex.
        Grid.Dock = DockStyle.Fill
        Grid.Columns(ButtonColumnIndex).SortMode = DataGridViewColumnSortMode.NotSortable
        Grid.Columns(_valueColumnIndex).SortMode = DataGridViewColumnSortMode.NotSortable
        Grid.Columns(ButtonColumnIndex).ReadOnly = True
        ' The font size comes from the display's scale factor, and the header height below is
        ' derived from it. For example, size 9 gives 9 * 2 + 3 = 21.
        Grid.Font = New Font(Me.Font.FontFamily, FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor))
        Grid.AllowUserToAddRows = False
        Grid.AllowUserToDeleteRows = False
        Grid.AllowUserToResizeRows = False
        Grid.AllowUserToResizeColumns = True
        Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Grid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Grid.ColumnHeadersHeight = CInt(FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor) * 2) + 3
        ' The button column shrinks to fit its content, and the value column fills the remaining
        ' width.
        Grid.Columns(ButtonColumnIndex).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Grid.Columns(_valueColumnIndex).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grid.ScrollBars = ScrollBars.Both
    End Sub

    ''----------------------------------------------------
    ' AzzeraVettoriDubbio()
    ''----------------------------------------------------
    Public Sub AzzeraVettoriDubbio()
        ' UBound + 1 is the element count, so every element of each array goes back to its type's
        ' default, and each array must already exist. The multi-selection branch below raises
        ' these same flags when selected controls disagree.
        Array.Clear(DisplayControl.DisplayWindowManager.SlotFlagsA, 0, UBound(DisplayControl.DisplayWindowManager.SlotFlagsA) + 1)
        Array.Clear(DisplayControl.DisplayWindowManager.RowFlags, 0, UBound(DisplayControl.DisplayWindowManager.RowFlags) + 1)
        Array.Clear(DisplayControl.DisplayWindowManager.ColumnFlags, 0, UBound(DisplayControl.DisplayWindowManager.ColumnFlags) + 1)
        Array.Clear(DisplayControl.DisplayWindowManager.CellFlags, 0, UBound(DisplayControl.DisplayWindowManager.CellFlags) + 1)
        Array.Clear(DisplayControl.DisplayWindowManager.TabFlags, 0, UBound(DisplayControl.DisplayWindowManager.TabFlags) + 1)
    End Sub

    ''----------------------------------------------------
    ' Ridefinisci_properties_da_controdamodificare()
    ''----------------------------------------------------
    Public Sub Ridefinisci_properties_da_controdamodificare(ByVal finestra As Integer, Optional ByVal TralasciaGrafica As Boolean = False)
        Dim ctrl As System.Windows.Forms.TabPage
        Dim dm As Integer

        ' DisplayBusy stays True through the refresh and the clone. It is lowered again even when
        ' there is no current window.
        DisplayControl.DisplayWindowManager.DisplayBusy = True
        If Not DisplayControl.DisplayWindowManager.CurrentWindow Is Nothing Then
            ' The flags are cleared before the refresh because a multiple selection raises them
            ' during the refresh. Clearing them afterwards would wipe those marks.
            AzzeraVettoriDubbio()
            Aggiorna_interfaccia_properties_da_controdamodificare(finestra, TralasciaGrafica)

            _controlWindow = New CtrlWinClass
            ' _controlWindow receives what CurrentWindow.Clone returns after the refresh, and
            ' _modified is reset at the same point.
            _controlWindow = CType(DisplayControl.DisplayWindowManager.CurrentWindow.Clone(), CtrlWinClass)

            _modified = False
        End If
        DisplayControl.DisplayWindowManager.DisplayBusy = False

        ' Tab reselection runs even when there is no current window. An empty display name skips
        ' it.
        If AppState.DisplayState.CurrentDisplayName <> "" Then
            If App.Devices.MdiController.PropertiesForm.Prop.TabPages(App.Devices.MdiController.PropertiesForm.Prop.SelectedIndex).Name <> AppState.DisplayState.CurrentDisplayName Then
                ' Every tab is scanned without stopping at the first match, so with duplicate
                ' names the last matching tab ends up selected. With no match, the selection stays
                ' as it was.
                For dm = 0 To App.Devices.MdiController.PropertiesForm.Prop.TabPages.Count - 1
                    ctrl = App.Devices.MdiController.PropertiesForm.Prop.TabPages.Item(dm)
                    If ctrl.Name = AppState.DisplayState.CurrentDisplayName Then
                        App.Devices.MdiController.PropertiesForm.Prop.SelectedIndex = dm
                    End If
                Next dm
            End If
        End If

    End Sub

    ''----------------------------------------------------
    ' Aggiorna_interfaccia_properties_da_controdamodificare()
    ''----------------------------------------------------
    Public Sub Aggiorna_interfaccia_properties_da_controdamodificare(ByVal finestra As Integer, Optional ByVal TralasciaGrafica As Boolean = False)
        Dim esistente As Boolean

        ' Exactly one selected control gets the type-specific layout and fill. Two or more take
        ' the merged branch below, and zero leaves the grids untouched.
        If AppState.DisplayState.DisplayForms(finestra).CountSelected() = 1 Then
            Dim ForzaTestoColori As Boolean = False
            Dim ForzaCalibrazione As Boolean = False
            Dim ForzaGauge As Boolean = False
            Select Case DisplayControl.DisplayWindowManager.CurrentWindow.tipo
                Case CtrlTypeEnum.CTRL_TIPO_TESTO
                    ' Each control type turns on its own set of the nine property containers. For
                    ' measure and memory windows, TralasciaGrafica turns off the third and seventh
                    ' containers.
                    ConfiguraContenitoriPropertyPage(True, False, True, False, False, False, False, False, False)

                Case CtrlTypeEnum.CTRL_TIPO_MIS
                    ConfiguraContenitoriPropertyPage(True, True, Not TralasciaGrafica, False, False, False, Not TralasciaGrafica, True, True)

                Case CtrlTypeEnum.CTRL_TIPO_MEM
                    ConfiguraContenitoriPropertyPage(True, True, Not TralasciaGrafica, False, False, False, Not TralasciaGrafica, False, True)

                Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                    ConfiguraContenitoriPropertyPage(True, False, True, False, False, False, False, False, False)

                Case CtrlTypeEnum.CTRL_TIPO_LED
                    ' The LED layout depends on the form's child kind. Kind 0 leaves the third
                    ' container off, and any other kind turns it on.
                    If AppState.DisplayState.DisplayForms(finestra).GetChildKind() = 0 Then
                        ConfiguraContenitoriPropertyPage(True, True, False, True, False, False, False, True, False)
                    Else
                        ConfiguraContenitoriPropertyPage(True, True, True, True, False, False, False, True, False)
                    End If

                Case CtrlTypeEnum.CTRL_TIPO_POT
                    ConfiguraContenitoriPropertyPage(True, True, True, False, False, True, False, True, False)

                Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                    ConfiguraContenitoriPropertyPage(True, True, False, False, True, False, False, True, False)

                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                    ConfiguraContenitoriPropertyPage(True, False, False, False, False, False, False, False, False)
            End Select

            ' Colour settings are loaded from the window's database file only when that path, with
            ' the multi-device suffix removed, exists on disk. A failed read skips the loading.
            If File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisCompleto_get())) Then
                Dim ds As New System.Data.DataSet
                Dim ritorno As Boolean
                Dim ritorno_mat As Boolean
                ritorno = False
                ritorno_mat = False
                Dim DummyString As String
                DummyString = ""
                Dim RitornoAux1 As Boolean = False
                Dim RitornoAux2 As Boolean = False
                If App.Devices.MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.CurrentAlterDeviceMode, ds, ECTDeviceFunctions.CleanMultiDeviceSuffix(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisCompleto_get()), esistente, ritorno,
                                                                 ritorno_mat, DummyString, False, RitornoAux1, RitornoAux2, False, True) = True Then
                    ControlConfiguration.CalibrationWindowLoader.LoadColorSettings(ds)
                End If
                ' The dataset is disposed whether or not the read succeeded.
                ds.Dispose()
            End If

            ' The fill runs after the layout and the colour loading, so each Proprieta_ routine
            ' writes into grids that are already configured. Types not listed get neither a layout
            ' nor a fill.
            Select Case DisplayControl.DisplayWindowManager.CurrentWindow.tipo
                Case CtrlTypeEnum.CTRL_TIPO_TESTO
                    Proprieta_CTRL_TIPO_TESTO(True)
                    ForzaTestoColori = True

                Case CtrlTypeEnum.CTRL_TIPO_MEM
                    Proprieta_CTRL_TIPO_MEM(True)

                Case CtrlTypeEnum.CTRL_TIPO_MIS
                    Proprieta_CTRL_TIPO_MIS()

                Case CtrlTypeEnum.CTRL_TIPO_LED
                    Proprieta_CTRL_TIPO_LED()

                Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                    Proprieta_CTRL_TIPO_GAUGE()
                    ForzaGauge = True

                Case CtrlTypeEnum.CTRL_TIPO_POT
                    Proprieta_CTRL_TIPO_POT()

                Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                    Proprieta_CTRL_TIPO_MEMDUMP(True)

                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                    Proprieta_CTRL_TIPO_CALIBRAZIONE()

            End Select
        Else
            If AppState.DisplayState.DisplayForms(finestra).CountSelected() > 1 Then
                Dim ForzaTestoColori As Boolean = False
                Dim ForzaCalibrazione As Boolean = False
                Dim ForzaGauge As Boolean = False
                ' tipo holds the common control type. It is -1 before any selected control, the
                ' first control's type after that, and 0 once two types differ.
                Dim tipo As Integer = -1
                Dim NumControlli As Short = 0
                ' Walks the form's cached controls and uses only those marked as selected.
                ' CurrentWindow is rewritten into the merged view.
                For Each c As CtrlWinClass In AppState.DisplayState.ControlCache(finestra).Values
                    If c.Selected = True Then
                        ' AlignToDB is combined with a logical OR, so one selected control that
                        ' has it set turns it on for the merged view.
                        If c.AlignToDB = True Then DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB = True
                        NumControlli += 1
                        ' The first selected control is not compared. From the second one on, each
                        ' is compared with CurrentWindow, whose value may already have been reset
                        ' by an earlier mismatch.
                        If NumControlli <> 1 Then
                            ' A differing measure database is replaced by the default looked up
                            ' for an empty device name, and SlotFlagsA(0) is raised.
                            If c.DbMisCompleto_get() <> DisplayControl.DisplayWindowManager.CurrentWindow.DbMisCompleto_get() Then
                                Dim DBMis_BaseName As String = ""
                                Dim DBMis_FullPath As String = ""
                                Dim ObjectDescription As String = ""
                                App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM("", DBMis_BaseName, DBMis_FullPath, ObjectDescription)
                                DisplayControl.DisplayWindowManager.CurrentWindow.DbMis_set(DBMis_BaseName, DBMis_FullPath, ObjectDescription)
                                DisplayControl.DisplayWindowManager.SlotFlagsA(0) = True
                            End If
                            ' Each mismatch below resets the merged value to a neutral one (empty
                            ' text, position 0, unit flag 0 or white) and raises its own row or
                            ' column flag. Later matches never lower a flag.
                            If c.CustomAuxiliaryText <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryText Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryText = ""
                                DisplayControl.DisplayWindowManager.RowFlags(14) = True
                            End If
                            If c.CustomAuxiliaryTextPosition <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryTextPosition Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryTextPosition = 0
                                DisplayControl.DisplayWindowManager.ColumnFlags(13) = True
                            End If
                            If c.CustomFormat <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat = ""
                                DisplayControl.DisplayWindowManager.RowFlags(12) = True
                            End If
                            If c.CustomTitlePosition <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitlePosition Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitlePosition = 0
                                DisplayControl.DisplayWindowManager.ColumnFlags(11) = True
                            End If
                            If c.CustomTitleBackColor <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleBackColor Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleBackColor = FormAndControlModule.GetIntColorFromNET(Color.White)
                                DisplayControl.DisplayWindowManager.ColumnFlags(9) = True
                            End If
                            If c.CustomTitleForeColor <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleForeColor Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleForeColor = FormAndControlModule.GetIntColorFromNET(Color.White)
                                DisplayControl.DisplayWindowManager.ColumnFlags(7) = True
                            End If
                            If c.CustomValueBackcolor <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor = FormAndControlModule.GetIntColorFromNET(Color.White)
                                DisplayControl.DisplayWindowManager.ColumnFlags(5) = True
                            End If
                            If c.CustomValueForecolor <> DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor = FormAndControlModule.GetIntColorFromNET(Color.White)
                                DisplayControl.DisplayWindowManager.ColumnFlags(3) = True
                            End If
                            ' A differing font is only flagged. The merged view keeps its own
                            ' font.
                            If c.ControlFont.Equals(DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont) = False Then
                                DisplayControl.DisplayWindowManager.ColumnFlags(1) = True
                            End If
                            If c.UMisEn <> DisplayControl.DisplayWindowManager.CurrentWindow.UMisEn Then
                                DisplayControl.DisplayWindowManager.CurrentWindow.UMisEn = 0
                                DisplayControl.DisplayWindowManager.RowFlags(15) = True
                            End If
                        End If
                        Select Case c.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_TESTO
                                ForzaTestoColori = True
                            Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                                ForzaGauge = True
                            Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                ForzaCalibrazione = True
                        End Select
                        ' For example, LED then LED leaves tipo as LED, while LED, GAUGE, LED ends
                        ' at 0, because a later match cannot bring the type back.
                        If tipo = -1 Then
                            tipo = c.tipo
                        Else
                            If tipo <> c.tipo Then
                                tipo = 0
                            End If
                        End If
                    End If
                Next
                ' Any real multiple selection raises every cell, tab and row flag, on top of the
                ' per-property flags set above.
                If NumControlli > 1 Then
                    For c As Integer = 0 To DisplayControl.DisplayWindowManager.CellFlags.Length - 1
                        DisplayControl.DisplayWindowManager.CellFlags(c) = True
                    Next
                    For c As Integer = 0 To DisplayControl.DisplayWindowManager.TabFlags.Length - 1
                        DisplayControl.DisplayWindowManager.TabFlags(c) = True
                    Next
                    For c As Integer = 0 To DisplayControl.DisplayWindowManager.RowFlags.Length - 1
                        DisplayControl.DisplayWindowManager.RowFlags(c) = True
                    Next
                End If
                ' ff is the third container switch and the last argument of the general fill. A
                ' gauge anywhere in the selection turns it off.
                Dim ff = True
                If ForzaGauge = True Then
                    ff = False
                End If
                ' A text control in the selection takes precedence over calibration, and
                ' calibration takes precedence over the general layout, whatever the other
                ' selected types are.
                If ForzaTestoColori = True Then
                    ConfiguraContenitoriPropertyPage(False, False, ff, False, False, False, False, False, False)
                    Proprieta_CTRL_TIPO_TESTO(False)
                ElseIf ForzaCalibrazione = True Then
                    ff = False
                    ConfiguraContenitoriPropertyPage(True, False, ff, False, False, False, False, False, False)
                    Proprieta_CTRL_TIPO_CALIBRAZIONE()
                Else
                    ' Only a selection made entirely of LEDs checks the child kind, and
                    ' VISUALIZZA_DATA turns ff off.
                    If tipo = CtrlTypeEnum.CTRL_TIPO_LED Then
                        If AppState.DisplayState.DisplayForms(finestra).GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.VISUALIZZA_DATA Then
                            ff = False
                        End If
                    End If
                    ConfiguraContenitoriPropertyPage(True, False, ff, False, False, False, False, False, False)
                    Proprieta_CTRL_TIPO_DTBGENERAL(DisplayControl.DisplayWindowManager.CurrentWindow, ff)
                    Dim vin As Boolean
                    ' The validation result placed in vin is not used here.
                    Validazione(finestra, vin)
                End If
                ' Row 2 is hidden for every multiple selection. In Proprieta_CTRL_TIPO_MIS that
                ' row shows AlignToDB.
                If Not GeneralGrid Is Nothing Then GeneralGrid.Rows(2).Visible = False

            End If
        End If

    End Sub

    Private Sub HandleFormClosed(b As Object, e As System.Windows.Forms.FormClosedEventArgs)
        ' Closing the properties form also hides the display, passing True to HideDisplay.
        DisplayControl.DisplayWindowManager.HideDisplay(True)
    End Sub

    Private Sub HandleEscapeKey(b As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape reloads the grids from the selected controls only when no cell edit is
                ' pending. While a cell is dirty, the key does nothing here.
                If _isCellDirty = False Then
                    RefreshSelectedControls()
                End If
        End Select
    End Sub

End Class
End Namespace
