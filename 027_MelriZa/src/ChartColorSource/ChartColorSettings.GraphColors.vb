Namespace ChartColorSource
Partial Module ChartColorSettings
    ''' <summary>The colours (OLE) and highlighted-line width of the calibration tables' charts.</summary>
    Public Structure GraphColors
        Public BackColor As Integer
        Public GridColor As Integer
        Public LinesColor As Integer
        Public HLineColor As Integer
        Public CursorColor As Integer
        Public CurrentValueColor As Integer
        Public HLineThickness As Short
    End Structure

    ''' <summary>The colours the charts are drawn with (the strip chart's defaults until changed).</summary>
    Public GRAPH_DATA_STRUCT As GraphColors = New GraphColors With {
        .BackColor = ChartColorValues.Sfondo_strip, .GridColor = ChartColorValues.LightBlueStrip,
        .LinesColor = ChartColorValues.GreenStrip, .HLineColor = ChartColorValues.RedCursor,
        .CursorColor = ChartColorValues.CursorColor, .CurrentValueColor = ChartColorValues.BlueValCursor,
        .HLineThickness = ChartColorValues.Spessore_linea_strip}

    ''' <summary>The copy the colour dialog edits; it becomes GRAPH_DATA_STRUCT on OK.</summary>
    Public EDIT_Graph_STRUCT As GraphColors
End Module
End Namespace
