' Holds shared state for the device editor: one reference per editor user control, per array
' container and per BpControl, plus flags, counters and DataSet copies. Since these are module
' members, all code in the project reads and writes the same single instance of each, and every
' value persists until reassigned.
Imports ValnoTix
Imports AlreTec
Imports RemoteDeviceManagementInterface
Imports RemoteDeviceManagementStartStop
Imports IxdeLio

Namespace DeviceEditorControlRegistry
Module ControlRegistry

#Region "UserControls"
    ''' <summary>
    ''' WithEvents makes any Handles clause in this module follow the variable, so assigning a new
    ''' control instance moves those handlers to it; each variable is Nothing until assigned.
    ''' </summary>
    Public WithEvents ChannelsControlVar As ChannelsControl
    Public WithEvents VirtualChannelsControlVar As VirtualChannelsControl
    Public WithEvents TypesControlVar As TypesControl
    Public WithEvents ScalingsControlVar As ScalingsControl
    Public WithEvents GroupsControlVar As GroupsControl
    Public WithEvents IncrementsControlVar As IncrementsControl
    Public WithEvents LimitsControlVar As LimitsControl
    Public WithEvents FormulasControlVar As FormulasControl
    Public WithEvents ValuesControlVar As Values_Control
    Public WithEvents MemoryControlVar As Memory_Control
    Public WithEvents InfoControlVar As InfoControl
    Public WithEvents InterfaceVar As InterfaceControl
#End Region


#Region "ArrayContainerControls"
    Public WithEvents Curves_Main_Control_Var As ArrayContainerControl
    Public WithEvents Maps_Main_Control_Var As ArrayContainerControl
    Public WithEvents Cuboids_Main_Control_Var As ArrayContainerControl
    Public WithEvents SharedAxes_Main_Control_Var As ArrayContainerControl
#End Region

#Region "BpControls"
    ''' <summary>
    ''' Curves has Var and BP1 controls, Maps adds BP2, Cuboids adds BP3, while SharedAxes has only
    ''' BP1.
    ''' </summary>
    Public WithEvents Curves_Var_Control_Var As BpControl
    Public WithEvents Curves_BP1_Control_Var As BpControl


    Public WithEvents SharedAxes_BP1_Control_Var As BpControl


    Public WithEvents Maps_Var_Control_Var As BpControl

    Public WithEvents Maps_BP1_Control_Var As BpControl
    Public WithEvents Maps_BP2_Control_Var As BpControl


    Public WithEvents Cuboids_Var_Control_Var As BpControl
    Public WithEvents Cuboids_BP1_Control_Var As BpControl
    Public WithEvents Cuboids_BP2_Control_Var As BpControl
    Public WithEvents Cuboids_BP3_Control_Var As BpControl

#End Region

#Region "Bools und Strings"
    Public EditorFlag01, EditorFlagUpdatingRows, EditorFlagFillingControls As Boolean
    Public EcuCopy As DataSet
    ''' <summary>
    ''' Only field here with a non-default start; the Integer fields below start at 0 and the
    ''' Boolean flags at False.
    ''' </summary>
    Public ScaleFactor As Double = 1
    Public RowCount, ColumnCount, SelectedIndex, RetryCount As Integer
    Public EditorFlagExportPagesReady, EditorFlagIgnoreUnexportedNames As Boolean

    ''' <summary>
    ''' Upper bound 5 gives six elements, indices 0 through 5.
    ''' </summary>
    Public VarIdentString(5) As String

    Public EditorFlagMemoryMapLoaded, EditorFlagMemoryDownloadBound, EditorFlagChannelsBound, EditorFlagVirtualChannelsBound, EditorFlagTypesBound As Boolean
    Public EditorFlagScalingsBound, EditorFlagGroupsBound, EditorFlagIncrementsBound, EditorFlagLimitsBound, EditorFlagFormulasBound As Boolean
    Public EditorFlagValuesBound, EditorFlagCurvesBound, EditorFlagSharedAxesBound, EditorFlagMapsBound, EditorFlagCuboidsBound As Boolean

    Public BackupData As DataSet
    Public BackupStamp As Long
#End Region

#Region "Structures"
    Public Structure ConfigRecord
        ''' <summary>
        ''' Dim inside a Structure declares Public fields; ConfigRecord is a value type, so
        ''' assignment copies all four fields.
        ''' </summary>
        Dim Title As String
        Dim Unit As String
        Dim Comment As String
        Dim IsEnabled As Boolean
    End Structure
#End Region

End Module
End Namespace
