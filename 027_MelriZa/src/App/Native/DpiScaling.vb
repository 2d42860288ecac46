' Converts pixel positions and bounds measured at the system DPI back to the 96 DPI baseline,
' reading the system DPI from user32 on every call and scaling each value by 96 over it.
Imports System.Runtime.InteropServices

Namespace App.Native
Module DpiScaling
    <DllImport("user32.dll")> _
    Private Function GetDpiForSystem() As UInteger
    End Function

    ''' <summary>
    ''' 96 DPI is the 100% baseline. At 144 DPI (150%), 300 becomes 200.
    ''' </summary>
    Public Function ScalePoint(ByVal LeftOrg As Integer, ByVal TopOrg As Integer) As Point

        Dim Dpisystem As UInteger = GetDpiForSystem()
        ' 96.0 keeps the division in floating point before CInt rounds.
        Dim LeftConv As Integer = CInt(LeftOrg * 96.0 / Dpisystem)
        Dim TopConv As Integer = CInt(TopOrg * 96.0 / Dpisystem)

        ScalePoint = New Point(LeftConv, TopConv)

    End Function

    Public Function ScaleRectangle(ByVal OrgBounds As Rectangle) As Rectangle
        Dim Dpisystem As UInteger = GetDpiForSystem()
        ' VB's / always yields a Double, so at 120 DPI k is 0.8 and a width of 250 becomes 200.
        Dim k As Double = 96 / Dpisystem


        ' Each field is rounded by CInt on its own.
        ScaleRectangle = New Rectangle(CInt(OrgBounds.X * k), CInt(OrgBounds.Y * k), CInt(OrgBounds.Width * k), CInt(OrgBounds.Height * k))
    End Function

End Module
End Namespace
