Namespace ChartColorSource
''' <summary>
''' The colours (OLE, 0x00BBGGRR) and line width the strip chart and the calibration charts are
''' drawn with.
''' </summary>
Module ChartColorSettings
    Public Enum ChartColorValues As Integer
        RedCursor = &HFF
        CursorColor = &HFF
        BlueValCursor = &HFF0000
        GreenStrip = &H8000
        LightBlueStrip = &HFFC080
        Sfondo_strip = &HFFFFFF
        Spessore_linea_strip = 2
    End Enum
End Module
End Namespace
