Imports System.IO
Imports Asap3App
Imports App.Emulation

Namespace WorkspaceServices
''' <summary>
''' The ASAP3 server's part of the suite's workspace. Asked by the main menu (WM_ECTDN_SAVE_WORKSPACE),
''' it writes "~Export_Asap3" in the workspace folder with the tables the main menu merges (Tools: its
''' window; Asap3Contents: the device being served). The main menu keeps a workspace it loads as
''' "~Current" there; a server started with /LOADWORKSPACE serves the device that file names.
''' </summary>
Module WorkspaceStore

    Private Const ToolId As String = "Asap3"

    ''' <summary>
    ''' True while the main window is up: only then is its state saved.
    ''' </summary>
    Public TickingEnabled As Boolean

    Private WindowBounds As Rectangle
    Private WindowStateValue As Short
    Private DeviceName As String = ""
    Private DeviceDescription As String = ""
    Private WithEvents RestoreTimer As Timer

    ''' <summary>
    ''' Records the main window's state and, when it is neither minimized nor maximized, its bounds.
    ''' </summary>
    Public Sub SetWindowCoordinate()
        Dim mainForm As Form = My.Forms.Asap3MainForm
        If mainForm.WindowState = FormWindowState.Normal Then WindowBounds = mainForm.Bounds
        WindowStateValue = GallaNor.ProcessAndWindowModule.WindowStateInNumero(mainForm.WindowState)
    End Sub

    ''' <summary>
    ''' Records the device just selected for serving, with its description from the device list.
    ''' </summary>
    Public Sub Update()
        DeviceName = ""
        DeviceDescription = ""
        If CalibrationLoader.CurrentDevice Is Nothing Then Return
        DeviceName = CalibrationLoader.CurrentDevice.DeviceKey
        Dim deviceIndex As Integer = Asap3MainModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(CalibrationLoader.CurrentDevice.FullPathDeviceFileName)
        If deviceIndex >= 0 Then DeviceDescription = CStr(Asap3MainModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Description"))
    End Sub

    Public Sub SaveWorkspace()
        If Not TickingEnabled Then Return
        Dim folder As String = LandaVik.Folders.GetWorkspaceDirectory("")
        If Not Directory.Exists(folder) Then Return

        Dim workspace As New DataSet("Asap3_WorkSpace")
        With workspace.Tables.Add("Tools")
            .Columns.Add("ID", GetType(String))
            .Columns.Add("OnLine", GetType(Boolean))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))
            .Rows.Add(ToolId, Asap3MainModule.IsServerConnected, WindowStateValue, WindowBounds.Left, WindowBounds.Top, WindowBounds.Right, WindowBounds.Bottom)
        End With
        With workspace.Tables.Add("Asap3Contents")
            .Columns.Add("DeviceName", GetType(String))
            .Columns.Add("DeviceDescription", GetType(String))
            ' Only a device being served is restored with the workspace.
            If CalibrationLoader.IsBusy Then .Rows.Add(DeviceName, DeviceDescription)
        End With

        Dim isLocked As Boolean
        Asap3MainModule.DevicesXml.MyWrite_GENERAL_MACRO(Asap3MainModule.RemoteDeviceManager, workspace, LandaVik.LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, Path.Combine(folder, "~Export_" & ToolId), isLocked)
        workspace.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the device of the loaded workspace and starts serving it as soon as the communication
    ''' server is reached (the main window's timer connects).
    ''' </summary>
    Public Sub StartDBPolling()
        Dim fileName As String = Path.Combine(LandaVik.Folders.GetWorkspaceDirectory(""), "~Current")
        If Not File.Exists(fileName) Then Return
        Dim workspace As New DataSet
        Dim isLocked, isEncrypted, isPasswordProtected As Boolean
        If Asap3MainModule.DevicesXml.MyRead_GENERAL_MACRO(Asap3MainModule.RemoteDeviceManager, LandaVik.LorneNex.DatabaseTypeEnum.WorkSpace_DB_Type, Asap3MainModule.DeviceAlterMode, workspace, fileName, isLocked, isEncrypted, isPasswordProtected) Then
            If workspace.Tables.Contains("Asap3Contents") AndAlso workspace.Tables("Asap3Contents").Rows.Count > 0 Then
                DeviceName = CStr(workspace.Tables("Asap3Contents").Rows(0).Item("DeviceName"))
                DeviceDescription = CStr(workspace.Tables("Asap3Contents").Rows(0).Item("DeviceDescription"))
                RestoreTimer = New Timer With {.Interval = 500, .Enabled = True}
            End If
        End If
        workspace.Dispose()
    End Sub

    Private Sub RestoreTimer_Tick(sender As Object, e As EventArgs) Handles RestoreTimer.Tick
        If Not Asap3MainModule.IsServerConnected OrElse CalibrationLoader.IsBusy Then Return
        RestoreTimer.Enabled = False
        CalibrationLoader.StartServer(My.Forms.Asap3MainForm, DeviceName, DeviceDescription)
    End Sub

    ''' <summary>
    ''' The window is closing: its state is no longer saved.
    ''' </summary>
    Public Sub DeRegisterNetInstance()
        TickingEnabled = False
        If RestoreTimer IsNot Nothing Then RestoreTimer.Enabled = False
    End Sub

End Module
End Namespace
