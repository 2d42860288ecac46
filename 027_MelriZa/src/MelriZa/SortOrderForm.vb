' Lets the user reorder the active window's updatable controls and writes the new order back into
' them. On Load, LoadItems copies those controls from ControlCache into Ordered, sorted by their
' current number, and ShowItems lists their titles. Up and Down call MoveSelected, which moves one
' entry in Ordered and redraws the list with the moved entry selected. When the form closes with
' OK, ApplyOrder numbers the controls from 1 in list order; any other result leaves their numbers
' unchanged.
Imports System.Windows.Forms
Imports VallaLin

Namespace MelriZa
''' <summary>
''' The order of the active window's updatable controls (OrdineScritturaPerLogStoreEChart, the
''' order of log columns and chart tracks): the list shows them by order, Up and Down move the
''' selected one, OK numbers them 1, 2, ... in the list's order.
''' </summary>
Public Class SortOrderForm
    Inherits Form

    Private ReadOnly Items As New ListBox With {.Dock = DockStyle.Fill}
    Private ReadOnly Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
    ''' <summary>
    ''' Ordered and the list's items are always rebuilt together in the same order, so a list index
    ''' is also an index into Ordered.
    ''' </summary>
    Private ReadOnly Ordered As New List(Of CtrlWinClass)

    Public Sub New()
        Text = "Order"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(320, 300)
        Dim up As New Button With {.Text = "Up"}
        Dim down As New Button With {.Text = "Down"}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Buttons.Controls.AddRange({up, down, ok, cancel})
        Controls.Add(Items)
        Controls.Add(Buttons)
        AcceptButton = ok
        CancelButton = cancel
        AddHandler up.Click, Sub() MoveSelected(-1)
        AddHandler down.Click, Sub() MoveSelected(1)
        AddHandler Load, AddressOf LoadItems
        AddHandler FormClosed, AddressOf ApplyOrder
    End Sub

    Private Sub LoadItems(ByVal sender As Object, ByVal e As EventArgs)
        Ordered.Clear()
        ' A negative index, or a window missing from ControlCache, leaves Ordered empty, so the
        ' list shows nothing and OK writes no number.
        Dim w As Integer = ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex()
        If w >= 0 AndAlso AppState.DisplayState.ControlCache.ContainsKey(w) Then
            Ordered.AddRange(AppState.DisplayState.ControlCache(w).Values.Where(Function(c) c.CtrlAggiornabile).OrderBy(Function(c) c.OrdineScritturaPerLogStoreEChart))
        End If
        ShowItems(0)
    End Sub

    Private Sub ShowItems(ByVal selected As Integer)
        Items.Items.Clear()
        For Each c As CtrlWinClass In Ordered
            Items.Items.Add(c.CustomTitle)
        Next
        If selected >= 0 AndAlso selected < Items.Items.Count Then Items.SelectedIndex = selected
    End Sub

    Private Sub MoveSelected(ByVal delta As Integer)
        Dim i As Integer = Items.SelectedIndex
        ' Example: with 3 entries, Up on index 0 or Down on index 2 does nothing.
        If i < 0 OrElse i + delta < 0 OrElse i + delta >= Ordered.Count Then Exit Sub
        Dim c As CtrlWinClass = Ordered(i)
        Ordered.RemoveAt(i)
        Ordered.Insert(i + delta, c)
        ShowItems(i + delta)
    End Sub

    Private Sub ApplyOrder(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If DialogResult <> DialogResult.OK Then Exit Sub
        For i As Integer = 0 To Ordered.Count - 1
            Ordered(i).OrdineScritturaPerLogStoreEChart = i + 1
        Next
    End Sub
End Class
End Namespace
