Namespace ECTDbClassLibrary
Partial Public Class JalvaNo

    ''' <summary>
    ''' MemoryMap "ToDeviceVia" values beyond LorneNex.ToDeviceVia (0-4) that TalvaLor's programming
    ''' routes to an outside program: a 48 V boot device through the pseudo-programmer, or a
    ''' configured programmer executable.
    ''' </summary>
    Public Class ChannelKind
        Public Enum E
            DT48V_BOOT = 5
            EXE_PROGRAMMER = 6
        End Enum
    End Class

End Class
End Namespace
