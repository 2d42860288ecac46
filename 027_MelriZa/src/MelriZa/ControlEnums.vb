Namespace MelriZa
''' <summary>
''' State of a bit-flag command control and the bit operation a write does: a set bit (on) or a
''' cleared one (off), a partial match, a disabled control, or a radio group that can't be changed.
''' </summary>
Public Enum BitOperation As Byte
    VOCE_OFF = 0
    stato0 = 0
    ClearBits = 0
    VOCE_ON = 1
    stato1 = 1
    SetBits = 1
    BIT_FLAG_ON = 1
    VOCE_INCOMPLETA = 2
    Disabled = 3
    BitsButtonAndRadioCheckedAndSignalCantModify = 4
End Enum

''' <summary>
''' The kind of a log: general (F3), manual, fixed area, the single row written at once, and the
''' strip chart's snapshot.
''' </summary>
Public Enum LogModeEnum
    GENERAL = 0
    MANUAL = 1
    FIXEDAREA = 2
    ONE = 3
    STRIPCHARTSNAPSHOT = 4
End Enum
End Namespace

Namespace MelriZa
''' <summary>
''' The kind of a display control (CtrlWinClass.tipo), under every name the files use: labels,
''' measure boxes, LEDs and bars, gauges, knobs, memory address and dump, command buttons and the
''' calibration controls (a calibration that is missing from the device reads 20 more, 123-125).
''' </summary>
Public Enum CtrlTypeEnum As Short
    OPERATING_LABEL = 1
    CTRL_DEVICE = 1
    _TEXT = 1
    MEASURE_SWITCH = 2
    _NUMERIC = 2
    FIXED_TEXT = 3
    VARIABLE_SWITCH = 4
    CTRL_LED = 4
    _LED = 4
    LEVEL_VARIABLE = 5
    _GAUGE = 5
    _POT = 6
    CT_POTENZIOMETRO = 6
    RECTANGLE = 7
    ELLIPSE = 8
    COMPLEX_VARIABLE_BUTTON = 9
    CTRL_PUSHBUTTON = 9
    FRAME = 10
    _MEMRD = 11
    VXD_TABLE = 12
    _DUMPMEM = 13
    CTRL_CHECKBUTTON = 14
    CTRL_ZERO_COMPARATOR = 15
    CTRL_ROUTINE_ACTIVATOR = 16
    CTRL_IMAGE_MIRRORING = 17
    CT_EXPORT = 20
    CT_MAIL = 21
    CT_BUS_INPUT = 22
    CALIBRATION_VARIABLE = 103
    CALIBRATION_LABEL = 103
    _CALIBVALUE = 103
    CALIBRATION_SCALAR = 104
    _CALIBCURVE = 104
    CTRL_COMPARATOR = 104
    CT_INDICATORE_PAD_X = 104
    CALIBRATION_ARRAY = 105
    _CALIBMAP = 105
    CTRL_HISTERESIS_COMPARATOR = 105
    CT_INDICATORE_PAD_X_2 = 105
    indicatore = 1
    lettura = 2
    indicatore_tielle = 3
    led = 4
    potenziometro = 6
    multilinelettura = 11
    PlotTrace = 12
    MemoryDump = 13
    grafico = 103
    CTRL_TIPO_TESTO = 1
    CTRL_TIPO_MIS = 2
    CTRL_TIPO_LED = 4
    CTRL_TIPO_GAUGE = 5
    CTRL_TIPO_POT = 6
    CTRL_TIPO_MEM = 11
    CTRL_TIPO_MEMDUMP = 13
    CTRL_TIPO_CALIBRAZIONE = 103
    CTRL_TIPO_CALIBRAZIONE_CURVA = 104
    CTRL_TIPO_CALIBRAZIONE_MAPPA = 105
    ARRAY_CALIBRAZIONE = 104
    ARRAY_CALIBRAZIONE_2D = 105
    ARRAY_MATRIX = 105
    ConfigurAzione_LISTA_CALIBRAZIONE = 103
    ConfigurAzione_LISTA_LINEARIZZAZIONE = 104
    ConfigurAzione_LISTA_TARATURA = 105
    TIPO_MANOPOLA_CAMBIO = 6
    TIPO_SLIDER_SINGOLO = 103
    TIPO_SLIDER_DOPPIO = 104
End Enum

''' <summary>How a control's value is shown (CtrlWinClass.RepresentationAndControlType).</summary>
Public Enum ECTBlockClass
    DATA_INTEGER = 0
    DATA_ANALOG = 1
    DATA_HEX = 2
    ENUM_HEX = 3
    STRING_BIN = 4
    STRING_ASCII = 5
    RAPPRESENTAZIONE_SDECIMALE = DATA_INTEGER
    RAPPRESENTAZIONE_AUTOMATICA = DATA_ANALOG
    RAPPRESENTAZIONE_ESADECIMALE = DATA_HEX
    RAPPRESENTAZIONE_ESADECIMALE_DISC = ENUM_HEX
    RAPPRESENTAZIONE_BINARIA = STRING_BIN
    RAPPRESENTAZIONE_STRINGA = STRING_ASCII
End Enum

''' <summary>A command button: a number it writes with no feedback, or a string it writes and reads back.</summary>
Public Enum DeviceType
    Gauge = 0
    numerico_ComandatoNoFeedBack = 1
    stringa_ComandataAeFeedBack = 2
End Enum

''' <summary>A display window fixed in the fixed area or floating.</summary>
Public Enum WINDOW_MODE
    FLOATING_WINDOW_MODE = 0
    FIXED_WINDOW_MODE = 1
End Enum
End Namespace
