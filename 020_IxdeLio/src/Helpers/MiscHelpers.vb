Namespace Helpers
''' <summary>
''' Whether the connected interface handles CAN FD (set at the editor's start); only then the line
''' lists offer the remote CAN line.
''' </summary>
Public Module MiscHelpers
    Public IsEnabled As Boolean
End Module
End Namespace
