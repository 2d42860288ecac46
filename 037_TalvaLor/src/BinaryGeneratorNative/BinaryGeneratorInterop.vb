' Declares entry points of a native binary-generation library for managed callers. The generator
' variants take file names as strings or as raw pointers, or take in-memory byte buffers, and all
' of them return a Short status. Strings marked VBByRefStr are passed by reference, so the native
' call can write back into them. BinaryGeneratorGetErrorMsg takes a Short code and writes its text
' into a caller-supplied string of the stated length.
Imports System.Runtime.InteropServices
Namespace BinaryGeneratorNative
Module BinaryGeneratorInterop
    Friend Declare Function binaryGenerator Lib "bingen.dll" (ByRef parIni_IN As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ecuInfo_IN As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef fileNameIn_IN As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef fileNameOut_OUT As String, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' V2 adds parIni_IN_Size, passed by value ahead of parIni_IN, which is still passed by
    ''' reference as a single Integer.
    ''' </summary>
    Friend Declare Function binaryGeneratorV2 Lib "bingen.dll" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ecuInfo_IN As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef fileNameIn_IN As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef fileNameOut_OUT As String, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' The Unicode variants take file names as raw IntPtr values, so the caller must allocate and
    ''' free that unmanaged memory; only ecuInfo_IN is still marshalled as VBByRefStr.
    ''' </summary>
    Friend Declare Function binaryGeneratorUnicode Lib "bingen.dll" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ecuInfo_IN As String, ByVal fileNameIn_IN As IntPtr, ByVal fileNameOut_OUT As IntPtr, ByRef flagCrypt_OUT As Byte) As Short
    Friend Declare Function binaryGeneratorUnicodeV2 Lib "bingen.dll" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ecuInfo_IN As String, ByVal fileNameIn_IN As IntPtr, ByVal fileNameOut_OUT As IntPtr, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' The buffers are passed as their first Byte by reference, with lenBufferIn by value and
    ''' lenBufferOut by reference so the call can update it; the Alias maps this name to the
    ''' lower-case export.
    ''' </summary>
    Friend Declare Function BinaryGeneratorBufferV2 Lib "bingen.dll" Alias "binaryGeneratorBufferV2" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ecuInfo_IN As String, ByRef bufferIn_IN As Byte, ByVal lenBufferIn As Integer, ByRef bufferOut_OUT As Byte, ByRef lenBufferOut As Integer, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' V4 returns the output as an IntPtr set by the native call instead of filling a
    ''' caller-supplied Byte buffer.
    ''' </summary>
    Friend Declare Function binaryGeneratorBufferV4 Lib "bingen.dll" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ecuInfo_IN As String, ByRef bufferIn_IN As Byte, ByVal lenBufferIn As Integer, ByRef bufferOut_OUT As IntPtr, ByRef lenBufferOut As Integer, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' Private, so it can be called only inside this module; it reports an output length through
    ''' lenBufferOut.
    ''' </summary>
    Private Declare Function getSizeBufferOut Lib "bingen.dll" (ByRef parIni_IN As Integer, ByVal lenBufferIn As Integer, ByRef lenBufferOut As Integer) As Short
    Friend Declare Function isGoodInterface Lib "bingen.dll" () As Short
    Friend Declare Function dongleContainKeys Lib "bingen.dll" () As Short
    Friend Declare Function dongleIsConnected Lib "bingen.dll" () As Short
    Friend Declare Sub BinaryGeneratorGetErrorMsg Lib "bingen.dll" Alias "binaryGenerator_getErrorMsg" (ByVal errorCode As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef errorMsg As String, ByVal errorMsgLength As Short)
End Module
End Namespace
