' Holds the editor's shared state as public module members, reachable from anywhere in the project
' without an instance. It keeps readiness and change flags, two data sets, selection indices and
' one event-bound field for each editor control. Because nothing here initializes them, every flag
' starts False, every index 0 and every object Nothing until other code assigns them.
Imports IxdeLio

Namespace DeviceEditor
    Module EditorControlRegistry


#Region " Declarations EditorControlRegistry "

#Region " Types And Constants "

        ''' <summary>
        ''' Members declared with Dim inside a Structure are Public, so callers can set all four
        ''' fields directly.
        ''' </summary>
        Public Structure SettingsRecord
            Dim FirstText As String
            Dim SecondText As String
            Dim ThirdText As String
            Dim IsEnabled As Boolean
        End Structure
#End Region

#Region " Declarations "

        Public ChannelsReady As Boolean
        Public GroupsReady As Boolean
        Public ScalingsReady As Boolean
        ''' <summary>
        ''' Stays Nothing until assigned, so readers must check it before use.
        ''' </summary>
        Public EditorDataSet As DataSet
        ''' <summary>
        ''' Starting at 1 means a value multiplied by it before anything else sets it stays
        ''' unchanged, for example 5 × 1 = 5.
        ''' </summary>
        Public ScaleFactor As Double = 1
        ''' <summary>
        ''' These indices start at 0, which is also the first valid position, so 0 alone does not
        ''' show that nothing is selected.
        ''' </summary>
        Public ChannelIndex As Integer
        Public GroupIndex As Integer
        Public ScalingIndex As Integer
        Public LimitIndex As Integer
        Public IsFormulaValid As Boolean
        Public IsMemoryLoaded As Boolean
        ''' <summary>
        ''' Visual Basic bounds are upper indices, so this array has six slots, 0 through 5.
        ''' </summary>
        Public Labels(5) As String
        Public IsIncrementEnabled As Boolean
        Public IsInterfaceVisible As Boolean
        Public IsInfoVisible As Boolean
        Public IsValuesVisible As Boolean
        Public IsMapsEnabled As Boolean
        Public IsCurvesEnabled As Boolean
        Public IsCuboidsEnabled As Boolean
        Public IsSharedAxesEnabled As Boolean
        Public IsLimitsChanged As Boolean
        Public IsFormulasChanged As Boolean
        Public IsTypesChanged As Boolean
        Public IsVirtualChannelsChanged As Boolean
        Public IsDataSaved As Boolean
        Public IsDataLoaded As Boolean
        Public IsEditorReadOnly As Boolean

        ' Controls and Stuff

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

        ''' <summary>
        ''' All four fields share one type and differ only by the field that holds them.
        ''' </summary>
        Public WithEvents Curves_Main_Control_Var As ArrayContainerControl
        Public WithEvents Maps_Main_Control_Var As ArrayContainerControl
        Public WithEvents Cuboids_Main_Control_Var As ArrayContainerControl
        Public WithEvents SharedAxes_Main_Control_Var As ArrayContainerControl

        Public WithEvents Curves_Var_Control_Var As BpControl               ' B Parts Var & BP1 & BP2
        Public WithEvents Curves_BP1_Control_Var As BpControl
        Public WithEvents SharedAxes_BP1_Control_Var As BpControl

        Public WithEvents Maps_Var_Control_Var As BpControl
        Public WithEvents Maps_BP1_Control_Var As BpControl
        Public WithEvents Maps_BP2_Control_Var As BpControl

        Public WithEvents Cuboids_Var_Control_Var As BpControl
        Public WithEvents Cuboids_BP1_Control_Var As BpControl
        Public WithEvents Cuboids_BP2_Control_Var As BpControl
        Public WithEvents Cuboids_BP3_Control_Var As BpControl

        Public SessionDataSet As DataSet
        Public LastSaveTicks As Long


#End Region

#End Region


    End Module
End Namespace
