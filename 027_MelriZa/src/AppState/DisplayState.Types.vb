Namespace AppState
Partial Module DisplayState
    ''' <summary>
    ''' The connection command the poll loop carries out next (PrintMode): Query connects once,
    ''' Main connects with retries (the /ONLINE start), DisconnectPause disconnects, Start
    ''' reconnects, StandBy keeps the link idle.
    ''' </summary>
    Public Enum CommunicationCommand
        Null = 0
        Query = 1
        Main = 2
        DisconnectPause = 3
        Start = 4
        StandBy = 5
    End Enum

    ''' <summary>The link states the server check writes into PrintMode.</summary>
    Public Enum ConnectionStatus
        STATO_NON_CONNESSO = CommunicationCommand.Null
        STATO_STAND_BY_ABILITATO = CommunicationCommand.StandBy
    End Enum

    ''' <summary>The /ONLINE switch: connect at start.</summary>
    Public Enum ECT_OnlineMode
        Offline = CommunicationCommand.Null
        Online = CommunicationCommand.Main
    End Enum

    ''' <summary>How a display file opens by default.</summary>
    Public Enum DisplayOpeningMode
        MDIChild = 0
        Float = 1
    End Enum

    ''' <summary>Where the fixed area stands; the values are the splitter's DockStyle.</summary>
    Public Enum FixedAreaPosition
        None = DockStyle.None
        Bottom = DockStyle.Bottom
        Right = DockStyle.Right
    End Enum

    ''' <summary>The payload of an ItemWrapper.</summary>
    Public Class ItemPayload
    End Class

    ''' <summary>A communication id slot of a window: the id, its order and whether it is in use.</summary>
    Public Structure ChannelSlotInfo
        Public Key As String
        Public Value As String
        Public Order As Integer
        Public IsEnabled As Boolean
    End Structure

    ''' <summary>Language number of the texts (0 Italian, 1 English, ...); TitleText holds its code ("L" and the number).</summary>
    Public LanguageIndex As Integer
    ''' <summary>Last mouse-wheel delta over a measure control.</summary>
    Public o_Stored_mouse_delta As Integer
    Public LinguaDefault As Integer

    ' Start switches
    Public CRSC As Boolean
    Public ARGS_Workspace_File As Boolean
    Public IsStartupComplete As Boolean
    Public FormInitializationCompleted As Boolean

    ' Requests stored by the window messages and carried out by the poll loop
    Public DeviceListChanged As Boolean
    Public DeviceRefreshRequested As Boolean
    Public EditorSettingsChanged As Boolean
    Public CalibrationControlsChanged As Boolean
    Public LearnStateChanged As Boolean
    Public IsWidthAlignRequested As Boolean
    Public TargetLeft As Integer
    Public TargetHeight As Integer
    Public DpiPercent As Integer
    Public RequestedWindowState As Integer

    ' Reasons a modal dialog closes itself
    Public CloseRequested As Boolean
    Public ExitButtonPressed As Boolean
    Public IsTimeOut As Boolean
    Public PWRESETDetected As Boolean
    Public BoolSetSlaveDevice_isSent As Boolean
    Public Is_ShowProjectBrothersButtonActive As Boolean
    Public IsResizing As Boolean

    ' Options
    Public PotSideGridColumnCount As Integer = 2
    Public RestoreSoftwarePotDefalutValueList As List(Of String)
    Public ExpertOnlineEnabled As Boolean
    Public MaxSideColumns As Integer = 4
    Public ColumnScrollStep As Integer = 1
    Public DeviceCheckInterval As Long = 1000

    ' Mouse and keyboard wheel
    Public MouseWheelDelta As Integer
    Public DLLMouseWheelDelta As Integer
    Public ScrollDelta As Integer
    Public KbWheelVarValueByOneChar As Integer

    ' Colours
    Public CellBackColor As Color = Color.White
    Public TitleForeColor As Integer = 0
    Public DefaultMeasureForeColor As Integer
End Module
End Namespace
