' Exposes the form's binding sources and tooltip component through getter and setter pairs over
' private backing fields. Most setters only store the new value, but the values, curves, maps,
' cuboids and channels setters also move two of the form's event handlers from the old source to
' the new one. In each of those, a PositionChanged handler drives navigation and a second handler
' (CurrentChanged, or DataSourceChanged for maps) drives splitter visibility. Every setter is
' synchronized on the form instance, so two setters cannot run at the same time for one form.
Namespace CanIdEditor
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the backing field as it stands, so callers get Nothing until the matching setter has
    ''' been called with a source.
    ''' </summary>
    Friend Overridable Function GetValuesSource() As System.Windows.Forms.BindingSource
        Return _valuesSource
    End Function

    ''' <summary>
    ''' Synchronized on an instance method takes a lock on the form object for the whole call, so
    ''' detaching from the old source, swapping the field and attaching to the new one happen as one
    ''' step with respect to the other synchronized setters.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetValuesSource(value As System.Windows.Forms.BindingSource)
        ' New delegate objects are built on every call. RemoveHandler still works because
        ' delegates compare equal by target object and method, so these fresh delegates match the
        ' ones an earlier call added.
        Dim positionHandler As New System.EventHandler(AddressOf OnCalibrationValueNavigation)
        Dim currentHandler As New System.EventHandler(AddressOf UpdateValuesSplitterVisibility)
        Dim source As System.Windows.Forms.BindingSource = _valuesSource
        ' On the first call the field is Nothing, so there is nothing to detach. Without this
        ' check, RemoveHandler would be called on a null reference.
        If source IsNot Nothing Then
            RemoveHandler source.PositionChanged, positionHandler
            RemoveHandler source.CurrentChanged, currentHandler
        End If
        ' If value is Nothing, the form is left with no values source and no handlers attached. If
        ' value is the same object already held, its handlers were just removed and are added
        ' back, so it ends with one subscription each rather than two.
        _valuesSource = value
        source = _valuesSource
        If source IsNot Nothing Then
            AddHandler source.PositionChanged, positionHandler
            AddHandler source.CurrentChanged, currentHandler
        End If
    End Sub

    Friend Overridable Function GetTypesSource() As System.Windows.Forms.BindingSource
        Return _typesSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetTypesSource(value As System.Windows.Forms.BindingSource)
        ' Stores the value only. No events are wired, so moving through this source does not call
        ' any navigation or splitter handler from this class.
        _typesSource = value
    End Sub

    Friend Overridable Function GetScalingsSource() As System.Windows.Forms.BindingSource
        Return _scalingsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetScalingsSource(value As System.Windows.Forms.BindingSource)
        _scalingsSource = value
    End Sub

    Friend Overridable Function GetIncrementsSource() As System.Windows.Forms.BindingSource
        Return _incrementsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetIncrementsSource(value As System.Windows.Forms.BindingSource)
        _incrementsSource = value
    End Sub

    Friend Overridable Function GetGroupsSource() As System.Windows.Forms.BindingSource
        Return _groupsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetGroupsSource(value As System.Windows.Forms.BindingSource)
        _groupsSource = value
    End Sub

    Friend Overridable Function GetLimitsSource() As System.Windows.Forms.BindingSource
        Return _limitsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetLimitsSource(value As System.Windows.Forms.BindingSource)
        _limitsSource = value
    End Sub

    Friend Overridable Function GetFormulasSource() As System.Windows.Forms.BindingSource
        Return _formulasSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetFormulasSource(value As System.Windows.Forms.BindingSource)
        _formulasSource = value
    End Sub

    Friend Overridable Function GetCurvesSource() As System.Windows.Forms.BindingSource
        Return _curvesSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetCurvesSource(value As System.Windows.Forms.BindingSource)
        ' Same detach-then-attach order as the values source. Position changes drive array
        ' navigation, and current-item changes drive the curves splitter.
        Dim positionHandler As New System.EventHandler(AddressOf OnCalibrationArrayNavigation)
        Dim currentHandler As New System.EventHandler(AddressOf UpdateCurvesSplitterVisibility)
        Dim source As System.Windows.Forms.BindingSource = _curvesSource
        If source IsNot Nothing Then
            RemoveHandler source.PositionChanged, positionHandler
            RemoveHandler source.CurrentChanged, currentHandler
        End If
        _curvesSource = value
        source = _curvesSource
        If source IsNot Nothing Then
            AddHandler source.PositionChanged, positionHandler
            AddHandler source.CurrentChanged, currentHandler
        End If
    End Sub

    Friend Overridable Function GetMapsSource() As System.Windows.Forms.BindingSource
        Return _mapsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetMapsSource(value As System.Windows.Forms.BindingSource)
        ' Unlike the other wiring setters, the second handler here listens to DataSourceChanged
        ' rather than CurrentChanged. Maps splitter visibility is therefore re-evaluated when the
        ' underlying data source is replaced, not when the current item moves. Navigation still
        ' follows PositionChanged.
        Dim positionHandler As New System.EventHandler(AddressOf OnCalibrationMapNavigation)
        Dim dataSourceHandler As New System.EventHandler(AddressOf UpdateMapsSplitterVisibility)
        Dim source As System.Windows.Forms.BindingSource = _mapsSource
        If source IsNot Nothing Then
            ' The handlers are removed from the old maps source before the field changes.
            ' Otherwise the old source would keep calling into the form, and the form would stay
            ' referenced by it.
            RemoveHandler source.PositionChanged, positionHandler
            RemoveHandler source.DataSourceChanged, dataSourceHandler
        End If
        _mapsSource = value
        source = _mapsSource
        If source IsNot Nothing Then
            AddHandler source.PositionChanged, positionHandler
            AddHandler source.DataSourceChanged, dataSourceHandler
        End If
    End Sub

    Friend Overridable Function GetCuboidsSource() As System.Windows.Forms.BindingSource
        Return _cuboidsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetCuboidsSource(value As System.Windows.Forms.BindingSource)
        ' Same detach-then-attach order. Position changes drive cuboid navigation, and
        ' current-item changes drive the cuboids splitter.
        Dim positionHandler As New System.EventHandler(AddressOf OnCalibrationCuboidNavigation)
        Dim currentHandler As New System.EventHandler(AddressOf UpdateCuboidsSplitterVisibility)
        Dim source As System.Windows.Forms.BindingSource = _cuboidsSource
        If source IsNot Nothing Then
            RemoveHandler source.PositionChanged, positionHandler
            RemoveHandler source.CurrentChanged, currentHandler
        End If
        _cuboidsSource = value
        source = _cuboidsSource
        If source IsNot Nothing Then
            AddHandler source.PositionChanged, positionHandler
            AddHandler source.CurrentChanged, currentHandler
        End If
    End Sub

    Friend Overridable Function GetChannelsSource() As System.Windows.Forms.BindingSource
        Return _channelsSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetChannelsSource(value As System.Windows.Forms.BindingSource)
        ' OnChannelsNavigatorMoveNext is attached to PositionChanged, so it runs on every position
        ' change, whether the position moved forward, backward or jumped. It is not limited to
        ' next-record moves.
        Dim positionHandler As New System.EventHandler(AddressOf OnChannelsNavigatorMoveNext)
        Dim currentHandler As New System.EventHandler(AddressOf UpdateChannelsSplitterVisibility)
        Dim source As System.Windows.Forms.BindingSource = _channelsSource
        If source IsNot Nothing Then
            RemoveHandler source.PositionChanged, positionHandler
            RemoveHandler source.CurrentChanged, currentHandler
        End If
        ' The same rules as the other wiring setters apply here. Passing Nothing only detaches,
        ' and passing the current source re-attaches it once.
        _channelsSource = value
        source = _channelsSource
        If source IsNot Nothing Then
            AddHandler source.PositionChanged, positionHandler
            AddHandler source.CurrentChanged, currentHandler
        End If
    End Sub

    Friend Overridable Function GetMemoryMapSource() As System.Windows.Forms.BindingSource
        Return _memoryMapSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetMemoryMapSource(value As System.Windows.Forms.BindingSource)
        ' Stores the value without wiring any events. Changes to the memory map source do not
        ' reach this form through this class.
        _memoryMapSource = value
    End Sub

    ''' <summary>
    ''' Returns the form's tooltip component. The setter below replaces the reference only; tips
    ''' already assigned on the old component are not copied to the new one.
    ''' </summary>
    Friend Overridable Function GetToolTipComponent() As System.Windows.Forms.ToolTip
        Return _helpTips
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetToolTipComponent(value As System.Windows.Forms.ToolTip)
        _helpTips = value
    End Sub

    Friend Overridable Function GetMemoryDownloadSource() As System.Windows.Forms.BindingSource
        Return _memoryDownloadSource
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Friend Overridable Sub SetMemoryDownloadSource(value As System.Windows.Forms.BindingSource)
        ' Stores the value only, like the other non-wiring setters. Position or current-item
        ' changes on this source call no handler defined here.
        _memoryDownloadSource = value
    End Sub

    ''' <summary>
    ''' These public WithEvents fields can be reassigned by any code. Assigning a new Label moves
    ''' any Handles-clause handlers on the field to the new instance and detaches them from the old
    ''' one.
    ''' </summary>
    Public WithEvents LABEL_V_ENABLEAUTOVALIDATION As System.Windows.Forms.Label
    Public WithEvents LABEL_V_LASTVALIDATIONRESULT As System.Windows.Forms.Label
End Class
End Namespace
