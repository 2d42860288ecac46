Namespace ObjectHandles
Module HandleRegistry

    Structure HandleEntry
        Dim Handle As System.IntPtr
        Dim Key As Long
        Dim Value As Object
    End Structure

    ''' <summary>
    ''' Starts empty so UBound returns -1 and the first search loop runs zero times.
    ''' </summary>
    Private Entries As HandleEntry() = New HandleEntry() {}

    'SUBROUTINE:	SetValue
    'PURPOSE:	This subroutine was implemented to preserve as much memory as possible.
    '			So, a larger structure will not be stored in memory for each discrete device time sample.
    Public Sub SetValue(ByVal pDevice As IntPtr, ByVal pCount As Long, ByVal pObject As Object)
        Dim lIndex, lTopIndex As Integer
        lTopIndex = UBound(Entries)
        For lIndex = 0 To lTopIndex
            ' A match needs both the same handle and the same count.
            If Entries(lIndex).Handle.Equals(pDevice) And Entries(lIndex).Key = pCount Then
                Entries(lIndex).Value = pObject
                Exit Sub
            End If
        Next
        ' Each new pair grows the array by one, keeping earlier entries in order.
        ReDim Preserve Entries(UBound(Entries) + 1)
        lIndex = UBound(Entries)
        Entries(lIndex).Handle = pDevice
        Entries(lIndex).Key = pCount
        Entries(lIndex).Value = pObject
    End Sub

    'FUNCTION:	Fetch_Object_by_Device_Time
    'PURPOSE:	This function was implemented to preserve as much memory as possible.
    '			So, a larger structure will not be stored in memory for each discrete device time sample.
    Function Fetch_Object_by_Device_Time(ByVal pDevice As IntPtr, ByVal pCount As Long) As Object
        Dim lIndex, lTopIndex As Integer
        lTopIndex = UBound(Entries)
        For lIndex = 0 To lTopIndex
            If Entries(lIndex).Handle.Equals(pDevice) And Entries(lIndex).Key = pCount Then
                Return Entries(lIndex).Value
            End If
        Next
        ' An unknown pair returns a boxed Integer zero rather than Nothing, so a stored zero looks
        ' the same.
        Return 0
    End Function

End Module
End Namespace
