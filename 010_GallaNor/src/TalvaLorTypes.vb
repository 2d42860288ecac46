''' <summary>
''' Descriptor object types as TalvaLor's calibration code names them, by the type codes the device
''' database stores (CalibrationValues/Curves/Maps/Cuboids "Type", see ECTCalibrationMethods): curves
''' 2 (fixed point, may be equispaced) and 4 (float), maps 3 and 5, shared axes 60/61, arrays with
''' shared axes 62-65/67/68, arrays without axes 72-75, the name field 50, the checksum 10; 70 and 71
''' are types the descriptor reader has no code for.
''' </summary>
Public Enum TipoDescrittoreEnum
    rectangular_table_of_fixedpoint = 2
    cuboidal_table_of_fixedpoint = 3
    rectangular_table_of_float = 4
    cuboidal_table_of_float = 5
    file = 10
    string_uint8 = 50
    rectangular_axis_of_sint16 = 60
    rectangular_axis_of_sint32 = 61
    vectorial_rectangular_axis_of_sint16 = 62
    cuboidal_axis_of_sint16 = 63
    vectorial_rectangular_axis_of_sint32 = 64
    vectorial_cuboidal_table_of_sint16 = 65
    rectangular_table_of_uint16 = 67
    cuboidal_table_of_uint16 = 68
    vectorial_rectangular_table_of_uint16 = 72
    vectorial_cuboidal_table_of_uint16 = 73
    vectorial_rectangular_table_of_uint32 = 74
    vectorial_cuboidal_table_of_uint32 = 75
    CylindricalTable_of_uint32 = 70
    cuboidal_table_of_sint32 = 71
End Enum

''' <summary>
''' DeviceMapClass.SourceError: 0 when the device's source id was read and matches, 1 when it does
''' not match or could not be read, 2 when the device has no source id.
''' </summary>
Public Enum SourceError
    NO_ERROR = 0
    NOT_FOUND = 1
    NO_SOURCE_ID = 2
End Enum

Partial Public Module EvneZa
    ''' <summary>
    ''' PassaggioDatiEditazioneCalibrazione.ECTModifierClientID: who sends a calibration packet to the
    ''' main menu (1 the main menu itself, 2 the calibration editor, 3 the displays, 4 the programmer).
    ''' </summary>
    Public Enum ECTModifierClientIDEnum
        MainMenu = 1
        CalibrationEditor = 2
        Displays = 3
        EngFDT = 4
    End Enum
End Module
