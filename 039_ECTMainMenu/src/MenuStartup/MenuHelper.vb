' Startup helpers for the main menu. It checks that the communication server executable exists at
' the path stored in the registry, builds the app version from the assembly, and loads per-profile
' menu flags from the device XML store, correcting invalid values and writing them back before
' toggling menu buttons. It also shows styled toast notifications sized by FontScale, and powers
' off the machine. ShutdownSystem first enables the shutdown privilege on the process token and
' only then requests the power-off. Option Compare Text makes string comparisons in this module
' case-insensitive.
Option Compare Text

Imports EcuMainMenuApp

Namespace MenuStartup
Module MenuHelper
    Public DeviceStore As MainMenu.MainMenuForm
    ''' <summary>
    ''' Scale factor passed to GetCustomFontSize when ShowToast builds its font; defaults to 1 until
    ''' a caller changes it.
    ''' </summary>
    Public FontScale As Single = 1

    ''' <summary>
    ''' Win32 flag for ExitWindowsEx; the token rights below are combined with Or when opening the
    ''' process token.
    ''' </summary>
    Private Const EWX_POWEROFF As Integer = &H8
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Private Const TOKEN_QUERY As Integer = &H8
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2

    ' Declare routines used for shutdown, etc 
    Private Declare Function ExitWindowsEx Lib "user32" _
    Alias "ExitWindowsEx" (ByVal uOptions As Integer,
    ByVal dwReserved As Integer) As Integer

    ''' <summary>
    ''' The token handle comes back ByRef into an Integer and is handed unchanged to
    ''' AdjustTokenPrivileges.
    ''' </summary>
    Private Declare Function OpenProcessToken Lib "advapi32" _
    Alias "OpenProcessToken" (ByVal ProcessHandle As IntPtr,
    ByVal DesiredAccess As Integer,
    ByRef TokenHandle As Integer) As Integer

    ''' <summary>
    ''' The ANSI entry point is used, so both strings are marshaled as ANSI; the privilege LUID is
    ''' written into lpLuid.
    ''' </summary>
    Private Declare Function LookupPrivilegeValue Lib "advapi32" _
    Alias "LookupPrivilegeValueA" (ByVal lpSystemName As String,
    ByVal lpName As String,
    ByRef lpLuid As Luid) As Integer

    ''' <summary>
    ''' NewState and PreviousState are marshaled as TokenPrivileges, so that structure's layout must
    ''' match what the API expects.
    ''' </summary>
    Private Declare Function AdjustTokenPrivileges Lib "advapi32" _
    Alias "AdjustTokenPrivileges" (ByVal TokenHandle As Integer,
    ByVal DisableAllPrivileges As Boolean,
    ByRef NewState As TokenPrivileges,
    ByVal BufferLength As Integer,
    ByRef PreviousState As TokenPrivileges,
    ByRef ReturnLength As Integer) As Integer

    ''' <summary>
    ''' Exposed for callers to poll a key directly; the high bit of the returned Short is set while
    ''' the key is held down.
    ''' </summary>
    Public Declare Function GetAsyncKeyState Lib "user32" _
    Alias "GetAsyncKeyState" (ByVal vKey As Keys) As Short

    ''' <summary>
    ''' Only the FileName value decides the result. Class and WinName are read but do not affect it.
    ''' When the file is missing, the user is told and False is returned.
    ''' </summary>
    Public Function IsEcuComServerInstalled() As Boolean
        Dim WinName As String = LandaVik.RegistryUtilityModule.GetEcuComServerRegistryValue("Class")
        Dim WinTitle As String = LandaVik.RegistryUtilityModule.GetEcuComServerRegistryValue("WinName")
        Dim Eccezione As String = LandaVik.RegistryUtilityModule.GetEcuComServerRegistryValue("FileName")

        Dim Found As Boolean = System.IO.File.Exists(Eccezione)

        If Not Found Then MsgBox("Can't find 'ELVENO Communication Server'!" + Environment.NewLine + Environment.NewLine + "Install it first and launch ECT later", , "ECT Main Menu")

        Return Found
    End Function

    Public Function GetAppVersion() As LandaVik.VersionModule.ECTVersion
        ' Copies the four components of the running assembly's version into the shared version
        ' type.
        Dim DDDdest As New LandaVik.VersionModule.ECTVersion With {.Major = My.Application.Info.Version.Major, .Minor = My.Application.Info.Version.Minor, .Build = My.Application.Info.Version.Build, .Revision = My.Application.Info.Version.Revision}

        Return DDDdest
    End Function

    ''' <summary>
    ''' CInt raises an exception if the stored port value cannot be converted to an integer.
    ''' </summary>
    Public Sub LoadProxySettings()
        Dim adress As String = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYURI", "").settingValue
        Dim Port As Integer = CInt(MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYPort", 0).settingValue)
    End Sub

    ''' <summary>
    ''' Two patterns are used. The name/date flags treat an empty setting as missing, default it to
    ''' 1 and save it. The menu flags go through Val, so empty or non-numeric text becomes 0 and is
    ''' not written back. In both patterns, any value other than 0 or 1 is reset to 0 and saved,
    ''' e.g. a stored 2 becomes 0.
    ''' </summary>
    Public Sub ApplyMenuSettings()
        'LOGIN AUTOMATICO
        If DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChange", "Enabled", False) <> "" Then
            ' CShort throws if the non-empty stored text is not numeric.
            NameAndDateChangeEnabled = CShort(DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChange", "Enabled", False))
            If (NameAndDateChangeEnabled <> 0) And (NameAndDateChangeEnabled <> 1) Then
                NameAndDateChangeEnabled = 0
                DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChange", "Enabled", CStr(NameAndDateChangeEnabled), False, False)
            End If
        Else
            NameAndDateChangeEnabled = 1
            DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChange", "Enabled", CStr(NameAndDateChangeEnabled), False, False)
        End If

        If DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", False) <> "" Then
            StartupStep = CShort(DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", False))
            If (StartupStep <> 0) And (StartupStep <> 1) Then
                StartupStep = 0
                DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(StartupStep), False, False)
            End If
        Else
            StartupStep = 1
            DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(StartupStep), False, False)
        End If


        'ASAP3
        Asap3ButtonState = CShort(Val(DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "ASAPMenu", "Enabled", False)))
        ' Because Val returns 0 for unparsable text, a missing ASAPMenu entry simply hides the
        ' button without creating the setting.
        If (Asap3ButtonState <> 0) And (Asap3ButtonState <> 1) Then
            Asap3ButtonState = 0
            DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "ASAPMenu", "Enabled", CStr(CInt(Asap3ButtonState)), False, False)
        End If
        ' The first = assigns and the second compares, so the button is visible only for state 1.
        My.Forms.MainMenuForm.ASAP3T.Visible = Asap3ButtonState = 1


        'EvteLio
        OscilloscopeButtonState = CShort(Val(DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "OSCILLOSCOPEMenu", "Enabled", False)))
        If (OscilloscopeButtonState <> 0) And (OscilloscopeButtonState <> 1) Then
            OscilloscopeButtonState = 0
            DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "OSCILLOSCOPEMenu", "Enabled", CStr(CInt(OscilloscopeButtonState)), False, False)
        End If
        My.Forms.MainMenuForm.EvteLioT.Visible = OscilloscopeButtonState = 1

        'ECULOGGER
        EcuLoggerButtonState = CShort(Val(DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "ECULOGGERMenu", "Enabled", False)))
        If (EcuLoggerButtonState <> 0) And (EcuLoggerButtonState <> 1) Then
            EcuLoggerButtonState = 0
            DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "ECULOGGERMenu", "Enabled", CStr(CInt(EcuLoggerButtonState)), False, False)
        End If
        ' The logger button needs both the enabled flag and an installed logger; either being
        ' false hides and disables it.
        My.Forms.MainMenuForm.ECU_LoggerT.Visible = (EcuLoggerButtonState = 1) And EcuLoggerInstalled
        My.Forms.MainMenuForm.ECU_LoggerT.Enabled = (EcuLoggerButtonState = 1) And EcuLoggerInstalled
    End Sub

    ''' <summary>
    ''' Returns without showing anything when content is empty.
    ''' </summary>
    Public Sub ShowToast(ByVal Parent As System.Windows.Forms.Form, ByVal sender As String, ByVal content As String)

        If content = "" Then Exit Sub

        ' These are shared ToastNotification properties, so the colors and font set here also
        ' apply to any later toast.
        DevComponents.DotNetBar.ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim glowColor As DevComponents.DotNetBar.eToastGlowColor = DevComponents.DotNetBar.eToastGlowColor.Blue

        DevComponents.DotNetBar.ToastNotification.ToastBackColor = Color.LightGreen
        DevComponents.DotNetBar.ToastNotification.ToastForeColor = Color.Black

        Dim toastFont As New Font("Microsoft Sans Serif", GallaNor.FontModule.GetCustomFontSize(FontScale))
        DevComponents.DotNetBar.ToastNotification.ToastFont = toastFont

        Dim toastPosition As DevComponents.DotNetBar.eToastPosition = DevComponents.DotNetBar.eToastPosition.MiddleCenter

        ' Display time grows with the message, 50 per character of content, so 40 characters give
        ' a timeout of 2000.
        DevComponents.DotNetBar.ToastNotification.Show(Parent, sender & Environment.NewLine & content, CType(My.Resources.ResourceManager.GetObject("green_check_32"), Image), Len(content) * 50, glowColor, toastPosition)
    End Sub

    Public Sub Placeholder()
    End Sub

    ''' <summary>
    ''' ExitWindowsEx will not power off unless the shutdown privilege is already enabled, hence the
    ''' call order; return codes are ignored.
    ''' </summary>
    Public Sub ShutdownSystem()
        EnableShutdownPrivilege()
        Call ExitWindowsEx(EWX_POWEROFF, 0)
    End Sub

    ''' <summary>
    ''' Opens this process's token, looks up the shutdown privilege's LUID, then enables it through
    ''' a one-entry TokenPrivileges. No result is checked, so a failure in any step passes silently.
    ''' </summary>
    Private Sub EnableShutdownPrivilege()
        Dim processHandle As IntPtr = System.Diagnostics.Process.GetCurrentProcess.Handle
        Dim tokenHandle As Integer

        ' Open process token for this process
        Call OpenProcessToken(processHandle, TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, tokenHandle)

        Dim shutdownLuid As Luid
        Dim newState, previousState As TokenPrivileges
        Dim returnLength As Integer
        Dim systemName As String = ""
        Dim privilegeName As String = "SeShutdownPrivilege"

        ' Get the LUID for shutdown privilege
        Call LookupPrivilegeValue(systemName, privilegeName, shutdownLuid)

        newState.PrivilegeCount = 1  ' One privilege to set 
        newState.Privilege = shutdownLuid
        newState.Attributes = SE_PRIVILEGE_ENABLED ' Enable the shutdown privilege in the access token of this process 

        ' Len(previousState) gives the buffer size so the API can store the prior privilege state
        ' there.
        Call AdjustTokenPrivileges(tokenHandle, False, newState, Len(previousState), previousState, returnLength)

    End Sub

    ''' <summary>
    ''' Two 32-bit halves of a locally unique identifier; field order must stay as is for
    ''' marshaling.
    ''' </summary>
    Private Structure Luid
        Dim LowPart As Integer
        Dim HighPart As Integer
    End Structure

    ''' <summary>
    ''' Mirrors a privilege list holding exactly one LUID and its attribute flags, matching
    ''' PrivilegeCount = 1.
    ''' </summary>
    Private Structure TokenPrivileges
        Dim PrivilegeCount As Integer
        Dim Privilege As Luid
        Dim Attributes As Integer
    End Structure
End Module

End Namespace
