Namespace IxdeLio
Partial Class BpControl

    ''' <summary>
    ''' A field of the axis (such as its breakpoint count), read as GetItemValue reads it.
    ''' </summary>
    Friend Function GetStatisticValue(ByVal name As String) As Object
        Return GetItemValue(name)
    End Function
End Class
End Namespace
