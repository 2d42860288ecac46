''' <summary>The three animation channels of a calibration window (indices of Calibration.CanaliAnimazioni).</summary>
Public Enum EN_canale
    Canale_1_UIB1 = 0
    Canale_2_UIB2 = 1
    Canale_3_UIB3 = 2
End Enum
