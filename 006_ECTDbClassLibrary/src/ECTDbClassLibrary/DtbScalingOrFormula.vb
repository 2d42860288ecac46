' Holds a formula ID and text, a scaling ID, two integer limit settings and a
' GallaNor.ScaleConverter. Clone copies every field, then swaps the shared converter reference for
' the one returned by scaling.Clone.
Namespace ECTDbClassLibrary
Public Class DtbScalingOrFormula
    Implements System.ICloneable
    Public FormulaID As String
    Public Formula As String
    Public ScalingID As String
    Public LimitType As Integer
    Public LimitMode As Integer
    Public scaling As New GallaNor.ScaleConverter

    Public Sub New()

        scaling = New GallaNor.ScaleConverter
    End Sub
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim ris As DtbScalingOrFormula = DirectCast(Me.MemberwiseClone(), DtbScalingOrFormula)
        ris.scaling = CType(scaling.Clone, GallaNor.ScaleConverter)
        Return ris
    End Function
End Class
End Namespace
