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
        MODALITA_COMUNICAZIONE_EMBEDDED
        MODALITA_COMUNICAZIONE_DIRECT_MULTI
        VISUALIZZA_DATA
    End Enum
End Module
End Namespace
