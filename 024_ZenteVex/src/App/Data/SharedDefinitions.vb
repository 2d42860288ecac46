' Declares a value type bundling an index, length, position, active switch and flag byte per
' segment.
Namespace App.Data
Module SharedDefinitions
#Region "Segment"
    Public Structure Segment
        Public Index  As Integer
        Public Length  As Integer
        Public IsActive  As Boolean
        Public Position  As Integer
        Public Flags  As Byte
    End Structure
#End Region

End Module
End Namespace
