' Builds the device editor's whole layout in one pass. It clears the registry's nine bound flags,
' then creates each section's editor control, stores it in
' DeviceEditorControlRegistry.ControlRegistry through a Set call and reads it back through the
' matching Get call to place and dock it in that section's panel on the current descriptor. The
' four array sections (shared axes, curves, maps, cuboids) each get an ArrayContainerControl,
' whose captions, tooltips and button visibility come from VoceDiDatabaseMenu and the active
' device, plus one BpControl per axis or value tab whose four events are routed into that
' container. Every Get call depends on the Set call made before it, and each container must be
' registered before its axis controls are wired, because the handlers bind to whatever instance
' the Get call returns at that moment. InitStep is raised after each stage as a progress count.
Imports System.Math
Imports IxdeLio.BpControl
Imports IxdeLio.MAP_CODE
Imports TALDARIO.ELF
Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule

Namespace DeviceCalibration
Partial Module CalibrationImporter
    ''' <summary>
    ''' Runs straight through with no branches and no error handling. An exception in any step
    ''' leaves the sections before it built and the sections after it untouched by this call, and
    ''' the value InitStep has reached at that point shows which stage was running. Every control
    ''' used here is created new on each call.
    ''' </summary>
    Public Sub BuildEditorLayout()

        ' The first increment comes before anything is built. A value exactly one above the
        ' starting count means the failure lies in the flag reset or in creating and placing the
        ' types control, because the next increment only follows the Controls.Add for types.
        InitStep += 1
        ' All nine bound flags are set to False before any new control exists, so each flag reads
        ' False from here on until other code sets it again. This includes the limits flag, even
        ' though the limits panel is built elsewhere by AddLimitsPanel.
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagScalingsBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagLimitsBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagValuesBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagCurvesBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagSharedAxesBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagMapsBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagCuboidsBound = False
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagFormulasBound = False

        ' Types, scalings, groups, increments, formulas and values all follow one pattern. A new
        ' control is stored with its Set call, then fetched back with Get to be added to that
        ' section's own *_Sfondo panel on the current descriptor. Its navigator is then passed to
        ' SetNavigatorTooltips, and finally it is docked with Fill so it covers the panel's client
        ' area and resizes with it.
        DeviceEditorControlRegistry.ControlRegistry.SetTypes(New IxdeLio.TypesControl)
        ' Every line reads DeviceEditorHost.EditorStartup.CurrentDescriptor afresh. All panels
        ' used here, and all VoceDiDatabaseMenu lookups keyed by its Name, therefore follow
        ' whatever descriptor is current at the moment each line runs.
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Types_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetTypes())
        InitStep += 1
        ' The navigator is reached under a different member name on each control type:
        ' TypesNavigator, ScalingsNavigator, GroupsNavigator, IncrementsNavigator,
        ' Formulas_Navigator, Values_Navigator, and MyNavigator on the array containers. Each call
        ' must name the member of its own control type.
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator)
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().Dock = DockStyle.Fill
        InitStep += 1

        ' The scalings section repeats the types steps exactly, with InitStep raised once after
        ' the control is placed in its panel and once after it is docked.
        DeviceEditorControlRegistry.ControlRegistry.SetScalings(New IxdeLio.ScalingsControl)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Scalings_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetScalings())
        InitStep += 1
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetScalings().ScalingsNavigator)
        DeviceEditorControlRegistry.ControlRegistry.GetScalings().Dock = DockStyle.Fill
        InitStep += 1

        ' Groups and increments are built the same way, each adding two to InitStep, so the
        ' running count still maps one-to-one onto the stage that was reached.
        DeviceEditorControlRegistry.ControlRegistry.SetGroups(New IxdeLio.GroupsControl)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Groups_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetGroups())
        InitStep += 1
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetGroups().GroupsNavigator)
        DeviceEditorControlRegistry.ControlRegistry.GetGroups().Dock = DockStyle.Fill
        InitStep += 1

        DeviceEditorControlRegistry.ControlRegistry.SetIncrements(New IxdeLio.IncrementsControl)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Increments_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetIncrements())
        InitStep += 1
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetIncrements().IncrementsNavigator)
        DeviceEditorControlRegistry.ControlRegistry.GetIncrements().Dock = DockStyle.Fill
        InitStep += 1

        ' Formulas differ from the sections above in one way only: after docking, their control is
        ' also made visible explicitly.
        DeviceEditorControlRegistry.ControlRegistry.SetFormulas(New IxdeLio.FormulasControl)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Formulas_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetFormulas())
        InitStep += 1
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator)
        DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Dock = DockStyle.Fill

        InitStep += 1
        ' This is the only Visible assignment among the simple sections. Types, scalings, groups,
        ' increments and values keep whatever Visible value their new control starts with.
        DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Visible = True

        ' The limits panel is built by AddLimitsPanel, between formulas and values. Its InitStep
        ' increment follows the call, so a failure inside it leaves InitStep at the same value as
        ' a failure in the formulas Visible line above.
        AddLimitsPanel()
        InitStep += 1

        ' Values use the same create, place, tooltip and dock steps as the other simple sections,
        ' with Values_Navigator as the navigator.
        DeviceEditorControlRegistry.ControlRegistry.SetValues(New IxdeLio.Values_Control)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Values_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetValues())
        InitStep += 1
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator)
        DeviceEditorControlRegistry.ControlRegistry.GetValues().Dock = DockStyle.Fill
        InitStep += 1

        ' The shared axes container is counted once after creation and again after it is placed in
        ' SharedAxes_Sfondo, so InitStep separates a failure in its constructor from a failure
        ' while adding it to the panel.
        DeviceEditorControlRegistry.ControlRegistry.SetSharedAxesMain(New IxdeLio.ArrayContainerControl)
        InitStep += 1

        DeviceEditorHost.EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain())
        InitStep += 1

        ' Every array container gets the same four button captions, looked up by key through
        ' VoceDiDatabaseMenu with the current descriptor's Name. Only the Validazione caption key
        ' differs per section: CMD44 here, then CMD46, CMD47 and CMD48 for curves, maps and
        ' cuboids.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_Pulsante_CompleteWithDevice.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE")
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_pulsante_Esporta.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_EXPORT")
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_Navigator_Elimina.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")

        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().MyNavigator)
        ' SetTipoArray receives 0 for shared axes, 1 for curves, 2 for maps and 3 for cuboids. The
        ' first argument of every BpControl created for a container repeats that same number, so
        ' the two must be kept in step when a section is added or changed.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().SetTipoArray(0)
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Validazione.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD44")
        ' Button visibility comes from two device properties and one function, using the same four
        ' expressions in all four containers. Traced: with ElfOriented False, Aggiungi is shown
        ' and Validazione, CompleteWithDevice and Esporta are hidden. With ElfOriented True and
        ' ELFESTExists True, Validazione and CompleteWithDevice are shown and Aggiungi is hidden.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Validazione.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_Navigator_Aggiungi.Visible = Not (DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_Pulsante_CompleteWithDevice.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        ' VB's And evaluates both operands, so HasMatchingCalibrationType() runs even when
        ' ElfOriented is False. It is therefore called once for each of the four containers on
        ' every build, and Esporta is shown only when both sides are True.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Array_pulsante_Esporta.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And HasMatchingCalibrationType()

        InitStep += 1
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Dock = DockStyle.Fill
        InitStep += 1
        ' Each BpControl takes three arguments: the container's array number, an axis number (1 to
        ' 3, or 0 for the value control) and a name prefix that matches the axis. Padding and
        ' Margin are zeroed on the control and on the tab page that hosts it, because a docked
        ' child fills its parent's client area minus the parent's Padding. With both at zero, the
        ' control reaches the page edges.
        DeviceEditorControlRegistry.ControlRegistry.SetSharedAxesBp1(New IxdeLio.BpControl(0, 1, "BreakPoint1_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        ' The four events of the axis control are handled by methods of the container instance
        ' that GetSharedAxesMain() returns right now. AddressOf binds the delegate to that object,
        ' so storing a different shared axes container in the registry later would leave these
        ' handlers on the old one.
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().CheckExportToAsap2_Method

        ' Tabs are looked up by name on the container's ArrayTabControl. Shared axes fill only
        ' Bp1Band; no other tab of this container receives a control here, unlike curves, maps and
        ' cuboids.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1())
        ' Every axis control passes True in the fifth and sixth positions of ChangeItem for item
        ' 91, and True in the sixth position for item 92. Every Var control passes False in those
        ' same positions. Arguments left empty take the declared default of that optional
        ' parameter.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1().Dock = DockStyle.Fill
        ' Tab tooltips are set after the control is added, with keys named per axis. TAB_C_BP1
        ' serves all four containers, TAB_C_BP2 serves maps and cuboids, TAB_C_BP3 serves cuboids
        ' only, and TAB_C_VAR serves curves, maps and cuboids.
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayTabControl.Tabs("Bp1Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP1")

        InitStep += 1
        ' Curves use the same container setup as shared axes, with SetTipoArray(1) and key CMD46.
        ' Unlike shared axes, they also receive a value control on ValueBand, so two BpControls
        ' report into CurvesMain.
        DeviceEditorControlRegistry.ControlRegistry.SetCurvesMain(New IxdeLio.ArrayContainerControl)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Curves_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain())
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_Pulsante_CompleteWithDevice.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE")
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_pulsante_Esporta.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_EXPORT")
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_Navigator_Elimina.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")
        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().MyNavigator)

        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().SetTipoArray(1)
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Validazione.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD46")
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Validazione.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_Navigator_Aggiungi.Visible = Not (DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_Pulsante_CompleteWithDevice.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Array_pulsante_Esporta.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And HasMatchingCalibrationType()

        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Dock = DockStyle.Fill
        InitStep += 1

        ' CurvesBp1 is BpControl(1, 1, "BreakPoint1_"): array number 1 matches SetTipoArray(1),
        ' and axis 1 matches the Bp1Band tab it is placed on below.
        DeviceEditorControlRegistry.ControlRegistry.SetCurvesBp1(New IxdeLio.BpControl(1, 1, "BreakPoint1_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1())
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1().Dock = DockStyle.Fill
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("Bp1Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP1")

        ' The value control uses axis number 0 and the prefix Var_. It still raises the same four
        ' events into the same CurvesMain methods as Bp1, so ArrayBPXCOUNTChanged,
        ' ArrayBPPrefixStatusChanged, ReloadArrayItem and CheckExportToAsap2_Method on CurvesMain
        ' each receive calls from both controls.
        DeviceEditorControlRegistry.ControlRegistry.SetCurvesVar(New IxdeLio.BpControl(1, 0, "Var_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().CheckExportToAsap2_Method
        ' The ValueBand page gets the same zero Padding and Margin as the axis pages, so the
        ' docked Var control fills it edge to edge as well.
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar())
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().BpBar.ChangeItem(91, , , , False, False, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().BpBar.ChangeItem(92, , , , , False, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesVar().Dock = DockStyle.Fill
        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs("ValueBand").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_VAR")

        InitStep += 1

        ' Maps repeat the curves container setup with SetTipoArray(2) and key CMD47. They then add
        ' a second breakpoint axis, for three BpControls in all.
        DeviceEditorControlRegistry.ControlRegistry.SetMapsMain(New IxdeLio.ArrayContainerControl)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Maps_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain())

        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_Pulsante_CompleteWithDevice.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE")
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_pulsante_Esporta.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_EXPORT")
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_Navigator_Elimina.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")

        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().MyNavigator)

        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().SetTipoArray(2)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Validazione.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD47")
        ' Traced for a device with ElfOriented True and ELFESTExists False: Validazione, Aggiungi
        ' and CompleteWithDevice are all hidden, and Esporta is the only button that can appear,
        ' depending on HasMatchingCalibrationType().
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Validazione.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_Navigator_Aggiungi.Visible = Not (DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_Pulsante_CompleteWithDevice.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Array_pulsante_Esporta.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And HasMatchingCalibrationType()
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Dock = DockStyle.Fill

        InitStep += 1
        ' BreakPoint

        DeviceEditorControlRegistry.ControlRegistry.SetMapsBp2(New IxdeLio.BpControl(2, 2, "BreakPoint2_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        ' MapsBp2 is BpControl(2, 2, "BreakPoint2_"): array number 2 matches SetTipoArray(2), and
        ' axis 2 matches both the Bp2Band tab and the TAB_C_BP2 tooltip. Its events go to the same
        ' MapsMain methods as the Bp1 and Var controls below.
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp2Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp2Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp2Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2())
        DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2().Dock = DockStyle.Fill
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp2Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP2")

        ' Bp1 is created after Bp2 but is placed in Bp1Band. The tab name passed to Tabs, not the
        ' order of creation, decides which page each axis control lands on.
        DeviceEditorControlRegistry.ControlRegistry.SetMapsBp1(New IxdeLio.BpControl(2, 1, "BreakPoint1_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1())
        DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1().Dock = DockStyle.Fill
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("Bp1Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP1")

        ' Once this value control is wired, three controls report into MapsMain: Bp2, Bp1 and Var.
        ' Each of them forwards BPCountChanged to the same ArrayBPXCOUNTChanged method.
        DeviceEditorControlRegistry.ControlRegistry.SetMapsVar(New IxdeLio.BpControl(2, 0, "Var_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetMapsVar())
        DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().BpBar.ChangeItem(91, , , , False, False, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().BpBar.ChangeItem(92, , , , , False, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetMapsVar().Dock = DockStyle.Fill

        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs("ValueBand").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_VAR")

        InitStep += 1
        ' Cuboids use SetTipoArray(3) and key CMD48, and they are the only section with a third
        ' breakpoint axis.
        DeviceEditorControlRegistry.ControlRegistry.SetCuboidsMain(New IxdeLio.ArrayContainerControl)

        DeviceEditorHost.EditorStartup.CurrentDescriptor.Cuboids_Sfondo.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain())
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_Pulsante_CompleteWithDevice.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE")
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_pulsante_Esporta.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_EXPORT")
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_Navigator_Elimina.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")
        ' Only the cuboids container gets this ArrayBar.ChangeItem call, for item 10 with False in
        ' the third and sixth positions. The other three containers leave their ArrayBar as
        ' constructed.
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBar.ChangeItem(10, , False, , , False, , , , , )

        SetNavigatorTooltips(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().MyNavigator)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().SetTipoArray(3)

        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Validazione.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD48")
        ' Traced for a device with ElfOriented False: Esporta stays hidden whatever
        ' HasMatchingCalibrationType() returns, and only Aggiungi is shown among these four
        ' buttons.
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Validazione.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_Navigator_Aggiungi.Visible = Not (DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_Pulsante_CompleteWithDevice.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Array_pulsante_Esporta.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And HasMatchingCalibrationType()
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Dock = DockStyle.Fill
        InitStep += 1

        ' Cuboids have three breakpoint axes, created from Bp3 down to Bp1, followed by the value
        ' tab. Bp3, Bp2, Bp1 and Var are wired like the maps controls.
        DeviceEditorControlRegistry.ControlRegistry.SetCuboidsBp3(New IxdeLio.BpControl(3, 3, "BreakPoint3_") With {.Padding = New Padding(0), .Margin = New Padding(0)})
        ' Bp3 raises all four events into CuboidsMain, like every other breakpoint control in
        ' this method, and gets the same BpBar.ChangeItem calls for items 91 and 92.
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp3Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp3Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp3Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3())
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3().Dock = DockStyle.Fill
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp3Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP3")

        ' CuboidsBp2 follows the maps Bp2 pattern with array number 3, and it shares the TAB_C_BP2
        ' tooltip key with maps.
        DeviceEditorControlRegistry.ControlRegistry.SetCuboidsBp2(New IxdeLio.BpControl(3, 2, "BreakPoint2_") With {.Padding = New Padding(0), .Margin = New Padding(0)})
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp2Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp2Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp2Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2())
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2().Dock = DockStyle.Fill
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp2Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP2")

        ' CuboidsBp1 goes on Bp1Band with array number 3, the third axis control wired into
        ' CuboidsMain.
        DeviceEditorControlRegistry.ControlRegistry.SetCuboidsBp1(New IxdeLio.BpControl(3, 1, "BreakPoint1_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().CheckExportToAsap2_Method


        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp1Band").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1())
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().BpBar.ChangeItem(91, , , , True, True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().BpBar.ChangeItem(92, , , , , True, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1().Dock = DockStyle.Fill

        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("Bp1Band").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_BP1")

        ' With this value control added, CuboidsMain's four handler methods receive events from
        ' four separate controls: Bp3, Bp2, Bp1 and Var, each on its own tab.
        DeviceEditorControlRegistry.ControlRegistry.SetCuboidsVar(New IxdeLio.BpControl(3, 0, "Var_") With {.Padding = New Padding(0), .Margin = New Padding(0)})

        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().BPCountChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPXCOUNTChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().BPPrefixStatusChanged, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayBPPrefixStatusChanged
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().ReloadArrayItemFromBP, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ReloadArrayItem
        AddHandler DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().CheckExportToAsap2, AddressOf DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().CheckExportToAsap2_Method

        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Padding = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Margin = New Padding(0)
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("ValueBand").AttachedControl.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar())
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().BpBar.ChangeItem(91, , , , False, False, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().BpBar.ChangeItem(92, , , , , False, , , , , )
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsVar().Dock = DockStyle.Fill

        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs("ValueBand").Tooltip = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "TAB_C_VAR")

        ' The final increment marks the whole layout as built. If no step threw, InitStep has
        ' risen by 25 since the method began.
        InitStep += 1
    End Sub

End Module
End Namespace
