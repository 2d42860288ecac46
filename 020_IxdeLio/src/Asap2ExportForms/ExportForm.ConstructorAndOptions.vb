' Holds the export dialog's constructor and option handlers. Each option checkbox copies its state
' into a form field, stores it as a setting under the "ASAP2" section, and most then rebuild the
' calibration pages. A one-shot timer runs the channel-name check once the form has been loaded
' and visible for over a second. Closing saves file locations per dialog kind, clears table
' filters, detaches the active checker, hides the form and raises SaveFEOKForm. The first time the
' form becomes visible, its stored position and size are restored.
Imports IxdeLio
Imports DeviceEditorControlRegistry

Namespace Asap2ExportForms
Partial Class ExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True only by the constructor and cleared on the first show, so position and size are
    ''' restored just once per instance.
    ''' </summary>
    Private _firstShowPending As Boolean = False
    ''' <summary>
    ''' Raised last in OnFormClosing, after settings are saved, filters cleared and the form hidden.
    ''' </summary>
    Public Event SaveFEOKForm As CloseCallback
    Public FlagHtmlOpenOnlyOnDevice As Boolean
    ''' <summary>
    ''' At most one checker has handlers attached at a time; SetActiveChecker swaps it and
    ''' OnFormClosing detaches it.
    ''' </summary>
    Private myCheckNameUserInterface As CheckNameFormat
    ''' <summary>
    ''' After a descriptor change this holds exactly one entry, the upper-cased text of the selected
    ''' descriptor; for example, selecting "abc" leaves {"ABC"}.
    ''' </summary>
    Private ExcludedCalibrationIds As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Detaches the previous checker before attaching the new one, so two checkers never have
    ''' handlers at once. Passing the same instance detaches it and then reattaches it. e must not
    ''' be Nothing, because AttachHandlers is called on it without a check.
    ''' </summary>
    Public Sub SetActiveChecker(e As CheckNameFormat)
        If myCheckNameUserInterface IsNot Nothing Then
            myCheckNameUserInterface.DetachHandlers()
        End If
        myCheckNameUserInterface = e
        e.AttachHandlers()

    End Sub

    Public Sub New(e As ControlRegistry.DialogKind)

        ' This call is required by the designer.
        InitializeLayout()

        ' Add any initialization after the InitializeComponent() call.
        IsLoaded = False
        myCheckNameUserInterface = Nothing
        SelectedFormat = e
        ' This flag is shared on ControlRegistry, so each new dialog resets it to False regardless
        ' of earlier dialogs.
        ControlRegistry.EditorFlagExportPagesReady = False

        _firstShowPending = True
    End Sub

    Private Sub OnLanguageChanged(sender As System.Object, e As System.EventArgs) Handles Lingue.SelectedIndexChanged
        ' The index is stored before the rebuild, so the pages are built for the newly chosen
        ' language.
        LanguageIndex = Lingue.SelectedIndex
        BuildCalibrationPages()

    End Sub

    Private Sub OnDescriptorChanged(sender As Object, e As EventArgs) Handles Descrittori.SelectedIndexChanged
        ExcludedCalibrationIds.Clear()
        ExcludedCalibrationIds.Add(Descrittori.Items(Descrittori.SelectedIndex).ToString.ToUpper)

        BuildCalibrationPages()
    End Sub


    ''' <summary>
    ''' The settings file name is blanked and then revalidated with no file selected.
    ''' </summary>
    Private Sub OnSettingsFileReset(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearINI.Click
        LABEL_SETTINGSFILE_NAME.Text = ""
        ValidateSettingsFile()
    End Sub


#Region "TIMER"
    Private Sub UpdateTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick
        ' Waits until more than 1000 ms have passed since StartTickCount. For example, with a
        ' start of 5000, a tick at 5800 exits (difference 800) and a tick at 6001 proceeds.
        If (Environment.TickCount - StartTickCount) <= 1000 Then Exit Sub

        If IsLoaded = False Then Exit Sub
        If Me.Visible = False Then Exit Sub

        ' The timer is disabled before the check runs, so later ticks cannot start it again.
        GetUpdateTimer().Enabled = False
        ' The checker is prepared, made active (which detaches any previous one), run on the grid,
        ' and its results shown, ending at the first error.
        PrepareChecker(ChannelNameFormat)
        SetActiveChecker(ChannelNameFormat)
        ChannelNameFormat.GridErrorChecker()
        ChannelNameFormat.ShowCheckResult()
        ChannelNameFormat.ShowFirstError()
        Me.Enabled = True
    End Sub

#End Region

    Private Sub OnReplaceDisplayIdentifierChanged(sender As System.Object, e As System.EventArgs) Handles replaceDisplayIdentifierWithAsap3Name.CheckedChanged
        AsapKeepIds = replaceDisplayIdentifierWithAsap3Name.Checked
        ' The setting is saved before the pages are rebuilt.
        IxdeLio.Generico.SharedVars.JalvaNoObj.Salva_Settaggi(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, IxdeLio.Generico.SharedVars.MyAlterParameter, IxdeLio.Generico.SharedVars.extern_UserName, "ASAP2", "ReplaceDisplayIdentifierWithASAP3Name", GallaNor.MathModule.BoolToInt01(AsapKeepIds).ToString, False, False)
        BuildCalibrationPages()
    End Sub


    Private Sub OnReplaceNameChanged(sender As Object, e As EventArgs) Handles replaceNameWithAsap3Name.CheckedChanged
        AsapKeepNames = replaceNameWithAsap3Name.Checked
        IxdeLio.Generico.SharedVars.JalvaNoObj.Salva_Settaggi(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, IxdeLio.Generico.SharedVars.MyAlterParameter, IxdeLio.Generico.SharedVars.extern_UserName, "ASAP2", "ReplaceNameWithASAP3Name", GallaNor.MathModule.BoolToInt01(AsapKeepNames).ToString, False, False)
        BuildCalibrationPages()
    End Sub

    Private Sub OnOpenHtmlOnlyChanged(sender As Object, e As EventArgs) Handles CHECK_HTML_OPEN_ONLY.CheckedChanged
        FlagHtmlOpenOnlyOnDevice = CHECK_HTML_OPEN_ONLY.Checked
        ' DeviceTabEditor always sets EditorFlagIgnoreUnexportedNames to True whatever the checkbox says; other kinds
        ' leave it unchanged.
        Select Case SelectedFormat
            ' Only this kind follows the checkbox value.
            Case ControlRegistry.DialogKind.DeviceWindowsEditor
                ControlRegistry.EditorFlagIgnoreUnexportedNames = FlagHtmlOpenOnlyOnDevice

            Case ControlRegistry.DialogKind.DeviceTabEditor
                ControlRegistry.EditorFlagIgnoreUnexportedNames = True

        End Select


        BuildCalibrationPages()
    End Sub

    Private Sub OnLogFileChanged(sender As Object, e As EventArgs) Handles CHECK_A2_LogFile.CheckedChanged
        ' Skips saving while the form is initializing, so setting the checkbox in code writes
        ' nothing back.
        If IsInitializing = True Then Exit Sub
        Dim temp As String = "0"
        If CHECK_A2_LogFile.Checked = True Then temp = "1"
        IxdeLio.Generico.SharedVars.JalvaNoObj.Salva_Settaggi(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, IxdeLio.Generico.SharedVars.MyAlterParameter, IxdeLio.Generico.SharedVars.extern_UserName, "ASAP2", "SaveLogFile", temp, False, False)

    End Sub


    Private Sub CHECK_NEW_DLL_CheckedChanged(sender As Object, e As EventArgs) Handles CHECK_NEW_DLL.CheckedChanged


    End Sub


    ''' <summary>
    ''' Unlike the other option handlers, this one saves the setting but does not rebuild the pages.
    ''' </summary>
    Private Sub OnRelatedChannelChanged(sender As System.Object, e As System.EventArgs) Handles replaceRelatedChannelWithLabelIfMissing.CheckedChanged
        ReplaceRelatedChannel = replaceRelatedChannelWithLabelIfMissing.Checked
        IxdeLio.Generico.SharedVars.JalvaNoObj.Salva_Settaggi(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, IxdeLio.Generico.SharedVars.MyAlterParameter, IxdeLio.Generico.SharedVars.extern_UserName, "ASAP2", "ReplaceRelatedChannelWithLabelIfMissing", GallaNor.MathModule.BoolToInt01(ReplaceRelatedChannel).ToString, False, False)

    End Sub


    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Stopping the refresh timer first keeps its tick from calling Close again while closing
        ' is in progress.
        GetRefreshTimer().Stop()

        Select Case SelectedFormat
            Case ControlRegistry.DialogKind.DeviceTabEditor
                ' Salva la posizione del file Setting Device
                IxdeLio.Generico.SharedVars.JalvaNoObj.SetDtbLasta2lIniFileName(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice, LABEL_SETTINGSFILE_NAME.Text)
                IxdeLio.Generico.SharedVars.JalvaNoObj.SetDtbLasta2lOutputFileName(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice, LABEL_OUTPPUTNAME.Text)

            Case ControlRegistry.DialogKind.DeviceWindowsEditor
                ' salva la posizione del file XSLT e della cartella HTML

                Dim s As String = LABEL_SETTINGSFILE_NAME.Text

                IxdeLio.Generico.SharedVars.JalvaNoObj.Salva_Settaggi(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, IxdeLio.Generico.SharedVars.MyAlterParameter, IxdeLio.Generico.SharedVars.extern_UserName, "HTML", "XSLTFileName", s, False, False)
                Dim sTemp As String = LandaVik.FileModule.GetPath(LABEL_OUTPPUTNAME.Text)
                IxdeLio.Generico.SharedVars.JalvaNoObj.Salva_Settaggi(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, IxdeLio.Generico.SharedVars.MyAlterParameter, IxdeLio.Generico.SharedVars.extern_UserName, "HTML", "HTMLDirectory", sTemp, False, False)
        End Select

        ' Svuoto il filtro
        For Each foo As DataTable In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            ' Clears the filter on every table of the active device's data set, so no DefaultView
            ' stays filtered after the form closes.
            foo.DefaultView.RowFilter = ""
        Next

        ' The checker's handlers are detached and the reference dropped, so its handlers stop
        ' running once the form is gone.
        If myCheckNameUserInterface IsNot Nothing Then
            myCheckNameUserInterface.DetachHandlers()
            myCheckNameUserInterface = Nothing
        End If
        Me.Visible = False

        ' Handlers run with the form already hidden.
        RaiseEvent SaveFEOKForm()
    End Sub

    Private Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        ' Polls the shared close request. Any exception thrown by Close is swallowed, so the timer
        ' keeps ticking.
        If WindowMessaging.WindowMessageStateModule._closeRequested = True Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub OnVisibleChangedRestoreState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            If _firstShowPending = True Then
                _firstShowPending = False
                ' Position and size are reloaded first; then the window state is copied from
                ' SharedVars.CurrentForm.
                IxdeLio.Generico.ReloadFormPositionSizeState(Me)
                Me.WindowState = IxdeLio.Generico.SharedVars.CurrentForm.WindowState
            End If
        End If
    End Sub

    ''' <summary>
    ''' Signature used by SaveFEOKForm; it takes no arguments.
    ''' </summary>
    Public Delegate Sub CloseCallback()
End Class
End Namespace
