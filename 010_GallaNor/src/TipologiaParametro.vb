''' <summary>
''' The older parameter type codes (OggettoDescrittoreClass.tipo) that the calibration editor's value text and byte
''' writers (034 CalibrationGridModule.ValueWriters) select on. The single-value codes are the ones its type label hands to the value
''' text: the text object 6, the bit field 9 and the plain value 1, as the value editor (CalibrationGridModule.ObjectValueEdit) edits
''' those types, then 12-20, 22-30 in order. The map of 1-byte cells (descriptor type 3: the BP1 axis, the BP2 axis, then the
''' cells row by row) is the first multi-value code, whose writer lays those bytes out so (an ECSX import of a map writes its
''' cells through it); the other multi-value writer codes belong to no current descriptor type and follow above them.
''' </summary>
Public Enum TipologiaParametro
    CALDIR_EEP_ASSSOLUTO_SINGOLO_VALORE_SCALED = 6
    SINGLE_VALUE_WITH_CALIBRATION_RANGE_VAR = 9
    SINGOLO_VALORE_SENZA_CALIBRAZIONE = 1
    RAW_X = 12
    INGEG_X = 13
    INGEG_X1 = 14
    INGEG_X2 = 15
    INGEG_Y = 16
    INGEG_Y1 = 17
    INGEG_Y2 = 18
    INGEG_Z = 19
    SINGLE_RAW_X_LIM = 20
    SINGLE_RAW_X_LIM2 = 22
    SINGLE_RAW_Y_LIM = 23
    SINGLE_RAW_Y_LIM1 = 24
    SINGLE_RAW_Y_LIM2 = 25
    CALC_STATUS = 26
    DELTA_X_BPm1_Bp0 = 27
    DELTA_X_BPm2_Bp1 = 28
    DELTA_X_BPm3_Bp2 = 29
    ECHO_SOGLIA_RICHIESTO = 30
    CALDIR_EEP_ASS_MULTIPLO_VALORE_VAR = 3
    CALDIR_EEP_ASSSOLUTO_MULTIPLO_LEGGI1_VALORE_SCALED_WORDINV_Stack96 = 201
    CALDIR_EEP_ASSOLUTO_MULTIPLO_LEGGI1_VALORE_VAR = 202
    CALDIR_EEP_ASSSOLUTO_MULTIPLO_VALORE_ARPW18 = 203
    CALDIR_EEP_RPA_MULTIPLO_VALORE_VAR = 204
    VALUE_2BYTE_FIRST_BP1COUNTXBP2COUNT_VAR = 205
    VALUE_2BYTE_FIRST_VAR = 206
    CALDIR_EE_START_ADDRESS_VAR = 207
    ZERO = 208
    MULTIPLE_SUB_FUNCTION_OPTION = 209
    FIX_CALDIR_EEP_ASS_MULTIPLO_PRIMA_WORD = 210
    CALDIR_EE_INSERT_PASSWORD_VAR = 211
    MULTIPLE_SUB_FUNCTION_OPTION_VIC = 212
    MULTIPLE_SUB_FUNCTION_OPTION_LINKED = 213
    PASSWORD_SETTINGS = 214
    FATTORE_D_CORREZIONE = 215
    TYPE_OF_BP_POSITION = 216
    BPnCORR_2BYTES = 217
End Enum

''' <summary>
''' How a calibration's table is held (CalibrationInfoClass.TabelType): 0 a file's table, held whole (the basic data),
''' 1 the ECU's memory table, read object by object as it is shown (progressive, the raw data).
''' </summary>
Public Enum GlobalRawDataTabelType
    BASICDATATABEL = 0
    RAWDATATABEL = 1
    ' The calibration editor's names of the ECU's calibration table (its online writes, its duplicate check).
    CalibrationTable = RAWDATATABEL
    Calibration = RAWDATATABEL
    ' The comparison's names: a file's table (held whole) and the ECU's calibration, read whole before it is compared.
    fcode = BASICDATATABEL
    taratura = RAWDATATABEL
    adc = RAWDATATABEL
    PROGRESSIVO = RAWDATATABEL
    ' (clone copies into a file's table byte by byte, and writes an ECU's progressive table to the ECU)
    BY_POINTS = BASICDATATABEL
    CompleteTable = BASICDATATABEL
    VariableLength = RAWDATATABEL
    Array = RAWDATATABEL
End Enum

Partial Public Module ECTCalibrationMethods
    ''' <summary>The calibration editor's names of the table kinds (GlobalRawDataTabelType): offset/gain tables are read by points.</summary>
    Public Enum TabelTypeGenerator
        Complete = GlobalRawDataTabelType.BASICDATATABEL
        OffsetGain = GlobalRawDataTabelType.RAWDATATABEL
    End Enum
End Module
