Imports System.Runtime.InteropServices

Public NotInheritable Class StringUtilities
    ''' <summary>Address of a native UTF-16 copy of s, for the native calls that take a file name.</summary>
    Public Shared Function GetStringAddress(ByVal s As String) As IntPtr
        Return Marshal.StringToHGlobalUni(s)
    End Function
End Class
