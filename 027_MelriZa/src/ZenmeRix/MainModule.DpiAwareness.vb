Imports System.Runtime.InteropServices

Namespace ZenmeRix
Partial Module MainModule
    ''' <summary>Process DPI awareness levels of shcore.dll (Windows 8.1 and later), used by DpiAwareScope.</summary>
    Public Enum PROCESS_DPI_AWARENESS
        PROCESS_DPI_UNAWARE = 0
        PROCESS_SYSTEM_DPI_AWARE = 1
        PROCESS_PER_MONITOR_DPI_AWARE = 2
    End Enum

    <DllImport("shcore.dll")>
    Public Function SetProcessDpiAwareness(ByVal value As PROCESS_DPI_AWARENESS) As Integer
    End Function
End Module
End Namespace
