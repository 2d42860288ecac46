''' <summary>
''' Type codes of the curve, map and cuboid rows of a device database (the Type column).
''' </summary>
Public Module ECTCurveMapMethods

    ''' <summary>
    ''' The six shared-axes codes are those of LorneNex.CALIBRATION_VARIABLE_ECT_TYPE (62-65, 67, 68):
    ''' their breakpoints come from CalibrationSharedAxes. Return variables and function pointers have
    ''' codes of their own, outside the device types.
    ''' </summary>
    Public Enum ObjectType As Integer
        CURVEVV = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.CURVA_ASSICONDIVISI_BYTE
        MAPPV = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.MAPPA_ASSICONDIVISI_BYTE
        CUBOIDPV = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.CURVA_ASSICONDIVISI_WORD
        CUBOIDVV = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.MAPPA_ASSICONDIVISI_WORD
        YCBCB = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.CURVA_VALORISOGLIA_ASSICONDIVISI_BYTE
        YMFMF = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.MAPPA_VALORISOGLIA_ASSICONDIVISI_BYTE
        RETVAR = 90
        YPFC = 91
    End Enum

End Module

''' <summary>Calibration arrays: how an equispaced axis is laid out (RangeCorrectionModeForEquiSpacedBP).</summary>
Public Class ArrayCalibrationClass

    ''' <summary>
    ''' 0: the axis is stored before the values. The others compute it from raw 0 and 255: 1 from
    ''' min + step up to max, 2 from min up to max - step, 3 from min to max (an equispaced curve's
    ''' default, set when the database holds 0).
    ''' </summary>
    Public Enum rangeCorrectionMode As Integer
        Nocorrection = 0
        MinToMaxEquispaced = 1
        MinToMaxEquispacedTruncated = 2
        EquispacedTruncatedUsingStepAndMinimum = 3
    End Enum

End Class
