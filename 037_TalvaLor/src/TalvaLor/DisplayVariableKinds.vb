Namespace TalvaLor
''' <summary>The ELF variable type codes (3 is a float, as GallaNor.EvneZa.IsFloat reads them).</summary>
Public Enum VarType As Byte
    UNSIGNED = 0
    SIGNED = 1
    BITFIELD = 2
    FLOAT = 3
End Enum

''' <summary>How a display control stands against the device database (CondizioneRispettoADatabase).</summary>
Public Enum ValueCondizione
    Aligned = 0
    LessThan = 1
    Changed = 2
End Enum
End Namespace
