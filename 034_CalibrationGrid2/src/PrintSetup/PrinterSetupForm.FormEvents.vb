' Handles the events of the printer setup window. Loading it fills the printer, font and
' output-file fields from stored values, shrinks absolute layout rows to the screen when they
' overflow the window, and builds a preview dialog. Each handler that opens a modal dialog saves
' the shared CalibrationHelpers.IsFileDialogOpen flag, sets it while the dialog is up and puts the
' earlier value back afterwards. The PrintPage handler draws text from _previewReader one page at
' a time in ReportFont, and reopens UserSelectedTmpFileName when the text runs out. Closing
' re-enables the main tool strip that loading disabled.
Namespace PrintSetup
Partial Friend Class PrinterSetupForm
	Inherits System.Windows.Forms.Form

    Public WithEvents ColumnsLabel As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents _Option1_2 As System.Windows.Forms.RadioButton
    Public WithEvents nome_file_XML As System.Windows.Forms.TextBox
    Public WithEvents BrowseXMLFile As System.Windows.Forms.Button
    Public WithEvents nome_file_XSLT As System.Windows.Forms.TextBox
    Public WithEvents BrowseXSLTFile As System.Windows.Forms.Button
    ''' <summary>
    ''' PrintPageContent handles this document's PrintPage events, so printing or previewing it
    ''' draws the text read from _previewReader.
    ''' </summary>
    Public WithEvents Document As New System.Drawing.Printing.PrintDocument

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds a new preview dialog on each call and replaces whatever PrintPreviewDialog1 held;
    ''' OnFormLoad calls it once per load.
    ''' </summary>
    Private Sub CreatePrintPreviewDialog()
        PrintPreviewDialog1 = New PrintPreviewDialog
        With PrintPreviewDialog1
            .ClientSize = New System.Drawing.Size(400, 300)
            .Location = New System.Drawing.Point(29, 29)
            .Name = "PrintPreviewDialog1"
            .Icon = My.Resources.printpreview
            .MinimumSize = New System.Drawing.Size(375, 250)
            .UseAntiAlias = True
        End With
    End Sub

    Private Sub PrintPageContent(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Document.PrintPage
        Dim count As Integer = 0
        Dim leftMargin As Single = e.MarginBounds.Left
        Dim topMargin As Single = e.MarginBounds.Top
        Dim line As String = ""
        ' Lines that fit between the top and bottom margins, kept as a fraction: a 900-unit margin
        ' height with a 15-unit font line gives 60, so the loop draws lines with count 0 through
        ' 59.
        Dim linesPerPage As Single = e.MarginBounds.Height / CalibrationExport.CalibrationReportWriter.ReportFont.GetHeight(e.Graphics)
        Dim yPos As Single = 0

        ' Read lines from the file until the end of the file or the
        ' linesPerPage is reached.
        While count < linesPerPage
            ' Each call advances the shared reader, so the next PrintPage event resumes at the
            ' first line not yet drawn.
            line = _previewReader.ReadLine()
            If line Is Nothing Then
                Exit While
            End If
            ' Calculate the vertical position for the text.
            yPos = topMargin + (count * CalibrationExport.CalibrationReportWriter.ReportFont.GetHeight(e.Graphics))
            ' Write the line.
            e.Graphics.DrawString(line, CalibrationExport.CalibrationReportWriter.ReportFont, Brushes.Black, leftMargin, yPos, New StringFormat())
            count += 1
        End While
        ' If there are lines left in the file or lines left on the
        ' current page, indicate that there are more pages for the 
        ' print job and reopen the file to restart printing from the
        ' beginning of the file.
        If Not line Is Nothing Then
            ' The loop stopped at the page limit rather than at the end of the text. If the text
            ' ends exactly on a page boundary, one more page is requested; its first ReadLine
            ' returns Nothing, so it draws nothing and ends the job.
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            ' A new reader on the same file lets a later print or preview of this document start
            ' again from its first line.
            _previewReader = New System.IO.StreamReader(UserSelectedTmpFileName)
        End If
    End Sub

    ''' <summary>
    ''' Uses the print dialog held by the CalibrationEditors entry at index ColumnCount. Its
    ''' PrinterSettings are read whether the dialog was confirmed or cancelled, then shown and
    ''' passed to LoadPrinterSettings.
    ''' </summary>
    Private Sub SelectPrinter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        Dim s As System.Drawing.Printing.PrinterSettings
        ' The earlier flag value is restored rather than cleared, so if the flag was already set
        ' before this dialog opened it stays set.
        Dim old_reading As Boolean = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        App.State.ApplicationState.CalibrationEditors(App.State.ApplicationState.ColumnCount).PrintDialog1.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = old_reading
        s = App.State.ApplicationState.CalibrationEditors(App.State.ApplicationState.ColumnCount).PrintDialog1.PrinterSettings
        If Not s Is Nothing Then
            Stampante_Scelta.Text = s.PrinterName
            LoadPrinterSettings(s)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a .prt output file. On OK its folder goes to _fontNameText and its name to
    ''' _printFile, and both are saved under Printer Setup as PRTDirectory and PRTFile.
    ''' </summary>
    Private Sub SaveAsPrtFile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseTextFile.Click
        Dim the_title As String = App.Menus.MenuTextHelper.GetOpenFileCommandText("SAVE_PRN_TITLE", "STANDARD_SAVE")

        My.Forms.MainForm.FiledialogSave.FileName = ""
        My.Forms.MainForm.FiledialogSave.Title = the_title
        My.Forms.MainForm.FiledialogSave.DefaultExt = "prt"
        ' The dialog opens in the last saved folder; RestoreDirectory puts the process's current
        ' directory back once the dialog closes.
        My.Forms.MainForm.FiledialogSave.InitialDirectory = _fontNameText
        My.Forms.MainForm.FiledialogSave.Filter = "PRT (*.prt)|*.prt"
        My.Forms.MainForm.FiledialogSave.RestoreDirectory = True
        ' Choosing an existing file gives no overwrite warning.
        My.Forms.MainForm.FiledialogSave.OverwritePrompt = False

        Dim old_reading As Boolean = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        If My.Forms.MainForm.FiledialogSave.ShowDialog(My.Forms.MainForm) = System.Windows.Forms.DialogResult.OK Then
            nome_file_testo.Text = My.Forms.MainForm.FiledialogSave.FileName
            ' The folder and the file name are kept apart; OnFormLoad joins them again.
            _fontNameText = System.IO.Path.GetDirectoryName(My.Forms.MainForm.FiledialogSave.FileName)
            _printFile = System.IO.Path.GetFileName(My.Forms.MainForm.FiledialogSave.FileName)
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.DeviceCode, "Printer Setup", "PRTDirectory", _fontNameText, False, False)
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.DeviceCode, "Printer Setup", "PRTFile", _printFile, False, False)
        End If
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = old_reading

    End Sub

    ''' <summary>
    ''' The font dialog starts from the current ReportFont, and the font it holds afterwards becomes
    ''' ReportFont. On cancel that is the font it was given, so nothing changes. The label then
    ''' shows the name and size, for example Courier New | 8.
    ''' </summary>
    Private Sub ChooseFont(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command4.Click
        ' Seleziona il Font
        _fontDialog.Font = CalibrationExport.CalibrationReportWriter.ReportFont
        Dim old_reading As Boolean = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        _fontDialog.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = old_reading
        CalibrationExport.CalibrationReportWriter.ReportFont = _fontDialog.Font
        Font_scelto.Text = CalibrationExport.CalibrationReportWriter.ReportFont.Name & " | " & Trim(CStr(CalibrationExport.CalibrationReportWriter.ReportFont.Size))
        LoadPrinterSettings(Nothing)
    End Sub

    ''' <summary>
    ''' Undoes OnFormLoad's disabling of the main tool strip and clears the change flag.
    ''' </summary>
    Private Overloads Sub OnFormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        My.Forms.MainForm.MainToolStripDev.Enabled = True
        _hasChanges = False
    End Sub

    ''' <summary>
    ''' KeyPreview, set on load, lets the form see Escape even when a child control has focus.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                SaveAndExit()
        End Select
    End Sub

    Private Sub OnFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        _hasChanges = False
        My.Forms.MainForm.MainToolStripDev.Enabled = False
        IxneLor.FormAndControlModule.Carico_lingua_form(App.Data.StartupModule.SettingsDataSet, App.State.ApplicationState.LanguageCode, Me, Me.Name, True)

        Me.KeyPreview = True
        ' The window is laid out at 144 dpi; Mono scales it to the screen's but not its layout's absolute rows, which
        ' then no longer fit (the output choices lay below the window): they take the screen's scale.
        If MainParametersLayout.RowStyles.Cast(Of RowStyle)().Sum(Function(r) If(r.SizeType = SizeType.Absolute, r.Height, 0)) > ClientSize.Height Then
            Using g = CreateGraphics()
                For Each row As RowStyle In MainParametersLayout.RowStyles
                    If row.SizeType = SizeType.Absolute Then row.Height *= g.DpiY / 144
                Next
            End Using
        End If

        ' With no installed printer, the printer option is disabled and the printer and font
        ' buttons and labels are hidden; the other output choices stay available.
        If Not HasInstalledPrinters() Then
            _Option1_0.Enabled = False
            Command2.Visible = False
            Command4.Visible = False
            Stampante_Scelta.Visible = False
            Font_scelto.Visible = False
        Else
            ' When printers exist, each load resets the report font to Courier New 8, so a font
            ' chosen in an earlier opening of the window is not kept.
            CalibrationExport.CalibrationReportWriter.ReportFont = New Font("Courier New", 8, FontStyle.Regular)
            LoadPrinterSettings(Nothing)
            Stampante_Scelta.Text = CalibrationExport.CalibrationReportWriter.Config.DefaultPRTFile
            Font_scelto.Text = CalibrationExport.CalibrationReportWriter.ReportFont.Name & " | " & Trim(CStr(CalibrationExport.CalibrationReportWriter.ReportFont.Size))
        End If

        ' Runs after either branch, with or without printers, before the groups for the current
        ' column count are loaded.
        LoadPrinterSettings()
        LoadGroups(App.State.ApplicationState.ColumnCount)

        ' If the folder is empty the field shows the file name alone.
        nome_file_testo.Text = IO.Path.Combine(_fontNameText, _printFile)
        ' The XML and XSLT fields are joined from stored folder and name values in the same way as
        ' the text file field.
        nome_file_XML.Text = IO.Path.Combine(_xmlDirectory, _lastFileName)
        nome_file_XSLT.Text = IO.Path.Combine(_xsltDirectory, _separatorText)

        ' A non-blank LastMessage from the report writer goes into the first label, the other two
        ' labels are cleared, and both export check boxes are unchecked.
        If Trim(CalibrationExport.CalibrationReportWriter.LastMessage) <> "" Then
            _lettere_incluse_0.Text = CalibrationExport.CalibrationReportWriter.LastMessage
            _lettere_incluse_1.Text = ""
            _lettere_incluse_2.Text = ""
            Export_Limits.CheckState = System.Windows.Forms.CheckState.Unchecked
            Export_Values.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        CreatePrintPreviewDialog()

        ' _hasChanges stays False through the loading steps above and becomes True only once they
        ' finish; closing sets it back to False.
        _hasChanges = True

        ' These XML and XSLT controls are made visible on every load, whether or not a printer is
        ' installed.
        _Option1_2.Visible = True
        nome_file_XML.Visible = True
        BrowseXMLFile.Visible = True
        nome_file_XSLT.Visible = True
        BrowseXSLTFile.Visible = True

    End Sub


    ''' <summary>
    ''' Editing the text of gruppi and changing its selection both rerun UpdateSortOptions.
    ''' </summary>
    Private Sub OnXmlNameTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gruppi.TextChanged
        UpdateSortOptions()
    End Sub

    Private Sub OnXsltNameTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gruppi.SelectedIndexChanged
        UpdateSortOptions()
    End Sub

    ''' <summary>
    ''' Leaving any of the four margin boxes reruns ValidateMargins, passing whether _Option1_0 is
    ''' checked.
    ''' </summary>
    Private Sub OnPrintOptionClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BOTTOM_MARG.Leave
        Dim Cancel As Boolean = ValidateMargins(_Option1_0.Checked)
    End Sub

    Private Sub OnPrintOptionCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LEFT_MARG.Leave
        Dim Cancel As Boolean = ValidateMargins(_Option1_0.Checked)
    End Sub

    Private Sub OnPrintOptionTick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RIGHT_MARG.Leave
        Dim Cancel As Boolean = ValidateMargins(_Option1_0.Checked)
    End Sub

    Private Sub OnPrintOptionStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TOP_MARG.Leave
        Dim Cancel As Boolean = ValidateMargins(_Option1_0.Checked)
    End Sub
End Class
End Namespace
