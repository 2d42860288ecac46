' Part of a calibration-editing user control: it measures how wide its advanced tree needs to be,
' turns two import menu commands into calls to ImportCalibrationFile, and resizes fixed layout
' rows by the screen scale. The width pass recurses only through expanded nodes. Each import first
' runs the tree selection code, then picks the key field from ApplicationState: the secondary
' field for the "|ECSX|" import, the primary one for "|CDFX|".
Imports TalvaLor
Imports App.State

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub LoadReferenceCalibrationEventEventHandler(ByVal finestra As Integer)

    Private Structure GridCellIndex
        Dim First As Integer
        Dim Second As Integer
    End Structure

    Private Structure ToggleState
        Dim IsFirstEnabled As Boolean
        Dim IsSecondEnabled As Boolean
    End Structure

    ''' <summary>
    ''' maxWidth only ever grows, so the caller seeds it. Each node's DataKey must hold a NodeTag,
    ''' or DirectCast throws.
    ''' </summary>
    Private Sub MeasureNodeWidths(ByVal titlesOnly As Boolean, ByVal node As DevComponents.AdvTree.Node, ByRef maxWidth As Integer)
        Dim tag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = DirectCast(node.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag)
        Select Case tag.Kind
            Case CalibrationTreeView.CalibrationTreeBuilder.NodeKind.TitoloGruppo, CalibrationTreeView.CalibrationTreeBuilder.NodeKind.TitoloGruppoUtente
                Dim text As String = node.Cells(0).Text
                Using g As Drawing.Graphics = Me.CreateGraphics()
                    ' Group titles are measured from their text in the node's font, plus 20 pixels
                    ' and the cell's left offset.
                    Dim width As Integer = CInt(LandaVik.StringModule.DimensionestringaGenerico(g, text, node.Style.Font).Width) + 20 + node.Cells(0).Bounds.Left
                    If width > maxWidth Then maxWidth = width
                End Using
            Case CalibrationTreeView.CalibrationTreeBuilder.NodeKind.Oggetto
                If titlesOnly = False Then
                    If node.Bounds.Right > maxWidth Then maxWidth = node.Bounds.Right
                End If
        End Select

        ' Collapsed subtrees are skipped, so hidden children never widen the result.
        If node.Expanded = True Then
            Dim child As DevComponents.AdvTree.Node
            For Each child In node.Nodes
                MeasureNodeWidths(titlesOnly, child, maxWidth)
            Next
        End If
    End Sub

    Private Sub HandleEmptyEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDFX_UseFactoryNameAsSearchKeyMenu.Click
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XMLImport.Click
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
        ' A key field outside the three listed values imports nothing.
        Select Case ApplicationState.SecondaryKeyField
            Case TalvaLor.Calibration.KeyFieldEnum.NameCol
                Call ImportCalibrationFile(TalvaLor.Calibration.KeyFieldEnum.NameCol, "|ECSX|")
            Case TalvaLor.Calibration.KeyFieldEnum.TitleCol
                Call ImportCalibrationFile(TalvaLor.Calibration.KeyFieldEnum.TitleCol, "|ECSX|")
            Case TalvaLor.Calibration.KeyFieldEnum.KeyCol
                Call ImportCalibrationFile(TalvaLor.Calibration.KeyFieldEnum.KeyCol, "|ECSX|")
        End Select
    End Sub

    Private Sub OnCdfxKeyFieldChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CDFXToolStripMenuItem.Click
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()

        Select Case ApplicationState.PrimaryKeyField
            Case TalvaLor.Calibration.KeyFieldEnum.NameCol
                Call ImportCalibrationFile(TalvaLor.Calibration.KeyFieldEnum.NameCol, "|CDFX|")
            Case TalvaLor.Calibration.KeyFieldEnum.TitleCol
                Call ImportCalibrationFile(TalvaLor.Calibration.KeyFieldEnum.TitleCol, "|CDFX|")
            Case TalvaLor.Calibration.KeyFieldEnum.KeyCol
                Call ImportCalibrationFile(TalvaLor.Calibration.KeyFieldEnum.KeyCol, "|CDFX|")
        End Select

    End Sub

    Private Sub ApplyScaledRowHeights(ByVal sender As Object, ByVal e As System.EventArgs)

        myGraphics = Drawing.Graphics.FromHwnd(Me.Handle())

        ' Each row is 25 units times the vertical scale. For example, a ScaleY of 1.25 gives
        ' 31.25.
        LayOutVettore.RowStyles(0).Height = 25.0! * ApplicationState.ScaleY
        LayOutVettore.RowStyles(1).Height = 25.0! * ApplicationState.ScaleY
        LayOutVettore.RowStyles(2).Height = 25.0! * ApplicationState.ScaleY

        LayoutMenuEGrafico2d.RowStyles(0).Height = 25.0! * ApplicationState.ScaleY

        ContenitorePrincipale.RowStyles(0).Height = 25.0! * ApplicationState.ScaleY
        ContenitorePrincipale.RowStyles(3).Height = 25.0! * ApplicationState.ScaleY

        Exit Sub

    End Sub

    Private Sub TreeView1_ColumnHeaderMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ElencoGruppiEOggettiTreeDEV.ColumnHeaderMouseDown
    End Sub

End Class
End Namespace
