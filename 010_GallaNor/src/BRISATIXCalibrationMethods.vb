' Exposes two entry points of the native lib_s19tobin.dll to managed code, passing strings as ANSI
' by-reference buffers so that native writes reach the caller.
Imports System.Runtime.InteropServices


Partial Public Module BRISATIXCalibrationMethods

    ''' <summary>
    ''' SetLastError lets callers read Marshal.GetLastWin32Error right after this call.
    ''' </summary>
    <DllImport("lib_s19tobin.dll", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, EntryPoint:="s19tobin_doConversionEB")>
    Friend Function s19tobin_doConversionEB(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef p0 As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef p1 As String, p2 As Byte, ByRef p3 As UInt32, ByRef p4 As UInt32) As Integer
    End Function

    <DllImport("lib_s19tobin.dll", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, EntryPoint:="s19tobin_getErrorMsg")>
    Friend Function s19tobin_getErrorMsg(p0 As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef p1 As String, p2 As Integer) As Integer
    End Function

End Module
