' Converts coordinates from the system DPI back to 96-DPI units by multiplying them by 96 / dpi,
' where dpi comes from user32's GetDpiForSystem.
Imports System.Runtime.InteropServices

Namespace DpiScaling
Module DpiScaleHelper
    <DllImport("user32.dll", EntryPoint:="GetDpiForSystem")>
    Private Function GetDpiForSystem() As UInt32

    End Function
    Public Function ScalePoint(pointX As Integer, pointY As Integer) As System.Drawing.Point
        Dim dpi As UInt32 = GetDpiForSystem()
        ' At 144 DPI, 150 becomes 150 * 96 / 144 = 100, and CInt rounds any fractional result.
        Dim x As Integer = CInt((pointX * 96.0 / dpi))
        Dim y As Integer = CInt((pointY * 96.0 / dpi))
        Dim p As New System.Drawing.Point(x, y)
        Return p

    End Function
    Public Function ScaleRectangle(source As System.Drawing.Rectangle) As System.Drawing.Rectangle
        Dim dpi As UInt32 = GetDpiForSystem()
        Dim r As Double = 96.0 / dpi
        ' Each Double product is converted implicitly to Integer when the rectangle is built.
        Dim rect As New System.Drawing.Rectangle((source.X * r), source.Y * r, source.Width * r, source.Height * r)
        Return rect
    End Function
End Module
End Namespace
