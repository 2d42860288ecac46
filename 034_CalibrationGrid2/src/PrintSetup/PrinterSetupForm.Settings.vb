' Settings logic for the printer setup form. It checks for installed printers, fills the group
' filter from one editor's calibration tree, and writes the form's options to the device XML store
' under "Printer Setup". It also turns the margin boxes into shared values and reads paper size
' and orientation from the print document. LoadPrinterSettings fills Config.PaperHeight,
' Config.PaperWidth and RightMargin. ValidateMargins then reads those limits and stores the
' margins in CalibrationGridModule, and ComputePages combines both, so that order gives consistent
' numbers.
Imports System.Drawing.Printing

Imports App.Data
Imports App.State
Imports BpGridLayout
Imports CalibrationEditor
Imports CalibrationExport
Imports CalibrationGrid2
Imports CalibrationTreeView
Imports DeviceHelpers
Imports GallaNor
Imports LandaVik.LorneNex
Imports FocusHelpers

Namespace PrintSetup
Partial Friend Class PrinterSetupForm
    Inherits System.Windows.Forms.Form

    'Controlla se Esiste Almeno una Stampante.
    Function HasInstalledPrinters() As Boolean
        ' True as soon as at least one printer is installed.
        Return PrinterSettings.InstalledPrinters.Count > 0
    End Function

    Sub UpdateSortOptions()
        ' Index 0 is the "all groups" entry that LoadGroups adds first. A specific group disables
        ' sorting by group and enables sorting by variable. Otherwise only group sorting is
        ' re-enabled and the variable option keeps its state.
        If gruppi.SelectedIndex > 0 Then
            DataAreSortedByGroup.Enabled = False
            DataAreSortedByVariable.Enabled = True
        Else
            DataAreSortedByGroup.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The same editorIndex selects both the editor in CalibrationEditors and its data in
    ''' Calibrations, so the two lists must stay aligned.
    ''' </summary>
    Public Sub LoadGroups(ByVal editorIndex As Integer)
        Dim ddd As Integer, TMP_GSEL As Integer, tmp_corr1 As String
        gruppi.Items.Clear()
        ' The "all groups" text always takes index 0, so every group entry sits one position after
        ' its collection order.
        gruppi.Items.Add(tuttiigruppi.Text)
        Dim MyNodes As New List(Of DevComponents.AdvTree.Node)
        ' Nodes are gathered only when the tree has a root, so an empty tree leaves just the "all
        ' groups" entry.
        If ApplicationState.CalibrationEditors(editorIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then CalibrationGridModule.CollectTreeNodes(ApplicationState.CalibrationEditors(editorIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0), MyNodes)
        'Riempie Gruppi Nodes
        For ddd = 0 To MyNodes.Count - 1
            Dim T_TAG As Object = MyNodes(ddd).DataKey, Tmp_Array_Idx As Integer
            ' A node without a DataKey is treated as group 0; otherwise its NodeTag supplies the
            ' group index.
            If T_TAG Is Nothing Then TMP_GSEL = 0 Else TMP_GSEL = CType(T_TAG, CalibrationTreeBuilder.NodeTag).GroupIndex
            Tmp_Array_Idx = TMP_GSEL
            ' Names are looked up at LanguageIndex + 1, so the per-language name array is read
            ' one-based.
            tmp_corr1 = ApplicationState.Calibrations(editorIndex).GRUPPI_ARRAY(Tmp_Array_Idx).nome(ApplicationState.LanguageIndex + 1)
            ' Each item carries the group's display label and its array index in ItemData, so
            ' later code can recover the group from the selection.
            Dim tamp1 As New CalibrationReportWriter.ExportState : tamp1.SetLabel(tmp_corr1) : tamp1.ItemData = Tmp_Array_Idx
            gruppi.Items.Add(tamp1)
        Next
        ' A selected node index above 0 means a specific group; anything else falls back to "all
        ' groups".
        If CalibrationCommands.GetSelectedNodeIndex(ApplicationState.CalibrationEditors(editorIndex)) > 0 Then
            Dim GRINDX As Integer = CalibrationCommands.GetSelectedNodeIndex(ApplicationState.CalibrationEditors(editorIndex)), tmp_corr_1 As String = ApplicationState.Calibrations(editorIndex).GRUPPI_ARRAY(GRINDX).nome(ApplicationState.LanguageIndex + 1)
            For ddd = 0 To gruppi.Items.Count - 1
                ' The match is by text and the loop does not stop, so with duplicate names the
                ' last match wins. With no match the selection stays as the clear left it.
                If gruppi.Items(ddd).ToString = tmp_corr_1 Then gruppi.SelectedIndex = ddd
            Next
        Else
            gruppi.SelectedIndex = 0
        End If
    End Sub

    Sub SaveAndExit()
        SaveSettings()
        ' Settings are always saved first; the form closes only when IsFormShown returns False.
        If Not CalibrationHelpers.IsFormShown(Me) Then Me.Close()
    End Sub

    Public Sub SaveSettings()
        ' Check boxes are stored as "1" or "0". The margin and column values pass through Val, so
        ' "12abc" saves as "12" and "abc" saves as "0".
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "ID_Description", CStr(MathModule.BoolToInt01(id_description.Checked)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "ID_DisplayIdentifier", CStr(MathModule.BoolToInt01(id_displayid.Checked)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "ID_FactoryName", CStr(MathModule.BoolToInt01(id_factoryname.Checked)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "Top margin", CStr(Val(TOP_MARG.Text)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "Bottom margin", CStr(Val(BOTTOM_MARG.Text)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "Left margin", CStr(Val(LEFT_MARG.Text)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "Right margin", CStr(Val(RIGHT_MARG.Text)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "Columns", CStr(Val(Colonne.Text)), False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "PRTDirectory", _fontNameText, False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "XMLDirectory", _xmlDirectory, False, False)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentProfile, "Printer Setup", "XSLTDirectory", _xsltDirectory, False, False)
    End Sub

    Public Function ValidateMargins(ByVal checkLimits As Boolean) As Boolean
        Dim WrkResult As Boolean = True

        ' Rewrites the box with its parsed number, so "1.5cm" becomes "1.5"; Str always uses a
        ' period as the decimal separator.
        TOP_MARG.Text = Trim(Str(Val(TOP_MARG.Text)))
        If checkLimits Then
            ' The limit is a third of the paper height. With PaperHeight 1169 the limit is about
            ' 389.67, so 10 gives 393.7 and fails while 9 gives about 354.3 and passes.
            If Val(TOP_MARG.Text) * 39.37007874015748# > CalibrationReportWriter.Config.PaperHeight / 3.0# Then
                WrkResult = False
                ' All four margins are checked without stopping, so focus ends on the last failing
                ' box in the order top, left, bottom, right.
                FocusUtilities.FocusTextBox(TOP_MARG)
            End If
        End If
        ' Stored even when the limit check failed, e.g. 1.5 × 39.37007874015748 ≈ 59.06, which
        ' CInt rounds to 59. ComputePages subtracts this value from the paper height.
        CalibrationGridModule.LastVisibleIndex = CInt(Val(TOP_MARG.Text) * 39.37007874015748#)
        'top margin

        LEFT_MARG.Text = Trim(Str(Val(LEFT_MARG.Text)))
        If checkLimits Then
            If Val(LEFT_MARG.Text) * 39.37007874015748# > CalibrationReportWriter.Config.PaperWidth / 3.0# Then
                WrkResult = False
                FocusUtilities.FocusTextBox(LEFT_MARG)
            End If
        End If
        CalibrationGridModule.FirstVisibleIndex = CInt(Val(LEFT_MARG.Text) * 39.37007874015748#)
        'left margin

        BOTTOM_MARG.Text = Trim(Str(Val(BOTTOM_MARG.Text)))
        If checkLimits Then
            If Val(BOTTOM_MARG.Text) * 39.37007874015748# > CalibrationReportWriter.Config.PaperHeight / 3.0# Then
                WrkResult = False
                FocusUtilities.FocusTextBox(BOTTOM_MARG)
            End If
        End If
        ' The bottom margin lands in PendingCount, the second value ComputePages subtracts from
        ' the paper height.
        CalibrationGridModule.PendingCount = CInt(Val(BOTTOM_MARG.Text) * 39.37007874015748#)
        'bottom margin

        RIGHT_MARG.Text = Trim(Str(Val(RIGHT_MARG.Text)))
        If checkLimits Then
            If Val(RIGHT_MARG.Text) * 39.37007874015748# > CalibrationReportWriter.Config.PaperWidth / 3.0# Then
                WrkResult = False
                FocusUtilities.FocusTextBox(RIGHT_MARG)
            End If
        End If
        CalibrationGridModule.SelectedCount = CInt(Val(RIGHT_MARG.Text) * 39.37007874015748#)
        'right margin

        Return WrkResult
    End Function

    Sub LoadPrinterSettings(Optional ByVal settings As PrinterSettings = Nothing)
        If settings Is Nothing Then
            ' With no settings passed in, only the printer name is taken from the document's
            ' current settings.
            CalibrationReportWriter.Config.PrinterName = Document.PrinterSettings.PrinterName
        Else
            CalibrationReportWriter.Config.PrinterName = settings.PrinterName
            ' The settings are assigned to Document before DefaultPageSettings is read below, so
            ' the page size reflects the new printer.
            Document.PrinterSettings = settings
        End If

        Dim pgs As PageSettings = Document.DefaultPageSettings
        Dim pts As PrinterSettings = pgs.PrinterSettings
        Try
            CalibrationReportWriter.Config.PaperHeight = pgs.PaperSize.Height
            CalibrationReportWriter.Config.PaperWidth = pgs.PaperSize.Width
            CalibrationReportWriter.Config.IsLandscape = pgs.Landscape
            If CalibrationReportWriter.Config.IsLandscape = True Then
                ' In landscape, height and width are swapped so Config always holds the page as
                ' oriented.
                MathModule.Swap(CalibrationReportWriter.Config.PaperHeight, CalibrationReportWriter.Config.PaperWidth)
            End If
            CalibrationReportWriter.LeftMargin = CalibrationReportWriter.ReportFont.Size
            ' RightMargin receives the font height, which ComputePages uses as the height of one
            ' line.
            CalibrationReportWriter.RightMargin = CalibrationReportWriter.ReportFont.Height

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            ' On any failure the layout falls back to a 1000 × 1000 portrait page with both
            ' margins at 10.
            CalibrationReportWriter.Config.PaperHeight = 1000
            CalibrationReportWriter.Config.PaperWidth = 1000
            CalibrationReportWriter.LeftMargin = 10
            CalibrationReportWriter.RightMargin = 10
            CalibrationReportWriter.Config.IsLandscape = False
        End Try

    End Sub

    Sub ComputePages(ByVal usePaperSize As Boolean)
        If usePaperSize Then
            Dim TMP_Lines_per_column As Double, tmp_lpp As Double
            ' Usable height is the page height minus the top and bottom margins stored by
            ' ValidateMargins.
            TMP_Lines_per_column = CalibrationReportWriter.Config.PaperHeight - (CalibrationGridModule.LastVisibleIndex + CalibrationGridModule.PendingCount)
            tmp_lpp = (TMP_Lines_per_column) / CalibrationReportWriter.RightMargin
            ' LastPage holds lines per page. Example: (1169 − 59 − 59) / 15 ≈ 70.07, which rounds
            ' to 70. A RightMargin of 0 makes the quotient infinite, and the Int16 conversion then
            ' throws.
            CalibrationReportWriter.LastPage = CType(tmp_lpp, Int16)
            CalibrationReportWriter.FirstPage = CType((UBound(CalibrationReportWriter.Headers, 1) / CalibrationReportWriter.LastPage), Integer)
            ' Rounds the page count up. A Headers upper bound of 150 gives 150 / 70 ≈ 2.14, which
            ' becomes 2; since 2 × 70 = 140 < 150, it becomes 3.
            If CalibrationReportWriter.FirstPage * CalibrationReportWriter.LastPage < UBound(CalibrationReportWriter.Headers, 1) Then
                CalibrationReportWriter.FirstPage = CalibrationReportWriter.FirstPage + 1
            End If
        Else
            ' Without paper sizing, all header rows count as one page: FirstPage is 1 and LastPage
            ' is the upper bound of Headers.
            CalibrationReportWriter.FirstPage = 1
            CalibrationReportWriter.LastPage = UBound(CalibrationReportWriter.Headers, 1)
        End If

    End Sub

End Class
End Namespace
