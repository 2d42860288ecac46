' Turns the printer setup form's choices into report output: a plain-text report file, a print
' preview built from a temporary text file, or an XML export through an XSLT file. The text paths
' share state on CalibrationReportWriter: callers reset ScaleFactor and FooterText, set
' IsLandscape and MaxLineLength, run PrintTextReport, then ComputePages, and only then call
' WriteReportFile, which reads the page values and the Headers array. The option, column and XML
' browse handlers store choices through DeviceXmlStore under the "Printer Setup" section.
' OnSaveSettingsClick writes the same XMLDirectory and XMLFile keys that OnExportClick reads back.
Imports App.Data
Imports App.Menus
Imports App.Messages
Imports App.State
Imports CalibrationEditor
Imports CalibrationExport
Imports DeviceHelpers
Imports GallaNor.CommonModuleAC

Namespace PrintSetup
Partial Friend Class PrinterSetupForm
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Path of the temporary file made by the last print preview; the preview reader is opened on
    ''' this file after WriteReportFile fills it.
    ''' </summary>
    Dim UserSelectedTmpFileName As String

    ''' <summary>
    ''' Writes the laid-out report lines in CalibrationReportWriter.Headers to ufullpath, one line
    ''' per entry, page by page. Files whose split extension is TMP in any case skip both the
    ''' overwrite prompt and the offer to open. This is how the preview's temp file gets through,
    ''' since GetTempFileName has already created it with a .tmp extension.
    ''' </summary>
    Public Sub WriteReportFile(ByVal ufullpath As String)
        Dim BackColorDialog As System.Drawing.Font = System.Drawing.SystemFonts.DefaultFont
        Dim I, a, b, c, FreeFileNumber As Integer
        Dim path, filename, ext As String
        path = ""
        filename = ""
        ext = ""
        LandaVik.FileModule.Split_FileName_Into_Parts(ufullpath, path, filename, ext)


        ' An empty path shows message 74 and writes nothing.
        If 0 = Len(ufullpath) Or False Then
            GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 74, New String() {})
            Exit Sub
        End If
        ' An existing non-temp file needs a Yes to message 25 before OpenMode.Output truncates it.
        If System.IO.File.Exists(ufullpath) And UCase(ext) <> "TMP" Then
            Dim answer As MsgBoxResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 25, New String() {vbCrLf & ufullpath})
            If answer = MsgBoxResult.No Or answer = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If
        FreeFileNumber = FreeFile()
        FileOpen(FreeFileNumber, ufullpath, OpenMode.Output)



        ' FirstPage is used as the page count and LastPage as lines per page. For example, with
        ' LastPage 50, FirstPage 3 and UBound 120, the pages cover entries 1-50, 51-100 and
        ' 101-120. Entry 0 is never written.
        For I = 1 To CalibrationReportWriter.FirstPage
            a = CalibrationReportWriter.LastPage * (I - 1) + 1
            ' Both bounds are clamped to the last array index so the last page can be shorter than
            ' LastPage.
            If a > UBound(CalibrationReportWriter.Headers) Then
                a = UBound(CalibrationReportWriter.Headers)
            End If
            b = CalibrationReportWriter.LastPage * I
            If b > UBound(CalibrationReportWriter.Headers) Then
                b = UBound(CalibrationReportWriter.Headers)
            End If
            For c = a To b
                ' Blank entries are replaced with a single space in the shared array itself, so
                ' the change stays for any later reader of Headers.
                If CalibrationReportWriter.Headers(c) = "" Then
                    CalibrationReportWriter.Headers(c) = " "
                End If


                FileSystem.PrintLine(FreeFileNumber, CalibrationReportWriter.Headers(c))

            Next
        Next


        ' The file is closed before the open offer and before the preview opens its own reader on
        ' it.
        FileSystem.FileClose(FreeFileNumber)


        If UCase(ext) <> "TMP" Then
            ' DefaultButton2 makes No the default for message 75, so opening the file in its
            ' associated program needs an explicit Yes.
            If GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 75, New String() {}) = MsgBoxResult.Yes Then
                Try
                    Dim openProcess As New System.Diagnostics.Process()
                    ' UseShellExecute hands the path to the shell, so the program registered for
                    ' the file's extension opens it.
                    Dim openStartInfo As New System.Diagnostics.ProcessStartInfo(ufullpath) With {.UseShellExecute = True, .WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal}
                    openProcess.StartInfo = openStartInfo
                    openProcess.Start()

                Catch ex As Exception
                    ' Any failure to start the program shows message 76 with the exception text,
                    ' and the file already written stays in place.
                    GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 76, New String() {ex.Message})
                End Try
            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs the action for the selected output option: a text report file when _Option1_1 is
    ''' checked, or an XML export when _Option1_2 is checked. Any other state does nothing.
    ''' </summary>
    Private Sub OnExportClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrintData.Click
        If _Option1_1.Checked Then

            ' Nothing is written when ValidateMargins returns False.
            If ValidateMargins(False) Then
                Dim needsolving As Boolean

                Dim ufullpath As String = Trim(nome_file_testo.Text)
                CalibrationReportWriter.ScaleFactor = 0
                CalibrationReportWriter.FooterText = ""
                CalibrationReportWriter.IsLandscape = _Option1_0.Checked
                ' Val gives 0 for non-numeric text, so a bad column entry starts the first pass at
                ' width 0.
                CalibrationReportWriter.MaxLineLength = CInt(Val(Colonne.Text))

                needsolving = False
                ' The first pass lays out the report so ComputeMaxLineLength can measure the
                ' widest line produced.
                CalibrationReportWriter.PrintTextReport(ApplicationState.ColumnCount, needsolving)
                CalibrationReportWriter.ComputeMaxLineLength()

                ' The column setting acts as a minimum width. With Colonne 120, a measured 95
                ' becomes 120, while a measured 150 stays 150.
                If CalibrationReportWriter.MaxLineLength < CInt(Val(Colonne.Text)) Then
                    CalibrationReportWriter.MaxLineLength = CInt(Val(Colonne.Text))
                Else

                End If

                needsolving = False
                ' The second pass redoes the layout with the final width, and ComputePages then
                ' splits those lines into pages for WriteReportFile.
                CalibrationReportWriter.PrintTextReport(ApplicationState.ColumnCount, needsolving)

                ComputePages(CalibrationReportWriter.IsLandscape)


                WriteReportFile(ufullpath)

            End If

        ElseIf _Option1_2.Checked Then

            ' The export runs only if the file named in the XSLT text box exists. An exception
            ' from the check is logged and treated as missing.
            Dim xsltfileexists As Boolean = False
            Try
                If System.IO.File.Exists(nome_file_XSLT.Text) Then xsltfileexists = True
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

            If xsltfileexists Then
                Dim s As Boolean = False
                ' The export paths come from the stored settings, not from the text boxes.
                ' Directory and file name are joined as paths.
                Dim tmpxmlpath As String = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "XMLDirectory", s)
                ' The flag passed to each settings read is reset to False before the next read.
                s = False
                Dim tmpxmlfile As String = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "XMLFile", s)

                s = False
                Dim tmpxsltpath As String = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "XSLTDirectory", s)

                s = False
                Dim tmpxsltfile As String = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "XSLTFile", s)
                Dim idgruppo As Integer = -1


                ' Index 0 of the group list stands for no group, which is sent as -1. Any other
                ' entry supplies its ItemData as the group id.
                If Me.gruppi.SelectedIndex > 0 Then
                    Dim appo As New CalibrationReportWriter.ExportState
                    idgruppo = CType(gruppi.Items(gruppi.SelectedIndex), CalibrationReportWriter.ExportState).ItemData
                End If

                CalibrationReportWriter.ExportCalibrationToXml(ApplicationState.ColumnCount, IO.Path.Combine(tmpxmlpath, tmpxmlfile), IO.Path.Combine(tmpxsltpath, tmpxsltfile), id_description.Checked, id_displayid.Checked, id_factoryname.Checked, Export_Limits.CheckState = System.Windows.Forms.CheckState.Checked, Export_Values.CheckState = System.Windows.Forms.CheckState.Checked, Export_Curves.CheckState = System.Windows.Forms.CheckState.Checked, Export_Maps.CheckState = System.Windows.Forms.CheckState.Checked, DataAreSortedByVariable.CheckState = System.Windows.Forms.CheckState.Checked, {Me._lettere_incluse_0.Text, Me._lettere_incluse_1.Text, Me._lettere_incluse_2.Text}, idgruppo, Nothing, False, False)

            Else
                ' Message 73 names the XSLT file that was not found.
                GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 73, New String() {nome_file_XSLT.Text})
            End If
        End If
    End Sub

    ''' <summary>
    ''' The CancelCommand button ends the form through SaveAndExit.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelCommand.Click
        SaveAndExit()

    End Sub

    ''' <summary>
    ''' Builds the same text report into a new temporary file and shows it in the preview dialog
    ''' bound to Document.
    ''' </summary>
    Private Sub OnPrintPreviewClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrintPreview.Click

        LoadPrinterSettings(Nothing)

        UserSelectedTmpFileName = My.Computer.FileSystem.GetTempFileName()

        CalibrationReportWriter.ScaleFactor = 0
        CalibrationReportWriter.FooterText = ""
        CalibrationReportWriter.IsLandscape = False

        ' Called with True, and its result is ignored, so the preview goes ahead even when the
        ' margins do not validate.
        ValidateMargins(True)

        CalibrationReportWriter.ComputeRoundedValue()
        Dim needsolving As Boolean = False
        CalibrationReportWriter.PrintTextReport(ApplicationState.ColumnCount, needsolving)
        ' Paging follows _Option1_0, although IsLandscape was set to False above.
        ComputePages(_Option1_0.Checked)

        WriteReportFile(UserSelectedTmpFileName)
        ' The reader is opened after WriteReportFile has closed the file, and it is kept in a form
        ' field rather than closed here.
        _previewReader = New IO.StreamReader(UserSelectedTmpFileName)

        Document.DocumentName = "-"

        PrintPreviewDialog1.TransparencyKey = System.Drawing.Color.Empty
        PrintPreviewDialog1.Document = Document

        ' The earlier IsFileDialogOpen value is restored after the modal dialog closes, so an
        ' outer setting of the flag is kept.
        Dim ubak As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True
        PrintPreviewDialog1.ShowDialog(My.Forms.MainForm)
        CalibrationHelpers.IsFileDialogOpen = ubak


    End Sub


    ''' <summary>
    ''' The visibility changes run whenever the checked state changes, checked or unchecked. The
    ''' OutputOption setting is saved only when the button becomes checked and _hasChanges is set.
    ''' </summary>
    Private Sub OnPreviewOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Option1_0.CheckedChanged
        tableformat.Visible = True
        order.Visible = True
        PrintPreview.Visible = True
        PrintData.Visible = False
        ColumnsLabel.Visible = False

        If Not _hasChanges Then Exit Sub

        If _Option1_0.Checked Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "OutputOption", "0", False, False)
        End If

    End Sub


    ''' <summary>
    ''' The data-file option shows the export button and column label and hides the preview button.
    ''' It stores OutputOption "1".
    ''' </summary>
    Private Sub OnDataOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Option1_1.CheckedChanged
        tableformat.Visible = True
        order.Visible = True
        PrintData.Visible = True
        PrintPreview.Visible = False
        ColumnsLabel.Visible = True

        If Not _hasChanges Then Exit Sub

        If _Option1_1.Checked Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "OutputOption", "1", False, False)
        End If

    End Sub

    ''' <summary>
    ''' The export option hides the table format and order controls and stores OutputOption "2".
    ''' </summary>
    Private Sub OnExportOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Option1_2.CheckedChanged
        tableformat.Visible = False
        order.Visible = False
        PrintData.Visible = True
        PrintPreview.Visible = False
        ColumnsLabel.Visible = True

        If Not _hasChanges Then Exit Sub

        If _Option1_2.Checked Then

            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "OutputOption", "2", False, False)
        End If

    End Sub
    ''' <summary>
    ''' Keeps the column width in Colonne between 80 and 400 and rewrites the text only when the
    ''' value was clamped.
    ''' </summary>
    Public Sub ClampColumnWidth()
        Dim previsiouswidth As Int32 = 0
        Try
            ' Text that Val cannot read gives 0, and a value too large for Int32 throws and leaves
            ' 0; both end as 80.
            previsiouswidth = Val(Colonne.Text)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        If previsiouswidth < 80 Then
            previsiouswidth = 80
            ' Str puts a leading space before positive numbers, so Trim removes it before the text
            ' is set.
            Colonne.Text = Trim(Str(previsiouswidth))
        ElseIf previsiouswidth > 400 Then
            previsiouswidth = 400
            Colonne.Text = Trim(Str(previsiouswidth))
        End If

    End Sub
    Private Sub OnColumnWidthLeave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Colonne.LostFocus
        ClampColumnWidth()
    End Sub


    Private Sub OnSpacerClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Colonne.ValueChanged

    End Sub

    Private Sub OnDescriptionCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles id_description.CheckedChanged
        EnsureDefaultColumnChecked()

    End Sub
    Private Sub OnDisplayIdCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles id_displayid.CheckedChanged
        EnsureDefaultColumnChecked()


    End Sub
    Private Sub OnFactoryNameCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles id_factoryname.CheckedChanged
        EnsureDefaultColumnChecked()

    End Sub
    ''' <summary>
    ''' Makes sure at least one identifier column stays chosen by turning the description back on
    ''' when all three are cleared, and saves that choice.
    ''' </summary>
    Public Sub EnsureDefaultColumnChecked()

        If id_description.Checked = False And id_displayid.Checked = False And id_factoryname.Checked = False Then
            ' Setting this raises OnDescriptionCheckChanged again, which returns without action
            ' because the description is now checked.
            id_description.Checked = True

            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "ID_Description", "1", False, False)

        End If
    End Sub



    ''' <summary>
    ''' Lets the user pick the XML output file and stores its directory and name separately as the
    ''' XMLDirectory and XMLFile settings used by the export.
    ''' </summary>
    Private Sub OnSaveSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseXMLFile.Click

        Dim TmpMsg As String = MenuTextHelper.GetOpenFileCommandText("SAVE_ECSX_TITLE", "STANDARD_SAVE")
        ' The file name is cleared so an earlier choice does not prefill the dialog.
        My.Forms.MainForm.FiledialogSave.FileName = ""
        My.Forms.MainForm.FiledialogSave.Title = TmpMsg
        My.Forms.MainForm.FiledialogSave.DefaultExt = "ECSX"
        My.Forms.MainForm.FiledialogSave.InitialDirectory = _xmlDirectory
        My.Forms.MainForm.FiledialogSave.Filter = "ECSX (*.ECSX)|*.ECSX"
        My.Forms.MainForm.FiledialogSave.RestoreDirectory = True
        ' No overwrite prompt appears here; the dialog only selects a destination name.
        My.Forms.MainForm.FiledialogSave.OverwritePrompt = False
        Dim ubak As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True

        If My.Forms.MainForm.FiledialogSave.ShowDialog(My.Forms.MainForm) = System.Windows.Forms.DialogResult.OK Then
            Me.nome_file_XML.Text = My.Forms.MainForm.FiledialogSave.FileName
            _xmlDirectory = System.IO.Path.GetDirectoryName(My.Forms.MainForm.FiledialogSave.FileName)
            _lastFileName = System.IO.Path.GetFileName(My.Forms.MainForm.FiledialogSave.FileName)

            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "XMLDirectory", _xmlDirectory, False, False)
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSection, "Printer Setup", "XMLFile", _lastFileName, False, False)
        End If

        CalibrationHelpers.IsFileDialogOpen = ubak

    End Sub

End Class
End Namespace
