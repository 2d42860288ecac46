Imports App.State
Imports CalibrationTreeView.CalibrationTreeBuilder

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' The raw bytes of one object (nBytes from the table starting at tableStart), read from the ECU online or from the
    ''' calibration's table buffer, as Calibration.Leggi_n_bytes_per_oggetto reads them. The comparison, the name field and
    ''' the text export read them through this.
    ''' </summary>
    Public Function ReadObjectValues(ByVal calibrationIndex As Integer, ByRef objectDescriptor As GallaNor.OggettoDescrittoreClassFromDatabase, ByRef values() As Short, ByVal deviceName As String, ByVal tableStart As ULong, ByVal nBytes As Integer, ByVal toTableBuffer As Boolean, ByRef tableBuffer() As Byte) As Boolean
        Return ApplicationState.Calibrations(calibrationIndex).Leggi_n_bytes_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, objectDescriptor, values, deviceName, tableStart, nBytes, toTableBuffer, tableBuffer)
    End Function

    ''' <summary>
    ''' The group nodes of the tree from node down (node itself first, then every group below it in tree order), as the
    ''' exports and the print page list the groups.
    ''' </summary>
    Public Sub CollectTreeNodes(ByVal node As DevComponents.AdvTree.Node, ByRef nodes As List(Of DevComponents.AdvTree.Node))
        nodes.Add(node)
        For Each child As TreeNode In node.Nodes
            Dim n As DevComponents.AdvTree.Node = TryCast(child, DevComponents.AdvTree.Node)
            If n Is Nothing OrElse Not TypeOf n.DataKey Is NodeTag Then Continue For
            If CType(n.DataKey, NodeTag).Kind = NodeKind.GRUPPO Then CollectTreeNodes(n, nodes)
        Next
    End Sub

End Module
End Namespace
