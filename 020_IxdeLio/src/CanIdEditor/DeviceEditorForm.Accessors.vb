Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    ' The tabs the editor adds at run time: data logger, oscilloscope (ScriptTab), memory download,
    ' interface colours and device information; DataLoggerPage to DeviceInfoPage are the same pages in that order.
    Public DataLoggerTabPage As TabPage
    Public MemoryDownloadTab As TabPage
    Public InterfaceTabPage As TabPage
    Public DeviceInfoTabPage As TabPage

    Private _mainTimer As System.Windows.Forms.Timer

    Public ReadOnly Property DataLoggerPage As TabPage
        Get
            Return DataLoggerTabPage
        End Get
    End Property

    Public ReadOnly Property OscilloscopePage As TabPage
        Get
            Return ScriptTab
        End Get
    End Property

    Public ReadOnly Property MemoryDownloadPage As TabPage
        Get
            Return MemoryDownloadTab
        End Get
    End Property

    Public ReadOnly Property InterfacePage As TabPage
        Get
            Return InterfaceTabPage
        End Get
    End Property

    Public ReadOnly Property DeviceInfoPage As TabPage
        Get
            Return DeviceInfoTabPage
        End Get
    End Property

    ''' <summary>
    ''' The data-logger tab, whose first control is the data-logger panel.
    ''' </summary>
    Public ReadOnly Property DataLoggerPanel As TabPage
        Get
            Return DataLoggerTabPage
        End Get
    End Property

    Friend Function GetMainTimer() As System.Windows.Forms.Timer
        Return _mainTimer
    End Function

    Friend Sub SetMainTimer(value As System.Windows.Forms.Timer)
        _mainTimer = value
    End Sub

    Friend Function GetCalibrationBindingSource() As System.Windows.Forms.BindingSource
        Return CalibrationBindingSource
    End Function

    Friend Sub SetCalibrationBindingSource(value As System.Windows.Forms.BindingSource)
        CalibrationBindingSource = value
    End Sub

    Friend Function GetIdListBindingSource() As System.Windows.Forms.BindingSource
        Return IdListBindingSource
    End Function

    Friend Sub SetIdListBindingSource(value As System.Windows.Forms.BindingSource)
        IdListBindingSource = value
    End Sub

    ' The virtual channels' binding source (the ID list) under the names the form reads.
    Friend Function GetVirtualChannelsSource() As BindingSource
        Return GetIdListBindingSource()
    End Function
    Friend Function BRISATIXVirtualChannelManagerBindingSource() As BindingSource
        Return GetIdListBindingSource()
    End Function

    ''' <summary>
    ''' Closing steps: the window's place is kept for the next start.
    ''' </summary>
    Private Sub chiusura_frmDeviceEditor()
        SaveWindowCoordinates()
    End Sub

    ' The binding sources of the editors, as the refreshes dispose them.
    Friend Function GetValuesEditor() As BindingSource
        Return GetValuesSource()
    End Function
    Friend Function GetTypesEditor() As BindingSource
        Return GetTypesSource()
    End Function
    Friend Function GetScalingsEditor() As BindingSource
        Return GetScalingsSource()
    End Function
    Friend Function GetIncrementsEditor() As BindingSource
        Return GetIncrementsSource()
    End Function
    Friend Function GetGroupsEditor() As BindingSource
        Return GetGroupsSource()
    End Function
    Friend Function GetLimitsEditor() As BindingSource
        Return GetLimitsSource()
    End Function
    Friend Function GetFormulasEditor() As BindingSource
        Return GetFormulasSource()
    End Function
    Friend Function GetCurvesEditor() As BindingSource
        Return GetCurvesSource()
    End Function
    Friend Function GetMapsEditor() As BindingSource
        Return GetMapsSource()
    End Function
    Friend Function GetCuboidsEditor() As BindingSource
        Return GetCuboidsSource()
    End Function
    Friend Function GetMemoryMapEditor() As BindingSource
        Return GetMemoryMapSource()
    End Function
    Friend Function GetSharedAxesEditor() As BindingSource
        Return GetCalibrationBindingSource()
    End Function
End Class
End Namespace
