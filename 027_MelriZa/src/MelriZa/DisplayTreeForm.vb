Imports App.Devices

Namespace MelriZa
Public Class DisplayTreeForm

    Dim PrevSelectNode As DevComponents.AdvTree.Node = Nothing

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'Do not display an image for the preview control
        DisplayPreview.Image = Nothing

        ' Add any initialization after the InitializeComponent() call.
        DisplayPreview.BackColor = Color.White
        DisplayPreview.SizeMode = PictureBoxSizeMode.CenterImage
        Me.BackColor = Color.White
        treelayout.BackColor = Color.White
        DisplayTreeSplitContainer.BackColor = Color.White

    End Sub

    Private Sub DisplayTreeForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing this window brings the main window back and makes it the active child again.
        MdiController.MdiForm.Visible = True
        MdiController.ActiveChildForm = MdiController.MdiForm
    End Sub
    

    Private Sub DisplayTreeForm_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' KeyPreview is on, so Escape closes the form even while the filter box has focus.
            Case Keys.Escape
                Me.Close()
            Case Else
        End Select
    End Sub

    Private Sub DisplayTree_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplayTree.Click

    End Sub
    Private Sub DisplayTree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DisplayTree.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' show popup menu in specified point
            If DisplayTree.Nodes.Count = 0 Then
                CalibrationOptions.ActiveTabTracker.OpenForm(sender, e)
            End If
        End If
    End Sub
    Private Sub DisplayTree_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayTree.SelectionChanged
        If DisplayTree.SelectedNode IsNot Nothing Then
            ' This fires on every selection change, so a single click or an arrow key opens the
            ' display. The check skips the case where the selection was cleared.
            CalibrationOptions.ActiveTabTracker.DoubleClickMethod(DisplayTree.SelectedNode)
        End If
    End Sub

    Private Sub SearchText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchText.TextChanged
        SearchDisplay(SearchText.Text)
        MdiController.PendingMessage = SearchText.Text
    End Sub

    Public Sub SearchDisplay(ByVal wildcardstring As String)
        If DisplayTree.Nodes.Count = 0 Then
            Exit Sub
        End If
        ' Nothing is the start marker: hideTreeNodes then walks the top-level nodes.
        PrevSelectNode = Nothing
        hideTreeNodes(PrevSelectNode, wildcardstring)
    End Sub
    ''' <summary>
    ''' Matching ignores case because both texts are upper-cased. A parent is tested before its
    ''' children. A matching child then shows and expands all of its ancestors, even if they were
    ''' hidden for not matching.
    ''' </summary>
    Private Overloads Sub hideTreeNodes(ByVal parentnode As DevComponents.AdvTree.Node, ByVal searchstring As String)
        If parentnode Is Nothing Then
            For Each childnode As DevComponents.AdvTree.Node In DisplayTree.Nodes
                If searchstring = "" Then     ' If the match text box is empty then show all nodes
                    childnode.Visible = True
                ElseIf Not childnode.Text.ToUpper.Contains(searchstring.ToUpper) Then   ' Else, hide those that do not contain the text
                    childnode.Visible = False
                Else    ' Show those that do and, if they have Parent, their parent nodes too
                    childnode.Visible = True
                    ' Top-level nodes have no Parent, so this check is needed.
                    If childnode.Parent IsNot Nothing Then
                        childnode.Parent.Visible = True
                        childnode.Parent.Expanded = True
                    End If
                End If
                Call hideTreeNodes(childnode, searchstring)
            Next
        Else
            For Each childnode As DevComponents.AdvTree.Node In parentnode.Nodes
                ' Repeat the process for each subchild
                If searchstring = "" Then
                    childnode.Visible = True
                ElseIf Not childnode.Text.ToUpper.Contains(searchstring.ToUpper) Then
                    childnode.Visible = False
                Else
                    childnode.Visible = True
                    Dim ancestor As DevComponents.AdvTree.Node = childnode.Parent
                    While ancestor IsNot Nothing
                        ancestor.Visible = True
                        ancestor.Expanded = True
                        ancestor = ancestor.Parent
                    End While
                End If
                Call hideTreeNodes(childnode, searchstring)
            Next
        End If
    End Sub


End Class
End Namespace
