' Sets up an export dialog that runs in either ASAP2 or HTML mode, chosen by SelectedFormat, and
' sends the export to ExportASAP2 or ExportHtml. On load it reads per-user settings from the
' database into checkboxes and fields and fills the language and descriptor lists. It also
' resolves the settings-file and output paths, builds the name-format tab pages and starts the
' timers. UpdateValidationImages turns each name checker's ErrorCount into a tab icon and the
' NoErrors flag, then shows a record-status image. Selecting a tab reruns that tab's checker. The
' fields AsapKeepIds, AsapKeepNames, ExcludedCalibrationIds and LanguageIndex are filled at load
' and read again at export.
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports IxdeLio
Imports LandaVik.Folders
Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule
Imports BRISATIXDbClassLibrary.ASAPExportModule
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule

Namespace Asap2ExportForms
Partial Friend Class ExportForm
    Inherits Form

    ''' <summary>
    ''' Set at load from the HTML ExportAllVariables setting; in HTML mode it also sets
    ''' CHECK_HTML_OPEN_ONLY and EditorFlagIgnoreUnexportedNames.
    ''' </summary>
    Public HtmlOpenOnly As Boolean
    ''' <summary>
    ''' May be Nothing; every use checks for that first, and a missing checker counts as zero
    ''' shared-axes errors.
    ''' </summary>
    Private SharedAxesNameFormat As CheckNameFormat

    ''' <summary>
    ''' Order matters here: the descriptor list is loaded before anything reads
    ''' ExcludedCalibrationIds, the settings are applied while IsInitializing is True, and the
    ''' timers are enabled only after the pages are built and the form is disabled.
    ''' </summary>
    Private Sub HandleFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load


        'lanciato all' apertura della form

        'effettuo traduzioni e settaggio proprietà generali nella form 

        Call Traduzione_Form_e_Settaggio_Properties_Generali_Form(Me, Me.Name)

        Try
            ' The flag is the inverse of the stored ExportAllVariables setting. Only a value that
            ' parses to 0 means open-only; any other number means all variables. If reading fails,
            ' "1" is written back and the flag is set False for this session.
            HtmlOpenOnly = CInt(Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "ExportAllVariables"))) = 0

        Catch

            SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "ExportAllVariables", "1")
            HtmlOpenOnly = False

        End Try

        ' A height of zero collapses row 5 of the main layout in both modes.
        ASAP2_Main_Layout.RowStyles(5).Height = 0

        Dim SettingsPart() As String = {}

        ' Each mode passes its own argument array to VoceDiDatabaseMenu for the window title, the
        ' export button and the settings label. The mode also decides which options panel fills
        ' the form. A value other than ASAP2 or HTML changes none of these.
        Select Case SelectedFormat

            Case ControlRegistry.DialogKind.ASAP2

                Me.Icon = My.Resources.asam

                SettingsPart = {"ASAP2"}
                Me.Text = VoceDiDatabaseMenu(SharedVars, "frmExport", "WINNAME", SettingsPart)

                SettingsPart = {".a2l"}
                COMMAND_Export.Text = VoceDiDatabaseMenu(SharedVars, "frmExport", "COMMAND_Export", SettingsPart)

                SettingsPart = {"INI"}
                SETTINGSFILEGB.Text = VoceDiDatabaseMenu(SharedVars, "frmExport", "LABEL_SETTINGSFILE", SettingsPart)


                html_optionsLayout.Visible = False

                A2_optionsLayout.Dock = DockStyle.Fill
                A2_optionsLayout.Visible = True

                ' In ASAP2 mode unexported names are always ignored; in HTML mode this flag
                ' follows HtmlOpenOnly instead.
                ControlRegistry.EditorFlagIgnoreUnexportedNames = True

                replaceRelatedChannelWithLabelIfMissing.Visible = True

                ' Row 2 of the ID options layout is 33 pixels high only in ASAP2 mode; HTML mode
                ' sets it to 0.
                idoptionslayout.RowStyles(2).Height = 33

            Case ControlRegistry.DialogKind.HTML

                Me.Icon = My.Resources.htmlico

                SettingsPart = {"HTML"}
                Me.Text = VoceDiDatabaseMenu(SharedVars, "frmExport", "WINNAME", SettingsPart)

                SettingsPart = {".html"}
                COMMAND_Export.Text = VoceDiDatabaseMenu(SharedVars, "frmExport", "COMMAND_Export", SettingsPart)

                SettingsPart = {"XSLT"}
                SETTINGSFILEGB.Text = VoceDiDatabaseMenu(SharedVars, "frmExport", "LABEL_SETTINGSFILE", SettingsPart)

                A2_optionsLayout.Visible = False

                html_optionsLayout.Dock = DockStyle.Fill
                html_optionsLayout.Visible = True

                CHECK_HTML_OPEN_ONLY.Checked = HtmlOpenOnly

                ControlRegistry.EditorFlagIgnoreUnexportedNames = HtmlOpenOnly
                replaceRelatedChannelWithLabelIfMissing.Visible = False

                idoptionslayout.RowStyles(2).Height = 0


        End Select

        Dim oldLanguage As String = Me.Name

        Languagelabel.Visible = Not SharedVars.extern_TraslationsAreCollapsed
        Lingue.Visible = Not SharedVars.extern_TraslationsAreCollapsed

        IsInitializing = True

        LoadLanguages()

        LoadDescriptors()

        ' XTab and the three flags are filled by MyRead_GENERAL_MACRO, but only XTab is used.
        ' HasAsapNameColumn becomes True only if the read succeeds and the Channels table has an
        ' ASAPName column; otherwise the ASAP3-name checkbox stays hidden.
        Dim XTab As New DataSet()
        Dim XChange As Boolean = False
        Dim XValCH As Boolean = False
        Dim XValCAL As Boolean = False

        HasAsapNameColumn = False

        If SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, SharedVars.MyAlterParameter, XTab, SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice), XValCAL, XChange, XValCH) Then

            If XTab.Tables.Contains("Channels") Then
                If XTab.Tables("Channels").Columns.Contains("ASAPName") Then
                    HasAsapNameColumn = True
                End If
            End If

        End If

        replaceDisplayIdentifierWithAsap3Name.Visible = HasAsapNameColumn

        Dim ID As String = ""

        ' Each ASAP2 setting below counts as True only when its stored text trims to exactly "1";
        ' "0", "true" or an empty string all give False.
        ID = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceDisplayIdentifierWithASAP3Name")
        If ID.Trim = "1" Then
            AsapKeepIds = True
        Else
            AsapKeepIds = False
        End If

        replaceDisplayIdentifierWithAsap3Name.Checked = AsapKeepIds

        ID = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceNameWithASAP3Name")
        If ID.Trim = "1" Then
            AsapKeepNames = True
        Else
            AsapKeepNames = False
        End If

        replaceNameWithAsap3Name.Checked = AsapKeepNames

        ID = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "SaveLogFile")
        If ID.Trim = "1" Then
            CHECK_A2_LogFile.Checked = True
        Else
            CHECK_A2_LogFile.Checked = False
        End If

        ' This box is always checked at load and is not read from settings.
        CHECK_NEW_DLL.Checked = True

        replaceRelatedChannelWithLabelIfMissing.Enabled = True

        ID = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceRelatedChannelWithLabelIfMissing")
        If ID.Trim = "1" Then
            ReplaceRelatedChannel = True
            replaceRelatedChannelWithLabelIfMissing.Checked = ReplaceRelatedChannel
        Else
            ReplaceRelatedChannel = False
            replaceRelatedChannelWithLabelIfMissing.Checked = ReplaceRelatedChannel
        End If

        ' Initialization ends here, after every settings-driven checkbox has been given its value.
        IsInitializing = False

        Select Case SelectedFormat

            Case ControlRegistry.DialogKind.ASAP2

                ' In ASAP2 mode both paths come from the device's database entries; each path is
                ' validated right after it is put in its label.
                LABEL_SETTINGSFILE_NAME.Text = SharedVars.JalvaNoObj.GetDtbLasta2lIniFileName(ActiveDevice.CurrentDevice.IndiceDevice)

                ValidateSettingsFile()

                LABEL_OUTPPUTNAME.Text = SharedVars.JalvaNoObj.GetDtbLasta2lOutputFileName(ActiveDevice.CurrentDevice.IndiceDevice)

                ValidateOutputName()

            Case ControlRegistry.DialogKind.HTML

                Dim XSLTFileName As String = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "XSLTFileName")
                ' An empty XSLT setting falls back to TEMPLATES\device.XSLT under the installation
                ' directory.
                If XSLTFileName = "" Then
                    XSLTFileName = GET_Directory_Installation_ECT("") & "\TEMPLATES\device.XSLT"
                End If

                LABEL_SETTINGSFILE_NAME.Text = XSLTFileName

                ValidateSettingsFile()

                Dim xdir As String = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "HTMLDirectory")
                ' An empty HTMLDirectory setting falls back to the device file's own folder.
                If xdir = "" Then
                    xdir = System.IO.Path.GetDirectoryName(SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice))
                End If
                ' A trailing backslash is added so the file name can be appended directly. For
                ' example, "C:\Out" with device "D:\dev\motor.elf" gives "C:\Out\motor.HTML".
                If xdir.EndsWith("\") = False Then
                    xdir = xdir & "\"
                End If

                LABEL_OUTPPUTNAME.Text = xdir + System.IO.Path.GetFileNameWithoutExtension(SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice)) & ".HTML"

                ValidateOutputName()

        End Select

        ' The image order sets the indexes used by UpdateValidationImages: 0 is the exclamation
        ' mark, 1 is Wrong and 2 is Good.
        StatusImages = New ImageList
        StatusImages.Images.Clear()
        StatusImages.Images.Add(My.Resources.ExclamationMark)
        StatusImages.Images.Add(My.Resources.Wrong)
        StatusImages.Images.Add(My.Resources.Good)
        TABS_namesformat.ImageList = StatusImages

        NF_Page1.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CHANNELS", Nothing)
        NF_Page2.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_VALUES", Nothing)
        NF_Page3.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CURVES", Nothing)
        NF_Page4.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_MAPS", Nothing)
        NF_Page5.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CUBOIDS", Nothing)
        NF_Page6.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing)

        ' INFO SULLA VALIDAZIONE
        validationGB.Visible = ActiveDevice.CurrentDevice.ElfOriented
        ' These icons show the device's stored validation results and do not rerun any check.
        If ActiveDevice.CurrentDevice.ChannelsValidationResult = True Then
            channelvalimage.Image = My.Resources.Good
        Else
            channelvalimage.Image = My.Resources.Wrong
        End If
        If ActiveDevice.CurrentDevice.Calibrations_ValidationResult = True Then
            calibvalimage.Image = My.Resources.Good
        Else
            calibvalimage.Image = My.Resources.Wrong
        End If

        ' A device that is not ELF-oriented always counts as valid, whatever its
        ' OverallValidationResult is.
        OverallValid = (ActiveDevice.CurrentDevice.OverallValidationResult) Or (ActiveDevice.CurrentDevice.ElfOriented = False)

        ' Row 1 is row 0's height multiplied by BoolToInt01 of the INCA flag. With row 0 at 40, a
        ' result of 1 makes the group box 40+40+30 = 110 high and a result of 0 makes it 70.
        ValidationLayout.RowStyles(1).Height = ValidationLayout.RowStyles(0).Height * BoolToInt01(SharedVars.extern_INCACompatibilityFlag)
        validationGB.Height = CInt(ValidationLayout.RowStyles(0).Height + ValidationLayout.RowStyles(1).Height + 30)

        BuildCalibrationPages()

        ' The export pages count as ready only after BuildCalibrationPages returns;
        ' HandleTabSelected clears this flag and sets it again around each tab check.
        ControlRegistry.EditorFlagExportPagesReady = True

        IsLoaded = True
        Me.Enabled = False
        'Azzero tickCount per attivare il performance timer
        StartTickCount = Environment.TickCount

        GetUpdateTimer.Enabled = True
        GetRefreshTimer.Enabled = True

        ' SystemEvents.PowerModeChanged is a static event, so the handler stays attached to it
        ' after this form closes unless it is removed somewhere.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf HandlePowerModeChanged

    End Sub

    ''' <summary>
    ''' On resume, stopping and starting the refresh timer restarts its interval count from zero.
    ''' </summary>
    Private Sub HandlePowerModeChanged(sender As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            GetRefreshTimer.Stop()
            GetRefreshTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' In HTML mode an "all descriptors" entry is added at index 0, followed by each
    ''' CalibrationTypes ID. The first item is selected, and its upper-cased text becomes the only
    ''' entry in ExcludedCalibrationIds. For example, ASAP2 mode with IDs "a" and "b" gives ["A"].
    ''' With no items the list is left empty and the combo is disabled.
    ''' </summary>
    Sub LoadDescriptors()

        Descrittori.Items.Clear()

        ExcludedCalibrationIds = New List(Of String)

        Select Case SelectedFormat

            Case ControlRegistry.DialogKind.HTML
                'In caso di HTML aggiungo la riga per tutti i descrittori
                Descrittori.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmExport", "ALL_DESCRIPTORS", Nothing))

        End Select


        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("CalibrationTypes").Rows.Count > 0 Then
                For Each DsR As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("CalibrationTypes").Rows()
                    Descrittori.Items.Add(CStr(DsR.Item("ID")))
                Next
            End If
        End If

        If Descrittori.Items.Count > 0 Then
            Descrittori.SelectedIndex = 0
            ExcludedCalibrationIds.Clear()
            ExcludedCalibrationIds.Add(Descrittori.Items(Descrittori.SelectedIndex).ToString.ToUpper)
            Descrittori.Enabled = True

        Else

            ExcludedCalibrationIds.Clear()
            Descrittori.Enabled = False

        End If


    End Sub

    ''' <summary>
    ''' Nothing entries in LanguageNames are skipped. SelectedIndex is then taken directly from
    ''' extern_Selected_Language, which must lie within the items added or the ComboBox assignment
    ''' throws.
    ''' </summary>
    Sub LoadLanguages()

        Lingue.Items.Clear()

        For Each_lang As Integer = 0 To UBound(SharedVars.LanguageNames)
            If SharedVars.LanguageNames(Each_lang) IsNot Nothing Then Lingue.Items.Add(SharedVars.LanguageNames(Each_lang))
        Next
        Lingue.SelectedIndex = SharedVars.extern_Selected_Language

        LanguageIndex = SharedVars.extern_Selected_Language

    End Sub

    ''' <summary>
    ''' Refreshes the tab icons, NoErrors, the export state and the record-status image. Any
    ''' exception, for example from a missing table, is only logged, which can leave the icons
    ''' partly updated.
    ''' </summary>
    Sub UpdateValidationImages()

        Try

            Dim XA2LformatErrors As Integer = ChannelNameFormat.ErrorCount
            Dim XDescriptionformatErrors As Integer = SymbolFormatSecondary.ErrorCount
            Dim XListFormatChannelErrors As Integer = CurveNameFormat.ErrorCount
            Dim XFormulasLocalErrors As Integer = MapNameFormat.ErrorCount
            Dim XFormulasExternalErrors As Integer = CuboidNameFormat.ErrorCount
            ' Stays 0 when there is no shared-axes checker, so a missing checker never blocks
            ' NoErrors.
            Dim XSharedAxesErrors As Integer = 0

            If SharedAxesNameFormat IsNot Nothing Then XSharedAxesErrors = SharedAxesNameFormat.ErrorCount

            If XA2LformatErrors > 0 Then
                TABS_namesformat.TabPages(0).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(0).ImageIndex = 2
            End If

            If XDescriptionformatErrors > 0 Then
                TABS_namesformat.TabPages(1).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(1).ImageIndex = 2
            End If

            If XListFormatChannelErrors > 0 Then
                TABS_namesformat.TabPages(2).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(2).ImageIndex = 2
            End If

            If XFormulasLocalErrors > 0 Then
                TABS_namesformat.TabPages(3).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(3).ImageIndex = 2
            End If

            If XFormulasExternalErrors > 0 Then
                TABS_namesformat.TabPages(4).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(4).ImageIndex = 2
            End If

            ' The shared-axes tab icon is changed only when the device has a CalibrationSharedAxes
            ' table; otherwise it keeps whatever image it had.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
                If XSharedAxesErrors > 0 Then
                    TABS_namesformat.TabPages(5).ImageIndex = 1
                Else
                    TABS_namesformat.TabPages(5).ImageIndex = 2
                End If
            End If

            ' NoErrors is True only when all six error counts are zero; UpdateExportState is
            ' called right after so it sees the new value.
            NoErrors = XA2LformatErrors = 0 And XDescriptionformatErrors = 0 And XListFormatChannelErrors = 0 And XFormulasLocalErrors = 0 And XFormulasExternalErrors = 0 And XSharedAxesErrors = 0

            Call UpdateExportState()

            Dim CalFilter As String = ""

            ' Uses the entry LoadDescriptors put in ExcludedCalibrationIds, if any. The ID is
            ' placed between single quotes in a DataTable filter expression.
            Dim LocalFilter As String = If(ExcludedCalibrationIds.Count > 0, " AND (CalibrationTypeID='" & ExcludedCalibrationIds(0).Replace("'", "''") & "')", "")

            ' CalFilter names the Boolean column that each Select below tests: Exportable for
            ' ASAP2 and Open for HTML.
            Select Case SelectedFormat

                Case ControlRegistry.DialogKind.ASAP2
                    CalFilter = "Exportable"

                Case ControlRegistry.DialogKind.HTML

                    CalFilter = "Open"

                    ' Index 0 in HTML mode is the "all descriptors" entry, so no calibration-type
                    ' restriction is applied.
                    If Descrittori.SelectedIndex = 0 Then LocalFilter = ""

            End Select

            ' Only the two CalibrationValues queries get the descriptor filter. In ASAP2 mode with
            ' ID "A", the second query reads "(Type = 50) AND (Exportable = true) AND
            ' (CalibrationTypeID='A')". Any match from the three queries shows the Maybe image,
            ' and no match shows Good.
            Dim CH() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("(Type = 1024) AND (" & CalFilter & " = true)")
            Dim CA() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("(Type = 50) AND (" & CalFilter & " = true)" & LocalFilter)
            Dim CB() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("(Type = 6) AND (" & CalFilter & " = true)" & LocalFilter)

            If (CH.Length + CA.Length + CB.Length) > 0 Then
                textrecords.Image = My.Resources.Maybe
            Else
                textrecords.Image = My.Resources.Good
            End If

        Catch ex As Exception

            SuperDebugPrintError(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' The master column is reset to -1 and is set to the ASAPName grid column only when either
    ''' keep-ASAP3 option is on and that column exists.
    ''' </summary>
    Private Sub SetMasterColumn(e As CheckNameFormat)

        e.MasterColumnIndex = -1

        If AsapKeepIds = True Or AsapKeepNames = True Then
            If e.SymbolNames.Columns.Contains("ASAPName") Then
                For Each XR As DataGridViewColumn In e.SymbolNames.Columns
                    If XR.Name = "ASAPName" Then
                        e.MasterColumnIndex = XR.Index
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the selected tab's check synchronously, so the format cannot move to another tab before
    ''' the current one has been checked.
    ''' </summary>
    Private Sub HandleTabSelected(sender As Object, e As EventArgs) Handles TABS_namesformat.SelectedIndexChanged

        'rimesso tutto sincrono. Così non cambio formato ad altro TAB senza che in quello attuale siano tutti gli elementi corretti

        ControlRegistry.EditorFlagExportPagesReady = False

        ' EditorFlagExportPagesReady is set back to True only after ShowTabErrors returns.
        Call ShowTabErrors(DirectCast(sender, TabControl).SelectedIndex)

        ControlRegistry.EditorFlagExportPagesReady = True

    End Sub


    ''' <summary>
    ''' Tabs 0 to 5 map to the channel, secondary symbol, curve, map, cuboid and shared-axes
    ''' checkers, in the same order as the NF_Page labels. Each checker gets its master column and
    ''' is made active, then it checks its grid, shows the result and moves to the first error. Any
    ''' other index does nothing, and tab 5 is skipped when there is no shared-axes checker.
    ''' </summary>
    Private Sub ShowTabErrors(nTab As Integer)

        Select Case nTab

            Case 0

                SetMasterColumn(ChannelNameFormat)
                SetActiveChecker(ChannelNameFormat)

                ChannelNameFormat.GridErrorChecker()
                ChannelNameFormat.ShowCheckResult()
                ChannelNameFormat.ShowFirstError()


            Case 1

                SetMasterColumn(SymbolFormatSecondary)
                SetActiveChecker(SymbolFormatSecondary)

                SymbolFormatSecondary.GridErrorChecker()
                SymbolFormatSecondary.ShowCheckResult()
                SymbolFormatSecondary.ShowFirstError()

            Case 2

                SetMasterColumn(CurveNameFormat)
                SetActiveChecker(CurveNameFormat)

                CurveNameFormat.GridErrorChecker()
                CurveNameFormat.ShowCheckResult()
                CurveNameFormat.ShowFirstError()

            Case 3

                SetMasterColumn(MapNameFormat)
                SetActiveChecker(MapNameFormat)

                MapNameFormat.GridErrorChecker()
                MapNameFormat.ShowCheckResult()
                MapNameFormat.ShowFirstError()

            Case 4

                SetMasterColumn(CuboidNameFormat)
                SetActiveChecker(CuboidNameFormat)

                CuboidNameFormat.GridErrorChecker()
                CuboidNameFormat.ShowCheckResult()
                CuboidNameFormat.ShowFirstError()

            Case 5

                If SharedAxesNameFormat IsNot Nothing Then

                    SetMasterColumn(SharedAxesNameFormat)
                    SetActiveChecker(SharedAxesNameFormat)

                    SharedAxesNameFormat.GridErrorChecker()
                    SharedAxesNameFormat.ShowCheckResult()
                    SharedAxesNameFormat.ShowFirstError()

                End If

        End Select


    End Sub

    ''' <summary>
    ''' ASAP2 export takes its settings and output paths from the two labels as shown, along with
    ''' the keep and replace flags, the language index and the ExcludedCalibrationIds list filled by
    ''' LoadDescriptors.
    ''' </summary>
    Private Sub HandleExportClick(sender As Object, e As EventArgs) Handles COMMAND_Export.Click

        Dim XResult As Integer

        Select Case SelectedFormat

            Case ControlRegistry.DialogKind.ASAP2
                ExportASAP2(SharedVars, SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice), LanguageIndex, AsapKeepIds, AsapKeepNames, ReplaceRelatedChannel, LABEL_SETTINGSFILE_NAME.Text, LABEL_OUTPPUTNAME.Text, ExcludedCalibrationIds, CHECK_A2_LogFile.Checked, XResult)

            Case ControlRegistry.DialogKind.HTML

                ExportHtml()

        End Select

    End Sub

End Class
End Namespace
