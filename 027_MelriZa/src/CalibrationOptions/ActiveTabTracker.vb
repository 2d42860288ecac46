Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports StreamCopy

Namespace CalibrationOptions
''' <summary>
''' The page (tab) and window the user works in, the style of the display windows, the requests
''' about calibration passwords that the main menu sends, and the entry points that open display
''' files.
''' </summary>
Module ActiveTabTracker

    ''' <summary>A request of the main menu about the calibration passwords of a memory map.</summary>
    Public Structure PasswordRequest
        Public Pending As Boolean
        ''' <summary>The calibration category (descriptor type).</summary>
        Public Category As Integer
        ''' <summary>The 1-based index of the calibration in the memory map.</summary>
        Public DeviceIndex As Integer
        Public Message As String
    End Structure

    ''' <summary>A password was cleared (WM_ECTDN_CLEAR_CALIBRATION_PASSWORD).</summary>
    Public SendPointsRequest As PasswordRequest
    ''' <summary>A new password was given (WM_ECTDN_NEW_CALIBRATION_PASSWORD).</summary>
    Public SendTargetsRequest As PasswordRequest

    ''' <summary>Display windows in the Metro style (ChildForm_METRO) rather than native ones.</summary>
    Public UseMetroStyle As Boolean = False
    Public ReadOnly Property StileForm As Boolean
        Get
            Return UseMetroStyle
        End Get
    End Property
    Public ReadOnly Property UseMetroForms As Boolean
        Get
            Return UseMetroStyle
        End Get
    End Property
    Public ReadOnly Property IsMetroStyle As Boolean
        Get
            Return UseMetroStyle
        End Get
    End Property
    Public ReadOnly Property ShowMetroWindows As Boolean
        Get
            Return UseMetroStyle
        End Get
    End Property

    Public IsEmbedded As Boolean = False
    Public IsEnabled As Boolean = True
    Public DbOpened As Boolean = True
    Public CanOpenWindow As Boolean = True
    Public ActiveTab As Object
    Public JobsServiceLayer As Object
    ''' <summary>A window whose close was asked from outside the poll loop; -1 for none.</summary>
    Public PendingCloseIndex As Integer = -1
    Public ActiveWindowIndex As Integer = -1

    ''' <summary>The name of the selected page tab, or "" when none is selected.</summary>
    Public Function GetSelectedPageKey() As String
        If ZenmeRix.MainModule.PageTabStrip Is Nothing OrElse ZenmeRix.MainModule.PageTabStrip.SelectedTab Is Nothing Then Return ""
        Return ZenmeRix.MainModule.PageTabStrip.SelectedTab.Name
    End Function

    Public Function GetActivePageKey() As String
        Return GetSelectedPageKey()
    End Function

    Public Function GetActivePageName() As String
        Return GetSelectedPageKey()
    End Function

    Public Function GetActiveTabName() As String
        Return GetSelectedPageKey()
    End Function

    ''' <summary>The number of page tabs.</summary>
    Public Function GetCount() As Integer
        If ZenmeRix.MainModule.PageTabStrip Is Nothing Then Return 0
        Return ZenmeRix.MainModule.PageTabStrip.Tabs.Count
    End Function

    Public Function GetLinkedName(ByVal containerName As String) As String
        Return containerName
    End Function

    ''' <summary>The user's folder, under which display files are kept.</summary>
    Public Function GetMyCfgPath_For_Manual_WinCfgFile_Update() As String
        Return LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & AppUtilities.LastStatusText & ".USR"
    End Function

    ''' <summary>A display name must be a valid file name.</summary>
    Public Function CheckNomeFile(ByVal name As String) As Boolean
        If name Is Nothing OrElse name.Trim = "" Then Return False
        Return name.IndexOfAny(IO.Path.GetInvalidFileNameChars()) < 0 AndAlso name.IndexOfAny({"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) < 0
    End Function

    ''' <summary>Brings forward the window of a display file already open (by its name).</summary>
    Public Sub ActivateTab(ByVal displayName As String)
        If DisplayState.FormStates Is Nothing Then Exit Sub
        For i As Integer = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i) IsNot Nothing AndAlso DisplayState.FormStates(i).Loaded Then
                If IO.Path.GetFileNameWithoutExtension(DisplayState.FormStates(i).DatabaseName).ToUpper = displayName.ToUpper Then
                    DisplayState.DisplayForms(i).Activate()
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Public Sub OpenGenericFile(ByVal displayName As String)
        ActivateTab(displayName)
    End Sub

    ''' <summary>
    ''' Creates the folder of a new display file; the caller writes the file itself. False when
    ''' the folder can't be made.
    ''' </summary>
    Public Function CreateNewDatabase(ByVal owner As Form, ByVal fileName As String, ByVal overwrite As Boolean) As Boolean
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(fileName))
            Return True
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The display list button: a left click asks for a display file (.WDBX, .WDB, .CDB) in the
    ''' user's folder and opens it as a window of the selected page.
    ''' </summary>
    Public Sub HandleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        Dim files(0) As String
        Dim folder As String = GetMyCfgPath_For_Manual_WinCfgFile_Update()
        Dim title As String = MdiController.GetLocalizedText("CmdOpenFile", "OPEN_DISPLAY_TITLE", Nothing)
        Dim filter As String = "WDBX|*.WDBX|WDB|*.WDB|CDB|*.CDB|*|*.*"
        If Not GallaNor.DialogModule.ApriFile(MdiController.ActiveChildForm, files, title, "", "WDBX", folder, filter, False) Then Exit Sub
        OpenDisplayFile(files(0))
    End Sub

    ''' <summary>Opens a display file as a window of the selected page; -1 when it could not be opened.</summary>
    Public Function OpenDisplayFile(ByVal fileName As String) As Integer
        ' with no page yet the user names one first (OpenNewPage); none named, nothing opens
        If GetSelectedPageKey() = "" Then ZenmeRix.MainModule.OpenNewPage(Nothing, EventArgs.Empty)
        If GetSelectedPageKey() = "" Then Return -1
        Return CalibrationWindowLoader.OpenDatabaseWindow(fileName, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, GetSelectedPageKey())
    End Function

    ''' <summary>Alt+D: the state of the communication and of the open windows.</summary>
    Public Sub ShowDiagnostics(ByVal sender As Object, ByVal e As EventArgs)
        Dim text As New System.Text.StringBuilder
        If MdiController.ServerNodes IsNot Nothing AndAlso MdiController.ServerNodes.Count > 0 Then
            text.AppendLine("Server: " & MdiController.ServerNodes(0).ECTCommObj.Server_IP & If(MdiController.ServerNodes(0).Connected, " (connected)", " (not connected)"))
        End If
        text.AppendLine("Sampling rate: " & MdiController.AverageSampleValue.ToString("0.##"))
        If DisplayState.FormStates IsNot Nothing Then
            For i As Integer = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(i) IsNot Nothing AndAlso DisplayState.FormStates(i).Loaded Then text.AppendLine(i & ": " & DisplayState.FormStates(i).DatabaseName)
            Next
        End If
        MsgBox(text.ToString(), MsgBoxStyle.Information)
    End Sub

    Public Sub CloseActiveTab()
        ActiveTab = Nothing
    End Sub

    Public Sub EnableTracking(ByVal enable As Boolean)
    End Sub

    Public Sub StopService()
        JobsServiceLayer = Nothing
    End Sub

    Public Sub NotifyCloseDocument(ByVal closing As Boolean)
    End Sub

    Public Sub RefreshActiveTab(Optional ByVal full As Boolean = False)
    End Sub

    Public Sub RefreshTabs()
    End Sub

    Public Sub RestoreActiveTab()
    End Sub

    Public Sub UpdateActiveTab()
    End Sub

    Public Sub UpdateTabs(ByVal force As Boolean)
    End Sub

    ''' <summary>
    ''' With force (at the start) the options the options dialog saves in the user's profile are
    ''' first read back into the program's state; an option never saved keeps its default (the
    ''' external knob box is used once its type has been chosen).
    ''' </summary>
    Public Sub ApplyOptions(ByVal force As Boolean)
        If Not force Then Exit Sub
        Dim n = Function(v As String) CInt(Val(v))
        Dim options As New List(Of Tuple(Of String, String, Action(Of String))) From {
            Tuple.Create(Of String, String, Action(Of String))("Look", "DefaultFont", Sub(v) DisplayState.DisplayFont = LandaVik.AppLevelECTSetting.StringToFont(v)),
            Tuple.Create(Of String, String, Action(Of String))("Learn", "Enabled", Sub(v) DisplayState.ZoomLevel = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("ValueSlider", "Enabled", Sub(v) DisplayState.BaseDelay = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("MouseOrSliderDrivenChangesToAValueInTheEditBoxAreAppliedImmediately", "Enabled", Sub(v) DisplayState.ItemsPerPage = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("SliderValueMaxChangeStep", "Value", Sub(v) DisplayState.ScrollOffset = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("RestoreSoftwarePotDefaultValueAfterStore", "Enabled", Sub(v) DisplayState.MinHeight = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("Display", "FixedAreaDisplays", Sub(v) DisplayState.ViewMode = CType(n(v), DisplayState.FixedAreaPosition)),
            Tuple.Create(Of String, String, Action(Of String))("Display", "DefaultOpeningMethod", Sub(v) DisplayState.DisplayMode = CType(n(v), DisplayState.DisplayOpeningMode)),
            Tuple.Create(Of String, String, Action(Of String))("Pot", "SideGridColumnCount", Sub(v) DisplayState.PotSideGridColumnCount = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("QuickPropertyAccess", "Enabled", Sub(v) DisplayState.CurrentPage = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("DefaultDatabaseSynchronizationMode", "Enabled", Sub(v) DisplayState.PageCount = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("DockedTabs", "Enabled", Sub(v) DisplayState.RefreshCounter = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("EditorShowAllBP", "Enabled", Sub(v) DisplayState.SelectedCount = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("Editor_Dynamic_Edit_Point", "Enabled", Sub(v) DisplayState.TickCount = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("ConfirmCalibrationArrayChange_Online", "Enabled", Sub(v) DisplayState.MinWidth = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("ExternalKnobs", "Port", Sub(v) DeviceLink.DeviceLinkModule.TcpPort = n(v)),
            Tuple.Create(Of String, String, Action(Of String))("ExternalKnobs", "Type", Sub(v)
                                                                                             ' a knob box type chosen: the box is the knobs' source
                                                                                             DeviceLink.DeviceLinkModule.ConnectionMode = n(v)
                                                                                             DeviceLink.DeviceLinkModule.InterfaceActive = True
                                                                                         End Sub)}
        Dim saved = MdiController.DeviceXmlStore.Carica_NSettaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, options.Select(Function(o) Tuple.Create(o.Item1, o.Item2)).ToList())
        For i = 0 To options.Count - 1
            If saved(i).Item2 Then options(i).Item3.Invoke(saved(i).Item1)
        Next
    End Sub

    Public Sub LockStripChartZoom(ByVal locked As Boolean)
    End Sub

    Public Sub RestoreEditState(ByVal windowIndex As Integer)
    End Sub

End Module
End Namespace
