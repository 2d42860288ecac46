' Lists the recent calibrations of the current workspace in four grids, one per software category
' (Main, Setup, Learn and Custom), each with a button that opens a calibration window of that
' category followed by an Opener dialog. SetOptions must run first: it stores the window index,
' lays out the rows for the requested category, then reads the workspace's recent file and fills
' each grid through CollegaTabellaAGriglia_Calibrations. Double-click or Enter on a grid passes
' the selected row to CaricarigaCorrente, which assigns that calibration to the stored window
' index and raises CalibrationIsLoaded. Delete removes the row and its record in the recent file.
' CheckFocus and CheckFocusListe run on every paint and whenever the form becomes visible, moving
' focus to the grid with the newest entry and rebuilding the tab order around it.
Imports LandaVik
Imports GallaNor
Imports App.Data
Imports App.Menus
Imports App.Messages
Imports App.Security
Imports App.State
Imports DeviceHelpers
Imports ReportServices

Namespace DalmeTra
Public Class Start
    ''' <summary>
    ''' Requested category set by SetOptions; 0 means all categories are shown, and CheckFocus acts
    ''' only in that case. It stays 0 until SetOptions is called.
    ''' </summary>
    Private MyCategory As Integer = 0
    ''' <summary>
    ''' Window index saved by SetOptions and passed to WorkspaceState.AssignCalibrationSilently when
    ''' a row is loaded; -1 until SetOptions runs.
    ''' </summary>
    Private MyWindowIndex As Integer = -1
    ''' <summary>
    ''' Raised by CaricarigaCorrente after every load attempt that gets past its selection checks,
    ''' whether or not the assignment succeeded.
    ''' </summary>
    Public Event CalibrationIsLoaded()
    ''' <summary>
    ''' Highlight colour shared by the button focus handlers and the grid header focus handlers, so
    ''' both kinds of control show focus in the same way.
    ''' </summary>
    Private ColorSelected As Color = Color.Orange

    '******************************************************************************
    ' Questa procedura attiva l'evento Enter della cella
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub CellaDataGridView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ButtonMain.GotFocus, ButtonLearn.GotFocus, ButtonSetup.GotFocus, ButtonCustom.GotFocus
        ' One handler serves all four buttons, so the button comes from sender. The matching
        ' LostFocus handler below restores the system control colour.
        Dim CellaDataGridView As Button = CType(sender, Button)
        CellaDataGridView.BackColor = ColorSelected
    End Sub
    '******************************************************************************
    ' Questa procedura attiva l'evento Leave della cella
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub CellaDataGridView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ButtonMain.LostFocus, ButtonLearn.LostFocus, ButtonSetup.LostFocus, ButtonCustom.LostFocus
        Dim CellaDataGridView As Button = CType(sender, Button)
        ' Resets to the default button face colour so that only the focused button keeps the
        ' ColorSelected tint.
        CellaDataGridView.BackColor = System.Drawing.SystemColors.Control
    End Sub


    '******************************************************************************
    ' Routine chiamata dal costruttore della classe
    '******************************************************************************
    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' l'inizializzazione va posta dopo la chiamata a InitializeComponent
        Dim Dimensions As System.Drawing.Size = Size
        ' Scales the designer size by the application's scale factors, so it must follow
        ' InitializeComponent, which sets that designer size; for example, 800x600 with ScaleX =
        ' ScaleY = 1.25 becomes 1000x750. CInt rounds any fractional result.
        Size = New System.Drawing.Size(CInt(Dimensions.Width * ApplicationState.ScaleX), CInt(Dimensions.Height * ApplicationState.ScaleY))
    End Sub

    '******************************************************************************
    ' Procedure event handler ButtonMain_Click
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub ButtonMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMain.Click
        Dim CalibrationIndex As Integer = -1
        ' OpenCalibrationWindow returns the index of the new calibration window, or a negative
        ' value when none was opened. The numeric first argument differs for each of the four
        ' category buttons and is passed through unchanged.
        CalibrationIndex = CalibrationWindowManager.OpenCalibrationWindow(400601, LorneNex.SoftwareCategory.Main, False)
        ' Only a non-negative index reaches the Opener dialog; otherwise the click ends with
        ' nothing opened.
        If CalibrationIndex > -1 Then
            Dim OpenerDialog As New Opener(CalibrationIndex)
            ' Shown modally with the main form as owner, so this handler blocks until the Opener
            ' dialog closes.
            OpenerDialog.ShowDialog(CType(My.Forms.MainForm, IWin32Window))
            ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is
            ' disposed here explicitly.
            OpenerDialog.Dispose()
        End If
    End Sub

    '******************************************************************************
    ' Procedure event handler ButtonSetup_Click
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub ButtonSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSetup.Click
        Dim CalibrationIndex As Integer = -1
        ' Same flow as ButtonMain_Click, with the Setup category and its own first argument.
        CalibrationIndex = CalibrationWindowManager.OpenCalibrationWindow(400602, LorneNex.SoftwareCategory.Setup, False)
        If CalibrationIndex > -1 Then
            Dim OpenerDialog As New Opener(CalibrationIndex)
            OpenerDialog.ShowDialog(CType(My.Forms.MainForm, IWin32Window))
            OpenerDialog.Dispose()
        End If
    End Sub

    '******************************************************************************
    ' Procedure event handler ButtonLearn_Click
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub ButtonLearn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLearn.Click
        Dim CalibrationIndex As Integer = -1
        ' Same flow as ButtonMain_Click, with the Learn category and its own first argument.
        CalibrationIndex = CalibrationWindowManager.OpenCalibrationWindow(400603, LorneNex.SoftwareCategory.Learn, False)
        If CalibrationIndex > -1 Then
            Dim OpenerDialog As New Opener(CalibrationIndex)
            OpenerDialog.ShowDialog(CType(My.Forms.MainForm, IWin32Window))
            OpenerDialog.Dispose()
        End If
    End Sub

    '******************************************************************************
    ' Procedure event handler ButtonCustom_Click
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub ButtonCustom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCustom.Click
        Dim CalibrationIndex As Integer = -1
        ' Same flow as ButtonMain_Click, with the Custom category and its own first argument.
        CalibrationIndex = CalibrationWindowManager.OpenCalibrationWindow(400604, LorneNex.SoftwareCategory.Custom, False)
        If CalibrationIndex > -1 Then
            Dim OpenerDialog As New Opener(CalibrationIndex)
            OpenerDialog.ShowDialog(CType(My.Forms.MainForm, IWin32Window))
            OpenerDialog.Dispose()
        End If
    End Sub
    '******************************************************************************
    ' Procedura per settare tutti i testi della form nella lingua selezionata
    ' nelle apposite variabili: le routine che fanno visualizzare stringhe devono 
    ' utilizzare solo ed esclusivamente queste variabili; queste variabili 
    ' vengono settate in corrispondenza della selezione della lingua, ed inoltre 
    ' ad ogni modifica delle stringhe.
    ' 
    ' Parametri: 
    '
    ' Ritorno:
    '******************************************************************************
    Public Sub SetText()
        ' Every caption is fetched from the localized menu texts under the "frmMDI" section, so
        ' calling SetText again after a language change refreshes all of them.
        ButtonMain.Text = MenuTextHelper.GetMenuItemText("frmMDI", "CALIBRATION_MAIN", Nothing)
        ButtonSetup.Text = MenuTextHelper.GetMenuItemText("frmMDI", "CALIBRATION_SETUP", Nothing)
        ButtonLearn.Text = MenuTextHelper.GetMenuItemText("frmMDI", "CALIBRATION_LEARN", Nothing)
        ButtonCustom.Text = MenuTextHelper.GetMenuItemText("frmMDI", "CALIBRATION_CUSTOM", Nothing)
        ' All four buttons get the same tooltip key, and all four grids share a second key, so a
        ' change to either text applies to the whole group. The numeric colour argument is cast
        ' straight to the library's tooltip colour enum.
        SuperTooltip1.SetSuperTooltip(ButtonMain, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "OPENEMPTYFRAMEBUTTON", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(ButtonSetup, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "OPENEMPTYFRAMEBUTTON", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(ButtonLearn, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "OPENEMPTYFRAMEBUTTON", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(ButtonCustom, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "OPENEMPTYFRAMEBUTTON", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(DataGridViewMain, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "STARTLISTCOMMANDS", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(DataGridViewSetup, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "STARTLISTCOMMANDS", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(DataGridViewLearn, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "STARTLISTCOMMANDS", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
        SuperTooltip1.SetSuperTooltip(DataGridViewCustom, New DevComponents.DotNetBar.SuperTooltipInfo("", "", MenuTextHelper.GetMenuItemText("ToolTip", "STARTLISTCOMMANDS", Nothing), Nothing, Nothing, CType(12, DevComponents.DotNetBar.eTooltipColor)))
    End Sub
    Private Sub CollegaTabellaAGriglia_Calibrations(ByVal Dataseta As DataSet, ByVal DataGridView As DataGridView, ByVal MySoftwareCategory As LorneNex.SoftwareCategory)
        ' Clone copies only the schema of CalibrationContents, giving an empty table of the same
        ' shape. The shared DataSet is therefore left untouched while each grid gets its own
        ' filtered table.
        Dim MyTable As DataTable = Dataseta.Tables("CalibrationContents").Clone
        ' The filter text is built by string concatenation with the enum's numeric value, for
        ' example "Category=2" for a category whose value is 2.
        CopyTables(Dataseta.Tables("CalibrationContents"), MyTable, "Category=" & MySoftwareCategory)
        ' After a descending date sort, row 0 is the newest entry. CheckFocusListe depends on this
        ' when it compares the first row of each grid.
        SortDataTable(MyTable, "Date", " DESC")

        With MyTable

            ' Added before the captions are set and before the rows are filled, because the loop
            ' below writes into it for file-mode rows. Online rows leave it null.
            .Columns.Add("CalibrationFileName", GetType(System.String))
            .Columns("CalibrationFileName").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_FILENAME", Nothing)

            .Columns("Date").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_DATE", Nothing)
            .Columns("DeviceName").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_DEVICENAME", Nothing)
            .Columns("DeviceDescription").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_DEVICEDESCRIPTION", Nothing)
            .Columns("CalibrationName").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_NAME", Nothing)
            .Columns("CalibrationIndex").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_INDEX", Nothing)
            .Columns("CalibrationType").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_DESCRIPTOR", Nothing)
            .Columns("Mode").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_MODE", Nothing)
            'aggiunge la colonna filtrata modalità:
            'può avere i due valori file o online, in base alla corrispondente colonna
            .Columns.Add("ModeString", GetType(System.String))
            .Columns("ModeString").Caption = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_MODE", Nothing)

            ' Walks the already filtered copy, so only this grid's category is touched. An empty
            ' table skips the loop and the grid is bound with no rows.
            For cnt As Integer = 0 To .Rows.Count - 1
                ' Mode 0 is treated as a file entry and any other value as online. CInt on a null
                ' Mode cell throws, so every row must carry a Mode value.
                If CInt(.Rows(cnt)("Mode")) = 0 Then
                    .Rows(cnt)("ModeString") = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_MODE_FILE", Nothing)
                    .Rows(cnt)("CalibrationFileName") = System.IO.Path.GetFileName(CStr(.Rows(cnt)("CalibrationName")))
                Else
                    ' For an online row, a stored index of " 5 " is trimmed to "5", giving the
                    ' localized online text followed by " (5)".
                    Dim CalibrationIndex As String = CStr(.Rows(cnt)("CalibrationIndex")).Trim
                    .Rows(cnt)("ModeString") = MenuTextHelper.GetMenuItemText("frmMDI", "RECENT_CALIBRATION_LIST_MODE_ONLINE", Nothing) + " (" + CalibrationIndex + ")"
                End If
            Next

        End With

        ' Names of the columns handed to CollegaTabellaAGriglia_Semplificato. The statements after
        ' the call format exactly these seven columns, so each of them must exist in the grid
        ' afterwards.
        Dim parentList As New List(Of String) From {"Date", "DeviceName", "DeviceDescription", "CalibrationFileName", "CalibrationName", "CalibrationType", "ModeString"}
        ' Str puts a leading space before a non-negative number, so for value 2 the filter reads
        ' "Category =  2". A DataTable filter ignores that extra space.
        CollegaTabellaAGriglia_Semplificato(MyTable, DataGridView, "Category = " + Str(MySoftwareCategory), parentList)

        ' Each listed column gets an explicit display position from 0 to 6 in the order of
        ' parentList, so the on-screen order does not depend on the table's column order.
        DataGridView.Columns("Date").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView.Columns("Date").DisplayIndex = 0
        DataGridView.Columns("DeviceName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView.Columns("DeviceName").DisplayIndex = 1
        DataGridView.Columns("DeviceDescription").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView.Columns("DeviceDescription").DisplayIndex = 2
        DataGridView.Columns("CalibrationFileName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView.Columns("CalibrationFileName").DisplayIndex = 3
        ' The calibration name is the only column set to Fill, so it takes whatever width the
        ' other columns, sized to their cells, leave over.
        DataGridView.Columns("CalibrationName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridView.Columns("CalibrationName").DisplayIndex = 4
        DataGridView.Columns("CalibrationType").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView.Columns("CalibrationType").DisplayIndex = 5
        DataGridView.Columns("ModeString").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView.Columns("ModeString").DisplayIndex = 6
    End Sub
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DataGridViewMain.DoubleClick, DataGridViewSetup.DoubleClick, DataGridViewLearn.DoubleClick, DataGridViewCustom.DoubleClick
        ' One handler serves all four grids, so the grid comes from sender.
        Dim dg As DataGridView = DirectCast(sender, DataGridView)

        ' The DoubleClick EventArgs carry no coordinates, so the current mouse position is
        ' converted to grid coordinates and hit-tested to find what was double-clicked.
        Dim mousePoint As Point = dg.PointToClient(Control.MousePosition)
        Dim hti As DataGridView.HitTestInfo = dg.HitTest(mousePoint.X, mousePoint.Y)

        ' The header cases are empty on purpose so that double-clicking a column or row header
        ' loads nothing; only a cell hit loads a calibration.
        Select Case hti.Type
            Case DataGridViewHitTestType.ColumnHeader
            Case DataGridViewHitTestType.RowHeader
            Case DataGridViewHitTestType.Cell
                Dim dg1 As DataGridView = DirectCast(sender, DataGridView)
                ' CaricarigaCorrente reads the grid's first selected row, not the cell that was
                ' hit, so it returns doing nothing when the grid reports no selected rows.
                CaricarigaCorrente(dg1)
        End Select
    End Sub
    Private Sub DataGridView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles DataGridViewMain.KeyDown, DataGridViewSetup.KeyDown, DataGridViewLearn.KeyDown, DataGridViewCustom.KeyDown
        ' Enter loads the selected row and Delete removes it. Other keys keep their normal grid
        ' behaviour.
        Select Case e.KeyCode
            Case Keys.Enter
                Dim dg As DataGridView = DirectCast(sender, DataGridView)
                CaricarigaCorrente(dg)
                ' Suppressing the key stops the grid's own Enter handling, which would otherwise
                ' move the current cell to the next row after the load.
                e.SuppressKeyPress = True
            Case Keys.Delete
                Dim dg As DataGridView = DirectCast(sender, DataGridView)
                ' The Delete key is not suppressed, so the grid also receives it after the row has
                ' been removed here.
                EliminaRigaCorrente(dg)
        End Select
    End Sub
    Public Sub EliminaRigaCorrente(ByVal dg As DataGridView)
        ' Works only on the first selected row. With no selection, or a negative row index,
        ' nothing is deleted.
        If dg.SelectedRows.Count = 0 Then Return
        Dim RowCount As Integer = dg.SelectedRows(0).Index
        If RowCount < 0 Then Return
        Dim RigaDaEliminare As DataGridViewRow = dg.Rows(RowCount)
        ' The record is removed from the recent file first, using the row's cell values. The row
        ' must therefore still exist when this call is made.
        EliminaRecordCorrispondenteARiga(RigaDaEliminare)
        ' The row is removed from the grid even if no matching record was found in the file, or if
        ' the file could not be read.
        dg.Rows.RemoveAt(RowCount)
    End Sub
    Public Sub EliminaRecordCorrispondenteARiga(ByVal rigadgw As DataGridViewRow)
        Dim NewWorkspace As String

        ' Builds the workspace path from the data directory and the current workspace name plus
        ' ".USR". SetOptions builds the same path, and both must change together or deletes will
        ' hit a different file from the one the grids were loaded from.
        NewWorkspace = GET_Directory_Data_ECT("") + "\USER\" + DeviceUtilities.NewWorkspace + ".USR"
        Dim WorkspaceDirectory As String
        WorkspaceDirectory = GetWorkspaceDirectory(NewWorkspace)
        ' A workspace directory that is missing is created. If creation fails, the message is
        ' logged and the delete ends without touching the file.
        If Not IO.Directory.Exists(WorkspaceDirectory) Then
            Try
                IO.Directory.CreateDirectory(WorkspaceDirectory)
            Catch exc As Exception 'IO.exceptions
                SuperDebugPrint(exc.Message)
                Exit Sub
            End Try
        End If
        'Carica il file Recent settato per questa workspace:
        Dim dsWorkSpace As New DataSet
        Dim FileRecent As String
        ' Same recent-file name that SetOptions reads, inside the workspace directory.
        FileRecent = WorkspaceDirectory + "\CalibrationEditorRecentWorkspaces"
        ' With no recent file there is nothing to delete, and the method ends with no change.
        If IO.File.Exists(FileRecent) Then
            Dim ErrorAccessControlLevel As Boolean = False
            Dim ErrorReadingResources As Boolean = False
            Dim ErrorFileDoesNotExist As Boolean = False
            ' The three error flags are passed by reference to the read call.
            StartupModule.DeviceXmlStore.MyRead_GENERAL_MACRO(StartupModule.DeviceManagement, 6, CInt(StartupModule.AlterDeviceMode), dsWorkSpace, FileRecent, ErrorAccessControlLevel, ErrorReadingResources, ErrorFileDoesNotExist)

            Dim CalibrationContents As DataTable = dsWorkSpace.Tables("CalibrationContents")

            ' Finds records with the same category, device, mode, name, type and index as the grid
            ' row. Single quotes in string values are doubled so they stay inside the quoted
            ' literals, while the numeric fields are added unquoted.
            Dim FoundRows As DataRow() = CalibrationContents.Select("Category = " + CStr(rigadgw.Cells("Category").Value) +
                                                                    " AND DeviceName = '" + Replace(CStr(rigadgw.Cells("DeviceName").Value), "'", "''") +
                                                                    "' AND DeviceDescription = '" + Replace(CStr(rigadgw.Cells("DeviceDescription").Value), "'", "''") +
                                                                    "' AND Mode = " + CStr(rigadgw.Cells("Mode").Value) +
                                                                    " AND CalibrationName = '" + Replace(CStr(rigadgw.Cells("CalibrationName").Value), "'", "''") +
                                                                    "' AND CalibrationType = '" + Replace(CStr(rigadgw.Cells("CalibrationType").Value), "'", "''") +
                                                                    "' AND CalibrationIndex = " + CStr(rigadgw.Cells("CalibrationIndex").Value))

            If FoundRows.Length > 0 Then

                ' The date is checked outside the filter and only against the first match. The
                ' record is deleted only when the two dates fall in the same second; for example,
                ' a grid date of 10:00:05 and a file date of 10:00:06 give 1, and nothing is
                ' deleted.
                If DateDiff(DateInterval.Second, CDate(rigadgw.Cells("Date").Value), CDate(FoundRows(0)("Date"))) = 0 Then
                    ' AcceptChanges removes the row marked as deleted from the DataSet before it
                    ' is written back, so the saved file no longer contains it.
                    FoundRows(0).Delete()
                    dsWorkSpace.AcceptChanges()
                    'Serve per salvare nel file XML dei recent le modifiche fatte per eliminare il record che si riferisce ad  un setup
                    StartupModule.DeviceXmlStore.MyWrite_GENERAL_MACRO(StartupModule.DeviceManagement, dsWorkSpace, LorneNex.DatabaseTypeEnum.XMLDatabase, FileRecent, ErrorAccessControlLevel)
                End If
            End If

        Else
            ' nothing to do
        End If
    End Sub
    ''' <summary>
    ''' Loads the calibration described by the first selected row into the window saved by
    ''' SetOptions. The form is disabled during the attempt and is enabled again here only when the
    ''' assignment fails.
    ''' </summary>
    Public Sub CaricarigaCorrente(ByVal dg As DataGridView)
        If dg.SelectedRows.Count = 0 Then Return
        Dim RowCount As Integer = dg.SelectedRows(0).Index
        If RowCount < 0 Then Return
        Dim RigaDaEliminare As DataGridViewRow = dg.Rows(RowCount)
        ' Disabled before the assignment so that a second request cannot start while this one
        ' runs. On success this method leaves the form disabled, and SetOptions enables it again.
        Me.Enabled = False
        Dim CalibrationIndex As Integer = 0
        ' A grid without a CalibrationIndex column passes 0.
        If dg.Columns.Contains("CalibrationIndex") Then
            CalibrationIndex = CInt(RigaDaEliminare.Cells("CalibrationIndex").Value)
        End If
        Dim CalibrationObjectIndex As Integer = -1
        ' CalibrationObjectIndex stays -1 when the column is absent, holds DBNull or holds an
        ' empty string. Otherwise its text is converted, for example "3" becomes 3.
        If dg.Columns.Contains("CalibrationObjectIndex") Then
            If Not IsDBNull(RigaDaEliminare.Cells("CalibrationObjectIndex").Value) Then
                If CStr(RigaDaEliminare.Cells("CalibrationObjectIndex").Value) <> "" Then
                    CalibrationObjectIndex = CInt(CStr(RigaDaEliminare.Cells("CalibrationObjectIndex").Value))
                End If
            End If
        End If
        ' All remaining values come straight from the row's cells, so the grid must contain
        ' CalibrationName, DeviceName, DeviceDescription, Category, Mode and CalibrationType
        ' columns. Category is cast to the software category enum.
        If Not WorkspaceState.AssignCalibrationSilently(MyWindowIndex, CStr(RigaDaEliminare.Cells("CalibrationName").Value), CStr(RigaDaEliminare.Cells("DeviceName").Value), CStr(RigaDaEliminare.Cells("DeviceDescription").Value), CType(RigaDaEliminare.Cells("Category").Value, LorneNex.SoftwareCategory), CInt(RigaDaEliminare.Cells("Mode").Value), CStr(RigaDaEliminare.Cells("CalibrationType").Value), CalibrationIndex, CalibrationObjectIndex) Then
            ' An empty error list is passed with the fixed message number, so the database message
            ' is shown without connection details.
            Dim ConnectionErrors() As String = {}
            GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode,
                    MsgBoxStyle.OkOnly, 99, ConnectionErrors)
            ' Pulisce ogni selezione precedente
            DataGridViewMain.ClearSelection()
            DataGridViewSetup.ClearSelection()
            DataGridViewLearn.ClearSelection()
            DataGridViewCustom.ClearSelection()

            ' Enabled again only on failure, so that the user can choose another row.
            Me.Enabled = True

            ' Focus is repaired after the failure: first the buttons for the all-categories
            ' layout, then the grid with the newest entry.
            CheckFocus()
            CheckFocusListe()
        End If
        ' Raised after both the success path and the failure path, so handlers cannot learn the
        ' outcome from this event alone.
        RaiseEvent CalibrationIsLoaded()
    End Sub
    '******************************************************************************
    ' Procedura che setta le opzioni relative alla maschera
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Public Sub SetOptions(ByVal WindowIndex As Integer)
        ' Resets the button rows (odd) and grid rows (even) to their default heights, because an
        ' earlier call may have collapsed some of them to 0. Row 0 is not changed.
        SelectionLayout.RowStyles(1).Height = 50.0F
        SelectionLayout.RowStyles(2).Height = 25.0F
        SelectionLayout.RowStyles(3).Height = 50.0F
        SelectionLayout.RowStyles(4).Height = 25.0F
        SelectionLayout.RowStyles(5).Height = 50.0F
        SelectionLayout.RowStyles(6).Height = 25.0F
        SelectionLayout.RowStyles(7).Height = 50.0F
        SelectionLayout.RowStyles(8).Height = 25.0F

        ' Stored before any other step so that CaricarigaCorrente uses this window index even if
        ' the recent file turns out to be missing.
        MyWindowIndex = WindowIndex

        ' A negative window index has no calibration entry, so it falls back to category 0, which
        ' shows all categories.
        If WindowIndex >= 0 Then
            MyCategory = ApplicationState.Calibrations(WindowIndex).Requested_Calibration_Category
        Else
            MyCategory = 0
        End If

        ' Category 0 shows each category whose level is non-zero, with its button. Each of cases 1
        ' to 4 shows a single grid at full height, hides every button and collapses all other
        ' rows. Any other value matches no case, so visibility keeps its current state.
        Select Case MyCategory
            Case 0 ' Tutti

                ' Pulsante e controllo per il deposito Main
                ButtonMain.Visible = True
                DataGridViewMain.Visible = True

                ' Pulsante e controllo per il deposito SetUp
                ButtonSetup.Visible = ApplicationState.NewMapSetupLevel <> 0
                DataGridViewSetup.Visible = ApplicationState.NewMapSetupLevel <> 0
                If ApplicationState.NewMapSetupLevel = 0 Then
                    SelectionLayout.RowStyles(3).Height = 0.0F
                    SelectionLayout.RowStyles(4).Height = 0.0F
                End If

                ' Pulsante e controllo per il deposito Learn
                ButtonLearn.Visible = ApplicationState.NewMapLearnLevel <> 0
                DataGridViewLearn.Visible = ApplicationState.NewMapLearnLevel <> 0
                If ApplicationState.NewMapLearnLevel = 0 Then
                    SelectionLayout.RowStyles(5).Height = 0.0F
                    SelectionLayout.RowStyles(6).Height = 0.0F
                End If

                ' Pulsante e controllo per il deposito Custom
                ButtonCustom.Visible = ApplicationState.NewMapCustomLevel <> 0
                DataGridViewCustom.Visible = ApplicationState.NewMapCustomLevel <> 0
                If ApplicationState.NewMapCustomLevel = 0 Then
                    SelectionLayout.RowStyles(7).Height = 0.0F
                    SelectionLayout.RowStyles(8).Height = 0.0F
                End If

            ' Only the Main grid is shown, and its row takes 100 while the other rows are
            ' collapsed to 0.
            Case 1
                ButtonMain.Visible = False
                DataGridViewMain.Visible = True
                SelectionLayout.RowStyles(1).Height = 0.0F
                SelectionLayout.RowStyles(2).Height = 100.0F

                ButtonSetup.Visible = False
                DataGridViewSetup.Visible = False
                SelectionLayout.RowStyles(3).Height = 0.0F
                SelectionLayout.RowStyles(4).Height = 0.0F

                ButtonLearn.Visible = False
                DataGridViewLearn.Visible = False
                SelectionLayout.RowStyles(5).Height = 0.0F
                SelectionLayout.RowStyles(6).Height = 0.0F

                ButtonCustom.Visible = False
                DataGridViewCustom.Visible = False
                SelectionLayout.RowStyles(7).Height = 0.0F
                SelectionLayout.RowStyles(8).Height = 0.0F

            ' Case 3 shows the Setup grid at full height and hides all other controls.
            Case 3  ' Deposito Setup
                ButtonMain.Visible = False
                DataGridViewMain.Visible = False
                SelectionLayout.RowStyles(1).Height = 0.0F
                SelectionLayout.RowStyles(2).Height = 0.0F

                ButtonSetup.Visible = False
                DataGridViewSetup.Visible = True
                SelectionLayout.RowStyles(3).Height = 0.0F
                SelectionLayout.RowStyles(4).Height = 100.0F

                ButtonLearn.Visible = False
                DataGridViewLearn.Visible = False
                SelectionLayout.RowStyles(5).Height = 0.0F
                SelectionLayout.RowStyles(6).Height = 0.0F

                ButtonCustom.Visible = False
                DataGridViewCustom.Visible = False
                SelectionLayout.RowStyles(7).Height = 0.0F
                SelectionLayout.RowStyles(8).Height = 0.0F

            ' Case 2 shows the Learn grid at full height and hides all other controls.
            Case 2  ' Deposito Learn
                ButtonMain.Visible = False
                DataGridViewMain.Visible = False
                SelectionLayout.RowStyles(1).Height = 0.0F
                SelectionLayout.RowStyles(2).Height = 0.0F

                ButtonSetup.Visible = False
                DataGridViewSetup.Visible = False
                SelectionLayout.RowStyles(3).Height = 0.0F
                SelectionLayout.RowStyles(4).Height = 0.0F

                ButtonLearn.Visible = False
                DataGridViewLearn.Visible = True
                SelectionLayout.RowStyles(5).Height = 0.0F
                SelectionLayout.RowStyles(6).Height = 100.0F

                ButtonCustom.Visible = False
                DataGridViewCustom.Visible = False
                SelectionLayout.RowStyles(7).Height = 0.0F
                SelectionLayout.RowStyles(8).Height = 0.0F

            ' Case 4 shows the Custom grid at full height and hides all other controls.
            Case 4  ' Deposito Custom
                ButtonMain.Visible = False
                DataGridViewMain.Visible = False
                SelectionLayout.RowStyles(1).Height = 0.0F
                SelectionLayout.RowStyles(2).Height = 0.0F

                ButtonSetup.Visible = False
                DataGridViewSetup.Visible = False
                SelectionLayout.RowStyles(3).Height = 0.0F
                SelectionLayout.RowStyles(4).Height = 0.0F

                ButtonLearn.Visible = False
                DataGridViewLearn.Visible = False
                SelectionLayout.RowStyles(5).Height = 0.0F
                SelectionLayout.RowStyles(6).Height = 0.0F

                ButtonCustom.Visible = False
                DataGridViewCustom.Visible = True
                SelectionLayout.RowStyles(7).Height = 0.0F
                SelectionLayout.RowStyles(8).Height = 100.0F
        End Select
        ' Enables the form again in every case. This also undoes the disable that a successful
        ' CaricarigaCorrente leaves in place.
        Me.Enabled = True

        'Carica il file Recent settato per questa workspace:
        Dim NewWorkspace As String

        ' Same workspace path as in EliminaRecordCorrispondenteARiga. If directory creation fails,
        ' the method ends here and the grids are not filled.
        NewWorkspace = GET_Directory_Data_ECT("") + "\USER\" + DeviceUtilities.NewWorkspace + ".USR"
        Dim WorkspaceDirectory As String
        WorkspaceDirectory = GetWorkspaceDirectory(NewWorkspace)
        If Not IO.Directory.Exists(WorkspaceDirectory) Then
            Try
                IO.Directory.CreateDirectory(WorkspaceDirectory)
            Catch exc As Exception 'IO.exceptions
                SuperDebugPrint(exc.Message)
                Exit Sub
            End Try
        End If
        Dim dsWorkSpace As New DataSet
        Dim FileRecent As String
        FileRecent = WorkspaceDirectory + "\CalibrationEditorRecentWorkspaces"
        ' All four grids are filled from a single read of the recent file.
        If IO.File.Exists(FileRecent) Then
            Dim ErrorAccessControlLevel As Boolean = False
            Dim ErrorReadingResources As Boolean = False
            Dim ErrorFileDoesNotExist As Boolean = False
            StartupModule.DeviceXmlStore.MyRead_GENERAL_MACRO(StartupModule.DeviceManagement, 6, CInt(StartupModule.AlterDeviceMode), dsWorkSpace, FileRecent, ErrorAccessControlLevel, ErrorReadingResources, ErrorFileDoesNotExist)
        Else
            ' With no recent file the grids are not bound, so they keep whatever content they
            ' already had.
            Exit Sub
        End If
        ' Each call filters the same DataSet by its own category, so all four grids are filled
        ' even when only one of them is visible.
        CollegaTabellaAGriglia_Calibrations(dsWorkSpace, DataGridViewMain, LorneNex.SoftwareCategory.Main)
        CollegaTabellaAGriglia_Calibrations(dsWorkSpace, DataGridViewSetup, LorneNex.SoftwareCategory.Setup)
        CollegaTabellaAGriglia_Calibrations(dsWorkSpace, DataGridViewLearn, LorneNex.SoftwareCategory.Learn)
        CollegaTabellaAGriglia_Calibrations(dsWorkSpace, DataGridViewCustom, LorneNex.SoftwareCategory.Custom)

    End Sub
    '******************************************************************************
    ' Routine CheckFocus()
    ' Si occupa di gestire il passaggio delle caselle di tendina all'interno della maschera in base alla categoria richiesta
    '******************************************************************************
    Public Sub CheckFocus()
        ' Only category 0 is handled. In the single-category layouts all buttons are hidden, so no
        ' button focus needs fixing.
        Select Case MyCategory
            ' Gestione di tutte le categorie
            Case 0
                ' Sends focus to ButtonMain when none of the four buttons has focus, or
                ' when a hidden button has it. Any error is logged and ends the check.
                If (Not ButtonMain.Focused) And (Not ButtonSetup.Focused) And (Not ButtonLearn.Focused) And (Not ButtonCustom.Focused) Then
                    'imposto lo stato Setup corrente come il primo visibile che avrà Focus, con gestione come radio button quindi attendo persino allo stato MDI
                    'visto che sto generando questi segnali all'interno di un'operazione di Focus nella form destinataria, quindi interferirei se 
                    'cambiassi Tabcurrent.SetCurrent_StateMDI(eSTATE_MDI_EnumTypes.STATUS_MDI_STARTUP)... altrimenti interferirei con lo Startup generale.
                    Try
                        ' Moves focus to ButtonMain. CheckFocusListe, which always runs right
                        ' after this, may then move it again to the grid with the newest entry.
                        ButtonMain.Focus()
                    Catch exc As Exception 'IO.exceptions
                        SuperDebugPrint(exc.Message)
                        Exit Sub
                    End Try
                ElseIf ButtonSetup.Focused And (Not ButtonSetup.Visible) Then
                    Try
                        ' A hidden button can still report focus, so focus is sent back to
                        ' ButtonMain, which is visible in category 0.
                        ButtonMain.Focus()
                    Catch exc As Exception 'IO.exceptions
                        SuperDebugPrint(exc.Message)
                        Exit Sub
                    End Try
                ElseIf ButtonLearn.Focused And (Not ButtonLearn.Visible) Then
                    Try
                        ButtonMain.Focus()
                    Catch exc As Exception 'IO.exceptions
                        SuperDebugPrint(exc.Message)
                        Exit Sub
                    End Try
                ElseIf ButtonCustom.Focused And (Not ButtonCustom.Visible) Then
                    Try
                        ButtonMain.Focus()
                    Catch exc As Exception 'IO.exceptions
                        SuperDebugPrint(exc.Message)
                        Exit Sub
                    End Try
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Gives focus to the grid whose first row, the newest because of the descending sort, has the
    ''' latest date, trying Main, then Setup, Learn and Custom. It also makes that grid first in the
    ''' tab order and its own button last.
    ''' </summary>
    Public Sub CheckFocusListe()
        Try
            ' Starts at DateTime's default minimum, so when the Main grid is empty any date in a
            ' later grid counts as newer.
            Dim LastDate As DateTime
            ' An empty grid is skipped completely and never takes focus.
            If DataGridViewMain.RowCount > 0 Then
                LastDate = CDate(DataGridViewMain.Rows(0).Cells("Date").Value)
                If Not DataGridViewMain.Focused Then
                    DataGridViewMain.Focus()
                    DataGridViewMain.Rows(0).Selected = True

                    ' The tab order starts at the focused grid, runs through the other categories
                    ' in cyclic order and ends with the focused grid's own button at 7. The later
                    ' blocks repeat this order from their own grid.
                    DataGridViewMain.TabIndex = 0
                    ButtonSetup.TabIndex = 1
                    DataGridViewSetup.TabIndex = 2
                    ButtonLearn.TabIndex = 3
                    DataGridViewLearn.TabIndex = 4
                    ButtonCustom.TabIndex = 5
                    DataGridViewCustom.TabIndex = 6
                    'questo perchè è l'ultima della catena
                    ButtonMain.TabIndex = 7
                End If

            End If
            ' A later grid takes over only if its first date is strictly newer, so on equal dates
            ' the grid checked earlier keeps focus.
            If DataGridViewSetup.RowCount > 0 Then
                Dim dataUltimoSetup As DateTime = CDate(DataGridViewSetup.Rows(0).Cells("Date").Value)
                ' DateDiff(Second, a, b) is negative when a is later than b; for example, a Setup
                ' date of 10:00:05 against a LastDate of 10:00:00 gives -5, and Setup wins.
                If DateDiff(DateInterval.Second, dataUltimoSetup, LastDate) < 0 Then
                    LastDate = dataUltimoSetup
                    If Not DataGridViewSetup.Focused Then
                        DataGridViewSetup.Focus()
                        DataGridViewSetup.Rows(0).Selected = True

                        DataGridViewSetup.TabIndex = 0
                        ButtonLearn.TabIndex = 1
                        DataGridViewLearn.TabIndex = 2
                        ButtonCustom.TabIndex = 3
                        DataGridViewCustom.TabIndex = 4
                        ButtonMain.TabIndex = 5
                        DataGridViewMain.TabIndex = 6
                        'questo perchè è l'ultima della catena
                        ButtonSetup.TabIndex = 7
                    End If
                End If
            End If
            ' Learn is compared with the newest date found so far among Main and Setup.
            If DataGridViewLearn.RowCount > 0 Then
                Dim dataUltimoLearn As DateTime = CDate(DataGridViewLearn.Rows(0).Cells("Date").Value)
                If DateDiff(DateInterval.Second, dataUltimoLearn, LastDate) < 0 Then
                    LastDate = dataUltimoLearn
                    If Not DataGridViewLearn.Focused Then
                        DataGridViewLearn.Focus()
                        DataGridViewLearn.Rows(0).Selected = True

                        DataGridViewLearn.TabIndex = 0
                        ButtonCustom.TabIndex = 1
                        DataGridViewCustom.TabIndex = 2
                        ButtonMain.TabIndex = 3
                        DataGridViewMain.TabIndex = 4
                        ButtonSetup.TabIndex = 5
                        DataGridViewSetup.TabIndex = 6
                        'questo perchè è l'ultima della catena
                        ButtonLearn.TabIndex = 7
                    End If
                End If
            End If
            ' Custom is compared with the newest date found among the three grids checked before
            ' it.
            If DataGridViewCustom.RowCount > 0 Then
                Dim dataUltimoCustom As DateTime = CDate(DataGridViewCustom.Rows(0).Cells("Date").Value)
                If DateDiff(DateInterval.Second, dataUltimoCustom, LastDate) < 0 Then
                    LastDate = dataUltimoCustom
                    If Not DataGridViewCustom.Focused Then
                        DataGridViewCustom.Focus()
                        DataGridViewCustom.Rows(0).Selected = True

                        DataGridViewCustom.TabIndex = 0
                        ButtonMain.TabIndex = 1
                        DataGridViewMain.TabIndex = 2
                        ButtonSetup.TabIndex = 3
                        DataGridViewSetup.TabIndex = 4
                        ButtonLearn.TabIndex = 5
                        DataGridViewLearn.TabIndex = 6
                        'questo perchè è l'ultima della catena
                        ButtonCustom.TabIndex = 7
                    End If
                End If
            End If
        Catch ex As Exception
            ' A null or invalid Date cell makes CDate throw. The error is logged, and the grids
            ' after it are not checked for that call.
            SuperDebugPrint(ex.Message)
        End Try
    End Sub
    '******************************************************************************
    ' Questa procedura attiva l'evento Enter della cella
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub DataGridView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DataGridViewMain.GotFocus, DataGridViewSetup.GotFocus, DataGridViewLearn.GotFocus, DataGridViewCustom.GotFocus
        ' Focus is shown by tinting every column header, because grids have no single face colour
        ' like buttons do.
        Dim dg As DataGridView = DirectCast(sender, DataGridView)
        With dg
            Dim column As DataGridViewColumn
            For Each column In .Columns
                ' Runs over every column, including any that are hidden.
                column.HeaderCell.Style.BackColor = ColorSelected
            Next column
        End With
    End Sub

    '******************************************************************************
    ' Questa procedura attiva l'evento Leave della cella
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub DataGridView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DataGridViewMain.LostFocus, DataGridViewSetup.LostFocus, DataGridViewLearn.LostFocus, DataGridViewCustom.LostFocus
        Dim dg As DataGridView = DirectCast(sender, DataGridView)
        With dg
            Dim column As DataGridViewColumn
            For Each column In .Columns
                ' Restores the system control colour so that only the focused grid keeps tinted
                ' headers.
                column.HeaderCell.Style.BackColor = SystemColors.Control
            Next column
        End With
    End Sub
    '******************************************************************************
    ' Questa procedura attiva l'evento Paint della maschera
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub PaintForm(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Runs on every repaint, so focus and tab order are re-evaluated each time the form is
        ' drawn. CheckFocus must run first, because CheckFocusListe moves the focus that
        ' CheckFocus may have just sent to ButtonMain.
        CheckFocus()
        CheckFocusListe()
    End Sub
    '******************************************************************************
    ' Questo evento si verifica quando la proprietà Visible cambia.
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub VisibleChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Runs only when the form becomes visible, not when it is hidden.
        If Me.Visible Then
            CheckFocus()
            CheckFocusListe()
        End If
    End Sub

    Private Sub DataGridView_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewMain.CellContentClick
    End Sub
    '******************************************************************************
    ' Questo evento si verifica quando il controllo riceve il focus.
    ' 
    ' Parametri:
    ' 
    ' Ritorno:
    '******************************************************************************
    Private Sub Start_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' When the Custom level is zero, the Custom rows are collapsed again whenever the form
        ' gets focus, whatever category is selected.
        If ApplicationState.NewMapCustomLevel = 0 Then
            SelectionLayout.RowStyles(7).Height = 0.0F
            SelectionLayout.RowStyles(8).Height = 0.0F
        End If
    End Sub
End Class
End Namespace
