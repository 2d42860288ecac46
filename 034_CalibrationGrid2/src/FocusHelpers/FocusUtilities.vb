' Moves keyboard focus to a given control, form or tool strip item, with one routine per parameter
' type and the same steps in each. Every routine does nothing when given Nothing or an object
' whose Visible is False; otherwise it calls Select and then Focus inside a Try block. Exceptions
' are not rethrown: their message goes to SuperDebugPrint. Only TryFocusAdvTree reports an
' outcome, and the routines share no state.
Imports GallaNor.CommonModuleAC


Namespace FocusHelpers
Module FocusUtilities


    Function TryFocusAdvTree(ByRef e As DevComponents.AdvTree.AdvTree) As Boolean

        ' Leaving before any assignment keeps the Boolean result at its default of False, so a
        ' missing or hidden tree reports failure.
        If e Is Nothing Then Exit Function

        If e.Visible = False Then Exit Function

        Try


            e.Select()
            e.Focus()
            ' Reached only when both Select and Focus return without throwing; an exception skips
            ' it, and the result stays False.
            TryFocusAdvTree = True
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Function

    Sub FocusControl(ByRef e As Control)

        If e Is Nothing Then Exit Sub

        ' Control.Visible also reads False when any parent is hidden, so controls inside a hidden
        ' container are skipped too.
        If e.Visible = False Then Exit Sub

        Try

            e.Select()
            e.Focus()
        Catch x As Exception
            ' The error is logged and swallowed, so callers cannot tell whether focus moved.
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusCalibrationControl(ByRef e As DalmeTra.CalibC)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusToolStripTextBox(ByRef e As ToolStripTextBox)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub SelectToolStripItem(ByRef e As ToolStripItem)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            ' ToolStripItem has no Focus method, so selecting the item is the only step here.
            e.Select()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusForm(ByRef e As Form)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusCustomControl(ByRef e As ControlLibrary.MainForm)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusTextBox(ByRef e As TextBox)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusDataGridView(ByRef e As DevComponents.DotNetBar.Controls.DataGridViewX)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub

    Sub FocusTreeView(ByRef e As TreeView)

        If e Is Nothing Then Exit Sub

        If e.Visible = False Then Exit Sub

        Try


            e.Select()
            e.Focus()
        Catch x As Exception
            SuperDebugPrint(x.Message)

        End Try

    End Sub


End Module
End Namespace
