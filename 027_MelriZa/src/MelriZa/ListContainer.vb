' Dialog form that shows a list of strings in the grid ListaG and returns the rows the user
' picked. The caller fills the grid with ClearList and AddItem, sets ListContainer_Style and
' ListContainer_FirstSelectedIndex, then shows the form. Load resets the result fields and selects
' the starting row. OK copies the selected rows into the three parallel result arrays. Cancel, or
' the Timer1 check, empties them instead.
Namespace MelriZa
Public Class ListContainer
    ''' <summary>
    ''' Public fields rather than constants, so Select Case in OK_Button_Click compares
    ''' ListContainer_Style against whatever they currently hold.
    ''' </summary>
    Public NORMAL_LIST As Byte = 0                                                          ' lista normale
    Public CHECKED_LIST As Byte = 1                                                         ' lista con checkbox
    Public ListContainer_Style As Byte
    ''' <summary>
    ''' Set by the caller before showing the form; Load selects and scrolls to this row, so it must
    ''' be below the row count.
    ''' </summary>
    Public ListContainer_FirstSelectedIndex As Integer                                      ' indice del primo elemento selezionato
    ''' <summary>
    ''' Read this count rather than the array lengths, because after Annulla or Load the arrays keep
    ''' one slot while the count is 0.
    ''' </summary>
    Public ListContainer_SelectedCount As Integer                                           ' numero di elementi selezionati
    Public ListContainer_SelectedIndex() As Integer                                         ' elenco degli elementi selezionati
    Public ListContainer_SelectedString() As String
    Public ListContainer_SelectedExtraValue() As Object

    Public Sub New()
        InitializeComponent()
        ListContainer_FirstSelectedIndex = 0
    End Sub

    ' Lista a selezione multipla
    Public Property MultiSelect() As Boolean
        Get
            ' Passes straight through to the grid; when False, SelectedRows holds at most one row,
            ' so OK fills a single slot.
            Return ListaG.MultiSelect()
        End Get
        Set(ByVal value As Boolean)
            ListaG.MultiSelect = value
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim riga As DataGridViewRow
        Dim i As Integer

        ListContainer_SelectedCount = ListaG.SelectedRows.Count
        ' Arrays are sized to the selection count; with no selection the upper bound is -1, giving
        ' empty arrays.
        ReDim ListContainer_SelectedIndex(ListContainer_SelectedCount - 1)
        ReDim ListContainer_SelectedString(ListContainer_SelectedCount - 1)
        ReDim ListContainer_SelectedExtraValue(ListContainer_SelectedCount - 1)

        ' Starts at -1 so the first increment writes slot 0; slots follow the order of the grid's
        ' SelectedRows collection.
        i = -1

        Select Case ListContainer_Style
            Case NORMAL_LIST                                                                ' lista normale?
                For Each riga In ListaG.SelectedRows
                    i += 1                                                                  '                   Incrementa il numero degli elementi attivi
                    ListContainer_SelectedIndex(i) = riga.Index
                    ListContainer_SelectedString(i) = riga.Cells("ValueColumn").Value
                    ListContainer_SelectedExtraValue(i) = riga.Cells("ExtraColumn").Value
                Next
            ' In a checked list ExtraColumn is not copied, so ListContainer_SelectedExtraValue
            ' keeps empty slots.
            Case CHECKED_LIST                                                               ' lista a check?
                For Each riga In ListaG.SelectedRows
                    i += 1                                                                  '                   Incrementa il numero degli elementi attivi
                    ListContainer_SelectedIndex(i) = riga.Index
                    ListContainer_SelectedString(i) = riga.Cells("ValueColumn").Value
                Next
            ' Any other style leaves the arrays sized but unfilled while the count still reports
            ' the selection.
            Case Else
        End Select

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Annulla()
    End Sub
    ''' <summary>
    ''' Public so other code can dismiss the dialog with an empty result, as Timer1_Tick does.
    ''' </summary>
    Public Sub Annulla()
        ListContainer_SelectedCount = 0
        ReDim ListContainer_SelectedIndex(0)
        ReDim ListContainer_SelectedString(0)
        ReDim ListContainer_SelectedExtraValue(0)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ' cancella gli elementi della lista
    Public Sub ClearList()
        ListaG.Rows.Clear()
    End Sub
    ' inseriisce un nuovo elemento
    Public Sub AddItem(stringa As String, numero As Integer, Optional description As String = "")
        Dim riga As DataGridViewRow

        ListaG.Rows.Add()
        riga = ListaG.Rows(ListaG.Rows.Count - 1)
        riga.Cells("ValueColumn").Value = stringa
        ' A non-empty description shows DescriptionColumn for the whole grid, and ClearList does
        ' not hide it again.
        If description <> "" Then
            riga.Cells("DescriptionColumn").Value = description
            ListaG.Columns("DescriptionColumn").Visible = True
        End If
        ' The integer is returned as ListContainer_SelectedExtraValue for normal lists; for
        ' example, AddItem("abc", 7) picked and confirmed yields "abc" and 7 in slot 0.
        riga.Cells("ExtraColumn").Value = numero
    End Sub

    ' modifica il titolo della lista
    Public Sub SetTitle(stringa As String)
        Me.Text = stringa
    End Sub
    Private Sub ListContainer_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim dgr As DataGridViewRow

        ' Clears results left over from an earlier showing before the new selection is made.
        ListContainer_SelectedCount = 0
        ReDim ListContainer_SelectedIndex(0)
        ReDim ListContainer_SelectedString(0)
        ReDim ListContainer_SelectedExtraValue(0)

        ' deseleziona tutti gli elementi selezionati
        For Each dgr In ListaG.Rows
            ' deseleziona la riga
            dgr.Selected = False
        Next
        ' torna alla prima riga selezionata
        ListaG.Rows(ListContainer_FirstSelectedIndex).Selected = True
        ' For example, with ListContainer_FirstSelectedIndex = 3, row 3 is the only row selected
        ' and becomes the top visible row.
        ListaG.FirstDisplayedScrollingRowIndex = ListContainer_FirstSelectedIndex
    End Sub

    Private Sub ListaG_SelectionChanged(sender As Object, e As EventArgs) Handles ListaG.SelectionChanged

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Polls shared application state on each tick and cancels the dialog if either flag is
        ' set.
        If AppState.DisplayState.ExitButtonPressed Or AppState.DisplayState.IsRightToLeft Then
            Annulla()
        End If
    End Sub

    Private Sub ListContainer_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

    End Sub
End Class
End Namespace
