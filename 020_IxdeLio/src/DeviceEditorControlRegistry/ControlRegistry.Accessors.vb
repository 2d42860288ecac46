Imports IxdeLio

Namespace DeviceEditorControlRegistry
''' <summary>
''' The editor's panels as the code reaches them (Get/Set of the WithEvents fields), the kinds the
''' export dialog and the breakpoint panels are made for, and the editor-wide state read under
''' several names.
''' </summary>
Partial Module ControlRegistry

    ''' <summary>
    ''' The part of an array a BpControl edits: the values or one breakpoint axis.
    ''' </summary>
    Public Enum BpSection
        Var = 0
        BP1 = 1
        BP2 = 2
        BP3 = 3
    End Enum

    ''' <summary>
    ''' What the export dialog writes: the ASAP2 file (channels with their Exportable flag, an
    ''' optional settings file) or the HTML page (open variables, an XSLT that must exist). The
    ''' other names are the same two kinds as the dialog's code calls them.
    ''' </summary>
    Public Enum DialogKind
        ASAP2 = 0
        HTML = 1
        Output_ASAPXml = ASAP2
        Output_html = HTML
        DeviceTabEditor = ASAP2
        DeviceWindowsEditor = HTML
        SETTINGS_MAY_VOID = ASAP2
        SETTING_MUST_EXIST = HTML
        OUT_INI = ASAP2
        canale = ASAP2
        signal = HTML
    End Enum

    ''' <summary>
    ''' Expert mode (the toolbar's toggle): device settings, descriptors and the memory map are
    ''' editable only while it is on. The other names read the same state.
    ''' </summary>
    Public ExpertModeActive As Boolean

    Public ReadOnly Property EditModeEnabled As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property AbilitaRibbonBar As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property SharedExpertMode As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property IsCalTypeAvailable As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    ''' <summary>
    ''' The editor's settings (DeviceSettings.XML), also read as DeviceEditorSetting and saved as
    ''' Stack_frmDeviceEditorObj.
    ''' </summary>
    Public DeviceSettingsDataSet As DataSet

    Public ReadOnly Property DeviceEditorSetting As DataSet
        Get
            Return DeviceSettingsDataSet
        End Get
    End Property

    Public ReadOnly Property Stack_frmDeviceEditorObj As DataSet
        Get
            Return DeviceSettingsDataSet
        End Get
    End Property

    ''' <summary>
    ''' The names last chosen as sources of inherited fields.
    ''' </summary>
    Public ReadOnly Property InheritSourceNames As String()
        Get
            Return VarIdentString
        End Get
    End Property

    ' The same states under the names other panels read: editing, the memory map's learn
    ' settings and error colouring follow expert mode; the field settings are the editor's
    ' settings; the source names are the inheritance sources; the compiler form is the scalings
    ' panel.
    Public ReadOnly Property Abilita_RefreshMappa As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property EditingAllowed As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property IsEditingAllowed As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property EnableTransactionMode As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property CompleteFromReducedDb As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property ImplementedByMemoryMapFlag As Boolean
        Get
            Return ExpertModeActive
        End Get
    End Property

    Public ReadOnly Property FieldSettingsDataSet As DataSet
        Get
            Return DeviceSettingsDataSet
        End Get
    End Property

    Public ReadOnly Property LiveDeviceDataSet As DataSet
        Get
            Return DeviceSettingsDataSet
        End Get
    End Property

    Public ReadOnly Property VariableSourceList As String()
        Get
            Return VarIdentString
        End Get
    End Property

    Public ReadOnly Property SourceNames As String()
        Get
            Return VarIdentString
        End Get
    End Property

    Public ReadOnly Property DevCompilerForm As ScalingsControl
        Get
            Return ScalingsControlVar
        End Get
    End Property

    Public CanBusGroupFlag As Boolean
    Public Activity_Time_Start_Value As Long

    ''' <summary>
    ''' The scalings panel, whose navigator the scaling dialogs move.
    ''' </summary>
    Public Function GetEditorForm() As ScalingsControl
        Return ScalingsControlVar
    End Function

    Public Function GetChannels() As ChannelsControl
        Return ChannelsControlVar
    End Function

    Public Sub SetChannels(ByVal value As ChannelsControl)
        ChannelsControlVar = value
    End Sub

    Public Function GetVirtualChannels() As VirtualChannelsControl
        Return VirtualChannelsControlVar
    End Function

    Public Sub SetVirtualChannels(ByVal value As VirtualChannelsControl)
        VirtualChannelsControlVar = value
    End Sub

    Public Function GetTypes() As TypesControl
        Return TypesControlVar
    End Function

    Public Sub SetTypes(ByVal value As TypesControl)
        TypesControlVar = value
    End Sub

    Public Function GetScalings() As ScalingsControl
        Return ScalingsControlVar
    End Function

    Public Sub SetScalings(ByVal value As ScalingsControl)
        ScalingsControlVar = value
    End Sub

    Public Function GetGroups() As GroupsControl
        Return GroupsControlVar
    End Function

    Public Sub SetGroups(ByVal value As GroupsControl)
        GroupsControlVar = value
    End Sub

    Public Function GetIncrements() As IncrementsControl
        Return IncrementsControlVar
    End Function

    Public Sub SetIncrements(ByVal value As IncrementsControl)
        IncrementsControlVar = value
    End Sub

    Public Function GetLimits() As LimitsControl
        Return LimitsControlVar
    End Function

    Public Sub SetLimits(ByVal value As LimitsControl)
        LimitsControlVar = value
    End Sub

    Public Function GetFormulas() As FormulasControl
        Return FormulasControlVar
    End Function

    Public Sub SetFormulas(ByVal value As FormulasControl)
        FormulasControlVar = value
    End Sub

    Public Function GetValues() As Values_Control
        Return ValuesControlVar
    End Function

    Public Sub SetValues(ByVal value As Values_Control)
        ValuesControlVar = value
    End Sub

    Public Function GetMemory() As Memory_Control
        Return MemoryControlVar
    End Function

    Public Sub SetMemory(ByVal value As Memory_Control)
        MemoryControlVar = value
    End Sub

    Public Function GetInfo() As InfoControl
        Return InfoControlVar
    End Function

    Public Sub SetInfo(ByVal value As InfoControl)
        InfoControlVar = value
    End Sub

    Public Function GetInterface() As InterfaceControl
        Return InterfaceVar
    End Function

    Public Sub SetInterface(ByVal value As InterfaceControl)
        InterfaceVar = value
    End Sub

    Public Function GetCurvesMain() As ArrayContainerControl
        Return Curves_Main_Control_Var
    End Function

    Public Sub SetCurvesMain(ByVal value As ArrayContainerControl)
        Curves_Main_Control_Var = value
    End Sub

    Public Function GetMapsMain() As ArrayContainerControl
        Return Maps_Main_Control_Var
    End Function

    Public Sub SetMapsMain(ByVal value As ArrayContainerControl)
        Maps_Main_Control_Var = value
    End Sub

    Public Function GetCuboidsMain() As ArrayContainerControl
        Return Cuboids_Main_Control_Var
    End Function

    Public Sub SetCuboidsMain(ByVal value As ArrayContainerControl)
        Cuboids_Main_Control_Var = value
    End Sub

    Public Function GetSharedAxesMain() As ArrayContainerControl
        Return SharedAxes_Main_Control_Var
    End Function

    Public Sub SetSharedAxesMain(ByVal value As ArrayContainerControl)
        SharedAxes_Main_Control_Var = value
    End Sub

    Public Function GetCurvesVar() As BpControl
        Return Curves_Var_Control_Var
    End Function

    Public Sub SetCurvesVar(ByVal value As BpControl)
        Curves_Var_Control_Var = value
    End Sub

    Public Function GetCurvesBp1() As BpControl
        Return Curves_BP1_Control_Var
    End Function

    Public Sub SetCurvesBp1(ByVal value As BpControl)
        Curves_BP1_Control_Var = value
    End Sub

    Public Function GetSharedAxesBp1() As BpControl
        Return SharedAxes_BP1_Control_Var
    End Function

    Public Sub SetSharedAxesBp1(ByVal value As BpControl)
        SharedAxes_BP1_Control_Var = value
    End Sub

    Public Function GetMapsVar() As BpControl
        Return Maps_Var_Control_Var
    End Function

    Public Sub SetMapsVar(ByVal value As BpControl)
        Maps_Var_Control_Var = value
    End Sub

    Public Function GetMapsBp1() As BpControl
        Return Maps_BP1_Control_Var
    End Function

    Public Sub SetMapsBp1(ByVal value As BpControl)
        Maps_BP1_Control_Var = value
    End Sub

    Public Function GetMapsBp2() As BpControl
        Return Maps_BP2_Control_Var
    End Function

    Public Sub SetMapsBp2(ByVal value As BpControl)
        Maps_BP2_Control_Var = value
    End Sub

    Public Function GetCuboidsVar() As BpControl
        Return Cuboids_Var_Control_Var
    End Function

    Public Sub SetCuboidsVar(ByVal value As BpControl)
        Cuboids_Var_Control_Var = value
    End Sub

    Public Function GetCuboidsBp1() As BpControl
        Return Cuboids_BP1_Control_Var
    End Function

    Public Sub SetCuboidsBp1(ByVal value As BpControl)
        Cuboids_BP1_Control_Var = value
    End Sub

    Public Function GetCuboidsBp2() As BpControl
        Return Cuboids_BP2_Control_Var
    End Function

    Public Sub SetCuboidsBp2(ByVal value As BpControl)
        Cuboids_BP2_Control_Var = value
    End Sub

    Public Function GetCuboidsBp3() As BpControl
        Return Cuboids_BP3_Control_Var
    End Function

    Public Sub SetCuboidsBp3(ByVal value As BpControl)
        Cuboids_BP3_Control_Var = value
    End Sub

End Module
End Namespace
