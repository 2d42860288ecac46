Namespace IxdeLio
Partial Public Class Memory_Control

    Private Sub SetCurrentMemoryArea(ByVal index As Integer)
        OnTypeComboBoxChange(index)
    End Sub

    Private Sub ChangeEepromModelItemSelection(ByVal index As Integer)
        OnTypeComboBoxChange(index)
    End Sub

    ''' <summary>
    ''' A row picked in the memory-map grid becomes the current area and its values are shown.
    ''' </summary>
    Private Sub MemoryMapRowIndexChanged(ByVal index As Integer)
        OnTypeComboBoxChange(index)
        LeggiValoriRecordMemoryMap()
    End Sub
End Class
End Namespace
