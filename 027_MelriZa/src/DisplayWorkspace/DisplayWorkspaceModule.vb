' Saves and restores the Display tool's window workspace as DataSets written and read through
' DeviceXmlStore. There are two formats. The fixed-area file sits in the user's workspace folder:
' SaveWorkspace writes it and RestoreFixedAreaWorkspace reads it back, and it holds one docking
' layout plus the windows open in the active tab container. The exchange files ~Export_Display and
' ~Import_Display are written by ExportWorkspace and read by LoadImportedWorkspace; they hold the
' main form's geometry, every visible page with its bar count and layout, and the windows grouped
' as docked, floating or calibration. Window locations are stored relative to the user's .USR
' folder and rebuilt on load as folder\name.WIN\name.WDB or folder\name.CWD\name.CDB.
Imports System.IO
Imports GallaNor.EvneZa
Imports DevComponents.DotNetBar

Namespace DisplayWorkspace
Module DisplayWorkspaceModule
    ''' <summary>
    ''' Set to True by both restore paths while saved windows are being reopened, and set back to
    ''' False before docking layouts and splitter state are reapplied. It is public, so other code
    ''' can read it while windows are reopened.
    ''' </summary>
    Public IsRestoringWorkspace As Boolean
    ''' <summary>
    ''' Gates ExportWorkspace: while it is False, that function returns an empty path and writes
    ''' nothing. DeleteExchangeFiles sets it back to False, and nothing in this module sets it to
    ''' True.
    ''' </summary>
    Public ExportRequested As Boolean
    ''' <summary>
    ''' Suffix of both exchange file names, giving "~Import_Display" and "~Export_Display" inside
    ''' the workspace directory. DeleteExchangeFiles and ExportWorkspace build the same names
    ''' directly from this field, so changing it renames every exchange file at once.
    ''' </summary>
    Private ToolName As String = "Display"


    ''' <summary>
    ''' Path of the file that LoadImportedWorkspace reads. GetWorkspaceDirectory is called here with
    ''' an empty argument, unlike GetFixedAreaWorkspacePath, which passes the user folder. The empty
    ''' string returned when that directory is missing makes the caller's File.Exists check fail, so
    ''' no import is attempted.
    ''' </summary>
    Public Function GetImportFilePath() As String
        Dim basePath As String

        basePath = LandaVik.Folders.GetWorkspaceDirectory("")

        If Not Directory.Exists(basePath) Then
            Return ""
        Else
            ' The result is the workspace directory followed by "\~Import_Display"; the leading
            ' tilde and the tool name keep it apart from the export file in the same folder.
            Return basePath & ("\~Import_" + ToolName)
        End If
    End Function
    ''' <summary>
    ''' Counterpart of GetImportFilePath for the file that ExportWorkspace writes and
    ''' RestoreExportedWorkspace reads. It returns an empty string when the workspace directory does
    ''' not exist.
    ''' </summary>
    Public Function GetExportFilePath() As String
        Dim basePath As String

        basePath = LandaVik.Folders.GetWorkspaceDirectory("")

        If Not Directory.Exists(basePath) Then
            Return ""
        Else
            Return basePath & ("\~Export_" + ToolName)
        End If
    End Function
    ''' <summary>
    ''' Does work only while AppState.DisplayState.IsRefreshing is True. It hands the whole text of
    ''' the export file to SetFreezeRayWorkspace and then stamps the controller's ElapsedTicks.
    ''' </summary>
    Public Sub RestoreExportedWorkspace()
        If AppState.DisplayState.IsRefreshing Then
            ' The flag is cleared before any file access, so each time the flag is raised the body
            ' runs at most once, even if reading the file throws.
            AppState.DisplayState.IsRefreshing = False
            Dim filename As String
            filename = GetExportFilePath()
            If File.Exists(filename) Then
                Dim data As String
                data = File.ReadAllText(filename)
                ' The file content is passed on as raw text; this module does not parse it on this
                ' path.
                GallaNor.BriraLix.SetFreezeRayWorkspace(data)
            End If
            ' Environment.TickCount is recorded whether or not the export file existed, so the
            ' timestamp reflects the attempt, not a successful load.
            App.Devices.MdiController.ElapsedTicks = Environment.TickCount
        End If
    End Sub


    ''' <summary>
    ''' Produces a fresh export through ExportWorkspace and copies it to root, which is used as the
    ''' full destination file path and overwritten if present. When exporting is not requested or
    ''' the workspace directory is missing, ExportWorkspace returns an empty string, File.Exists is
    ''' False for it, and nothing is copied.
    ''' </summary>
    Public Sub ExportWorkspaceTo(ByVal root As String)
        Dim filename As String
        filename = ExportWorkspace()
        If File.Exists(filename) Then
            File.Copy(filename, root, True)
        End If
    End Sub
    ''' <summary>
    ''' Writes the fixed-area workspace file: one FixedPage row with the active container's bar
    ''' count, base64 docking layout and splitter state, plus one row per loaded, active display
    ''' window. Calibration-mode windows go to DisplayCalibrationContents and all other windows go
    ''' to DisplayContents. RestoreFixedAreaWorkspace reads the same table and column names back.
    ''' </summary>
    Public Sub SaveWorkspace()
        Dim bWritten As Boolean
        ' The save proceeds only while IsTransferBusy is True; in every other case the method
        ' returns before touching any file. RestoreFixedAreaWorkspace uses the same gate.
        If Not App.Devices.MdiController.IsTransferBusy Then Return

        Dim tw As String = ""
        Dim filename As String
        ' tw receives the workspace folder through the ByRef argument; the temporary layout file
        ' is written there.
        filename = GetFixedAreaWorkspacePath(tw)
        ' An empty name means the workspace folder could not be created, so there is nowhere to
        ' write.
        If filename = "" Then Return

        Dim menframe As String
        ' menframe is the root of the user's .USR folder. Each window's database path is made
        ' relative to this root by removing its length from the front.
        menframe = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & StreamCopy.AppUtilities.LastStatusText & ".USR"
        If menframe.EndsWith("\") Then
            menframe = menframe.Remove(menframe.Length - 1)
        End If


        ' Only this container's bars and layout are saved, so the fixed-area file describes just
        ' the active tab container.
        Dim ucc As MelriZa.UserControlTabContainer = AppState.DisplayState.ActiveTabContainer

        ' The DataSet name matches the one used by ExportWorkspace; the readers look up tables by
        ' name, not by DataSet name.
        Dim MyDataSet As DataSet = New DataSet("Display_WorkSpace")

        ' FixedPage always gets exactly one row; RestoreFixedAreaWorkspace uses the table only
        ' when its row count is 1.
        MyDataSet.Tables.Add("FixedPage")
        With MyDataSet.Tables("FixedPage")
            .Columns.Add("Layout", GetType(String))
            .Columns.Add("BarCount", GetType(String))
            .Columns.Add("Open", GetType(Boolean))
            .Columns.Add("Height", GetType(Integer))

        End With


        ' There is no PageIndex column here: the fixed-area file belongs to a single container, so
        ' windows are placed only by bar.
        MyDataSet.Tables.Add("DisplayContents")
        With MyDataSet.Tables("DisplayContents")

            .Columns.Add("BarIndex", GetType(Integer))
            .Columns.Add("DisplayRelativePath", GetType(String))
            .Columns.Add("DisplayName", GetType(String))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))


        End With

        ' Same shape as DisplayContents, but for calibration-mode windows. The restore side
        ' reopens these through OpenCalibrationWindow and a .CWD folder.
        MyDataSet.Tables.Add("DisplayCalibrationContents")
        With MyDataSet.Tables("DisplayCalibrationContents")

            .Columns.Add("BarIndex", GetType(Integer))
            .Columns.Add("DisplayCalibrationRelativePath", GetType(String))
            .Columns.Add("DisplayCalibrationName", GetType(String))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))


        End With

        With MyDataSet.Tables("FixedPage")
            .Rows.Clear()
            .Rows.Add()
            With .Rows(.Rows.Count - 1)

                Try
                    ' RenameBars runs before the bar count and the layout are taken, so both are
                    ' captured after the renaming.
                    ucc.RenameBars()

                    ' SALVATAGGIO ULTIMA LAYOUT
                    .Item("BarCount") = ucc.GetUsedBarCount()
                    ' The current expanded state is kept and saved as Open, and the splitter is
                    ' then forced open and refreshed before the layout is saved. The restore side
                    ' mirrors this: it expands the splitter, loads the layout, and only then
                    ' reapplies Open.
                    Dim previouscolection As Boolean = App.Devices.MdiController.MdiForm.FixedScreensExpandableSplitter.Expanded
                    App.Devices.MdiController.MdiForm.FixedScreensExpandableSplitter.Expanded = True
                    App.Devices.MdiController.MdiForm.FixedScreensExpandableSplitter.Refresh()
                    ' CustomSaveLayout only writes to a file, so the layout goes through the
                    ' temporary file tw\@S0. It is read back as bytes, deleted, and stored as
                    ' base64 text, which lets the single workspace file carry the layout inline.
                    ucc.CustomSaveLayout(tw & "\" & "@S" & 0)
                    Dim buffer() As Byte = System.IO.File.ReadAllBytes(tw & "\" & "@S" & 0)
                    LandaVik.FileModule.SafeKill(tw & "\" & "@S" & 0)
                    Dim data As String = Convert.ToBase64String(buffer)
                    .Item("Layout") = data
                    .Item("Open") = previouscolection
                    ' SplitPosition is read while the splitter is still forced open, so Height is
                    ' the expanded position.
                    .Item("Height") = App.Devices.MdiController.MdiForm.FixedScreensExpandableSplitter.SplitPosition

                Catch ex As Exception
                    ' Any failure in this block is only logged. The row keeps whichever columns
                    ' were already set, and the file is still written below.
                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try

            End With
        End With

        With MyDataSet.Tables("DisplayContents")
            .Rows.Clear()
        End With

        With MyDataSet.Tables("DisplayCalibrationContents")
            .Rows.Clear()
        End With

        Dim i As Integer
        ' Index i is shared by FormStates and DisplayForms: the same number identifies one window
        ' in both arrays.
        For i = 0 To UBound(AppState.DisplayState.FormStates)
            ' Only windows whose state is Loaded and whose form reports IsActive are saved; all
            ' others are left out of the file.
            If AppState.DisplayState.FormStates(i).Loaded Then
                If AppState.DisplayState.DisplayForms(i).IsActive Then

                    ' The communication sub-mode decides the table. The calibration mode goes to
                    ' DisplayCalibrationContents and every other value goes to DisplayContents.
                    Select Case AppState.DisplayState.FormStates(i).Sottomodalita_comunicazione
                        Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE


                            With MyDataSet.Tables("DisplayCalibrationContents")

                                Try

                                    .Rows.Add()
                                    With .Rows(.Rows.Count - 1)

                                        ' The key "barIndex" differs in case from the column
                                        ' "BarIndex". DataRow lookup by name falls back to a
                                        ' case-insensitive match, so it reaches that column. On
                                        ' restore a stored value n becomes the bar name "Bar" & (n
                                        ' + 1); for example, 0 becomes "Bar1".
                                        .Item("barIndex") = ucc.GetBarIndexFromWindowIndex(i)

                                        Dim fullleWithoutArhive As String
                                        ' The display name is the last backslash-separated segment
                                        ' of the document name. For example, "Group\Pump" gives
                                        ' "Pump", and a name with no backslash is used whole.
                                        fullleWithoutArhive = AppState.DisplayState.DisplayForms(i).GetDocumentName()
                                        Dim display As String = ""
                                        Dim parts() As String = Split(fullleWithoutArhive, "\")
                                        If parts.Length > 1 Then
                                            display = parts(parts.Length - 1)
                                        Else
                                            display = fullleWithoutArhive
                                        End If
                                        ' Only the length of toSearch is used below; its text is
                                        ' never searched for.
                                        Dim toSearch As String = display & ".CDB"

                                        Dim pstart As Integer
                                        ' pstart is the length of the folder part between the user
                                        ' root and "\name.CDB". Example: root length 20, display
                                        ' "Pump" so "\Pump.CDB" length 9, Databasepath length 40.
                                        ' Then pstart = 40 - 9 - 20 = 11, and Mid takes the 11
                                        ' characters after the root, such as "\Group\Sub1".
                                        pstart = Len(AppState.DisplayState.FormStates(i).Databasepath) - Len("\" & toSearch) - Len(menframe)
                                        ' When pstart is zero or negative (a window stored
                                        ' directly in the root, or a path shorter than expected),
                                        ' the relative path is saved as empty. On restore the file
                                        ' is then looked for right under the user root.
                                        If pstart > 0 Then
                                            .Item("DisplayCalibrationRelativePath") = Mid(AppState.DisplayState.FormStates(i).Databasepath, Len(menframe) + 1, pstart)
                                        Else
                                            .Item("DisplayCalibrationRelativePath") = ""
                                        End If

                                        .Item("DisplayCalibrationName") = display
                                        ' The window state is saved as a number through
                                        ' WindowStateInNumero; the restore paths convert it back
                                        ' with NumeroInWindowState.
                                        .Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(AppState.DisplayState.DisplayForms(i).GetWindowState())

                                        ' The four edges are stored as absolute coordinates. The
                                        ' restore paths derive width as Right - Left and height as
                                        ' Bottom - Top.
                                        .Item("Left") = AppState.DisplayState.DisplayForms(i).ChildLeft()
                                        .Item("Top") = AppState.DisplayState.DisplayForms(i).ChildTop()
                                        .Item("Right") = AppState.DisplayState.DisplayForms(i).GetChildRight()
                                        .Item("Bottom") = AppState.DisplayState.DisplayForms(i).GetChildBottom()

                                    End With

                                Catch

                                    ' A failure for one window is logged and the loop moves on to
                                    ' the next window.
                                    GallaNor.CommonModuleAC.SuperDebugPrint("catch")
                                End Try

                            End With

                        ' Every mode other than calibration is treated as a display window stored
                        ' in a .WIN folder.
                        Case Else
                            With MyDataSet.Tables("DisplayContents")
                                Try
                                    .Rows.Add()
                                    With .Rows(.Rows.Count - 1)

                                        .Item("barIndex") = ucc.GetBarIndexFromWindowIndex(i)
                                        Dim fullleWithoutArhive As String
                                        fullleWithoutArhive = AppState.DisplayState.DisplayForms(i).GetDocumentName()
                                        Dim display As String = ""
                                        Dim parts() As String = Split(fullleWithoutArhive, "\")
                                        If parts.Length > 1 Then
                                            display = parts(parts.Length - 1)
                                        Else
                                            display = fullleWithoutArhive
                                        End If
                                        ' Same relative-path arithmetic as the calibration branch.
                                        ' ".WIN" has the same length as ".CDB", so the numbers
                                        ' work out the same way.
                                        Dim toSearch As String = display & ".WIN"

                                        Dim pstart As Integer
                                        pstart = Len(AppState.DisplayState.FormStates(i).Databasepath) - Len("\" & toSearch) - Len(menframe)
                                        If pstart > 0 Then
                                            .Item("DisplayRelativePath") = Mid(AppState.DisplayState.FormStates(i).Databasepath, Len(menframe) + 1, pstart)
                                        Else
                                            .Item("DisplayRelativePath") = ""
                                        End If

                                        .Item("DisplayName") = display
                                        .Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(AppState.DisplayState.DisplayForms(i).GetWindowState())

                                        .Item("Left") = AppState.DisplayState.DisplayForms(i).ChildLeft()
                                        .Item("Top") = AppState.DisplayState.DisplayForms(i).ChildTop()
                                        .Item("Right") = AppState.DisplayState.DisplayForms(i).GetChildRight()
                                        .Item("Bottom") = AppState.DisplayState.DisplayForms(i).GetChildBottom()

                                    End With
                                Catch
                                    GallaNor.CommonModuleAC.SuperDebugPrint("catch")
                                End Try
                            End With

                    End Select
                End If

            End If

        Next

        ' The same DatabaseTypeEnum value is passed to the reads in RestoreFixedAreaWorkspace and
        ' LoadImportedWorkspace, which pairs this file with them. bWritten receives the write
        ' outcome.
        App.Devices.MdiController.DeviceXmlStore.MyWrite_GENERAL_MACRO(App.Devices.MdiController.RemoteDeviceManager, MyDataSet, CType(5, LandaVik.LorneNex.DatabaseTypeEnum), filename, bWritten)

        MyDataSet.Dispose()


    End Sub


    ''' <summary>
    ''' Builds the exchange file describing the whole Display tool and returns its path, or an empty
    ''' string when exporting is not requested or the workspace directory is missing. It writes the
    ''' Tools row for the main form, one DisplayPages row per visible page, and one row per loaded
    ''' window. Each window row goes to the calibration, docked or floating table, and the docked
    ''' and calibration rows reference a page through PageIndex.
    ''' </summary>
    Public Function ExportWorkspace() As String
        Dim bWritten As Boolean
        ' Without a pending export request nothing is written. ExportWorkspaceTo then finds no
        ' file at the empty path and copies nothing.
        If Not ExportRequested Then Return ""

        Dim basePath As String

        basePath = LandaVik.Folders.GetWorkspaceDirectory("")

        If Not Directory.Exists(basePath) Then
            Return ""
        Else
            Dim menframe As String
            ' The user .USR root, with any trailing backslash trimmed so the relative-path
            ' arithmetic below and the temporary layout paths line up.
            menframe = (LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & StreamCopy.AppUtilities.LastStatusText & ".USR").TrimEnd("\"c)

            Dim filename As String
            ' This is the same name GetExportFilePath returns, so RestoreExportedWorkspace reads
            ' what this function writes.
            filename = basePath + "\~Export_" + ToolName

            Dim MyDataSet As DataSet = New DataSet("Display_WorkSpace")

            ' Tools holds the main MDI form's geometry under ID "Display". LoadImportedWorkspace
            ' reads the first row with that ID.
            MyDataSet.Tables.Add("Tools")
            With MyDataSet.Tables("Tools")
                .Columns.Add("ID", GetType(String))
                .Columns.Add("OnLine", GetType(Boolean))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            ' One row per visible page, in tab order. The row position is what PageIndex in the
            ' content tables refers to.
            MyDataSet.Tables.Add("DisplayPages")
            With MyDataSet.Tables("DisplayPages")
                .Columns.Add("PageName", GetType(String))
                .Columns.Add("Current", GetType(Boolean))
                .Columns.Add("Layout", GetType(String))
                .Columns.Add("BarCount", GetType(String))

            End With

            ' Docked display windows, each tied to a page by PageIndex and, in fixed window mode,
            ' to a bar by BarIndex.
            MyDataSet.Tables.Add("DisplayContents")
            With MyDataSet.Tables("DisplayContents")
                .Columns.Add("PageIndex", GetType(Integer))
                .Columns.Add("BarIndex", GetType(Integer))
                .Columns.Add("DisplayRelativePath", GetType(String))
                .Columns.Add("DisplayName", GetType(String))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))

            End With
            ' Windows on the hidden tab. They have no page or bar columns because the import
            ' always reopens them on the hidden tab.
            MyDataSet.Tables.Add("DisplayFloatingContents")
            With MyDataSet.Tables("DisplayFloatingContents")
                .Columns.Add("DisplayRelativePath", GetType(String))
                .Columns.Add("DisplayName", GetType(String))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            ' Calibration windows use the same page and bar columns as DisplayContents but a
            ' separate name and path pair.
            MyDataSet.Tables.Add("DisplayCalibrationContents")
            With MyDataSet.Tables("DisplayCalibrationContents")
                .Columns.Add("PageIndex", GetType(Integer))
                .Columns.Add("BarIndex", GetType(Integer))
                .Columns.Add("DisplayCalibrationRelativePath", GetType(String))
                .Columns.Add("DisplayCalibrationName", GetType(String))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            With MyDataSet.Tables("Tools")
                .Rows.Clear()
                .Rows.Add()
                With .Rows(.Rows.Count - 1)

                    .Item("ID") = "Display"
                    ' The OnLine column takes IsTooltipShown. LoadImportedWorkspace reads only ID,
                    ' WindowState and the four edges from this row.
                    .Item("OnLine") = AppState.DisplayState.IsTooltipShown
                    .Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(App.Devices.MdiController.MdiForm.WindowState)

                    ' Edges of the MDI form itself. The import rebuilds Width as Right - Left and
                    ' Height as Bottom - Top.
                    .Item("Left") = App.Devices.MdiController.MdiForm.Left
                    .Item("Right") = App.Devices.MdiController.MdiForm.Right
                    .Item("Top") = App.Devices.MdiController.MdiForm.Top
                    .Item("Bottom") = App.Devices.MdiController.MdiForm.Bottom

                End With
            End With

            With MyDataSet.Tables("DisplayPages")
                .Rows.Clear()
                Dim pageIdx As Integer
                Dim pageRow As DataRow
                ' The hidden tab is skipped, so row positions count only visible tabs.
                ' GetExportedPageIndex removes hidden tabs from a window's tab index in the same
                ' way, which keeps PageIndex pointing at the right row.
                For pageIdx = 0 To App.Devices.MdiController.MdiForm.PagesTabStrip.Tabs.Count - 1
                    If App.Devices.MdiController.MdiForm.PagesTabStrip.Tabs(pageIdx).Name <> ZenmeRix.MainModule.GetHiddenTabName() Then
                        Dim page As SuperTabItem
                        page = App.Devices.MdiController.MdiForm.PagesTabStrip.Tabs(pageIdx)

                        .Rows.Add()
                        pageRow = .Rows(.Rows.Count - 1)
                        Dim pagename As String
                        pagename = page.Name
                        pageRow.Item("PageName") = page.Name
                        ' Exactly the page whose name equals the active page name is marked
                        ' Current. The import selects that page again after reopening the windows.
                        pageRow.Item("Current") = CalibrationOptions.ActiveTabTracker.GetActivePageName() = page.Name


                        ' Bar count and layout are captured only in fixed window mode. In floating
                        ' mode these columns stay DBNull; the import then logs a failed BarCount
                        ' conversion and applies layouts only in fixed mode.
                        If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then


                            Try
                                Dim ucc As MelriZa.UserControlTabContainer
                                ' Each page has its own tab container, looked up by page name, so
                                ' every page gets its own bar count and layout.
                                ucc = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(page.Name)
                                ucc.RenameBars()
                                pageRow.Item("BarCount") = ucc.GetUsedBarCount()

                                ' The temporary layout file goes into the user root and is named
                                ' with the raw tab index, which counts hidden tabs. That index is
                                ' only a file name: the layout itself is stored in the row for
                                ' this page.
                                ucc.CustomSaveLayout(menframe + "\" & "@S" & pageIdx)
                                Dim buffer() As Byte = System.IO.File.ReadAllBytes(menframe + "\" & "@S" & pageIdx)
                                LandaVik.FileModule.SafeKill(menframe + "\" & "@S" & pageIdx)
                                Dim data As String = Convert.ToBase64String(buffer)
                                pageRow.Item("Layout") = data
                            Catch ex As Exception
                                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                            End Try


                        End If

                    End If

                Next
            End With

            With MyDataSet.Tables("DisplayContents")
                .Rows.Clear()
            End With

            With MyDataSet.Tables("DisplayFloatingContents")
                .Rows.Clear()
            End With

            With MyDataSet.Tables("DisplayCalibrationContents")
                .Rows.Clear()
            End With


            Dim i As Integer
            ' Iterates every window slot; the checks below decide which slots produce rows.
            For i = 0 To UBound(AppState.DisplayState.FormStates)
                ' windowHasError takes the form's IsActive value when a form exists at index i.
                ' Rows are written only for loaded slots where it is False, including slots beyond
                ' the end of DisplayForms.
                Dim windowHasError As Boolean = False
                If Not AppState.DisplayState.DisplayForms Is Nothing Then
                    If AppState.DisplayState.DisplayForms.Count > i Then
                        windowHasError = AppState.DisplayState.DisplayForms(i).IsActive
                    End If
                End If

                If AppState.DisplayState.FormStates(i).Loaded And Not windowHasError Then

                    Select Case AppState.DisplayState.FormStates(i).Sottomodalita_comunicazione
                        Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                            With MyDataSet.Tables("DisplayCalibrationContents")
                                Try

                                    .Rows.Add()
                                    With .Rows(.Rows.Count - 1)
                                        ' PageIndex is the window's page position, found by its
                                        ' subtitle, counting only the pages written to
                                        ' DisplayPages. Import uses it as an index into
                                        ' the pages it recreates from DisplayPages.
                                        .Item("PageIndex") = GetExportedPageIndex(AppState.DisplayState.DisplayForms(i).Subtitle)

                                        ' BarIndex is filled only in fixed window mode and is
                                        ' otherwise left DBNull. The import reads BarIndex only in
                                        ' fixed mode.
                                        If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then

                                            Dim uccname As MelriZa.UserControlTabContainer
                                            ' The container is found through the window's
                                            ' Subtitle, which holds the name of the page it sits
                                            ' on.
                                            uccname = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(AppState.DisplayState.DisplayForms(i).Subtitle)

                                            .Item("barIndex") = uccname.GetBarIndexFromWindowIndex(i)
                                        End If

                                        Dim fullleWithoutArhive As String
                                        fullleWithoutArhive = AppState.DisplayState.DisplayForms(i).GetDocumentName()
                                        Dim display As String = ""
                                        Dim parts() As String = Split(fullleWithoutArhive, "\")
                                        If parts.Length > 1 Then
                                            display = parts(parts.Length - 1)
                                        Else
                                            display = fullleWithoutArhive
                                        End If
                                        ' As in SaveWorkspace, only the length of this suffix
                                        ' enters the calculation of pstart.
                                        Dim toSearch As String = display & ".CDB"

                                        Dim pstart As Integer
                                        pstart = Len(AppState.DisplayState.FormStates(i).Databasepath) - Len("\" & toSearch) - Len(menframe)
                                        If pstart > 0 Then
                                            .Item("DisplayCalibrationRelativePath") = Mid(AppState.DisplayState.FormStates(i).Databasepath, Len(menframe) + 1, pstart)
                                        Else
                                            .Item("DisplayCalibrationRelativePath") = ""
                                        End If

                                        .Item("DisplayCalibrationName") = display
                                        .Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(AppState.DisplayState.DisplayForms(i).GetWindowState())

                                        .Item("Left") = AppState.DisplayState.DisplayForms(i).ChildLeft()
                                        .Item("Top") = AppState.DisplayState.DisplayForms(i).ChildTop()
                                        .Item("Right") = AppState.DisplayState.DisplayForms(i).GetChildRight()
                                        .Item("Bottom") = AppState.DisplayState.DisplayForms(i).GetChildBottom()
                                    End With
                                Catch
                                    GallaNor.CommonModuleAC.SuperDebugPrint("catch")
                                End Try
                            End With

                        Case Else

                            ' Windows whose Subtitle is the hidden tab name go to
                            ' DisplayFloatingContents; all others are docked page windows.
                            If AppState.DisplayState.DisplayForms(i).Subtitle <> ZenmeRix.MainModule.GetHiddenTabName() Then

                                With MyDataSet.Tables("DisplayContents")
                                    Try

                                        .Rows.Add()
                                        With .Rows(.Rows.Count - 1)

                                            .Item("PageIndex") = GetExportedPageIndex(AppState.DisplayState.DisplayForms(i).Subtitle)

                                            If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then

                                                Dim uccname As MelriZa.UserControlTabContainer
                                                uccname = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(AppState.DisplayState.DisplayForms(i).Subtitle)

                                                .Item("barIndex") = uccname.GetBarIndexFromWindowIndex(i)
                                            End If

                                            Dim fullleWithoutArhive As String
                                            fullleWithoutArhive = AppState.DisplayState.DisplayForms(i).GetDocumentName()
                                            Dim display As String = ""
                                            Dim parts() As String = Split(fullleWithoutArhive, "\")
                                            If parts.Length > 1 Then
                                                display = parts(parts.Length - 1)
                                            Else
                                                display = fullleWithoutArhive
                                            End If
                                            Dim toSearch As String = display & ".WIN"

                                            Dim pstart As Integer
                                            pstart = Len(AppState.DisplayState.FormStates(i).Databasepath) - Len("\" & toSearch) - Len(menframe)
                                            If pstart > 0 Then
                                                .Item("DisplayRelativePath") = Mid(AppState.DisplayState.FormStates(i).Databasepath, Len(menframe) + 1, pstart)
                                            Else
                                                .Item("DisplayRelativePath") = ""
                                            End If

                                            .Item("DisplayName") = display
                                            .Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(AppState.DisplayState.DisplayForms(i).GetWindowState())

                                            .Item("Left") = AppState.DisplayState.DisplayForms(i).ChildLeft()
                                            .Item("Top") = AppState.DisplayState.DisplayForms(i).ChildTop()
                                            .Item("Right") = AppState.DisplayState.DisplayForms(i).GetChildRight()
                                            .Item("Bottom") = AppState.DisplayState.DisplayForms(i).GetChildBottom()

                                        End With
                                    Catch
                                        GallaNor.CommonModuleAC.SuperDebugPrint("catch")
                                    End Try
                                End With
                            Else

                                ' Floating rows keep only name, relative path, window state and
                                ' edges. On import each one is reopened outside the MDI area on
                                ' the hidden tab.
                                With MyDataSet.Tables("DisplayFloatingContents")
                                    Try

                                        .Rows.Add()
                                        With .Rows(.Rows.Count - 1)

                                            Dim fullleWithoutArhive As String
                                            fullleWithoutArhive = AppState.DisplayState.DisplayForms(i).GetDocumentName()
                                            Dim display As String = ""
                                            Dim parts() As String = Split(fullleWithoutArhive, "\")
                                            If parts.Length > 1 Then
                                                display = parts(parts.Length - 1)
                                            Else
                                                display = fullleWithoutArhive
                                            End If
                                            Dim toSearch As String = display & ".WIN"

                                            Dim pstart As Integer
                                            pstart = Len(AppState.DisplayState.FormStates(i).Databasepath) - Len("\" & toSearch) - Len(menframe)
                                            If pstart > 0 Then
                                                .Item("DisplayRelativePath") = Mid(AppState.DisplayState.FormStates(i).Databasepath, Len(menframe) + 1, pstart)
                                            Else
                                                .Item("DisplayRelativePath") = ""
                                            End If

                                            .Item("DisplayName") = display
                                            .Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(AppState.DisplayState.DisplayForms(i).GetWindowState())

                                            .Item("Left") = AppState.DisplayState.DisplayForms(i).ChildLeft()
                                            .Item("Top") = AppState.DisplayState.DisplayForms(i).ChildTop()
                                            .Item("Right") = AppState.DisplayState.DisplayForms(i).GetChildRight()
                                            .Item("Bottom") = AppState.DisplayState.DisplayForms(i).GetChildBottom()

                                        End With
                                    Catch
                                        GallaNor.CommonModuleAC.SuperDebugPrint("catch")
                                    End Try
                                End With

                            End If

                    End Select
                End If

            Next

            ' Written with the same DatabaseTypeEnum value that LoadImportedWorkspace passes to
            ' its read.
            App.Devices.MdiController.DeviceXmlStore.MyWrite_GENERAL_MACRO(App.Devices.MdiController.RemoteDeviceManager, MyDataSet, CType(5, LandaVik.LorneNex.DatabaseTypeEnum), filename, bWritten)

            MyDataSet.Dispose()


            ' The returned path lets ExportWorkspaceTo copy the fresh file without rebuilding the
            ' name.
            Return filename
        End If


    End Function


    ''' <summary>
    ''' Clears PollingActive and IsRemoteSessionOpen for the duration of the fixed-area restore,
    ''' then puts back the values they had before.
    ''' </summary>
    Public Sub RestoreWorkspaceQuietly()
        Dim cur As Boolean = ZenmeRix.MainModule.PollingActive
        ZenmeRix.MainModule.PollingActive = False
        Dim bfromUserPass As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
        App.Devices.MdiController.IsRemoteSessionOpen = False
        RestoreFixedAreaWorkspace()
        App.Devices.MdiController.IsRemoteSessionOpen = bfromUserPass

        ZenmeRix.MainModule.PollingActive = cur
    End Sub


    ''' <summary>
    ''' Reverses SaveWorkspace. It rebuilds the active container's bars from BarCount and reopens
    ''' the saved display and calibration windows into them. It then reapplies the saved docking
    ''' layout and splitter state, and finally makes the windows on the active page visible and
    ''' selected. The order matters: bars must exist before windows are opened into "Bar" names, and
    ''' the layout is loaded only after the windows are in place.
    ''' </summary>
    Private Sub RestoreFixedAreaWorkspace()
        ' Same gate as SaveWorkspace: nothing is restored unless IsTransferBusy is True.
        If Not App.Devices.MdiController.IsTransferBusy Then Return

        Dim tw As String = ""
        Dim filename As String
        filename = GetFixedAreaWorkspacePath(tw)
        ' A missing file, including the empty name returned when the folder could not be created,
        ' ends the restore here.
        If Not File.Exists(filename) Then Return


        ' Unlike in SaveWorkspace, menframe here is the MDI form, used for its fixed-screens
        ' splitter.
        Dim menframe As MelriZa.frmMDI = My.Forms.frmMDI

        Dim ucc As MelriZa.UserControlTabContainer = AppState.DisplayState.ActiveTabContainer


        Dim mydataset As New DataSet()
        Dim bb As Boolean = False
        Dim bFromFileSystem As Boolean = False
        Dim bSetDocumentPanelAsActive As Boolean = False
        ' All restoring happens only when the read reports success; the DataSet is still disposed
        ' afterwards either way.
        If App.Devices.MdiController.DeviceXmlStore.MyRead_GENERAL_MACRO(App.Devices.MdiController.RemoteDeviceManager, CType(5, LandaVik.LorneNex.DatabaseTypeEnum), App.Devices.MdiController.CurrentAlterDeviceMode, mydataset, filename, bb, bFromFileSystem, bSetDocumentPanelAsActive) Then
            Try
                Dim previousPage As String = ""


                ' The flag stays True until all windows are reopened and is set back to False
                ' before the layout is loaded.
                IsRestoringWorkspace = True

                If mydataset.Tables.Contains("FixedPage") Then
                    ' A FixedPage table is honoured only with exactly one row, matching the single
                    ' row SaveWorkspace writes.
                    If mydataset.Tables("FixedPage").Rows.Count = 1 Then
                        With mydataset.Tables("FixedPage")
                            Dim row As DataRow
                            row = .Rows(0)

                            If mydataset.Tables("FixedPage").Columns.Contains("BarCount") Then
                                Try
                                    Dim BarCount As Integer
                                    ' BarCount is stored as text and converted by assignment. All
                                    ' existing dock bars are removed and exactly BarCount new ones
                                    ' are created. If the conversion fails, the bars are left as
                                    ' they were and the error is logged.
                                    BarCount = row("BarCount")
                                    ucc.EliminoTutteLeDockBar()
                                    ucc.CreateNBars(BarCount)

                                Catch ex As Exception
                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            End If

                        End With
                    End If
                End If
                ' The page layout is refreshed after the bars change, before any window is opened
                ' into them.
                ZenmeRix.MainModule.RefreshPageLayout()


                ' Root of the user .USR folder. Stored relative paths are appended to it.
                Dim pathBuff As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER" & "\" & StreamCopy.AppUtilities.LastStatusText & ".USR"
                If pathBuff.EndsWith("\") Then
                    pathBuff = pathBuff.TrimEnd("\"c)
                End If

                If mydataset.Tables.Contains("DisplayContents") Then
                    If mydataset.Tables("DisplayContents").Rows.Count > 0 Then
                        With mydataset.Tables("DisplayContents")
                            Dim row As DataRow

                            For Each row In .Rows
                                Try
                                Dim barIndex As String = ""

                                ' A stored bar index n selects the bar named "Bar" & (n + 1), so 2
                                ' becomes "Bar3". When the column is missing or the value does not
                                ' convert (for example DBNull), the active container's first
                                ' document bar is used instead.
                                If .Columns.Contains("BarIndex") Then
                                    Try
                                        barIndex = "Bar" & (CType(row.Item("BarIndex"), Integer) + 1).ToString
                                    Catch ex As Exception
                                        barIndex = ucc.GetFirstDocumentBar.Name
                                    End Try

                                Else
                                    barIndex = ucc.GetFirstDocumentBar.Name
                                End If

                                Dim diplayname As String = CType(row.Item("DisplayName"), String)

                                Dim displayObjectPath As String = ""

                                If .Columns.Contains("DisplayRelativePath") Then
                                    displayObjectPath = CType(row.Item("DisplayRelativePath"), String)
                                End If

                                ' Rebuilds root + relative path + "\name.WIN\name.WDB". For
                                ' example, relative path "\Group\Sub1" and name "Pump" give
                                ' root\Group\Sub1\Pump.WIN\Pump.WDB.
                                Dim filedb As String = pathBuff & displayObjectPath & "\" & diplayname & ".WIN\" & diplayname & ".WDB"
                                ' The built path goes through GetLastVersionDb before the
                                ' existence check, so the check applies to the path it returns.
                                filedb = GetLastVersionDb(filedb, App.Devices.MdiController.ManageDisplayInXml)

                                If File.Exists(filedb) Then

                                    Dim containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE = MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS

                                    ' Server checks are blocked only around the open call and
                                    ' unblocked right after it returns.
                                    BitSequenceConversion.BitSequenceHelper.BlockServerChecks = True
                                    BitSequenceConversion.BitSequenceHelper.ConnectionMode = 0

                                    ' An empty page name is passed: fixed-area windows are placed
                                    ' by bar name only. A negative return value means no window
                                    ' was opened, and nothing more is set.
                                    Dim rv As Integer = ControlConfiguration.CalibrationWindowLoader.OpenDatabaseWindow(filedb, True, containerType, "", barIndex, True)
                                    BitSequenceConversion.BitSequenceHelper.BlockServerChecks = False

                                    If rv >= 0 Then
                                        ' Restores the state and position. Width and height are
                                        ' derived from the saved edges; for example, Left 10 and
                                        ' Right 410 give a width of 400.
                                        AppState.DisplayState.DisplayForms(rv).SetWindowState(GallaNor.ProcessAndWindowModule.NumeroInWindowState(row.Item("WindowState")))
                                        AppState.DisplayState.DisplayForms(rv).ChildLeft = row.Item("Left")
                                        AppState.DisplayState.DisplayForms(rv).ChildTop = row.Item("Top")
                                        AppState.DisplayState.DisplayForms(rv).ChildWidth = CInt(row.Item("Right")) - CInt(row.Item("Left"))
                                        AppState.DisplayState.DisplayForms(rv).ChildHeight = CInt(row.Item("Bottom")) - CInt(row.Item("Top"))
                                        ' The Subtitle is cleared and DataModified is reset, so
                                        ' the reopened window starts with no page name and no
                                        ' pending changes.
                                        AppState.DisplayState.DisplayForms(rv).Subtitle = ""
                                        AppState.DisplayState.DisplayForms(rv).DataModified = False
                                    End If
                                Else

                                    ' When the database is missing, the user is shown the dataset
                                    ' message with the expected path as its only parameter, and
                                    ' the loop continues.
                                    Dim Parametri(0) As String
                                    Parametri(0) = filedb
                                    Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 190, Parametri)

                                End If

                                Catch ex As Exception
                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            Next


                        End With
                    End If
                End If


                ' Same procedure for calibration windows, but the path is built with a .CWD folder
                ' and a .CDB file and the window is opened through OpenCalibrationWindow.
                If mydataset.Tables.Contains("DisplayCalibrationContents") Then
                    If mydataset.Tables("DisplayCalibrationContents").Rows.Count > 0 Then
                        With mydataset.Tables("DisplayCalibrationContents")
                            Dim row As DataRow

                            For Each row In .Rows
                                Try
                                Dim barIndex As String = ""

                                If .Columns.Contains("BarIndex") Then
                                    Try
                                        barIndex = "Bar" & (CType(row.Item("BarIndex"), Integer) + 1).ToString
                                    Catch ex As Exception
                                        barIndex = ucc.GetFirstDocumentBar.Name
                                    End Try

                                Else
                                    barIndex = ucc.GetFirstDocumentBar.Name
                                End If

                                Dim diplayname As String = CType(row.Item("DisplayCalibrationName"), String)

                                Dim displayObjectPath As String = ""

                                If .Columns.Contains("DisplayCalibrationRelativePath") Then
                                    displayObjectPath = CType(row.Item("DisplayCalibrationRelativePath"), String)
                                End If

                                ' For example, name "Cal1" with an empty relative path gives
                                ' root\Cal1.CWD\Cal1.CDB.
                                Dim filedb As String = pathBuff & displayObjectPath & "\" & diplayname & ".CWD\" & diplayname & ".CDB"
                                filedb = GetLastVersionDb(filedb, App.Devices.MdiController.ManageDisplayInXml)

                                If File.Exists(filedb) Then
                                    Dim containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE = MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS

                                    BitSequenceConversion.BitSequenceHelper.BlockServerChecks = True
                                    BitSequenceConversion.BitSequenceHelper.ConnectionMode = 0
                                    Dim rv As Integer = ControlConfiguration.CalibrationWindowLoader.OpenCalibrationWindow(filedb, True, containerType, "", barIndex, True)
                                    BitSequenceConversion.BitSequenceHelper.BlockServerChecks = False

                                    If rv >= 0 Then

                                        AppState.DisplayState.DisplayForms(rv).SetWindowState(GallaNor.ProcessAndWindowModule.NumeroInWindowState(row.Item("WindowState")))
                                        AppState.DisplayState.DisplayForms(rv).ChildLeft = row.Item("Left")
                                        AppState.DisplayState.DisplayForms(rv).ChildTop = row.Item("Top")
                                        AppState.DisplayState.DisplayForms(rv).ChildWidth = CInt(row.Item("Right")) - CInt(row.Item("Left"))
                                        AppState.DisplayState.DisplayForms(rv).ChildHeight = CInt(row.Item("Bottom")) - CInt(row.Item("Top"))
                                        AppState.DisplayState.DisplayForms(rv).Subtitle = ""
                                        AppState.DisplayState.DisplayForms(rv).DataModified = False
                                    End If
                                Else

                                    Dim Parametri(0) As String
                                    Parametri(0) = filedb
                                    Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 190, Parametri)

                                End If

                                Catch ex As Exception
                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            Next


                        End With
                    End If
                End If


                ' Windows are all reopened at this point; what follows only restores the layout
                ' and the splitter.
                IsRestoringWorkspace = False

                If mydataset.Tables.Contains("FixedPage") Then
                    If mydataset.Tables("FixedPage").Rows.Count = 1 Then
                        With mydataset.Tables("FixedPage")
                            Dim i As Integer
                            For i = 0 To .Rows.Count - 1
                                Dim myrow As DataRow
                                myrow = .Rows(i)

                                ' The splitter is expanded before the layout is loaded, matching
                                ' the expanded state in which SaveWorkspace captured it.
                                If (menframe.FixedScreensExpandableSplitter.Expanded <> True) Then
                                    menframe.FixedScreensExpandableSplitter.Expanded = True

                                End If
                                If .Columns.Contains("Height") Then
                                    ' Height is applied while the splitter is expanded, as it was
                                    ' read during the save.
                                    menframe.FixedScreensExpandableSplitter.SplitPosition = myrow.Item("Height")
                                End If

                                If .Columns.Contains("Layout") Then
                                    Try
                                        Dim data As String = CType(myrow.Item("Layout"), String)
                                        ' The base64 layout is decoded into the temporary file
                                        ' tw\@L0 and loaded from there. If loading fails,
                                        ' DockSite9 is recalculated and refreshed so the docking
                                        ' area is laid out again. The temporary file is deleted in
                                        ' either case.
                                        Dim buffer() As Byte = Convert.FromBase64String(CType(myrow.Item("Layout"), String))
                                        System.IO.File.WriteAllBytes(tw & "\" & "@L" & i, buffer)

                                        Try

                                            ucc.CustomLoadLayout(tw & "\" & "@L" & i)
                                        Catch ex As Exception
                                            ucc.DockSite9.RecalcLayout()

                                            ucc.DockSite9.Refresh()

                                            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                        End Try
                                        LandaVik.FileModule.SafeKill(tw & "\" & "@L" & i)
                                    Catch ex As Exception
                                        GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                    End Try

                                End If

                                menframe.FixedScreensExpandableSplitter.Refresh()
                                If .Columns.Contains("Open") Then
                                    ' The saved Open state is applied last, so a splitter that was
                                    ' collapsed at save time is collapsed again after its layout
                                    ' is loaded.
                                    menframe.FixedScreensExpandableSplitter.Expanded = myrow.Item("Open")
                                    menframe.FixedScreensExpandableSplitter.Refresh()

                                End If

                            Next

                        End With
                    End If
                End If


            Catch
                ' Any error not caught by the inner handlers stops the rest of the restore and is
                ' logged as "catch".
                GallaNor.CommonModuleAC.SuperDebugPrint("catch")
            End Try
        End If
        ' The DataSet is disposed whether or not the read succeeded.
        mydataset.Dispose()

        ' The page tabs are refreshed before the visibility pass below, which compares each
        ' window's Subtitle to the active page name.
        CalibrationOptions.ActiveTabTracker.RefreshTabs()
        CalibrationOptions.ActiveTabTracker.UpdateTabs(False)

        Dim ii As Short
        ' Final pass over all loaded, active windows. Windows on the active page have their bar
        ' shown if it is hidden and are made visible and selected; all other windows are only made
        ' visible.
        For ii = 0 To UBound(AppState.DisplayState.FormStates)

            If AppState.DisplayState.FormStates(ii).Loaded Then

                If AppState.DisplayState.DisplayForms(ii).IsActive Then
                    If AppState.DisplayState.DisplayForms(ii).Subtitle _
                        = CalibrationOptions.ActiveTabTracker.GetActivePageName() Then


                        ' The bar is taken from ucc, the container captured at the start of the
                        ' restore.
                        Dim b As Bar = ucc.GetBarFromWindowIndex(ii)

                        If Not b.Visible Then
                            b.Visible = True
                            b.RecalcLayout()
                            b.Refresh()
                            AppState.DisplayState.DisplayForms(ii).SetVisible(True)
                            AppState.DisplayState.DisplayForms(ii).SetSelected(True)
                        Else
                            AppState.DisplayState.DisplayForms(ii).SetVisible(True)
                            AppState.DisplayState.DisplayForms(ii).SetSelected(True)
                        End If


                    Else

                        AppState.DisplayState.DisplayForms(ii).SetVisible(True)

                    End If

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same wrapper as RestoreWorkspaceQuietly around LoadImportedWorkspace. After the flags are
    ''' restored it also starts UptimeStopwatch.
    ''' </summary>
    Public Sub LoadWorkspaceAndStart()
        Dim cur As Boolean = ZenmeRix.MainModule.PollingActive
        ZenmeRix.MainModule.PollingActive = False
        Dim bfromUserPass As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
        App.Devices.MdiController.IsRemoteSessionOpen = False
        LoadImportedWorkspace()
        App.Devices.MdiController.IsRemoteSessionOpen = bfromUserPass
        ZenmeRix.MainModule.PollingActive = cur
        App.Devices.MdiController.UptimeStopwatch.Start()
    End Sub
    ''' <summary>
    ''' Reverses ExportWorkspace from the import file. Steps in order: apply the optional Main
    ''' docking mode; size the main form from Tools; rebuild the page tabs and their bars from
    ''' DisplayPages; reopen docked, floating and calibration windows onto those pages; select the
    ''' saved current page; in fixed mode reload each page's layout. Finally, windows on the active
    ''' page or the hidden tab are made visible.
    ''' </summary>
    Private Sub LoadImportedWorkspace()

        Dim basePath As String

        basePath = LandaVik.Folders.GetWorkspaceDirectory("")

        ' Without the workspace directory there is no import file, so nothing is done.
        If Not Directory.Exists(basePath) Then
            Return

        End If

        Dim filename As String
        filename = GetImportFilePath()
        If Not File.Exists(filename) Then
            Return
        End If

        ' The MDI form is the target of the geometry stored in the Tools row.
        Dim menframe As MelriZa.frmMDI = My.Forms.frmMDI


        Dim mydataset As New DataSet()

        Dim bb As Boolean = False
        Dim bFromFileSystem As Boolean = False
        Dim bSetDocumentPanelAsActive As Boolean = False

        If App.Devices.MdiController.DeviceXmlStore.MyRead_GENERAL_MACRO(App.Devices.MdiController.RemoteDeviceManager, CType(5, LandaVik.LorneNex.DatabaseTypeEnum), App.Devices.MdiController.CurrentAlterDeviceMode, mydataset, filename, bb, bFromFileSystem, bSetDocumentPanelAsActive) Then
            Try

                ' An optional Main table chooses the window mode. DockedWindows True stores the
                ' "DockedTabs" setting as "1" and switches to fixed window mode; False stores "0"
                ' and switches to floating mode. Everything below that tests the mode then follows
                ' this choice.
                If mydataset.Tables.Contains("Main") Then
                    If mydataset.Tables("Main").Rows.Count > 0 Then

                        With mydataset.Tables("Main")
                            Dim row As DataRow
                            row = .Rows(0)

                            If .Columns.Contains("DockedWindows") Then
                                If CType(row.Item("DockedWindows"), Boolean) Then
                                    App.Devices.MdiController.DeviceXmlStore.Salva_Settaggi(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "DockedTabs", "Enabled", "1", False, False)
                                    AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE
                                Else
                                    App.Devices.MdiController.DeviceXmlStore.Salva_Settaggi(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "DockedTabs", "Enabled", "0", False, False)
                                    AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FLOATING_WINDOW_MODE
                                End If
                            End If

                        End With

                    End If

                End If
                If mydataset.Tables.Contains("Tools") Then
                    If mydataset.Tables("Tools").Rows.Count > 0 Then
                        With mydataset.Tables("Tools")
                            Dim row As DataRow
                            For Each row In .Rows


                                ' Only a row with ID "Display" is applied, and Exit For stops at
                                ' the first such row.
                                Select Case CType(row.Item("ID"), String)
                                    Case "Display"

                                        Dim state As FormWindowState
                                        state = GallaNor.ProcessAndWindowModule.NumeroInWindowState(row.Item("WindowState"))
                                        menframe.WindowState = state
                                        menframe.Left = row.Item("Left")
                                        ' Width and height are derived from the stored edges, as
                                        ' on export: Right - Left and Bottom - Top.
                                        menframe.Width = CInt(row.Item("Right")) - CInt(row.Item("Left"))
                                        menframe.Top = row.Item("Top")
                                        menframe.Height = CInt(row.Item("Bottom")) - CInt(row.Item("Top"))
                                        Exit For
                                End Select

                            Next

                        End With
                    End If

                End If
                Dim selectedPage As String = ""
                ' Raised while pages and windows are rebuilt and set back to False before the
                ' current page is selected and layouts are loaded.
                IsRestoringWorkspace = True

                ' The page tab strip is hidden while its tabs are replaced.
                ZenmeRix.MainModule.PageTabStrip.Visible = False
                If mydataset.Tables.Contains("DisplayPages") Then
                    If mydataset.Tables("DisplayPages").Rows.Count > 0 Then
                        ' Existing tabs are cleared only when the file has at least one page row.
                        ' Otherwise the current pages stay and PageIndex refers to them.
                        ZenmeRix.MainModule.PageTabStrip.Tabs.Clear()
                        With mydataset.Tables("DisplayPages")
                            Dim i As Integer
                            For i = 0 To .Rows.Count - 1
                                Dim myrow As DataRow
                                myrow = .Rows(i)

                                ' One tab per saved page, in row order, so a tab's position equals
                                ' the PageIndex written by ExportWorkspace. Name and text are both
                                ' the page name, and fonts are sized by the display scale factor.
                                Dim newTab As New SuperTabItem()
                                newTab.Name = CType(myrow.Item("PageName"), String)
                                newTab.Text = CType(myrow.Item("PageName"), String)
                                newTab.TabFont = New System.Drawing.Font(App.Devices.MdiController.MdiForm.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor))
                                newTab.SelectedTabFont = New System.Drawing.Font(App.Devices.MdiController.MdiForm.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor))
                                newTab.PredefinedColor = CType(1, eTabItemColor)
                                newTab.Visible = True
                                Dim pageTabItem As SuperTabItem = newTab
                                AddHandler pageTabItem.DoubleClick, AddressOf ZenmeRix.MainModule.OnTabDoubleClick
                                ZenmeRix.MainModule.PageTabStrip.Tabs.Add(pageTabItem)
                                ' The page container is added under the tab name before
                                ' FindTabByPageKey looks up that same name below.
                                App.Devices.MdiController.AddPageContainer(pageTabItem.Name)

                                ' The page marked Current is selected now and remembered in
                                ' selectedPage for the explicit selection after the windows are
                                ' loaded.
                                If CType(myrow.Item("Current"), Boolean) Then
                                    selectedPage = pageTabItem.Name

                                    ZenmeRix.MainModule.PageTabStrip.SelectedTab = pageTabItem
                                End If

                                Dim ucc As MelriZa.UserControlTabContainer
                                ucc = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(pageTabItem.Name)

                                If .Columns.Contains("BarCount") Then
                                    Try
                                        Dim BarCount As Integer
                                        ' Bars are rebuilt per page before windows are opened into
                                        ' them. A DBNull BarCount, as written in floating mode,
                                        ' fails conversion and is only logged.
                                        BarCount = myrow.Item("BarCount")
                                        ucc.EliminoTutteLeDockBar()
                                        ucc.CreateNBars(BarCount)

                                    Catch ex As Exception
                                        GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                    End Try

                                End If

                            Next

                        End With
                    End If
                End If

                ZenmeRix.MainModule.RefreshPageLayout()

                ' Close buttons on the tabs are shown only when more than one tab is visible.
                ZenmeRix.MainModule.PageTabStrip.CloseButtonOnTabsVisible = ZenmeRix.MainModule.CountVisibleTabs() > 1
                ZenmeRix.MainModule.PageTabStrip.RecalcLayout()
                ZenmeRix.MainModule.PageTabStrip.Refresh()




                ' User .USR root. Any trailing backslash is dropped so that appending a relative
                ' path that starts with "\" does not double the separator.
                Dim pathBuff As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER" & "\" & StreamCopy.AppUtilities.LastStatusText & ".USR"
                If Right(pathBuff, 1) = "\" Then
                    pathBuff = pathBuff.Remove(pathBuff.Length - 1)
                End If


                If mydataset.Tables.Contains("DisplayContents") Then
                    If mydataset.Tables("DisplayContents").Rows.Count > 0 Then
                        With mydataset.Tables("DisplayContents")
                            Dim row As DataRow
                            ' When the rows carry a PageName column, an empty PageIndex column is
                            ' added, so every such row reads DBNull below and lands on page 0.
                            If .Columns.Contains("PageName") Then
                                .Columns.Add("PageIndex", GetType(Integer))
                            End If

                            For Each row In .Rows
                                Try

                                Dim pageIndex As Integer
                                ' A missing page index means the first tab. Any other value
                                ' indexes the tabs rebuilt above.
                                If IsDBNull(row.Item("PageIndex")) Then
                                    pageIndex = 0
                                Else
                                    pageIndex = CType(row.Item("PageIndex"), Integer)
                                End If

                                Dim barIndex As String = ""
                                ' Bar names are resolved only in fixed window mode; in floating
                                ' mode barIndex stays empty.
                                If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then

                                    If .Columns.Contains("BarIndex") Then
                                        Try
                                            ' A stored BarIndex n becomes "Bar" & (n + 1). When it
                                            ' is DBNull or missing, the first document bar of the
                                            ' container for the tab at pageIndex is used.
                                            barIndex = "Bar" & (CType(row.Item("BarIndex"), Integer) + 1).ToString
                                        Catch ex As Exception
                                            Dim uccname As MelriZa.UserControlTabContainer
                                            uccname = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name)

                                            barIndex = uccname.GetFirstDocumentBar.Name
                                        End Try
                                    Else
                                        Dim uccname As MelriZa.UserControlTabContainer
                                        uccname = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name)

                                        barIndex = uccname.GetFirstDocumentBar.Name
                                    End If

                                End If


                                Dim diplayname As String = CType(row.Item("DisplayName"), String)

                                Dim displayrelativepath As String = ""

                                If .Columns.Contains("DisplayRelativePath") Then
                                    displayrelativepath = CType(row.Item("DisplayRelativePath"), String)
                                End If

                                Dim ws As Short = CType(row.Item("WindowState"), Short)
                                Dim left As Integer = CType(row.Item("Left"), Integer)
                                Dim top As Integer = CType(row.Item("Top"), Integer)
                                Dim right As Integer = CType(row.Item("Right"), Integer)
                                Dim bottom As Integer = CType(row.Item("Bottom"), Integer)


                                ' Opening, placement and the missing-file message are handled per
                                ' window in OpenDisplayWindow.
                                OpenDisplayWindow(left, top, right, bottom, ws, pageIndex, barIndex, pathBuff, displayrelativepath, diplayname)

                                Catch ex As Exception
                                    ' A failure for one row, such as a pageIndex outside the
                                    ' rebuilt tabs, is logged, and the next row is processed.
                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            Next


                        End With
                    End If
                End If

                If mydataset.Tables.Contains("DisplayFloatingContents") Then
                    If mydataset.Tables("DisplayFloatingContents").Rows.Count > 0 Then
                        ' The hidden tab is created, invisible, only if it is not already in the
                        ' strip. Because it is appended after the docked windows are loaded,
                        ' PageIndex values above count only the rebuilt visible pages.
                        If Not ZenmeRix.MainModule.PageTabStrip.Tabs.Contains(ZenmeRix.MainModule.GetHiddenTabName()) Then
                            Dim page As New SuperTabItem()
                            page.Name = ZenmeRix.MainModule.GetHiddenTabName()
                            page.Text = ZenmeRix.MainModule.GetHiddenTabName()
                            page.TabFont = New System.Drawing.Font(App.Devices.MdiController.MdiForm.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor))
                            page.SelectedTabFont = New System.Drawing.Font(App.Devices.MdiController.MdiForm.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor))
                            page.PredefinedColor = CType(1, eTabItemColor)
                            page.Visible = False
                            AddHandler page.DoubleClick, AddressOf ZenmeRix.MainModule.OnTabDoubleClick
                            ZenmeRix.MainModule.PageTabStrip.Tabs.Add(page)
                            App.Devices.MdiController.AddPageContainer(page.Name)

                        End If
                        With mydataset.Tables("DisplayFloatingContents")
                            Dim row As DataRow

                            For Each row In .Rows
                                Try

                                Dim diplayname As String = CType(row.Item("DisplayName"), String)

                                Dim displayrelativepath As String = ""

                                If .Columns.Contains("DisplayRelativePath") Then
                                    displayrelativepath = CType(row.Item("DisplayRelativePath"), String)
                                End If

                                Dim ws As Short = CType(row.Item("WindowState"), Short)
                                Dim left As Integer = CType(row.Item("Left"), Integer)
                                Dim top As Integer = CType(row.Item("Top"), Integer)
                                Dim right As Integer = CType(row.Item("Right"), Integer)
                                Dim bottom As Integer = CType(row.Item("Bottom"), Integer)


                                ' Floating windows get an empty page name;
                                ' OpenFloatingDisplayWindow places them on the hidden tab itself.
                                OpenFloatingDisplayWindow(left, top, right, bottom, ws, "", pathBuff, displayrelativepath, diplayname)

                                Catch ex As Exception
                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            Next


                        End With
                    End If
                End If


                ' Calibration windows follow the same PageIndex and BarIndex rules as
                ' DisplayContents.
                If mydataset.Tables.Contains("DisplayCalibrationContents") Then
                    If mydataset.Tables("DisplayCalibrationContents").Rows.Count > 0 Then
                        With mydataset.Tables("DisplayCalibrationContents")
                            Dim row As DataRow
                            If .Columns.Contains("PageName") Then
                                .Columns.Add("PageIndex", GetType(Integer))
                            End If

                            For Each row In .Rows
                                Try

                                Dim pageIndex As Integer
                                If IsDBNull(row.Item("PageIndex")) Then
                                    pageIndex = 0
                                Else
                                    pageIndex = CType(row.Item("PageIndex"), Integer)
                                End If

                                Dim barIndex As String = ""

                                If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then

                                    If .Columns.Contains("BarIndex") Then
                                        Try
                                            barIndex = "Bar" & (CType(row.Item("BarIndex"), Integer) + 1).ToString
                                        Catch ex As Exception
                                            Dim uccname As MelriZa.UserControlTabContainer
                                            uccname = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name)

                                            barIndex = uccname.GetFirstDocumentBar.Name
                                        End Try

                                    Else
                                        Dim uccname As MelriZa.UserControlTabContainer
                                        uccname = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name)

                                        barIndex = uccname.GetFirstDocumentBar.Name
                                    End If


                                End If

                                Dim diplayname As String = CType(row.Item("DisplayCalibrationName"), String)

                                Dim displayrelativepath As String = ""

                                If .Columns.Contains("DisplayCalibrationRelativePath") Then
                                    displayrelativepath = CType(row.Item("DisplayCalibrationRelativePath"), String)
                                End If

                                Dim ws As Short = CType(row.Item("WindowState"), Short)
                                Dim left As Integer = CType(row.Item("Left"), Integer)
                                Dim top As Integer = CType(row.Item("Top"), Integer)
                                Dim right As Integer = CType(row.Item("Right"), Integer)
                                Dim bottom As Integer = CType(row.Item("Bottom"), Integer)


                                ' Unlike docked windows, calibration windows on the hidden tab
                                ' open outside the MDI area; OpenCalibrationDisplayWindow decides
                                ' this from the tab at pageIndex.
                                OpenCalibrationDisplayWindow(left, top, right, bottom, ws, pageIndex, barIndex, pathBuff, displayrelativepath, diplayname)

                                Catch ex As Exception
                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            Next


                        End With
                    End If
                End If


                ' All windows are open; from here on only selection, layouts and visibility
                ' change.
                IsRestoringWorkspace = False

                Try
                    ' Selects the saved current page by its name. If the lookup or the assignment
                    ' throws, for instance when no row was marked Current, the error is only
                    ' logged.
                    ZenmeRix.MainModule.PageTabStrip.SelectedTab = ZenmeRix.MainModule.PageTabStrip.Tabs(ControlConfiguration.CalibrationWindowLoader.FindTabIndexByName(selectedPage))

                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try

                ' Layouts are loaded only in fixed window mode and only after the windows are
                ' reopened. Row i of DisplayPages is paired with the container found by its page
                ' name.
                If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then
                    If mydataset.Tables.Contains("DisplayPages") Then
                        If mydataset.Tables("DisplayPages").Rows.Count > 0 Then
                            With mydataset.Tables("DisplayPages")
                                Dim i As Integer
                                For i = 0 To .Rows.Count - 1
                                    Dim myrow As DataRow
                                    myrow = .Rows(i)
                                    Dim pageName As String = CType(myrow.Item("PageName"), String)
                                    Dim ucc As MelriZa.UserControlTabContainer
                                    ucc = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(pageName)


                                    If .Columns.Contains("Layout") Then
                                        Try
                                            Dim data As String = CType(myrow.Item("Layout"), String)
                                            ' Each page's base64 layout is decoded into
                                            ' basePath\@L i, loaded, and deleted. If loading
                                            ' fails, DockSite9 is recalculated and refreshed
                                            ' instead.
                                            Dim buffer() As Byte = Convert.FromBase64String(CType(myrow.Item("Layout"), String))
                                            System.IO.File.WriteAllBytes(basePath + "\" & "@L" & i, buffer)
                                            Try

                                                ucc.CustomLoadLayout(basePath + "\" & "@L" & i)
                                            Catch ex As Exception
                                                ucc.DockSite9.RecalcLayout()

                                                ucc.DockSite9.Refresh()

                                                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                            End Try
                                            LandaVik.FileModule.SafeKill(basePath + "\" & "@L" & i)
                                        Catch ex As Exception
                                            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                        End Try

                                    End If

                                Next
                            End With
                        End If

                    End If
                End If


            Catch ex As Exception
                ' An error outside the per-row handlers skips the remaining import steps and is
                ' logged together with its message.
                GallaNor.CommonModuleAC.SuperDebugPrint("catch " & ex.Message)
            End Try
        End If

        mydataset.Dispose()

        ' Tabs are refreshed so GetActivePageName below reflects the page selected above.
        CalibrationOptions.ActiveTabTracker.RefreshTabs()
        CalibrationOptions.ActiveTabTracker.UpdateTabs(False)

        Dim ii As Short
        ' Visibility pass for every loaded window that is on the active page or on the hidden tab;
        ' windows on other pages are left alone. The guards skip slots with no entry in
        ' DisplayForms.
        For ii = 0 To UBound(AppState.DisplayState.FormStates)
            If AppState.DisplayState.FormStates(ii).Loaded Then
                If Not AppState.DisplayState.DisplayForms Is Nothing Then
                    If AppState.DisplayState.DisplayForms.Length > ii Then
                        If AppState.DisplayState.DisplayForms(ii).Subtitle _
                    = CalibrationOptions.ActiveTabTracker.GetActivePageName() Or AppState.DisplayState.DisplayForms(ii).Subtitle _
                    = ZenmeRix.MainModule.GetHiddenTabName() Then
                            ' In fixed mode the window's bar is looked up in the active page's
                            ' container and shown if hidden, then the window is made visible and
                            ' selected. In floating mode the window is only made visible.
                            If AppState.DisplayState.RefreshCounter = MelriZa.WINDOW_MODE.FIXED_WINDOW_MODE Then
                                Dim ucc As MelriZa.UserControlTabContainer
                                ucc = ControlConfiguration.CalibrationWindowLoader.FindTabByPageKey(CalibrationOptions.ActiveTabTracker.GetActivePageName())

                                Dim b As Bar = ucc.GetBarFromWindowIndex(ii)

                                If Not b.Visible Then
                                    b.Visible = True
                                    b.RecalcLayout()
                                    b.Refresh()
                                    AppState.DisplayState.DisplayForms(ii).SetVisible(True)
                                    AppState.DisplayState.DisplayForms(ii).SetSelected(True)
                                Else
                                    AppState.DisplayState.DisplayForms(ii).SetVisible(True)
                                    AppState.DisplayState.DisplayForms(ii).SetSelected(True)
                                End If
                            Else
                                AppState.DisplayState.DisplayForms(ii).SetVisible(True)
                            End If
                        End If
                    End If
                End If
            End If
        Next


    End Sub
    ''' <summary>
    ''' Opens one docked display window from its saved name and relative path on the tab at
    ''' pageIndex and bar barIndex. It then applies the saved state and edges, and tags the window
    ''' with the page name as its Subtitle.
    ''' </summary>
    Private Sub OpenDisplayWindow(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal ws As Short, ByVal pageIndex As Integer, ByVal barIndex As String, ByVal displaypath As String, ByVal displayrelativepath As String, ByVal displayname As String)

        Dim inthisMdi As Boolean = True
        ' Path layout: root + relative path + "\name.WIN\name.WDB". For example, root + "\A" +
        ' "\Pump.WIN\Pump.WDB".
        Dim filedb As String = displaypath & displayrelativepath & "\" & displayname & ".WIN\" & displayname & ".WDB"

        filedb = GetLastVersionDb(filedb, App.Devices.MdiController.ManageDisplayInXml)

        If File.Exists(filedb) Then
            Dim containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE = MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS

            BitSequenceConversion.BitSequenceHelper.BlockServerChecks = True
            BitSequenceConversion.BitSequenceHelper.ConnectionMode = 0
            ' pageIndex indexes the current tab strip; an index past its end throws, and the
            ' caller's per-row handler logs it. Server checks are blocked only for the duration of
            ' this call.
            Dim rv As Integer = ControlConfiguration.CalibrationWindowLoader.OpenDatabaseWindow(filedb, inthisMdi, containerType, ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name, barIndex, True)
            BitSequenceConversion.BitSequenceHelper.BlockServerChecks = False
            If rv >= 0 Then

                AppState.DisplayState.DisplayForms(rv).SetWindowState(GallaNor.ProcessAndWindowModule.NumeroInWindowState(ws))
                AppState.DisplayState.DisplayForms(rv).ChildLeft = left
                AppState.DisplayState.DisplayForms(rv).ChildTop = top
                AppState.DisplayState.DisplayForms(rv).ChildWidth = right - left
                AppState.DisplayState.DisplayForms(rv).ChildHeight = bottom - top
                ' The Subtitle records the page name; ExportWorkspace and the visibility passes
                ' later rely on it to find the window's page.
                AppState.DisplayState.DisplayForms(rv).Subtitle = ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name
                ' The modified flag is copied from the window's state entry at the same index
                ' instead of being reset.
                AppState.DisplayState.DisplayForms(rv).DataModified = AppState.DisplayState.FormStates(rv).StatoDatiModificati

            End If
        Else

            ' For a missing database, the dataset message is shown with the expected path as its
            ' parameter.
            Dim Parametri(0) As String
            Parametri(0) = filedb
            Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 190, Parametri)

        End If


    End Sub


    ''' <summary>
    ''' Opens a display window outside the MDI area and assigns it to the hidden tab. The hidden tab
    ''' name goes where the other callers pass a page name, and pageName goes where they pass a bar
    ''' name.
    ''' </summary>
    Private Sub OpenFloatingDisplayWindow(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal ws As Short, ByVal pageName As String, ByVal displaypath As String, ByVal displayrelativepath As String, ByVal displayname As String)

        Dim inthisMdi As Boolean = False
        Dim filedb As String = displaypath & displayrelativepath & "\" & displayname & ".WIN\" & displayname & ".WDB"
        filedb = GetLastVersionDb(filedb, App.Devices.MdiController.ManageDisplayInXml)
        If File.Exists(filedb) Then

            Dim containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE = MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS

            BitSequenceConversion.BitSequenceHelper.BlockServerChecks = True
            BitSequenceConversion.BitSequenceHelper.ConnectionMode = 0
            Dim rv As Integer = ControlConfiguration.CalibrationWindowLoader.OpenDatabaseWindow(filedb, inthisMdi, containerType, ZenmeRix.MainModule.GetHiddenTabName(), pageName, True)
            BitSequenceConversion.BitSequenceHelper.BlockServerChecks = False
            If rv >= 0 Then

                AppState.DisplayState.DisplayForms(rv).SetWindowState(GallaNor.ProcessAndWindowModule.NumeroInWindowState(ws))
                AppState.DisplayState.DisplayForms(rv).ChildLeft = left
                AppState.DisplayState.DisplayForms(rv).ChildTop = top
                AppState.DisplayState.DisplayForms(rv).ChildWidth = right - left
                AppState.DisplayState.DisplayForms(rv).ChildHeight = bottom - top
                ' Tagging the window with the hidden tab name routes it back to
                ' DisplayFloatingContents on the next export.
                AppState.DisplayState.DisplayForms(rv).Subtitle = ZenmeRix.MainModule.GetHiddenTabName()
                AppState.DisplayState.DisplayForms(rv).DataModified = AppState.DisplayState.FormStates(rv).StatoDatiModificati

            End If
        Else

            Dim Parametri(0) As String
            Parametri(0) = filedb
            Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 190, Parametri)

        End If


    End Sub


    ''' <summary>
    ''' Opens a calibration window from a .CWD folder. It is placed inside the MDI area unless the
    ''' tab at pageIndex is the hidden tab.
    ''' </summary>
    Private Sub OpenCalibrationDisplayWindow(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal ws As Short, ByVal pageIndex As Integer, ByVal barIndex As String, ByVal displaypath As String, ByVal displayrelativepath As String, ByVal displayname As String)
        Dim inthisMDI As Boolean = ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name <> ZenmeRix.MainModule.GetHiddenTabName()
        ' For example, root + "\Lab" + "\Cal1.CWD\Cal1.CDB".
        Dim filedb As String = displaypath & displayrelativepath & "\" & displayname & ".CWD\" & displayname & ".CDB"
        filedb = GetLastVersionDb(filedb, App.Devices.MdiController.ManageDisplayInXml)
        If File.Exists(filedb) Then
            Dim containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE = MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS

            BitSequenceConversion.BitSequenceHelper.BlockServerChecks = True
            BitSequenceConversion.BitSequenceHelper.ConnectionMode = 0
            Dim rv As Integer = ControlConfiguration.CalibrationWindowLoader.OpenCalibrationWindow(filedb, inthisMDI, containerType, ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name, barIndex, True)
            BitSequenceConversion.BitSequenceHelper.BlockServerChecks = False
            If rv >= 0 Then

                AppState.DisplayState.DisplayForms(rv).SetWindowState(GallaNor.ProcessAndWindowModule.NumeroInWindowState(ws))
                AppState.DisplayState.DisplayForms(rv).ChildLeft = left
                AppState.DisplayState.DisplayForms(rv).ChildTop = top
                AppState.DisplayState.DisplayForms(rv).ChildWidth = right - left
                AppState.DisplayState.DisplayForms(rv).ChildHeight = bottom - top
                ' As for display windows, the Subtitle carries the page name so that later exports
                ' can compute PageIndex from it.
                AppState.DisplayState.DisplayForms(rv).Subtitle = ZenmeRix.MainModule.PageTabStrip.Tabs(pageIndex).Name
                AppState.DisplayState.DisplayForms(rv).DataModified = AppState.DisplayState.FormStates(rv).StatoDatiModificati

            End If
        Else

            Dim Parametri(0) As String
            Parametri(0) = filedb
            Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 190, Parametri)

        End If

    End Sub
    ''' <summary>
    ''' Tab position of the named page, not counting hidden tabs placed before it.
    ''' </summary>
    Private Function GetExportedPageIndex(ByVal pageName As String) As Integer
        Dim idx As Integer = ControlConfiguration.CalibrationWindowLoader.FindTabIndexByName(pageName)
        Dim result As Integer = idx
        Dim k As Integer
        ' Every hidden tab before the page reduces the result by one. For example, tabs [Main,
        ' hidden, Setup] give Setup tab index 2 and exported index 1, matching its row in
        ' DisplayPages.
        For k = 0 To idx - 1
            If App.Devices.MdiController.MdiForm.PagesTabStrip.Tabs(k).Name = ZenmeRix.MainModule.GetHiddenTabName() Then
                result -= 1
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Clears the export request, then deletes both exchange files if the workspace directory
    ''' exists. The flag is cleared even when the directory is missing.
    ''' </summary>
    Public Sub DeleteExchangeFiles()
        ExportRequested = False
        Dim basePath As String

        basePath = LandaVik.Folders.GetWorkspaceDirectory("")

        If Not Directory.Exists(basePath) Then
            Return
        End If
        Dim filename As String
        filename = basePath + "\~Export_" + ToolName
        If File.Exists(filename) Then
            File.Delete(filename)
        End If

        filename = basePath + "\~Import_" + ToolName
        If File.Exists(filename) Then
            File.Delete(filename)
        End If

    End Sub

    ''' <summary>
    ''' Returns the fixed-area workspace file path and passes the folder back through basePath,
    ''' which SaveWorkspace and RestoreFixedAreaWorkspace use for temporary layout files. The folder
    ''' is the workspace directory derived from the user's .USR path, created on demand.
    ''' </summary>
    Public Function GetFixedAreaWorkspacePath(ByRef basePath As String) As String

        Dim pathBuff As String = (LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER" & "\" & StreamCopy.AppUtilities.LastStatusText & ".USR")

        ' basePath is assigned before any check, so callers receive the folder path even when
        ' creating it fails.
        basePath = LandaVik.Folders.GetWorkspaceDirectory(pathBuff)
        If Not Directory.Exists(basePath) Then
            Try
                Directory.CreateDirectory(basePath)

            Catch
                ' When the folder cannot be created, the empty file name makes SaveWorkspace
                ' return and RestoreFixedAreaWorkspace find no file.
                Return ""
            End Try
        End If
        Dim ds As DataSet = New DataSet
        Dim filename As String
        ' The fixed-area file always has the same name inside the user's workspace folder, so each
        ' save replaces the previous one.
        filename = basePath + "\DisplayFixedAreaWorkspace"

        Return filename
    End Function


End Module
End Namespace
