Namespace ControlConfiguration
Partial Module CalibrationWindowLoader
    ''' <summary>
    ''' The kind of a display window (and the result of opening one).
    ''' </summary>
    Public Enum WindowResult
        None = 0
        Ok
        RealChild
        MdiChild
        MdiListItem
        Standalone
        Embedded
        Chart
        Synoptic
        Programmazione
        RealTimeCharts
        NoControls
        VISUALIZZA_DATA
        ' The window's child kind as its refresh reads it: a real child is embedded in its page
        ' (FormStates.RealChild holds "embedded"), any other window places its controls directly.
        MODALITA_COMUNICAZIONE_EMBEDDED = RealChild
        MODALITA_COMUNICAZIONE_DIRECT_MULTI = None
    End Enum
End Module
End Namespace
