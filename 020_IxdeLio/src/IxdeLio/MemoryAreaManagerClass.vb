' Wraps each row of a DataTable in a MemoryAreaClass, in row order, and tracks a current index
' into that list. The index-based getters return Nothing when the index is out of range, and the
' current-index setter ignores such values.
Namespace IxdeLio
Public Class MemoryAreaManagerClass

    ''' <summary>
    ''' -1 means no current area. It stays -1 for an empty table, because the setter rejects every
    ''' value when the count is zero.
    ''' </summary>
    Private lris_CurrentMemoryAreaIndex As Integer = -1

    Private glst_MemoryArea As List(Of MemoryAreaClass)

    Public ReadOnly Property MemoryAreaCount As Integer
        Get
            Return glst_MemoryArea.Count
        End Get
    End Property

    Public Property CurrentMemoryAreaIndex As Integer
        Get
            Return lris_CurrentMemoryAreaIndex
        End Get
        Set(ByVal value As Integer)
            If value >= 0 AndAlso value < MemoryAreaCount Then
                lris_CurrentMemoryAreaIndex = value
            End If
        End Set
    End Property


    Public Function GetMemoryArea(index As Integer) As MemoryAreaClass
        If index >= 0 AndAlso index < MemoryAreaCount Then
            Return glst_MemoryArea(index)
        Else
            Return Nothing
        End If
    End Function


    Public Function GetMemoryAreaRecord(index As Integer) As DataRow
        If index >= 0 AndAlso index < MemoryAreaCount Then
            Return glst_MemoryArea(index).MMDataRow
        Else
            Return Nothing
        End If
    End Function





    ''' <summary>
    ''' Has no bounds check, so an out-of-range row raises the List indexer's
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend Sub SetMemoryAreaValue(ByVal row As Integer, ByVal titolo As String, ByVal value As Object)

        glst_MemoryArea(row).SetValue(titolo, value)

    End Sub


    Public Function GetCurrentMemoryAreaRecord() As DataRow
        If lris_CurrentMemoryAreaIndex >= 0 AndAlso lris_CurrentMemoryAreaIndex < MemoryAreaCount Then
            Return glst_MemoryArea(lris_CurrentMemoryAreaIndex).MMDataRow
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The rows are wrapped once here, so rows added to the table later are not included. The first
    ''' area becomes current when any exist.
    ''' </summary>
    Public Sub New(ByVal dataTable As DataTable)

        glst_MemoryArea = New List(Of MemoryAreaClass)
        For Each rw As DataRow In dataTable.Rows
            Dim mh As New MemoryAreaClass(rw)

            glst_MemoryArea.Add(mh)

        Next

        If MemoryAreaCount > 0 Then
            lris_CurrentMemoryAreaIndex = 0
        End If

    End Sub


End Class
End Namespace
