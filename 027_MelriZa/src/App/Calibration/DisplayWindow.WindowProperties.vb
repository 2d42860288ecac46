Imports AppState
Imports MelriZa

Namespace App.Calibration
Partial Friend Class DisplayWindow
    ''' <summary>A window of the fixed area: it stands on the hidden page, shown on every page.</summary>
    Public ReadOnly Property IsFixedArea As Boolean
        Get
            Return Subtitle = ZenmeRix.MainModule.GetHiddenTabName()
        End Get
    End Property

    ''' <summary>The fixed area's windows are the ones the background (fixed area) log records.</summary>
    Public ReadOnly Property IsBackgroundLogWindow As Boolean
        Get
            Return IsFixedArea
        End Get
    End Property

    ''' <summary>The log of the strip chart's snapshot, Nothing when none runs.</summary>
    Public Property StripChartLog As LogClass
        Get
            Return _log
        End Get
        Set(value As LogClass)
            _log = value
        End Set
    End Property

    ''' <summary>The value editors of the window's controls, by control key.</summary>
    Public ReadOnly Property ValueWriters As Dictionary(Of String, ValueWriterClass)
        Get
            Return _editorsByKey
        End Get
    End Property

    Public Function HasValueWriters() As Boolean
        Return _editorsByKey.Count > 0
    End Function

    ''' <summary>Locked while a log records the window.</summary>
    Public IsLocked As Boolean

    ''' <summary>The privilege level the window was saved with (0 none).</summary>
    Public LivelloPrivilegio As Integer

    ''' <summary>Docked as a tab of a page (no form of its own).</summary>
    Public Function IsDocked() As Boolean
        Return ChildForm Is Nothing AndAlso OtherContent IsNot Nothing
    End Function

    ''' <summary>1 while the window is in edit mode, else 0.</summary>
    Public Function EditMode() As Integer
        Return If(DisplayState.FormStates(WindowIndex).Modifica_Abilitata, 1, 0)
    End Function

    ''' <summary>Draws the window's controls again (their slots are rebuilt when forced).</summary>
    Public Sub RefreshVisibleContent(ByVal force As Boolean)
        If force Then RefreshView()
        If ContentPanel IsNot Nothing Then ContentPanel.Invalidate(True)
    End Sub

    ''' <summary>Brings the window to the front (its form, or its tab when docked).</summary>
    Public Sub Activate()
        Visible = True
        If ChildForm IsNot Nothing Then
            DirectCast(ChildForm, Form).Activate()
        ElseIf ContentPanel IsNot Nothing Then
            ContentPanel.Focus()
        End If
        IsActive = True
    End Sub

    Public Sub SetVisible(ByVal value As Boolean)
        Visible = value
    End Sub

    ''' <summary>Shown or hidden with its page.</summary>
    Public Sub SetPageVisible(ByVal value As Boolean)
        Visible = value
    End Sub

    Public Sub ShowWindow()
        Visible = True
    End Sub

    Public Sub ShowDisplay()
        Visible = True
    End Sub

    ''' <summary>The window is the active one of its page.</summary>
    Public Sub SetSelected(ByVal value As Boolean)
        IsActive = value
        If value Then Activate()
    End Sub

    ''' <summary>The result of the last read of one of the window's controls.</summary>
    Public LastReadSucceeded As Boolean

    Public Sub NotifyReadOk()
        LastReadSucceeded = True
    End Sub

    Public Sub NotifyReadFailed()
        LastReadSucceeded = False
    End Sub
End Class
End Namespace

Namespace App.Calibration
Partial Friend Class DisplayWindow
    ''' <summary>A double click on a measure box edits its value.</summary>
    Public Sub OnMeasureDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim found As Boolean
        Dim ctrl As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(DirectCast(sender, Controllo_tipo_misura).CtrlWinKey, found)
        If found Then EditMeasureValue(ctrl)
    End Sub

    ''' <summary>A double click on a gauge edits its value.</summary>
    Public Sub OnGaugeDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim owner As Control = DirectCast(sender, Control)
        Do While owner IsNot Nothing AndAlso Not TypeOf owner Is ControlTypes.IGaugeControl
            owner = owner.Parent
        Loop
        If owner Is Nothing Then Exit Sub
        Dim found As Boolean
        Dim ctrl As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(DirectCast(owner, ControlTypes.IGaugeControl).CtrlWinKey, found)
        If found Then EditMeasureValue(ctrl)
    End Sub

    ''' <summary>The strip chart is drawn again after a change of its channels' colours or limits.</summary>
    Public Sub ReLoadSubImageAfterChange(ByVal redraw As Boolean)
        If RealTimeStripChartObject Is Nothing Then Exit Sub
        RealTimeStripChartObject.LoadChannels()
        If redraw Then RealTimeStripChartObject.LayoutChart()
    End Sub

    ''' <summary>Selects or deselects one control of the window.</summary>
    Public Sub SelectControl(ByVal ctrl As VallaLin.CtrlWinClass, ByVal selected As Boolean)
        ' The window's own control of that key (the search hands a copy of it).
        For Each own As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            If own.MyKeyInCollection = ctrl.MyKeyInCollection Then own.Selected = selected
        Next
        RefreshSelection(1, False)
    End Sub

    ''' <summary>The strip chart presenter of the window.</summary>
    Public Function GetStripChart() As StripChartDisplays.StripChartHost.StripChartPresenter
        Return RealTimeStripChartObject
    End Function

    ''' <summary>
    ''' Mouse and editing events are handled only once the window has been loaded completely (the
    ''' same test the other handlers make on FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE).
    ''' </summary>
    Public Function IsEditorReady() As Boolean
        Return AppState.DisplayState.FormStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE
    End Function

    ''' <summary>The calibration session strip of the window's panel is shown.</summary>
    Public Function IsSessionStripVisible() As Boolean
        Return ContentPanel IsNot Nothing AndAlso ContentPanel.GetCalibrationSessionStrip() IsNot Nothing AndAlso ContentPanel.GetCalibrationSessionStrip().Visible
    End Function
End Class
End Namespace
