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
