' Tests the shared dialogs through DialogDriver. ShowDialog blocks the test thread, so each test
' arms WhenShown or Press first. The driver's timer then ticks inside the dialog's message loop,
' answers it, and closes it by clicking a named button or closing the form. The test asserts on
' the returned value or on what the callback captured. A wrong control name leaves nothing to
' close the dialog, and ShowDialog keeps waiting.
Imports DevComponents.DotNetBar.SuperGrid
Imports IxneLor

''' <summary>The shared dialogs, each shown modally and answered by DialogDriver as a person would.</summary>
Public Class DialogTests

    <Fact>
    Public Sub AboutBoxShowsTheGivenTitleAndItsImages()
        ' Armed before the form exists so the timer is already running when ShowDialog starts its
        ' loop.
        Press("OKButton")
        Using f As New AboutBox("ECT.exe", "ECT Main Menu", "1.2.3", "Company", "(c)", "desc", "ECT")
            f.ShowDialog()
            ' The caption is "About " followed by the constructor's second argument.
            Assert.Equal("About ECT Main Menu", f.Text)
            Assert.NotNull(f.BackgroundImage)
        End Using
    End Sub

    <Fact>
    Public Sub PickListReturnsTheFilteredRowOnOk()
        Dim list As New DataTable
        list.Columns.Add("Name")
        For Each n In {"alpha", "beta", "gamma"}
            list.Rows.Add(n)
        Next
        ' The row filter uses DataView LIKE syntax, where 'g*' keeps names starting with g, so of
        ' the three rows only gamma passes.
        Dim f As New FrmListaStringhePlain With {.My_List = list, .My_ColumnNamesToShowInTheVariableList = {{"Name", "Name"}}, .My_Rowfilter = "Name LIKE 'g*'"}
        f.CaricaValori()
        Press("ok")
        f.ShowDialog()
        ' After OK the form exposes the chosen rows, and a count of 1 shows the filter reached the
        ' result and not only the view.
        Assert.Equal(1, f.My_RecordsCount)
        Assert.Equal("gamma", f.My_Record(0)("Name"))
    End Sub

    <Fact>
    Public Sub PickListShowsTheNamedColumnsUnderTheirCaptionsAndNumbersAsNumbers()
        ' Filled as the ASAP3 server fills its device list: text columns, the device index as text.
        Dim list As New DataTable
        For Each c In {"ID", "Name", "Description"}
            list.Columns.Add(c)
        Next
        ' Description holds the text "2.50"; the assertion at the end expects "2.5", so the grid
        ' must show it as a number without the trailing zero.
        list.Rows.Add("0", "ENGINE", "2.50")
        ' Each pair is a column name and then its header caption; ID is not listed, and the test
        ' expects only the listed columns visible, in this order.
        Dim f As New FrmListaStringhePlain With {.My_List = list, .My_ColumnNamesToShowInTheVariableList = {{"Name", "Device"}, {"Description", "Version"}}, .My_Rowfilter = ""}
        f.CaricaValori()
        Dim shown As String() = Nothing, cell As Object = Nothing
        ' The callback reads the grid while the dialog is open and then closes the form itself,
        ' since no button is pressed; without that Close, ShowDialog would not return.
        WhenShown(Function(c) TypeOf c Is DataGridView, Sub(c)
                                                            Dim grid = CType(c, DataGridView)
                                                            shown = grid.Columns.Cast(Of DataGridViewColumn).Where(Function(col) col.Visible).Select(Function(col) col.HeaderText).ToArray()
                                                            cell = grid.Rows(0).Cells("Description").FormattedValue
                                                            grid.FindForm().Close()
                                                        End Sub)
        f.ShowDialog()
        Assert.Equal({"Device", "Version"}, shown)
        Assert.Equal("2.5", cell)
    End Sub

    <Fact>
    Public Sub IntegerInputReturnsTheTypedValueOrTheDefaultOnCancel()
        Dim cancel As Boolean
        ' The driver drops its timer after acting once, so this handler answers only the first
        ' call and a separate Press is armed for the second.
        WhenShown(Function(c) TypeOf c Is DevComponents.Editors.IntegerInput,
                  Sub(c)
                      CType(c, DevComponents.Editors.IntegerInput).Value = 7
                      AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "ButtonOk").PerformClick()
                  End Sub)
        ' The 5 is what comes back when the box is cancelled, as the second call shows.
        Assert.Equal(7, IntegerInputBox("Value", "Title", 5, 0, 10, cancel))
        Assert.False(cancel)
        ' Armed only after the first call returned, so it cannot press Cancel on the first dialog.
        Press("ButtonCancel")
        Assert.Equal(5, IntegerInputBox("Value", "Title", 5, 0, 10, cancel))
        Assert.True(cancel)
    End Sub

    <Fact>
    Public Sub MessageBoxWrapperShowsTheMenuMessageAndReturnsThePressedButton()
        Dim title As String = Nothing
        WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "No",
                  Sub(c)
                      title = c.FindForm().Text
                      CType(c, Button).PerformClick()
                  End Sub)
        ' Rows are ID, L1 text, TYPE, ICON: message MSG7 has a %s slot and type W, and the common
        ' table's W row holds 0x30 in ICON.
        Dim app = Menu("MsgBox", {"MSG7", "File %s missing", "W", ""})
        Dim common = Menu("MsgBox_Types", {"W", "", "", "0x30"})
        Dim result = FormAndControlModule.Gestione_MsgBox(Nothing, "ECT", app, common, "L1", MsgBoxStyle.YesNo, 7, {"a.txt"})
        Assert.Equal(MsgBoxResult.No, result)
        Assert.Equal("ECT", title)
    End Sub

    <Fact>
    Public Sub BinaryInputEditsBitsInTheGrid()
        Dim cancel As Boolean
        ' Waits until the grid holds 4 rows, one per bit of "0110b", so the callback never edits a
        ' grid still being filled.
        WhenShown(Function(c) TypeOf c Is SuperGridControl AndAlso CType(c, SuperGridControl).PrimaryGrid.Rows.Count = 4,
                  Sub(c)
                      Dim grid = CType(c, SuperGridControl).PrimaryGrid
                      ' The row is found by its Bit cell, not its position, because row order
                      ' follows the sort mode; setting bit 0 turns 0110b into 0111b.
                      Dim bit0 = grid.Rows.Cast(Of GridRow).Single(Function(r) CInt(r.Cells("Bit").Value) = 0)
                      bit0.Cells("Value").Value = "1"
                      ' _comandi_0 confirms the box, which is why cancel stays False.
                      AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "_comandi_0").PerformClick()
                  End Sub)
        Dim result = CustomInputBox(Nothing, Nothing, "L1", "Bits", "Title", "", "0110b", cancel, binaryMode:=True)
        Assert.Equal("0111b", result)
        Assert.False(cancel)
    End Sub

    <Fact>
    Public Sub BinaryInputWithoutSortOrderReadsTheBitsHighestFirst()
        Dim cancel As Boolean
        WhenShown(Function(c) TypeOf c Is SuperGridControl AndAlso CType(c, SuperGridControl).PrimaryGrid.Rows.Count = 4,
                  Sub(c)
                      Dim grid = CType(c, SuperGridControl).PrimaryGrid
                      grid.Rows.Cast(Of GridRow).Single(Function(r) CInt(r.Cells("Bit").Value) = 0).Cells("Value").Value = "1"
                      AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "_comandi_0").PerformClick()
                  End Sub)
        ' With SortDirection.None only the rows' order changes; the same edit still gives 0111b,
        ' so the value is assembled by bit number.
        Dim result = CustomInputBox(Nothing, Nothing, "L1", "Bits", "Title", "", "0110b", cancel, binaryMode:=True, binaryModeSortMode:=CInt(SortDirection.None))
        Assert.Equal("0111b", result)
    End Sub

    <Fact>
    Public Sub OverlayMessageBoxShowsTheRequestedButtonsAndReturnsThePressedOne()
        Dim shown As String() = Nothing
        ' Anchors on any button whose form's type is named MessageBoxForm, then works with all
        ' buttons of that form.
        WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm() IsNot Nothing AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                  Sub(c)
                      Dim buttons = AllControls(c.FindForm()).OfType(Of Button).ToArray()
                      ' Sorted so the check does not depend on the order the buttons were laid
                      ' out.
                      shown = buttons.Select(Function(b) b.Text).OrderBy(Function(s) s).ToArray()
                      ' Falls back to the first button so the box still closes if Retry is
                      ' missing, and the test then fails on its assertions instead of hanging.
                      If buttons.Any(Function(b) b.Text = "Retry") Then buttons.First(Function(b) b.Text = "Retry").PerformClick() Else buttons.First().PerformClick()
                  End Sub)
        Using owner As New Form
            Assert.Equal(MsgBoxResult.Retry, Dialogs.Gestione_MsgBox(owner, "ECT", "Try again?", MsgBoxStyle.RetryCancel, MessageBoxIcon.None))
        End Using
        Assert.Equal({"Cancel", "Retry"}, shown)
    End Sub

    <Fact>
    Public Sub ProgressBarTakesOnlyValuesWithinItsMaximum()
        Using bar As New BarForm("Working")
            bar.Show()
            bar.SetMax(200, False)
            bar.UpdateNumber(50)
            ' 300 is above the maximum of 200 and is ignored: the count stays at 50 and is not
            ' clamped to 200.
            bar.UpdateNumber(300)
            Assert.Equal(50, bar.GetCurrentNUmber())
            Assert.Equal("Working", bar.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FormTextsComeFromTheMenuByTag()
        Using f As New Form
            ' The button sits inside a panel so nested controls must be searched, while the
            ' label's tag LBL9 has no menu row and keeps its design text.
            Dim panel As New Panel
            Dim button As New Button With {.Tag = "CMD1", .Text = "open"}
            Dim label As New Label With {.Tag = "LBL9", .Text = "design text"}
            panel.Controls.Add(button)
            f.Controls.Add(panel)
            f.Controls.Add(label)
            Dim app = Menu("frmTest", {"WINNAME", "Window", "", ""}, {"CMD1", "Apri", "", ""})
            ' The WINNAME row gives the caption, which is both returned and set on f.Text; "L1"
            ' picks the language column.
            Assert.Equal("Window", Carico_lingua_form(app, "L1", f, "frmTest", True))
            Assert.Equal("Window", f.Text)
            Assert.Equal("Apri", button.Text)
            Assert.Equal("design text", label.Text)
        End Using
    End Sub
End Class
